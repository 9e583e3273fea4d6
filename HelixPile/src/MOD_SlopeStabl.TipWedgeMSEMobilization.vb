' Runs limit-equilibrium slope analyses for one trial surface and, for MSE walls, sweeps circular
' surfaces that end at reinforcement levels to gauge how much reinforcement force is mobilized.
' The tip-wedge routine sets options from the search type and builds slices. It applies vertical
' slice loads and an axial line load at the wall point. For combination or helix-wall searches it
' also adds nail, facing, reinforcement and lateral loads before solving with Morgenstern-Price.
' The MSE entry point passes each flagged stage to the stage routine, which generates candidate
' circles, runs each through AnalyzeSlopeStabilityCaseMSE_LE and then records each support's peak
' mobilization.
Partial Module MOD_SlopeStabl
    Partial Class SlidingSurface


        ''' <summary>
        ''' Each call overwrites R, Act_Angle, Pas_Angle and DR_Side on the instance before building
        ''' slices, so one SlidingSurface object describes one trial surface at a time. This method
        ''' only switches option flags on and never clears them.
        ''' </summary>
        Sub AnalyzeSlopeStabilityCaseTipWedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MOB_FACTOR_NAILS As Double, ByRef NailsAreInteresectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef OptForceCustomSurface As Boolean, ByRef Paxial As Double, ByRef xWall As Double, ByRef zWall As Double, ByRef p3 As Project3D_Deep)

            Dim ApplyRC_efficiency As Boolean = True
            Dim IsDeepFoundationBase As Boolean

            Dim SLOPECODE As General_SoilCode = New General_SoilCode(0)
            SLOPECODE.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, IsDeepFoundationBase)

            Dim IsReinforcedConcreteSection As Boolean = False


            ' Reset to 1.0 so that FSrot is scaled only when the rebalance step at the end
            ' actually runs for this surface.
            MP_CorrectionFactorUnblancedX = 1.0

            Select Case SS.Type
                Case SlopeSearchType.SoilMobilization
                    OptionCalculateExternalMoments = True

                Case SlopeSearchType.Combination, SlopeSearchType.HelixWall
                    OptionIncludeWaterOnSides = True
                    OptionIncludeMomentsOnLoads = True

                Case SlopeSearchType.TipWedgeAnalysis
                    OptionCalculateExternalMoments = True
            End Select

            Me.R = R
            Me.Act_Angle = AngleAct
            Me.Pas_Angle = AnglePas
            Me.DR_Side = DR_Side

            ' SetSlices receives OptionIncludeWaterOnSides, so the type-dependent options above
            ' must be set before this call.
            SetSlices(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode,
                               PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, False, 1.0, OptForceCustomSurface, ApplyRC_efficiency, p3, False)

            ' Vertical slice loads use the instance's out-of-plane limits YlimMIN and YlimMax; the
            ' y3Dmin and y3Dmax arguments feed only the lateral load step further down.
            Qy_Slice(MyN, YlimMIN, YlimMax, Me, SS, DS, SLOPECODE, DR_Side, 0, False, 1.0, IsDeepFoundationBase, SLP, p3)


            'External Moments Loads 
            Dim LLL As LineLoad = New LineLoad()
            ' A single line load, sized for the stage, carries Paxial as a vertical force at
            ' (xWall, zWall) for stage MyN only; X is set once for the whole load rather than per
            ' stage.
            RedimLineLoad(LLL, MyN)

            LLL.IsActive(MyN) = True
            LLL.Pz(MyN) = Paxial

            LLL.X = xWall
            LLL.Z(MyN) = zWall
            Qy_LineLoad(MyN, LLL, DS, Me, 1.0, p3)
            'End of Qmoments section


            'External Water Loads (outside soil loads beyond areas defined by borings 
            Select Case SS.Type

                ' Only combination and helix-wall searches go on to nail and reinforcement loads
                ' and a Morgenstern-Price solution; for mobilization and tip-wedge types the
                ' method ends after slices and vertical loads.
                Case SlopeSearchType.Combination, SlopeSearchType.HelixWall
                    ' Helix-wall surfaces are handed to the solver as reinforced-concrete
                    ' sections.
                    If SS.Type = SlopeSearchType.HelixWall Then IsReinforcedConcreteSection = True
                    MP_CalculateMXwater(Me)
                    ' With the available-shear method, earlier mobilized-shear results are reset,
                    ' nail forces are placed from mobilized shear, and then that shear is
                    ' calculated; otherwise nail forces are placed directly.
                    If SS.UseAvailableNailShearMethod = True Then
                        MP_ResetMobShearResults(Me)
                        MP_PlaceSoilNailFxFyMXY_MobilizedShear(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, MOB_FACTOR_NAILS, NailsAreInteresectedB, p3)
                        MP_MobShearCalculate(Me)
                    Else
                        MP_PlaceSoilNailFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, MOB_FACTOR_NAILS, NailsAreInteresectedB, p3)
                    End If

                    MP_PlaceSoilNailFacingFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS)
                    MP_PlaceSoilReinforcementsFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, p3, UseSlopeCodeB)

                    MP_LoadsAddQX_MFX_TipWedgeAnalysis(MyN, DR_Side, DS.LineLoads, DS.Surcharges, Slices, DS, SLOPECODE,
                        IsDeepFoundationBase, 0, SLP, y3Dmin, y3Dmax, p3.Footings, p3)

                    ReduceSliceBaseParametersForCombinationFS_RES(Slices, DS, MyN, tempUserCode, IsDeepFoundationBase, SLOPECODE) 'need to use combination equations wit lateral effective stress as well as resisting force friction for FSmob calcs
                    Slope_MorgensternPrice(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, IsReinforcedConcreteSection)


                    ' The rebalance runs only outside the available-shear method, and only when a
                    ' rotational FS exists and nail force corrections are enabled. The factor,
                    ' found with tolerance 0.05, scales FSrot: a factor of 0.95 turns FSrot 1.40
                    ' into 1.33.
                    If SS.UseAvailableNailShearMethod = False Then
                        If FSrotExists = True And SS.MP_ApplyForceCorrectionsForNails = True Then
                            MP_CorrectionFactorUnblancedX = CorrectionRebalanceSliceForceBalanceX(Slices, 0.05, DS.ProjectInfo)
                            FSrot *= MP_CorrectionFactorUnblancedX
                        End If
                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Returns without doing anything when the section has no reinforcement supports or MSE is
        ''' disabled.
        ''' </summary>
        Shared Sub AnalyzeSlopeStabilityMobilizationMSE_LEM(ByRef DS As DesignSection, ByRef MyB As Boring,
                                           ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode,
                                                  ByRef UserSoilCodeIndex As Integer)

            If DS.HasSoilReinforcementSupports() = False Then Return
            If EnableMSE = False Then Return

            ' Cleared once per call, so the stored searches cover only the stages analyzed in this
            ' call.
            DS.Results.MSE_LEM_Searches.Clear()
            ' The loop includes GetNumberOfStages itself. Only stages flagged
            ' MSE_ExamineLEMmobilization in the first staging entry are analyzed.
            For MyN As Integer = 0 To DS.GetNumberOfStages()


                If DS.Staging(0).S(MyN).MSE_ExamineLEMmobilization = False Then Continue For

                AnalyzeSlopeStabilityMobilizationMSE_LBASE(DS, MyB, MySoils, P3, tempUserCode, UserSoilCodeIndex, MyN)



            Next

        End Sub


        ''' <summary>
        ''' For each reinforcement support in the stage, builds circles that run from a lower end
        ''' point at or between reinforcement levels up to ground points. The ground points are
        ''' stepped outward beyond the reinforcement, and each circle is analyzed against the
        ''' stage's target FS. Afterwards the routine stores each support's largest mobilized value.
        ''' </summary>
        Shared Sub AnalyzeSlopeStabilityMobilizationMSE_LBASE(ByRef DS As DesignSection, ByRef MyB As Boring,
                                           ByRef MySoils As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode,
                                                  ByRef UserSoilCodeIndex As Integer, ByRef MyN As Integer)

            'Simplified search procedure: fB mobilization is defined
            'at end of continuous reinforcement set
            Dim RadiiMultipliers As New List(Of Integer):
            ' These multipliers, with elevation -100000 (far below any practical ground level), go
            ' to ReturnSupportListAboveElevation. In the returned list, index 0 sets the top
            ' elevation and the last index sets the side and the bottom elevation.
            RadiiMultipliers.Add(8)
            RadiiMultipliers.Add(9)
            RadiiMultipliers.Add(10)

            Dim ReinSupportsToConsider As New List(Of Integer)
            ReinSupportsToConsider = DS.ReturnSupportListAboveElevation(-100000, RadiiMultipliers, MyN)

            If ReinSupportsToConsider.Count = 0 Then Return 'NOTHING TO PROCESS

            Dim MSE_LEM_Mobresults As New MSE_LEM_MobResultsHolder With {.MyN = MyN}

            'BASIC PARAMETERS
            Dim LoadCase As Integer = UserSoilCodeIndex

            ' The stage's target FS is passed into every trial analysis.
            Dim TargetFS As Double = DS.Staging(0).S(MyN).MSE_LEMmob_FS


            Dim LastReinforcementIndex As Integer = ReinSupportsToConsider.Count() - 1

            ' Despite its name, WallIndex holds the DR_Side of the last support's wall. Its sign
            ' picks the search side and, through the loop Step, the direction GX moves.
            Dim WallIndex As Integer = DS.Staging(DS.Supports(ReinSupportsToConsider(LastReinforcementIndex)).WallIndex).S(MyN).DR_Side
            Dim LimitsSurface As New SlidingSurface
            ' Out-of-plane limits come from a temporary surface built for the first staging wall
            ' and the first slope search.
            LimitsSurface.SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, DS.SlopeSR(0), P3)

            Dim YlimMIN As Double = LimitsSurface.YlimMIN
            Dim YlimMax As Double = LimitsSurface.YlimMax

            Dim Xbnd() As Double = Nothing
            Dim Ybnd() As Double = Nothing
            ' The ground profile is used to find the ground elevation at each trial exit X.
            SetGroundSurfaceArray(MyN, DS, Xbnd, Ybnd, True)

            Dim MINsupportAll As Integer = ReinSupportsToConsider.Count() - 1

            ' The horizontal extent of the reinforcement is the minimum and maximum over both the
            ' head X and the end point X of every support.
            Dim MinimumLeft As Double = DS.Supports(ReinSupportsToConsider(0)).X
            Dim minimumRight As Double = MinimumLeft

            Dim TopELac As Double = DS.Staging(DS.Supports(ReinSupportsToConsider(0)).WallIndex).S(MyN).WallTopActive
            Dim BottomELac As Double = DS.Staging(DS.Supports(ReinSupportsToConsider(LastReinforcementIndex)).WallIndex).S(MyN).WallBottomActive

            For Each tS As Integer In ReinSupportsToConsider
                MinimumLeft = Math.Min(MinimumLeft, DS.Supports(tS).X)
                minimumRight = Math.Max(minimumRight, DS.Supports(tS).X)

                MinimumLeft = Math.Min(MinimumLeft, DS.Supports(tS).GetEndPoint().X)
                minimumRight = Math.Max(minimumRight, DS.Supports(tS).GetEndPoint().X)

            Next

            ' Spacing between trial exit points; it is 0.25 when UnitSystem exceeds 1.
            Dim StartOffsetSearch As Double = 0.5
            If DS.ProjectInfo.UnitSystem > 1 Then StartOffsetSearch = 0.25

            Dim XendSearch As Double
            ' The search reaches past the reinforcement by the active wall height. Example:
            ' supports spanning X 2 to 10, top 20 and bottom 12 on the left side give XendSearch =
            ' 2 - 8 = -6.
            If WallIndex <= 0 Then
                XendSearch = MinimumLeft - (TopELac - BottomELac)
            Else
                XendSearch = minimumRight + (TopELac - BottomELac)
            End If

            'setup search
            Dim SS As New SlopeSearch()
            ' The settings below are made on the new SS object. Each trial circle later overwrites
            ' rSingle, Xc, Yc and DX on it.
            CopySlopeSearch(DS.SlopeSR(0), SS, True)

            SS.Type = SlopeSearchType.SoilMobilization
            SS.IncludeAct = False
            SS.IncludePas = False
            SS.UseExactRadius = True
            SS.UseSingleRadius = True
            SS.UseBlockAnalysis = False
            SS.UseUserSurface = False
            SS.UseRadiiPoints = False

            'search solely for slope cuts at end of reinforcement 

            Dim UseMidPoint As Boolean = DS.Staging(0).S(MyN).MSE_LEMmob_UseMidPoint

            Dim MyFS As Double
            Dim CountSearches As Integer = -1
            ' Fractions of the chord's smaller side by which the circle's middle point bulges off
            ' the chord; each exit point is tried with all three.
            Dim FS_HOR As New List(Of Double)
            FS_HOR.Add(0.025)
            FS_HOR.Add(0.05)
            FS_HOR.Add(0.1)
            For i As Integer = 0 To LastReinforcementIndex
                Dim tS As Support = DS.Supports(ReinSupportsToConsider(i))
                ' For the last support, the lower end sits at the support X and the active wall
                ' bottom.
                Dim LocateYcutWall As Double = DS.Staging(tS.WallIndex).S(MyN).WallBottomActive 'EL of the bottom of wall

                Dim SearchXcenter As Double = tS.X
                Dim SearchYcenter As Double = LocateYcutWall
                Dim LookUphoriZ As Double
                Dim ThisWallIndex As Integer = tS.WallIndex

                ' For other supports, the lower end sits 0.01 above the next support. With
                ' UseMidPoint and both supports on one wall, it sits halfway between the two.
                ' ThisWallIndex switches to the next support's wall, whose surface sets the start
                ' X.
                If i < LastReinforcementIndex Then
                    Dim tS2 As Support = DS.Supports(ReinSupportsToConsider(i + 1))
                    SearchYcenter = tS2.Z + 0.01
                    SearchXcenter = tS2.X
                    If UseMidPoint = True AndAlso DS.Supports(ReinSupportsToConsider(i + 1)).WallIndex = tS.WallIndex Then
                        SearchXcenter = 0.5 * (tS.X + tS2.X)
                        SearchYcenter = 0.5 * (tS.Z + tS2.Z)
                    End If

                    ThisWallIndex = tS2.WallIndex


                Else
                    i = LastReinforcementIndex

                End If

                ' The first exit X lies just past the wall's ground surface point on the search
                ' side, pushed further by 10% of the height from the lower end to that surface.
                ' Example: surface at X 0, EL 20, lower end EL 12, step 0.5 gives a start of 0 -
                ' 0.5 - 0.8 = -1.3.
                LookUphoriZ = SearchXcenter + StartOffsetSearch
                Dim DeltaY As Double
                If WallIndex <= 0 Then
                    DeltaY = DS.Staging(ThisWallIndex).S(MyN).GetSurfaceELleft() - SearchYcenter
                    LookUphoriZ = DS.Staging(ThisWallIndex).S(MyN).GetSurfaceELleftX() - StartOffsetSearch - DeltaY * 0.1
                Else
                    DeltaY = DS.Staging(ThisWallIndex).S(MyN).SurfaceR(0).Y - SearchYcenter
                    LookUphoriZ = DS.Staging(ThisWallIndex).S(MyN).SurfaceR(0).X + StartOffsetSearch + DeltaY * 0.1
                End If


                ' GX marches toward XendSearch in steps of StartOffsetSearch, signed by WallIndex.
                For GX As Double = LookUphoriZ To XendSearch Step WallIndex * StartOffsetSearch
                    For Each FSIter As Double In FS_HOR

                        Dim SLIDINGSURFACE2 As New SlidingSurface
                        SLIDINGSURFACE2.DR_Side = WallIndex
                        Dim SLP_P1 As New SlopePoint

                        Dim zLine1 As Integer = 0
                        Dim GY As Double
                        ' A candidate is built only where the ground elevation at GX is found and
                        ' lies above the lower end.
                        If Find_VALatX(Xbnd, Ybnd, GX, GY, zLine1) = True Then
                            Dim DeltaY2 As Double = Math.Max(GY - SearchYcenter, 0)
                            If DeltaY2 > 0 Then

                                Dim MidNode As New Node3D


                                ' The chord angle is turned a quarter turn, in a direction set by
                                ' the side, so the middle point is pushed perpendicular to the
                                ' chord.
                                Dim ThetaREF = FindAnglefromX(SearchXcenter, SearchYcenter, GX, GY)
                                If WallIndex <= 0 Then
                                    ThetaREF += -0.5 * Math.PI
                                Else
                                    ThetaREF += 0.5 * Math.PI
                                End If

                                ' The middle point starts at the chord midpoint. Example: lower
                                ' end (0,0), exit (10,8) and fraction 0.05 give midpoint (5,4) and
                                ' DeltaL = min(10,8) × 0.05 = 0.4.
                                MidNode.X = 0.5 * (SearchXcenter - GX) + GX
                                MidNode.Y = GY - 0.5 * (GY - SearchYcenter)
                                Dim DeltaL As Double = Math.Min(Math.Abs(GX - SearchXcenter), Math.Abs(GY - SearchYcenter)) * FSIter
                                MidNode = MidNode.OffsetNode(DeltaL, ThetaREF, 0.0)

                                Dim RadiusLL As Double
                                Dim Xcc, YCC As Double

                                ' The radius is recomputed as the distance from the found center
                                ' to the lower end; a NaN result drops this candidate.
                                Circle_FindRadiusAndCenterFrom3Points(SearchXcenter, SearchYcenter, GX, GY, MidNode.X, MidNode.Y, RadiusLL, Xcc, YCC)

                                RadiusLL = Math.Sqrt((Xcc - SearchXcenter) ^ 2 + (YCC - SearchYcenter) ^ 2)

                                If Double.IsNaN(RadiusLL) Then Continue For

                                SLP_P1.X = Xcc
                                SLP_P1.Y = YCC

                                SS.rSingle = RadiusLL
                                SS.Xc = Xcc
                                SS.Yc = YCC

                                SS.DX = DS.SlopeSR(0).DX

                                ' The slice width is capped at a third of the horizontal span: a
                                ' span of 1.2 gives DX of at most 0.4, so there are about three or
                                ' more slices across the surface.
                                SS.DX = Math.Min(DS.SlopeSR(0).DX, Math.Abs(GX - SearchXcenter) / 3)


                                SLIDINGSURFACE2.DR_Side = WallIndex
                                Dim YCut1 As Double = GY
                                Dim YCut2 As Double = SearchYcenter
                                ' Orders the cut elevations to match the call below, which passes
                                ' the smaller X with YCut1. On the left side the exit point lies
                                ' left of the lower end; on the right side it lies right.
                                If WallIndex > 0 Then
                                    YCut1 = SearchYcenter
                                    YCut2 = GY
                                End If

                                Dim UseMinimumActivePasParameters As Boolean = False

                                Dim CustomFailureSurface As New ModBorings.SurfaceLine


                                ' Each trial runs inside Try. An exception drops that candidate
                                ' silently, while CountSearches still counts the attempt.
                                Try
                                    CountSearches = CountSearches + 1
                                    SLIDINGSURFACE2.AnalyzeSlopeStabilityCaseMSE_LE(MyN, DS, tempUserCode, WallIndex, MyB, MySoils, SS,
                 SLP_P1, RadiusLL, ThisWallIndex, LoadCase, Xbnd, Ybnd, DS.UseCustomLineMode, Nothing, Nothing, 0.0, 0.0, CustomFailureSurface, False, YlimMIN, YlimMax, 1.0,
                 UseMinimumActivePasParameters, Nothing, False, False, Nothing, False,
                P3.WallSections, P3, TargetFS, Math.Min(GX, SearchXcenter), YCut1, Math.Max(GX, SearchXcenter), YCut2)
                                    ' Trial surfaces are kept in the results holder only when the
                                    ' section stores MSE LEM searches.
                                    If DS.StoreMSELEMsearches Then
                                        MSE_LEM_Mobresults.MSE_SlopeSearches.Add(SLIDINGSURFACE2)
                                    End If


                                Catch ex As Exception
                                End Try


                            End If
                        End If
                    Next
                Next
            Next


            ' After all circles, each support's MobLEmax for this stage becomes the largest entry
            ' of its MobLE array; on an error the value is left as it was.
            For Each tS As Integer In ReinSupportsToConsider

                Dim tSUPP As Support = DS.Supports(tS)
                Try
                    tSUPP.SoilReinfResults(MyN).MobLEmax = Mod_Math.Array_FindMax(tSUPP.SoilReinfResults(MyN).MobLE)

                Catch ex As Exception
                End Try
            Next


            ' The holder is added whenever storing is on, even if no trial surface was kept.
            If DS.StoreMSELEMsearches Then
                DS.Results.MSE_LEM_Searches.Add(MSE_LEM_Mobresults)
            End If

        End Sub


    End Class

End Module
