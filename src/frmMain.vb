Imports MSHTML
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Keeps no scraped data in its own fields; every parse step writes into module-level globals, so
''' each later step reads what the earlier ones left there, and the order of calls in
''' cmdPickUp_Click matters.
''' </summary>
Friend Class frmMain
	'INIファイルの場所
	Private m_strIniPath As String
	
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Any runtime error jumps to L0, which shows a message and skips whatever setup had not yet
	''' run, so a failure in IniData_Get also leaves the script prefix and the search flags unset.
	''' </summary>
	Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo L0
		
		'フォーム初期化
		Me.Icon = My.Resources.PogPickUp
		
		'各変数初期化
		g_typMalloc.Initialize()
		' These flags record which global arrays have been allocated; Array_Erase frees only what
		' is flagged, so they must start False before the first search.
		g_typMalloc.bolOwner(0) = False
		g_typMalloc.bolOwner(1) = False
		g_typMalloc.bolKaisai = False
		g_typMalloc.bolRace = False
		g_typMalloc.bolHorse = False
		
		'ログの設定
		With My.Application.Log.DefaultFileLogWriter
			' The application log is written as a comma-separated file next to the executable,
			' flushed after every entry so that nothing is lost if the program ends abruptly.
			.Location = Logging.LogFileLocation.Custom		'位置はカスタム
			.CustomLocation = My.Application.Info.DirectoryPath	'パスはアプリケーションのディレクトリ
			.Delimiter = ","								'CSV形式
			.AutoFlush = True								'ファイルに直ちにライトバック
            .Encoding = g_SJIS	'エンコードを日本語に設定
        End With
		
		'INIファイルの場所を保存しておく
        Dim strAppPath As String
        strAppPath = My.Application.Info.DirectoryPath

        ' The folder path normally has no trailing backslash, but a drive root does, so one is
        ' added only when missing to avoid doubling it.
        If Strings.Right(strAppPath, 1) <> "\" Then
            strAppPath = strAppPath & "\"
        End If

        ' Must be set before IniData_Get below, which reads every value from this path.
        m_strIniPath = strAppPath & "ppu.ini"
		
		'Iniデータ取得
		Call IniData_Get()
		
		'グローバル変数初期化
		g_strActionHeader = "javascript:"
		' With g_bolPick False the quit button closes the form; Button_Set turns it True while a
		' search runs so the same button stops the search instead.
		g_bolPick = False
		g_bolStop = False
		
		Exit Sub
		
L0: 
		' Error_Output also resets the cursor and status labels, so the form is still usable after
		' a failed load.
		Call Error_Output("フォームロードエラーです。", "初期起動処理", "frmMain_Load")
	End Sub
	
	''' <summary>
	''' Shared failure report: restores the normal cursor, marks the search as stopped in lblState,
	''' puts the message in lblResult, shows a critical box titled with the Japanese step name, and
	''' logs the message with a timestamp and the English routine name. Callers then return False;
	''' each caller above them just jumps to its exit label, so one failure shows one box.
	''' </summary>
	Private Sub Error_Output(ByRef strMessage As String, ByRef strFunctionName As String, ByRef strFunctionNameEng As String)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		lblState.Text = "検索中止"
		lblResult.Text = strMessage
		MsgBox(strMessage, MsgBoxStyle.Critical, "POG Pick Up - " & strFunctionName & " - 検索中止")
		My.Application.Log.WriteEntry(Now.ToString & " [" & strFunctionNameEng & "] " & strMessage, TraceEventType.Error)
	End Sub
	
	''' <summary>
	''' Same as Error_Output but with an information box and an information log level; the parse and
	''' load steps use it when the quit button has set g_bolStop, so a cancellation is not reported
	''' as an error.
	''' </summary>
	Private Sub Info_Output(ByRef strMessage As String, ByRef strFunctionName As String, ByRef strFunctionNameEng As String)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		lblState.Text = "検索中止"
		lblResult.Text = strMessage
		MsgBox(strMessage, MsgBoxStyle.Information, "POG Pick Up - " & strFunctionName & " - 検索中止")
		My.Application.Log.WriteEntry(Now.ToString & " [" & strFunctionNameEng & "] " & strMessage, TraceEventType.Information)
	End Sub
	
	''' <summary>
	''' Reads each setting with a default for missing keys: empty list paths, unchecked boxes, all
	''' option codes 0, and a form of 10905 by 8790 twips at the top-left corner. String values go
	''' through a 256-character buffer, so a longer stored path comes back cut short.
	''' </summary>
	Private Sub IniData_Get()
		Dim Dummy As Integer
		Dim strGet0 As New System.Text.StringBuilder(256)
		Dim strGet1 As New System.Text.StringBuilder(256)
		
		'PO馬一覧テキストの取得
		Dummy = GetPrivateProfileString("PPU", "PoListA", "", strGet0, strGet0.Capacity, m_strIniPath)
		txtPoList(0).Text = strGet0.ToString()
		Dummy = GetPrivateProfileString("PPU", "PoListB", "", strGet1, strGet1.Capacity, m_strIniPath)
		txtPoList(1).Text = strGet1.ToString()
		
		' The stored integer becomes a CheckState directly: 0 unchecked, 1 checked, 2
		' indeterminate; HorseList_Get treats only Checked as selected.
		cbxPoList(0).CheckState = GetPrivateProfileInt("PPU", "CheckBoxA", 0, m_strIniPath)
		cbxPoList(1).CheckState = GetPrivateProfileInt("PPU", "CheckBoxB", 0, m_strIniPath)
		
		'データの並び順を取得
		g_lngSort = GetPrivateProfileInt("PPU", "Sort", 0, m_strIniPath)
		'表示形式を取得
		g_lngFormat = GetPrivateProfileInt("PPU", "Format", 0, m_strIniPath)
		'開催場所の並び順を取得
		g_lngOrder = GetPrivateProfileInt("PPU", "Order", 0, m_strIniPath)
		'馬主名・騎手名・馬名の並び順を取得
		g_lngOwnerName = GetPrivateProfileInt("PPU", "OwnerName", 0, m_strIniPath)
		'単語間にスペースを入れるかを取得
		g_lngSpace = GetPrivateProfileInt("PPU", "Space", 0, m_strIniPath)
		'馬主名の表示スペースを取得
		g_lngOwnerSpace = GetPrivateProfileInt("PPU", "OwnerSpace", 0, m_strIniPath)
		'フォーム位置を取得
        With Me
            ' Positions are stored in twips and converted to pixels here; at 15 twips per pixel
            ' the default width 10905 becomes 727 pixels and the default height 8790 becomes 586.
            .Left = CInt(VB6.TwipsToPixelsX(GetPrivateProfileInt("Form", "left", 0, m_strIniPath)))
            .Width = CInt(VB6.TwipsToPixelsX(GetPrivateProfileInt("Form", "Width", 10905, m_strIniPath)))
            .Top = CInt(VB6.TwipsToPixelsY(GetPrivateProfileInt("Form", "Top", 0, m_strIniPath)))
            .Height = CInt(VB6.TwipsToPixelsY(GetPrivateProfileInt("Form", "Height", 8790, m_strIniPath)))
            ' The stored number is cast to FormWindowState (0 normal, 1 minimized, 2 maximized),
            ' so the form reopens in the state it was closed in.
            .WindowState = GetPrivateProfileInt("Form", "WindowState", 0, m_strIniPath)
        End With
		
	End Sub
	
	''' <summary>
	''' Lays out the controls in twips relative to the client area: buttons anchored to the right
	''' and bottom edges with 120-twip margins, text boxes stretched to fill the rest. On Error
	''' Resume Next lets the layout carry on if a size cannot be set.
	''' </summary>
	Private Sub frmMain_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		On Error Resume Next
		
		Dim lngIndex As Integer
		
		With Me
			' A minimized form has a near-empty client area, so laying out now would produce
			' negative widths; layout waits for the restore.
			If .WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
			
            ' Enforces a minimum of 7200 by 3200 twips (480 by 213 pixels at 15 twips per pixel);
            ' setting Width or Height raises Resize again, which then lays out at the new size.
            If VB6.PixelsToTwipsX(.Width) < 7200 Then .Width = CInt(VB6.TwipsToPixelsX(7200))
            If VB6.PixelsToTwipsY(.Height) < 3200 Then .Height = CInt(VB6.TwipsToPixelsY(3200))

        End With
		
		For lngIndex = 0 To 1
            ' Each row is laid out right to left: the open button sits 120 twips from the right
            ' edge, the browse button just left of it, and the list path box ends 2745 twips
            ' before the browse button. With a 10800-twip client and two 900-twip buttons: 9780,
            ' then 8880, then a box width of 6135.
            Me.cmdPoListExe.Item(lngIndex).Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(cmdPoListExe(lngIndex).Width) - 120))
            Me.cmdPoListRef.Item(lngIndex).Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(cmdPoListExe(lngIndex).Left) - VB6.PixelsToTwipsX(cmdPoListRef(lngIndex).Width)))
            ' Uses the browse button's Left set on the previous line, so these three assignments
            ' must stay in this order.
            Me.txtPoList(lngIndex).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(cmdPoListRef(lngIndex).Left) - 2745))
        Next lngIndex
        
        With Me.txtPickList
            ' The result box fills down to 800 twips above the bottom, which leaves room for the
            ' button row and the status labels below it.
            .Height = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Top) - 800))
            .Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(.Left) - 120))
        End With

        With Me.cmdQuit
            ' The bottom buttons are chained right to left: quit at the corner, copy 225 twips
            ' left of quit, pick-up 225 twips left of copy, each reading the Left just set above
            ' it.
            .Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Height) - 120))
            .Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(.Width) - 120))
        End With

        With Me.cmdCopy
            .Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Height) - 120))
            .Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(cmdQuit.Left) - VB6.PixelsToTwipsX(.Width) - 225))
        End With

        With Me.cmdPickUp
            .Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Height) - 120))
            .Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(cmdCopy.Left) - VB6.PixelsToTwipsX(.Width) - 225))
        End With

        With Me.lblResult
            .Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Height) - 160))
            ' The result label stretches from its left edge to 4560 twips before the right edge,
            ' which keeps it clear of the three bottom buttons.
            .Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.ClientRectangle.Width) - VB6.PixelsToTwipsX(.Left) - 4560))
        End With

        With Me.lblState
            .Top = CInt(VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.ClientRectangle.Height) - VB6.PixelsToTwipsY(.Height) - 210))
        End With
		
	End Sub
	
	''' <summary>
	''' Shared by both browse buttons; GetIndex tells which list row was clicked. Errors are
	''' swallowed by the empty L0 handler.
	''' </summary>
	Private Sub cmdPoListRef_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPoListRef.Click
		Dim Index As Short = cmdPoListRef.GetIndex(eventSender)
		On Error GoTo L0
		
		Dim strCurrent As String
		
		strCurrent = txtPoList(Index).Text
        ' The name is cleared before showing the dialog so that a cancel leaves it empty, which
        ' the check below treats as keep the previous path.
        dlgPoListOpen.FileName = ""
        dlgPoListOpen.ShowDialog()
        txtPoList(Index).Text = dlgPoListOpen.FileName
        If txtPoList(Index).Text = "" Then
            txtPoList(Index).Text = strCurrent
        End If
		
		Exit Sub
		
