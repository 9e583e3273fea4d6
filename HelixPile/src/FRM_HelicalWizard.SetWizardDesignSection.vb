' Turns the helical pile wizard's form inputs into a single-pile DesignSection and also handles
' the wizard's smaller controls. SetWizardDesignSection copies the edited sections from Htemp into
' HelicalAnchors. It then builds one compression stage, plus a tension stage when tension is
' nonzero, and fills stage geometry, pile lengths, per-stage analysis settings, structural code
' factors and loads, in an order where later steps read values set by earlier ones. The remaining
' handlers fill project fields, load a section file into Htemp and the section combo, set the
' unbraced length from menu tags, show or hide panels and list torque profiles.
Partial Public Class FRM_HelicalWizard
    Inherits Form


    Private Sub SetWizardDesignSection(ByRef DS As DesignSection)


        Dim I As Integer
        Dim C1 As Integer
        Dim C2 As Integer
        Dim FCOMP_k As Double
        Dim FTEN_k As Double
        Dim MY_L_FIX_m As Double
        Dim Lfree As Double
        Dim Transfer_ft As Double
        Dim stg As Integer
        Dim Aeffect As Double
        Dim FrictoR As Boolean
        Dim proposefix As Integer



        Dim MyInfo As ProjectInformation = GeneralInfo()
        GetProjectInfo(MyInfo)

        ' Only for the pipe-over-square grouted option, the selected section takes the external
        ' pipe sizes from the text boxes and every section recomputes its pipe properties; this
        ' must happen before the copy below so HelicalAnchors carries the updated values.
        If RB_PIPE_SQUARE_GROUTED.Checked Then
            C1 = CBX_PILE_SECTION.SelectedIndex
            Htemp(C1).HasExternalPipe = True
            Htemp(C1).ExternalPipe.Dp = TXT_EXT_Dp.Text
            Htemp(C1).ExternalPipe.Tp = TXT_EXT_Tp.Text
            For I = 0 To Htemp.GetUpperBound(0)
                Htemp(I).RecalculateExternalPipeBasicProperties()
            Next I
        End If

        ' HelicalAnchors is read later by pile Index, for example to set the minimum grout
        ' diameter.
        MOD_Helical.Helical_Anchor.Copy(Htemp, HelicalAnchors)

        DS.BoringIndex = CBX_Borings.SelectedIndex + 1
        DS.UseCustomLineMode = False

        'the CBX-Borings.index points to the actual index of the boring
        'so, adding 1 gives the boring index number reference

        C2 = 0
        ' CDbl throws on non-numeric text, so invalid force entries stop the whole setup here.
        FCOMP_k = CDbl(Me.TXT_Fcompression.Text)
        FTEN_k = CDbl(TXT_Ftension.Text)
        Transfer_ft = CDbl(TXT_Flateral.Text)
        'always a compression stage
        If FTEN_k <> 0.0# Then
            ' Any nonzero tension, positive or negative, adds stage 1; a zero tension keeps a
            ' single stage 0.
            C2 = 1
        End If

        'C2 now holds the index of the last stage number (zero based)
        DS.SetNumberOfWalls(0)
        DS.RedimPreserveStaging(C2)

        'define walls
        'Make them VERY big--so they have no impact
        For I = 0 To C2
            ' Existing stage objects are reused and only empty slots are created, so the values
            ' set below overwrite earlier ones.
            If DS.Staging(0).S(I) Is Nothing Then
                DS.Staging(0).S(I) = New Stage
            End If
            ' Two points give a flat ground line from the project's left to its right edge at the
            ' boring's EL(1) elevation.
            ReDim DS.Staging(0).S(I).SurfaceL(1)
            DS.Staging(0).S(I).SurfaceL(0).X = DS.ProjectInfo.Left
            DS.Staging(0).S(I).SurfaceL(1).X = DS.ProjectInfo.Right
            DS.Staging(0).S(I).SurfaceL(0).Y = Project3D.Borings(DS.BoringIndex).EL(1)
            DS.Staging(0).S(I).SurfaceL(1).Y = DS.Staging(0).S(I).SurfaceL(0).Y
        Next I

        ' Later code only uses support 0, so one pile is added when the list is empty.
        If DS.PileSupports.Count = 0 Then
            DS.PileSupports.Add(New Pile)
        End If
        ' Both arrays are sized to the stage count C2 so that the IsActive loop and the results
        ' line up with the stages.
        DS.PileSupports(0).MyPile.Redim_Support_Nstages(C2)
        DS.PileSupports(0).Redim_ResultsNstages(C2, True)

        'activate the pile for all stages
        For I = 0 To C2
            DS.PileSupports(0).MyPile.IsActive(I) = True
        Next I

        MY_L_FIX_m = CDbl(TXT_Lfix.Text)
        If RB_ANALYSIS_DEPTH_AUTO.Checked Then
            MY_L_FIX_m = CDbl(TXT_MaxDepth.Value)      'the pile flexible length in m 
            ' Two thirds of the maximum depth, rounded to a whole number; for example, 15 gives
            ' 10.
            MY_L_FIX_m = Math.Round(MY_L_FIX_m * 2.0# / 3.0#, 0)
        End If

        Lfree = 10.0# 'metric, 10 meters.  Considered fixed (assumes proper wall diaphragm interaction)
        If GeneralInfo.UnitSystem > 1 Then Lfree = 3.0# 'ft
        Lfree = CDbl(TXT_LFREE.Text)
        DS.PileSupports(0).MyPile.Lfree = Lfree
        DS.PileSupports(0).MyPile.Lfix = MY_L_FIX_m
        DS.PileSupports(0).MyPile.Lfix = DS.PileSupports(0).Lfix - Lfree

        Dim MinLFix As Double = 5.0 'in meters
        If GeneralInfo.UnitSystem > 1 Then MinLFix = 1.5
        ' When the fixed length falls below the floor (5, or 1.5 when UnitSystem > 1), Lfix is
        ' raised to the floor and Lfree becomes the input length minus the floor, but never less
        ' than 0.5.
        If DS.PileSupports(0).Lfix < MinLFix Then
            DS.PileSupports(0).MyPile.Lfix = MinLFix
            DS.PileSupports(0).MyPile.Lfree = MY_L_FIX_m
            DS.PileSupports(0).MyPile.Lfree -= MinLFix
            DS.PileSupports(0).MyPile.Lfree = Math.Max(DS.PileSupports(0).Lfree, 0.5)

        End If

        DS.PileSupports(0).MyPile.Index = Me.CBX_PILE_SECTION.SelectedIndex
        'deafult, except for load unbraced
        DS.PileSupports(0).MyPile.LuV = Lfree
        DS.PileSupports(0).MyPile.UseCustomUnbraced = CHK_UserUnbraced.Checked
        If CHK_UserUnbraced.Checked Then DS.PileSupports(0).MyPile.LuV = CDbl(TXT_LuV.Text)


        ' Protection thickness is used only when corrosion is examined; otherwise protection is
        ' turned off and the thickness is set to zero.
        If CHK_ExamineCorrosion.Checked Then
            DS.PileSupports(0).MyPile.UseProtection = CHK_IncludeCorrosion.Checked
            If CHK_IncludeCorrosion.Checked Then DS.PileSupports(0).MyPile.Tgalvanize = CDbl(TXT_Tprotect.Text)
        Else
            DS.PileSupports(0).MyPile.UseProtection = False
            DS.PileSupports(0).MyPile.Tgalvanize = 0.0#
        End If

        DS.PileSupports(0).MyPile.kUnbraced = 1.0#
        DS.PileSupports(0).MyPile.IncludeShaftFriction = False
        If RB_TYPE_SQUARE_SHAFT.Checked = False Then

            DS.PileSupports(0).MyPile.IncludeShaftFriction = True
        End If

        DS.PileSupports(0).MyPile.ShaftIsGrouted = False

        DS.PileSupports(0).MyPile.Z = Project3D.Borings(DS.BoringIndex).EL(1)
        DS.PileSupports(0).MyPile.X = 0.0#

        DS.PileSupports(0).MyPile.ShaftGroutLimitLength = False

        ' Non-helical pile types take their section data from NonHelicalSections.
        If RB_Type_HelicalPile.Checked = False Then
            WizardpileNH(DS.PileSupports(0).MyPile, NonHelicalSections, DS)
        End If

        If CHK_TipIsPlugged.Checked Then
            DS.PileSupports(0).MyPile.PileTipPlugCondition = 1
        Else
            DS.PileSupports(0).MyPile.PileTipPlugCondition = 0
        End If

        DS.CPTindex = CBX_CPTs.SelectedIndex - 1

        If RB_Type_HelicalPile.Checked Then
            DS.PileSupports(0).MyPile.GeneralType = 1 'helical
            ' For grouted shafts, the grout diameter is never smaller than the section's Dp. The
            ' free length becomes mdl and the fixed length takes the rest; for example, Lfree 10
            ' and Lfix 8 give Lfix 10 + 8 - 2 = 16 and Lfree 2.
            If RB_SQUARE_GROUTED.Checked = True Or RB_PIPE_GROUTED.Checked = True Then
                Dim mdl As Double = 2.0#
                'total depth overlab is 2 m beyond last helix
                If GeneralInfo.UnitSystem > 1 Then mdl = 0.5#
                DS.PileSupports(0).MyPile.ShaftIsGrouted = True
                DS.PileSupports(0).MyPile.ShaftGroutDiameter = CDbl(TXT_Dgrout.Text)
                DS.PileSupports(0).MyPile.ShaftGroutDiameter = Math.Max(DS.PileSupports(0).MyPile.ShaftGroutDiameter, HelicalAnchors(DS.PileSupports(0).MyPile.Index).Dp)

                DS.PileSupports(0).MyPile.ShaftGroutLimitLength = True
                DS.PileSupports(0).MyPile.ShaftGrout_Offset = CDbl(TXT_Lbot.Text)
                DS.PileSupports(0).MyPile.Lfix = DS.PileSupports(0).Lfree + DS.PileSupports(0).Lfix - mdl
                DS.PileSupports(0).MyPile.Lfree = mdl


            End If

            ' The pipe-over-square option sets the same length split and stores the external pipe
            ' length, but leaves the shaft ungrouted.
            If RB_PIPE_SQUARE_GROUTED.Checked Then
                Dim mdl As Double = 2.0#
                'total depth overlab is 2 m beyond last helix
                If GeneralInfo.UnitSystem > 1 Then mdl = 0.5#

                DS.PileSupports(0).MyPile.Lexternal = CDbl(TXT_PIPE_Lext.Text)
                DS.PileSupports(0).MyPile.ShaftIsGrouted = False

                DS.PileSupports(0).MyPile.Lfix = DS.PileSupports(0).Lfree + DS.PileSupports(0).Lfix - mdl
                DS.PileSupports(0).MyPile.Lfree = mdl
            End If
        End If

        '--------Water Surface ----
        Dim WaterEl As Double

        ' Water elevation is the pile head elevation minus the entered depth; for example, 100 - 3
        ' = 97 for every stage.
        WaterEl = DS.PileSupports(0).Z - CDbl(TXT_WATER_DEPTH.Text)
        For I = 0 To C2
            DS.Staging(0).S(I).Water.Z = WaterEl
        Next I

        '-------End Water Surface ----

        DS.PileSupports(0).ResetLoad(C2, FCOMP_k, Transfer_ft, FTEN_k)

        ' SPT estimates apply only when the SPT combo is past its first entry and the estimate box
        ' is ticked.
        Dim ESTIMATE_SPT As Boolean = False
        If CBX_SPTS.SelectedIndex > 0 Then

            If CHK_SPT_ESTIMATES.Checked = True Then ESTIMATE_SPT = True
        End If
        Dim BearingCapEquationIndex As Integer = 0


        DS.Stages(C2).Mult_Codes(0)

        DS.IncludeInReport = True

        For I = 0 To C2

            ' Clearing SurfaceR leaves only the flat left surface built above.
            DS.Staging(0).S(I).SurfaceR = Nothing


            DS.Staging(0).S(I).Name = "Stage " & CStr(I)
            ' A fresh settings object for each stage discards all earlier per-stage settings, so
            ' every option below is set from the form each time.
            DS.Staging(0).S(I).HelicalSettings = New Helical_Analysis_Settings(GeneralInfo)

            DS.Staging(0).S(I).HelicalSettings.LateralAssume.NonLinearPile = True
            'performs the depth analysis for the helical pile
            DS.Staging(0).S(I).HelicalSettings.PerformDepthAnalysis = RB_ANALYSIS_DEPTH_AUTO.Checked

            'Peforms the settlement analysis
            DS.Staging(0).S(I).HelicalSettings.PerformSettlementAnalysis = CHK_ESTIMATE_PY.Checked
            DS.Staging(0).S(I).HelicalSettings.ExamineDesignLife = CHK_ExamineCorrosion.Checked
            DS.Staging(0).S(I).HelicalSettings.TimeDesign = CDbl(TXT_TimeDes.Text)
            DS.Staging(0).S(I).HelicalSettings.CorrosionApproach = CBX_CORMETHOD.SelectedIndex
            DS.Staging(0).S(I).HelicalSettings.ConsiderDisturbanceEffects = CHK_ConsiderDisturbanceEffects.Checked
            DS.Staging(0).S(I).HelicalSettings.ConsiderUnbracedLength = True
            DS.Staging(0).S(I).HelicalSettings.IncludeShaftFriction = CHK_IncludeShaftResistance.Checked
            ' The pipe-over-square option always turns shaft friction on, whatever the checkbox
            ' says.
            If RB_PIPE_SQUARE_GROUTED.Checked Then
                DS.Staging(0).S(I).HelicalSettings.IncludeShaftFriction = True

            End If
            'doesn't need to be disturbed if helical and has no shaft friction)
            '<MENU FINISH 5/28/2022>
            DS.Staging(0).S(I).HelicalSettings.Shaft_Friction_Method = CBX_CylinderMethod.SelectedIndex
            ' The disturbance factor is switched off and held at 1.
            DS.Staging(0).S(I).HelicalSettings.UseShaftDisturbanceFactor = False
            DS.Staging(0).S(I).HelicalSettings.ShaftDistrurbanceFactor = 1.0#

            '===
            DS.Staging(0).S(I).HelicalSettings.MyTB.Adhesion_Mode = CBX_Creductions.SelectedIndex
            '=== and the Risk Based method
            DS.Staging(0).S(I).HelicalSettings.RiskSettings.RiskMethod = Me.CBX_RiskBased.SelectedIndex
            DS.Staging(0).S(I).IncludeInReport = True 'by default all stages are included 
            ' Combo index minus one, so the combo's first entry gives -1.
            DS.Staging(0).S(I).HelicalSettings.PileSTRcode = CBX_PileSTRmethod.SelectedIndex - 1
            DS.Staging(0).S(I).HelicalSettings.Use_AdditionalMultipliersOnShaft = False
            DS.Staging(0).S(I).HelicalSettings.MULT_Shaft_Cohesion = 1.0#
            DS.Staging(0).S(I).HelicalSettings.MULT_Shaft_Friction = 1.0#
            '------------------




            '====== this changes the Vickar equation data for the formulation of qBearing


            '=============
            DS.Staging(0).S(I).HelicalSettings.BearingCapacityFormulation = Me.CBX_Formulation.SelectedIndex
            DS.Staging(0).S(I).HelicalSettings.BearingCapEquation = CBX_BearingCapEquation.SelectedIndex

            DS.Staging(0).S(I).HelicalSettings.Settlement_EXP_Rf = 0.9

            If RB_ANALYSIS_DEPTH_AUTO.Checked Then

                DS.Staging(0).S(I).HelicalSettings.DeltaDepth = CDbl(TXT_DepthStep.Value)
                DS.Staging(0).S(I).HelicalSettings.MaxDepth = CDbl(TXT_MaxDepth.Value)
                'NOT RELEVANT

            Else
                DS.Staging(0).S(I).HelicalSettings.DeltaDepth = CDbl(TXT_DepthStep.Value)
                DS.Staging(0).S(I).HelicalSettings.MaxDepth = CDbl(TXT_MaxDepth.Value)
            End If

            DS.SPTindex = CBX_SPTS.SelectedIndex - 1

            ' With SPT estimates, stiffness, undrained strength and friction all come from SPT
            ' data, and bearing equation 2 replaces the combo choice set above.
            If ESTIMATE_SPT Then
                DS.Staging(0).S(I).HelicalSettings.Soil_EstimateE_FromSPT = True
                DS.Staging(0).S(I).HelicalSettings.Soil_EstimateSu_FromSPT = True
                DS.Staging(0).S(I).HelicalSettings.SoilFrictionFromSPT = Helical_Soil_Friction_Method.Terzaghi_Peck

                DS.Staging(0).S(I).HelicalSettings.BearingCapEquation = 2 'kulhawy for SPT
            Else
                'not an SPT pile--Nc*Su+Nq*qvp
                DS.Staging(0).S(I).HelicalSettings.Soil_EstimateE_FromSPT = False
                DS.Staging(0).S(I).HelicalSettings.Soil_EstimateSu_FromSPT = False
                DS.Staging(0).S(I).HelicalSettings.SoilFrictionFromSPT = Helical_Soil_Friction_Method.Default_method 'not estimated 
                DS.Staging(0).S(I).HelicalSettings.SoilFrictionFromSPT = Helical_Soil_Friction_Method.Default_method 'not estimated 
                If DS.Staging(0).S(I).HelicalSettings.BearingCapEquation <> 2 Then
                    BearingCapEquationIndex = CBX_BearingCapEquation.SelectedIndex
                End If
                DS.Staging(0).S(I).HelicalSettings.BearingCapEquation = BearingCapEquationIndex

            End If

            ' Tip resistance and the settlement-based capacity definition are always on for wizard
            ' runs.
            DS.Staging(0).S(I).HelicalSettings.IncludeTipResistance = True

            DS.Staging(0).S(I).HelicalSettings.DefineCapFromSettlement = True
            DS.Staging(0).S(I).HelicalSettings.Settlement_Shaft_RM = 4.0#
            DS.Staging(0).S(I).HelicalSettings.Settlement_Shaft_EXP = 1.0#


            'General Settings


            DS.Staging(0).S(I).HelicalSettings.LateralAssume.HeadIsFixedForRotation = CHK_FixedHead.Checked
            ' Linear analysis with uniform k is the default, and a non-linear p-y analysis is used
            ' only when its box is ticked.
            DS.Staging(0).S(I).HelicalSettings.LateralAssume.AnalysisType = Helical_lateral_analysis_type.Linear_Uniform_k_with_Depth
            If CHK_LAT_PY.Checked Then
                DS.Staging(0).S(I).HelicalSettings.LateralAssume.AnalysisType = Helical_lateral_analysis_type.NonLinear_Pile_p_y_analysis
            End If

            DS.Staging(0).S(I).HelicalSettings.CPT_fsSideMethod = CBX_CPT_SideMethod.SelectedIndex
            DS.Staging(0).S(I).HelicalSettings.CPT_TipMethod = CBX_CPT_TipMethod.SelectedIndex
            ' CDbl on the text throws when the field is not numeric.
            DS.Staging(0).S(I).HelicalSettings.CPT_fs_PercentToUpper = CDbl(TXT_CPT_fs_PercentToUpper.Text)

            '<MENU FINISH 5/21/2022>
            DS.Staging(0).S(I).HelicalSettings.UseMaximumUpliftQultAsPercentageOfSVE = CHK_LimitTensionSVE.Checked
            DS.Staging(0).S(I).HelicalSettings.PercentMaxUpliftSVE = CDbl(TXT_MaxPercentQultT.Text)
            '</MENU FINISH>
            DS.Staging(0).S(I).HelicalSettings.Settlement_UseForOptimization = DS.Staging(0).S(I).HelicalSettings.PerformSettlementAnalysis

            DS.Staging(0).S(I).WaveSettings = New WaveAnalysisSettings

        Next I

        DS.DCP_Index = CBX_DCP.SelectedIndex - 1


        ' For non-helical piles, soil bonds are used only when the install method is 4; any other
        ' method turns them off in every stage.
        If DS.PileSupports(0).IsHelical = False Then
            If DS.PileSupports(0).MyPile.PileInstallMethod = 4 Then
                For I = 0 To DS.Stages.Count - 1
                    'grout injection pressure pile
                    DS.Staging(0).S(I).HelicalSettings.UseSoilBonds = True


                Next I
            Else 'shaft friction doesn;t reduce due to disturbance (or not installed this way)
                For I = 0 To DS.Stages.Count - 1
                    'driven pile
                    DS.Staging(0).S(I).HelicalSettings.UseSoilBonds = False
                Next

            End If
        End If
        ' Aeffect is 100 on every path. FrictoR stays False unless the pile is helical with a
        ' non-square shaft, and this loop replaces the shaft friction flags set earlier in the
        ' stage loop.
        Aeffect = 100.0#
        'Settlement parameters are the helical shaft diameter multiplier.
        'if the pile is not helical shaft, then use Nordlund and best not include the shaft resistance
        If RB_Type_HelicalPile.Checked Then
            If RB_TYPE_SQUARE_SHAFT.Checked Then
                Aeffect = 100.0#
            End If
            If RB_TYPE_SQUARE_SHAFT.Checked = False Then FrictoR = True
        End If
        For I = 0 To C2
            DS.Staging(0).S(I).HelicalSettings.Settlement_Aeffect = Aeffect

            DS.Staging(0).S(I).HelicalSettings.IncludeShaftFriction = FrictoR
        Next
        ' The form-level SPT and plate disturbance settings are reset to new objects each time the
        ' section is built.
        SPT_Analysis_Settings = New SPT_Bearing_Analysis(GeneralInfo)

        PlateInstallationDisturb = New PlateDisturbanceFactors


        ' Plate positions are updated after the pile, lengths and stages are set, since they
        ' depend on them.
        DS.UpdateAllPlatePositions(True)


        stg = -1

        ' Combo positions 0 to 3 map to the code numbers 2, 1, 7 and 16; any other index leaves
        ' proposefix at 0.
        Select Case CBX_CODE.SelectedIndex
            Case 0
                proposefix = 2
            Case 1
                proposefix = 1
            Case 2
                proposefix = 7
            Case 3
                proposefix = 16
        End Select


        DS.PassStructuralCodeSettingsToDS(proposefix, True, stg, Project3D)

        For I = 0 To C2

            DS.Staging(0).S(I).HelicalSettings.FS_HelicalBearing = CDbl(TXT_FS_BEARING.Text)
            DS.Staging(0).S(I).HelicalSettings.FS_HelicalShaft = CDbl(TXT_FS_SHAFT.Text)
            DS.Staging(0).S(I).Use_UserTiebackSTRFS = True
            DS.Staging(0).S(I).FS_STR_Wall = CDbl(TXT_FS_STR.Text)
            ' The tieback factor is the reciprocal of the wall factor, rounded to 4 places; for
            ' example, 1.5 gives 0.6667.
            DS.Staging(0).S(I).FS_TiebackSTR = Math.Round((1 / DS.Staging(0).S(I).FS_STR_Wall), 4)
        Next I

        DS.MyInfo.Left = DS.ProjectInfo.Left
        DS.MyInfo.Right = DS.ProjectInfo.Right
        DS.MyInfo.Top = DS.ProjectInfo.Top
        DS.MyInfo.Bottom = DS.ProjectInfo.Bottom

        ' Loads are computed after staging and code settings are complete, once with -1 and once
        ' with 0 as the second argument.
        DS.PileSupports(0).MyLoads.CalculateAllLoadsAllStages(DS, -1)
        DS.PileSupports(0).myLoadsTrap.CalculateAllLoadsAllStages(DS, 0)

        If CHK_ESTIMATE_PY.Checked Then

            ' Entry 0 always takes criterion 0, and entry 1 takes the combo index plus one, so the
            ' combo's first item selects criterion 1.
            ReDim Preserve PileSettlementCriteria(1)
            PileSettlementCriteria(0) = New PileSettlementAcceptance
            PileSettlementCriteria(0).SetCriteria(0, Project3D.GeneralInfo.UnitSystem)
            PileSettlementCriteria(1) = New PileSettlementAcceptance
            PileSettlementCriteria(1).SetCriteria(CBX_AcceptanceCriteria.SelectedIndex + 1, Project3D.GeneralInfo.UnitSystem)
        End If

        DS.PerformTorqueAnalysis = CHK_Torque.Checked
        DS.TorqueFactorProfile = CBX_TorqueProfile.SelectedIndex - 1 'returns -1 id not assigned

        DS.ResetLeftRightLimits()

        ' Texas cone use is cleared first and turned on only when the chosen SPT record is a Texas
        ' cone record. AndAlso keeps an SPTindex of -1 from indexing SPT_Records.
        For I = 0 To C2
            DS.Staging(0).S(I).HelicalSettings.UseTexasDOTcone = False
        Next
        If DS.SPTindex >= 0 AndAlso Project3D.SPT_Records(DS.SPTindex).IsTexasCone Then
            For I = 0 To C2
                ' A selection of -1 or 0 means no Texas cone; choices 1 to 3 pick the method, and
                ' choice 3 also turns off the rock qu option.
                Select Case CBX_TXCONE.SelectedIndex
                    Case -1, 0
                        DS.Staging(0).S(I).HelicalSettings.UseTexasDOTcone = False
                    Case 1 'tex cone
                        DS.Staging(0).S(I).HelicalSettings.UseTexasDOTcone = True
                        DS.Staging(0).S(I).HelicalSettings.TXdotMethod = Helical_TexasDotMethod.TexasApproach

                    Case 2 'salman
                        DS.Staging(0).S(I).HelicalSettings.UseTexasDOTcone = True
                        DS.Staging(0).S(I).HelicalSettings.TXdotMethod = Helical_TexasDotMethod.salman_Method
                    Case 3 'salman rock
                        DS.Staging(0).S(I).HelicalSettings.UseTexasDOTcone = True
                        DS.Staging(0).S(I).HelicalSettings.SalmanUseRockQU = False
                        DS.Staging(0).S(I).HelicalSettings.TXdotMethod = Helical_TexasDotMethod.salman_Rock_Method
                End Select

            Next I
        End If

    End Sub


    ''' <summary>
    ''' With On Error Resume Next, a failing assignment is skipped and the rest still run; the
    ''' calculation date is always today.
    ''' </summary>
    Private Sub GetProjectInfo(ByRef MyI As ProjectInformation)
        'WARNING------------------
        On Error Resume Next
        MyI.Name = TXT_ProjectName.Text
        MyI.FileNumber = TXT_FileNumber.Text
        MyI.Engineer = TXT_Engineer.Text
        MyI.CalcDate = Date.Today
        MyI.Description = TXT_ProjectDescription.Text
        MyI.MyAddress = TXT_Address.Text
        MyI.MyCity = TXT_City.Text
        MyI.MyState = TXT_State.Text
        MyI.MyCountry = TXT_Country.Text
    End Sub

    ''' <summary>
    ''' Writes back only the name, file number, engineer and description fields, ignoring errors.
    ''' </summary>
    Private Sub UpdateProjectInfo(ByRef MyI As ProjectInformation)
        'WARNING------------------
        On Error Resume Next
        TXT_ProjectName.Text = MyI.Name
        TXT_FileNumber.Text = MyI.FileNumber
        TXT_Engineer.Text = MyI.Engineer

        TXT_ProjectDescription.Text = MyI.Description
    End Sub


    ''' <summary>
    ''' Opens a section file from the manufacturer's subfolder. If it loads, the user either appends
    ''' it to Htemp as a new combo item, which is then selected, or overwrites the selected section.
    ''' The drawing is refreshed even when the dialog is cancelled.
    ''' </summary>
    Private Sub OpenStandardManufacturer(ByRef MyManName As String)

        Dim MyDirectory As String = ParentDirectory & "TXTdata\HelicalSections" & "\" & MyManName
        Dim openFileDialog1 As New OpenFileDialog

        Dim iH As Integer = CBX_PILE_SECTION.SelectedIndex
        With openFileDialog1
            .AddExtension = True
            .DefaultExt = ".HELS"
            .Title = "Open helical section from database"
            .InitialDirectory = MyDirectory

            .RestoreDirectory = True

            If .ShowDialog() = DialogResult.OK Then


                Dim MyHT As New Helical_Anchor
                If MyHT.OpenFromXML(.FileName) Then

                    If MsgBox("Would you like to add this as a new helical section?", MsgBoxStyle.YesNo, MyProgName & ": Add as new section?") = MsgBoxResult.Yes Then

                        iH = Htemp.GetUpperBound(0) + 1
                        ReDim Preserve Htemp(iH)
                        Htemp(iH) = New Helical_Anchor
                        MyHT.Copy(MyHT, Htemp(iH))
                        CBX_PILE_SECTION.Items.Add(Htemp(iH))
                        CBX_PILE_SECTION.SelectedIndex = iH
                    Else
                        MyHT.Copy(MyHT, Htemp(iH))
                    End If

                    CBX_PILE_SECTION.Items(iH) = Htemp(iH).Name 'update the listed item
                    UpdateHelicalSectionData(Htemp(iH))
                End If


            End If
        End With

        UpdatePileSecDrawing()
    End Sub

    ''' <summary>
    ''' Each menu item holds its length in Tag. When UnitSystem &gt; 1 it is scaled by ft_m and
    ''' rounded to 3 places. Any exception, such as a non-numeric tag, is ignored and the text box
    ''' is left unchanged.
    ''' </summary>
    Private Sub VerySoftSoilLu20FtToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SoftSoilLu15FtToolStripMenuItem.Click, MediumSoilLuToolStripMenuItem.Click,
        VeryStiffSoilLu5FtToolStripMenuItem.Click, NYCUtiltiesLu10FtToolStripMenuItem.Click, VerySoftSoilLu20FtToolStripMenuItem.Click

        Try

            Dim mydim As Double = sender.tag
            If GeneralInfo.UnitSystem > 1 Then mydim = Math.Round(mydim * ft_m, 3)
            TXT_LuV.Text = mydim
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BTN_ToolLuV_Click(sender As Object, e As EventArgs) Handles BTN_ToolLuV.Click

        ' The menu opens just right of the button and below it, in form coordinates built from the
        ' tab, group box and panel offsets (the button sits in PAN_Unbraced inside GRB_Unbraced).
        Dim L As Integer = TAB_WIZ.Location.X + GRB_Unbraced.Location.X + PAN_Unbraced.Location.X + sender.location.x + 15 + sender.width
        Dim t As Integer = TAB_WIZ.Location.Y + GRB_Unbraced.Location.Y + PAN_Unbraced.Location.Y + sender.location.y + 23
        CNTM_LuV.Show(Me, L, t)
    End Sub


    ''' <summary>
    ''' The panel for the unbraced length is shown only when a user value is chosen.
    ''' </summary>
    Private Sub CHK_UserUnbraced_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UserUnbraced.CheckedChanged
        PAN_Unbraced.Visible = CHK_UserUnbraced.Checked
    End Sub


    ''' <summary>
    ''' The acceptance criteria group is shown only when settlement analysis is chosen.
    ''' </summary>
    Private Sub CHK_ESTIMATE_PY_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ESTIMATE_PY.CheckedChanged
        GRB_Criteria.Visible = CHK_ESTIMATE_PY.Checked
    End Sub

    Private Sub CHK_ConsiderDisturbanceEffects_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ConsiderDisturbanceEffects.CheckedChanged
        BTN_DistrurbFactors.Visible = CHK_ConsiderDisturbanceEffects.Checked
    End Sub

    ''' <summary>
    ''' When the disturbance factors dialog returns True, every design section is rebuilt so the new
    ''' factors take effect.
    ''' </summary>
    Private Sub BTN_DistrurbFactors_Click(sender As Object, e As EventArgs) Handles BTN_DistrurbFactors.Click
        If (New FRM_PlateDistrurbanceEffectsvb).GetVals Then
            Dim DS() As DesignSection
            DS = DesignSections()
            ResetALLDesignSections(DS)
        End If

    End Sub

    Private Sub CHK_Torque_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Torque.CheckedChanged
        PAN_Torque.Visible = CHK_Torque.Checked

    End Sub


    ''' <summary>
    ''' Fills the list with "Not assigned" first, so the combo index minus one equals the profile
    ''' index used for TorqueFactorProfile. A null array leaves only that entry.
    ''' </summary>
    Private Sub Update_TorqueProfileListElegant(ByRef L As Elegant.Ui.ComboBox, ByRef B() As TorqueFactorProfile)

        'fill in the list with the profiles
        L.Items.Clear()
        L.Items.Add("Not assigned")
        If B Is Nothing Then Exit Sub

        Dim MyN As String
        'get the total number of base information
        Dim NumBores As Integer = B.GetUpperBound(0)
        For I = 0 To NumBores
            MyN = B(I).Name 'will always have a name
            L.Items.Add(MyN)

        Next

    End Sub
End Class
