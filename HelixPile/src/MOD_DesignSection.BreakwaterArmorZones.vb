' Builds the soil zones of a breakwater cross section: stacked armor layers cut from the left,
' right and bottom surface slopes, then either a core zone closing against the ground surface or,
' for revetments, backfill zones made from the first stage's wall surfaces. Each armor layer
' offsets the current left or right surface inward by its thickness, and that offset then becomes
' the surface the next layer starts from, so the order of armorLayers sets the stacking order.
' Optional toe berm zones (zoneTOE on the left, zoneTOER on the upper right) add cut lines that
' clip the layers. The result is Nothing when a toe berm zone is given but its
' "TOE_BERM_TOP_RIGHT" position label is absent.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_StratigraphyZone
Imports HelixPile.MOD_3DlineZone
Imports HelixPile.MOD_SoilZone
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Point
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_EmbankmentTemplate
Imports HelixPile.MOD_WaterOptions
Imports DEEPEX_LINK_CSHARP.CBIOS4_NET

Partial Module MOD_DesignSection

    Partial Public Class DesignSection

        ' ----------------------------------------------------------------
        ' HELPER: Generate Breakwater Armor SoilZones
        ' ----------------------------------------------------------------
        Private Function GenerateBreakWaterArmorSoilZones(ByRef valPOS As List(Of String),
                                                          ByRef surfacePTS As List(Of Dpoint),
                                                          ByRef MyN As Integer, ByRef embT As EmbankmentTemplate,
                                                          ByRef nST As Integer,
                                                          ByRef p3 As Project3D_Deep, ByRef iSURL As Integer,
                                                          ByRef iSURR As Integer,
                                                          ByRef zoneTOE As SoilZone,
                                                          ByRef armorLayers As List(Of ArmorLayer),
                                                          ByRef zoneTOER As SoilZone) As List(Of SoilZone)
            ' Zones are appended in creation order; the filter layer logic further down relies on
            ' the last armor zone being the final entry before the core is added.
            Dim soilZones As New List(Of SoilZone)

            ' Determine Bounds
            Dim idxTopR = 0, idxTopS = -1
            ' Without a left toe berm the left surface starts at surface index 0 and idxTopS stays
            ' -1, which later disables the full-extension prefix.
            If zoneTOE IsNot Nothing Then
                idxTopR = valPOS.IndexOf("TOE_BERM_TOP_RIGHT")
                If idxTopR < 0 Then Return Nothing
                idxTopS = valPOS.IndexOf("TOE_BERM_START")
            End If

            Dim surListL As New List(Of Dpoint)
            Dim surListR As New List(Of Dpoint)
            Dim i As Integer

            ' Left slope runs from the toe berm top (or the first point) up to iSURL; right slope
            ' runs from iSURR to the last surface point. The points are copied so later edits to
            ' these lists leave surfacePTS untouched.
            For i = idxTopR To iSURL : surListL.Add(New Dpoint With {.X = surfacePTS(i).X, .Y = surfacePTS(i).Y}) : Next
            For i = iSURR To surfacePTS.Count - 1 : surListR.Add(New Dpoint With {.X = surfacePTS(i).X, .Y = surfacePTS(i).Y}) : Next

            Dim iy1 As Integer = surfacePTS.Count - 1
            Dim surListTOP As New List(Of Dpoint)
            ' The top baseline is the full section span, first to last surface point, with any
            ' ground surface vertices of the previous stage that fall strictly between them,
            ' compared at 3 decimals. It is what extended layers and the core close against.
            surListTOP.Add(New Dpoint With {.X = surfacePTS(0).X, .Y = surfacePTS(0).Y})
            Dim ix2 As Integer = surfacePTS.Count - 1
            ' When MyN is 0 there is no previous stage, so the baseline is just the two end
            ' points.
            If MyN > 0 Then
                Dim surfx() As Double, surfY() As Double, isBottomO As Boolean = (1 = 0)
                SetGroundSurfaceArray(MyN - 1, surfx, surfY, isBottomO)
                For i = 0 To surfx.GetUpperBound(0)
                    If Math.Round(surfx(i), 3) > Math.Round(surListTOP(0).X, 3) And Math.Round(surfx(i), 3) < Math.Round(surfacePTS(ix2).X, 3) Then surListTOP.Add(New Dpoint With {.X = surfx(i), .Y = surfY(i)})
                Next
            End If
            surListTOP.Add(New Dpoint With {.X = surfacePTS(ix2).X, .Y = surfacePTS(ix2).Y})

            ' Prepare Surface Lists for Armor
            Dim surListLower As List(Of Dpoint) = DpointListCopy(surListL)
            ' These two copies keep the original outer slopes fixed, while surListL and surListR
            ' are replaced after each layer.
            Dim surListUpper As List(Of Dpoint) = DpointListCopy(surListR)

            ' Define Toe Berm Lines

            Dim Ycutline As Double = surListLower(0).Y - embT.TOE_BERM_HEIGHT
            Dim List_TOE_Berm_Cut As New List(Of Dpoint)
            Dim Point_TOE_BERM_LowerRight As New Dpoint
            ' The toe cut line drops from the start of the left slope down the berm face to
            ' Ycutline, then runs level far to the right. Example: start (0, 10), height 2, slope
            ' 1.5 gives (0, 10), (3, 8), (1002, 8), and the lower right corner (3, 8).
            If zoneTOE IsNot Nothing Then
                List_TOE_Berm_Cut.Add(New Dpoint With {.X = surListLower(0).X, .Y = surListLower(0).Y})
                List_TOE_Berm_Cut.Add(
                    New Dpoint With {
                        .X = surListLower(0).X + embT.TOE_BERM_HEIGHT * embT.TOE_BERM_SLOPE, .Y = Ycutline
                    })
                List_TOE_Berm_Cut.Add(New Dpoint With {.X = surListLower(0).X + embT.TOE_BERM_HEIGHT + 1000, .Y = Ycutline})
                Point_TOE_BERM_LowerRight = New Dpoint With {.X = List_TOE_Berm_Cut(1).X, .Y = List_TOE_Berm_Cut(1).Y}
            End If

            Dim List_TOE_Berm_UpperRight_Cut As New List(Of Dpoint)
            ' The upper right cut is level at the height of the first point of zoneTOER: it starts
            ' at the X of the first right slope point, runs to zoneTOER's first point, then to its
            ' second point.
            If zoneTOER IsNot Nothing Then
                Dim ix As Integer = zoneTOER.PT.Count - 1
                List_TOE_Berm_UpperRight_Cut.Add(New Dpoint With {.X = surListUpper(0).X, .Y = zoneTOER.PT(0).Y})
                List_TOE_Berm_UpperRight_Cut.Add(New Dpoint With {.X = zoneTOER.PT(0).X, .Y = zoneTOER.PT(0).Y})

                Dim Sy_BermTOP As Double = (zoneTOER.PT(1).Y - zoneTOER.PT(0).Y) / (zoneTOER.PT(1).X - zoneTOER.PT(0).X)
                List_TOE_Berm_UpperRight_Cut.Add(New Dpoint With {.X = zoneTOER.PT(1).X, .Y = zoneTOER.PT(1).Y})
            End If

            ' Generate Armor Zones Iteratively
            Dim iArmorLeft As Integer = 0, iArmorRight As Integer = 0

            ' iArmorLeft counts both left and bottom/intermediate layers, so their names and the
            ' first-layer test share one sequence; right layers are numbered on their own.
            For Each ar In armorLayers
                ' A thickness of zero, a negative thickness or NaN all skip the layer, so it
                ' neither creates a zone nor moves the running surfaces.
                If Not ar.Thickness > 0 Then Continue For
                Dim armorDpath As List(Of Dpoint)

                Select Case ar.Side
                    Case -1 ' LEFT
                        iArmorLeft += 1
                        Dim surList As List(Of Dpoint) = DpointListCopy(surListL)
                        ' Offsets the current left surface inward by the thickness; if the offset
                        ' cannot be built the layer is skipped and surListL is left unchanged.
                        Dim surListOFF As List(Of Dpoint) = Offset_Path_DPoint(surList, -ar.Thickness, True)
                        If surListOFF Is Nothing Then Continue For
                        Dim armorzone As New SoilZone
                        ' The offset's end is pinned to the X of surface point iSURL so each left
                        ' layer meets the crest at the same vertical.
                        surListOFF(surListOFF.Count - 1) = New Dpoint With {.X = surfacePTS(iSURL).X, .Y = surListOFF(surListOFF.Count - 1).Y}
                        ' A cut line is only usable with at least two points, so the clip runs
                        ' only when the toe berm line exists.
                        If List_TOE_Berm_Cut.Count > 1 Then surListOFF = AdjustPointPathForCutLine(surListOFF, List_TOE_Berm_Cut, True)
                        armorzone.Name = $"Armor layer left {iArmorLeft}"
                        armorDpath = BreakwaterZoneJoinTopBottomLines(surList, surListOFF)
                        ' Only for the first left layer: if the clipped offset starts at or above
                        ' the berm base and to the right of the berm's lower right corner, the
                        ' corner is added so the zone outline closes along the berm face.
                        If iArmorLeft = 1 AndAlso List_TOE_Berm_Cut.Count > 1 AndAlso (surListOFF(0).Y >= Ycutline And
                           Math.Round(surListOFF(0).X, 5) > Math.Round(List_TOE_Berm_Cut(1).X, 5)) Then armorDpath.Add(
                            New Dpoint With {
                                .X = List_TOE_Berm_Cut(1).X, .Y = Ycutline
                            })
                        Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, ar.SOIL_TAG,
                            ar.ArmorType)
                        armorzone.SetFromDpointPath(armorDpath, MyN, nST, iArmor)
                        soilZones.Add(armorzone)
                        ' The next left layer is offset from this layer's inner boundary.
                        surListL = DpointListCopy(surListOFF)

                    Case 0, 2 ' BOTTOM, INTERMEDIATE
                        ' Bottom/intermediate layers wrap around the section, with a left part
                        ' from surListL and a right part from surListR, unless the right surface
                        ' is empty.
                        iArmorLeft += 1
                        Dim surlist As List(Of Dpoint) = DpointListCopy(surListL)
                        ' For a full-length layer the surface points up to the toe berm start are
                        ' placed in front, in order, followed by the berm's far X at Ycutline, so
                        ' the layer also runs under the toe berm.
                        If (ar.ExtendFull AndAlso idxTopS > 0) Then
                            For i = 0 To idxTopS
                                surlist.Insert(i, New Dpoint With {.X = surfacePTS(i).X, .Y = surfacePTS(i).Y})
                            Next
                            zoneTOE.SetMinMaxXY()
                            surlist.Insert(idxTopS + 1, New Dpoint With {.X = zoneTOE.Xmax, .Y = Ycutline})
                        End If

                        ' The whole left path, extended or not, is offset; a missing offset or a
                        ' null right surface skips the layer.
                        Dim surListOFF As List(Of Dpoint) = Offset_Path_DPoint(surlist, -ar.Thickness, True)
                        If surListOFF Is Nothing OrElse surListR Is Nothing Then Continue For
                        ' When the right part begins exactly at the end of the left offset (5
                        ' decimals), that shared point is removed so the two paths do not repeat
                        ' it.
                        If surListR.Count > 0 Then
                            ' Join with SurfaceR
                            If PointsMatch(surListR(0), surListOFF(surListOFF.Count - 1), 5) Then surListR.RemoveAt(0)
                            Dim surProfSEL3 As List(Of Dpoint) = DpointListCopy(surListR)


                            ' For extended layers after the first, if the right part still ends
                            ' above the last surface point, it is brought down to that point:
                            ' directly when its last segment crosses the original right slope,
                            ' otherwise by a level step out to the last surface segment first.
                            If ar.ExtendFull And iArmorLeft > 1 Then
                                Dim ilast As Integer = surProfSEL3.Count - 1
                                If ilast >= 1 AndAlso Math.Round(surProfSEL3(ilast).Y, 3) > Math.Round(surfacePTS(iy1).Y, 3) _
                                Then
                                    Dim listIP As New List(Of Dpoint)
                                    If Path_Segment_Intersect_List_Dpoints(
                                        surListUpper,
                                        surProfSEL3(ilast - 1), surProfSEL3(ilast), listIP) Then
                                        surProfSEL3.Add(
                                            New Dpoint With {.X = surfacePTS(iy1).X, .Y = surfacePTS(iy1).Y})
                                    Else
                                        Dim Yval1 As Double = surProfSEL3(ilast).Y
                                        ' The X is found on the final surface segment at the right
                                        ' part's end height, so the added level leg ends on that
                                        ' segment before dropping to the end point.
                                        Dim Xval1 As Double = Find_xVALinBetweenY(Yval1, surfacePTS(iy1 - 1), surfacePTS(iy1))
                                        surProfSEL3.Add(
                                            New Dpoint With {.X = Xval1, .Y = surProfSEL3(ilast).Y})
                                        surProfSEL3.Add(
                                            New Dpoint With {.X = surfacePTS(iy1).X, .Y = surfacePTS(iy1).Y})
                                    End If
                                End If
                            End If

                            ' The upper right toe berm clips the right part; for extended layers
                            ' after the first, the part is also routed across the berm corner, the
                            ' last point of zoneTOER and every surface point further right.
                            If List_TOE_Berm_UpperRight_Cut.Count > 0 Then
                                If Not ar.ExtendFull Then
                                    surProfSEL3 = AdjustPointPathForCutLine(surProfSEL3,
                                                                            List_TOE_Berm_UpperRight_Cut,
                                                                            False)
                                ElseIf iArmorLeft > 1 Then
                                    surProfSEL3 = AdjustPointPathForCutLine(surProfSEL3,
                                                                            List_TOE_Berm_UpperRight_Cut,
                                                                            False)
                                    surProfSEL3.Add(
                                        New Dpoint With {.X = List_TOE_Berm_UpperRight_Cut(1).X,
                                                         .Y = List_TOE_Berm_UpperRight_Cut(1).Y})
                                    Dim izter As Integer = zoneTOER.PT.Count - 1
                                    surProfSEL3.Add(New Dpoint With {.X = zoneTOER.PT(izter).X, .Y = zoneTOER.PT(izter).Y})
                                    For i = 1 To surfacePTS.Count - 1
                                        ' Only surface points to the right of the current end (3
                                        ' decimals) are added, so the path keeps moving rightward.
                                        If Math.Round(surfacePTS(i).X, 3) > Math.Round(surProfSEL3(surProfSEL3.Count - 1).X,
                                                                                       3) _
                                            Then surProfSEL3.Add(
                                            New Dpoint With {.X = surfacePTS(i).X, .Y = surfacePTS(i).Y})
                                    Next
                                End If

                            End If
                            ' The inner boundary of the right part comes from offsetting the
                            ' possibly extended right profile by the same thickness.
                            Dim surListOFF3 As List(Of Dpoint) = Offset_Path_DPoint(surProfSEL3, -ar.Thickness, True)
                            If List_TOE_Berm_UpperRight_Cut.Count > 0 And Not ar.ExtendFull Then
                                surListOFF3 = AdjustPointPathForCutLine(surListOFF3, List_TOE_Berm_UpperRight_Cut,
                                                                        False)
                                ' If the clipped offset ends level with the berm corner but short
                                ' of it (corner further right), it is extended to the corner so
                                ' the outline reaches the berm.
                                If Math.Round(List_TOE_Berm_UpperRight_Cut(1).Y, 4) =
                                   Math.Round(surListOFF3(surListOFF3.Count - 1).Y, 4) AndAlso
                                   Math.Round(List_TOE_Berm_UpperRight_Cut(1).X, 3) >
                                   Math.Round(surListOFF3(surListOFF3.Count - 1).X, 3) Then
                                    surListOFF3.Add(
                                        New Dpoint With {.X = List_TOE_Berm_UpperRight_Cut(1).X,
                                                         .Y = List_TOE_Berm_UpperRight_Cut(1).Y})
                                End If

                            End If


                            Dim armorzone As New SoilZone
                            ' The right offset's start is dropped when it equals the left offset's
                            ' end, so the outline does not pass through the same point twice.
                            If PointsMatch(surListOFF3(0), surListOFF(surListOFF.Count - 1), 5) Then _
                                surListOFF3.RemoveAt(0)

                            ' As for left layers, the left offset's end is pinned to the X of
                            ' surface point iSURL.
                            surListOFF(surListOFF.Count - 1) =
                                New Dpoint With {.X = surfacePTS(iSURL).X, .Y = surListOFF(surListOFF.Count - 1).Y}
                            ' A regular layer stops at the toe berm cut; a full-length layer is
                            ' trimmed and projected onto the top baseline so it reaches both ends
                            ' of the section.
                            If Not ar.ExtendFull Then
                                ' Restrict to "OffsetLine"
                                If List_TOE_Berm_Cut.Count > 1 _
                                    Then surListOFF = AdjustPointPathForCutLine(surListOFF, List_TOE_Berm_Cut, True)
                            Else
                                'extend full length
                                surListOFF = AdjustPathWithIntersections(surListOFF, surListTOP, True)
                                surListOFF = AdjustPathPointsToBaseline(surListOFF, surListTOP)
                            End If
                            armorzone.Name = $"Armor layer {iArmorLeft}"
                            ' The outer boundary is the left surface followed by the right
                            ' profile; consecutive repeats are then removed.
                            Dim armorDpath3f As List(Of Dpoint) = JointDpointPaths(surlist, surProfSEL3)
                            If PointsMatch(surProfSEL3(0), surlist(surlist.Count - 1), 5) Then _
                                surProfSEL3.RemoveAt(0)
                            RemoveDuplicateConsecutiveDPoints(armorDpath3f)
                            ' The right offset is trimmed where it meets the top baseline.
                            surListOFF3 = AdjustPathWithIntersections(surListOFF3, surListTOP, False)
                            ' With an elevation limit, a level line at LimitELright runs from the
                            ' right slope start to just past (0.01) where the right slope reaches
                            ' that elevation from the right. It clips both the outer boundary and
                            ' the inner right offset, so the layer stops at that height; with no
                            ' crossing (NaN) nothing is clipped.
                            If Not ar.ExtendFull AndAlso ar.LimitElevationOnRight Then
                                Dim listLimitPLR As New List(Of Dpoint)
                                Dim ibase As Integer = surListUpper.Count - 1
                                Dim X1 = MOD_WavePressures.WaveAnalysisSettings.FindIntersectionFromRight(surListUpper, ar.LimitELright)
                                If Not Double.IsNaN(X1) Then
                                    listLimitPLR.Add(New Dpoint With {.X = surListUpper(0).X, .Y = ar.LimitELright})
                                    listLimitPLR.Add(
                                        New Dpoint With {.X = X1 + 0.01, .Y = ar.LimitELright})
                                    armorDpath3f = AdjustPointPathForCutLine(armorDpath3f, listLimitPLR, False)
                                    surListOFF3 = AdjustPointPathForCutLine(surListOFF3, listLimitPLR, False)
                                End If

                            End If

                            ' The closed outline is the outer boundary, then the right inner
                            ' offset, then the left inner offset.
                            Dim finalDpath As List(Of Dpoint) = BreakwaterZoneJoinTopBottomLines(armorDpath3f,
                             surListOFF3)
                            finalDpath = BreakwaterZoneJoinTopBottomLines(finalDpath, surListOFF)
                            ' Same closure as for the first left layer: when the outline ends on
                            ' the berm base right of the berm's lower right corner and the outer
                            ' boundary starts above the base, the corner is appended.
                            If Not ar.ExtendFull Then
                                Dim ix = finalDpath.Count - 1
                                If Math.Round(finalDpath(ix).Y, 4) = Math.Round(Ycutline, 4) AndAlso
                                   Math.Round(finalDpath(ix).X, 4) > Math.Round(Point_TOE_BERM_LowerRight.X, 4) AndAlso
                                   Math.Round(armorDpath3f(0).Y, 4) > Math.Round(Ycutline, 4) Then _
                                    finalDpath.Add(
                                        New Dpoint With {.X = Point_TOE_BERM_LowerRight.X,
                                                         .Y = Point_TOE_BERM_LowerRight.Y})
                            End If
                            Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, ar.SOIL_TAG, ar.ArmorType)
                            armorzone.SetFromDpointPath(finalDpath, MyN, nST, iArmor)
                            soilZones.Add(armorzone)
                            ' Both running surfaces move inward so the next wrapping layer is
                            ' offset from this layer's inner boundary.
                            surListL = DpointListCopy(surListOFF)
                            surListR = DpointListCopy(surListOFF3)

                        Else
                            ' With no right surface left, the layer has only a left part: its
                            ' outline is the left surface closed by its offset, with the same end
                            ' pinning and berm or baseline handling.
                            Dim armorzone As New SoilZone
                            surListOFF(surListOFF.Count - 1) =
                                New Dpoint With {.X = surfacePTS(iSURL).X, .Y = surListOFF(surListOFF.Count - 1).Y}
                            If Not ar.ExtendFull Then
                                If List_TOE_Berm_Cut.Count > 0 Then _
                                    surListOFF = AdjustPointPathForCutLine(surListOFF, List_TOE_Berm_Cut, True)
                            Else
                                surListOFF = AdjustPathWithIntersections(surListOFF, surListTOP, True)
                                surListOFF = AdjustPathPointsToBaseline(surListOFF, surListTOP)
                            End If
                            armorzone.Name = $"Armor layer {iArmorLeft}"
                            Dim armorDpath2 As List(Of Dpoint) = DpointListCopy(surlist)
                            RemoveDuplicateConsecutiveDPoints(armorDpath2)
                            ' Full-length and regular single-sided layers differ only in how
                            ' surListOFF was trimmed above; the closing check below applies only
                            ' to regular layers.
                            Dim boundaryIsoffset As Boolean = ar.ExtendFull
                            Dim finalDpath As List(Of Dpoint) = BreakwaterZoneJoinTopBottomLines(armorDpath2,
                             surListOFF)

                            If Not ar.ExtendFull Then
                                Dim ix = finalDpath.Count - 1
                                If Math.Round(finalDpath(ix).Y, 4) = Math.Round(Ycutline, 4) AndAlso
                                   Math.Round(finalDpath(ix).X, 4) > Math.Round(Point_TOE_BERM_LowerRight.X, 4) AndAlso
                                   Math.Round(armorDpath2(0).Y, 4) > Math.Round(Ycutline, 4) Then _
                                    finalDpath.Add(
                                        New Dpoint With {.X = Point_TOE_BERM_LowerRight.X,
                                                         .Y = Point_TOE_BERM_LowerRight.Y})
                            End If
                            Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, ar.SOIL_TAG, ar.ArmorType)
                            armorzone.SetFromDpointPath(finalDpath, MyN, nST, iArmor)
                            ' After the zone is built its offset boundary is corrected for
                            ' crossings using the layer thickness; only this single-sided case
                            ' does so.
                            armorzone.FixOffsetLineCrossing(ar.Thickness)
                            soilZones.Add(armorzone)
                            surListL = DpointListCopy(surListOFF)
                        End If

                    Case 1 ' RIGHT
                        iArmorRight += 1
                        ' The right slope is offset and clipped much like the left, but against
                        ' surListTOP and the optional limits instead of the toe cut line.
                        Dim surlist As List(Of Dpoint) = DpointListCopy(surListR)
                        Dim surListOFFb As List(Of Dpoint) = Offset_Path_DPoint(surlist, -ar.Thickness, True)
                        If surListOFFb Is Nothing Then Continue For
                        ' The upper right toe berm clips the outer right surface only for regular
                        ' layers.
                        If List_TOE_Berm_UpperRight_Cut.Count > 0 AndAlso Not ar.ExtendFull Then surlist =
                        AdjustPointPathForCutLine(surlist, List_TOE_Berm_UpperRight_Cut, False)
                        Dim armorzone As New SoilZone

                        ' The first offset point is pinned to the X of surface point iSURR,
                        ' mirroring the left side's pinning at iSURL.
                        surListOFFb(0) = New Dpoint With {.X = surfacePTS(iSURR).X, .Y = surListOFFb(0).Y}
                        surListOFFb = AdjustPointPathForCutLine(surListOFFb, surListTOP, False)
                        ' The elevation limit is a level line at LimitELright from the end of the
                        ' original left slope extending 1000 to the right, clipping the inner
                        ' boundary.
                        If ar.LimitElevationOnRight Then
                            Dim linelimitH As New List(Of Dpoint) 'limit Elevation
                            Dim i1 = surListLower.Count - 1
                            linelimitH.Add(New Dpoint With {.X = surListLower(i1).X, .Y = ar.LimitELright})
                            linelimitH.Add(
                                New Dpoint With {.X = surListLower(i1).X + 1000, .Y = ar.LimitELright})
                            surListOFFb = AdjustPointPathForCutLine(surListOFFb, linelimitH, False)
                        End If


                        If List_TOE_Berm_UpperRight_Cut.Count > 0 AndAlso Not ar.ExtendFull Then _
                            surListOFFb =
                            AdjustPointPathForCutLine(surListOFFb, List_TOE_Berm_UpperRight_Cut, False)
                        armorzone.Name = $"Armor layer right {iArmorRight}"

                        Dim armorDpath4 = BreakwaterZoneJoinTopBottomLines(surlist, surListOFFb)
                        Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, ar.SOIL_TAG, ar.ArmorType)
                        armorzone.SetFromDpointPath(armorDpath4, MyN, nST, iArmor)
                        soilZones.Add(armorzone)
                        ' The next right layer is offset from this layer's inner boundary.
                        surListR = DpointListCopy(surListOFFb)

                End Select

            Next

            ' Add main core embankment
            If Not embT.IsRevetment Then
                'Join Armor Layers "Top" To the Embankment-Core + Protection layer
                If surListR IsNot Nothing AndAlso surListR.Count > 0 Then
                    ' The core's top is the innermost left surface joined to the innermost right
                    ' surface, with their shared junction point (3 decimals) kept once.
                    If PointsMatch(surListL(surListL.Count - 1), surListR(0), 3) Then _
                        surListR.RemoveAt(0)
                End If

                Dim TOPDpath As List(Of Dpoint) = JointDpointPaths(surListL, surListR)
                ' With a filter layer, the last generated zone is renamed "Filter Layer" and the
                ' core closes only along its lower run instead of the full baseline.
                If embT.UseFilterLayer And embT.FilterLayer.Thickness > 0 Then
                    Dim filterThickness As Double = embT.FilterLayer.Thickness
                    Dim ig As Integer
                    Dim sz7 As SoilZone
                    ig = soilZones.Count - 1
                    sz7 = soilZones(ig)
                    sz7.Name = "Filter Layer"

                    Dim ixb As Integer = -1
                    Dim xBmax As Double, kb As Integer

                    ' ixb is the last index of the leading run in which X does not decrease from
                    ' PT(0). Example: X values 0, 2, 5, 4 give ixb = 2, and PT(ixb - 1).X = 2
                    ' bounds the baseline points used.
                    xBmax = sz7.PT(0).X
                    For kb = 1 To sz7.PT.Count - 1
                        If sz7.PT(kb).X >= xBmax Then
                            ixb = kb
                            xBmax = sz7.PT(kb).X
                        Else
                            Exit For
                        End If
                    Next
                    ' The core's bottom starts at the filter zone's first point, then takes
                    ' baseline points strictly between that X and the bound found above.
                    Dim TopLayerSoilSurf As New List(Of Dpoint)
                    Dim i_levelL As Integer = 0
                    TopLayerSoilSurf.Add(New Dpoint With {.X = sz7.PT(i_levelL).X, .Y = sz7.PT(i_levelL).Y})
                    Dim xB1max As Double = sz7.PT(ixb - 1).X
                    For i = 0 To surListTOP.Count - 1
                        If surListTOP(i).X > sz7.PT(i_levelL).X And surListTOP(i).X < xB1max _
                            Then TopLayerSoilSurf.Add(
                            New Dpoint With {.X = surListTOP(i).X, .Y = surListTOP(i).Y})
                    Next
                    Dim firstTopPoint As Dpoint = TopLayerSoilSurf(0)
                    TOPDpath =
                        BreakwaterZoneJoinTopBottomLines(TOPDpath,
                                                         TopLayerSoilSurf)
                Else
                    ' Without a filter layer the core closes along the whole top baseline.
                    TOPDpath = BreakwaterZoneJoinTopBottomLines(TOPDpath,
                                                                surListTOP)
                End If
                '------Join existing Layers
                Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, embT.SOIL_TAG_CORE, 5)
                Dim mainZone As New SoilZone
                mainZone.Name = "Core"
                mainZone.SetFromDpointPath(TOPDpath, MyN, nST, iArmor)
                ' The core uses its own mesh density: 6 when UnitSystem is 1, otherwise 1.8.
                mainZone.UseCustomFEmesh = True
                mainZone.MeshDensity = 1.8
                If p3.GeneralInfo.UnitSystem = 1 Then mainZone.MeshDensity = 6
                soilZones.Add(mainZone)
            Else

                ' Revetments get no core polygon from the armor surfaces; backfill zones are built
                ' from the first stage's wall surfaces instead.
                Dim iArmor As Integer = BreakwaterGenerateArmorTypeIndex(p3, embT.SOIL_TAG_CORE, 5)
                ' The core bottom is the wall top minus the wall length, or minus the height of
                ' the selected RT wall section when one is used.
                Dim EL_for_corezone As Double = Staging(0).MyWall.Top - Staging(0).MyWall.L
                If Staging(0).MyWall.UseRT_Wall Then _
                    EL_for_corezone = Staging(0).MyWall.Top -
                                      p3.RT_WallSections(Staging(0).MyWall.MyRT_WallIndex).H
                ' When the last two left surface points of segment 0 share an X, the last point is
                ' dropped; this is only checked when the array has more than three points.
                If Staging(0).S(0).SurfaceL.GetUpperBound(0) > 2 Then

                    Dim id As Integer = Staging(0).S(0).SurfaceL.GetUpperBound(0)

                    If Staging(0).S(0).SurfaceL(id).X =
                       Staging(0).S(0).SurfaceL(id - 1).X _
                        Then ReDim Preserve Staging(0).S(0).SurfaceL(id - 1)
                End If
                ' On the right, a last point whose X does not exceed the previous one is dropped,
                ' and the check runs twice, so up to two trailing points can be removed.
                If Staging(0).S(0).SurfaceR.GetUpperBound(0) > 2 Then
                    Dim ir As Integer = Staging(0).S(0).SurfaceR.GetUpperBound(0)
                    ir = Staging(0).S(0).SurfaceR.GetUpperBound(0)

                    If Staging(0).S(0).SurfaceR(ir).X <=
                       Staging(0).S(0).SurfaceR(ir - 1).X _
                        Then ReDim Preserve Staging(0).S(0).SurfaceR(ir - 1)
                    ir = Staging(0).S(0).SurfaceR.GetUpperBound(0)

                    If Staging(0).S(0).SurfaceR(ir).X <=
                       Staging(0).S(0).SurfaceR(ir - 1).X _
                        Then ReDim Preserve Staging(0).S(0).SurfaceR(ir - 1)
                End If


                ' The same trimming is applied to segment MyN of the first stage, where the right
                ' side drops a last point with equal X first and then one with a non-increasing X.
                If Staging(0).S(MyN).SurfaceL.GetUpperBound(0) > 2 Then
                    Dim id As Integer = Staging(0).S(MyN).SurfaceL.GetUpperBound(0)

                    If Staging(0).S(MyN).SurfaceL(id).X =
                       Staging(0).S(MyN).SurfaceL(id - 1).X _
                        Then ReDim Preserve Staging(0).S(MyN).SurfaceL(id - 1)
                End If
                If Staging(0).S(MyN).SurfaceR.GetUpperBound(0) > 2 Then
                    Dim ir As Integer = Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                    If Staging(0).S(MyN).SurfaceR(ir).X =
                       Staging(0).S(MyN).SurfaceR(ir - 1).X _
                        Then ReDim Preserve Staging(0).S(MyN).SurfaceR(ir - 1)
                    ir = Staging(0).S(MyN).SurfaceR.GetUpperBound(0)

                    If Staging(0).S(MyN).SurfaceR(ir).X <=
                       Staging(0).S(MyN).SurfaceR(ir - 1).X _
                        Then ReDim Preserve Staging(0).S(MyN).SurfaceR(ir - 1)
                End If
                ' Zone coordinates, the toe berm zone and both wall surfaces are rounded to 3
                ' decimals before backfill creation so their shared vertices compare equal.
                For Each SZ In soilZones : RoundCoordinatesDpoint(SZ.PT, 3) : Next

                Dim EXListSz As New List(Of SoilZone)
                If zoneTOE IsNot Nothing Then
                    RoundCoordinatesDpoint(zoneTOE.PT, 3)
                    EXListSz.Add(zoneTOE)
                End If

                EXListSz.AddRange(soilZones)
                Staging(0).S(0).RoundCoordinates(3)
                Staging(0).S(MyN).RoundCoordinates(3)
                ' Existing zones, the toe berm first and then the armor layers, are passed in so
                ' the backfill named "Core BF" fills the remaining space down to the core
                ' elevation; any zones it returns are appended.
                Dim CloneListBf As List(Of SoilZone) =
                        CreateBackfillZones(Staging(0).S(0), Staging(0).S(MyN), MyN, nST, iArmor, EXListSz,
                                            embT.UseRTwall, ProjectInfo,
                                            "Core BF", EL_for_corezone, 0.1)
                If CloneListBf IsNot Nothing Then soilZones.AddRange(CloneListBf)

            End If
            ' Zones come back in creation order (armor layers, then core or backfill).
            Return soilZones
        End Function

    End Class

End Module
