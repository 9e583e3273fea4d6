''' <summary>
''' Modal dialog that shows the torque installation table of a design section's first pile support
''' and lets the user copy it.
''' </summary>
Public Class FRM_TorqueTable
    Public Sub New(ByVal nDES As Integer)
        InitializeComponent()
        Dim s(,) As String
        ' The grid stays empty unless the section is calculated and its first support has torque
        ' results, but the dialog opens either way.
        If DesignSections(nDES).IsCalculated Then
            If DesignSections(nDES).PileSupports(0).MyRes.TorqueIsCalculated Then
                DesignSections(nDES).PileSupports(0).MyRes.GenerateTorqueInstallationTable(s)
                GenerateGridFromString(DGV, s, True, True)
            End If
        End If
        Me.ShowDialog()
    End Sub

    Private Sub CopyTableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyTableToolStripMenuItem.Click
        CopyDataGridToClipBoard(DGV)
    End Sub
End Class
