' Reshapes a stage's ground-surface polyline to an excavation or backfill profile and keeps
' surface-following loads at the right elevations. PerformExcavation and PerformBackfill run the
' same four passes over the stage's SurfaceL array. They first insert points where the profile
' crosses the surface, then remove coincident points, then insert profile vertices on the relevant
' side of the surface, and finally clamp surface points inside each profile segment's X span down
' or up to the profile. Other routines draw layer and pore-pressure lines and write and read them
' as text, advancing a ByRef position N past each line. The remaining routines create surcharges
' and line loads and refresh their per-stage elevations from each stage's surface through
' SurfaceElevationAtX.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting
Imports DeepExCloud
Imports DeepEx.API
Imports Triangle.Meshing
Imports DeepEx
Imports System.Numerics

Partial Module MOD_DesignSection


    ''' <summary>
    ''' Lowers the surface of MyST to the cut profile Xcut/Ycut wherever the profile lies below it.
    ''' SurfaceL is taken to be ordered by increasing X, as the strict X tests in the vertex pass
    ''' require. Example: surface (0,10),(20,10) and cut (5,10),(8,6),(12,6),(15,10). The crossings
    ''' fall on cut endpoints, so pass one adds nothing. The vertex pass adds all four cut vertices,
    ''' giving (0,10),(5,10),(8,6),(12,6),(15,10),(20,10).
    ''' </summary>
    Public Sub PerformExcavation(ByVal MyN As Integer, ByRef MyST As Stage, ByRef Xcut() As Double, ByVal Ycut() As Double)
        Dim iP As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Xin As Double
        Dim YIN As Double
        Dim nNew As Integer
        Dim Y() As Double

        Dim nP As Integer
        Dim nS As Integer
        Dim Xini1 As Double
        Dim Yini1 As Double
        Dim Xfin1 As Double
        Dim Yfin1 As Double

        Dim XX2 As Double
        Dim YY2 As Double
        Dim XX1 As Double
        Dim YY1 As Double
        Dim VC As Double

        ' nP is the upper bound, so the profile has nP+1 vertices and nP segments.
        nP = Xcut.GetUpperBound(0)
        ReDim Y(nP)


        For i = 0 To nP - 1
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)
            Xfin1 = Xcut(i + 1)
            Yfin1 = Ycut(i + 1)

            ' Swaps both ends together so Xini1 <= Xfin1, which the later range tests and
            ' interpolation rely on.
            If Xini1 > Xfin1 Then Xfin1 = Xini1 : Yfin1 = Yini1 : Xini1 = Xcut(i + 1) : Yini1 = Ycut(i + 1)
            ' Re-read for each cut segment because crossings added for earlier segments have
            ' already grown the array.
            nNew = MyST.SurfaceL.GetUpperBound(0)

            ' A vertical cut segment has no X span, so it is skipped in this pass.
            If Xini1 <> Xfin1 Then
                iP = 0
                ' A Do loop is used because nNew grows as points are inserted; iP < nNew keeps
                ' iP+1 inside the array.
                Do While iP < nNew
                    XX1 = MyST.SurfaceL(iP).X
                    YY1 = MyST.SurfaceL(iP).Y

                    XX2 = MyST.SurfaceL(iP + 1).X
                    YY2 = MyST.SurfaceL(iP + 1).Y

                    ' After the call, the crossing point is read from Xin and YIN.
                    If LineSegmentsIntesect(XX1, YY1, XX2, YY2, Xini1, Yini1, Xfin1, Yfin1, Xin, YIN) = True Then
                        ' Crossings at a cut endpoint (compared to 3 decimals) are not added here.
                        ' The vertex pass below adds a cut vertex only where it lies on or
                        ' below the surface.
                        If Math.Round(Xin, 3) <> Math.Round(Xini1, 3) AndAlso Math.Round(Xin, 3) <> Math.Round(Xfin1, 3) Then

                            ' Grows the array by one and shifts every point from iP+1 upward, so
                            ' the crossing lands between SurfaceL(iP) and its old successor.
                            nNew = nNew + 1
                            ReDim Preserve MyST.SurfaceL(nNew)


                            For nS = nNew To iP + 1 Step -1
                                MyST.SurfaceL(nS).X = MyST.SurfaceL(nS - 1).X
                                MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS - 1).Y
                            Next nS

                            MyST.SurfaceL(iP + 1).X = Xin
                            MyST.SurfaceL(iP + 1).Y = YIN
                            ' Steps over the segment that starts at the point just added.
                            iP = iP + 1

                        End If
                    End If

                    iP = iP + 1
                Loop
            End If
        Next i
' Duplicate removal restarts from the top after each deletion, because the shift changes both the
' indices and the upper bound.
check_elev:


        nNew = MyST.SurfaceL.GetUpperBound(0)

        For i = 0 To nNew
            For j = 1 To nNew
                If j <> i Then
                    ' Points equal to 3 decimals count as duplicates. Example: (5,10) and
                    ' (5.0004,10.0002) both round to (5,10). The scan reaches the lower index
                    ' first, so the higher-indexed copy is the one removed.
                    If Math.Round(MyST.SurfaceL(i).X, 3) = Math.Round(MyST.SurfaceL(j).X, 3) And Math.Round(MyST.SurfaceL(i).Y, 3) = Math.Round(MyST.SurfaceL(j).Y, 3) Then
                        If j < nNew Then
                            For nS = j To nNew - 1
                                MyST.SurfaceL(nS).X = MyST.SurfaceL(nS + 1).X
                                MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS + 1).Y
                            Next nS
                        End If
                        ' After the shift, the last slot holds a copy of its neighbour, so
                        ' trimming it leaves exactly one fewer point.
                        ReDim Preserve MyST.SurfaceL(nNew - 1)
                        GoTo check_elev
                    End If
                End If
            Next j
        Next i

        ' The comparison is strict, so a cut vertex at the same X as an existing surface point, or
        ' outside the surface's X range, is not inserted. In that case the clamp pass below moves
        ' the existing point instead.
        For i = 0 To nP
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)

            nNew = MyST.SurfaceL.GetUpperBound(0)
            For j = 0 To nNew - 1
                XX1 = MyST.SurfaceL(j).X
                YY1 = MyST.SurfaceL(j).Y

                XX2 = MyST.SurfaceL(j + 1).X
                YY2 = MyST.SurfaceL(j + 1).Y

                If Xini1 > XX1 And Xini1 < XX2 Then
                    VC = Find_VALinBetweenX(Xini1, XX1, YY1, XX2, YY2)
                    ' Only cut vertices on or below the current surface are added; a vertex above
                    ' it would add no new corner to the dug profile.
                    If VC >= Yini1 Then
                        nNew = nNew + 1
                        ReDim Preserve MyST.SurfaceL(nNew)
                        For nS = nNew To j + 1 Step -1
                            MyST.SurfaceL(nS).X = MyST.SurfaceL(nS - 1).X
                            MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS - 1).Y
                        Next nS
                        MyST.SurfaceL(j + 1).X = Xini1
                        MyST.SurfaceL(j + 1).Y = Yini1
                    End If
                End If
            Next j
        Next i

        ' Clamp pass: every surface point whose X lies in the closed span of a cut segment gets Y
        ' = min(Y, cut elevation there). Example: point (10,10) under segment (8,6)-(12,6) gives
        ' VC=6, so Y becomes 6.
        For i = 0 To nP - 1
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)
            Xfin1 = Xcut(i + 1)
            Yfin1 = Ycut(i + 1)

            If Xini1 > Xfin1 Then Xfin1 = Xini1 : Yfin1 = Yini1 : Xini1 = Xcut(i + 1) : Yini1 = Ycut(i + 1)

            If Xini1 <> Xfin1 Then
                nNew = MyST.SurfaceL.GetUpperBound(0)
                For j = 0 To nNew
                    XX1 = MyST.SurfaceL(j).X
                    YY1 = MyST.SurfaceL(j).Y

                    If (Xini1 <= XX1) And (XX1 <= Xfin1) Then
                        VC = Find_VALinBetweenX(XX1, Xini1, Yini1, Xfin1, Yfin1)
                        If YY1 > VC Then

                            MyST.SurfaceL(j).Y = VC

                        End If
                    End If
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Mirror of PerformExcavation that raises the surface to the fill profile wherever the profile
    ''' lies above it. It keeps fill vertices on or above the surface and lifts points instead of
    ''' lowering them. Example: surface (0,5),(20,5) and fill (4,5),(6,8),(14,8),(16,5) gives
    ''' (0,5),(4,5),(6,8),(14,8),(16,5),(20,5).
    ''' </summary>
    Public Sub PerformBackfill(ByVal MyN As Integer, ByRef MyST As Stage, ByRef Xcut() As Double, ByVal Ycut() As Double)
        Dim iP As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Xin As Double
        Dim YIN As Double
        Dim nNew As Integer
        Dim Y() As Double

        Dim nP As Integer
        Dim nS As Integer
        Dim Xini1 As Double
        Dim Yini1 As Double
        Dim Xfin1 As Double
        Dim Yfin1 As Double

        Dim XX2 As Double
        Dim YY2 As Double
        Dim XX1 As Double
        Dim YY1 As Double
        Dim VC As Double


        nP = Xcut.GetUpperBound(0)
        ReDim Y(nP)
        For i = 0 To nP - 1
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)
            Xfin1 = Xcut(i + 1)
            Yfin1 = Ycut(i + 1)

            ' Orders the segment ends by X, as in excavation, so the span tests and interpolation
            ' see Xini1 <= Xfin1.
            If Xini1 > Xfin1 Then Xfin1 = Xini1 : Yfin1 = Yini1 : Xini1 = Xcut(i + 1) : Yini1 = Ycut(i + 1)
            nNew = MyST.SurfaceL.GetUpperBound(0)
            If Xini1 <> Xfin1 Then
                iP = 0
                ' Same crossing insertion as excavation; iP steps past each inserted point so the
                ' segment starting there is not retested against this cut segment.
                Do While iP < nNew
                    XX1 = MyST.SurfaceL(iP).X
                    YY1 = MyST.SurfaceL(iP).Y

                    XX2 = MyST.SurfaceL(iP + 1).X
                    YY2 = MyST.SurfaceL(iP + 1).Y

                    If LineSegmentsIntesect(XX1, YY1, XX2, YY2, Xini1, Yini1, Xfin1, Yfin1, Xin, YIN) = True Then
                        If Math.Round(Xin, 3) <> Math.Round(Xini1, 3) AndAlso Math.Round(Xin, 3) <> Math.Round(Xfin1, 3) Then
                            nNew = nNew + 1
                            ReDim Preserve MyST.SurfaceL(nNew)


                            For nS = nNew To iP + 1 Step -1
                                MyST.SurfaceL(nS).X = MyST.SurfaceL(nS - 1).X
                                MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS - 1).Y
                            Next nS

                            MyST.SurfaceL(iP + 1).X = Xin
                            MyST.SurfaceL(iP + 1).Y = YIN
                            iP = iP + 1
                        End If
                    End If

                    iP = iP + 1
                Loop
            End If
        Next i
' Same restart-on-delete duplicate removal as excavation. Here nNew is also refreshed at the start
' of each i pass.
check_elev:
        nNew = MyST.SurfaceL.GetUpperBound(0)

        For i = 0 To nNew
            nNew = MyST.SurfaceL.GetUpperBound(0)
            For j = 1 To nNew
                If j <> i Then
                    If Math.Round(MyST.SurfaceL(i).X, 3) = Math.Round(MyST.SurfaceL(j).X, 3) And Math.Round(MyST.SurfaceL(i).Y, 3) = Math.Round(MyST.SurfaceL(j).Y, 3) Then
                        If j < nNew Then
                            For nS = j To nNew - 1
                                MyST.SurfaceL(nS).X = MyST.SurfaceL(nS + 1).X
                                MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS + 1).Y
                            Next nS
                        End If
                        ReDim Preserve MyST.SurfaceL(nNew - 1)
                        GoTo check_elev
                    End If
                End If
            Next j
        Next i

        For i = 0 To nP
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)
            nNew = MyST.SurfaceL.GetUpperBound(0)
            For j = 0 To nNew - 1
                XX1 = MyST.SurfaceL(j).X
                YY1 = MyST.SurfaceL(j).Y

                XX2 = MyST.SurfaceL(j + 1).X
                YY2 = MyST.SurfaceL(j + 1).Y

                ' Strict bounds: a fill vertex matching an existing surface X is left to the raise
                ' pass below.
                If Xini1 > XX1 And Xini1 < XX2 Then
                    VC = Find_VALinBetweenX(Xini1, XX1, YY1, XX2, YY2)

                    ' Only fill vertices on or above the current surface are added.
                    If VC <= Yini1 Then
                        nNew = nNew + 1
                        ReDim Preserve MyST.SurfaceL(nNew)
                        For nS = nNew To j + 1 Step -1
                            MyST.SurfaceL(nS).X = MyST.SurfaceL(nS - 1).X
                            MyST.SurfaceL(nS).Y = MyST.SurfaceL(nS - 1).Y
                        Next nS
                        MyST.SurfaceL(j + 1).X = Xini1
                        MyST.SurfaceL(j + 1).Y = Yini1
                        ' Moves j past the inserted vertex, so the next test starts from the
                        ' segment after it.
                        j = j + 1
                    End If
                End If
            Next j
        Next i

        ' Raise pass: every surface point inside a fill segment's span gets Y = max(Y, fill
        ' elevation at its X).
        For i = 0 To nP - 1
            Xini1 = Xcut(i)
            Yini1 = Ycut(i)
            Xfin1 = Xcut(i + 1)
            Yfin1 = Ycut(i + 1)

            If Xini1 > Xfin1 Then Xfin1 = Xini1 : Yfin1 = Yini1 : Xini1 = Xcut(i + 1) : Yini1 = Ycut(i + 1)
            If Xini1 <> Xfin1 Then
                nNew = MyST.SurfaceL.GetUpperBound(0)

                For j = 0 To nNew
                    XX1 = MyST.SurfaceL(j).X
                    YY1 = MyST.SurfaceL(j).Y

                    If (Xini1 <= XX1 And XX1 <= Xfin1) Then
                        VC = Find_VALinBetweenX(XX1, Xini1, Yini1, Xfin1, Yfin1)

                        If YY1 < VC Then
                            MyST.SurfaceL(j).Y = VC
                        End If
                    End If
                Next j
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Builds surface lines for the section from its boring, selected by DS.BoringIndex, and the
    ''' project soils. On Error Resume Next discards any failure in the lookup or the generation
    ''' without reporting it.
    ''' </summary>
    Public Sub GenerateSurfaceLines(ByRef DS As DesignSection, ByRef Angle As Double)
        On Error Resume Next
        Dim MySL As New SurfaceLine
        MySL.GenerateFromDSAndBorings(Project3D.Borings(DS.BoringIndex), DS, 0, Angle, True, Project3D.Soils)
    End Sub

    ''' <summary>
    ''' Draws every layer line with the first settings entry, after copying Show_XY into its X and Y
    ''' label flags. An exception stops the remaining lines from drawing, and it is swallowed.
    ''' </summary>
    Public Sub DrawCustomLayerLines(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFont As Font)
        Try
            Dim NL = DS.LayerLines.Count - 1
            Dim nS As Integer
            DS.LayerLineSettings(0).ShowXvalues = Show_XY
            DS.LayerLineSettings(0).ShowYvalues = Show_XY
            For nS = 0 To NL
                DS.LayerLines(nS).Draw(g, Xo, Yo, DS.MyInfo, DS.LayerLineSettings(0), MyG, MyFont)
            Next nS
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Delegates soil-region drawing to SurfaceLine, passing the transparency options through. Any
    ''' exception is swallowed, so a failed draw leaves the graphic without regions.
    ''' </summary>
    Public Sub DrawCustomSoilLayers(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Xo As Double, ByRef Zo As Double, ByRef ShowTranLevelB As Boolean, ByRef TranLevel As Integer)
        Dim MySL As New SurfaceLine

        Try
            MySL.DrawRegionsFromLayers(g, MyN, MyG, Xo, Zo, DS, Project3D.Soils, ShowTranLevelB, TranLevel)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Draws each pore-pressure line with a dashed blue pen; the Using block disposes the pen even
    ''' when a draw throws.
    ''' </summary>
    Public Sub DrawPorePressureLines(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFont As Font, ByRef MyN As Integer)
        If DS.PorePressureLines Is Nothing Then Exit Sub
        Try
            Dim NP As Integer = DS.PorePressureLines.Count - 1
            Dim nS As Integer
            Using DashPen As New Pen(Color.Blue)
                DashPen.DashStyle = Drawing2D.DashStyle.Dash

                For nS = 0 To NP
                    DS.PorePressureLines(nS).Draw(g, Xo, Yo, MyG, DashPen)
                Next nS
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes a header line, then a line holding the custom-mode flag, DIVS and the upper index of
    ''' LayerLines. Each line follows with its own header and its own text, and an end marker closes
    ''' the block. A missing list is written as -1, the same as an empty one.
    ''' </summary>
    Public Function CustomSurfaceLinesToString(ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double) As String
        'Custom Surface Line data
        CustomSurfaceLinesToString = CustomSurfaceLinesToString & "* CUSTOM SURFACE LINE DATA" & vbNewLine
        Dim MySurf As String
        Dim i As Integer
        Dim NLS As Integer
        If DS.LayerLines Is Nothing Then NLS = -1 Else NLS = DS.LayerLines.Count - 1
        CustomSurfaceLinesToString = CustomSurfaceLinesToString & DS.UseCustomLineMode & DIVS & NLS & vbNewLine

        If NLS >= 0 Then
            For i = 0 To NLS
                CustomSurfaceLinesToString = CustomSurfaceLinesToString & "* LAYER SURFACE LINE " & i & vbNewLine
                MySurf = DS.LayerLines(i).ToString(DIVS, MyVER)
                CustomSurfaceLinesToString = CustomSurfaceLinesToString & MySurf
            Next i
        End If
        CustomSurfaceLinesToString = CustomSurfaceLinesToString & "*END CUSTOM SURFACE LINE DATA" & vbNewLine
    End Function

    ''' <summary>
    ''' Reads the block written by CustomSurfaceLinesToString, starting at N and leaving N just past
    ''' the end marker. Header and marker lines are skipped by their length plus 2, the two
    ''' characters of vbNewLine. If no newline follows N, IndexOf returns -1 and Substring throws.
    ''' </summary>
    Public Sub StringToCustomSurfaceLines(ByRef e As String, ByRef N As Integer, ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double)
        Dim i As Integer
        Dim NEXTDIV As Integer
        Dim MyString As String
        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        N = N + MyString.Length + 2

        NEXTDIV = e.IndexOf(DIVS, N)
        MyString = e.Substring(N, NEXTDIV - N)
        DS.UseCustomLineMode = CBool(MyString)
        ' Adding 1 past the flag assumes DIVS is a single character.
        N = N + MyString.Length + 1

        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        Dim NL As Integer = CInt(MyString)
        N = N + MyString.Length + 2
        ' The existing lines are cleared before reading, so the stored count fully replaces them.
        ' An upper index below 0 also turns custom mode off.
        DS.LayerLines.Clear()
        If NL >= 0 Then
            For i = 0 To NL
                DS.LayerLines.Add(New SurfaceLine)
                NEXTDIV = e.IndexOf(vbNewLine, N)
                MyString = e.Substring(N, NEXTDIV - N)
                N = N + MyString.Length + 2
                ' Relies on FromString leaving N just after that line's data, because the loop and
                ' the end-marker skip read from there.
                DS.LayerLines(i).FromString(e, DIVS, N, MyVER)
            Next i
        Else
            DS.UseCustomLineMode = False
        End If

        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        N = N + MyString.Length + 2


    End Sub

    ''' <summary>
    ''' Same layout as the layer-line block, but without the mode flag: a header, the upper index
    ''' (-1 when the list is missing or empty), each line with its header, and the end marker.
    ''' </summary>
    Public Function CustomPorePressureLinesToString(ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double) As String
        'Custom pore pressure line data
        CustomPorePressureLinesToString = CustomPorePressureLinesToString & "* CUSTOM PORE PRESSURE LINE DATA" & vbNewLine
        Dim MySurf As String
        Dim i As Integer
        Dim NLS As Integer

        If DS.PorePressureLines Is Nothing Then NLS = -1 Else NLS = DS.PorePressureLines.Count - 1

        CustomPorePressureLinesToString = CustomPorePressureLinesToString & NLS & vbNewLine
        If NLS >= 0 Then
            For i = 0 To NLS
                CustomPorePressureLinesToString = CustomPorePressureLinesToString & "* PORE PRESSURE LINE " & i & vbNewLine
                MySurf = DS.PorePressureLines(i).ToString(DIVS, MyVER)
                CustomPorePressureLinesToString = CustomPorePressureLinesToString & MySurf
            Next i
        End If
        CustomPorePressureLinesToString = CustomPorePressureLinesToString & "*END CUSTOM PORE PRESSURE LINE DATA" & vbNewLine
    End Function

    Public Sub StringToCustomPorePressureLines(ByRef e As String, ByRef N As Integer, ByRef DS As DesignSection, ByRef DIVS As String, ByRef MyVER As Double)
        ' Below this version number the reader returns at once, leaving N and PorePressureLines as
        ' they were.
        If MyVER < 8.177 Then Exit Sub
        Dim i As Integer
        Dim NEXTDIV As Integer
        Dim MyString As String
        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        N = N + MyString.Length + 2

        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        Dim NL As Integer = CInt(MyString)
        N = N + MyString.Length + 2
        DS.PorePressureLines.Clear()
        If NL >= 0 Then
            For i = 0 To NL

                DS.PorePressureLines.Add(New SurfaceLine)
                NEXTDIV = e.IndexOf(vbNewLine, N)
                MyString = e.Substring(N, NEXTDIV - N)
                N = N + MyString.Length + 2
                DS.PorePressureLines(i).FromString(e, DIVS, N, MyVER)
            Next i
        End If

        NEXTDIV = e.IndexOf(vbNewLine, N)
        MyString = e.Substring(N, NEXTDIV - N)
        N = N + MyString.Length + 2
    End Sub

    ''' <summary>
    ''' Appends a surface line load at X with the same Px and Pz in every stage. Its Z values are
    ''' set from each stage's surface, and it is then activated from the current stage through
    ''' ActivateLineLoad. Nstages is refreshed from the stage count first, so the arrays get one
    ''' slot per stage.
    ''' </summary>
    Public Sub AddNewSurfaceLineLoad(ByRef MyL As List(Of LineLoad), ByVal FirstLoad As Boolean, ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByVal nSectionCur As Integer)
        Project3D.DesignSections(nSectionCur).Nstages = Project3D.DesignSections(nSectionCur).Stages.Count - 1
        Dim NST As Integer = Project3D.DesignSections(nSectionCur).Nstages
        Dim SCur As Integer = Project3D.DesignSections(nSectionCur).StageCur

        Dim nS As Integer
        Dim nq As Integer
        If FirstLoad = False Then
            nq = MyL.Count - 1
            nq = nq + 1
        End If
        If FirstLoad = True Then
            nq = 0
        End If
        MyL.Add(New LineLoad)
        ' The index is taken after Add, so the load's name always equals its position in MyL.
        nq = MyL.Count - 1
        MyL(nq).name = nq
        MyL(nq).X = MyX1
        MyL(nq).isSurface = True
        MyL(nq).IsElastic = True
        MyL(nq).IsOnWall = False
        MyL(nq).KeepBehindWall = False
        ReDim MyL(nq).IsActive(NST)
        ReDim Preserve MyL(nq).Z(NST)
        ReDim Preserve MyL(nq).Px(NST)
        ReDim Preserve MyL(nq).Pz(NST)
        For nS = 0 To NST
            MyL(nq).Px(nS) = MyQx
            MyL(nq).Pz(nS) = MyQz
            MyL(nq).IsActive(nS) = False
            AdjustSurfaceLineLoad(MyL(nq), Project3D.DesignSections(nSectionCur).Stages, Project3D.DesignSections(nSectionCur))
        Next nS
        If MyL(nq).isSurface = True Then
            ' Recomputes Z for every stage from that stage's surface elevation at the load's X.
            AdjustSurfaceLineLoad(MyL(nq), Project3D.DesignSections(nSectionCur).Stages, Project3D.DesignSections(nSectionCur))
        End If
        ActivateLineLoad(MyL(nq), True, SCur, NST)
    End Sub

    ''' <summary>
    ''' Creates a surcharge strip between MyX1 and MyX2 with uniform loads: qX1=qX2 and qZ1=qZ2 in
    ''' every stage, all inactive at first. It is activated from the current stage, then appended.
    ''' Its Name is the list count before the append, which is its index.
    ''' </summary>
    Public Sub AddNewSurfaceSurcharge(ByRef MySUR As List(Of Surcharge), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal MyQz As Double, ByVal MyQx As Double, ByVal nSectionCur As Integer)
        DesignSections(nSectionCur).Nstages = DesignSections(nSectionCur).Stages.Count - 1
        Dim NST As Integer = DesignSections(nSectionCur).Nstages
        Dim SCur As Integer = DesignSections(nSectionCur).StageCur

        Dim nSC As Integer
        Dim nS As Integer
        Dim NewSur As New Surcharge
        nSC = MySUR.Count
        NewSur.Name = nSC
        ' Ensures X1 <= X2 whatever order the two points were picked in.
        If MyX1 > MyX2 Then Dim XX As Double = MyX2 : MyX2 = MyX1 : MyX1 = XX
        NewSur.X1 = MyX1
        NewSur.X2 = MyX2
        NewSur.IsSurface = True
        NewSur.IsElastic = True
        NewSur.IsOnWall = False
        NewSur.KeepBehindWall = False
        NewSur.CreateStages(NST)
        For nS = 0 To NST
            Dim Q As New SurchargeStageParameters
            Q.qX1 = MyQx
            Q.qX2 = MyQx
            Q.qZ1 = MyQz
            Q.qZ2 = MyQz
            Q.IsActive = False
            NewSur.Q(nS) = Q
            AdjustSurfaceSurcharge(NewSur, DesignSections(nSectionCur).Stages, DesignSections(nSectionCur))
        Next nS
        ActivateSurcharge(NewSur, True, SCur, NST)
        MySUR.Add(NewSur)
    End Sub

    ''' <summary>
    ''' Leaves the list holding exactly one blank surcharge, with stage slots for every stage of DS.
    ''' </summary>
    Public Sub RedimMySurcharges(ByRef SUR As List(Of Surcharge), ByRef DS As DesignSection)
        SUR.Clear()

        Dim NST As Integer = DS.Stages.Count - 1
        SUR.Add(New Surcharge)
        SUR(0).CreateStages(NST)

    End Sub

    ''' <summary>
    ''' For each stage i, stores the surface elevation at both strip ends in Q(i). A field surcharge
    ''' first takes its ends from that stage's first and last surface points, so it always spans the
    ''' whole surface. Q needs an entry for every stage in MyST.
    ''' </summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MyS As Surcharge, ByRef MyST As List(Of Stage), ByRef DS As DesignSection)
        Dim i As Integer
        For i = 0 To MyST.Count - 1
            If MyS.IsFieldSurcharge = True Then
                MyS.X1 = MyST(i).SurfaceL(0).X
                MyS.X2 = MyST(i).SurfaceL(MyST(i).SurfaceL.GetUpperBound(0)).X
            End If
            MyS.Q(i).Z1 = SurfaceElevationAtX(MyST(i).SurfaceL, MyS.X1)
            MyS.Q(i).Z2 = SurfaceElevationAtX(MyST(i).SurfaceL, MyS.X2)
        Next i
    End Sub

    Public Sub Erase_Surcharge(ByVal MyN As Integer, ByRef MySP As List(Of Surcharge))
        Try
            ' An out-of-range index raises an exception that is swallowed, so the list is left
            ' unchanged.
            MySP.RemoveAt(MyN)
        Catch ex As Exception

        End Try


    End Sub

    Public Sub SetDefaultLineLoads(ByRef DS As DesignSection)

    End Sub

    ''' <summary>
    ''' Resizes the per-stage arrays of every load in L to the given stage upper index.
    ''' </summary>
    Public Sub RedimMyLineLoads(ByRef L As List(Of LineLoad), ByRef nSTages1 As Integer)
        For Each q In L
            q.RedimStages(nSTages1)
        Next
    End Sub

    ''' <summary>
    ''' Sets Z for each stage to the surface elevation at the load's X. The loop count comes from
    ''' MyST, but the surfaces come from DS.Stages; the callers here pass DS.Stages for both.
    ''' </summary>
    Public Sub AdjustSurfaceLineLoad(ByRef MyL As LineLoad, ByVal MyST As List(Of Stage), ByRef DS As DesignSection)
        Dim nS As Integer
        Dim NST As Integer = MyST.Count - 1
        If MyL.isSurface = True Then
            For nS = 0 To NST
                MyL.Z(nS) = SurfaceElevationAtX(DS.Stages(nS).SurfaceL, MyL.X)
            Next nS
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the per-stage elevations of every surface-flagged surcharge and line load. The two
    ''' Try blocks are separate, so a failure among surcharges still lets the line loads update.
    ''' </summary>
    Public Sub AdjustSurfaceLoads(ByRef DS As DesignSection)
        'Adjust Surface Surcharges
        Dim i As Integer
        Try
            For i = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges(i).IsSurface = True Then
                    AdjustSurfaceSurcharge(DS.Surcharges(i), DS.Stages, DS)
                End If
            Next i
        Catch ex As Exception
        End Try

        'Adjust Surface Line Loads
        Try
            For i = 0 To DS.LineLoads.Count - 1
                If DS.LineLoads(i).isSurface = True Then
                    AdjustSurfaceLineLoad(DS.LineLoads(i), DS.Stages, DS)
                End If
            Next i
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' As with surcharges, removing at an invalid index is ignored and the list stays as it was.
    ''' </summary>
    Public Sub Erase_LineLoad(ByVal MyN As Integer, ByRef MySP As List(Of LineLoad))
        Try
            MySP.RemoveAt(MyN)
        Catch ex As Exception

        End Try

    End Sub

End Module
