' Stand-in for the VB6 compatibility library's control arrays, which can't be had here: the
' members that frmMain uses, written from its calls. Each array maps an index to one control.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public MustInherit Class ControlArray(Of T As Control)
        Inherits Component
        Implements ISupportInitialize

        Private ReadOnly m_controls As New Dictionary(Of Short, T)

        Public Sub New(ByVal container As IContainer)
            container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal control As T, ByVal index As Short)
            m_controls(index) = control
            Hook(control)
        End Sub

        Public Function GetIndex(ByVal control As T) As Short
            For Each pair As KeyValuePair(Of Short, T) In m_controls
                If pair.Value Is control Then Return pair.Key
            Next
            Throw New ArgumentException("The control is not in this array.", "control")
        End Function

        Default Public ReadOnly Property Item(ByVal index As Short) As T
            Get
                Return m_controls(index)
            End Get
        End Property

        ' Raises the array's events from each control that joins it.
        Protected Overridable Sub Hook(ByVal control As T)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' The library's CheckBoxArray and LabelArray forward their controls' events, such as Click;
    ''' these two forward none, and ButtonArray and TextBoxArray forward only the events hooked
    ''' below.
    ''' </summary>
    Public Class CheckBoxArray
        Inherits ControlArray(Of CheckBox)
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class LabelArray
        Inherits ControlArray(Of Label)
        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub
    End Class

    Public Class ButtonArray
        Inherits ControlArray(Of Button)
        Public Event Click As EventHandler

        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub

        Protected Overrides Sub Hook(ByVal control As Button)
            AddHandler control.Click, Sub(sender, e) RaiseEvent Click(sender, e)
        End Sub
    End Class

    Public Class TextBoxArray
        Inherits ControlArray(Of TextBox)
        Public Event DragEnter As DragEventHandler
        Public Event DragDrop As DragEventHandler

        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub

        Protected Overrides Sub Hook(ByVal control As TextBox)
            AddHandler control.DragEnter, Sub(sender, e) RaiseEvent DragEnter(sender, e)
            AddHandler control.DragDrop, Sub(sender, e) RaiseEvent DragDrop(sender, e)
        End Sub
    End Class

End Namespace
