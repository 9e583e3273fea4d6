' Runs one construction stage of the limit-equilibrium (conventional) analysis for one wall. It
' picks the driving side, builds the driving and resisting earth, water, seismic and surcharge
' pressures on the wall's soil springs, factors them, and then solves the wall as a cantilever, a
' single-support wall or a multi-support beam. The work follows a fixed order: driving side, net
' water, seismic, driving pressures (single-angle Ka, wedge or a chosen method), surcharges and
' adjacent-wall impact, below-subgrade options, resisting pressures, factors, beam solution, then
' MSE checks, embedment safety, displacements and support design. Each step reads what earlier
' steps left in the WallResults arrays for stage MyN, in MyST and in the supports, so the order of
' calls matters. Labels and GoTo jumps route control between branches, and the driving side j and
' its opposite k are passed to almost every call.
Imports DeepEx.Soils_CPT.CivilGeoTechnicalEngineering
Imports MathNet.Numerics
Imports DeepEx.Soils_CPT.CivilGeoTechnicalEngineering.EarthPressures.Seismic
Imports DeepEx.Soils_CPT.Tools
Imports HelixPile.MathNetLib
Imports DeepEx.WallUnloadReload

Partial Module MOD_DeepCalculator

#Region "       Conventional Method - the heart of the code for reading and evaluating Stages and Walls"

    'Oct 4, 2023 Add param DS_Index for calling Set3Dspr
    Public Sub Conventional_Method(ByVal MyN As Integer,
                                   ByRef MyW As WallResults,
                                   ByRef MyST As Stage,
                                   ByRef MySP As List(Of Support),
                                   ByVal MyGWTY As GroundWaterStageData,
                                   ByRef MyB As Boring,
                                   ByRef MyI As ProjectInformation,
                                   ByVal Windex As Integer,
                                   ByRef MySoils As List(Of Soil),
                                   ByRef tempUserCode As General_SoilCode,
                                   ByRef DS As DesignSection,
                                   ByRef TXT_Up As Object,
                                   ByVal ImpactFromWallIndex As Integer,
                                   ByRef DS_Index As Integer,
                                   ByRef SoilCase1 As Integer,
                                   ByRef EchoString As String,
                                   ByRef UseCustomLineMode As Boolean,
                                   ByRef MyXML As MyXML_Result,
                                   ByRef MyFRM As FormMainNew,
                                   ByRef MyWinst As WallInstance,
                                   ByRef MyWsec As Wall,
                                   ByRef MyScratch As ScratchWriter,
                                   ByRef P3 As Project3D_Deep)

        ' IsFirstStage is true only when DS_Index equals the module-level nDesignSection. This
        ' method does not use it directly; it only passes it on to the wedge, 3D-ratio and passive
        ' solvers.
        Dim IsFirstStage As Boolean = False
        If DS_Index = nDesignSection Then IsFirstStage = True

        ' Calc_Message is shared module state used as the progress text for TXT_Up and the scratch
        ' writer. Each new step overwrites it rather than appending to it.
        Calc_Message = "Stage " & MyN & " Calculations ****************************" & ControlChars.NewLine
        Dim i As Integer
        Dim ptx As Integer
        Dim iSup As Integer
        Dim j As Integer, k As Integer, Angle_Deg As Double
        Dim TopLayerWasActP As Boolean, TopLayerWasActA As Double, dEL_Drvtop As Double
        Dim UseBearing_Wall As Boolean
        Dim IsTrapArching As Boolean

        Dim OtherWallIsOnTheLimit As Boolean

        Dim Fwall As Double
        Dim WallFRef As String
        Dim msg As String
        Dim SurchargeEcho As String
        Dim ap As String
        Dim ncs As Integer
        Dim AxialLoads() As Double
        Dim IsSteppedImpact As Boolean

        ' RestoreDFRP and SavedDFRP hold a temporary change to the wall's passive friction value
        ' made by one driving method, so the original value can be put back at the end of this
        ' method.
        Dim DriveMSEcoherentMethod As Boolean
        Dim RestoreDFRP As Boolean = False
        Dim SavedDFRP As Double


        ' The scratch writer is optional. Every write to it here is guarded by a Nothing check, so
        ' a null MyScratch only suppresses the plain-text log while the XML report is still
        ' written.
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & Calc_Message)

        ' With a single wall the heading names only the stage. With two or more walls, index 0 is
        ' labelled left, 1 right, and any higher index is printed as a number.
        If DS.UseRightWall = False Then
            MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " calculations:")
        Else
            Select Case Windex
                Case 0 : MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " left wall calculations:")
                Case 1 : MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " right wall calculations:")
                Case Else : MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & ", " & Windex & " wall calculations:")
            End Select
        End If
        MyXML.Add_SimpleText(" ")
        MyXML.Add_SimpleText("Limit equilibrium method calculations")
        ' These spacings are only reported here. The water spacing line prints the wall spacing S,
        ' not a separate water value.
        MyXML.Add_SimpleEqual("S", "wall", Math.Round(MyWsec.S, 3), MyI.UnitL & " (wall spacing, used above excavation level)")
        MyXML.Add_SimpleText("Below excavation subgrade the following wall spacings are utilized:")
        MyXML.Add_SimpleEqual("S", "act", Math.Round(MyWsec.Sact, 3), MyI.UnitL & " (wall spacing for driving or active soil pressures)")
        MyXML.Add_SimpleEqual("S", "pass", Math.Round(MyWsec.Spass, 3), MyI.UnitL & " (wall spacing for resisting or passive soil pressures)")
        MyXML.Add_SimpleEqual("S", "water", Math.Round(MyWsec.S, 3), MyI.UnitL & " (wall spacing for water pressures)")

        If MyWinst.UseElPass Then
            MyXML.Add_SimpleEqual("Full wall spacing Swall assumed by user to El.", "pass.User", Math.Round(MyWinst.ELpass, 3), DS.ProjectInfo.UnitL)
        End If


        ' Tip resistance is reset before the early exit below, so a stage with no active wall does
        ' not keep a value from an earlier run.
        MyST.Toe_TipResist = 0

        ' af is the two-tab indent put in front of scratch log lines; nested routines receive af
        ' plus one more tab so their text is indented further.
        Dim af As String = vbTab & vbTab

        ' This exit comes before any pressure, spring or DFRP change, so nothing has to be
        ' restored when the stage is skipped.
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("Wall is not active for stage. Calculations are not performed.")
            Exit Sub
        End If

        ' Fwall starts at 1. A stage-level structural factor is applied first, and the
        ' design-approach factor for SoilCase1 overrides it when both are enabled. In this method
        ' Fwall is only reported, and only when it differs from 1.
        Fwall = 1.0#
        Dim loadf = 1.0#

        If MyST.UseWallFS Then
            Fwall = MyST.FS_STR_Wall : WallFRef = "Defined structural wall safety factor from user "
        End If
        If tempUserCode.S(SoilCase1).UseWallFS Then
            Fwall = tempUserCode.S(SoilCase1).F_Wall : WallFRef = "Design approach (or load combination) defined structural wall safety factor "
        End If
        If Fwall <> 1 Then
            MyXML.Add_SimpleEqual(WallFRef & "FS", "str.wall", Math.Round(Fwall, 3), " ")
        End If
        ' loadf is the global action multiplier for limit equilibrium. It is passed to the
        ' supported-wall solvers and scales moments and shears after the beam solution. A zero or
        ' negative setting is treated as 1, so results are never zeroed or flipped in sign; for
        ' example FS_EffectActionsLEM = 0 gives loadf = 1.
        If tempUserCode.S(SoilCase1).UseGlobalMultiplierInLEM Then
            loadf = tempUserCode.S(SoilCase1).FS_EffectActionsLEM
        End If
        If loadf <= 0 Then loadf = 1

        ' Flags set by the branches below. AckCalcBoring holds the driving wedge result and is
        ' passed to the surcharge routines. AckACT_RES turns true once active pressures are set.
        ' AckPASS turns true once passive pressures come from the single-angle Kp equation.
        Dim AckCalcBoring As Boolean = False
        Dim AckACT_RES As Boolean = False
        Dim AckPASS As Boolean = False

        ' One calculator instance is used both for the 3D ratio setup and for the later 3D spring
        ' adjustment on the driving side.
        Dim IniAct As New ActivePassivePressureCalculator

        ' Cleared for each stage, so the 3D adjustment after the driving method only uses ratios
        ' that Set3D_AnalysisRatios computed for this stage.
        MyST.Drive_3D_RatioResults.IsCalculated = False

        ' UseBearing_Wall becomes true for driving methods 0, 8 and 9, and is then cleared when
        ' the simple 3D wedge option is on. It is passed to the wedge and surcharge routines.
        If MyST.Drive_PressureMethod = 0 Then UseBearing_Wall = True
        If MyST.Drive_PressureMethod = 8 Then UseBearing_Wall = True
        If MyST.Drive_PressureMethod = 0 Then UseBearing_Wall = True
        If MyST.Drive_PressureMethod = 9 Then UseBearing_Wall = True

        If MyST.Drive_3DUseSimpleWedge Then UseBearing_Wall = False

        '-----------------------------------------------------------------------
        '   1. FIND IF STAGE IS ACTIVE OR PASSIVE STAGE
        '-----------------------------------------------------------------------
        MyW.RES.iExc(MyN) = Find_iExc(MyW, MyST)
        MyW.RES.iSUR(MyN) = Find_iSur(MyW, MyST)
        ' DrivingSide returns -1 when the left side drives and 1 when the right side drives. It
        ' returns 0 when it cannot decide, and then the surface levels below make the choice.
        j = DrivingSide(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY, MyB, MyI.UnitSystem,
                        MySoils, tempUserCode, DS, Windex, UseCustomLineMode, MyWinst, P3) 'Sept 29, 2018

        ' Fallback choice. A single wall drives from the left. For wall 0 of a two-wall design,
        ' the left side drives unless the right surface's first point in wall 1's staging is
        ' higher than the left surface's first point in wall 0's staging; for example right Y 12
        ' and left Y 10 give j = 1. Walls 1 and above compare the last points of the left and
        ' right surfaces of the preceding wall's staging, and drive from the right when the right
        ' surface is higher.
        If j = 0 Then 'added option to use surface levels 
            j = -1 'set left by default
            If DS.UseRightWall Then
                Select Case Windex
                    Case 0 'is left wall, set left to default drive
                        'if right wall is higher choose left
                        If (DS.Staging(1).S(MyN).SurfaceR(0).Y <= DS.Staging(0).S(MyN).SurfaceL(0).Y) Then
                            j = -1
                        Else
                            j = 1
                        End If
                    Case 1 'is right wall. thus set driving geometry at the left wall
                        Dim iiii As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
                        Dim iiii2 As Integer = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                        'if surface on left is higher choose right
                        If (DS.Staging(0).S(MyN).SurfaceL(iiii).Y < DS.Staging(0).S(MyN).SurfaceR(iiii2).Y) Then j = 1
                    Case Else
                        Dim iiii As Integer = DS.Staging(Windex - 1).S(MyN).SurfaceL.GetUpperBound(0)
                        Dim iiii2 As Integer = DS.Staging(Windex - 1).S(MyN).SurfaceR.GetUpperBound(0)
                        'if surface on left is higher choose right
                        If (DS.Staging(Windex - 1).S(MyN).SurfaceL(iiii).Y < DS.Staging(Windex - 1).S(MyN).SurfaceR(iiii2).Y) Then j = 1
                End Select
            End If
        End If

        ' k is the opposite of j and marks the resisting side. Passive calls below take k, and
        ' driving calls take j.
        If j = -1 Then k = 1
        If j = 1 Then k = -1
        If j = -1 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Acting earth pressures are applied on the left side")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Resisting earth pressures are applied on the right side")
            MyXML.Add_SimpleText("Acting earth pressures are applied on the left side.")
            MyXML.Add_SimpleText("Resisting earth pressures are applied on the right side.")
        End If
        If j = 1 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Acting earth pressures are applied on the right side")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Resisting earth pressures are applied on the left side")
            MyXML.Add_SimpleText("Acting earth pressures are applied on the right side.")
            MyXML.Add_SimpleText("Resisting earth pressures are applied on the left side.")
        End If
        MyST.DR_Side = j

        '-----------------------------------------------------------------------
        '   1c. NET WATER PRESSURE CALCULATION
        '-----------------------------------------------------------------------
        Dim UseNetWater As Boolean = UseNetWaterMethod(MyST, tempUserCode.S(0))
        Try
            Place_NetWaterPressuresToWall(MyN, DS.Staging(Windex).Wres, j, tempUserCode.S(0).F_WaterDR, tempUserCode.S(0).F_WaterRES, UseNetWater)
        Catch ex As Exception
        End Try


        ' The progress text is rebuilt from the stage header, so the box shows this step on its
        ' own line.
        Calc_Message = "Stage " & MyN & " Calculations ****************************" & ControlChars.NewLine
        Calc_Message = Calc_Message & "Conventional: Driving Pressure Calculations Check if Wedge Solution must be used" & ControlChars.NewLine
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Conventional: Driving Pressure Calculations Check if Wedge Solution must be used")
        Try
            Update_TXTbox(TXT_Up, Calc_Message)
        Catch ex As Exception
        End Try

        '-----------------------------------------------------------------------
        '   1b. UPDATE SEISMIC PRESSURES ON RETAINED WALL SINCE 2015
        '-----------------------------------------------------------------------
        MyST.EQ_FEQwater = 0
        MyST.EQ_FEQsoil = 0
        If tempUserCode.S(0).F_EQ Then
            EchoString = ""
            ' With two walls, the two-wall seismic mode decides which wall gets seismic pressures.
            ' LeftActive skips wall 1, RightActive skips wall 0, and All_Passive or any other mode
            ' computes them for every wall. Wall indices above 1 are never skipped.
            If DS.UseRightWall Then
                Select Case DS.EQ_SeismicModeTwoWalls
                    Case EQ_TwoWallMode.All_Passive
                    Case EQ_TwoWallMode.LeftActive
                        If Windex = 1 Then GoTo Skip_Seismic
                    Case EQ_TwoWallMode.RightActive
                        If Windex = 0 Then GoTo Skip_Seismic
                    Case Else
                End Select
            End If
            ' EchoString collects the seismic report text. It is flushed to the scratch writer and
            ' then cleared, so later routines start with an empty buffer.
            MOD_Seismic.SeismicWallResultCalculator.Calculate_Seismic_Pres(MyN, j, MyW, MyST, DS.Staging(Windex).Water,
                                                               DS.MyInfo, MyB, tempUserCode, False, EchoString, True, False, DS,
                                                               Windex, UseCustomLineMode, MySoils, af & vbTab, True, MyXML, MyScratch, P3)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""
        End If
