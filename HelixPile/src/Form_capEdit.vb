Public Class Form_capEdit
    Dim CapBeamRef As CapBeam

    Public Sub New(ByRef capbeam As CapBeam)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CapBeamRef = capbeam
        'ora setto il tabcontrol
        Me.TabControl1.ItemSize = New Size(0, 1)
        ' A one-pixel fixed item size hides the tab headers.
        Me.TabControl1.SizeMode = TabSizeMode.Fixed
        Me.TabControl1.SelectTab(0)


        ' Section names go in NonHelicalSections order, and a name's position in this list is what
        ' the beam stores as its section id. The list must be filled before LoadPierToForm, which
        ' indexes into it.
        Dim Col3 As DataGridViewComboBoxColumn = DirectCast(Me.DataGridView2.Columns.Item(3), DataGridViewComboBoxColumn)
        For i = 0 To NonHelicalSections.Count - 1
            Col3.Items.Add(NonHelicalSections(i).name)
        Next
        Dim Col2 As DataGridViewComboBoxColumn = DirectCast(Me.DataGridView2.Columns.Item(2), DataGridViewComboBoxColumn)
        Col2.Items.Add("constant") ' qui per ora non gestico ancora variazioni


        'carico il dgv con le informazioni dell'elemnto corrente
        LoadPierToForm(capbeam)

    End Sub
    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        Dim previousLf As Double = DataGridView2.Rows.Item(0).Cells(1).Value - DataGridView2.Rows.Item(0).Cells(0).Value
        Dim capevolution As New PierSectionEvolution

        For icount = 0 To DataGridView2.Rows.Count - 1 Step 1
            capevolution.Li.Add(DataGridView2.Rows.Item(icount).Cells(0).Value)
            capevolution.Lf.Add(DataGridView2.Rows.Item(icount).Cells(1).Value)
            Dim galleri = DirectCast(Me.DataGridView2.Columns.Item(3), DataGridViewComboBoxColumn)
            ' The saved id is the name's position in the column list. It is -1 when the cell's
            ' value is not in the list.
            capevolution.sectionIds.Add(galleri.Items.IndexOf(Me.DataGridView2.Rows.Item(icount).Cells(3).Value))

            CapBeamRef.startingNode.y = DataGridView2.Rows.Item(icount).Cells(0).Value 'Se no non mi apre la variazione di altezza (magari fosse questo l'unico bug)

        Next

        ' The beam's start height comes from the first row's Li and its end height from the last
        ' row's Lf. With no rows, Rows.Item(0) throws.
        CapBeamRef.startingNode.y = DataGridView2.Rows.Item(0).Cells(0).Value 'Se no non mi apre la variazione di altezza (magari fosse questo l'unico bug)
        CapBeamRef.FinalNode.y = DataGridView2.Rows.Item(DataGridView2.Rows.Count - 1).Cells(1).Value

        CapBeamRef.modifyProperties(capevolution)

        Me.Close()
    End Sub


    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        DataGridView2.Rows.Add(CStr(0), CStr(-CapBeamRef.startingNode.y), CStr(CapBeamRef.startingNode.y), "constant", "")

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'qui elimino punti del piano, ora la cosa più importante è che si comporti bene..
        For Each rowIndex As Integer In SelectedRowsHighestFirst(DataGridView2)
            DataGridView2.Rows.RemoveAt(rowIndex)
        Next
    End Sub

    Public Sub LoadPierToForm(ByRef cap As CapBeam)

        For ipoint = 0 To cap.SectionEvolution.sectionIds.Count - 1 Step 1
            Dim Col9 As DataGridViewComboBoxColumn = DirectCast(Me.DataGridView2.Columns.Item(3), DataGridViewComboBoxColumn)
            ' Reads the stored id back as a position in the section column list.
            Dim sectionguid = Col9.Items(cap.SectionEvolution.sectionIds(ipoint))
            DataGridView2.Rows.Add(CStr(cap.startingNode.y), CStr(cap.FinalNode.y), "constant", CStr(sectionguid))
        Next
    End Sub

    Private Sub editPierSections_Click(sender As Object, e As EventArgs) Handles editPierSections.Click
        Dim res0 As Integer = 1
        Dim res1 As Integer = 0
        Dim fornonprismatic As New FRM_ConcreteSectionsNew(res0, res1)
        Dim Col10 As DataGridViewComboBoxColumn = DirectCast(Me.DataGridView2.Columns.Item(3), DataGridViewComboBoxColumn)
        ' Rebuilding from NonHelicalSections keeps list positions matching the ids that Ok saves.
        Col10.Items.Clear()
        For i = 0 To NonHelicalSections.Count - 1
            Col10.Items.Add(NonHelicalSections(i).name)
        Next
    End Sub

End Class
