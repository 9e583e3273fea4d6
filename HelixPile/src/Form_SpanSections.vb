''' <summary>
''' Lets the user edit the project's deck cross-sections on a working copy, so nothing reaches the
''' shared DeckSections list until OK assigns the copy back. Choosing a name in ListBox1 loads that
''' section into the form, and its type picks the hidden tab through CMB_ectiontype. Each geometry
''' box, when validated, is checked and then written back into the copy, after which the section's
''' properties are recalculated and it is redrawn. The list box positions always match the indices
''' of DeckSectionsTemp.sections, and every handler uses ListBox1.SelectedIndex to find the section
''' being edited.
''' </summary>
Public Class Form_SpanSections
    ''' <summary>
    ''' Working copy that every handler edits; Cancel simply drops it.
    ''' </summary>
    Dim DeckSectionsTemp As New SpanSectionlist
    ''' <summary>
    ''' One entry per list position. The constructor stores each section's index in the original
    ''' list there, and AddSection appends -1 for a section that had no original.
    ''' </summary>
    Dim SectionLineUp As New List(Of Integer)

    Public Sub New()
        InitializeComponent()

        UpdateMaterialList(CBX_ConcMat, Project3D.Concrete)

        ' A one-pixel item height with fixed sizing hides the tab headers, so the tab can only be
        ' changed by the section-type combo.
        TabControl1.ItemSize = New Size(0, 1)
        TabControl1.SizeMode = TabSizeMode.Fixed

        DeckSectionsTemp = DeckSections.copyMe()

        ' The names come from the original list, but the copy holds the same sections in the same
        ' order, so list positions line up with DeckSectionsTemp indices.
        For lp As Integer = 0 To DeckSections.sections.Count - 1
            ListBox1.Items.Add(DeckSections.sections(lp).name)
            SectionLineUp.Add(lp)
        Next

        ' Setting the index raises SelectedIndexChanged, which loads the first section into the
        ' form.
        ListBox1.SelectedIndex = 0
    End Sub

#Region "Console test"
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

        ' The guard is needed because ListBox1.Items.Clear in updateListBox resets the selection
        ' to -1 and raises this event.
        If ListBox1.SelectedIndex > -1 Then
            TXT_sectionName.Text = DeckSectionsTemp.sections(ListBox1.SelectedIndex).name

            ' Only "boxSection" has an editor here. Any other type selects index 1, and that
            ' changes the tab through CMB_ectiontype_SelectedIndexChanged without loading any
            ' fields.
            If DeckSectionsTemp.sections(ListBox1.SelectedIndex).type = "boxSection" Then
                CMB_ectiontype.SelectedIndex = 0

                With DeckSectionsTemp.sections(ListBox1.SelectedIndex)
                    .Draw2DSection(PictureBox1, PictureBox1.CreateGraphics)
                End With

                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))

            Else
                CMB_ectiontype.SelectedIndex = 1
            End If

        End If

    End Sub

    Private Sub CMB_ectiontype_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CMB_ectiontype.SelectedIndexChanged
        ' Combo index and tab index are the same, so index 0 shows the box-section page.
        Me.TabControl1.SelectTab(CMB_ectiontype.SelectedIndex)
    End Sub

    Private Sub TXT_sectionName_Validated(sender As Object, e As System.EventArgs) Handles TXT_sectionName.Validated

        Dim OKname As Boolean = True

        'check that the name does not exists
        For lp As Integer = 0 To DeckSectionsTemp.sections.Count - 1 Step 1
            ' The section being renamed is skipped, so leaving a name unchanged does not count as
            ' a clash.
            If TXT_sectionName.Text = DeckSectionsTemp.sections(lp).name And Not (lp = ListBox1.SelectedIndex) Then
                OKname = False
            End If
        Next

        'new name
        If Not OKname Then
            MsgBox("Name exists on another section!", MsgBoxStyle.Critical)
            ' On a clash, the stored name is put back into the text box, so the list item below is
            ' refreshed with the old name.
            TXT_sectionName.Text = DeckSectionsTemp.sections(ListBox1.SelectedIndex).name
        Else
            DeckSectionsTemp.sections(ListBox1.SelectedIndex).name = TXT_sectionName.Text
        End If


        ListBox1.Items.Item(ListBox1.SelectedIndex) = TXT_sectionName.Text
    End Sub

#End Region

#Region "BUTTONS"
    Private Sub cancel_Click(sender As System.Object, e As System.EventArgs) Handles cancel.Click
        Close()
    End Sub

    Private Sub ok_Click(sender As System.Object, e As System.EventArgs) Handles ok.Click
        DeckSections = DeckSectionsTemp
        Close()
    End Sub

