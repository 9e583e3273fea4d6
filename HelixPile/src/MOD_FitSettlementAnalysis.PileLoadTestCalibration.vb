Imports System.Drawing.Drawing2D

Imports GMap.NET.WindowsForms.Markers
Imports MathNet.Numerics.Interpolation

Imports ZedGraph

Partial Module MOD_FitSettlementAnalysis

    Partial Public Class PileLoadTestCalibration

        ''' <summary>
        ''' Builds one tip adjustment for a soil layer. Exactly one parameter is changed per
        ''' call: the strength factor or the stiffness factor, never both. The factor that is
        ''' not chosen is discarded.
        ''' </summary>
        Private Function CreateTipAdjustment(soilIndex As Integer, strengthAdj As Double, stiffnessAdj As Double, result As CalibrationResult) As SoilAdjustment

            Dim adjustment As SoilAdjustment
            adjustment = New SoilAdjustment()
            adjustment.SoilIndex = soilIndex
            adjustment.SoilZone = "tip"

            ' Plunging is checked first, so a pile that plunges always gets a strength
            ' adjustment, whatever its slope ratio.
            If result.IsPlunging Then

                adjustment.Parameter = "Su/RockQu"
                adjustment.AdjustmentFactor = strengthAdj
                adjustment.Reason = "Ultimate bearing capacity mismatch"

            ElseIf Math.Abs(result.SlopeRatio - 1.0) > 0.1 Then

                ' Stiffness is adjusted only when the slope ratio is outside 0.9 to 1.1. For
                ' example, a ratio of 1.25 selects E, while 1.08 does not. A NaN ratio fails
                ' the comparison and so falls through to the strength branch.
                adjustment.Parameter = "E"
                adjustment.AdjustmentFactor = stiffnessAdj
                adjustment.Reason = "Tip mobilization rate mismatch"

            Else

                ' Here the slopes agree within 10%, yet the result still needs correcting, so
                ' the tip strength is scaled.
                adjustment.Parameter = "Su/RockQu"
                adjustment.AdjustmentFactor = strengthAdj
                adjustment.Reason = "Tip bearing response mismatch"

            End If

            Return adjustment

        End Function

        Private Structure AdjustmentVector

            Public PrimaryZone As String      ' Shaft or Tip
            Public ShaftWeight As Double      ' Importance of shaft
            Public TipWeight As Double        ' Importance of tip
            Public StrengthAdjustment As Double  ' Suggested Su modifier
            Public StiffnessAdjustment As Double ' Suggested E modifier

        End Structure

        ''' <summary>
        ''' A container for results from a load test calibration.
        ''' </summary>
        Public Structure CalibrationResult

            ''' <param name="Fitness">Overall fitness (0 to 1)</param>
            Public Fitness As Double
            ''' <param name="Error_50">Error at 50% ultimate load (0 to 1)</param>
            Public Error_50 As Double
            ''' <param name="Error_75">Error at 75% ultimate load (0 to 1)</param>
            Public Error_75 As Double
            ''' <param name="Error_100">Error at ultimate load (0 to 1)</param>
            Public Error_100 As Double
            ''' <param name="SlopeRatio">Ratio of FE slope to load test slope</param>
            Public SlopeRatio As Double
            ''' <param name="IsPlunging">Does the FE pile plunge to the assumed ultimate load?</param>
            Public IsPlunging As Boolean
            ''' <param name="PrimaryIssue">Human-readable description of the result's issue.</param>
            Public PrimaryIssue As String
            ''' <param name="RecommendedAdjustments">Recommended adjustments to fix the issue.</param>
            Public RecommendedAdjustments As List(Of SoilAdjustment)

        End Structure

        ''' <summary>
        ''' A recommended adjustment to a soil parameter.
        ''' </summary>
        Public Structure SoilAdjustment

            Public SoilIndex As Integer
            Public SoilZone As String
            Public Parameter As String
            Public AdjustmentFactor As Double
            Public Reason As String

        End Structure

    End Class

    Public Structure LoadTestPoint

        Public Displacement As Double
        Public Load As Double

    End Structure

End Module
