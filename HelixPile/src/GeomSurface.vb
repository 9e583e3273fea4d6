''' <summary>
''' Tests whether a point lies on or above a profile given by x and y lists, which are shared with
''' the caller rather than copied. IsAboveOrOnSurface takes the first segment whose x range holds
''' the point, interpolates the profile height there, and compares both values at 4 decimals: on
''' (0,0)-(10,5), xp 4 gives 2, so yp 2.00001 counts as on. Interior matches need x(i) &lt; x(i+1);
''' vertical segments use their lower end; no match shows a message and returns 0.
''' </summary>
Public Class GeomSurface
    Dim gT As Integer = 4


    Public x As New List(Of Double)
    Public y As New List(Of Double)


    Sub New(ByRef x As List(Of Double), ByRef y As List(Of Double))

        Me.x = x
        Me.y = y

    End Sub
    Function IsAboveOrOnSurface(ByRef xp As Double, ByRef yp As Double)
        Dim yc As Double
        For i = 0 To x.Count - 2

            If (x(i) <> x(i + 1)) Then
                If (xp > x(i) And xp < x(i + 1)) Then

                    yc = y(i) + (y(i + 1) - y(i)) * (xp - x(i)) / (x(i + 1) - x(i))

                    If Math.Round(yp, gT) >= Math.Round(yc, gT) Then Return True

                    Return False
                ElseIf (Math.Round(xp, gT) = Math.Round(x(i), gT)) Then

                    yc = y(i)
                    If Math.Round(yp, gT) >= Math.Round(yc, gT) Then Return True

                    Return False
                ElseIf (Math.Round(xp, gT) = Math.Round(x(i + 1), gT)) Then

                    yc = y(i + 1)

                    If Math.Round(yp, gT) >= Math.Round(yc, gT) Then Return True
                    Return False
                End If
            ElseIf (Math.Round(xp, gT) = Math.Round(x(i), gT)) Then

                yc = Math.Min(y(i), y(i + 1))

                If Math.Round(yp, gT) >= Math.Round(yc, gT) Then Return True
                Return False
            End If
        Next

        MsgBox("outside boundaries!!!!")
        Return 0
    End Function

End Class
