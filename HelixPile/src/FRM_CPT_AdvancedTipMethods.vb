''' <summary>
''' Edits the CPT tip-search settings of one stage in a design section, and can copy them to every
''' stage of that section. The constructor loads the chosen stage's settings into the controls, then
''' shows the form modally. After it closes, values are written back only if OK was pressed; OK and
''' Cancel both hide the form, which ends ShowDialog.
''' </summary>
Public Class FRM_CPT_AdvancedTipMethods

    ''' <summary>
    ''' Set only by OK, so Cancel or closing the window writes nothing back.
    ''' </summary>
    Public getVals As Boolean

    Public Sub New(ByRef nD As Integer, ByRef MyN As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.UpdateFRM(DesignSections(nD).Stages(MyN).HelicalSettings)
        Me.ShowDialog()

        If getVals Then
            Dim st1, st2 As Integer
            st1 = MyN
            st2 = MyN
            ' With all stages checked and four stages, stages 0 to 3 are written; otherwise only
            ' stage MyN.
            If CHK_allstages.Checked Then
                st1 = 0
                st2 = DesignSections(nD).Stages.Count - 1
            End If
            For st = st1 To st2
                Call Me.GetFRM(DesignSections(nD).Stages(st).HelicalSettings)
            Next
        End If

    End Sub

    '' ''===================================================================================================================

    Private Sub UpdateFRM(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)

        '   Update Form after opening it
        With H

            ' The stored method is used directly as the list position, so the combo items must
            ' keep that order.
            CBX_TipSearchMethods.SelectedIndex = .CPT_TipSearchMethod
            TXT_Above.Text = .CPT_SearchD_aboveTip
            TXT_Below.Text = .CPT_SearchD_belowTip
            CHK_UseGeometricAve.Checked = .CPT_TipUseGeometricAverage


        End With

    End Sub

    Private Sub GetFRM(ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)

        '   After changes, send values back to variables
        With H

            .CPT_TipSearchMethod = Me.CBX_TipSearchMethods.SelectedIndex
            .CPT_SearchD_aboveTip = Me.TXT_Above.Text
            .CPT_SearchD_belowTip = Me.TXT_Below.Text
            .CPT_TipUseGeometricAverage = CHK_UseGeometricAve.Checked

        End With

    End Sub

    Private Sub CBX_TipSearchMethods_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TipSearchMethods.SelectedIndexChanged

        With CBX_TipSearchMethods

        End With

    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Me.getVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
End Class
