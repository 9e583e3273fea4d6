' Gathers the pile-support form's input handling: validation of the free length, fixed length,
' elevation, X and angle text boxes, visibility of panels by pile type, the two section grids
' (DataGridView1 for non-helical sections and DGV_SC for stone columns), and the bell, fin and
' post-tension controls. Each Validating handler either sets e.Cancel and an ErrorProvider message
' or passes, and the matching Validated handler then clears that message. Grid edits go through
' enableChanges, which InitiateDataGridSC turns off while it refills a grid. Checkbox edits are
' committed at once so the value-changed handlers run straight away, write into MySPTemp.Li and
' then call GraphicsUpdate to redraw.
Imports System.ComponentModel

Partial Public Class FRM_HelicalPileSupport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Makes sure MySPTemp.Li has at least one segment, because the grid handlers index Li by row
    ''' number. The segment starts at 0 and runs the full pile length, so for MySPTemp.Lfix = 6 and
    ''' MySP.Lfree = 4 it gets Lf = 10 and dL = 10.
    ''' </summary>
    Friend Sub AdjustForEmptyLI()
        If MySPTemp.Li.Count = 0 Then
            Dim tmpLi As New Lsection(3, 0)
            tmpLi.NonHelicalIndex = 0
            tmpLi.Li = 0.0F
            tmpLi.Lf = CSng(MySPTemp.Lfix + MySP.Lfree)
            tmpLi.dL = tmpLi.Lf
            MySPTemp.Li.Add(tmpLi)
        End If
    End Sub

    ''' <summary>
    ''' Both this handler and dataGridView1_CellValueChanged are attached to the same event. This
    ''' one copies the grid rows into the pile through the DGV_Section name list and then redraws,
    ''' but only while enableChanges is True. That keeps it from running during programmatic grid
    ''' refills.
    ''' </summary>
    Friend Sub CellValueChanged(ByVal sender As Object,
      ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
      Handles DataGridView1.CellValueChanged

        If enableChanges Then
            updateFormToPile(Me.DataGridView1, Me.DGV_Section)

            GraphicsUpdate()

        End If

    End Sub

    Private Sub ScaleToFit_CheckedChanged(sender As Object, e As EventArgs) Handles ScaleToFit.CheckedChanged
        GraphicsUpdate()
    End Sub



    ''' <summary>
    ''' A value that passed NH_TXT_Lfree_Validating clears any error message left by an earlier
    ''' failed attempt.
    ''' </summary>
    Private Sub NH_TXT_Lfree_Validated(sender As Object, e As EventArgs) _
    Handles NH_TXT_Lfree.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub NH_TXT_Lfix_Validated(sender As Object, e As EventArgs) _
       Handles NH_TXT_Lfix.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub NH_TXT_Angle_Validated(sender As Object, e As EventArgs) _
    Handles NH_TXT_Angle.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub NH_TXT_Z_Validated(sender As Object, e As EventArgs) _
 Handles NH_TXT_Z.Validated
        ErrorProvider1.SetError(sender, "")

    End Sub
    Private Sub NH_TXT_X_Validated(sender As Object, e As EventArgs) _
  Handles NH_TXT_X.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub


    ''' <summary>
    ''' A non-numeric or non-positive entry is caught below, which keeps focus in the box. A short
    ''' entry only prompts the user. In US units an entry of 3 asks whether to use 5 ft: Yes writes
    ''' 5 and No keeps 3. In SI units the threshold is 1.5 m.
    ''' </summary>
    Private Sub NH_TXT_Lfree_Validating(sender As Object,
      e As System.ComponentModel.CancelEventArgs) _
     Handles NH_TXT_Lfree.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim nval As Double = CDbl(sender.Text)
            Dim msg As String
            Dim cp As String = myProgName & ": Warning"

            If LangNumber = 1 Then
                cp = myProgName & ": Avviso"
            End If

            If DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then 'US Units[feet lbs]
                If nval < 5 Then
                    msg = "NOTE: Typical pile free lengths >= 5 ft " & vbCrLf
                    msg = msg & "Do you want to use 5 ft?"
                    If LangNumber = 1 Then
                        msg = "Normalmente la lunghezza del trefolo è >=5 ft." & vbCrLf
                        msg = msg & "Si vuole impostare 5 ft ?"
                    End If
                    Dim response As MsgBoxResult
                    response = MsgBox(msg, MsgBoxStyle.YesNo, cp)
                    If response = MsgBoxResult.Yes Then
                        sender.Text = 5
                        nval = 5
                    End If
                End If
            Else 'S.I Units[meters kN]
                If nval < 1.5 Then
                    msg = "NOTE: Typicalfree lengths >= 1.5 m " & vbCrLf
                    msg = msg & "Do you want to use 1.5 m?"
                    If LangNumber = 1 Then
                        msg = "Normalmente la lunghezza del trefolo è >= 1.5 m." & vbCrLf
                        msg = msg & "Si vuole impostare 1.5 m ?"
                    End If
                    Dim response As MsgBoxResult
                    response = MsgBox(msg, MsgBoxStyle.YesNo, cp)
                    If response = MsgBoxResult.Yes Then
                        sender.Text = 1.5
                        nval = 1.5
                    End If
                End If
            End If

            ' This is a hard floor applied after the prompt. For example, an SI entry of 0.05 that
            ' the user declines to raise is still replaced by 0.1.
            If nval < 0.1 Then
                sender.text = 0.1
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the fixed length against the minimum reported by the helical anchor chosen in
    ''' CBX_Index.
    ''' </summary>
    Private Sub NH_TXT_Lfix_Validating(sender As Object,
      e As System.ComponentModel.CancelEventArgs) _
     Handles NH_TXT_Lfix.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim myVal As Double = CDbl(sender.Text)

            Dim cp As String = myProgName & ": Warning"

            If LangNumber = 1 Then
                cp = myProgName & ": Avviso"
            End If

            ' With no selection SelectedIndex is -1, so anchor 0 is used instead of indexing with
            ' -1.
            Dim nS As Integer = Math.Max(CBX_Index.SelectedIndex, 0)
            ' The minimum is rounded to two decimals before comparing and display. For example,
            ' 2.3456 becomes 2.35, and an entry of 2 then triggers the message.
            Dim minLf As Double = Math.Round(HelicalAnchors(nS).Return_MinFixedLength(), 2)
            If myVal < minLf Then
                Dim msg As String
                msg = "For the current helical section the minimum length is >= " & minLf & " " & GeneralInfo.UnitL & vbCrLf
                If LangNumber = 1 Then
                    msg = "Normalmente la lunghezza del bulbo è >= " & minLf & " " & GeneralInfo.UnitL & vbCrLf
                End If
                MsgBox(msg, MsgBoxStyle.YesNo)
                ' The minimum is written to the box whichever button the user pressed.
                NH_TXT_Lfix.Text = minLf

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Rejects an elevation outside MyZmin..MyZmax, but only while TXT_Z is enabled. When it is
    ''' disabled, any number is accepted.
    ''' </summary>
    Private Sub NH_TXT_Z_Validating(sender As Object,
       e As System.ComponentModel.CancelEventArgs) _
      Handles NH_TXT_Z.Validating
        Try
            ValidateNumber(sender)
            Dim sval As Double = CDbl(sender.Text)
            Dim Xval As Double = CDbl(TXT_Z.Text)

            If TXT_Z.Enabled Then
                If sval < MyZmin Or sval > MyZmax Then
                    Throw New Exception("Elev. must be between " & Math.Round(MyZmin, 2) &
                    " & " & Math.Round(MyZmax, 2))
                End If
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the elevation check, using MyXmin..MyXmax and the enabled state of TXT_X.
    ''' </summary>
    Private Sub NH_TXT_X_Validating(sender As Object,
      e As System.ComponentModel.CancelEventArgs) _
     Handles NH_TXT_X.Validating
        Try
            ValidateNumber(sender)
            Dim sval As Double = CDbl(sender.Text)
            Dim Xval As Double = CDbl(TXT_Z.Text)
            If TXT_X.Enabled Then
                If sval < MyXmin Or sval > MyXmax Then
                    Throw New Exception("X must be between " & Math.Round(MyXmin, 2) &
                    " & " & Math.Round(MyXmax, 2))
                End If
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Angles outside 0..180 degrees are refused after a message box. Angles strictly between 80
    ''' and 100 ask for confirmation, and Cancel throws so that the Catch keeps focus in the box.
    ''' For example, 85 prompts, 80 does not, and 190 is rejected.
    ''' </summary>
    Private Sub NH_TXT_Angle_Validating(sender As Object,
      e As CancelEventArgs) _
     Handles NH_TXT_Angle.Validating
        Dim nDirection As Double
        Dim _Angle1 As Double = 0.0
        Dim _Angle2 As Double = 180.0
        Try
            ValidateNumber(sender)
            nDirection = CDbl(sender.Text)
            If nDirection < _Angle1 Or nDirection > _Angle2 Then
                Dim mymsg As String

                mymsg = "NOTE: Angle has to be between " & _Angle1 & " deg " & _Angle2 & " deg"
                MsgBox(mymsg, , "DEEP: INVALID ANGLE")
                Throw New Exception(mymsg)
            Else
                If nDirection < 100 And nDirection > 80 Then
                    Dim response = MsgBox("Do you want to keep this value?",
                            MsgBoxStyle.OkCancel, "DEEP: NEAR VERTICAL ANGLE")

                    If response <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
                If nDirection < -100 And nDirection > -80 Then
                    Dim response = MsgBox("Do you want to keep this value?",
                            MsgBoxStyle.OkCancel, "DEEP: NEAR VERTICAL ANGLE")

                    If response <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
                If nDirection < 280 And nDirection > 260 Then
                    Dim response = MsgBox("Do you want to keep this value?",
                            MsgBoxStyle.OkCancel, "DEEP: NEAR VERTICAL ANGLE")

                    If response <> MsgBoxResult.Ok Then
                        Throw New Exception("NEAR VERTICAL ANGLE")
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Shows panels by method index. Index 1 shows the driven-types panel, and 0 or 2 show the
    ''' caisson panel. Index 0 additionally shows concrete placement and index 5 shows the subtype
    ''' panel. For example, index 0 shows both the caisson and concrete placement panels, while
    ''' index 3 shows none of them.
    ''' </summary>
    Private Sub CBX_PileTypeMethod_SelectedIndexChanged(sender As Object,
     e As System.EventArgs) Handles CBX_PileTypeMethod.SelectedIndexChanged
        Dim DriveGroup As Boolean = False
        Dim CaissonGroup As Boolean = False
        If Me.CBX_PileTypeMethod.SelectedIndex = 1 Then
            DriveGroup = True
        End If
        If Me.CBX_PileTypeMethod.SelectedIndex = 0 Or Me.CBX_PileTypeMethod.SelectedIndex = 2 Then
            CaissonGroup = True
        End If
        PAN_DrivenTypes.Visible = DriveGroup
        PAN_CAISSON.Visible = CaissonGroup

        If Me.CBX_PileTypeMethod.SelectedIndex = 0 Then
            PAN_CONC_PLACEMENT.Visible = True
        Else
            PAN_CONC_PLACEMENT.Visible = False
        End If

        If Me.CBX_PileTypeMethod.SelectedIndex = 5 Then
            PAN_DD_SUBTYPE.Visible = True
        Else
            PAN_DD_SUBTYPE.Visible = False
        End If

    End Sub



