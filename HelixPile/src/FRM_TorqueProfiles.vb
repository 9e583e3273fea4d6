' Edits the global list of torque factor profiles in a modal dialog, where each profile is a pair
' of arrays (diameters and factors) shown as grid rows. The constructor copies the globals into
' working copies and shows the dialog. On OK it copies them back and renumbers the profile index
' held by each design section. The list, button and grid handlers change only the working copies
' and keep grid and arrays in step. InvokeValidateB stops values the code writes into the grid
' from being read back as user edits.
Imports System.ComponentModel

Public Class FRM_TorqueProfiles
    ''' <summary>
    ''' Set only by OK; the constructor reads it after ShowDialog returns to decide whether the
    ''' edits are kept.
    ''' </summary>
    Public GetValues As Boolean
    ''' <summary>
    ''' Working copies of the profiles, so that Cancel leaves TorqueInstallationProfiles untouched.
    ''' </summary>
    Dim BorTemp() As TorqueFactorProfile
    ''' <summary>
    ''' For each working profile, the position it had in TorqueInstallationProfiles when the dialog
    ''' opened, or -1 if it was added here; used to renumber design sections after OK.
    ''' </summary>
    Dim MyLST() As Integer
    Sub New(ByRef nSEC As Integer, ByRef iRec As Integer)

        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim i As Integer
        ' MyLST starts as the identity map (0, 1, 2, ...) because nothing has been moved yet.
        If TorqueInstallationProfiles Is Nothing = False Then
            i = TorqueInstallationProfiles.GetUpperBound(0)
            If i >= 0 Then
                ReDim MyLST(i), BorTemp(i)
                For ind As Integer = 0 To TorqueInstallationProfiles.GetUpperBound(0)
                    MyLST(ind) = ind
                    BorTemp(ind) = New TorqueFactorProfile
                    TorqueInstallationProfiles(ind).CopyTo(BorTemp(ind))
                    BoringList.Items.Add(TorqueInstallationProfiles(ind).Name)
                Next
                ' A negative iRec is clamped to the first profile; setting the selection fires
                ' SelectedIndexChanged, which fills the name box and grid.
                BoringList.SelectedIndex = Math.Max(iRec, 0)
            End If

        End If


        EnableBoxes(BorTemp)
        COL_EL.HeaderText = COL_EL.HeaderText & " (" & GeneralInfo.UnitD & ")"
        COL_OCR.HeaderText = COL_OCR.HeaderText & " (1/" & GeneralInfo.UnitL & ")"
        ' Blocks until OK or Cancel hides the form; everything after this runs once the dialog is
        ' dismissed.
        ShowDialog()
        If GetValues = True Then
            If BorTemp Is Nothing = False Then
                i = BorTemp.GetUpperBound(0)
                ' The globals are rebuilt from the working copies, so deletions, additions and
                ' reorderings all take effect together.
                ReDim TorqueInstallationProfiles(i)
                For ind As Integer = 0 To i
                    TorqueInstallationProfiles(ind) = New TorqueFactorProfile
                    BorTemp(ind).CopyTo(TorqueInstallationProfiles(ind))
                Next
            Else
                TorqueInstallationProfiles = Nothing
                MyLST = Nothing
            End If
            ' Renumbers each design section's profile index through MyLST, e.g. with originals
            ' 0,1,2 and profile 1 deleted, MyLST is {0,2}: a section on 2 moves to 1 and a section
            ' on 1 becomes -1.
            Call ExamineDSforTPROFILE(DesignSections, MyLST)
        End If
    End Sub

#Region "UPDATES"
    Private Sub UpdateSPT(ByRef S As TorqueFactorProfile)
        On Error Resume Next
        TXT_Name.Text = S.Name
        UpdateSPTgrid(S)
    End Sub
    ''' <summary>
    ''' Rebuilds the grid from the profile's arrays while InvokeValidateB is set, so the writes do
    ''' not trigger CellValidated storing them back.
    ''' </summary>
    Private Sub UpdateSPTgrid(ByRef S As TorqueFactorProfile)
        Dim ind As Integer
        Dim FirstTime As Boolean = False
        InvokeValidateB = True
        Dim Nrow As Integer
        Try
            DGV.Rows.Clear()
        Catch ex As Exception
            ' If clearing fails and rows remain, FirstTime makes the loop below reuse the existing
            ' rows and add only the ones beyond them.
            If DGV.Rows.Count > 0 Then FirstTime = True
        End Try
        Try
            For ind = 0 To S.DIAM.GetUpperBound(0)
                Nrow = DGV.Rows.Count - 1
                If Not FirstTime Or ind > Nrow Then DGV.Rows.Add()

                DGV(0, ind).Value = S.DIAM(ind)
                DGV(1, ind).Value = S.FACTOR(ind)

            Next ind
        Catch ex As Exception

        End Try
        InvokeValidateB = False
    End Sub

#End Region
#Region "BUTTONS"
    Private Sub BTNok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetValues = True
        ' Hiding the form ends ShowDialog so the constructor resumes.
        Me.Hide()
    End Sub

    Private Sub BTNcancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Hide()
    End Sub
#End Region

#Region "BORING"
    Private Sub RBTN_Add_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Add.Click
        Dim NSPT As Integer = -1
        'Copy the information of last SPT (if any) to the new SPT 
        If BorTemp Is Nothing = False Then NSPT = BorTemp.GetUpperBound(0)

        ' NSPT becomes the new last index: 0 when no profile exists, otherwise old upper bound +
        ' 1.
        NSPT = NSPT + 1
        ReDim Preserve BorTemp(NSPT)
        BorTemp(NSPT) = New TorqueFactorProfile
        ReDim Preserve MyLST(NSPT)
        ' -1 marks a profile with no original, so no design section can be mapped to it.
        MyLST(NSPT) = -1
        ' A new profile copies the previous one and is cut to its first point, giving the grid one
        ' starting row.
        If NSPT > 0 Then
            BorTemp(NSPT - 1).CopyTo(BorTemp(NSPT))
            ReDim Preserve BorTemp(NSPT).DIAM(0)
            ReDim Preserve BorTemp(NSPT).FACTOR(0)

        End If
        ' Names are numbered from 1, e.g. with two profiles the new one is "TEST 3".
        BorTemp(NSPT).Name = "TEST " & (NSPT + 1)

        BoringList.Items.Add(BorTemp(NSPT).Name)
        BoringList.SelectedIndex = NSPT

        ' Re-enabled here because the list may have been empty before this add.
        EnableBoxes(BorTemp)

    End Sub

    Private Sub RBTN_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Delete.Click
        If BorTemp Is Nothing = False Then
            Dim SelectedIndex As Integer = BoringList.SelectedIndex
            ' BorTemp and MyLST are reduced at the same position so that MyLST still maps each
            ' remaining profile to its original index.
            BorTemp(0).RemoveAt(SelectedIndex, BorTemp)
            BoringList.Items.RemoveAt(SelectedIndex)
            Array_RemoveItem(MyLST, SelectedIndex)
            EnableBoxes(BorTemp)
            ' Re-tested after removal; when it is Nothing, no item is reselected. Otherwise the
            ' item above the deleted one is selected, or the first one.
            If BorTemp Is Nothing = False Then
                SelectedIndex = Math.Max(SelectedIndex - 1, 0)
                BoringList.SelectedIndex = SelectedIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' The editing boxes, list and Delete button are usable only while working profiles exist.
    ''' </summary>
    Private Sub EnableBoxes(ByRef S() As TorqueFactorProfile)
        Dim Show As Boolean = True
        If S Is Nothing = True Then Show = False
        EfgGroupBox2.Enabled = Show
        EfgGroupBox3.Enabled = Show
        BoringList.Enabled = Show
        RBTN_Delete.Enabled = Show

    End Sub
