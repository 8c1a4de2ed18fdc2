' Stand-in for the MSHTML types that frmMain declares and casts to (MSHTML and COM can't be had
' here): the members the form calls, over a page parsed with HtmlAgilityPack.
Namespace MSHTML

    Public Interface IHTMLElementCollection
        ReadOnly Property length As Integer
        ' Nothing past the end. The second argument, Missing in every call, is not used.
        Default ReadOnly Property item(ByVal name As Object, Optional ByVal index As Object = Nothing) As Object
    End Interface

    Public Interface IHTMLElement
        ReadOnly Property tagName As String
        ReadOnly Property className As String
        ReadOnly Property innerText As String
        ReadOnly Property innerHTML As String
        ReadOnly Property outerHTML As String
        ReadOnly Property children As IHTMLElementCollection
        Function hasChildNodes() As Boolean
        Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection
    End Interface

    Public Interface HTMLTable
        Inherits IHTMLElement
        ReadOnly Property height As Object
        ReadOnly Property bgColor As Object
    End Interface

    Public Interface HTMLImg
        Inherits IHTMLElement
        ReadOnly Property alt As String
    End Interface

    Public Interface HTMLTableSection
        Inherits IHTMLElement
    End Interface

    Public Interface HTMLTableRow
        Inherits IHTMLElement
    End Interface

    Public Interface HTMLTableCell
        Inherits IHTMLElement
    End Interface

    Public Interface HTMLAnchorElement
        Inherits IHTMLElement
    End Interface

    Public Interface HTMLPhraseElement
        Inherits IHTMLElement
    End Interface

    Friend Class ElementCollection
        Implements IHTMLElementCollection

        Private ReadOnly m_nodes As List(Of HtmlNode)

        Public Sub New(ByVal nodes As IEnumerable(Of HtmlNode))
            m_nodes = New List(Of HtmlNode)(nodes)
        End Sub

        Public ReadOnly Property length As Integer Implements IHTMLElementCollection.length
            Get
                Return m_nodes.Count
            End Get
        End Property

        Default Public ReadOnly Property item(ByVal name As Object, Optional ByVal index As Object = Nothing) As Object Implements IHTMLElementCollection.item
            Get
                ' MSHTML also takes a string here and looks it up by id or name; this collection
                ' converts the argument to a number, so a name that isn't numeric fails.
                Dim i As Integer = CInt(name)
                If i < 0 OrElse i >= m_nodes.Count Then Return Nothing
                Return New HTMLElement(m_nodes(i))
            End Get
        End Property
    End Class

    ' One element of the page; it answers as any of the element types the form casts to.
    Public Class HTMLElement
        Implements HTMLTable, HTMLImg, HTMLTableSection, HTMLTableRow, HTMLTableCell, HTMLAnchorElement, HTMLPhraseElement

        Private ReadOnly m_node As HtmlNode

        Friend Sub New(ByVal node As HtmlNode)
            m_node = node
        End Sub

        Public ReadOnly Property tagName As String Implements IHTMLElement.tagName
            Get
                Return m_node.Name.ToUpperInvariant()
            End Get
        End Property

        Public ReadOnly Property className As String Implements IHTMLElement.className
            Get
                Return m_node.GetAttributeValue("class", "")
            End Get
        End Property

        ' The text as a browser renders it: entities decoded and white space folded.
        Public ReadOnly Property innerText As String Implements IHTMLElement.innerText
            Get
                ' MSHTML's innerText breaks lines at br and block elements such as table rows;
                ' here all white space, line breaks included, folds to single spaces.
                Dim strText As String = HtmlEntity.DeEntitize(String.Concat(m_node.DescendantsAndSelf().Where(Function(node) node.NodeType = HtmlNodeType.Text).Select(Function(node) node.InnerText)))
                Return Regex.Replace(strText, "\s+", " ").Trim()
            End Get
        End Property

        Public ReadOnly Property innerHTML As String Implements IHTMLElement.innerHTML
            Get
                Return m_node.InnerHtml
            End Get
        End Property

        Public ReadOnly Property outerHTML As String Implements IHTMLElement.outerHTML
            Get
                Return m_node.OuterHtml
            End Get
        End Property

        Public ReadOnly Property children As IHTMLElementCollection Implements IHTMLElement.children
            Get
                ' MSHTML puts an implied TBODY between a TABLE and rows written without one;
                ' HtmlAgilityPack adds none, so here such a table's children are its TR elements
                ' directly.
                Return New ElementCollection(m_node.ChildNodes.Where(Function(node) node.NodeType = HtmlNodeType.Element))
            End Get
        End Property

        Public Function hasChildNodes() As Boolean Implements IHTMLElement.hasChildNodes
            Return m_node.HasChildNodes
        End Function

        Public Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection Implements IHTMLElement.getElementsByTagName
            Return New ElementCollection(m_node.Descendants(v.ToLowerInvariant()))
        End Function

        Public ReadOnly Property height As Object Implements HTMLTable.height
            Get
                Return m_node.GetAttributeValue("height", "")
            End Get
        End Property

        Public ReadOnly Property bgColor As Object Implements HTMLTable.bgColor
            Get
                ' Only the letter case is folded: a colour name such as red stays a name here,
                ' where MSHTML gives it as the hex value #ff0000.
                Return m_node.GetAttributeValue("bgcolor", "").ToLowerInvariant()
            End Get
        End Property

        Public ReadOnly Property alt As String Implements HTMLImg.alt
            Get
                Return m_node.GetAttributeValue("alt", "")
            End Get
        End Property
    End Class

End Namespace