Skip_Seismic:

        'need to calculate surcharges anytime surcharges are M3 direction regardless of uniform load solution
        If j <= 0 Then
            OtherWallIsOnTheLimit = SingleStageSurfaceAlpha(Angle_Deg, MyST, True)
        Else
            OtherWallIsOnTheLimit = SingleStageSurfaceAlpha(Angle_Deg, MyST, False)
        End If
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("All walls are inactive. Speed up calculation & run pressures with single angle")
            OtherWallIsOnTheLimit = True
        End If

        ' A user-forced driving wedge makes the single-angle test fail, so control goes to the
        ' wedge branch.
        If MyST.WedgeSettings.Wedge_ForceACT Then OtherWallIsOnTheLimit = False

        '-----------------------------------------------------------------------
        '   2. CHECK IF WEDGE SOLUTION IS NOT ALLOWED OPTIMIZATION
        '-----------------------------------------------------------------------
        If OtherWallIsOnTheLimit = True And (Angle_Deg <> 0) Then
            If MyST.WedgeSettings.Wedge_ForceACT Then
                '   2a. IF WEDGE SOLUTION IS FORCED BY THE USER
                If j = 1 Then
                    Calc_Message = "Wall: User forces driving wedge analysis on left wall (center region) stage" & MyN
                    MyXML.Add_SimpleText(Calc_Message)
                    Calc_Message = Calc_Message & ControlChars.NewLine
                    Try
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                    Catch ex As Exception
                    End Try
                    GoTo OtherWallCriteria
                ElseIf j = -1 Then
                    Calc_Message = "Wall: User forces driving wedge analysis on right wall (center region) stage " & MyN
                    MyXML.Add_SimpleText(Calc_Message)
                    Calc_Message = Calc_Message & ControlChars.NewLine
                    Try
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                    Catch ex As Exception
                    End Try
                    GoTo OtherWallCriteria
                End If
            End If

            '   2b. STANDARD CONVENTIONAL SOLUTION - NO WEDGES
            Calc_Message = "Calculate driving pressures with a single surface angle " & Math.Round(Angle_Deg * 180 / Math.PI, 3) & " deg, and Ka equation stage " & MyN
            MyXML.Add_SimpleText(Calc_Message)
            Calc_Message = Calc_Message & ControlChars.NewLine
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
            Catch ex As Exception
            End Try
            ' Setting AckACT_RES here means SetupActiveEarthPressuresInitial is skipped later and
            ' PassSpringSaToSaInitial runs instead.
            AckACT_RES = True

            '   STORE RT WALL ANGLES
            If MyWinst.UseRT_Wall And ImpactFromWallIndex < 0 Then Set_RT_Wall_Angles(DS.Staging(Windex).RT_Wal, MyW, MyWinst)

            EchoString = ""
            Dim UseLinearCorr_wall_Ka As Boolean = False
            ' Method 17 asks Drive_Ka_Alpha_DFR for the linear wall correction; every other method
            ' uses the plain form.
            If MyST.Drive_PressureMethod = 17 Then UseLinearCorr_wall_Ka = True
            Drive_Ka_Alpha_DFR(MyN, MyW, MyST, j, Angle_Deg, 0, False, True, EchoString, af & vbTab, MyXML, MyWinst, P3.Soils, P3.GeneralInfo, UseLinearCorr_wall_Ka)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""

            '   Feb 14, 2014, for sand sloped surface recalculate spacings based on
            '   center soils for each stratigraphy
            SetupActiveEarthPressuresAnisotropicDiscrete(MyN, MySoils, MyST, MyWinst, MyW, Angle_Deg, j, tempUserCode, P3.GeneralInfo)

            '   OCT 18, 2016 SEE REFERENCE BACKCALCAULTION
            EchoString = ""
            ' Clay minimum driving pressures are checked right after the single-angle result. The
            ' sixth argument is True here, as in the method-0 path below; the two-step and
            ' below-subgrade steps pass False.
            Drive_ShMIN_Clays(MyN, MyW, j, MyST, MyB, True, MySoils, tempUserCode, EchoString, af, MyXML, P3.GeneralInfo)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""

        ElseIf OtherWallIsOnTheLimit = True And (Math.Round(Angle_Deg, 3) = 0) Then
            '   Move in here in case of a special solution for active earth pressures,
            '   earth pressures must still be calculated as Ka, but the point resultats should be shifted to replace the contribution of an inclined wall.
            '   Add this point here Oct 27, 2021, 

        Else
