''' <summary>
''' Describes the deck's plan curve in one of two modes, chosen by useSingleValue: a circular arc
''' from RadiusCurv and Length, or a spline through XY points parametrised by arc length.
''' </summary>
Public Class XYdeckGeometry
    Sub New()
    End Sub
    ''' <summary>
    ''' Arc mode; Radius must be nonzero because every arc formula divides by it.
    ''' </summary>
    Sub New(Radius As Double, L As Double)
        RadiusCurv = Radius
        Length = L
        useSingleValue = True
    End Sub
    Sub New(x() As Object, y() As Object)
        XYSpline = New SplineArcLength(x, y)
        useSingleValue = False
    End Sub
    ''' <summary>
    ''' Only the active mode's fields are carried over; the spline is duplicated through its own
    ''' copyme.
    ''' </summary>
    Function copyme() As Object
        Dim myn As New XYdeckGeometry
        If useSingleValue Then
            myn.useSingleValue = useSingleValue
            myn.Length = Length
            myn.RadiusCurv = RadiusCurv
        Else
            myn.useSingleValue = useSingleValue
            myn.XYSpline = XYSpline.copyme()
        End If
        Return myn
    End Function
    ''' <summary>
    ''' Writes to file number 1, which the caller must already have open: three tokens in arc mode,
    ''' otherwise the keyword followed by x y pairs.
    ''' </summary>
    Sub save()
        If useSingleValue Then
            PrintLine(1, "PlanGeometry " & CStr(RadiusCurv) & " " & CStr(Length))
            Exit Sub
        End If
        Dim line As String = ""
        For i = 0 To XYSpline.x.Count - 1
            line = line & " " & CStr(XYSpline.x(i)) & " " & CStr(XYSpline.y(i))
        Next
        PrintLine(1, "PlanGeometry " & line)
    End Sub
    Sub load(sr)
        ' Spaces and tabs both split, and empty tokens are dropped, so the double space save
        ' writes after the keyword is harmless.
        Dim dat() As String = sr.ReadLine().Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)

        ' Upper bound 2 means exactly three tokens: the keyword, the radius and the length.
        If dat.GetUpperBound(0) = 2 Then
            useSingleValue = True
            RadiusCurv = CDbl(dat(1))
            Length = CDbl(dat(2))
        Else
            useSingleValue = False
            ' For two points there are five tokens with upper bound 4, so 4/2-1 = 1 and x and y
            ' get indices 0 and 1, filled from tokens 1,2 and 3,4.
            Dim x(dat.GetUpperBound(0) / 2 - 1) As Double
            Dim y(dat.GetUpperBound(0) / 2 - 1) As Double
            For i = 0 To dat.GetUpperBound(0) / 2 - 1
                x(i) = dat(i * 2 + 1)
                y(i) = dat(i * 2 + 2)
            Next i
            XYSpline = New SplineArcLength(x, y)
        End If
    End Sub
    Function decklength()
        If useSingleValue Then
            Return Length
        Else
            Return XYSpline.L(XYSpline.L.GetUpperBound(0))
        End If
    End Function
    ''' <summary>
    ''' With θ = L/R, R·sinθ·tan(θ/2) equals R·(1−cosθ), so the arc starts at the origin heading
    ''' along +x and bends toward +y; R = 100 and L = 50π give x = 100, y = 100, rz = −π/2.
    ''' </summary>
    Sub getPoint(ByRef point As pointLornetia)
        Dim L = point.L
        If useSingleValue Then
            point.x = RadiusCurv * Math.Sin(L / RadiusCurv)
            point.y = (RadiusCurv * Math.Sin(L / RadiusCurv)) * Math.Tan((L / RadiusCurv) / 2)
            point.rz = -L / RadiusCurv
        Else
            ' x is found from arc length first; y and the angle are then looked up with that x.
            point.x = Splinegetx(L)
            point.y = Splinegety(point.x, L)
            point.rz = -Splinegetangle(point.x, L)
        End If
    End Sub
    Function getX(li)
        If useSingleValue Then
            Return RadiusCurv * (Math.Sin(li / RadiusCurv))
        Else
            Return Splinegetx(li)
        End If
    End Function
    Function getY(li)
        If useSingleValue Then
            Return (RadiusCurv * Math.Sin(li / RadiusCurv)) * Math.Tan(li / RadiusCurv / 2)
        Else
            Return Splinegety(Splinegetx(li), li)
        End If
    End Function
    Sub Draw2DSection(ByRef illustration As PictureBox, ByRef graphics As Graphics)
        sectionGraphics.define(illustration, illustration.BackColor)
        sectionGraphics.clearBackGround()

        Dim x1 As Double = 0
        Dim x2 As Double = decklength()
        ' Scaling and centring use the straight span between the two end points, not the curve's
        ' bounding box.
        Dim delX As Double = getX(x2) - getX(x1)
        Dim delY As Double = getY(x2) - getY(x1)
        Dim drawPen As New Pen(Brushes.Black, 0.1)
        ' If one span is zero, its ratio is an infinite Double and Math.Min picks the other.
        Dim factor As Single = 0.9 * Math.Min(sectionGraphics.width / delX, sectionGraphics.height / delY)
        Dim div = 20
        For i = 0 To div - 1
            ' 20 straight segments at equal arc-length steps, each shifted by half the end-point
            ' span.
            sectionGraphics.drawline(drawPen, getX(i * x2 / div) - delX / 2, getX((i + 1) * x2 / div) - delX / 2, getY(i * x2 / div) - delY / 2, getY((i + 1) * x2 / div) - delY / 2, factor, factor)
        Next
        sectionGraphics.drawFillCircle(drawPen, Brushes.DarkSlateGray, 0.03 * x2, factor, getX(0) - delX / 2, getY(0) - delY / 2)
        sectionGraphics.drawFillCircle(drawPen, Brushes.DarkSlateGray, 0.03 * x2, factor, getX(x2) - delX / 2, getY(x2) - delY / 2)
        sectionGraphics.drawCartesian(drawPen, Brushes.DarkSlateGray, "X", "Y", -sectionGraphics.Midwidth * 0.9, -sectionGraphics.Midheight * 0.8, 20)
        sectionGraphics.RenderInPicture(graphics)
        drawPen.Dispose()
    End Sub
    Function Splinegetx(Li)
        Return XYSpline.SplineXvalue(Li)
    End Function
    Function Splinegety(x, Li)
        Return XYSpline.SplineValue(x, Li)
    End Function
    Function Splinegetangle(x, Li)
        ' getPoint negates this arctangent for rz, as it negates θ for the arc.
        Return Math.Atan(XYSpline.SplineAngle(x, Li))
    End Function
    Public XYSpline As New SplineArcLength
    ''' <summary>
    ''' A parameterless instance is therefore an arc with zero radius and length until load or the
    ''' fields set it.
    ''' </summary>
    Public useSingleValue As Boolean = True
    Public RadiusCurv As Double
    Public Length As Double
    Dim sectionGraphics As New graphics2dLORNETIA
End Class

''' <summary>
''' Describes how the deck cross-section changes along the length; TypeToNext(i) is the transition
''' from station i−1 to station i.
''' </summary>
Public Class SectionEvolution
    Sub New()
    End Sub
    Sub clear()
        sectionIds.Clear()
        L.Clear()
        TypeToNext.Clear()
        ParabolaSectionData.Clear()
    End Sub
    Function CopyMe()
        Dim myNew As New SectionEvolution
        For i = 0 To sectionIds.Count - 1
            myNew.sectionIds.Add(sectionIds(i))
        Next
        For i = 0 To L.Count - 1
            myNew.L.Add(L(i))
        Next
        For i = 0 To TypeToNext.Count - 1
            myNew.TypeToNext.Add(TypeToNext(i))
        Next
        ' Parabola groups are rebuilt from the copied lists, not copied.
        If sectionIds.Count > 1 Then myNew.CalculatesParabolaData()
        Return myNew
    End Function
    ''' <summary>
    ''' With one id the deck is prismatic and Li is ignored; with none, Nothing is returned.
    ''' </summary>
    Function getSectionAt(ByRef Li As Double)
        Dim a
        If sectionIds.Count = 1 Then
            a = DeckSections.sections(sectionIds(0))
        ElseIf sectionIds.Count > 1 Then
            a = getSectionNonPrismatic(Li)
        End If
        Return a
    End Function
    Function getDepthAt(ByRef Li As Double)
        Dim a
        If sectionIds.Count = 1 Then
            a = DeckSections.sections(sectionIds(0)).getH()
        ElseIf sectionIds.Count > 1 Then
            a = getSectionNonPrismatic(Li).H
        End If
        Return a
    End Function

    ''' <summary>
    ''' The first interval L(i)..L(i+1) containing Li is used, so at a shared station the earlier
    ''' interval wins; outside the range, or where no parabola group covers Li, Nothing is returned.
    ''' </summary>
    Function getSectionNonPrismatic(ByRef Li As Double)
        Dim mySec
        For i = 0 To L.Count - 2
            If Li >= L(i) And Li <= L(i + 1) Then 'cumple para una de las combinaciones
                If TypeToNext(i + 1) = "linear" Then
                    ' For example, L(i)=0, L(i+1)=10 and Li=2.5 give 0.25.
                    Dim percentage = (Li - L(i)) / (L(i + 1) - L(i))
                    mySec = DeckSections.sections(sectionIds(i)).getIntermediateSectionLinear(DeckSections.sections(sectionIds(i + 1)), percentage)
                    Exit For
                ElseIf TypeToNext(i + 1) = "parabola" Then
                    For j = 0 To ParabolaSectionData.Count - 1
                        If Li >= ParabolaSectionData(j).Lin And Li <= ParabolaSectionData(j).Lf Then
                            mySec = ParabolaSectionData(j).getIntermediateSection(Li)
                            ' GoTo leaves both loops at once, which Exit For cannot.
                            GoTo theend
                        End If
                    Next j
                End If
            End If
        Next i
