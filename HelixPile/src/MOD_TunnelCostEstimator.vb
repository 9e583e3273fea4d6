''' <summary>
''' Estimates tunnel construction cost per unit length from empirical low and high cost curves of
''' diameter, and rough station costs from wall and excavation quantities.
''' CostTunnelPerUnitLengthBase converts the diameter and dispatches through CostTunnel2008 to a
''' purpose dispatcher, then to a construction-method curve pair, and scales the result by 1000 and
''' InflationFactor. Each curve pair is blended by a 0-100 position, which CostCurveForTunnel can
''' derive from RMR and from material and labor factors. StationCostEstimate picks a wall and the
''' nearest boring and runs the shared cost routines on one StageCost, to which AddExcavationVolumes
''' adds excavation. WriteToXML and ReadXML save and restore the instance settings.
''' </summary>
Module MOD_TunnelCostEstimator
    ''' <summary>
    ''' The curve functions are Shared and depend only on their arguments; the instance fields hold
    ''' settings used by CostTunnelPerUnitLengthBase and by the XML round trip.
    ''' </summary>
    Public Class TunnelCostEstimator 'Transportation Tunnel Cost Estimator - this determines cost curves for transportation tunnels per the 2008 study ESTIMATION OF CONSTRUCTION COSTS FOR DEEP UNDERGROUND SPACES IN AN URBAN ENVIRONMENT, MASSACHUSETTS INSTITUTE OF TECHNOLOGY, SEPTEMBER 2008
        ''' <summary>
        ''' Construction-method codes; the purpose dispatchers switch on them to pick a low/high
        ''' curve pair.
        ''' </summary>
        Public Const TYPE_METHOD_CONVENTIONAL_NATM = 0
        Public Const TYPE_METHOD_MIXED = 1
        Public Const TYPE_METHOD_TBM_HARD = 2
        Public Const TYPE_METHOD_TBM_SOFT = 3
        Public Const TYPE_METHOD_MICROTUNNEL = 4

        ''' <summary>
        ''' Purpose codes; CostTunnel2008 uses them to choose a curve family and StationCostEstimate
        ''' uses them to choose its wall-cost multiplier.
        ''' </summary>
        Public Const PURPOSE_SUBWAY = 0
        Public Const PURPOSE_WATER = 1
        Public Const PURPOSE_HIGHWAY = 2
        Public Const PURPOSE_MICROTUNNEL = 3

        Public AnalysisType As Integer = 0
        Public Const AnalysisType_PlanningLevel = 1

        Public CostCurveSelectionMethod As Integer = 0
        Public Const CostCurve_Automatic = 0 'just use the MIT model on RMR and construction type
        Public Const CostCurve_User = 1 'user defined

        ''' <summary>
        ''' Stored and restored with the other settings; it is on the same 0-100 scale as the
        ''' CostCurve arguments of the curve functions.
        ''' </summary>
        Public CostCurveUser As Double = 75
        ''' <summary>
        ''' Multiplies every per-length result of CostTunnelPerUnitLengthBase; with the default 1.5,
        ''' a curve value of 10 becomes 10 * 1000 * 1.5 = 15000.
        ''' </summary>
        Public InflationFactor As Double = 1.5
        ''' <summary>
        ''' The three default weights add up to 1.0 (0.35 + 0.15 + 0.5), so a weighted sum of 0-100
        ''' scores also stays near 0-100.
        ''' </summary>
        Public WeighFactorGeology As Double = 0.35
        Public WeighFactorMaterialCost As Double = 0.15
        Public WeighFactorLaborEquipmentCost As Double = 0.5

        Public LocationCostMethod As Integer = 0
        Public Const Location_FromLocalFactors = 0
        Public Const Location_UserDefinedMultiplier = 1

        Public LocationCostMultiplier As Double = 1.0

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child element per setting;
        ''' numbers become text through implicit conversion, so they follow the current culture's
        ''' number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("AnalysisType", AnalysisType)
            w.WriteElementString("CostCurveSelectionMethod", CostCurveSelectionMethod)
            w.WriteElementString("CostCurveUser", CostCurveUser)
            w.WriteElementString("InflationFactor", InflationFactor)
            w.WriteElementString("WeighFactorGeology", WeighFactorGeology)
            w.WriteElementString("WeighFactorMaterialCost", WeighFactorMaterialCost)
            w.WriteElementString("WeighFactorLaborEquipmentCost", WeighFactorLaborEquipmentCost)
            w.WriteElementString("LocationCostMethod", LocationCostMethod)
            w.WriteElementString("LocationCostMultiplier", LocationCostMultiplier)
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Matches each node by LocalName. Unknown names are ignored, and settings with no node
        ''' keep their current values; the ID attribute is not read here. CInt and CDbl parse with
        ''' the current culture, so a file written under a different decimal separator can fail to
        ''' read or be misread.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "AnalysisType" : AnalysisType = CInt(w.InnerText)
                    Case "CostCurveSelectionMethod" : CostCurveSelectionMethod = CInt(w.InnerText)
                    Case "CostCurveUser" : CostCurveUser = CDbl(w.InnerText)
                    Case "InflationFactor" : InflationFactor = CDbl(w.InnerText)
                    Case "WeighFactorGeology" : WeighFactorGeology = CDbl(w.InnerText)
                    Case "WeighFactorMaterialCost" : WeighFactorMaterialCost = CDbl(w.InnerText)
                    Case "WeighFactorLaborEquipmentCost" : WeighFactorLaborEquipmentCost = CDbl(w.InnerText)
                    Case "LocationCostMethod" : LocationCostMethod = CInt(w.InnerText)
                    Case "LocationCostMultiplier" : LocationCostMultiplier = CDbl(w.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' D is in user units; with UnitSystem 1 it is multiplied by ft_m before the curves, which
        ''' take a diameter Dm. The curve value is scaled by 1000 and by InflationFactor, then by
        ''' ft_m again for UnitSystem 1, so the cost is per user length unit. An unknown purpose or
        ''' type gives the sentinel -1, which comes out negative: -1 * 1000 * 1.5 = -1500 with the
        ''' default inflation.
        ''' </summary>
        Public Function CostTunnelPerUnitLengthBase(ByRef D As Double, ByRef TYPE As Integer, ByRef MyPurpose As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal CostCurve As Double = 75) As Double
            'computes the total costs based on the COST Curve models for tunnels
            'ALL INTERFACE CALCUALTIONS FROM METERS, RETURN IN USER VALUES
            Dim myuse As Double = D
            If MyI.UnitSystem = 1 Then myuse = D * ft_m

            CostTunnelPerUnitLengthBase = CostTunnel2008(myuse, MyPurpose, TYPE, CostCurve) * 1000.0#
            'CostTunnel2008 returns 2008 US dollars per meter -alter for international differences??
            'adjust for inflation and other factors
            CostTunnelPerUnitLengthBase *= InflationFactor

            'adjust for units===================================== keep units consistent!!!!!!!!
            If MyI.UnitSystem = 1 Then CostTunnelPerUnitLengthBase *= ft_m
        End Function

        ''' <summary>
        ''' Any purpose outside the four PURPOSE_ codes returns -1. The Object results of the
        ''' dispatchers are converted to Double by the assignment.
        ''' </summary>
        Public Shared Function CostTunnel2008(ByRef Dm As Double, ByRef MyPurpose As Integer, ByRef MyType As Integer, Optional ByRef CostCurve As Double = 75) As Double
            Select Case MyPurpose
                Case PURPOSE_SUBWAY : CostTunnel2008 = CostSubwayTunnels2008dollars(Dm, MyType, CostCurve)
                Case PURPOSE_HIGHWAY : CostTunnel2008 = CosthighwayTunnels2008dollars(Dm, MyType, CostCurve)
                Case PURPOSE_WATER : CostTunnel2008 = CostWaterTunnels2008dollars(Dm, MyType, CostCurve)
                Case PURPOSE_MICROTUNNEL : CostTunnel2008 = CostMicroTunnels2008dollars(Dm, MyType, CostCurve)
                Case Else : CostTunnel2008 = -1
            End Select
        End Function

        ''' <summary>
        ''' Only the four listed methods have water curves here; any other type,
        ''' TYPE_METHOD_MICROTUNNEL included, returns -1.
        ''' </summary>
        Public Shared Function CostWaterTunnels2008dollars(ByRef Dm As Double, ByRef TYPE As Integer, Optional ByVal CostCurve As Double = 100) As Object
            '----------------------------------------------------------------------------------
            Select Case TYPE
                Case TYPE_METHOD_CONVENTIONAL_NATM : Return CostWaterTunnels2008dollars_Conventional(Dm, CostCurve)
                Case TYPE_METHOD_MIXED : Return CostWaterTunnels2008dollars_Mixed(Dm, CostCurve)
                Case TYPE_METHOD_TBM_HARD : Return CostWaterTunnels2008dollars_TBM_HardRock(Dm, CostCurve)
                Case TYPE_METHOD_TBM_SOFT : Return CostWaterTunnels2008dollars_TBM_SoftGround(Dm, CostCurve)
                Case Else : Return -1
            End Select
        End Function
        ''' <summary>
        ''' Every curve pair is blended the same way: CostCurve 0 gives the Low curve, 100 gives the
        ''' High curve, and values outside 0-100 extrapolate. Example at Dm = 9.2: High = 61, Low =
        ''' 5 + 9.2 * 20 / 8.25 = 27.30, so CostCurve 50 gives 27.30 + 33.70 * 0.5 = 44.15.
        ''' </summary>
        Public Shared Function CostWaterTunnels2008dollars_Mixed(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100) As Object
            Dim H As Double = CostWaterTunnels2008dollars_HighMixed(Dm)
            Dim L As Double = CostWaterTunnels2008dollars_LowMixed(Dm)
            Return L + (H - L) * CostCurve / 100
        End Function
        Public Shared Function CostWaterTunnels2008dollars_HighMixed(ByRef Dm As Double) As Double
            '7.5 to 61(?), m=7.3; xrange 4.7 to 13.9, 9.2
            Return 7.5 + Dm * (61.0# - 7.5) / 9.2
        End Function
        Public Shared Function CostWaterTunnels2008dollars_LowMixed(ByRef Dm As Double) As Double
            '5 to 25 m=7.3; xrange 4.7 to 13.9
            Return 5 + Dm * (25.0# - 5.0#) / 8.25
        End Function
        Public Shared Function CostWaterTunnels2008dollars_Conventional(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100) As Object
            Dim H As Double = CostWaterTunnels2008dollars_HighConventional(Dm)
            Dim L As Double = CostWaterTunnels2008dollars_LowConventional(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function

        Public Shared Function CostWaterTunnels2008dollars_HighConventional(ByRef Dm As Double) As Double
            '1.75 to 14 m=1.75  xrange 4.2 to 10
            Return 1.75 + Dm * (14.0# - 1.75) / 5.75
        End Function

        Public Shared Function CostWaterTunnels2008dollars_LowConventional(ByRef Dm As Double) As Double
            '1.5 to 10 m=1.25  xrange 4.2 to 10
            Return 1.5 + Dm * (10.0# - 1.5) / 8.25
        End Function
        Public Shared Function CostWaterTunnels2008dollars_TBM_SoftGround(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100)
            Dim H As Double = CostWaterTunnels2008dollars_TBM_SoftGroundHigh(Dm)
            Dim L As Double = CostWaterTunnels2008dollars_TBM_SoftGroundLow(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        ''' <summary>
        ''' A quartic fit in Dm with no clamp, so diameters far outside the fitted range can give
        ''' values that are not meaningful.
        ''' </summary>
        Public Shared Function CostWaterTunnels2008dollars_TBM_SoftGroundHigh(ByRef Dm As Double)
            Return 0.1473 * Dm ^ 4 - 2.9497 * Dm ^ 3 + 18.795 * Dm ^ 2 - 31.997 * Dm + 21.666
        End Function
        Public Shared Function CostWaterTunnels2008dollars_TBM_SoftGroundLow(ByRef Dm As Double)
            Return 0.3972 * Dm ^ 2 + 1.6792 * Dm - 1.3717
        End Function

        Public Shared Function CostWaterTunnels2008dollars_TBM_HardRock(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100)
            Dim H As Double = CostWaterTunnels2008dollars_TBM_HardRockHigh(Dm)
            Dim L As Double = CostWaterTunnels2008dollars_TBM_HardRockLow(Dm)
            Return L + (H - L) * CostCurve / 100
        End Function
        Public Shared Function CostWaterTunnels2008dollars_TBM_HardRockLow(ByRef Dm As Double) As Double
            ' Grows exponentially with diameter: Dm = 5 gives 2.6006 * e^1.3545, about 10.08.
            Return 2.6006 * Math.Exp(0.2709 * Dm)
        End Function
        Public Shared Function CostWaterTunnels2008dollars_TBM_HardRockHigh(ByRef Dm As Double) As Double

            Return 0.2519 * Dm ^ 2 + 4.5428 * Dm - 0.2312
        End Function

        ''' <summary>
        ''' Same blend as the other pairs; CostWaterTunnels2008dollars does not route to it, so it
        ''' is reached only by a direct call.
        ''' </summary>
        Public Shared Function CostWaterTunnels2008dollars_MicroTunnel(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100)
            Dim H As Double = CostWaterTunnels2008dollars_MicroHigh(Dm)
            Dim L As Double = CostWaterTunnels2008dollars_MicroLow(Dm)
            Return L + (H - L) * CostCurve / 100
        End Function
        Public Shared Function CostWaterTunnels2008dollars_MicroLow(ByRef Dm As Double)
            '1.3 to 4.1 m=1.7 x 1.5 to 3.8
            Return 1.3 + 2.8 * Dm / 2.3
        End Function
        Public Shared Function CostWaterTunnels2008dollars_MicroHigh(ByRef Dm As Double)
            '3.9 to 6.1 m=0.9 x 1.5 to 3.8
            Return 3.9 + (6.1 - 3.9) * Dm / 2.3
        End Function

        ''' <summary>
        ''' Also serves highway tunnels for every method other than conventional; an unknown type
        ''' returns -1.
        ''' </summary>
        Public Shared Function CostSubwayTunnels2008dollars(ByRef Dm As Double, ByRef TYPE As Integer, Optional ByVal CostCurve As Double = 100) As Object

            Select Case TYPE
                Case TYPE_METHOD_CONVENTIONAL_NATM : Return CostSubwayTunnels2008dollars_Conventional(Dm, CostCurve)
                Case TYPE_METHOD_MIXED : Return CostSubwayTunnels2008dollars_Mixed(Dm, CostCurve)
                Case TYPE_METHOD_TBM_HARD : Return CostSubwayTunnels2008dollars_TBM_Hard(Dm, CostCurve)
                Case TYPE_METHOD_TBM_SOFT : Return CostSubwayTunnels2008dollars_TBM_Soft(Dm, CostCurve)
                Case Else : Return -1
            End Select
        End Function

        Public Shared Function CostSubwayTunnels2008dollars_Mixed(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100)

            Dim H = CostSubwayTunnels2008dollars_MixedHigh(Dm)
            Dim L = CostSubwayTunnels2008dollars_MixedLow(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        Public Shared Function CostSubwayTunnels2008dollars_MixedLow(ByRef x As Double) As Double
            Return 0.4157 * x ^ 2 - 0.4228 * x + 16.583
        End Function
        ''' <summary>
        ''' The cubic is floored at 33, so the High curve never drops below 33 even where the
        ''' polynomial dips at small diameters.
        ''' </summary>
        Public Shared Function CostSubwayTunnels2008dollars_MixedHigh(ByRef x As Double) As Double
            ' y = 0.2227x3 - 6.6433x2 + 71.216x - 156
            Return Math.Max(0.2227 * x ^ 3 - 6.6433 * x ^ 2 + 71.216 * x - 156.0#, 33.0#)
        End Function

        ''' <summary>
        ''' With these lines the Low curve lies above the High curve over the listed range. For
        ''' example, at x = 10.2, High = 15 + 25 * 10.2 / 17.2 = 29.83 and Low = 85, so CostCurve 75
        ''' gives 85 + (29.83 - 85) * 0.75 = 43.62; a higher CostCurve lowers the cost.
        ''' </summary>
        Public Shared Function CostSubwayTunnels2008dollars_Conventional(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100) As Object
            'return 2008 $US per meter of tunnel LINEAR COST .
            Dim H = CostSubwayTunnels2008dollars_ConventionalHigh(Dm)
            Dim L = CostSubwayTunnels2008dollars_ConventionalLow(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        Public Shared Function CostSubwayTunnels2008dollars_ConventionalHigh(ByRef x As Double) As Double
            '15 to 40 t=24
            Return 15.0# + 25.0# * (x) / (17.2)
        End Function
        Public Shared Function CostSubwayTunnels2008dollars_ConventionalLow(ByRef x As Double) As Double
            '48 to 85
            '6.1 to 16.3
            Return 48.0# + 37.0# * (x) / (10.2)
        End Function

        Public Shared Function CostSubwayTunnels2008dollars_TBM_Hard(ByRef Dm As Double, Optional ByVal CostCurve As Double = 100) As Object
            Dim H As Double = CostSubwayTunnels2008dollars_TBM_HardHigh(Dm)
            Dim L As Double = CostSubwayTunnels2008dollars_TBM_HardLow(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        Public Shared Function CostSubwayTunnels2008dollars_TBM_HardHigh(ByRef x As Double) As Double
            ' Floored at 8: x = 3 gives 7.6414 * 3^0.8357, about 19.14, which stays above the
            ' floor.
            Return Math.Max(7.6414 * x ^ 0.8357, 8.0#)
        End Function
        Public Shared Function CostSubwayTunnels2008dollars_TBM_HardLow(ByRef x As Double) As Double
            ' Floored at 8: x = 3 gives 0.3558 * 9 + 0.2325 = 3.43, so the result is 8.
            Return Math.Max(0.3558 * x ^ 2 + 0.0775 * x, 8.0#)
        End Function

        Public Shared Function CostSubwayTunnels2008dollars_TBM_Soft(ByRef Dm As Double, Optional ByVal CostCurve As Double = 80) As Object

            Dim H As Double = CostSubwayTunnels2008dollars_TBM_SoftHigh(Dm)
            Dim L As Double = CostSubwayTunnels2008dollars_TBM_SoftLow(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        Public Shared Function CostSubwayTunnels2008dollars_TBM_SoftHigh(ByRef x As Double) As Double
            Return 48.0# + 42.0# * (x) / (6.0#)
        End Function
        Public Shared Function CostSubwayTunnels2008dollars_TBM_SoftLow(ByRef x As Double) As Double
            Return 18.0# + 22.0# * (x) / (8.0#)
        End Function

        ''' <summary>
        ''' MyType is ignored; every microtunnel cost uses the single conventional curve pair.
        ''' </summary>
        Public Shared Function CostMicroTunnels2008dollars(ByRef Dm As Double, ByRef MyType As Integer, Optional ByVal CostCurve As Double = 80) As Double
            Return CostMicroTunnels2008dollars_Conventional(Dm, CostCurve)
        End Function
        Public Shared Function CostMicroTunnels2008dollars_Conventional(ByRef Dm As Double, Optional ByVal CostCurve As Double = 80) As Object
            'return 2008 $US per meter of tunnel 3812 LINEAR COST 
            Dim H = CostMicroTunnels2008dollars_High(Dm)
            Dim L = CostMicroTunnels2008dollars_Low(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function
        Public Shared Function CostMicroTunnels2008dollars_High(ByRef x As Double) As Double
            '3. 8 6 to 6. 2m.
            Return 3.8 + 2.3 * (x) / (2.3)
        End Function
        Public Shared Function CostMicroTunnels2008dollars_Low(ByRef x As Double) As Double
            '1.46 to 4.2 m
            Return 1.4 + (4.1 - 1.4) * (x) / (2.3)
        End Function

        ''' <summary>
        ''' Only conventional/NATM has its own highway curves; every other type, including an
        ''' unknown one that becomes -1, goes through the subway dispatcher.
        ''' </summary>
        Public Shared Function CosthighwayTunnels2008dollars(ByRef Dm As Double, ByRef MyType As Integer, Optional ByVal CostCurve As Double = 80) As Double
            'on the basis of 2008 $US per meter of tunnel 3812 LINEAR COST 
            If MyType = TYPE_METHOD_CONVENTIONAL_NATM Then
                Return CostHighwayTunnels2008dollars_Conventional(Dm, CostCurve)
            Else
                Return CostSubwayTunnels2008dollars(Dm, MyType, CostCurve)
            End If
        End Function
        Public Shared Function CostHighwayTunnels2008dollars_Conventional(ByRef Dm As Double, Optional ByVal CostCurve As Double = 80) As Object
            Dim H = CostHighwayTunnels2008dollars_High(Dm)
            Dim L = CostHighwayTunnels2008dollars_Low(Dm)
            Return L + (H - L) * CostCurve / 100

        End Function

        ''' <summary>
        ''' 2.3 * x / 2.3 reduces to x, so this is 3.8 + x capped at 125, the same line as
        ''' CostMicroTunnels2008dollars_High until the cap.
        ''' </summary>
        Public Shared Function CostHighwayTunnels2008dollars_High(ByRef x As Double) As Double
            ' $6 to 125
            'constant rate COST of 8.6 to 24.1
            Return Math.Min(3.8 + 2.3 * (x) / (2.3), 125.0#)
        End Function
        ''' <summary>
        ''' Identical formula to CostMicroTunnels2008dollars_Low, with no cap.
        ''' </summary>
        Public Shared Function CostHighwayTunnels2008dollars_Low(ByRef x As Double) As Double
            'constant cost beyond 3.25 to 10.3
            Return 1.4 + (4.1 - 1.4) * (x) / (2.3)
        End Function
        ''' <summary>
        ''' Produces a 0-100 style position for the curve blend. The geology score comes from the
        ''' RMR curves (the average of both curves for mixed; 50 for an unknown type).
        ''' MaterialFactor 90-125 maps linearly onto 0-100 and LaborFactor 90-160 onto 0-100; both
        ''' are clipped below at 0 but not above. Example: RMR 50 gives about 49.77; MaterialFactor
        ''' 110 gives 57.14; LaborFactor 125 gives 50; with weights 0.35, 0.15 and 0.5 the result is
        ''' 17.42 + 8.57 + 25 = 50.99.
        ''' </summary>
        Public Function CostCurveForTunnel(ByRef MyType As Integer, ByRef RMR As Double, ByRef WeighFactorRMR As Double, ByRef MaterialFactor As Double, ByRef WeighFactorMaterial As Double, ByRef LaborFactor As Double, ByRef WeighFactorLabor As Double) As Double
            'develops the cost curve from RMR and the other factors
            Dim temp As Double = 50.0# 'nominal default
            Select Case MyType
                Case TYPE_METHOD_TBM_HARD : temp = CostCurveTMBrock(RMR)
                Case TYPE_METHOD_TBM_SOFT : temp = CostCurveTMBrock(RMR)
                Case TYPE_METHOD_CONVENTIONAL_NATM : temp = CostCurveMinedTunnels(RMR)
                Case TYPE_METHOD_MIXED : temp = (0.5) * (CostCurveMinedTunnels(RMR) + CostCurveTMBrock(RMR))
            End Select

            ' Example: MaterialFactor 110 gives 100 * (1.10 - 0.9) / 0.35 = 57.14; values of 90 or
            ' less give 0 after the next line.
            Dim y1 As Double = (100.0# * (MaterialFactor / 100.0# - 0.9)) / (1.25 - 0.9)
            y1 = Math.Max(y1, 0.0#) 'at least zero
            Dim y2 As Double = (100.0# * (LaborFactor / 100.0# - 0.9)) / (1.6 - 0.9)
            y2 = Math.Max(y2, 0.0#) 'at least zero

            CostCurveForTunnel = temp * WeighFactorRMR + y1 * WeighFactorMaterial + y2 * WeighFactorLabor
        End Function
        ''' <summary>
        ''' RMR is clamped to 10-90 before the quartic; the score falls as RMR rises, about 100.0 at
        ''' RMR 10 and 49.77 at RMR 50. Both soft- and hard-ground TBM use this curve.
        ''' </summary>
        Public Function CostCurveTMBrock(ByRef RMR As Double) As Double
            'Equation for Geology between 10 and 90 (forced)
            Dim rmr1 As Double = RMR
            rmr1 = Math.Max(rmr1, 10)
            rmr1 = Math.Min(rmr1, 90)
            CostCurveTMBrock = (0.0135 * rmr1 ^ 4 - 3.4775 * rmr1 ^ 3 + 296.96 * rmr1 ^ 2 - 10399 * rmr1 + 177632) / 1000
        End Function
        ''' <summary>
        ''' Coefficients differ from CostCurveTMBrock only slightly, so the two scores are nearly
        ''' equal at any RMR.
        ''' </summary>
        Public Function CostCurveMinedTunnels(ByRef RMR As Double) As Double
            'Equation for Geology between 10 and 90 (forced)
            Dim rmr1 As Double = RMR
            rmr1 = Math.Max(rmr1, 10)
            rmr1 = Math.Min(rmr1, 90)
            CostCurveMinedTunnels = (0.0135 * rmr1 ^ 4 - 3.4779 * rmr1 ^ 3 + 296.99 * rmr1 ^ 2 - 10400 * rmr1 + 177639) / 1000
        End Function
        ''' <summary>
        ''' Matching is case-insensitive; a name outside these lists returns the function's default
        ''' of 0.
        ''' </summary>
        Public Function ReturnInternationalCostAdjustment(ByRef Country As String) As Double
            Select Case Country.ToUpper
                Case "UK", "EU", "EUROPE", "FRANCE", "ITALY", "GERMANY" : ReturnInternationalCostAdjustment = 0.5 '1/.39" 2011 $$
                Case "MIDDLE EAST" : ReturnInternationalCostAdjustment = 0.413  '1/.39" 2011 $$
                Case "INDIA" : ReturnInternationalCostAdjustment = 0.284  '1/.39" 2011 $$
                Case "CHINA" : ReturnInternationalCostAdjustment = 0.215  '1/.39" 2011 $$
                Case "SOUTH EAST ASIA", "VIETNAM", "MALAYSIA" : ReturnInternationalCostAdjustment = 0.311  '1/.39" 2011 $$
            End Select
        End Function
        ''' <summary>
        ''' Prices a station as wall cost times a purpose multiplier plus excavation cost. StageC is
        ''' filled in turn by the quantity, wall-cost and excavation calls, and its Cwall and Cexc
        ''' are read only after all three have run. Example: Cwall 2000 and Cexc 500 for a subway
        ''' give 2000 * 10 + 500 = 20500.
        ''' </summary>
        Public Function StationCostEstimate(ByRef o As MOD_SubwayAlignment.StationTemplate, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef PurposeType As Integer) As Double
            Dim Minst, Mmat As Double
            ' Minst and Mmat are filled here from the first DEEP_COST entry and passed on to both
            ' the wall-cost and the excavation-cost routines.
            MOD_COST.COST_SetInstallationMaterialFactors(P3.DEEP_COST(0), Minst, Mmat)


            Dim W As MOD_Walls.Wall = GetStationWall(o, P3)

            ' Borings(1) is copied in first as the fallback; the closest boring to the station
            ' reference point overwrites it only when the search returns an index.
            Dim bnear As New MOD_BoringClass.Boring(False, False)
            Dim zOBC As MOD_BoringClass.Boring = P3.Borings(1)
            zOBC.CopyTo(bnear, False, False)

            Dim L As New List(Of Integer)
            L = P3.GetBoringListClosest(o.PointOfRef.X, o.PointOfRef.Y, 1)
            If L IsNot Nothing Then
                If L.Count > 0 Then
                    Dim zOBC2 As MOD_BoringClass.Boring = P3.Borings(L(0))
                    zOBC2.CopyTo(bnear, False, False) 'borings
                End If
            End If

            'setup top and bottom
            Dim te As Double = o.Depth
            ' A zero station depth is replaced by the first layer's elevation minus the base
            ' elevation; the bottom is then taken 35% deeper, e.g. te = 20 gives bot = 27.
            If te = 0 Then te = bnear.MyLayers(1).EL - o.EL_BASE 'set depth based on "rock" - one layer into the rock??
            Dim bot As Double = te * 1.35

            Dim perim As Double = o.ReturnPerimeterLength

            Dim StageC As New MOD_COST.StageCost
            Dim zInst As New MOD_WallResults.WallInstance
            zInst.Top = o.TopElevation
            ' The wall instance length is measured from the station top down to bot.
            zInst.L = zInst.Top - bot
            MOD_COST.Calculate_Wall_Quantities(W, StageC, P3.DEEP_COST(0), bnear, False, P3.GeneralInfo, o.Depth, Nothing, bot, False, True, perim, zInst, P3)
            MOD_COST.CalculateIndividualWallCosts(Minst, Mmat, W, P3.DEEP_COST(0), StageC, P3.GeneralInfo, Nothing, False, bot)

            AddExcavationVolumes(0, o, bnear, StageC, P3.DEEP_COST(0), P3, Minst, Mmat)

            Dim CMult As Double = 1.0
            ' An unknown purpose keeps the multiplier 1.0, so walls are counted once.
            Select Case PurposeType
                Case PURPOSE_SUBWAY : CMult = 10.0
                Case PURPOSE_WATER : CMult = 4.0
                Case PURPOSE_HIGHWAY : CMult = 2.0
                Case PURPOSE_MICROTUNNEL : CMult = 1.5
            End Select

            StationCostEstimate = StageC.Cwall * CMult + StageC.Cexc
        End Function
        ''' <summary>
        ''' Mode 0 uses the first wall of the first design section. Mode 1 looks for a wall section
        ''' whose type equals WallTypeUser and falls back to that design-section wall. Mode 2 builds
        ''' a copy of WallSections(0) with the requested type when none matches; the copy is not
        ''' added to P3.WallSections. Any other mode returns Nothing.
        ''' </summary>
        Public Function GetStationWall(ByRef o As MOD_SubwayAlignment.StationTemplate, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_Walls.Wall
            Select Case o.WallTypeMode
                Case 0 : Return P3.WallSections(P3.DesignSections(0).MyWallIndex(0))
                Case 1
                    For Each w In P3.WallSections
                        If w.WallType = o.WallTypeUser Then
                            Return w
                        End If
                    Next
                    Return P3.WallSections(P3.DesignSections(0).MyWallIndex(0))
                Case 2
                    For Each w In P3.WallSections
                        If w.WallType = o.WallTypeUser Then
                            Return w
                        End If
                    Next
                    'make it
                    Dim www As New MOD_Walls.Wall
                    MOD_Walls.CopyWallSection(P3.WallSections(0), www, True, True, True)
                    www.WallType = o.WallTypeUser

                    Return www
            End Select
            Return Nothing
        End Function
        ''' <summary>
        ''' Adds station excavation volumes into STC with +=, so calling it again on the same
        ''' StageCost accumulates, then prices excavation on the updated totals.
        ''' </summary>
        Public Sub AddExcavationVolumes(ByRef MyN As Integer, ByRef o As MOD_SubwayAlignment.StationTemplate, ByRef B As MOD_BoringClass.Boring, ByRef STC As MOD_COST.StageCost, ByRef C As MOD_COST.COST, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Minst As Double, ByRef Mmat As Double)
            'adds to normal the cost of excavation - based on the template stored in O and the layers in B (empty layers in OBC)
            'assume the unsupported is within soil??
            Dim MyCostClass As New MOD_COST3D.COST3D_Calculator
            Dim area As Double = o.ReturnArea

            Dim Vsoil As Double = o.Depth * area
            Dim VTElim As Double = 0.0#
            VTElim = Math.Max(VTElim, 0)
            ' Rock volume comes from boring B between the station top and top minus depth over the
            ' station area; soil is the rest of the prism.
            Dim Vrock As Double = MyCostClass.VOL_RockUser(B, o.TopElevation, o.TopElevation - o.Depth, area, P3)
            'reduce rock by excavation method
            Vsoil = Vsoil - Vrock
            ' Soil cannot go negative even when the rock volume exceeds depth * area.
            Vsoil = Math.Max(Vsoil, 0)
            ' The haul volume is swelled by VOL_EXP percent: 1000 in place with VOL_EXP 25 hauls
            ' 1250.
            Dim Vtot = (Vsoil + Vrock) * (1 + C.C_EXC.VOL_EXP / 100)

            'setup compaction addition -ASSUME ONLY SOIL IS COMPACTED (NOT GROUT!!!!!!!!!!!!!

            Dim vcomp As Double = 0
            ' VTElim stays zero above, so vcomp is zero even with Use_Mcompact set, and Vexc_Back
            ' gets nothing added.
            If C.C_EXC.Use_Mcompact Then vcomp = VTElim

            'setup hazmat
            Dim emat As Double = 0.0#
            ' Type 0 contaminates nothing, type 1 all soil and rock, and type 3 the CP percent
            ' share, e.g. 1000 with CP 20 gives 200; any other type leaves 0.
            Select Case C.C_EXC.ContaminationType
                Case 0 : emat = 0
                Case 1 : emat = Vsoil + Vrock
                Case 3 : emat = (Vsoil + Vrock) * C.C_EXC.CP / 100.0#
            End Select

            ' With UnitSystem 1 every volume, contamination included, is divided by 27 before
            ' being added to STC.
            If P3.GeneralInfo.UnitSystem = 1 Then
                Dim z1 As Double = 1.0# / 27.0#
                Vsoil = Vsoil * z1
                Vrock = Vrock * z1
                Vtot = Vtot * z1
                VTElim = VTElim * z1
                vcomp = vcomp * z1
                emat = emat * z1
            End If

            STC.Vexc_Back += VTElim
            STC.Vexc_Comp += vcomp
            STC.Vexc_Cont += emat

            STC.Vexc_Soil += Vsoil
            STC.Vexc_Rock += Vrock
            STC.Vexc_Haul += Vtot

            Dim nHS As Double = 1.5
            ' The excavation cost is computed from the accumulated STC volumes together with
            ' Minst, Mmat and nHS.
            MyCostClass.Calculate_ExcavationCost(STC, Minst, Mmat, nHS, C, 3)
        End Sub
    End Class
End Module
