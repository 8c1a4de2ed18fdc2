' Stand-in for the racing association's web site, which can't be reached here. It serves on
' 127.0.0.1 the pages the program reads, built from a race-card file, and answers proxy-style
' requests (GET http://jra.jp/...) as well as plain paths, so the program's own URL stays as written
' and http_proxy points it here.
'   mono jra.exe card.txt 8080
Public Module Program

    Public Sub Main(ByVal args As String())
        If args.Length <> 2 Then
            Console.Error.WriteLine("usage: jra.exe CARD PORT")
            Environment.Exit(2)
        End If
        Card.Read(args(0))
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CInt(args(1)))
        listener.Start()
        Console.WriteLine("listening on http://127.0.0.1:{0}/ with {1}", args(1), args(0))
        Do
            Dim client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub(state) Serve(client, args(0)))
        Loop
    End Sub

    ' One request a connection: the request line, the headers, a form body, then the page.
    Private Sub Serve(ByVal client As Net.Sockets.TcpClient, ByVal cardPath As String)
        Using client
            Dim stream As Net.Sockets.NetworkStream = client.GetStream()
            Dim reader As New IO.StreamReader(stream, Text.Encoding.ASCII)
            Dim request As String() = reader.ReadLine().Split(" "c)
            Dim lngLength As Integer = 0
            Dim strHeader As String = reader.ReadLine()
            Do While strHeader <> ""
                If strHeader.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then lngLength = CInt(strHeader.Substring(15).Trim())
                strHeader = reader.ReadLine()
            Loop
            Dim body(lngLength - 1) As Char
            Dim lngRead As Integer = 0
            Do While lngRead < lngLength
                lngRead += reader.Read(body, lngRead, lngLength - lngRead)
            Loop
            Dim strPath As String = request(1)
            If strPath.StartsWith("http://") Then strPath = New Uri(strPath).AbsolutePath
            Dim lngStatus As Integer = 200
            Dim strPage As String
            If request(0) = "GET" AndAlso strPath = "/sitemap/index.html" Then
                strPage = Pages.SiteMap()
            ElseIf request(0) = "POST" AndAlso strPath = "/JRADB/accessD.html" Then
                strPage = Pages.Page(Card.Read(cardPath), FormValue(New String(body), "cname"))
            Else
                lngStatus = 404
                strPage = "<html><body><h1>Not Found</h1></body></html>"
            End If
            Dim content As Byte() = Text.Encoding.UTF8.GetBytes(strPage)
            Dim head As Byte() = Text.Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 {0} {1}" & vbCrLf & "Content-Type: text/html; charset=utf-8" & vbCrLf &
                "Content-Length: {2}" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf, lngStatus, If(lngStatus = 200, "OK", "Not Found"), content.Length))
            stream.Write(head, 0, head.Length)
            stream.Write(content, 0, content.Length)
        End Using
    End Sub

    Private Function FormValue(ByVal strForm As String, ByVal strName As String) As String
        For Each pair As String In strForm.Split("&"c)
            Dim lngEqual As Integer = pair.IndexOf("="c)
            If lngEqual > 0 AndAlso pair.Substring(0, lngEqual) = strName Then Return Uri.UnescapeDataString(pair.Substring(lngEqual + 1).Replace("+", " "))
        Next
        Return ""
    End Function

End Module
