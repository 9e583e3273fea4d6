''' <summary>
''' A modal dialog that edits one design stage's pile testing method, tested-pile percentage and
''' risk-factor entries. The constructor fills the testing-method list with seven descriptions,
''' loads the given stage's values into the controls, then blocks on ShowDialog. Only when OK has
''' set GetVals does it copy the controls back, to that stage or, with the apply-to-all box ticked,
''' to each stage in a range starting at 0.
''' </summary>
Public Class FRM_RiskSettings
    ''' <summary>
    ''' Set only by OK, and read after ShowDialog returns; Cancel leaves it False, so nothing is
    ''' written.
    ''' </summary>
    Public GetVals As Boolean
    Sub New(ByRef DS As Object, ByRef MyN As Object)
        ' This call is required by the designer.
        InitializeComponent()
        ' Indexes 0 to 6 let the list index be stored directly as PileTestingMethod.
        For I = 0 To 6
            CBX_TestingMethod.Items.Add(Helical_Analysis_Settings.ReturnTestDescribe(I))
        Next
        UpdateFrm(DS, MyN)
        ' Add any initialization after the InitializeComponent() call.
        Me.ShowDialog()
        If GetVals Then
            GetForm(DS, MyN)
        End If
    End Sub

    Private Sub CBX_TestingMethod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_TestingMethod.SelectedIndexChanged
        ' Indexes 2 and above show the tests panel. Setting SelectedIndex in UpdateFrm also raises
        ' this event, so the panel matches the loaded method.
        If CBX_TestingMethod.SelectedIndex > 1 Then
            PAN_TESTS.Visible = True
        Else
            PAN_TESTS.Visible = False
        End If
    End Sub

    Private Sub UpdateFrm(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer)
        CBX_TestingMethod.SelectedIndex = DS.Stages(MyN).HelicalSettings.PileTestingMethod
        With DS.Stages(MyN).HelicalSettings.RiskSettings
            TXT_AmountQualityGeotech.Text = .AmountAndQualityOfGeotechnicalData
            TXT_DesignAdopt.Text = .DesignAdoptedMethod
            TXT_ExperienceSimilar.Text = .ExperienceWithSimilar
            TXT_ExtendGroundInv.Text = .ExtendGroundInvestigation
            TXT_GeoComplex.Text = .GeologicalComplexity
            TXT_LevelConstructControl.Text = .LevelOfConstructionControl
            TXT_LevelPerformance.Text = .LevelOfPerfomanceMonitoringAfterConstruction
            TXT_MethodAssesmentGEO.Text = .MethodOfAssesmentGeotechParameters
            TXT_MethodInsitu.Text = .MethodOfUtilizingInSituAndInstallation
            ' The percentage comes from HelicalSettings, not RiskSettings, although it sits inside
            ' the With block.
            TXT_Percent.Text = DS.Stages(MyN).HelicalSettings.PercentTestedPiles
            CHK_IsHighRedundancy.Checked = .IsHighRedundancy
        End With
    End Sub

    Private Sub GetForm(ByRef Ds As MOD_DesignSection.DesignSection, ByRef MyN As Integer)
        Dim Ia = MyN
        Dim Ir = MyN
        If CHK_ApplyOnAllStages.Checked Then
            Ia = 0
            ' The loop is inclusive: if GetNumberOfStages returns 3, stages 0, 1, 2 and 3 each
            ' receive the form's values.
            Ir = Ds.GetNumberOfStages
        End If
        For I = Ia To Ir
            GetValsStage(Ds.Stages(I))
        Next
    End Sub

    Private Sub GetValsStage(ByRef st As MOD_StageClass.Stage)
        st.HelicalSettings.PileTestingMethod = CBX_TestingMethod.SelectedIndex
        With st.HelicalSettings.RiskSettings
            .AmountAndQualityOfGeotechnicalData = TXT_AmountQualityGeotech.Text
            .DesignAdoptedMethod = TXT_DesignAdopt.Text
            .ExperienceWithSimilar = TXT_ExperienceSimilar.Text
            .ExtendGroundInvestigation = TXT_ExtendGroundInv.Text
            .GeologicalComplexity = TXT_GeoComplex.Text
            .LevelOfConstructionControl = TXT_LevelConstructControl.Text
            .LevelOfPerfomanceMonitoringAfterConstruction = TXT_LevelPerformance.Text
            .MethodOfAssesmentGeotechParameters = TXT_MethodAssesmentGEO.Text
            .MethodOfUtilizingInSituAndInstallation = TXT_MethodInsitu.Text
            st.HelicalSettings.PercentTestedPiles = TXT_Percent.Text
            .IsHighRedundancy = CHK_IsHighRedundancy.Checked
        End With
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hiding ends ShowDialog but keeps the controls readable for GetForm.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub
End Class
