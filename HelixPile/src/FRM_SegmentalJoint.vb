''' <summary>
''' Modal dialog that edits a list of segmental joints on working copies and writes them back to the
''' caller's list only when OK is pressed. The constructor copies the input into L, fills LST with
''' the names, picks a starting selection, then blocks in ShowDialog; when the dialog is hidden, the
''' caller's list is refilled from L only if GetVals was set. L and LST.Items must stay
''' index-aligned, so add, delete and clone change both at the same position. Selecting a list item
''' loads that joint into the controls through UpdateFRM, and each Validated, commit or click
''' handler writes one control's value back into L at the selected index. The two combo boxes also
''' show or hide the parameter groups that apply to the chosen type.
''' </summary>
Public Class FRM_SegmentalJoint
    ''' <summary>
    ''' Set to True only by the OK button and read by the constructor after ShowDialog returns, so
    ''' Cancel or closing the window leaves it False and the edits are discarded.
    ''' </summary>
    Public GetVals As Boolean
    ''' <summary>
    ''' Working joints being edited; entry i always corresponds to LST.Items(i).
    ''' </summary>
    Private L As New List(Of SegmentalJoint)

    ''' <summary>
    ''' o is refilled in place when OK is used; n is the item to select first, and a negative n
    ''' selects the first item if there is one.
    ''' </summary>
    Friend Sub New(ByRef o As List(Of SegmentalJoint), ByRef n As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Edits go to what Clone(True) returns, not to the entries of o, so nothing reaches the
        ' caller until the copy-back after the dialog closes.
        For Each JE In o
            L.Add(JE.Clone(True))

        Next
        For Each JE In o
            LST.Items.Add(JE.Name)
        Next
        ' n is clamped to the last item, e.g. n = 5 with 3 joints selects index 2; with no joints
        ' Math.Min gives -1, which just leaves the list unselected.
        If n >= 0 Then
            LST.SelectedIndex = Math.Min(n, LST.Items.Count - 1)
            BTN_DELETE.Enabled = True
            BTN_Clone.Enabled = True
        Else
            ' Setting SelectedIndex raises LST_SelectedIndexChanged, which loads the first joint
            ' into the controls.
            If LST.Items.Count > 0 Then LST.SelectedIndex = 0
        End If
        UpdateMyUnits(Project3D.GeneralInfo)
        GRB.Visible = True
        ' Blocks until OK or Cancel hides the form, which ends the modal loop so the code below
        ' runs.
        Me.ShowDialog()
        If GetVals = True Then
            ' The caller's list object is kept and only its contents are replaced, in the same
            ' order as L.
            o.Clear()
            For Each JE In L
                o.Add(JE.Clone(True))
            Next
        End If


    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Every length label shows the project's distance unit.
    ''' </summary>
    Private Sub UpdateMyUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
        LAB_DX1.Text = MyI.UnitD
        LAB_DX2.Text = MyI.UnitD
        LAB_DX3.Text = MyI.UnitD
        LAB_DX4.Text = MyI.UnitD
        LAB_DX5.Text = MyI.UnitD
        LAB_DX6.Text = MyI.UnitD
        LAB_DX7.Text = MyI.UnitD
        LAB_DX8.Text = MyI.UnitD
        LAB_DX9.Text = MyI.UnitD
        LAB_DX10.Text = MyI.UnitD
        LAB_DX11.Text = MyI.UnitD
        LAB_DX12.Text = MyI.UnitD
        LAB_DX13.Text = MyI.UnitD
        LAB_DX14.Text = MyI.UnitD
        LAB_DX15.Text = MyI.UnitD
        LAB_DX16.Text = MyI.UnitD

    End Sub
    ''' <summary>
    ''' With no selection the edit group and the per-item buttons are disabled; otherwise the
    ''' selected joint is shown.
    ''' </summary>
    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        Dim I As Integer = LST.SelectedIndex
        If I < 0 Then
            GRB.Enabled = False
            BTN_Clone.Enabled = False
            BTN_DELETE.Enabled = False
            Return
        End If
        GRB.Enabled = True
        UpdateFRM(L(I))
        BTN_Clone.Enabled = True
        BTN_DELETE.Enabled = True

    End Sub
    ''' <summary>
    ''' A new joint starts from defaults when the list is empty, otherwise from a Clone(False) of
    ''' the last joint, and always gets a fresh tag.
    ''' </summary>
    Private Sub BTN_ADD_Click(sender As Object, e As EventArgs) Handles BTN_ADD.Click
        Dim JN As New SegmentalJoint(False)

        If L.Count > 0 Then
            JN = L.Last.Clone(False)
        End If
        JN.tag = SegmentalJoint.GetNextTag

        ' The name is based on the count, e.g. 3 joints gives "J4"; after deleting J1 from J1..J3,
        ' adding gives "J3" again, so names can repeat.
        JN.Name = "J" & L.Count + 1
        L.Add(JN)
        LST.Items.Add(JN.Name)
        ' Selecting the new last item loads it into the controls through the selection handler.
        LST.SelectedIndex = LST.Items.Count - 1
        BTN_DELETE.Enabled = True
        LST.Enabled = True
        BTN_Clone.Enabled = True
    End Sub
    Private Sub BTN_DELETE_Click(sender As Object, e As EventArgs) Handles BTN_DELETE.Click
        Dim I As Integer = LST.SelectedIndex
        If I < 0 Then Return
        ' Removing from L and LST at the same index keeps the two aligned.
        L.RemoveAt(I)
        LST.Items.RemoveAt(I)
        If LST.Items.Count > 0 Then
            ' The item before the deleted one is selected; deleting index 0 selects the new first
            ' item.
            LST.SelectedIndex = Math.Max(I - 1, 0)
        Else
            BTN_DELETE.Enabled = False
            BTN_Clone.Enabled = False
            ' The list stays disabled until BTN_ADD re-enables it.
            LST.Enabled = False
            GRB.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Appends a copy of the selected joint, with a new tag and a count-based name, and selects it.
    ''' </summary>
    Private Sub BTN_Clone_Click(sender As Object, e As EventArgs) Handles BTN_Clone.Click
        Dim I As Integer = LST.SelectedIndex

        If I < 0 Then Return
        If L.Count = 0 Then Exit Sub

        Dim JN As New SegmentalJoint(False)
        JN = L(I).Clone(False)
        JN.tag = SegmentalJoint.GetNextTag
        JN.Name = "J" & L.Count + 1
        L.Add(JN)
        LST.Items.Add(JN.Name)
        LST.SelectedIndex = LST.Items.Count - 1

    End Sub
    Private Sub CHK_ExternalJointIsInternal_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ExternalJointIsInternal.CheckedChanged
        PAN_External_SlantOut.Visible = CHK_ExternalJointIsInternal.Checked
    End Sub
    ''' <summary>
    ''' Also bound to CheckedChanged, so it fires when UpdateFRM sets the box too; that only writes
    ''' back the value just loaded.
    ''' </summary>
    Private Sub CHK_ExternalJointIsInternal_Click(sender As Object, e As EventArgs) Handles CHK_ExternalJointIsInternal.CheckedChanged
        Dim I As Integer = LST.SelectedIndex
        If I < 0 Then Return
        L(I).External_JointIsInternal = CHK_ExternalJointIsInternal.Checked
    End Sub
    ''' <summary>
    ''' Pushes every field of the joint into its control. Setting CBX_TYPE and CBX_InternalJointType
    ''' raises SelectedIndexChanged, which adjusts visibility, but not SelectionChangeCommitted, so
    ''' loading does not write the types back.
    ''' </summary>
    Private Sub UpdateFRM(ByRef o As SegmentalJoint)
        TXT_External_hr.Text = o.External_hr
        TXT_External_hst.Text = o.External_hst
        TXT_External_SlantIn.Text = o.External_slantIn
        TXT_External_SlantOut.Text = o.External_slantOut
        TXT_External_t.Text = o.External_t

        TXT_hr.Text = o.Internal_hr
        TXT_Internal_Slant.Text = o.Internal_slant
        TXT_Internal_t.Text = o.Internal_t
        TXT_Name.Text = o.Name
        CBX_TYPE.SelectedIndex = o.TYPE

        CHK_ExternalJointIsInternal.Checked = o.External_JointIsInternal
        TXT_L.Text = o.Joint_L
        TXT_External_Tout.Text = o.External_tOUT

        TXT_Internal_Chamfer.Text = o.Internal_Chamfer
        TXT_Internal_ChamferOffset.Text = o.Internal_ChamferT
        CBX_InternalJointType.SelectedIndex = o.InternalJointType

        TXT_External_InsertH.Text = o.External_hInsert
        TXT_External_InsertT.Text = o.External_tInsert

        TXT_External_Chamfer.Text = o.External_Chamfer
        CHK_External_HasChamfer.Checked = o.External_HasChamfer

        TXT_rCONVEX.Text = o.rConvex


    End Sub
    ''' <summary>
    ''' Validated fires when focus leaves the box. An empty name is stored as a single space, and
    ''' the list text is updated to match. With no selection, L(-1) throws and the catch leaves
    ''' everything unchanged.
    ''' </summary>
    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            Dim Str As String

            If TXT_Name.Text <> "" Then
                Str = TXT_Name.Text
                L(I).Name = Str
            Else
                L(I).Name = " "
            End If
            LST.Items.Item(I) = L(I).Name
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same pattern for each numeric box: sender is typed Object, so Text is read late-bound, and
    ''' any failure, such as no selection or text that won't convert, is caught and leaves the
    ''' stored value unchanged.
    ''' </summary>
    Private Sub TXT_External_hr_Validated(sender As Object, e As EventArgs) Handles TXT_External_hr.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_hr = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_L_Validated(sender As Object, e As EventArgs) Handles TXT_L.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Joint_L = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_hst_Validated(sender As Object, e As EventArgs) Handles TXT_External_hst.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_hst = sender.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_External_SlantIn_Validated(sender As Object, e As EventArgs) Handles TXT_External_SlantIn.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_slantIn = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_SlantOut_Validated(sender As Object, e As EventArgs) Handles TXT_External_SlantOut.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_slantOut = sender.Text
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TXT_External_t_Validated(sender As Object, e As EventArgs) Handles TXT_External_t.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_t = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_tOUT_Validated(sender As Object, e As EventArgs) Handles TXT_External_Tout.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_tOUT = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_hr_Validated(sender As Object, e As EventArgs) Handles TXT_hr.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Internal_hr = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_Internal_t_Validated(sender As Object, e As EventArgs) Handles TXT_Internal_t.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Internal_t = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_Internal_Slant_Validated(sender As Object, e As EventArgs) Handles TXT_Internal_Slant.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Internal_slant = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Type 0 hides all three groups, 1 shows internal and external, 2 shows all three, and 3 shows
    ''' only the convex radius; any other index, including -1, hides all of them.
    ''' </summary>
    Private Sub CBX_TYPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TYPE.SelectedIndexChanged
        Dim internalvis As Boolean
        Dim externalVIC As Boolean
        Dim rconvex As Boolean
        Select Case CBX_TYPE.SelectedIndex
            Case 0
            Case 1
                internalvis = True
                externalVIC = True
            Case 2
                rconvex = True
                internalvis = True
                externalVIC = True
            Case 3
                rconvex = True
        End Select
        GRB_INTERNAL.Visible = internalvis
        GRB_EXTERNAL.Visible = externalVIC
        GRB_rCONVEX.Visible = rconvex
    End Sub
    ''' <summary>
    ''' SelectionChangeCommitted fires only on a user choice, so the type is stored without being
    ''' echoed back when UpdateFRM loads a joint.
    ''' </summary>
    Private Sub CBX_TYPE_SelectedValChanged(sender As Object, e As EventArgs) Handles CBX_TYPE.SelectionChangeCommitted
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).TYPE = CBX_TYPE.SelectedIndex
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The internal chamfer panel is shown only for internal joint type 1.
    ''' </summary>
    Private Sub CBX_InternalJointType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_InternalJointType.SelectedIndexChanged
        Dim chamferbox As Boolean
        Select Case CBX_InternalJointType.SelectedIndex
            Case 0
            Case 1
                chamferbox = True
        End Select
        PAN_INTERNAL_CHAMFER.Visible = chamferbox
    End Sub
    Private Sub CBX_InternalJointType_Selection(sender As Object, e As EventArgs) Handles CBX_InternalJointType.SelectionChangeCommitted
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).InternalJointType = CBX_InternalJointType.SelectedIndex
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_Internal_Chamfer_Validated(sender As Object, e As EventArgs) Handles TXT_Internal_Chamfer.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Internal_Chamfer = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_Internal_ChamferOffset_Validated(sender As Object, e As EventArgs) Handles TXT_Internal_ChamferOffset.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).Internal_ChamferT = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_Hinsert_Validated(sender As Object, e As EventArgs) Handles TXT_External_InsertH.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_hInsert = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_Tinsert_Validated(sender As Object, e As EventArgs) Handles TXT_External_InsertT.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_tInsert = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Only enables or disables the chamfer inputs; the value is stored by the Click handler below.
    ''' </summary>
    Private Sub CHK_External_HasChamfer_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_External_HasChamfer.CheckedChanged
        PAN_EXTERNAL_CHAMFER.Enabled = CHK_External_HasChamfer.Checked
    End Sub
    ''' <summary>
    ''' Click fires for user toggles, not when UpdateFRM sets Checked, so loading a joint does not
    ''' write this flag back.
    ''' </summary>
    Private Sub CHK_External_HasChamfer_Click(sender As Object, e As EventArgs) Handles CHK_External_HasChamfer.Click
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_HasChamfer = CHK_External_HasChamfer.Checked
        Catch ex As Exception

        End Try
    End Sub
    Private Sub TXT_External_Chamfer_Validated(sender As Object, e As EventArgs) Handles TXT_External_Chamfer.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).External_Chamfer = sender.Text
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Stores the convex radius for types 2 and 3, the only types whose group shows this box.
    ''' </summary>
    Private Sub TXT_rConvex_Validated(sender As Object, e As EventArgs) Handles TXT_rCONVEX.Validated
        ErrorProvider1.SetError(sender, "")
        Try
            Dim I As Integer = LST.SelectedIndex
            L(I).rConvex = sender.Text
        Catch ex As Exception

        End Try
    End Sub
End Class
