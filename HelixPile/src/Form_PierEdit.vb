''' <summary>
''' Dialog that edits a Bent's pier section evolution as grid rows of start, end, variation and
''' section name. The constructor fills the section combo column from NonHelicalSections and loads
''' the bent's existing rows. Ok rebuilds a PierSectionEvolution from the grid and passes it, with
''' the total length, to the bent held since construction. Section ids are positions in the combo
''' column's item list, so that list must follow NonHelicalSections order both when loading and when
''' saving.
''' </summary>
Public Class Form_pierEdit
    Dim columnRef As Bent
    Public Sub New(ByRef column As Bent)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        columnRef = column
        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent().
        TabControl1.ItemSize = New Size(0, 1)
        TabControl1.SizeMode = TabSizeMode.Fixed
        TabControl1.SelectTab(0)
        ' Popolate Pier section Evolution Table
        Dim evTable As DataGridView = DataGridView2

        Dim ddlColumn As DataGridViewComboBoxColumn = CType(evTable.Columns(3), DataGridViewComboBoxColumn)
        For i = 0 To NonHelicalSections.Count - 1
            ddlColumn.Items.Add(NonHelicalSections(i).name)
        Next
        ' The variation column only offers "constant", which every added or loaded row uses.
        ddlColumn = CType(evTable.Columns(2), DataGridViewComboBoxColumn)
        ddlColumn.Items.Add("constant")

        LoadPierToForm(column)

    End Sub

    Private Sub Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ok.Click
        ' The pier length spans all rows, the highest Lf minus the lowest Li; for example, rows
        ' from 0 to 12 and from 12 to 20 give 20. An empty grid fails here.
        Dim minLi As Double = DataGridView2.Rows(0).Cells(0).Value
        Dim maxLf As Double = DataGridView2.Rows(0).Cells(1).Value
        Dim newSectionEvolution As PierSectionEvolution = New PierSectionEvolution

        For i = 0 To DataGridView2.Rows.Count - 1
            newSectionEvolution.Li.Add(DataGridView2.Rows(i).Cells(0).Value)
            newSectionEvolution.Lf.Add(DataGridView2.Rows(i).Cells(1).Value)
            minLi = Math.Min(minLi, CDbl(DataGridView2.Rows(i).Cells(0).Value))
            maxLf = Math.Max(maxLf, CDbl(DataGridView2.Rows(i).Cells(1).Value))
            Dim ddlColumn As DataGridViewComboBoxColumn = CType(DataGridView2.Columns(3), DataGridViewComboBoxColumn)
            ' The chosen name is matched back to its position in the combo list, and that position
            ' becomes the section id. An empty or unknown cell gives -1, which stops the save
            ' before the bent is changed.
            Dim sectionId As Integer = ddlColumn.Items.IndexOf(DataGridView2.Rows(i).Cells(3).Value)
            If sectionId < 0 Then
                MessageBox.Show("Select a section for every row.")
                Exit Sub
            End If
            newSectionEvolution.sectionIds.Add(sectionId)
        Next
        Dim LP As Double = maxLf - minLi
        columnRef.modifyPierProperties(newSectionEvolution, LP)
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' A new row spans 0 to the bent's Length with no section chosen, so Ok rejects it until a
        ' section is picked.
        DataGridView2.Rows.Add(New String() {0, columnRef.Length, "constant", ""})
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DataGridView2)
            DataGridView2.Rows.RemoveAt(rowIndex)
        Next
    End Sub

    ''' <summary>
    ''' The pier is late-bound as Object. Li and Lf are shown minus startpoint.z, so a stored Li of
    ''' 5 with z of 5 appears as 0.
    ''' </summary>
    Sub LoadPierToForm(ByRef pier As Object)
        Dim addedSection As Object
        For i = 0 To pier.SectionEvolution.sectionIds.Count - 1
            Dim ddlColumn As DataGridViewComboBoxColumn = CType(DataGridView2.Columns(3), DataGridViewComboBoxColumn)
            addedSection = ddlColumn.Items(pier.SectionEvolution.sectionIds(i))
            DataGridView2.Rows.Add(New String() {pier.SectionEvolution.Li(i) - pier.startpoint.z, pier.SectionEvolution.Lf(i) - pier.startpoint.z, "constant", addedSection})
        Next
    End Sub

    Private Sub editPierSections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editPierSections.Click
        Dim frmtmp As New FRM_ConcreteSectionsNew(1, 0)
        ' Popolate Pier section Evolution Table
        Dim evTable As DataGridView = DataGridView2
        Dim ddlColumn As DataGridViewComboBoxColumn = CType(evTable.Columns(3), DataGridViewComboBoxColumn)
        ' Clearing before refilling keeps each item's index equal to its position in
        ' NonHelicalSections.
        ddlColumn.Items.Clear()
        For i = 0 To NonHelicalSections.Count - 1
            ddlColumn.Items.Add(NonHelicalSections(i).name)
        Next
    End Sub

    Private Sub pierlength_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
End Class
