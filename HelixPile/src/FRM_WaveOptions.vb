''' <summary>
''' A modal dialog for editing wave-analysis settings: UpdateFRM loads a settings object into the
''' controls and GetFRM parses the controls back into one. Each editing constructor loads the
''' values, calls ShowDialog, which blocks until OK or Cancel hides the form, and then copies the
''' values back only if GetVals is True. BTNOk sets GetVals only after a trial parse into a scratch
''' object succeeds. The stage constructor fills the stage pickers from the parent design section's
''' Staging(0) and writes the result into one stage, a range of stages or all of them. The XML
''' constructor never shows the dialog; it only registers the form's controls for localization.
''' </summary>
Public Class FRM_WaveOptions
    ''' <summary>
    ''' Set to True only by BTNOk after every field parses; stays False on Cancel or any other
    ''' close, so callers skip copying values back.
    ''' </summary>
    Public GetVals As Boolean
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        MOD_Localization.InitFormLocale(Me)
        ' The form is never shown here; its controls are only added under node in xDoc.
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
    Public Sub New(ByRef o As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MOD_Localization.InitFormLocale(Me)
        ' Units and values must be loaded before ShowDialog, because ShowDialog does not return
        ' until the form is hidden.
        UpdateUnits(MOD_3D_Project.GeneralInfo)
        UpdateFRM(o)
        ShowDialog()
        'apply to 
        CBX_ApplyToWalls.Visible = False
        If GetVals Then
            ' Writes the edited values into o only when the dialog was accepted with OK.
            GetFRM(o)
        End If
    End Sub
    Public Sub New(ByRef nDES1 As Integer, ByRef Windex As Integer, ByRef iST As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        MOD_Localization.InitFormLocale(Me)
        ' nDES1 is resolved to its parent design section's index, and staging and stage settings
        ' are then read from that parent.
        Dim Mypi As Integer = MOD_DesignSection.GetMyDSparent(MOD_3D_Project.DesignSections, nDES1)
        UpdateUnits(MOD_3D_Project.GeneralInfo)

        ' All three stage pickers are filled from the same Staging(0), so their indexes line up
        ' with the stage indexes that GetForm writes to.
        MOD_StageClass.UpdateStageListComboBox(MOD_3D_Project.DesignSections(Mypi).Staging(0), CBX_ApplyStage)
        MOD_StageClass.UpdateStageListComboBox(MOD_3D_Project.DesignSections(Mypi).Staging(0), CBX_Stage1)
        MOD_StageClass.UpdateStageListComboBox(MOD_3D_Project.DesignSections(Mypi).Staging(0), CBX_Stage2)

        Dim WW As Integer = Math.Max(0, Windex)
        ' The form starts from the settings of stage iST.
        UpdateFRM(MOD_3D_Project.DesignSections(Mypi).Stages(iST).WaveSettings)
        'apply to 
        CBX_ApplyToWalls.Items.Add("Apply same settings on all walls")
        CBX_ApplyToWalls.Visible = False

        CBX_ApplyToWalls.SelectedIndex = 0
        ' iST must be a valid index in CBX_ApplyStage, or setting SelectedIndex throws; by default
        ' the settings apply to that single stage.
        CBX_ApplyStage.SelectedIndex = iST
        RB_Apply_ToStage.Checked = True
        ShowDialog()
        If GetVals Then
            ' Writes the settings into whichever stages the Apply radio buttons select.
            GetForm(MOD_3D_Project.DesignSections(Mypi), CBX_ApplyToWalls.SelectedIndex - 1)
        End If
    End Sub
    ''' <summary>
    ''' Enum values become combo indexes through CInt, so each combo's item order must match its
    ''' enum's order. Setting SelectedIndex fires the SelectedIndexChanged handlers below, so the
    ''' panels end up shown or hidden to match the loaded values.
    ''' </summary>
    Private Sub UpdateFRM(ByRef w As MOD_WavePressures.WaveAnalysisSettings)
        CBX_DesignMethod.SelectedIndex = CInt(w.DesignMethod)
        CBX_METHOD_SEAWARD.SelectedIndex = CInt(w.DesignMethod_Seaward)
        TXT_BETA.Text = CStr(w.BETA)
        TXT_Hdesign.Text = CStr(w.Hdesign)
        CBX_Hdesign.SelectedIndex = CInt(w.Hdesign_Option)
        TXT_Hs.Text = CStr(w.Hs)
        TXT_H.Text = CStr(w.H)
        TXT_H1_3.Text = CStr(w.H1_3)
        TXT_H1_10.Text = CStr(w.H1_10)
        TXT_Hmo.Text = CStr(w.Hmo)
        CHK_LowWaveUplift.Checked = w.LowWaveBaseAssumeUplift
        CHK_LowWaveBase_LandwardValue.Checked = w.LowWaveBaseUplift_UseLandwardValue
        TXT_Duration.Text = CStr(w.Duration)
        TXT_Tp.Text = CStr(w.Tp)
        TXT_T1_3.Text = CStr(w.T1_3)
        TXT_Tavg.Text = CStr(w.Tavg)
        TXT_Tloc.Text = CStr(w.Tloc)
        TXT_L.Text = CStr(w.L)
        CBX_WaveLengthMethod.SelectedIndex = CInt(w.WaveLengthMethod)
        CBX_SIDE.SelectedIndex = CInt(w.Side)
        CBX_WaveType.SelectedIndex = CInt(w.WaveType)
        CBX_WAVELEFT.SelectedIndex = CInt(w.WaveTypeLeft)
        CBX_WAVERIGHT.SelectedIndex = CInt(w.WaveTypeRight)
        TXT_GODA_l1.Text = CStr(w.Goda_l1)
        TXT_GODA_L2.Text = CStr(w.Goda_l2)
        TXT_GODA_l3.Text = CStr(w.Goda_l3)
        TXT_Hsi.Text = CStr(w.Hsi)
        CBX_BrokenTop.SelectedIndex = w.BrokenTopOption
        CBX_RubbleMound.SelectedIndex = w.RubbleMoundReductions
        CHK_UseLowWaveFactor.Checked = w.UseLowWaveAdjustment
        TXT_LowWaveFactor.Text = CStr(w.lowWaveAdjust)
        TXT_Cr.Text = CStr(w.Cr)
        ' The combo is populated before its index is set, because SelectedIndex must fall within
        ' the item count.
        MOD_WavePressures.WaveAnalysisSettings.PopulateOverTopComboBox(CBX_Overtopping)
        CBX_Overtopping.SelectedIndex = w.EuroTopEquation

        CBX_ForeShore.SelectedIndex = w.InfluenceOfForeshore
        TXT_Cp.Text = CStr(w.Cp)
        CBX_ASCE_7_RISKCATEGORY.SelectedIndex = w.ASCE7_RISK_CATEGORY

        CHK_IsBreakingWave.Checked = w.isASCEbreakingWave
        CHK_FootingUplift.Checked = w.FootingIncludeUplift
    End Sub
    ''' <summary>
    ''' CDbl parses with the current culture and throws on empty or non-numeric text. Fields
    ''' assigned before the failing line are already changed in w, so BTNOk first runs this on a
    ''' scratch object.
    ''' </summary>
    Private Sub GetFRM(ByRef w As MOD_WavePressures.WaveAnalysisSettings)
        w.DesignMethod = CBX_DesignMethod.SelectedIndex
        w.DesignMethod_Seaward = CBX_METHOD_SEAWARD.SelectedIndex
        w.BETA = CDbl(TXT_BETA.Text)
        w.Hdesign = CDbl(TXT_Hdesign.Text)
        w.Hdesign_Option = CBX_Hdesign.SelectedIndex
        w.LowWaveBaseAssumeUplift = CHK_LowWaveUplift.Checked
        w.LowWaveBaseUplift_UseLandwardValue = CHK_LowWaveBase_LandwardValue.Checked
        w.Hs = CDbl(TXT_Hs.Text)
        w.H1_3 = CDbl(TXT_H1_3.Text)
        w.H1_10 = CDbl(TXT_H1_10.Text)
        w.H = CDbl(TXT_H.Text)
        w.Hmo = CDbl(TXT_Hmo.Text)
        w.Duration = CDbl(TXT_Duration.Text)
        w.Tp = CDbl(TXT_Tp.Text)
        w.T1_3 = CDbl(TXT_T1_3.Text)
        w.Tavg = CDbl(TXT_Tavg.Text)
        w.Tloc = CDbl(TXT_Tloc.Text)
        w.L = CDbl(TXT_L.Text)
        w.WaveLengthMethod = CBX_WaveLengthMethod.SelectedIndex
        w.Side = CBX_SIDE.SelectedIndex
        w.WaveType = CBX_WaveType.SelectedIndex
        w.WaveTypeLeft = CBX_WAVELEFT.SelectedIndex
        w.WaveTypeRight = CBX_WAVERIGHT.SelectedIndex
        w.Goda_l1 = CDbl(TXT_GODA_l1.Text)
        w.Goda_l2 = CDbl(TXT_GODA_L2.Text)
        w.Goda_l3 = CDbl(TXT_GODA_l3.Text)
        w.BrokenTopOption = CBX_BrokenTop.SelectedIndex
        w.RubbleMoundReductions = CBX_RubbleMound.SelectedIndex
        w.Hsi = CDbl(TXT_Hsi.Text)
        w.UseLowWaveAdjustment = CHK_UseLowWaveFactor.Checked
        w.lowWaveAdjust = CDbl(TXT_LowWaveFactor.Text)
        w.Cr = CDbl(TXT_Cr.Text)
        w.InfluenceOfForeshore = CBX_ForeShore.SelectedIndex
        w.EuroTopEquation = CBX_Overtopping.SelectedIndex
        w.Cp = CDbl(TXT_Cp.Text)
        w.ASCE7_RISK_CATEGORY = CBX_ASCE_7_RISKCATEGORY.SelectedIndex

        w.isASCEbreakingWave = CHK_IsBreakingWave.Checked
        w.FootingIncludeUplift = CHK_FootingUplift.Checked
    End Sub
    Private Sub UpdateUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
        LAB_L1.Text = MyI.UnitL
        LAB_L2.Text = MyI.UnitL
        LAB_L3.Text = MyI.UnitL
        LAB_L4.Text = MyI.UnitL
        LAB_L5.Text = MyI.UnitL
        LAB_L6.Text = MyI.UnitL
        LAB_L7.Text = MyI.UnitL
        LAB_L11.Text = MyI.UnitL

    End Sub

    Private Sub CBX_Hdesign_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Hdesign.SelectedIndexChanged
        ' Only option 0 shows the panel for a manually entered design height.
        If CBX_Hdesign.SelectedIndex = 0 Then
            PAN_HDESIGN.Visible = True
        Else
            PAN_HDESIGN.Visible = False
        End If
    End Sub

    Private Sub CBX_WaveLengthMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_WaveLengthMethod.SelectedIndexChanged
        If CBX_WaveLengthMethod.SelectedIndex = 0 Then
            PAN_L.Visible = True
        Else
            PAN_L.Visible = False
        End If
    End Sub

    Private Sub CBX_SIDE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SIDE.SelectedIndexChanged
        ' Side index 3 swaps the single wave-type panel for the left/right pair, which feeds
        ' WaveTypeLeft and WaveTypeRight.
        If CBX_SIDE.SelectedIndex = 3 Then
            PAN_WAVE_BOTH.Visible = True
            PAN_WAVE.Visible = False
        Else
            PAN_WAVE_BOTH.Visible = False
            PAN_WAVE.Visible = True
        End If
    End Sub

    Private Sub CBX_DesignMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DesignMethod.SelectedIndexChanged
        ' The Goda group shows for methods 6, 7 and 9, and Hsi is enabled for 8 and 9, so method 9
        ' gets both.
        If CBX_DesignMethod.SelectedIndex = 6 Or CBX_DesignMethod.SelectedIndex = 7 Or CBX_DesignMethod.SelectedIndex = 9 Then
            GRB_GODA.Visible = True
        Else
            GRB_GODA.Visible = False
        End If

        If CBX_DesignMethod.SelectedIndex = 8 Or CBX_DesignMethod.SelectedIndex = 9 Then
            PAN_HSI.Enabled = True
        Else
            PAN_HSI.Enabled = False
        End If
        ' Method 0 hides the low-wave panel and disables the options panel; every higher index
        ' enables both.
        If CBX_DesignMethod.SelectedIndex > 0 Then
            PAN_LOW_METHOD.Visible = True
            PAN_OPTS.Enabled = True
        Else
            PAN_LOW_METHOD.Visible = False
            PAN_OPTS.Enabled = False
        End If
        If CBX_DesignMethod.SelectedIndex = 11 Then
            PAN_ASCE.Visible = True
        Else
            PAN_ASCE.Visible = False
        End If
        ' This check sets PAN_ASCE last, so the panel ends up visible for methods 11 and 12.
        If CBX_DesignMethod.SelectedIndex = 11 Or CBX_DesignMethod.SelectedIndex = 12 Then
            PAN_ASCE.Visible = True
        Else
            PAN_ASCE.Visible = False
        End If
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Validating on a throwaway object means a bad entry shows its message, keeps the dialog
        ' open and leaves the caller's settings untouched.
        Dim chk As New MOD_WavePressures.WaveAnalysisSettings
        Try
            GetFRM(chk)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return
        End Try
        GetVals = True
        ' Hide rather than Close ends ShowDialog while keeping the controls alive, so the
        ' constructor can still read them.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        ' GetVals stays False, so nothing is written back.
        Me.Hide()
    End Sub

    Private Sub RB_Apply_ToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_ToStage.CheckedChanged
        CBX_ApplyStage.Enabled = RB_Apply_ToStage.Checked
    End Sub

    Private Sub RB_Apply_FromStageToStage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Apply_FromStageToStage.CheckedChanged
        PAN_ApplyToStages.Enabled = RB_Apply_FromStageToStage.Checked
    End Sub
    Private Sub GetForm(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyWallindex As Integer)
        GetForm(DS.Staging(0))
    End Sub

    Private Sub GetForm(ByRef ST As MOD_StageHolders.StageHolder)
        Dim STi As Integer = 0
        ' The default range covers every stage and is used when neither radio button is checked;
        ' with zero stages, STe is -1 and the loop never runs.
        Dim STe As Integer = ST.S.Count - 1
        If RB_Apply_ToStage.Checked Then
            STi = CBX_ApplyStage.SelectedIndex
            STe = STi
        End If
        If RB_Apply_FromStageToStage.Checked Then
            STi = CBX_Stage1.SelectedIndex
            ' If Stage1 comes after Stage2, for example 3 to 1, the loop runs zero times; a picker
            ' with no selection gives -1, and ST.S(-1) throws.
            STe = CBX_Stage2.SelectedIndex
        End If
        For i1 As Integer = STi To STe
            ' Each stage gets its own parse of the controls, so every stage in the range receives
            ' the same values.
            GetFRM(ST.S(i1).WaveSettings)
        Next
    End Sub

    Private Sub BTN_SELECT_CEM_Click(sender As Object, e As EventArgs) Handles BTN_SELECT_CEM.Click
        ' The current entries are parsed into a new object for FRM_WaveSelection; unparsable text
        ' throws out of this handler.
        Dim w As New MOD_WavePressures.WaveAnalysisSettings
        GetFRM(w)
        Dim oW As New FRM_WaveSelection(w)
        ' GetVals is read immediately after construction.
        If oW.GetVals Then
            ' Hsi is set to the selected Hs before the form is reloaded from w.
            w.Hsi = w.Hs
            UpdateFRM(w)
        End If
    End Sub

    Private Sub CHK_UseLowWaveFactor_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseLowWaveFactor.CheckedChanged
        PAN_LOW_WAVE_FACTOR.Visible = CHK_UseLowWaveFactor.Checked
    End Sub

    Private Sub Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Cr07To09ForLittleBreakingAndLowMoundsToolStripMenuItem.Click, Cr05To07ForHeavyBreakingAndorLargeMoundsToolStripMenuItem.Click, Cr09Overtopping1RcHs3ToolStripMenuItem.Click
        ' The three Cr menu items share this handler, and each item's Tag holds the Cr value put
        ' into the text box.
        TXT_Cr.Text = sender.Tag
    End Sub

    Private Sub BTN_Cr_EST_Click(sender As Object, e As EventArgs) Handles BTN_Cr_EST.Click
        ' The menu opens in the button's parent, offset 30 right and 60 down from the button's
        ' top-left corner.
        CNTM_Cr.Show(BTN_Cr_EST.Parent, BTN_Cr_EST.Location.X + 30, BTN_Cr_EST.Location.Y + 60)
    End Sub

    Private Sub CBX_Overtopping_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Overtopping.SelectedIndexChanged
        ' The foreshore panel shows for every overtopping equation except index 0.
        If CBX_Overtopping.SelectedIndex > 0 Then
            PAN_FORESHORE.Visible = True
        Else
            PAN_FORESHORE.Visible = False
        End If


    End Sub

    Private Sub CBX_ASCE_7_RISKCATEGORY_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ASCE_7_RISKCATEGORY.SelectedIndexChanged
        ' Only risk category index 4 shows the Cp panel.
        If CBX_ASCE_7_RISKCATEGORY.SelectedIndex = 4 Then
            PAN_CP.Visible = True
        Else
            PAN_CP.Visible = False
        End If
    End Sub
End Class
