''' <summary>
''' Edits a linear load in a modal dialog. The constructor copies the passed load into a private
''' working copy, fills the controls from that copy and shows the form. Only when OK sets GetVals
''' does it write the control values back into the original object. Per-stage values come either
''' from one text value applied to every stage or from a grid with one row per stage. The dynamic
''' option links the load to a global time-history multiplier by its position in the combo list.
''' </summary>
Public Class FRM_LinearLoading
    ''' <summary>
    ''' Only OK sets this to True, and only after the coordinate check passes, so Cancel or closing
    ''' the form leaves the passed load untouched.
    ''' </summary>
    Public GetVals As Boolean

    ''' <summary>
    ''' Holds the working copy that the form is filled from. The dynamic-option handlers write to
    ''' it, but Getfrm reads the controls, not this object.
    ''' </summary>
    Dim tempLA As New LinearLoad

    ''' <summary>
    ''' LA is typed Object, so the Copy and Getfrm calls on it are late bound. MyN picks the stage
    ''' whose active flag CHK_IsActive shows and sets.
    ''' </summary>
    Public Sub New(ByRef LA As Object, ByRef MyN As Integer)
        InitializeComponent()

        ' Both combos are filled before Updatefrm, because Updatefrm sets their SelectedIndex.
        updateTimeHistoriesCombo()
        UpdateLoadTypes(CBX_Type)

        LAB_Q1.Text = GeneralInfo.UnitS

        'CALL BIG COPY FUNCTION FROM CLASS TO AVOID OLD POINTERS
        LA.Copy(tempLA)

        'UPDATE FRM
        Updatefrm(tempLA, MyN)

        ' This blocks until OK or Cancel hides the form.
        Me.ShowDialog()

        If GetVals = True Then
            Getfrm(LA, MyN)
        End If

    End Sub


    Private Sub Getfrm(ByRef L As LinearLoad, ByRef MyN As Integer)
        L.Name = TXT_Name.Text

        Try
            ' A non-numeric value leaves q1 unchanged and marks the box. An empty Load list also
            ' throws here and is caught.
            L.Load(0).q1 = CDbl(TXT_q.Text)
        Catch ex As Exception
            TXT_q.Text = "Not defined"
        End Try

        ' OK accepts only numeric coordinates, so these conversions succeed.
        L.x1 = CDbl(TXT_X1.Text)
        L.x2 = CDbl(TXT_X2.Text)
        L.y1 = CDbl(TXT_Y1.Text)
        L.y2 = CDbl(TXT_Y2.Text)
        L.Type = CBX_Type.SelectedIndex
        L.IsSameAllStages = CHK_ApplySameAllStages.Checked
        L.ForceType = CBX_ForceType.SelectedIndex

        ' Keeps the existing stage count and active flags and overwrites q1 and q2 of every stage
        ' with the single value when it is numeric.
        If L.IsSameAllStages = True Then
            ' When the text is not numeric, every stage keeps its previous q1 and q2.
            If IsNumeric(TXT_q.Text) Then
                L.Load(0).q2 = CDbl(TXT_q.Text)
                For i = 0 To L.Load.Count - 1
                    L.Load(i).q1 = CDbl(TXT_q.Text)
                    L.Load(i).q2 = CDbl(TXT_q.Text)
                Next
            End If
        Else

            ' Grid mode rebuilds the list from the rows, so the stage count becomes the row count.
            L.Load.Clear()
            If DGV.Rows.Count > 0 Then
                For i = 0 To DGV.Rows.Count - 1
                    L.Load.Add(New StageLinearLoadParameters)
                    ' UpdateGrid stores 1 or 0 in the first column, so any other value counts as
                    ' inactive.
                    If DGV(0, i).Value = 1 Then
                        L.Load(i).IsActive = True
                    Else
                        L.Load(i).IsActive = False
                    End If

                    L.Load(i).q1 = CDbl(DGV(1, i).Value)
                    L.Load(i).q2 = CDbl(DGV(2, i).Value)
                Next
            End If

        End If

        ' Clamps MyN to the last stage, for example MyN 5 with 3 stages gives index 2, and an
        ' empty list gives -1 and is skipped. This runs after the grid, so the checkbox overrides
        ' that stage's grid flag.
        Dim tempi As Integer = Math.Min(MyN, L.Load.Count - 1)
        If tempi >= 0 Then L.Load(tempi).IsActive = CHK_IsActive.Checked

        ' lines for timeHistory Id
        L.isDynamicExcitation = CHBX_isdynamic.Checked
        If L.isDynamicExcitation Then
            ' The id is the combo position, which matches the index in TimeHistoryMultipliers.
            ' While the box is unchecked, the previous id is kept.
            L.excitationMultiplierId = CBX_dynamicMultipliers.SelectedIndex
        End If

    End Sub

    Private Sub UpdateLoadTypes(ByRef B As ComboBox)
        B.Items.Clear()
        ' GetUpperBound is inclusive, so combo positions equal array indices and are stored
        ' directly as Type.
        For i As Integer = 0 To LoadType.LoadType_Describe.GetUpperBound(0)
            B.Items.Add(LoadType.LoadType_Describe(i))

        Next i

    End Sub

    Private Sub Updatefrm(ByRef L As LinearLoad, ByRef MyN As Integer)
        Try
            ' Resizes the per-stage list to the current design section's stage count. Any failure
            ' is ignored, leaving the list as copied.
            L.AdjustForNumberOfStages(DesignSections(nDesignSection).GetNumberOfStages)

        Catch ex As Exception

        End Try


        TXT_Name.Text = L.Name
        TXT_X1.Text = CStr(L.x1)
        TXT_X2.Text = CStr(L.x2)
        TXT_Y1.Text = CStr(L.y1)
        TXT_Y2.Text = CStr(L.y2)
        CBX_Type.SelectedIndex = L.Type
        CHK_ApplySameAllStages.Checked = L.IsSameAllStages
        ' GRB_F1 holds the single value and GRB_F2 the grid, toggled the same way as the checkbox
        ' handler.
        GRB_F2.Visible = Not CHK_ApplySameAllStages.Checked
        GRB_F1.Visible = CHK_ApplySameAllStages.Checked
        CHK_IsActive.Checked = L.IsActive(MyN)
        CBX_ForceType.SelectedIndex = L.ForceType

        If CHK_ApplySameAllStages.Checked Then
            Try
                TXT_q.Text = CStr(L.Load(0).q1)
            Catch ex As Exception
                TXT_q.Text = "Not defined"
            End Try
        End If

        ' The grid is filled even in single-value mode, so switching modes shows the per-stage
        ' values.
        If L.Load.Count > 0 Then UpdateGrid(L, DGV)

        '---time history related
        If L.isDynamicExcitation = True Then
            ' Setting this fires CHBX_isdynamic_CheckedChanged, which can open the time-history
            ' editor.
            CHBX_isdynamic.Checked = True

            CBX_dynamicMultipliers.SelectedIndex = L.excitationMultiplierId

        Else
            ' The first multiplier is preselected, but Getfrm ignores it unless the dynamic box is
            ' checked.
            If CBX_dynamicMultipliers.Items.Count > 0 Then
                CBX_dynamicMultipliers.SelectedIndex = 0
            End If

        End If
    End Sub


    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Only the coordinates are validated here, because Getfrm converts them without a guard.
        If Not (IsNumeric(TXT_X1.Text) AndAlso IsNumeric(TXT_X2.Text) AndAlso IsNumeric(TXT_Y1.Text) AndAlso IsNumeric(TXT_Y2.Text)) Then
            MsgBox("Enter numeric values for all coordinates.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        GetVals = True
        ' Hiding the form ends ShowDialog, so the constructor can then read the controls.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub



    Private Sub CHK_ApplySameAllStages_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.CheckedChanged
        GRB_F2.Visible = Not CHK_ApplySameAllStages.Checked
        GRB_F1.Visible = CHK_ApplySameAllStages.Checked

    End Sub

    ''' <summary>
    ''' Columns are 0 for the active flag as 1 or 0, 1 for q1 and 2 for q2.
    ''' </summary>
    Private Sub UpdateGrid(ByRef L As LinearLoad, ByRef D As DataGridView)

        'INITIALISE
        D.Rows.Clear()

        If L.Load.Count > 0 Then
            For i = 0 To L.Load.Count - 1

                D.Rows.Add()
                If L.IsActive(i) Then
                    D(0, i).Value = 1
                Else
                    D(0, i).Value = 0
                End If

                D(1, i).Value = L.Load(i).q1
                D(2, i).Value = L.Load(i).q2
                ' Row headers take the stage names for indices within the stage count.
                If i <= DesignSections(nDesignSection).GetNumberOfStages Then
                    D.Rows(i).HeaderCell.Value = DesignSections(nDesignSection).Stages(i).Name
                End If

            Next i
        End If

    End Sub

    Private Sub CBX_ForceType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ForceType.SelectedIndexChanged
        ' Indices 0 to 2 are force per length and higher ones are moment per length, so index 3
        ' shows UnitM over UnitL.
        If CBX_ForceType.SelectedIndex < 3 Then
            'FORCE
            LAB_Q1.Text = GeneralInfo.UnitF & "/" & GeneralInfo.UnitL
        Else
            'MOMENTS
            LAB_Q1.Text = GeneralInfo.UnitM & "/" & GeneralInfo.UnitL
        End If

    End Sub

    Private Sub CHBX_isdynamic_CheckedChanged(sender As Object, e As EventArgs) Handles CHBX_isdynamic.CheckedChanged
        If CHBX_isdynamic.Checked Then
            ' <---Time history
            If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                ' If the editor closes with still no multipliers, unchecking re-enters this
                ' handler through the Else branch, which hides the controls.
                MsgBox("No time history multipliers have been defined. Define a new time history multiplier.", MsgBoxStyle.Critical)
                Dim configFormA As FRM_timeHistory
                configFormA = New FRM_timeHistory()
                configFormA.ShowDialog()
                configFormA.Dispose()
                If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                    CHBX_isdynamic.Checked = False
                    Exit Sub
                Else
                    updateTimeHistoriesCombo()
                    If CBX_dynamicMultipliers.SelectedIndex = -1 Then
                        CBX_dynamicMultipliers.SelectedIndex = 0
                    End If
                End If

            End If

            tempLA.isDynamicExcitation = True
            LBL_dyn.Visible = True
            CBX_dynamicMultipliers.Visible = True
            BTN_editTimeHistory.Visible = True

        Else
            tempLA.isDynamicExcitation = False
            LBL_dyn.Visible = False
            CBX_dynamicMultipliers.Visible = False
            BTN_editTimeHistory.Visible = False
        End If
    End Sub

    Private Sub BTN_editTimeHistory_Click(sender As Object, e As EventArgs) Handles BTN_editTimeHistory.Click
        Dim configFormA As FRM_timeHistory
        configFormA = New FRM_timeHistory()
        configFormA.ShowDialog()
        configFormA.Dispose()

        ' Restores the previous selection when it is still in range. With a previous index of 4
        ' and only 3 items, it falls back to 0.
        Dim prevIndex As Integer = CBX_dynamicMultipliers.SelectedIndex
        updateTimeHistoriesCombo()
        If prevIndex > -1 AndAlso prevIndex < CBX_dynamicMultipliers.Items.Count Then
            CBX_dynamicMultipliers.SelectedIndex = prevIndex
        ElseIf CBX_dynamicMultipliers.Items.Count > 0 Then
            CBX_dynamicMultipliers.SelectedIndex = 0
        End If
    End Sub

    Public Sub updateTimeHistoriesCombo()
        ' Clearing resets SelectedIndex to -1, which the selection handler ignores.
        CBX_dynamicMultipliers.Items.Clear()
        For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1 Step 1
            CBX_dynamicMultipliers.Items.Add(DynamicExcitation.TimeHistoryMultipliers(i).name)
        Next
    End Sub

    Private Sub CBX_dynamicMultipliers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_dynamicMultipliers.SelectedIndexChanged
        If CBX_dynamicMultipliers.SelectedIndex > -1 Then
            tempLA.excitationMultiplierId = CBX_dynamicMultipliers.SelectedIndex
        End If
    End Sub


End Class
