''' <summary>
''' Mechanical reinforcement ratio omega = As fyd / (Ac fcd) of a symmetrically reinforced
''' section under axial force and biaxial bending, given as the ratios v = N/(Ac fcd),
''' my, mz = M/(Ac h fcd) and the cover ratio d'/h. The form proposes omega from the rectangular
''' stress block with yielding symmetric steel, using the linear biaxial sum mu = my + mz:
''' mu = v (1 - v) / 2 + omega (1/2 - d'/h); the engineer may replace it with a chart value.
''' Shows itself from the constructor and hands omega back through Omega.
''' </summary>
Public Class FRM_Omega
    Public GetVals As Boolean
    Public ReadOnlyMode As Boolean
    Public SectionIndex As Integer
    Public ChartIndex As Integer

    Public Sub New(ByVal IsReadOnly As Boolean, ByVal Section_index As Integer, ByVal Chart As Integer, ByRef Omega As Double,
                   ByVal v As Double, ByVal mmy As Double, ByVal mmz As Double, ByVal D_H As Double)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        ReadOnlyMode = IsReadOnly : SectionIndex = Section_index : ChartIndex = Chart
        Me.Text = Me.Text & " (section " & Section_index & ")"
        TXT_v.Text = Math.Round(v, 4)
        TXT_my.Text = Math.Round(mmy, 4)
        TXT_mz.Text = Math.Round(mmz, 4)
        TXT_DH.Text = Math.Round(D_H, 4)
        Dim Est As Double = EstimateOmega(v, mmy, mmz, D_H)
        LAB_Estimate.Text = "Estimate (stress block, symmetric steel): " & Math.Round(Est, 3)
        TXT_Omega.Text = Math.Round(If(Omega > 0, Omega, Est), 3)
        TXT_Omega.ReadOnly = IsReadOnly
        Me.ShowDialog()
        If GetVals Then Double.TryParse(TXT_Omega.Text, Omega) Else If Omega <= 0 Then Omega = Est
    End Sub

    Public Shared Function EstimateOmega(ByVal v As Double, ByVal mmy As Double, ByVal mmz As Double, ByVal D_H As Double) As Double
        Dim mu As Double = Math.Abs(mmy) + Math.Abs(mmz)
        Dim vv As Double = Math.Max(0, Math.Min(1, v))
        Dim arm As Double = 0.5 - D_H
        If arm <= 0 Then Return 0
        ' Axial force beyond the concrete capacity is carried by the steel as well.
        Dim wN As Double = Math.Max(0, v - 1)
        Return Math.Max(0, (mu - vv * (1 - vv) / 2) / arm) + wN
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim w As Double
        If Not Double.TryParse(TXT_Omega.Text, w) OrElse w < 0 Then
            MsgBox("Omega must be a number of 0 or more.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