' Reached by the forced-wedge jump or by falling through. Wall 0 uses its own stage as the
' reference stage, while a right wall passes wall 0's stage for the same MyN. A wall index of 1 or
' more without UseRightWall runs no wedge, and AckCalcBoring stays false.
OtherWallCriteria:
            '   IN THIS CASE THERE EXISTS A WEDGE SOLUTION IN THE DRIVING SIDE
            If Windex = 0 Then
                Calc_Message = "Left wall: Driving pressures wedge solution under progress for stage " & MyN & ControlChars.NewLine
                Try
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                Catch ex As Exception
                End Try
                AckCalcBoring = Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0#, MyST, MyST, j, MyW.RES.iExc(MyN),
                                                            MyI.UnitSystem, MySoils, tempUserCode, DS, TXT_Up, UseCustomLineMode,
                                                            MyFRM, IsFirstStage, UseBearing_Wall, MyWinst, MyScratch, P3, Windex)
            ElseIf Windex >= 1 And DS.UseRightWall = True Then
                Calc_Message = "Right wall: Driving pressures wedge solution under progress for stage " & MyN & ControlChars.NewLine
                Try
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                Catch ex As Exception
                End Try
                AckCalcBoring = Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0#, MyST, DS.Staging(0).S(MyN), j, MyW.RES.iExc(MyN),
                                                            MyI.UnitSystem, MySoils, tempUserCode, DS, TXT_Up, UseCustomLineMode,
                                                            MyFRM, IsFirstStage, UseBearing_Wall, MyWinst, MyScratch, P3, Windex)
            End If
        End If


        '--> Feb 4, 2025 if there is a reference wedge then set the reference with 3D ratios
        If MyST.Drive_Use3D And DS.ShapeType <> ShapeWall.RT_Abutment Then
            Set3D_AnalysisRatios(MyN, MyST, MyW, DS, MySoils, IniAct, j, IsFirstStage, MyB,
                             MyST.Drive_3D_RatioResults, MyFRM, TXT_Up, DS_Index,
                             Windex, MyScratch, False, P3)
        End If

        ' When no single-angle Ka was applied, Ka pressures are first seeded from the existing
        ' soil springs. Otherwise PassSpringSaToSaInitial is called instead, keeping the
        ' single-angle result.
        If AckACT_RES = False Then
            SetupActiveEarthPressuresInitial(MyN, DS, j, MyW, MyST, EchoString, af, MyXML, MyWinst, Windex, TXT_Up, MySoils, MyScratch, P3.Soils) : AckACT_RES = True
            '   FIRST STEP IS TO SET UP KA EARTH PRESSURES BASED ON EXISTING SOIL SPRINGS (SIMPLER METHOD)
        Else
            'Tested and fixed Jan 18, 2015: THE ISSUE IS THAT Pa,UBOT Must equal Pa,LBOT for the soil spring at the bottom node between layers
            PassSpringSaToSaInitial(MyN, MyW, j) ' JULY 20, 2020 : Do the reverse of the above statement to assign appropriate stresses to Unbot.
        End If

        '   UPDATE ACTIVE PRESSURES FROM THE DISTRIBUTED SURCHARGES
        Select Case DS.OptUseDistributionSurchargeApproachLEM
            ' Only the three vertical distribution approaches recompute surcharges from the wedge
            ' solution here, with AckCalcBoring telling the routine whether the driving wedge ran.
            ' All approaches still reach CalculateVerticalImpactStressesWithLogic further down,
            ' which receives the approach as an argument.
            Case SurchargeLoadDistributionApproach.Vertical_Trapz_Dist_12H_Over1, SurchargeLoadDistributionApproach.Vertical_Rectang_Dist_H_Over2, SurchargeLoadDistributionApproach.Vertical_Trapz_Dist_12H_Over2
                CalculateSurchargesFromWedgeSolution(AckCalcBoring, MyN, MyW, MyGWTY, 1.0#, MyST, DS.Staging(0).S(MyN), j, MyW.RES.iExc(MyN), MyI.UnitSystem, MySoils, tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, IsFirstStage, UseBearing_Wall, MyWinst, MyScratch, P3, Windex, True)
            Case Else
        End Select


        ' Method 0 applies the clay minimums right away, plus the minimum active pressures and
        ' spring minimums when the stage asks for them. Every other method applies those minimums
        ' first and then runs its own calculation below. All methods get the minimums again after
        ' the surcharges.
        If MyST.Drive_PressureMethod = 0 Or (MyST.Drive_PressureMethod = 9 And AckACT_RES = False) Then
            '   FOR CLAYS CALCULATE LOCAL MINIMIUM FRICTION COHESIVE PRESSURES
            EchoString = ""
            Drive_ShMIN_Clays(MyN, MyW, j, MyST, MyB, True, MySoils, tempUserCode, EchoString, af, MyXML, P3.GeneralInfo)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""
            If MyST.MinPressureOpts.OptApplyToActivePressures And MyST.MinPressureOpts.Type > 0 Then
                MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, j, MyST, DS, Windex, -1)
                MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, j, MyST, DS, Windex)
            End If
        Else
            '   SKIP FOR SPECIAL CASE AND DO LATER
            If MyST.MinPressureOpts.OptApplyToActivePressures And MyST.MinPressureOpts.Type > 0 Then
                MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, j, MyST, DS, Windex, -1)
                MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, j, MyST, DS, Windex)
            End If

            '   SWITCH SOLUTION AND REVERT TO AT-REST IF ACTIVE CALCULATION GENERATES PROBLEM
            If MyST.Drive_PressureMethod = 1 Then
