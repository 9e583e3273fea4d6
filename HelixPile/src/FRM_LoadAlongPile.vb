' Edits a working copy of a pile's load group in a modal dialog and writes it back only when OK is
' pressed. Each constructor copies the caller's group into MyL, fills the controls and blocks in
' ShowDialog. If GetVals was set, it copies MyL back, sets IncludePileWeight on every stage of the
' current design section and recalculates loads. Selecting a load in LST fills the text boxes and
' the per-stage grid through UdpateForm. The Validated and CellValidated handlers write each edit
' straight into MyL, while MyN picks the stage that the single-value boxes edit.
Imports System.ComponentModel
Imports HelixPile.ModMain

Public Class FRM_LoadAlongPile

    ''' <summary>
    ''' Set True only by the OK button; each constructor reads it after ShowDialog returns to decide
    ''' whether to commit or discard MyL.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Working copy of the caller's group; the caller's object is only overwritten by GetBasicFRM.
    ''' </summary>
    Dim MyL As LoadGroup

    ''' <summary>
    ''' Stage index that the single-value text boxes and the IsActive checkbox read and write.
    ''' </summary>
    Dim MyN As Integer
    ''' <summary>
    ''' True while LST_SelectedIndexChanged fills the form, so DGR_CellValidated ignores events
    ''' raised by programmatic cell writes.
    ''' </summary>
    Dim MyGridIsUpdating As Boolean

    ''' <summary>
    ''' The time-history combo is filled before SetupBasicFrm, because selecting the first load
    ''' there runs UdpateForm, which sets CBX_dynamicMultipliers.SelectedIndex.
    ''' </summary>
    Public Sub New(ByRef L As Object ,ByRef MyN1 As Integer)
        Call InitializeComponent()
        updateTimeHistoriesCombo()
        Call SetupBasicFrm(L,MyN1)
        PAN_COORD.Visible = False
        Me.ShowDialog()
        If GetVals Then
            Call GetBasicFRM(L,MyN1)
            For ist As Integer = 0 To DesignSections(nDesignSection).Stages.Count - 1
                DesignSections(nDesignSection).Stages(ist).HelicalSettings.IncludePileWeight = CBX_IncludePileWeight.SelectedIndex
            Next
            ' Loads are recalculated after the stage flags are set, so the pile-weight choice is
            ' included, and only then is ExamineAllLinks run for the section.
            DesignSections(nDesignSection).CalculateAllLoads()
            ExamineAllLinks(nDesignSection, DesignSections)

            ' Apply-to-all copies the edited group into pile support 0 of every design section,
            ' the current one included, and recalculates each section with the same pile-weight
            ' choice.
            If CHK_ApplyToAll.Checked Then
                For iD = 0 To DesignSections().GetUpperBound(0)
                    ' Gives CopyTo a target where a section has no load group yet.
                    If DesignSections(iD).PileSupports(0).MyLoads Is Nothing Then DesignSections(iD).PileSupports(0).MyLoads = New LoadGroup

                    MyL.CopyTo(DesignSections(iD).PileSupports(0).MyLoads)
                    For ist As Integer = 0 To DesignSections(iD).Stages.Count - 1
                        DesignSections(iD).Stages(ist).HelicalSettings.IncludePileWeight = CBX_IncludePileWeight.SelectedIndex
                    Next
                    DesignSections(iD).CalculateAllLoads()
                Next

            End If
        End If
    End Sub
    ''' <summary>
    ''' Variant without apply-to-all; the coordinate panel's visibility comes from the caller.
    ''' </summary>
    Public Sub New(ByRef L As Object,ByRef MyN1 As Integer, ByRef CoordPanelVisible As Boolean)
        Call InitializeComponent()
        updateTimeHistoriesCombo()
        Call SetupBasicFrm(L,MyN1)
        ' Set after SetupBasicFrm because that method always hides the panel.
        PAN_COORD.Visible = CoordPanelVisible
        Me.CHK_ApplyToAll.Visible = False
        Me.ShowDialog()
        If GetVals Then
            Call GetBasicFRM(L,MyN1)
            For ist As Integer = 0 To DesignSections(nDesignSection).Stages.Count - 1
                DesignSections(nDesignSection).Stages(ist).HelicalSettings.IncludePileWeight = CBX_IncludePileWeight.SelectedIndex
            Next
            DesignSections(nDesignSection).CalculateAllLoads()
            ExamineAllLinks(nDesignSection, DesignSections)
        End If
    End Sub


    ''' <summary>
    ''' L is late-bound Object, so CopyTo is resolved at run time; copying into a new LoadGroup
    ''' keeps dialog edits away from the caller until OK.
    ''' </summary>
    Private Sub SetupBasicFrm(ByRef L As Object,ByRef MyN1 As Integer)
        MyL = New LoadGroup
        L.CopyTo(MyL)
        MyN = MyN1
        UpdateLoadTypes(Me.CBX_Type)
        UpdateLoadList(MyL, LST)
        ' Setting the index raises LST_SelectedIndexChanged, which fills the property controls for
        ' the first load.
        If Not MyL.MyLoads Is Nothing Then
            LST.SelectedIndex = 0
        End If

        PAN_COORD.Visible = False

        Me.LAB_L1.Text = GeneralInfo.UnitL
        Me.LAB_L2.Text = GeneralInfo.UnitL
        Me.LAB_FL1.Text = GeneralInfo.UnitF
        Me.LAB_FL2.Text = GeneralInfo.UnitF
        Me.LAB_F2.Text = GeneralInfo.UnitF
        Me.LAB_M2.Text = GeneralInfo.UnitM
        Me.LAB_M1.Text = GeneralInfo.UnitM

        ' Column headers get the unit appended, e.g. "FY" with UnitF "kN" becomes "FY(kN)"; this
        ' runs once per form instance.
        COL_FY.HeaderText = COL_FY.HeaderText & "(" & GeneralInfo.UnitF & ")"
        COL_Fyy.HeaderText = COL_Fyy.HeaderText & "(" & GeneralInfo.UnitF & ")"

        COL_Lateral.HeaderText = COL_Lateral.HeaderText & "(" & GeneralInfo.UnitF & ")"
        COL_M.HeaderText = COL_M.HeaderText & "(" & GeneralInfo.UnitM & ")"
        COL_my.HeaderText = COL_my.HeaderText & "(" & GeneralInfo.UnitM & ")"

        ' The combo index is used directly as the IncludePileWeight value, taken here from the
        ' section's current stage.
        Me.CBX_IncludePileWeight.SelectedIndex = DesignSections(nDesignSection).Stages(DesignSections(nDesignSection).StageCur).HelicalSettings.IncludePileWeight

    End Sub
    ''' <summary>
    ''' Pulls the selected load's controls into MyL first, so edits whose Validated event never
    ''' fired are kept. It then re-spreads the stage-MyN values of every same-all-stages load before
    ''' copying MyL back into L.
    ''' </summary>
    Private Sub GetBasicFRM(ByRef L As Object,ByRef MyN1 As Integer)
        If Not MyL.MyLoads Is Nothing Then
            If LST.SelectedIndex >= 0 Then Call getForm(MyL.MyLoads(LST.SelectedIndex))
            For iL = 0 To MyL.MyLoads.Count - 1
                If MyL.MyLoads(iL).IsSameAllStages Then
                    Dim Fx As Double = MyL.MyLoads(iL).FX(MyN)
                    Dim Fz As Double = MyL.MyLoads(iL).FZ(MyN)
                    Dim Mx As Double = MyL.MyLoads(iL).Mx(MyN)
                    Dim Fyy As Double = MyL.MyLoads(iL).FY(MyN)
                    Dim My As Double = MyL.MyLoads(iL).My(MyN)
                    ' Left at its default 0, as in the other calls to PassSameLoadToAllStages.
                    Dim Fxx As Double
                    MyL.MyLoads(iL).PassSameLoadToAllStages(Fx, Fz, Mx, Fyy, My, Fxx)
                End If
            Next
        End If
        MyL.CopyTo(L)
        For ist = 0 To DesignSections(nDesignSection).Stages.Count - 1
            DesignSections(nDesignSection).Stages(ist).HelicalSettings.IncludePileWeight = CBX_IncludePileWeight.SelectedIndex
        Next
    End Sub


    ''' <summary>
    ''' Items are added in LoadType_Describe order, so a combo index equals a load type code; Lname1
    ''' and the CBX_Type handlers rely on this.
    ''' </summary>
    Private Sub UpdateLoadTypes(ByRef B As ComboBox)
        B.Items.Clear()
        For i = 0 To LoadType.LoadType_Describe.GetUpperBound(0)
            B.Items.Add(LoadType.LoadType_Describe(i))
        Next
    End Sub

    Private Sub UpdateLoadList(ByRef L As LoadGroup, ByRef B As ListBox)
        B.Items.Clear()
        If L.MyLoads Is Nothing Then Exit Sub
        For iL = 0 To L.MyLoads.Count - 1
            Dim Ln As String = Lname1(L.MyLoads(iL))
            B.Items.Add(Ln)
        Next
    End Sub

    ''' <summary>
    ''' List text is "Name, description", e.g. a load named L1 of type 2 shows "L1, " followed by
    ''' LoadType_Describe(2).
    ''' </summary>
    Private Function Lname1(ByRef L As BasicLoad) As String
        Dim s As String = L.Name _
                        & ", " & LoadType.LoadType_Describe(L.Type)
        Lname1 = s
    End Function

    ''' <summary>
    ''' With On Error Resume Next, a failing assignment is skipped and the rest still runs.
    ''' Same-all-stages loads show stage 0 values; other loads show stage iST.
    ''' </summary>
    Private Sub UdpateForm(ByRef L As BasicLoad, ByRef iST As Integer)
        On Error Resume Next
        TXT_X.Text = L.x
        TXT_Y.Text = L.y
        TXT_Name.Text = L.Name
        Dim ist1 As Integer = iST
        CHK_ApplySameAllStages.Checked = L.IsSameAllStages
        If L.IsSameAllStages Then ist1 = 0
        TXT_Fx.Text = L.FX(ist1)
        TXT_Fz.Text = L.FZ(ist1)
        TXT_Fyy.Text = L.FY(ist1)
        TXT_Mx.Text = L.Mx(ist1)
        TXT_My.Text = L.My(ist1)

        ' Activity is read at iST even when the load is the same for all stages.
        CHK_IsActive.Checked = L.IsActive(iST)
        CBX_Type.SelectedIndex = L.Type

        UpdateGrid(L, DGV)

        If L.IsSameAllStages = False Then
            GRB_F2.Visible = True
        Else
            GRB_F2.Visible = False
        End If

        If L.isDynamicExcitation Then
            CHBX_isdynamic.Checked = True
            ' The stored id is used directly as a combo index, which works because
            ' updateTimeHistoriesCombo lists multipliers in their stored order.
            CBX_dynamicMultipliers.SelectedIndex = L.excitationMultiplierId
        Else
            CHBX_isdynamic.Checked = False
            If CBX_dynamicMultipliers.Items.Count > 0 Then
                CBX_dynamicMultipliers.SelectedIndex = 0
            End If
        End If

        GRB_F1.Visible = L.IsSameAllStages

    End Sub
    ''' <summary>
    ''' Builds one row per VAL entry. Column 0 holds 1 or 0 for active, and columns 1 to 5 hold FZ,
    ''' FX, FY, Mx and My. Each row header is the name of the stage at the same index.
    ''' </summary>
    Private Sub UpdateGrid(ByRef L As BasicLoad, ByRef D As DataGridView)
        D.Rows.Clear()
        If L.VAL Is Nothing Then Exit Sub
        For i = 0 To L.VAL.Count - 1
            D.Rows.Add()
            If L.IsActive(i) Then
                D.Item(0, i).Value = 1
            Else
                D.Item(0, i).Value = 0
            End If
            D.Item(1, i).Value = L.FZ(i)
            D.Item(2, i).Value = L.FX(i)
            D.Item(3, i).Value = L.FY(i)
            D.Item(4, i).Value = L.Mx(i)
            D.Item(5, i).Value = L.My(i)
            D.Rows(i).HeaderCell.Value = DesignSections(nDesignSection).Stages(i).Name


        Next
    End Sub
    ''' <summary>
    ''' Writes one edited cell back into the selected load's VAL entry for that row, using the same
    ''' column order as UpdateGrid.
    ''' </summary>
    Public Sub DGR_CellValidated(ByVal sender As System.Object, _
             ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
             Handles DGV.CellValidated
        On Error Resume Next

        If MyGridIsUpdating Then Exit Sub
        Dim iL As Integer = LST.SelectedIndex
        Select Case e.ColumnIndex
            Case 0
                ' Any value other than 1 is stored as inactive.
                If DGV.Item(e.ColumnIndex, e.RowIndex).Value = 1 Then
                    MyL.MyLoads(iL).VAL(e.RowIndex).IsActive = True

                Else
                    MyL.MyLoads(iL).VAL(e.RowIndex).IsActive = False
                End If
            Case 1
                MyL.MyLoads(iL).VAL(e.RowIndex).FZ = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 2
                MyL.MyLoads(iL).VAL(e.RowIndex).FX = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 3
                MyL.MyLoads(iL).VAL(e.RowIndex).FY = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 4
                MyL.MyLoads(iL).VAL(e.RowIndex).Mxx = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 5
                MyL.MyLoads(iL).VAL(e.RowIndex).Myy = DGV.Item(e.ColumnIndex, e.RowIndex).Value
        End Select

    End Sub

    ''' <summary>
    ''' Reverse of UdpateForm. Text values convert implicitly to numbers, and a failed conversion is
    ''' skipped by Resume Next, leaving the old value.
    ''' </summary>
    Private Sub getForm(ByRef L As BasicLoad)
        On Error Resume Next
        L.Name = TXT_Name.Text

        L.Type = CBX_Type.SelectedIndex
        L.IsSameAllStages = CHK_ApplySameAllStages.Checked
        L.isDynamicExcitation = CHBX_isdynamic.Checked
        ' Without a dynamic flag or a combo selection, the previously stored multiplier id is
        ' kept.
        If L.isDynamicExcitation AndAlso CBX_dynamicMultipliers.SelectedIndex > -1 Then
            L.excitationMultiplierId = CBX_dynamicMultipliers.SelectedIndex
        End If


        L.x = TXT_X.Text
        L.y = TXT_Y.Text
        ' Per-stage mode copies every grid row; otherwise the single set of text boxes is written
        ' into every VAL entry.
        If CHK_ApplySameAllStages.Checked = False Then


            For i = 0 To DGV.RowCount - 1
                If DGV.Item(0, i).Value = 1 Then
                    L.VAL(i).IsActive = True
                Else
                    L.VAL(i).IsActive = False
                End If
                L.VAL(i).FZ = DGV.Item(1, i).Value
                L.VAL(i).FX = DGV.Item(2, i).Value
                L.VAL(i).FY = DGV.Item(3, i).Value
                L.VAL(i).Mxx = DGV.Item(4, i).Value
                L.VAL(i).Myy = DGV.Item(5, i).Value

            Next
        Else

            For i = 0 To L.VAL.Count - 1
                L.VAL(i).IsActive = CHK_IsActive.Checked
                L.VAL(i).FZ = TXT_Fz.Text
                L.VAL(i).FY = TXT_Fyy.Text
                L.VAL(i).FX = TXT_Fx.Text
                L.VAL(i).Mxx = TXT_Mx.Text
                L.VAL(i).Myy = TXT_My.Text

            Next


        End If
    End Sub

    ''' <summary>
    ''' Only one of the two groups is shown: GRB_F1 holds single values, GRB_F2 holds the per-stage
    ''' grid.
    ''' </summary>
    Private Sub CHK_ApplySameAllStages_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.CheckedChanged
        If CHK_ApplySameAllStages.Checked = True Then
            Me.GRB_F1.Visible = True
            Me.GRB_F2.Visible = False
        Else
            Me.GRB_F1.Visible = False
            Me.GRB_F2.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Click fires only on user action. The new flag is stored and the current box values are
    ''' spread to all stages at once, with Fxx passed as 0.
    ''' </summary>
    Private Sub CHK_ApplySameAllStages_Click(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.Click
        On Error Resume Next
        MyL.MyLoads(LST.SelectedIndex).IsSameAllStages = CHK_ApplySameAllStages.Checked
        Dim Fz As Double = TXT_Fz.Text
        Dim Fx As Double = TXT_Fx.Text
        Dim Mx As Double = TXT_Mx.Text
        Dim Fyy As Double = TXT_Fyy.Text
        Dim My As Double = TXT_My.Text
        Dim Fxx As Double = 0
        MyL.MyLoads(LST.SelectedIndex).PassSameLoadToAllStages(Fx, Fz, Mx, Fyy, My, Fxx)

    End Sub

    ''' <summary>
    ''' Changes activity for stage MyN only.
    ''' </summary>
    Private Sub CHK_IsActive_Click(sender As Object, e As EventArgs) Handles CHK_IsActive.Click
        On Error Resume Next
        MyL.MyLoads(LST.SelectedIndex).VAL(MyN).IsActive = CHK_IsActive.Checked
    End Sub

    ''' <summary>
    ''' Bound to SelectedValueChanged despite its name. Max maps a cleared selection (-1) to type 0,
    ''' and the list text is refreshed to show the new type.
    ''' </summary>
    Private Sub CBX_Type_SelectedItemCommitted(sender As Object, e As EventArgs) Handles CBX_Type.SelectedValueChanged
        On Error Resume Next
        MyL.MyLoads(LST.SelectedIndex).Type = System.Math.Max(0, CBX_Type.SelectedIndex)
        LST.Items(LST.SelectedIndex) = Lname1(MyL.MyLoads(LST.SelectedIndex))
    End Sub

    ''' <summary>
    ''' The flag stops the grid refill inside UdpateForm from writing back through
    ''' DGR_CellValidated; with no selection the property group is disabled.
    ''' </summary>
    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        If LST.SelectedIndex >= 0 Then
            Me.GRB_PROP.Enabled = True
            MyGridIsUpdating = True
            UdpateForm(MyL.MyLoads(LST.SelectedIndex), MyN)
            MyGridIsUpdating = False
        Else
            Me.GRB_PROP.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Validated runs only if Validating did not cancel, so the text already passed ValidateNumber.
    ''' </summary>
    Private Sub TXT_Fx_Validated(sender As Object, e As EventArgs) Handles TXT_Fx.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        MyL.MyLoads(iL).VAL(MyN).FX = Val
        PassSameLoadAllstages1(MyL.MyLoads(iL))
    End Sub
    Private Sub TXT_Fyy_Validated(sender As Object, e As EventArgs) Handles TXT_Fyy.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        MyL.MyLoads(iL).VAL(MyN).FY = Val
        PassSameLoadAllstages1(MyL.MyLoads(iL))
    End Sub
    Private Sub TXT_FZ_Validated(sender As Object, e As EventArgs) Handles TXT_Fz.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        MyL.MyLoads(iL).VAL(MyN).FZ = Val
        PassSameLoadAllstages1(MyL.MyLoads(iL))
    End Sub

    ''' <summary>
    ''' Any exception from ValidateNumber cancels validation, keeping focus in the box, and shows
    ''' its message beside it.
    ''' </summary>
    Private Sub TXT_F_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Fx.Validating, TXT_Fz.Validating, TXT_Mx.Validating, TXT_Fyy.Validating, TXT_My.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_Mx_Validated(sender As Object, e As EventArgs) Handles TXT_Mx.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        MyL.MyLoads(iL).VAL(MyN).Mxx = Val
        PassSameLoadAllstages1(MyL.MyLoads(iL))
    End Sub
    Private Sub TXT_My_Validated(sender As Object, e As EventArgs) Handles TXT_My.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        MyL.MyLoads(iL).VAL(MyN).Myy = Val
        PassSameLoadAllstages1(MyL.MyLoads(iL))
    End Sub

    ''' <summary>
    ''' When the load is the same for all stages, all five boxes, not only the edited one, are
    ''' pushed to every stage.
    ''' </summary>
    Private Sub PassSameLoadAllstages1(ByRef B As BasicLoad)
        If B.IsSameAllStages Then
            Dim Fx As Double = TXT_Fx.Text
            Dim Mx As Double = TXT_Mx.Text
            Dim Fz As Double = TXT_Fz.Text
            Dim Fy As Double = TXT_Fyy.Text
            Dim My As Double = TXT_My.Text
            Dim Fxx As Double = 0
            B.PassSameLoadToAllStages(Fx, Fz, Mx, Fy, My, Fxx)
        End If
    End Sub

    ''' <summary>
    ''' A duplicate name, compared case-insensitively against every other load, throws before the
    ''' assignment. The old name stays and only the error is shown.
    ''' </summary>
    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim Val As String = sender.text
        Dim iL As Integer = LST.SelectedIndex
        Dim s As String
        Try
            ' The loop uses LST.Items.Count as the bound, relying on LST and MyLoads staying the
            ' same length.
            For iL1 As Integer = 0 To LST.Items.Count - 1
                s = MyL.MyLoads(iL1).Name
                If iL1 <> iL AndAlso StrComp(Val, s, CompareMethod.Text) = 0 Then Throw New Exception("This load name already exists. Enter another name.")
            Next
            MyL.MyLoads(iL).Name = Val
            LST.Items(iL) = Lname1(MyL.MyLoads(iL))
            LST.SelectedIndex = iL
            TXT_Name.Text = Val
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Same uniqueness rule as TXT_name_Validated, but a duplicate cancels validation so focus
    ''' stays in the name box.
    ''' </summary>
    Private Sub TXT_name_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Name.Validating
        Dim n As Integer = LST.Items.Count
        Dim i As Integer
        Dim x As Integer = LST.SelectedIndex
        Try
            Dim Val As String = sender.Text
            Dim s As String
            For i = 1 To n
                s = MyL.MyLoads(i - 1).Name
                If StrComp(Val.ToUpper, s.ToUpper, CompareMethod.Text) = 0 And (Not x = i - 1) Then Throw New Exception("Load name must be unique.")
            Next
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Hide ends ShowDialog and returns control to the constructor, which commits because GetVals
    ''' is now True.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    ''' <summary>
    ''' AddLoad is passed the last stage index. Selecting the new entry fills the form for it.
    ''' </summary>
    Private Sub RBTN_New1_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        On Error Resume Next
        Dim Nst As Integer = DesignSections(nDesignSection).Stages.Count - 1
        MyL.AddLoad(Nst)
        Dim iL = MyL.MyLoads.Count - 1
        LST.Items.Add(Lname1(MyL.MyLoads(iL)))
        LST.SelectedIndex = iL
        Me.GRB_PROP.Enabled = True
        Me.RBTN_Delete1.Enabled = True
    End Sub

    ''' <summary>
    ''' After removal the same index is selected, or the previous one if the last load went. With an
    ''' empty list, Min gives -1 and LST_SelectedIndexChanged disables the property group.
    ''' </summary>
    Private Sub RBTN_Delete1_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        On Error Resume Next
        Dim Nst As Integer = DesignSections(nDesignSection).Stages.Count - 1
        Dim iL As Integer = LST.SelectedIndex
        If iL >= 0 Then

            MyL.DeleteLoad(iL)
            LST.Items.RemoveAt(iL)
            LST.SelectedIndex = Math.Min(iL, MyL.MyLoads.Count - 1)
            ' The buttons are disabled only when DeleteLoad leaves MyLoads as Nothing.
            If MyL.MyLoads Is Nothing Then
                Me.GRB_PROP.Enabled = False
                Me.RBTN_Delete1.Enabled = False

            End If
        End If
    End Sub

    Private Sub CBX_Type_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Type.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' GetVals stays False, so the constructor discards MyL.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Checking the box with no multipliers defined opens the time-history editor. If none exist
    ''' afterwards, unchecking re-enters this handler through its Else branch, clearing the load's
    ''' flag and hiding the controls.
    ''' </summary>
    Private Sub CHBX_isdynamic_CheckedChanged(sender As Object, e As EventArgs) Handles CHBX_isdynamic.CheckedChanged
        If Me.CHBX_isdynamic.Checked Then
            If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                MsgBox("No time history multipliers have been defined. Define a new time history multiplier.", vbCritical)
                Using FRMnew As New FRM_timeHistory
                    FRMnew.ShowDialog()
                End Using
                If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                    CHBX_isdynamic.Checked = False
                    Exit Sub
                Else
                    updateTimeHistoriesCombo()
                    If CBX_dynamicMultipliers.SelectedIndex = -1 Then CBX_dynamicMultipliers.SelectedIndex = 0
                End If
            End If
            MyL.MyLoads(LST.SelectedIndex).isDynamicExcitation = True
            LBL_dyn.Visible = True
            CBX_dynamicMultipliers.Visible = True
            BTN_editTimeHistory.Visible = True
        Else
            MyL.MyLoads(LST.SelectedIndex).isDynamicExcitation = False
            LBL_dyn.Visible = False
            CBX_dynamicMultipliers.Visible = False
            BTN_editTimeHistory.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The combo is refilled because multipliers may have been added, renamed or removed in the
    ''' editor.
    ''' </summary>
    Private Sub BTN_editTimeHistory_Click(sender As Object, e As EventArgs) Handles BTN_editTimeHistory.Click
        Using FRMnew As New FRM_timeHistory
            FRMnew.ShowDialog()
        End Using
        updateTimeHistoriesCombo()
    End Sub

    ''' <summary>
    ''' Multipliers are listed in stored order so a combo index equals excitationMultiplierId.
    ''' </summary>
    Public Sub updateTimeHistoriesCombo()
        CBX_dynamicMultipliers.Items.Clear()
        For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1
            CBX_dynamicMultipliers.Items.Add(DynamicExcitation.TimeHistoryMultipliers(i).name)
        Next
    End Sub

    ''' <summary>
    ''' Ignores -1, which occurs after Items.Clear or before any selection.
    ''' </summary>
    Private Sub CBX_dynamicMultipliers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_dynamicMultipliers.SelectedIndexChanged
        If CBX_dynamicMultipliers.SelectedIndex > -1 Then
            MyL.MyLoads(LST.SelectedIndex).excitationMultiplierId = CBX_dynamicMultipliers.SelectedIndex
        End If
    End Sub

End Class