#Region "event handlers"

    ''' <summary>
    ''' Column 3 holds the checkbox. Ending the edit on mouse-up commits the click at once, so
    ''' CellValueChanged runs before the user leaves the cell.
    ''' </summary>
    Private Sub DataGridView1_CellMouseUp(ByVal sender As Object,
    ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
        Handles DataGridView1.CellMouseUp

        If e.ColumnIndex = 3 And e.RowIndex <> -1 Then 'committing possible changes in the check box
            DataGridView1.EndEdit()
        End If
    End Sub

    ''' <summary>
    ''' Commits a dirty cell as soon as it changes, for the same reason as the mouse-up handler:
    ''' checkbox toggles reach the value-changed handlers immediately.
    ''' </summary>
    Public Sub dataGridView1_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles DataGridView1.CurrentCellDirtyStateChanged
        If (DataGridView1.IsCurrentCellDirty) Then
            DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If

    End Sub

    ''' <summary>
    ''' Handles the checkbox in column 3, which links a row to the section in the row above. The
    ''' link is accepted only when the row is not the first, both rows name a section, and both
    ''' sections share SectionType 3 or both share 4. Otherwise an error box is shown and Li is not
    ''' changed.
    ''' </summary>
    Public Sub dataGridView1_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
      Handles DataGridView1.CellValueChanged

        ' For helical types Li must not be empty before rows are indexed into it.
        If MySPTemp IsNot Nothing Then
            If MySPTemp.GeneralType >= DeepEx.eHelicalPileType1.Helical Then
                AdjustForEmptyLI()
            End If
        End If
        If enableChanges Then
            If e.ColumnIndex = 3 Then


                Dim CheckCell As DataGridViewCheckBoxCell
                CheckCell = DirectCast(DataGridView1.Rows(e.RowIndex).Cells(3), DataGridViewCheckBoxCell)

                Dim checkCell2 = DirectCast(Me.DataGridView1(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell)
                If checkCell2.EditedFormattedValue <> DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue Then
                    MessageBox.Show(checkCell2.EditedFormattedValue.ToString())
                End If


                If DataGridView1.Rows(e.RowIndex).Cells(1).Value = "" Or e.RowIndex = 0 Then

                    MessageBox.Show("Both current and previous section must be a steel Pipe type section", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)


                ElseIf (DataGridView1.Rows(e.RowIndex - 1).Cells(1).Value <> "") Then

                    ' These indices come from DGV_Section, which UpdateSectionLists fills in the
                    ' same order as NonHelicalSections, so they index NonHelicalSections directly.
                    ' For example, if row 2 names item 5 and row 1 names item 4 and both are type
                    ' 3, checking the box sets Li(2).PreviousSection = 4.
                    Dim CurrentIndex As Integer = Me.DGV_Section.Items.IndexOf(DataGridView1.Rows(e.RowIndex).Cells(1).Value)
                    Dim PrevIndex As Integer = Me.DGV_Section.Items.IndexOf(DataGridView1.Rows(e.RowIndex - 1).Cells(1).Value)

                    If (NonHelicalSections(CurrentIndex).SectionType = 3) _
                    And (NonHelicalSections(PrevIndex).SectionType = 3) Then

                        If DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue = True Then
                            MySPTemp.Li(e.RowIndex).IsTampered = True
                            MySPTemp.Li(e.RowIndex).PreviousSection = PrevIndex
                            GraphicsUpdate()
                        Else
                            ' Unchecking resets the link, using 0 as PreviousSection.
                            MySPTemp.Li(e.RowIndex).IsTampered = False
                            MySPTemp.Li(e.RowIndex).PreviousSection = 0
                            GraphicsUpdate()
                        End If
                    ElseIf (NonHelicalSections(CurrentIndex).SectionType = 4) _
                    And (NonHelicalSections(PrevIndex).SectionType = 4) Then

                        If DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue = True Then
                            MySPTemp.Li(e.RowIndex).IsTampered = True
                            MySPTemp.Li(e.RowIndex).PreviousSection = PrevIndex
                            GraphicsUpdate()

                        Else
                            MySPTemp.Li(e.RowIndex).IsTampered = False
                            MySPTemp.Li(e.RowIndex).PreviousSection = 0
                            GraphicsUpdate()
                        End If

                    Else
                        MessageBox.Show("Both current and previous section must be a steel Pipe type section", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                Else

                    MessageBox.Show("Both current and previous section must be a steel Pipe type section", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End If
                GraphicsUpdate()
                DataGridView1.Invalidate()
            End If

            ' Runs for every accepted change, not only checkbox edits, so the checkbox enabled
            ' states follow the current section names.
            UpdateCheckboxStatus()

        End If
    End Sub

    ''' <summary>
    ''' The dialog works on MySPTemp and is modal. The drawing is refreshed only after it closes and
    ''' is disposed, so it picks up any bell changes.
    ''' </summary>
    Private Sub BTN_EditBell_Click(sender As Object,
       e As EventArgs) Handles BTN_EditBell.Click
        Dim NewfrmBelledCaisson As New FRM_BelledCaisson(MySPTemp)
        NewfrmBelledCaisson.ShowDialog()
        NewfrmBelledCaisson.Dispose()

        GraphicsUpdate()
    End Sub
#End Region

#Region "Fem Analysis Codes"

    Private Sub CBX_FEMplate_SelectedIndexChanged(sender As Object,
      e As EventArgs) Handles CBX_FEMplate.SelectedIndexChanged

        ' Any runtime error during the lookup below jumps to L1, so this handler never raises an
        ' error to the user.
        On Error GoTo L1

        If CBX_FEMplate.SelectedIndex > -1 And CBX_femplate_results.SelectedIndex > -1 Then
            If DesignSections(nDesignSection).DaldaDexanalysisMode <> AnalysisMode.None _
                AndAlso DesignSections(nDesignSection).DaldaDexanalysisMode = AnalysisMode.DeepFoundation Then
                For nFooting As Integer = 0 To DesignSections(nDesignSection).Footings.Count - 1
                    For nDaldaDexSupport As Integer = 0 To DesignSections(nDesignSection).Footings(nFooting).Piles.Count - 1
                        If Me.MySP.Name = DesignSections(nDesignSection).Footings(nFooting).Piles(nDaldaDexSupport).MyPile.MyPile.Name Then
                            Exit Sub
                        End If
                    Next
                Next

            End If
        End If

L1:

    End Sub

    Private Sub CBX_femplate_results_SelectedIndexChanged(sender As Object,
     e As EventArgs) Handles CBX_femplate_results.SelectedIndexChanged
        ' Same lookup and error handling as CBX_FEMplate_SelectedIndexChanged, run when the
        ' results choice changes.
        On Error GoTo L1

        If CBX_FEMplate.SelectedIndex > -1 And CBX_femplate_results.SelectedIndex > -1 Then
            If DesignSections(nDesignSection).DaldaDexanalysisMode <> AnalysisMode.None _
                AndAlso DesignSections(nDesignSection).DaldaDexanalysisMode = AnalysisMode.DeepFoundation Then
                For nFooting As Integer = 0 To DesignSections(nDesignSection).Footings.Count - 1
                    For nDaldaDexSupport As Integer = 0 To DesignSections(nDesignSection).Footings(nFooting).Piles.Count - 1
                        If Me.MySP.Name = DesignSections(nDesignSection).Footings(nFooting).Piles(nDaldaDexSupport).MyPile.MyPile.Name Then
                            Exit Sub
                        End If
                    Next
                Next

            End If
        End If

L1:

    End Sub
#End Region

#Region "FundationDimensions"

    Private Sub Slider2_Scroll(sender As Object,
     e As EventArgs) Handles Slider2.Scroll
    End Sub


#End Region


    Private Sub CHK_IncludePostTensioning_CheckedChanged(sender As Object,
    e As EventArgs) Handles CHK_IncludePostTensioning.CheckedChanged
        ' The post-tension force box can only be typed in while post-tensioning is included.
        TXT_postTensionedF.Enabled = CHK_IncludePostTensioning.Checked
    End Sub

    Private Sub CHK_UseBell_CheckedChanged(sender As Object,
    e As EventArgs) Handles CHK_UseBell.CheckedChanged
        ' The flag is written to the working copy MySPTemp, and the picture is redrawn to show or
        ' hide the bell.
        MySPTemp.UseBelledCaisson = Me.CHK_UseBell.Checked
        GraphicsUpdate()
    End Sub



#Region "Stone Columns"

    ''' <summary>
    ''' Rebuilds the stone-column grid from MySP.Li and Project3D.StoneColumnSections. enableChanges
    ''' is off for the whole refill so the grid's change handlers ignore these writes, and it is
    ''' restored at the end.
    ''' </summary>
    Friend Sub InitiateDataGridSC(ByRef D As DataGridView)

        enableChanges = False
        Dim IdSelectioChanged As Integer() = getIdonChangedNames(D)

        For nrow As Integer = 0 To D.Rows.Count - 1

            ' Column 2 is the button column that opens the section editor, so every row gets the
            ' "Edit" caption.
            D.Rows(nrow).Cells(2).Value = "Edit"
        Next

        'add sections to the choice list:
        COL_STONEC.Items.Clear()
        ' Default sections are created when the project has none, so the choice list below is
        ' never filled from an empty collection.
        If Project3D.StoneColumnSections.Count = 0 Then
            Project3D.SetDefaultStoneColSections()
        End If
        Dim sCount As Integer = Project3D.StoneColumnSections.Count - 1
        For i As Integer = 0 To sCount
            COL_STONEC.Items.Add(Project3D.StoneColumnSections(i).Name)
        Next
        For nrow As Integer = 0 To MySP.Li.Count - 1
            'set the displayed section name on the row regardless what happens else
            Dim myIndex As Integer = MySP.Li(nrow).NonHelicalIndex
            ' An index past the end of the list is reset to 0 in both the grid and MySP.Li. For
            ' example, index 4 with three sections becomes 0. An index of -1 leaves the name cell
            ' unset.
            If myIndex > sCount Then
                myIndex = 0
                MySP.Li(nrow).NonHelicalIndex = 0
            End If
            If myIndex <> -1 Then
                D(1, nrow).Value = COL_STONEC.Items(myIndex)
            End If
        Next
        For nrow As Integer = 1 To D.Rows.Count
            If D.Rows(nrow - 1).Cells(1).Value = "" _
                    Or (nrow - 1 = 0) _
                    Or IdSelectioChanged(nrow) = -1 Then
                ' Each row's checkbox in column 3 ends up unchecked and read-only, so the user
                ' cannot link stone-column rows from this grid after a refill.
                D(3, nrow - 1).Value = False
                D(3, nrow - 1).ReadOnly = True
            Else
                D(3, nrow - 1).Value = False
                D(3, nrow - 1).ReadOnly = True
            End If
        Next

        enableChanges = True
    End Sub

    ''' <summary>
    ''' Handles clicks in the stone-column grid. A click on the button column opens the section
    ''' editor for the row's current section. A click on column 3 links or unlinks the row to the
    ''' section above. Any other click refreshes the checkbox states and redraws.
    ''' </summary>
    Friend Sub DGV_SC_CellContentClick(ByVal sender As Object,
    ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
     Handles DGV_SC.CellContentClick
        If enableChanges Then
            Dim D As DataGridView = CType(sender, DataGridView)

            Dim SelectedSectionIndex As Integer
            If DGV_SC.Rows(e.RowIndex).Cells(1).Value <> "" Then
                SelectedSectionIndex = Me.DGV_Section.Items.IndexOf(DGV_SC.Rows(e.RowIndex).Cells(1).Value)
            End If

            'check if the column is section selection
            Dim ColIsButton As DataGridViewButtonColumn = TryCast(D.Columns(e.ColumnIndex), DataGridViewButtonColumn)
            If ColIsButton IsNot Nothing Then
                ' The grid's new-row placeholder has no Li entry, so the editor is not opened for
                ' it.
                If Not DGV_SC.Rows(e.RowIndex).IsNewRow Then
                    Dim previndex As Integer = MySP.Li(e.RowIndex).NonHelicalIndex

                    Dim myFRM As New FRM_StoneColumnSections(Project3D.StoneColumnSections, previndex)
                    ' When the editor returns True the grid is rebuilt, the checkbox states are
                    ' refreshed and the rows are written back to the pile before redrawing. The
                    ' return skips the general redraw at the end.
                    If myFRM.GetVALS Then
                        InitiateDataGridSC(DGV_SC)
                        UpdateCheckboxStatusStoneC(DGV_SC)
                        updateFormToPile(DGV_SC, COL_STONEC)

                        GraphicsUpdate()
                        Return
                    End If
                End If


            ElseIf e.ColumnIndex = 3 Then
                Dim PrevCell As DataGridViewCheckBoxCell
                PrevCell = DirectCast(DGV_SC.Rows(e.RowIndex).Cells(3), DataGridViewCheckBoxCell)

                Dim checkCell2 = DirectCast(Me.DGV_SC(e.ColumnIndex, e.RowIndex), DataGridViewCheckBoxCell)
                If checkCell2.EditedFormattedValue <> DGV_SC.Rows(e.RowIndex).Cells(3).EditedFormattedValue Then
                    MessageBox.Show(checkCell2.EditedFormattedValue.ToString())
                End If


                ' The first row or a row without a section cannot be linked, so instructions are
                ' shown instead. Unlike DataGridView1, no section-type check is made here.
                If DGV_SC.Rows(e.RowIndex).Cells(1).Value = "" Or e.RowIndex = 0 Then

                    Dim myFrm As New FRM_TaperedInstructions()
                    myFrm.ShowDialog()


                ElseIf (DGV_SC.Rows(e.RowIndex - 1).Cells(1).Value <> "") Then

                    Dim CurrentIndex As Integer = Me.DGV_Section.Items.IndexOf(DGV_SC.Rows(e.RowIndex).Cells(1).Value)
                    Dim PrevIndex As Integer = Me.DGV_Section.Items.IndexOf(DGV_SC.Rows(e.RowIndex - 1).Cells(1).Value)

                    If DGV_SC.Rows(e.RowIndex).Cells(3).EditedFormattedValue = True Then
                        MySPTemp.Li(e.RowIndex).IsTampered = True
                        MySPTemp.Li(e.RowIndex).PreviousSection = PrevIndex
                        GraphicsUpdate()
                    Else
                        MySPTemp.Li(e.RowIndex).IsTampered = False
                        MySPTemp.Li(e.RowIndex).PreviousSection = 0
                    End If

                End If
                GraphicsUpdate()
                DGV_SC.Invalidate()
            Else
                UpdateCheckboxStatusStoneC(DGV_SC)
                GraphicsUpdate()
            End If

        End If
    End Sub


    Private Sub BTN_FINS_Click(sender As Object,
       e As EventArgs) Handles BTN_FINS.Click
        ' The fin dialog is given MySP.MyFins, and the form is repainted only when GetVals reports
        ' True.
        Dim myFinsForm As New FRM_FIN_ARRANGEMENTS(MySP.MyFins)
        Dim DialogOK = myFinsForm.GetVals
        If DialogOK Then
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Commits checkbox edits in DGV_SC immediately, mirroring
    ''' dataGridView1_CurrentCellDirtyStateChanged.
    ''' </summary>
    Public Sub dgv_SC_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
  Handles DGV_SC.CurrentCellDirtyStateChanged
        If (Me.DGV_SC.IsCurrentCellDirty) Then
            Me.DGV_SC.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Refills both section choice lists. Blank names in NonHelicalSections are first replaced in
    ''' place, for example index 2 becomes "Section 2", so every choice is non-empty. The grid
    ''' handlers treat an empty name cell as "no section".
    ''' </summary>
    Private Sub UpdateSectionLists()
        Me.DGV_Section.Items.Clear()
        'add sections to the choice list:
        For nsec As Integer = 0 To NonHelicalSections.Count - 1
            If NonHelicalSections(nsec).name = "" Then
                NonHelicalSections(nsec).name = "Section " & CStr(nsec)
            End If
        Next
        For nsec As Integer = 0 To NonHelicalSections.Count - 1
            Me.DGV_Section.Items.Add(NonHelicalSections(nsec).name)
        Next
        Me.COL_STONEC.Items.Clear()
        For nsec As Integer = 0 To Project3D.StoneColumnSections.Count - 1
            Me.COL_STONEC.Items.Add(Project3D.StoneColumnSections(nsec).Name)
        Next
    End Sub

End Class
