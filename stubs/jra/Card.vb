' The race card that the site stand-in builds its pages from: a plain text file, one record a line,
' fields separated by commas. Blank lines and lines starting with # are skipped.
'   date,1月5日（日）                       a race day as the site prints it
'   meeting,1回中山2日                       a meeting on the last date
'   race,11,15:45,4歳以上オープン,中山金杯,3,2000,芝,WIN5
'        number, start time, class, special name (or empty), grade 1/2/3 (or empty), distance in
'        metres, surface (芝, ダート, 障害, 芝→ダート), WIN5 (or empty); a race of the last meeting
'   horse,ホースネーム,☆横山和                a horse of the last race, with its jockey as printed
Public Class Card
    Public ReadOnly Meetings As New List(Of Meeting)

    Public Class Meeting
        Public DateText As String
        Public Name As String
        Public ReadOnly Races As New List(Of Race)
    End Class

    Public Class Race
        Public Number As Integer
        Public StartTime, ClassText, SpecialName, Grade, Distance, Surface As String
        Public Win5 As Boolean
        Public ReadOnly Horses As New List(Of Horse)
    End Class

    Public Class Horse
        Public Name, Jockey As String
    End Class

    Public Shared Function Read(ByVal path As String) As Card
        Dim card As New Card
        Dim strDate As String = ""
        Dim lngLine As Integer = 0
        For Each strLine As String In IO.File.ReadAllLines(path)
            lngLine += 1
            strLine = strLine.Trim()
            If strLine = "" OrElse strLine.StartsWith("#") Then Continue For
            Dim fields As String() = strLine.Split(","c).Select(Function(field) field.Trim()).ToArray()
            Try
                Select Case fields(0)
                    Case "date"
                        strDate = fields(1)
                    Case "meeting"
                        card.Meetings.Add(New Meeting With {.DateText = strDate, .Name = fields(1)})
                    Case "race"
                        card.Meetings.Last().Races.Add(New Race With {.Number = CInt(fields(1)), .StartTime = fields(2), .ClassText = fields(3),
                            .SpecialName = fields(4), .Grade = fields(5), .Distance = fields(6), .Surface = fields(7), .Win5 = fields.Length > 8 AndAlso fields(8) = "WIN5"})
                    Case "horse"
                        card.Meetings.Last().Races.Last().Horses.Add(New Horse With {.Name = fields(1), .Jockey = fields(2)})
                    Case Else
                        Throw New FormatException("unknown record")
                End Select
            Catch ex As Exception
                Throw New FormatException(String.Format("{0} line {1}: {2}", path, lngLine, strLine), ex)
            End Try
        Next
        Return card
    End Function
End Class
