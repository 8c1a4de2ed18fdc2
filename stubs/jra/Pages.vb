' The site's pages, built from the race card for every request, with the structure and texts that
' the program's parsers read. Every doAction written here carries a cname that Page answers.
Public Module Pages

    Private Const Action As String = "/JRADB/accessD.html"

    ' Escapes the card's text for HTML; other characters are written as they are.
    Private Function H(ByVal text As String) As String
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Private Function DoAction(ByVal cname As String, ByVal content As String) As String
        Return String.Format("<a href=""#"" onclick=""return doAction('{0}','{1}');"">{2}</a>", Action, cname, content)
    End Function

    Private Function Html(ByVal title As String, ByVal body As String) As String
        Return "<!DOCTYPE html>" & vbLf & "<html><head><meta charset=""utf-8""><title>" & H(title) & "</title></head>" & vbLf &
               "<body>" & vbLf & body & "</body></html>" & vbLf
    End Function

    Public Function SiteMap() As String
        Return Html("サイトマップ", "<h1>サイトマップ</h1>" & vbLf &
                    "<ul><li><a href=""/"">トップページ</a></li><li>" & DoAction("pw01dli00/F3", "出馬表") & "</li></ul>" & vbLf &
                    "<h2>ＪＲＡからのお願い・お知らせ</h2>" & vbLf)
    End Function

    ' Answers a doAction's cname: the meeting page, a meeting's race list, its all-races entry page,
    ' one race's entry page, or the site's error page.
    Public Function Page(ByVal card As Card, ByVal cname As String) As String
        Dim parts As String() = cname.Split("/"c)
        Dim k, r As Integer
        If cname = "pw01dli00/F3" Then Return Meetings(card)
        If parts.Length >= 2 AndAlso Integer.TryParse(parts(1), k) AndAlso k >= 0 AndAlso k < card.Meetings.Count Then
            Dim meeting As Card.Meeting = card.Meetings(k)
            If parts.Length = 2 AndAlso parts(0) = "pw01drl00" Then Return RaceList(meeting, k)
            If parts.Length = 2 AndAlso parts(0) = "pw01dde00" Then Return Entries(meeting, meeting.Races)
            If parts.Length = 3 AndAlso parts(0) = "pw01dde00" AndAlso Integer.TryParse(parts(2), r) AndAlso r >= 0 AndAlso r < meeting.Races.Count Then
                Return Entries(meeting, {meeting.Races(r)})
            End If
        End If
        Return ErrorPage()
    End Function

    ' One kaisaiDay table a date, its meetings as buttons. With no meeting the page lacks the text
    ' that says the cards are in.
    Private Function Meetings(ByVal card As Card) As String
        Dim body As New Text.StringBuilder("<h1>出馬表</h1>" & vbLf)
        If card.Meetings.Count > 0 Then body.Append("<p>ご覧になりたいレースのボタンをクリックしてください。</p>" & vbLf)
        Dim dates As String() = card.Meetings.Select(Function(m) m.DateText).Distinct().ToArray()
        For d As Integer = 0 To dates.Length - 1
            body.AppendFormat("<table class=""kaisaiDay{0}"" height=""48""><tr><th>{1}</th>", d + 1, H(dates(d)))
            For k As Integer = 0 To card.Meetings.Count - 1
                If card.Meetings(k).DateText = dates(d) Then body.Append("<td>" & DoAction("pw01drl00/" & k, H(card.Meetings(k).Name)) & "</td>")
            Next
            body.Append("</tr></table>" & vbLf)
        Next
        Return Html("出馬表", body.ToString())
    End Function

    Private Function RaceList(ByVal meeting As Card.Meeting, ByVal k As Integer) As String
        Dim body As New Text.StringBuilder()
        body.Append("<h1>出馬表</h1><h2>" & H(meeting.Name) & "</h2>" & vbLf)
        body.Append("<table><tr><td class=""header3Text"">" & DoAction("pw01dde00/" & k, "すべてのレースを表示") & "</td></tr></table>" & vbLf)
        body.Append("<table class=""raceList"">" & vbLf & "<tr><th>レース</th><th>発走時刻</th><th>レース名</th><th>条件</th><th>距離</th><th>コース</th><th>頭数</th></tr>" & vbLf)
        body.Append("<tr><th colspan=""7"">出走取消・競走除外の馬を含みます</th></tr>" & vbLf)
        For r As Integer = 0 To meeting.Races.Count - 1
            Dim race As Card.Race = meeting.Races(r)
            body.Append("<tr><td>")
            If race.Win5 Then body.Append("<a href=""#""><img src=""/img/win5.gif"" alt=""ＷＩＮ５対象レース""></a>")
            body.Append(DoAction("pw01dde00/" & k & "/" & r, String.Format("<img src=""/img/{0}r.gif"" alt=""{0}R"">", race.Number)))
            body.AppendFormat("</td><td>{0}</td><td>", H(race.StartTime))
            If race.SpecialName = "" Then
                body.Append(H(race.ClassText))
            Else
                body.Append("<strong>" & H(race.SpecialName) & "</strong>")
                If race.Grade <> "" Then body.AppendFormat("<img src=""/img/g{0}.gif"" alt=""G{0}"">", H(race.Grade))
            End If
            body.AppendFormat("</td><td>定量</td><td>{0}m</td><td>{1}</td><td>{2}頭</td></tr>" & vbLf, H(race.Distance), H(race.Surface), race.Horses.Count)
            body.Append("<tr><td colspan=""7"">" & H(race.ClassText) & "</td></tr>" & vbLf)
        Next
        body.Append("</table>" & vbLf & "<p>" & H(meeting.Name) & "</p>" & vbLf)
        Return Html("出馬表", body.ToString())
    End Function

    ' Each race's horses in a gray12 table: cell 2 the horse, cell 6 the jockey.
    Private Function Entries(ByVal meeting As Card.Meeting, ByVal races As IEnumerable(Of Card.Race)) As String
        Dim body As New Text.StringBuilder()
        body.Append("<a name=""TOP""></a><h1>出馬表</h1><h2>" & H(meeting.Name) & "</h2>" & vbLf)
        For Each race As Card.Race In races
            body.AppendFormat("<h3>{0}R {1}</h3>" & vbLf, race.Number, H(If(race.SpecialName = "", race.ClassText, race.SpecialName)))
            body.Append("<table class=""gray12"" bgcolor=""#CCCCCC""><tbody>" & vbLf & "<tr><th>枠</th><th>馬番</th><th>馬名</th><th>性齢</th><th>負担重量</th><th>調教師</th><th>騎手</th></tr>" & vbLf)
            For i As Integer = 0 To race.Horses.Count - 1
                ' Frame number i \ 2 + 1 pairs horses in order, so horse 8 of an eight-horse race
                ' gets frame 4, where the association's card gives each horse its own frame when
                ' eight or fewer run; the sex-age, weight and trainer cells are always empty here.
                body.AppendFormat("<tr><td>{0}</td><td>{1}</td><td>{2}</td><td></td><td></td><td></td><td>{3}</td></tr>" & vbLf, i \ 2 + 1, i + 1, H(race.Horses(i).Name), H(race.Horses(i).Jockey))
            Next
            body.Append("</tbody></table>" & vbLf & "<p><a href=""#TOP"">ページトップへ</a></p>" & vbLf)
        Next
        body.Append("<p>" & H(meeting.Name) & "</p>" & vbLf)
        Return Html("出馬表", body.ToString())
    End Function

    Public Function ErrorPage() As String
        Return Html("エラー", "<p>JRA内のリンクをクリックしてご覧ください。</p>" & vbLf & "<table><tr><td><strong>パラメータエラー</strong></td></tr></table>" & vbLf)
    End Function

End Module
