''' <summary>
''' Modal dialog for the custom tip response settings of a design stage: a consider-factors flag and
''' two numeric factors. The constructor loads one stage's settings into the form, shows it modally,
''' and writes back only after the dialog closes. OK and Cancel both just hide the form, and only a
''' validated OK sets getVALS. The values are then written to the selected stage, to every stage of
''' the section, and optionally to every stage in the project.
''' </summary>
Public Class FRM_TipResponseFactors
    Public getVALS As Boolean

    Friend Sub New(ByRef nDES1 As Integer, ByRef MyN As Integer)
        InitializeComponent()
        ' The incoming section index is first resolved through GetMyDSparent, and MyN is then used
        ' as a stage index within that resolved section.
        Dim nDES = GetMyDSparent(Project3D.DesignSections, nDES1)
        updateFRM(Project3D.DesignSections(nDES).Stages(MyN).HelicalSettings)
        ShowDialog()
        ' ShowDialog returns when either button hides the form, so getVALS stays False on Cancel
        ' or on closing the window, and nothing is written.
        If Me.getVALS Then
            If Me.CHK_ALLSTAGES.Checked Then
                For Each st In Project3D.DesignSections(nDES).Stages
                    getFRM(st.HelicalSettings)
                Next
            Else
                getFRM(Project3D.DesignSections(nDES).Stages(MyN).HelicalSettings)
            End If
            ' This runs in addition to the branch above, so some stages are written twice with the
            ' same values.
            If Me.CHK_ApplyToAll.Checked Then
                For Each ds In Project3D.DesignSections
                    For Each st In ds.Stages
                        getFRM(st.HelicalSettings)
                    Next
                Next
            End If
        End If
    End Sub

    Private Sub updateFRM(ByRef h As Helical_Analysis_Settings)
        CHK_ConsiderFactors.Checked = h.ConsiderCustomTipResponse
        TXT_mCAP.Text = h.mTipBaseResistance
        TXT_mEL.Text = h.mTipElasticResponse
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Dim v As Double
        ' v is only a scratch target, and both texts must parse; otherwise the dialog stays open.
        If Not Double.TryParse(TXT_mCAP.Text, v) OrElse Not Double.TryParse(TXT_mEL.Text, v) Then
            MessageBox.Show("Enter numeric values for both factors.")
            Return
        End If
        Me.getVALS = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub getFRM(ByRef h As Helical_Analysis_Settings)
        h.ConsiderCustomTipResponse = CHK_ConsiderFactors.Checked
        ' OK has already checked both texts, so these parses succeed and overwrite the stored
        ' factors.
        Double.TryParse(TXT_mCAP.Text, h.mTipBaseResistance)
        Double.TryParse(TXT_mEL.Text, h.mTipElasticResponse)
    End Sub

    Private Sub CHK_ConsiderFactors_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_ConsiderFactors.CheckedChanged
        ' Hiding the panel does not stop getFRM from writing the factor texts.
        Me.PAN_VALS.Visible = CHK_ConsiderFactors.Checked
    End Sub
End Class
