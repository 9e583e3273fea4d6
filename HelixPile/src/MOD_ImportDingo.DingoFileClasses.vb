' Holds the records read from an imported Dingo file as plain data objects, with DingoFile
' gathering one list per record kind plus a single DingoProjectInfo. Child records such as geology
' layers, piezometric heads, SPT, CPT, Atterberg and triaxial entries carry a LocationId string
' for matching them to a DingoLocation Id. Numeric fields that may be blank are Nullable(Of
' Double), while locations and soil parameters keep their raw text. DingoParameter adds helpers
' that turn its text, either one number or a min-max range, into numbers.
Imports Microsoft.Office.Interop
Partial Module MOD_ImportDingo

#Region "Class"
    Partial Public Class DingoFile

        Public Property ProjectInfo As New DingoProjectInfo


        Public Property Locations As New List(Of DingoLocation)
        Public Property GeologyLayers As New List(Of GeologyLayer)
        Public Property Piezometric As New List(Of DingoPiezometricHead)
        ''' <summary>
        ''' Unlike most lists here, Parameters starts as Nothing, so code filling it must assign a
        ''' new list before calling Add.
        ''' </summary>
        Public Property Parameters As List(Of DingoParameter)
        Public Property SPTResults As New List(Of DingoSPTResult)
        ''' <summary>
        ''' CPTPoints also starts as Nothing and needs a list assigned before use.
        ''' </summary>
        Public Property CPTPoints As List(Of CPTDataPointDingo)
        Public Property AtterbergLimits As New List(Of AtterbergLimit)
        Public Property TriaxialTests As New List(Of DingoTriaxialTest)

        Public Property Piles As New List(Of DingoPile)
        Public Property BoredPileDetails As New List(Of DingoBoredPileDetail)
        Public Property DrivenPileDetails As New List(Of DingoDrivenPileDetail)
        Public Property PileTests As New List(Of DingoPileTest)
        Public Property StaticLoadTests As New List(Of DingoStaticLoadTestResult)
        Public Property CyclicLoadTests As New List(Of DingoCyclicLoadTestResult)

    End Class

    Public Class DingoProjectInfo
        Public Property Id As String
        Public Property Name As String
        Public Property Location As String
        Public Property Year As String
        Public Property Remarks As String
        Public Property Reference As String
        Public Property GroundWaterLevel As Nullable(Of Double)
    End Class

    Public Class DingoLocation
        Public Property Id As String
        ''' <summary>
        ''' Coordinates, ground level and final depth stay as text here, so callers must parse them
        ''' before doing any arithmetic.
        ''' </summary>
        Public Property Easting As String
        Public Property Northing As String
        Public Property GroundLevel As String
        Public Property FinalDepth As String
        Public Property Source As String
        Public Property Remarks As String
    End Class

    Public Class GeologyLayer
        Public Property LocationId As String
        Public Property TopDepth As Nullable(Of Double)
        Public Property BaseDepth As Nullable(Of Double)
        Public Property LegendCode As String
        Public Property GeologyCode As String
        Public Property Description As String
    End Class

    Public Class DingoPiezometricHead
        Public Property LocationId As String
        Public Property TopDepth As Nullable(Of Double)

        Public Property SampleRef As String
        Public Property PiezometricHead As Nullable(Of Double)
    End Class

    Public Class DingoParameter
        Public Property GeologyCode As String
        Public Property GeologyDescription As String
        ''' <summary>
        ''' Each of these holds text for the soil unit named by GeologyCode, written as one number
        ''' or a hyphenated range such as 18-20, and is read through the TryGet functions below.
        ''' </summary>
        Public Property BulkDensity As String
        Public Property Undrained As String
        Public Property CriticalState As String
        Public Property EffectiveAngle As String
        Public Property Consolidation As String
        Public Property SPTValue As String
        Public Property MoistureContent As String
        Public Property LiquidLimit As String
        Public Property PlasticityIndex As String
        Public Property UnconfinedCompression As String
        Public Property Remarks As String

        ''' <summary>
        ''' Returns the number before the first hyphen, or the whole text parsed as a number when
        ''' there is no hyphen; empty or unparsable text gives Nothing, and parsing follows the
        ''' current culture.
        ''' </summary>
        Public Function TryGetMinValue(paramValue As String) As Nullable(Of Double)
            If String.IsNullOrEmpty(paramValue) Then Return Nothing
            Dim MinValue As Double
            ' A leading minus sign counts as a range separator, so "-5" splits into an empty part
            ' and "5", and the minimum comes out as Nothing.
            If paramValue.Contains("-") Then
                Dim ranges = paramValue.Split("-"c)
                If ranges.Length < 1 Then Return Nothing
                MinValue = 0
                If Double.TryParse(ranges(0).Trim(), MinValue) Then Return MinValue
            Else
                Dim SingleValue As Double = 0
                If Double.TryParse(paramValue.Trim(), SingleValue) Then Return SingleValue
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Mirror of TryGetMinValue that reads the second hyphen-separated part, so "18-20-22"
        ''' gives 20 and "18-" gives Nothing.
        ''' </summary>
        Public Function TryGetMaxValue(paramValue As String) As Nullable(Of Double)
            If String.IsNullOrEmpty(paramValue) Then Return Nothing
            Dim MaxValue As Double
            If paramValue.Contains("-") Then
                Dim ranges = paramValue.Split("-"c)
                If ranges.Length < 2 Then Return Nothing
                MaxValue = 0
                If Double.TryParse(ranges(1).Trim(), MaxValue) Then Return MaxValue
            Else
                Dim SingleValue As Double = 0
                If Double.TryParse(paramValue.Trim(), SingleValue) Then Return SingleValue
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Midpoint of the range: "18-20" gives (18 + 20) / 2 = 19, a single "18" gives 18 from
        ''' both sides, and when only one end parses, as with "-5" or "18-", that end alone is
        ''' returned.
        ''' </summary>
        Public Function TryGetAverageValue(paramValue As String) As Nullable(Of Double)
            Dim MinValue As Nullable(Of Double) = TryGetMinValue(paramValue)
            Dim MaxValue As Nullable(Of Double) = TryGetMaxValue(paramValue)
            If MinValue.HasValue And MaxValue.HasValue Then
                Return ((MinValue.Value + MaxValue.Value) / 2.0)
            ElseIf MinValue.HasValue Then
                Return MinValue
            ElseIf MaxValue.HasValue Then
                Return MaxValue
            Else
                Return Nothing
            End If
        End Function
    End Class
    Public Class DingoSPTResult
        Public Property LocationId As String
        Public Property Depth As Nullable(Of Double)
        ''' <summary>
        ''' TestValue holds a whole number while CorrectedValue may carry a fraction.
        ''' </summary>
        Public Property TestValue As Nullable(Of Integer)
        Public Property CorrectedValue As Nullable(Of Double)
        Public Property SeatingDrive As String
        Public Property MainDrive As String
        Public Property Remarks As String
    End Class

    Public Class CPTDataPointDingo
        Public Property LocationId As String
        Public Property Depth As Nullable(Of Double)
        Public Property QcValue As Nullable(Of Double)
        Public Property QtValue As Nullable(Of Double)
        Public Property FsValue As Nullable(Of Double)
        Public Property U2Value As Nullable(Of Double)
        Public Property U0Value As Nullable(Of Double)
        Public Property U1Value As Nullable(Of Double)
        Public Property RfValue As Nullable(Of Double)
        Public Property SoilType As String
        Public Property Remarks As String
    End Class
    Public Class AtterbergLimit
        Public Property LocationId As String
        Public Property Depth As Nullable(Of Double)
        Public Property MoistureContent As Nullable(Of Double)
        Public Property LiquidLimit As Nullable(Of Double)
        Public Property PlasticLimit As Nullable(Of Double)
        Public Property PlasticityIndex As Nullable(Of Double)
        Public Property Description As String
    End Class

    Partial Public Class DingoTriaxialTest

        ''' <summary>
        ''' Like the other test records, a triaxial test is placed by its LocationId and Depth.
        ''' </summary>
        Public Property LocationId As String
        Public Property Depth As Nullable(Of Double)
    End Class


#End Region


End Module
