' Evaluates trial slip surfaces for slope stability and keeps the weakest one. A candidate
' polyline is first screened by angle limits at its interior points. It is then analysed by
' AnalyzeSlopeStabilityCase, which builds slices, applies loads, supports, nails, reinforcements
' and walls, and calls the Bishop, Morgenstern-Price (plain or Janbu-style) or Ordinary solver.
' That solver leaves FSrot on the instance. ExamineSlidingSurfaceToExistingAuto compares FSrot
' with the best value so far, so the analysis must finish before FSrot is read. A separate routine
' extends the end segments of an initial line until they meet the ground profile.
Imports HelixPile.ModBorings
Imports HelixPile.MODgraphs

Partial Module MOD_SlopeStabl


#Region "CLASSES"

    'class for critical surface search output
    Partial Class SlidingSurface
        ''' <summary>
        ''' Sum of MexternalLOADS and MexternalEQK, assigned only when
        ''' OptionCalculateExternalMoments is set (the Bishop and Ordinary paths).
        ''' </summary>
        Public Mexternal As Double
        ''' <summary>
        ''' Line-load and surcharge moment from MQX_Loads; the Bishop and Ordinary paths then add
        ''' the first-slice water moment times F_WaterDR.
        ''' </summary>
        Public MexternalLOADS As Double
        ''' <summary>
        ''' Seismic moment from M_seismic_AX scaled by F_EQ; assigned only when the stage has EQ_Use
        ''' set.
        ''' </summary>
        Public MexternalEQK As Double
        ''' <summary>
        ''' Accumulates the support moment plus soil nails, nail facings and soil reinforcement, the
        ''' last scaled by the nail mobilization factor.
        ''' </summary>
        Public MexternalSupports As Double
        ''' <summary>
        ''' Resisting moment of walls from MresistWalls, which also fills FXresistWalls through its
        ''' ByRef argument.
        ''' </summary>
        Public MexternalWalls As Double
        Public FXresistWalls As Double

        ''' <summary>
        ''' The option flags are set per solver type in AnalyzeSlopeStabilityCase and are only ever
        ''' set to True there.
        ''' </summary>
        Public OptionIncludeWaterOnSides As Boolean
        Public OptionIncludeMomentsOnLoads As Boolean
        Public OptionCalculateExternalMoments As Boolean

        ''' <summary>
        ''' Copied from the AngleAct and AnglePas arguments at the start of each analysis.
        ''' </summary>
        Public Act_Angle As Double
        Public Pas_Angle As Double

        ''' <summary>
        ''' Reset to 1 on every analysis and replaced by the force-rebalance factor on the
        ''' Morgenstern-Price paths, where it also multiplies FSrot.
        ''' </summary>
        Public MP_CorrectionFactorUnblancedX As Double


        ''' <summary>
        ''' Checks only the interior points, indices 1 to upper bound minus 1, and stops at the
        ''' first point that fails. A 5-point surface (upper bound 4) tests points 1, 2 and 3, while
        ''' a 2-point surface runs no test and passes. The values 185 and 120 are passed through
        ''' unchanged to the point check.
        ''' </summary>
        Shared Function SlopeSurfaceMeetsAngleLimitCriteria(ByRef customSL1 As SurfaceLine, ByRef Xground() As Double, ByRef zground() As Double, ByRef SL As SlopeSearch) As Boolean


            For i = 1 To customSL1.PT.GetUpperBound(0) - 1
                If Not CheckSurfaceIsReasonableSpecificPoint(customSL1, Xground, zground, i, SL, 185, 120) Then Return False
            Next
            Return True

        End Function

        ''' <summary>
        ''' Builds a trial surface between xsl1 and xsr1, analyses it and, when its FSrot is lower
        ''' than tempFS1, updates tempFS1 and CustomSL1 in place for the caller. The result is False
        ''' when the surface fails the angle check or the analysis returns a negative code;
        ''' otherwise it is whether generation succeeded. For example, with tempFS1 = 1.40 and FSrot
        ''' = 1.20, tempFS1 becomes 1.20 and sg1 is copied out.
        ''' </summary>
        Function ExamineSlidingSurfaceToExistingAuto(ByRef MyN As Integer, ByRef tempFS1 As Double, ByRef CustomSL1 As SurfaceLine, ByRef xsl1 As Double, ByRef xsr1 As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef SLPt As SlopePoint, ByRef rc As Double, ByRef PwedgeLT As Dpoint, ByRef PwedgeRT As Dpoint, ByRef AngleACT As Double, ByRef AnglePAS As Double, ByRef NailsAreIntersectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep) As Boolean

            Dim sg1 As New SurfaceLine
            Dim MExists As Boolean = GenerateReasonableCustomSurfaceNew(MyN, DS, xsl1, xsr1, sg1, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, P3)

            ' The angle screen runs before MExists is examined, so a rejected surface returns
            ' False whatever generation reported. Return 0 converts to False.
            If Not SlopeSurfaceMeetsAngleLimitCriteria(sg1, Xground, Zground, SL) Then Return 0

            If MExists Then

                Dim RESULT As Integer = AnalyzeSlopeStabilityCase(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLPt, rc, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, PwedgeLT, PwedgeRT, AngleACT, AnglePAS, sg1, UseSlopeCodeB, y3Dmin, y3Dmax, 1, NailsAreIntersectedB, RPTL, UseRPTL, True, MyScratch, OptRecordScratch, P3.WallSections, P3)
                ' A negative result comes from a slice with negative height and marks the surface
                ' as unusable.
                If RESULT < 0 Then Return 0
                Dim Trot As Double = Me.FSrot
                ' A strict comparison keeps the earlier surface when two factors of safety are
                ' equal.
                If Trot < tempFS1 Then
                    tempFS1 = Trot
                    Call sg1.Copy(sg1, CustomSL1)
                End If

            End If

            Return MExists

        End Function

        ''' <summary>
        ''' Moves the end points of a copy of CS onto the ground profile. With three or more points
        ''' (n &gt; 1), both ends are extended. With two points (n = 1), only the end selected by
        ''' DR_SIDE changes: -1 for the start, 1 for the end, and any other value leaves the copy as
        ''' is. A single point (n = 0) returns the copy unchanged. The result is Nothing when CS has
        ''' no points or an end can meet the ground neither way.
        ''' </summary>
        Function GenerateSlidingSurfaceFromInitialLine(ByRef CS As SurfaceLine, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef DR_SIDE As Integer) As SurfaceLine

            If CS.PT Is Nothing Then Return Nothing

            Dim myGS As SurfaceLine
            Dim groundX() As Double, groundY() As Double

            ' Ground profile arrays used by both the line intersection and the vertical fallback.
            SetGroundSurfaceArray(MyN, DS, groundX, groundY, True)
            CS.Copy(CS, myGS)


            Dim i, n As Integer, m, XL As Double, YL As Double
            Dim result As Boolean

            'first try line intersection 
            'if not, then go vertical
            n = CS.PT.GetUpperBound(0)
            If n > 1 Then
                i = 0
                ' Slope of the first segment; the segment through points 0 and 1 is extended from
                ' point 0 to meet the ground.
                m = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                result = Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, m, XL, YL, groundX, groundY, True)
                If result Then
                    'found intersection
                    myGS.PT(i).X = XL
                    myGS.PT(i).Y = YL
                Else
                    ' Fallback at the point's own X, the vertical option; when the ground has no
                    ' value there, the whole surface is abandoned.
                    If Not Find_VALatX(groundX, groundY, myGS.PT(i).X, myGS.PT(i).Y, 0) Then
                        'cannot intersect
                        Return Nothing
                    End If
                End If


                ' Same test for the last segment, through points n-1 and n, writing the result
                ' into point n.
                i = n - 1
                m = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                result = Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, m, XL, YL, groundX, groundY, True)
                If result Then
                    'found intersection
                    myGS.PT(n).X = XL
                    myGS.PT(n).Y = YL
                Else
                    If Not Find_VALatX(groundX, groundY, myGS.PT(n).X, myGS.PT(n).Y, 0) Then
                        'cannot intersect
                        Return Nothing
                    End If
                End If

            ElseIf n = 1 Then

                ' A two-point line has a single segment, so DR_SIDE picks which end is moved to
                ' the ground.
                Select Case DR_SIDE
                    Case -1

                        i = 0
                        m = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                        result = Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, m, XL, YL, groundX, groundY, True)
                        If result Then
                            'found intersection
                            myGS.PT(0).X = XL
                            myGS.PT(0).Y = YL
                        Else
                            If Not Find_VALatX(groundX, groundY, myGS.PT(0).X, myGS.PT(0).Y, 0) Then
                                'cannot intersect
                                Return Nothing
                            End If
                        End If

                    Case 1

                        i = n - 1
                        m = (CS.PT(i + 1).Y - CS.PT(i).Y) / (CS.PT(i + 1).X - CS.PT(i).X)
                        result = Find_Line_SurfaceIntersection(CS.PT(i).X, CS.PT(i).Y, m, XL, YL, groundX, groundY, True)
                        If result Then
                            'found intersection
                            myGS.PT(n).X = XL
                            myGS.PT(n).Y = YL
                        Else
                            If Not Find_VALatX(groundX, groundY, myGS.PT(n).X, myGS.PT(n).Y, 0) Then
                                'cannot intersect
                                Return Nothing
                            End If
                        End If

                End Select

            End If


            Return myGS

        End Function

        ''' <summary>
        ''' Runs one full analysis of the current slice set and leaves the factor of safety in FSrot
        ''' and the moment terms in the fields. It returns 0, or -1 when any slice has negative
        ''' height. Even in that case the analysis still runs to the end, and the caller is left to
        ''' discard it.
        ''' </summary>
        Function AnalyzeSlopeStabilityCase(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MOB_FACTOR_NAILS As Double, ByRef NailsAreInteresectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef OptForceCustomSurface As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef WallSections() As MOD_Walls.Wall, ByRef P3 As Project3D_Deep) As Integer

            Dim result As Integer = 0
            Dim UseSeismicOnly As Boolean
            Dim userC1 As New General_SoilCode(0)
            ' Builds a one-entry code from the selected load case; the same call also sets
            ' UseSeismicOnly, which later load routines read.
            userC1.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, UseSeismicOnly)
            Dim M_factor_Nails As Double = MOB_FACTOR_NAILS

            Dim MakeCombinedSupportBar As Boolean = False
            MP_CorrectionFactorUnblancedX = 1

            Dim UseSurfaceSoilsOnly As Boolean = True

            ' Nail result storage is sized by nail count minus one, and only when it has not been
            ' allocated yet.
            If DS.SoilNails.Count > 0 Then
                If NailForcesMOB Is Nothing Then
                    Call ResizeNailResults(DS.SoilNails.Count - 1, True)
                End If
            End If

            ' Bishop and Ordinary use external moments; the Morgenstern-Price types instead place
            ' forces on slices and add water on slice sides and moments from loads.
            Select Case SS.Type


                Case SlopeRotMethod.Bishop

                    OptionCalculateExternalMoments = True
                    OptionIncludeWaterOnSides = True

                Case SlopeRotMethod.MP_Janbu
                    OptionIncludeWaterOnSides = True
                    OptionIncludeMomentsOnLoads = True
                Case SlopeRotMethod.MP

                    OptionIncludeWaterOnSides = True
                    OptionIncludeMomentsOnLoads = True

                Case SlopeRotMethod.Ordinary

                    OptionCalculateExternalMoments = True


            End Select


            Me.R = R
            Me.Act_Angle = AngleAct
            Me.Pas_Angle = AnglePas
            Me.DR_Side = DR_Side

            ' Slices are created here, so every later step that reads Slices or the slice geometry
            ' depends on this call.
            SetSlices(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, False, 1, OptForceCustomSurface, UseSurfaceSoilsOnly, P3, True)


            If SS.UseWavePressuresOnSurface Then
                ' Wave pressures on the surface need both the search option and a stage design
                ' method above zero.
                If DS.Staging(0).S(MyN).WaveSettings.DesignMethod > 0 Then Call ApplyWavePressuresOnSliceSurface(DS, MyN, SS)
            End If

            If HasNegativeHeight() Then
                result = -1
            End If

            ' Vertical loads on slices are applied for every solver type, using the one-entry code
            ' userC1.
            Qy_Slice(MyN,
                     YlimMIN, YlimMax, Me, SS, DS,
                     userC1, DR_Side, 0, False, 1, UseSeismicOnly,
                     SLP, P3)


            If OptionCalculateExternalMoments Then
                ' This moment block runs only for Bishop and Ordinary, because only they set
                ' OptionCalculateExternalMoments.
                MexternalLOADS = MQX_Loads(DS, MyN, userC1,
                                           Me, SLP, UseSeismicOnly, 0, False, 1,
                                           y3Dmin, y3Dmax, P3)


                If DS.Staging(0).S(MyN).EQ_Use Then
                    MexternalEQK = M_seismic_AX(Me, SLP.Y, True, DR_Side) * userC1.S(0).F_EQ
                End If

                ' Wall and support moments are kept in separate fields and are not part of
                ' Mexternal.
                Mexternal = MexternalLOADS + MexternalEQK

                MexternalWalls = MresistWalls(MyN, DR_Side, SS, Me, SLP, R, DS, FXresistWalls,
                                          tempUserCode, MyB, MySoils,
                                          UseSlopeCodeB,
                                          MyScratch, OptRecordScratch,
                                          WallSections, P3)
                MexternalSupports = Mresist_Supports(MyN, DS, DR_Side, Me, SS, SLP, MySoils, MyB,
                                                     tempUserCode, R, UseCustomLineMode, UseSlopeCodeB, P3, True)


                'includes tie back forces
                'and soil reinforcements

                Dim Mnails As Double


                ' Nail moment uses the mobilization factor passed in by the caller, which
                ' ExamineSlidingSurfaceToExistingAuto sets to 1.
                Mnails = Bishop_PlaceSoilNailFxFyMXY(Me, DS, MyN, userC1, MySoils, MyB, SS, SLP, MOB_FACTOR_NAILS, NailsAreInteresectedB, P3)

                MexternalSupports += Mnails


                Dim Mseg As Double = Mresist_SoilNailFacigns(DS, MyN, SLP, tempUserCode)
                MexternalSupports += Mseg

                Dim ResistReturn As Double
                Dim dummySR As New SoilReinforcement
                ' A throwaway SoilReinforcement instance is used only to call the calculation; its
                ' result is scaled by the nail factor before being added.
                ResistReturn = dummySR.SoilReinf_FxFyMXY(Me, DS, MyN, userC1, MySoils, MyB, SS, SLP, DR_Side, P3, UseSlopeCodeB)

                'bishop/force = counterclock

                MexternalSupports += ResistReturn * M_factor_Nails


                'results in the slice end vertical forces
                Call MomentForces_VerticalEndSoilForces(SS, DS.Staging(0).S(MyN), MyN, Me, DS.Water(0, MyN), MyB, DS.Staging(0).MyWall, MySoils, tempUserCode, DS, UseCustomLineMode, UseSlopeCodeB, SLP, DS.Staging(0).Wres, P3)

            End If


            Select Case SS.Type

                Case SlopeRotMethod.Bishop
                    ' Mexternal was summed earlier, so this water term raises MexternalLOADS only.
                    Dim mW As Double = Slope_FirstSliceWaterMoment(Me, SLP, DR_Side)

                    'bishop/force =counterclock
                    MexternalLOADS += mW * tempUserCode.S(0).F_WaterDR


                    Call Slope_Bishop(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, userC1)

                Case SlopeRotMethod.MP_Janbu, SlopeRotMethod.MP

                    If SS.Type = SlopeRotMethod.MP_Janbu Then
                        ' The Janbu variant differs from plain Morgenstern-Price only in asking
                        ' the solver for a combined support bar.
                        MakeCombinedSupportBar = True
                    End If


                    Call MP_CalculateMXwater(Me)


                    ' The mobilized-shear option swaps every placement routine for its
                    ' mobilized-shear form, after clearing earlier mobilized results.
                    If SS.UseAvailableNailShearMethod Then
                        Call MP_ResetMobShearResults(Me)

                        MP_PlaceSupportFxFyMXY_MobilizedShear(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, UseCustomLineMode, UseSlopeCodeB, P3)

                        MP_PlaceSoilNailFxFyMXY_MobilizedShear(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, MOB_FACTOR_NAILS, NailsAreInteresectedB, P3)
                        MP_PlaceSoilReinforcementsFxFyMXY_MobilizedShear(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, P3, UseSlopeCodeB)
                    Else
                        MP_PlaceSupportFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, UseCustomLineMode, UseSlopeCodeB, P3)
                        MP_PlaceSoilNailFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, MOB_FACTOR_NAILS, NailsAreInteresectedB, P3)
                        MP_PlaceSoilReinforcementsFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, P3, UseSlopeCodeB)

                    End If


                    MP_PlaceSoilNailFacingFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS)
                    Call MP_LoadsAddQX_MFX(MyN, DR_Side, DS.LineLoads, DS.Surcharges, Slices, DS, userC1, UseSeismicOnly, 0, SLP, y3Dmin, y3Dmax, P3.Footings, P3)

                    If SS.UseWavePressures And DS.Staging(0).S(MyN).WaveSettings.DesignMethod > 0 Then
                        MP_WavePressureQx_MFX(MyN, Slices, DR_Side, DS)
                    End If


                    ' Slice base parameters are reduced for the combination only on this path;
                    ' Bishop and Ordinary skip this step.
                    ReduceSliceBaseParametersForCombinationFS_RES(Slices, DS, MyN, tempUserCode,
                                                                  UseSeismicOnly, userC1)
                    'screened out in ordinary/bishop


                    MP_PlaceActiveWallFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, SLP, UseSlopeCodeB, MyScratch, OptRecordScratch, P3)



                    SetSupportElementResistances(DS.SupportElements, MyN, DS, DR_Side, Me, SS, SLP, MySoils,
                                             MyB, tempUserCode, SS.UseAvailableNailShearMethod)


                    If SS.UseAvailableNailShearMethod Then
                        ' Mobilized shear is computed after support resistances are set, because
                        ' it uses the placed forces.
                        MP_MobShearCalculate(Me)
                    End If


                    If SS.IncludeWallPulloutResistance Then
                        Call PlaceWallFZcomponentsOnSlices(MyN, Me, DS, tempUserCode)
                    End If


                    ' Needs every slice force and moment placed above; it sets FSrot and
                    ' FSrotExists.
                    Call Slope_MorgensternPrice(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, tempUserCode, MakeCombinedSupportBar)


                    If Not SS.UseAvailableNailShearMethod Then
                        If FSrotExists And SS.MP_ApplyForceCorrectionsForNails Then
                            ' With the 0.05 argument, a returned factor of 0.95 turns FSrot 1.30
                            ' into 1.235.
                            Dim relC As Double = CorrectionRebalanceSliceForceBalanceX(Slices, 0.05, DS.ProjectInfo)
                            MP_CorrectionFactorUnblancedX = relC
                            FSrot *= relC
                        End If
                    Else
                        If FSrotExists And SS.MP_ApplyForceCorrectionsForNails Then
                            ' Same correction, using the mobilized-shear balance instead of the
                            ' plain force balance.
                            Dim relC As Double = CorrectionRebalanceSliceMobShear(Slices, 0.05, DS.ProjectInfo)
                            MP_CorrectionFactorUnblancedX = relC
                            FSrot *= relC
                        End If
                    End If


                Case SlopeRotMethod.Ordinary

                    Dim Mw As Double = Slope_FirstSliceWaterMoment(Me, SLP, DR_Side)
                    ' Water moment is handled as in Bishop, added to MexternalLOADS after
                    ' Mexternal was formed.
                    MexternalLOADS += Mw * tempUserCode.S(0).F_WaterDR


                    Call Slope_Ordinary(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem, MySoils, userC1)

            End Select


            ' 0 or -1 from the negative-height check; the factor of safety itself is read from
            ' FSrot.
            Return result


        End Function

    End Class
#End Region


End Module
