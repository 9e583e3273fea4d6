' Builds a two-dimensional design section from a plan-view cut line through a 3D project, adding a
' wall and embankment fill wherever the cut crosses an embankment line. The main shared function
' collects every embankment crossing along the line and anchors the section at the crossing
' nearest the line's midpoint. It clones the project's first design section, strips its walls,
' loads and extra stages, and then rebuilds the ground surfaces, stages, a fill soil layer, water
' lines, stone columns and geotextiles for each stage where an embankment template applies.
' FindEmbankmentBasePoints supplies the two toe points of each embankment cross-section. The
' caller then inserts the two crest points, giving a four-point profile that later steps index as
' left toe, left crest, right crest, right toe.
Imports Clipper2Lib

Imports HelixPile.Mod_Math

Partial Module MOD_DesignSection

    Partial Public Class DesignSection





        ''' <summary>
        ''' NL1 and NL2 are the plan end points of the cut. Section X is measured so that the chosen
        ''' crossing keeps its plan X, with the left end LLeft before it and the right end LRight
        ''' after it. The returned section has a single wall staging, stage 0 plus NS added stages,
        ''' and embankment geometry applied per stage index iX from 0 to NS.
        ''' </summary>
        Public Shared Function GenerateFrom3DPlanAndSectionWithEmbankmentIntersection(ByRef P3 As Project3D_Deep, ByRef NL1 As NODE, ByRef NL2 As NODE, Optional OptUseGeoSectionsIfAvailable As Boolean = True, Optional OptSetCustomWater As Boolean = False, Optional ELwaterLeft As Double = 0, Optional ELwaterRight As Double = 0, Optional OptUseCondensedModel As Boolean = False) As DesignSection


            ' The plan midpoint of the cut line is the reference for picking which embankment
            ' crossing anchors the section.
            Dim ProjectionPoint As New NODE

            ProjectionPoint.X = (NL1.X + NL2.X) * 0.5
            ProjectionPoint.Y = (NL1.Y + NL2.Y) * 0.5
            ProjectionPoint.Z = (NL1.Z + NL2.Z) * 0.5
            Dim NP0, NP1 As List(Of NODE)

            Dim NB1, NB2 As NODE
            Dim Dl, dx, dz, AngFromX, LLeft, LRight As Double
            Dim DS1, DS2 As DesignSection

            Dim NearestIntersection As New List(Of UtilityIntersectionTemp)

            ' Crossings from all embankment lines are pooled. The index I1 is passed along, so
            ' each entry can later be traced back to its line through ItemIndex.
            For I1 = 0 To P3.EmbankmentLines.Count - 1
                Dim LEmbInters As New List(Of UtilityIntersectionTemp)
                LEmbInters = P3.EmbankmentLines(I1).ListOfIntersectionPointsWithLineWithItmlList(NL1, NL2, I1)
                If LEmbInters.Count > 0 Then
                    NearestIntersection.AddRange(LEmbInters)
                End If
            Next

            'we need to trim the borings to the both sides lines defined by 
            'find nearest boring point on both sides of the line.

            NP0 = New List(Of NODE)
            NB1 = New NODE With {.Name = "NB1"}
            ' The cut must cross at least one embankment line, because the first crossing's first
            ' node is read here without a count check.
            Copy_Node3D(NearestIntersection(0).Itms(0).N(0), NB1)
            Dim dNPB0 As Double

            ' The search starts from the first crossing's distance. Only a strictly closer node
            ' replaces NP0(0), so on ties the earliest crossing found wins.
            dNPB0 = Node_DistancePlan(ProjectionPoint, NB1)

            NP0.Add(New NODE With {.X = NB1.X, .Y = NB1.Y, .Z = NB1.Z, .Name = "NP0"})
            For Each N In NearestIntersection
                For Each N1 In N.Itms
                    For Each N2 In N1.N
                        Dl = Node_DistancePlan(ProjectionPoint, N2)
                        If Dl < dNPB0 Then
                            dNPB0 = Dl
                            Copy_Node3D(N2, NP0(0))
                        End If
                    Next
                Next
            Next
            ' The angle is taken from the cut line itself, not from the anchoring crossing, and is
            ' stored in degrees as AngleFromY.
            AngFromX = FindAnglefromX(NL1, NL2)


            LLeft = Node_DistancePlan(NP0(0), NL1)
            LRight = Node_DistancePlan(NP0(0), NL2)


            DS2 = New DesignSection
            ' The first project section serves as the template for soils, settings and the base
            ' staging. The copy flags decide which parts are carried over.
            P3.DesignSections(0).Copy_DesignSection(DS2, True, True, True, True, False, False, True, False, False, False, False, False, False, P3)
            LLeft = Node_DistancePlan(NP0(0), NL1)
            LRight = Node_DistancePlan(NP0(0), NL2)


            DS2.AngleFromY = DEG(AngFromX)

            'remove walls.
            If DS2.GetNumberOfWalls > 0 Then


                ' Staging entries are removed from the top index down to 1, so that RemoveAt does
                ' not shift entries still to be visited and staging 0 always survives as the only
                ' wall.
                For I2 = DS2.GetNumberOfWalls To 1 Step -1
                    DS2.Staging.RemoveAt(I2)
                Next


                DS2.UseRightWall = False

            End If

            DS2.Supports.Clear()
            DS2.WaleBeams.Clear()
            DS2.WallElements.Clear()
            DS2.LineLoads.Clear()
            DS2.Surcharges.Clear()
            DS2.MomentLoads.Clear()

            'Project point on geosections().


            DS2.Staging(0).MyWall.X = NP0(0).X
            DS2.Staging(0).MyWall.Y = NP0(0).Y

            ''Project point on geo sections is not needed for the general model, only CONDENSED

            DS2.AngleFromY = DEG(AngFromX)
            ' Section coordinates keep NP0's plan X at the crossing. For example, NP0.X = 100,
            ' LLeft = 30 and LRight = 50 give a section from 70 to 150.
            DS2.ProjectInfo.Left = NP0(0).X - LLeft
            DS2.ProjectInfo.Right = NP0(0).X + LRight
            DS2.ProjectInfo.Left = Math.Round(DS2.ProjectInfo.Left, 3)
            DS2.ProjectInfo.Right = Math.Round(DS2.ProjectInfo.Right, 3)


            Dim nl, NL3 As List(Of Double)
            Dim XX, TW As Double
            Dim I, j As Integer
            ' NL3 holds four breakpoints: section left, wall face, wall face plus the width of
            ' wall section 0, and section right. With wall width 0.6 and the numbers above this
            ' gives 70, 100, 100.6, 150.
            NL3 = New List(Of Double)
            NL3.Add(DS2.ProjectInfo.Left)
            For I = 0 To 0
                ' The distance of NP0(0) to itself is zero, so XX is simply NP0(0).X.
                XX = NP0(0).X + Node_DistancePlan(NP0(I), NP0(0))
                NL3.Add(XX)
                TW = P3.WallSections(0).GetSectionWidth
                NL3.Add(XX + TW)

            Next
            NL3.Add(DS2.ProjectInfo.Right)

            For I = 0 To NL3.Count - 1
                NL3(I) = Math.Round(NL3(I), 3)
            Next

            Dim nw As Integer
            nw = DS2.GetNumberOfStages
            If nw > 0 Then


                ' Stages are removed from the highest index down to 1, leaving only S(0) before
                ' the stage surfaces are rewritten.
                For j = nw To 1 Step -1
                    DS2.Staging(0).S.RemoveAt(j)
                Next
            End If

            Dim IK As Integer
            IK = 0

            For I = 0 To 0
                DS2.Staging(I).MyWall.X = NL3(IK + 1)
                DS2.Staging(I).MyWall.MyWallIndex = 0
                DS2.Staging(I).MyWall.Y = NP0(I).Y

                DS2.Staging(I).MyWall.L = 0.5


                ' Every remaining stage gets a two-point left surface from section left to the
                ' wall and a two-point right surface from the far wall face to section right. With
                ' the example this is 70–100 and 100.6–150.
                For j = 0 To DS2.GetNumberOfStages
                    ReDim Preserve DS2.Staging(I).S(j).SurfaceL(1)
                    ReDim Preserve DS2.Staging(I).S(j).SurfaceR(1)

                    DS2.Staging(I).S(j).SurfaceL(0).X = NL3(IK)
                    DS2.Staging(I).S(j).SurfaceL(1).X = NL3(IK + 1)
                    DS2.Staging(I).S(j).SurfaceR(0).X = NL3(IK + 2)
                    DS2.Staging(I).S(j).SurfaceR(1).X = NL3(IK + 3)
                    DS2.Staging(I).S(j).BaseWallIsActive = False
                Next

                ' IK advances by two per wall, so a further wall would read the next pair of NL3
                ' breakpoints.
                IK = IK + 2

            Next

            Dim SurfaceLeft, SurfaceRight() As Dpoint
            DS2.Name = "DS@" & Math.Round(NP0(0).X, 3) & "," & Math.Round(NP0(0).Y, 3) & ", " & Math.Round(DS2.AngleFromY, 1) & "deg"

            ' Left and right stage surfaces are filled from project topography before the wall top
            ' is read from the ground level.
            Project3D_Deep.GenerateSurfacePointsDSfromTopoLeft(DS2, P3, -1, False, 0)
            Project3D_Deep.GenerateSurfacePointsDSfromTopoRight(DS2, P3, 0, False, 0)


            'add wall based on type
            Dim ELWall As Double = DS2.GetGroundLevel(0, 0)
            Dim ELWallTip As Double

            ' The initial wall top is the ground level. Embankment templates later override it
            ' when they use a wall.
            DS2.Staging(0).MyWall.Top = ELWall

            ' In the condensed model only one stage is added. Stage 0 is then skipped in the
            ' embankment loop, so all embankment work goes into stage 1.
            Dim NS As Integer = P3.MaxNumberOfStages

            If OptUseCondensedModel Then
                NS = 1
            End If


            If NS > 0 Then
                For ISI = 1 To NS
                    DS2.AddStage(P3, "")
                Next

            End If

            'went to all stages add an embankment based on the type.

            DS2.UseCustomLineMode = True
            Dim BX As Boring = Nothing


            If P3.GeoSections IsNot Nothing Then
                ' A boring is built from the geosection tagged on the first crossing only. Any
                ' exception here is swallowed, and BX stays Nothing.
                Try
                    '   First use geosections only for left section... CAN BE EXTENDED TO USE RIGHT AS WELL.

                    Dim CP1 As CrossSectionPlan = CrossSectionPlan.GetFromTag(NearestIntersection(0).GeoSectionTag, P3.GeoSections)
                    If CP1 IsNot Nothing Then

                        Dim ISE As ItemLineSegment = P3.EmbankmentLines(NearestIntersection(0).ItemIndex).Items(NearestIntersection(0).Itms(0).ItemIndex)
                        Dim XX1 As Double = ISE.GetPlanLengthAtPointIndex(NearestIntersection(0).Itms(0).Itms(0))
                        ' The boring position is the plan length along the embankment segment up
                        ' to the crossed point, plus the plan distance from the wall to that
                        ' segment piece's start node.
                        Dim X22 As Double = XX1 + Node_DistancePlan(New sNodeCl With {.x = DS2.Staging(0).MyWall.X, .y = DS2.Staging(0).MyWall.Y}, ISE.Items(NearestIntersection(0).Itms(0).Itms(0)).N1)
                        BX = CP1.GenerateBoringAtX(X22)
                    End If


                Catch ex1 As Exception


                End Try
            End If


            ' Without a boring, surface lines come from the project alone. With one, the generated
            ' boring drives the layers.
            If BX Is Nothing Then
                DS2.GenerateSurfaceLines(0, P3)
            Else
                DS2.GenerateSurfaceLines(0, P3, BX)

            End If




            Dim CXS, CYS As Double()
            Dim IPX, IPY As Integer
            DS2.SetGroundSurfaceArray(0, CXS, CYS, False)

            DS2.LayerLines(0).GenerateFromXYvalues(CXS, CYS, False, 0, 0)

            ' Only a strictly higher right water level switches to earth pressures with the user
            ' driving side. Equal levels leave the template's problem type unchanged.
            If ELWaterRight > ELWaterLeft Then
                DS2.UserDrivingSide = True
                DS2.ProblemType = eProblemType.Earth_Pressures

            End If


            DS2.SlopeSR(0).Type = eSlopeSearchType.Embankment_Side

            Dim Xmin, Xmax, Zmax, Zmin As Double


            ' Every crossing point on every item is processed, not just the anchoring one. Later
            ' points and stages can therefore overwrite wall and water settings made by earlier
            ' ones.
            For Each N In NearestIntersection
                For Each N1 In N.Itms
                    If N1.N.Count > 0 Then


                        Dim LxP(), LyP() As Double
                        ' A local declared without an initializer inside a VB loop keeps its value
                        ' across iterations. Once it is set True, the fill layer and wall-top
                        ' setup below run only for the first profile built in this call.
                        Dim UseLeftGEOLAYER As Boolean

                        Dim PTZA As ItemLinePoint

                        '  transfer the points for each item
                        Array_Copy(CXS, LxP)
                        Array_Copy(CYS, LyP)


                        For IP As Integer = 0 To N1.N.Count - 1

                            Dim ELREF As Double = N1.N(IP).Z
                            ' This gives the crossing point's section X. For example, with section
                            ' left at 70 and the point 42 plan units from NL1, Xref is 112.
                            Dim Xref As Double = DS2.ProjectInfo.Left + Node_DistancePlan(N1.N(IP), NL1)

                            Dim SSTAG As String = P3.EmbankmentLines(N.ItemIndex).Items(N1.ItemIndex).GetSectionTagAtItemPoint(N1.Itms(IP))


                            PTZA = P3.EmbankmentLines(N.ItemIndex).Items(N1.ItemIndex).Items(N1.Itms(IP))
                            Dim ISS As ItemLineSegment = P3.EmbankmentLines(N.ItemIndex).Items(N1.ItemIndex)

                            'Now generate intersection stuff.
                            Dim T As EmbankmentTemplate = EmbankmentTemplate.ReturnBasedOnTag(SSTAG, P3.EmbankmentTemplates)

                            If T IsNot Nothing Then
                                ' The loop covers stage indices 0 through NS, matching stage 0
                                ' plus the NS stages added earlier.
                                For iX As Integer = 0 To NS

                                    ' The condensed model's stage 0 is left as the original
                                    ' ground.
                                    If Not (OptUseCondensedModel AndAlso iX = 0) Then
                                        Dim UW1 = T.UseWall
                                        Dim UStickED = T.UseStickUpElevation
                                        If T.UseWall Then
                                            ' The wall tip lies WallEmbedBelowBase below the
                                            ' ground-level wall top, rounded to 0.1. Length is
                                            ' rounded to a whole number. For example, ground 12.0
                                            ' and embed 5.0 give a tip of 7.0 and L = 5.
                                            ELWallTip = Math.Round(ELWall - T.WallEmbedBelowBase, 1)

                                            If T.SPECIFY_TOP_EL Then
                                                DS2.Staging(0).MyWall.Top = T.TOP_EL
                                            End If
                                            DS2.Staging(0).MyWall.L = Math.Round(DS2.Staging(0).MyWall.Top - ELWallTip)
                                            DS2.Staging(0).MyWall.MyWallIndex = T.WallSectionIndex
                                            'set right wall
                                            DS2.Staging(0).S(iX).SurfaceR(0).X = Math.Round(DS2.Staging(0).MyWall.X + P3.WallSections(T.WallSectionIndex).GetSectionWidth, 3)

                                        End If

                                        ' The segment must be active for this stage, or the model
                                        ' must be condensed, and it must also pass the general
                                        ' activity check at this item point.
                                        If (ISS.IsActive(iX) Or OptUseCondensedModel) AndAlso ISS.IsActiveGeneral(iX, PTZA, PTZA) Then
                                            ''=== here add (make up pts...


                                            Dim NLB As New List(Of Dpoint)
                                            ' FindEmbankmentBasePoints appends the left and right
                                            ' toe points to the empty list.
                                            DS2.FindEmbankmentBasePoints(iX, NLB, P3, T, ELREF, Xref)


                                            ' After the two crest points are inserted at indices 1
                                            ' and 2, NLB reads left toe, left crest, right crest,
                                            ' right toe. For example, Xref 120, TOP_WIDTH 10 and
                                            ' ELREF 15 put the crests at (115, 15) and (125, 15).
                                            If NLB.Count = 2 Then


                                                'here make add new surface line and just replace x1, x2, (for left wall)

                                                NLB.Insert(1, New Dpoint With {.X = Xref - T.TOP_WIDTH / 2, .Y = ELREF})
                                                NLB.Insert(2, New Dpoint With {.X = Xref + T.TOP_WIDTH / 2, .Y = ELREF})

                                                'we should only generate this surface once

                                                'for now we are not adding any resample in the embankment, we can do that later, if needed.
                                                DS2.SetStageSurfacePointsForEmbankment(NLB, iX, P3)

                                                ' Each stage that receives an embankment is flagged
                                                ' for slope stability with the embankment-side
                                                ' search.
                                                DS2.Staging(0).S(iX).AnalyzeSlopeStability = True
                                                DS2.SlopeSR(0).Type = eSlopeSearchType.Embankment_Side
                                                DS2.Staging(0).S(iX).BaseWallIsActive = True

                                                If Not UseLeftGEOLAYER Then

                                                    ' The wall top first follows the embankment crest. A
                                                    ' stick-up elevation and then a specified top
                                                    ' elevation override it, in that order, before the
                                                    ' length is recomputed from the tip.
                                                    DS2.Staging(0).MyWall.Top = ELREF


                                                    If T.UseWall Then

                                                        If T.UseStickUpElevation Then
                                                            DS2.Staging(0).MyWall.Top = T.WallTopEL
                                                        End If

                                                        ELWallTip = Math.Round(ELWall - T.WallEmbedBelowBase, 1)
                                                        If T.SPECIFY_TOP_EL Then
                                                            DS2.Staging(0).MyWall.Top = T.TOP_EL
                                                        End If
                                                        DS2.Staging(0).MyWall.L = Math.Round(DS2.Staging(0).MyWall.Top - ELWallTip)

                                                    End If


                                                    'we have the geoayer lines.
                                                    Dim SLC As New SurfaceLine
                                                    ' Zmin and Zmax are reused here to carry each
                                                    ' profile point's X and Y. A vertex is inserted into
                                                    ' the copied ground path at every profile X.
                                                    For iPt As Integer = 0 To NLB.Count - 1
                                                        Zmin = NLB(iPt).X
                                                        Zmax = NLB(iPt).Y

                                                        Path_Insert_Xintersect(LxP, LyP, Zmin, Zmax)

                                                    Next
                                                    ' Wherever a path X falls within the embankment
                                                    ' profile, its elevation is replaced by the profile
                                                    ' value returned in Xmin. The rest of the path keeps
                                                    ' the ground line.
                                                    For ix1 As Integer = 0 To LxP.GetUpperBound(0)
                                                        If (Find_VALatX(NLB, LxP(ix1), Xmin, 0)) Then
                                                            LyP(ix1) = Xmin
                                                        End If
                                                    Next

                                                    IPX = LxP.GetUpperBound(0)
                                                    ' The upper bound of the path arrays is used, so SLC
                                                    ' gets exactly one point per path vertex.
                                                    ReDim SLC.PT(IPX)

                                                    For i1 = 0 To IPX

                                                        SLC.PT(i1).X = LxP(i1)
                                                        SLC.PT(i1).Y = LyP(i1)

                                                    Next

                                                    'insert this surface in both

                                                    SLC.MyName = P3.Soils(T.SOIL_INDEX).Name
                                                    SLC.Index = T.SOIL_INDEX
                                                    SLC.OCR = 1
                                                    ' The fill surface is inserted at index 0, so it
                                                    ' becomes the topmost layer line, with the
                                                    ' template's soil and an OCR of 1.
                                                    DS2.LayerLines.Insert(0, SLC)


                                                End If

                                                If T.UseWall Then
                                                    DS2.Staging(0).S(iX).BaseWallIsActive = True
                                                End If

                                                UseLeftGEOLAYER = True

                                                If OptSetCustomWater Then


                                                    ' Water levels are first set as plain left and right
                                                    ' elevations. The branches below then either raise
                                                    ' them to the toes (wall case) or build a custom
                                                    ' polyline (no wall).
                                                    DS2.Staging(0).S(iX).Water.UseCustomSurface = False
                                                    DS2.Staging(0).S(iX).Water.Z = ELwaterLeft
                                                    DS2.Staging(0).S(iX).Water.Zexc = ELwaterRight

                                                    'general model

                                                    If T.UseWall Then
                                                        DS2.Staging(0).S(iX).Water.Type = 2
                                                        DS2.Staging(0).S(iX).Water.Mode = 3
                                                        'override water here for embankment... to match wall.

                                                        'set pw at  top of wall IF Weflir

                                                        If ELwaterLeft > ELwaterRight Then

                                                            ' With a wall and higher left water, the right water
                                                            ' level is raised to at least the right toe. For
                                                            ' example, right water 8 and right toe 9 give Zexc =
                                                            ' 9.
                                                            DS2.Staging(0).S(iX).Water.Zexc = Math.Max(DS2.Staging(0).S(iX).Water.Zexc, NLB(3).Y)

                                                        Else
                                                            DS2.Staging(0).S(iX).Water.Z = Math.Max(DS2.Staging(0).S(iX).Water.Z, NLB(0).Y)
                                                        End If


                                                    Else


                                                        ' When the levels are equal, the right-side branch
                                                        ' is taken.
                                                        If ELwaterLeft > ELwaterRight Then  '' left bank is the active side.
                                                            'set the custom surface line for the left side only.

                                                            If ELwaterLeft <= NLB(1).Y And ELwaterLeft >= NLB(0).Y Then
                                                                'then the custom surface intersects..
                                                                Dim NC As New SurfaceLine
                                                                ' The custom water line runs from the stage's left
                                                                ' edge at the left level to the point where that
                                                                ' level meets the left slope. It then goes to a
                                                                ' right-side point and on to the stage's right
                                                                ' limit.
                                                                ReDim NC.PT(3)
                                                                NC.PT(0).X = DS2.Staging(0).S(iX).SurfaceL(0).X
                                                                NC.PT(0).Y = ELwaterLeft
                                                                ' The X on the left slope is interpolated between
                                                                ' the left toe and the left crest at the left water
                                                                ' elevation.
                                                                NC.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, NLB(0), NLB(1))
                                                                NC.PT(1).Y = ELwaterLeft


                                                                'here add a node at the end of the surface at the current el waterRight

                                                                If ELwaterRight <= NLB(2).Y And ELwaterRight >= NLB(3).Y Then

                                                                    NC.PT(2).X = Find_xVALinBetweenY(ELwaterRight, NLB(2), NLB(3))
                                                                    NC.PT(2).Y = ELwaterRight

                                                                    NC.PT(3).X = DS2.Staging(0).S(iX).GetRightXLimit
                                                                    NC.PT(3).Y = ELwaterRight

                                                                Else
                                                                    'add a node on X3, same elevation.

                                                                    NC.PT(2).X = NLB(3).X
                                                                    ' When the right water level lies outside the right
                                                                    ' slope's elevation range, the line drops to the
                                                                    ' right toe X at the higher of the water level and
                                                                    ' the toe elevation.
                                                                    NC.PT(2).Y = Math.Max(ELwaterRight, NLB(3).Y)

                                                                    NC.PT(3).X = DS2.Staging(0).S(iX).GetRightXLimit
                                                                    NC.PT(3).Y = Math.Max(ELwaterRight, NLB(3).Y)

                                                                End If

                                                                NC.MyName = "Water"

                                                                NC.Copy(DS2.Staging(0).S(iX).Water.CustomSurface)
                                                                DS2.Staging(0).S(iX).Water.UseCustomSurface = True
                                                                DS2.Staging(0).S(iX).Water.Type = 2

                                                            End If
                                                        Else

                                                            'rigth side is the active side.

                                                            'general case.
                                                            'here we are detecting that water surface is higher than the bottom of the embankment or above the bottom of the wall.

                                                            If ELwaterRight <= NLB(2).Y And ELwaterRight >= NLB(3).Y Then

                                                                'set the custom surface line for the left side only.
                                                                Dim NC As New SurfaceLine
                                                                ' Here the right level must lie within the right
                                                                ' slope's range. The left part either meets the left
                                                                ' slope or, outside its range, stops at the left toe
                                                                ' at the higher of level and toe.
                                                                ReDim NC.PT(3)
                                                                NC.PT(0).X = DS2.Staging(0).S(iX).SurfaceL(0).X
                                                                If ELwaterLeft <= NLB(1).Y And ELwaterLeft >= NLB(0).Y Then
                                                                    NC.PT(0).Y = ELwaterLeft
                                                                    NC.PT(1).Y = ELwaterLeft
                                                                    NC.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, NLB(0), NLB(1))
                                                                Else
                                                                    NC.PT(0).Y = Math.Max(ELwaterLeft, NLB(0).Y)
                                                                    NC.PT(1).X = NLB(0).X
                                                                    NC.PT(1).Y = Math.Max(ELwaterLeft, NLB(0).Y)
                                                                End If

                                                                ' The right-side water point is interpolated on the
                                                                ' right slope between the right crest and the right
                                                                ' toe.
                                                                NC.PT(2).X = Find_xVALinBetweenY(ELwaterRight, NLB(2), NLB(3))

                                                                NC.PT(2).Y = ELwaterRight

                                                                NC.PT(3).X = DS2.Staging(0).S(iX).GetRightXLimit
                                                                NC.PT(3).Y = ELwaterRight

                                                                NC.MyName = "Water"

                                                                NC.Copy(DS2.Staging(0).S(iX).Water.CustomSurface)
                                                                DS2.Staging(0).S(iX).Water.UseCustomSurface = True
                                                                DS2.Staging(0).S(iX).Water.Type = 2


                                                            End If
                                                        End If


                                                    End If
                                                End If



                                                'add stone columns here if any.... 
                                                If T.UseStoneColumns AndAlso iX = 1 Then

                                                    ' The first column group is centred halfway between
                                                    ' the wall and stage 0's right surface start, which
                                                    ' is the wall face plus section width. For example,
                                                    ' wall X 100 and right start 100.6 give 100.3.
                                                    Dim XREF19 As Double = DS2.MyWall(0).X + (DS2.Staging(0).S(0).SurfaceR(0).X - DS2.MyWall(0).X) / 2
                                                    ' The two groups are one spacing apart. They run
                                                    ' from STC.Z down STC.L and extend to the left toe
                                                    ' and the right toe respectively. Only stage 1
                                                    ' receives them.
                                                    DeepCommandCenter.AddNewStoneColumnGroup(DS2, XREF19, T.STC.Z, T.STC.Z - T.STC.L, iX, False, T.STONEC_SPACING, NLB(0).X, T.STC)
                                                    DeepCommandCenter.AddNewStoneColumnGroup(DS2, XREF19 + T.STONEC_SPACING, T.STC.Z, T.STC.Z - T.STC.L, iX, False, T.STONEC_SPACING, NLB(NLB.Count - 1).X, T.STC)


                                                End If


                                                If T.UseGeotextiles Then
                                                    'here we apply the geotextile to all slides starting and embedded in the "active Side"

                                                    If T.SoilReinf.Lfix > 0 Then

                                                        Dim NSRG As New List(Of SoilReinforcement)
                                                        Dim Xref1 As Double = NLB(3).X
                                                        ' Reinforcement layers are generated from the right
                                                        ' toe up to the right crest at the template's
                                                        ' vertical spacing.
                                                        T.SoilReinf.GenerateSoilReinforcementGroupFromBottom(DS2, NSRG, iX, Xref1, NLB(3).Y, NLB(2).X, NLB(2).Y, 1, T.SoilReinfSpacingV, T.SoilReinf.Type, -1, T.SoilReinf.Index)
                                                        For Each SR In NSRG

                                                            ' Each layer's left end is where its elevation meets
                                                            ' the left slope, kept no further left than the left
                                                            ' toe.
                                                            Dim Xleft As Double = Find_xVALinBetweenY(SR.Z, NLB(0), NLB(1))
                                                            Xleft = Math.Max(Xleft, NLB(0).X)

                                                            ' The fixed length fills the span from the left
                                                            ' slope to the layer start, less the free length.
                                                            ' For example, X 124, Xleft 110 and Lfree 3 give
                                                            ' Lfix 11.
                                                            SR.Lfix = SR.X - Xleft - SR.Lfree

                                                        Next

                                                        T.SoilReinf.AddSoilReiforcementGroup(DS2.SoilReinforcements, NSRG, Project3D.GeneralInfo.UnitSystem)

                                                    End If


                                                End If
                                            End If

                                        End If
                                    End If


                                Next


                            End If
                        Next
                    End If
                Next
            Next


            ' Both top limits are raised by 10 to leave space above the fill in the returned
            ' section.
            DS2.ProjectInfo.Top += 10
            DS2.MyInfo.Top += 10
            Return DS2
        End Function

        ''' <summary>
        ''' Appends two points to PTS: the left toe and then the right toe of a trapezoidal
        ''' embankment. Each is found by projecting the side slope from the crest edge onto stage
        ''' MyN's ground surface.
        ''' </summary>
        Public Sub FindEmbankmentBasePoints(ByRef MyN As Integer, ByRef PTS As List(Of Dpoint), ByRef P3 As Project3D_Deep, ByRef T As EmbankmentTemplate, ByRef ELREF As Double, ByRef Xref As Double)
            Dim CXS(), CYS() As Double

            ' The ground surface of the given stage is read, so toe points follow any surface
            ' already set for that stage.
            SlidingSurface.SetGroundSurfaceArray(MyN, Me, CXS, CYS, True)

            Dim MSL, MSR As Double
            Dim X1, Z1 As Double
            Dim ix, SNI As Integer
            ' Slopes are rise over run. For example, 1V:2H gives 0.5.
            MSL = T.SLOPE_LEFT_V / T.SLOPE_LEFT_H
            MSR = T.SLOPE_RIGHT_V / T.SLOPE_RIGHT_H
            Dim P1, P2 As New Dpoint

            ' The left crest edge is half the top width left of Xref at the crest elevation.
            X1 = Xref - T.TOP_WIDTH / 2
            Z1 = ELREF
            ' If the slope line never meets the ground, the crest edge itself becomes the toe, so
            ' exactly two points are always appended.
            If Find_Line_SurfaceIntersectionFromPoint(X1, Z1, MSL, P1.X, P1.Y, CXS, CYS, False, ix, SNI) = False Then
                P1.X = X1
                P1.Y = Z1
            End If

            PTS.Add(P1)

            X1 = Xref + T.TOP_WIDTH / 2
            Z1 = ELREF
            ' The right slope is searched with a negated gradient and the opposite direction flag,
            ' so that it runs down and away from the crest on the right.
            If Find_Line_SurfaceIntersectionFromPoint(X1, Z1, -MSR, P2.X, P2.Y, CXS, CYS, True, ix, SNI) = False Then
                P2.X = X1
                P2.Y = Z1
            End If

            PTS.Add(P2)

        End Sub


    End Class


End Module
