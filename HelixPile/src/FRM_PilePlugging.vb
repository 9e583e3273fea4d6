''' <summary>
''' Edits one pile stage's plug analysis settings in a modal dialog run entirely from the
''' constructor. Settings are copied into the controls and ShowDialog blocks. Only if OK set GetVals
''' are the control values written back, to that stage, to every stage of its section, or to every
''' stage of all sections, and each touched section is then reset. The form disposes itself
''' afterwards.
''' </summary>
Public Class FRM_PilePlugging
    Public GetVals As Boolean = False

    Friend Sub New(ByRef nDES As Integer, ByRef iST As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim d = MOD_DesignSection.GetMyDSparent(Project3D.DesignSections, nDES)
        updateFRM(DesignSections(d).Stages(iST).HelicalSettings)

        ' It will return when the OK button is clicked (or user closes the window)
        Me.ShowDialog()

        ' Cancel or closing the window leaves GetVals False, so no settings change.
        If GetVals Then
            GetForm(DesignSections(d).Stages(iST).HelicalSettings)
            If Me.CHK_ALLSTAGES.Checked Then
                For i = 0 To DesignSections(d).Stages.Count - 1
                    GetForm(DesignSections(d).Stages(i).HelicalSettings)
                Next
                ResetCalculatedDesignSection(DesignSections(d), False)
                ExamineAllLinks(d, DesignSections)
            Else
                ResetCalculatedDesignSection(DesignSections(d), False)
            End If
            If CHK_ApplyToAll.Checked Then
                ' Runs over every array element, so the section edited above is written and reset
                ' again.
                For h = 0 To DesignSections.GetUpperBound(0)
                    For i = 0 To DesignSections(h).Stages.Count - 1
                        GetForm(DesignSections(h).Stages(i).HelicalSettings)
                    Next
                    ResetCalculatedDesignSection(DesignSections(h), False)
                Next

            End If
        End If
        Me.Dispose()
    End Sub
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hide rather than Close lets ShowDialog return while the controls stay readable until
        ' Dispose.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub CBX_PlugDepth_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_PlugDepth.SelectedIndexChanged
        Select Case CBX_PlugDepth.SelectedIndex
            ' Index 0 hides the user plug depth entry and 1 shows it; any other value leaves it as
            ' it is.
            Case 0
                Me.PAN_LUSER.Visible = False
            Case 1
                Me.PAN_LUSER.Visible = True
        End Select
    End Sub

    Private Sub updateFRM(ByRef o As Helical_Analysis_Settings)
        CBX_ANALYSIS.SelectedIndex = o.PlugAnalysisMethod
        CBX_PlugDepth.SelectedIndex = o.PlugDepthMode
        TXT_UserPlugDepth.Text = o.PlugDepthUser
        Me.TXT_Kmult.Text = o.PlugKfactor
        Me.LAB_L1.Text = GeneralInfo.UnitL
    End Sub
    Private Sub GetForm(ByRef o As Helical_Analysis_Settings)

        o.PlugAnalysisMethod = CBX_ANALYSIS.SelectedIndex
        o.PlugDepthMode = CBX_PlugDepth.SelectedIndex
        o.PlugDepthUser = TXT_UserPlugDepth.Text
        o.PlugKfactor = Me.TXT_Kmult.Text


    End Sub

End Class
