' The search (検索) and Stop (中止), through frmMain and the browser stand-in against the site stand-in.
Public Class SearchTests

    ''' <summary>
    ''' Card holds the lines the site reads. There are two dates and four meetings. One race lists a
    ''' horse, ハードル, that is on neither list. Others include a steeplechase, a surface change, a
    ''' graded race (field "3") and WIN5 marks, which lets the expected output show how each one is
    ''' printed.
    ''' </summary>
    Private Shared ReadOnly Card As String() = {
        "date,1月5日（土）",
        "meeting,1回京都1日",
        "race,4,11:30,障害4歳以上未勝利,,,2910,障害,",
        "horse,ジャンプキング,☆中村", "horse,ハードル,小林",
        "race,10,14:50,4歳以上1000万下,寿ステークス,,1400,芝→ダート,WIN5",
        "horse,スズカゼ,Ｍ．デムーロ",
        "meeting,1回中山1日",
        "race,5,12:15,3歳新馬,メイクデビュー中山,,1600,芝,",
        "horse,ミライノツバサ,△鈴木",
        "race,11,15:45,4歳以上オープン,中山金杯,3,2000,芝,",
        "horse,グランドスワロー,▲山本", "horse,サクラノミチ,田中",
        "date,1月6日（日）",
        "meeting,1回福島1日",
        "race,1,10:05,3歳未勝利,,,1200,ダート,",
        "horse,ヒノクニ,林",
        "meeting,1回中山2日",
        "race,12,16:20,4歳以上500万下,,,1800,ダート,WIN5",
        "horse,アサヒノボル,山田"}

    ''' <summary>
    ''' "見出し行" has no comma, so it is not a horse line. The other six lines give the "6 頭" count.
    ''' Three horses belong to the same owner.
    ''' </summary>
    Private Shared ReadOnly ListA As String() = {"ジャンプキング,山田太郎", "スズカゼ,鈴木花子", "見出し行", "ミライノツバサ,山田太郎",
                                                 "サクラノミチ,佐藤一", "ヒノクニ,山田太郎", "アサヒノボル,鈴木花子"}
    ''' <summary>
    ''' サクラノミチ is also on list A under another owner, so it is printed once under each list.
    ''' </summary>
    Private Shared ReadOnly ListB As String() = {"グランドスワロー,高橋一郎", "サクラノミチ,林"}

    ' Starts the form with these lists (Nothing leaves a list unchecked) and output settings.
    Private Shared Function OpenWithLists(ByVal listA As String(), ByVal listB As String(), ByVal ParamArray settings() As String) As PogPickUp.frmMain
        ' A list given as Nothing still gets its path line, with CheckBox set to 0. Its file is
        ' not written, so the search must skip unchecked lists and never read them.
        Dim ini As New List(Of String) From {"[PPU]"}
        For Each list In {New With {.Name = "A", .Lines = listA}, New With {.Name = "B", .Lines = listB}}
            Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "PogPickUp list " & list.Name & ".txt")
            If list.Lines IsNot Nothing Then IO.File.WriteAllLines(path, list.Lines)
            ini.Add("PoList" & list.Name & "=" & path)
            ini.Add("CheckBox" & list.Name & "=" & If(list.Lines Is Nothing, "0", "1"))
        Next
        ini.AddRange(settings)
        Return OpenForm(ini.ToArray())
    End Function

    ' Presses 検索 and returns the text of every box the search showed.
    Private Shared Function Search(ByVal form As PogPickUp.frmMain) As List(Of String)
        ' PerformClick returns only when the search is over. The box texts are taken before the
        ' timer is disposed.
        Using boxes As New BoxCloser()
            form.cmdPickUp.PerformClick()
            ' After any search, whether it ends in success or an error, the 検索 button is enabled
            ' again and cmdQuit shows 終了 rather than 中止.
            Assert.True(form.cmdPickUp.Enabled)
            Assert.Equal("終了", form.cmdQuit.Text)
            Return boxes.Texts
        End Using
    End Function

    <Fact>
    Public Sub SearchPrintsTheEnteredHorsesOfBothLists()
        Using site As New Site(Card)
            OnUiThread(Sub()
                           Dim form As PogPickUp.frmMain = OpenWithLists(ListA, ListB)
                           ' The search ends with a single box that gives one count per checked
                           ' list.
                           Assert.Equal({"A ： 6 頭" & vbCrLf & "B ： 2 頭" & vbCrLf & "見つかりました。"}, Search(form))
                           ' Under default settings each race prints a header line, then one
                           ' "owner horse jockey" line per horse, then a blank line. Jockey marks
                           ' such as ☆ and "Ｍ．" are dropped. List B follows a dashed line.
                           Assert.Equal(String.Join(vbCrLf, {
                               "1/5 中山 ５Ｒ 芝1600 新馬", "山田太郎 ミライノツバサ 鈴木", "",
                               "1/5 中山 11Ｒ 芝2000 中山金杯[ＧIII]", "佐藤一 サクラノミチ 田中", "",
                               "1/5 京都 ４Ｒ 障2910 障害未勝利", "山田太郎 ジャンプキング 中村", "",
                               "1/5 京都 10Ｒ ダ1400 寿ステークス[1000]", "鈴木花子 スズカゼ デムーロ", "",
                               "1/6 福島 １Ｒ ダ1200 未勝利", "山田太郎 ヒノクニ 林", "",
                               "1/6 中山 12Ｒ ダ1800 500万下", "鈴木花子 アサヒノボル 山田", "",
                               "----------------------------------------", "",
                               "1/5 中山 11Ｒ 芝2000 中山金杯[ＧIII]", "高橋一郎 グランドスワロー 山本", "林 サクラノミチ 田中", ""}), form.txtPickList.Text)
                           Assert.Equal("出走馬 A ： 6 頭" & vbCrLf & "出走馬 B ： 2 頭", form.lblResult.Text)
                           Assert.Equal("検索終了", form.lblState.Text)
                           form.Close()
                       End Sub)
        End Using
    End Sub

    ' Sort 0 keeps the dates and orders the courses of each; Sort 1 orders by course alone. Order 0
    ' is the north-to-south table, Order 1 the main courses first; Sort 0 with Order 1 keeps the page.
    <Theory>
    <InlineData(0, 0, "1/5 中山|1/5 京都|1/6 福島|1/6 中山")>
    <InlineData(0, 1, "1/5 京都|1/5 中山|1/6 福島|1/6 中山")>
    <InlineData(1, 0, "1/6 福島|1/5 中山|1/6 中山|1/5 京都")>
    <InlineData(1, 1, "1/5 中山|1/6 中山|1/5 京都|1/6 福島")>
    Public Sub SortAndOrderArrangeTheMeetings(ByVal sort As Integer, ByVal order As Integer, ByVal expected As String)
        Using site As New Site(Card)
            OnUiThread(Sub()
                           Dim form As PogPickUp.frmMain = OpenWithLists(ListA, Nothing, "Sort=" & sort, "Order=" & order)
                           Search(form)
                           Dim meetings As New List(Of String)
                           ' Only race header lines contain the full-width "Ｒ". With Format 0
                           ' their first two words are the date and the course.
                           For Each line As String In form.txtPickList.Lines.Where(Function(l) l.Contains("Ｒ"))
                               ' A meeting is recorded the first time it appears, so the list
                               ' keeps the printed order. For example, 1/5 中山 appears once even
                               ' though it has two races.
                               Dim meeting As String = String.Join(" ", line.Split(" "c).Take(2))
                               If Not meetings.Contains(meeting) Then meetings.Add(meeting)
                           Next
                           Assert.Equal(expected, String.Join("|", meetings))
                           form.Close()
                       End Sub)
        End Using
    End Sub

    ' Format 1 puts the course first; OwnerName 1 the owner last; Space pads the horse to 9
    ' characters, the jockey to 4 when the owner follows it, and the owner to the list's widest
    ' (OwnerSpace 0 on the left, 1 on the right when the owner comes first).
    <Theory>
    <InlineData(1, 1, 0, 0, "中山 1/5 11Ｒ 芝2000 中山金杯[ＧIII]|グランドスワロー 山本 高橋一郎|サクラノミチ 田中 林|")>
    <InlineData(0, 0, 1, 0, "1/5 中山 11Ｒ 芝2000 中山金杯[ＧIII]|高橋一郎 グランドスワロー   山本|      林 サクラノミチ       田中|")>
    <InlineData(0, 0, 1, 1, "1/5 中山 11Ｒ 芝2000 中山金杯[ＧIII]|高橋一郎 グランドスワロー   山本|林       サクラノミチ       田中|")>
    <InlineData(0, 1, 1, 1, "1/5 中山 11Ｒ 芝2000 中山金杯[ＧIII]|グランドスワロー   山本     高橋一郎|サクラノミチ       田中     林|")>
    Public Sub OutputSettingsShapeTheLines(ByVal format As Integer, ByVal ownerName As Integer, ByVal space As Integer, ByVal ownerSpace As Integer, ByVal expected As String)
        Using site As New Site(Card)
            OnUiThread(Sub()
                           ' Only list B is checked, which leaves one race. Its two owners are 4
                           ' and 1 characters wide.
                           Dim form As PogPickUp.frmMain = OpenWithLists(Nothing, ListB, "Format=" & format, "OwnerName=" & ownerName, "Space=" & space, "OwnerSpace=" & ownerSpace)
                           Search(form)
                           ' Padding counts a full-width character as two. グランドスワロー (16) gets 2
                           ' spaces to reach 18, plus 1 separator, for 3 spaces. サクラノミチ (12) gets
                           ' 6 plus 1, for 7. 林 (2) gets 6 spaces to match 高橋一郎 (8). 山本 (4) gets 4
                           ' spaces to reach 8, plus 1, for 5.
                           Assert.Equal(expected.Replace("|", vbCrLf), form.txtPickList.Text)
                           form.Close()
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AListWithNoHorseOwnerLineStopsTheSearch()
        OnUiThread(Sub()
                       ' List B has a heading line and an empty line, but no "horse,owner" line.
                       ' That stops the search before any page is loaded, so this test needs no
                       ' site.
                       Dim form As PogPickUp.frmMain = OpenWithLists(ListA, {"見出し行", ""})
                       Dim path As String = form.txtPoList(1).Text
                       Assert.Equal({"PO馬一覧テキストを「*,*」の書式で書いてください。" & vbCrLf & "[" & path & "]"}, Search(form))
                       Assert.Equal("検索中止", form.lblState.Text)
                       form.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub AnUnreachableSiteIsReported()
        ' The proxy is pointed at a port that was just freed and that nothing listens on, so every
        ' request fails to connect.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", Site.FreePort())
        OnUiThread(Sub()
                       Dim form As PogPickUp.frmMain = OpenWithLists(ListA, Nothing)
                       Assert.Equal({"JRA公式サイトに接続できません。通信状況を確認して下さい。"}, Search(form))
                       form.Close()
                   End Sub)
    End Sub

    ' The site's own error page, here because the card loses its meetings between two pages, is
    ' reported once and ends the search.
    <Fact>
    Public Sub TheSitesErrorPageIsReportedOnce()
        Using site As New Site(Card)
            OnUiThread(Sub()
                           Dim form As PogPickUp.frmMain = OpenWithLists(ListA, Nothing)
                           AddHandler form.WebBrowser1.ProgressChanged, Sub(sender, e)
                                                                            ' Once the first page containing this phrase has
                                                                            ' loaded, the card is cut down to its date, so the
                                                                            ' next page the site builds finds no meetings and
                                                                            ' returns its error page.
                                                                            If form.WebBrowser1.Document.Body.OuterHtml.Contains("ご覧になりたいレース") Then IO.File.WriteAllLines(site.CardPath, {"date,1月5日（土）"})
                                                                        End Sub
                           ' Exactly one box is expected, even though the error page may raise
                           ' more load events.
                           Assert.Equal({"パラメータエラーです。最初からやり直してください。"}, Search(form))
                           form.Close()
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ACardNotYetPublishedIsReportedAfter30Seconds()
        Using site As New Site("date,1月5日（土）")
            OnUiThread(Sub()
                           Dim form As PogPickUp.frmMain = OpenWithLists(ListA, Nothing)
                           Dim started As Date = Now
                           ' With a card holding only a date, the program keeps retrying before it
                           ' gives up with this box.
                           Assert.Equal({"JRA公式サイトに出馬表が登録されていない可能性があります。" & vbCrLf & "出馬表が登録されているか確認して下さい。"}, Search(form))
                           ' The lower bound of 30 seconds proves the program waited. The upper
                           ' bound leaves 10 seconds of slack.
                           Assert.InRange((Now - started).TotalSeconds, 30, 40)
                           form.Close()
                       End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheSearchAtItsNextCheck()
        Using site As New Site(Card)
            OnUiThread(Sub()
                           Dim form As PogPickUp.frmMain = OpenWithLists(ListA, Nothing)
                           AddHandler form.WebBrowser1.ProgressChanged, Sub(sender, e)
                                                                            ' cmdQuit reads 中止 only while a search runs.
                                                                            ' Clicking it at the first progress event sets the
                                                                            ' stop flag, and the search checks that flag later.
                                                                            If form.cmdQuit.Text = "中止" Then form.cmdQuit.PerformClick()
                                                                        End Sub
                           Assert.Equal({"中止ボタン押下により、サイトマップの読み込みを中止しました。"}, Search(form))
                           ' A stopped search prints nothing. The form stays open because the
                           ' click counted as a stop and not as a quit.
                           Assert.Equal("", form.txtPickList.Text)
                           Assert.False(form.IsDisposed)
                           form.Close()
                       End Sub)
        End Using
    End Sub

End Class