L0: 
	End Sub
    
    ''' <summary>
    ''' Accepts only file drops; for any other data Effect stays None, so DragDrop is not raised.
    ''' </summary>
    Private Sub txtPoList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPoList.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    Private Sub txtPoList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtPoList.DragDrop
        Dim Index As Short = txtPoList.GetIndex(sender)

        ' FileDrop data is an array of paths; only the first dropped file is used, and it replaces
        ' the row's text.
        txtPoList(Index).Text = e.Data.GetData(DataFormats.FileDrop)(0)

    End Sub

	''' <summary>
	''' Opens the chosen list file with its associated program after the same path checks the search
	''' uses; code 2 means empty and 3 means not found.
	''' </summary>
	Private Sub cmdPoListExe_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPoListExe.Click
		Dim Index As Short = cmdPoListExe.GetIndex(eventSender)
		On Error GoTo L0
		
		Dim lngResult As Integer
		Dim strPath As String
		
		strPath = txtPoList(Index).Text
		lngResult = Path_Check(strPath)
		If lngResult = 2 Then
			Call Error_Output("PO馬一覧テキストが指定されていません。", "テキスト表示処理", "cmdPoListExe_Click")
			Exit Sub
		ElseIf lngResult = 3 Then 
			Call Error_Output("PO馬一覧テキストが見つかりません。" & vbNewLine & "[" & strPath & "]", "テキスト表示処理", "cmdPoListExe_Click")
			Exit Sub
		End If
		
        ' Show command 1 opens the window normally; the application folder is the working
        ' directory, and the returned handle is not examined.
        lngResult = ShellExecute(Me.Handle.ToInt32(), "open", txtPoList(Index).Text, vbNullString, My.Application.Info.DirectoryPath, 1)
		
		Exit Sub
		
L0: 
        Call Error_Output("テキストエディタ起動エラーです。", "テキスト表示処理", "cmdPoListExe_Click")
	End Sub
	
	''' <summary>
	''' Returns 2 for an empty path, 3 when Dir finds no matching file, and 1 otherwise; callers
	''' compare against these numbers directly.
	''' </summary>
	Private Function Path_Check(ByRef strPath As String) As Integer
		If strPath = "" Then
			Path_Check = 2
		ElseIf Dir(strPath) = "" Then 
			Path_Check = 3
		Else
			Path_Check = 1
		End If
	End Function
	
	''' <summary>
	''' Runs the search steps in a fixed order, each returning False on failure or when stopped,
	''' which jumps to L0 and skips the rest. Sorting must come before Entry_Check because the
	''' report lists meetings in array order.
	''' </summary>
	Private Sub cmdPickUp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPickUp.Click
		Call Button_Set(0)
		Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
		
		'PO馬一覧テキストの読み込み
		If Not HorseList_Get() Then GoTo L0
		
		'サイトマップの読み込み
		If Not SiteMap_Load() Then GoTo L0
		
		'各開催の並べ替え
		If Not Kaisai_Sort() Then GoTo L0
		
		'PO馬出走チェック
		If Not Entry_Check() Then GoTo L0
		
		'各PO馬出走結果出力
		If Not Entry_Output() Then GoTo L0
		' Only on success: the caret goes to the start of the new report and focus moves to it so
		' the first lines are in view.
		txtPickList.Select(0, 0)
		txtPickList.Focus()
		
' Reached on every path; Array_Erase frees this run's arrays so that the next run's ReDim Preserve
' calls start from empty arrays instead of keeping the old elements, and Button_Set(1) hands the
' controls back.
L0: 
		
		'配列消去
		Call Array_Erase()
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Call Button_Set(1)
	End Sub
	
	''' <summary>
	''' 0 puts the form in searching mode and 1 in idle mode. The loop covers both rows of the
	''' control arrays; the single buttons and flags are just set twice.
	''' </summary>
	Private Sub Button_Set(ByVal lngNum As Integer)
		Dim lngIndex As Integer
		
		For lngIndex = 0 To 1
			If lngNum = 0 Then
				Me.cmdPickUp.Enabled = False
				Me.cmdCopy.Enabled = False
                Me.cbxPoList(lngIndex).Enabled = False
				Me.txtPoList(lngIndex).Enabled = False
				Me.cmdPoListRef(lngIndex).Enabled = False
				Me.cmdPoListExe(lngIndex).Enabled = False
				Me.cmdQuit.Text = "中止"
				' g_bolStop is cleared only when a search starts, so a stop pressed during the
				' previous search cannot cancel the new one.
				g_bolPick = True
				g_bolStop = False
			ElseIf lngNum = 1 Then 
				Me.cmdPickUp.Enabled = True
				Me.cmdCopy.Enabled = True
                Me.cbxPoList(lngIndex).Enabled = True
				Me.txtPoList(lngIndex).Enabled = True
				Me.cmdPoListRef(lngIndex).Enabled = True
				Me.cmdPoListExe(lngIndex).Enabled = True
				Me.cmdQuit.Text = "終了"
				g_bolPick = False
			End If
		Next lngIndex
	End Sub
	
	''' <summary>
	''' For each list row, records whether it is checked and its path, then, for checked rows, reads
	''' the file into typOwnerArray. Fails with a message when a checked row has no path, a missing
	''' file, or no line in horse,owner form; unchecked rows keep an empty owner list.
	''' </summary>
	Private Function HorseList_Get() As Boolean
		Dim lngFile, lngIndex, lngRet, lngOwner As Integer
		Dim strHorseName, strOwnerName As String
		Dim strInput As String
		
		HorseList_Get = False
		lblState.Text = "検索開始"
		lblResult.Text = "PO馬一覧テキスト読み込み中・・・"
		
		' One file number serves every list because each file is closed before the next one is
		' opened.
		lngFile = FreeFile
		
		For lngIndex = 0 To UBound(g_typDraftArray)
            If cbxPoList(lngIndex).CheckState = System.Windows.Forms.CheckState.Checked Then
				g_typDraftArray(lngIndex).bolChecked = True
			Else
				g_typDraftArray(lngIndex).bolChecked = False
			End If
			
			g_typDraftArray(lngIndex).strListPath = txtPoList(lngIndex).Text
			g_typDraftArray(lngIndex).lngOwnerNameMax = 0
			
			If g_typDraftArray(lngIndex).bolChecked Then
				lngRet = Path_Check(g_typDraftArray(lngIndex).strListPath)
				If lngRet = 2 Then
					Call Error_Output("PO馬一覧テキストが指定されていません。", "PO馬一覧テキスト読み込み処理", "HorseList_Get")
					GoTo L0
				ElseIf lngRet = 3 Then 
					Call Error_Output("PO馬一覧テキストが見つかりません。" & vbNewLine & "[" & g_typDraftArray(lngIndex).strListPath & "]", "PO馬一覧テキスト読み込み処理", "HorseList_Get")
					GoTo L0
				End If
				
				FileOpen(lngFile, g_typDraftArray(lngIndex).strListPath, OpenMode.Input)
				
				lngOwner = 0
				While Not EOF(lngFile)
					strInput = ""
					strInput = LineInput(lngFile)
					' Lines without a comma are skipped silently; at least one valid line is
					' required per checked list (checked after the loop).
					If strInput Like "*,*" Then
						lngRet = InStr(strInput, ",")
						' The split is at the first comma, so the owner may contain commas:
						' "ABC,DE,F" gives comma position 4, horse Left 3 = "ABC", owner Right(8 -
						' 4 = 4) = "DE,F".
						strHorseName = Strings.Left(strInput, lngRet - 1)
						strOwnerName = Strings.Right(strInput, Len(strInput) - lngRet)
						' Grows the owner array by one for each accepted line; the flag set next
						' lets Array_Erase know there is something to free.
						ReDim Preserve g_typDraftArray(lngIndex).typOwnerArray(lngOwner)
						g_typMalloc.bolOwner(lngIndex) = True
						g_typDraftArray(lngIndex).typOwnerArray(lngOwner).strHorseName = strHorseName
						g_typDraftArray(lngIndex).typOwnerArray(lngOwner).strOwnerName = strOwnerName
						' Width is measured in Shift-JIS bytes, so a full-width character counts 2
						' and an ASCII one 1; the largest value becomes the padding target in
						' Space_Pad.
						lngRet = g_SJIS.GetByteCount(strOwnerName)
						If g_typDraftArray(lngIndex).lngOwnerNameMax < lngRet Then
							g_typDraftArray(lngIndex).lngOwnerNameMax = lngRet
						End If
						
						lngOwner = lngOwner + 1
						' Yields to the message loop every 10 entries; no stop check is made while
						' reading lists.
						If lngOwner Mod 10 = 0 Then
							Call Timer_Wait()
						End If
					End If
				End While
				FileClose(lngFile)
				
				' A checked list that yielded no entries stops the search.
				If lngOwner = 0 Then
					Call Error_Output("PO馬一覧テキストを「*,*」の書式で書いてください。" & vbNewLine & "[" & g_typDraftArray(lngIndex).strListPath & "]", "PO馬一覧テキスト読み込み処理", "HorseList_Get")
					GoTo L0
				End If
			End If
		Next lngIndex
		
		HorseList_Get = True
		
L0: 
		
	End Function
	
	''' <summary>
	''' Every wait and long loop in the search calls this: DoEvents lets the quit button click and
	''' the browser's progress events run, which is how g_bolStop and g_lngLoadCompleted change
	''' while a routine is looping, and the 10 ms sleep keeps the polling from spinning the CPU.
	''' </summary>
	Private Sub Timer_Wait()
		System.Windows.Forms.Application.DoEvents()
		Sleep(10)
	End Sub
	
	''' <summary>
	''' Loads the site map in two phases: wait for the browser's completion signal, then poll the
	''' body HTML until it contains a known notice text, checking for a stop request and for error
	''' pages on each pass. No timeout applies here. On success, returns whatever the rest of the
	''' chain, started by SiteMap_Parse, returns.
	''' </summary>
	Private Function SiteMap_Load() As Boolean
		Dim strNavi As String
		
		SiteMap_Load = False
		' Cleared before Navigate so that a completion signal left over from an earlier page is
		' not taken for this one.
		g_lngLoadCompleted = 0
		strNavi = ""
		
		lblResult.Text = "サイトマップ読み込み中・・・"
		
		WebBrowser1.Navigate(New Uri("http://jra.jp/sitemap/index.html"))
		
		Do 
			Call Timer_Wait()
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、サイトマップの読み込みを中止しました。", "サイトマップ読み込み処理", "SiteMap_Load")
				GoTo L0
			End If
		Loop While g_lngLoadCompleted = 0
		
		' Only a negative value takes this branch; the shown handler sets only 1.
		If g_lngLoadCompleted < 0 Then
			Call Error_Output("サイトマップの読み込みエラーです。", "サイトマップ読み込み処理", "SiteMap_Load")
		Else
			Do 
				Call Timer_Wait()
				' The body can still be Nothing while the document is built; then strNavi keeps
				' its previous value (empty on the first pass) and the wait just continues.
				If WebBrowser1.Document.Body Is Nothing = False Then
					strNavi = WebBrowser1.Document.Body.OuterHtml
				End If
				
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、サイトマップの読み込みを中止しました。", "サイトマップ読み込み処理", "SiteMap_Load")
					GoTo L0
				End If
				' Checked on every pass so that a connection failure or site error page ends the
				' wait with a message instead of looping for ever.
				If Not ErrorPage_Check(strNavi) Then GoTo L0
			Loop Until InStr(strNavi, "ＪＲＡからのお願い・お知らせ") > 0
			
			SiteMap_Load = SiteMap_Parse()
		End If
		
