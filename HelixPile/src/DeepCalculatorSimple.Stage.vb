' Runs one construction stage of the limit-equilibrium analysis for one wall and stores the
' results on the stage object MyST. It first resolves the stage's partial factors into a working
' soil code and finds the driving side. It then resets the surcharges and, when any wall is
' active, rebuilds them from line, strip, wall, train, footing, building, area, point, vehicle and
' extruded-structure sources. Each source sits in its own Try, so a failing source is only logged.
' Water and resisting earth pressures are set up next, followed by the optional conventional
' solution and the basal, circular and tip-wedge safety factors. Progress goes to the scratch
' writer, the stage XML, a text box and a progress bar, and the stage is flagged as calculated
' last.
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' MyN is the stage number and Windex the wall being analysed; the messages below treat 0
        ''' as the left wall and 1 as the right wall when DS.UseRightWall is set. Many arguments are
        ''' ByRef because the called routines write into the wall results, the stage and the design
        ''' section.
        ''' </summary>
        Public Shared Sub CalculateStage(MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyI As ProjectInformation,
                                         Windex As Integer, ByRef MySoils As List(Of Soil), tempUserCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef ImpactFromWallIndex As Integer,
                                         ByRef DS_Index As Integer, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer,
                                         ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef OptRecalcWaterAndSoilStressesB As Boolean,
                                         ByRef OptUseDistribitionAngle As Integer, ByRef MyWinst As MOD_WallResults.WallInstance, ByRef Wsec As MOD_Walls.Wall, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep)

            ' Shared counter for every loop over 3D objects below; it is still 0 when it is passed
            ' to DrivingSide.
            Dim a As Integer
            Dim StageMSG As String
            Dim MSG As String = ""
            Dim MSG_Calc As String
            ' Two-tab indent handed to the basal safety-factor routines for their message text.
            Dim MSG_Shift4 As String = vbTab & vbTab

            Dim TempUserCode As New General_SoilCode
            ' Every factor edit in this method goes to TempUserCode, the value returned by Clone,
            ' and not to the tempUserCode1 argument itself.
            TempUserCode = tempUserCode1.Clone

            ' Never assigned anything but 0 (the multiple-code branch sets it to 0 and the Integer
            ' default is also 0), so every case-shift argument below is 0.
            Dim CodeCaseShift As Integer

            ' Becomes True once any soil code supplies the factors; it gates the global multiplier
            ' adjustment and the XML soil-code table.
            Dim PropExist As Boolean = False

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("***********************************************************************************")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("***********************************************************************************")
            Try
                If DS.UseRightWall = False Then
                    StageMSG = "Start limit-equilibrium analysis, Stage No. " & CStr(MyN) & ", name: " & MyST.Name
                ElseIf Windex = 0 Then
                    StageMSG = "Start limit-equilibrium analysis, Left wall, Stage No. " & CStr(MyN) & ", name: " & MyST.Name
                ElseIf Windex = 1 Then
                    StageMSG = "Start limit-equilibrium analysis, Right wall, Stage No. " & CStr(MyN) & ", name: " & MyST.Name
                Else
                    StageMSG = "Start limit-equilibrium analysis, wall " & CStr(Windex) & "  Stage No. " & CStr(MyN) & ", name: " & MyST.Name
                End If
                MyST.MyXML.Add_SimpleText(StageMSG)
                StageMSG = StageMSG & vbCrLf

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & StageMSG)
                Update_TXTbox(TXT_MSG, StageMSG)
            Catch ex As Exception

            End Try

            'define gammaDriveEarth as FS
            Dim Gamma_DriveEarth As Double = 1.0#

            'find earth pressures
            'NOTE: obtained values are critical (active) for driving side and critical (passive) side for resting side
            Dim SoilProp_FP As Double = 1.0#
            ' All partial factors start at 1.0, so a stage with no soil code keeps unfactored
            ' values.
            Dim SoilProp_gamma_rest As Double = 1.0#
            Dim SoilProp_gammaGDSTAB As Double = 1.0#
            Dim SoilProp_EQ As Double = 1.0#
            Dim SoilProp_LPfavor As Double = 1.0#
            Dim SoilProp_LVfavor As Double = 1.0#
            ' Forced to 1.0 before the branches; neither branch below reads or sets it, so only
            ' Return_TempUserCode or the global-multiplier adjustment can change it.
            TempUserCode.S(0).F_HYDgDST = 1.0#

            ' Single-code case: factors are read from the global SoilCodes table at the stage's
            ' code index and case, e.g. index 2, case 1 reads SoilCodes(2).S(1).
            If MyST.SoilCode_Use = True And Not MyST.UseMultipleCodes Then
                Gamma_DriveEarth = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_DriveEarth
                SoilProp_gamma_rest = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_gSTAB
                SoilProp_FP = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_RES
                SoilProp_gammaGDSTAB = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_gDSTAB
                SoilProp_EQ = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_EQ
                SoilProp_LPfavor = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_LPfavor
                SoilProp_LVfavor = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_LVfavor

                ' Consequence factors come from the selected code only in this branch; otherwise
                ' TempUserCode keeps those from the clone.
                TempUserCode.ConsequenceFactors = ConsequenceFactor.CloneList(SoilCodes(MyST.SoilCode_Index).ConsequenceFactors)

                PropExist = True
            ElseIf MyST.UseMultipleCodes = True Then
                ' Multiple-code case: the factors are read from TempUserCode.S(0) itself, so the
                ' write-back that follows leaves them unchanged.
                Gamma_DriveEarth = TempUserCode.S(0).F_DriveEarth
                SoilProp_gamma_rest = TempUserCode.S(0).F_gSTAB
                SoilProp_gammaGDSTAB = TempUserCode.S(0).F_gDSTAB
                SoilProp_FP = TempUserCode.S(0).F_RES
                SoilProp_EQ = TempUserCode.S(0).F_EQ
                SoilProp_LPfavor = TempUserCode.S(0).F_LPfavor
                SoilProp_LVfavor = TempUserCode.S(0).F_LVfavor
                CodeCaseShift = 0
                PropExist = True
            End If
            ' Writes the resolved factors into case 0, which is the only case index the
            ' calculations below use. With no code selected, every factor listed here becomes 1.0.
            TempUserCode.S(0).F_gDSTAB = SoilProp_gammaGDSTAB
            TempUserCode.S(0).F_gSTAB = SoilProp_gamma_rest
            TempUserCode.S(0).F_RES = SoilProp_FP
            TempUserCode.S(0).F_DriveEarth = Gamma_DriveEarth
            TempUserCode.S(0).F_EQ = SoilProp_EQ
            TempUserCode.S(0).F_LPfavor = SoilProp_LPfavor
            TempUserCode.S(0).F_LVfavor = SoilProp_LVfavor

            ' Tested on the stage from DS.Staging(0), not on MyST. When that stage uses a single
            ' code, Return_TempUserCode refills TempUserCode for stage MyN and the design approach
            ' name and case are logged.
            If DS.Staging(0).S(MyN).SoilCode_Use = True And Not DS.Staging(0).S(MyN).UseMultipleCodes Then
                Dim INDEX1 As Integer = DS.Staging(0).S(MyN).SoilCode_Index
                Dim INDEX2 As Integer = DS.Staging(0).S(MyN).SoilCode_Case
                PropExist = True
                DS.Return_TempUserCode(MyN, 0, TempUserCode)
                MyST.MyXML.Add_SimpleText("Design approach (or LRFD combination) is used:")
                MyST.MyXML.Add_SimpleText(SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).Name & ", case " & SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).Name)
            End If

            ' Applied only after a code has supplied the factors and only when that case asks for
            ' the global multiplier in the LEM.
            If PropExist AndAlso TempUserCode.S(0).UseGlobalMultiplierInLEM Then
                TempUserCode.S(0) = AdjustSoilCaseForEffectOfActions(TempUserCode.S(0))
            End If

            'FIRST: find "driving side" at base level of wall
            '       this will governs the direction in which the wall will search for the tip critical force
            Dim DRIVING_SIDE As Integer
            Try
                ' If DrivingSide throws, DRIVING_SIDE keeps its default 0, and that 0 is what gets
                ' stored and passed to every surcharge routine.
                DRIVING_SIDE = DrivingSide(a, MyW, MyST, DS.Staging(0).S(MyN), DS.Water(Windex, MyN), MyB, MyI.UnitSystem,
                                           MySoils, TempUserCode, DS, Windex, UseCustomLineMode, MyWinst, P3)
            Catch ex As Exception
            End Try

            ' Stored on the stage because the tip-wedge check later uses its negation, the side
            ' opposite the driving side.
            MyST.DR_Side = DRIVING_SIDE
            If MyScratch IsNot Nothing Then MyScratch.WriteSoilCodeCaseTable(TempUserCode, 0)
            'add soil code to XML
            If PropExist Then
                ' The soil-code table goes to the XML only when a code was applied.
                GenerateSoilCode_toXML(TempUserCode, 0, MyST.MyXML, DS.HasSoilReinforcements, DS.HasSoilReinforcementSupports)
            End If

            If OptRecalcWaterAndSoilStressesB Then
                ' Water pressures and vertical stresses are recomputed before any surcharge is
                ' added, and only when requested.
                Call CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, MyST, DS.Staging(Windex).Water, MyB, MySoils, TempUserCode,
                                           UseCustomLineMode, Windex, MyI, MyWinst, MyScratch, P3)
            End If

            ' Runs on every path, before the surcharge block, so the stage starts from reset
            ' surcharge values even when no wall is active.
            Call Reset_Surcharges(MyN, MyW)

            'Calculate surcharge loads (working separately for each wall if indicated by the user)
            If MyST.AnyWallIsActive Then

                ' These three distribution approaches take only wall surcharges here; every other
                ' approach takes line, strip, wall and train loads in turn.
                Select Case DS.OptUseDistributionSurchargeApproachLEM
                    Case OptActiveSoilWtApprox.PoulosStrip, OptActiveSoilWtApprox.USS6_3, OptActiveSoilWtApprox.VDOE
                        Try
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.C. Wall Surcharges Calculations")
                            ' The wall-surcharge call is the same as the one in the Case Else
                            ' branch, so it runs in both branches.
                            Call Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, TempUserCode, 0, MSG, DRIVING_SIDE, False, 1.0, True, MyST.MyXML, MyScratch)
                        Catch ex As Exception
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Wall Surcharges")
                        End Try
                    Case Else
                        'Surcharge (other than negative soil arching strip loads)
                        Try
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.A. Line Surcharges Calculations")
                            ' Each source has its own Try, so an exception is logged as "No ..."
                            ' and the next source still runs.
                            Call Calculate_LineSurcharges(MyN, MyW, MyST, Windex, DS, TempUserCode, 0, MSG, DRIVING_SIDE, False, 1.0, MyST.UseElasticityRigidityEquations, MyST.MyXML, OptUseDistribitionAngle, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)
                        Catch ex As Exception
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Line Loads")
                        End Try

                        Try
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.B. Strip Surcharges Calculations")
                            Call Calculate_StripSurcharges(MyN, MyW, MyST, Windex, DS, TempUserCode, 0, MSG, DRIVING_SIDE, False, 1.0, True, False, MyST.UseElasticityRigidityEquations, True, MyST.MyXML, OptUseDistribitionAngle, MyB, MySoils, MyWinst, MyScratch, P3)
                        Catch ex As Exception
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Strip Loads")
                        End Try

                        'add negative strip loads (e.g, soil arching on white board) during active earth pressures
                        Try
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.C. Wall Surcharges Calculations")
                            Call Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, TempUserCode, 0, MSG, DRIVING_SIDE, False, 1.0, True, MyST.MyXML, MyScratch)
                        Catch ex As Exception
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Wall Surcharges")
                        End Try

                        Try
                            ' Train loads are the only source whose failure is not written to the
                            ' scratch file.
                            Call TrainLoadCalculator.CalculateTrainTrackLoads(DS.Trains, MyN, MyW, MyST, Windex, DS, TempUserCode, CodeCaseShift, MSG_Calc, DRIVING_SIDE, False, 1.0, True, MyST.MyXML, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)
                        Catch ex As Exception

                        End Try

                End Select

                'try however to load footings
                Try
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.D. Footing Stresses Calculations")
                    ' Footings are evaluated for every distribution approach, outside the Select.
                    Call Calculate_FootingStressesOnWall(P3.Footings, MyW, MyST, MyN, DS, TempUserCode, CodeCaseShift, MSG, DRIVING_SIDE, False, 1.0, Windex, MySoils, MyWinst, True, MyScratch, P3, True)
                Catch ex As Exception
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Footings are present")
                End Try

                ' MULT is reset to 1.0 for each active building before LoadFactor_Building
                ' supplies that building's factor, which then scales its surcharge.
                Dim MULT As Double = 1.0#
                Try
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.D. Building Stresses Calculations")
                    For a = 0 To P3.Buildings.Count - 1
                        ' Only buildings active in stage MyN contribute.
                        If P3.Buildings(a).IsActive(MyN) Then
                            MULT = 1.0#
                            MULT = LoadFactor_Building(MyN, P3.Buildings(a), a, DS, MyST, TempUserCode, CodeCaseShift, MSG, DRIVING_SIDE, False, 1.0, MyW)

                            MyST.MyXML.Add_SimpleText("Examine surcharges on wall from 3D building " & CStr(a) & ": " & P3.Buildings(a).Name)

                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.D." & CStr(a) & ". Building " & CStr(a) & " Stresses")

                            Calculate_BuildingSurchargeOnWall(MyN, P3.Buildings(a), P3.Buildings(a).Foot, MyW, MyB, MyST, DS, MULT, MyWinst, MyScratch, P3)

                            ' The relief-load step has its own Try, so its failure is logged and
                            ' the loop continues. A failure in Calculate_BuildingSurchargeOnWall
                            ' instead jumps to the outer Catch and skips every later building.
                            Try
                                If P3.Buildings(a).IncludeReliefLoad Then
                                    MyST.MyXML.Add_SimpleText("Consider basement volume to remove stresses from building " & CStr(a))
                                    P3.Buildings(a).CALC_BuildingReliefLoad(MyN, MyWinst, MyST, MyB, MyGWT, MyI.UnitSystem, MySoils, DS, MyW, MyScratch, P3)
                                End If
                            Catch ex As Exception
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "The building does not include Relief Load")
                            End Try
                        End If
                    Next

                Catch ex As Exception
                    ' Reached when the building loop throws; the remaining buildings are then not
                    ' applied.
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No building stresses")
                End Try

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E. Uniform Area Surcharges Calculations")
                'add uniform surcharges from 3D model
                Try

                    ' Exit Try leaves the block without logging "No ... surcharges", so a missing
                    ' collection is silent.
                    If P3.UniformAreaSurcharges Is Nothing Then Exit Try

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.1 Uniform area surcharges on wall Calculations")

                    ' Each area surcharge is placed with its index a, using the same factored code
                    ' and driving side as the other sources.
                    For a = 0 To P3.UniformAreaSurcharges.Count - 1
                        Call UniformSurcharge_PlaceToWall(MyN, P3.UniformAreaSurcharges(a), MyST, MyW, Windex, MyI.UnitSystem,
                                                          TempUserCode, CodeCaseShift, a, DS, DRIVING_SIDE, MSG, False, 1.0, P3)
                    Next
                Catch ex As Exception
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Uniform area surcharges on wall")
                End Try

                'add point loads from 3D model
                Try
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.2 Point loads on wall Calculations")
                    ' PointLoads is an array; for an empty array GetUpperBound(0) is -1 and the
                    ' loop does not run.
                    If P3.PointLoads Is Nothing Then Exit Try
                    For a = 0 To P3.PointLoads.GetUpperBound(0)
                        Call PointLoad_PlaceToWall(MyN, P3.PointLoads(a), MyST, MyW, Windex, MyI.UnitSystem,
                                                          TempUserCode, CodeCaseShift, DS, DRIVING_SIDE, MSG, a, False, 1.0, P3)
                    Next
                Catch ex As Exception
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No point loads on wall")
                End Try

                'add vehicle load from 3D model
                Try
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.3 Vehicle surcharges Calculations")
                    If P3.Vehicles Is Nothing Then Exit Try
                    ' Vehicles are placed one at a time, like point loads, with the vehicle index
                    ' passed through.
                    For a = 0 To P3.Vehicles.GetUpperBound(0)
                        Call Vehicle_PlaceQxToWall(MyN, P3.Vehicles(a), MyST, MyW, Windex, MyI.UnitSystem,
                                                   TempUserCode, CodeCaseShift, DS, DRIVING_SIDE, MSG, a, False, 1.0, P3)
                    Next

                Catch ex As Exception
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Vehicle surcharges")
                End Try

                'add Extruded Structure
                Try
                    ' A Nothing or empty list skips the block without a scratch message. Otherwise
                    ' the whole list is handed over in a single call rather than item by item.
                    If P3.ExtrudedStructures Is Nothing Then Exit Try
                    If P3.ExtrudedStructures.Count = 0 Then Exit Try

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.4 Extruded Structure Surcharge Calculations")
                    Call ExtrudedStructure.CalculateLoadsOnSection(MyN, P3.ExtrudedStructures, MyST, MyW, Windex,
                                                      TempUserCode, CodeCaseShift, DS, DRIVING_SIDE, MSG_Calc, False, 1.0, MySoils, MyScratch, P3)

                Catch ex As Exception
                    ' The failure text reuses the area-surcharge message.
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "No Uniform area surcharges on wall")
                End Try

            End If

            'Calculate Driving Water Pressures:
            Call Calculate_FShyd_SimpleFlow(MyN, MyST, MyW, MyGWT, TempUserCode.S(0), MyI, True, MyST.MyXML, DS.Staging(Windex).Water)

            ' Resisting pressures are precalculated when the preliminary Ka/Kp equations are
            ' requested, or when the drive method is forced to passive. Example: user-table Ka/Kp
            ' with a user-table friction type sets it True even if the option is off; the flag is
            ' then passed to SetUp_SPRpressures.
            Dim C_Precalculate_PassiveEarth_Water As Boolean = DS.EquationInclude.IncludePreliminaryKaKpEquations
            If MyST.Drive_PressureMethod = OptDrivePressureMethods.PASSIVE_UserTable Or MyST.Drive_PressureMethod = OptDrivePressureMethods.PASSIVE_Log_Spiral Or
        MyST.Drive_PressureMethod = OptDrivePressureMethods.PASSIVE_REINFORCED_ZONE Or
        (MyST.Drive_PressureMethod = OptDrivePressureMethods.USER_TABLES_KA_KP AndAlso MyWinst.DFrictionType = OptDfriction.USER_TABLES) Then
                C_Precalculate_PassiveEarth_Water = True
            End If

            'Calculate Resisting Earth pressures:
            Call SetUp_SPRpressures(MyN, MyW, MyST, C_Precalculate_PassiveEarth_Water, MyST.MyXML, MyWinst, P3.Soils, MyI)

            ' The conventional solution runs only when selected. Afterwards, when wall elements
            ' exist, base wall moments are spread to them from the element at index 0. A failure
            ' in that distribution is ignored.
            If DS.UseConventional Then
                Call Conventional_Method(MyN, MyW, MyST, MySP, DS.Water(Windex, MyN), MyB, MyI, Windex, MySoils,
                                     TempUserCode, DS, TXT_Up, ImpactFromWallIndex, DS_Index, CodeCaseShift, MSG,
                                     UseCustomLineMode, MyST.MyXML, MyFRM, MyWinst, DS.GetWallSection(Windex, P3), MyScratch, P3)
                Try
                    If DS.WallElements.Count > 0 Then
                        DS.WallElements(0).DistributeBaseWallMomentsToElements(DS.Staging(Windex).Wres, Windex, DS.WallElements, P3.WallSections, MyN, DS.ProjectInfo, True, True, DS, P3)
                    End If
                Catch ex As Exception
                End Try
            End If

            'Place soil pressures from various methods (e.g., modified theory of elasticity)
            Call Place_TotalSoilHorPress(DS.Staging(Windex).Wres, MyST, MyN)

            ' Wall_Length starts at 0 and is handed to both basal routines below.
            Dim Calculate_FSFlg As Boolean
            Dim Wall_Length As Double
            Try
                ' Cleared first so that only the text written by the basal routines reaches the
                ' scratch file.
                MSG_Calc = ""

                ' FS_BasalIsCalculated is set True whenever basal FS is requested and no exception
                ' occurs. This includes Windex 1 or higher without a right wall, where neither
                ' branch below computes a value.
                If MyST.Calculate_BasalFS Then
                    Calculate_FSFlg = DS.EquationInclude.IncludeBasalFScalculations

                    ' Wall 0 passes MyST as both stage arguments.
                    If Windex = 0 Then
                        'for single wall or within intermediate NON-RETAINED excavation structures
                        MyST.FS_BasalStability = Calculate_BasalFSIndex(MyN, MyW, MyB, MyST, MyST, MyGWT, MyI, MySoils,
                                                                     TempUserCode, DS, Wall_Length, UseCustomLineMode, MSG_Calc, MSG_Shift4, Calculate_FSFlg, MyST.MyXML, Windex, MyWinst, P3)
                    End If

                    'for narrow passages, find basal FS of the opposite wall:
                    If DS.UseRightWall And Windex >= 1 Then
                        ' The opposite wall pairs its own stage with the matching stage from
                        ' staging 0.
                        MyST.FS_BasalStability = Calculate_BasalFSIndex(MyN, MyW, MyB, MyST, DS.Staging(0).S(MyN), MyGWT, MyI, MySoils,
                                                    TempUserCode, DS, Wall_Length, UseCustomLineMode, MSG_Calc, MSG_Shift4, Calculate_FSFlg, MyST.MyXML, Windex, MyWinst, P3)
                    End If

                    MyST.FS_BasalIsCalculated = True
                Else
                    MyST.FS_BasalIsCalculated = False
                End If
            Catch ex As Exception
                ' Any exception marks the basal FS as not calculated.
                MyST.FS_BasalIsCalculated = False
            End Try
            ' Written only when a basal routine produced text.
            If MSG_Calc <> "" Then If MyScratch IsNot Nothing Then MyScratch.WriteMSG(MSG_Calc)

            'Find Circular failure for rotational loses of slipe surface critical surface.
            MyST.ToeFS_Circular = -1

            ' ToeFS_Circular stays -1 unless one of the paths below sets it.
            If MyST.Use_FS_Circular Then
                Dim FS_basal_Circular As Double
                ' If the basal methods already contain a circular equation, its value is copied
                ' only when the basal FS was calculated; otherwise ToeFS_Circular stays -1.
                If MyST.BasalFS_Methods(0).HasBASALFS_Equation_Circular(MyST.BasalFS_Methods, FS_basal_Circular) Then
                    'the FS_circular was set in basal elements,
                    'if the circular FS is critical, no need for separate
                    If MyST.FS_BasalIsCalculated Then MyST.ToeFS_Circular = FS_basal_Circular
                Else
                    'the FS-circular was not set in basal elements
                    'check the force balance and if local soil code is needed
                    MyST.MyXML.Add_SimpleText("Calculate safety factor for circular failure about lowest support level:")

                    ' Works on a copy of the factored code, so the slope-specific substitution
                    ' below does not alter TempUserCode.
                    Dim LOCAL_CODE_SHALLOW As General_SoilCode
                    CopySoilCode(TempUserCode, LOCAL_CODE_SHALLOW)
                    ' Case 0 of the copy is replaced by the first slope's custom code only when
                    ' stage 0 of staging 0 does not use multiple codes.
                    If DS.Staging(0).S(0).UseMultipleCodes = False AndAlso DS.SlopeSR(0).UseCustomSoilCode Then
                        LOCAL_CODE_SHALLOW.S(0) = SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case)
                    End If

                    Dim C_Calculate_FSFlg As Boolean
                    C_Calculate_FSFlg = DS.EquationInclude.IncludeBasalFScalculations

                    ' The circular check uses the stage from staging 0, like the right-wall basal
                    ' check.
                    MyST.ToeFS_Circular = Calculate_BasalFSIndex_CircularSlope(P3, MyN, MyW, MyB, MyST, DS.Staging(0).S(MyN),
                                                                  MyGWT, MyI, MySoils, LOCAL_CODE_SHALLOW,
                                                                  DS, Wall_Length, UseCustomLineMode, MSG_Calc, MSG_Shift4, C_Calculate_FSFlg, MyST.MyXML, Windex, True)
                End If

            End If

            ' -1 marks the tip-wedge FS as not computed. It is computed only without springs and
            ' only when requested, using the side opposite the stored driving side.
            MyST.TipWedgeFS.FS = -1
            If DS.UseSprings = False Then
                If MyST.Use_FS_TipWedge = True Then MyST.TipWedgeFS.FS = MyST.TipWedgeFS.ToeBaseWedgeFS(MyN, MyW, MyST, DS, -MyST.DR_Side, TempUserCode, MySoils, MyB, Windex, P3)
            End If

            ' The completion message picks its wording by the same wall rules as the start
            ' message, and any error while logging is ignored.
            Try
                If DS.UseRightWall = False Then
                    StageMSG = "Completed Conventional analysis, Stage No. " & CStr(MyN) & ", name: " & MyST.Name & vbCrLf
                ElseIf Windex = 0 Then
                    StageMSG = "Completed Conventional analysis, Left wall, Stage No. " & CStr(MyN) & ", name: " & MyST.Name & vbCrLf
                ElseIf Windex = 1 Then
                    StageMSG = "Completed Conventional analysis, Right wall, Stage No. " & CStr(MyN) & ", name: " & MyST.Name & vbCrLf
                Else
                    StageMSG = "Completed Conventional analysis, wall " & CStr(Windex) & "  Stage No. " & CStr(MyN) & ", name: " & MyST.Name & vbCrLf
                End If
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbCrLf & vbTab & StageMSG)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("**********************************************************************" & vbCrLf)
                Update_TXTbox(TXT_MSG, StageMSG)
            Catch ex As Exception
            End Try

            'Increased the progress bar here
            Call UpdateProgressBar(PBAR, PBARbase + MyN + 1)

            ' Set only when every call outside a Try above has returned without throwing; an
            ' exception from any of them leaves the stage unflagged.
            MyST.IsCalculated = True
        End Sub

    End Class
End Module
