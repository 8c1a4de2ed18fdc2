' Stand-in for the Windows DLL functions that the program declares (kernel32, shell32, user32),
' which can't be had here. Written in VB and compiled into the program; each does the real work.
Module Win32

    ' INI files follow Windows' rules: section and key names match whatever their case, a missing
    ' key gives the default, and a write keeps every other line. The file is in the system code page.

    Private Function IniLines(ByVal lpFileName As String) As List(Of String)
        If Not IO.File.Exists(lpFileName) Then Return New List(Of String)
        Return New List(Of String)(IO.File.ReadAllLines(lpFileName, Text.Encoding.Default))
    End Function

    ' The line index of the section's header, or -1.
    Private Function IniSection(ByVal lines As List(Of String), ByVal lpAppName As String) As Integer
        For i As Integer = 0 To lines.Count - 1
            If String.Equals(lines(i).Trim(), "[" & lpAppName & "]", StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ' The line index of the key within the section that starts at lngSection, or -1.
    Private Function IniKey(ByVal lines As List(Of String), ByVal lngSection As Integer, ByVal lpKeyName As String) As Integer
        For i As Integer = lngSection + 1 To lines.Count - 1
            Dim strLine As String = lines(i).Trim()
            If strLine.StartsWith("[") Then Exit For
            Dim lngEqual As Integer = strLine.IndexOf("="c)
            If lngEqual > 0 AndAlso String.Equals(strLine.Substring(0, lngEqual).Trim(), lpKeyName, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    Private Function IniRead(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpFileName As String) As String
        Dim lines As List(Of String) = IniLines(lpFileName)
        Dim lngSection As Integer = IniSection(lines, lpAppName)
        If lngSection < 0 Then Return Nothing
        Dim lngKey As Integer = IniKey(lines, lngSection, lpKeyName)
        If lngKey < 0 Then Return Nothing
        Return lines(lngKey).Substring(lines(lngKey).IndexOf("="c) + 1).Trim()
    End Function

    Public Function GetPrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim strValue As String = If(IniRead(lpAppName, lpKeyName, lpFileName), lpDefault)
        If strValue.Length > nSize - 1 Then strValue = strValue.Substring(0, nSize - 1)
        lpReturnedString.Length = 0
        lpReturnedString.Append(strValue)
        Return strValue.Length
    End Function

    Public Function GetPrivateProfileInt(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
        Dim strValue As String = IniRead(lpAppName, lpKeyName, lpFileName)
        If strValue Is Nothing Then Return nDefault
        Return CInt(Val(strValue))
    End Function

    Public Function WritePrivateProfileString(ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Dim lines As List(Of String) = IniLines(lpFileName)
        Dim lngSection As Integer = IniSection(lines, lpAppName)
        If lngSection < 0 Then
            lines.Add("[" & lpAppName & "]")
            lngSection = lines.Count - 1
        End If
        Dim lngKey As Integer = IniKey(lines, lngSection, lpKeyName)
        If lngKey >= 0 Then
            lines(lngKey) = lpKeyName & "=" & lpString
        Else
            ' A new key goes after the section's last key, before any blank lines that follow it.
            Dim lngAt As Integer = lngSection + 1
            Do While lngAt < lines.Count AndAlso Not lines(lngAt).Trim().StartsWith("[")
                lngAt += 1
            Loop
            Do While lngAt > lngSection + 1 AndAlso lines(lngAt - 1).Trim() = ""
                lngAt -= 1
            Loop
            lines.Insert(lngAt, lpKeyName & "=" & lpString)
        End If
        IO.File.WriteAllBytes(lpFileName, Text.Encoding.Default.GetBytes(String.Join(vbCrLf, lines) & vbCrLf))
        Return 1
    End Function

    Public Sub Sleep(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ' Opens the file with the program associated with its type, through the desktop's opener
    ' xdg-open (Mono's UseShellExecute starts only programs). Like Windows, it returns a value above
    ' 32 on success and an error code (31, no association) when nothing opens it.
    Public Function ShellExecute(ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
        Dim info As New ProcessStartInfo("xdg-open", """" & lpFile & """") With {.UseShellExecute = False, .WorkingDirectory = lpDirectory}
        Try
            Process.Start(info)
            Return 33
        Catch ex As ComponentModel.Win32Exception
            Return 31
        End Try
    End Function

    ' The form's show state and normal (restored) bounds, in pixels.
    Public Function GetWindowPlacement(ByVal hwnd As Integer, ByRef lpwndpl As WINDOWPLACEMENT) As Integer
        Dim frm As Form = TryCast(Control.FromHandle(New IntPtr(hwnd)), Form)
        If frm Is Nothing Then Return 0
        Dim rc As Drawing.Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
        lpwndpl.showCmd = If(frm.WindowState = FormWindowState.Maximized, 3, If(frm.WindowState = FormWindowState.Minimized, 2, 1))
        lpwndpl.rcNormalPosition.Left = rc.Left
        lpwndpl.rcNormalPosition.Top = rc.Top
        lpwndpl.rcNormalPosition.Right = rc.Right
        lpwndpl.rcNormalPosition.Bottom = rc.Bottom
        Return 1
    End Function

End Module
