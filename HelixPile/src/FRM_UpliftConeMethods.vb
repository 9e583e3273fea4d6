''' <summary>
''' Edits the uplift cone method and diameter limit of a design section's stages in a modal dialog.
''' The constructor loads one stage's Helical_Analysis_Settings into the controls and shows the
''' form. Only after OK does it write the values back through GetFRMDS, which updates the chosen
''' stage or every stage and then resets the section's calculated results. With apply-to-all
''' checked, the other DesignSections entries get the same values.
''' </summary>
Public Class FRM_UpliftConeMethods
    Public GetVals As Boolean
    Friend Sub New(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef DSindex As Integer)
        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        UpdateFRM(DS.Stages(MyN).HelicalSettings)
        ' ShowDialog blocks until BTNOk or BTNCancel hides the form, and GetVals stays False on
        ' Cancel.
        Me.ShowDialog()
        If GetVals = True Then
            GetFRMDS(DS, MyN)
            If CHK_ApplyToAll.Checked = True And DesignSections.GetUpperBound(0) <> 0 Then
                For i = 0 To DesignSections().GetUpperBound(0)
                    If i <> DSindex Then
                        Dim MyDSNval As Integer = MyN
                        ' Clamps the stage index for sections with fewer stages, e.g. MyN 4 with
                        ' GetNumberOfStages 2 writes index 2.
                        MyDSNval = Math.Min(MyDSNval, DesignSections(i).GetNumberOfStages)
                        GetFRMDS(DesignSections(i), MyDSNval)
                    End If
                Next
            End If
        End If 'getvals

    End Sub
    Private Sub GetFRMDS(ByRef DS As DesignSection, ByRef MyN As Integer)
        If CHK_ALLSTAGES.Checked = True Then
            For i = 0 To DS.GetNumberOfStages()
                GetFRM(DS.Stages(i).HelicalSettings)
            Next i
        Else
            GetFRM(DS.Stages(MyN).HelicalSettings)
        End If
        ResetCalculatedDesignSection(DS, False)
    End Sub
    Private Sub UpdateFRM(ByRef H As Helical_Analysis_Settings)
        ' The combo index is the stored method plus one, so method -1 shows as index 0, and GetFRM
        ' subtracts the one back.
        CBX_METHOD.SelectedIndex = H.UpliftConeMethod + 1
        CBX_LIMIT.SelectedIndex = H.UpliftDiameterMethod
        TXT_LIM.Text = H.UpliftDiameterLimit

    End Sub
    Private Sub GetFRM(ByRef H As Helical_Analysis_Settings)
        H.UpliftConeMethod = CBX_METHOD.SelectedIndex - 1
        H.UpliftDiameterMethod = CBX_LIMIT.SelectedIndex
        ' CDbl raises an exception if the limit text is not numeric.
        H.UpliftDiameterLimit = CDbl(TXT_LIM.Text)

    End Sub

    Private Sub CBX_LIMIT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_LIMIT.SelectedIndexChanged
        If CBX_LIMIT.SelectedIndex > 0 Then
            PAN_LIM2.Visible = True
        Else
            PAN_LIM2.Visible = False
        End If
    End Sub

    Private Sub CBX_METHOD_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_METHOD.SelectedIndexChanged
        ' Index 0, which is stored method -1, hides the limit panel.
        If CBX_METHOD.SelectedIndex > 0 Then
            PAN_LIM.Visible = True
        Else
            PAN_LIM.Visible = False
        End If
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
End Class
