' Stand-in for the WebBrowser control, whose engine (Internet Explorer's MSHTML) can't be had here.
' Navigate returns at once and loads the page in the background over HTTP with the system proxy;
' when the page is in, Document is replaced and ProgressChanged comes on the UI thread with
' CurrentProgress -1. A javascript:doAction('path','cname') URL does what the site's doAction
' script does: it posts cname to path, resolved against the current page.
Namespace MSHTML

    Public Class WebBrowser
        Inherits Control

        Public Event ProgressChanged As WebBrowserProgressChangedEventHandler

        Private m_document As HTMLDocument
        Private m_url As Uri

        Public ReadOnly Property Document As HTMLDocument
            Get
                Return m_document
            End Get
        End Property

        Public Sub Navigate(ByVal url As Uri)
            Dim request As Net.HttpWebRequest
            Dim strBody As String = Nothing
            If url.Scheme = "javascript" Then
                Dim match As Match = Regex.Match(url.OriginalString, "doAction\('([^']*)','([^']*)'\)")
                ' Any other javascript: URL is dropped here; the browser control would run it as
                ' script in the page.
                If Not match.Success Then Return
                request = CType(Net.WebRequest.Create(New Uri(m_url, match.Groups(1).Value)), Net.HttpWebRequest)
                request.Method = "POST"
                request.ContentType = "application/x-www-form-urlencoded"
                strBody = "cname=" & Uri.EscapeDataString(match.Groups(2).Value)
            Else
                request = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
            End If
            Dim context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
            Threading.ThreadPool.QueueUserWorkItem(Sub(state) Load(request, strBody, context))
        End Sub

        Private Sub Load(ByVal request As Net.HttpWebRequest, ByVal strBody As String, ByVal context As Threading.SynchronizationContext)
            Dim strHtml As String
            Dim url As Uri = request.RequestUri
            Try
                If strBody IsNot Nothing Then
                    Using writer As New IO.StreamWriter(request.GetRequestStream())
                        writer.Write(strBody)
                    End Using
                End If
                strHtml = Read(CType(request.GetResponse(), Net.HttpWebResponse))
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                strHtml = Read(CType(ex.Response, Net.HttpWebResponse))
            Catch ex As Net.WebException
                strHtml = "<html><head><title>サーバーが見つかりません</title></head><body><h1>サーバーが見つかりません</h1><p>" & Net.WebUtility.HtmlEncode(ex.Message) & "</p></body></html>"
            End Try
            context.Post(Sub(state)
                             m_url = url
                             m_document = New HTMLDocument(strHtml)
                             RaiseEvent ProgressChanged(Me, New WebBrowserProgressChangedEventArgs(-1, 0))
                         End Sub, Nothing)
        End Sub

        Private Shared Function Read(ByVal response As Net.HttpWebResponse) As String
            Using response
                Dim match As Match = Regex.Match(response.ContentType, "charset=([\w-]+)")
                ' Only the response header's charset counts here, with UTF-8 when it has none; a
                ' charset in the page's meta tag, which a browser honours, is ignored.
                Dim encoding As System.Text.Encoding = If(match.Success, System.Text.Encoding.GetEncoding(match.Groups(1).Value), System.Text.Encoding.UTF8)
                Using reader As New IO.StreamReader(response.GetResponseStream(), encoding)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function
    End Class

    ' The loaded page: Body for the page's HTML, DomDocument for its elements.
    Public Class HTMLDocument
        Private ReadOnly m_page As New HtmlAgilityPack.HtmlDocument

        Friend Sub New(ByVal strHtml As String)
            m_page.LoadHtml(strHtml)
        End Sub

        Public ReadOnly Property Body As HTMLElement
            Get
                Dim node As HtmlNode = m_page.DocumentNode.SelectSingleNode("//body")
                Return If(node Is Nothing, Nothing, New HTMLElement(node))
            End Get
        End Property

        Public ReadOnly Property DomDocument As HTMLDocument
            Get
                Return Me
            End Get
        End Property

        Public Function getElementsByTagName(ByVal v As String) As IHTMLElementCollection
            Return New HTMLElement(m_page.DocumentNode).getElementsByTagName(v)
        End Function
    End Class

End Namespace
