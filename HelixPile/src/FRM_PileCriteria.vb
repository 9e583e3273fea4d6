' Runs a modal dialog for editing the global PileSettlementCriteria array through a working array,
' MyC. The constructor hands the global array and MyC to P.copy, fills the list and opens the
' dialog. If OK is pressed, it writes the form back into the selected entry and repeats the copy
' call with the arguments swapped. Picking a list entry loads it into the controls through
' UpdatePS. Most edits go into MyC at once through Click, Validated or SelectionChangeCommitted
' handlers, each indexed by LST.SelectedIndex. On Cancel the second copy is skipped, so edits made
' in MyC are not handed back.
Imports HelixPile.MOD_Pile_Settlement_Acceptance

Public Class FRM_PileCriteria

    ''' <summary>
    ''' Working array that every handler indexes by LST.SelectedIndex. UpdateLST keeps LST items in
    ''' the same order as MyC, so one index addresses both. It is Nothing when there are no
    ''' criteria.
    ''' </summary>
    Private MyC() As PileSettlementAcceptance
    ''' <summary>
    ''' Set only by the OK button and read after ShowDialog returns.
    ''' </summary>
    Public GetVals As Boolean
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim P As New PileSettlementAcceptance
        P.copy(PileSettlementCriteria, MyC)
        UpdateLST(MyC, LST)
        EnableTabs(MyC)
        ' Setting the index raises SelectedIndexChanged, which loads the first entry into the
        ' controls.
        If MyC IsNot Nothing Then
            LST.SelectedIndex = 0
        End If
        LAB_DX1.Text = GeneralInfo.UnitD
        LAB_mSlope.Text = GeneralInfo.UnitD & "/" & GeneralInfo.UnitF
        ' ShowDialog blocks until OK or Cancel hides the form, so the whole edit session happens
        ' inside this constructor.
        Me.ShowDialog()
        If GetVals = True Then
            ' GET_PS re-reads every control into the selected entry. It is the only place
            ' DefineFromSlope and mSlope are written to MyC, because those controls have no
            ' per-control handler.
            If LST.SelectedIndex >= 0 Then
                GET_PS(MyC(LST.SelectedIndex))
            End If
            P.copy(MyC, PileSettlementCriteria)
        End If
    End Sub

    '--Sets up interface for selected criteria
    Private Sub UpdatePS(ByRef P As PileSettlementAcceptance)
        TXT_Name.Text = P.Name
        TXT_A.Text = P.a
        TXT_Bpl.Text = P.bP
        TXT_Bs.Text = P.bS
        TXT_mEL.Text = P.mEL
        CHK_Active.Checked = P.IsActive
        CHK_DetermineLoad.Checked = P.DetermineLoad
        CHK_IsVisible.Checked = P.IsVisible
        CHK_IsUltimate.Checked = P.IsUltimateCriterion
        BTNColor.BackColor = P.MyColor
        CBX_Dplate_Type.SelectedIndex = P.DplateType
        CHK_HasMaxNetSettlement.Checked = P.HasMaxNetSettlement
        TXT_MaxNetSettlement.Text = P.MaxNetSettlement
        CHK_UseSlope.Checked = P.DefineFromSlope
        TXT_mSlope.Text = P.mSlope
    End Sub

    ''' <summary>
    ''' CDbl throws on text that is not numeric. The Validating handlers keep most of these boxes
    ''' numeric before this runs.
    ''' </summary>
    Private Sub GET_PS(ByRef P As PileSettlementAcceptance)
        P.Name = TXT_Name.Text
        P.a = CDbl(TXT_A.Text)
        P.bP = CDbl(TXT_Bpl.Text)
        P.bS = CDbl(TXT_Bs.Text)
        P.mEL = CDbl(TXT_mEL.Text)
        P.IsActive = CHK_Active.Checked
        P.DetermineLoad = CHK_DetermineLoad.Checked
        P.IsVisible = CHK_IsVisible.Checked
        P.IsUltimateCriterion = CHK_IsUltimate.Checked
        P.DplateType = CBX_Dplate_Type.SelectedIndex
        P.HasMaxNetSettlement = CHK_HasMaxNetSettlement.Checked
        P.MaxNetSettlement = CDbl(TXT_MaxNetSettlement.Text)
        P.DefineFromSlope = CHK_UseSlope.Checked
        P.mSlope = CDbl(TXT_mSlope.Text)
    End Sub

    '--Sets up "Selected criteria" list
    Private Sub UpdateLST(ByRef P() As PileSettlementAcceptance, ByRef L As ListBox)
        L.Items.Clear()
        If P Is Nothing Then
            L.Items.Clear()
            RBTN_Delete1.Enabled = False
            Exit Sub
        End If
        For I = 0 To P.GetUpperBound(0)
            L.Items.Add(P(I).Name)
        Next
    End Sub

    ''' <summary>
    ''' The list, the delete button and GroupBox2 are enabled only while MyC exists, which keeps the
    ''' index-based handlers from running against Nothing.
    ''' </summary>
    Private Sub EnableTabs(ByRef P() As PileSettlementAcceptance)
        Dim B As Boolean
        If P Is Nothing Then
            B = False
        Else
            B = True
        End If
        LST.Enabled = B
        RBTN_Delete1.Enabled = B
        GroupBox2.Enabled = B
    End Sub

    Private Sub BTNColor_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNColor.Click
        Dim ColorD As New ColorDialog
        Dim I1 As Integer = LST.SelectedIndex
        ' Without a selected entry there is nowhere to store the colour.
        If I1 < 0 Then Exit Sub
        ColorD.AnyColor = True
        ColorD.FullOpen = True
        ColorD.AllowFullOpen = True
        ColorD.ShowHelp = True
        ColorD.Color = BTNColor.BackColor
        ' The dialog result is not checked. If the colour dialog is cancelled, ColorD.Color keeps
        ' the value set above, so the entry keeps its current colour.
        ColorD.ShowDialog()
        BTNColor.BackColor = ColorD.Color
        MyC(I1).MyColor = BTNColor.BackColor



    End Sub

    ''' <summary>
    ''' This only runs once Validating has accepted the name. It repeats the case-insensitive
    ''' duplicate check and then renames the list item and the entry together.
    ''' </summary>
    Private Sub TXT_name_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim P1 As String = sender.text
        Dim I1 As Integer = LST.SelectedIndex
        Dim P2 As String
        Try
            For I2 As Integer = 0 To LST.Items.Count - 1
                P2 = LST.Items(I2)
                ' The entry's own position is skipped, so saving an unchanged name is not treated
                ' as a duplicate.
                If StrComp(P1, P2, CompareMethod.Text) = 0 And I2 <> I1 Then
                    Throw New Exception("This name already exists. Enter another name.")
                End If
            Next
            LST.Items(I1) = P1
            LST.SelectedIndex = I1
            TXT_Name.Text = P1
            MyC(I1).Name = P1
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the name box and stops Validated from running. For example, with
    ''' list items Davisson and ICC and entry 1 selected, typing "davisson" matches item 0, I3 = 1
    ''' differs from 0, and the name is rejected.
    ''' </summary>
    Private Sub TXT_name_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Name.Validating
        Dim N1 As Integer = LST.Items.Count
        Dim P1 As String
        Dim I3 As Integer = LST.SelectedIndex
        Try
            P1 = sender.Text
            Dim P2 As String
            For I1 = 1 To N1
                P2 = LST.Items(I1 - 1)
                If StrComp(P1.ToUpper, P2.ToUpper, CompareMethod.Text) = 0 And I3 <> I1 - 1 Then
                    Throw New Exception("Name must be unique.")
                End If
            Next
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hiding rather than closing ends ShowDialog and returns control to the constructor, which
        ' then reads GetVals.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' P.Add is expected to grow MyC by one entry at the end. The upper bound then points at the
    ''' new entry, and selecting it loads it into the controls.
    ''' </summary>
    Private Sub RBTN_New1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Dim P As New PileSettlementAcceptance
        P.Add(MyC)
        Dim I As Integer = MyC.GetUpperBound(0)
        UpdateLST(MyC, LST)
        EnableTabs(MyC)
        LST.SelectedIndex = I
    End Sub

    Private Sub LST_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST.SelectedIndexChanged
        ' Errors raised while loading an entry are skipped, so a bad value cannot stop the
        ' selection from changing.
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        If I >= 0 Then
            UpdatePS(MyC(I))
        End If

    End Sub

    Private Sub RBTN_Delete1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Delete1.Click
        Dim I As Integer = LST.SelectedIndex
        If MyC Is Nothing Then Exit Sub
        ' After a delete, UpdateLST leaves nothing selected. The controls keep showing the removed
        ' entry's values until another entry is picked.
        If I >= 0 Then
            Dim P As New PileSettlementAcceptance
            P.Delete(MyC, I)
            UpdateLST(MyC, LST)
        End If

        EnableTabs(MyC)
    End Sub
    ''' <summary>
    ''' Only user clicks reach this handler. With no selection, MyC(-1) raises an error that On
    ''' Error Resume Next skips.
    ''' </summary>
    Private Sub CHK_Active_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Active.Click
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).IsActive = CHK_Active.Checked
    End Sub

    Private Sub CHK_Visible_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_IsVisible.Click
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).IsVisible = CHK_IsVisible.Checked
    End Sub

    Private Sub CHK_Ultimate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_IsUltimate.Click
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).IsUltimateCriterion = CHK_IsUltimate.Checked
    End Sub

    Private Sub CHK_DetermineLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_DetermineLoad.Click
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).DetermineLoad = CHK_DetermineLoad.Checked
    End Sub
    Private Sub TXT_a_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_A.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I1 As Integer = LST.SelectedIndex
        ' The Validated handlers store the parsed value straight into the selected entry, after
        ' Validating has accepted the text.
        If I1 < 0 Then Exit Sub
        MyC(I1).a = CDbl(TXT_A.Text)
    End Sub

    ''' <summary>
    ''' Any exception from ValidateNumber cancels the focus change and shows its message beside the
    ''' box.
    ''' </summary>
    Private Sub TXT_A_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_A.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Bs_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bs.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I1 As Integer = LST.SelectedIndex
        If I1 < 0 Then Exit Sub
        ' Same pattern as a, for bS.
        MyC(I1).bS = CDbl(TXT_Bs.Text)
    End Sub

    Private Sub TXT_bs_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bs.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_bpl_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bpl.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I1 As Integer = LST.SelectedIndex
        If I1 < 0 Then Exit Sub
        ' Same pattern as a, for bP.
        MyC(I1).bP = CDbl(TXT_Bpl.Text)
    End Sub
    Private Sub TXT_bpl_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bpl.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_mEL_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_mEL.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I1 As Integer = LST.SelectedIndex
        If I1 < 0 Then Exit Sub
        ' Same pattern as a, for mEL.
        MyC(I1).mEL = CDbl(TXT_mEL.Text)
    End Sub

    Private Sub TXT_mEL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_mEL.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Five preset buttons share this handler. Each button's Tag holds the preset number passed to
    ''' SetCriteria together with the project unit system. The entry is then reloaded and its list
    ''' text refreshed, because the preset may change the name.
    ''' </summary>
    Private Sub BTN_SetElastic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SetElastic.Click, BTN_ResetICC.Click, BTN_Davisson.Click, BTN_Reset_NYC_11.Click, BTN_ButlerHoy.Click
        On Error Resume Next
        Dim I As Integer = sender.tag
        Dim I2 As Integer = LST.SelectedIndex
        MyC(I2).SetCriteria(I, Project3D.GeneralInfo.UnitSystem)
        UpdatePS(MyC(I2))
        LST.Items(I2) = MyC(I2).Name

    End Sub

    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user choice, so UpdatePS setting SelectedIndex does
    ''' not write back.
    ''' </summary>
    Private Sub CBX_Dplate_Type_SelectedValue(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Dplate_Type.SelectionChangeCommitted
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).DplateType = CBX_Dplate_Type.SelectedIndex
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        ' GetVals stays False, so the constructor skips copying MyC back.
        Me.Hide()
    End Sub


    Private Sub CHK_HasMaxNetSettlement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_HasMaxNetSettlement.CheckedChanged
        ' This also fires when UpdatePS loads an entry, so the panel always matches the loaded
        ' entry.
        PAN_MaxNetSettlement.Visible = CHK_HasMaxNetSettlement.Checked
    End Sub

    Private Sub CHK_HasMaxNetSettlement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_HasMaxNetSettlement.Click
        On Error Resume Next
        Dim I As Integer = LST.SelectedIndex
        MyC(I).HasMaxNetSettlement = CHK_HasMaxNetSettlement.Checked
    End Sub

    Private Sub TXT_MaxNetSettlement_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_MaxNetSettlement.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I1 As Integer = LST.SelectedIndex
        If I1 < 0 Then Exit Sub
        MyC(I1).MaxNetSettlement = CDbl(TXT_MaxNetSettlement.Text)
    End Sub

    Private Sub TXT_maxnetsettlement_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_MaxNetSettlement.Validating
        Try
            ' ValidatePositiveNumber is used here instead of ValidateNumber, so this box is
            ' checked as a positive number.
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub CHK_UseSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseSlope.CheckedChanged
        ' The slope panel and the general-form panel are shown one at a time, never together.
        PAN_mSLOPE.Visible = CHK_UseSlope.Checked
        If CHK_UseSlope.Checked Then
            PAN_GENERAL_FORM.Visible = False
        Else
            PAN_GENERAL_FORM.Visible = True
        End If
    End Sub

End Class
