' Builds a new breakwater or revetment design section from an embankment template, starting from a
' copy of the project's first design section. The copy is cut down to one wall and one stage. Its
' ground lines are stretched to the requested limits and split around the wall position, the water
' is reset, and one more stage is added. In the condensed model that added stage is rebuilt from
' the breakwater base points: new left and right surfaces, slope-search limits, an optional crown
' wall, custom water lines, and toe and armor soil zones. Stage 0's surfaces are then trimmed to
' meet it, an optional load stage is added, wave and FEM settings are applied, and the section is
' returned; P3's RT wall list may grow along the way.
Imports System.Data.SqlTypes
Imports System.Reflection.Emit
Imports DevExpress.Utils.Home
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports netDxf.Entities

Imports DeepEx2.DeepExCore

Imports DeepExLinkCS


Partial Module MOD_DesignSection

    Partial Public Class DesignSection


        ''' <summary>
        ''' P3 supplies the source section (DesignSections(0)), the width of WallSections(0) and the
        ''' RT wall sections, to which a new crown wall may be appended. xLEFT and xRIGHT become the
        ''' section limits after rounding to three decimals. The water elevations set custom levels
        ''' only when OptSetCustomWater is True, but a higher right elevation always switches the
        ''' problem type. embT is read before any Nothing check, so callers must supply it.
        ''' </summary>
        Public Shared Function GenerateBreakwaterFromEmbankmentTemplate(ByRef P3 As Project3D_Deep, ByRef xLEFT As Double, ByRef xRIGHT As Double, ByRef embT As EmbankmentTemplate, Optional OptUseCondensedModel As Boolean = False, Optional OptSetCustomWater As Boolean = False, Optional ELwaterLeft As Double = 0, Optional ELwaterRight As Double = 0) As DesignSection

            Dim j As Integer
            Dim dBaseMaxWidth As Double
            Dim i As Integer

            Dim NewDS As Double
            Dim DS_NEW As DesignSection = New DesignSection
            ' Only the first design section of the project is used as the source.
            Dim DS As DesignSection = P3.DesignSections(0)

            Dim yTOP As Double


            ' These flags are passed positionally to Copy_DesignSection in the order declared
            ' here. Several parts kept by the copy, such as supports and beams, are emptied again
            ' below.
            Dim OptCopyTopWall As Boolean = True

            Dim OptCopyBeams As Boolean = True

            Dim OptCopySupports As Boolean = True

            Dim OptCopySoilLayers As Boolean = True

            Dim OptCopySlopeStageAssumptions As Boolean = False

            Dim OptCopyEmbeddedWallElements As Boolean = False

            Dim OptCopySpringSupports As Boolean = True

            Dim OptCopyMicroPileZones As Boolean = False

            Dim OptCopyNailsGeometry As Boolean = False

            Dim OptCopyMyAnchors As Boolean = False

            Dim OptCopyStoneColumnZones As Boolean = False


            DS.Copy_DesignSection(DS_NEW, OptCopyTopWall, OptCopyBeams, OptCopySupports, OptCopySoilLayers, OptCopySlopeStageAssumptions, OptCopyEmbeddedWallElements, OptCopySpringSupports, OptCopyMicroPileZones, OptCopyNailsGeometry, OptCopyMyAnchors, OptCopyStoneColumnZones, False, False, P3)


            ' Stage assumptions are cleared along with the extra stages, which are removed further
            ' down before new ones are added.
            DS_NEW.SlopeStageAssumptions.Clear()

            DS_NEW.AngleFromY = DEG(0)


            ' GetNumberOfWalls is used as the highest Staging index, with index 0 the main wall.
            ' Removing from the top index down keeps the remaining indices valid and leaves only
            ' Staging(0).
            If DS_NEW.GetNumberOfWalls() > 0 Then
                For j = DS_NEW.GetNumberOfWalls() To 1 Step -1
                    DS_NEW.Staging.RemoveAt(j)

                Next
                DS_NEW.UseRightWall = False
            End If

            ' Loads, supports and reinforcement are all removed, so the new section carries only
            ' geometry, soil layers and water until the optional load stage near the end.
            DS_NEW.Supports.Clear()
            DS_NEW.WaleBeams.Clear()
            DS_NEW.WallElements.Clear()
            DS_NEW.LineLoads.Clear()
            DS_NEW.Surcharges.Clear()
            DS_NEW.MomentLoads.Clear()
            DS_NEW.StoneColumns.Clear()
            DS_NEW.SoilReinforcements.Clear()
            DS_NEW.PrescribedLoads.Clear()

            DS_NEW.Staging(0).MyWall.X = 0
            DS_NEW.Staging(0).MyWall.Y = 0
            DS_NEW.AngleFromY = 0
            DS_NEW.Trains.Clear()
            DS_NEW.ProjectInfo.Left = xLEFT
            DS_NEW.ProjectInfo.Right = xRIGHT
            DS_NEW.ProjectInfo.Left = Math.Round(DS_NEW.ProjectInfo.Left, 3)
            DS_NEW.ProjectInfo.Right = Math.Round(DS_NEW.ProjectInfo.Right, 3)

            'Add New Soil Zones
            DS_NEW.SoilZones.Clear()


            'Reset Water Densities
            DS_NEW.Staging(0).Water.g = WaterSetDensity(1, DS_NEW.ProjectInfo)


            ' NEWSTAGEX lists the X break points for the surfaces: left limit, wall face at 0,
            ' wall face plus the width of P3.WallSections(0), and right limit. Example: limits -50
            ' and 80 with a section 1.2 wide give [-50, 0, 1.2, 80].
            Dim NEWSTAGEX As New List(Of Double)
            NEWSTAGEX.Add(DS_NEW.ProjectInfo.Left)
            Dim OldXleft As Double
            ' BSS and PT_COPY keep the original stage-0 right and left ground lines. They are
            ' filled only when SubGradeElevationMode is 0 and are used after the stage loop to
            ' restore stage 0.
            Dim BSS As New List(Of Dpoint)

            Dim PT_COPY() As Dpoint


            If embT.SubGradeElevationMode = 0 Then


                If DS_NEW.Staging(0).S(0).SurfaceL IsNot Nothing Then
                    Array_Copy(DS_NEW.Staging(0).S(0).SurfaceL, PT_COPY, -1)
                End If

                If DS_NEW.Staging(0).S(0).SurfaceR IsNot Nothing Then
                    DpointArrayCopyToList(DS_NEW.Staging(0).S(0).SurfaceR, BSS)
                End If
            End If

            ' NoWalls pins the loop to the single remaining wall, so it runs once and adds exactly
            ' two break points.
            Dim NoWalls As Integer = 0
            For j = 0 To NoWalls

                OldXleft = 0
                NEWSTAGEX.Add(OldXleft)

                NewDS = P3.WallSections(0).GetSectionWidth()
                NEWSTAGEX.Add(OldXleft + NewDS)

            Next

            NEWSTAGEX.Add(DS_NEW.ProjectInfo.Right)


            For j = 0 To NEWSTAGEX.Count - 1
                NEWSTAGEX(j) = Math.Round(NEWSTAGEX(j), 3)
            Next


            'Make New Stages
            Dim noSt As Integer = 0

            ' GetNumberOfStages is used as the highest stage index. Removing down to 1 leaves only
            ' stage 0, so the following loops that run To GetNumberOfStages() touch only that
            ' stage until AddStage is called.
            noSt = DS_NEW.GetNumberOfStages()
            If noSt > 0 Then
                For j = noSt To 1 Step -1
                    DS_NEW.Staging(0).S.RemoveAt(j)


                Next
            End If

            ' When the requested left limit lies beyond the first ground point, the first segment
            ' is extended with its own slope: y = y0 - slope*(x0 - xLEFT). Example: points (-10,5)
            ' and (0,6) with xLEFT -20 give slope 0.1 and y 4, and point 0 becomes (-20,4). A
            ' limit inside the existing line leaves the points unchanged.
            If xLEFT < DS_NEW.Staging(0).S(0).SurfaceL(0).X Then
                For j = 0 To DS_NEW.GetNumberOfStages()
                    Dim slope As Double = (DS_NEW.Staging(0).S(j).SurfaceL(1).Y - DS_NEW.Staging(0).S(j).SurfaceL(0).Y) / (DS_NEW.Staging(0).S(j).SurfaceL(1).X - DS_NEW.Staging(0).S(j).SurfaceL(0).X)
                    Dim y As Double = DS_NEW.Staging(0).S(j).SurfaceL(0).Y - slope * (DS_NEW.Staging(0).S(j).SurfaceL(0).X - xLEFT)
                    DS_NEW.Staging(0).S(j).SurfaceL(0) = New Dpoint With {.X = xLEFT, .Y = y}
                Next
            End If

            ' The same extension on the right, using the last two points of each stage's right
            ' surface, replaces the last point with one at xRIGHT.
            If xRIGHT > DS_NEW.Staging(NoWalls).S(0).GetRightXLimit() Then
                If embT.IsRevetment = False Then

                    For j = 0 To DS_NEW.GetNumberOfStages()
                        Dim iLAST As Integer = DS_NEW.Staging(NoWalls).S(j).SurfaceR.GetUpperBound(0)
                        Dim slope As Double = (DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST).Y - DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST - 1).Y) / (DS_NEW.Staging(0).S(j).SurfaceR(iLAST).X - DS_NEW.Staging(0).S(j).SurfaceR(iLAST - 1).X)
                        Dim y As Double = DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST).Y + slope * (xRIGHT - DS_NEW.Staging(0).S(j).SurfaceR(iLAST).X)
                        DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST) = New Dpoint With {.X = xRIGHT, .Y = y}
                    Next
                Else
                    For j = 0 To DS_NEW.GetNumberOfStages()
                        Dim iLAST As Integer = DS_NEW.Staging(NoWalls).S(j).SurfaceR.GetUpperBound(0)
                        Dim slope As Double = (DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST).Y - DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST - 1).Y) / (DS_NEW.Staging(0).S(j).SurfaceR(iLAST).X - DS_NEW.Staging(0).S(j).SurfaceR(iLAST - 1).X)
                        Dim y As Double = DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST).Y + slope * (xRIGHT - DS_NEW.Staging(0).S(j).SurfaceR(iLAST).X)
                        DS_NEW.Staging(NoWalls).S(j).SurfaceR(iLAST) = New Dpoint With {.X = xRIGHT, .Y = y}
                        BSS.Add(New Dpoint With {.X = xRIGHT, .Y = y})
                    Next
                End If
            End If


            Dim JS As Integer = 0

            ' JS steps by two per wall, so each wall reads four break points NEWSTAGEX(JS..JS+3).
            ' The left surface runs from JS to JS+1 and the right surface from JS+2 to JS+3.
            For j = 0 To NoWalls


                DS_NEW.Staging(j).MyWall.X = NEWSTAGEX(JS + 1)
                DS_NEW.Staging(j).MyWall.MyWallIndex = 0


                ' This length lasts only until the stage loop, where L is set again in both the
                ' wall and no-wall branches.
                DS_NEW.Staging(j).MyWall.L = 0.5


                ' In subgrade mode 1 only the end X values are moved; intermediate points keep
                ' their X, and the level is applied afterwards through SetLevel.
                If embT.SubGradeElevationMode = 1 Then
                    For i = 0 To DS_NEW.GetNumberOfStages()
                        DS_NEW.Staging(j).S(i).SurfaceL(0).X = NEWSTAGEX(JS)
                        Dim iLAST As Integer = DS_NEW.Staging(j).S(i).SurfaceL.GetUpperBound(0)
                        DS_NEW.Staging(j).S(i).SurfaceL(iLAST).X = NEWSTAGEX(JS + 1)

                        DS_NEW.Staging(j).S(i).SurfaceR(0).X = NEWSTAGEX(JS + 2)
                        iLAST = DS_NEW.Staging(j).S(i).SurfaceR.GetUpperBound(0)
                        DS_NEW.Staging(j).S(i).SurfaceR(iLAST).X = NEWSTAGEX(JS + 3)





                        DS_NEW.Staging(j).S(i).BaseWallIsActive = False

                        DS_NEW.Staging(j).S(i).WedgeSettings.UseActivePressureSmoothing = True
                        DS_NEW.Staging(j).S(i).WedgeSettings.SmoothingErrorValue = True
                    Next
                Else
                    ' Otherwise each surface is first grown to at least two points (upper bound
                    ' max(ub,1)), so the start and end X go on distinct points. A single-point
                    ' surface gains a second point whose Y is not set here.
                    For i = 0 To DS_NEW.GetNumberOfStages()
                        Dim iLEFT As Integer = DS_NEW.Staging(j).S(i).SurfaceL.GetUpperBound(0)
                        iLEFT = Math.Max(iLEFT, 1)
                        Dim iRIGHT As Integer = DS_NEW.Staging(j).S(i).SurfaceR.GetUpperBound(0)
                        iRIGHT = Math.Max(iRIGHT, 1)
                        ReDim Preserve DS_NEW.Staging(j).S(i).SurfaceL(iLEFT)
                        ReDim Preserve DS_NEW.Staging(j).S(i).SurfaceR(iRIGHT)
                        DS_NEW.Staging(j).S(i).SurfaceL(0).X = NEWSTAGEX(JS)
                        DS_NEW.Staging(j).S(i).SurfaceL(iLEFT).X = NEWSTAGEX(JS + 1)

                        DS_NEW.Staging(j).S(i).SurfaceR(0).X = NEWSTAGEX(JS + 2)
                        DS_NEW.Staging(j).S(i).SurfaceR(iRIGHT).X = NEWSTAGEX(JS + 3)



                        DS_NEW.Staging(j).S(i).BaseWallIsActive = False

                        DS_NEW.Staging(j).S(i).WedgeSettings.UseActivePressureSmoothing = True
                        DS_NEW.Staging(j).S(i).WedgeSettings.SmoothingErrorValue = True
                    Next

                End If


                JS = JS + 2
            Next


            ' Every stage of every wall gets water mode 1, type 2, at elevation 0 on both sides.
            ' Custom levels, when requested, later replace this for the rebuilt stage only.
            Dim DZ As Double = 0
            For j = 0 To DS_NEW.GetNumberOfWalls()
                For i = 0 To DS_NEW.GetNumberOfStages()
                    DS_NEW.Staging(j).S(i).Water.Mode = 1
                    DS_NEW.Staging(j).S(i).Water.Type = 2
                    DS_NEW.Staging(j).S(i).Water.Z = DZ
                    DS_NEW.Staging(j).S(i).Water.Zexc = DZ

                Next
            Next

            If embT.SubGradeElevationMode = 1 Then
                For j = 0 To NoWalls

                    For i = 0 To DS_NEW.GetNumberOfStages()
                        DS_NEW.Staging(j).S(i).SetLevel(embT.SubgradeElevation)
                    Next
                Next
            End If


            'Set Height Of Wall
            dBaseMaxWidth = DS_NEW.GetGroundLevel(0, 0)
            ' dBaseMaxWidth holds the ground level from GetGroundLevel(0,0), not a width. It
            ' becomes the wall top and is the reference for the wall tip in the UseWall branch.
            DS_NEW.Staging(0).MyWall.Top = dBaseMaxWidth
            ' Exactly one stage is added whichever model is used, giving stages 0 and 1. The
            ' template loop below runs over both.
            Dim ADDSTAGES As Integer = 1

            If OptUseCondensedModel = True Then ADDSTAGES = 1
            If ADDSTAGES > 0 Then
                For j = 1 To ADDSTAGES
                    DS_NEW.AddStage(P3, "")
                Next
            End If

            DS_NEW.UseCustomLineMode = False
            Dim LINX() As Double
            Dim LINY() As Double
            ' LINX and LINY receive the ground surface from SetGroundSurfaceArray, and the first
            ' layer line is regenerated from them so that it follows the stretched surfaces.
            DS_NEW.SetGroundSurfaceArray(0, LINX, LINY, False)
            DS_NEW.LayerLines(0).GenerateFromXYvalues(LINX, LINY, False, 0, 0)




            ' Only a strictly higher right water level marks the right side as driving and sets
            ' the rock breakwater problem type. Equal levels leave both values as copied.
            If ELwaterRight > ELwaterLeft Then
                DS_NEW.UserDrivingSide = True
                DS_NEW.ProblemType = ProblemTypes.Breakwater_Rock
            End If

            ' This type holds only if the condensed rebuild is not reached, because that branch
            ' switches it to linearGEO.
            DS_NEW.SlopeSR(0).Type = SlopeTypes.EmbankmentTemplate

            Dim OldX() As Double
            Dim OLDY() As Double

            Array_Copy(LINX, OldX)
            Array_Copy(LINY, OLDY)


            ' TOP_EL and yTOP are handed to FindBreakwaterBasePoints. yTOP is afterwards compared
            ' with X values to split the driving-side points between the left and right surfaces.
            Dim TOP_EL As Double = embT.TOP_EL

            yTOP = 0
            '
            Dim IsTOPsearch As Boolean = False

            If embT IsNot Nothing Then
                Dim ADDCONDENSEDS As Integer = ADDSTAGES


                Dim STG_COUNT As Integer = 0

                ' With the condensed model, stage 0 is skipped, so only the added stage 1 is
                ' rebuilt. Without it, both stages get the wall settings but the whole rebuild
                ' block is skipped.
                For STG_COUNT = 0 To ADDCONDENSEDS
                    If OptUseCondensedModel = True AndAlso STG_COUNT = 0 Then
                        GoTo SkipThis7002
                    End If

                    Dim OptExcavateForDownstreamWedgeDrivingWall As Boolean = embT.UseWall
                    Dim OptUseStickUpElevation As Boolean = embT.UseStickUpElevation
                    If embT.UseWall Then

                        ' ExcavationDepth is an elevation: ground level minus the embedment,
                        ' rounded to 0.1. The wall length is the top minus that elevation, rounded
                        ' to a whole number. Example: ground 10.0, embedment 3.0 and top 12.0 give
                        ' 7.0 and L = 5.
                        Dim ExcavationDepth As Double = Math.Round(dBaseMaxWidth - embT.WallEmbedBelowBase, 1)
                        If embT.SPECIFY_TOP_EL Then
                            DS_NEW.Staging(0).MyWall.Top = embT.TOP_EL
                        End If
                        DS_NEW.Staging(0).MyWall.L = Math.Round(DS_NEW.Staging(0).MyWall.Top - ExcavationDepth)
                        DS_NEW.Staging(0).MyWall.MyWallIndex = embT.WallSectionIndex
                        ' The right surface now starts at the wall's far face, which is the wall X
                        ' plus the width of the chosen wall section, rounded to three decimals.
                        DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(0).X = Math.Round(DS_NEW.Staging(0).MyWall.X + P3.WallSections(embT.WallSectionIndex).GetSectionWidth(), 3)

                    Else
                        DS_NEW.Staging(0).MyWall.L = 1
                        DS_NEW.Staging(0).MyWall.Top = embT.TOP_EL

                        DS_NEW.Staging(0).S(STG_COUNT).BaseWallIsActive = False

                    End If


                    If OptUseCondensedModel Then

                        Dim STG As Integer = STG_COUNT
                        Dim PointsBreakWaterBaseLine As New List(Of Dpoint)

                        Dim BreakWaterDescriptions As New List(Of String)

                        Dim PointsDrivingSide As New List(Of Dpoint)

                        ' Returns descriptions of the base points and fills both point lists. The
                        ' rebuild goes on only when exactly two base points come back, the left
                        ' and right toe.
                        BreakWaterDescriptions = DS_NEW.FindBreakwaterBasePoints(STG_COUNT, PointsBreakWaterBaseLine, PointsDrivingSide, P3, embT, TOP_EL, yTOP)


                        If PointsBreakWaterBaseLine.Count = 2 Then


                            ' The new left surface keeps the old left points lying left of the
                            ' first driving-side point, then takes driving-side points until one
                            ' passes yTOP + 0.01. iENDEMBANKMENTL ends as the index of the last
                            ' driving-side point taken, or -1 if none was taken.
                            Dim NewBaseLineL1 As New List(Of Dpoint)
                            Dim iENDEMBANKMENTL As Integer = -1
                            For i = 0 To DS_NEW.Staging(0).S(STG_COUNT).SurfaceL.GetUpperBound(0)
                                If DS_NEW.Staging(0).S(STG_COUNT).SurfaceL(i).X < PointsDrivingSide(0).X Then
                                    NewBaseLineL1.Add(DS_NEW.Staging(0).S(STG_COUNT).SurfaceL(i))

                                End If
                            Next
                            For i = 0 To PointsDrivingSide.Count - 1
                                If PointsDrivingSide(i).X > yTOP + 0.01 Then Exit For


                                NewBaseLineL1.Add(PointsDrivingSide(i))

                                iENDEMBANKMENTL = i
                            Next

                            ' The new right surface takes every driving-side point beyond yTOP +
                            ' 0.01, then the old right points lying right of the last driving-side
                            ' point. Example: driving-side X values 2, 5, 8, 11 with yTOP 6 put 2
                            ' and 5 on the left (iENDEMBANKMENTL = 1) and 8 and 11 on the right.
                            Dim NewBaseLine1 As New List(Of Dpoint)
                            Dim I_START_EMBANKR As Integer = iENDEMBANKMENTL + 1
                            For i = 0 To PointsDrivingSide.Count - 1
                                If PointsDrivingSide(i).X > yTOP + 0.01 Then


                                    NewBaseLine1.Add(PointsDrivingSide(i))

                                End If
                            Next
                            Dim I_START_BREAKWR As Integer = PointsDrivingSide.Count - 1
                            For i = 0 To DS_NEW.Staging(0).S(STG_COUNT).SurfaceR.GetUpperBound(0)
                                If DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(i).X > PointsDrivingSide(I_START_BREAKWR).X Then
                                    NewBaseLine1.Add(DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(i))
                                End If
                            Next

                            ' I_START_EMBANKR, the first driving-side index on the right, is
                            ' stepped back by one when there is no crown wall. The armor-zone
                            ' generator receives it together with iENDEMBANKMENTL.
                            If embT.UseRTwall = False Then I_START_EMBANKR = I_START_EMBANKR - 1

                            DpointListCopyToArray(NewBaseLineL1, DS_NEW.Staging(0).S(STG_COUNT).SurfaceL)
                            DpointListCopyToArray(NewBaseLine1, DS_NEW.Staging(0).S(STG_COUNT).SurfaceR)

                            ' A revetment gets a flat right side: every right point is set to the
                            ' crest elevation.
                            If embT.IsRevetment = True Then
                                For i = 0 To DS_NEW.Staging(0).S(STG_COUNT).SurfaceR.GetUpperBound(0)
                                    DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(i).Y = embT.TOP_EL
                                Next
                            End If

                            ' This is always true here, because the condensed model reaches this
                            ' branch only for stage 1. Both toe points are inserted into stage 0's
                            ' ground as well.
                            If STG_COUNT = 1 Then

                                DS_NEW.Staging(0).S(0).InsertPointIfUnique(PointsBreakWaterBaseLine(0))
                                DS_NEW.Staging(0).S(0).InsertPointIfUnique(PointsBreakWaterBaseLine(1))

                            End If
                            DS_NEW.Staging(0).S(STG_COUNT).AnalyzeSlopeStability = True
                            DS_NEW.SlopeSR(0).Type = SlopeTypes.linearGEO

                            DS_NEW.Staging(0).S(STG_COUNT).BaseWallIsActive = embT.UseRTwall
                            DS_NEW.Staging(0).MyWall.Top = embT.TOP_EL


                            ' The automatic slip-surface search window is set here. The left range
                            ' ends one unit left of the stage's GetSurfaceELleftX point. Its width
                            ' equals the drop from GetSurfaceELleft to the first driving-side
                            ' point, rounded to a whole number. Example: X 20 at elevation 8 with
                            ' a first driving-side Y of -2 gives XLmax 19 and XLmin 9. The right
                            ' range runs from the second right point to the right limit.
                            DS_NEW.SlopeSR(0).AUTO_Use = True
                            DS_NEW.SlopeSR(0).UseAvailableNailShearMethod = True
                            DS_NEW.SlopeSR(0).AUTO_XLmax = DS_NEW.Staging(0).S(STG_COUNT).GetSurfaceELleftX() - 1

                            DS_NEW.SlopeSR(0).AUTO_XLmin = Math.Round(DS_NEW.SlopeSR(0).AUTO_XLmax - (DS_NEW.Staging(0).S(STG_COUNT).GetSurfaceELleft() - PointsDrivingSide(0).Y), 0)
                            DS_NEW.SlopeSR(0).AUTO_XRmin = Math.Round(DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(1).X, 3)
                            DS_NEW.SlopeSR(0).AUTO_XRmax = DS_NEW.Staging(0).S(STG_COUNT).GetRightXLimit()


                            ' Without a crown-wall index in the template, a new crown wall is
                            ' cloned from the project's first RT wall section and sized from the
                            ' template's wall dimensions. It is appended to P3 and referenced by
                            ' its new last index, so the project must already hold at least one RT
                            ' wall section.
                            If embT.UseRTwall = True Then
                                If embT.RT_WallIndex < 0 Then
                                    Dim rw As New RT_Wall

                                    Copy_RT_Wall(P3.RT_WallSections(0), rw)
                                    rw.Name = "Crown wall " & (P3.RT_WallSections.Count + 1)
                                    rw.SetTypicalLwall(embT.Wall_Height, embT.Wall_BaseThick, embT.WALL_BaseLength, embT.WALL_Thick)
                                    P3.RT_WallSections.Add(rw)


                                    DS_NEW.Staging(0).MyWall.UseRT_Wall = True
                                    DS_NEW.Staging(0).MyWall.Top = embT.WallTopEL
                                    DS_NEW.Staging(0).MyWall.L = embT.Wall_Height


                                    DS_NEW.Staging(0).MyWall.MyRT_WallIndex = P3.RT_WallSections.Count - 1
                                    Copy_RT_Wall(rw, DS_NEW.Staging(0).RT_Wal)
                                    Set_RT_WallPath(DS_NEW.Staging(0).RT_Wal, DS_NEW.Staging(0).MyWall, DS_NEW.ProjectInfo, P3)
                                Else
                                    ' A given index is capped at the last project section, and the
                                    ' wall length is taken from the copied section's height.
                                    Dim rIndex As Integer = Math.Min(P3.RT_WallSections.Count - 1, embT.RT_WallIndex)

                                    Copy_RT_Wall(P3.RT_WallSections(rIndex), DS_NEW.Staging(0).RT_Wal)
                                    DS_NEW.Staging(0).MyWall.UseRT_Wall = True



                                    DS_NEW.Staging(0).MyWall.Top = embT.WallTopEL
                                    DS_NEW.Staging(0).MyWall.L = DS_NEW.Staging(0).RT_Wal.H
                                    DS_NEW.Staging(0).MyWall.MyRT_WallIndex = rIndex
                                    Set_RT_WallPath(DS_NEW.Staging(0).RT_Wal, DS_NEW.Staging(0).MyWall, DS_NEW.ProjectInfo, P3)
                                End If

                            End If


                            ' Any wall kind makes the base wall active. Without a wall the length
                            ' is set to 5 here and reset again at the end of the method.
                            If embT.UseRTwall = True Or embT.UseWall = True Then
                                DS_NEW.Staging(0).S(STG_COUNT).BaseWallIsActive = True

                            Else
                                DS_NEW.Staging(0).S(STG_COUNT).BaseWallIsActive = False
                                DS_NEW.Staging(0).MyWall.L = 5
                            End If
                            If OptSetCustomWater Then
                                ' The levels below read the base points as left toe, sea-side
                                ' crest, harbour-side crest and right toe, so the two crest points
                                ' go between the toes.
                                PointsBreakWaterBaseLine.Insert(1, New Dpoint With {.X = embT.GetSeaSideCrestX(yTOP), .Y = embT.GetSeasideTopElevation()})
                                PointsBreakWaterBaseLine.Insert(2, New Dpoint With {.X = embT.GetHarborSideCrestX(yTOP), .Y = embT.GetHarborSideTopElevation()})


                                ' The left water level goes to Z and the right level to Zexc.
                                DS_NEW.Staging(0).S(STG_COUNT).Water.UseCustomSurface = False

                                DS_NEW.Staging(0).S(STG_COUNT).Water.Z = ELwaterLeft
                                DS_NEW.Staging(0).S(STG_COUNT).Water.Zexc = ELwaterRight

                                ' With a sheet wall, the lower side's level is raised to at least
                                ' its toe elevation: the right toe (index 3) when the left is
                                ' higher, otherwise the left toe (index 0). Example: left 3, right
                                ' -2 and a right toe at 0 give Zexc 0.
                                If embT.UseWall Then

                                    DS_NEW.Staging(0).S(STG_COUNT).Water.Type = 2
                                    DS_NEW.Staging(0).S(STG_COUNT).Water.Mode = 3
                                    If ELwaterLeft > ELwaterRight Then

                                        DS_NEW.Staging(0).S(STG_COUNT).Water.Zexc = Math.Max(DS_NEW.Staging(0).S(STG_COUNT).Water.Zexc, PointsBreakWaterBaseLine(3).Y)
                                    Else
                                        DS_NEW.Staging(0).S(STG_COUNT).Water.Z = Math.Max(DS_NEW.Staging(0).S(STG_COUNT).Water.Z, PointsBreakWaterBaseLine(0).Y)

                                    End If

                                Else

                                    ' Without a wall, a custom four-point water line is built only
                                    ' when the higher side's level lies between its toe and crest
                                    ' elevations. Otherwise the uniform levels set above remain.
                                    If ELwaterLeft > ELwaterRight Then


                                        If ELwaterLeft <= PointsBreakWaterBaseLine(1).Y And ELwaterLeft >= PointsBreakWaterBaseLine(0).Y Then

                                            ' The line runs from the left edge to the seaside
                                            ' slope crossing at the left level, then to the
                                            ' harbour-side crossing or right toe, and on to the
                                            ' right limit. Each crossing comes from
                                            ' Find_xVALinBetweenY using that side's toe and crest
                                            ' points.
                                            Dim wSL As New SurfaceLine
                                            ReDim wSL.PT(3)

                                            wSL.PT(0).X = DS_NEW.Staging(0).S(STG_COUNT).SurfaceL(0).X
                                            wSL.PT(0).Y = ELwaterLeft

                                            wSL.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, PointsBreakWaterBaseLine(0), PointsBreakWaterBaseLine(1))
                                            wSL.PT(1).Y = ELwaterLeft

                                            If ELwaterRight <= PointsBreakWaterBaseLine(2).Y And ELwaterRight >= PointsBreakWaterBaseLine(3).Y Then

                                                wSL.PT(2).X = Find_xVALinBetweenY(ELwaterRight, PointsBreakWaterBaseLine(2), PointsBreakWaterBaseLine(3))
                                                wSL.PT(2).Y = ELwaterRight
                                                wSL.PT(3).X = DS_NEW.Staging(0).S(STG_COUNT).GetRightXLimit()
                                                wSL.PT(3).Y = ELwaterRight
                                            Else


                                                ' When the right level is outside the harbour-side
                                                ' slope, the line steps at the right toe X and is
                                                ' lifted to the toe elevation if the water is lower.
                                                ' Example: a right level of 1 with the toe at 2 puts
                                                ' both right points at elevation 2.
                                                wSL.PT(2).X = PointsBreakWaterBaseLine(3).X
                                                wSL.PT(2).Y = Math.Max(ELwaterRight, PointsBreakWaterBaseLine(3).Y)
                                                wSL.PT(3).X = DS_NEW.Staging(0).S(STG_COUNT).GetRightXLimit()
                                                wSL.PT(3).Y = Math.Max(ELwaterRight, PointsBreakWaterBaseLine(3).Y)


                                            End If
                                            wSL.MyName = "Water"

                                            wSL.Copy(DS_NEW.Staging(0).S(STG_COUNT).Water.CustomSurface)

                                            DS_NEW.Staging(0).S(STG_COUNT).Water.UseCustomSurface = True
                                            DS_NEW.Staging(0).S(STG_COUNT).Water.Type = 2

                                        End If

                                    Else


                                        ' This is the mirror case for a right side at least as
                                        ' high as the left. The right crossing is required, and
                                        ' the left side is clipped at the left toe in the same
                                        ' way.
                                        If ELwaterRight <= PointsBreakWaterBaseLine(2).Y And ELwaterRight >= PointsBreakWaterBaseLine(3).Y Then

                                            Dim wSL As New SurfaceLine
                                            ReDim wSL.PT(3)


                                            wSL.PT(0).X = DS_NEW.Staging(0).S(STG_COUNT).SurfaceL(0).X

                                            If ELwaterLeft <= PointsBreakWaterBaseLine(1).Y And ELwaterLeft >= PointsBreakWaterBaseLine(0).Y Then
                                                wSL.PT(0).Y = ELwaterLeft
                                                wSL.PT(1).Y = ELwaterLeft
                                                wSL.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, PointsBreakWaterBaseLine(0), PointsBreakWaterBaseLine(1))

                                            Else

                                                wSL.PT(0).Y = Math.Max(ELwaterLeft, PointsBreakWaterBaseLine(0).Y)
                                                wSL.PT(1).X = PointsBreakWaterBaseLine(0).X
                                                wSL.PT(1).Y = Math.Max(ELwaterLeft, PointsBreakWaterBaseLine(0).Y)
                                            End If

                                            wSL.PT(2).X = Find_xVALinBetweenY(ELwaterRight, PointsBreakWaterBaseLine(2), PointsBreakWaterBaseLine(3))
                                            wSL.PT(2).Y = ELwaterRight


                                            wSL.PT(3).X = DS_NEW.Staging(0).S(STG_COUNT).GetRightXLimit()
                                            wSL.PT(3).Y = ELwaterRight
                                            wSL.MyName = "Water"

                                            wSL.Copy(DS_NEW.Staging(0).S(STG_COUNT).Water.CustomSurface)

                                            DS_NEW.Staging(0).S(STG_COUNT).Water.UseCustomSurface = True
                                            DS_NEW.Staging(0).S(STG_COUNT).Water.Type = 2

                                        End If

                                    End If
                                End If

                            End If
                            If IsTOPsearch = False Then
                                IsTOPsearch = True

                                ' sZ and sZr stay Nothing when their toe is not specified or not
                                ' generated, and they are passed to the armor generator in that
                                ' state.
                                Dim sZ As SoilZone
                                Dim sZr As SoilZone

                                If embT.SPECIFY_TOE_ON_LEFT Then


                                    sZ = DS_NEW.GenerateBreakWaterToeSoilZone(BreakWaterDescriptions, PointsDrivingSide, STG_COUNT, embT, STG_COUNT, P3)
                                    If sZ IsNot Nothing Then
                                        DS_NEW.SoilZones.Add(sZ)

                                    End If

                                End If

                                ' A revetment never gets a right toe zone.
                                If embT.IsRevetment = False Then

                                    If embT.SPECIFY_TOE_ON_RIGHT Then


                                        sZr = DS_NEW.GenerateBreakWaterToeSoilZoneRight(BreakWaterDescriptions, PointsDrivingSide, STG_COUNT, embT, STG_COUNT, P3)
                                        If sZr IsNot Nothing Then
                                            DS_NEW.SoilZones.Add(sZr)

                                        End If

                                    End If
                                End If


                                ' The armor layers are cloned into a separate list. Adding the
                                ' filter layer, which goes last and only when its thickness is
                                ' above zero, therefore leaves embT.ArmorLayers unchanged.
                                Dim ArmorClones As New List(Of ArmorLayer)
                                For Each ar In embT.ArmorLayers
                                    ArmorClones.Add(ar.Clone())
                                Next

                                If embT.UseFilterLayer Then
                                    If embT.FilterLayer.Thickness > 0 Then
                                        ArmorClones.Add(embT.FilterLayer.Clone())
                                    End If
                                End If

                                If ArmorClones.Count > 0 Then
                                    Dim ArmorSoils As List(Of SoilZone)
                                    ArmorSoils = DS_NEW.GenerateBreakWaterArmorSoilZones(BreakWaterDescriptions, PointsDrivingSide, STG, embT, STG_COUNT, P3, iENDEMBANKMENTL, I_START_EMBANKR, sZ, ArmorClones, sZr)

                                    If ArmorSoils IsNot Nothing Then
                                        If ArmorSoils.Count > 0 Then

                                            ' Without a crown wall, each armor zone loses at most
                                            ' one crest edge. Scanning from the end, the first
                                            ' consecutive pair matching the right crest point and
                                            ' then the left crest point, both at TOP_EL, is
                                            ' removed; PointsMatch gets 5 as its third argument.
                                            If embT.UseRTwall = False Then
                                                Dim Ptemp1 As New Dpoint With {.X = DS_NEW.Staging(0).S(STG_COUNT).GetSurfaceELleftX(), .Y = embT.TOP_EL}
                                                Dim Ptemp2 As New Dpoint With {.X = DS_NEW.Staging(0).S(STG_COUNT).SurfaceR(0).X, .Y = embT.TOP_EL}

                                                For Each uSZ In ArmorSoils
                                                    For [iS] = uSZ.PT.Count - 2 To 0 Step -1
                                                        If PointsMatch(uSZ.PT([iS] + 1), Ptemp1, 5) And PointsMatch(uSZ.PT([iS]), Ptemp2, 5) Then
                                                            uSZ.PT.RemoveAt([iS] + 1)
                                                            uSZ.PT.RemoveAt([iS])
                                                            Exit For
                                                        End If
                                                    Next
                                                Next
                                            End If

                                            DS_NEW.SoilZones.AddRange(ArmorSoils)

                                        End If
                                    End If


                                End If

                            End If

                        End If

                    End If
SkipThis7002:

                Next

                ' In subgrade mode 0, stage 0's ground is rebuilt from the saved original lines
                ' and trimmed to meet stage 1.
                If embT.SubGradeElevationMode = 0 Then

                    If BSS IsNot Nothing Then
                        Dim myX As Double = 0
                        ' X is where stage 1's right surface starts, and myX receives the level
                        ' Find_VALatX finds there. Scanning from the end, the last BSS point at or
                        ' left of X becomes (X, level) and all earlier points are removed.
                        ' Example: X values 0, 5, 10, 20 with X = 7 leave (7, level), 10, 20.
                        Dim X As Double = DS_NEW.Staging(0).S(1).SurfaceR(0).X
                        If Find_VALatX(BSS, X, myX, 0) Then
                            For i = BSS.Count - 1 To 0 Step -1
                                If BSS(i).X <= X Then
                                    BSS(i) = New Dpoint With {.X = X, .Y = myX}
                                    If i > 0 Then

                                        For j = i - 1 To 0 Step -1
                                            BSS.RemoveAt(j)
                                        Next
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        DpointListCopyToArray(BSS, DS_NEW.Staging(0).S(0).SurfaceR)

                    End If

                    ' The last left point of stage 0 gets back the final elevation of the original
                    ' left line.
                    If PT_COPY IsNot Nothing Then

                        Dim iEND As Integer = DS_NEW.Staging(0).S(0).SurfaceL.GetUpperBound(0)
                        DS_NEW.Staging(0).S(0).SurfaceL(iEND).Y = PT_COPY(PT_COPY.GetUpperBound(0)).Y

                    End If
                End If
            End If


            ' A load stage is added only without a crown wall. The load spans from the second-last
            ' left point, moved right, to the second right point, moved left, by 1, or by 0.5 when
            ' UnitSystem is above 1. Type 1 adds a surface surcharge of qSur and type 2 a train
            ' load over that width with NoTracks tracks; any other positive type adds the stage
            ' with no load.
            If embT.UseRTwall = False AndAlso embT.SurchargeType > 0 Then
                DS_NEW.AddStage(P3, "")
                ' iRIGHT is the index of the stage just added.
                Dim iRIGHT As Integer = DS_NEW.GetNumberOfStages()
                Dim dS_radius As Double = 1
                If DS_NEW.ProjectInfo.UnitSystem > 1 Then
                    dS_radius = 1 / 2
                End If
                Dim il = DS_NEW.Staging(0).S(iRIGHT).SurfaceL.GetUpperBound(0) - 1
                Dim PL As Dpoint = DS_NEW.Staging(0).S(iRIGHT).SurfaceL(il)
                PL.X += dS_radius
                Dim PR As Dpoint = DS_NEW.Staging(0).S(iRIGHT).SurfaceR(1)
                PR.X -= dS_radius

                Select Case embT.SurchargeType
                    Case 1
                        DeepCommandCenter.AddNewSurfaceSurcharge(DS_NEW.Surcharges, PL.X, PL.Y, PR.X, PR.Y, embT.qSur, 0, DS_NEW, iRIGHT)
                    Case 2
                        DeepCommandCenter.AddNewTrainLoad(DS_NEW, iRIGHT, 0, P3, PR.X - PL.X, embT.NoTracks)

                End Select


            End If

            DS_NEW.SlopeSR(0).UseWavePressures = True
            DS_NEW.SlopeSR(0).UseWavePressuresOnSurface = True
            DS_NEW.SlopeSR(0).WaveSurfaceAdjustmentFactor = 0.7
            DS_NEW.BreakWaterDS_SetFEMmethods()

            ' Consecutive duplicate points are removed from every soil zone before the stage
            ' geometry is cleaned against those zones.
            For Each Z In DS_NEW.SoilZones
                Z.RemoveDuplicateConsecutivePoints()
            Next
            DS_NEW.CleanStageGeometryForSoilZones(0, P3, 4)

            DS_NEW.ProjectInfo.Top += 10
            DS_NEW.MyInfo.Top += 10

            ' Without a crown wall, these final settings override the ones from the loop. The wall
            ' becomes length 1 at the crest, and every stage gets an active range from TOP_EL down
            ' to TOP_EL - 1 with all walls marked inactive.
            If embT.UseRTwall = False Then
                DS_NEW.Staging(0).MyWall.L = 1
                DS_NEW.Staging(0).MyWall.Top = embT.TOP_EL
                For Each stage In DS_NEW.Staging(0).S

                    stage.WallTopActive = embT.TOP_EL
                    stage.WallBottomActive = embT.TOP_EL - 1
                    stage.BaseWallIsActive = False
                    stage.AnyWallIsActive = False

                Next

            End If

            Return DS_NEW
        End Function


    End Class

End Module
