' Stand-in for the VB6 compatibility library's twips and Format functions, which can't be had
' here: the members that frmMain calls. A twip is 1/1440 inch.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    Public Module Functions

        Public Function TwipsPerPixelX() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return 1440 / g.DpiX
            End Using
        End Function

        Public Function TwipsPerPixelY() As Single
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                Return 1440 / g.DpiY
            End Using
        End Function

        Public Function TwipsToPixelsX(ByVal twips As Double) As Double
            Return twips / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal twips As Double) As Double
            Return twips / TwipsPerPixelY()
        End Function

        Public Function PixelsToTwipsX(ByVal pixels As Double) As Double
            Return pixels * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal pixels As Double) As Double
            Return pixels * TwipsPerPixelY()
        End Function

        ' VB6 date formats write the month as m, which .NET reads as the minute.
        Public Function Format(ByVal expression As Date, ByVal style As String) As String
            Return expression.ToString(style.Replace("m", "M"))
        End Function

    End Module

End Namespace
