Partial Public Class FHWAcleanupMethodsForBorings

    ''' <summary>
    ''' For every design section whose stages hold an axial load test, computes the section's
    ''' geotechnical capacity (CalculateDesignSection, PultGEO or PultGEOtension at the test stage)
    ''' with each boring 1..n in turn and scores it as calculated / measured capacity. The measured
    ''' capacity is the plunging plateau load, or the largest test load when the pile did not plunge
    ''' (LoadTestFittingCalculator.FindUltimatePlateauStart). The boring scoring nearest 1 is
    ''' recommended; FRM_BoringReassignment shows the results and its ReassignmentDecisions are
    ''' applied (AutoApply: no form, the rows the form would pre-check are applied). Sections keep or
    ''' get back their boring, CPT/SPT links and SPT settings, and are recalculated with them.
    ''' FEM (ModelType 1) and non-pile (DaldaDexanalysisMode > 0) sections are skipped.
    ''' </summary>
    Friend Shared Sub ReassignBoringsOnFittness(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal AutoApply As Boolean)
        If P3 Is Nothing OrElse P3.DesignSections Is Nothing OrElse P3.Borings Is Nothing OrElse P3.Borings.Count < 3 OrElse P3.LoadTestRecords Is Nothing Then Exit Sub
        Dim Results As New List(Of BoringAssignmentResult)
        Dim Saved As New Dictionary(Of Integer, Object())
        For iDS As Integer = 0 To P3.DesignSections.GetUpperBound(0)
            Dim DS As MOD_DesignSection.DesignSection = P3.DesignSections(iDS)
            If DS Is Nothing OrElse DS.ModelType = MOD_DesignSection.DesignSection.ModelType_FEM OrElse DS.DaldaDexanalysisMode > 0 OrElse DS.PileSupports.Count = 0 Then Continue For
            Dim iST As Integer = -1, LT As LoadTest = Nothing
            For k As Integer = 0 To DS.GetNumberOfStages()
                Dim j As Integer = DS.Stages(k).LoadTestIndex
                If j < 0 OrElse j > P3.LoadTestRecords.GetUpperBound(0) OrElse P3.LoadTestRecords(j) Is Nothing Then Continue For
                If P3.LoadTestRecords(j).IsLateralLoadTest OrElse P3.LoadTestRecords(j).PY.P Is Nothing Then Continue For
                iST = k : LT = P3.LoadTestRecords(j) : Exit For
            Next
            If LT Is Nothing Then Continue For
            Dim Qtest As Double = MeasuredCapacity(LT)
            If Qtest <= 0 Then Continue For

            Dim HS As Helical_Analysis_Settings = DS.Stages(0).HelicalSettings
            Saved(iDS) = New Object() {DS.BoringIndex, DS.CPTindex, DS.SPTindex, HS.Soil_EstimateE_FromSPT, HS.Soil_EstimateSu_FromSPT, HS.SoilFrictionFromSPT}
            Dim R As New BoringAssignmentResult With {.DesignSectionIndex = iDS, .OriginalBoringIndex = DS.BoringIndex, .NewBoringIndex = DS.BoringIndex}
            For iB As Integer = 1 To P3.Borings.Count - 1
                Dim T As New TestedBoring With {.BoringIndex = iB}
                Try
                    T.MethodUsed = SetSectionBoring(P3, DS, iB)
                    DS.CalculateDesignSection(P3.Soils, iDS, P3)
                    Dim Res As HelicalPileResults = DS.PileSupports(0).MyRes
                    Dim Q() As Double = If(LT.IsTensionTest, Res.PultGEOtension, Res.PultGEO)
                    Dim Qcalc As Double = Math.Abs(Q(Math.Min(iST, Q.GetUpperBound(0))))
                    If Qcalc > 0 AndAlso Not Double.IsNaN(Qcalc) AndAlso Not Double.IsInfinity(Qcalc) Then
                        T.FitnessScore = Qcalc / Qtest
                        T.CalculationSuccessful = True
                    End If
                Catch ex As Exception
                    T.CalculationSuccessful = False
                End Try
                R.TestedBorings.Add(T)
                If T.CalculationSuccessful AndAlso (R.BestFitnessScore <= 0 OrElse Math.Abs(T.FitnessScore - 1) < Math.Abs(R.BestFitnessScore - 1)) Then
                    R.BestFitnessScore = T.FitnessScore : R.NewBoringIndex = iB : R.BestMethod = T.MethodUsed
                End If
            Next
            Results.Add(R)
        Next
        If Results.Count = 0 Then Exit Sub

        Dim Decisions As New Dictionary(Of Integer, Boolean)
        If AutoApply Then
            For Each R As BoringAssignmentResult In Results
                Dim Cur As Double = 0
                For Each T As TestedBoring In R.TestedBorings
                    If T.BoringIndex = R.OriginalBoringIndex AndAlso T.CalculationSuccessful Then Cur = T.FitnessScore
                Next
                Decisions(R.DesignSectionIndex) = R.NewBoringIndex <> R.OriginalBoringIndex AndAlso R.BestFitnessScore >= 0.9 AndAlso R.BestFitnessScore <= 1.1 AndAlso Not (Cur >= 0.9 AndAlso Cur <= 1.1)
            Next
        Else
            Using F As New FRM_BoringReassignment(Results)
                F.AddSelectAllButtons()
                If F.ShowDialog() = System.Windows.Forms.DialogResult.OK Then Decisions = F.ReassignmentDecisions
            End Using
        End If

        For Each R As BoringAssignmentResult In Results
            Dim DS As MOD_DesignSection.DesignSection = P3.DesignSections(R.DesignSectionIndex)
            Dim Go As Boolean = False
            If Decisions IsNot Nothing AndAlso Decisions.TryGetValue(R.DesignSectionIndex, Go) AndAlso Go Then
                SetSectionBoring(P3, DS, R.NewBoringIndex)
            Else
                Dim S() As Object = Saved(R.DesignSectionIndex)
                DS.BoringIndex = CInt(S(0)) : DS.CPTindex = CInt(S(1)) : DS.SPTindex = CInt(S(2))
                With DS.Stages(0).HelicalSettings
                    .Soil_EstimateE_FromSPT = CBool(S(3)) : .Soil_EstimateSu_FromSPT = CBool(S(4)) : .SoilFrictionFromSPT = CInt(S(5))
                End With
            End If
            Try
                DS.CalculateDesignSection(P3.Soils, R.DesignSectionIndex, P3)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Points the section at boring iB with its CPT log or SPT record, as the FHWA import links
    ''' them, and returns the soil source that the capacity will use.
    ''' </summary>
    Private Shared Function SetSectionBoring(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef DS As MOD_DesignSection.DesignSection, ByVal iB As Integer) As String
        Dim BName As String = P3.Borings(iB).Name
        Dim HS As Helical_Analysis_Settings = DS.Stages(0).HelicalSettings
        DS.BoringIndex = iB
        DS.CPTindex = -1 : DS.SPTindex = -1
        HS.Soil_EstimateE_FromSPT = False : HS.Soil_EstimateSu_FromSPT = False : HS.SoilFrictionFromSPT = 0
        If BName IsNot Nothing AndAlso BName.StartsWith("CPT") AndAlso P3.CPTlogs IsNot Nothing Then
            DS.CPTindex = MOD_ImportCPT.CPTlog.ReturnIndexFromName(P3.CPTlogs, BName, True)
            If DS.CPTindex >= 0 Then
                Select Case HS.CPT_fsSideMethod
                    Case Helical_Analysis_Settings.CPT_fsSideMethod_EslamiFellenius : Return "CPT-ESLAMI"
                    Case Helical_Analysis_Settings.CPT_fsSideMethod_LCPC, Helical_Analysis_Settings.CPT_fsSideMethod_LPC : Return "CPT-LCPC"
                    Case Helical_Analysis_Settings.CPT_fsSideMethod_EC7 : Return "CPT-EC7"
                    Case Else : Return "CPT"
                End Select
            End If
        End If
        If P3.SPT_Records IsNot Nothing AndAlso P3.SPT_Records.Count > 0 Then
            Dim iSPT As Integer = SPT_Record.ReturnIndexFromName(P3.SPT_Records, BName, True)
            If iSPT > 0 Then
                DS.SPTindex = iSPT
                HS.Soil_EstimateE_FromSPT = True : HS.Soil_EstimateSu_FromSPT = True : HS.SoilFrictionFromSPT = 3
                Return "SPT"
            End If
        End If
        Return "Description"
    End Function

    ''' <summary>Measured axial capacity of a test: the plunging plateau load, else the largest load applied.</summary>
    Private Shared Function MeasuredCapacity(ByRef LT As LoadTest) As Double
        Dim Pmax As Double = 0
        For Each p As Double In LT.PY.P
            Pmax = Math.Max(Pmax, Math.Abs(p))
        Next
        Try
            Dim PI As MOD_FitSettlementAnalysis.LoadTestFittingCalculator.PlateauInfo = MOD_FitSettlementAnalysis.LoadTestFittingCalculator.FindUltimatePlateauStart(LT.PY)
            If PI.IsPlunging AndAlso Math.Abs(PI.UltimateLoad) > 0 Then Return Math.Abs(PI.UltimateLoad)
        Catch ex As Exception
        End Try
        Return Pmax
    End Function

End Class
