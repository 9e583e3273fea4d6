Imports Clipper2Lib

Partial Module MOD_DesignSection
    Partial Public Class DesignSection


        '========================================================================================================
        '=========================FOR BREAKWATERS========================================================
        '========================================================================================================

        Private Function BreakwaterZoneJoinTopBottomLines(ByRef dpTOP As List(Of MODgraphs.Dpoint), ByRef dpBOT As List(Of MODgraphs.Dpoint)) As List(Of MODgraphs.Dpoint)

            Dim MyList As New List(Of MODgraphs.Dpoint)
            MyList = MODgraphs.DpointListCopy(dpTOP)
            Dim i0 As Integer = MyList.Count - 1

            For i = dpBOT.Count - 1 To 0 Step -1

                MyList.Add(New MODgraphs.Dpoint With {.X = dpBOT(i).X, .Y = dpBOT(i).Y})
            Next
            ' The top line runs forward and the bottom line backward, giving one ring. Example:
            ' top (0,5),(10,5) with bottom (0,0),(10,0) gives (0,5),(10,5),(10,0),(0,0). A closing
            ' point equal to the first is removed first, then a duplicate where the top meets the
            ' bottom.
            If PointsMatch(MyList(0), MyList(MyList.Count - 1), 4) Then
                MyList.RemoveAt(MyList.Count - 1)
            End If
            ' When dpTOP is empty, i0 is -1 and the join check is skipped.
            If i0 >= 0 Then
                If (MyList.Count - 1 > i0) Then
                    If PointsMatch(MyList(i0), MyList(i0 + 1), 4) Then
                        MyList.RemoveAt(i0 + 1)
                    End If
                End If
            End If

            Return MyList
        End Function
        ''' <summary>
        ''' L2 is appended in its own order without removing duplicates at the join.
        ''' </summary>
        Public Function JointDpointPaths(ByRef L1 As List(Of MODgraphs.Dpoint), ByRef L2 As List(Of MODgraphs.Dpoint)) As List(Of MODgraphs.Dpoint)

            Dim VC As New List(Of MODgraphs.Dpoint)
            VC = MODgraphs.DpointListCopy(L1)
            For i = 0 To L2.Count - 1
                VC.Add(New MODgraphs.Dpoint With {.X = L2(i).X, .Y = L2(i).Y})
            Next
            Return VC

        End Function


        ''' <summary>
        ''' Lookup order is the tag first, then any existing soil from index 1 up whose parameters
        ''' equal the default toe-berm soil. Only if neither is found is a new soil added with a
        ''' fresh tag. Index 0 is never matched by the parameter search.
        ''' </summary>
        Private Function BreakwaterGenerateSoilTypeIndex(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef SOIL_TAG As String)

            Dim myIndex As Integer = MODsoils.Soil.ReturnSoilIndexFromTag(P3.Soils, SOIL_TAG)
            If myIndex < 0 Then
                Dim NewSoil As New MODsoils.Soil(False)
                NewSoil.SetDefaultToeBermBreakWaterSoil(P3.GeneralInfo)
                For i = 1 To P3.Soils.Count - 1
                    If P3.Soils(i).MatchesSoil(NewSoil, False) Then
                        myIndex = i
                        Exit For
                    End If
                Next
                If myIndex < 0 Then
                    NewSoil.TAG = MODsoils.Soil.GetNextTag()
                    P3.Soils.Add(NewSoil)
                    myIndex = P3.Soils.Count - 1
                End If
            End If
            Return myIndex

        End Function

        ''' <summary>
        ''' Same lookup as the toe-berm soil, but the candidate is built from ArmorType.
        ''' </summary>
        Private Function BreakwaterGenerateArmorTypeIndex(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef SOIL_TAG As String, ByRef ArmorType As Integer)

            Dim myIndex As Integer = MODsoils.Soil.ReturnSoilIndexFromTag(P3.Soils, SOIL_TAG)
            If myIndex < 0 Then
                Dim NewSoil As New MODsoils.Soil(False)
                NewSoil.SetArmorSoilParameters(P3.GeneralInfo, ArmorType)
                For i = 1 To P3.Soils.Count - 1
                    If P3.Soils(i).MatchesSoil(NewSoil, False) Then
                        myIndex = i
                        Exit For
                    End If
                Next
                If myIndex < 0 Then
                    NewSoil.TAG = MODsoils.Soil.GetNextTag()
                    P3.Soils.Add(NewSoil)
                    myIndex = P3.Soils.Count - 1
                End If
            End If
            Return myIndex
        End Function

        ''' <summary>
        ''' Sets the same solver settings on every stage of every wall.
        ''' </summary>
        Private Function BreakWaterDS_SetFEMmethods()

            MeshDiscritization = 4
            AlgorithmicMethod = 2
            For iW = 0 To GetNumberOfWalls()
                For i = 0 To GetNumberOfStages()
                    With Staging(iW).S(i)
                        .FE_ConvergeTolerance = 0.03
                        .FE_InitialSubStepIncrement = 0.01
                        .substepMethod = 1
                    End With
                Next
            Next

        End Function

        ''' <summary>
        ''' Creates backfill zones between two stages using Clipper2 polygon boolean operations
        ''' Uses the main GU (ground surface/bottleneck) polylines from ST0 and STF for more
        ''' robust geometry generation. STF may have a zig-zag pattern but these main lines
        ''' are similar enough to work as a substitute.
        ''' </summary>
        ''' <param name="ST0">Initial stage (for retained wall exemption)</param>
        ''' <param name="STF">Final stage (defines the bottom excavation surface)</param>
        ''' <param name="MyN">Stage number for reference</param>
        ''' <param name="nST">Number of stage</param>
        ''' <param name="fillMaterial">Soil index for backfill</param>
        ''' <param name="ExistingSoilZones">Existing soil zones to exclude (walls, etc.)</param>
        ''' <param name="WallIsActive">Whether wall/sheet pile excavation is active</param>
        ''' <param name="MyI">Project info</param>
        ''' <param name="MainStartName">Base name for the backfill zones</param>
        ''' <param name="BaseWallElevation">Bottom of the wall</param>
        ''' <param name="minGapThickness">Minimum polygon height to keep (removes slivers)</param>
        ''' <returns>List of created soil zones filling backfill gaps</returns>
        Public Function CreateBackfillZones(ByVal ST0 As MOD_StageClass.Stage,
                                           ByVal STF As MOD_StageClass.Stage,
                                           ByRef MyN As Integer,
                                           ByRef nST As Integer,
                                           ByVal fillMaterial As Integer,
                                           ByVal ExistingSoilZones As List(Of MOD_SoilZone.SoilZone),
                                           ByVal WallIsActive As Boolean,
                                           ByRef MyI As MODprojectInfo.ProjectInformation,
                                           Optional ByRef MainStartName As String = "Backfill",
                                           Optional ByVal BaseWallElevation As Double = 0.0,
                                           Optional ByVal minGapThickness As Double = 0.1) As List(Of MOD_SoilZone.SoilZone)

            Dim createdZones As New List(Of MOD_SoilZone.SoilZone)

            ' ================================================================================
            ' STEP 1: Create Clipper2 polygon for the main surface (from ST0 and STF)
            ' Uses the main GU polylines which may be on left OR right side
            ' ================================================================================

            Dim groundLevel As Double = ProjectInfo.Bottom
            ' Clipper2 rounds PathsD results to clipPrecision decimal places, here 3. Coordinates
            ' in the created zones carry at most three decimals.
            Dim clipFillRule As FillRule = FillRule.NonZero
            Dim clipPrecision As Integer = 3
            ' groundLevel holds ProjectInfo.Bottom, the elevation both surface outlines close down
            ' to.
            Dim surfacePoly As PathsD = CreateSurfacePolygon(STF, groundLevel)

            If surfacePoly Is Nothing OrElse surfacePoly.Count = 0 Then
                Return createdZones
            End If

            ' ================================================================================
            ' STEP 1.5: Subtract the RETAINED area (ST0 excavation + extensions)
            ' This prevents backfill zones from overlapping with retained soil
            ' ================================================================================

            Dim retainedPoly As PathsD = CreateSurfacePolygonWithExtensions(ST0, groundLevel, 10.0)

            ' No fill zones are made if the initial stage gives fewer than three distinct points.
            If retainedPoly Is Nothing OrElse retainedPoly.Count = 0 Then
                Return createdZones
            End If

            ' This leaves the area under the final-stage surface that is not under the
            ' initial-stage surface, which is the fill placed between the two stages. The initial
            ' outline is widened by 10 on each side, so the final outline's side edges fall inside
            ' it and leave no strips at the ends.
            Dim backfillPoly As PathsD = Clipper.Difference(surfacePoly, retainedPoly, clipFillRule, clipPrecision)

            ' ================================================================================
            ' STEP 2: Subtract the wall polygon if it exists
            ' ================================================================================

            If WallIsActive AndAlso Me.Staging(0).MyWall.UseRT_Wall Then
                Dim wallPoly As PathD = CreateWallPolygon(Me.Staging(0).RT_Wal.x, Me.Staging(0).RT_Wal.y)
                If wallPoly IsNot Nothing AndAlso wallPoly.Count > 0 Then
                    Dim wallPolyList As New PathsD(0)
                    wallPolyList.Add(wallPoly)
                    backfillPoly = Clipper.Difference(backfillPoly, wallPolyList, clipFillRule, clipPrecision)
                End If
            End If

            ' ================================================================================
            ' STEP 3: Subtract all existing soil zones from the backfill polygon
            ' ================================================================================

            For Each existingZone As MOD_SoilZone.SoilZone In ExistingSoilZones
                ' Zones with two or fewer points are not subtracted.
                existingZone.SetMinMaxXY()
                If existingZone.PT IsNot Nothing AndAlso existingZone.PT.Count > 2 Then
                    ' Convert existing zone to Clipper2 polygon
                    Dim zonePoly As PathD = ConvertDpointListToPathD(existingZone.PT)
                    If zonePoly IsNot Nothing AndAlso zonePoly.Count > 0 Then
                        Dim zonePolyList As New PathsD(0)
                        zonePolyList.Add(zonePoly)
                        ' Subtract this soil zone from the backfill polygon
                        backfillPoly = Clipper.Difference(backfillPoly, zonePolyList, clipFillRule, clipPrecision)
                    End If
                End If
            Next

            ' ================================================================================
            ' STEP 4: Dig out trench behind wall up to retaining wall
            ' If wall is active, subtract a rectangular box from surface level to wall tip
            ' spanning the excavation width (X0 to extension point at ground level)
            ' ================================================================================

            If WallIsActive AndAlso Me.Staging(0).MyWall.UseRT_Wall Then
                Dim originalExcavationX As Double = Me.Staging(0).S(MyN).GetSurfaceELleftX()
                Dim extendedExcavationX As Double = Me.Staging(0).S(MyN).SurfaceR(0).X
                Dim surfaceY As Double = ProjectInfo.Top
                ' The box spans from ProjectInfo.Top down to the lower of the two surface
                ' elevations of wall 0 at stage MyN.
                Dim wallTipY As Double = Math.Min(Me.Staging(0).S(MyN).GetSurfaceELleft(), Me.Staging(0).S(MyN).GetSurfaceELright())

                ' Ensure correct ordering: xLeft should be < xRight
                Dim xLeft As Double
                Dim xRight As Double
                If originalExcavationX <= extendedExcavationX Then
                    xLeft = originalExcavationX
                    xRight = extendedExcavationX
                Else
                    xLeft = extendedExcavationX
                    xRight = originalExcavationX
                End If

                ' Add small tolerance to ensure clean subtraction
                xLeft -= 0.000001
                xRight += 0.000001

                ' Create rectangular box from surfaceY to wallTipY
                If xRight > xLeft AndAlso surfaceY > wallTipY Then
                    Dim trenchPath As New PathD(0)
                    trenchPath.Add(New PointD(xLeft, wallTipY))     ' Bottom left (at wall tip)
                    trenchPath.Add(New PointD(xRight, wallTipY))    ' Bottom right (at wall tip)
                    trenchPath.Add(New PointD(xRight, surfaceY))    ' Top right (at surface)
                    trenchPath.Add(New PointD(xLeft, surfaceY))     ' Top left (at surface)

                    ' Ensure clockwise winding
                    If Clipper.Area(trenchPath) > 0 Then
                        trenchPath = Clipper.ReversePath(trenchPath)
                    End If

                    Dim trenchPolyList As New PathsD(0)
                    trenchPolyList.Add(trenchPath)

                    ' Subtract the trench from the backfill polygon
                    backfillPoly = Clipper.Difference(backfillPoly, trenchPolyList, clipFillRule, clipPrecision)
                End If
            End If

            ' ================================================================================
            ' STEP 5: Extract polygons from result and create soil zones
            ' Filter by minimum height and area to remove tiny slivers
            ' ================================================================================

            SetGroundSurfaceArray(0, Nothing, Nothing, True)

            For i = 0 To backfillPoly.Count - 1
                ' Check height
                Dim polyHeight As Double = GetPolygonHeight(backfillPoly(i))

                ' Both the height and the area limit must be met. A piece 0.1 high but only 0.5
                ' wide (area 0.05) is still dropped.
                If polyHeight < minGapThickness Then
                    Continue For
                End If

                ' Check area (remove thin slivers by checking absolute area)
                Dim polyArea As Double = Math.Abs(Clipper.Area(backfillPoly(i)))
                If polyArea < 0.1 Then  ' Remove polygons smaller than 0.1 units²
                    Continue For
                End If

                ' Convert Clipper2 polygon back to Dpoint list
                Dim polyPoints As List(Of MODgraphs.Dpoint) = ConvertPathDToDpointList(backfillPoly(i))

                ' Check if centroid is within any existing soil zone (overlap detection)
                Dim centX, centY As Double
                ' A piece is dropped when its centroid lies inside an existing zone, even if it
                ' passed the height and area filters. Existing zones with fewer than three points
                ' were not subtracted above but still take part in this check.
                Mod_Math.PolygonCentroid(polyPoints, centX, centY)
                Dim isOverlapping As Boolean = False
                For Each zone As MOD_SoilZone.SoilZone In ExistingSoilZones
                    If zone IsNot Nothing AndAlso zone.PointIsWithin(centX, centY) Then
                        isOverlapping = True
                        Exit For
                    End If
                Next

                If Not isOverlapping Then
                    Dim newZone As New MOD_SoilZone.SoilZone()
                    ' The suffix is the index in the Clipper result, not a running count. Skipped
                    ' pieces leave gaps, for example Backfill_1 then Backfill_3.
                    newZone.Name = MainStartName & "_" & CStr(i + 1)
                    newZone.SetFromDpointPath(polyPoints, MyN, nST, fillMaterial)
                    newZone.UseCustomFEmesh = True
                    newZone.MeshDensity = If(MyI.UnitSystem = 1, 6.0, 1.8)
                    Dim maxHeight = GetMaxHeight(polyPoints)
                    ' The density is capped so at least three elements fit across the piece
                    ' height, with a floor of 0.1. Example: a height of 3.0 with density 1.8 gives
                    ' 3.0 < 5.4, so the density becomes 1.0.
                    If maxHeight < 3.0 * newZone.MeshDensity Then
                        newZone.MeshDensity = Math.Max(maxHeight / 3.0, 0.1)
                    End If

                    ' A zone with fewer than three points after SetFromDpointPath is not returned.
                    If newZone.PT.Count > 2 Then
                        createdZones.Add(newZone)
                    End If
                End If
            Next


            Return createdZones
        End Function


        ''' <summary>
        ''' Creates a Clipper2 polygon from stage surface data (SURFACE_LEFT and SURFACE_RIGHT arrays)
        ''' </summary>
        Private Function CreateSurfacePolygon(ByVal stage As MOD_StageClass.Stage, ByVal modelBottom As Double) As PathsD
            ' Create a single polygon from the stage surface arrays
            ' Polygon must be closed and contain at least 3 points

            Dim polyPath As New PathD(0)

            ' Get X bounds for the polygon
            Dim leftX As Double = stage.SurfaceL(0).X
            ' SurfaceL and SurfaceR must each hold at least one point. The outline runs along
            ' SurfaceL, then SurfaceR, then down to modelBottom at the right X and back at the
            ' left X. The closing edge is implied.
            Dim rightX As Double = stage.SurfaceR(stage.SurfaceR.GetUpperBound(0)).X

            ' Add all left surface points
            For Each pt In stage.SurfaceL
                AddPointIfNotDuplicate(polyPath, pt.X, pt.Y)
            Next

            ' Add all right surface points
            For i = 0 To stage.SurfaceR.GetUpperBound(0)
                AddPointIfNotDuplicate(polyPath, stage.SurfaceR(i).X, stage.SurfaceR(i).Y)
            Next

            ' Add bottom-right corner
            AddPointIfNotDuplicate(polyPath, rightX, modelBottom)

            ' Add bottom-left corner
            AddPointIfNotDuplicate(polyPath, leftX, modelBottom)

            ' Create PathsD with the closed polygon
            Dim result As New PathsD(0)

            ' Only add if polygon has at least 3 unique points
            If polyPath.Count >= 3 Then
                ' Fewer than three distinct points give an empty PathsD, which the caller treats
                ' as nothing to fill.
                result.Add(polyPath)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Creates a Clipper2 polygon from stage surface data (SURFACE_LEFT and SURFACE_RIGHT arrays)
        ''' extended horizontally by dx on both sides
        ''' </summary>
        Private Function CreateSurfacePolygonWithExtensions(ByVal stage As MOD_StageClass.Stage, ByVal modelBottom As Double, ByRef dx As Double) As PathsD
            ' Create a single polygon from the stage surface arrays
            ' Polygon must be closed and contain at least 3 points

            Dim polyPath As New PathD(0)

            ' Get X bounds for the polygon
            Dim leftX As Double = stage.SurfaceL(0).X
            ' The outline starts and ends dx outside the outermost surface points, at the same
            ' elevation as those points, before dropping to modelBottom.
            Dim rightX As Double = stage.SurfaceR(stage.SurfaceR.GetUpperBound(0)).X

            ' Add top-left corner first (extension at the surface level)
            AddPointIfNotDuplicate(polyPath, leftX - dx, stage.SurfaceL(0).Y)

            ' Add all left surface points
            For Each pt In stage.SurfaceL
                AddPointIfNotDuplicate(polyPath, pt.X, pt.Y)
            Next

            ' Add all right surface points
            For i = 0 To stage.SurfaceR.GetUpperBound(0)
                AddPointIfNotDuplicate(polyPath, stage.SurfaceR(i).X, stage.SurfaceR(i).Y)
            Next

            ' Add top-right corner (extension at the surface level)
            AddPointIfNotDuplicate(polyPath, rightX + dx, stage.SurfaceR(stage.SurfaceR.GetUpperBound(0)).Y)

            ' Add bottom-right corner
            AddPointIfNotDuplicate(polyPath, rightX + dx, modelBottom)

            ' Add bottom-left corner
            AddPointIfNotDuplicate(polyPath, leftX - dx, modelBottom)

            ' Create PathsD with the closed polygon
            Dim result As New PathsD(0)

            ' Only add if polygon has at least 3 unique points
            If polyPath.Count >= 3 Then
                result.Add(polyPath)
            End If

            Return result
        End Function


        ''' <summary>
        ''' Creates a Clipper2 polygon from wall point arrays
        ''' </summary>
        Private Function CreateWallPolygon(ByVal xArray() As Double, ByVal yArray() As Double) As PathD

            If xArray Is Nothing OrElse yArray Is Nothing Then Return Nothing
            ' Arrays of unequal length or fewer than three points give Nothing, which the caller
            ' skips.
            If xArray.Length <> yArray.Length OrElse xArray.Length < 3 Then Return Nothing

            Dim topPath As New PathD(0)
            For i = 0 To xArray.GetUpperBound(0)
                AddPointIfNotDuplicate(topPath, xArray(i), yArray(i))
            Next
            Return topPath
        End Function

        ''' <summary>
        ''' Adds a point to a Clipper2 path only if it's not a duplicate of the previous point
        ''' </summary>
        Private Sub AddPointIfNotDuplicate(ByRef path As PathD, ByVal x As Double, ByVal y As Double)
            ' Only the previous point is compared, within 0.0001 on each axis. A last point equal
            ' to the first is kept.
            Dim tolerance As Double = 0.0001
            Dim newPt As New PointD(x, y)

            If path.Count = 0 Then
                path.Add(newPt)
                Return
            End If

            Dim lastPt As PointD = path(path.Count - 1)

            If Math.Abs(newPt.x - lastPt.x) > tolerance OrElse Math.Abs(newPt.y - lastPt.y) > tolerance Then
                path.Add(newPt)
            End If
        End Sub

        ''' <summary>
        ''' Converts a list of Dpoint to a Clipper2 PathD
        ''' </summary>
        Private Function ConvertDpointListToPathD(ByVal points As List(Of MODgraphs.Dpoint)) As PathD
            Dim path As New PathD(0)
            For Each pt In points
                AddPointIfNotDuplicate(path, pt.X, pt.Y)
            Next
            Return path
        End Function

        ''' <summary>
        ''' Converts a Clipper2 PathD back to a list of Dpoint
        ''' </summary>
        Private Function ConvertPathDToDpointList(ByVal path As PathD) As List(Of MODgraphs.Dpoint)
            Dim result As New List(Of MODgraphs.Dpoint)
            For Each pt In path
                result.Add(New MODgraphs.Dpoint With {.X = pt.x, .Y = pt.y})
            Next
            Return result
        End Function

        ''' <summary>
        ''' Gets the height (Y range) of a Clipper2 polygon
        ''' </summary>
        Private Function GetPolygonHeight(ByVal poly As PathD) As Double
            ' An empty or Nothing path has height 0, so it is always below minGapThickness.
            If poly Is Nothing OrElse poly.Count = 0 Then Return 0.0

            Dim minY As Double = poly(0).y
            Dim maxY As Double = poly(0).y

            For Each pt In poly
                If pt.y < minY Then minY = pt.y
                If pt.y > maxY Then maxY = pt.y
            Next

            Return maxY - minY
        End Function
        Private Function GetMaxHeight(ByVal points As List(Of MODgraphs.Dpoint)) As Double

            ' Expects a non-empty list.
            Dim minY As Double = points(0).Y
            Dim maxY As Double = points(0).Y

            For Each pt In points
                If pt.Y < minY Then minY = pt.Y
                If pt.Y > maxY Then maxY = pt.Y
            Next
            Return maxY - minY

        End Function

        ''' <summary>
        ''' Cleans up stage surface geometry for all soil zones.
        ''' Soil zone boundary points that lie on the ground surface are inserted into the stage surfaces.
        ''' This is done by checking if a zone point's Y value matches the interpolated surface
        ''' elevation at that X location.
        ''' </summary>
        ''' <param name="MyN">The stage index</param>
        ''' <param name="P3">The project</param>
        ''' <param name="iROUND">Rounding precision</param>
        ''' <remarks>
        ''' For each soil zone, for each point in the zone, for each wall:
        ''' Gets the ground surface elevation at that X location using Y_SurfaceGeneral.
        ''' If the surface elevation matches the point's Y elevation (within rounding tolerance),
        ''' then inserts that point into the stage.
        ''' </remarks>
        Public Sub CleanStageGeometryForSoilZones(ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef iROUND As Integer)

            If Me.SoilZones Is Nothing Then Return

            ' Process each soil zone
            For Each S In Me.SoilZones
                ' Every zone goes through the first pass before any zone goes through the second.
                ' The second pass therefore reads the stage surfaces after all zone points have
                ' been offered to them.
                CleanStageGeometryForSoilZone(S, MyN, P3, iROUND)
            Next

            ' After cleaning all soil zones, insert surface points between starts and end in all soil zones
            For Each S In Me.SoilZones
                SoilZoneInsertSurfacePointBetweenStartsEnd(S, MyN, P3, iROUND)
            Next
        End Sub
        ''' <summary>
        ''' A zone point counts as on the surface when both elevations agree after rounding to
        ''' iROUND digits. With iROUND = 2, 4.996 and 5.004 both give 5.00 and match, while 4.994
        ''' gives 4.99 and does not. Math.Round rounds midpoints to even by default. A matching
        ''' point is offered to stage MyN of every wall.
        ''' </summary>
        Public Sub CleanStageGeometryForSoilZone(ByRef s As MOD_SoilZone.SoilZone, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef iROUND As Integer)

            If s.PT Is Nothing OrElse s.PT.Count = 0 Then Return

            ' For each point in the soil zone boundary
            For i As Integer = 0 To s.PT.Count - 1

                ' Get the ground surface elevation at this point's X location
                Dim ySURFACE As Double = Y_SurfaceGeneral(MyN, s.PT(i).X, Me, P3)

                ' If the surface elevation matches the zone point elevation (within tolerance)
                ' This means this point is on the ground surface line
                If Math.Round(ySURFACE, iROUND) = Math.Round(s.PT(i).Y, iROUND) Then

                    ' For each wall, insert this point as a surface point
                    For iW = 0 To Me.GetNumberOfWalls()
                        Dim ST As MOD_StageClass.Stage = Me.Staging(iW).S(MyN)

                        ' InsertPointIfUnique checks if point is already present
                        ST.InsertPointIfUnique(s.PT(i))
                    Next
                End If

            Next

        End Sub

        ''' <summary>
        ''' Appends surface points between the last and first points of a soil zone.
        ''' Useful when a soil zone starts on the left and ends on the right, with surface
        ''' points located between them. The function finds surface points between the start
        ''' and end X coordinates and appends them in order to create a continuous boundary.
        ''' If start/end elevations don't match the surface elevation, the zone is not modified.
        ''' If the end point is to the left of the start point, searches for surface points in reverse order.
        ''' </summary>
        ''' <param name="s">The soil zone to process</param>
        ''' <param name="MyN">The stage index</param>
        ''' <param name="P3">The project</param>
        ''' <param name="iROUND">Rounding precision for point comparison</param>
        ''' <remarks>
        ''' Example scenario: Soil zone points go from left-side (x=10, y=5) to right-side (x=20, y=8)
        ''' with surface points at x values between 10 and 20. This function appends all surface points
        ''' (in order) after the end point to close the polygon along the surface.
        ''' 
        ''' Example 2: Soil zone starts at right (x=20) and ends at left (x=10). Surface points are
        ''' processed in reverse order to append them in the correct sequence.
        ''' </remarks>
        Public Sub SoilZoneInsertSurfacePointBetweenStartsEnd(ByRef s As MOD_SoilZone.SoilZone, ByRef MyN As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef iROUND As Integer)

            If s.PT Is Nothing OrElse s.PT.Count = 0 Then Return
            Dim lastIndex As Integer = s.PT.Count - 1
            ' Zones with fewer than four points are never extended.
            If lastIndex <= 2 Then Return

            ' Get the expected surface elevations at the first and last points
            Dim startY As Double = Y_SurfaceGeneral(MyN, s.PT(0).X, Me, P3)
            ' Points are appended only when the first and last points differ and both lie on the
            ' stage MyN surface at iROUND digits. Otherwise the zone is left unchanged.
            Dim endY As Double = Y_SurfaceGeneral(MyN, s.PT(lastIndex).X, Me, P3)

            ' Check that start and end elevations match the surface elevations (within tolerance)
            If PointsMatch(s.PT(0), s.PT(lastIndex), iROUND) = False AndAlso (Math.Round(startY, iROUND) = Math.Round(s.PT(0).Y, iROUND) And Math.Round(endY, iROUND) = Math.Round(s.PT(lastIndex).Y, iROUND)) Then

                ' Determine direction: left-to-right or right-to-left
                If s.PT(lastIndex).X > s.PT(0).X Then
                    ' Standard direction: left to right
                    ' For each wall, find surface points in X range and append after the end

                    For iW = 0 To Me.GetNumberOfWalls()
                        Dim ST As MOD_StageClass.Stage = Me.Staging(iW).S(MyN)

                        ' Check right surface for points in X range
                        For jST = ST.SurfaceR.GetUpperBound(0) To 0 Step -1
                            ' lastIndex moves to each appended point, so the X window shrinks as
                            ' points are added. Every later surface point, on this wall or the
                            ' next, must lie strictly between the first point and the most
                            ' recently appended one. Example: first (10,5), last (20,8), with
                            ' SurfaceR met as x=18, 15, 12. All three are appended in that order,
                            ' and the zone closes back to x=10 along the surface. If x=19 turned
                            ' up after 18, it would be skipped.
                            If ST.SurfaceR(jST).X < s.PT(lastIndex).X And ST.SurfaceR(jST).X > s.PT(0).X Then
                                ' Only add if not already present
                                If Not PointsMatch(ST.SurfaceR(jST), s.PT(lastIndex), iROUND) Then
                                    s.PT.Add(New MODgraphs.Dpoint With {.X = ST.SurfaceR(jST).X, .Y = ST.SurfaceR(jST).Y})
                                    lastIndex = s.PT.Count - 1 ' Update lastIndex after addition
                                End If
                            End If
                        Next

                        ' Check left surface for points in X range
                        For jST = ST.SurfaceL.GetUpperBound(0) To 0 Step -1
                            If ST.SurfaceL(jST).X < s.PT(lastIndex).X And ST.SurfaceL(jST).X > s.PT(0).X Then
                                ' Only add if not already present
                                If Not PointsMatch(ST.SurfaceL(jST), s.PT(lastIndex), iROUND) Then
                                    s.PT.Add(New MODgraphs.Dpoint With {.X = ST.SurfaceL(jST).X, .Y = ST.SurfaceL(jST).Y})
                                    lastIndex = s.PT.Count - 1 ' Update lastIndex after addition
                                End If
                            End If
                        Next
                    Next


                Else
                    ' Reverse direction: right to left
                    ' For each wall, iterate in forward order and append if in X range

                    For iW = 0 To Me.GetNumberOfWalls()
                        Dim ST As MOD_StageClass.Stage = Me.Staging(iW).S(MyN)

                        ' Check left surface for points in reverse X range
                        For jST = 0 To ST.SurfaceL.GetUpperBound(0)

                            If ST.SurfaceL(jST).X < s.PT(0).X And ST.SurfaceL(jST).X > s.PT(lastIndex).X Then
                                If Not PointsMatch(ST.SurfaceL(jST), s.PT(lastIndex), iROUND) Then
                                    s.PT.Add(New MODgraphs.Dpoint With {.X = ST.SurfaceL(jST).X, .Y = ST.SurfaceL(jST).Y})
                                    lastIndex = s.PT.Count - 1 ' Update lastIndex after addition
                                End If

                            End If
                        Next

                        ' Check right surface for points in reverse X range
                        For jST = 0 To ST.SurfaceR.GetUpperBound(0)
                            ' In this direction the appended X values must rise strictly. Each
                            ' addition raises the lower bound to the new last point, so a surface
                            ' point left of one already appended is skipped.
                            If ST.SurfaceR(jST).X < s.PT(0).X And ST.SurfaceR(jST).X > s.PT(lastIndex).X Then
                                If Not PointsMatch(ST.SurfaceR(jST), s.PT(lastIndex), iROUND) Then
                                    s.PT.Add(New MODgraphs.Dpoint With {.X = ST.SurfaceR(jST).X, .Y = ST.SurfaceR(jST).Y})
                                    lastIndex = s.PT.Count - 1 ' Update lastIndex after addition
                                End If

                            End If
                        Next
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' The order matters here. The wall values are rounded before the wall path is rebuilt from
        ''' them, the helical plates are regenerated after the rebuild, and the stages are rechecked
        ''' last so they see every rounded coordinate.
        ''' </summary>
        Public Sub RoundCoordinates(ByRef iR As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ProjectInfo.Left = System.Math.Round(ProjectInfo.Left, iR)
            ProjectInfo.Right = System.Math.Round(ProjectInfo.Right, iR)

            For Each STH In Staging
                STH.MyWall.Top = System.Math.Round(STH.MyWall.Top, iR)
                STH.MyWall.X = System.Math.Round(STH.MyWall.X, iR)
                For Each ST In STH.S
                    ST.RoundCoordinates(iR)
                Next

                If STH.MyWall.UseRT_Wall Then
                    ' The wall path is rebuilt from the rounded wall top and X rather than rounded
                    ' point by point.
                    Call MOD_RT_WALL.Set_RT_WallPath(STH.RT_Wal, STH.MyWall, ProjectInfo, P3)

                    For Each PL In STH.RT_Wal.Piles
                        If PL.MyPile.IsHelical Then
                            PL.MyPile.MyPile.GeneratePlatePositions(True, P3.HelicalAnchors)
                        End If
                    Next
                End If
            Next

            If Me.LayerLines IsNot Nothing Then
                For Each BL In Me.LayerLines
                    Mod_Math.RoundCoordinatesDpoint(BL.PT, iR)
                Next
            End If
            For Each ZN In Me.SoilZones
                Mod_Math.RoundCoordinatesDpoint(ZN.PT, iR)
            Next

            For iW = 0 To Me.GetNumberOfWalls()
                Recheck_StagesAndItems(Me, iW, Project3D)
            Next
        End Sub

        ''' <summary>
        ''' Any mode of 0 or below falls through and returns False, the Boolean default.
        ''' </summary>
        Public Function LimitSPTClaggingCheckElevation() As Boolean
            If Me.SPTC_LaggingMode > 0 Then Return True
        End Function
        ''' <summary>
        ''' Mode 2 lowers the check by SPTC_LaggingCheckDepthIncrease below the excavation level.
        ''' With an excavation level of 10 and an increase of 1.5, it returns 8.5. Mode 0 and
        ''' unknown modes use WallBottomActive.
        ''' </summary>
        Public Function LimitSPTClaggingCheckReturnElevation(ByRef ST As MOD_StageClass.Stage) As Double
            Select Case Me.SPTC_LaggingMode
                Case 0
                    Return ST.WallBottomActive
                Case 1
                    Return ST.GetExcavationLevel()
                Case 2
                    Return ST.GetExcavationLevel() - SPTC_LaggingCheckDepthIncrease
                Case Else
                    Return ST.WallBottomActive
            End Select
        End Function

        ''' <summary>
        ''' Mode 1 uses the extreme factor when stage MyN of wall 0 uses EQ or has a
        ''' SlopeCharacterize of 4 or 5, and the standard factor otherwise. Every other mode returns
        ''' FSinit unchanged.
        ''' </summary>
        Public Function SPTCarchingStructuralFS(ByRef FSinit As Double, ByRef MyN As Double) As Double

            Select Case Me.SPTC_FS_MODE
                Case 0
                    Return FSinit
                Case 1
                    If Me.Staging(0).S(MyN).EQ_Use Then
                        Return Me.SPTC_FS_EXTREME
                    Else
                        Select Case Me.Staging(0).S(MyN).SlopeCharacterize
                            Case 4, 5
                                Return Me.SPTC_FS_EXTREME
                            Case Else
                                Return Me.SPTC_FS_STANDARD
                        End Select
                    End If
                Case Else
                    Return FSinit
            End Select

        End Function

    End Class

End Module
