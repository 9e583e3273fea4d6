Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Collections.Generic
Imports System.Linq

Partial Module MOD_FitSettlementAnalysis


    ''' <summary>
    ''' Calculator for fitting geotechnical parameters to load test data
    ''' Implements iterative residual minimization algorithm
    ''' </summary>
    Partial Public Class LoadTestFittingCalculator

#Region "SPTOptimizationParameters Class"
        ''' <summary>
        ''' Container for SPT optimization parameters
        ''' </summary>
        Partial Public Class SPTOptimizationParameters

            Public Sub New(ByVal numStages As Integer)
                mTipBaseResistance = 1.0
                mTipElasticResponse = 1.0
                ' ReDim gives numStages + 1 slots, indexed 0 to numStages, all starting at the
                ' neutral multiplier 1.0.
                ReDim PHI_SIDE(numStages)
                For i As Integer = 0 To numStages
                    PHI_SIDE(i) = 1.0
                Next

                SoilAdjustments = New List(Of Soil)
            End Sub

            Public Function Clone() As SPTOptimizationParameters
                ' Length - 1 converts the slot count back to the numStages argument, so the copy
                ' has the same number of slots.
                Dim copy As New SPTOptimizationParameters(PHI_SIDE.Length - 1)
                For i As Integer = 0 To PHI_SIDE.Length - 1
                    copy.PHI_SIDE(i) = PHI_SIDE(i)
                Next
                copy.mTipBaseResistance = mTipBaseResistance
                copy.mTipElasticResponse = mTipElasticResponse
                For Each adj In SoilAdjustments
                    copy.SoilAdjustments.Add(adj.Clone(False, False))
                Next
                Return copy
            End Function

            Public Function IsValid() As Boolean
                ' Check multipliers are in valid range
                For i As Integer = 0 To PHI_SIDE.Length - 1
                    ' This 0.3 to 2.0 range must match ClampToValidRange. A NaN multiplier passes
                    ' both checks, because every comparison with NaN is False.
                    If PHI_SIDE(i) < 0.3 OrElse PHI_SIDE(i) > 2.0 Then
                        Return False
                    End If
                Next

                If mTipBaseResistance < 0.3 OrElse mTipBaseResistance > 2.0 Then
                    Return False
                End If

                If mTipElasticResponse < 0.3 OrElse mTipElasticResponse > 2.0 Then
                    Return False
                End If

                Return True
            End Function

            Public Sub ClampToValidRange()
                For i As Integer = 0 To PHI_SIDE.Length - 1
                    ' Math.Min and Math.Max return NaN when given NaN, so NaN values survive
                    ' clamping.
                    PHI_SIDE(i) = Math.Max(0.3, Math.Min(2.0, PHI_SIDE(i)))
                Next

                mTipBaseResistance = Math.Max(0.3, Math.Min(2.0, mTipBaseResistance))
                mTipElasticResponse = Math.Max(0.3, Math.Min(2.0, mTipElasticResponse))
            End Sub

        End Class
#End Region


#Region "Results Classes"

        ''' <summary>
        ''' Results from CPT optimization
        ''' </summary>
        Private Class CPTOptimizationResults
            Public Property BestCPT As Double
            Public Property BestPHI As Double
            Public Property BestRatio As Double
            Public Property BestFitness As Double
            Public Property InitialRatio As Double
            Public Property RatioImprovement As Double
            Public Property EvaluationCount As Integer
        End Class

        ''' <summary>
        ''' Results from SPT optimization
        ''' </summary>
        Private Class SPTOptimizationResults
            Public Property BestPHI As Double
            Public Property BestTipBase As Double
            Public Property BestTipElastic As Double
            Public Property BestRatio As Double
            Public Property BestFitness As Double
            Public Property InitialRatio As Double
            Public Property RatioImprovement As Double
            Public Property EvaluationCount As Integer
        End Class
#End Region

#Region "Fitness Evaluation Structures"

        ''' <summary>
        ''' Comprehensive fitness evaluation result for progressive optimization
        ''' </summary>
        Public Structure FitnessResult
            Public Fitness As Double
            Public Error_50 As Double
            Public Error_75 As Double
            Public Error_100 As Double
            Public StiffnessRatio As Double
            Public IsPlunging As Boolean
            Public PassedEndPointConstraint As Boolean
            Public DiagnosticMessage As String
            Public MatchPoints As List(Of MatchPoint)
        End Structure

        ''' <summary>
        ''' Initial fitness evaluation result
        ''' </summary>
        Public Structure InitialFitnessEvaluation
            Public CapacityRatio As Double
            Public SettlementError As Double
            Public SlopeError As Double
            Public NeedsSofter As Boolean
            Public NeedsStiffer As Boolean
            Public NeedsStronger As Boolean
            Public NeedsWeaker As Boolean
        End Structure

        ''' <summary>
        ''' Represents a matched pair of actual and predicted load test points
        ''' </summary>
        Public Structure MatchPoint
            Public Settlement As Double
            Public ActualLoad As Double
            Public PredictedLoad As Double
            Public MyError As Double
            Public Weight As Double
            Public Description As String
        End Structure

        ''' <summary>
        ''' Represents detected plateau in plunging failure
        ''' </summary>
        Public Structure PlateauInfo
            Public PlateauStartIndex As Integer
            Public PlateauStartSettlement As Double
            Public PlateauEndSettlement As Double
            Public UltimateLoad As Double
            Public PlateauSettlementRange As Double
            Public IsPlunging As Boolean
            Public NumberOfPointsInPlateau As Integer
        End Structure

#End Region


    End Class


#Region "Load Test Calibration Class"


    '=====================================
    ' Enhanced LoadTestCalibration Class for HatchJob Compatibility
    ' Provides clean interface for HatchJob.vb Vb_FindSoilPropertiesForFitting
    ' Converts calibration results to HatchJob SoilAdjustment format
    '=====================================
    Partial Public Class PileLoadTestCalibration


        ' Core properties for calibration tolerance
        Public Property ConservativeSlopeTolerance As Double = 0.05
        Public Property NonConservativeSlopeTolerance As Double = 0.03
        Public Property EndPointAccuracyRequired As Double = 0.96
        Public Property PlungingThreshold As Double = 0.1

        ' Weight constants
        Private Const WEIGHT_50_PLUNGING As Double = 0.4
        Private Const WEIGHT_75_PLUNGING As Double = 0.2
        Private Const WEIGHT_100_PLUNGING As Double = 0.4

        Private Const WEIGHT_50_NONPLUNGING As Double = 0.333
        Private Const WEIGHT_75_NONPLUNGING As Double = 0.333
        Private Const WEIGHT_100_NONPLUNGING As Double = 0.333
        Private Const WEIGHT_SLOPE As Double = 0.15


#Region "HatchJob Interface Methods"

        ''' <summary>
        ''' Calculates calibration metrics for a given helical pile and load test data
        ''' Returns calibration results including plunging classification and fitness score
        ''' </summary>
        Public Function CalibrateLoadTest(actualTest As List(Of LoadTestPoint), predictedTest As List(Of LoadTestPoint), SP As Helical_Pile, MyB As Boring) As CalibrationResult

            ' Step 1: Initialize result structure
            Dim result As New CalibrationResult()
            ' The list is set here so the early endpoint return still hands back an empty,
            ' non-null list.
            result.RecommendedAdjustments = New List(Of SoilAdjustment)()

            ' Step 2: Classify plunging failure
            result.IsPlunging = IsPlungingFailure(actualTest)

            ' Step 3: Calculate load ratio errors at percentiles
            Dim actualLoad_50 As Double = GetLoadAtPercentage(actualTest, 0.5)
            Dim actualLoad_75 As Double = GetLoadAtPercentage(actualTest, 0.75)
            Dim actualLoad_100 As Double = GetLoadAtPercentage(actualTest, 1.0)

            Dim predictedLoad_50 As Double = GetLoadAtPercentage(predictedTest, 0.5)
            Dim predictedLoad_75 As Double = GetLoadAtPercentage(predictedTest, 0.75)
            Dim predictedLoad_100 As Double = GetLoadAtPercentage(predictedTest, 1.0)

            ' Each error is relative to the measured load. A zero measured load at that index
            ' gives an infinite or NaN error.
            result.Error_50 = (predictedLoad_50 - actualLoad_50) / actualLoad_50
            result.Error_75 = (predictedLoad_75 - actualLoad_75) / actualLoad_75
            result.Error_100 = (predictedLoad_100 - actualLoad_100) / actualLoad_100

            ' Step 4: Calculate fitness score based on failure type
            If result.IsPlunging Then
                result.Fitness = CalculatePlungingFitness(result.Error_50, result.Error_75, result.Error_100)
                ' Zero stands for "not computed". DiagnosePrimaryIssue ignores the slope when
                ' IsPlunging is set.
                result.SlopeRatio = 0

            Else
                ' Check if endpoint accuracy constraint violated EARLY (before slope calculations)
                If Math.Abs(result.Error_100) > (1.0 - EndPointAccuracyRequired) Then
                    ' MaxValue ranks this case below every scored fit in any minimum search.
                    result.Fitness = Double.MaxValue
                    result.PrimaryIssue = "endpoint_violation"

                    Return result
                End If

                ' Calculate slope ratio at 85%
                Dim actualSlope As Double = CalculateSlopeAt85Percent(actualTest)
                Dim predictedSlope As Double = CalculateSlopeAt85Percent(predictedTest)
                ' A flat measured slope makes CalculateSlopeAt85Percent return 0, so this ratio
                ' becomes infinite or NaN.
                result.SlopeRatio = predictedSlope / actualSlope
                result.Fitness = CalculateNonPlungingFitness(result.Error_50, result.Error_75, result.Error_100, result.SlopeRatio)
            End If

            ' Step 5: Diagnose primary adjustment issue
            result.PrimaryIssue = DiagnosePrimaryIssue(result.Error_50, result.Error_75, result.Error_100, result.SlopeRatio, result.IsPlunging)

            ' Step 6: Generate comprehensive adjustment recommendations
            result.RecommendedAdjustments = GenerateAdjustmentRecommendations(result, SP, MyB)

            Return result

        End Function

#End Region

#Region "Plunging Failure Classification"

        ''' <summary>
        ''' Determines whether a load test exhibits plunging failure behavior
        ''' Calculates stiffness at beginning and end of load test, returns True if end stiffness / initial stiffness is below PlungingThreshold
        ''' </summary>
        Public Function IsPlungingFailure(testData As List(Of LoadTestPoint)) As Boolean

            ' Calculate stiffness at beginning (0-20% of test)
            Dim initialStiffness As Double = CalculateInitialStiffness(testData)

            ' Calculate stiffness at end (80% of test to last point)
            Dim endStiffness As Double = CalculateEndStiffness(testData)

            ' Classify as plunging if end stiffness / initial stiffness is below PlungingThreshold
            If initialStiffness > 0 Then
                ' With the default 0.1, the end stiffness must be below a tenth of the initial
                ' stiffness. A flat or falling tail returns 0 from CalculateEndStiffness and so
                ' counts as plunging.
                Return (endStiffness / initialStiffness) < PlungingThreshold
            Else
                Return False  ' Cannot determine, default to non-plunging
            End If

        End Function

        Public Function CalculateInitialStiffness(testData As List(Of LoadTestPoint)) As Double
            ' Initial stiffness measured from beginning (0-20% of test)
            ' Find point at approximately 20% of test (end of initial stiffness range)
            Dim initialLoadIndex As Integer = Math.Max(1, CInt(testData.Count * WEIGHT_75_PLUNGING))
            If initialLoadIndex >= testData.Count Then initialLoadIndex = testData.Count - 1

            ' Calculate slope from beginning to 20% point
            Dim deltaLoad As Double = testData(initialLoadIndex).Load - testData(0).Load
            Dim deltaDisp As Double = testData(initialLoadIndex).Displacement - testData(0).Displacement

            If deltaDisp > 0 Then
                Return deltaLoad / deltaDisp
            Else
                Return 0
            End If
        End Function

        Public Function CalculateEndStiffness(testData As List(Of LoadTestPoint)) As Double
            ' End stiffness measured at end of test (80% of test to last point)
            Dim endLoadIndex_85 As Integer = Math.Max(0, Math.Min(testData.Count - 2, CInt(testData.Count * 0.8)))
            Dim endLoadIndex_95 As Integer = testData.Count - 1

            ' Ensure we have valid indices
            If endLoadIndex_95 <= endLoadIndex_85 Then
                Return 0
            End If

            ' Calculate slope over last 20% of test
            Dim deltaLoad As Double = testData(endLoadIndex_95).Load - testData(endLoadIndex_85).Load
            Dim deltaDisp As Double = testData(endLoadIndex_95).Displacement - testData(endLoadIndex_85).Displacement

            If deltaDisp > 0 Then
                Return deltaLoad / deltaDisp
            Else
                Return 0
            End If

        End Function

#End Region

#Region "Load Test Calibration Scoring"

        Private Function CalculateSlopeAt85Percent(testData As List(Of LoadTestPoint)) As Double
            ' Calculate slope over 80%-90% final range (more fault-tolerant)
            Dim startIdx As Integer = CInt(testData.Count * 0.8)
            Dim endIdx As Integer = CInt(testData.Count * 0.9)
            ' Ensure valid range with safety checks
            If endIdx >= testData.Count Then endIdx = testData.Count - 1
            ' For very short lists, the clamps force a window of one step ending at the last
            ' point. A single point gives zero displacement and returns 0.
            If startIdx >= endIdx Then startIdx = endIdx - 1
            If startIdx < 0 Then startIdx = 0

            Dim deltaLoad As Double = testData(endIdx).Load - testData(startIdx).Load
            Dim deltaDisp As Double = testData(endIdx).Displacement - testData(startIdx).Displacement

            If deltaDisp > 0 Then
                Return deltaLoad / deltaDisp
            Else
                Return 0
            End If

        End Function

        Private Function CalculatePlungingFitness(error_50 As Double, error_75 As Double, error_100 As Double) As Double

            ' For plunging failures, weight the 50% and 100% points higher, sum of squares
            Return (WEIGHT_50_PLUNGING * error_50 * error_50) +
               (WEIGHT_75_PLUNGING * error_75 * error_75) +
               (WEIGHT_100_PLUNGING * error_100 * error_100)

        End Function

        Private Function CalculateNonPlungingFitness(error_50 As Double, error_75 As Double, error_100 As Double, slopeRatio As Double) As Double
            ' First calculate the standard sum of squares fitness
            Dim sumOfSquaresFitness As Double = (WEIGHT_50_NONPLUNGING * error_50 * error_50) +
                                         (WEIGHT_75_NONPLUNGING * error_75 * error_75) +
                                         (WEIGHT_100_NONPLUNGING * error_100 * error_100)

            ' Calculate slope penalty
            Dim slopePenalty As Double = CalculateSlopePenalty(slopeRatio)

            ' Weight the slope penalty by 15% and add it to the sum of squares fitness
            Return sumOfSquaresFitness + (WEIGHT_SLOPE * slopePenalty)
        End Function

        Private Function CalculateSlopePenalty(slopeRatio As Double) As Double
            ' Heavy penalty for going beyond non-conservative tolerance
            If slopeRatio > 1.0 + NonConservativeSlopeTolerance Then
                Dim excess As Double = slopeRatio - (1.0 + NonConservativeSlopeTolerance)
                Return 10.0 * excess * excess  ' Heavy penalty coefficient
                ' Lighter penalty for staying below conservative tolerance
            ElseIf slopeRatio < 1.0 - ConservativeSlopeTolerance Then
                Dim deficit As Double = (1.0 - ConservativeSlopeTolerance) - slopeRatio
                Return 2.0 * deficit * deficit  ' Lighter penalty coefficient
            Else
                ' No penalty within acceptable range
                Return 0.0
            End If
        End Function


#End Region

#Region "Plunging Failure Helper"

        Private Function GetLoadAtPercentage(testData As List(Of LoadTestPoint), percentage As Double) As Double
            ' CInt rounds half to even. With 10 points, 0.5 gives index 5, 0.75 gives CInt(7.5) =
            ' 8, and 1.0 gives 10, which is clamped to 9. An empty list clamps to index 0 and
            ' throws.
            Dim index As Integer = CInt(testData.Count * percentage)
            If index >= testData.Count Then index = testData.Count - 1
            If index < 0 Then index = 0
            Return testData(index).Load
        End Function

        Private Function GetDisplacementAtPercentage(testData As List(Of LoadTestPoint), percentage As Double) As Double
            Dim index As Integer = CInt(testData.Count * percentage)
            If index >= testData.Count Then index = testData.Count - 1
            If index < 0 Then index = 0
            Return testData(index).Displacement
        End Function


        Private Function DiagnosePrimaryIssue(error_50 As Double, error_75 As Double, error_100 As Double, slopeRatio As Double, isPlunging As Boolean) As String
            ' Enhanced diagnosis of adjustment needs based on FitSettlement methodology
            Dim errorThreshold As Double = WEIGHT_SLOPE  ' Consistent with GOOD_FIT_THRESHOLD
            Dim shaftGood As Boolean = Math.Abs(error_50) < errorThreshold
            Dim midGood As Boolean = Math.Abs(error_75) < errorThreshold
            Dim tipGood As Boolean = Math.Abs(error_100) < errorThreshold

            ' Check for slope-related issues (primarily for non-plunging tests)
            If Not isPlunging Then
                ' The symmetric 0.05 band here differs from the 0.95 to 1.03 penalty-free band in
                ' CalculateSlopePenalty.
                Dim slopeGood As Boolean = Math.Abs(slopeRatio - 1.0) < ConservativeSlopeTolerance

                ' Determine primary issue with slope consideration
                If shaftGood And tipGood And slopeGood Then
                    Return "good"  ' No adjustment needed
                ElseIf Not shaftGood And slopeGood Then
                    Return "shaft"  ' Shaft capacity issue
                ElseIf shaftGood And Not slopeGood Then
                    Return "tip"
                Else
                    Return "both"
                End If
            Else
                ' For plunging tests, ignore slope
                ' Determine primary issue by location
                If shaftGood And tipGood Then
                    Return "good"  ' No adjustment needed
                ElseIf Not shaftGood And tipGood Then
                    Return "shaft"  ' Shaft capacity issue (typical for plunging failure)
                ElseIf shaftGood And Not tipGood Then
                    Return "tip"
                Else
                    Return "both"
                End If
            End If

        End Function

#End Region

#Region "Adjustment Generation for HatchJob Integration"

        Private Function GetShaftSoilDistribution(SP As Helical_Pile, MyB As Boring) As Dictionary(Of Integer, Double)
            ' Get distribution of shaft length through different soil layers
            Dim shaftDistribution As New Dictionary(Of Integer, Double)

            ' Each segment is credited in full to the layer at its upper end. Samples start at the
            ' pile head (i = 0) and never reach the tip.
            Dim numSegments As Integer = 20  ' Analyze shaft in 20 segments
            Dim segmentLength As Double = SP.GetLength() / numSegments

            For i As Integer = 0 To numSegments - 1
                ' Elevation drops along the inclined axis, so SP.Z is taken as the head elevation.
                Dim segmentZ As Double = SP.Z - (i * segmentLength * Math.Sin(RAD(SP.Angle)))
                Dim layerIdx As Integer = MyB.LayerIndexAtEL(segmentZ)

                If layerIdx >= 0 And layerIdx < MyB.MyLayers.Count Then
                    ' Lengths are keyed by LayerIndx, not by layer position, so several layers
                    ' sharing one index accumulate into a single entry.
                    Dim layerIndex As Integer = MyB.MyLayers(layerIdx).LayerIndx
                    If shaftDistribution.ContainsKey(layerIndex) Then
                        shaftDistribution(layerIndex) += segmentLength
                    Else
                        shaftDistribution.Add(layerIndex, segmentLength)
                    End If
                End If
            Next

            Return shaftDistribution
        End Function

        Private Function GetTipSoilIndex(SP As Helical_Pile, MyB As Boring) As Integer
            ' Get the soil index at the pile tip
            Dim tipZ As Double = SP.Z - (SP.GetLength() * Math.Sin(RAD(SP.Angle)))
            Dim layerIdx As Integer = MyB.LayerIndexAtEL(tipZ)

            ' LayerIndexAtEL results outside the layer list are treated as "no soil".
            If layerIdx >= 0 And layerIdx < MyB.MyLayers.Count Then
                Return MyB.MyLayers(layerIdx).LayerIndx
            Else
                Return -1  ' Invalid index
            End If
        End Function

        Private Function GenerateAdjustmentRecommendations(result As CalibrationResult, SP As Helical_Pile, MyB As Boring) As List(Of SoilAdjustment)
            Dim adjustments As New List(Of SoilAdjustment)

            ' Step 1: Get directional adjustment vector
            Dim adjVector As AdjustmentVector = GetDirectionalAdjustment(
            result.Error_100, result.Error_75, result.Error_50, result.SlopeRatio)

            ' Step 2: Get soil distribution information
            Dim shaftDistribution As Dictionary(Of Integer, Double) = GetShaftSoilDistribution(SP, MyB)
            Dim tipSoilIndex As Integer = GetTipSoilIndex(SP, MyB)

            ' Step 3: Generate shaft adjustments for each soil layer
            If result.PrimaryIssue = "shaft" Or result.PrimaryIssue = "both" Then
                For Each layerEntry In shaftDistribution
                    ' Calculate weighted adjustment for this soil based on length
                    Dim lengthFraction As Double = layerEntry.Value / SP.GetLength()

                    ' A layer holding 25% of the length, with strength 0.1 and shaft weight 0.7,
                    ' gets 0.1 * 0.25 * 0.7 = 0.0175.
                    Dim shaftAdjustment As SoilAdjustment = CreateShaftAdjustment(
                    layerEntry.Key,
                    adjVector.StrengthAdjustment * lengthFraction * adjVector.ShaftWeight,
                    adjVector.StiffnessAdjustment * lengthFraction * adjVector.ShaftWeight,
                    result)

                    adjustments.Add(shaftAdjustment)
                Next
            End If

            ' Step 4: Generate tip adjustment
            If (result.PrimaryIssue = "tip" Or result.PrimaryIssue = "both") AndAlso tipSoilIndex >= 0 Then
                Dim tipAdjustment As SoilAdjustment = CreateTipAdjustment(
                tipSoilIndex,
                adjVector.StrengthAdjustment * adjVector.TipWeight,
                adjVector.StiffnessAdjustment * adjVector.TipWeight,
                result)

                adjustments.Add(tipAdjustment)
            End If

            Return adjustments

        End Function

        Private Function GetDirectionalAdjustment(capacityError As Double, settlementError As Double, earlyStageError As Double, slopeRatio As Double) As AdjustmentVector
            ' Improved early-stage adjustment determination combining settlement and slope analysis
            Dim result As New AdjustmentVector()

            ' Step 1: Determine shaft vs tip focus 
            If Math.Abs(earlyStageError) > Math.Abs(capacityError) * 1.5 Then
                ' Significant early stage error indicates shaft dominance
                result.PrimaryZone = "shaft"
                result.ShaftWeight = 0.7
                result.TipWeight = 0.3
            Else
                result.PrimaryZone = "tip"
                result.ShaftWeight = 0.3
                result.TipWeight = 0.7
            End If

            ' Step 2: Determine adjustment direction and parameters
            If capacityError > 0 And settlementError > 0 Then
                ' Over capacity, overpredicting settlement - make softer and weaker
                result.StrengthAdjustment = -0.1
                result.StiffnessAdjustment = -0.1
            ElseIf capacityError < 0 And settlementError > 0 Then
                ' Under capacity, under predicting settlement - make stronger but softer
                result.StrengthAdjustment = WEIGHT_SLOPE
                result.StiffnessAdjustment = 0.05
            ElseIf capacityError < 0 And settlementError < 0 Then
                ' Under capacity, under predicting settlement - make stronger, stiffer
                result.StrengthAdjustment = 0.1
                result.StiffnessAdjustment = 0.1
            ElseIf capacityError > 0 And settlementError < 0 Then

                ' Capacity is over-predicted with a negative 75% error, so stiffness is cut three
                ' times as much as strength.
                result.StrengthAdjustment = -0.05
                result.StiffnessAdjustment = -0.15
            End If

            Return result
        End Function

        Private Function CreateShaftAdjustment(soilIndex As Integer, strengthAdj As Double, stiffnessAdj As Double, result As CalibrationResult) As SoilAdjustment
            ' Create shaft adjustment with correct parameter name
            Dim adjustment As New SoilAdjustment()
            adjustment.SoilIndex = soilIndex
            adjustment.SoilZone = "shaft"

            ' Choose primary parameter to adjust based on strength vs stiffness
            If Math.Abs(strengthAdj) > Math.Abs(stiffnessAdj) Then
                adjustment.Parameter = "Su/c"
                adjustment.AdjustmentFactor = strengthAdj
                adjustment.Reason = "Shaft resistance mismatch at 50% load"
            Else
                adjustment.Parameter = "E"
                adjustment.AdjustmentFactor = stiffnessAdj
                adjustment.Reason = "Shaft stiffness mismatch in early loading"
            End If

            Return adjustment
        End Function

#End Region ' end HatchJob integration

    End Class ' End PileLoadTestCalibration

#End Region

End Module
