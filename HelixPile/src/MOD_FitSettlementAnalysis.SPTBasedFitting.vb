Imports System.Runtime.InteropServices
Imports Clipper2Lib
Imports DeepEx


Partial Module MOD_FitSettlementAnalysis

    Partial Public Class LoadTestFittingCalculator

#Region "Parameters for Fitting algorithm"

#Region "Settlement Curve Fitting"

        ''' <summary>
        ''' Evaluates fitness using SPT parameters by:
        ''' 1. Copying the soil layers and applying the stage's side friction angle
        ''' 2. Running CalculateSupportCapacities 
        ''' 3. Running PerformSettlementAnalysis
        ''' 4. Comparing resulting PYresponse vs experimental PYsettlement
        ''' </summary>
        Private Function EvaluateSPTFitness(ByRef P3 As Project3D_Deep,
                                            ByVal sptParams As SPTOptimizationParameters,
                                            ByVal PYsettlement As PYresponse,
                                            ByVal SP As Helical_Pile,
                                            ByRef DS As DesignSection,
                                            ByVal MyST As Helical_Analysis_Settings,
                                            ByVal RES As HelicalPileResults,
                                            ByVal stageNum As Integer,
                                            ByRef myCalc As PileAnalysisCalculator,
                                            ByVal originalSoils As List(Of Soil),
                                            ByRef currentRatio As Double,
                                            ByRef IsPlungingFailure As Boolean) As Double
            Try
                ' 1. Apply the side friction angle for the stage
                DS.Stages(stageNum).HelicalSettings.PHI_SIDE_LOADTESTFIT = sptParams.PHI_SIDE(stageNum)

                ' Copy the original soil layers
                Dim updatedSoils As New List(Of Soil)
                ' Each evaluation builds its own list, and the analyses below receive updatedSoils
                ' rather than originalSoils.
                Soil.CopyArray(originalSoils, updatedSoils, True, True)

                ' 2. Set up analysis settings
                Dim numberOfStages = DS.GetNumberOfStages
                Dim MySTs As New List(Of Helical_Analysis_Settings)
                ' The upper bound is inclusive, giving one settings object per stage index 0 to
                ' numberOfStages, so MySTs(stageNum) lines up with DS.Stages(stageNum).
                For iSt = 0 To numberOfStages
                    Dim st = New Helical_Analysis_Settings(DS.ProjectInfo)
                    DS.Stages(iSt).HelicalSettings.CopyTo(st, DS.ProjectInfo)
                    ' Only the capacity and settlement analyses run, since the score reads only
                    ' PultGEO and PYresponse.
                    st.PerformTorqueAnalysis = False
                    st.TorqueFactorProfile = 0
                    st.PerformDepthAnalysis = False
                    st.mTipBaseResistance = sptParams.mTipBaseResistance
                    st.mTipElasticResponse = sptParams.mTipElasticResponse
                    MySTs.Add(st)
                Next
                ' Replaces the settings just built for the fitted stage with the caller's MyST, so
                ' whatever CopyTo carries from MyST takes precedence over the loop's values for
                ' that stage only.
                MyST.CopyTo(MySTs(stageNum), DS.ProjectInfo)

                ' Initialize results
                Dim P As New Boring(False, False)
                ' The analyses get a separate Boring instance instead of the project's boring
                ' entry.
                P3.Borings(DS.BoringIndex).CopyTo(P, False, False)

                ' 3. Run CalculateSupportCapacities with updated soil layers
                myCalc.InitializeResultsetc(SP, RES, DS)
                myCalc.CalculateSupportCapacities(DS, SP, updatedSoils, RES.MyXML, RES, P,
                                                  numberOfStages, MySTs, False, Nothing, Nothing, P3, True, True)

                ' 4. Run PerformSettlementAnalysis to generate PYresponse curve
                myCalc.PerformSettlementAnalysis(updatedSoils, SP, DS, MySTs, RES, True, P3)

                ' Get ranges for plunging check
                Dim PQ1 As Double = RES.PultGEO(stageNum)
                Dim min_pult = 0.15
                ' Any unit system ordered after SI in eUnitSystem takes the scaled threshold; SI
                ' uses 0.15 as the minimum ultimate load passed to the plunging check.
                If DS.ProjectInfo.UnitSystem > eUnitSystem.SI Then min_pult = 0.0035 * DS.ProjectInfo.ConvLD

                ' Calculate settlement fitness error (not SPT fitness error)
                EvaluateSPTFitness = CalculateSettlementFitness(RES.PYresponse(stageNum), PYsettlement, stageNum, currentRatio, IsPlungingFailure, PQ1, min_pult, Nothing, Nothing, 0.03)

            Catch ex As Exception
                Console.WriteLine("SPT fitness evaluation failed: " & ex.Message)
                ' The -1 ratio together with Double.MaxValue marks a failed candidate, which ranks
                ' it below any evaluation that completed.
                currentRatio = -1
                Return Double.MaxValue
            End Try
        End Function

        ''' <summary>
        ''' Apply SPT-based parameters to the stage settings and return a copy of the soil layers.
        ''' </summary>
        Private Function ApplySPTParameters(ByVal bestParams As SPTOptimizationParameters,
                                           ByVal originalSoils As List(Of Soil),
                                           ByVal DS As DesignSection,
                                           ByVal stageNum As Integer,
                                           ByVal SP As Helical_Pile,
                                           ByVal MyST As Helical_Analysis_Settings) As List(Of Soil)

            ' Set side friction angle and tip response parameters
            DS.Stages(stageNum).HelicalSettings.PHI_SIDE_LOADTESTFIT = bestParams.PHI_SIDE(stageNum)
            ' These writes go into the caller's MyST and DS objects, so the best parameters stay
            ' applied after this function returns.
            MyST.mTipBaseResistance = bestParams.mTipBaseResistance
            MyST.mTipElasticResponse = bestParams.mTipElasticResponse

            ' Copy the original soils
            Dim updatedSoils As New List(Of Soil)
            Soil.CopyArray(originalSoils, updatedSoils, True, True)

            Return updatedSoils

        End Function

        ''' <summary>
        ''' Performs SPT-based soil fitting when SPT data is available
        ''' </summary>
        ''' <remarks>Falls back to regular soil parameter fitting when no SPT data is available or SPT fitting fails</remarks>
        Private Function PerformSPTBasedFitting(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep,
                                           ByRef g As GeneticParametersSettlementAnalysis) As List(Of Soil)

            ' Returns Nothing before any fitting when there are no records or the stage's test
            ' index is outside the record array.
            If LoadTestRecords() Is Nothing Then Return Nothing
            If DS.Stages(MyN).LoadTestIndex < 0 Then Return Nothing
            If DS.Stages(MyN).LoadTestIndex > LoadTestRecords.GetUpperBound(0) Then Return Nothing

            ' Check if SPT data is available
            If DS.SPTindex < 0 OrElse DS.SPTindex >= P3.SPT_Records.Count Then
                Console.WriteLine("No SPT data available for SPT-based fitting")
                ' Without an SPT record in range, the general soil fitting runs instead.
                Return PerformFitForStage(DS, MyN, P3, g)
            End If

            Console.WriteLine("Using SPT data from record index: " & DS.SPTindex)

            ' Get pile elevation and capacity estimate
            Dim zEstimate As Double = DS.PileSupports(0).Z - DS.PileSupports(0).Lfree - DS.PileSupports(0).Lfix

            ' Get settlement curve based on curve type
            Dim PYsettlement As New PYresponse
            Dim testIdx As Integer = DS.Stages(MyN).LoadTestIndex
            ' Reset before fitting so the best ratio reported belongs to this stage; -1 matches
            ' the failure value used for currentRatio.
            g.BestRatioFitted = -1.0

            ' With no Case Else, any other curve type leaves PYsettlement as the empty instance
            ' created above.
            Select Case g.SETTLEMENT_CURVE_TYPE
                Case 0 ' Envelope of the test curve
                    PYsettlement = LoadTestRecords(testIdx).ExtractEnvelopeWithMaxSettlement(5)
                Case 1 ' Virgin curve
                    PYsettlement = LoadTestRecords(testIdx).ExtractVirginCurve
                Case 2 ' Creep
                    Console.WriteLine("Curve type 2 not supported for SPT fitting")
                    Return Nothing
            End Select

            ' Set up calculator and settings
            Dim myCalc As New PileAnalysisCalculator
            Dim SP As Helical_Pile
            Dim MySTs As New Helical_Analysis_Settings
            DS.Stages(MyN).HelicalSettings.CopyTo(MySTs, DS.ProjectInfo)
            MySTs.PerformSettlementAnalysis = True
            MySTs.Settlement_Ymax = Array_FindMax(PYsettlement.y)
            Dim RES As New HelicalPileResults

            ' Create soils array
            Dim currentSoils As New List(Of Soil)
            Soil.CopyArray(P3.Soils, currentSoils, True, True)

            ' Create boring reference
            Dim P As New Boring(False, False)
            P3.Borings(DS.BoringIndex).CopyTo(P, False, False)

            ' Any exception during SPT fitting also falls back to general fitting, which itself
            ' returns Nothing on failure.
            Try
                ' Call the SPT-based fitting method
                Console.WriteLine("Starting SPT parameter optimization...")
                Return FitSPTParametersCascaded(zEstimate, PYsettlement, myCalc, P3, P, DS, DS.PileSupports(0).MyPile, MySTs, currentSoils, RES, MyN, g)

            Catch ex As Exception
                Console.WriteLine("SPT fitting failed: " & ex.Message)
                ' Fall back to regular fitting methods
                Console.WriteLine("Falling back to regular soil parameter fitting")
                Return PerformFitForStage(DS, MyN, P3, g)
            End Try

        End Function

        ''' <summary>
        ''' General soil fitting for one stage. Returns Nothing when records are missing, the test
        ''' index is out of range, the curve type is creep, or fitting throws.
        ''' </summary>
        Public Function PerformFitForStage(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, ByRef g As GeneticParametersSettlementAnalysis) As List(Of Soil)
            If LoadTestRecords() Is Nothing Then Return Nothing
            If DS.Stages(MyN).LoadTestIndex < 0 Then Return Nothing
            If DS.Stages(MyN).LoadTestIndex > LoadTestRecords.GetUpperBound(0) Then Return Nothing

            Dim zEstimate As Double = DS.PileSupports(0).Z - DS.PileSupports(0).Lfree - DS.PileSupports(0).Lfix

            Dim PYsettlement As New PYresponse
            Dim testIdx As Integer = DS.Stages(MyN).LoadTestIndex
            g.BestRatioFitted = -1.0 'initialize global value to track best ratio achieved 

            'we need to build the load settlement curve for the case where we define it as the virgin curve... or allowable load...
            Select Case g.SETTLEMENT_CURVE_TYPE
                Case 0 'as provided by the test curve 
                    PYsettlement = LoadTestRecords(testIdx).ExtractEnvelopeWithMaxSettlement(5)
                Case 1 'virgin curve as perfromed in LoadTest_Analyses Class
                    PYsettlement = LoadTestRecords(testIdx).ExtractVirginCurve
                Case 2 ' creep
                    Return Nothing
            End Select

            Dim myCalc As New PileAnalysisCalculator
            Dim SP As Helical_Pile
            Dim MySTs As New Helical_Analysis_Settings
            DS.Stages(MyN).HelicalSettings.CopyTo(MySTs, DS.ProjectInfo)
            MySTs.PerformSettlementAnalysis = True
            MySTs.Settlement_Ymax = Array_FindMax(PYsettlement.y)
            Dim RES As New HelicalPileResults

            Dim currentSoils As New List(Of Soil)
            Soil.CopyArray(P3.Soils, currentSoils, True, True)

            Dim zmin As Integer = 0
            Dim P As New Boring(False, False)
            P3.Borings(DS.BoringIndex).CopyTo(P, False, False)
            Dim IsCustomLineModeON As Boolean = DS.UseCustomLineMode
            ' Every exception is swallowed here, so callers must treat Nothing as a failed fit.
            Try
                Return FitSoilsToSettlementCurve(zEstimate, PYsettlement, myCalc, P3, P, DS, DS.PileSupports(0).MyPile, MySTs, currentSoils, RES, MyN, g.EnableResidualStrengths, False, g)
            Catch ex As Exception
                Console.WriteLine("Soil fitting failed: " & ex.Message)
                zmin = zmin
            End Try
            Return Nothing
        End Function

#End Region
#End Region

    End Class

End Module