L0: 
		
	End Function
	
	''' <summary>
	''' Finds the first anchor whose text is exactly the entry-table link text, keeps its
	''' doAction(...) call in g_strShutsubaAction, and moves on to ShutsubaTop_Load. Unexpected
	''' exceptions go to the log with full details.
	''' </summary>
	Private Function SiteMap_Parse() As Boolean
		Dim lngIndex As Integer
		Dim varA As IHTMLElementCollection = Nothing
		Dim varAnchor As HTMLAnchorElement = Nothing
		
		SiteMap_Parse = False
		g_strShutsubaAction = ""
		
		Try
			' The MSHTML document is reached through DomDocument and cast to the
			' element-collection interface so that items can be read by index.
			varA = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("A"), IHTMLElementCollection)
			If varA.length = 0 Then
				Call Error_Output("Aタグ一括取得エラーです。", "サイトマップ解析処理", "SiteMap_Parse")
				GoTo L0
			End If
			
			For lngIndex = 0 To varA.length - 1
                ' item takes an optional second argument for COM; Missing.Value leaves it
                ' unspecified, so the call returns the element at that index.
                varAnchor = CType(varA.item(lngIndex, System.Reflection.Missing.Value), HTMLAnchorElement)
                If varAnchor Is Nothing Then
                    Call Error_Output("Aタグ取得エラーです。", "サイトマップ解析処理", "SiteMap_Parse")
                    GoTo L0
                End If
				
				' The match is on the whole visible text; Exit For keeps the first match.
				If varAnchor.innerText = "出馬表" Then
					g_strShutsubaAction = DoAction_Get(varAnchor.outerHTML)
					Exit For
				End If
                
                ' Yields and checks for a stop every 5 anchors (indexes 0, 5, 10, ...).
                If lngIndex Mod 5 = 0 Then
                    Call Timer_Wait()
                    If g_bolStop Then
                        Call Info_Output("中止ボタン押下により、サイトマップの解析を中止しました。", "サイトマップ解析処理", "SiteMap_Parse")
                        GoTo L0
                    End If
                End If

			Next lngIndex
			
			Call Timer_Wait()
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、サイトマップの解析を中止しました。", "サイトマップ解析処理", "SiteMap_Parse")
				GoTo L0
			End If
			
			' The next page is opened from here, so the site map document must still be loaded
			' when ShutsubaTop_Load runs its script.
			If Not ShutsubaTop_Load() Then GoTo L0
			
			SiteMap_Parse = True
			
		Catch ex As Exception
			' The dialog only points to the log file; the next line writes the full exception text
			' there.
			Call Error_Output("予期せぬエラーです。詳しくはPogPickUp.logをご覧下さい。", "サイトマップ解析処理", "SiteMap_Parse")
			My.Application.Log.WriteEntry(Now.ToString & " [" & "SiteMap_Parse" & "] " & ex.ToString, TraceEventType.Error)
		End Try
		
L0: 
		' Releases the COM references still held when the function exits, on every path. Elements
		' that are not COM objects (the browser stand-in's) hold none.
		If varAnchor Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varAnchor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varAnchor)
		If varA Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varA) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varA)
	End Function
	
	''' <summary>
	''' Cuts the doAction call out of an HTML fragment, from the "doAction" name through the first
	''' ")" after it. For "ab doAction(1) x" the name starts at 4 and ")" is at 14, so Mid takes 14
	''' - 4 + 1 = 11 characters: "doAction(1)". Returns an empty string, after showing an error,
	''' when either part is missing.
	''' </summary>
	Private Function DoAction_Get(ByRef strSource As String) As String
		Dim lngStart, lngEnd As Integer
		Dim strAction As String
		
		DoAction_Get = ""
		strAction = ""
		
		lngStart = InStr(strSource, "doAction")
		If lngStart > 0 Then
			' The search for ")" starts at the name, so parentheses earlier in the fragment are
			' ignored; when the name is absent lngEnd stays 0 and the check below reports it.
			lngEnd = InStr(lngStart, strSource, ")")
		End If
		If lngStart = 0 Or lngEnd = 0 Then
			Call Error_Output("doActionメソッドが見つかりません。", "doActionメソッド取得処理", "DoAction_Get")
		Else
			' Callers later wrap the result as "javascript:" & result & ";" to run it in the
			' current page.
			strAction = Mid(strSource, lngStart, lngEnd - lngStart + 1)
			If strAction = "" Then
				Call Error_Output("doActionメソッドが見つかりません。", "doActionメソッド取得処理", "DoAction_Get")
			Else
				DoAction_Get = strAction
			End If
		End If
	End Function
	
	''' <summary>
	''' Opens the meeting-selection page by running the site map's doAction script, then waits as
	''' SiteMap_Load does, but gives up 30 seconds after the load signal if the page's instruction
	''' text never appears, reporting that the entry tables may not be published yet. A negative
	''' load status exits with False and no message.
	''' </summary>
	Private Function ShutsubaTop_Load() As Boolean
		Dim datPush As Date
		Dim strNavi As String
		
		ShutsubaTop_Load = False
		g_lngLoadCompleted = 0
		strNavi = ""
		
		lblResult.Text = "出馬表（開催選択）読み込み中・・・"
		
		' Navigating to a javascript: address runs the script inside the currently loaded
		' document, so this works only while the page that supplied the action is still displayed.
		WebBrowser1.Navigate(New Uri(g_strActionHeader & g_strShutsubaAction & ";"))
		
		Do 
			Call Timer_Wait()
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、出馬表（開催選択）の読み込みを中止しました。", "出馬表（開催選択）読み込み処理", "ShutsubaTop_Load")
				GoTo L0
			End If
		Loop While g_lngLoadCompleted = 0
		
		' Returns False without its own message, ending the chain above.
		If g_lngLoadCompleted < 0 Then
			Exit Function
		End If
		
		' The 30-second limit starts after the load signal, not at Navigate.
		datPush = DateAdd(DateInterval.Second, 30, Now)
		
		Do 
			Call Timer_Wait()
			If WebBrowser1.Document.Body Is Nothing = False Then
				strNavi = WebBrowser1.Document.Body.OuterHtml
			End If
			
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、出馬表（開催選択）の読み込みを中止しました。", "出馬表（開催選択）読み込み処理", "ShutsubaTop_Load")
				GoTo L0
			End If
			If Not ErrorPage_Check(strNavi) Then GoTo L0
			If InStr(strNavi, "ご覧になりたいレースのボタンをクリックしてください。") > 0 Then Exit Do
			
			' Compare returns a negative value once the deadline is earlier than now, meaning the
			' limit has passed.
			If DateTime.Compare(datPush, Now) < 0 Then
				Me.Cursor = System.Windows.Forms.Cursors.Default
				cmdQuit.Focus()
				lblResult.Text = "JRA公式サイトに出馬表が登録されているか確認して下さい。"
				MsgBox("JRA公式サイトに出馬表が登録されていない可能性があります。" & vbNewLine & "出馬表が登録されているか確認して下さい。", MsgBoxStyle.Information, "POG Pick Up - 出馬表（開催選択）読み込み処理 - 確認")
				My.Application.Log.WriteEntry(Now.ToString & " [" & "ShutsubaTop_Load" & "] JRA公式サイトに出馬表が登録されていない可能性があります。出馬表が登録されているか確認して下さい。", TraceEventType.Information)
				GoTo L0
			End If
			
		Loop 
		
		If Not ShutsubaTop_Parse() Then GoTo L0
		
		ShutsubaTop_Load = True
		
L0: 
		
	End Function
	
	''' <summary>
	''' Collects the meetings from the day tables: a table qualifies when its class is "kaisaiDay"
	''' plus one digit, its height attribute is "48" and its text contains 回. The first TH gives the
	''' date; each TD whose text matches the meeting pattern adds one g_typKaisaiArray entry with
	''' name, course, date and doAction. At least one meeting is required before Kaisai_Load runs.
	''' </summary>
	Private Function ShutsubaTop_Parse() As Boolean
		Dim lngIndexT As Integer
		Dim lngIndexD As Integer
		Dim strInnerText As String
		Dim varTableList As IHTMLElementCollection = Nothing
		Dim varTable As HTMLTable
		Dim datDate As Date
		Dim varTH As IHTMLElementCollection = Nothing
		Dim varTD As IHTMLElementCollection = Nothing
		Dim varHeader As HTMLTableCell
		Dim varData As HTMLTableCell
		Dim lngKaisai As Integer
		
		ShutsubaTop_Parse = False
		varTable = Nothing
		varHeader = Nothing
		varData = Nothing
		lngKaisai = 0
		
		Try
			varTableList = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("table"), IHTMLElementCollection)
			If varTableList.length = 0 Then
				Call Error_Output("TABLEタグ一括取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
				GoTo L0
			End If
			
			For lngIndexT = 0 To varTableList.length - 1
				varTable = CType(varTableList.item(lngIndexT, System.Reflection.Missing.Value), HTMLTable)
				If varTable Is Nothing Then
					Call Error_Output("TABLEタグ取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
					GoTo L0
				End If
				
				' # in Like matches one digit, so "kaisaiDay1" qualifies and "kaisaiDay12" does
				' not; And evaluates all three tests.
				If varTable.className Like "kaisaiDay#" And varTable.height = "48" And InStr(varTable.innerText, "回") > 0 Then
					
					varTH = varTable.getElementsByTagName("TH")
					If varTH.length = 0 Then
						Call Error_Output("THタグ一括取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
						GoTo L0
					End If
					varHeader = CType(varTH.item(0, System.Reflection.Missing.Value), HTMLTableCell)
					If varHeader Is Nothing Then
						Call Error_Output("THタグ取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
						GoTo L0
					End If
					' Parentheses around the argument pass a copy of the property value to the
					' ByRef parameter; Date_Get reports its own error, so only the jump is needed
					' here.
					If Date_Get((varHeader.innerText), datDate) = False Then GoTo L0
					
					varTD = varTable.getElementsByTagName("TD")
					If varTD.length = 0 Then
						Call Error_Output("TDタグ一括取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
						GoTo L0
					End If
					
					For lngIndexD = 0 To varTD.length - 1
						varData = CType(varTD.item(lngIndexD, System.Reflection.Missing.Value), HTMLTableCell)
						If varData Is Nothing Then
							Call Error_Output("TDタグ取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
							GoTo L0
						Else
							' The two patterns accept a one- or two-digit day: "1回中山3日" and
							' "1回中山10日" both match, while other cells in the table are skipped.
							If varData.innerText Like "#回??#日" Or varData.innerText Like "#回??##日" Then
								ReDim Preserve g_typKaisaiArray(lngKaisai)
								g_typKaisaiArray(lngKaisai).strKaisaiName = varData.innerText
								g_typMalloc.bolKaisai = True
								
								' The course is the two characters after 回, so "1回中山3日" gives
								' "中山"; OrderNorth_Set and OrderDefault_Set compare against
								' exactly such names.
								strInnerText = Course_Get((varData.innerText))
								If strInnerText = "" Then GoTo L0
								g_typKaisaiArray(lngKaisai).strCourseName = strInnerText
								' "m/d" gives month and day without leading zeros, e.g. 3/5; this
								' text is what Entry_Check prints in each race header.
								g_typKaisaiArray(lngKaisai).strDate = VB6.Format(datDate, "m/d")
								g_typKaisaiArray(lngKaisai).datDate = datDate
								
								' Uses the cell's HTML, not its text, because the doAction call
								' sits in the link markup.
								strInnerText = DoAction_Get((varData.innerHTML))
								If strInnerText = "" Then GoTo L0
								g_typKaisaiArray(lngKaisai).strAction = strInnerText
								
								lngKaisai = lngKaisai + 1
							End If
						End If
                        
                        ' Yields and checks for a stop after every TD of a qualifying table, in
                        ' addition to the every-fifth-table check below.
                        Call Timer_Wait()
                        If g_bolStop Then
                            Call Info_Output("中止ボタン押下により、出馬表（開催選択）の解析を中止しました。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
                            GoTo L0
                        End If
					Next lngIndexD
				End If

                If lngIndexT Mod 5 = 0 Then
                    Call Timer_Wait()
                    If g_bolStop Then
                        Call Info_Output("中止ボタン押下により、出馬表（開催選択）の解析を中止しました。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
                        GoTo L0
                    End If
                End If

			Next lngIndexT
			
			Call Timer_Wait()
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、出馬表（開催選択）の解析を中止しました。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
				GoTo L0
			End If
			
			' No qualifying cell on the page means there is nothing to search, so the run stops
			' here.
			If lngKaisai < 1 Then
				Call Error_Output("開催情報取得エラーです。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
				GoTo L0
			End If
			
			' Per-meeting loading starts only after every meeting has been collected, since
			' Kaisai_Load walks the finished array.
			If Not Kaisai_Load() Then GoTo L0
			
			ShutsubaTop_Parse = True
			
		Catch ex As Exception
			Call Error_Output("予期せぬエラーです。詳しくはPogPickUp.logをご覧下さい。", "出馬表（開催選択）解析処理", "ShutsubaTop_Parse")
			My.Application.Log.WriteEntry(Now.ToString & " [" & "ShutsubaTop_Parse" & "] " & ex.ToString, TraceEventType.Error)
		End Try
		
L0: 
		If varData Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varData) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varData)
		If varTD Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTD) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTD)
		If varHeader Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varHeader) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varHeader)
		If varTH Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTH) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTH)
		If varTable Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTable) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTable)
		If varTableList Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTableList) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTableList)
	End Function
	
	''' <summary>
	''' Reads month and day from header text such as "3月15日": the text before 月 is the month and the
	''' text between 月 and 日 is the day, combined with the current year, so a date in another year
	''' still gets this year. Text that DateValue cannot parse raises an exception, which the
	''' caller's Catch logs.
	''' </summary>
	Private Function Date_Get(ByRef strSource As String, ByRef datDate As Date) As Boolean
		Dim lngIndex1, lngIndex2 As Integer
		Dim strMonth, strDay As String
		
		Date_Get = False
		
		lngIndex1 = InStr(strSource, "月")
		lngIndex2 = InStr(strSource, "日")
		
		If lngIndex1 = 0 Or lngIndex2 = 0 Then
			Call Error_Output("日付の記述が見つかりません。", "日付取得処理", "Date_Get")
		Else
			strMonth = Strings.Left(strSource, lngIndex1 - 1)
			strDay = Mid(strSource, lngIndex1 + 1, lngIndex2 - lngIndex1 - 1)
			' For "3月15日" the month is Left(s, 2 - 1) = "3" and the day is Mid(s, 3, 5 - 2 - 1) =
			' "15".
			datDate = DateValue(VB6.Format(Now, "yyyy") & "/" & strMonth & "/" & strDay)
			Date_Get = True
		End If
		
	End Function
	
	''' <summary>
	''' Returns the two characters after the first 回, or an empty string after an error message when
	''' there is no 回 or nothing follows it.
	''' </summary>
	Private Function Course_Get(ByRef strSource As String) As String
		Dim lngIndex As Integer
		Dim strCourse As String
		
		Course_Get = ""
		
		lngIndex = InStr(strSource, "回")
		
		If lngIndex = 0 Then
			Call Error_Output("開催の記述が見つかりません。", "開催場名取得処理", "Course_Get")
		Else
			' Mid returns fewer characters without error when the text is shorter, so only a 回 at
			' the very end gives the empty result.
			strCourse = Mid(strSource, lngIndex + 1, 2)
			If strCourse = "" Then
				Call Error_Output("開催の記述が見つかりません。", "開催場名取得処理", "Course_Get")
			Else
				Course_Get = strCourse
			End If
		End If
	End Function
	
	''' <summary>
	''' For each meeting in array order, runs its doAction, waits for the load signal, then polls
	''' until the body shows the page is for that meeting, parses it with Kaisai_Parse and moves on.
	''' After the last meeting the all-races pages are loaded by Race_Load, whose result becomes
	''' this function's result.
	''' </summary>
	Private Function Kaisai_Load() As Boolean
		Dim lngIndex As Integer
		Dim strNavi As String
		
		Kaisai_Load = False
		For lngIndex = 0 To UBound(g_typKaisaiArray)
			g_lngLoadCompleted = 0
			strNavi = ""
			
			lblResult.Text = "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）読み込み中・・・"
			
			' Each navigation runs in whatever page is current, which after the first meeting is
			' the previous meeting's page.
			WebBrowser1.Navigate(New Uri(g_strActionHeader & g_typKaisaiArray(lngIndex).strAction & ";"))
			
			Do 
				Call Timer_Wait()
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の読み込みを中止しました。", "出馬表（レース選択）読み込み処理", "Kaisai_Load")
					GoTo L0
				End If
			Loop While g_lngLoadCompleted = 0
			
			If g_lngLoadCompleted < 0 Then
				GoTo L0
			End If
			
			' The wait ends only when the meeting name occurs exactly twice in the body (Split
			' gives three pieces, UBound 2) and the withdrawal column text is present; a page
			' still showing another meeting fails the first test and keeps polling. No timeout
			' applies.
			Do 
				Call Timer_Wait()
				If WebBrowser1.Document.Body Is Nothing = False Then
					strNavi = WebBrowser1.Document.Body.OuterHtml
				End If
				
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の読み込みを中止しました。", "出馬表（レース選択）読み込み処理", "Kaisai_Load")
					GoTo L0
				End If
				If Not ErrorPage_Check(strNavi) Then GoTo L0
			Loop Until UBound(Split(strNavi, g_typKaisaiArray(lngIndex).strKaisaiName)) = 2 And InStr(strNavi, "出走取消") > 0
			
			' Any parse failure ends the loop; later meetings are left unloaded.
			If Not Kaisai_Parse(lngIndex) Then GoTo L0
		Next lngIndex
		
		Kaisai_Load = Race_Load()
		
L0: 
	End Function
	
	''' <summary>
	''' Two passes over the meeting page. First, the first TD of class header3Text whose first child
	''' is an anchor gives the all-races doAction, saved in strAction2. Second, the first table of
	''' class raceList gives one race per even row from 2 on: column 0 race number, 1 start time, 2
	''' race name, 4 distance, 5 surface, 6 field size. Races are appended in page order to
	''' typRaceArray.
	''' </summary>
	Private Function Kaisai_Parse(ByVal lngIndex As Integer) As Boolean
		Dim lngIndexT As Integer
		Dim lngIndexD As Integer
		Dim bolNew As Boolean
		Dim lngRaceIndex As Integer
		Dim varTable As HTMLTable
		Dim strInnerText As String
		Dim varTD As IHTMLElementCollection = Nothing
		Dim varTableList As IHTMLElementCollection = Nothing
		Dim varTR As IHTMLElementCollection = Nothing
		Dim varAnchorList As IHTMLElementCollection = Nothing
		Dim varCell As HTMLTableCell
		Dim varRow As HTMLTableRow = Nothing
		Dim varAnchor As HTMLAnchorElement = Nothing
		Dim varImage As HTMLImg = Nothing
		Dim varPhrase As HTMLPhraseElement = Nothing
		
		Kaisai_Parse = False
		varTable = Nothing
		varCell = Nothing
		varTD = Nothing
		lngRaceIndex = 0
		
		Try
			'全てのレースを表示対応版
			varTD = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("td"), IHTMLElementCollection)
			If varTD.length = 0 Then
				Call Error_Output("TDタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
				GoTo L0
			End If
			' Cleared first so that the check after the loop can tell whether a link was found on
			' this page.
			g_typKaisaiArray(lngIndex).strAction2 = ""
			For lngIndexT = 0 To varTD.length - 1
				varCell = CType(varTD.item(lngIndexT, System.Reflection.Missing.Value), HTMLTableCell)
				If varCell Is Nothing Then
					Call Error_Output("TDタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
					GoTo L0
				End If
				
				' The loop stops at the first such cell whose child is an A element; yields every
				' 5 cells.
				If varCell.className = "header3Text" Then
					varAnchor = CType(varCell.children(0), HTMLAnchorElement)
					If varAnchor Is Nothing Then
						Call Error_Output("Aタグ（すべてのレースを表示）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
						GoTo L0
					End If
					If varAnchor.tagName = "A" Then
						strInnerText = DoAction_Get((varAnchor.outerHTML))
						If strInnerText = "" Then GoTo L0
						g_typKaisaiArray(lngIndex).strAction2 = strInnerText
						Exit For
					End If
				End If
                
                If lngIndexT Mod 5 = 0 Then
                    Call Timer_Wait()
                    If g_bolStop Then
                        Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                        GoTo L0
                    End If
                End If

			Next lngIndexT
			If g_typKaisaiArray(lngIndex).strAction2 = "" Then
				Call Error_Output("「すべてのレースを表示」のdoActionメソッドが見つかりません。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
				GoTo L0
			End If
			
			varTableList = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("table"), IHTMLElementCollection)
			If varTableList.length = 0 Then
				Call Error_Output("TABLEタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
				GoTo L0
			End If
			For lngIndexT = 0 To varTableList.length - 1
				varTable = CType(varTableList.item(lngIndexT, System.Reflection.Missing.Value), HTMLTable)
				If varTable Is Nothing Then
					Call Error_Output("TABLEタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
					GoTo L0
				End If
				
				' Only the first raceList table is read; Exit For after its rows ends the table
				' loop.
				If varTable.className = "raceList" Then
					varTR = varTable.getElementsByTagName("TR")
					' At least 4 rows are required: the two header rows and one race with its
					' conditions row.
					If varTR Is Nothing = True Or varTR.length < 4 Then
						Call Error_Output("TRタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
						GoTo L0
					End If
					
					' Rows come in pairs, a race row followed by its conditions row, and the last
					' row is excluded, so 26 rows give lngIndexD = 2, 4, ..., 24, that is 12
					' races.
					For lngIndexD = 2 To varTR.length - 2 Step 2
						bolNew = False
						varRow = CType(varTR.item(lngIndexD, System.Reflection.Missing.Value), HTMLTableRow)
						If varRow Is Nothing Then
							Call Error_Output("TRタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						varTD = varRow.getElementsByTagName("TD")
						If varTD Is Nothing = True Or varTD.length < 7 Then
							Call Error_Output("TDタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						
						'レース番号
						varCell = CType(varTD.item(0, System.Reflection.Missing.Value), HTMLTableCell)
                        If varCell Is Nothing Or varCell.children.Length = 0 Then
                            Call Error_Output("TDタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                            GoTo L0
                        End If
						' The race slot is allocated only after the number cell is known to have
						' children; lngRaceIndex grows only at the end of a fully parsed row.
						ReDim Preserve g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex)
						g_typMalloc.bolRace = True
						
						varAnchorList = varCell.getElementsByTagName("A")
                        If varAnchorList Is Nothing = True Or varAnchorList.length < 1 Then
                            Call Error_Output("Aタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                            GoTo L0
                        End If

						varAnchor = CType(varAnchorList.item(0, System.Reflection.Missing.Value), HTMLAnchorElement)
                        If varAnchor Is Nothing Then
                            Call Error_Output("Aタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                            GoTo L0
                        End If
						
                        If varAnchor.children.Length = 0 Then
                            Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                            GoTo L0
                        End If
						
                        varImage = CType(varAnchor.children(0), HTMLImg)
                        If varImage Is Nothing Then
                            Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                            GoTo L0
                        End If
						
                        ' The race number is read from the image's alt text. When the first link's
                        ' image alt starts with the WIN5 mark, that link is a badge and the second
                        ' link's image holds the number instead.
                        If varImage.tagName = "IMG" Then
                            strInnerText = varImage.alt
                            If strInnerText = "" Then
                                Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                GoTo L0
                            End If
							
                            If Strings.Left(strInnerText, 4) = "ＷＩＮ５" Then
                                varAnchor = CType(varAnchorList.item(1, System.Reflection.Missing.Value), HTMLAnchorElement)
                                If varAnchor Is Nothing Then
                                    Call Error_Output("Aタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                    GoTo L0
                                End If
								
                                If varAnchor.children.Length = 0 Then
                                    Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                    GoTo L0
                                End If
								
                                varImage = CType(varAnchor.children(0), HTMLImg)
                                If varImage Is Nothing Then
                                    Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                    GoTo L0
                                End If
								
                                If varImage.tagName = "IMG" Then
                                    strInnerText = varImage.alt
                                    If strInnerText = "" Then
										Call Error_Output("IMGタグ（レース番号）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
										GoTo L0
									End If
								End If
							End If
							' Drops the alt text's last character and converts the rest to a
							' number: an alt of two digits plus one suffix character gives 11.
							' Entry_Check compares this number with 10.
							g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).lngRaceNumber = Strings.Left(strInnerText, Len(strInnerText) - 1)
						End If
						
						'発走時刻
						varCell = CType(varTD.item(1, System.Reflection.Missing.Value), HTMLTableCell)
						If varCell Is Nothing Then
							Call Error_Output("TDタグ（発走時刻）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						strInnerText = varCell.innerText
						If strInnerText = "" Then
							Call Error_Output("TDタグ（発走時刻）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strStartTime = strInnerText
						
						'レース名
						varCell = CType(varTD.item(2, System.Reflection.Missing.Value), HTMLTableCell)
						If varCell Is Nothing Then
							Call Error_Output("TDタグ（レース名）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						' The name cell has three shapes: a name element plus a grade image (name
						' with [ＧI], [ＧII] or [ＧIII] added), a name element alone (debut races
						' become 新馬, others keep the name and take conditions from the next row),
						' or plain text handled by NormalRaceName_Get.
						If varCell.hasChildNodes() = True And varCell.children.Length > 0 Then
							varPhrase = CType(varCell.children(0), HTMLPhraseElement)
							If varPhrase Is Nothing Then
								Call Error_Output("STRONGタグ（レース名）一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
								GoTo L0
							End If
							If varCell.children.Length > 1 Then
								varImage = CType(varCell.children(1), HTMLImg)
								If varImage Is Nothing Then
									Call Error_Output("IMGタグ（レース名）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
									GoTo L0
								End If
								strInnerText = GradeRaceKind_Get((varImage.alt))
								If strInnerText = "" Then GoTo L0
								g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName = varPhrase.innerText & strInnerText
							Else
								If InStr(varPhrase.innerText, "メイクデビュー") > 0 Then
									g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName = "新馬"
								Else
									g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName = varPhrase.innerText
									bolNew = True
								End If
							End If
						Else
							' Plain-text cells carry conditions rather than a name, so the derived
							' class such as 未勝利 becomes the race name.
							strInnerText = NormalRaceName_Get((varCell.innerText))
							If strInnerText = "" Then GoTo L0
							g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName = strInnerText
						End If
						
						'距離
						varCell = CType(varTD.item(4, System.Reflection.Missing.Value), HTMLTableCell)
						If varCell Is Nothing Then
							Call Error_Output("TDタグ（距離）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						strInnerText = varCell.innerText
						If strInnerText = "" Then
							Call Error_Output("TDタグ（距離）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						' The last character of the distance is dropped, so "1600m" becomes
						' "1600"; Entry_Check prints it right after the surface letter.
						g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strDistance = Strings.Left(strInnerText, Len(strInnerText) - 1)
						
						'芝／ダ
						varCell = CType(varTD.item(5, System.Reflection.Missing.Value), HTMLTableCell)
						If varCell Is Nothing Then
							Call Error_Output("TDタグ（芝／ダ）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						strInnerText = varCell.innerText
						If strInnerText = "" Then
							Call Error_Output("TDタグ（芝／ダ）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
                        ' With a surface change the character after the first arrow is kept,
                        ' otherwise the first character: "芝→ダート" gives "ダ" and "芝" gives "芝".
                        If InStr(strInnerText, "→") > 0 Then
                            g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strCourseKind = Mid(strInnerText, InStr(1, strInnerText, "→") + 1, 1)
                        Else
                            g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strCourseKind = Strings.Left(strInnerText, 1)
                        End If

                        '出走頭数
						varCell = CType(varTD.item(6, System.Reflection.Missing.Value), HTMLTableCell)
						If varCell Is Nothing Then
							Call Error_Output("TDタグ（出走頭数）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						strInnerText = varCell.innerText
						If strInnerText = "" Then
							Call Error_Output("TDタグ（出走頭数）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
							GoTo L0
						End If
						' The field size minus its last character becomes a number; Race_Parse
						' requires exactly this many runner rows for the race.
						g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).lngHorseNumber = Strings.Left(strInnerText, Len(strInnerText) - 1)
                        
                        ' For races that kept their own name, the conditions row that follows
                        ' (index lngIndexD + 1) supplies a bracketed class that is appended, e.g.
                        ' a name plus "[500]".
                        If bolNew Then
                            varRow = CType(varTR.item(lngIndexD + 1, System.Reflection.Missing.Value), HTMLTableRow)
                            If varRow Is Nothing Or varRow.hasChildNodes = False Or varRow.children.Length = 0 Then
                                Call Error_Output("TRタグ（特別条件）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                GoTo L0
                            End If

                            varCell = CType(varRow.children(0), HTMLTableCell)
                            If varCell Is Nothing Then
                                Call Error_Output("TDタグ（特別条件）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                GoTo L0
                            End If
						
                            strInnerText = SpecialRaceKind_Get((varCell.innerText))
                            If strInnerText = "" Then GoTo L0
                            g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName = g_typKaisaiArray(lngIndex).typRaceArray(lngRaceIndex).strRaceName & strInnerText
                        End If
						
                        lngRaceIndex = lngRaceIndex + 1
                        ' lngIndexD takes only even values, so this yields at rows 6, 12, 18, ...,
                        ' every third race.
                        If lngIndexD Mod 3 = 0 Then
                            Call Timer_Wait()
                            If g_bolStop Then
                                Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                                GoTo L0
                            End If
                        End If
					Next lngIndexD
					Exit For
				End If

                If lngIndexT Mod 5 = 0 Then
                    Call Timer_Wait()
                    If g_bolStop Then
                        Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
                        GoTo L0
                    End If
                End If
			Next lngIndexT
			
			Call Timer_Wait()
			If g_bolStop Then
				Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
				GoTo L0
			End If
			
			' A page with no race rows fails the meeting even if the all-races link was found.
			If lngRaceIndex < 1 Then
				Call Error_Output("レース情報取得エラーです。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
				GoTo L0
			End If
			
			Kaisai_Parse = True
			
		Catch ex As Exception
			Call Error_Output("予期せぬエラーです。詳しくはPogPickUp.logをご覧下さい。", "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）解析処理", "Kaisai_Parse")
			My.Application.Log.WriteEntry(Now.ToString & " [" & "Kaisai_Parse" & "] " & ex.ToString, TraceEventType.Error)
		End Try
		
L0: 
		If varImage Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varImage) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varImage)
		If varAnchor Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varAnchor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varAnchor)
		If varAnchorList Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varAnchorList) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varAnchorList)
        If varPhrase Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varPhrase) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varPhrase)
		If varCell Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varCell) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varCell)
		If varTD Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTD) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTD)
		If varTR Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTR) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTR)
		If varRow Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varRow) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varRow)
		If varTable Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTable) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTable)
		If varTableList Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTableList) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTableList)
	End Function
	
	''' <summary>
	''' Turns a grade image's alt text into a bracket tag by the first of the digits 1, 2, 3 found,
	''' tested in that order, so an alt containing both 1 and 2 gives [ＧI]. Returns an empty string
	''' after an error message when none appears.
	''' </summary>
	Private Function GradeRaceKind_Get(ByRef strSource As String) As String
		Dim strKind As String
		
		GradeRaceKind_Get = ""
		strKind = ""
		
		If InStr(strSource, "1") > 0 Then
			strKind = "[ＧＩ]"
		ElseIf InStr(strSource, "2") > 0 Then 
			strKind = "[ＧII]"
		ElseIf InStr(strSource, "3") > 0 Then 
			strKind = "[ＧIII]"
		End If
		If strKind = "" Then
			Call Error_Output("重賞レースの格取得エラーです。", "重賞種別取得処理", "GradeRaceKind_Get")
		Else
			GradeRaceKind_Get = strKind
		End If
	End Function
	
	''' <summary>
	''' Returns a bracketed class from a conditions text, testing 新馬, 未勝利, 万下 and オープン in that
	''' order; the first found wins. For 万下 the amount between the age part and 万下 is kept:
	''' "3歳500万下" gives 歳 at 2, start 3, 万下 at 6, so Mid(3, 3) = "500" and "[500]".
	''' </summary>
	Private Function SpecialRaceKind_Get(ByRef strSource As String) As String
		Dim lngRet1, lngRet2 As Integer
		Dim strKind As String
		
		SpecialRaceKind_Get = ""
		strKind = ""
		
		If InStr(strSource, "新馬") > 0 Then
			strKind = "[新馬]"
		ElseIf InStr(strSource, "未勝利") > 0 Then 
			strKind = "[未勝利]"
		ElseIf InStr(strSource, "万下") > 0 Then 
			' When 以上 is present the amount starts after it: "3歳以上1000万下" gives start 5 and 万下 at
			' 9, so "[1000]".
			lngRet2 = InStr(strSource, "歳") + 1
			If InStr(strSource, "以上") > 0 Then
				lngRet2 = InStr(strSource, "以上") + 2
			End If
			lngRet1 = InStr(strSource, "万下")
			' The result is empty, with an error message, when no known class text appears.
			strKind = "[" & Mid(strSource, lngRet2, lngRet1 - lngRet2) & "]"
		ElseIf InStr(strSource, "オープン") > 0 Then 
			strKind = "[ＯＰ]"
		End If
		If strKind = "" Then
			Call Error_Output("特別レース条件取得エラーです。", "特別条件取得処理", "SpecialRaceKind_Get")
		Else
			SpecialRaceKind_Get = strKind
		End If
	End Function
	
	''' <summary>
	''' Like SpecialRaceKind_Get but without brackets and with 万下 kept: end = position of 万下 + 2, so
	''' "3歳500万下" gives Mid(3, 8 - 3) = "500万下". A 障害 anywhere in the text is put in front of the
	''' class, e.g. "障害未勝利".
	''' </summary>
	Private Function NormalRaceName_Get(ByRef strSource As String) As String
		Dim lngRet1, lngRet2 As Integer
		Dim strKind As String
		
		NormalRaceName_Get = ""
		strKind = ""
		
		If InStr(strSource, "新馬") > 0 Then
			strKind = "新馬"
		ElseIf InStr(strSource, "未勝利") > 0 Then 
			strKind = "未勝利"
		ElseIf InStr(strSource, "万下") > 0 Then 
			lngRet2 = InStr(strSource, "歳") + 1
			If InStr(strSource, "以上") > 0 Then
				lngRet2 = InStr(strSource, "以上") + 2
			End If
			lngRet1 = InStr(strSource, "万下") + 2
			strKind = Mid(strSource, lngRet2, lngRet1 - lngRet2)
		ElseIf InStr(strSource, "オープン") > 0 Then 
			strKind = "オープン"
		End If
		' Applied after the class tests, so a text with 障害 but no known class gives just "障害" and
		' is still accepted.
		If InStr(strSource, "障害") > 0 Then
			strKind = "障害" & strKind
		End If
		If strKind = "" Then
			Call Error_Output("平場レース名取得エラーです。", "レース名取得処理", "NormalRaceName_Get")
		Else
			NormalRaceName_Get = strKind
		End If
	End Function
	
	''' <summary>
	''' For each meeting, opens its all-races page through strAction2 and waits until the meeting
	''' name occurs exactly twice and "#TOP" occurs exactly once per race, then parses the runners
	''' with Race_Parse. With 12 races the wait ends only when Split on "#TOP" gives 13 pieces.
	''' </summary>
	Private Function Race_Load() As Boolean
		Dim lngIndex, lngCount As Integer
		Dim strNavi As String
		
		Race_Load = False
		For lngIndex = 0 To UBound(g_typKaisaiArray)
			' The race count comes from Kaisai_Parse, so Kaisai_Load must have parsed every
			' meeting before this runs.
			lngCount = UBound(g_typKaisaiArray(lngIndex).typRaceArray) + 1
			g_lngLoadCompleted = 0
			strNavi = ""
			
			lblResult.Text = "出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）（出走馬一覧）読み込み中・・・"
			
			' Runs in the page left by the previous navigation, as in Kaisai_Load.
			WebBrowser1.Navigate(New Uri(g_strActionHeader & g_typKaisaiArray(lngIndex).strAction2 & ";"))
			
			Do 
				Call Timer_Wait()
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）（出走馬一覧）の読み込みを中止しました。", "各レース読み込み処理", "Race_Load")
					GoTo L0
				End If
			Loop While g_lngLoadCompleted = 0
			
			If g_lngLoadCompleted < 0 Then
				GoTo L0
			End If
			
			Do 
				Call Timer_Wait()
				If WebBrowser1.Document.Body Is Nothing = False Then
					strNavi = WebBrowser1.Document.Body.OuterHtml
				End If
				
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngIndex).strKaisaiName & "）（出走馬一覧）の読み込みを中止しました。", "各レース読み込み処理", "Race_Load")
					GoTo L0
				End If
				If Not ErrorPage_Check(strNavi) Then GoTo L0
			Loop Until UBound(Split(strNavi, g_typKaisaiArray(lngIndex).strKaisaiName)) = 2 And UBound(Split(strNavi, "#TOP")) = lngCount
			
			' Any failure stops the remaining meetings; the result is True only after all of them
			' parse.
			If Not Race_Parse(lngIndex) Then GoTo L0
		Next lngIndex
		
		Race_Load = True
		
L0: 
	End Function
	
	''' <summary>
	''' Reads one runner table per race, in page order: a table qualifies by class "gray12" and
	''' background "#cccccc", its first child is the body, row 0 is the header and each following
	''' row is a runner with the horse name in column 2 and the jockey in column 6. The n-th
	''' qualifying table is paired with the n-th race, and its runner rows must match that race's
	''' field size.
	''' </summary>
	Private Function Race_Parse(ByVal lngKaisaiIndex As Integer) As Boolean
		Dim lngIndexT As Integer
		Dim lngIndexD As Integer
		Dim lngCounter As Integer
		Dim lngRaceIndex As Integer
		Dim varTable As HTMLTable
		Dim varTableList As IHTMLElementCollection = Nothing
		Dim varBody As HTMLTableSection = Nothing
		Dim varCell As HTMLTableCell
		Dim varRow As HTMLTableRow = Nothing
		Dim strInnerText As String
		
		Race_Parse = False
		varTable = Nothing
		varCell = Nothing
		varTableList = Nothing
		varRow = Nothing
		lngRaceIndex = 0
		
		Try
			varTableList = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("table"), IHTMLElementCollection)
			If varTableList.length = 0 Then
				Call Error_Output("TABLEタグ一括取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
				GoTo L0
			Else
				For lngIndexT = 0 To varTableList.length - 1
                    varTable = CType(varTableList.item(lngIndexT, System.Reflection.Missing.Value), HTMLTable)
                    ' Every table on the page must have at least one child, not only the runner
                    ' tables, or the whole meeting fails.
                    If varTable Is Nothing = True Or varTable.hasChildNodes = False Or varTable.children.Length = 0 Then
                        Call Error_Output("TABLEタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                        GoTo L0
                    End If
					' lngCounter restarts for each race; it indexes the runner being stored.
					If varTable.className = "gray12" And varTable.bgColor = "#cccccc" Then
						lngCounter = 0
                        varBody = CType(varTable.children(0), HTMLTableSection)
                        If varBody Is Nothing Then
                            Call Error_Output("TBODYタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                            GoTo L0
                        End If
						' Checked before reading: a field of 16 needs a body of 17 rows (header
						' plus 16).
						If g_typKaisaiArray(lngKaisaiIndex).typRaceArray(lngRaceIndex).lngHorseNumber <> varBody.children.Length - 1 Then
							Call Error_Output("TBODYタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
							GoTo L0
						End If
						' Starts at 1 to skip the header row; each row adds one element to the
						' race's horse array.
						For lngIndexD = 1 To varBody.children.Length - 1
							varRow = CType(varBody.children(lngIndexD), HTMLTableRow)
							If varRow Is Nothing Then
								Call Error_Output("TRタグ取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
								GoTo L0
							Else
								ReDim Preserve g_typKaisaiArray(lngKaisaiIndex).typRaceArray(lngRaceIndex).typHorseArray(lngCounter)
								g_typMalloc.bolHorse = True
								
								' The horse name is the visible text of column 2 and must match
								' the list file's horse name exactly for Entry_Check to pick it
								' up.
								varCell = CType(varRow.children(2), HTMLTableCell)
								If varCell Is Nothing Then
									Call Error_Output("TDタグ（馬名）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
									GoTo L0
								Else
									strInnerText = varCell.innerText
									If strInnerText = "" Then
										Call Error_Output("TDタグ（馬名）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
										GoTo L0
									Else
										g_typKaisaiArray(lngKaisaiIndex).typRaceArray(lngRaceIndex).typHorseArray(lngCounter).strHorseName = strInnerText
									End If
								End If
								
								' The jockey cell's HTML, not its text, goes to JockeyName_Get,
								' which strips marks and cuts the name down.
								varCell = CType(varRow.children(6), HTMLTableCell)
								If varCell Is Nothing Then
									Call Error_Output("TDタグ（騎手名）取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
									GoTo L0
								Else
									strInnerText = JockeyName_Get((varCell.innerHTML))
									If strInnerText = "" Then
										Call Error_Output("騎手名取得エラーです。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
										GoTo L0
									Else
										g_typKaisaiArray(lngKaisaiIndex).typRaceArray(lngRaceIndex).typHorseArray(lngCounter).strJockeyName = strInnerText
									End If
								End If
								
								lngCounter = lngCounter + 1
                                If lngIndexD Mod 5 = 0 Then
                                    Call Timer_Wait()
                                    If g_bolStop Then
                                        Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                                        GoTo L0
                                    End If
                                End If
                            End If
                            
                        Next lngIndexD
                        
                        Call Timer_Wait()
                        If g_bolStop Then
                            Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                            GoTo L0
                        End If
                        
                        ' Counted again after the loop so that rows skipped by an early exit
                        ' cannot go unnoticed.
                        If lngCounter <> g_typKaisaiArray(lngKaisaiIndex).typRaceArray(lngRaceIndex).lngHorseNumber Then
                            Call Error_Output("データ取得件数が出走頭数に足りません。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                            GoTo L0
                        End If
						
						' Moves to the next race only after its table passed both checks.
						lngRaceIndex = lngRaceIndex + 1
					End If

                    If lngIndexT Mod 5 = 0 Then
                        Call Timer_Wait()
                        If g_bolStop Then
                            Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
                            GoTo L0
                        End If
                    End If

				Next lngIndexT
				
				Call Timer_Wait()
				If g_bolStop Then
					Call Info_Output("中止ボタン押下により、出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）の解析を中止しました。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
					GoTo L0
				End If
				
			End If
			
			Race_Parse = True
			
		Catch ex As Exception
			Call Error_Output("予期せぬエラーです。詳しくはPogPickUp.logをご覧下さい。", "出馬表（" & g_typKaisaiArray(lngKaisaiIndex).strKaisaiName & "）（出走馬一覧）解析処理", "Race_Parse")
			My.Application.Log.WriteEntry(Now.ToString & " [" & "Race_Parse" & "] " & ex.ToString, TraceEventType.Error)
		End Try
		
L0: 
		If varCell Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varCell) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varCell)
		If varRow Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varRow) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varRow)
		If varBody Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varBody) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varBody)
		If varTable Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTable) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTable)
		If varTableList Is Nothing = False AndAlso System.Runtime.InteropServices.Marshal.IsComObject(varTableList) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(varTableList)
	End Function
	
	''' <summary>
	''' Cleans a jockey cell into a short name: removes spaces and the marks ☆, △ and ▲, drops the
	''' first two characters when a full-width period is present, then keeps at most four
	''' characters. For "Ａ．ＢＣＤＥＦ": the period removes "Ａ．", leaving "ＢＣＤＥＦ", which is cut to "ＢＣＤＥ".
	''' An empty result shows an error and returns "".
	''' </summary>
	Private Function JockeyName_Get(ByRef strSource As String) As String
		Dim strJockey As String
		
		JockeyName_Get = ""
		strJockey = strSource
		
		strJockey = Replace(strJockey, " ", "")
		strJockey = Replace(strJockey, "☆", "")
		strJockey = Replace(strJockey, "△", "")
		strJockey = Replace(strJockey, "▲", "")

        ' The two characters are cut from the start wherever the period is, which fits a
        ' one-character initial followed by the period.
        If InStr(strJockey, "．") > 0 Then
            strJockey = Strings.Right(strJockey, Len(strJockey) - 2)
        End If

        ' Four characters is also the width Space_Pad pads jockey names to.
        If Len(strJockey) > 4 Then
            strJockey = Strings.Left(strJockey, 4)
        End If
		
		If strJockey = "" Then
			Call Error_Output("騎手名取得エラーです。", "騎手名取得処理", "JockeyName_Get")
		Else
			JockeyName_Get = strJockey
		End If
	End Function
	
	''' <summary>
	''' Orders the meetings. Sort 0 with order 1 keeps the site's order. Otherwise each meeting gets
	''' an lngOrder rank from the course name, and a bubble sort puts lower ranks first: sort 0
	''' swaps only neighbours with the same date, keeping meetings grouped by date, while any other
	''' sort value orders by rank alone.
	''' </summary>
	Private Function Kaisai_Sort() As Boolean
		Dim lngIndex1, lngIndex2 As Integer
		
		Kaisai_Sort = False
		lblResult.Text = "各開催並べ替え中・・・"
		
		If g_lngSort = 0 And g_lngOrder = 1 Then
			Kaisai_Sort = True
		Else
			' Zero or one meeting (UBound 0) has nothing to sort.
			If UBound(g_typKaisaiArray) <= 0 Then
				Kaisai_Sort = True
			Else
				' Courses matched by neither ranking keep -1 and so sort ahead of every ranked
				' course.
				For lngIndex1 = 0 To UBound(g_typKaisaiArray)
					g_typKaisaiArray(lngIndex1).lngOrder = -1
				Next lngIndex1
				
				If g_lngOrder = 0 Then
					Call OrderNorth_Set()
				Else
					Call OrderDefault_Set()
				End If
				
                ' Each pass moves the smallest remaining rank from the end down to index
                ' lngIndex1; swapping only on a strict greater-than keeps equal ranks in site
                ' order.
                If g_lngSort = 0 Then
                    For lngIndex1 = 1 To UBound(g_typKaisaiArray)
                        For lngIndex2 = UBound(g_typKaisaiArray) To lngIndex1 Step -1
                            If g_typKaisaiArray(lngIndex2 - 1).datDate = g_typKaisaiArray(lngIndex2).datDate And g_typKaisaiArray(lngIndex2 - 1).lngOrder > g_typKaisaiArray(lngIndex2).lngOrder Then
                                Call Kaisai_Swap(g_typKaisaiArray(lngIndex2 - 1), g_typKaisaiArray(lngIndex2))
                            End If
                            Call Timer_Wait()
                            If g_bolStop Then
                                Call Info_Output("中止ボタン押下により、各開催並べ替えを中止しました。", "開催ソート処理", "Kaisai_Sort")
                                GoTo L0
                            End If
							
                        Next lngIndex2
                    Next lngIndex1

                Else
                    ' Without the date test a later day can come before an earlier one when its
                    ' course ranks lower.
                    For lngIndex1 = 1 To UBound(g_typKaisaiArray)
                        For lngIndex2 = UBound(g_typKaisaiArray) To lngIndex1 Step -1
                            If g_typKaisaiArray(lngIndex2 - 1).lngOrder > g_typKaisaiArray(lngIndex2).lngOrder Then
                                Call Kaisai_Swap(g_typKaisaiArray(lngIndex2 - 1), g_typKaisaiArray(lngIndex2))
                            End If
                            Call Timer_Wait()
                            If g_bolStop Then
                                Call Info_Output("中止ボタン押下により、各開催並べ替えを中止しました。", "開催ソート処理", "Kaisai_Sort")
                                GoTo L0
                            End If

                        Next lngIndex2
                    Next lngIndex1

                End If
				
				Kaisai_Sort = True
			End If
		End If
		
L0: 
	End Function
	
	''' <summary>
	''' Ranks each course by its position in this fixed list, 0 for the first name through 9 for the
	''' last.
	''' </summary>
	Private Sub OrderNorth_Set()
		Dim strLine(9) As String
		Dim lngIndex1, lngIndex2 As Integer
		
		'並び順を決める
		strLine(0) = "札幌"
		strLine(1) = "函館"
		strLine(2) = "福島"
		strLine(3) = "中山"
		strLine(4) = "東京"
		strLine(5) = "新潟"
		strLine(6) = "中京"
		strLine(7) = "京都"
		strLine(8) = "阪神"
		strLine(9) = "小倉"
		
		'並び順に応じて順位を設定
		For lngIndex1 = 0 To UBound(g_typKaisaiArray)
			For lngIndex2 = 0 To UBound(strLine)
				If g_typKaisaiArray(lngIndex1).strCourseName = strLine(lngIndex2) Then
					' Exit For stops at the first match; a course absent from the list keeps -1.
					g_typKaisaiArray(lngIndex1).lngOrder = lngIndex2
					Exit For
				End If
			Next lngIndex2
		Next lngIndex1
	End Sub
	
	''' <summary>
	''' Ranks in two passes. The first gives 中山 and 東京 0, 京都 and 阪神 1, 札幌 and 函館 2, and notes which
	''' of these groups runs. The second ranks the other courses by that result: 福島 and 新潟 get 2
	''' when 中山 or 東京 runs, else 0; 中京 and 小倉 get 2 when 京都 or 阪神 runs, else 1.
	''' </summary>
	Private Sub OrderDefault_Set()
		Dim bolCenter, bolWest, bolUp As Boolean
		Dim Counter As Integer
		
		bolCenter = False
		bolWest = False
		bolUp = False
		
		For Counter = 0 To UBound(g_typKaisaiArray)
			With g_typKaisaiArray(Counter)
				If .strCourseName = "中山" Or .strCourseName = "東京" Then 
					.lngOrder = 0
					bolCenter = True
				ElseIf .strCourseName = "京都" Or .strCourseName = "阪神" Then 
					.lngOrder = 1
					bolWest = True
				ElseIf .strCourseName = "札幌" Or .strCourseName = "函館" Then 
					.lngOrder = 2
					bolUp = True
				End If
			End With
		Next Counter
		
		' Must follow the first pass, whose flags it reads. Example: 中山, 阪神 and 小倉 give 0, 1 and
		' 2; 新潟 and 阪神 alone give 0 and 1.
		For Counter = 0 To UBound(g_typKaisaiArray)
			With g_typKaisaiArray(Counter)
				If .strCourseName = "福島" Or .strCourseName = "新潟" Then 
					If bolCenter = True Then
						.lngOrder = 2
					Else
						.lngOrder = 0
					End If
				ElseIf .strCourseName = "中京" Or .strCourseName = "小倉" Then 
					If bolWest = True Then
						.lngOrder = 2
					Else
						.lngOrder = 1
					End If
				End If
			End With
		Next Counter
		
	End Sub
	
	''' <summary>
	''' Exchanges two meetings through typWork for the sort; an exception is logged and shown, and
	''' the sort carries on.
	''' </summary>
	Private Sub Kaisai_Swap(ByRef typKaisaiA As KAISAI, ByRef typKaisaiB As KAISAI)
		Dim strErrFunc As String
		Dim typWork As KAISAI
		Dim lngIndex As Integer
		
		strErrFunc = "開催配列入れ替え処理"
		
		Try
			'typWork初期化
            With typWork
                ReDim .typRaceArray(typKaisaiA.typRaceArray.Length - 1)
                For lngIndex = 0 To typKaisaiA.typRaceArray.Length - 1
                    ReDim .typRaceArray(lngIndex).typHorseArray(typKaisaiA.typRaceArray(lngIndex).typHorseArray.Length - 1)
                Next
            End With
			
			'save, flip
			typWork = typKaisaiA
			typKaisaiA = typKaisaiB
			typKaisaiB = typWork
		Catch ex As Exception
			Call Error_Output("開催配列入れ替えエラーです。詳しくはPogPickUp.logをご覧下さい。", strErrFunc, "Kaisai_Swap")
			My.Application.Log.WriteEntry(Now.ToString & " [" & "Kaisai_Swap" & "] " & ex.ToString, TraceEventType.Error)
		End Try
		
	End Sub
	
	''' <summary>
	''' Builds each checked list's report text. For every runner of every race it scans the list's
	''' owners for an exact horse-name match; the first match of a list in a race writes that race's
	''' header line, and each match writes an owner, horse and jockey line. Counters per list feed
	''' the totals in Entry_Output.
	''' </summary>
	Private Function Entry_Check() As Boolean
		Dim lngIndexF, lngIndexK, lngIndexR, lngIndexH, lngIndexO, lngCounter As Integer
		Dim bolCheck(UBound(g_typDraftArray)) As Boolean
		Dim strHorseName, strJockeyName, strOwnerName, strWork, strRace As String
		Dim sbWork As New System.Text.StringBuilder
		
		Entry_Check = False
		lblResult.Text = "PO馬出走チェック中・・・"
		
		strWork = " "
		strRace = "Ｒ"
		
		For lngIndexF = 0 To UBound(g_typDraftArray)
			g_typDraftArray(lngIndexF).lngEntryCounter = 0
			g_typDraftArray(lngIndexF).strEntryText = ""
		Next lngIndexF
		
		lngCounter = 0
		
		For lngIndexK = 0 To UBound(g_typKaisaiArray)
			For lngIndexR = 0 To UBound(g_typKaisaiArray(lngIndexK).typRaceArray)
				' Reset for each race so that each list gets one header per race, however many of
				' its horses run in it.
				ReDim bolCheck(UBound(g_typDraftArray))
				For lngIndexH = 0 To UBound(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).typHorseArray)
					For lngIndexF = 0 To UBound(g_typDraftArray)
						If g_typDraftArray(lngIndexF).bolChecked Then
							sbWork.Remove(0, sbWork.Length)
							
							For lngIndexO = 0 To UBound(g_typDraftArray(lngIndexF).typOwnerArray)
								If g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).typHorseArray(lngIndexH).strHorseName = g_typDraftArray(lngIndexF).typOwnerArray(lngIndexO).strHorseName Then
									If bolCheck(lngIndexF) = False Then
										' A blank line separates a new race block from earlier
										' text of the same list.
										If g_typDraftArray(lngIndexF).strEntryText = "" = False Then
											sbWork.Append(vbNewLine)
										End If
										' Format 0 puts the date before the course and any other
										' value the course first, e.g. "3/5 中山 ３Ｒ ダ1200 未勝利"
										' versus "中山 3/5 ３Ｒ ...".
										If g_lngFormat = 0 Then
											sbWork.Append(g_typKaisaiArray(lngIndexK).strDate)
											sbWork.Append(strWork)
											sbWork.Append(g_typKaisaiArray(lngIndexK).strCourseName)
											sbWork.Append(strWork)
										Else
											sbWork.Append(g_typKaisaiArray(lngIndexK).strCourseName)
											sbWork.Append(strWork)
											sbWork.Append(g_typKaisaiArray(lngIndexK).strDate)
											sbWork.Append(strWork)
										End If
										' Race numbers 1 to 9 become one full-width digit, such as
										' ３, while 10 and above stay as two half-width digits.
										If g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).lngRaceNumber < 10 Then
											sbWork.Append(StrConv(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).lngRaceNumber.ToString, VbStrConv.Wide))
										Else
											sbWork.Append(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).lngRaceNumber.ToString)
										End If
										sbWork.Append(strRace)
										sbWork.Append(strWork)
										sbWork.Append(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).strCourseKind)
										sbWork.Append(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).strDistance)
										sbWork.Append(strWork)
										sbWork.Append(g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).strRaceName)
										sbWork.Append(vbNewLine)
										bolCheck(lngIndexF) = True
									End If
									strHorseName = g_typDraftArray(lngIndexF).typOwnerArray(lngIndexO).strHorseName
									strJockeyName = g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexR).typHorseArray(lngIndexH).strJockeyName
									strOwnerName = g_typDraftArray(lngIndexF).typOwnerArray(lngIndexO).strOwnerName
									' Space 1 pads names to fixed widths before they are joined.
									If g_lngSpace = 1 Then
										Call Space_Pad(strHorseName, strJockeyName, strOwnerName, g_typDraftArray(lngIndexF).lngOwnerNameMax)
									End If
									' OwnerName 0 puts the owner first; any other value puts the
									' owner last.
									If g_lngOwnerName = 0 Then
										sbWork.Append(strOwnerName)
										sbWork.Append(" ")
										sbWork.Append(strHorseName)
										sbWork.Append(" ")
										sbWork.Append(strJockeyName)
									Else
										sbWork.Append(strHorseName)
										sbWork.Append(" ")
										sbWork.Append(strJockeyName)
										sbWork.Append(" ")
										sbWork.Append(strOwnerName)
									End If
									sbWork.Append(vbNewLine)
									g_typDraftArray(lngIndexF).lngEntryCounter = g_typDraftArray(lngIndexF).lngEntryCounter + 1
								End If
								' Counts every owner comparison over all loops and yields every
								' 300, resetting the count each time.
								lngCounter = lngCounter + 1
								If lngCounter Mod 300 = 0 Then
									lngCounter = 0
									Call Timer_Wait()
									If g_bolStop Then
										Call Info_Output("中止ボタン押下により、PO馬出走チェックを中止しました。", "PO馬出走チェック処理", "Entry_Check")
										GoTo L0
									End If
								End If
							Next lngIndexO
							' The text built for this runner is appended to the list's running
							' report, even when empty.
							g_typDraftArray(lngIndexF).strEntryText = g_typDraftArray(lngIndexF).strEntryText & sbWork.ToString
						End If
					Next lngIndexF
				Next lngIndexH
			Next lngIndexR
		Next lngIndexK
		
		Call Timer_Wait()
        If g_bolStop Then
            Call Info_Output("中止ボタン押下により、PO馬出走チェックを中止しました。", "PO馬出走チェック処理", "Entry_Check")
        Else
            Entry_Check = True
        End If