No_Wedge_Rep:
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* Driving earth pressures are set to at-rest (ko) for stage " & MyN)
                Drive_Ko(MyN, MyW, j)
                EchoString = ""
                RecheckSKo_ForWedgeSolution(MyN, j, MyW, MyST, EchoString, af)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                EchoString = ""

            Else
                ' Each case sets the driving spring pressures with one method. Cases with an
                ' excavation check treat the stage as unexcavated when the last left surface point
                ' and the first right surface point have the same elevation. In that case they
                ' fall back to at-rest through No_Wedge_Rep.
                Select Case MyST.Drive_PressureMethod
                    Case 8
                        'This is Because In the Event of a Floating pile
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* Driving earth pressures are set to at-rest (ko) for stage " & MyN)
                        Drive_Ko(MyN, MyW, j)
                        EchoString = ""
                        RecheckSKo_ForWedgeSolution(MyN, j, MyW, MyST, EchoString, af) 'Still do this from before.. Sept 7, 2020

                        ' Case 8 starts from at-rest, refreshes the springs with Ka values for the
                        ' stage's soil changes, and then blends between Ka and Ko using the stage
                        ' ratio Drive_KaKoRat.
                        MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                        Drive_KaKo(MyN, MyW, j, MyST.Drive_KaKoRat) 'a distribution on every soil spring but for the bottom of pile node only for points inside the pile region.. at the same elevation the bottom is Ko. Above the bottom elevation it is ranging.

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""
                    Case 3 'Ka Trapezoid
                        If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then 'no excavation, can't use Ka-Trapezoid
                            EchoString = ""
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* In this stage there is no excavation, Ka-Trapezoid method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                            MyXML.Add_SimpleText("No excavation in current stage, Ka-Trapezoid method cannot be applied. Solution automatically reverted to at-rest conditions.")
                            GoTo No_Wedge_Rep
                        End If
                        EchoString = ""
                        ' Case 3 takes the multiplier, the top and bottom triangle parameters and
                        ' the wall friction option from the stage. Cases 13 and 15 call the same
                        ' routine with fixed values instead.
                        Drive_Ka_Trap(MyN, MyW, j, MyST.Drive_Ka_Mult, MyST.Drive_Ka_Htri, MyST.Drive_Ka_HtriBot, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, AckACT_RES, EchoString, af, MyXML, DS, Windex, MyWinst, True, P3.Soils) 'Jan 4, 2022
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""
                        ' IsTrapArching marks methods whose pressures are later scaled by the 3D
                        ' pressure ratios when Drive_Use3D is on.
                        IsTrapArching = True 'Oct 17, 2021

                    Case 15 'CALTRANS 2017
                        If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then 'no excavation, can't use Ka-Trapezoid
                            EchoString = ""
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* In this stage there is no excavation, CTA-2017 method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                            MyXML.Add_SimpleText("No excavation in current stage, Ka-Trapezoid method cannot be applied. Solution automatically reverted to at-rest conditions.")
                            GoTo No_Wedge_Rep
                        End If
                        EchoString = ""
                        ' Case 15 runs the trapezoid with multiplier 1.4, top parameter 20 and
                        ' bottom 0, and sets the stage's minimum-pressure type to 7. That type
                        ' change stays on MyST after this method. It also caps passive wall
                        ' friction DFRP at 25 for this stage; the old value is saved first and
                        ' restored at the end, so 40 becomes 25 during the stage and returns to
                        ' 40.
                        MyST.MinPressureOpts.Type = 7 'unfactoring
                        Drive_Ka_Trap(MyN, MyW, j, 1.4, 20, 0, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, AckACT_RES, EchoString, af, MyXML, DS, Windex, MyWinst, True, P3.Soils) 'Jan 4, 2022
                        SavedDFRP = DS.Staging(Windex).MyWall.DFRP : RestoreDFRP = True
                        DS.Staging(Windex).MyWall.DFRP = Math.Min(DS.Staging(Windex).MyWall.DFRP, 25)
                        MyXML.Add_SimpleText("Passive wall friction percentage limited to 25% of " & GREEK_PHI & ", per CTA-17")

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""
                        IsTrapArching = True

                    Case 2  '2018.Mar. Jof Geotechnical Engineering-Pecks total stress solutions 
                        EchoString = ""
                        Drive_Peck(MyN, MyW, j, MyST.mClay, MyST.Use50PerCentLimitStiffProfiles,
                                   EchoString, af & vbTab, OtherWallIsOnTheLimit, Angle_Deg, MyXML, P3.Soils, P3.GeneralInfo, MyST.FHWA_PECK_SOFT_CLAY_METHOD)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        IsTrapArching = True

                    Case 5, 12 'fix bug to allow 12 two step method User defined
                        'EL_Drivetop defined in Drive_TwoStep
                        dEL_Drvtop = MyW.RES.EL(MyW.RES.iSUR(MyN)) - MyW.RES.EL(MyW.RES.iExc(MyN))
                        EchoString = ""
                        Select Case MyST.Drive_PressureMethod
                            Case 5
                                Drive_TwoStep(MyN, j, MyW, MyST, MyGWTY, dEL_Drvtop, EchoString, af, MyXML, P3.GeneralInfo)
                            Case 12
                                Drive_TwoStepUser(MyN, j, MyW, MyST, MyGWTY, dEL_Drvtop, EchoString, af, MyXML, P3.GeneralInfo)
                        End Select

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""
                        '   OCT 18, 2016 SEE REFERENCE BACKCALCAULTION
                        Drive_ShMIN_Clays(MyN, MyW, j, MyST, MyB, False, MySoils, tempUserCode, EchoString, af, MyXML, P3.GeneralInfo)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""

                    ' Cases 6, 14, 7 and 10 run inside Try blocks. If one of these methods throws,
                    ' the exception is discarded and IsTrapArching stays unset. The driving
                    ' pressures then remain as the earlier Ka setup left them, and the 3D ratio
                    ' step is skipped.
                    Case 6
                        '   FHWA guidelines (soft clay)
                        Try
                            FHWA_PRESSURES(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex,
                                         AckACT_RES, UseCustomLineMode, MyXML, OtherWallIsOnTheLimit, Angle_Deg, j,
                                         MyWinst, MyScratch, P3)
                            IsTrapArching = True
                        Catch ex As Exception
                        End Try
                    Case 14
                        '   AASHTO-TEMPORARY WORKS
                        '   Temporary works pressures.01.2023, this is a T2 code vs the T1 codes like ACI-318
                        Try
                            AASHTO_TEMP_WORKS_PRESSURES(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex,
                                         AckACT_RES, UseCustomLineMode, MyXML, OtherWallIsOnTheLimit, Angle_Deg, j,
                                         MyWinst, MyScratch, P3)
                            IsTrapArching = True
                        Catch ex As Exception
                        End Try
                    Case 7 'RECTANGULAR APPARENT APPROACH (FROM ADAPTIVE APPARENT PRESSURES APPROACH) - WARNING NOT SETUP FOR MSE PURPOSES
                        '   Shotcrete 2009.03.22 - Adaptive apparent pressures envelope approach
                        Try
                            Drive_AdaptiveAparent(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex,
                                         AckACT_RES, UseCustomLineMode, MyXML, OtherWallIsOnTheLimit, Angle_Deg, MyWinst, MyScratch, P3)
                            IsTrapArching = True
                        Catch ex As Exception
                        End Try
                    Case 10
                        ''NEW EAB (2012) METHODS OF ANALYSIS
                        ''   2013.07
                        Try
                            ' The EAB analysis writes its text into msg, which this method does
                            ' not echo; msg is reset before support design.
                            Dim disc As New MOD_GermanEAB.EABmethods
                            disc.Analyze(MyW, Windex, j, MyN, DS, MyST, msg, OtherWallIsOnTheLimit, Angle_Deg, MyXML, MySoils, MyWinst, P3.Soils, P3)
                            IsTrapArching = True
                        Catch ex As Exception
                        End Try
                    Case 11
                        '----------------------------------------------------
                        ' NORVODEX
                        '----------------------------------------------------

                        ' --> = 9/2012, collect pressures from NORVODEX
                        MOD_NORVODEX.NORVODEX_METHODS.SetEarthPressures(MyN, MyW, DS, Windex, MyST, MyXML, P3.WallSections, j, MySoils, MyWinst, P3)
                    Case 13
                        If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then 'no excavation, can't use Ka-Trapezoid
                            EchoString = ""
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* In this stage there is no excavation, NY DEP method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                            MyXML.Add_SimpleText("No excavation in current stage, NYC DEP method cannot be applied. Solution automatically reverted to at-rest conditions.")
                            GoTo No_Wedge_Rep
                        End If
                        EchoString = ""
                        ''----------------------------------------------------
                        ''NYC DEP HIGHLY CONSERVATIVE EARTH PRESSURES METHOD
                        ''----------------------------------------------------
                        MyXML.Add_SimpleText("NYC DEP approach (0.8 Ka) max apparent pressures, with 10%H top and 20%H bottom triangular pressure")
                        ' Case 13 runs the trapezoid with fixed parameters and wall friction off
                        ' (False instead of UseWallFRA). It clears IsTrapArching so no 3D scaling
                        ' follows, and then adds the minimum surcharge above the excavation.
                        Drive_Ka_Trap(MyN, MyW, j, 1.36, 10, 20, False, MyST, MyB, MySoils, tempUserCode, AckACT_RES, EchoString, af, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        EchoString = ""

                        IsTrapArching = False
                        MyXML.Add_SimpleText("NYC DEP min surcharge = 3ft of top soil x Ka above excavation")
                        NYC_DEP_MinSurcharge(MyST, MyW, MyN, MyI, MySoils, MyWinst)

                    Case 16
                        '   Schnabel method, active earth pressure diagrams
                        If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then 'no excavation, can't use Ka-Trapezoid
                            EchoString = ""
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* In this stage there is no excavation, Schnabel method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                            MyXML.Add_SimpleText("No excavation in current stage, Schnabel method cannot be applied. Solution automatically reverted to at-rest conditions.")
                            GoTo No_Wedge_Rep
                        End If
                        EchoString = ""
                        Drive_Schabel1982(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex,
                                         AckACT_RES, UseCustomLineMode, MyXML, OtherWallIsOnTheLimit, Angle_Deg,
                                         MyWinst, MyScratch, P3)
                    Case 17 'APRIL 15, 2024 : add MSE Method
                        If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then 'no excavation, can't use Ka-Trapezoid
                            EchoString = ""
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* In this stage there is no excavation, MSE method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                            MyXML.Add_SimpleText("No excavation in current stage, MSE method cannot be applied. Solution automatically reverted to at-rest conditions.")
                            GoTo No_Wedge_Rep
                        End If
                        'Update springs with Ka values.
                        Drive_Ka(MyN, MyW, j)

                        Dim loadFfMSE As Double = 1
                        DriveMSEcoherentMethod = False

                        DeepCalculatorSimple.DriveMSE_CoherentAndStiffnessMethod(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY,
                                                                        DS.Supports, MyB, MySoils,
                                                                        tempUserCode, Windex, AckACT_RES, UseCustomLineMode, MyXML,
                                                                        OtherWallIsOnTheLimit, Angle_Deg, MyWinst, MyScratch, P3,
                                                                        DriveMSEcoherentMethod, loadFfMSE, SoilCase1, True)

                    Case 18 'August 1, 2025 : fluid pressures
                        Drive_FluidPressures(MyN, MyW, j, MyST)

                    Case Else
                End Select
            End If
        End If

        ' 3D ratios are applied only when a method set IsTrapArching, 3D driving is on, and
        ' Set3D_AnalysisRatios produced elevations and marked its results as calculated for this
        ' stage.
        If IsTrapArching = True And MyST.Drive_Use3D = True Then

            If MyST.Drive_3D_RatioResults.EL IsNot Nothing And MyST.Drive_3D_RatioResults.IsCalculated = True Then
                '   FIX ARRAYS ON THE DRIVING SIDE WITH 3D PRESSURE RATIO APPROACH
                IniAct.AdjustSoilSpringsFor3DpressRat(MyW, MyN, MyST.Drive_3D_RatioResults, j)

            End If


        End If

        '   VERTICAL IMPACT STRESSES AND COMPACTION SURCHARGES
        DeepCalculatorSimple.CalculateVerticalImpactStressesWithLogic(MyW, MyST, MyN, DS, tempUserCode, SoilCase1, SurchargeEcho, j, False, 1.0#,
                                                                      Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSurchargeApproachLEM, True,
                                                                      AckCalcBoring, MyWinst, MyScratch, P3)
        ' Compaction surcharges are added after the vertical impact stresses. The minimum active
        ' pressures and spring minimums are then applied again for every method, so the minimums
        ' are checked against pressures that already include these surcharges.
        MOD_Compaction_Pressures.CompactionPressureCalculator.CalculateCompactorSurchargesRollerLoad(MyST.RollerCompact, MyN, MyW, MyST, j, 1.0#)
        MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, j, MyST, DS, Windex, -1)
        MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, j, MyST, DS, Windex)

        '   IMPACT FROM AN ADJACENT WALL
        If DS.UseRightWall AndAlso (ImpactFromWallIndex >= 0 And ImpactFromWallIndex <> Windex) Then
            Calc_Message = "Stage " & MyN & " Calculations ************" & ControlChars.NewLine
            Calc_Message = Calc_Message & "Calculating Impact from wall:" & ImpactFromWallIndex & ": " & DS.MyWall(ImpactFromWallIndex).Name
            Calc_Message = Calc_Message & " on wall: " & Windex & ": " & DS.Staging(Windex).MyWall.Name & ControlChars.NewLine
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Calculate impact thrust from wall:" & ImpactFromWallIndex & ": " & DS.MyWall(ImpactFromWallIndex).Name & " on wall: " & Windex & ": " & DS.Staging(Windex).MyWall.Name)
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
            Catch ex As Exception
            End Try
            EchoString = ""
            ' The impact factor routine always gets the lower-index wall first; for example,
            ' source wall 1 acting on wall 0 gives iWallLow 0 and iWallHigh 1. The stresses are
            ' then moved from the source wall's results into this wall's results using that
            ' factor.
            Dim iWallLow As Integer = Math.Min(ImpactFromWallIndex, Windex)
            Dim iWallHigh As Integer = Math.Max(ImpactFromWallIndex, Windex)
            Dim ImpactFactor As Double = DeepCalculatorSimple.SteppedWalls_ImpactFactor(MyN, DS.Staging(iWallLow).MyWall, DS.Staging(iWallHigh).MyWall,
                                                                                       DS.Staging(iWallLow).S(MyN), DS.Staging(iWallHigh).S(MyN),
                                                                                       IsSteppedImpact, EchoString, af, True, MyXML, DS.ProjectInfo)
            If EchoString <> "" AndAlso MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""
            DeepCalculatorSimple.SetImpactStresses_MyWToW2(MyN, DS.Staging(ImpactFromWallIndex).Wres, DS.Staging(Windex).Wres,
                                                           DS.Staging(ImpactFromWallIndex).S(MyN), MyST, j, ImpactFactor, EchoString, af, True, MyXML, DS.ProjectInfo)
            If EchoString <> "" AndAlso MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""
            ' For an RT source wall, its bearing surcharge is added. Abutment pile effects are
            ' added only when that source wall is active in this stage.
            If DS.MyWall(ImpactFromWallIndex).UseRT_Wall Then
                CALC_RT_Wall_ImpactSurchargeBearing(MyN, DS.Staging(ImpactFromWallIndex).RT_Wal, DS.Staging(Windex).Wres, MyST, Windex, DS, DS.Staging(Windex).MyWall, P3)
                If DS.WallIsActive(MyN, ImpactFromWallIndex) Then
                    MOD_FootingCalculator.FootingCalculator.CalculateAbutmentPileEffectsOnWall(DS.Staging(ImpactFromWallIndex).RT_Wal, MyST, MyN, DS, tempUserCode, SoilCase1,
                                                                                                EchoString, j, False, 1.0#, ImpactFromWallIndex, Windex, MySoils,
                                                                                                DS.Staging(Windex).Wres, DS.Staging(Windex).MyWall, MyScratch, P3)
                End If
            End If
        End If

        ' User-defined driving pressures (method 4) are applied here, after surcharges and
        ' adjacent-wall impact have been placed.
        If MyST.Drive_PressureMethod = 4 Then
            MyXML.Add_SimpleText("Driving lateral earth pressures from user defined values:")
            Drive_Custom(MyN, j, MyW, MyST)
        End If

        ' The below-subgrade option reworks driving pressures under the excavation after the main
        ' method. The two Ka-based options refresh the Ka springs first and run the clay minimums
        ' again; the zero and user-slope options call their routines directly.
        Select Case MyST.DriveType_PressuresBelowGrade
            Case ConventionalDriveType.Active_KA_pressures
                MyXML.Add_SimpleText("Active lateral driving soil pressures defined below excavation subgrade.")
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                Drive_Ka_BelowSubgrade(MyN, j, MyW)
                EchoString = ""
                Drive_ShMIN_Clays(MyN, MyW, j, MyST, MyB, False, MySoils, tempUserCode, EchoString, af, MyXML, P3.GeneralInfo)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                EchoString = ""
            Case ConventionalDriveType.Zero_pressures
                MyXML.Add_SimpleText("Zero lateral driving soil pressures defined below excavation subgrade.")
                Drive_Zero_BelowSubgrade(MyN, j, MyW)
            Case ConventionalDriveType.User_defined_discrete_slope
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with user defined pressure and slopes.")
                Drive_UserDefinedSlopeMethod(MyN, j, MyW, MyST, DS, True, MyXML)
            Case ConventionalDriveType.NYC_DEP
                MyXML.Add_SimpleText("NYC DEP lateral driving soil pressures defined below excavation subgrade.")
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                SetActBelowExcNYCDEP(MyW, MyN, Angle_Deg, j, MyST, MyWinst)
                EchoString = ""
                Drive_ShMIN_Clays(MyN, MyW, j, MyST, MyB, False, MySoils, tempUserCode, EchoString, af, MyXML, DS.ProjectInfo)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                EchoString = ""
        End Select

        ''ACTIVE PRESSURES TIMES A LOAD FACTOR
        If MyST.Drive_PressureMethod = 9 Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "* Driving earth pressures are set to active Ka x LF for stage " & MyN)
            EchoString = ""
            Drive_KaMult(MyN, MyW, j, MyST.Drive_Ka_Mult)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
            EchoString = ""
        End If

        ' For the resisting side, the boolean is the reverse of the driving call, so the surface
        ' opposite j is checked. TopLayerWasActA receives its angle.
        If j <= 0 Then
            TopLayerWasActP = SingleStageSurfaceAlpha(TopLayerWasActA, MyST, False)
        Else
            TopLayerWasActP = SingleStageSurfaceAlpha(TopLayerWasActA, MyST, True)
        End If
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("All walls are inactive. Speed up calculation & run passive pressures with single angle")
            TopLayerWasActP = True
        Else
            If MyST.WedgeSettings.Wedge_ForcePAS Then TopLayerWasActP = False 'added by user.. do not override this value
        End If

        ' On the single-angle route, the Kp equations run only when the angle is non-zero, seismic
        ' is used, or a non-RT wall is inclined; a flat, static, vertical case sets nothing here.
        ' The wedge section is skipped unless 3D resisting analysis is on. With 3D on, control
        ' also falls through to the passive wedge solution.
        If TopLayerWasActP Then
            Dim TestIfnINclined As Boolean = False
            If MyWinst.UseRT_Wall = False Then TestIfnINclined = MyWinst.WallIsInclined

            If TopLayerWasActA <> 0 Or (MyST.EQ_Use = True) Or TestIfnINclined Then
                ' A forced passive wedge jumps to the wedge section only when k matches the wall:
                ' k = 1 for wall 0, or k = -1 for wall 1. Any other combination goes on with the
                ' Kp equation.
                If MyST.WedgeSettings.Wedge_ForcePAS And DS.UseRightWall Then
                    '   2a. report if WEDGE SOLUTION IS FORCED BY THE USER
                    If k = 1 And Windex = 0 Then
                        Calc_Message = "Wall: User forces passive wedge analysis on left wall (center region)" & MyN & ControlChars.NewLine

                        MyXML.Add_SimpleText("User forces use of passive wedge analysis used on left wall (center region).")
                        Try
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                        Catch ex As Exception
                        End Try
                        GoTo OtherWallCriteria_passive
                    ElseIf k = -1 And Windex = 1 Then
                        Calc_Message = "Wall: User forces passive wedge analysis on right wall (center region)" & MyN & ControlChars.NewLine

                        MyXML.Add_SimpleText("User forces use of passive wedge analysis used on right wall (center region).")
                        Try
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                        Catch ex As Exception
                        End Try
                        GoTo OtherWallCriteria_passive
                    End If
                End If
                Calc_Message = "Wall: Resisting pressures with single surface angle and Kp equation." & MyN & ControlChars.NewLine

                MyXML.Add_SimpleText("Passive earth pressures calculated with single angle and Kp equation for stage: " & MyST.Name)
                Try
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
                Catch ex As Exception
                End Try
                ' AckPASS records that Kp came from the equation. Passive method 1 then only
                ' refreshes the springs instead of computing Kp again.
                AckPASS = True
                ' ptx selects the Kp equation passed to Resist_Kp_Alpha_DFR. Values 0 to 6 add a
                ' report line; other values add none.
                ptx = MyST.RESIST_KP_EQUATION_DFR
                Select Case MyST.RESIST_KP_EQUATION_DFR
                    Case 0 : MyXML.Add_SimpleText("Passive pressure coefficients with Rankine or Coulomb equations.")
                    Case 1 : MyXML.Add_SimpleText("Passive pressure coefficients in accordance with Caquot-Kerisel tables.")
                    Case 2 : MyXML.Add_SimpleText("Passive pressure coefficients in accordance with NAVFAC DM7.2 fitted equations Figure 6.")
                    Case 3 : MyXML.Add_SimpleText("Passive pressure coefficients according to Lancellotta.")
                    Case 4 : MyXML.Add_SimpleText("Passive pressure coefficients according to EC7 equation C.6 analytical procedure.")
                    Case 5 : MyXML.Add_SimpleText("Passive pressure coefficients according to EC7 equation as modified by Orr & Babatunde, 2017.")
                    Case 6 : MyXML.Add_SimpleText("Passive pressure coefficients with Rankine or Coulomb equations in Das 3rd ed.")
                End Select

                EchoString = ControlChars.NewLine & af & vbTab & "* Wall: Resisting pressures with single surface angle and Kp equation stage " & MyN & ControlChars.NewLine
                Resist_Kp_Alpha_DFR(MyN, MyW, MyST, j, TopLayerWasActA, ptx, False, True, EchoString, af & vbTab, tempUserCode, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                ' The anisotropic pass on the resisting side takes k, while the driving version
                ' took j.
                SetupPassiveEarthPressuresAnisotropicDiscrete(MyN, MySoils, MyST, MyWinst, MyW, TopLayerWasActA, k, tempUserCode, P3.GeneralInfo)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                EchoString = ""
            End If
            If MyST.RES_Use3D = False Then GoTo ResisentWallConv_No3D
        Else
            ' On the wedge route only progress text is written here; the work is done by the
            ' passive wedge solution after the label.
            Calc_Message = "Stage " & MyN & " Calculations ************" & ControlChars.NewLine
            Calc_Message = Calc_Message & "Conventional: Resisting Pressure Calculations Check if Wedge Solution must be used" & ControlChars.NewLine
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
            Catch ex As Exception
            End Try

            Calc_Message = "Conventional: Resisting Pressure Calculations Check if Wedge Solution must be used"

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & vbTab & Calc_Message)


        End If


        '==========================================================================
        '   3. WEDGE SOLUTION CHOICE - FIX THE REGION ON WICH DRVING WEDGE
        '   ANALYSIS IS PERFORMED
        '==========================================================================
        '   3a. LEFT WALL (or single wall solution)- IF PERFORMING LEFT WALL WEDGE COEFFICIENTS MUST ALSO REORIENT SWITCHING PASSIVE/ACTIVE SIDE
