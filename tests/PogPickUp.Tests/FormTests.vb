' The jobs of the main window other than the search, driven through frmMain as the program builds it.
Public Class FormTests

    <Fact>
    Public Sub StartRestoresTheSettingsAndCloseWritesThemBack()
        OnUiThread(Sub()
                       ' The [Form] section gives the window in units of 15 per pixel, and the
                       ' "left" key is lowercase here, so the key lookup must ignore case for the
                       ' window to land at x = 100.
                       Dim form As PogPickUp.frmMain = OpenForm("[PPU]", "PoListA=/tmp/a list.txt", "PoListB=/tmp/b.txt", "CheckBoxA=1", "CheckBoxB=0",
                                                                "Sort=1", "Format=1", "Order=1", "OwnerName=1", "Space=1", "OwnerSpace=1", "",
                                                                "[Form]", "left=1500", "Top=750", "Width=9000", "Height=6000", "WindowState=0")
                       Assert.Equal("/tmp/a list.txt", form.txtPoList(0).Text)
                       Assert.Equal("/tmp/b.txt", form.txtPoList(1).Text)
                       Assert.Equal(CheckState.Checked, form.cbxPoList(0).CheckState)
                       Assert.Equal(CheckState.Unchecked, form.cbxPoList(1).CheckState)
                       Assert.Equal({1, 1, 1, 1, 1, 1}, {PogPickUp.g_lngSort, PogPickUp.g_lngFormat, PogPickUp.g_lngOrder, PogPickUp.g_lngOwnerName, PogPickUp.g_lngSpace, PogPickUp.g_lngOwnerSpace})
                       ' Each [Form] value is divided by 15: 1500/15 = 100, 750/15 = 50, 9000/15 =
                       ' 600 and 6000/15 = 400.
                       Assert.Equal(New Drawing.Rectangle(100, 50, 600, 400), form.Bounds)

                       form.txtPoList(1).Text = "/tmp/c.txt"
                       form.cbxPoList(1).CheckState = CheckState.Checked
                       form.Bounds = New Drawing.Rectangle(40, 30, 700, 500)
                       ' While no search runs, cmdQuit closes the form, and closing writes every
                       ' setting back to ppu.ini before the form is disposed.
                       form.cmdQuit.PerformClick()
                       Assert.True(form.IsDisposed)
                   End Sub)
        ' The file is read only after OnUiThread has returned, so the close on the UI thread has
        ' already written it.
        Dim ini As String() = IO.File.ReadAllLines(IniPath)
        ' The new bounds are multiplied by 15 (40 → 600, 30 → 450, 700 → 10500, 500 → 7500).
        ' "Left" is now written with a capital, so the writer uses its own key names rather than
        ' the ones it read.
        Assert.Equal({"[PPU]", "PoListA=/tmp/a list.txt", "PoListB=/tmp/c.txt", "CheckBoxA=1", "CheckBoxB=1",
                      "Sort=1", "Format=1", "Order=1", "OwnerName=1", "Space=1", "OwnerSpace=1", "",
                      "[Form]", "Left=600", "Top=450", "Width=10500", "Height=7500", "WindowState=0"}, ini)
    End Sub

    <Fact>
    Public Sub ResizeMovesTheControlsAndKeepsTheMinimumSize()
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenForm()
                       ' The first size is larger than the form's minimum and the second is
                       ' smaller, so the layout is checked both after a plain resize and after the
                       ' size has been held at the minimum.
                       For Each size As Drawing.Size In {New Drawing.Size(900, 700), New Drawing.Size(300, 100)}
                           form.Size = size
                           Application.DoEvents()
                           For i As Integer = 0 To 1
                               ' The buttons keep an 8-pixel margin on the right, the browse
                               ' button sits flush against the run button, and the path box
                               ' stretches to 183 pixels short of the browse button.
                               Assert.Equal(form.ClientSize.Width - 8, form.cmdPoListExe(i).Right)
                               Assert.Equal(form.cmdPoListExe(i).Left, form.cmdPoListRef(i).Right)
                               Assert.Equal(form.cmdPoListRef(i).Left - 183, form.txtPoList(i).Width)
                           Next
                           Assert.Equal(form.ClientSize.Width - 8, form.cmdQuit.Right)
                           Assert.Equal(form.ClientSize.Height - 8, form.cmdQuit.Bottom)
                           Assert.Equal(form.ClientSize.Height - form.txtPickList.Top - 53, form.txtPickList.Height)
                       Next
                       ' 300×100 is below the minimum, so both passes end with the form at
                       ' 480×213.
                       Assert.Equal(New Drawing.Size(480, 213), form.Size)
                       form.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub ShowReportsAnEmptyOrMissingPath()
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenForm()
                       Using boxes As New BoxCloser()
                           form.txtPoList(0).Text = ""
                           form.cmdPoListExe(0).PerformClick()
                           form.txtPoList(1).Text = "/tmp/no such dir/list.txt"
                           form.cmdPoListExe(1).PerformClick()
                           ' The empty path and the missing path each open one box, in click
                           ' order. The second box puts the path in brackets on a new line.
                           Assert.Equal({"PO馬一覧テキストが指定されていません。", "PO馬一覧テキストが見つかりません。" & vbCrLf & "[/tmp/no such dir/list.txt]"}, boxes.Texts)
                       End Using
                       form.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub BrowseCancelledKeepsThePath()
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenForm()
                       form.txtPoList(1).Text = "/tmp/kept.txt"
                       ' An earlier pick on the other list leaves its name in the dialog.
                       form.dlgPoListOpen.FileName = "/tmp/picked-for-a.txt"
                       Using boxes As New BoxCloser()
                           form.cmdPoListRef(1).PerformClick()
                           ' BoxCloser closes the file dialog as a cancel would, and that dialog
                           ' must be the only window that opened.
                           Assert.Single(boxes.Texts)
                       End Using
                       Assert.Equal("/tmp/kept.txt", form.txtPoList(1).Text)
                       form.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub DroppingAFileSetsItsPath()
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenForm()
                       ' Two files are dropped, but only the first one becomes the path.
                       Dim data As New DataObject(DataFormats.FileDrop, New String() {"/tmp/dropped.txt", "/tmp/second.txt"})
                       Dim e As New DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
                       ' Control's protected OnDragEnter and OnDragDrop raise the handlers on the
                       ' list-B text box directly, with no real drag taking place. The shared
                       ' event args carry the effect from one call to the next.
                       Dim raise = Sub(name As String) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form._txtPoList_1, {e})
                       raise("OnDragEnter")
                       Assert.Equal(DragDropEffects.Copy, e.Effect)
                       ' The drop is checked only after DragEnter has offered Copy.
                       raise("OnDragDrop")
                       Assert.Equal("/tmp/dropped.txt", form.txtPoList(1).Text)
                       Assert.Equal("", form.txtPoList(0).Text)
                       form.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub CopyAndCtrlASelectTheWholeResult()
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenForm()
                       ' Before a search the result is empty, and so is what Copy leaves.
                       Clipboard.SetText("old")
                       ' Copy sends the whole result even when it is empty, which overwrites "old"
                       ' with an empty string.
                       form.cmdCopy.PerformClick()
                       Assert.Equal("", Clipboard.GetText())

                       form.txtPickList.Text = "1/5 中山 １Ｒ" & vbCrLf & "馬主 ホース 騎手" & vbCrLf
                       ' OnKeyDown is called through reflection, so only the form's own key
                       ' handling runs and the text box's built-in handling does not.
                       Dim keyDown = Sub(keys As Keys) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form.txtPickList, {New KeyEventArgs(keys)})
                       form.txtPickList.Select(0, 0)
                       keyDown(Keys.A)
                       Assert.Equal(0, form.txtPickList.SelectionLength)
                       ' A alone selects nothing. A with Control selects the whole result.
                       keyDown(Keys.A Or Keys.Control)
                       Assert.Equal(form.txtPickList.Text, form.txtPickList.SelectedText)
                       ' Ctrl+A as the runtime delivers it also reaches the text box's own handling.
                       form.txtPickList.Select(0, 0)
                       form.txtPickList.Focus()
                       ' Under Xvfb the X input focus has to be given to the form before SendKeys
                       ' can reach the text box.
                       GiveInputFocus(form)
                       SendKeys.SendWait("^a")
                       Assert.Equal(form.txtPickList.Text, form.txtPickList.SelectedText)

                       form.txtPickList.Select(0, 0)
                       ' With nothing selected, Copy still copies the whole result.
                       form.cmdCopy.PerformClick()
                       Assert.Equal(form.txtPickList.Text, Clipboard.GetText())
                       form.Close()
                   End Sub)
    End Sub

End Class
