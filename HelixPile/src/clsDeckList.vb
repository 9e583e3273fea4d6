''' <summary>
''' Turns a cross-section into fibers, each holding an x, y position and an area. ConcreteBatch
''' splits a rectangle into an nx by ny grid and puts one fiber at each cell centre, carrying that
''' cell's area. LongitudinalSteelBatch places bars evenly along a line, or one at a time.
''' PierSectionlist holds section objects, copies them through each one's CopyMe, and saves them to
''' file number 1 between a "Pier sections {" header and a closing brace. It loads them back by
''' reading the keyword at the start of each line. DamageTextCapsule just carries two strings.
''' </summary>
Public Class ConcreteBatch
    Public fibers As List(Of fiber)
    Sub New()
        fibers = New List(Of fiber)
    End Sub
    Sub clear()
        fibers.Clear()
    End Sub
    Sub addRec(ByVal xo, yo, xf, yf, nx, ny)
        ' dx and dy are half a cell, so centres fall at odd multiples; for xo=0, xf=10, nx=5, dx=1
        ' gives x = 1, 3, 5, 7, 9, and each area is (2dx)(2dy).
        Dim dx = (xf - xo) / (nx) / 2
        Dim dy = (yf - yo) / (ny) / 2
        Dim a = dx * dy * 4
        For i = 0 To nx - 1
            For j = 0 To ny - 1

                fibers.Add(New fiber(xo + dx * (2 * i + 1), yo + dy * (2 * j + 1), a))

            Next j
        Next i
    End Sub
End Class

Public Class DamageTextCapsule
    Public maintext As String
    Public secondaryText As String
End Class

Public Class LongitudinalSteelBatch
    Public rebarlist As List(Of fiber)
    Sub New()
        rebarlist = New List(Of fiber)
    End Sub

    Sub clear()
        rebarlist.Clear()
    End Sub
    Sub addLine(ByVal xo, yo, xf, yf, n, area)
        For i = 0 To n - 1

            ' Both end points are included; n=3 from x=0 to x=4 gives bars at 0, 2 and 4.
            rebarlist.Add(New fiber(xo + (xf - xo) * i / (n - 1), yo + (yf - yo) * i / (n - 1), area))
        Next i
    End Sub

    Sub addsingle(ByVal xo, yo, area)
        rebarlist.Add(New fiber(xo, yo, area))
    End Sub

End Class
Public Class PierSectionlist
    Public Sections As List(Of Object)
    Sub New()
        Sections = New List(Of Object)
        ' A new list starts with one default section, which is why copyMe clears the list before
        ' copying.
        Sections.Add(New ConcreteRecHollowLORNETIA("DefaultSection"))
    End Sub




    Function copyMe()
        Dim out As PierSectionlist
        out = New PierSectionlist
        out.Sections.Clear()

        For p = 0 To Me.Sections.Count - 1
            out.Sections.Add(Sections(p).CopyMe)
        Next p

        Return (out)
    End Function

    Sub save()
        ' File number 1 must already be open for output, and each section's save writes its own
        ' lines inside the braces.
        PrintLine(1, "Pier sections {")
        For item = 0 To Sections.Count - 1
            Sections(item).save()
        Next item
        PrintLine(1, "}")

    End Sub

    Sub load(ByVal sr)
        Sections.Clear()
        ' This first line is only tested for a closing brace and is otherwise not parsed, because
        ' the loop reads the next line before dispatching.
        Dim line() As String = sr.ReadLine.Split({" ", vbTab}, System.StringSplitOptions.RemoveEmptyEntries)
        While line(0) <> "}"
            line = sr.ReadLine.Split({" ", vbTab}, System.StringSplitOptions.RemoveEmptyEntries)
            ' The whole token array goes to the section's own load, which reads its fields from
            ' it.
            If line(0) = "ConcreteCircular" Then
                Dim section As New ConcreteCircularLORNETIA("")
                section.load(line)
                Sections.Add(section)
            ElseIf line(0) = "ConcreteRecHollow" Then
                Dim section As New ConcreteRecHollowLORNETIA("")
                section.load(line)
                Sections.Add(section)
            ElseIf line(0) = "}" Then
                Exit While
            Else
                ' An unknown keyword only shows a message, and reading carries on with the next
                ' line.
                MsgBox("Wrong Deck Section.")
            End If
        End While
    End Sub


End Class

Public Class fiber
    Public x As Double
    Public y As Double
    Public a As Double
    Sub New(ByVal x, y, a)
        Me.x = x
        Me.y = y
        Me.a = a
    End Sub


End Class