OtherWallCriteria_passive:
        ' Wall 0 uses its own stage as the reference. Walls 1 and above in two-wall designs use
        ' wall 0's stage for MyN. TopLayerWasActP tells the solver whether the single-angle route
        ' applied.
        If Windex = 0 Then
            Calc_Message = "Left wall: Resisting pressures wedge solution under progress for stage " & MyN & ControlChars.NewLine
            Update_TXTbox(TXT_Up, Calc_Message)
            MyXML.Add_SimpleText("Wedge analysis performed for resisting pressures on left wall.")
            Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5.0#, MyST, MyST, k, MyW.RES.iExc(MyN),
                                         MyI.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM,
                                         IsFirstStage, MyWinst, P3, Windex, TopLayerWasActP)
        ElseIf Windex >= 1 And DS.UseRightWall = True Then
            Calc_Message = "Right wall: Resisting pressures wedge solution under progress for stage " & MyN & ControlChars.NewLine
            MyXML.Add_SimpleText("Wedge analysis performed for resisting pressures on right wall.")
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & Calc_Message)
            Catch ex As Exception
            End Try
            Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5.0#, MyST, DS.Staging(0).S(MyN), k, MyW.RES.iExc(MyN),
                                         MyI.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM,
                                         IsFirstStage, MyWinst, P3, Windex, TopLayerWasActP)
        End If

