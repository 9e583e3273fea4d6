' Drives the live pile preview and the section grid of the helical pile support form. The two
' Paint handlers pick a drawing routine from HsectionType: the helix case reads lengths from the
' text boxes and the selected anchor, and the non-helical and stone column cases draw from the
' section list MySPTemp.Li. Every input change routes to GraphicsUpdate. DataGridView1 holds one
' row per segment: length in column 0, section name in column 1, an Edit button in column 2 and a
' taper checkbox in column 3. updateFormToPile rebuilds MySPTemp.Li from those rows and updateLi
' turns the lengths into start and end depths, while the shared enableChanges flag stops the click
' handler from reacting while the grid is being rewritten.
Imports DevExpress.XtraPrinting.Native.WebClientUIControl

Partial Public Class FRM_HelicalPileSupport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Draws the section view. The selected type decides the routine, and the four length boxes
    ''' must parse before the helix case draws anything.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Select Case HsectionType.SelectedIndex

            Case 0 ' Helix section
                If IsNumeric(TXT_Dgrout.Text) And IsNumeric(TXT_Lfix.Text) And IsNumeric(TXT_Lfree.Text) And IsNumeric(TXT_ShaftGrout_Offset.Text) Then
                    ' The slider position is passed as a fraction of its range. For example, Value
                    ' 30 with Maximum 100 gives 0.3.
                    PileGraphics.addL(CSng(TXT_Lfree.Text), CSng(TXT_Lfix.Text), Slider2.Value / Slider2.Maximum)
                    ' rc stays 0 unless the selected anchor has an external RC section, and only
                    ' then is TXT_Lrc read.
                    Dim rc As Double = 0
                    If MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex).HasExternalRC Then
                        rc = CDbl(TXT_Lrc.Text)
                    End If

                    PileGraphics.DrawSectionPlot(MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex), PictureBox1, e.Graphics, CHK_ShaftIsGrouted.Checked, CHK_ShaftGroutLimitLength.Checked, CSng(TXT_Dgrout.Text), CSng(TXT_ShaftGrout_Offset.Text), CSng(TXT_Lexternal.Text), rc)
                Else
                    PileGraphics.DrawEmpty(PictureBox1, e.Graphics)
                End If
            Case 1
                If MySPTemp.Li.Count > 0 Then
                    PileGraphics.addLandIndex(MySPTemp.Li)
                    ' Non-helical section plots take the complement of the slider fraction (1 -
                    ' 0.3 = 0.7), while the side plot below takes 0.3 directly.
                    PileGraphics.DrawSectionPlotNH(PictureBox1, e.Graphics, 1 - Slider2.Value / Slider2.Maximum, MySPTemp)
                Else
                    PileGraphics.DrawEmpty(PictureBox1, e.Graphics)
                End If
            ' Stone columns have no section view, so nothing is drawn in this box.
            Case 2

            Case Else
                ' This also covers -1, when no type is selected.
                Exit Sub

        End Select
    End Sub

    ''' <summary>
    ''' Draws the side view, using the same inputs as the section view plus the ScaleToFit option.
    ''' </summary>
    Private Sub PictureBox2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint
        Select Case HsectionType.SelectedIndex
            Case 0 ' Helix section
                If IsNumeric(TXT_Dgrout.Text) And IsNumeric(TXT_Lfix.Text) And IsNumeric(TXT_Lfree.Text) And IsNumeric(TXT_ShaftGrout_Offset.Text) Then


                    PileGraphics.addL(CSng(TXT_Lfree.Text), CSng(TXT_Lfix.Text), Slider2.Value / Slider2.Maximum)

                    PileGraphics.DrawSidePlot(MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex), PictureBox2, e.Graphics, CHK_ShaftIsGrouted.Checked, CHK_ShaftGroutLimitLength.Checked, CSng(TXT_Dgrout.Text), CSng(TXT_ShaftGrout_Offset.Text), CSng(TXT_Lexternal.Text), ScaleToFit.Checked)
                Else
                    PileGraphics.DrawEmpty(PictureBox2, e.Graphics)
                End If
            Case 1
                If MySPTemp.Li.Count > 0 Then
                    PileGraphics.addLandIndex(MySPTemp.Li)
                    PileGraphics.DrawSidePlotNH(MySPTemp, PictureBox2, e.Graphics, MySPTemp.Li, Slider2.Value / Slider2.Maximum, ScaleToFit.Checked)
                Else
                    PileGraphics.DrawEmpty(PictureBox2, e.Graphics)
                End If
            Case 2
                If MySPTemp.Li.Count > 0 Then
                    PileGraphics.addLandIndex(MySPTemp.Li)
                    PileGraphics.DrawSidePlotStoneC(MySPTemp, PictureBox2, e.Graphics, MySPTemp.Li, Slider2.Value / Slider2.Maximum, ScaleToFit.Checked)
                Else
                    PileGraphics.DrawEmpty(PictureBox2, e.Graphics)
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Each of these change handlers only asks for a redraw through GraphicsUpdate.
    ''' </summary>
    Private Sub TXT_Lfree_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Lfree.TextChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub Slider1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Slider2.ValueChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub TXT_Lfix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Lfix.TextChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub TXT_Lexternal_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Lexternal.TextChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub TXT_Dgrout_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Dgrout.TextChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub TXT_ShaftGrout_Offset_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_ShaftGrout_Offset.TextChanged
        Call GraphicsUpdate()
    End Sub

    Private Sub CBX_Index_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Index.SelectedIndexChanged
        ' The redraw runs before the external pipe group boxes are shown or hidden below.
        Call GraphicsUpdate()
        Dim RCSectionEnable As Boolean = False
        ' The external group appears for either a casing or an RC section, and RC takes priority
        ' for its title. The RC detail group is visible only when the anchor has an external RC
        ' section.
        If MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex).HasExternalPipe Or MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex).HasExternalRC Then
            GRB_ExternalPipe.Visible = True
            If MOD_3D_Project.HelicalAnchors(CBX_Index.SelectedIndex).HasExternalRC Then
                RCSectionEnable = True
                GRB_ExternalPipe.Text = "External RC section (top)"
            Else
                GRB_ExternalPipe.Text = "External casing length"
            End If
        Else
            GRB_ExternalPipe.Visible = False
        End If
        GRB_RC_HEL.Visible = RCSectionEnable
    End Sub

    Private Sub FRM_HelicalPileSupport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A one-pixel fixed tab size hides the tab headers, so pages change only through
        ' HsectionType.
        TabControl2.ItemSize = New Size(0, 1)
        TabControl2.SizeMode = TabSizeMode.Fixed
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HsectionType.SelectedIndexChanged
        TabControl2.SelectTab(HsectionType.SelectedIndex)

        ' Maps the list position to GeneralType: position 0 (helix) gives 1, position 1 gives 0,
        ' position 2 gives 2, and any other value falls back to 1.
        Dim index As Integer = 1
        Select Case HsectionType.SelectedIndex
            Case 1
                index = 0
            Case 2
                index = 2
        End Select
        ' The grid is rebuilt only when the type really changes, so picking the same type again
        ' keeps the rows as they are.
        If Not index = MySPTemp.GeneralType Then

            MySPTemp.GeneralType = index
            Select Case index
                Case 0
                    Dim countmaxNH As Integer = MOD_3D_Project.NonHelicalSections.Count - 1
                    Call AdjustForEmptyLI()
                    For Each l As Lsection In MySPTemp.Li
                        ' Clamps stored indices into the non-helical list. With 3 sections the
                        ' maximum is 2, so an index of 5 becomes 2.
                        l.NonHelicalIndex = Math.Min(l.NonHelicalIndex, countmaxNH)
                    Next
                    Call InitiateDataGrid()

                    Call UpdateDataGridsFromPileType(MySPTemp.GeneralType, MySPTemp)
                Case 2
                    ' Stone column segments are clamped against the stone column list, and that
                    ' grid is rebuilt instead.
                    Dim countmaxNH As Integer = MOD_3D_Project.Project3D.StoneColumnSections.Count - 1
                    For Each l As Lsection In MySPTemp.Li
                        l.NonHelicalIndex = Math.Min(l.NonHelicalIndex, countmaxNH)
                    Next
                    Call InitiateDataGridSC(DGV_SC)
                    Call UpdateDataGridsFromPileType(MySPTemp.GeneralType, MySPTemp)
            End Select
        End If
        GraphicsUpdate()
    End Sub

    ''' <summary>
    ''' Rebuilds MySPTemp.Li from the grid rows and then recomputes their depths. The flag is off
    ''' during the rebuild so grid handlers ignore the writes.
    ''' </summary>
    Friend Sub updateFormToPile(ByRef D As DataGridView, ByRef COL_SEC As DataGridViewComboBoxColumn)
        enableChanges = False
        MySPTemp.Li.Clear()
        For I = 1 To D.RowCount

            ' A row becomes a segment only if it has a numeric length and a section value. The
            ' blank new-row line fails this test and is skipped.
            If IsNumeric(D.Rows(I - 1).Cells(0).Value) And Not IsNothing(D.Rows(I - 1).Cells(1).Value) Then
                Dim cLsection As New Lsection(0, 0)
                cLsection.dL = D.Rows(I - 1).Cells(0).Value
                ' The section is stored as its position in the column's items, which gives -1 for
                ' a name not in the list.
                cLsection.NonHelicalIndex = COL_SEC.Items.IndexOf(D.Rows(I - 1).Cells(1).Value)
                cLsection.IsTampered = D.Rows(I - 1).Cells(3).Value
                ' The section before a taper is read from the grid row directly above, even if
                ' that row was skipped.
                If cLsection.IsTampered And I >= 2 Then cLsection.PreviousSection = COL_SEC.Items.IndexOf(D.Rows(I - 2).Cells(1).Value)
                MySPTemp.Li.Add(cLsection)
            End If
        Next
        Call updateLi(MySPTemp.Li)
        enableChanges = True
    End Sub

    Friend Sub updatePileToForm()
        enableChanges = False

        enableChanges = True
    End Sub

    ''' <summary>
    ''' Chains the segments end to end. For example, lengths 2, 3 and 1.5 give spans 0-2, 2-5 and
    ''' 5-6.5. An empty list is left unchanged.
    ''' </summary>
    Friend Sub updateLi(ByRef L As List(Of Lsection))
        If L.Count > 0 Then
            L(0).Li = 0
            L(0).Lf = L(0).dL
            For I = 1 To L.Count - 1
                L(I).Li = L(I - 1).Lf
                L(I).Lf = L(I).Li + L(I).dL
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reloads the section names into the combo column while keeping each row's choice by position.
    ''' It then locks or unlocks each taper checkbox from the section types.
    ''' </summary>
    Friend Sub InitiateDataGrid()
        enableChanges = False

        Dim rowSectionIndex As Integer()

        ' Positions are read against the old items before the list is rebuilt. A renamed section
        ' therefore stays selected under its new name.
        rowSectionIndex = getIdonChangedNames(DataGridView1)

        For I = 1 To DataGridView1.Rows.Count
            DataGridView1.Rows(I - 1).Cells(2).Value = "Edit"

        Next
        ' Column 1 was blanked first, because a combo cell whose value is missing from its items
        ' raises a grid data error.
        DGV_Section.Items.Clear()
        For I = 1 To MOD_3D_Project.NonHelicalSections.Count
            DGV_Section.Items.Add(MOD_3D_Project.NonHelicalSections(I - 1).Name)
        Next

        For I = 1 To DataGridView1.Rows.Count
            ' Rows that had no section get the first section in the list.
            If rowSectionIndex(I) <> -1 Then
                DataGridView1(1, I - 1).Value = DGV_Section.Items(rowSectionIndex(I))
            Else
                DataGridView1(1, I - 1).Value = DGV_Section.Items(0)
            End If
        Next

        'Check CheckBoxes status

        For I = 1 To DataGridView1.Rows.Count
            ' The first row, an empty row, or a row that had no section or follows one that had
            ' none can never be tapered, so its checkbox is cleared and locked.
            If DataGridView1.Rows(I - 1).Cells(1).Value = "" Or I - 1 = 0 Or rowSectionIndex(I) = -1 Or rowSectionIndex(I - 1) = -1 Then
                DataGridView1(3, I - 1).Value = False 'Ensure false
                DataGridView1(3, I - 1).ReadOnly = True ' Ensure False
            ElseIf (MOD_3D_Project.NonHelicalSections(rowSectionIndex(I)).SectionType = 3 And MOD_3D_Project.NonHelicalSections(rowSectionIndex(I - 1)).SectionType = 3) Then
                DataGridView1(3, I - 1).ReadOnly = False 'Activate Checkbox
            ElseIf (MOD_3D_Project.NonHelicalSections(rowSectionIndex(I)).SectionType = 4 And MOD_3D_Project.NonHelicalSections(rowSectionIndex(I - 1)).SectionType = 4) Then
                DataGridView1(3, I - 1).ReadOnly = False 'Activate Checkbox
            Else
                DataGridView1(3, I - 1).Value = False 'Ensure false
                DataGridView1(3, I - 1).ReadOnly = True ' Ensure False

            End If
        Next


        enableChanges = True
    End Sub
    ''' <summary>
    ''' Returns a 1-based array of each row's section position in DGV_Section and blanks column 1 of
    ''' those rows as it reads them. Element 0 is never set and stays 0. For example, rows "A", ""
    ''' and "C" with items A, B, C give {0, 0, -1, 2}.
    ''' </summary>
    Public Function getIdonChangedNames(ByRef D As DataGridView) As Object
        ' VB bounds are inclusive, so this holds Rows.Count + 1 elements, one per row plus the
        ' unused slot 0.
        Dim index(D.Rows.Count) As Integer
        For I = 1 To D.Rows.Count
            If D.Rows(I - 1).Cells(1).Value <> "" Then
                index(I) = DGV_Section.Items.IndexOf(D.Rows(I - 1).Cells(1).Value)
                D.Rows(I - 1).Cells(1).Value = ""

            Else
                index(I) = -1
            End If
        Next
        Return index
    End Function


    ''' <summary>
    ''' Handles the Edit button, the taper checkbox and any other cell click, but only while
    ''' enableChanges is set.
    ''' </summary>
    Friend Sub DataGridView1_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

        If enableChanges Then
            Dim bt_dgv As DataGridView = CType(sender, DataGridView)

            Dim index As Integer
            ' A row with no section opens the editor on section 0.
            If DataGridView1.Rows(e.RowIndex).Cells(1).Value = "" Then
                index = 0
            Else
                index = DGV_Section.Items.IndexOf(DataGridView1.Rows(e.RowIndex).Cells(1).Value)
            End If

            If TypeOf bt_dgv.Columns(e.ColumnIndex) Is DataGridViewButtonColumn Then ' Launch Section ViewerEditor
                Dim ID As Integer = 1
                ' The editor gets ID 1 and the row's section position.
                Dim MySectionFrm As New FRM_ConcreteSectionsNew(ID, index)

                ' Names may have changed in the editor, so the combo items and row choices are
                ' reloaded before the form is disposed.
                Call InitiateDataGrid()
                MySectionFrm.Dispose()
                Call UpdateCheckboxStatus()

                Call updateFormToPile(DataGridView1, DGV_Section)
                Dim L As Integer = MySP.Li.Count
                ' Clears the taper flag on every segment after the first of MySP.Li unless it and
                ' the one before it are both type 4, or both type 3 with steel beam type 1.
                For I = 1 To L 'Remove
                    If MySP.Li(I - 1).IsTampered = True And I - 1 <> 0 Then
                        If MOD_3D_Project.NonHelicalSections(MySP.Li(I - 1).NonHelicalIndex).SectionType = 4 And MOD_3D_Project.NonHelicalSections(MySP.Li(I - 2).NonHelicalIndex).SectionType = 4 Then

                        ElseIf MOD_3D_Project.NonHelicalSections(MySP.Li(I - 1).NonHelicalIndex).SectionType = 3 And MOD_3D_Project.NonHelicalSections(MySP.Li(I - 2).NonHelicalIndex).SectionType = 3 Then

                            If MOD_3D_Project.NonHelicalSections(MySP.Li(I - 1).NonHelicalIndex).getSteelBeamType = 1 And MOD_3D_Project.NonHelicalSections(MySP.Li(I - 2).NonHelicalIndex).getSteelBeamType = 1 Then

                            Else
                                MySP.Li(I - 1).IsTampered = False
                            End If
                        Else
                            MySP.Li(I - 1).IsTampered = False

                        End If

                    End If
                Next
                Call GraphicsUpdate()
            ElseIf e.ColumnIndex = 3 Then
                Dim CB_f As DataGridViewCheckBoxCell = DataGridView1.Rows(e.RowIndex).Cells(3)

                Dim CB As DataGridViewCheckBoxCell = DataGridView1(e.ColumnIndex, e.RowIndex)


                If CB.EditedFormattedValue <> DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue Then
                    MessageBox.Show(CB.EditedFormattedValue.ToString)
                End If

                ' The taper instructions dialog opens for the first row, a row with no section, a
                ' row whose previous row has no section, or an incompatible pair.
                If DataGridView1.Rows(e.RowIndex).Cells(1).Value = "" Or e.RowIndex = 0 Then
                    Dim F As New FRM_TaperedInstructions
                    F.ShowDialog()

                ElseIf DataGridView1.Rows(e.RowIndex - 1).Cells(1).Value <> "" Then
                    Dim index1 As Integer = DGV_Section.Items.IndexOf(DataGridView1.Rows(e.RowIndex).Cells(1).Value)
                    Dim index2 As Integer = DGV_Section.Items.IndexOf(DataGridView1.Rows(e.RowIndex - 1).Cells(1).Value)
                    If MOD_3D_Project.NonHelicalSections(index1).SectionType = 3 And MOD_3D_Project.NonHelicalSections(index2).SectionType = 3 Then
                        If MOD_3D_Project.NonHelicalSections(index1).getSteelBeamType = 1 And MOD_3D_Project.NonHelicalSections(index2).getSteelBeamType = 1 Then
                            ' EditedFormattedValue holds the checkbox state the click is about to
                            ' commit, which Value does not hold yet.
                            If DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue = True Then
                                ' Relies on grid row e.RowIndex matching entry e.RowIndex of
                                ' MySPTemp.Li. The taper remembers the previous row's section
                                ' position.
                                MySPTemp.Li(e.RowIndex).IsTampered = True
                                MySPTemp.Li(e.RowIndex).PreviousSection = index2
                                GraphicsUpdate()
                            Else
                                MySPTemp.Li(e.RowIndex).IsTampered = False
                                ' Unticking resets the stored previous section to 0.
                                MySPTemp.Li(e.RowIndex).PreviousSection = 0
                            End If
                        Else
                            Dim F As New FRM_TaperedInstructions
                            F.ShowDialog()
                        End If

                    ElseIf MOD_3D_Project.NonHelicalSections(index1).SectionType = 4 And MOD_3D_Project.NonHelicalSections(index2).SectionType = 4 Then

                        ' Type 4 pairs need no steel beam check.
                        If DataGridView1.Rows(e.RowIndex).Cells(3).EditedFormattedValue = True Then
                            MySPTemp.Li(e.RowIndex).IsTampered = True
                            MySPTemp.Li(e.RowIndex).PreviousSection = index2
                            GraphicsUpdate()
                        Else
                            MySPTemp.Li(e.RowIndex).IsTampered = False
                            MySPTemp.Li(e.RowIndex).PreviousSection = 0
                        End If
                    Else
                        Dim F As New FRM_TaperedInstructions
                        F.ShowDialog()
                    End If
                Else

                    Dim F As New FRM_TaperedInstructions
                    F.ShowDialog()
                End If
                Call GraphicsUpdate()
                DataGridView1.Invalidate()
            Else
                ' Clicks in other columns only refresh the checkbox locks and the preview.
                Call UpdateCheckboxStatus()
                Call GraphicsUpdate()
            End If


        End If
    End Sub


    Private Sub DataGridView1_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles DataGridView1.EditingControlShowing
        Dim combo As ComboBox

        ' Only the section column hosts a combo box that needs this handler.
        If DataGridView1.CurrentCell.ColumnIndex = 1 Then
            combo = e.Control

            If combo IsNot Nothing Then
                ' The grid reuses its editing control, so the handler is removed before it is
                ' added to keep it from firing twice per choice.
                RemoveHandler combo.SelectionChangeCommitted, AddressOf Me.ComboBox_SelectionchangeCommitted
                AddHandler combo.SelectionChangeCommitted, AddressOf Me.ComboBox_SelectionchangeCommitted
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs as soon as a section is picked in the combo, before the cell edit ends.
    ''' </summary>
    Private Sub ComboBox_SelectionchangeCommitted(sender As Object, e As EventArgs)
        Dim cbo As ComboBox = sender
        Dim index As Integer = cbo.SelectedIndex

        ' Acts only if a segment follows the edited row. With 3 segments, editing row 1 checks row
        ' 2, while editing row 2 does nothing here.
        If MySPTemp.Li.Count - 1 > DataGridView1.CurrentCell.RowIndex Then
            ' A section that cannot start a taper clears the next segment's taper in both the
            ' model and the grid. That means a type 3 without steel beam type 1, or any type other
            ' than 3 or 4.
            If MOD_3D_Project.NonHelicalSections(cbo.SelectedIndex).SectionType = 3 Then
                If MOD_3D_Project.NonHelicalSections(cbo.SelectedIndex).getSteelBeamType <> 1 Then
                    MySPTemp.Li(DataGridView1.CurrentCell.RowIndex + 1).IsTampered = False
                    DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex + 1).Cells(3).Value = False

                End If
            ElseIf MOD_3D_Project.NonHelicalSections(cbo.SelectedIndex).SectionType = 4 Then


            Else
                MySPTemp.Li(DataGridView1.CurrentCell.RowIndex + 1).IsTampered = False
                DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex + 1).Cells(3).Value = False

            End If

        End If


        ' Only non-helical piles run AdjustForEmptyLI here.
        Select Case MySPTemp.GeneralType
            Case 0
                Call AdjustForEmptyLI()
        End Select

        ' Writes the choice into the cell right away, so the checkbox check below sees the new
        ' section.
        DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex).Cells(1).Value = cbo.SelectedItem

        UpdateCheckboxStatus()
        Call GraphicsUpdate()


    End Sub


End Class
