Imports System.Windows.Forms
Public Class FRM_SubwayOptimizationGeneratedLines
    Public FRM_checked As New List(Of Boolean)

    Public Sub New(ByRef costs As List(Of Double), ByRef stations As List(Of Integer), ByRef names As List(Of String), ByRef smoothed As List(Of Boolean))

        ' This call is required by the designer.
        InitializeComponent()
        ' costs sets the row count; the other lists need as many items.
        For i = 0 To costs.Count - 1
            ' Every line starts unselected; closing by the title bar leaves them all False, as Cancel does.
            FRM_checked.Add(False)
            Sub_Al_DGV.Rows.Add()
            Sub_Al_DGV(0, i).Value = names(i)
            Sub_Al_DGV(1, i).Value = stations(i)
            Sub_Al_DGV(2, i).Value = Math.Abs(costs(i))
            Sub_Al_DGV(3, i).Value = smoothed(i).ToString
            Sub_Al_DGV(4, i).Value = True
        Next
        ' ShowDialog blocks until OK or Cancel hides the form, so FRM_checked is final once New
        ' returns.
        Me.ShowDialog()
        ' Add any initialization after the InitializeComponent() call. 
    End Sub

    Private Sub BTN_OK1_Click(sender As System.Object, e As System.EventArgs) Handles BTN_OK1.Click
        For i = 0 To FRM_checked.Count - 1
            If Sub_Al_DGV(4, i).Value = True Then
                FRM_checked(i) = True
            Else
                FRM_checked(i) = False
            End If
        Next
        Me.Hide()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        For i = 0 To FRM_checked.Count - 1
            FRM_checked(i) = False
        Next
        Me.Hide()
    End Sub
End Class
