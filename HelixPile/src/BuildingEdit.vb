''' <summary>
''' Lets the user pick a column of the first building in Project3D.systematic3d and highlights it in
''' the 3D view. The constructor stores the FRM_3DFEM reference, builds the form and fills
''' CBX_columns with column tags. Selecting an entry recolours that column and its connected beams.
''' </summary>
Public Class BuildingEdit

    Dim FRM_3DgraphicsRef As FRM_3DFEM
    Sub New(ByRef FRM_3Dgraphics As FRM_3DFEM)
        FRM_3DgraphicsRef = FRM_3Dgraphics
        InitializeComponent()
        loadColums()
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
    Sub loadColums()
        CBX_columns.Items.Clear()
        ' Tags are added in list order, so a combo index is also the index into columns.
        For i = 0 To Project3D.systematic3d.buildings(0).columns.Count - 1
            CBX_columns.Items.Add(Project3D.systematic3d.buildings(0).columns.Item(i).tag)
        Next
    End Sub
    Private Sub CBX_columns_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_columns.SelectedIndexChanged
        If CBX_columns.SelectedIndex > -1 Then
            Project3D.systematic3d.buildings(0).columns(CBX_columns.SelectedIndex).GraphicsSection.colorS = Color.Red
            Project3D.systematic3d.buildings(0).columns(CBX_columns.SelectedIndex).updateGraphics_Pre()
            For i = 0 To Project3D.systematic3d.buildings(0).columns(CBX_columns.SelectedIndex).beamToBeamConnections.Count - 1
                ' Each connection's Beam2Tag is looked up through getComponent and that beam is
                ' painted yellow. The column itself was painted red above.
                Dim beam = Project3D.systematic3d.getComponent(Project3D.systematic3d.buildings(0).columns(CBX_columns.SelectedIndex).beamToBeamConnections(i).Beam2Tag)
                beam.GraphicsSection.colorS = Color.Yellow
                beam.updateGraphics_Pre()
            Next
        End If

    End Sub


End Class
