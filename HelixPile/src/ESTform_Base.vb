''' <summary>
''' Common screen of the simple soil-parameter estimators (ESTform_*): up to three inputs, one
''' estimated value computed by the subclass from a published correlation, Accept / Exit. Result
''' is True after Accept and Value holds the (possibly edited) estimate.
''' </summary>
Public Class ESTform_Base
    Public Value As Double
    Public Result As Boolean
    Public Inputs(2) As Double
    Private InBoxes() As TextBox
    Private InLabels() As Label

    Public Sub New()
        InitializeComponent()
        InBoxes = {TXT_In1, TXT_In2, TXT_In3}
        InLabels = {LAB_In1, LAB_In2, LAB_In3}
    End Sub

    Protected Function UnitS() As String
        Try
            Return Project3D.GeneralInfo.UnitS
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Protected Function UnitSystem() As Integer
        Try
            Return Project3D.GeneralInfo.UnitSystem
        Catch ex As Exception
            Return 2
        End Try
    End Function

    ''' <summary>Sets the captions; unused inputs are hidden.</summary>
    Protected Sub Init(ByVal Title As String, ByVal Describe As String, ByVal InputCaptions() As String, ByVal OutputCaption As String)
        Me.Text = Title
        TXT_Describe.Text = Describe
        For i As Integer = 0 To 2
            Dim Used As Boolean = i <= InputCaptions.GetUpperBound(0)
            InLabels(i).Visible = Used : InBoxes(i).Visible = Used
            If Used Then InLabels(i).Text = InputCaptions(i)
        Next
        LAB_Out.Text = OutputCaption
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>The correlation: estimate from the input values.</summary>
    Protected Overridable Function Calc(ByVal v() As Double) As Double
        Return 0
    End Function

    ''' <summary>Fills the inputs, shows the dialog and returns Result.</summary>
    Protected Function Estimate(ByVal ParamArray v() As Double) As Boolean
        For i As Integer = 0 To Math.Min(2, v.GetUpperBound(0))
            Inputs(i) = v(i)
            InBoxes(i).Text = v(i)
        Next
        Recalc()
        Me.ShowDialog()
        Return Result
    End Function

    Private Sub Recalc() Handles TXT_In1.TextChanged, TXT_In2.TextChanged, TXT_In3.TextChanged
        If InBoxes Is Nothing Then Exit Sub
        For i As Integer = 0 To 2
            If InBoxes(i).Visible AndAlso Not Double.TryParse(InBoxes(i).Text, Inputs(i)) Then TXT_Out.Text = "" : Exit Sub
        Next
        Try
            TXT_Out.Text = Math.Round(Calc(Inputs), 3)
        Catch ex As Exception
            TXT_Out.Text = ""
        End Try
    End Sub

    Private Sub BTN_Accept_Click(sender As Object, e As EventArgs) Handles BTN_Accept.Click
        If Not Double.TryParse(TXT_Out.Text, Value) Then
            MsgBox("No value to accept: check the inputs.", MsgBoxStyle.Exclamation, Me.Text) : Exit Sub
        End If
        Result = True
        Me.Hide()
    End Sub

    Private Sub BTN_EXIT_Click(sender As Object, e As EventArgs) Handles BTN_EXIT.Click
        Me.Hide()
    End Sub
End Class