ResisentWallConv_No3D:
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & af & "Conventional: Resisting pressure calculations")

        ' Cohesion or Su softening on the passive side is applied before the passive method, to
        ' RES_PassiveSofteningDepth below subgrade.
        If MyST.RES_UsePassiveSofteningCohesion = True Then
            MyXML.Add_SimpleText("Linear softening of cohesion or Su assumed on passive side to a depth of:" & Math.Round(MyST.RES_PassiveSofteningDepth, 3) & MyI.UnitL & " below subgrade.")
            Resist_Passive_SofteningCohesion(MyW, MyN, k, MyST, MyWinst, DS.ProjectInfo)
        End If

        ' For passive method 1 with Kp already taken from the equation, the springs are only
        ' refreshed for soil changes, with factor 1.
        If MyST.Resist_PressureMethod = 1 And AckPASS Then
            MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1.0#)
        End If

        ' Passive method 1 without the equation result starts from plain Kp with no wall friction
        ' and then recomputes it with friction. RT walls always use the wall-back version. Other
        ' walls use the wall-back version when inclined, or the friction-only version when
        ' UseWallFRP is set on a vertical wall; a vertical wall without friction keeps plain Kp.
        If MyST.Resist_PressureMethod = 1 And AckPASS = False Then
            Calc_Message = "Stage " & MyN & " Calculations " & ControlChars.NewLine
            Calc_Message = Calc_Message & "Conventional: Passive Resisting Pressure Calculations" & ControlChars.NewLine
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                ' TXT_Up is typed Object, so this caret move binds at run time. It is guarded for
                ' Nothing, and other failures are caught.
                If TXT_Up IsNot Nothing Then TXT_Up.SelectionStart = TXT_Up.Text.Length - 1

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & af & "Calculate resisting pressures with passive earth pressure theory initial with no wall friction")

            Catch ex As Exception
            End Try

            Resist_Kp(MyN, MyW, k)



            '   WRONG TO RECALCULATE PASSIVE PRESSURES WITH WALL FRICTION WHEN RESISTING PRESSURE METHOD IS PASSIVE
            If MyWinst.UseRT_Wall = False Then
                If (MyST.UseWallFRP = True) Or MyWinst.WallIsInclined = True Then
                    If MyWinst.WallIsInclined = True Then

                        EchoString = ""
                        Resist_ReCALC_WallFriction_With_Bwall(MyN, k, MyW, MyST, MyWinst, MyScratch)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & vbTab & "Passive earth pressures include wall friction and wall inclination when applicable.")
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)

                        '   IF THERE ARE WALL FRICTION ANGLES OTHER INCLINATIONS ARE IGNORED
                    Else

                        EchoString = ""
                        Resist_ReCALC_WallFriction(MyN, k, MyW, MyST, af & vbTab, EchoString, tempUserCode, True, MyXML, MyWinst, P3.Soils, P3.GeneralInfo) 'This calcliualte Kp assuming orientation of the wall toe, it should instead apply disregarding the back face inclination
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & vbTab & "Passive earth pressures include wall friction when applicable.")
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)

                    End If
                End If
            Else

                '   REMOVED THIS PART ON APRIL 2, 2022 BECAUSE IT WAS CONTRIBUTING TO A BUG IN PASSIVE PRESSURE CALCULATIONS
                Resist_ReCALC_WallFriction_With_Bwall(MyN, k, MyW, MyST, MyWinst, MyScratch)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & vbTab & "Passive earth pressuresinclude wall friction when applicable, but also include the wall inclination for gravity walls.")

            End If
            MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1.0#)
        End If

        ' Cases 0 and 2 set at-rest resisting pressures with multiplier 1 or Resist_Ko_M, then
        ' recheck the at-rest springs for the wedge solution. Case 3 divides passive by
        ' Resist_KpDIV; for example 300 with a divisor of 1.5 gives 200, and the same divisor goes
        ' to the spring refresh. Cases 4 and 5 use user input. Method 1 was handled above.
        Select Case MyST.Resist_PressureMethod
            Case 0
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Resisting earth pressures are calculated with at-rest coefficients.")
                Resist_Ko(MyN, MyW, 1.0#, k)
                RecheckSKo_ForWedgeSolution(MyN, k, MyW, MyST, EchoString, af)
            Case 2
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Resisting earth pressures are calculated with at-rest coefficients times a multiplier Ko_m= " & MyST.Resist_Ko_M)
                Resist_Ko(MyN, MyW, MyST.Resist_Ko_M, k)
                RecheckSKo_ForWedgeSolution(MyN, k, MyW, MyST, EchoString, af)
            Case 3
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & "Resisting earth pressures are calculated from passive divided by a safety factor FS= " & MyST.Resist_KpDIV)
                MyXML.Add_SimpleEqual("Resisting earth pressures are calculated from passive divided by FS", "passive", Math.Round(MyST.Resist_KpDIV, 3), " ")
                Resist_KpDIV(MyN, MyW, k, MyST.Resist_KpDIV)

                ' Wall friction is added to the divided passive only when Kp did not already come
                ' from the equation (AckPASS false). RT walls use the wall-back version.
                If MyWinst.UseRT_Wall = False And AckPASS = False Then
                    If MyST.UseWallFRP = True Then
                        EchoString = ""
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & vbTab & "The passive pressures also include wall friction when applicable.")
                        Resist_ReCALC_WallFriction(MyN, k, MyW, MyST, af & vbTab, EchoString, tempUserCode, True, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                    End If
                ElseIf MyWinst.UseRT_Wall = True And AckPASS = False Then
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(af & vbTab & "The passive pressures also include wall friction and wall inclination when applicable (gravity walls).")
                    Resist_ReCALC_WallFriction_With_Bwall(MyN, k, MyW, MyST, MyWinst, MyScratch)
                End If
                MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, MyST.Resist_KpDIV)

            Case 4 'USER DEFINED CUSTOM PRESSURES
                Resist_Custom(MyN, k, MyW, MyST)

            Case 5 'USER DEFINED FRICTION OR KP COEFFICIENTS
                Resist_UserDefinedSlopeMethod(MyN, k, MyW, MyST, DS, True, MyXML)

        End Select
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & af & "Examine if minimum pressures must be applied for clays on the driving side.")
        ' Clay minimum resisting pressures are checked after every passive method, with the
        ' driving-side index j as the argument.
        Resist_ShMIN_Clays(MyN, MyW, j, MyST, MyB, False, MySoils, tempUserCode, DS, UseCustomLineMode, MyWsec, MyWinst, P3)
        ' Passive resistance may be ignored over a user depth. The user cap is applied last, so a
        ' passive value of 500 with PassiveMaxPressure 400 ends at 400.
        If MyST.Resist_IgnorePassiveForEmbedmentDepth Then
            Resist_Kp_IgnorePassiveOverDepth(MyW, MyN, j, MyST, MyST.Resist_IgnorePasssiveDepth, True, MyXML, P3.GeneralInfo)
        End If
        If MyST.UseMaxPassivePressure Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ControlChars.NewLine & af & "User is using an upper limit to resisting pressures Ppassive.max= " & Math.Round(MyST.PassiveMaxPressure, 3) & MyI.UnitS)
            MyXML.Add_SimpleEqual("Upper limit to resisting pressures set at " & GREEK_Sigma, "p.h.max", Math.Round(MyST.PassiveMaxPressure, 3), MyI.UnitS)
            Resist_LimitMaxPressure(MyN, MyW, k, MyST.PassiveMaxPressure)
        End If

        '   RECHECK APPLY SAFETY FACTORS FOR EARTH
        Dim DriveF = tempUserCode.S(0).F_DriveEarth
        Dim ResF = 1.0# / tempUserCode.S(0).F_RES
        Dim WaterF = 1.0#
        Dim WallF = 1.0#
        Dim PointLr As Double = 1.0#

        ' With custom drive factors, method 0 uses the active factor and method 1 the at-rest
        ' factor. Both jump straight to applying the factors and skip the general echo. Other
        ' methods keep F_DriveEarth and may set PointLr instead.
        If tempUserCode.S(0).UseCustomFS_DriveActive Then
            If MyST.Drive_PressureMethod = 0 Then

                DriveF = tempUserCode.S(0).FS_DriveActive

                ap = ControlChars.NewLine & vbTab & vbTab & "Base actions for soil are now multiplied by appropriate factors (in this case Code uses ACTIVE factor"
                ap = ap & af & vbTab & "m drive.earth.Active = " & DriveF & ControlChars.NewLine
                ap = ap & af & vbTab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(ResF, 3) & ControlChars.NewLine
                ap = ap & af & vbTab & "Note: water pressures are multiplied on the net water load within the beam analysis"
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ap)
                If DriveF <> 1 Then MyXML.Add_SimpleEqual("m", "drive.Earth", Math.Round(DriveF, 3), " (load factor on active driving earth pressures from design approach)")
                If ResF <> 1 Then _
                    MyXML.Add_TwoParameterFractionExtended("m", "res.Earth", "1", "", "", "Design approach F", "res", "", Math.Round(ResF, 3), " (factor on resisting soil pressures)", 1.0#, 1.0#, 1.0#, Math.Round(tempUserCode.S(0).F_RES, 3))
                GoTo Apply_Factors

            ElseIf MyST.Drive_PressureMethod = 1 Then
                DriveF = tempUserCode.S(0).FS_DriveAtRest

                ap = ControlChars.NewLine & vbTab & vbTab & "Base actions for soil are now multiplied by appropriate factors (in this case Code uses At-rest factor"
                ap = ap & af & vbTab & "m drive.earth.Atrest = " & DriveF & ControlChars.NewLine
                ap = ap & af & vbTab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(ResF, 3) & ControlChars.NewLine
                ap = ap & af & vbTab & "Note: water pressures are multiplied on the net water load within the beam analysis"
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ap)
                If DriveF <> 1 Then MyXML.Add_SimpleEqual("m", "drive.Earth", Math.Round(DriveF, 3), " (load factor on at-rest driving earth pressures from design approach)")
                If ResF <> 1 Then _
                    MyXML.Add_TwoParameterFractionExtended("m", "res.Earth", "1", "", "", "Design approach F", "res", "", Math.Round(ResF, 3), " (factor on resisting soil pressures)", 1.0#, 1.0#, 1.0#, Math.Round(tempUserCode.S(0).F_RES, 3))
                GoTo Apply_Factors

            Else
                If tempUserCode.S(0).UseActiveFactorBelowExcavation Or DS.UseActiveFactorBelowExcavation Then
                    ' PointLr rescales pressures below the excavation from the general drive
                    ' factor to the active factor; for example FS_DriveActive 1.5 with DriveF 1.25
                    ' gives 1.2.
                    PointLr = tempUserCode.S(0).FS_DriveActive / DriveF

                    If PointLr <> 1 Then
                        MyXML.Add_SimpleText("Factor for driving earth pressures below excavation set to active factor.")
                        MyXML.Add_TwoParameterFractionExtended("m", "dr.Earth.belowExc", "F", "dr.Ka", "", "Design approach F", "dr.Apparent", "", Math.Round(PointLr, 3), " (adjustment factor on act. pressures below exc.)", Math.Round(tempUserCode.S(0).FS_DriveActive, 3), 1.0#, 1.0#, Math.Round(DriveF, 3))
                    End If
                End If
            End If
        End If

        If DriveF <> 1 Or ResF <> 1 Then
            ap = ControlChars.NewLine & af & "Base actions for soil are now multiplied by appropriate factors"
            ap = ap & af & vbTab & "m drive.earth = " & DriveF & ControlChars.NewLine
            ap = ap & af & vbTab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(ResF, 3) & ControlChars.NewLine
            ap = ap & af & vbTab & "Note: water pressures are multiplied on the net water load within the beam analysis"
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ap)
        End If

Apply_Factors:
        '   UPDATE SOIL SPRINGS TO RESISTING CONDITIONS
        Conventional_ApplyActionToEarthPressures(MyW, MyN, j, DriveF, ResF, WallF, WaterF, True, MyST.MyXML, DS.ProjectInfo)

        ' The extra below-excavation factor starts at the excavation node. The index is clamped to
        ' 0 when iExc is negative.
        If PointLr <> 1 Then
            Dim IstemALT As Integer = MyW.RES.iExc(MyN)

            IstemALT = Math.Max(IstemALT, 0)
            Conventional_MultiplDrivingPressuresBelowNode(MyW, MyN, j, PointLr, IstemALT, True, MyST.MyXML, DS.ProjectInfo)
        End If

        '   INCREASE APRIL 29, 2022
        If MyWinst.UseRT_Wall = True Then
            If MyW.S = 0 Then
                MyW.S = 1.0#
                MyW.Sact = 1.0#
                MyW.Spass = 1.0#
            End If

            MyW.S = 1.0#
            MyW.Sact = 1.0#
            MyW.Spass = 1.0#
            MyW.Swater = 1.0#
        End If

        DS.SetWallResultSpacings(P3.WallSections)
        RT_Wall_SetNanToZero(MyW, MyN, MyWinst)

        ' Ncus is -1 when the wall has no supports to consider. A single wall counts all supports
        ' regardless of stage. Two-wall designs count only supports that are active in this stage
        ' and attached to this wall at either end. Any exception also gives -1, which leads to the
        ' cantilever solution.
        Dim Ncus As Integer
        Try
            If DS.UseRightWall = False Then
                Ncus = MySP.Count - 1

            Else
                Ncus = -1
                For i = 0 To MySP.Count - 1
                    If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then Ncus = Ncus + 1
                Next
            End If
        Catch ex As Exception
            Ncus = -1
        End Try

        If MyWinst.UseRT_Wall = True Then

            ' RT_Istem is the stem node. After the cantilever solutions, moments and shears are
            ' held constant below it.
            MyW.RT_Istem = DS.ReturnRTstem(MyWinst, Windex, MyW)

        End If


        ' With no supports, the wall is solved as a cantilever. On RT walls, the stem node's
        ' moment and shear are then copied to every lower node.
        If Ncus = -1 Then
            Cantilever_Conventional(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, MySoils, tempUserCode, DS, False, 1.0#, EchoString, TXT_Up, UseCustomLineMode, af, True, MyXML, MyFRM, False, MyWinst, MyScratch, P3)

            'ADD ZERO MOMENT AT RT STEM....
            'APRIL 30, 2022
            If MyWinst.UseRT_Wall = True Then

                For i = Math.Min(MyW.RT_Istem + 1, MyW.Nd) To MyW.Nd
                    MyW.RES.M(i, MyN) = MyW.RES.M(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.RES.VI(i, MyN) = MyW.RES.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.RES.VJ(i, MyN) = MyW.RES.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                Next

            End If


        Else
            ' The loop looks for a reason to leave the cantilever route. Any active support on a
            ' non-RT wall jumps to Skip9, and on RT walls so does any support that is neither a
            ' pile nor a tie-down. If the loop finishes, the cantilever is used; this also happens
            ' when a single wall has supports but none is active in this stage.
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                    If MyWinst.UseRT_Wall = True Then
                        '   MAY 10, 2018, if it is a pile assume cantilever, if it is t-down assume cantilever
                        If SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) = True Then
                            MySP(i).IsPile = True
                        Else
                            MySP(i).IsPile = False
                            If SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) = True Then
                                '   tie down, assume pin
                            Else
                                GoTo Skip9
                            End If
                        End If
                    Else
                        GoTo Skip9
                    End If
                End If
            Next
            ' On this route the shear at the top node is cleared before the cantilever solution.
            MyW.RES.VI(0, MyN) = 0.0#
            Cantilever_Conventional(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, MySoils, tempUserCode, DS, False, 1.0#, EchoString, TXT_Up, UseCustomLineMode, af, True, MyXML, MyFRM, False, MyWinst, MyScratch, P3)
            If MyWinst.UseRT_Wall = True Then
                ' Same copy below the stem as on the plain cantilever route, here using RT_Istem
                ' directly as the source index.
                For i = Math.Min(MyW.RT_Istem + 1, MyW.Nd) To MyW.Nd
                    MyW.RES.M(i, MyN) = MyW.RES.M(MyW.RT_Istem, MyN)
                    MyW.RES.VI(i, MyN) = MyW.RES.VI(MyW.RT_Istem, MyN)
                    MyW.RES.VJ(i, MyN) = MyW.RES.VI(MyW.RT_Istem, MyN)
                Next
            End If
            GoTo Notansh
Skip9:

            ' ncs counts active supports on this wall, leaving out piles and tie-downs on RT
            ' walls. Skip9 is only reached after one counted support is found, so ncs is at least
            ' 1 from here on. The cantilever routes leave ncs at 0.
            ncs = 0


            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                    If MyWinst.UseRT_Wall = True Then

                        '   MAY 10, 2018, if it is a pile assume cantilever, if it is t-down assume cantilever
                        If SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) = True Then
                            GoTo skipa
                        Else
                            If SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False) = True Then
                                GoTo skipa
                            End If
                        End If

                    End If

                    ncs = ncs + 1
                End If
