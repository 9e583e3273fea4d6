' Moves helical pile analysis settings between a Helical_Analysis_Settings structure and this
' dialog's controls, using the working copy Htemp while the user edits. UpdateForm fills the
' controls from a settings value. It hands the tieback fields to UpdateTBform and the enabled and
' visible state to EnableItems. The click and validation handlers write single choices into Htemp
' and call EnableItems again, so dependent controls follow each change. OK and Cancel only set
' GetValues and hide the form. GetFormValues reads every control into Htemp and copies it to the
' target settings and, optionally, to the stages of the design section.
Partial Public Class FRM_HelicalAnalysisSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only reads H despite ByRef. Stored integers go straight into SelectedIndex, so each stored
    ''' index must be -1 or within that combo's item count, or the assignment throws.
    ''' </summary>
    Private Sub UpdateForm(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
        ' Setting Checked raises CheckedChanged when the state changes, so
        ' RB_Method_Resistance_CheckedChanged also updates GRB_Shaft visibility from here.
        If H.UseTorqueRatingMethod Then
            RB_Method_Torque.Checked = True
        Else
            RB_Method_Resistance.Checked = True
        End If
        TXT_SVElimit.Text = H.LimitSVE
        CHK_UseLimitSVE.Checked = H.UseLimitingEffectiveStress
        CHK_IncludeShaftFriction.Checked = H.IncludeShaftFriction
        CHK_ExamineCorrosion.Checked = H.ExamineDesignLife
        TXT_TimeDes.Text = H.TimeDesign
        CBX_CORMETHOD.SelectedIndex = H.CorrosionApproach
        CHK_UseSoilBonds.Checked = H.UseSoilBonds
        ' UpdateTBform sets this box again from the same MyTB.IsPressured, so both writes agree.
        CHK_Pressure.Checked = H.MyTB.IsPressured
        TXT_DFRP.Text = H.DFRP
        TXT_DFRC.Text = H.DFRC
        CHK_IncludeTip.Checked = H.IncludeTipResistance

        CHK_UseShaftDisturb.Checked = H.UseShaftDisturbanceFactor
        TXT_ShaftDisturbC.Text = H.ShaftDistrurbanceFactor
        CBX_CylinderMethod.SelectedIndex = H.Shaft_Friction_Method
        TXT_LimitBearingFactor.Text = H.LimitFactorBearingDgamma
        CHK_OptionUseBearingLimit.Checked = H.OptionLimitBearingDgamma
        CBX_BearingCapEquation.SelectedIndex = H.BearingCapEquation


        CHK_DepthAnalysis.Checked = H.PerformDepthAnalysis
        TXT_DepthSTep.Text = H.DeltaDepth
        TXT_MaxDepth.Text = H.MaxDepth

        ' EnableItems works from H, not from the controls, so the assignments after it do not
        ' change which controls it enables or shows.
        UpdateTBform(H.MyTB)
        EnableItems(H)


        CHK_PerformSettlement.Checked = H.PerformSettlementAnalysis
        CHK_DefineCapfromPY.Checked = H.DefineCapFromSettlement
        CHK_Distrubance.Checked = H.ConsiderDisturbanceEffects
        TXT_Rm.Text = H.Settlement_Shaft_RM
        TXT_Shaft_EXP.Text = H.Settlement_Shaft_EXP
        TXT_Ymax.Text = H.Settlement_Ymax
        TXT_Settlement_Aeff.Text = H.Settlement_Aeffect
        CHK_Settlement_IncludeCorrosion.Checked = H.Settlement_IncludeCorrosion
        TXT_EXP_Rf.Text = H.Settlement_EXP_Rf

        CBX_SoilPropertiesFromSPT.SelectedIndex = H.SoilFrictionFromSPT
        CHK_EST_Esoil_From_SPT.Checked = H.Soil_EstimateE_FromSPT
        CHK_EST_SU_From_SPT.Checked = H.Soil_EstimateSu_FromSPT
        CHK_Est_OCR_Ko_SPT.Checked = H.Soil_EstimateOCR_FromSPT

        CBX_Formulation.SelectedIndex = H.BearingCapacityFormulation
        ' EnableItems has already chosen the adhesion panel from H.MyTB.Adhesion_Mode, so the
        ' panel matches this selection.
        CBX_Adhesion_Mode.SelectedIndex = H.MyTB.Adhesion_Mode

        TXT_Drilled_ADH_Steel.Text = H.DrilledPile_SteelADH
        TXT_Drilled_Cfactor.Text = H.DrilledPile_Cfactor_Rock
        TXT_Drilled_Nc.Text = H.DrilledPile_NcrRock
        CBX_Drilled_Bearing.SelectedIndex = H.DrilledPile_QRockMethod
        TXT_MaxPercentQultT.Text = H.PercentMaxUpliftSVE
        CHK_LimitTensionSVE.Checked = H.UseMaximumUpliftQultAsPercentageOfSVE
        CBX_Norlund.SelectedIndex = H.NorlandAdjustmentMethod
    End Sub

    ''' <summary>
    ''' The two geotechnical capacity boxes are editable only when UserGeoCap is set;
    ''' CHK_UserGeoCap_Click keeps the same rule afterwards.
    ''' </summary>
    Private Sub UpdateTBform(ByVal MyT As MOD_Tiebacks.Tieback)
        CHK_Pressure.Checked = MyT.IsPressured
        TXT_Pressure.Text = MyT.Pressure
        TXT_Allfactor.Text = MyT.AllSTR
        BTN_FixColor.BackColor = MyT.FixColor
        BTN_FreeColor.BackColor = MyT.StrandColor
        TXT_FallGeo.Text = MyT.FallGEO
        TXT_FmaxGeo.Text = MyT.FmaxGEO
        TXT_FSgeotech.Text = MyT.FSgeo
        If MyT.UserGeoCap = True Then
            CHK_UserGeoCap.Checked = True
            TXT_FallGeo.Enabled = True
            TXT_FmaxGeo.Enabled = True
        Else
            CHK_UserGeoCap.Checked = False
            TXT_FallGeo.Enabled = False
            TXT_FmaxGeo.Enabled = False
        End If
        TXT_Ca1.Text = MyT.aC1
        TXT_Ca2.Text = MyT.aC2
        TXT_Cdens.Text = MyT.Cmult
        TXT_Clim1.Text = MyT.Clim1
        TXT_Clim2.Text = MyT.Clim2
    End Sub

    ''' <summary>
    ''' Paired labels share one unit string, for example both force labels take UnitF.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)
        LAB_F1.Text = MyI.UnitF
        LAB_F2.Text = MyI.UnitF
        LAB_Bond.Text = MyI.UnitQ
        LAB_S2.Text = MyI.UnitS
        LAB_S3.Text = MyI.UnitS
        LAB_L1.Text = MyI.UnitL
        LAB_L2.Text = MyI.UnitL
        LAB_DX2.Text = MyI.UnitD
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Existing results are cleared only after the user confirms; LangNumber = 1 selects the
        ' Italian wording of the same prompt.
        If IsCalculated Then
            Dim MsgRes As Integer
            If LangNumber = 1 Then
                MsgRes = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbNewLine _
                & "Si desidera procedere?", MsgBoxStyle.OkCancel, MyProgName & ": Avviso")
            Else
                MsgRes = MsgBox("This action will reset project results." & vbNewLine _
           & "Do you want to proceed?", MsgBoxStyle.OkCancel, MyProgName & ": WARNING")

            End If

            ' If the confirmation is cancelled, GetValues is not assigned here and the form still
            ' hides, so whatever value it already held stands.
            If MsgRes = vbOK Then
                GetValues = True
                ' Only the current section and its current stage lose their calculated flag.
                DesignSections(nSectionCur).IsCalculated = False
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False

            End If
        Else
            GetValues = True
        End If
        ' Hide rather than Close keeps the form instance and its control values available after
        ' the dialog ends.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click

        GetValues = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Fills Htemp from the controls, then copies it outward. jstage is the last stage index of DS;
    ''' with no stages it is -1 and the stage loop runs zero times.
    ''' </summary>
    Private Sub GetFormValues(ByRef DS As MOD_DesignSection.DesignSection, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
        Dim jstage As Integer
        jstage = DS.Stages.Count - 1

        Htemp.LimitSVE = TXT_SVElimit.Text
        Htemp.UseLimitingEffectiveStress = CHK_UseLimitSVE.Checked
        Htemp.IncludeShaftFriction = CHK_IncludeShaftFriction.Checked
        Htemp.TimeDesign = TXT_TimeDes.Text
        Htemp.ExamineDesignLife = CHK_ExamineCorrosion.Checked
        Htemp.CorrosionApproach = CBX_CORMETHOD.SelectedIndex
        Htemp.UseSoilBonds = CHK_UseSoilBonds.Checked
        Htemp.MyTB.IsPressured = CHK_Pressure.Checked
        Htemp.DFRP = TXT_DFRP.Text
        Htemp.DFRC = TXT_DFRC.Text
        Htemp.IncludeTipResistance = CHK_IncludeTip.Checked
        ' Only this combo maps "nothing selected" (-1) to the first method (0). The other combos
        ' store SelectedIndex as it is, -1 included.
        Htemp.Shaft_Friction_Method = Math.Max(CBX_CylinderMethod.SelectedIndex, 0)
        Htemp.UseShaftDisturbanceFactor = CHK_UseShaftDisturb.Checked
        Htemp.ShaftDistrurbanceFactor = TXT_ShaftDisturbC.Text
        Htemp.LimitFactorBearingDgamma = TXT_LimitBearingFactor.Text
        Htemp.OptionLimitBearingDgamma = CHK_OptionUseBearingLimit.Checked
        Htemp.BearingCapEquation = CBX_BearingCapEquation.SelectedIndex
        Htemp.BearingCapacityFormulation = CBX_Formulation.SelectedIndex

        Htemp.PerformDepthAnalysis = CHK_DepthAnalysis.Checked
        Htemp.MaxDepth = TXT_MaxDepth.Text
        Htemp.DeltaDepth = TXT_DepthSTep.Text


        Htemp.PerformSettlementAnalysis = CHK_PerformSettlement.Checked
        Htemp.DefineCapFromSettlement = CHK_DefineCapfromPY.Checked
        Htemp.ConsiderDisturbanceEffects = CHK_Distrubance.Checked
        Htemp.Settlement_Shaft_RM = TXT_Rm.Text
        Htemp.Settlement_Shaft_EXP = TXT_Shaft_EXP.Text
        Htemp.Settlement_Ymax = TXT_Ymax.Text
        Htemp.Settlement_Aeffect = TXT_Settlement_Aeff.Text
        Htemp.Settlement_IncludeCorrosion = CHK_Settlement_IncludeCorrosion.Checked
        Htemp.Settlement_EXP_Rf = TXT_EXP_Rf.Text

        Htemp.SoilFrictionFromSPT = CBX_SoilPropertiesFromSPT.SelectedIndex
        Htemp.Soil_EstimateE_FromSPT = CHK_EST_Esoil_From_SPT.Checked
        Htemp.Soil_EstimateSu_FromSPT = CHK_EST_SU_From_SPT.Checked
        Htemp.Soil_EstimateOCR_FromSPT = CHK_Est_OCR_Ko_SPT.Checked


        Htemp.DrilledPile_SteelADH = TXT_Drilled_ADH_Steel.Text
        Htemp.DrilledPile_Cfactor_Rock = TXT_Drilled_Cfactor.Text
        Htemp.DrilledPile_NcrRock = TXT_Drilled_Nc.Text
        Htemp.DrilledPile_QRockMethod = CBX_Drilled_Bearing.SelectedIndex
        Htemp.PercentMaxUpliftSVE = TXT_MaxPercentQultT.Text

        Htemp.UseMaximumUpliftQultAsPercentageOfSVE = CHK_LimitTensionSVE.Checked

        Htemp.NorlandAdjustmentMethod = CBX_Norlund.SelectedIndex


        ' Tieback values must be in Htemp.MyTB before the copies below, or H and the stages would
        ' not receive them.
        GetTiebackParam(Htemp.MyTB)
        ' Runs before either CopyTo, so anything it adjusts in Htemp reaches both H and the
        ' stages.
        Htemp.IntegrityTestSoilForPY(MOD_3D_Project.Project3D.Soils)
        ' H is copied with the project's GeneralInfo, while the stage copies below use
        ' DS.ProjectInfo.
        Htemp.CopyTo(H, MOD_3D_Project.Project3D.GeneralInfo)
        ' Walls run from 0 to GetNumberOfWalls inclusive, and stages run from 0 to jstage. For
        ' example, 2 walls returned and 3 stages give 3 × 3 = 9 copies.
        If CHK_ALLSTAGES.Checked Then
            For ip As Integer = 0 To DS.GetNumberOfWalls
                For i As Integer = 0 To jstage
                    Htemp.CopyTo(DS.Staging(ip).S(i).HelicalSettings, DS.ProjectInfo)
                Next i
            Next

        End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateTBform and also reads Adhesion_Mode, which UpdateForm fills. UserGeoCap is not
    ''' read here; CHK_UserGeoCap_Click sets it.
    ''' </summary>
    Private Sub GetTiebackParam(ByRef MyT As MOD_Tiebacks.Tieback)


        MyT.IsPressured = CHK_Pressure.Checked
        MyT.Pressure = TXT_Pressure.Text
        MyT.AllSTR = TXT_Allfactor.Text
        MyT.FixColor = BTN_FixColor.BackColor
        MyT.StrandColor = BTN_FreeColor.BackColor
        MyT.FallGEO = TXT_FallGeo.Text
        MyT.FmaxGEO = TXT_FmaxGeo.Text
        MyT.FSgeo = TXT_FSgeotech.Text
        MyT.aC1 = TXT_Ca1.Text
        MyT.aC2 = TXT_Ca2.Text
        MyT.Cmult = TXT_Cdens.Text
        MyT.Clim1 = TXT_Clim1.Text
        MyT.Clim2 = TXT_Clim2.Text
        MyT.Adhesion_Mode = CBX_Adhesion_Mode.SelectedIndex

    End Sub

    ''' <summary>
    ''' Runs only after TXT_FSgeo_Validating passed, so the error can be cleared. The factor is
    ''' clamped to at least 1; for example, 0.8 is stored as 1 and the box is rewritten to show 1.
    ''' </summary>
    Private Sub TXT_FSgeo_Validated(sender As Object, e As EventArgs) Handles TXT_FSgeotech.Validated
        ErrorProvider1.SetError(sender, "")
        Dim text As String = sender.text
        Dim value As Double = sender.Text
        Try
            Htemp.MyTB.FSgeo = Math.Max(value, 1.0)
            TXT_FSgeotech.Text = Htemp.MyTB.FSgeo
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any exception from ValidatePositiveNumber cancels the focus change, keeping the user in the
    ''' box, and shows its message; the Validated handler clears that message.
    ''' </summary>
    Private Sub TXT_FSgeo_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_FSgeotech.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Settlement_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Rm.Validating, TXT_Shaft_EXP.Validating, TXT_Ymax.Validating, TXT_Settlement_Aeff.Validating, TXT_EXP_Rf.Validating
        ' As TXT_FSgeo_Validating: a settlement parameter must be a positive number before OK can
        ' store it.
        Try
            ValidatePositiveNumber(sender)
            ' The error is cleared here on success rather than in a Validated handler.
            ErrorProvider1.SetError(sender, "")
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checked is read into an Integer, so True becomes -1 and the nonzero test treats it as set.
    ''' The same pattern repeats in the click handlers below.
    ''' </summary>
    Private Sub RB_Torque_Click(sender As Object, e As EventArgs) Handles RB_Method_Torque.Click
        Dim checked As Integer
        checked = sender.Checked
        If checked Then
            Htemp.UseTorqueRatingMethod = True
        Else
            Htemp.UseTorqueRatingMethod = False
        End If
        EnableItems(Htemp)

    End Sub

    ''' <summary>
    ''' Only acts when the button reports checked; it never sets the torque method on.
    ''' </summary>
    Private Sub RB_Shaft_Click(sender As Object, e As EventArgs) Handles RB_Method_Resistance.Click
        Dim checked As Integer
        checked = sender.Checked
        If checked = True Then
            Htemp.UseTorqueRatingMethod = False
        End If
        EnableItems(Htemp)

    End Sub

    Private Sub CHK_IncludeShaft_Click(sender As Object, e As EventArgs) Handles CHK_IncludeShaftFriction.Click
        Dim checked As Integer
        checked = sender.Checked
        If checked Then
            Htemp.IncludeShaftFriction = True
        Else
            Htemp.IncludeShaftFriction = False
        End If
        EnableItems(Htemp)

    End Sub

    Private Sub CHK_UseGeneralBond_Click(sender As Object, e As EventArgs) Handles CHK_UseSoilBonds.Click
        Dim checked As Integer
        checked = sender.Checked


        If checked Then
            Htemp.UseSoilBonds = True
        Else
            Htemp.UseSoilBonds = False
        End If
        EnableItems(Htemp)
    End Sub

    ''' <summary>
    ''' The CheckedChanged handler for this box separately toggles PAN_BOND visibility.
    ''' </summary>
    Private Sub CHK_IsPressured_Click(sender As Object, e As EventArgs) Handles CHK_Pressure.Click
        Dim checked As Integer
        checked = sender.Checked


        If checked Then
            Htemp.MyTB.IsPressured = True
        Else
            Htemp.MyTB.IsPressured = False
        End If
        EnableItems(Htemp)
    End Sub

    Private Sub CHK_UseLimitSVE_Click(sender As Object, e As EventArgs) Handles CHK_UseLimitSVE.Click
        Dim checked As Integer
        checked = sender.Checked

        If checked Then
            Htemp.UseLimitingEffectiveStress = True
        Else
            Htemp.UseLimitingEffectiveStress = False
        End If
        EnableItems(Htemp)
    End Sub

    ''' <summary>
    ''' Re-enables the three group boxes on every call, so their visibility alone decides whether
    ''' they can be seen. Under the torque method the shaft group is disabled. Otherwise, with shaft
    ''' friction, soil bonds disable both pressure controls. Pressure without soil bonds enables the
    ''' checkbox and lets the pressure text follow IsPressured. With neither, the SVE limit text
    ''' follows UseLimitingEffectiveStress. A control that a branch does not touch keeps its earlier
    ''' Enabled state.
    ''' </summary>
    Private Sub EnableItems(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)

        EfgGroupBox10.Enabled = True
        EfgGroupBox7.Enabled = True
        EfgGroupBox9.Enabled = True
        If H.UseTorqueRatingMethod = True Then
            GRB_Shaft.Enabled = False
        Else
            GRB_Shaft.Enabled = True
            If H.IncludeShaftFriction Then
                If H.UseSoilBonds Or H.MyTB.IsPressured Then
                    If H.UseSoilBonds Then
                        CHK_Pressure.Enabled = False
                        TXT_Pressure.Enabled = False
                    Else
                        CHK_Pressure.Enabled = True
                        TXT_Pressure.Enabled = H.MyTB.IsPressured
                    End If
                Else
                    TXT_SVElimit.Enabled = H.UseLimitingEffectiveStress


                End If

            End If

        End If

        ' Both flags start False, so mode 2, or any value not listed, hides both adhesion panels.
        Dim visS1 As Boolean
        Dim visS2 As Boolean

        Select Case H.MyTB.Adhesion_Mode
            Case = 0
                visS1 = True
            Case = 1
                visS2 = True
            Case = 2

        End Select

        PAN_ADH_SINGLE.Visible = visS2
        PAN_ADH.Visible = visS1

    End Sub

    ''' <summary>
    ''' The two text boxes follow the checkbox itself, matching the rule UpdateTBform applies when
    ''' loading.
    ''' </summary>
    Private Sub CHK_UserGeoCap_Click(sender As Object, e As EventArgs) Handles CHK_UserGeoCap.Click
        Dim checked As Integer
        checked = sender.Checked

        If checked Then
            Htemp.MyTB.UserGeoCap = True
        Else
            Htemp.MyTB.UserGeoCap = False
        End If
        TXT_FallGeo.Enabled = CHK_UserGeoCap.Checked
        TXT_FmaxGeo.Enabled = CHK_UserGeoCap.Checked
        EnableItems(Htemp)
    End Sub

    ''' <summary>
    ''' Stores the text into Htemp at once. GetTiebackParam reads the same box again on OK, so both
    ''' paths give the same value.
    ''' </summary>
    Private Sub TXT_FmaxGEO_Validated(sender As Object, e As EventArgs) Handles TXT_FmaxGeo.Validated
        ErrorProvider1.SetError(sender, "")
        Dim text As String = sender.text
        Htemp.MyTB.FmaxGEO = sender.Text

    End Sub

    Private Sub TXT_FmaxGEO_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_FmaxGeo.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_FallGEO_Validated(sender As Object, e As EventArgs) Handles TXT_FallGeo.Validated
        ErrorProvider1.SetError(sender, "")
        Dim text As String = sender.text
        Htemp.MyTB.FallGEO = sender.Text
    End Sub

    Private Sub TXT_FallGEO_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_FallGeo.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_AllSTR_Validated(sender As Object, e As EventArgs) Handles TXT_Allfactor.Validated
        ErrorProvider1.SetError(sender, "")
        Dim text As String = sender.text
        Htemp.MyTB.AllSTR = sender.Text
    End Sub

    ''' <summary>
    ''' Checks run in order. 1.2 throws and keeps focus. Exactly 1 passes the first check and
    ''' reaches the prompt. 0.8 asks whether to use 0.65: OK rewrites the box, Cancel keeps 0.8.
    ''' Values of 0.65 or less pass silently.
    ''' </summary>
    Private Sub TXT_AllSTR_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Allfactor.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim VAL = CDbl(sender.text)
            If VAL > 1 Then
                Throw New Exception("Factor must be less than 1")
            End If
            If VAL > 0.65 Then
                If MsgBox("Typical allowable stress factors are smaller than 0.65" & vbNewLine _
                & "Do you want to use 0.65?", MsgBoxStyle.OkCancel, MyProgName & ": WARNING HIGH ALLOWABLE STRESS FACTOR") = MsgBoxResult.Ok Then

                    sender.TEXT = 0.65
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The ShowDialog result is not checked. Because the dialog starts from the button's current
    ''' color, cancelling leaves both the button and FixColor unchanged.
    ''' </summary>
    Private Sub BTN_FixColor_Click(sender As Object, e As EventArgs) Handles BTN_FixColor.Click
        Dim colorDialog1 As New ColorDialog()
        colorDialog1.AllowFullOpen = False
        colorDialog1.ShowHelp = True
        colorDialog1.Color = BTN_FixColor.BackColor
        colorDialog1.ShowDialog()
        BTN_FixColor.BackColor = colorDialog1.Color
        Htemp.MyTB.FixColor = BTN_FixColor.BackColor
    End Sub

    ''' <summary>
    ''' Same flow as the fixed color button, but for StrandColor.
    ''' </summary>
    Private Sub BTN_FreeColor_Click(sender As Object, e As EventArgs) Handles BTN_FreeColor.Click

        Dim colorDialog1 As New ColorDialog()
        colorDialog1.AllowFullOpen = False
        colorDialog1.ShowHelp = True
        colorDialog1.Color = BTN_FreeColor.BackColor
        colorDialog1.ShowDialog()
        BTN_FreeColor.BackColor = colorDialog1.Color
        Htemp.MyTB.StrandColor = BTN_FreeColor.BackColor
    End Sub

    ''' <summary>
    ''' GetFormValues never reads TXT_Emod, so this handler is the only path shown that sets
    ''' ElasticModification. If the conversion fails, Htemp keeps its previous value.
    ''' </summary>
    Private Sub TXT_EMOD_Validated(sender As Object, e As EventArgs) Handles TXT_Emod.Validated
        ErrorProvider1.SetError(sender, "")
        Dim text As String = sender.text
        Try
            Dim value As Double = sender.Text
            Htemp.ElasticModification = value
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The value must pass ValidateNumber with 0 to 300 as the arguments. Anything above 10 needs a
    ''' Yes to be kept; for example, answering No for 25 throws, cancelling the focus change and
    ''' showing the prompt text as the error.
    ''' </summary>
    Private Sub TXT_EMOD_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Emod.Validating
        Try
            ValidateNumber(sender, 0, 300, "%")
            Dim VAL = CDbl(sender.Text)
            If VAL > 10 Then
                Dim msg$
                msg = "Typical modifications smaller than 10%" & vbNewLine
                msg = msg & "Do you want to keep " & VAL & "?"
                If MsgBox(msg, vbYesNo, MyProgName & ": Unreasonable factor") <> vbYes Then
                    Throw New Exception(msg)
                End If

            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The panel and the limit text box are shown and enabled together only while the limit option
    ''' is checked.
    ''' </summary>
    Private Sub CHK_UseLimitSVE_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseLimitSVE.CheckedChanged
        PAN_SVE.Visible = CHK_UseLimitSVE.Checked
        PAN_SVE.Enabled = CHK_UseLimitSVE.Checked
        TXT_SVElimit.Enabled = PAN_SVE.Visible
    End Sub

    Private Sub CHK_Pressure_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Pressure.CheckedChanged
        PAN_BOND.Visible = CHK_Pressure.Checked
    End Sub

    ''' <summary>
    ''' Visibility here works alongside EnableItems, which also disables GRB_Shaft under the torque
    ''' method.
    ''' </summary>
    Private Sub RB_Method_Resistance_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Method_Resistance.CheckedChanged
        GRB_Shaft.Visible = RB_Method_Resistance.Checked
    End Sub

    ''' <summary>
    ''' Both group boxes are shown only while shaft friction is included; EnableItems always leaves
    ''' them enabled.
    ''' </summary>
    Private Sub CHK_IncludeShaftFriction_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_IncludeShaftFriction.CheckedChanged
        EfgGroupBox7.Visible = CHK_IncludeShaftFriction.Checked
        EfgGroupBox9.Visible = CHK_IncludeShaftFriction.Checked
    End Sub

    ''' <summary>
    ''' The corrosion method and design life groups are shown only while corrosion is examined.
    ''' </summary>
    Private Sub CHK_ExamineCorrosion_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ExamineCorrosion.CheckedChanged
        GRB_CorMethod.Visible = CHK_ExamineCorrosion.Checked
        GRB_DesignTime.Visible = CHK_ExamineCorrosion.Checked
    End Sub

End Class