L0: 
	End Function
	
	''' <summary>
	''' Pads the three names for column alignment. The horse name is padded to 9 full-width
	''' characters with two half-width spaces per missing one (5 characters get 8 spaces). The
	''' jockey is padded to 4 characters only when the owner comes last. The owner is padded to the
	''' list's widest owner in Shift-JIS bytes: spaces in front when OwnerSpace is 0, behind when it
	''' is 1 and the owner comes first.
	''' </summary>
	Private Sub Space_Pad(ByRef strHorseName As String, ByRef strJockeyName As String, ByRef strOwnerName As String, ByVal lngOwnerNameMax As Integer)
		
		Dim lngByteSize As Integer
		lngByteSize = Len(strHorseName)
		If lngByteSize < 9 Then
			strHorseName = strHorseName & Space((9 - lngByteSize) * 2)
		End If
		
		lngByteSize = Len(strJockeyName)
		' The jockey is the middle column only when OwnerName is 1; otherwise it ends the line and
		' needs no padding.
		If lngByteSize < 4 And g_lngOwnerName = 1 Then
			strJockeyName = strJockeyName & Space((4 - lngByteSize) * 2)
		End If
		
		' For a widest owner of 10 bytes and an owner of 6 bytes, 4 spaces are added on the chosen
		' side.
		lngByteSize = g_SJIS.GetByteCount(strOwnerName)
		If lngByteSize < lngOwnerNameMax Then
			If g_lngOwnerSpace = 0 Then
				strOwnerName = Space(lngOwnerNameMax - lngByteSize) & strOwnerName
			ElseIf g_lngOwnerSpace = 1 And g_lngOwnerName = 0 Then 
				strOwnerName = strOwnerName & Space(lngOwnerNameMax - lngByteSize)
			End If
		End If
	End Sub
	
	''' <summary>
	''' Joins the report of each checked list, separated by a dashed line, into the result box, then
	''' shows per-list totals in the result label and a message box; lists A and B are read from
	''' indexes 0 and 1.
	''' </summary>
	Private Function Entry_Output() As Boolean
		Dim lngIndex As Integer
		Dim sbWork As New System.Text.StringBuilder
		
		Entry_Output = False
		
		For lngIndex = 0 To UBound(g_typDraftArray)
			If g_typDraftArray(lngIndex).bolChecked Then
				' The separator goes in only between lists that both added text; an earlier list
				' with no text adds nothing.
				If sbWork.Length <> 0 Then
					sbWork.Append(vbNewLine)
                    sbWork.Append("----------------------------------------")
                    sbWork.Append(vbNewLine)
                    sbWork.Append(vbNewLine)
				End If
				sbWork.Append(g_typDraftArray(lngIndex).strEntryText)
			End If
		Next lngIndex
		
		txtPickList.Text = sbWork.ToString
		Me.Cursor = System.Windows.Forms.Cursors.Default
		
		sbWork.Remove(0, sbWork.Length)
		lblState.Text = "検索終了"
        sbWork.Append("出走馬 A ： ")
        sbWork.Append(g_typDraftArray(0).lngEntryCounter.ToString)
        sbWork.Append(" 頭")
        sbWork.Append(vbNewLine)
        sbWork.Append("出走馬 B ： ")
        sbWork.Append(g_typDraftArray(1).lngEntryCounter.ToString)
        sbWork.Append(" 頭")
		
		lblResult.Text = sbWork.ToString
		' Both totals 0 gives a not-found box; otherwise the counts are shown again in a found
		' box.
		If g_typDraftArray(0).lngEntryCounter = 0 And g_typDraftArray(1).lngEntryCounter = 0 Then
            MsgBox("出走馬は見つかりませんでした。", MsgBoxStyle.Information, "POG Pick Up - 検索処理 - 検索結果")
        Else
            sbWork.Remove(0, sbWork.Length)
			sbWork.Append("A ： ")
            sbWork.Append(g_typDraftArray(0).lngEntryCounter.ToString)
            sbWork.Append(" 頭")
            sbWork.Append(vbNewLine)
			sbWork.Append("B ： ")
            sbWork.Append(g_typDraftArray(1).lngEntryCounter.ToString)
            sbWork.Append(" 頭")
            sbWork.Append(vbNewLine)
            sbWork.Append("見つかりました。")
			MsgBox(sbWork.ToString, MsgBoxStyle.Information, "POG Pick Up - 検索処理 - 検索結果")
		End If
        Entry_Output = True
	End Function
	
	''' <summary>
	''' Releases the allocations recorded in g_typMalloc and clears each flag, so a second call, as
	''' at form close after a search, does nothing. It is called after every search and at close.
	''' </summary>
	Private Function Array_Erase() As Boolean
		Dim lngIndexK, lngIndexT, lngIndexF As Integer
		
		Array_Erase = False
		
		For lngIndexF = 0 To UBound(g_typDraftArray)
			If g_typMalloc.bolOwner(lngIndexF) Then
				g_typDraftArray(lngIndexF).typOwnerArray = Nothing
				g_typMalloc.bolOwner(lngIndexF) = False
			End If
		Next lngIndexF
		
		If g_typMalloc.bolKaisai Then
			For lngIndexK = 0 To UBound(g_typKaisaiArray)
				If g_typMalloc.bolRace Then
					For lngIndexT = 0 To UBound(g_typKaisaiArray(lngIndexK).typRaceArray)
						' The horse flag is cleared at the first race it frees, so later races'
						' horse arrays go with their parent race array rather than one by one.
						If g_typMalloc.bolHorse Then
							g_typKaisaiArray(lngIndexK).typRaceArray(lngIndexT).typHorseArray = Nothing
							g_typMalloc.bolHorse = False
						End If
					Next lngIndexT
					g_typKaisaiArray(lngIndexK).typRaceArray = Nothing
					g_typMalloc.bolRace = False
				End If
			Next lngIndexK
			' Leaves g_typKaisaiArray as Nothing; the next search rebuilds it from index 0.
			g_typKaisaiArray = Nothing
			g_typMalloc.bolKaisai = False
		End If
		
		Array_Erase = True
	End Function
	
	''' <summary>
	''' Returns False after a message when the body text shows a browser failure page (cancelled
	''' navigation, no page, server not found) or the site's own error page. For the site page, the
	''' first TD whose HTML contains "strong" supplies the reason shown. An empty text or a normal
	''' page returns True.
	''' </summary>
	Private Function ErrorPage_Check(ByRef strSource As String) As Boolean
		Dim lngIndex As Integer
		Dim strErr, strErrFunc, strErrFuncEng As String
		Dim varTD As IHTMLElementCollection
		Dim varCell As HTMLTableCell
		
		ErrorPage_Check = False
		strErrFunc = "エラーページチェック処理"
		strErrFuncEng = "ErrorPage_Check"
		
		If InStr(strSource, "取り消されたアクション") > 0 Or InStr(strSource, "表示するページなし") > 0 Or InStr(strSource, "サーバーが見つかりません") > 0 Then
			Call Error_Output("JRA公式サイトに接続できません。通信状況を確認して下さい。", strErrFunc, strErrFuncEng)
		Else
			' If the site's error phrase appears but no cell contains "strong", the loop finishes
			' without a message and the page counts as normal.
			If InStr(strSource, "JRA内のリンクをクリックして") > 0 Then
				varTD = CType(WebBrowser1.Document.DomDocument.getElementsByTagName("td"), IHTMLElementCollection)
				If varTD Is Nothing = True Or varTD.length = 0 Then
					Call Error_Output("TDタグ一括取得エラーです。", strErrFunc, strErrFuncEng)
					GoTo L0
				End If
				
				For lngIndex = 0 To varTD.length - 1
					varCell = CType(varTD.item(lngIndex, System.Reflection.Missing.Value), HTMLTableCell)
					If varCell Is Nothing Then
						Call Error_Output("TDタグ取得エラーです。", strErrFunc, strErrFuncEng)
						GoTo L0
					Else
						' The match is on the lowercase tag name text in the cell's HTML.
						If InStr(varCell.innerHTML, "strong") > 0 Then
							strErr = varCell.innerText
							Call Error_Output(strErr & "です。最初からやり直してください。", strErrFunc, strErrFuncEng)
							
							GoTo L0
						End If
					End If
				Next lngIndex
				
			End If
			
			ErrorPage_Check = True
			
		End If
L0: 
		varTD = Nothing
		varCell = Nothing
	End Function
	
	''' <summary>
	''' A progress value of -1 marks the end of a download; setting the flag here ends the first
	''' wait loop of each load step.
	''' </summary>
	Private Sub WebBrowser1_ProgressChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.WebBrowserProgressChangedEventArgs) Handles WebBrowser1.ProgressChanged
		If eventArgs.CurrentProgress = -1 Then
			g_lngLoadCompleted = 1
		End If
	End Sub
	
	''' <summary>
	''' Ctrl+A selects the whole result text, which a multiline text box does not do itself; Handled
	''' stops further processing of the keystroke.
	''' </summary>
	Private Sub txtPickList_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtPickList.KeyDown
		Dim KeyCode As Short = eventArgs.KeyCode
		' KeyData keeps the modifiers above the low 16 bits, so the division leaves the modifier
		' code: Ctrl+A is &H20041, giving 2, while Ctrl+Shift+A gives 3 and is ignored.
		Dim Shift As Short = eventArgs.KeyData \ &H10000
		If Shift = 2 And KeyCode = System.Windows.Forms.Keys.A Then
			txtPickList.SelectionStart = 0
			txtPickList.SelectionLength = Len(txtPickList.Text)
			eventArgs.Handled = True
		End If
	End Sub
	
	Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click
        My.Computer.Clipboard.Clear()
        ' Reuses the key handler with a made-up Ctrl+A event to select all the text, so the copy
        ' takes the selection it leaves.
        txtPickList_KeyDown(txtPickList, New System.Windows.Forms.KeyEventArgs(Keys.A Or Keys.Control))
        ' An empty result has nothing to copy, and the clipboard stays cleared.
        If Me.txtPickList.SelectedText = "" = False Then My.Computer.Clipboard.SetText(Me.txtPickList.SelectedText)
        txtPickList.Focus()
    End Sub
	
	''' <summary>
	''' During a search this only raises g_bolStop; the running step notices it at its next
	''' Timer_Wait check and reports the cancellation.
	''' </summary>
	Private Sub cmdQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdQuit.Click
		If g_bolPick Then
			g_bolStop = True
		Else
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' Settings are saved before the arrays are freed.
	''' </summary>
	Private Sub frmMain_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		Call IniData_Set()
		
		'配列消去
		Call Array_Erase()
	End Sub
	
	''' <summary>
	''' Writes every option and the list paths back under the same keys IniData_Get reads. Window
	''' bounds come from GetWindowPlacement's normal position, which holds the restored size even
	''' when the form is maximized or minimized, and are multiplied by twips per pixel: 727 pixels
	''' at 15 twips per pixel saves 10905.
	''' </summary>
	Private Sub IniData_Set()
		Dim Buff As Integer
		Dim lngTwipsX, lngTwipsY As Integer
        Dim wp As WINDOWPLACEMENT
		
		'PO馬一覧テキストの場所を格納
		Buff = WritePrivateProfileString("PPU", "PoListA", txtPoList(0).Text, m_strIniPath)
		Buff = WritePrivateProfileString("PPU", "PoListB", txtPoList(1).Text, m_strIniPath)
		
		Buff = WritePrivateProfileString("PPU", "CheckBoxA", CStr(cbxPoList(0).CheckState), m_strIniPath)
        Buff = WritePrivateProfileString("PPU", "CheckBoxB", CStr(cbxPoList(1).CheckState), m_strIniPath)
		
		'データの並び順を格納
		Buff = WritePrivateProfileString("PPU", "Sort", CStr(g_lngSort), m_strIniPath)
		'表示形式を格納
		Buff = WritePrivateProfileString("PPU", "Format", CStr(g_lngFormat), m_strIniPath)
		'開催場所の並び順を格納
		Buff = WritePrivateProfileString("PPU", "Order", CStr(g_lngOrder), m_strIniPath)
		'馬主名・騎手名・馬名の並び順を格納
		Buff = WritePrivateProfileString("PPU", "OwnerName", CStr(g_lngOwnerName), m_strIniPath)
		'単語間にスペースを入れるかを格納
		Buff = WritePrivateProfileString("PPU", "Space", CStr(g_lngSpace), m_strIniPath)
		'馬主名の表示スペースを格納
		Buff = WritePrivateProfileString("PPU", "OwnerSpace", CStr(g_lngOwnerSpace), m_strIniPath)
		'フォーム位置を格納
        wp.Length = Len(wp)
        ' The structure's Length member was set just before this call, as the API requires.
        Buff = GetWindowPlacement(Me.Handle.ToInt32(), wp)
        lngTwipsX = CInt(VB6.TwipsPerPixelX())
        ' Written as "Left" but read as "left"; INI key lookup through these functions ignores
        ' case.
        Buff = WritePrivateProfileString("Form", "Left", CStr(lngTwipsX * wp.rcNormalPosition.Left), m_strIniPath)
        Buff = WritePrivateProfileString("Form", "Width", CStr(lngTwipsX * (wp.rcNormalPosition.Right - wp.rcNormalPosition.Left)), m_strIniPath)
        lngTwipsY = CInt(VB6.TwipsPerPixelY())
        Buff = WritePrivateProfileString("Form", "Top", CStr(lngTwipsY * wp.rcNormalPosition.Top), m_strIniPath)
        Buff = WritePrivateProfileString("Form", "Height", CStr(lngTwipsY * (wp.rcNormalPosition.Bottom - wp.rcNormalPosition.Top)), m_strIniPath)
        ' Saved as its number, so a form closed maximized or minimized reopens in that state.
        Buff = WritePrivateProfileString("Form", "WindowState", CStr(Me.WindowState), m_strIniPath)
    End Sub
End Class