skipa:
            Next

            ' With one counted support, an ordinary wall is solved with Anch_Conventional, and RT
            ' walls use the fixed RT beam solution with the support list.
            If ncs = 1 Then
                '   MAY 10, 2018, when the support is top 5 or has been reasigned somehow as a top ties assign quasi pin support..
                If MyWinst.UseRT_Wall = False Then
                    For i = 0 To MySP.Count - 1
                        If MySP(i).IsActive(MyN) = True AndAlso (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                            iSup = i
                            Exit For
                        End If
                    Next
                    ' iSup is the first active support on this wall in MySP. Ordinary walls
                    ' exclude nothing from the count, so it is the single counted support.
                    Anch_Conventional(MyN, MyW, MySP(iSup), MyST, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MyWinst, P3)
                ElseIf MyWinst.UseRT_Wall = True Then
                    FEM_Solution_Fixed_RT_wall(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyW.RT_Istem, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MyWinst, P3)
                End If
            ElseIf ncs > 1 Then
                '   HERE IS THE BASIC FIXED BEAM ANALYSIS
                If MyWinst.UseRT_Wall = False Then
                    EchoString = ""
                    ' With several supports, the stage's beam analysis type picks the solver. ap
                    ' keeps that solver's description, which is written to the scratch log after
                    ' the optional force redistribution.
                    Select Case MyST.WallBeamAnalysisType
                        Case ConventionalSupportBeamAnalysis.Blum_consistent_derivative
                            ap = ControlChars.NewLine & af & " Wall with multiple supports in stage " & MyN & " analyzed with beam analysis according to Blum"
                            FEM_Solution_Fixed(P3, MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MySoils, MyWinst, False) 'Aug 16, 2021: Add stiffnessing by soil springs.

                        Case ConventionalSupportBeamAnalysis.Wight_negative_M_Method
                            ap = ControlChars.NewLine & af & " Wall with multiple supports in stage " & MyN & " analyzed with simplified beam analysis with negative moments"
                            FEM_Solution_Fixed_SimpleSpanToZeroNetShear(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, MyST.WallBeam_NegativeMomentPercent, loadf, MySoils, MyWinst, P3)

                        Case ConventionalSupportBeamAnalysis.FHWA_simple_span_method
                            ap = ControlChars.NewLine & af & " Wall with multiple supports in stage " & MyN & " analyzed with FHWA simple span beam analysis (very approximate method)"
                            FEM_Solution_Fixed_SimpleSpan(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MySoils, MyWinst, P3)

                        Case ConventionalSupportBeamAnalysis.Cal_Ca_shoring_method
                            ap = ControlChars.NewLine & af & " Wall with multiple supports in stage " & MyN & " analyzed with California Shoring Manual simple span beam analysis (very approximate method)"
                            FEM_Solution_Fixed_SimpleSpanCT_ShoringManual(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, MyST.WallBeam_NegativeMomentPercent, loadf, MySoils, MyWinst, P3)

                        Case ConventionalSupportBeamAnalysis.NORVODEX_method
                            ap = ControlChars.NewLine & af & " Wall with multiple supports in stage " & MyN & " analyzed with beam analysis according to NORVODEX"
                            FEM_Solution_NORVODEX(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MySoils, MyWinst, P3)
                    End Select

                    '--------------------------- Feb 18, 2025 --->
                    If MyST.Multi_DistributeF = True Then
                        Try
                            EchoString = ""
                            Multi_DistributeF(MyN, MyST, MySP, MyW, MyGWTY, j, DS.LineLoads, Windex, DS, MyB, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MySoils, MyWinst, P3)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)
                        Catch ex As Exception
                        End Try
                    End If

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(ap)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(EchoString)

                    EchoString = ""

                    If MyST.WallModelAsLaggingBetweenWalers = True Then ap = ControlChars.NewLine & af & " Wall treated as lagging between supports, ideally waler rings"

                ElseIf MyWinst.UseRT_Wall = True Then

                    FEM_Solution_Fixed_RT_wall(MyN, MyW, MyST, MySP, MyGWTY, MyB, j, k, MyW.RT_Istem, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, af, True, MyXML, loadf, MyWinst, P3)

                End If
            End If
        End If

