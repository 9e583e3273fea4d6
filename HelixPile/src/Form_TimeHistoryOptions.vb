''' <summary>
''' Edits angleTH on a BridgeAnalysis held by reference; the text box is filled from it on open and
''' written back on OK.
''' </summary>
Friend Class Form_TimeHistoryOptions
    Public stochasticanalysisref As BridgeAnalysis
    Public Sub New(ByRef stochasticanalysis As Object)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        stochasticanalysisref = stochasticanalysis
        angle.Text = stochasticanalysisref.angleTH

    End Sub


    Private Sub Ok_Click(sender As Object, e As EventArgs) Handles Ok.Click
        ' Non-numeric text leaves angleTH unchanged, and the form still closes after the message.
        If IsNumeric(angle.Text) Then
            stochasticanalysisref.angleTH = angle.Text
        Else
            MsgBox("add Numeric ")
        End If
        Close()
    End Sub

    Private Sub Cancel_Click(sender As Object, e As EventArgs) Handles Cancel.Click
        Close()
    End Sub
End Class
