''' <summary>
''' Builds a read-only grid where names supply the column headers and Values holds one list per
''' column; the first column's length sets the row count.
''' </summary>
Public Class FRM_TabulatedData

    Sub New(ByVal Values As Object, ByVal names As Object)
        InitializeComponent()
        If names.count > 0 Then
            For i = 0 To names.count - 1
                DataGridView1.Columns.Add("Column", names(i))
            Next
        End If
        If Values.count > 0 Then
            If Values(0).count > 0 Then
                For i = 0 To Values(0).count - 1
                    DataGridView1.Rows.Add(1)
                    For j = 0 To Values.count - 1
                        ' Values is indexed column first, so Values(j)(i) is row i of column j.
                        DataGridView1.Rows(i).Cells.Item(j).Value = Values(j)(i)
                    Next
                Next
            End If
        End If
    End Sub
End Class
