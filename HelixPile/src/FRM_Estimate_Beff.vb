''' <summary>
''' Effective flange width of a T-beam. ACI 318: beff = bw + 2 min(8 hf, sw/2, ln/8) and at most
''' L/4; EC2 5.3.2.1: beff = bw + 2 min(0.2 b1 + 0.1 l0, 0.2 l0, b1) with b1 = sw/2. Shows itself
''' from the constructor; bf comes back as the result after OK and is unchanged after Cancel.
''' </summary>
Public Class FRM_Estimate_Beff
    Public GetVals As Boolean

    ''' <param name="CodeIndex">0 = ACI 318, 1 = EC2</param>
    ''' <param name="nSection">index of the section being edited (shown in the title)</param>
    Public Sub New(ByVal CodeIndex As Integer, ByVal nSection As Integer, ByRef bf As Double)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        Me.Text = Me.Text & " (section " & nSection + 1 & ")"
        Try
            LAB_Units.Text = "All lengths in " & Project3D.GeneralInfo.UnitD
        Catch ex As Exception
        End Try
        CBX_Code.SelectedIndex = Math.Max(0, Math.Min(1, CodeIndex))
        TXT_Result.Text = bf
        Me.ShowDialog()
        If GetVals Then bf = CDbl(TXT_Result.Text)
    End Sub

    Private Function Calc(ByRef beff As Double) As Boolean
        Dim bw, hf, sw, L As Double
        If Not (Double.TryParse(TXT_bw.Text, bw) And Double.TryParse(TXT_hf.Text, hf) And Double.TryParse(TXT_sw.Text, sw) And Double.TryParse(TXT_L.Text, L)) Then Return False
        If bw <= 0 Or L <= 0 Then Return False
        If CBX_Code.SelectedIndex = 1 Then
            Dim b1 As Double = sw / 2
            beff = bw + 2 * Math.Max(0, Math.Min(Math.Min(0.2 * b1 + 0.1 * L, 0.2 * L), b1))
        Else
            beff = Math.Min(bw + 2 * Math.Min(Math.Min(8 * hf, sw / 2), L / 8), L / 4)
            beff = Math.Max(beff, bw)
        End If
        beff = Math.Round(beff, 3)
        Return True
    End Function

    Private Sub Inputs_Changed(sender As Object, e As EventArgs) Handles TXT_bw.TextChanged, TXT_hf.TextChanged, TXT_sw.TextChanged, TXT_L.TextChanged, CBX_Code.SelectedIndexChanged
        Dim b As Double
        If Calc(b) Then TXT_Result.Text = b
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim b As Double
        If Not Double.TryParse(TXT_Result.Text, b) OrElse b <= 0 Then
            MsgBox("Enter the web width, flange thickness, clear web spacing and span.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
