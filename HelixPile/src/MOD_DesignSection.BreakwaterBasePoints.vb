Partial Module MOD_DesignSection

    Partial Public Class DesignSection

#Region "FindPTS Methods for Breakwaters"
        ' ******************************************************************************
        '* FUNCTION: FindBreakwaterBasePoints
        '*
        '* PURPOSE:
        '* Routes to the appropriate breakwater geometry method based on seawall type
        '* Handles three breakwater types: Single Slope, Two Slopes, and Two Slopes with Flat
        '*
        '* INPUTS:
        '* MyN (ByRef Integer): Current seawall number being processed
        '* PTS (ByRef List(Of Dpoint)): Points list for soil zone boundary
        '* FinalSurfacePoints (ByRef List(Of Dpoint)): Clean subset of key geometry points for surface output
        '* P3 (ByRef Project3D_Deep): Reference to the 3D project containing seawall definitions
        '* T (ByRef EmbankmentTemplate): Embankment template containing breakwater parameters
        '* ELREF (ByRef Double): Reference elevation for geometry calculations
        '* Xref (ByRef Double): Reference chainage for seawall positioning
        '*
        '* RETURNS:
        '* List / Nothing: List of descriptive names for surface points, or Nothing if invalid type
        ' ******************************************************************************
        Public Function FindBreakwaterBasePoints(ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef FinalSurfacePoints As List(Of Dpoint), ByRef P3 As Project3D_Deep, ByRef T As EmbankmentTemplate, ByRef ELREF As Double, ByRef Xref As Double) As List(Of String)
            ' TYPE 1, 2 and 3 select single slope, two slopes, and two slopes with a flat berm.
            ' Any other value is handled as a plain embankment.
            Select Case T.TYPE
                Case 1
                    Return FindBreakwaterBasePoints_Single(MyN, PTS, FinalSurfacePoints, P3, T, ELREF, Xref)
                Case 2
                    Return FindBreakwaterBasePoints_TwoSlopes(MyN, PTS, FinalSurfacePoints, P3, T, ELREF, Xref)
                Case 3
                    Return FindBreakwaterBasePoints_TwoSlopesFlat(MyN, PTS, FinalSurfacePoints, P3, T, ELREF, Xref)
                Case Else
                    FindEmbankmentBasePoints(MyN, PTS, P3, T, ELREF, Xref)
                    ' For non-breakwater types the surface list is cleared and refilled in place
                    ' with the same entries as PTS. The breakwater branches differ: they replace
                    ' the caller's list object.
                    FinalSurfacePoints.Clear()
                    For Each pt As Dpoint In PTS
                        FinalSurfacePoints.Add(pt)
                    Next
                    ' This returns Nothing, not an empty list, so callers must check before using
                    ' the names. For example, IndexOf in GenerateBreakWaterToeSoilZone needs a
                    ' list.
                    Return Nothing
            End Select

        End Function

#End Region

