''' <summary>
''' Structural design codes (steel and concrete) of the design sections. The choice is taken from
''' the given section and applied to every section; the caller then resets their results.
''' Shows itself from the constructor; GetValues is True after OK.
''' </summary>
Public Class FRM_CodeOptions
    Public GetValues As Boolean

    Public Sub New(ByVal nDS As Integer)
        InitializeComponent()
        MOD_Localization.InitFormLocale(Me)
        For i As Integer = 0 To SteelCodes.GetUpperBound(0)
            CBX_SteelCode.Items.Add(i & ": " & SteelCodes(i).Name)
        Next
        If ConcreteCodes IsNot Nothing Then
            For i As Integer = 0 To ConcreteCodes.GetUpperBound(0)
                Dim N As String = ""
                If ConcreteCodes(i) IsNot Nothing Then N = ConcreteCodes(i).Name
                CBX_ConcreteCode.Items.Add(i & ": " & N)
            Next
        End If
        With Project3D.DesignSections(nDS)
            If .SteelCodeIndex >= 0 And .SteelCodeIndex < CBX_SteelCode.Items.Count Then CBX_SteelCode.SelectedIndex = .SteelCodeIndex
            If .ConcCodeIndex >= 0 And .ConcCodeIndex < CBX_ConcreteCode.Items.Count Then CBX_ConcreteCode.SelectedIndex = .ConcCodeIndex
        End With
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        For Each DS In Project3D.DesignSections
            If CBX_SteelCode.SelectedIndex >= 0 Then DS.SteelCodeIndex = CBX_SteelCode.SelectedIndex
            If CBX_ConcreteCode.SelectedIndex >= 0 Then DS.ConcCodeIndex = CBX_ConcreteCode.SelectedIndex
        Next
        GetValues = True
        Me.Hide()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Hide()
    End Sub
End Class
