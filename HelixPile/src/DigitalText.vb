''' <summary>
''' Builds 3D wireframe glyphs for a string and draws them as wires. The constructor creates one
''' GraphicsObjectInt per character and renderGraphics draws them in order. ni is the start point,
''' nh the writing direction, nv the upward direction and ls the glyph width.
''' </summary>
Public Class DigitalText

    Private graphics As New List(Of GraphicsObjectInt)

    Public Sub New(ByRef word As String, _
                    ByRef ls As Double, _
                    ByRef ni() As Double, _
                    ByRef nh() As Double, _
                    ByRef nv() As Double)

        Dim i As Double = 0
        For Each c As Char In word
            graphics.Add(GetGraphicsWord(c, ls, {ni(0) + i * nh(0), ni(1) + i * nh(1), ni(2) + i * nh(2)}, nh, nv))
            ' The offset grows by 1.5*ls per character, leaving a gap of half a glyph width. With
            ' ls 1 and nh (1,0,0), characters start at x 0, 1.5 and 3.
            i += 1.5 * ls
        Next
    End Sub

    Public Sub renderGraphics()
        For i = 0 To graphics.Count - 1
            graphics(i).drawWire()
        Next
    End Sub


#Region "types of characters"


    Public Function GetGraphicsWord(ByRef c As Char, _
                                    ByRef ls As Double, _
                                    ByRef ni() As Double, _
                                    ByRef nh() As Double, _
                                    ByRef nv() As Double) As GraphicsObjectInt


        ' Every branch, Case Else included, returns the rectangle from getGraphicsZero, so all
        ' characters draw the same outline.
        Select Case c
            Case "0"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "1"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "2"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "3"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "4"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "5"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "6"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "7"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "8"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case "9"
                Return getGraphicsZero(ls, ni, nh, nv)
            Case Else
                Return getGraphicsZero(ls, ni, nh, nv)
        End Select

    End Function

    Public Function getGraphicsZero(ByRef ls As Double, _
                    ByRef ni() As Double, _
                    ByRef nh() As Double, _
                    ByRef nv() As Double) As GraphicsObjectInt

        Dim G3d As New GraphicsObjectInt()
        ' These are four corners, ls along nh and 2*ls along nv. With ni at the origin, nh
        ' (1,0,0), nv (0,1,0) and ls 1, they are (0,0,0), (1,0,0), (1,2,0) and (0,2,0).
        G3d.Wirevertices = {ni(0), ni(1), ni(2), _
                ni(0) + ls * nh(0), ni(1) + ls * nh(1), ni(2) + ls * nh(2), _
                ni(0) + ls * nh(0) + 2 * ls * nv(0), ni(1) + ls * nh(1) + 2 * ls * nv(1), ni(2) + ls * nh(2) + 2 * ls * nv(2), _
                ni(0) + 2 * ls * nv(0), ni(1) + 2 * ls * nv(1), ni(2) + 2 * ls * nv(2)}

        ' Holds one colour entry per vertex coordinate, all left at zero.
        G3d.Wirecolors = New Single(G3d.Wirevertices.GetUpperBound(0)) {}
        ' The index pairs are the four edges, and the last pair closes the loop back to vertex 0.
        G3d.Wireindices = {0, 1, _
                           1, 2, _
                           2, 3, _
                           3, 0}

        Return G3d
    End Function

#End Region
End Class