#Region "Find Points"

        ' ******************************************************************************
        '* FUNCTION: FindBreakwaterBasePoints_Single
        '*
        '* PURPOSE:
        '* Identifies all base geometry points for a breakwater with simple single slope.
        '* Creates invisible reference lines to find seabed intersections, then constructs
        '* the complete breakwater geometry including crest and toe berms.
        '* Returns descriptive names for all surface points to enable user inspection.
        '*
        '* INPUTS:
        '* MyN (ByRef Integer): Current seawall number being processed
        '* PTS (ByRef List(Of Dpoint)): Points list for soil zone boundary
        '* LPTS (ByRef List(Of Dpoint)): Points list for surface profile
        '* P33 (ByRef Project3D_Deep): Reference to the 3D project containing seawall definitions
        '* T (ByRef EmbankmentTemplate): Embankment template containing breakwater parameters
        '* ELREF (ByRef Double): Reference elevation for geometry calculations
        '* Xref (ByRef Double): Reference chainage for seawall positioning
        '*
        '* RETURNS:
        '* List(Of String): Descriptive names for all identified surface points
        ' ******************************************************************************
        Private Function FindBreakwaterBasePoints_Single(ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef LPTS As List(Of Dpoint), ByRef P33 As Project3D_Deep, ByRef T As EmbankmentTemplate, ByRef ELREF As Double, ByRef Xref As Double) As List(Of String)
            ' Get ground surface coordinates from geometry line
            Dim xg(), yg() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, Me, xg, yg, True)

            ' Step 1: Calculate slope parameters from embankment template
            Dim seaSideMainSlope As Double = T.SLOPE_LEFT_V / T.SLOPE_LEFT_H
            ' SLOPE_LEFT_H and SLOPE_RIGHT_H must be nonzero. Double division by zero yields
            ' Infinity or NaN rather than raising an error, and that value flows into every
            ' intersection below.
            Dim harborSideMainSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H

            ' Step 2: Initialize point lists and find key surface intersections
            PTS.Clear()
            ' LPTS is ByRef, so this replaces the caller's list object instead of clearing it. Any
            ' other reference to the old list keeps its previous contents. PTS, by contrast, is
            ' cleared in place.
            LPTS = New List(Of Dpoint)()
            Dim XCrestSea As Double = T.GetSeaSideCrestX(Xref)                  ' Sea-side crest chainage
            Dim XCrestBrkWtr As Double = T.GetHarborSideCrestX(Xref)            ' Harbor-side crest chainage
            ' The width passed here always comes from DesignSections(0).MyWall(0), independent of
            ' MyN. That section and wall must exist or the indexing throws. The two-slope variants
            ' pass 0 instead.
            Dim XHarbIntr As Double = T.GetHarborSideSurfaceX0(Xref, P33.DesignSections(0).MyWall(0).W)
            Dim YCrestSea As Double = T.GetSeasideTopElevation()                ' Sea-side top elevation
            Dim YCrestBrkWtr As Double = T.GetHarborSideTopElevation()          ' Harbor-side top elevation

            ' Initialize crest points
            Dim CrestHrBrk As New Dpoint()
            Dim CrestHrSide As New Dpoint()
            ' Crest points on the sea side
            Dim newDpoint As Dpoint = New Dpoint With {.X = XCrestSea, .Y = YCrestSea}
            Dim newDpoint1 As Dpoint = New Dpoint With {.X = Xref, .Y = YCrestSea}
            ' Crest points on the harbor side
            Dim newDpoint2 As Dpoint = New Dpoint With {.X = XHarbIntr, .Y = YCrestBrkWtr}
            Dim newDpoint3 As Dpoint = New Dpoint With {.X = XCrestBrkWtr, .Y = YCrestBrkWtr}


            ' Intersections of the Sea Side Slope and the Harbor Side Slope with the sea bed
            Dim CrestHrSideInside As Dpoint = New Dpoint
            Dim ContactHrSideInside As Dpoint = New Dpoint
            Dim chc1 As Integer
            Dim chc2 As Integer
            ' If the harbor slope never meets the seabed, the limit point falls back onto the
            ' harbor crest and duplicates newDpoint3. The stable sort keeps it after that point,
            ' so the names stay aligned.
            If Not Find_Line_SurfaceIntersectionFromPoint(XCrestBrkWtr, YCrestBrkWtr, -harborSideMainSlope, CrestHrSideInside.X, CrestHrSideInside.Y, xg, yg, False, chc1, chc2) Then
                ' If Intersection of Slope line and surface does not exist, Put point at Crest Breakwater
                CrestHrSideInside.X = XCrestBrkWtr
                CrestHrSideInside.Y = YCrestBrkWtr
            End If

            ' The same fallback applies on the sea side: the left limit then coincides with
            ' newDpoint at the sea crest.
            If Not Find_Line_SurfaceIntersectionFromPoint(XCrestSea, YCrestSea, seaSideMainSlope, ContactHrSideInside.X, ContactHrSideInside.Y, xg, yg, True, chc1, chc2) Then
                ' If Intersection of Slope line and surface does not exist, Put point at CrestSea
                ContactHrSideInside.X = XCrestSea
                ContactHrSideInside.Y = YCrestSea
            End If

            ' Clone coordinates to crest points
            CrestHrSide.X = XCrestBrkWtr
            CrestHrSide.Y = YCrestBrkWtr
            CrestHrBrk.X = XCrestSea
            CrestHrBrk.Y = YCrestSea


            ' Step 3: Build the full profile of the soil surface from the sea side to the harbor side
            Dim names As List(Of String) = New List(Of String)() ' create the list to store names
            ' A sea-side toe needs a positive TOE_BERM_WIDTH as well as SPECIFY_TOE_ON_LEFT. With
            ' a zero width the flag has no effect and the seabed point becomes the left limit. In
            ' the toe branch the toe points take the place of ContactHrSideInside, which is never
            ' added there.
            If T.TOE_BERM_WIDTH > 0.0# And T.SPECIFY_TOE_ON_LEFT = True Then
                ' Do the Toe Geometry
                Dim LeftMainSeaSlope As Double = T.SLOPE_LEFT_V / T.SLOPE_LEFT_H
                names = AddToeBermGeometry(LPTS, ContactHrSideInside, T, xg, yg, LeftMainSeaSlope)
                LPTS.Add(newDpoint)
                LPTS.Add(newDpoint1)
                LPTS.Add(newDpoint2)
                LPTS.Add(newDpoint3)
                ' Revetments end at the harbor crest. They get no harbor seabed point, and the
                ' harbor toe below is skipped.
                If Not T.IsRevetment Then LPTS.Add(CrestHrSideInside)

                ' Each name here pairs with the point added in the same position above. Adding or
                ' moving a point without its name shifts every later index.
                names.Add("SURFACE_PT_TOP_LEFT")
                names.Add("SURFACE_PT_TOP_AT_WALL")
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then names.Add("SURFACE_PT_RIGHT_LIMIT")
            Else
                ' Step 4: Add Intersection points in order (from seaside soil to harborside soil)
                LPTS.Add(ContactHrSideInside)
                LPTS.Add(newDpoint)
                LPTS.Add(newDpoint1)
                LPTS.Add(newDpoint2)
                LPTS.Add(newDpoint3)
                If Not T.IsRevetment Then LPTS.Add(CrestHrSideInside)

                names.Add("SURFACE_PT_LEFT_LIMIT")
                names.Add("SURFACE_PT_TOP_LEFT")
                names.Add("SURFACE_PT_TOP_AT_WALL")
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then names.Add("SURFACE_PT_RIGHT_LIMIT")
            End If

            ' ============================================================================
            ' TOE CORE EXTENSION - RIGHT SIDE (HARBOR SIDE TOE)
            '
            ' PURPOSE:
            ' Creates the toe berm geometry on the harbor side (right side) of the seawall.
            ' The toe consists of a core fill section and optionally a berm (stepped section).
            '
            ' COORDINATE SYSTEM:
            ' All coordinates are absolute chainage (X) and elevation (Y) in meters.
            ' Points are built from the harbor side surface point outward.
            ' ============================================================================

            ' Only process if toe core extension or toe berm is actually specified
            ' Revetments have no toe extension
            If (Not T.IsRevetment AndAlso (T.SPECIFY_CORE_EXTENSION_RIGHT Or T.SPECIFY_TOE_ON_RIGHT)) Then

                ' Index of the last surface point (the basic harbor side point)
                Dim ToeInsertIndex As Integer = LPTS.Count - 1

                ' Calculate slope factor for toe core: rise/run of harbor side main slope
                Dim RightMainHrSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H

                ' Create a reference point for the toe core location (at the harbor side surface point)
                Dim interDpoint9 As Dpoint = New Dpoint With {.X = CrestHrSideInside.X, .Y = CrestHrSideInside.Y}

                ' Call the main toe geometry method
                ' This method adds the toe points to LPTS and returns descriptive names for them
                Dim ToeNames As List(Of String) = AddToeBermExtensionGeometryRight(LPTS, interDpoint9, T, xg, yg, RightMainHrSlope)

                ' If toe geometry was created successfully, replace the last simple surface point
                ' with the detailed toe geometry
                If ToeNames IsNot Nothing AndAlso ToeNames.Count > 0 Then
                    ' Remove the last surface point (the basic harbor side point)
                    LPTS.RemoveAt(ToeInsertIndex)
                    ' LPTS and names had equal counts before the toe call, so ToeInsertIndex marks
                    ' the harbor seabed point in both lists. The toe points were appended after
                    ' it, so removing it now shifts them down by one but keeps their order. The
                    ' toe names appended next then land at matching indices. The IsRevetment check
                    ' guarantees that the removed entry is SURFACE_PT_RIGHT_LIMIT and not
                    ' SURFACE_PT_TOP_RIGHT.
                    names.RemoveAt(ToeInsertIndex)

                    ' Add the detailed toe geometry point names to output name list
                    names.AddRange(ToeNames)
                End If

            End If

            ' Step 5: Sort points by X (from left to right)
            If LPTS.Count > 2 Then
                ' This sort reorders LPTS but not names, so each name still matches its point only
                ' if the points were already added in increasing X. The points above are appended
                ' from sea side to harbor side so that the sort normally leaves them in place. A
                ' point out of order leaves names on the wrong coordinates, and
                ' GenerateBreakWaterToeSoilZone reads points by name index.
                SortDpointsByX(LPTS)
                Dim PTSSS As New List(Of Dpoint)
                ' PTS, cleared at the start, receives only the first and last surface points. With
                ' two or fewer points it stays empty.
                PTS.Add(LPTS(0))
                PTS.Add(LPTS(LPTS.Count - 1))
            End If
            Return names
        End Function

        ' ******************************************************************************
        '* FUNCTION: FindBreakwaterBasePoints_TwoSlopes
        '*
        '* PURPOSE:
        '* Identifies all base geometry points for a breakwater with two slopes.
        '* Finds the slope break and the seabed intersections, enabling construction of the
        '* complete breakwater geometry with proper slope break and crest points.
        '* Returns descriptive names for all surface points to enable user inspection.
        '*
        '* INPUTS:
        '* MyN (ByRef Integer): Current seawall number being processed
        '* PTS (ByRef List(Of Dpoint)): Points list for soil zone boundary
        '* LPTS (ByRef List(Of Dpoint)): Points list for surface profile
        '* P33 (ByRef Project3D_Deep): Reference to the 3D project containing seawall definitions
        '* T (ByRef EmbankmentTemplate): Embankment template containing breakwater parameters
        '* ELREF (ByRef Double): Reference elevation for geometry calculations
        '* Xref (ByRef Double): Reference chainage for seawall positioning
        '*
        '* RETURNS:
        '* List(Of String): Descriptive names for all identified surface points
        ' ******************************************************************************
        Private Function FindBreakwaterBasePoints_TwoSlopes(ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef LPTS As List(Of Dpoint), ByRef P33 As Project3D_Deep, ByRef T As EmbankmentTemplate, ByRef ELREF As Double, ByRef Xref As Double) As List(Of String)
            ' Extract two-slope breakwater parameters from template
            Dim BrkLength As Double = T.BermFlat_Elevation         ' Slope break elevation (e.g., +2.50 m)
            Dim BrkSlope As Double = T.FrontSlope_H_V              ' Lower slope (e.g., 5H:1V = 0.2)
            ' Get ground surface coordinates from geometry line
            Dim xg(), yg() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, Me, xg, yg, True)

            ' Step 1: Calculate slope parameters
            Dim seaSideMainSlope As Double = T.SLOPE_LEFT_V / T.SLOPE_LEFT_H
            Dim harborSideMainSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H
            ' FrontSlope_H_V is taken as horizontal over vertical and inverted to rise per run, to
            ' match the other slopes; a value of 5 becomes 0.2. A zero value gives Infinity.
            Dim HrSideBrkSlope As Double = 1 / BrkSlope

            PTS.Clear()
            ' As in the single-slope form, the caller's list object is replaced, not cleared.
            LPTS = New List(Of Dpoint)()
            Dim XCrestSea As Double = T.GetSeaSideCrestX(Xref)                  ' Sea-side crest chainage (e.g., 50.00 m)
            Dim XCrestBrkWtr As Double = T.GetHarborSideCrestX(Xref)                  ' Harbor-side crest chainage (e.g., 53.00 m)
            ' Unlike the single-slope form, no wall width is passed here.
            Dim XHarbIntr As Double = T.GetHarborSideSurfaceX0(Xref, 0.0#)
            Dim YCrestSea As Double = T.GetSeasideTopElevation()             ' Crest elevation (e.g., +2.00 m)
            Dim YCrestBrkWtr As Double = T.GetHarborSideTopElevation()             ' Harbor-side top elevation (e.g., +2.00 m)

            ' Construct the full surface profile points explicitly
            ' ORDER: Sea Side (left) → Harbor Side (right)

            ' Crest points
            Dim HrRightMainSlopeLine As Dpoint = New Dpoint With {.X = XCrestSea, .Y = YCrestSea}
            Dim HrLeftMainStlopeLine As Dpoint = New Dpoint With {.X = Xref, .Y = YCrestSea}

            Dim HrTop As Dpoint = New Dpoint With {.X = XHarbIntr, .Y = YCrestBrkWtr}
            Dim HrTopSurface As Dpoint = New Dpoint With {.X = XCrestBrkWtr, .Y = YCrestBrkWtr}


            ' Slope break on the sea side main slope
            Dim BrkWidth = YCrestSea - BrkLength
            ' BrkWidth is the vertical drop from the crest to the break, run off along the
            ' sea-side main slope. Crest (50, 5), break elevation 2 and slope 0.5 give a drop of 3
            ' and XBrkl = 50 - 3 / 0.5 = 44. The break stays seaward of the crest only while
            ' BermFlat_Elevation is below the sea-side top elevation.
            Dim XBrkl As Double = XCrestSea - (BrkWidth / seaSideMainSlope)

            Dim tempDPointCrestSea As Dpoint = New Dpoint With {.X = XBrkl, .Y = BrkLength}

            Dim chc1 As Integer
            Dim chc2 As Integer

            ' Find Intersection of the Main Harbor Slope line from the harbor side crest with the ground surface
            ' That intersection becomes the Breakwater Bottom Side seabed level
            Dim isBreakwaterBottomSide As Dpoint
            isBreakwaterBottomSide = New Dpoint

            If Not Find_Line_SurfaceIntersectionFromPoint(XCrestBrkWtr, YCrestBrkWtr, -harborSideMainSlope,
                                             isBreakwaterBottomSide.X, isBreakwaterBottomSide.Y, xg, yg, False, chc1, chc2) Then
                isBreakwaterBottomSide.X = XCrestBrkWtr
                isBreakwaterBottomSide.Y = YCrestBrkWtr
            End If

            ' Find Intersection of the lower slope line from the slope break with the ground surface
            Dim isBreakcoreBottomSide As Dpoint
            isBreakcoreBottomSide = New Dpoint
            If Not Find_Line_SurfaceIntersectionFromPoint(XBrkl, BrkLength, HrSideBrkSlope,
                                            isBreakcoreBottomSide.X, isBreakcoreBottomSide.Y, xg, yg, True, chc1, chc2) Then
                ' With no seabed intersection the lower slope collapses to the slope break, and
                ' the left limit duplicates tempDPointCrestSea.
                isBreakcoreBottomSide.X = XBrkl
                isBreakcoreBottomSide.Y = BrkLength
            End If

            Dim names As List(Of String) = New List(Of String)()
            ' Here the toe sits on the lower slope, so it starts from isBreakcoreBottomSide and
            ' uses HrSideBrkSlope instead of the sea-side main slope.
            If T.TOE_BERM_WIDTH > 0.0# And T.SPECIFY_TOE_ON_LEFT = True Then

                ' Do the Toe Geometry
                names = AddToeBermGeometry(LPTS, isBreakcoreBottomSide, T, xg, yg, HrSideBrkSlope)
                LPTS.Add(tempDPointCrestSea)
                names.Add("SURFACE_PT_SLOPE_BREAK")
                LPTS.Add(HrRightMainSlopeLine)
                names.Add("SURFACE_PT_TOP_LEFT")
                LPTS.Add(HrLeftMainStlopeLine)
                names.Add("SURFACE_PT_TOP_AT_WALL")
                LPTS.Add(HrTop)
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                LPTS.Add(HrTopSurface)
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then
                    LPTS.Add(isBreakwaterBottomSide)
                    names.Add("SURFACE_PT_RIGHT_LIMIT")
                End If

            Else
                ' Add points in order (from seaside soil to harborside soil)
                LPTS.Add(isBreakcoreBottomSide)
                names.Add("SURFACE_PT_LEFT_LIMIT")
                LPTS.Add(tempDPointCrestSea)
                names.Add("SURFACE_PT_SLOPE_BREAK")
                LPTS.Add(HrRightMainSlopeLine)
                names.Add("SURFACE_PT_TOP_LEFT")
                LPTS.Add(HrLeftMainStlopeLine)
                names.Add("SURFACE_PT_TOP_AT_WALL")
                LPTS.Add(HrTop)
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                LPTS.Add(HrTopSurface)
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then
                    LPTS.Add(isBreakwaterBottomSide)
                    names.Add("SURFACE_PT_RIGHT_LIMIT")
                End If
            End If


            ' ============================================================================
            ' TOE CORE EXTENSION - RIGHT SIDE (HARBOR SIDE TOE)
            '
            ' PURPOSE:
            ' Creates the toe berm geometry on the harbor side (right side) of the seawall.
            ' The toe consists of a core fill section and optionally a berm (stepped section).
            '
            ' COORDINATE SYSTEM:
            ' All coordinates are absolute chainage (X) and elevation (Y) in meters.
            ' Points are built from the harbor side surface point outward.
            ' ============================================================================

            ' Only process if toe core extension or toe berm is actually specified
            ' Revetments have no toe extension
            If (Not T.IsRevetment AndAlso (T.SPECIFY_CORE_EXTENSION_RIGHT Or T.SPECIFY_TOE_ON_RIGHT)) Then

                ' Index of the last surface point (the basic harbor side point)
                Dim ToeInsertIndex As Integer = LPTS.Count - 1

                ' Calculate slope factor for toe core: rise/run of harbor side main slope
                Dim RightMainHrSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H

                ' Reference point for the toe (at the harbor side surface point)
                Dim interDpoint As Dpoint = New Dpoint With {.X = isBreakwaterBottomSide.X, .Y = isBreakwaterBottomSide.Y}

                ' Call the main toe geometry method
                ' This method adds the toe points to LPTS and returns descriptive names for them
                Dim ToeNames As List(Of String) = AddToeBermExtensionGeometryRight(LPTS, interDpoint, T, xg, yg, RightMainHrSlope)

                ' If toe geometry was created successfully, replace the last simple surface point
                ' with the detailed toe geometry
                If ToeNames IsNot Nothing AndAlso ToeNames.Count > 0 Then
                    ' Remove the last surface point (the basic harbor side point)
                    LPTS.RemoveAt(ToeInsertIndex)
                    ' As in the single-slope form, removing only after the toe call keeps
                    ' ToeInsertIndex on SURFACE_PT_RIGHT_LIMIT in both lists.
                    names.RemoveAt(ToeInsertIndex)

                    ' Add the detailed toe geometry point names to output name list
                    names.AddRange(ToeNames)
                End If

            End If
            If LPTS.Count > 2 Then
                SortDpointsByX(LPTS)
                PTS.Add(LPTS(0))
                PTS.Add(LPTS(LPTS.Count - 1))
            End If
            Return names

        End Function


        ' ******************************************************************************
        '* FUNCTION: FindBreakwaterBasePoints_TwoSlopesFlat
        '*
        '* PURPOSE:
        '* Identifies all base geometry points for a breakwater with two slopes and a flat berm.
        '* Finds the seabed intersections, then constructs the complete breakwater geometry
        '* including crest, upper slope break, flat berm, and lower slope points.
        '* Returns descriptive names for all surface points to enable user inspection.
        '*
        '* INPUTS:
        '* MyN (ByRef Integer): Current seawall number being processed
        '* PTS (ByRef List(Of Dpoint)): Points list for soil zone boundary
        '* LPTS (ByRef List(Of Dpoint)): Points list for surface profile
        '* P33 (ByRef Project3D_Deep): Reference to the 3D project containing seawall definitions
        '* T (ByRef EmbankmentTemplate): Embankment template containing breakwater parameters
        '* ELREF (ByRef Double): Reference elevation for geometry calculations
        '* Xref (ByRef Double): Reference chainage for seawall positioning
        '*
        '* RETURNS:
        '* List(Of String): Descriptive names for all identified surface points
        ' ******************************************************************************
        Private Function FindBreakwaterBasePoints_TwoSlopesFlat(ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef LPTS As List(Of Dpoint), ByRef P33 As Project3D_Deep, ByRef T As EmbankmentTemplate, ByRef ELREF As Double, ByRef Xref As Double) As List(Of String)
            ' Extract breakwater with flat berm parameters from template
            Dim BrkLengthFlat As Double = T.BermLengthFlat          ' Flat berm horizontal length (e.g., 2.00 m)
            Dim BrkLength As Double = T.BermFlat_Elevation         ' Flat berm elevation (e.g., +2.50 m)
            Dim BrkSlope As Double = T.FrontSlope_H_V              ' Lower slope (e.g., 5H:1V = 0.2)
            ' Get ground surface coordinates from geometry line
            Dim xg(), yg() As Double
            SlidingSurface.SetGroundSurfaceArray(MyN, Me, xg, yg, True)
            ' Step 1: Calculate slope parameters
            Dim seaSideMainSlope As Double = T.SLOPE_LEFT_V / T.SLOPE_LEFT_H
            Dim harborSideMainSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H
            Dim HrSideBrkSlope As Double = 1 / BrkSlope

            ' Step 2: Initialize point lists and find key surface intersections
            PTS.Clear()

            ' As in the single-slope form, the caller's list object is replaced, not cleared.
            LPTS = New List(Of Dpoint)()
            Dim XCrestSea As Double = T.GetSeaSideCrestX(Xref)                  ' Sea-side crest chainage (e.g., 50.00 m)
            Dim XBrkWtr As Double = T.GetHarborSideCrestX(Xref)                  ' Harbor-side crest chainage (e.g., 53.00 m)
            Dim XHarbIntr As Double = T.GetHarborSideSurfaceX0(Xref, 0.0#)
            Dim YCrestSea As Double = T.GetSeasideTopElevation()             ' Crest elevation (e.g., +2.00 m)
            Dim YBrlFlat As Double = T.GetHarborSideTopElevation()             ' Harbor-side top elevation (e.g., +2.00 m)

            ' Crest points
            Dim HrRightMainSlopeLine As Dpoint = New Dpoint With {.X = XCrestSea, .Y = YCrestSea}
            Dim HrMiddleMainStlopeLine As Dpoint = New Dpoint With {.X = Xref, .Y = YCrestSea}

            Dim HrTop As Dpoint = New Dpoint With {.X = XHarbIntr, .Y = YBrlFlat}
            Dim HrTopSurface As Dpoint = New Dpoint With {.X = XBrkWtr, .Y = YBrlFlat}


            ' Start of the flat berm on the sea side main slope
            Dim BrkWidth = YCrestSea - BrkLength
            ' This follows the same derivation as the two-slope break: a drop of 3 at slope 0.5
            ' puts the start of the flat 6 seaward of the sea crest.
            Dim XBrkl As Double = XCrestSea - (BrkWidth / seaSideMainSlope)

            Dim tempDPointCrestSea As Dpoint = New Dpoint With {.X = XBrkl, .Y = BrkLength}


            ' End of the flat berm on the sea side
            Dim XBrkFlatEnd As Double = XBrkl - BrkLengthFlat
            ' The flat runs seaward from the break at the break elevation. XBrkl 44 and
            ' BermLengthFlat 2 put its end at 42. The lower slope starts from this end, not from
            ' the break.
            Dim tempDPointFlatEnd As Dpoint = New Dpoint With {.X = XBrkFlatEnd, .Y = BrkLength}

            Dim chc1 As Integer
            Dim chc2 As Integer

            ' Find Intersection of the Main Harbor Slope line from the harbor side crest with the ground surface
            ' That intersection becomes the Breakwater Bottom Side seabed level
            Dim isBreakwaterBottomSide = New Dpoint
            If Not Find_Line_SurfaceIntersectionFromPoint(XBrkWtr, YBrlFlat, -harborSideMainSlope, isBreakwaterBottomSide.X, isBreakwaterBottomSide.Y, xg, yg, False, chc1, chc2) Then
                isBreakwaterBottomSide.X = XBrkWtr
                isBreakwaterBottomSide.Y = YBrlFlat
            End If
            ' Find Intersection of the lower slope line from the end of the flat berm with the ground surface
            Dim isBreakcoreBottomSide = New Dpoint
            If Not Find_Line_SurfaceIntersectionFromPoint(XBrkFlatEnd, BrkLength, HrSideBrkSlope, isBreakcoreBottomSide.X, isBreakcoreBottomSide.Y, xg, yg, True, chc1, chc2) Then
                isBreakcoreBottomSide.X = XBrkFlatEnd
                isBreakcoreBottomSide.Y = BrkLength
            End If


            Dim names As List(Of String) = New List(Of String)()
            ' As in the two-slope form, the toe starts from the lower-slope seabed point and uses
            ' HrSideBrkSlope.
            If T.TOE_BERM_WIDTH > 0.0# And T.SPECIFY_TOE_ON_LEFT = True Then

                ' Do the Toe Geometry
                names = AddToeBermGeometry(LPTS, isBreakcoreBottomSide, T, xg, yg, HrSideBrkSlope)
                LPTS.Add(tempDPointFlatEnd)
                names.Add("SURFACE_PT_END_FLAT_BERM")
                LPTS.Add(tempDPointCrestSea)
                names.Add("SURFACE_PT_START_FLAT_BERM")
                LPTS.Add(HrRightMainSlopeLine)
                names.Add("SURFACE_PT_TOP_LEFT")
                LPTS.Add(HrMiddleMainStlopeLine)
                names.Add("SURFACE_PT_TOP_AT_WALL")
                LPTS.Add(HrTop)
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                LPTS.Add(HrTopSurface)
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then
                    LPTS.Add(isBreakwaterBottomSide)
                    names.Add("SURFACE_PT_RIGHT_LIMIT")
                End If
            Else
                ' Add points in order (from seaside soil to harborside soil)
                LPTS.Add(isBreakcoreBottomSide)
                names.Add("SURFACE_PT_LEFT_LIMIT")
                LPTS.Add(tempDPointFlatEnd)
                names.Add("SURFACE_PT_END_FLAT_BERM")
                LPTS.Add(tempDPointCrestSea)
                names.Add("SURFACE_PT_START_FLAT_BERM")
                LPTS.Add(HrRightMainSlopeLine)
                names.Add("SURFACE_PT_TOP_LEFT")
                LPTS.Add(HrMiddleMainStlopeLine)
                names.Add("SURFACE_PT_TOP_AT_WALL")
                LPTS.Add(HrTop)
                names.Add("SURFACE_PT_RIGHT_OF_WALL")
                LPTS.Add(HrTopSurface)
                names.Add("SURFACE_PT_TOP_RIGHT")
                If Not T.IsRevetment Then
                    LPTS.Add(isBreakwaterBottomSide)
                    names.Add("SURFACE_PT_RIGHT_LIMIT")
                End If

            End If


            ' ============================================================================
            ' TOE CORE EXTENSION - RIGHT SIDE (HARBOR SIDE TOE)
            '
            ' PURPOSE:
            ' Creates the toe berm geometry on the harbor side (right side) of the seawall.
            ' The toe consists of a core fill section and optionally a berm (stepped section).
            '
            ' COORDINATE SYSTEM:
            ' All coordinates are absolute chainage (X) and elevation (Y) in meters.
            ' Points are built from the harbor side surface point outward.
            ' ============================================================================

            ' Only process if toe core extension or toe berm is actually specified
            ' Revetments have no toe extension
            If (Not T.IsRevetment AndAlso (T.SPECIFY_CORE_EXTENSION_RIGHT Or T.SPECIFY_TOE_ON_RIGHT)) Then

                ' Index of the last surface point (the basic harbor side point)
                Dim ToeInsertIndex As Integer = LPTS.Count - 1

                ' Calculate slope factor for toe core: rise/run of harbor side main slope
                Dim RightMainHrSlope As Double = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H

                ' Reference point for the toe (at the harbor side surface point)
                Dim interDpoint As Dpoint = New Dpoint With {.X = isBreakwaterBottomSide.X, .Y = isBreakwaterBottomSide.Y}

                ' Call the main toe geometry method
                ' This method adds the toe points to LPTS and returns descriptive names for them
                Dim ToeNames As List(Of String) = AddToeBermExtensionGeometryRight(LPTS, interDpoint, T, xg, yg, RightMainHrSlope)

                ' If toe geometry was created successfully, replace the last simple surface point
                ' with the detailed toe geometry
                If ToeNames IsNot Nothing AndAlso ToeNames.Count > 0 Then
                    ' Remove the last surface point (the basic harbor side point)
                    LPTS.RemoveAt(ToeInsertIndex)
                    ' As in the single-slope form, removing only after the toe call keeps
                    ' ToeInsertIndex on SURFACE_PT_RIGHT_LIMIT in both lists.
                    names.RemoveAt(ToeInsertIndex)

                    ' Add the detailed toe geometry point names to output name list
                    names.AddRange(ToeNames)
                End If

            End If
            ' Step 4: Sort points by X (from left to right)
            If LPTS.Count > 2 Then
                SortDpointsByX(LPTS)
                PTS.Add(LPTS(0))
                PTS.Add(LPTS(LPTS.Count - 1))
            End If
            Return names
        End Function

        ' ******************************************************************************
        '* FUNCTION: AddToeBermGeometry
        '*
        '* PURPOSE:
        '* Creates toe rectangle geometry (core + berm) on the SEAWARD side of a breakwater.
        '* Toe consists of a core fill section and a berm (stepped section) to resist sliding.
        ' ******************************************************************************
        Private Function AddToeBermGeometry(ByRef PTS As List(Of Dpoint), ByRef seaSideBasePoint As Dpoint, ByRef T As EmbankmentTemplate, ByRef xg() As Double, ByRef yg() As Double, ByRef mainSlope As Double) As List(Of String)
            ' Step 1: Initialize list to collect geometry names
            Dim names As New List(Of String)()
            ' Step 2: Calculate horizontal distance to intersect slope line with top of core rectangle
            Dim seaSideCoreIntersectionDist As Double = T.TOE_CORE_HEIGHT / mainSlope

            ' Step 3: Build toe points list (sea to land order)
            Dim toePts As New List(Of Dpoint)()
            Dim toeTopElevation As Double = seaSideBasePoint.Y + T.TOE_CORE_HEIGHT + T.TOE_BERM_HEIGHT
            ' Worked example: base (10, -5), TOE_CORE_HEIGHT 1, TOE_BERM_HEIGHT 2 and mainSlope
            ' 0.5 give a top elevation of -2 and a run of 3 / 0.5 = 6. So toeTopSeaSide is (16,
            ' -2), on the main slope through the base point. With berm_tick 0.2, width 4, berm
            ' slope 1.5 and extension 3, the other corners sit at X 15.8, 11.8, 8.8 and 5.8. The
            ' last two are at elevation -3. A zero mainSlope makes the run infinite.
            Dim toeCoreIntersectionDist As Double = (T.TOE_CORE_HEIGHT + T.TOE_BERM_HEIGHT) / mainSlope
            Dim berm_tick As Double = T.TOE_BERM_HEIGHT / 10.0

            ' TOP SEASIDE -----------------
            Dim toeTopSeaSide As New Dpoint With {.X = seaSideBasePoint.X + toeCoreIntersectionDist, .Y = toeTopElevation}
            Dim toeBermTopLeft As New Dpoint With {.X = toeTopSeaSide.X - berm_tick, .Y = toeTopElevation}
            Dim toeBermTopRight As New Dpoint With {.X = toeBermTopLeft.X - T.TOE_BERM_WIDTH, .Y = toeTopElevation}
            ' Both bottom corners sit at toeTopElevation - TOE_CORE_HEIGHT, which is
            ' TOE_BERM_HEIGHT above seaSideBasePoint.Y. The berm face runs TOE_BERM_HEIGHT *
            ' TOE_BERM_SLOPE horizontally seaward of the berm top.
            Dim toeRightBottom As New Dpoint With {.X = toeBermTopRight.X - T.TOE_BERM_HEIGHT * T.TOE_BERM_SLOPE, .Y = toeTopElevation - T.TOE_CORE_HEIGHT}

            Dim toeLeftBottom As New Dpoint With {.X = toeRightBottom.X - T.TOE_CORE_EXTENSION, .Y = toeTopElevation - T.TOE_CORE_HEIGHT}
            Dim toeMainSlopeSurfIntersection As New Dpoint()  ' RESULT
            Dim chc1 As Integer
            Dim chc2 As Integer

            ' Step 4: Find where the core line meets the ground surface
            If Find_Line_SurfaceIntersectionFromPoint(toeLeftBottom.X, toeLeftBottom.Y, mainSlope, toeMainSlopeSurfIntersection.X, toeMainSlopeSurfIntersection.Y, xg, yg, False, chc1, chc2) Then
                ' Intersection found - include it in geometry
                toePts.Add(toeMainSlopeSurfIntersection)
                ' These six points are added in increasing X as long as TOE_CORE_EXTENSION,
                ' TOE_BERM_WIDTH, TOE_BERM_HEIGHT and TOE_BERM_SLOPE are not negative and the
                ' intersection lies left of toeLeftBottom. The closing sort then keeps this order,
                ' and the names below stay matched to their points. Names follow position, not
                ' variable: toeRightBottom is TOE_BERM_START, toeBermTopRight is TOE_BERM_TOP_LEFT
                ' and toeBermTopLeft is TOE_BERM_TOP_RIGHT.
                toePts.Add(toeLeftBottom)
                toePts.Add(toeRightBottom)
                toePts.Add(toeBermTopRight)
                toePts.Add(toeBermTopLeft)
                toePts.Add(toeTopSeaSide)
                ' Add descriptive names for each point
                names.Add("CORE_START_LEFT")  ' Bottom left corner at ground slope
                names.Add("CORE_TOP_LEFT")   ' Top left of core rectangle
                names.Add("TOE_BERM_START")  ' Bottom left of berm rectangle
                names.Add("TOE_BERM_TOP_LEFT")  ' Top left of berm rectangle
                names.Add("TOE_BERM_TOP_RIGHT") ' Top right of berm rectangle
                names.Add("SURFACE_PT")   ' Top at Deck point
            Else
                ' No intersection found - use simplified rectangle
                toePts.Add(toeLeftBottom)
                names.Add("CORE_TOP_LEFT")
                toePts.Add(toeRightBottom)
                names.Add("TOE_BERM_START")
                toePts.Add(toeBermTopRight)
                names.Add("TOE_BERM_TOP_LEFT")
                toePts.Add(toeBermTopLeft)
                names.Add("TOE_BERM_TOP_RIGHT")
                toePts.Add(toeTopSeaSide)
                names.Add("SURFACE_PT")

            End If


            ' Step 5: Sort toe points from sea to land and add to main list
            SortDpointsByX(toePts)
            ' The toe points are appended to whatever PTS already holds. Callers invoke this on a
            ' fresh LPTS, so the toe forms the seaward start of the profile.
            PTS.AddRange(toePts)

            Return names
        End Function

        ' ******************************************************************************
        '* FUNCTION: AddToeBermExtensionGeometryRight
        '*
        '* PURPOSE:
        '* Creates the toe berm and/or core extension geometry on the HARBOR side (right side)
        '* of a breakwater, starting from the harbor side base point.
        ' ******************************************************************************
        Private Function AddToeBermExtensionGeometryRight(ByRef PTS As List(Of Dpoint), ByRef harborSideBasePoint As Dpoint, ByRef T As EmbankmentTemplate, ByRef xg() As Double, ByRef yg() As Double, ByRef mainSlope As Double) As List(Of String)

            ' Step 1: Initialize list to collect geometry names
            Dim names As New List(Of String)()
            ' Step 2: Initialize toe geometry points
            Dim toePTS As New List(Of Dpoint)()

            ' Step 3: Create toe core and berm geometry only if specified
            If T.SPECIFY_TOE_ON_RIGHT = False And T.SPECIFY_CORE_EXTENSION_RIGHT = False Then

            ElseIf T.SPECIFY_CORE_EXTENSION_RIGHT = True And T.SPECIFY_TOE_ON_RIGHT = False Then


                ' This branch handles a core extension without a right toe. The core top sits
                ' TOE_CORE_HEIGHT_RIGHT above the harbor seabed point and TOE_CORE_EXTENSION_RIGHT
                ' landward of it. For example, base (60, -5) with height 1 and extension 3 gives
                ' (63, -4). The base point itself is not added here; the caller removes it.
                Dim harborSideCoreElevation As Double = harborSideBasePoint.Y + T.TOE_CORE_HEIGHT_RIGHT
                Dim D9core_bottom_right As New Dpoint With {.X = harborSideBasePoint.X + T.TOE_CORE_EXTENSION_RIGHT, .Y = harborSideCoreElevation}
                ' invisible point for the slope
                Dim D_CoreRightBottom As New Dpoint
                Dim chc1, chc2 As Integer
                ' The seabed end point is optional. Without an intersection the core stops at its
                ' top corner and only CORE_TOP_RIGHT is named, so CORE_END_RIGHT may be absent.
                If Find_Line_SurfaceIntersectionFromPoint(D9core_bottom_right.X, D9core_bottom_right.Y, -mainSlope, D_CoreRightBottom.X, D_CoreRightBottom.Y, xg, yg, True, chc1, chc2) Then
                    toePTS.Add(D9core_bottom_right)
                    toePTS.Add(D_CoreRightBottom)
                    names.Add("CORE_TOP_RIGHT")  ' Top right corner of core at harbor side
                    names.Add("CORE_END_RIGHT")   ' Bottom right corner of core rectangle
                Else
                    toePTS.Add(D9core_bottom_right)
                    names.Add("CORE_TOP_RIGHT")  ' Top right corner of core at harbor side
                End If
                SortDpointsByX(toePTS)
                PTS.AddRange(toePTS)
                Return names
            ElseIf T.SPECIFY_TOE_ON_RIGHT = True Then

                ' Calculate toe geometry coordinates
                Dim toeCoreElevation As Double = harborSideBasePoint.Y + T.TOE_CORE_HEIGHT + T.TOE_BERM_HEIGHT
                ' Worked example: base (60, -5), TOE_CORE_HEIGHT 1, TOE_BERM_HEIGHT 2 and
                ' |mainSlope| 0.5 give elevation -2 and a run of 6. The top left therefore sits on
                ' the harbor slope at (54, -2). berm_tick 0.2, width 4 and berm slope 1.5 then put
                ' the corners at X 54.2, 58.2 and 61.2, the last at elevation -3. Math.Abs keeps
                ' the top left seaward of the base point whatever the sign of mainSlope. This
                ' branch reads TOE_CORE_HEIGHT, not TOE_CORE_HEIGHT_RIGHT.
                Dim toeCoreIntersectionDist As Double = (T.TOE_CORE_HEIGHT + T.TOE_BERM_HEIGHT) / Math.Abs(mainSlope)
                Dim berm_tick As Double = T.TOE_BERM_HEIGHT / 10.0
                ' Build core and berm rectangle points
                Dim toeCoreTopLeft As New Dpoint With {.X = harborSideBasePoint.X - toeCoreIntersectionDist, .Y = toeCoreElevation}
                Dim toeCoreTopRight As New Dpoint With {.X = toeCoreTopLeft.X + berm_tick, .Y = toeCoreElevation}
                Dim toeBermTopRight As New Dpoint With {.X = toeCoreTopRight.X + T.TOE_BERM_WIDTH, .Y = toeCoreElevation}
                Dim toeRightBottom As New Dpoint With {.X = toeBermTopRight.X + T.TOE_BERM_HEIGHT * T.TOE_BERM_SLOPE, .Y = toeCoreElevation - T.TOE_CORE_HEIGHT}


                ' Add toe components to the list
                toePTS.Add(toeCoreTopLeft)
                names.Add("SURFACE_PT")  ' Top left corner of core at harbor side
                toePTS.Add(toeCoreTopRight)
                names.Add("TOE_BERMRIGHT_TOP_LEFT")  ' Start of the berm (step) on harbor side


                toePTS.Add(toeBermTopRight)
                names.Add("TOE_BERMRIGHT_TOP_RIGHT")  ' Top right corner of berm at harbor side
                toePTS.Add(toeRightBottom)
                names.Add("TOE_BERMRIGHT_END")  ' Bottom right corner of berm at harbor side

                ' The extension continues from the berm foot at the same elevation, e.g. 61.2 + 3
                ' = 64.2 at -3.
                If T.SPECIFY_CORE_EXTENSION_RIGHT = True Then
                    Dim D9core_bottom_right As New Dpoint With {.X = toeRightBottom.X + T.TOE_CORE_EXTENSION_RIGHT, .Y = toeCoreElevation - T.TOE_CORE_HEIGHT}

                    ' invisible point for the slope
                    Dim D_CoreRightBottom As New Dpoint
                    Dim chc1, chc2 As Integer
                    ' As in the extension-only branch, CORE_END_RIGHT exists only when the harbor
                    ' slope from the core corner meets the seabed.
                    If Find_Line_SurfaceIntersectionFromPoint(D9core_bottom_right.X, D9core_bottom_right.Y, -mainSlope, D_CoreRightBottom.X, D_CoreRightBottom.Y, xg, yg, True, chc1, chc2) Then
                        toePTS.Add(D9core_bottom_right)

                        names.Add("CORE_TOP_RIGHT")  ' Top right corner of core at harbor side
                        toePTS.Add(D_CoreRightBottom)
                        names.Add("CORE_END_RIGHT")   ' Bottom right corner of core rectangle
                    Else
                        toePTS.Add(D9core_bottom_right)
                        names.Add("CORE_TOP_RIGHT")  ' Top right corner of core at harbor side
                    End If
                End If
                ' The names above follow the assumed increasing-X order. This sort leaves them
                ' matched only while the corners were already in that order.
                SortDpointsByX(toePTS)
                PTS.AddRange(toePTS)
                Return names
            Else

            End If
            ' Reached only when neither right-side flag is set. No points are added and the list
            ' is empty. The callers shown call this only when a flag is set.
            Return names
        End Function

        ' ******************************************************************************
        '* SUB: SortDpointsByX
        '*
        '* PURPOSE:
        '* Sorts the points by increasing X coordinate (bubble sort).
        ' ******************************************************************************
        Private Sub SortDpointsByX(ByRef points As List(Of Dpoint))
            Dim n As Integer = points.Count
            Dim swapped As Boolean
            For i As Integer = 0 To n - 2
                swapped = False
                For j As Integer = 0 To n - i - 2
                    ' Strict greater-than leaves points with equal X in insertion order. Fallback
                    ' points placed on top of a crest point therefore keep their position relative
                    ' to it.
                    If points(j).X > points(j + 1).X Then
                        ' Swapped entries are replaced by new Dpoint objects that carry only X and
                        ' Y. Points that move are no longer the objects the caller created, while
                        ' points left in place still are.
                        Dim temp As New Dpoint With {.X = points(j).X, .Y = points(j).Y}
                        points(j) = New Dpoint With {.X = points(j + 1).X, .Y = points(j + 1).Y}
                        points(j + 1) = temp
                        swapped = True
                    End If
                Next
                ' The loop stops once a pass makes no swap, so an already ordered list costs a
                ' single pass.
                If Not swapped Then Exit For
            Next
        End Sub

#End Region

#Region "Generate Soil Types and Soil Zones"

        ' ******************************************************************************
        '* FUNCTION: GenerateBreakWaterToeSoilZone
        '*
        '* PURPOSE:
        '* Generates toe berm soil zone for all breakwater types.
        '* Creates a soil zone defined by four corner points of the toe berm.
        '*
        '* INPUTS:
        '* valPOS (ByRef List(Of String)): Descriptive position names for surface points
        '* surfacePTS (ByRef List(Of Dpoint)): Surface geometry points
        '* MyN (ByRef Integer): Current seawall number being processed
        '* embT (ByRef EmbankmentTemplate): Embankment template for soil parameters
        '* nST (ByRef Integer): Current soil type counter
        '* P3 (ByRef Project3D_Deep): Reference to the 3D project for soil creation
        '*
        '* RETURNS:
        '* SoilZone: Generated toe berm soil zone
        ' ******************************************************************************
        Private Function GenerateBreakWaterToeSoilZone(ByRef valPOS As List(Of String), ByRef surfacePTS As List(Of Dpoint), ByRef MyN As Integer, ByRef embT As EmbankmentTemplate, ByRef nST As Integer, ByRef P3 As Project3D_Deep) As SoilZone
            ' Names are found by first occurrence, and that index is used directly on surfacePTS,
            ' so valPOS and surfacePTS must be index-aligned. Only the sea-side toe names match
            ' here. Harbor-side toe points are named TOE_BERMRIGHT_*, so a right toe alone yields
            ' Nothing. valPOS must not be Nothing, which FindBreakwaterBasePoints returns for
            ' non-breakwater types.
            Dim pos1 As Integer = valPOS.IndexOf("TOE_BERM_START")
            If pos1 < 0 Then
                Return Nothing
            End If
            Dim S0 As New SoilZone
            Dim PTS As New List(Of Dpoint)
            S0.Name = "Toe berm"
            ' Each corner is copied into a new Dpoint so the zone path shares no objects with the
            ' surface list.
            PTS.Add(New Dpoint With {.X = surfacePTS(pos1).X, .Y = surfacePTS(pos1).Y})
            pos1 = valPOS.IndexOf("TOE_BERM_TOP_LEFT")
            If pos1 < 0 Then
                Return Nothing
            End If
            PTS.Add(New Dpoint With {.X = surfacePTS(pos1).X, .Y = surfacePTS(pos1).Y})
            pos1 = valPOS.IndexOf("TOE_BERM_TOP_RIGHT")
            If pos1 < 0 Then
                Return Nothing
            End If
            PTS.Add(New Dpoint With {.X = surfacePTS(pos1).X, .Y = surfacePTS(pos1).Y})
            ' The fourth corner is derived, not read from the surface. It lies TOE_BERM_HEIGHT *
            ' TOE_BERM_SLOPE to the right of TOE_BERM_TOP_RIGHT and TOE_BERM_HEIGHT below it. A
            ' top right at (15.8, -2) with height 2 and slope 1.5 gives (18.8, -4).
            PTS.Add(New Dpoint With
                         {.X = surfacePTS(pos1).X + embT.TOE_BERM_HEIGHT * embT.TOE_BERM_SLOPE,
                         .Y = surfacePTS(pos1).Y - embT.TOE_BERM_HEIGHT})
            Dim myST As Integer
            myST = CInt(BreakwaterGenerateSoilTypeIndex(P3, embT.SOIL_TAG_TOE_BERM))
            S0.SetFromDpointPath(PTS, MyN, nST, myST)
            Return S0
        End Function

#End Region

    End Class

End Module
