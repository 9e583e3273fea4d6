' Backs the helical anchor input form. Each text box has a Validating handler that checks the
' entry and may offer a recommended value, and a Validated handler that writes the accepted text
' into the anchor at LST_Tiebacks.SelectedIndex in the working array Htemp. The list items and
' Htemp stay index-aligned, so New and Delete change both together and then reselect an item.
' Plate data lives in each anchor's MyPlates, and DGV_Plates edits one plate per row. OK and
' Cancel only set GetValues and hide the form; GetTiebackValues copies Htemp out to
' Project3D.HelicalAnchors.
Imports System.Math
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing

Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the helix spacing against a recommended range of 2.5 to 10 in unit system 1. Entering
    ''' 12 there asks whether to use 10 instead, and answering No keeps 12. Both checks test the
    ''' typed value L1, so while the minimum stays below the maximum, at most one prompt appears.
    ''' </summary>
    Private Sub TXT_s_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_S.Validating
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            Dim d As Double
            Dim di As Double
            Dim L1 As Double
            di = 10
            d = 2.5
            ' Any higher unit system starts from 0.8 and 4 and scales both limits by
            ' UnitConvert(1).L divided by UnitConvert(UnitSystem - 1).L.
            If GeneralInfo.UnitSystem > 1 Then
                d = 0.8
                di = 4
                d = d * (UnitConvert(1).L / UnitConvert(GeneralInfo.UnitSystem - 1).L)
                di = di * (UnitConvert(1).L / UnitConvert(GeneralInfo.UnitSystem - 1).L)
            End If
            ValidatePositiveNumber(sender)
            L1 = Val(sender.text)
            If di < L1 Then
                If vbYes = MsgBox("Max recommended helix spacing is " & di & " " & GeneralInfo.UnitL & vbCrLf & "Would you like to use this value?", vbYesNo, "Recommendation: Possible unreasonable value") Then sender.text = di
            End If
            If d > L1 Then
                If vbYes = MsgBox("Min recommended helix spacing is " & d & " " & GeneralInfo.UnitL & vbCrLf & "Would you like to use this value?", vbYesNo, "Recommendation: Possible unreasonable value") Then sender.text = d
            End If
        Catch ex As Exception
            ' Any exception from the number check or from parsing cancels the focus change and
            ' shows its message beside the box through ErrorProvider1.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Clears the error icon left by a failed earlier attempt, then stores the text as the
    ''' effective area of plate nPlate of the selected anchor. The String is converted implicitly to
    ''' the property's type.
    ''' </summary>
    Private Sub TXT_Ahelix_Validated(sender As Object, e As System.EventArgs) Handles TXT_Aeffect.Validated
        ErrorProvider1.SetError(sender, "")
        Dim t1 As String = sender.text
        Dim i As Integer = LST_Tiebacks.SelectedIndex
        Htemp(i).MyPlates(nPlate).AhelixEffective = sender.Text
    End Sub

    Private Sub TXT_Ahelix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Aeffect.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after TXT_EndOffset_Validating let the entry pass, so it stores whatever text the
    ''' box holds then, including a recommended value the user accepted.
    ''' </summary>
    Private Sub TXT_EndOffset_Validated(sender As Object, e As System.EventArgs) Handles TXT_InitialOffset.Validated
        ErrorProvider1.SetError(sender, "")
        Dim t1 As String = sender.text
        Dim i As Integer = LST_Tiebacks.SelectedIndex
        Dim t As Double = Htemp(i).InitialOffset
        Htemp(i).InitialOffset = sender.Text
    End Sub

    ''' <summary>
    ''' Uses the same pattern as the spacing check, with a range of 0.5 to 2 in unit system 1, or
    ''' 0.12 to 0.6 scaled by the UnitConvert ratio otherwise. For example, 0.3 in system 1 prompts
    ''' for 0.5.
    ''' </summary>
    Private Sub TXT_EndOffset_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_InitialOffset.Validating
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            Dim d As Double
            Dim di As Double
            Dim L1 As Double
            di = 2
            d = 0.5
            If GeneralInfo.UnitSystem > 1 Then
                d = 0.12
                di = 0.6
                d = d * (UnitConvert(1).L / UnitConvert(GeneralInfo.UnitSystem - 1).L)
                di = di * (UnitConvert(1).L / UnitConvert(GeneralInfo.UnitSystem - 1).L)
            End If
            ValidatePositiveNumber(sender)
            L1 = Val(sender.text)

            If di < L1 Then
                ' The replacement is made inside Validating, so the Validated handler that follows
                ' stores the recommended value, not the typed one.
                If vbYes = MsgBox("Max recommended end offset  is " & di & " " & GeneralInfo.UnitL & vbCrLf & "Would you like to use this value?", vbYesNo, "Recommendation: Possible unreasonable value") Then sender.text = di
            End If

            If d > L1 Then
                If vbYes = MsgBox("Min recommended end offset is " & d & " " & GeneralInfo.UnitL & vbCrLf & "Would you like to use this value?", vbYesNo, "Recommendation: Possible unreasonable value") Then sender.text = d
            End If


        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_nHelix_Validated(sender As Object, e As System.EventArgs) Handles TXT_Nhelix.Validated
        ErrorProvider1.SetError(sender, "")
        Dim t1 As String = sender.text
        Dim i As Integer = LST_Tiebacks.SelectedIndex
        Dim t As Double = Htemp(i).Nhelix
        ' Stores the count typed by the user. GetTiebackValues overwrites it from MyPlates when
        ' separate plates are used.
        Htemp(i).Nhelix = sender.Text
    End Sub

    ''' <summary>
    ''' Above 6 plates the user is only asked, but a count below 1 is always replaced by 1 without a
    ''' choice.
    ''' </summary>
    Private Sub TXT_nHelix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Nhelix.Validating
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            Dim d As Double = 6
            Dim di As Double = 1
            ValidatePositiveNumber(sender)
            ' CInt rounds halves to even, so 2.5 becomes 2. An entry such as 0.4 that gets past
            ' ValidatePositiveNumber rounds to 0 and is then set to 1. The Round on the already
            ' whole number leaves it unchanged.
            Dim i2 As Integer = CInt(sender.text)
            i2 = Convert.ToInt32(Round(CDec(i2), 0))
            If d < i2 Then
                If vbYes = MsgBox("It is strongly recommended not to use more than " & d & " helix plates." & vbCrLf & "Would you like to use this value?", vbYesNo, "Recommendation: Possible unreasonable value") Then sender.text = d
            End If

            If di > i2 Then
                MsgBox("You must use atleast one helix plate", MsgBoxStyle.OkOnly, "Warning unreasonable value")
                sender.text = di
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_TorqueRating_Validated(sender As Object, e As System.EventArgs) Handles TXT_TorqueRating.Validated
        ErrorProvider1.SetError(sender, "")
        Dim t1 As String = sender.text
        Dim i As Integer = LST_Tiebacks.SelectedIndex
        Dim t As Double = Htemp(i).TorqueRating
        ' Stores the torque rating for the selected anchor. Validating applies only the
        ' positive-number check, because no recommended range exists for this value.
        Htemp(i).TorqueRating = sender.Text
    End Sub

    Private Sub TXT_TorqueRating_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_TorqueRating.Validating
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_kT_Validated(sender As Object, e As System.EventArgs) Handles TXT_Kt.Validated
        ErrorProvider1.SetError(sender, "")
        Dim t1 As String = sender.text
        Dim i As Integer = LST_Tiebacks.SelectedIndex
        Dim t As Double = Htemp(i).kT
        ' Stores kT for the selected anchor. As with torque rating, only positivity is checked
        ' beforehand.
        Htemp(i).kT = sender.Text
    End Sub

    Private Sub TXT_kT_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Kt.Validating
        Try
            Dim i As Integer = LST_Tiebacks.SelectedIndex
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends an anchor that starts as a duplicate of the current last one. Any exception is
    ''' swallowed, so a failure leaves the list unchanged.
    ''' </summary>
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        Try
            Dim i As Integer = Htemp.GetUpperBound(0)
            i = i + 1
            ReDim Preserve Htemp(i)
            Htemp(i) = New Helical_Anchor
            Dim Ht As Helical_Anchor = New Helical_Anchor
            ' Ht only provides an instance for calling Copy, which is given the previous last
            ' anchor first and the new one second.
            Ht.Copy(Htemp(i - 1), Htemp(i))
            ' Names are 1-based: with three anchors (upper bound 2), the new one gets index 3 and
            ' the name Helical 4.
            Htemp(i).Name = "Helical " & i + 1
            LST_Tiebacks.Items.Add(Htemp(i).Name)
            ' Selecting the new item keeps the list selection on the same index as the new Htemp
            ' slot.
            LST_Tiebacks.SelectedIndex = i
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RBTN_Delete_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        Try
            Dim ix As Integer = LST_Tiebacks.SelectedIndex
            Dim iU As Integer = Htemp.GetUpperBound(0)
            ' Nothing happens when only one anchor is left (upper bound 0), so Htemp never becomes
            ' empty.
            If iU > 0 Then
                Dim t = MsgBox("This action will erase this section." & vbCrLf & "Would you like to proceed?", vbYesNo, "WARNING: DELETE SECTION?")
                If t = vbYes Then
                    If ix = iU Then

                        iU = iU - 1
                        ' Htemp is trimmed before the list item is removed and reselected, so code
                        ' reacting to the selection sees the array at its new size.
                        ReDim Preserve Htemp(iU)

                        LST_Tiebacks.Items.RemoveAt(ix)
                        LST_Tiebacks.SelectedIndex = iU
                    Else

                        ' Moves later anchors down one slot before trimming. With four anchors and
                        ' index 1 deleted, slots 1 and 2 take anchors 2 and 3, the array shrinks
                        ' to 0..2, and selection moves to the new last item, index 2.
                        For c As Integer = ix To iU - 1
                            Htemp(c) = Htemp(c + 1)
                        Next


                        iU = iU - 1
                        ReDim Preserve Htemp(iU)
                        LST_Tiebacks.Items.RemoveAt(ix)
                        LST_Tiebacks.SelectedIndex = iU
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' When results exist, the user must confirm, and the text is Italian when LangNumber is 1. A
    ''' result of 1 means the OK button. Confirming sets GetValues and clears IsCalculated on the
    ''' current section and on its current stage. Cancelling leaves GetValues as it was, and the
    ''' form hides in every case.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        If IsCalculated Then
            Dim t As Integer
            If ModMain.LangNumber = 1 Then
                t = MsgBox("Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf & "Si desidera procedere?", vbOKCancel, MyProgName & ": Avviso")
            Else
                t = MsgBox("This action will reset project results." & vbCrLf & "Do you want to proceed?", vbOKCancel, MyProgName & ": WARNING")
            End If

            If t = 1 Then
                GetValues = True
                DesignSections(nSectionCur).IsCalculated = False
                DesignSections(nSectionCur).Stages(DesignSections(nSectionCur).StageCur).IsCalculated = False
            End If
        Else
            GetValues = True
        End If
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        GetValues = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Resizes Project3D.HelicalAnchors to the size of Htemp, fills it from the working anchors,
    ''' and then repairs the pile references in every design section.
    ''' </summary>
    Private Sub GetTiebackValues()
        Dim iup As Integer = Htemp.GetUpperBound(0)
        ReDim Preserve Project3D.HelicalAnchors(iup)
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        For i = 0 To iup
            Project3D.HelicalAnchors(i) = New Helical_Anchor
            ' With separate plates, the count comes from MyPlates rather than from the typed
            ' Nhelix; an upper bound of 2 gives 3.
            If Htemp(i).UseDifferentPlates Then Htemp(i).Nhelix = Htemp(i).MyPlates.GetUpperBound(0) + 1
            Htemp(i).Copy(Htemp(i), HelicalAnchors(i))

        Next

        Try
            For j = 0 To DesignSections().GetUpperBound(0)
                ' A failure inside one section is swallowed here, so the remaining sections are
                ' still processed.
                Try
                    For c = 0 To DesignSections(j).PileSupports.Count - 1
                        ' Helikal piles hold an index into the anchor array. Clamping it to iup
                        ' keeps it inside the array after deletions; for example, index 3 becomes
                        ' 1 when two anchors remain.
                        If DesignSections(j).PileSupports(c).MyPile.Type = pile_Type.Helikal Then DesignSections(j).PileSupports(c).MyPile.Index = Min(DesignSections(j).PileSupports(c).MyPile.Index, iup)
                        DesignSections(j).UpdateAllPlatePositions(True)
                    Next
                Catch ex As Exception

                End Try

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The plate table replaces both the single-plate panel and the plate-count panel while the
    ''' option is checked.
    ''' </summary>
    Private Sub CHK_UseDifferentPlates_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseDifferentPlates.CheckedChanged
        Panel_PlateTable.Visible = CHK_UseDifferentPlates.Checked
        If CHK_UseDifferentPlates.Checked Then
            Panel_Plate_Single.Visible = False
            PAN_Nplates.Visible = False
        Else
            Panel_Plate_Single.Visible = True
            PAN_Nplates.Visible = True
        End If
    End Sub


    ''' <summary>
    ''' Resizes MyPlates of the selected anchor to the count in TXT_Nhelix, converted to an upper
    ''' bound by subtracting 1.
    ''' </summary>
    Private Sub CHK_UseDifferentPlates_Clicked(sender As Object, e As EventArgs) Handles CHK_UseDifferentPlates.Click
        Dim nPlatesNew As Integer = CInt(TXT_Nhelix.Text)
        Dim ix As Integer = LST_Tiebacks.SelectedIndex

        Try
            nPlatesNew = nPlatesNew - 1
            Htemp(ix).UseDifferentPlates = CHK_UseDifferentPlates.Checked
            If CHK_UseDifferentPlates.Checked Then
                Dim i As Integer
                Dim i2 As Integer = Htemp(ix).MyPlates.GetUpperBound(0)
                If nPlatesNew > Htemp(ix).MyPlates.GetUpperBound(0) Then

                    ReDim Preserve Htemp(ix).MyPlates(nPlatesNew)
                    ' New slots are filled from the last existing plate. With Nhelix 3 and one
                    ' plate, slots 1 and 2 take plate 0.
                    For i = i2 + 1 To nPlatesNew
                        Htemp(ix).MyPlates(i) = New Helical_Plate
                        Htemp(ix).MyPlates(i) = Htemp(ix).MyPlates(i2)
                    Next

                ElseIf nPlatesNew < i2 Then
                    ReDim Preserve Htemp(ix).MyPlates(nPlatesNew)
                End If

            Else
                ' Turning the option off keeps only the first plate.
                ReDim Preserve Htemp(ix).MyPlates(0)

            End If
        Catch ex As Exception

        End Try
        ' This runs after the Try, so the form is refreshed from the anchor whether or not
        ' resizing succeeded.
        UpdateHelicalForm(Htemp(ix), 0)
    End Sub


    ''' <summary>
    ''' Skips the check while DGV_PlatesIsUpdating is set or the cell is not in edit mode, so only
    ''' typed input in the seven plate columns is checked. The check reads the editing control,
    ''' because the cell Value has not been committed yet.
    ''' </summary>
    Private Sub DGV_MultiR_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles DGV_Plates.CellValidating
        If DGV_PlatesIsUpdating OrElse Not DGV_Plates.IsCurrentCellInEditMode Then Exit Sub
        If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim col As DataGridViewColumn = DGV_Plates.Columns(e.ColumnIndex)
        If Not (col Is COL_Dh OrElse col Is COL_B OrElse col Is COL_Bext OrElse col Is COL_S OrElse col Is COL_TH OrElse col Is COL_AEFF OrElse col Is COL_Qs) Then Exit Sub
        Try
            ValidatePositiveNumber(DGV_Plates.EditingControl)
            DGV_Plates.Item(e.ColumnIndex, e.RowIndex).ErrorText = ""
        Catch ex As Exception
            ' Cancelling keeps the cell in edit until the input passes, so the grid and the
            ' stored plate data stay in step.
            e.Cancel = True
            DGV_Plates.Item(e.ColumnIndex, e.RowIndex).ErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Writes the committed value into the plate at the same row of the selected anchor, so grid
    ''' row n maps to MyPlates(n). With no selection (-1), anchor 0 is used.
    ''' </summary>
    Private Sub DGV_MultiR_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Plates.CellValidated
        If DGV_PlatesIsUpdating Then Exit Sub
        Dim iT As Integer = LST_Tiebacks.SelectedIndex
        iT = Math.Max(iT, 0)
        Dim iRow As Integer = e.RowIndex
        Dim iCol As Integer = e.ColumnIndex
        Dim s As String
        If iCol < 0 Or iRow < 0 Then Exit Sub
        Try
            s = DGV_Plates.Item(iCol, iRow).Value
        Catch ex As Exception

        End Try
        ' Column positions are found by IndexOf. A column missing from the grid gives -1, which
        ' cannot match because iCol is already known to be non-negative.
        Dim iC0 As Integer = DGV_Plates.Columns.IndexOf(COL_Dh)
        Dim iC1 As Integer = DGV_Plates.Columns.IndexOf(COL_B)
        Dim iC2 As Integer = DGV_Plates.Columns.IndexOf(COL_Bext)
        Dim iC3 As Integer = DGV_Plates.Columns.IndexOf(COL_S)
        Dim iC4 As Integer = DGV_Plates.Columns.IndexOf(COL_TH)
        Dim iC5 As Integer = DGV_Plates.Columns.IndexOf(COL_AEFF)
        Dim iC6 As Integer = DGV_Plates.Columns.IndexOf(COL_Qs)
        Try
            Select Case iCol
                Case iC0
                    ' The check runs before the assignment. If ValidatePositiveNumber throws, the
                    ' plate keeps its old value, and the exception is swallowed below.
                    ValidatePositiveNumber(s)
                    Dim dp As Double = Htemp(iT).MyPlates(iRow).Dh
                    Htemp(iT).MyPlates(iRow).Dh = s
                    ' A change to diameter, B or Bext offers to recompute the effective area.
                    ' Comparing with the old value avoids a prompt when the cell was left
                    ' unchanged. An accepted result is also written into the COL_AEFF cell.
                    If CDbl(s) <> dp Then
                        If vbYes = MsgBox("Would you like to recalculate the plate area?", MsgBoxStyle.YesNo, MyProgName & ": Warning") Then
                            RecalculatePlateEffectiveArea(Htemp(iT), Htemp(iT).MyPlates(iRow))
                            DGV_Plates.Item(iC5, iRow).Value = Htemp(iT).MyPlates(iRow).AhelixEffective
                        End If
                    End If

                Case iC1
                    Dim Vold As Double = Htemp(iT).MyPlates(iRow).B
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).B = s
                    If CDbl(s) <> Vold Then
                        If vbYes = MsgBox("Would you like to recalculate the plate area?", MsgBoxStyle.YesNo, MyProgName & ": Warning") Then
                            RecalculatePlateEffectiveArea(Htemp(iT), Htemp(iT).MyPlates(iRow))
                            DGV_Plates.Item(iC5, iRow).Value = Htemp(iT).MyPlates(iRow).AhelixEffective
                        End If
                    End If
                Case iC2
                    Dim Vold As Double = Htemp(iT).MyPlates(iRow).Bext
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).Bext = s
                    If CDbl(s) <> Vold Then
                        If vbYes = MsgBox("Would you like to recalculate the plate area?", MsgBoxStyle.YesNo, MyProgName & ": Warning") Then
                            RecalculatePlateEffectiveArea(Htemp(iT), Htemp(iT).MyPlates(iRow))
                            DGV_Plates.Item(iC5, iRow).Value = Htemp(iT).MyPlates(iRow).AhelixEffective
                        End If
                    End If
                Case iC3
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).S = s
                Case iC4
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).Th = s
                Case iC5
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).AhelixEffective = s
                Case iC6
                    ValidatePositiveNumber(s)
                    Htemp(iT).MyPlates(iRow).Qs = s

            End Select
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handling DataError at all stops the grid's default error dialog. With the empty body, such
    ''' errors produce no message.
    ''' </summary>
    Private Sub DGR_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGV_Plates.DataError
    End Sub

    ''' <summary>
    ''' Takes the anchor's full shaft area and Dp together with the project's general info, and
    ''' stores the area returned by the plate's RecalculateArea as its effective area.
    ''' </summary>
    Private Sub RecalculatePlateEffectiveArea(ByRef H As Helical_Anchor, ByRef p As Helical_Plate)
        Dim Ashaft As Double = H.ReturnFullShaftArea()
        p.AhelixEffective = p.RecalculateArea(H.Dp, Project3D.GeneralInfo, Ashaft)
    End Sub
End Class
