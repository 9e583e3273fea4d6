' Holds nine risk-factor scores for a pile design, each scored from 1 to 5, along with a method
' selector and a redundancy flag. When the AS 2159-2009 method is selected,
' Return_AverageRiskRating combines the nine scores into a weighted average. PHI_gb_AS2159 then
' maps that average and the redundancy flag to a resistance factor. Return_RiskDescription turns a
' score into a word band, and GenerateTable and EmbedTable use it to lay the factors out as
' two-column text. WriteToXML, ReadFromXML and Clone each handle the same eleven fields, so a new
' field must be added to all three.
Option Explicit On
Imports System.Xml
Module MOD_RiskRatingClass
    Public Class PileRiskRating
        ''' <summary>
        ''' Expected to hold RiskMethod_None or Risk_Method_AS2159_2009; any other value gives an
        ''' empty description and an average of -1.
        ''' </summary>
        Public RiskMethod As Integer
        Public Const RiskMethod_None As Integer = 0
        Public Const Risk_Method_AS2159_2009 As Integer = 1
        Public IsHighRedundancy As Boolean
        ''' <summary>
        ''' With these defaults the weighted average is 47.5 / 14.5, about 3.28, which is "Moderate"
        ''' and gives a resistance factor of 0.56 with high redundancy or 0.48 without.
        ''' </summary>
        Public GeologicalComplexity As Double = 3
        Public ExtendGroundInvestigation As Double = 3
        Public AmountAndQualityOfGeotechnicalData As Double = 5
        Public ExperienceWithSimilar As Double = 3
        Public MethodOfAssesmentGeotechParameters As Double = 3
        Public DesignAdoptedMethod As Double = 2
        Public MethodOfUtilizingInSituAndInstallation As Double = 3
        Public LevelOfConstructionControl As Double = 3
        Public LevelOfPerfomanceMonitoringAfterConstruction As Double = 5
        ''' <summary>
        ''' The default of -1 means "use RiskMethod"; any value of zero or more replaces it, so
        ''' passing 0 forces "Not selected" even when RiskMethod is set.
        ''' </summary>
        Public Function ReturnDescription(Optional ByVal OverrideMethod As Integer = -1) As String
            Dim Method As Integer
            Method = RiskMethod
            If OverrideMethod >= 0 Then
                Method = OverrideMethod
            End If
            Select Case Method
                Case RiskMethod_None
                    ReturnDescription = "Not selected"
                Case Risk_Method_AS2159_2009
                    ReturnDescription = "AS 2159-2009"
                Case Else
                    ReturnDescription = ""
            End Select
        End Function
        ''' <summary>
        ''' Every field is a value type, so the copy shares no state with the original and can be
        ''' edited independently.
        ''' </summary>
        Public Function Clone() As PileRiskRating
            Clone = New PileRiskRating
            Clone.RiskMethod = Me.RiskMethod
            Clone.IsHighRedundancy = Me.IsHighRedundancy
            Clone.GeologicalComplexity = Me.GeologicalComplexity
            Clone.ExtendGroundInvestigation = Me.ExtendGroundInvestigation
            Clone.AmountAndQualityOfGeotechnicalData = Me.AmountAndQualityOfGeotechnicalData
            Clone.ExperienceWithSimilar = Me.ExperienceWithSimilar
            Clone.MethodOfAssesmentGeotechParameters = Me.MethodOfAssesmentGeotechParameters
            Clone.DesignAdoptedMethod = Me.DesignAdoptedMethod
            Clone.MethodOfUtilizingInSituAndInstallation = Me.MethodOfUtilizingInSituAndInstallation
            Clone.LevelOfConstructionControl = Me.LevelOfConstructionControl
            Clone.LevelOfPerfomanceMonitoringAfterConstruction = Me.LevelOfPerfomanceMonitoringAfterConstruction
        End Function

        ''' <summary>
        ''' Returns -1 as a "no rating" value for every method except AS 2159-2009. A -1 passed on
        ''' to PHI_gb_AS2159 would fall into its lowest band and get the highest factor.
        ''' </summary>
        Public Function Return_AverageRiskRating(Optional ByVal OverrideMethod As Integer = -1) As Double
            Dim Method As Integer
            Method = Me.RiskMethod
            If OverrideMethod >= 0 Then
                Method = OverrideMethod
            End If
            If Method = Risk_Method_AS2159_2009 Then
                Return_AverageRiskRating = Return_AverageRiskRating_AS2159_Code()
            Else
                Return_AverageRiskRating = -1
            End If
        End Function
        ''' <summary>
        ''' Each score is multiplied by its weight and the total is divided by the sum of the
        ''' weights, so equal scores give back that same score. For example, if every score is 4,
        ''' the result is 4 × 14.5 / 14.5 = 4.
        ''' </summary>
        Public Function Return_AverageRiskRating_AS2159_Code() As Double
            ' Weights follow the field order used below: index 3 and index 5 count once, index 8
            ' counts half, and the rest count double. Reordering this array changes which factor
            ' gets which weight.
            Dim Weights() As Double = {2, 2, 2, 1, 2, 1, 2, 2, 0.5}
            Dim TotalSum, i As Double
            TotalSum = ArraySum(Weights)
            i = Weights(0) * Me.GeologicalComplexity
            i += Weights(1) * Me.ExtendGroundInvestigation
            i += Weights(2) * Me.AmountAndQualityOfGeotechnicalData
            i += Weights(3) * Me.ExperienceWithSimilar
            i += Weights(4) * Me.MethodOfAssesmentGeotechParameters
            i += Weights(5) * Me.DesignAdoptedMethod
            i += Weights(6) * Me.MethodOfUtilizingInSituAndInstallation
            i += Weights(7) * Me.LevelOfConstructionControl
            i += Weights(8) * Me.LevelOfPerfomanceMonitoringAfterConstruction
            ' The divisor is computed from the array rather than hard-coded, so the average stays
            ' consistent if a weight is changed.
            i /= TotalSum
            Return_AverageRiskRating_AS2159_Code = i
        End Function


        ''' <summary>
        ''' Writes one PileRiskRating element with one child element per field. Each child name must
        ''' match a Case label in ReadFromXML, or that field will not load back. Numbers and
        ''' booleans become text through implicit conversion, which follows the current culture.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("PileRiskRating")
            x.WriteStartAttribute("ID", ID)
            x.WriteElementString("RiskMethod", Me.RiskMethod)
            x.WriteElementString("IsHighRedundancy", Me.IsHighRedundancy)
            x.WriteElementString("GeologicalComplexity", Me.GeologicalComplexity)
            x.WriteElementString("ExtendGroundInvestigation", Me.ExtendGroundInvestigation)
            x.WriteElementString("AmountAndQualityOfGeotechnicalData", Me.AmountAndQualityOfGeotechnicalData)
            x.WriteElementString("ExperienceWithSimilar", Me.ExperienceWithSimilar)
            x.WriteElementString("MethodOfAssesmentGeotechParameters", Me.MethodOfAssesmentGeotechParameters)
            x.WriteElementString("DesignAdoptedMethod", Me.DesignAdoptedMethod)
            x.WriteElementString("MethodOfUtilizingInSituAndInstallation", Me.MethodOfUtilizingInSituAndInstallation)
            x.WriteElementString("LevelOfConstructionControl", Me.LevelOfConstructionControl)
            x.WriteElementString("LevelOfPerfomanceMonitoringAfterConstruction", Me.LevelOfPerfomanceMonitoringAfterConstruction)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of a PileRiskRating element and matches them by LocalName.
        ''' Unknown names are ignored, and fields with no element keep their current values, such as
        ''' the class defaults on a fresh instance. Text that cannot convert to the field's type
        ''' throws InvalidCastException, and any fields assigned before that point stay changed.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            Dim xn As Xml.XmlNode
            Dim s As String
            For Each xn In xl
                s = xn.LocalName
                Select Case s
                    Case "RiskMethod" : Me.RiskMethod = xn.InnerText
                    Case "IsHighRedundancy" : Me.IsHighRedundancy = xn.InnerText
                    Case "GeologicalComplexity" : Me.GeologicalComplexity = xn.InnerText
                    Case "ExtendGroundInvestigation" : Me.ExtendGroundInvestigation = xn.InnerText
                    Case "AmountAndQualityOfGeotechnicalData" : Me.AmountAndQualityOfGeotechnicalData = xn.InnerText
                    Case "ExperienceWithSimilar" : Me.ExperienceWithSimilar = xn.InnerText
                    Case "MethodOfAssesmentGeotechParameters" : Me.MethodOfAssesmentGeotechParameters = xn.InnerText
                    Case "DesignAdoptedMethod" : Me.DesignAdoptedMethod = xn.InnerText
                    Case "MethodOfUtilizingInSituAndInstallation" : Me.MethodOfUtilizingInSituAndInstallation = xn.InnerText
                    Case "LevelOfConstructionControl" : Me.LevelOfConstructionControl = xn.InnerText
                    Case "LevelOfPerfomanceMonitoringAfterConstruction" : Me.LevelOfPerfomanceMonitoringAfterConstruction = xn.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Bands are 0.5 wide with an inclusive upper bound; for example, 2.5 falls in the 2 to 2.5
        ''' band and 2.51 in the next. Higher ratings give lower factors. There is no lower limit,
        ''' so zero or negative ratings take the top factor, and anything above 4.5 takes the bottom
        ''' one.
        ''' </summary>
        Public Shared Function PHI_gb_AS2159(ByRef ARR As Double, ByVal IsHighRedundancy As Boolean) As Double
            'phi_gb is a resistance factor to be used for ultimate geotechnical bearing capacity 
            ' from AS2159  Piling Design and installation
            '2009
            If IsHighRedundancy Then
                ' Each "ARR >" lower check repeats what the preceding branch already excluded, so
                ' the bands depend on testing them in this ascending order.
                If ARR <= 1.5 Then
                    PHI_gb_AS2159 = 0.76
                ElseIf ARR > 1.5 And ARR <= 2 Then
                    PHI_gb_AS2159 = 0.7
                ElseIf ARR > 2 And ARR <= 2.5 Then
                    PHI_gb_AS2159 = 0.64
                ElseIf ARR > 2.5 And ARR <= 3 Then
                    PHI_gb_AS2159 = 0.6
                ElseIf ARR > 3 And ARR <= 3.5 Then
                    PHI_gb_AS2159 = 0.56
                ElseIf ARR > 3.5 And ARR <= 4 Then
                    PHI_gb_AS2159 = 0.53
                ElseIf ARR > 4 And ARR <= 4.5 Then
                    PHI_gb_AS2159 = 0.5
                Else
                    PHI_gb_AS2159 = 0.47
                End If
            Else
                ' Same band edges as the high-redundancy branch, but each factor is lower, for
                ' example 0.52 against 0.60 in the 2.5 to 3 band.
                If ARR <= 1.5 Then
                    PHI_gb_AS2159 = 0.67
                ElseIf ARR > 1.5 And ARR <= 2 Then
                    PHI_gb_AS2159 = 0.61
                ElseIf ARR > 2 And ARR <= 2.5 Then
                    PHI_gb_AS2159 = 0.56
                ElseIf ARR > 2.5 And ARR <= 3 Then
                    PHI_gb_AS2159 = 0.52
                ElseIf ARR > 3 And ARR <= 3.5 Then
                    PHI_gb_AS2159 = 0.48
                ElseIf ARR > 3.5 And ARR <= 4 Then
                    PHI_gb_AS2159 = 0.45
                ElseIf ARR > 4 And ARR <= 4.5 Then
                    PHI_gb_AS2159 = 0.42
                Else
                    PHI_gb_AS2159 = 0.4
                End If
            End If
        End Function
        ''' <summary>
        ''' Bands are one unit wide around each whole score with inclusive upper edges: 2 gives
        ''' "Low", 3.28 gives "Moderate", 3.5 still gives "Moderate", and 4.6 gives "Very high".
        ''' </summary>
        Public Shared Function Return_RiskDescription(ByRef ARR As Double) As String
            If ARR <= 1.5 Then
                Return_RiskDescription = "Very low"
            ElseIf ARR > 1.5 And ARR <= 2.5 Then
                Return_RiskDescription = "Low"
            ElseIf ARR > 2.5 And ARR <= 3.5 Then
                Return_RiskDescription = "Moderate"
            ElseIf ARR > 3.5 And ARR <= 4.5 Then
                Return_RiskDescription = "High"
            Else
                Return_RiskDescription = "Very high"
            End If
        End Function
        ''' <summary>
        ''' Returns a 2 by 10 array. Column index 0 holds labels and column index 1 holds values;
        ''' row 0 is the header and rows 1 to 9 are the factors. Each value reads like "3:
        ''' Moderate", with the number formatted under the current culture.
        ''' </summary>
        Public Function GenerateTable() As String(,)
            ' i starts at 0 and is incremented before each factor row, so the factors land in rows
            ' 1 to 9 after the header.
            Dim i As Integer : Dim o(,) As String
            ReDim o(1, 9)
            o(0, 0) = "Risk factor" : o(1, 0) = "Risk (1-5)"
            i += 1 : o(0, i) = "Geological complexity" : o(1, i) = Me.GeologicalComplexity & ": " & Return_RiskDescription(Me.GeologicalComplexity)
            i += 1 : o(0, i) = "Extend geo investigation" : o(1, i) = Me.ExtendGroundInvestigation & ": " & Return_RiskDescription(Me.ExtendGroundInvestigation)
            i += 1 : o(0, i) = "Amount/quality geo invest." : o(1, i) = Me.AmountAndQualityOfGeotechnicalData & ": " & Return_RiskDescription(Me.AmountAndQualityOfGeotechnicalData)
            i += 1 : o(0, i) = "Similar design experience" : o(1, i) = Me.ExperienceWithSimilar & ": " & Return_RiskDescription(Me.ExperienceWithSimilar)
            i += 1 : o(0, i) = "Assesment geo parameters" : o(1, i) = Me.MethodOfAssesmentGeotechParameters & ": " & Return_RiskDescription(Me.MethodOfAssesmentGeotechParameters)
            i += 1 : o(0, i) = "Design method" : o(1, i) = Me.DesignAdoptedMethod & ": " & Return_RiskDescription(Me.DesignAdoptedMethod)
            i += 1 : o(0, i) = "Insitu data/installation" : o(1, i) = Me.MethodOfUtilizingInSituAndInstallation & ": " & Return_RiskDescription(Me.MethodOfUtilizingInSituAndInstallation)
            i += 1 : o(0, i) = "Construction control" : o(1, i) = Me.LevelOfConstructionControl & ": " & Return_RiskDescription(Me.LevelOfConstructionControl)
            i += 1 : o(0, i) = "Performance monitoring" : o(1, i) = Me.LevelOfPerfomanceMonitoringAfterConstruction & ": " & Return_RiskDescription(Me.LevelOfPerfomanceMonitoringAfterConstruction)
            Return o
        End Function
        ''' <summary>
        ''' Appends ten rows to the caller's array, a header followed by the nine factors, starting
        ''' at row i + 1. On return, i points at the last row written, so later calls can keep
        ''' appending. The array needs at least two columns and at least i + 10 as its upper row
        ''' bound, or an IndexOutOfRangeException is thrown partway through and i is left advanced
        ''' past the rows already written.
        ''' </summary>
        Public Sub EmbedTable(ByRef s(,) As String, ByRef i As Integer)
            i += 1 : s(0, i) = "Risk factor" : s(1, i) = "Risk (1-5)"
            i += 1 : s(0, i) = "Geological complexity" : s(1, i) = Me.GeologicalComplexity & ": " & Return_RiskDescription(Me.GeologicalComplexity)
            i += 1 : s(0, i) = "Extend geo investigation" : s(1, i) = Me.ExtendGroundInvestigation & ": " & Return_RiskDescription(Me.ExtendGroundInvestigation)
            i += 1 : s(0, i) = "Amount/quality geo invest." : s(1, i) = Me.AmountAndQualityOfGeotechnicalData & ": " & Return_RiskDescription(Me.AmountAndQualityOfGeotechnicalData)
            i += 1 : s(0, i) = "Similar design experience" : s(1, i) = Me.ExperienceWithSimilar & ": " & Return_RiskDescription(Me.ExperienceWithSimilar)
            i += 1 : s(0, i) = "Assesment geo parameters" : s(1, i) = Me.MethodOfAssesmentGeotechParameters & ": " & Return_RiskDescription(Me.MethodOfAssesmentGeotechParameters)
            i += 1 : s(0, i) = "Design method" : s(1, i) = Me.DesignAdoptedMethod & ": " & Return_RiskDescription(Me.DesignAdoptedMethod)
            i += 1 : s(0, i) = "Insitu data/installation" : s(1, i) = Me.MethodOfUtilizingInSituAndInstallation & ": " & Return_RiskDescription(Me.MethodOfUtilizingInSituAndInstallation)
            i += 1 : s(0, i) = "Construction control" : s(1, i) = Me.LevelOfConstructionControl & ": " & Return_RiskDescription(Me.LevelOfConstructionControl)
            i += 1 : s(0, i) = "Performance monitoring" : s(1, i) = Me.LevelOfPerfomanceMonitoringAfterConstruction & ": " & Return_RiskDescription(Me.LevelOfPerfomanceMonitoringAfterConstruction)
        End Sub
    End Class
End Module