theend:
        Return mySec
    End Function
    Function getSectionNonPrismaticLinear(ByRef percentage, ByRef secId1, ByRef secId2)
    End Function
    ''' <summary>
    ''' Each run of consecutive "parabola" transitions becomes one group: the first transition adds
    ''' both its stations, later ones only their end station. Types (unused, parabola, parabola,
    ''' linear, parabola) give groups of stations 0–2 and 3–4. Only "linear" ends a run. TypeToNext
    ''' needs at least as many entries as sectionIds.
    ''' </summary>
    Sub CalculatesParabolaData()
        ParabolaSectionData.Clear()
        Dim flagConjuntoParabolico As Boolean = False
        If TypeToNext.Count > 1 Then
            For i = 1 To sectionIds.Count - 1
                If TypeToNext(i) = "parabola" Then
                    If flagConjuntoParabolico Then
                        ParabolaSectionData(ParabolaSectionData.Count - 1).AddSection(L(i), sectionIds(i))
                    Else
                        flagConjuntoParabolico = True
                        ParabolaSectionData.Add(New ParabolaSectionData)
                        ParabolaSectionData(ParabolaSectionData.Count - 1).AddSection(L(i - 1), sectionIds(i - 1))
                        ParabolaSectionData(ParabolaSectionData.Count - 1).AddSection(L(i), sectionIds(i))
                    End If
                ElseIf TypeToNext(i) = "linear" Then
                    flagConjuntoParabolico = False
                End If
            Next i
            ' Splines are fitted only after every station of every group is added.
            For i = 0 To ParabolaSectionData.Count - 1
                ParabolaSectionData(i).tuneSplines()
            Next i
        End If
    End Sub
    Sub ReAdjustWithDeleteofSection()
        CalculatesParabolaData()
    End Sub
    ''' <summary>
    ''' Neither this nor DeleteSection rebuilds ParabolaSectionData; ReAdjustWithDeleteofSection
    ''' does.
    ''' </summary>
    Sub replaceSection(secInit, secNow)
        For i = 0 To sectionIds.Count - 1
            If sectionIds(i) = secInit Then sectionIds(i) = secNow
        Next
    End Sub
    Sub DeleteSection(sec)
        For i = 0 To sectionIds.Count - 1
            ' The id is set to 0 in place, so the three lists keep the same length.
            If sectionIds(i) = sec Then sectionIds(i) = 0
        Next
    End Sub
    ''' <summary>
    ''' sectionIds, L and TypeToNext are parallel lists indexed by station.
    ''' </summary>
    Public sectionIds As New List(Of Integer)
    Public L As New List(Of Double)
    Public TypeToNext As New List(Of String)
    Public ParabolaSectionData As New List(Of ParabolaSectionData)

End Class
