' Edits a load group on a working copy and writes it back only when OK is pressed. Each
' constructor copies the caller's group into MyL, fills the controls and blocks in ShowDialog; the
' handlers then write control edits into MyL, keyed by the list's selected index and by stage
' index MyN. A load marked as the same for all stages takes its values from the single-value text
' boxes, and those values are spread to every stage; otherwise the per-stage grid holds them.
' After OK, the group is copied back, the pile-weight choice is written to each stage of the
' current design section, and that section's loads are recalculated.
Option Explicit On

Public Class FRM_LoadGroup

    ''' <summary>
    ''' Working copy of the caller's group, created in SetupBasicFrm; handlers edit it and
    ''' GetBasicFRM copies it back, so Cancel leaves the caller's group unchanged.
    ''' </summary>
    Dim MyL As MOD_LoadGroup.LoadGroup
    ''' <summary>
    ''' Stage index used by the text boxes, the active checkbox and GetBasicFRM when reading or
    ''' writing a single stage.
    ''' </summary>
    Dim MyN As Integer

    ''' <summary>
    ''' Set True only by BTNOk_Click; the constructors read it after ShowDialog returns, and while
    ''' it is False nothing is written back.
    ''' </summary>
    Public GetVals As Boolean

    ''' <summary>
    ''' True while UdpateForm refills the grid, so DGR_CellValidated does not write the refilled
    ''' cells back into MyL.
    ''' </summary>
    Private MyGridIsUpdating As Boolean


    Friend Sub New(ByRef L As MOD_LoadGroup.LoadGroup, ByRef MyN1 As Integer)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        updateTimeHistoriesCombo()
        SetupBasicFrm(L, MyN1)

        PAN_COORD.Visible = False
        ' Blocks until OK or Cancel calls Hide, so the code below runs after the user has finished
        ' editing.
        Me.ShowDialog()
        If GetVals Then
            GetBasicFRM(L, MyN1)
            Dim i As Integer
            For i = 0 To DesignSections(nDesignSection).Stages.Count - 1
                DesignSections(nDesignSection).Stages(i).HelicalSettings.includePileWeight = Me.CBX_IncludePileWeight.SelectedIndex
            Next
            ' Loads are recalculated before ExamineAllLinks runs on the same section.
            DesignSections(nDesignSection).calculateAllLoads()
            MOD_DesignSection.ExamineAllLinks(nDesignSection, DesignSections)

            ' With apply-to-all, the first pile support of each design section gets its own copy
            ' of the edited group, and that section's loads are recalculated.
            If CHK_ApplyToAll.Checked = True Then
                Dim ii As Integer
                For ii = 0 To DesignSections.GetUpperBound(0)

                    ' CopyTo needs an existing target, so an empty group is created for a support
                    ' that has none.
                    If DesignSections(ii).PileSupports(0).myLoads Is Nothing Then
                        DesignSections(ii).PileSupports(0).myLoads = New MOD_LoadGroup.LoadGroup()
                    End If

                    MyL.CopyTo(DesignSections(ii).PileSupports(0).myLoads)

                    For i = 0 To DesignSections(ii).Stages.Count - 1
                        DesignSections(ii).Stages(i).HelicalSettings.includePileWeight = Me.CBX_IncludePileWeight.SelectedIndex
                    Next
                    DesignSections(ii).calculateAllLoads()

                Next

            End If


        End If
    End Sub

    ''' <summary>
    ''' Same flow as the first constructor, but the caller decides whether the coordinate panel
    ''' shows, and apply-to-all is hidden so only the current section is updated.
    ''' </summary>
    Friend Sub New(ByRef L As MOD_LoadGroup.LoadGroup, ByRef MyN1 As Integer, ByVal CoordPanelVisible As Boolean)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        updateTimeHistoriesCombo()
        SetupBasicFrm(L, MyN1)

        ' Set after SetupBasicFrm, which hides the panel; setting it earlier would be overwritten.
        PAN_COORD.Visible = CoordPanelVisible
        CHK_ApplyToAll.Visible = False

        Me.ShowDialog()
        If GetVals Then
            GetBasicFRM(L, MyN1)

            Dim i As Integer
            For i = 0 To DesignSections(nDesignSection).Stages.Count - 1
                DesignSections(nDesignSection).Stages(i).HelicalSettings.includePileWeight = Me.CBX_IncludePileWeight.SelectedIndex
            Next
            DesignSections(nDesignSection).calculateAllLoads()
            MOD_DesignSection.ExamineAllLinks(nDesignSection, DesignSections)

        End If
    End Sub

    Private Sub SetupBasicFrm(ByRef L As MOD_LoadGroup.LoadGroup, ByRef MyN1 As Integer)

        ' The copy isolates edits: L is only written again by GetBasicFRM.
        MyL = New MOD_LoadGroup.LoadGroup()
        L.CopyTo(MyL)

        MyN = MyN1

        ' Both lists are filled before the first load is selected, because selecting fires
        ' LST_SelectedIndexChanged, which sets CBX_Type.SelectedIndex and needs the type items in
        ' place.
        UpdateLoadTypes(CBX_Type)
        UpdateLoadList(MyL, LST)

        If MyL.MyLoads IsNot Nothing Then
            If MyL.MyLoads.Count > 0 Then
                LST.SelectedIndex = 0
            End If
        End If

        PAN_COORD.Visible = False

        LAB_L1.Text = GeneralInfo.UnitL
        LAB_L2.Text = GeneralInfo.UnitL
        LAB_FL1.Text = GeneralInfo.UnitF
        LAB_FL2.Text = GeneralInfo.UnitF
        LAB_F2.Text = GeneralInfo.UnitF
        LAB_M2.Text = GeneralInfo.UnitM
        LAB_M1.Text = GeneralInfo.UnitM

        ' The unit is appended to the header text once for each form instance, since each
        ' constructor calls this method once.
        COL_FY.HeaderText = COL_FY.HeaderText & "(" & GeneralInfo.UnitF & ")"
        COL_Fyy.HeaderText = COL_Fyy.HeaderText & "(" & GeneralInfo.UnitF & ")"
        COL_Lateral.HeaderText = COL_Lateral.HeaderText & "(" & GeneralInfo.UnitF & ")"
        COL_M.HeaderText = COL_M.HeaderText & "(" & GeneralInfo.UnitM & ")"
        COL_my.HeaderText = COL_my.HeaderText & "(" & GeneralInfo.UnitM & ")"

        ' The combo starts from the current stage's pile-weight setting of the current design
        ' section.
        CBX_IncludePileWeight.SelectedIndex = DesignSections(nDesignSection).Stages(DesignSections(nDesignSection).StageCur).HelicalSettings.includePileWeight

    End Sub

    ''' <summary>
    ''' Copies the working group back into L after OK, so it must run only when GetVals is True.
    ''' </summary>
    Private Sub GetBasicFRM(ByRef L As MOD_LoadGroup.LoadGroup, ByRef MyN1 As Integer)

        Dim Fx, Fz, Mx, Fy, my, ExtraVal As Double

        If MyL.MyLoads IsNot Nothing Then
            Dim i As Integer = Me.LST.SelectedIndex
            ' Saves the selected load's controls first, so edits not yet stored by a Validated
            ' handler are kept.
            If i >= 0 Then getForm(MyL.MyLoads(i))
            For i = 0 To MyL.MyLoads.Count - 1
                ' For a load marked the same for all stages, its stage MyN values are passed to
                ' PassSameLoadToAllStages; ExtraVal is never assigned, so it passes 0.
                If MyL.MyLoads(i).IsSameAllStages = True Then
                    Fx = MyL.MyLoads(i).FX(MyN)
                    Fz = MyL.MyLoads(i).FZ(MyN)
                    Mx = MyL.MyLoads(i).Mx(MyN)
                    Fy = MyL.MyLoads(i).FY(MyN)
                    my = MyL.MyLoads(i).My(MyN)
                    MyL.MyLoads(i).PassSameLoadToAllStages(Fx, Fz, Mx, Fy, my, ExtraVal)
                End If
            Next

        End If

        MyL.CopyTo(L)

        Dim j As Integer
        For j = 0 To DesignSections(nDesignSection).Stages.Count - 1
            DesignSections(nDesignSection).Stages(j).HelicalSettings.includePileWeight = Me.CBX_IncludePileWeight.SelectedIndex
        Next

    End Sub

    ''' <summary>
    ''' Combo position i holds description i, so a load's Type value doubles as the combo index in
    ''' UdpateForm and the handlers.
    ''' </summary>
    Private Sub UpdateLoadTypes(ByRef B As ComboBox)
        Dim i As Integer
        B.Items.Clear()
        For i = 0 To LoadType.LoadType_Describe.GetUpperBound(0)
            B.Items.Add(LoadType.LoadType_Describe(i))
        Next
    End Sub

    ''' <summary>
    ''' Entry i describes MyL.MyLoads(i); every handler indexes MyLoads by LST.SelectedIndex, so
    ''' this order must match the list's.
    ''' </summary>
    Private Sub UpdateLoadList(ByRef L As MOD_LoadGroup.LoadGroup, ByRef B As ListBox)
        Dim S As String
        B.Items.Clear()
        If L.MyLoads IsNot Nothing Then
            Dim i As Integer
            For i = 0 To L.MyLoads.Count - 1
                S = Lname1(L.MyLoads(i))
                B.Items.Add(S)
            Next
        End If
    End Sub

    Private Function Lname1(ByRef L As MOD_LoadGroup.BasicLoad) As String

        ' The text is the name, a comma and a space, then the description at position Type.
        Lname1 = L.Name + ", " + LoadType.LoadType_Describe(L.Type)

    End Function
    ''' <summary>
    ''' With On Error Resume Next, any assignment that fails is skipped and filling continues with
    ''' the next control.
    ''' </summary>
    Private Sub UdpateForm(ByRef L As MOD_LoadGroup.BasicLoad, ByRef iST As Integer)
        On Error Resume Next

        TXT_X.Text = L.x
        TXT_Y.Text = L.y

        TXT_Name.Text = L.Name

        Dim iST1 As Integer = iST

        CHK_ApplySameAllStages.Checked = L.IsSameAllStages
        ' A load that is the same for all stages shows stage 0 in the single-value boxes, while
        ' the active flag still comes from stage iST.
        If L.IsSameAllStages = True Then
            iST1 = 0
        End If


        TXT_Fx.Text = L.FX(iST1)
        TXT_Fz.Text = L.FZ(iST1)
        TXT_Fyy.Text = L.FY(iST1)

        TXT_Mx.Text = L.Mx(iST1)
        TXT_My.Text = L.My(iST1)

        CHK_IsActive.Checked = L.IsActive(iST)

        CBX_Type.SelectedIndex = L.Type

        ' Callers set MyGridIsUpdating around this method so the refilled cells are not validated
        ' back into the load.
        UpdateGrid(L, DGV)

        If L.IsSameAllStages = False Then
            GRB_F2.Visible = True
        Else
            GRB_F2.Visible = False
        End If

        If L.isDynamicExcitation = True Then
            Me.CHBX_isdynamic.Checked = True
            Me.CBX_dynamicMultipliers.SelectedIndex = L.excitationMultiplierId
        Else
            Me.CHBX_isdynamic.Checked = False
            ' With no multipliers defined, the selection is left alone because setting index 0 on
            ' an empty combo would fail.
            If Not Me.CBX_dynamicMultipliers.Items.Count = 0 Then Me.CBX_dynamicMultipliers.SelectedIndex = 0
        End If

        ' Exactly one of GRB_F1 and GRB_F2 is visible: the single-value group for a shared load,
        ' otherwise the per-stage grid.
        GRB_F1.Visible = L.IsSameAllStages

    End Sub
    ''' <summary>
    ''' One row per VAL entry: column 0 holds 1 or 0 for active, then FZ, FX, FY, Mx, My.
    ''' DGR_CellValidated and getForm read the same column positions.
    ''' </summary>
    Private Sub UpdateGrid(ByRef L As MOD_LoadGroup.BasicLoad, ByRef D As DataGridView)
        Dim i As Integer
        D.Rows.Clear()

        If L.VAL IsNot Nothing Then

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

                ' Row i is labelled with stage i of the current design section, so VAL entry i
                ' belongs to stage i.
                D.Rows(i).HeaderCell.Value = DesignSections(nDesignSection).Stages(i).Name
            Next

        End If
    End Sub
    ''' <summary>
    ''' Writes one edited cell into VAL of that row for the selected load, using UpdateGrid's column
    ''' order.
    ''' </summary>
    Public Sub DGR_CellValidated(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DGV.CellValidated

        ' With no load selected, the index is -1, and the failing write is skipped by On Error
        ' Resume Next.
        On Error Resume Next

        If MyGridIsUpdating = True Then Exit Sub

        Dim i As Integer

        i = Me.LST.SelectedIndex

        Select Case e.ColumnIndex
            Case 0
                ' The activity column is stored as 1 or 0, so any value other than 1 reads as
                ' inactive.
                If DGV(e.ColumnIndex, e.RowIndex).Value = 1 Then
                    MyL.MyLoads(i).VAL(e.RowIndex).IsActive = True
                Else
                    MyL.MyLoads(i).VAL(e.RowIndex).IsActive = False
                End If
            Case 1
                MyL.MyLoads(i).VAL(e.RowIndex).FZ = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 2
                MyL.MyLoads(i).VAL(e.RowIndex).FX = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 3
                MyL.MyLoads(i).VAL(e.RowIndex).FY = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 4
                MyL.MyLoads(i).VAL(e.RowIndex).Mxx = DGV.Item(e.ColumnIndex, e.RowIndex).Value
            Case 5
                MyL.MyLoads(i).VAL(e.RowIndex).Myy = DGV.Item(e.ColumnIndex, e.RowIndex).Value

        End Select
    End Sub
    ''' <summary>
    ''' Copies every control of the selected load back into it; conversions that fail are skipped.
    ''' </summary>
    Private Sub getForm(ByRef L As MOD_LoadGroup.BasicLoad)
        On Error Resume Next

        L.Name = TXT_Name.Text
        L.Type = CBX_Type.SelectedIndex
        L.IsSameAllStages = CHK_ApplySameAllStages.Checked
        L.isDynamicExcitation = CHBX_isdynamic.Checked
        ' The multiplier choice is stored only when the load is dynamic, so unchecking keeps the
        ' old id.
        If L.isDynamicExcitation Then
            L.excitationMultiplierId = Me.CBX_dynamicMultipliers.SelectedIndex
        End If

        L.x = TXT_X.Text
        L.y = TXT_Y.Text

        Dim i As Integer

        ' Per-stage loads take each grid row; shared loads copy the single boxes into every VAL
        ' entry. For example, with three entries and Fz text 10, each entry's FZ becomes 10.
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
    ''' Swaps the visible group so the user edits either the single values or the per-stage grid.
    ''' </summary>
    Private Sub CHK_ApplySameAllStages_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.CheckedChanged

        If CHK_ApplySameAllStages.Checked Then

            GRB_F1.Visible = True
            GRB_F2.Visible = False

        Else

            GRB_F1.Visible = False
            GRB_F2.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' Stores the shared flag on the selected load and passes the current box values to
    ''' PassSameLoadToAllStages.
    ''' </summary>
    Private Sub CHK_ApplySameAllStages_Click(sender As Object, e As EventArgs) Handles CHK_ApplySameAllStages.Click

        On Error Resume Next

        MyL.MyLoads(LST.SelectedIndex).IsSameAllStages = CHK_ApplySameAllStages.Checked

        Dim Fz As Double = TXT_Fz.Text
        Dim Fx As Double = TXT_Fx.Text
        Dim Mx As Double = TXT_Mx.Text
        Dim Fy As Double = TXT_Fyy.Text
        Dim My As Double = TXT_My.Text

        MyL.MyLoads(LST.SelectedIndex).PassSameLoadToAllStages(Fx, Fz, Mx, Fy, My, Mx)

    End Sub
    ''' <summary>
    ''' Changes the active flag of stage MyN only, even when the load is shared by all stages.
    ''' </summary>
    Private Sub CHK_IsActive_Click(sender As Object, e As EventArgs) Handles CHK_IsActive.Click

        On Error Resume Next

        MyL.MyLoads(LST.SelectedIndex).VAL(MyN).IsActive = CHK_IsActive.Checked

    End Sub

    ''' <summary>
    ''' Handles SelectedValueChanged; Math.Max keeps Type at 0 or above when the selection is
    ''' cleared to -1.
    ''' </summary>
    Private Sub CBX_Type_SelectedItemCommitted(sender As Object, e As EventArgs) Handles CBX_Type.SelectedValueChanged

        On Error Resume Next

        MyL.MyLoads(LST.SelectedIndex).Type = Math.Max(0, CBX_Type.SelectedIndex)

        Dim S As String
        Dim i As Integer = Me.LST.SelectedIndex
        S = Lname1(MyL.MyLoads(LST.SelectedIndex))
        ' The list entry at the same index is rebuilt so it shows the new type description.
        LST.Items(i) = S

    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged

        If LST.SelectedIndex >= 0 Then

            GRB_PROP.Enabled = True

            ' The flag stays set while UdpateForm refills the grid, so CellValidated ignores those
            ' cells.
            MyGridIsUpdating = True
            UdpateForm(MyL.MyLoads(LST.SelectedIndex), MyN)
            MyGridIsUpdating = False

        Else

            ' With no selection, the properties group is disabled so no handler edits a load at
            ' index -1.
            GRB_PROP.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Runs only after TXT_F_Validating accepts the text, so CDbl here gets a number that
    ''' ValidateNumber accepted.
    ''' </summary>
    Private Sub TXT_Fx_Validated(sender As Object, e As EventArgs) Handles TXT_Fx.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")

        Dim S As String
        Dim I As Integer

        S = sender.text

        I = LST.SelectedIndex

        ' The value goes into stage MyN first; PassSameLoadAllstages1 then spreads it when the
        ' load is shared.
        MyL.MyLoads(I).VAL(MyN).FX = CDbl(S)

        PassSameLoadAllstages1(MyL.MyLoads(I))

    End Sub

    Private Sub TXT_Fyy_Validated(sender As Object, e As EventArgs) Handles TXT_Fyy.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")

        Dim S As String
        Dim I As Integer

        S = sender.text

        I = LST.SelectedIndex

        MyL.MyLoads(I).VAL(MyN).FY = CDbl(S)

        PassSameLoadAllstages1(MyL.MyLoads(I))
    End Sub
    Private Sub TXT_FZ_Validated(sender As Object, e As EventArgs) Handles TXT_Fz.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")

        Dim S As String
        Dim I As Integer

        S = sender.text

        I = LST.SelectedIndex

        MyL.MyLoads(I).VAL(MyN).FZ = CDbl(S)

        PassSameLoadAllstages1(MyL.MyLoads(I))
    End Sub

    ''' <summary>
    ''' TXT_Fx, TXT_Fyy, TXT_Mx, TXT_My and TXT_Fz are handled here. Cancel keeps focus in the box until the
    ''' text is accepted.
    ''' </summary>
    Private Sub TXT_F_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Fx.Validating, TXT_Mx.Validating, TXT_Fz.Validating, TXT_Fyy.Validating, TXT_My.Validating

        ' ValidateNumber reports bad text by throwing; the message is shown beside the box.
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_Mx_Validated(sender As Object, e As EventArgs) Handles TXT_Mx.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")

        Dim S As String
        Dim I As Integer

        S = sender.text

        I = LST.SelectedIndex

        MyL.MyLoads(I).VAL(MyN).Mxx = CDbl(S)

        PassSameLoadAllstages1(MyL.MyLoads(I))
    End Sub

    Private Sub TXT_My_Validated(sender As Object, e As EventArgs) Handles TXT_My.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")

        Dim S As String
        Dim I As Integer

        S = sender.text

        I = LST.SelectedIndex

        MyL.MyLoads(I).VAL(MyN).Myy = CDbl(S)

        PassSameLoadAllstages1(MyL.MyLoads(I))
    End Sub

    ''' <summary>
    ''' Reads all five boxes rather than only the edited one, so a shared load gets a consistent set
    ''' of values; ExtraVal stays 0.
    ''' </summary>
    Private Sub PassSameLoadAllstages1(ByRef B As MOD_LoadGroup.BasicLoad)

        Dim ExtraVal As Double

        If B.IsSameAllStages = True Then

            Dim Fx As Double = TXT_Fx.Text
            Dim Mx As Double = TXT_Mx.Text
            Dim Fz As Double = TXT_Fz.Text
            Dim Fy As Double = TXT_Fyy.Text
            Dim My As Double = TXT_My.Text
            B.PassSameLoadToAllStages(Fx, Fz, Mx, Fy, My, ExtraVal)

        End If

    End Sub
    ''' <summary>
    ''' Stores the name only if no other load has it. StrComp with vbTextCompare ignores case, so
    ''' "Pile" and "PILE" clash.
    ''' </summary>
    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated

        ErrorProvider1.SetError(CType(sender, Control), "")
        Dim S As String
        Dim i, j As Integer
        S = sender.text

        Dim currName As String = ""

        i = LST.SelectedIndex

        Try
            ' The loop bound uses the list count, which matches MyLoads because the two are kept
            ' in step.
            For j = 0 To LST.Items.Count - 1
                currName = MyL.MyLoads(j).Name
                If j <> i AndAlso StrComp(S, currName, vbTextCompare) = 0 Then Throw New Exception("This load name already exists. Enter another name.")
            Next

            MyL.MyLoads(i).Name = S

            ' Rebuilding the entry resets the selection, so it is restored and the box text is set
            ' again.
            LST.Items(i) = Lname1(MyL.MyLoads(i))
            LST.SelectedIndex = i
            TXT_Name.Text = S

        Catch ex As Exception
            ErrorProvider1.SetError(CType(sender, Control), ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Cancels leaving the name box while its text matches another list entry's text, ignoring
    ''' case.
    ''' </summary>
    Private Sub TXT_name_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Name.Validating
        Dim n1 As Integer, i As Integer
        Dim S As String
        n1 = LST.Items.Count
        i = LST.SelectedIndex
        Try

            S = sender.Text
            Dim s2 As String
            ' n1 is reused as the loop counter; the upper bound is taken once, when the loop
            ' starts.
            For n1 = 1 To n1

                s2 = LST.Items(n1 - 1)
                If StrComp(S.ToUpper, s2.ToUpper, vbTextCompare) = 0 And i <> n1 - 1 Then
                    Throw New Exception("Load name must be unique.")
                End If
            Next
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hide ends the modal ShowDialog, so the constructor continues and sees GetVals = True.
        Me.Hide()
    End Sub


    Private Sub RBTN_New1_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        On Error Resume Next

        ' AddLoad is given the last stage index of the current design section.
        Dim i As Integer = DesignSections(nDesignSection).Stages.Count - 1
        MyL.AddLoad(i)

        ' The new load is appended, so its index is the last one; selecting it fills the form
        ' through LST_SelectedIndexChanged.
        Dim n As Integer = MyL.MyLoads.Count - 1
        LST.Items.Add(Lname1(MyL.MyLoads(n)))

        LST.SelectedIndex = n
        GRB_PROP.Enabled = True
        RBTN_Delete1.Enabled = True

    End Sub
    Private Sub RBTN_Delete1_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        On Error Resume Next

        Dim n As Integer = DesignSections(nDesignSection).Stages.Count - 1

        Dim i As Integer = LST.SelectedIndex
        If i >= 0 Then
            ' The load and its list entry are removed at the same index so the two stay aligned.
            MyL.DeleteLoad(i)
            LST.Items.RemoveAt(i)
            ' Keeps the selection near the deleted row. For example, deleting index 2 of 3 loads
            ' leaves 2 and selects 1; deleting the only load selects -1, which disables the group.
            LST.SelectedIndex = Math.Min(i, MyL.MyLoads.Count - 1)
            If MyL.MyLoads Is Nothing Then
                GRB_PROP.Enabled = False
                RBTN_Delete1.Enabled = False
            End If
        End If

    End Sub

    Private Sub CBX_Type_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Type.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Hides without setting GetVals, so the constructor discards the working copy.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub


    Private Sub CHBX_isdynamic_CheckedChanged(sender As Object, e As EventArgs) Handles CHBX_isdynamic.CheckedChanged


        If Me.CHBX_isdynamic.Checked = True Then
            ' Turning dynamic on requires a multiplier, so the editor opens when none exist.
            If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                MsgBox("No time history multipliers have been defined. Define a new time history multiplier.", MsgBoxStyle.Critical)
                Dim editor As FRM_timeHistory
                editor = New FRM_timeHistory()
                editor.ShowDialog()
                editor.Dispose()
                If DynamicExcitation.TimeHistoryMultipliers.Count = 0 Then
                    ' Unchecking re-fires this handler, whose other branch clears the flag on the
                    ' load and hides the dynamic controls.
                    Me.CHBX_isdynamic.Checked = False
                    Exit Sub
                Else
                    updateTimeHistoriesCombo()
                    If CBX_dynamicMultipliers.SelectedIndex = -1 Then Me.CBX_dynamicMultipliers.SelectedIndex = 0
                End If
            End If
            MyL.MyLoads(LST.SelectedIndex).isDynamicExcitation = True
            Me.LBL_dyn.Visible = True
            Me.CBX_dynamicMultipliers.Visible = True
            Me.BTN_editTimeHistory.Visible = True
        Else
            MyL.MyLoads(LST.SelectedIndex).isDynamicExcitation = False
            Me.LBL_dyn.Visible = False
            Me.CBX_dynamicMultipliers.Visible = False
            Me.BTN_editTimeHistory.Visible = False
        End If

    End Sub

    Private Sub BTN_editTimeHistory_Click(sender As Object, e As EventArgs) Handles BTN_editTimeHistory.Click
        Dim editor As FRM_timeHistory
        editor = New FRM_timeHistory()
        editor.ShowDialog()
        editor.Dispose()
        ' Rebuilding the combo clears its selection, so the selected load's stored id is restored
        ' when it is still in range.
        updateTimeHistoriesCombo()
        If LST.SelectedIndex >= 0 Then
            Dim id As Integer = MyL.MyLoads(LST.SelectedIndex).excitationMultiplierId
            If id >= 0 AndAlso id < Me.CBX_dynamicMultipliers.Items.Count Then Me.CBX_dynamicMultipliers.SelectedIndex = id
        End If

    End Sub

    ''' <summary>
    ''' Combo position i is multiplier i, and that position is what loads store as
    ''' excitationMultiplierId.
    ''' </summary>
    Public Sub updateTimeHistoriesCombo()
        Dim i As Integer
        CBX_dynamicMultipliers.Items.Clear()
        For i = 0 To DynamicExcitation.TimeHistoryMultipliers.Count - 1
            Me.CBX_dynamicMultipliers.Items.Add(DynamicExcitation.TimeHistoryMultipliers(i).name)
        Next
    End Sub

    Private Sub CBX_dynamicMultipliers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_dynamicMultipliers.SelectedIndexChanged
        ' A -1 selection, as after the combo is cleared, is ignored so the load's stored id
        ' survives.
        If Me.CBX_dynamicMultipliers.SelectedIndex > -1 Then
            MyL.MyLoads(LST.SelectedIndex).excitationMultiplierId = Me.CBX_dynamicMultipliers.SelectedIndex
        End If
    End Sub

    Private Sub TXT_X_Validated(sender As Object, e As EventArgs) Handles TXT_X.Validated
        ' Text that does not convert is ignored and the load keeps its previous x; TXT_Y_Validated
        ' treats y the same way.
        If LST.SelectedIndex >= 0 Then
            Try
                MyL.MyLoads(LST.SelectedIndex).x = CDbl(Me.TXT_X.Text)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub TXT_Y_Validated(sender As Object, e As EventArgs) Handles TXT_Y.Validated
        If LST.SelectedIndex >= 0 Then
            Try
                MyL.MyLoads(LST.SelectedIndex).y = CDbl(Me.TXT_Y.Text)
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class
