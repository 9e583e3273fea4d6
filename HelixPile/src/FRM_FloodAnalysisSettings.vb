''' <summary>
''' Edits the flood load settings of a design section's stages through a modal dialog that the
''' constructor builds, shows and then applies. The constructor fills unit labels, the three stage
''' lists and the inputs from the chosen stage's FloodSettings, then blocks in ShowDialog until OK
''' or Cancel hides the form. Only when OK set GetVals does it copy the inputs into the stages
''' picked by the apply radio buttons: GetForm and GetFRM write every setting into Staging(0),
''' GetFRMbase writes location type and risk category into DS.Stages, and water elevations are then
''' recomputed. The SelectedIndexChanged handlers show or hide panels so only inputs that matter for
''' the chosen modes are visible.
''' </summary>
Class FRM_FloodAnalysisSettings
    Public GetVals As Boolean

    Friend Sub New(ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Int32, ByRef iST As Int32)
        InitializeComponent()
        Call UpdateUnits(DS.ProjectInfo)

        Call MOD_StageClass.UpdateStageListComboBox(DS.Stages, CBX_ApplyStage)
        Call MOD_StageClass.UpdateStageListComboBox(DS.Stages, CBX_Stage1)
        Call MOD_StageClass.UpdateStageListComboBox(DS.Stages, CBX_Stage2)

        ' Runs after the stage lists are filled; setting each SelectedIndex in UpdateFRM raises
        ' the matching handler below, so panel visibility follows the loaded modes with no
        ' separate refresh.
        Call Me.UpdateFRM(DS.Stages(iST).FloodSettings)

        Me.CBX_ApplyToWalls.Items.Add("Apply same settings on all walls")
        Me.CBX_ApplyToWalls.SelectedIndex = 0
        Me.CBX_ApplyToWalls.Visible = False
        ' Valid only because CBX_ApplyStage was filled above; it preselects the stage whose
        ' settings were loaded.
        Me.CBX_ApplyStage.SelectedIndex = iST
        Me.RB_Apply_ToStage.Checked = True


        ' Hide in BTNOk_Click or BTNCancel_Click ends the modal loop, so execution resumes here
        ' with GetVals telling which button was pressed.
        Me.ShowDialog()

        ' GetVals starts False for each new form, so Cancel or closing the window leaves DS
        ' untouched.
        If GetVals = True Then
            Dim WallIndex As Int32 = Me.CBX_ApplyToWalls.SelectedIndex - 1

            Call GetForm(DS, WallIndex)

            For iWall = 0 To 0
                Dim iStart As Int32 = 0
                ' With neither radio button checked, the range starts at 0 and ends at
                ' GetNumberOfStages(). The single-stage mode narrows it to one index, and the
                ' from-to mode uses the two lists. For example, Stage1 at 1 and Stage2 at 3 write
                ' stages 1, 2 and 3, while Stage1 above Stage2 makes the loop run zero times.
                Dim iEnd As Int32 = DS.GetNumberOfStages()
                If Me.RB_Apply_ToStage.Checked = True Then
                    iStart = Me.CBX_ApplyStage.SelectedIndex
                    iEnd = iStart
                End If
                If Me.RB_Apply_FromStageToStage.Checked = True Then
                    iStart = Me.CBX_Stage1.SelectedIndex
                    iEnd = Me.CBX_Stage2.SelectedIndex
                End If

                For [iS] = iStart To iEnd
                    ' Only location type and risk category are copied here; the other settings
                    ' were written by GetForm.
                    Call GetFRMbase(DS.Stages([iS]).FloodSettings)
                Next [iS]
            Next iWall

            ' Called once, after every selected stage has been written.
            Call DS.SetWaterElevationsForFloods()

        End If

    End Sub

    Private Sub UpdateUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
        Me.LAB_F1.Text = MyI.UnitF
        Me.LAB_L1.Text = MyI.UnitL
        Me.LAB_L2.Text = MyI.UnitL
        Me.LAB_L3.Text = MyI.UnitL
        Me.LAB_L4.Text = MyI.UnitL
        Me.LAB_L5.Text = MyI.UnitL


        ' The stiffness unit label is built as force over length from the project units.
        Me.LAB_FL1.Text = MyI.UnitF + "/" + MyI.UnitL
        ' Velocity is labelled as project length per second.
        Me.LAB_V1.Text = MyI.UnitL + "/sec"

        Me.LAB_L8.Text = MyI.UnitL
    End Sub


    ''' <summary>
    ''' Mirrors GetFRM field for field, so a new setting needs a line in both methods to survive a
    ''' round trip.
    ''' </summary>
    Private Sub UpdateFRM(ByRef o As MOD_FloodLoads.FloodAnalysisSettings)
        Me.CBX_CalcMode.SelectedIndex = o.CalculationMode
        Me.CBX_CMRI_MODE.SelectedIndex = o.CMRI_MODE
        Me.CBX_DebrisDamningClosure.SelectedIndex = o.DebrisDamningClosureMode
        Me.CBX_DebrisDamningHeightMode.SelectedIndex = o.DebrisDamningHeightMode
        Me.CBX_DebrisImpactMode.SelectedIndex = o.DebrisImpactMode

        Me.CBX_DragCoefficientMode.SelectedIndex = o.DragCoefficientMode
        Me.CBX_LocationType.SelectedIndex = o.LocationType
        Me.CBX_RiskCategory.SelectedIndex = o.RiskCategory

        Me.CBX_WALL_SIDE.SelectedIndex = o.WallSideMode
        Me.CBX_WaterVelocityDistribution.SelectedIndex = o.WaterVelocityDistribution

        Me.TXT_CcxUser.Text = o.Ccx_User
        Me.TXT_Cd.Text = o.Cd
        Me.TXT_CMRI.Text = o.CMRI
        Me.TXT_DSLR.Text = o.DSLR
        Me.TXT_ke.Text = o.Ke_debris

        Me.TXT_SWEL100.Text = o.SWEL100
        Me.TXT_VbasePercent.Text = o.VbasePercent
        Me.TXT_Vuser.Text = o.Vuser
        Me.TXT_Wdebris.Text = o.Wdebris
        Me.TXT_Zdatum.Text = o.Zdatum

        Me.TXT_DebrisHeightUser.Text = o.DebrisHeightUser
        Me.TXT_HoverToApply.Text = o.HoverGWTtoApply

        Me.CBX_WaterELMODE.SelectedIndex = o.WaterElevationMode


        Me.CBX_ASCE_LOADTYPE.SelectedIndex = o.DebrisASCETYPE

        Me.TXT_DebrisImpactWidth.Text = o.DebrisDistributionWidth
        Me.CBX_DebrisImpactDistribution.SelectedIndex = o.DebrisImpactDistribution

    End Sub

    Private Sub CBX_CalcMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CalcMode.SelectedIndexChanged
        Dim HasV As Boolean = False
        Dim HasLowMethod As Boolean = False

        ' Index 0 disables the method group. Index 1 enables it and shows the ASCE 7 group, and
        ' index 2 enables it and shows the user velocity panel. Any other index leaves the group's
        ' enabled state as it was and hides both.
        Select Case CBX_CalcMode.SelectedIndex
            Case Is = 0
                Me.GRB_METHODS.Enabled = False
            Case Is = 1
                Me.GRB_METHODS.Enabled = True
                HasLowMethod = True
            Case Is = 2
                Me.GRB_METHODS.Enabled = True
                HasV = True
        End Select

        ' The low method panel follows the group's enabled state rather than a mode flag.
        Me.PAN_LOW_METHOD.Visible = Me.GRB_METHODS.Enabled
        Me.PAN_VUSER.Visible = HasV
        Me.GRB_ASCE7.Visible = HasLowMethod
    End Sub

    Private Sub CBX_WaterVelocityDistribution_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_WaterVelocityDistribution.SelectedIndexChanged
        ' Only distribution index 2 needs the base percent input.
        If Me.CBX_WaterVelocityDistribution.SelectedIndex = 2 Then
            Me.PAN_VPERCENT_BASE.Visible = True
        Else
            Me.PAN_VPERCENT_BASE.Visible = False
        End If
    End Sub

    Private Sub CBX_CMRI_MODE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CMRI_MODE.SelectedIndexChanged
        If Me.CBX_CMRI_MODE.SelectedIndex = 0 Then
            Me.PAN_CMRI.Visible = True
        Else
            Me.PAN_CMRI.Visible = False
        End If
    End Sub

    Private Sub CBX_DragCoefficientMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DragCoefficientMode.SelectedIndexChanged
        If Me.CBX_DragCoefficientMode.SelectedIndex = 0 Then
            Me.PAN_Cd.Visible = True
        Else
            Me.PAN_Cd.Visible = False
        End If
    End Sub

    Private Sub CBX_DebrisImpactMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DebrisImpactMode.SelectedIndexChanged
        ' Index 0 hides the whole debris panel and leaves its inner panels as they were. Index 3
        ' shows the user input panel, and index 2 shows the ASCE load type panel.
        If Me.CBX_DebrisImpactMode.SelectedIndex = 0 Then
            Me.PAN_DEBRIS.Visible = False
        Else
            Me.PAN_DEBRIS.Visible = True

            If Me.CBX_DebrisImpactMode.SelectedIndex = 3 Then
                Me.PAN_DEBRIS_USER.Visible = True
            Else
                Me.PAN_DEBRIS_USER.Visible = False
            End If

            If Me.CBX_DebrisImpactMode.SelectedIndex = 2 Then
                Me.PAN_ASCE_LOADTYPE.Visible = True
            Else
                Me.PAN_ASCE_LOADTYPE.Visible = False
            End If

        End If
    End Sub

    Private Sub CBX_DebrisDamningClosure_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DebrisDamningClosure.SelectedIndexChanged
        Dim HasCUser As Boolean = True

        ' Index 0 hides both the damning panel and Panel8. Index 2 shows both, and any other index
        ' shows the damning panel but hides Panel8.
        Select Case CBX_DebrisDamningClosure.SelectedIndex
            Case Is = 0
                HasCUser = False
                Me.PAN_DAMNING.Visible = False
            Case Is = 2
                HasCUser = True
                Me.PAN_DAMNING.Visible = True
            Case Else
                HasCUser = False
                Me.PAN_DAMNING.Visible = True
        End Select
        Me.Panel8.Visible = HasCUser
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Setting the flag before Hide lets the constructor see it once ShowDialog returns.
        Me.GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub GetForm(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyWallindex As Int32)
        ' Writes into the first staging entry only; the wall index argument is not read.
        Call GetForm(DS.Staging(0))
    End Sub

    Private Sub GetForm(ByRef ST As MOD_StageHolders.StageHolder)
        Dim iStart As Int32 = 0
        ' The same range rules as in the constructor, but the all-stages end is ST.S.Count - 1.
        ' With four stages that writes indexes 0 through 3.
        Dim iEnd As Int32 = ST.S.Count - 1
        If Me.RB_Apply_ToStage.Checked = True Then
            iStart = Me.CBX_ApplyStage.SelectedIndex
            iEnd = iStart
        End If
        If Me.RB_Apply_FromStageToStage.Checked = True Then
            iStart = Me.CBX_Stage1.SelectedIndex
            iEnd = Me.CBX_Stage2.SelectedIndex
        End If

        For [iS] = iStart To iEnd
            Call GetFRM(ST.S([iS]).FloodSettings)
        Next [iS]

    End Sub

    Private Sub GetFRM(ByRef o As MOD_FloodLoads.FloodAnalysisSettings)
        ' Each combo index and text is stored as is, so the order of items in each list must match
        ' the values UpdateFRM reads back.
        o.CalculationMode = Me.CBX_CalcMode.SelectedIndex
        o.CMRI_MODE = Me.CBX_CMRI_MODE.SelectedIndex
        o.DebrisDamningClosureMode = Me.CBX_DebrisDamningClosure.SelectedIndex
        o.DebrisDamningHeightMode = Me.CBX_DebrisDamningHeightMode.SelectedIndex
        o.DebrisImpactMode = Me.CBX_DebrisImpactMode.SelectedIndex

        o.DragCoefficientMode = Me.CBX_DragCoefficientMode.SelectedIndex
        o.LocationType = Me.CBX_LocationType.SelectedIndex
        o.RiskCategory = Me.CBX_RiskCategory.SelectedIndex

        o.WallSideMode = Me.CBX_WALL_SIDE.SelectedIndex
        o.WaterVelocityDistribution = Me.CBX_WaterVelocityDistribution.SelectedIndex

        o.Ccx_User = Me.TXT_CcxUser.Text
        o.Cd = Me.TXT_Cd.Text
        o.CMRI = Me.TXT_CMRI.Text
        o.DSLR = Me.TXT_DSLR.Text
        o.Ke_debris = Me.TXT_ke.Text

        o.SWEL100 = Me.TXT_SWEL100.Text
        o.VbasePercent = Me.TXT_VbasePercent.Text
        o.Vuser = Me.TXT_Vuser.Text
        o.Wdebris = Me.TXT_Wdebris.Text
        o.Zdatum = Me.TXT_Zdatum.Text

        o.DebrisHeightUser = Me.TXT_DebrisHeightUser.Text
        o.HoverGWTtoApply = Me.TXT_HoverToApply.Text

        o.WaterElevationMode = CBX_WaterELMODE.SelectedIndex
        o.DebrisASCETYPE = Me.CBX_ASCE_LOADTYPE.SelectedIndex


        o.DebrisDistributionWidth = Me.TXT_DebrisImpactWidth.Text
        o.DebrisImpactDistribution = Me.CBX_DebrisImpactDistribution.SelectedIndex
    End Sub

    Private Sub GetFRMbase(ByRef o As MOD_FloodLoads.FloodAnalysisSettings)
        o.LocationType = Me.CBX_LocationType.SelectedIndex
        o.RiskCategory = Me.CBX_RiskCategory.SelectedIndex
    End Sub

    Private Sub CBX_DebrisDamningHeightMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DebrisDamningHeightMode.SelectedIndexChanged
        ' Only indexes 0 and 1 change visibility; any other index leaves the user height panel as
        ' it was.
        Select Case CBX_DebrisDamningHeightMode.SelectedIndex
            Case Is = 0
                Me.PAN_DebrisHeightUser.Visible = False
            Case Is = 1
                Me.PAN_DebrisHeightUser.Visible = True
        End Select
    End Sub

    Private Sub CBX_WaterELMODE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_WaterELMODE.SelectedIndexChanged
        ' Any mode above 0 shows the still water elevation input; 0, or -1 with no selection,
        ' hides it.
        If CBX_WaterELMODE.SelectedIndex > 0 Then
            PAN_SWELL.Visible = True
        Else
            PAN_SWELL.Visible = False
        End If
    End Sub

    Private Sub CBX_DebrisImpactDistribution_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DebrisImpactDistribution.SelectedIndexChanged
        ' Only distribution index 1 uses the impact width input.
        Select Case CBX_DebrisImpactDistribution.SelectedIndex
            Case Is = 1
                PAN_IMPACT_DISTRIBUTION.Visible = True
            Case Else
                PAN_IMPACT_DISTRIBUTION.Visible = False
        End Select
    End Sub
End Class
