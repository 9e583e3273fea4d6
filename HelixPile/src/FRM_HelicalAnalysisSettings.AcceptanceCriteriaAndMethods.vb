' Event handlers on the settings form show, hide, enable or disable option controls to follow
' check boxes and combo boxes, and open sub-dialogs for pile acceptance criteria and plate
' disturbance factors. When a sub-dialog's GetVals returns True, ResetALLDesignSections is called
' on DesignSections(). After the criteria dialog, LST_Sections is also rebuilt from
' PileSettlementCriteria.
Partial Public Class FRM_HelicalAnalysisSettings
    Inherits Form

    Private Sub CHK_OptionUseBearingLimit_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_OptionUseBearingLimit.CheckedChanged
        PAN_LimitFgamma.Visible = CHK_OptionUseBearingLimit.Checked
        TXT_LimitBearingFactor.Enabled = CHK_OptionUseBearingLimit.Checked
    End Sub

    Private Sub CHK_DepthAnalysis_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_DepthAnalysis.CheckedChanged
        GRB_DepthOptions.Enabled = CHK_DepthAnalysis.Checked
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BTN_PY_Criteria.Click
        Dim frm As New FRM_PileCriteria
        If frm.GetVals = True Then
            ResetALLDesignSections(DesignSections())
            Update_PileAcceptanceCriteria(LST_Sections, PileSettlementCriteria)
        End If
    End Sub

    ''' <summary>
    ''' Clears the list, then adds one row per criterion: name, four values rounded to five
    ''' decimals, and "Ultimate" or "-". A Nothing array leaves the list empty. Any runtime error
    ''' jumps to L0, keeping the rows added so far.
    ''' </summary>
    Private Sub Update_PileAcceptanceCriteria(ByRef L As ListView, ByRef PS() As PileSettlementAcceptance)
        On Error GoTo L0
        Dim S() As String, i As Integer
        L.Items.Clear()
        If PS Is Nothing Then Exit Sub
        ' Six slots, indexes 0 to 5, one per column.
        ReDim S(5)
        For i = 0 To PS.GetUpperBound(0)
            S(0) = PS(i).Name
            ' Math.Round returns a Double that is implicitly converted to text, so 0.1234567 shows
            ' as "0.12346".
            S(1) = Math.Round(PS(i).a, 5)
            S(2) = Math.Round(PS(i).bP, 5)
            S(3) = Math.Round(PS(i).bS, 5)
            S(4) = Math.Round(PS(i).mEL, 5)
            If PS(i).IsUltimateCriterion = True Then
                S(5) = "Ultimate"
            Else
                S(5) = "-"
            End If
            Dim lvItem As New ListViewItem(S)
            L.Items.Add(lvItem)
        Next i
L0:
    End Sub

    Private Sub CHK_Distrubance_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Distrubance.CheckedChanged
        BTN_DistrurbFactors.Visible = CHK_Distrubance.Checked
    End Sub

    ''' <summary>
    ''' Only the reset follows this dialog, because the acceptance list shows no disturbance data.
    ''' </summary>
    Private Sub BTN_DistrurbFactors_Click(sender As Object, e As EventArgs) Handles BTN_DistrurbFactors.Click
        Dim f As New FRM_PlateDistrurbanceEffectsvb
        If f.GetVals = True Then
            ResetALLDesignSections(DesignSections())
        End If
    End Sub

    Private Sub CHK_UseSoilBonds_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseSoilBonds.CheckedChanged
        ' Only the Enabled state changes, so CHK_Pressure keeps whatever Checked value it had.
        If CHK_UseSoilBonds.Checked = True Then
            CHK_Pressure.Enabled = False
        Else
            CHK_Pressure.Enabled = True
        End If
    End Sub

    Private Sub CHK_UseShaftDisturb_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseShaftDisturb.CheckedChanged
        TXT_ShaftDisturbC.Visible = CHK_UseShaftDisturb.Checked
    End Sub

    Private Sub CBX_BearingCapEquation_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_BearingCapEquation.SelectedIndexChanged
        Dim VIS As Boolean = True
        ' Only index 2 hides the panel. Any other index, including -1 when nothing is selected,
        ' shows it.
        If CBX_BearingCapEquation.SelectedIndex = 2 Then VIS = False
        PAN_BEARING_FORM.Visible = VIS
    End Sub

    Private Sub CBX_Adhesion_Mode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Adhesion_Mode.SelectedIndexChanged
        ' Both flags start False, so index 2 or no selection hides both panels. Index 0 shows only
        ' PAN_ADH, and index 1 shows only PAN_ADH_SINGLE.
        Dim Vis1, Vis2 As Boolean
        Select Case CBX_Adhesion_Mode.SelectedIndex
            Case 0
                Vis1 = True
            Case 1
                Vis2 = True
            Case 2

        End Select
        PAN_ADH.Visible = Vis1
        PAN_ADH_SINGLE.Visible = Vis2
    End Sub

    Private Sub CHK_LimitTensionSVE_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_LimitTensionSVE.CheckedChanged
        Panel_LimQtensSVE.Visible = CHK_LimitTensionSVE.Checked
    End Sub

    Private Sub CBX_CylinderMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_CylinderMethod.SelectedIndexChanged
        Select Case CBX_CylinderMethod.SelectedIndex
            ' Index 4 is the only choice that shows PAN_Norlund.
            Case 4
                PAN_Norlund.Visible = True
            Case Else
                PAN_Norlund.Visible = False
        End Select
    End Sub
End Class
