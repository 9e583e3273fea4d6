' Works out drawing scales for load arrows and plate loads in section sketches, decides whether
' result axes are needed, and rechecks stage surface coordinates and load positions against the
' project's left bound and the stage 0 surface. Each scale function scans loads for one stage
' index MyN, takes the largest magnitude, and divides a target size by it. Recheck_StagesDaldaDex
' runs a fixed order: stage coordinates are trimmed first, then surcharges and line loads are
' repositioned, aligned or removed against the trimmed stage 0 surface. Every step after the first
' sits in its own Try, so a failure there does not stop the later steps.
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_LineLoads

Partial Module ModMain

    ''' <summary>
    ''' Totals start at zero, so maxima stay at or above zero and minima at or below it. Example:
    ''' line load Px values 5 and -20 and Pz 8 give an X extreme of 20 and a Z extreme of 8, so
    ''' Height 100 returns 100 / 20 = 5.
    ''' </summary>
    Public Function DetermineLoadDrawingScaleForQuickSketch(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Height As Double, ByRef IncludeLineLoadsB As Boolean, ByRef IncludeStripLoadsB As Boolean) As Double
        'GET MAXIMUM STRIP LOAD MAGNITUDE
        Dim TotalMaxX As Double = 0
        Dim TotalMaxZ As Double = 0
        Dim TotalMinX As Double = 0
        Dim TotalMinZ As Double = 0
        Dim i As Integer
        If IncludeLineLoadsB Then
            Try
                For i = 0 To DS.LineLoads.Count - 1
                    ' Each load property is indexed by stage MyN. An exception here ends the scan
                    ' of the remaining line loads, but the extremes already found are kept.
                    TotalMaxX = Math.Max(TotalMaxX, DS.LineLoads(i).Px(MyN))
                    TotalMaxZ = Math.Max(TotalMaxZ, DS.LineLoads(i).Pz(MyN))
                    TotalMinX = Math.Min(TotalMinX, DS.LineLoads(i).Px(MyN))
                    TotalMinZ = Math.Min(TotalMinZ, DS.LineLoads(i).Pz(MyN))
                Next i
            Catch ex As Exception

            End Try

            ' This repeats the outer condition, so pile support loads only count when line loads
            ' do. X uses separate max and min totals, and Z uses the compression total as its
            ' maximum and the tension total as its minimum.
            If IncludeLineLoadsB Then
                Try
                    For i = 0 To DS.PileSupports.Count - 1
                        TotalMaxX = Math.Max(TotalMaxX, DS.PileSupports(i).MyLoads.TotalLoadXmax(MyN))
                        TotalMaxZ = Math.Max(TotalMaxZ, DS.PileSupports(i).MyLoads.TotalLoadZcomp(MyN))
                        TotalMinX = Math.Min(TotalMinX, DS.PileSupports(i).MyLoads.TotalLoadXmin(MyN))
                        TotalMinZ = Math.Min(TotalMinZ, DS.PileSupports(i).MyLoads.TotalLoadZtension(MyN))
                    Next i
                Catch ex As Exception

                End Try
            End If
        End If

        If IncludeStripLoadsB Then
            Try
                For i = 0 To DS.Surcharges.Count - 1
                    ' Both end values of each strip (qX1/qZ1 and qX2/qZ2) go into the extremes.
                    TotalMaxX = Math.Max(TotalMaxX, DS.Surcharges(i).Q(MyN).qX1)
                    TotalMaxZ = Math.Max(TotalMaxZ, DS.Surcharges(i).Q(MyN).qZ1)
                    TotalMinX = Math.Min(TotalMinX, DS.Surcharges(i).Q(MyN).qX1)
                    TotalMinZ = Math.Min(TotalMinZ, DS.Surcharges(i).Q(MyN).qZ1)
                    '--------------------------------------------------------------
                    TotalMaxX = Math.Max(TotalMaxX, DS.Surcharges(i).Q(MyN).qX2)
                    TotalMaxZ = Math.Max(TotalMaxZ, DS.Surcharges(i).Q(MyN).qZ2)
                    TotalMinX = Math.Min(TotalMinX, DS.Surcharges(i).Q(MyN).qX2)
                    TotalMinZ = Math.Min(TotalMinZ, DS.Surcharges(i).Q(MyN).qZ2)
                Next i
            Catch ex As Exception

            End Try
        End If

        ' Folds the negative extremes into one magnitude per direction.
        TotalMaxX = Math.Max(TotalMaxX, Math.Abs(TotalMinX))
        TotalMaxZ = Math.Max(TotalMaxZ, Math.Abs(TotalMinZ))

        ' The floor of 1 keeps the divisor above zero. With no loads, the result is Height itself.
        TotalMaxX = Math.Max(TotalMaxX, 1)
        TotalMaxZ = Math.Max(TotalMaxZ, 1)
        ' A single scale serves both directions, taken from the larger magnitude.
        Return Height / Math.Max(TotalMaxX, TotalMaxZ)
    End Function

    ''' <summary>
    ''' Returns True only when both the stage and the section are calculated and at least one of
    ''' flags 0 to 4, 6 to 10, 28 or 29 is set. Flag 5 and all other indices have no effect.
    ''' </summary>
    Public Function ResultAxesDisplayed(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef DrawRes() As Boolean) As Boolean
        ResultAxesDisplayed = False
        If DS.Stages(MyN).IsCalculated = False Or DS.IsCalculated = False Then
            ResultAxesDisplayed = False
            Exit Function
        End If
        Dim i As Integer
        '------------------------------------
        For i = 0 To 4
            If DrawRes(i) Then
                ResultAxesDisplayed = True
                Exit Function
            End If
        Next i
        '------------------------------------
        For i = 6 To 10
            If DrawRes(i) Then
                ResultAxesDisplayed = True
                Exit Function
            End If
        Next i

        '------------------------------------
        If DrawRes(28) Then
            ResultAxesDisplayed = True
            Exit Function
        End If
        '------------------------------------
        If DrawRes(29) Then
            ResultAxesDisplayed = True
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' The scale starts at 100 and can only shrink. Each plate's width (CAPGEO / Ah) is fitted to
    ''' 40% of its drawn height. Example: height 50 and width 200 give 50 * 0.4 / 200 = 0.1.
    ''' </summary>
    Public Function DeterminePlateLoadDrawingScale(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyG As GraphSetting) As Double
        Dim HeightMin As Single = 1
        DeterminePlateLoadDrawingScale = 100
        ' Unit systems above 1 use a smaller minimum plate height of 0.25 instead of 1.
        If GeneralInfo.UnitSystem > 1 Then
            HeightMin = 0.25
        End If
        Dim PlateHeight As Integer
        Dim PlateWidth As Double
        ' Any exception ends the scan, and the smallest scale found so far is returned.
        Try
            For i = 0 To DS.PileSupports.Count - 1
                If DS.PileSupports(i).IsHelical Then
                    Dim MaxPlateIndex As Integer = DS.PileSupports(i).MyPile.MyPlates.GetUpperBound(0)
                    For j = 0 To DS.PileSupports(i).MyPile.MyPlates.GetUpperBound(0)
                        PlateWidth = DS.PileSupports(i).MyRes.MyPlates(j).CAPGEO(MyN) / DS.PileSupports(i).MyRes.MyPlates(j).Ah
                        Dim LP As Double
                        ' On a pile with several plates, the second and later plates are drawn as
                        ' tall as their distance to the previous plate. The first plate uses its D
                        ' converted into vertical drawing units. Both cases are bounded below by
                        ' HeightMin.
                        If MaxPlateIndex > 0 And j > 0 Then
                            LP = Math.Sqrt((DS.PileSupports(i).MyPile.MyPlates(j).X - DS.PileSupports(i).MyPile.MyPlates(j - 1).X) ^ 2 + (DS.PileSupports(i).MyPile.MyPlates(j).Z - DS.PileSupports(i).MyPile.MyPlates(j - 1).Z) ^ 2)
                            PlateHeight = CInt(MyG.ScaleY * Math.Max(LP, HeightMin))
                        Else
                            PlateHeight = CInt(MyG.ScaleY * Math.Max(DS.PileSupports(i).MyPile.MyPlates(j).D * MyG.ScaleX / MyG.ScaleY * GeneralInfo.ConvDX, HeightMin))
                        End If

                        ' Widths of zero or below are skipped, so they never lower the scale.
                        If PlateWidth > 0 Then
                            DeterminePlateLoadDrawingScale = Math.Min(DeterminePlateLoadDrawingScale, PlateHeight * 0.4 / PlateWidth)
                        End If
                    Next j
                Else
                    ' Piles that are not helical get a fixed height of 1.5 * HeightMin, which only
                    ' the tip check below uses.
                    PlateHeight = CInt(MyG.ScaleY * HeightMin * 1.5)
                End If
                ' For helical piles, the tip plate reuses the PlateHeight left over from the last
                ' plate in the loop above.
                If DS.Stages(MyN).HelicalSettings.IncludeTipResistance Then
                    PlateWidth = DS.PileSupports(i).MyRes.MyTipPlate.CAPGEO(MyN) / DS.PileSupports(i).MyRes.MyTipPlate.Ah
                    DeterminePlateLoadDrawingScale = Math.Min(DeterminePlateLoadDrawingScale, PlateHeight * 0.4 / PlateWidth)
                End If
            Next i
        Catch ex As Exception

        End Try
    End Function

    Public Sub Recheck_StagesDaldaDex(ByRef S As List(Of Stage), ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' This call sits outside any Try, so its exceptions reach the caller before any load is
        ' rechecked.
        Recheck_StageCoord(DS.Stages, MyI, DS)
        Try
            Dim NSU As Integer = DS.Surcharges.Count - 1
            ' Surcharge positions are checked against the first stage, after its coordinates have
            ' been trimmed.
            MOD_Stages.Recheck_SurchargeXY(DS.Surcharges, MyI, DS.Stages(0), DS, P3)
        Catch ex As Exception

        End Try
        Try
            For i = 0 To DS.Surcharges.Count - 1
                If DS.Surcharges(i).IsSurface Then
                    'IF STRIP LOAD IS A SURFACE LOAD MAKE SURE IT IS ALLIGNED WITH THE DESIGN SECTION GEOMETRY
                    AdjustSurfaceSurcharge(DS.Surcharges(i), DS.Stages(), DS)
                End If
            Next i
        Catch ex As Exception

        End Try
        Try
            ' Removal runs after the surface surcharges have been aligned, so it sees their
            ' adjusted geometry.
            Remove_BAD_SurfaceSurcharges(DS.Surcharges, DS)
        Catch ex As Exception

        End Try
        Try
            Dim NSL As Integer = DS.LineLoads.Count - 1
            If DS.UseRightWall = False Then
                ' Line loads outside the horizontal extent of stage 0's surface are dropped.
                ' Surface line loads are then aligned below.
                Recheck_LineLoadXY(DS.LineLoads, MyI, DS.Stages(0), DS)
            Else
                Recheck_LineLoadXY(DS.LineLoads, MyI, DS.Stages(0), DS)
            End If
        Catch ex As Exception

        End Try
        Try
            For i = 0 To DS.LineLoads.Count - 1
                If DS.LineLoads(i).IsSurface Then
                    'IF STRIP LOAD IS A SURFACE LOAD MAKE SURE IT IS ALLIGNED WITH THE DESIGN SECTION GEOMETRY
                    AdjustSurfaceLineLoad(DS.LineLoads(i), DS.Stages, DS)
                End If
            Next i
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For each stage, interior surface points with X below MyI.Left are deleted. The first point
    ''' is always set to MyI.Left, and the last point is never deleted. Example: X = [-5, -3, 2, 10]
    ''' with Left 0 becomes [0, 2, 10].
    ''' </summary>
    Public Sub Recheck_StageCoord(ByRef S As List(Of Stage), ByVal MyI As ProjectInformation, ByRef DS As DesignSection)
        'Adjust x0 to be equal to minimum x value
        For k = 0 To S.Count - 1
