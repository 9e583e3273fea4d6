''' <summary>
''' Distance from the concrete face to the centre of the main bars: c = clear cover + stirrup
''' diameter + main bar diameter / 2. Bar diameters come from the project rebars (same units as
''' the cover). Shows itself from the constructor; after OK, c and the chosen main bar (n1) and
''' stirrup bar (n2) indices go back to the caller.
''' </summary>
Public Class FRM_ClearenceCalculations
    Public GetVals As Boolean

    Public Sub New(ByRef n1 As Integer, ByRef n2 As Integer, ByRef c As Double, ByVal nSection As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Me.Text = Me.Text & " (section " & nSection + 1 & ")"
        Try
            LAB_Units.Text = "Lengths in " & Project3D.GeneralInfo.UnitD
            For Each R In Project3D.Rebars
                CBX_MainBar.Items.Add(R.Name) : CBX_Stirrup.Items.Add(R.Name)
            Next
        Catch ex As Exception
        End Try
        If n1 >= 0 And n1 < CBX_MainBar.Items.Count Then CBX_MainBar.SelectedIndex = n1
        If n2 >= 0 And n2 < CBX_Stirrup.Items.Count Then CBX_Stirrup.SelectedIndex = n2
        Dim Dm As Double = BarD(CBX_MainBar.SelectedIndex), Ds As Double = BarD(CBX_Stirrup.SelectedIndex)
        TXT_Cover.Text = Math.Round(Math.Max(0, c - Ds - Dm / 2), 3)
        UpdateResult()
        Me.ShowDialog()
        If GetVals Then
            c = CDbl(TXT_Result.Text)
            n1 = CBX_MainBar.SelectedIndex
            n2 = CBX_Stirrup.SelectedIndex
        End If
    End Sub

    Private Function BarD(ByVal i As Integer) As Double
        If i < 0 OrElse Project3D.Rebars Is Nothing OrElse i > Project3D.Rebars.GetUpperBound(0) Then Return 0
        Return Project3D.Rebars(i).D
    End Function

    Private Sub UpdateResult() Handles TXT_Cover.TextChanged, CBX_MainBar.SelectedIndexChanged, CBX_Stirrup.SelectedIndexChanged
        Dim cc As Double
        If Double.TryParse(TXT_Cover.Text, cc) Then TXT_Result.Text = Math.Round(cc + BarD(CBX_Stirrup.SelectedIndex) + BarD(CBX_MainBar.SelectedIndex) / 2, 3)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim cc As Double
        If Not Double.TryParse(TXT_Cover.Text, cc) OrElse cc < 0 Then
            MsgBox("Clear cover must be a number of 0 or more.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        UpdateResult()
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