#End Region

#Region "DGV2"
    Private Sub BTN_DeleteLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DeleteLayer.Click
        Dim SelectedRow As Integer = DGV.CurrentRow.Index
        Dim SelectedIndex As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count
        Try
            ' The row is removed only when the grid has more than one row and the profile holds
            ' more than one point, so a profile never loses its last point.
            If NRows > 1 And SelectedRow >= 0 And BorTemp(SelectedIndex).DIAM.GetUpperBound(0) > 0 Then
                DGV.Rows.RemoveAt(SelectedRow)
                ' The arrays are re-read from the grid, then the grid is redrawn from the arrays.
                GetBoringFromDG(BorTemp(SelectedIndex), DGV)
                Call UpdateSPTgrid(BorTemp(SelectedIndex))
            Else
                MsgBox("Profile must have atleast one point", vbOKOnly, "Warning: cannot delete last point")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTNinsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Insert.Click
        Dim SelectedRow As Integer = DGV.CurrentRow.Index
        Dim SelectedIndex As Integer = BoringList.SelectedIndex
        Dim NRows As Integer = DGV.Rows.Count
        SelectedRow = Math.Max(0, SelectedRow)
        ' The row is clamped to the range of stored points.
        SelectedRow = Math.Min(SelectedRow, BorTemp(SelectedIndex).DIAM.GetUpperBound(0))
        Dim DIA As Double
        Dim TF As Double
        If SelectedRow = 0 Then
            TF = DGV(0, 0).Value
            If DIA = TF Then Exit Sub
        Else
            ' The new point is the midpoint of the row above and the selected row, e.g. (10, 1.0)
            ' and (20, 2.0) give diameter 15 and factor 1.5.
            DIA = 0.5 * (DGV(0, SelectedRow - 1).Value + DGV(0, SelectedRow).Value)
            TF = 0.5 * (DGV(1, SelectedRow - 1).Value + DGV(1, SelectedRow).Value)
            Dim NRowsF As Integer = DGV.Rows.Count
            If SelectedRow < NRowsF - 1 Then
                BorTemp(SelectedIndex).InsertPoint(SelectedRow, DIA, TF)
            Else
                ' At the last row the arrays are only grown by one slot, which holds the default
                ' zeros.
                SelectedRow = SelectedRow + 1
                ReDim Preserve BorTemp(SelectedIndex).DIAM(SelectedRow)
                ReDim Preserve BorTemp(SelectedIndex).FACTOR(SelectedRow)

            End If

        End If

        If SelectedRow <> 0 Then
            Call UpdateSPTgrid(BorTemp(SelectedIndex))
        End If
    End Sub
    Private Sub DGV2_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGV.CellValidating
        Dim VAL As String
        Dim SELIND As Integer
        Try
            SELIND = BoringList.SelectedIndex
        Catch ex As Exception
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' True while the code itself writes grid cells; CellValidated then ignores them.
    ''' </summary>
    Private InvokeValidateB As Boolean = False
    Private Sub DGV2_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV.CellValidated
        If InvokeValidateB = True Then Exit Sub
        Dim SELIND As Integer
        Dim J As Integer
        Dim I As Integer
        Dim VAL As String

        Try
            SELIND = BoringList.SelectedIndex
            J = e.ColumnIndex
            I = e.RowIndex
            ' Column 0 holds diameters and column 1 factors, at the same row index as the arrays.
            VAL = sender(J, I).Value.ToString()
            Select Case J
                Case 0
                    Dim DImd As Double
                    ' CDbl throws on text that is not a number, sending control to the catch
                    ' before the array is changed.
                    DImd = CDbl(VAL)
                    BorTemp(SELIND).DIAM(I) = VAL
                    ' The grid is redrawn after a diameter change.
                    Call UpdateSPTgrid(BorTemp(SELIND))

                Case 1
                    BorTemp(SELIND).FACTOR(I) = VAL

            End Select
            Dim center As Integer = I
        Catch ex As Exception
            Try
                ' On any failure the cell is reset from the stored array value, so invalid input
                ' is reverted; a row with no array slot is left as typed.
                Select Case J

                    Case 0
                        VAL = BorTemp(SELIND).DIAM(I)
                    Case 1
                        VAL = BorTemp(SELIND).FACTOR(I)
                End Select
                DGV(J, I).Value = VAL
            Catch ex1 As Exception

            End Try
        End Try

    End Sub

    Private Sub DGV2_AddRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DGV.UserAddedRow
        Dim J As Integer = e.Row.Index
        Dim SELIND As Integer = BoringList.SelectedIndex
        Dim NR As Integer = DGV.Rows.Count
        Dim i As Integer
        ' After the user starts a new row, the count includes that row and the blank placeholder
        ' below it, so NR is the new row's index, e.g. 3 points give count 5 and NR = 3.
        NR = NR - 2
        Dim inc As Double = 5
        ' New diameters step by 5, or by 10 when UnitSystem is above 1.
        If GeneralInfo.UnitSystem > 1 Then inc = 10
        Try
            ReDim Preserve BorTemp(SELIND).DIAM(NR), BorTemp(SELIND).FACTOR(NR)
            InvokeValidateB = True
            Try

                i = NR
                ' The new point continues the previous one; with NR = 0 there is no previous
                ' point, the inner catch is taken and the slot keeps zeros.
                BorTemp(SELIND).DIAM(i) = BorTemp(SELIND).DIAM(i - 1) + inc
                BorTemp(SELIND).FACTOR(i) = BorTemp(SELIND).FACTOR(i - 1)
                DGV(0, i).Value = BorTemp(SELIND).DIAM(i)
                DGV(1, i).Value = BorTemp(SELIND).FACTOR(i)
            Catch ex As Exception
            End Try

        Catch ex As Exception


        End Try
        InvokeValidateB = False
    End Sub

    Private Sub DGV2_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGV.UserDeletingRow
        Dim nrow As Integer = e.Row.Index
        Dim SELIND As Integer = BoringList.SelectedIndex
        ' Counts only real rows, excluding the placeholder, so the last real point cannot be
        ' deleted.
        If DGV.Rows.Count - If(DGV.AllowUserToAddRows, 1, 0) > 1 Then
            DGV.Rows.RemoveAt(nrow)
            Call GetBoringFromDG(BorTemp(SELIND), DGV)
        End If
        ' The grid's own delete is always cancelled: the row is already gone or must stay.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Resizes the profile's arrays to the grid's real rows and copies each value across; any
    ''' failure is swallowed and leaves the arrays partly updated.
    ''' </summary>
    Private Sub GetBoringFromDG(ByRef B As TorqueFactorProfile, ByRef DG As DataGridView)
        Try

            Dim i As Integer
            Dim nr As Integer = DG.Rows.Count - 1
            ' The placeholder row for new entries is not a point.
            If DG.Rows(nr).IsNewRow Then nr = nr - 1
            ReDim Preserve B.DIAM(nr), B.FACTOR(nr)

            For i = 0 To nr
                B.DIAM(i) = DG(0, i).Value
                B.FACTOR(i) = DG(1, i).Value

            Next

        Catch ex As Exception

        End Try

    End Sub
    Private Sub TXTName_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        ErrorProvider1.SetError(sender, "")
        Dim SELSOIL As Integer = BoringList.SelectedIndex
        Dim NName As String = sender.text
        BorTemp(SELSOIL).Name = NName
        ' The list entry is refreshed so it shows the new name.
        BoringList.Items(BoringList.SelectedIndex) = BorTemp(SELSOIL).Name
    End Sub
    Private Sub TXTName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Name.Validating
        Try
            ' An empty name is replaced by a single space, so a profile name is never empty.
            If sender.Text = "" Then sender.text = " "
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)

        End Try

    End Sub
#End Region

    Private Sub BoringList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BoringList.SelectedIndexChanged
        Dim INDX As Integer = BoringList.SelectedIndex

        ' A missing selection (-1) is treated as the first profile; an index past the working
        ' copies is ignored.
        INDX = Math.Max(BoringList.SelectedIndex, 0)
        If BorTemp Is Nothing OrElse INDX > BorTemp.GetUpperBound(0) Then Exit Sub
        Call UpdateSPT(BorTemp(INDX))

    End Sub

    Private Sub ExamineDSforLST(ByRef DS() As DesignSection, ByRef S() As Integer)
        Dim I As Integer = DS.GetUpperBound(0)
        Dim ST As Stage
        For Ind As Integer = 0 To I
            Call ExamineDSforLST(DS(Ind), S)
        Next
    End Sub
    Private Sub ExamineDSforLST(ByRef DS As DesignSection, ByRef S() As Integer)
        Dim I As Integer = DS.Stages.Count - 1
        Dim ST As Stage
        For Ind As Integer = 0 To I
            ST = DS.Stages(Ind)
            Call ExamineDSforLST(ST, S)
        Next
    End Sub
    Private Sub ExamineDSforLST(ByRef ST As Stage, ByRef S() As Integer)
        If ST.LoadTestIndex >= 0 Then
            If S Is Nothing = True Then ST.LoadTestIndex = -1 : Exit Sub
            Dim I As Integer = S.GetUpperBound(0)
            For Ind As Integer = 0 To I
                If S(Ind) = ST.LoadTestIndex Then
                    ST.LoadTestIndex = Ind : Exit Sub
                End If
            Next
            ST.LoadTestIndex = -1


        End If

    End Sub
    Private Sub ExamineDSforTPROFILE(ByRef DS() As DesignSection, ByRef S() As Integer)
        Dim I As Integer = DS.GetUpperBound(0)
        For Ind As Integer = 0 To I
            Call ExamineDSforTPROFILE(DS(Ind), S)
        Next
    End Sub
  
    ''' <summary>
    ''' A section's old profile index is looked up in MyLST and replaced by the position where it is
    ''' found. Sections with no profile (-1) are left alone, and sections whose profile was deleted
    ''' get -1.
    ''' </summary>
    Private Sub ExamineDSforTPROFILE(ByRef DS As DesignSection, ByRef S() As Integer)

        If DS.TorqueFactorProfile >= 0 Then
            If S Is Nothing = True Then DS.TorqueFactorProfile = -1 : Exit Sub
            Dim I As Integer = S.GetUpperBound(0)
            For Ind As Integer = 0 To I
                If S(Ind) = DS.TorqueFactorProfile Then
                    DS.TorqueFactorProfile = Ind : Exit Sub
                End If
            Next
            DS.TorqueFactorProfile = -1
        End If

    End Sub

    Private Sub BTN_DeleteAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DeleteAll.Click
        Dim SELIND As Integer = BoringList.SelectedIndex
        ' Clearing keeps only the first point, as every profile must have at least one.
        ReDim Preserve BorTemp(SELIND).DIAM(0)
        ReDim Preserve BorTemp(SELIND).FACTOR(0)
        DGV.Rows.Clear()
        Call UpdateSPTgrid(BorTemp(SELIND))

    End Sub

    ''' <summary>
    ''' Leaves GetValues False, so the constructor throws away the working copies.
    ''' </summary>
    Private Sub BTNcancel_Click_1(sender As System.Object, e As System.EventArgs) Handles BTNcancel.Click
        Me.Hide()
    End Sub
End Class
