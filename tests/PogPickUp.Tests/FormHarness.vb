' Runs each test's body on one UI thread, where the form lives, and closes the modal boxes the
' form opens, noting their text.
Friend Module FormHarness

    Private ReadOnly s_queue As New Concurrent.BlockingCollection(Of Action)
    Private s_thread As Threading.Thread

    Public Sub OnUiThread(ByVal body As Action)
        If s_thread Is Nothing Then
            s_thread = New Threading.Thread(Sub()
                                                For Each work As Action In s_queue.GetConsumingEnumerable()
                                                    work()
                                                Next
                                            End Sub) With {.IsBackground = True}
            s_thread.SetApartmentState(Threading.ApartmentState.STA)
            s_thread.Start()
        End If
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim()
        s_queue.Add(Sub()
                        Try
                            body()
                        Catch ex As Exception
                            failure = ex
                        Finally
                            done.Set()
                        End Try
                    End Sub)
        done.Wait()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ' ppu.ini and the log sit where the program puts them, beside the program.
    Public ReadOnly Property IniPath As String
        Get
            Return IO.Path.Combine(PogPickUp.My.MyProject.Application.Info.DirectoryPath, "ppu.ini")
        End Get
    End Property

    ' Starts the form with a ppu.ini of these lines, or with none.
    Public Function OpenForm(ByVal ParamArray iniLines() As String) As PogPickUp.frmMain
        IO.File.Delete(IniPath)
        If iniLines.Length > 0 Then IO.File.WriteAllLines(IniPath, iniLines)
        Dim form As New PogPickUp.frmMain()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ' SendKeys sends to the window that holds X's input focus, and with no window manager under
    ' Xvfb nothing gives it to the form. 2 is RevertToParent, and a time of zero is CurrentTime.
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XSetInputFocus Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal revertTo As Integer, ByVal time As IntPtr) As Integer
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer

    Public Sub GiveInputFocus(ByVal form As Form)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        XSetInputFocus(display, form.Handle, 2, IntPtr.Zero)
        XCloseDisplay(display)
    End Sub

    ' Pumps messages until the condition holds or the time is up.
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Integer)
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition() OrElse Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ' While it lives, every other form that opens (message box, file dialog) is noted and closed.
    Public Class BoxCloser
        Implements IDisposable

        Public ReadOnly Texts As New List(Of String)
        Private WithEvents m_timer As New Timer With {.Interval = 50}

        Public Sub New()
            m_timer.Start()
        End Sub

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_timer.Tick
            For Each box As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If TypeOf box Is PogPickUp.frmMain OrElse Not box.Visible Then Continue For
                Dim field As Reflection.FieldInfo = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Texts.Add(If(field Is Nothing, box.Text, CStr(field.GetValue(box))))
                box.Close()
                ' A box that keeps coming back is stopped the way a user would, with 中止.
                If Texts.Count = 5 Then PogPickUp.g_bolStop = True
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Dispose()
        End Sub
    End Class

    ' The site stand-in, started on a free port with this card; the program reaches it as its proxy.
    Public Class Site
        Implements IDisposable

        Public ReadOnly CardPath As String = IO.Path.GetTempFileName()
        Private ReadOnly m_process As Process

        Public Sub New(ByVal ParamArray card() As String)
            IO.File.WriteAllLines(CardPath, card)
            Dim port As Integer = FreePort()
            m_process = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" {2}", IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Site).Assembly.Location), "jra.exe"), CardPath, port)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            m_process.StandardOutput.ReadLine()
            Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", port)
        End Sub

        Public Shared Function FreePort() As Integer
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
            listener.Stop()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_process.Kill()
            m_process.WaitForExit()
            IO.File.Delete(CardPath)
        End Sub
    End Class

End Module
