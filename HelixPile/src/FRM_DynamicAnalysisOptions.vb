''' <summary>
''' Edits the dynamic lateral-analysis time step (dt) and step count (N) for one stage of a
''' DesignSection: the constructor loads both values into text boxes, each box's Validated handler
''' swaps bad input for a default, and OK writes both back to that stage before closing, while
''' Cancel closes without writing.
''' </summary>
Public Class FRM_DynamicAnalysisOptions
    ''' <summary>
    ''' Kept so that OK writes to the same section and stage whose values were loaded.
    ''' </summary>
    Dim DSref As DesignSection
    Dim stageref As Integer
    Friend Sub New(ByRef DS As DesignSection, ByRef stage As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        DSref = DS
        stageref = stage

        ' Add any initialization after the InitializeComponent() call.
        TXT_dt.Text = DS.Stages(stage).HelicalSettings.LateralAssume.DYN_dt
        TXT_N.Text = DS.Stages(stage).HelicalSettings.LateralAssume.DYN_N
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    Private Sub TXT_dt_TextChanged(sender As Object, e As EventArgs) Handles TXT_dt.Validated
        If IsNumeric(TXT_dt.Text) = True Then
            ' Zero or negative input, such as "-2", is replaced with 0.01.
            If CDbl(TXT_dt.Text) <= 0 Then
                MsgBox("Incorect value. Use a value higher than 0.", MsgBoxStyle.Critical)
                TXT_dt.Text = 0.01
            End If
        Else
            MsgBox("Incorect value. Use numeric value for dt.", MsgBoxStyle.Critical)
            TXT_dt.Text = 0.01
        End If
    End Sub

    Private Sub TXT_N_TextChanged(sender As Object, e As EventArgs) Handles TXT_N.Validated
        If IsNumeric(TXT_N.Text) = True Then
            If CDbl(TXT_N.Text) > 0 Then
                Dim number As Integer
                ' Input like "2.5" passes the numeric and positive checks but fails TryParse, so
                ' it is reset to 100.
                Dim isInteger As Boolean = Integer.TryParse(TXT_N.Text, number)
                If isInteger = False Then
                    MsgBox("Incorect value. Use an integer value.", MsgBoxStyle.Critical)
                    TXT_N.Text = 100
                End If
            Else
                MsgBox("Incorect value. Use a value higher than 0.", MsgBoxStyle.Critical)
                TXT_N.Text = 100
            End If
        Else
            MsgBox("Incorect value. Use numeric value for N.", MsgBoxStyle.Critical)
            TXT_N.Text = 100
        End If
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' Writes into the section object passed to the constructor, so the caller sees the change
        ' with no return value.
        DSref.Stages(stageref).HelicalSettings.LateralAssume.DYN_dt = CDbl(TXT_dt.Text)
        DSref.Stages(stageref).HelicalSettings.LateralAssume.DYN_N = CInt(TXT_N.Text)
        Me.Close()
    End Sub

   
End Class