Notansh:    'if fixed beams fail or otherw

        '   STORE THRUST AT INDIVIDUAL SUPPORTS..
        DeepCalculatorSimple.MSE_PlaceSimplMethodReactions(MyN, DS, MyST, Windex)

        ' Support thrusts from the simple MSE method are stored first, then the MSE sliding and
        ' bearing checks run. -1 marks a check that was not calculated, and the Has flags are set
        ' only when a check returns a value above -1.
        Select Case MyST.MSE_Sliding_METHOD
            Case SafetyCheckMethod.Not_Calculated
                MyST.HasMSE_FSsliding = False
                MyST.FS_Sliding_MSE = -1

            Case SafetyCheckMethod.Plane_Ground_Reinforcement
                MyST.FS_Sliding_MSE = DeepCalculatorSimple.MSE_SlidingCheck(MyN, DS, DS.ProjectInfo, MyST, Windex, j, P3, MySoils, tempUserCode, MyGWTY, MyW,
                                                       SoilCase1, False, 1.0#, MyXML)
                If MyST.FS_Sliding_MSE > -1 Then MyST.HasMSE_FSsliding = True

        End Select
        Select Case MyST.MSE_Bearing_METHOD
            Case SafetyCheckMethod.Not_Calculated
                MyST.HasMSE_FSbearing = False
                MyST.FS_Bearing_MSE = -1
                MyST.FS_ROT_MSE = -1

            Case SafetyCheckMethod.Plane_Ground_Reinforcement
                MyST.FS_Bearing_MSE = DeepCalculatorSimple.MSE_BearingCapacityCheck(MyN, DS, DS.ProjectInfo, MyST, Windex, j, P3, MySoils, tempUserCode, MyGWTY, MyW,
                                                         SoilCase1, False, 1.0#, MyXML, MyST.FS_ROT_MSE)
                If MyST.FS_Bearing_MSE > -1 Then MyST.HasMSE_FSbearing = True

        End Select

        ' For method 17, each soil nail, nail head or permanent anchor in DS.Supports takes the
        ' larger of the MSE simple force and the beam reaction for this stage; for example Tsimple
        ' 45 and Fx 38 give 45. The result is written to both Fx and FxST. EEQ counts every
        ' support in the list, so the label is the support's position in DS.Supports.
        If MyST.Drive_PressureMethod = 17 Then
            Dim EEQ As Integer = -1
            For Each SI In DS.Supports

                EEQ += 1
                If SI.Type = SupportType.Soil_nail Or SI.Type = SupportType.Soil_nailhead Or SI.Type = SupportType.Ground_anchor_perm Then
                    MyXML.Add_SimpleText("Compare georeinforcement force from MSE analysis against beam analysis reactions and use largest load for support at EL." & Math.Round(SI.Z, 3))
                    Dim TSC = Math.Max(SI.SoilReinfResults(MyN).Tsimple, SI.Fx(MyN))
                    MyXML.Add_TwoParameterMaxComma("F", "support." & EEQ, "F", "x.beam",
                                               "T", "mse.simple", Math.Round(TSC, MyI.RoundF), MyI.UnitF)
                    MyXML.Add_TwoParameterMaxComma("F", "support." & EEQ, Math.Round(SI.SoilReinfResults(MyN).Tsimple, MyI.RoundF), "",
                               Math.Round(SI.Fx(MyN), MyI.RoundF), "", Math.Round(TSC, MyI.RoundF), MyI.UnitF)

                    SI.Fx(MyN) = TSC
                    SI.FxST(MyN) = TSC


                End If

            Next


        End If


        ' loadf scales this stage's moment and shear arrays after all solvers have run; with loadf
        ' 1.2 a moment of 50 becomes 60.
        If loadf <> 1 Then
            Multiply_WallM(MyW, MyN, loadf)
            Multiply_WallV(MyW, MyN, loadf)
        End If

        ' The required toe safety factor is set only when a supported solution ran (ncs of 1 or
        ' more).
        If ncs >= 1 Then
            MyST.ToeFS_required = SetMinToeFSrequirements(tempUserCode.S(0), False)
        End If

        If MyWinst.UseRT_Wall = False Then


            ' Available embedment is the excavation-node elevation minus WallBottomActive, divided
            ' by ReqToe, and the toe FS becomes the smaller of this and ToeFS. For example 100 -
            ' 80 = 20 with ReqToe 16 gives 1.25, so a ToeFS of 1.6 becomes 1.25. When ToeFS is
            ' below 1 or ReqToe is not positive, ToeFSembed just copies ToeFS.
            If MyST.Use_FS_Embed = True Then
                Dim EmbedTipEL As Double
                If MyST.ToeFS >= 1 And MyST.ReqToe > 0 Then
                    Try
                        EmbedTipEL = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyST.WallBottomActive
                        MyST.ToeFSembed = EmbedTipEL / MyST.ReqToe
                        MyST.ToeFS = Math.Min(MyST.ToeFSembed, MyST.ToeFS)

                        MyXML.Add_SimpleText("Calculations for wall embedment safety factor based on available length:")
                        MyXML.Add_SimpleEqual("L", "embedment", Math.Round(EmbedTipEL, 3), DS.ProjectInfo.UnitL & " (available wall embedment)")
                        MyXML.Add_SimpleEqual("L", "toe.FS=1.0", Math.Round(MyST.ReqToe, 3), DS.ProjectInfo.UnitL & " (required maximum wall embedment for FS=1.0)")
                        MyXML.Add_TwoParameterFraction("FS", "toe.Embed", "L", "embedment", "L", "toe.FS=1.0", Math.Round(MyST.ToeFSembed, 3), " ")

                    Catch ex As Exception
                    End Try
                Else
                    MyST.ToeFSembed = MyST.ToeFS
                End If
            End If

            MyXML.Add_SimpleEqual("FS", "toe", Math.Round(MyST.ToeFS, 3), " minimum wall embedement safety factor")

        End If
        'clear all springs above the EWS
        If MyW.RES.EL(0) > MyST.WallTopActive Then
            For i = 0 To MyW.Nd
                If MyW.RES.EL(i) > MyST.WallTopActive Then
                    MyW.dx(i, MyN) = 0.0#
                End If

                If MyW.RES.EL(i) <= MyST.WallTopActive Then
                    Exit For
                End If

            Next
        End If

        '   BUG FOR SUPPORTS DEFINED over multiple stages, useful foundation parameter.
        If MyN > 0 And MyST.Mutli_PreviousDx = True Then
            For i = 0 To MyW.Nd
                MyW.dx(i, MyN) = MyW.dx(i, MyN) + MyW.dx(i, MyN - 1)
            Next
        End If

        ' Axial wall loads and the thermal loads on supports are computed after the beam solution
        ' and before support design.
        Calc_AxialWallLoad(MyN, DS, Windex, AxialLoads, MyST.UseWallAxial, P3.WallSections, P3.Steel, P3.Concrete, P3.RebarSteel, P3)

        Dim ThermalSupports As New Support_New
        ThermalSupports.PassThermalLoadsToSupports(MySP, MyN, P3)

        ' Support design text goes to the scratch log only when it is non-empty. Exceptions from
        ' the design step are discarded, so the stage still completes.
        Try
            msg = ""
            Update_SupportDesign(MyN, MySP, MyWinst, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, DS_Index,
                 UseCustomLineMode, False, msg, af, P3)
            If msg <> "" Then
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(" ")
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(msg & ControlChars.NewLine)
                msg = ""
            End If
        Catch ex As Exception
        End Try

        ' RT wall stresses are computed last, after support design.
        If MyWinst.UseRT_Wall = True Then
            '   ADD SOIL ABUTMENT INFORMATION
            Calculate_RT_WallStress(DS.Staging(Windex).RT_Wal, MyWinst, MyN, MyST, j, MyB, MyGWTY, MyI.UnitSystem, MySoils, DS, Windex, tempUserCode, SoilCase1, False, 1.0#, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), UseCustomLineMode, DS_Index, ImpactFromWallIndex, MyW, MyScratch, P3)

        End If

        ' Restores the passive wall friction that case 15 capped. When that case did not run, DFRP
        ' is left unchanged.
        If RestoreDFRP Then DS.Staging(Windex).MyWall.DFRP = SavedDFRP


    End Sub


#End Region

End Module