Restart:
            For j = 0 To S(k).SurfaceL.GetUpperBound(0)
                If S(k).SurfaceL(j).X < MyI.Left And j > 0 And j < S(k).SurfaceL.GetUpperBound(0) Then
                    'COORDINATES CAN NOT BE IDENTICAL
                    Dim NP As Integer = S(k).SurfaceL.GetUpperBound(0)
                    ' Deletion shifts every later point down one slot. The array is then shrunk,
                    ' and the scan restarts from index 0 because the indices have moved.
                    For t = j To NP - 1
                        S(k).SurfaceL(t).X = S(k).SurfaceL(t + 1).X
                        S(k).SurfaceL(t).Y = S(k).SurfaceL(t + 1).Y
                    Next t
                    ReDim Preserve S(k).SurfaceL(NP - 1)
                    GoTo Restart
                ElseIf S(k).SurfaceL(j).X < MyI.Left And j = 0 Then
                    S(k).SurfaceL(j).X = MyI.Left
                End If
                ' The first point is also pulled back when it lies right of Left, so it always
                ' ends equal to Left.
                If S(k).SurfaceL(j).X > MyI.Left And j = 0 Then
                    S(k).SurfaceL(j).X = MyI.Left
                End If
            Next j
        Next k
    End Sub
    ''' <summary>
    ''' Loads whose X lies outside the span from the first to the last surface point are removed,
    ''' with both ends inclusive. After each removal the scan restarts from the end of the list. An
    ''' exception silently ends the filtering.
    ''' </summary>
    Public Sub Recheck_LineLoadXY(ByRef L As List(Of LineLoad), ByRef MyI As ProjectInformation, ByRef ST As Stage, ByRef DS As DesignSection)
        Dim XMin As Double = ST.SurfaceL(0).X
        Dim XMax As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        Dim j As Integer
Prev:
        Try
            '-------------------------------
            For j = L.Count - 1 To 0 Step -1
                If L(j).X < XMin Or L(j).X > XMax Then
                    L.RemoveAt(j)
                    GoTo Prev
                End If
            Next j
        Catch ex As Exception

        End Try
    End Sub

    Public Sub OpenDefaultCompany(ByRef DS() As DesignSection, ByRef UpdateUnitsB As Boolean)
        ' Delegates entirely to ReadSettingsFromFile, passing on the unit update flag.
        ReadSettingsFromFile(UpdateUnitsB)
    End Sub

End Module
