''' <summary>
''' Picks a steel material of the project; valFy is its yield strength (Fb), 0 when nothing was
''' chosen. Shows itself from the constructor.
''' </summary>
Public Class FRM_SteelBeam_Mat
    Public valFy As Double
    Private Fy As New List(Of Double)

    Public Sub New()
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Dim U As String = ""
        Try
            U = Project3D.GeneralInfo.UnitFy
        Catch ex As Exception
        End Try
        DGV_Steel.Columns(1).HeaderText = "Fy (" & U & ")"
        If Project3D.Steel IsNot Nothing Then
            For Each S In Project3D.Steel
                If S.Name Is Nothing OrElse S.Fb <= 0 Then Continue For
                DGV_Steel.Rows.Add(S.Name, S.Fb)
                Fy.Add(S.Fb)
            Next
        End If
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click, DGV_Steel.CellDoubleClick
        If DGV_Steel.CurrentRow IsNot Nothing AndAlso DGV_Steel.CurrentRow.Index < Fy.Count Then valFy = Fy(DGV_Steel.CurrentRow.Index)
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        valFy = 0
        Me.Hide()
    End Sub
End Class