#End Region

#Region "BOX SECTION"
    ''' <summary>
    ''' Section is late-bound (Object), so member names are only resolved at run time, and each
    ''' value is turned into text for its box.
    ''' </summary>
    Sub LoadBoxSectionToForm(ByRef section As Object)
        'object box:

        Box_H.Text = section.H
        Me.Box_wo.Text = section.wo
        Me.Box_w1.Text = section.w1
        Me.Box_wb.Text = section.wb

        Me.Box_tfu.Text = section.tfu
        Me.Box_tfb.Text = section.tfb
        Me.Box_tw.Text = section.tw

        Me.Box_Ncells.Text = section.cellsnum
        Me.Box_ti.Text = section.tiw

        ' A material id outside the combo's range falls back to material 0. For example, matid 3
        ' with two materials listed shows index 0 and Concrete(0).Fc.
        If (section.matid < CBX_ConcMat.Items.Count) Then
            ' Changing the selection here can raise SelectedValueChanged, which writes every box
            ' back into the section. The text boxes are therefore filled first, so that write-back
            ' reads this section's values and not the previous one's.
            Me.CBX_ConcMat.SelectedIndex = section.matid
            CBX_Fc.Text = Concrete(section.matId).Fc
        Else
            CBX_ConcMat.SelectedIndex = 0
            CBX_Fc.Text = Concrete(0).Fc
        End If
    End Sub

    ''' <summary>
    ''' Copies every box on the page into the section, not just the one that changed. The late
    ''' binding converts each text to the member's type on assignment.
    ''' </summary>
    Sub LoadBoxSectionToTemp(ByRef section As Object)


        section.H = Box_H.Text
        section.wo = Me.Box_wo.Text
        section.w1 = Me.Box_w1.Text
        section.wb = Me.Box_wb.Text

        section.tfu = Me.Box_tfu.Text
        section.tfb = Me.Box_tfb.Text
        section.tw = Me.Box_tw.Text

        section.cellsnum = Me.Box_Ncells.Text
        section.tiw = Me.Box_ti.Text

        section.matId = CBX_ConcMat.SelectedIndex

        ' Refreshes the displayed strength so it matches the material just chosen.
        CBX_Fc.Text = Concrete(section.matId).Fc

        section.matType = 0

    End Sub

    ''' <summary>
    ''' Runs whenever the material selection changes, including the changes made by
    ''' LoadBoxSectionToForm, and recalculates the section with the new material id.
    ''' </summary>
    Private Sub Box_cbx_TextChanged(sender As System.Object, e As System.EventArgs) Handles CBX_ConcMat.SelectedValueChanged

        LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()

    End Sub


    Private Sub Box_Ncells_TextChanged(sender As System.Object, e As System.EventArgs) Handles Box_Ncells.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_Ncells.Text) Then
            ' The cell count is the only field that accepts zero (>= 0). All the other dimensions
            ' below need a value strictly greater than 0, so "0" passes here but is rejected for
            ' H.
            If (CType(Me.Box_Ncells.Text, Double) >= 0) Then
                ' Earlier valid edits are already stored, so writing every box back only changes
                ' the field that was just validated.
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                ' On rejection the section keeps its old value, and the boxes are loaded from it
                ' again, so the rejected text is not left for LoadBoxSectionToTemp to convert.
                MsgBox("Non positive value of Ncells!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of Ncells!", MsgBoxStyle.Critical)
            ' Reloading the form from the stored section replaces the non-numeric text with the
            ' last accepted value.
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_ti_TextChanged(sender As System.Object, e As System.EventArgs) Handles Box_ti.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_ti.Text) Then
            ' The same pattern repeats for each dimension: check the text is numeric, then
            ' positive, then store it, recalculate and redraw. On rejection the boxes are reloaded
            ' from the section.
            If (CType(Me.Box_ti.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of ti!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of ti!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_w1_Validated(sender As Object, e As System.EventArgs) Handles Box_w1.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_w1.Text) Then
            If (CType(Me.Box_w1.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of w1!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of w1!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_wo_Validated(sender As Object, e As System.EventArgs) Handles Box_wo.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_wo.Text) Then
            If (CType(Me.Box_wo.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of wo!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of wo!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_wb_Validated(sender As Object, e As System.EventArgs) Handles Box_wb.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_wb.Text) Then
            If (CType(Me.Box_wb.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of wb!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of wb!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_H_Validated(sender As Object, e As System.EventArgs) Handles Box_H.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_H.Text) Then
            If (CType(Me.Box_H.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of H!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of H!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_tfb_Validated(sender As Object, e As System.EventArgs) Handles Box_tfb.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_tfb.Text) Then
            If (CType(Me.Box_tfb.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of tfb!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of tfb!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_tw_Validated(sender As Object, e As System.EventArgs) Handles Box_tw.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_tw.Text) Then
            If (CType(Me.Box_tw.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of tw!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of tw!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub

    Private Sub Box_tfu_Validated(sender As Object, e As System.EventArgs) Handles Box_tfu.Validated

        'Compare the value of the textbox to 0.
        If IsNumeric(Me.Box_tfu.Text) Then
            If (CType(Me.Box_tfu.Text, Double) > 0) Then
                LoadBoxSectionToTemp(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
                'RecalculateProperties
                DeckSectionsTemp.sections(ListBox1.SelectedIndex).reloadproperties()
                GraphicsUpdate()
            Else
                MsgBox("Non positive value of tfu!", MsgBoxStyle.Critical)
                LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
            End If
        Else
            MsgBox("Non numerical value of tfu!", MsgBoxStyle.Critical)
            LoadBoxSectionToForm(DeckSectionsTemp.sections(ListBox1.SelectedIndex))
        End If

    End Sub


#End Region

    ''' <summary>
    ''' Drawing with e.Graphics on Paint keeps the picture after the control is covered or resized.
    ''' The drawings made through CreateGraphics in GraphicsUpdate are not redrawn on their own.
    ''' </summary>
    Private Sub PictureBox1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If ListBox1.SelectedIndex <> -1 Then
            With DeckSectionsTemp.sections(ListBox1.SelectedIndex)
                .Draw2DSection(PictureBox1, e.Graphics)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Draws straight away after an edit rather than waiting for a repaint, using whatever section
    ''' is selected.
    ''' </summary>
    Public Sub GraphicsUpdate()
        If Me.ListBox1.SelectedIndex <> -1 Then
            With DeckSectionsTemp.sections(ListBox1.SelectedIndex)
                .Draw2DSection(PictureBox1, PictureBox1.CreateGraphics)
            End With
        End If
    End Sub

    'update the combobox list
    Friend Sub UpdateMaterialList(ByRef L As Object, ByRef M() As StructuralMaterial)

        ' Clearing and filling are wrapped separately, so an error from either one is swallowed
        ' and leaves the combo empty or partly filled.
        Try
            L.Items.Clear()
        Catch er As Exception
        End Try

        Try

            ' If M is Nothing, GetUpperBound throws, the Catch swallows it, and the list stays
            ' empty.
            For lp As Integer = 0 To M.GetUpperBound(0)
                L.Items.add(M(lp).Name)
            Next

        Catch ex As Exception

        End Try

    End Sub


    Private Sub AddSection_Click(sender As System.Object, e As System.EventArgs) Handles AddSection.Click
        ' The default name uses the count before the new section is added. With three sections,
        ' the new one is "DeckSection 3".
        DeckSectionsTemp.sections.Add(New boxgirderSection("DeckSection " & DeckSectionsTemp.sections.Count))
        ' Rebuilds the list and selects the new last entry, which loads it into the form.
        Me.updateListBox(DeckSectionsTemp.sections.Count - 1)
        SectionLineUp.Add(-1)
    End Sub

    Private Sub DeleteSection_Click(sender As System.Object, e As System.EventArgs) Handles DeleteSection.Click
        ' At least one section is kept, because the handlers index the sections through the
        ' current selection.
        If DeckSectionsTemp.sections.Count = 1 Then
            MsgBox("Section list cannot be empty!", MsgBoxStyle.Critical)
            Exit Sub
        End If
        DeckSectionsTemp.sections.RemoveAt(ListBox1.SelectedIndex)
        ' The entry at the deleted position is set to 0 and not removed, so SectionLineUp keeps
        ' its old length.
        SectionLineUp.Item(ListBox1.SelectedIndex) = 0
        ' Selection returns to the first section after a delete.
        Me.updateListBox(0)
    End Sub

    ''' <summary>
    ''' Rebuilds ListBox1 from the copy, so positions match DeckSectionsTemp indices again. Setting
    ''' SelectedIndex then loads the chosen section through SelectedIndexChanged.
    ''' </summary>
    Sub updateListBox(ByVal index As Object)
        ListBox1.Items.Clear()
        For lp As Integer = 0 To DeckSectionsTemp.sections.Count - 1
            ListBox1.Items.Add(DeckSectionsTemp.sections.Item(lp).name)
        Next
        ListBox1.SelectedIndex = index
    End Sub


End Class
