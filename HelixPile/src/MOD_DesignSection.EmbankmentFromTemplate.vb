' Builds a new embankment design section from a template. It copies the project's first design
' section, removes its loads, supports, extra walls and extra stages, and rebuilds one wall
' staging whose stage surfaces are two flat segments, one each side of the wall. In condensed
' mode, FindEmbankmentBasePoints yields a toe-to-toe profile. That profile raises the stage
' surface through SetStageSurfacePointsForEmbankment and Split_StageLine, and also becomes a new
' top soil layer line, with water levels, stone columns and geotextiles laid against its slopes.
' Reinforcement and surcharge stages are appended last, and stage durations can be summed over a
' stage range.
Imports HelixPile.ModBorings
Imports HelixPile.MOD_DeepCommandCenter
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MOD_MomentLoads
Imports HelixPile.MOD_PrescribedConditions
Imports HelixPile.MOD_SlopeStabilityStage
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_StoneColumn
Imports HelixPile.MOD_StrainVals
Imports HelixPile.MOD_WallElements
Imports HelixPile.MOD_WallResults

Partial Module MOD_DesignSection
Partial Public Class DesignSection

    ''' <summary>
    ''' Raises stage MyN's left and right surface lines to the polyline PTS. It first inserts a
    ''' vertex at every PTS X so that the profile's corners become surface vertices, then lifts each
    ''' surface Y that lies under the profile. GenerateFromEmbankmentTemplate passes a four-point
    ''' toe–crest–crest–toe profile here.
    ''' </summary>
    Public Sub SetStageSurfacePointsForEmbankment(ByRef PTS As List(Of Dpoint), ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
        Dim MyWNum = GetNumberOfWalls()
        Dim i As Integer
        Dim ST As Stage
        Dim sy As Double
        ' The loop runs once per wall index from 0 to GetNumberOfWalls. Each pass edits stage MyN
        ' of Staging(0) but hands Split_StageLine the wall of Staging(V).
        For V = 0 To MyWNum
            ST = Staging(0).S(MyN)

            ' Splitting must come before the raise loops, otherwise a crest corner falling between
            ' two surface vertices would be cut off by the straight segment joining them.
            For i = 0 To PTS.Count - 1
                Split_StageLine(MyN, PTS(i).X, ST, Staging(V).MyWall, P3)
            Next
            For i = 0 To ST.SurfaceL.GetUpperBound(0)
                ' Points where Find_VALatX returns False keep their elevation. Math.Max only ever
                ' raises the surface, so ground already higher than the profile is left as it is.
                If Find_VALatX(PTS, ST.SurfaceL(i).X, sy, 0) Then
                    ST.SurfaceL(i).Y = Math.Max(ST.SurfaceL(i).Y, sy)
                End If
            Next
            For i = 0 To ST.SurfaceR.GetUpperBound(0)
                If Find_VALatX(PTS, ST.SurfaceR(i).X, sy, 0) Then
                    ST.SurfaceR(i).Y = Math.Max(ST.SurfaceR(i).Y, sy)
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Inserts a vertex at X into the left or right surface line of ST, with its elevation from
    ''' MOD_SVE.Y_Surface, so that a later step can move that exact point. Nothing is inserted when
    ''' X is outside the surfaces, inside the gap between them, or already a vertex.
    ''' </summary>
    Friend Sub Split_StageLine(ByRef myN As Integer, ByRef X As Double, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef P3 As Project3D_Deep)

        ' X left of the first left point or right of the last right point is outside the section,
        ' so there is nothing to split.
        If X < ST.SurfaceL(0).X OrElse X > ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X Then Exit Sub

        Dim OnRight As Boolean

        Dim arLEN As Integer
        Dim IntervalIndex As Integer
        Dim i As Integer
        Dim Y As Double
        ' OnRight is True when X lies before the last left-surface point, and that case edits
        ' SurfaceL. For example, with SurfaceL X = {-50, 0} and SurfaceR X = {0.6, 50}, X = -10
        ' edits SurfaceL and X = 20 edits SurfaceR.
        If X < ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X Then
            OnRight = True
        End If
        If X > ST.SurfaceR(0).X Then
            OnRight = False
        End If
        ' X from the last left point up to, but not including, the first right point falls in the
        ' gap at the wall and is skipped. In the example above, that is X in [0, 0.6).
        If OnRight = False And X < ST.SurfaceR(0).X Then
            Exit Sub
        End If

        If OnRight Then
            arLEN = ST.SurfaceL.GetUpperBound(0)
            ' The search uses a half-open interval [X(i), X(i+1)). If no interval matches,
            ' IntervalIndex keeps its default of 0.
            For i = 0 To arLEN - 1
                If X < ST.SurfaceL(i + 1).X And X >= ST.SurfaceL(i).X Then
                    IntervalIndex = i
                    Exit For
                End If
            Next
            Dim InsertedIndex = IntervalIndex + 1
            ' Skipping X values that equal an interval end keeps duplicate X vertices out of the
            ' line.
            If Not (X = ST.SurfaceL(IntervalIndex + 1).X Or X = ST.SurfaceL(IntervalIndex).X) Then
                ' The elevation is taken before the array grows, so Y_Surface sees the line as it
                ' was. For X = -10 in {-50, 0}, the new vertex goes in at index 1, giving {-50,
                ' -10, 0}.
                Y = MOD_SVE.Y_Surface(myN, X, ST, MyW, P3, False)

                ReDim Preserve ST.SurfaceL(0 To arLEN + 1)

                ' Elements are shifted from the end downward so that none is overwritten before it
                ' has been moved one slot up.
                For i = arLEN To IntervalIndex + 1 Step -1
                    ST.SurfaceL(i + 1).X = ST.SurfaceL(i).X
                    ST.SurfaceL(i + 1).Y = ST.SurfaceL(i).Y
                Next

                ST.SurfaceL(InsertedIndex).X = X
                ST.SurfaceL(InsertedIndex).Y = Y
            End If

        Else
            arLEN = ST.SurfaceR.GetUpperBound(0)
            For i = 0 To arLEN - 1
                ' On the right side both interval ends are inclusive, so an X equal to a vertex
                ' matches and then fails the equality test below.
                If X >= ST.SurfaceR(i).X And X <= ST.SurfaceR(i + 1).X Then
                    IntervalIndex = i
                    Exit For
                End If
            Next
            Dim InsertedIndex = IntervalIndex + 1

            If Not (X = ST.SurfaceR(IntervalIndex + 1).X Or X = ST.SurfaceR(IntervalIndex).X) Then
                Y = MOD_SVE.Y_Surface(myN, X, ST, MyW, P3, False)
                ReDim Preserve ST.SurfaceR(0 To arLEN + 1)
                For i = arLEN To IntervalIndex + 1 Step -1
                    ST.SurfaceR(i + 1).X = ST.SurfaceR(i).X
                    ST.SurfaceR(i + 1).Y = ST.SurfaceR(i).Y
                Next

                ST.SurfaceR(InsertedIndex).X = X
                ST.SurfaceR(InsertedIndex).Y = Y
            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns a new DesignSection for an embankment built from embT on P3's first design section,
    ''' with xLEFT/xRIGHT as model limits. Without OptUseCondensedModel, only the wall settings of
    ''' each stage are applied and no profile is built. OptSetCustomWater applies ELwaterLeft and
    ''' ELwaterRight as water levels on the embankment stages.
    ''' </summary>
    Public Shared Function GenerateFromEmbankmentTemplate(ByRef P3 As Project3D_Deep, ByRef xLEFT As Double, ByRef xRIGHT As Double, ByRef embT As EmbankmentTemplate, Optional OptUseCondensedModel As Boolean = False,
                                                          Optional OptSetCustomWater As Boolean = False, Optional ELwaterLeft As Double = 0.0, Optional ELwaterRight As Double = 0.0) As DesignSection
        Dim MySC = 0.0
        Dim WID As Double
        Dim DS1 As New DesignSection
        Dim DS2 = P3.DesignSections(0)
        Dim CopyFromStage = True, CopyPrescribed = True, CopyLineLoads = True, CopySurcharges = True, CopyMoments = False, CopySupports = False,
        CopyWalebeams = True,
        CopyWalls = False, CopySlopes = False, CopySoilReinforcement = False, CopyPrescribedLoadTypes = False
        Dim holderProperty As Boolean = False, holderInteger As Boolean = False
        Dim x, xR, Xbase As Double

        Dim HasBase As Boolean
        ' Only stages, prescribed data, line loads, surcharges and wale beams are requested in the
        ' copy. Most of these are cleared again below, so the copy mainly supplies staging, soils
        ' and settings.
        DS2.Copy_DesignSection(DS1, CopyFromStage, CopyPrescribed, CopyLineLoads, CopySurcharges, CopyMoments, CopySupports, CopyWalebeams, CopyWalls, CopySlopes,
                               CopySoilReinforcement, CopyPrescribedLoadTypes, holderProperty, holderInteger, P3)

        DS1.SlopeStageAssumptions.Clear()

        DS1.AngleFromY = DEG(MySC)

        ' Stagings 1 to GetNumberOfWalls are removed from the end down, so that each removal
        ' leaves the lower indices in place. This keeps a single wall.
        If DS1.GetNumberOfWalls > 0 Then
            For i = DS1.GetNumberOfWalls To 1 Step -1
                DS1.Staging.RemoveAt(i)
            Next
            DS1.UseRightWall = False
        End If
        ' The new section starts with no loads, supports, columns or reinforcement; anything
        ' needed is added later from the template.
        DS1.Supports.Clear()
        DS1.WaleBeams.Clear()
        DS1.WallElements.Clear()
        DS1.LineLoads.Clear()
        DS1.Surcharges.Clear()
        DS1.MomentLoads.Clear()
        DS1.StoneColumns.Clear()
        DS1.SoilReinforcements.Clear()
        DS1.PrescribedLoads.Clear()

        DS1.Staging(0).MyWall.X = 0
        DS1.Staging(0).MyWall.Y = 0
        DS1.AngleFromY = 0
        DS1.ProjectInfo.Left = xLEFT
        DS1.ProjectInfo.Right = xRIGHT
        ' The limits are rounded to 3 decimals, matching the rounding applied to every x break
        ' below.
        DS1.ProjectInfo.Left = Math.Round(DS1.ProjectInfo.Left, 3)
        DS1.ProjectInfo.Right = Math.Round(DS1.ProjectInfo.Right, 3)

        Dim xvals As New List(Of Double)

        ' xvals becomes {Left, 0, W, Right}, where W is the width of wall section 0. For example,
        ' Left = -60, W = 0.6 and Right = 60 give {-60, 0, 0.6, 60}.
        xvals.Add(DS1.ProjectInfo.Left)
        For i = 0 To 0
            Xbase = 0
            xvals.Add(Xbase)
            WID = P3.WallSections(0).GetSectionWidth
            xvals.Add(Xbase + WID)
        Next
        xvals.Add(DS1.ProjectInfo.Right)

        For i = 0 To xvals.Count - 1
            xvals(i) = Math.Round(xvals(i), 3)
        Next

        ' Every stage after stage 0 is removed, from the end down, leaving only the initial stage.
        Dim numStages As Integer = DS1.GetNumberOfStages
        If numStages > 0 Then
            For i = numStages To 1 Step -1
                DS1.Staging(0).S.RemoveAt(i)
            Next
        End If
        Dim NN = 0
        For i = 0 To 0
            DS1.Staging(i).MyWall.X = xvals(NN + 1)
            DS1.Staging(i).MyWall.MyWallIndex = 0
            DS1.Staging(i).MyWall.L = 0.5

            ' Each remaining stage gets a two-point left surface from Left to the wall and a
            ' two-point right surface from the wall's far face to Right. With the example, these
            ' are [-60, 0] and [0.6, 60].
            For j = 0 To DS1.GetNumberOfStages
                ReDim Preserve DS1.Staging(i).S(j).SurfaceL(0 To 1)
                ReDim Preserve DS1.Staging(i).S(j).SurfaceR(0 To 1)
                DS1.Staging(i).S(j).SurfaceL(0).X = xvals(NN)
                DS1.Staging(i).S(j).SurfaceL(1).X = xvals(NN + 1)
                DS1.Staging(i).S(j).SurfaceR(0).X = xvals(NN + 2)
                DS1.Staging(i).S(j).SurfaceR(1).X = xvals(NN + 3)
                DS1.Staging(i).S(j).BaseWallIsActive = False

                DS1.Staging(i).S(j).WedgeSettings.UseActivePressureSmoothing = True
                DS1.Staging(i).S(j).WedgeSettings.SmoothingErrorValue = True

            Next

            NN += 2

        Next
        ' The ground level at stage 0 sets the wall top and is the base from which wall embedment
        ' is measured.
        Dim ELG As Double = DS1.GetGroundLevel(0, 0)
        DS1.Staging(0).MyWall.Top = ELG
        Dim NumberOfStages = 1
        If OptUseCondensedModel = True Then NumberOfStages = 1
        ' NumberOfStages is 1 in both modes, so exactly one stage is added after the initial one.
        ' The template loop below therefore covers stages 0 and 1.
        If NumberOfStages > 0 Then
            For i = 1 To NumberOfStages
                DS1.AddStage(P3, "")
            Next
        End If

        DS1.UseCustomLineMode = True

        Dim BORING As MOD_BoringClass.Boring = Nothing

        ' BORING is set to Nothing just above, so surface lines are generated from P3 alone.
        If BORING Is Nothing Then
            DS1.GenerateSurfaceLines(0, P3)
        Else
            DS1.GenerateSurfaceLines(0, P3, BORING)
        End If

        Dim Xar() As Double
        Dim Yar() As Double
        DS1.SetGroundSurfaceArray(0, Xar, Yar, False)
        DS1.LayerLines(0).GenerateFromXYvalues(Xar, Yar, False, 0, 0)

        ' A right water level higher than the left sets UserDrivingSide and problem type 2.
        If ELwaterRight > ELwaterLeft Then
            DS1.UserDrivingSide = True
            DS1.ProblemType = 2
        End If
        DS1.SlopeSR(0).Type = 3

        Dim Xar2() As Double, Yar2() As Double
        ' The embankment layer is built from Xar2/Yar2, so the layer line generated from Xar/Yar
        ' above is left unchanged.
        Array_Copy(Xar, Xar2)
        Array_Copy(Yar, Yar2)

        Dim i2, j2 As Integer
        Dim EL As Double

        Dim TOPEL = embT.TOP_EL
        Dim WALLEL As Double = 0.0

        If Not embT Is Nothing Then
            ' In condensed mode stage 0 is skipped, so it stays as original ground and the
            ' embankment is placed on stage 1.
            For jejej = 0 To NumberOfStages
                If OptUseCondensedModel = False OrElse jejej <> 0 Then
                    Dim UseWall As Boolean = embT.UseWall
                    Dim UseCond As Boolean = embT.UseStickUpElevation
                    ' Wall tip = ELG − embedment, rounded to 0.1, and length = top − tip, rounded
                    ' to a whole number. For example, ELG 10 with embedment 6.3 gives tip 3.7 and
                    ' length 6.3, rounded to 6.
                    If embT.UseWall Then
                        EL = Math.Round(ELG - embT.WallEmbedBelowBase, 1)
                        If embT.SPECIFY_TOP_EL Then DS1.Staging(0).MyWall.Top = embT.TOP_EL
                        DS1.Staging(0).MyWall.L = Math.Round(DS1.Staging(0).MyWall.Top - EL)
                        DS1.Staging(0).MyWall.MyWallIndex = embT.WallSectionIndex
                        DS1.Staging(0).S(jejej).SurfaceR(0).X = Math.Round(DS1.Staging(0).MyWall.X + P3.WallSections(embT.WallSectionIndex).GetSectionWidth, 3)
                    Else
                        DS1.Staging(0).MyWall.L = 1
                        DS1.Staging(0).S(jejej).BaseWallIsActive = False
                    End If

                    ' Everything below, including the profile, layer, water, columns and
                    ' geotextiles, runs only in condensed mode.
                    If OptUseCondensedModel = True Then

                        Dim PLines As New List(Of Dpoint)
                        DS1.FindEmbankmentBasePoints(jejej, PLines, P3, embT, TOPEL, WALLEL)
                        ' A two-point result (the toes) is expanded to four points: left toe, left
                        ' crest, right crest, right toe. For example, WALLEL 0 and TOP_WIDTH 10
                        ' put the crest corners at X = -5 and 5 at elevation TOPEL.
                        If PLines.Count = 2 Then

                            PLines.Insert(1, New Dpoint With {.X = WALLEL - embT.TOP_WIDTH / 2, .Y = TOPEL})

                            PLines.Insert(2, New Dpoint With {.X = WALLEL + embT.TOP_WIDTH / 2, .Y = TOPEL})

                            ' The stage surface is raised to the four-point profile, and the stage
                            ' is flagged for slope stability analysis.
                            DS1.SetStageSurfacePointsForEmbankment(PLines, jejej, P3)


                            DS1.Staging(0).S(jejej).AnalyzeSlopeStability = True
                            DS1.SlopeSR(0).Type = 3

                            DS1.Staging(0).S(jejej).BaseWallIsActive = True
                            ' HasBase makes the wall top and the embankment soil layer be set only
                            ' on the first stage that gets a profile, so the layer is inserted
                            ' once.
                            If Not HasBase Then

                                DS1.Staging(0).MyWall.Top = TOPEL
                                If embT.UseWall Then
                                    If embT.UseStickUpElevation Then
                                        DS1.Staging(0).MyWall.Top = embT.WallTopEL
                                    End If
                                    EL = Math.Round(ELG - embT.WallEmbedBelowBase, 1)
                                    If embT.SPECIFY_TOP_EL Then DS1.Staging(0).MyWall.Top = embT.TOP_EL
                                    DS1.Staging(0).MyWall.L = Math.Round(DS1.Staging(0).MyWall.Top - EL)
                                End If

                                Dim BSL As New SurfaceLine

                                ' Break points are inserted into the copied ground arrays at each
                                ' profile X; xR carries the X and x carries the Y.
                                For i = 0 To PLines.Count - 1
                                    xR = PLines(i).X
                                    x = PLines(i).Y
                                    Path_Insert_Xintersect(Xar2, Yar2, xR, x)
                                Next
                                Dim C9 As Double
                                ' Unlike the stage surface, the layer's points within the profile
                                ' are set to the profile elevation, whether higher or lower than
                                ' the ground.
                                For i = 0 To Xar2.GetUpperBound(0)
                                    If Find_VALatX(PLines, Xar2(i), C9, 0) Then
                                        Yar2(i) = C9
                                    End If
                                Next

                                Dim SRB = Xar2.GetUpperBound(0)
                                ReDim BSL.PT(0 To SRB)
                                For i = 0 To SRB
                                    BSL.PT(i).X = Xar2(i)
                                    BSL.PT(i).Y = Yar2(i)
                                Next
                                BSL.MyName = P3.Soils(embT.SOIL_INDEX).Name
                                BSL.Index = embT.SOIL_INDEX
                                BSL.OCR = 1.0

                                ' Inserting at index 0 makes the embankment fill the first layer
                                ' line, ahead of the ground layers, using the template's soil and
                                ' OCR 1.
                                DS1.LayerLines.Insert(0, BSL)

                            End If
                            ' This replaces the True set just above, leaving the base wall active
                            ' only when the template uses a wall.
                            If embT.UseWall Then
                                DS1.Staging(0).S(jejej).BaseWallIsActive = True
                            Else
                                DS1.Staging(0).S(jejej).BaseWallIsActive = False
                            End If

                            HasBase = True
                            ' The default is a level water table: Z from the left level and Zexc
                            ' from the right level.
                            If OptSetCustomWater Then
                                DS1.Staging(0).S(jejej).Water.UseCustomSurface = False
                                DS1.Staging(0).S(jejej).Water.Z = ELwaterLeft
                                DS1.Staging(0).S(jejej).Water.Zexc = ELwaterRight

                                ' With a wall, the lower side's water level is raised to at least
                                ' its toe elevation: the right toe, PLines(3), when the left is
                                ' higher, otherwise the left toe, PLines(0).
                                If embT.UseWall Then

                                    DS1.Staging(0).S(jejej).Water.Type = 2
                                    DS1.Staging(0).S(jejej).Water.Mode = 3
                                    If ELwaterLeft > ELwaterRight Then

                                        DS1.Staging(0).S(jejej).Water.Zexc = Math.Max(DS1.Staging(0).S(jejej).Water.Zexc, PLines(3).Y)
                                    Else
                                        DS1.Staging(0).S(jejej).Water.Z = Math.Max(DS1.Staging(0).S(jejej).Water.Z, PLines(0).Y)
                                    End If

                                Else
                                    ' Without a wall, a four-point custom water line is built
                                    ' across the embankment. It runs from the left limit to where
                                    ' the water meets the left slope, then from the right slope to
                                    ' the right limit. If neither side's level falls within its
                                    ' slope height, no custom line is set and the level water
                                    ' table stays.
                                    If ELwaterLeft > ELwaterRight Then


                                        If ELwaterLeft <= PLines(1).Y And ELwaterLeft >= PLines(0).Y Then
                                            Dim SL As New SurfaceLine
                                            ReDim SL.PT(0 To 3)
                                            SL.PT(0).X = DS1.Staging(0).S(jejej).SurfaceL(0).X
                                            SL.PT(0).Y = ELwaterLeft
                                            SL.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, PLines(0), PLines(1))
                                            SL.PT(1).Y = ELwaterLeft

                                            ' If the right level is outside the right slope's
                                            ' height, the right part is held level at the higher
                                            ' of the right level and the right toe, starting at
                                            ' the toe X.
                                            If ELwaterRight <= PLines(2).Y And ELwaterRight >= PLines(3).Y Then

                                                SL.PT(2).X = Find_xVALinBetweenY(ELwaterRight, PLines(2), PLines(3))
                                                SL.PT(2).Y = ELwaterRight
                                                SL.PT(3).X = DS1.Staging(0).S(jejej).GetRightXLimit
                                                SL.PT(3).Y = ELwaterRight
                                            Else
                                                SL.PT(2).X = PLines(3).X
                                                SL.PT(2).Y = Math.Max(ELwaterRight, PLines(3).Y)
                                                SL.PT(3).X = DS1.Staging(0).S(jejej).GetRightXLimit
                                                SL.PT(3).Y = Math.Max(ELwaterRight, PLines(3).Y)
                                            End If
                                            SL.MyName = "Water"
                                            SL.Copy(DS1.Staging(0).S(jejej).Water.CustomSurface)
                                            DS1.Staging(0).S(jejej).Water.UseCustomSurface = True
                                            DS1.Staging(0).S(jejej).Water.Type = 2
                                        End If
                                    Else
                                        ' This case mirrors the one above. When the left level is
                                        ' outside the left slope, the left part is held at the
                                        ' higher of the left level and the left toe, up to the toe
                                        ' X.
                                        If ELwaterRight <= PLines(2).Y And ELwaterRight >= PLines(3).Y Then
                                            Dim SL As New SurfaceLine
                                            ReDim SL.PT(0 To 3)
                                            SL.PT(0).X = DS1.Staging(0).S(jejej).SurfaceL(0).X
                                            If ELwaterLeft <= PLines(1).Y And ELwaterLeft >= PLines(0).Y Then
                                                SL.PT(0).Y = ELwaterLeft
                                                SL.PT(1).Y = ELwaterLeft
                                                SL.PT(1).X = Find_xVALinBetweenY(ELwaterLeft, PLines(0), PLines(1))
                                            Else
                                                SL.PT(0).Y = Math.Max(ELwaterLeft, PLines(0).Y)
                                                SL.PT(1).X = PLines(0).X
                                                SL.PT(1).Y = Math.Max(ELwaterLeft, PLines(0).Y)

                                            End If
                                            SL.PT(2).X = Find_xVALinBetweenY(ELwaterRight, PLines(2), PLines(3))
                                            SL.PT(2).Y = ELwaterRight
                                            SL.PT(3).X = DS1.Staging(0).S(jejej).GetRightXLimit
                                            SL.PT(3).Y = ELwaterRight
                                            SL.MyName = "Water"
                                            SL.Copy(DS1.Staging(0).S(jejej).Water.CustomSurface)
                                            DS1.Staging(0).S(jejej).Water.UseCustomSurface = True
                                            DS1.Staging(0).S(jejej).Water.Type = 2
                                        End If
                                    End If
                                End If

                            End If
                            ' Stone columns are added only on stage 1. Both groups start near the
                            ' wall: one at the midpoint between the wall and the first
                            ' right-surface X of stage 0, extending to the left toe X, and one a
                            ' spacing further, extending to the right toe X.
                            If embT.UseStoneColumns Then
                                If jejej = 1 Then
                                    Dim XX As Double = DS1.MyWall(0).X + (DS1.Staging(0).S(0).SurfaceR(0).X - DS1.MyWall(0).X) / 2
                                    With DeepCommandCenter


                                        .AddNewStoneColumnGroup(DS1, XX, embT.STC.z, embT.STC.z - embT.STC.L, jejej, False, embT.STONEC_SPACING, PLines(0).X, embT.STC)

                                        .AddNewStoneColumnGroup(DS1, XX + embT.STONEC_SPACING, embT.STC.z, embT.STC.z - embT.STC.L, jejej, False, embT.STONEC_SPACING, PLines(PLines.Count - 1).X, embT.STC)
                                    End With
                                End If
                            End If

                            ' Geotextile layers are generated upward along the right slope, from
                            ' toe PLines(3) to crest PLines(2), at the template's vertical
                            ' spacing.
                            If embT.UseGeotextiles Then
                                Dim SRgroup As New List(Of MOD_SoilReinforcement.SoilReinforcement)

                                embT.SoilReinf.GenerateSoilReinforcementGroupFromBottom(DS1, SRgroup, jejej, PLines(3).X, PLines(3).Y, PLines(2).X, PLines(2).Y, 1, embT.SoilReinfSpacingV, embT.SoilReinf.Type, -1, embT.SoilReinf.Index)



                                For Each sr In SRgroup
                                    ' Each layer's fixed length runs back to the left slope face
                                    ' at its own elevation, but not past the left toe. For
                                    ' example, X = 5, face X = -8 and Lfree = 2 give Lfix = 11.
                                    Dim YY = Find_xVALinBetweenY(sr.Z, PLines(0), PLines(1))
                                    YY = Math.Max(YY, PLines(0).X)
                                    sr.Lfix = sr.X - YY - sr.Lfree
                                    sr.SetEndPoint()
                                    sr.IsContinuous = True
                                Next
                                embT.SoilReinf.AddSoilReiforcementGroup(DS1.SoilReinforcements, SRgroup, MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)


                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Slope settings for reinforced sections: the available nail shear method and nR = 15.
        If DS1.SoilReinforcements.Count > 0 Then
            DS1.SlopeSR(0).UseAvailableNailShearMethod = True
            DS1.SlopeSR(0).nR = 15
            ' One stage is appended per reinforcement after the first, so the fill rises one
            ' reinforcement level per stage. GetNumberOfStages is used here as the last stage
            ' index.
            If embT.IncludeAllSoilRstages Then
                Dim LaterStartIndex = DS1.GetNumberOfStages - 1
                For i = 1 To DS1.SoilReinforcements.Count - 1
                    DS1.AddStage(P3, "")
                    SlopeStabilityStageAssumptions.AddOnlyIfDoesNotExistForStage(DS1.SlopeStageAssumptions, i, DS1.SlopeSR(0))
                Next
                Dim SRcount = 0
                NumberOfStages = DS1.GetNumberOfStages
                DS1.SoilReinforcements(0).SetActiveFrom(0, LaterStartIndex, False, False)
                ' In each new stage, the last two left points and the first two right points are
                ' set to that reinforcement's elevation, with their X moved to its ends X2 and X1.
                ' Each reinforcement is then made active from LaterStartIndex to its own stage.
                For i = LaterStartIndex + 1 To NumberOfStages - 1
                    SRcount += 1
                    DS1.SoilReinforcements(SRcount).SetEndPoint()
                    j2 = DS1.Staging(0).S(i).SurfaceL.GetUpperBound(0)
                    DS1.Staging(0).S(i).SurfaceL(j2).Y = DS1.SoilReinforcements(SRcount).Z
                    DS1.Staging(0).S(i).SurfaceL(j2 - 1).Y = DS1.SoilReinforcements(SRcount).Z
                    DS1.Staging(0).S(i).SurfaceL(j2 - 1).X = DS1.SoilReinforcements(SRcount).X2
                    DS1.Staging(0).S(i).SurfaceR(0).Y = DS1.SoilReinforcements(SRcount).Z
                    DS1.Staging(0).S(i).SurfaceR(1).Y = DS1.SoilReinforcements(SRcount).Z
                    DS1.Staging(0).S(i).SurfaceR(1).X = DS1.SoilReinforcements(SRcount).X1

                    DS1.SoilReinforcements(SRcount).SetActiveFrom(LaterStartIndex, i, False, False)

                Next
                LaterStartIndex = DS1.SoilReinforcements.Count - 1
                DS1.SoilReinforcements(LaterStartIndex).SetActiveFrom(0, NumberOfStages - 1, False, False)
                ' The radii line drops vertically from the third right-surface point of the last
                ' stage to the model bottom, so that surface needs at least three points. The
                ' search limits follow from its X: for example, X = 12 gives xL = 6 and xR = 18.
                i2 = DS1.GetNumberOfStages
                DS1.SlopeSR(0).RPstart.X = DS1.Staging(0).S(i2).SurfaceR(2).X
                DS1.SlopeSR(0).RPstart.Y = DS1.Staging(0).S(i2).SurfaceR(2).Y
                DS1.SlopeSR(0).RPfinish.X = DS1.SlopeSR(0).RPstart.X
                DS1.SlopeSR(0).RPfinish.Y = DS1.ProjectInfo.Bottom
                DS1.SlopeSR(0).xL = 0 + DS1.SlopeSR(0).RPstart.X / 2
                DS1.SlopeSR(0).xR = DS1.SlopeSR(0).xL + DS1.SlopeSR(0).RPstart.X
                DS1.SlopeSR(0).UseRadiiPoints = True
            Else

                i2 = DS1.GetNumberOfStages
                DS1.SlopeSR(0).RPstart.X = DS1.Staging(0).S(i2).SurfaceR(2).X
                DS1.SlopeSR(0).RPstart.Y = DS1.Staging(0).S(i2).SurfaceR(2).Y
                DS1.SlopeSR(0).RPfinish.X = DS1.SlopeSR(0).RPstart.X
                DS1.SlopeSR(0).RPfinish.Y = DS1.ProjectInfo.Bottom
                DS1.SlopeSR(0).xL = 0 + DS1.SlopeSR(0).RPstart.X / 2
                DS1.SlopeSR(0).xR = DS1.SlopeSR(0).xL + DS1.SlopeSR(0).RPstart.X

                DS1.SlopeSR(0).UseRadiiPoints = True

            End If
        End If
        ' Without a wall, a surcharge is placed on the crest in an extra stage, inset from both
        ' crest corners.
        If embT.UseWall = False AndAlso embT.SurchargeType > 0 Then
            DS1.AddStage(P3, "")
            Dim iSt = DS1.GetNumberOfStages
            Dim Xval As Double = 1.0
            ' The inset is 1.0 in unit system 1 and 0.5 in higher unit systems.
            If DS1.ProjectInfo.UnitSystem > 1 Then Xval = 0.5
            Dim iL = DS1.Staging(0).S(iSt).SurfaceL.GetUpperBound(0) - 1
            Dim PtL As Dpoint = DS1.Staging(0).S(iSt).SurfaceL(iL)
            PtL.X += Xval
            Dim PtR As Dpoint = DS1.Staging(0).S(iSt).SurfaceR(1)
            PtR.X -= Xval
            ' Type 1 adds a surface surcharge of qSur between the inset corners. Type 2 adds a
            ' train load whose width is the inset crest width. Any other type adds the stage with
            ' no load.
            Select Case embT.SurchargeType
                Case 1

                    DeepCommandCenter.AddNewSurfaceSurcharge(DS1.Surcharges, PtL.X, PtL.Y,
                                                             PtR.X,
                                                             PtR.Y, embT.qSur, 0, DS1, iSt)
                Case 2

                    DeepCommandCenter.AddNewTrainLoad(DS1, iSt,
                        0, P3,
                        PtR.X - PtL.X,
                        embT.NoTracks)
            End Select

        End If

        ' The top of the model and the display are raised by 10, leaving room above the added
        ' fill.
        DS1.ProjectInfo.Top += 10
        DS1.MyInfo.Top += 10

        Return DS1
    End Function
    ''' <summary>
    ''' Sums Stage_Duration over stages 0 to MyN inclusive, with MyN capped at GetNumberOfStages so
    ''' that the index stays in range.
    ''' </summary>
    Public Function TotalStageDuration(ByRef MyN As Integer) As Double
        Dim TTime As Integer
        For i = 0 To Math.Min(GetNumberOfStages, MyN)
            TTime += Staging(0).S(i).Stage_Duration
        Next
        Return TTime
    End Function
    ''' <summary>
    ''' Sums Stage_Duration from stage MyN1 to MyN2 inclusive, both capped at GetNumberOfStages. If
    ''' MyN1 is greater than MyN2 the loop does not run, and 0 is returned.
    ''' </summary>
    Public Function TotalStageDuration(ByRef MyN1 As Integer, ByRef MyN2 As Integer) As Double
        Dim i1, i2 As Integer
        Dim TTime As Integer
        i1 = Math.Min(GetNumberOfStages, MyN1)
        i2 = Math.Min(GetNumberOfStages, MyN2)
        For i = i1 To i2
            TTime += Staging(0).S(i).Stage_Duration
        Next
        Return TTime
    End Function

End Class


End Module
