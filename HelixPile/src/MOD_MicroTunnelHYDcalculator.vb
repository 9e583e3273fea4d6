' Two classes support a micro-tunnel hydraulic fracture calculation. HYDfractureViewResults holds
' on/off flags for result series and turns them into a yes/no answer or an ordered list of integer
' series codes. MicroTunnelHydraulicFractureCalculator holds the calculation options: integer mode
' fields, each paired with named constants for its allowed values, plus numeric inputs and two
' settlement factor tables that the constructor fills with defaults. ModifyUnits rescales some
' inputs in place, Clone copies them into a fresh instance, and WriteToXML writes them as one XML
' element.
Imports HelixPile.ModMain
Imports HelixPile.Mod_Math


Partial Module MOD_MicroTunnelHYDcalculator

    Public Class HYDfractureViewResults

        Public ViewPmax As Boolean
        Public ViewPallow As Boolean 'Pallow
        Public ViewSVE As Boolean
        Public ViewG As Boolean
        Public ViewFluidPressure As Boolean
        Public ViewU As Boolean
        Public ViewPullForce As Boolean
        Public ViewStressCheckType As Integer = 0 'by default
        Public ViewSettlement As Boolean
        Public ViewPmin As Boolean
        Public ViewSurcharge As Boolean
        Public ViewDisplacementZ As Boolean
        Public ViewBendingMomentsFEM As Boolean
        Public ViewAxialForceFEM As Boolean

        ''' <summary>
        ''' Calls ViewResults(True), so pull force counts here, while settlements are tested
        ''' separately below; any stress check type above zero also counts as a shown result.
        ''' </summary>
        Public Function ViewAnyResults() As Boolean
            If ViewResults(True) = True Then Return True
            If ViewStressCheckType > 0 Then Return True
            If ViewSettlement = True Then Return True
            If ViewSurcharge = True Then Return True
            If ViewDisplacementZ = True Then Return True
            If ViewBendingMomentsFEM = True Then Return True
            If ViewAxialForceFEM = True Then Return True

            Return False

        End Function

        ''' <summary>
        ''' Returns True only for stress check type 2; any other value falls through to the Boolean
        ''' default, False.
        ''' </summary>
        Public Function ViewStressCheckInstall() As Boolean
            If Me.ViewStressCheckType = 2 Then Return True

        End Function

        ''' <summary>
        ''' Returns True at the first set flag in the fixed list; pull force and settlement only
        ''' count when the matching optional argument is True. With the defaults, a view whose only
        ''' set flag is ViewSettlement returns False.
        ''' </summary>
        Public Function ViewResults(Optional ByVal IncludePullForce As Boolean = True, Optional ByVal IncludeSettlements As Boolean = False) As Boolean
            'If any of the results are to be displayed
            If ViewPmax = True Then Return True
            If ViewPallow = True Then Return True
            If ViewFluidPressure = True Then Return True
            If ViewG = True Then Return True
            If ViewU = True Then Return True
            If ViewSVE = True Then Return True
            If ViewFluidPressure = True Then Return True
            If ViewPmin = True Then Return True
            If IncludePullForce = True Then
                If ViewPullForce = True Then Return True
            End If
            If IncludeSettlements = True Then
                If ViewSettlement = True Then Return True
            End If

            Return False

        End Function

        ''' <summary>
        ''' Maps each set flag to a series code (Pmax 0, fluid pressure 1, SVE 2, U 3, pull force 4,
        ''' settlement 5, Pmin 6, Pallow 7) and adds them in that code order. Example: Pmax, U and
        ''' Pallow set with default arguments gives {0, 3, 7}. ViewG has no code, so a view with
        ''' only ViewG set makes ViewResults True but leaves this list empty.
        ''' </summary>
        Public Function ViewResultTypes(Optional ByVal IncludePullForce As Boolean = True, Optional ByVal IncludeSettlements As Boolean = False) As List(Of Integer)

            Dim Lout As New List(Of Integer)

            'If any of the results are to be displayed
            If ViewPmax = True Then Lout.Add(0)
            If ViewFluidPressure = True Then Lout.Add(1)
            If ViewSVE = True Then Lout.Add(2)
            If ViewU = True Then Lout.Add(3)
            If IncludePullForce = True Then
                If ViewPullForce = True Then Lout.Add(4)
            End If
            If IncludeSettlements = True Then
                If ViewSettlement = True Then Lout.Add(5)
            End If

            If ViewPmin = True Then Lout.Add(6)
            If ViewPallow = True Then Lout.Add(7)

            Return Lout

        End Function
    End Class


    Partial Public Class MicroTunnelHydraulicFractureCalculator

        ''' <summary>
        ''' Each mode field below is an Integer meant to hold one of the constants declared right
        ''' after it; nothing here checks that the stored value is one of them.
        ''' </summary>
        Public OverburdenMode As Integer = 0
        Public Const OverBurden_Vertical As Integer = 0
        Public Const OverBurden_AverageLateralVertical As Integer = 1
        Public Const OverBurden_MinLateralVertical As Integer = 2

        Public StrengthMode As Integer = 0
        Public Const StrengthMode_AtPoint As Integer = 0
        Public Const StrengthMode_AverageAtRP As Integer = 1
        Public Const StrengthModel_MinAtRP As Integer = 2

        Public RPmaxMode As Integer = 0
        Public Const RMmaxMODE_AtPoint As Integer = 0
        Public Const RMmaxMODE_User As Integer = 1

        Public RPfactorUser As Double = 0.5
        ''' <summary>
        ''' Rounded to three places, so the default is 0.667, the same as the silts default.
        ''' </summary>
        Public RpFactorSands As Double = Math.Round(2 / 3, 3)
        Public RpFactorSilts As Double = Math.Round(2 / 3, 3)
        Public RpFactorIntermediateGEO As Double = 0.5
        Public RpFactorClays As Double = 0.5

        Public FluidDensityFactor As Double = 1.19
        Public HeadPressure As Double = 0 'psi
        Public CalcStep As Double = 10
        Public FS As Double = 1.5
        Public ThrustCalcMode As Integer = 0

        Public PointMode As Integer = 0
        Public AdhesionMode As Integer = 0
        Public AdhesionPercent As Double = 50
        Public DeltaPercent As Double = 66
        Public TopArchingMode As Integer = 0 'mode
        Public Const TopArching_Ignore As Integer = 0
        Public Const TopArching_ASTM_F1962 As Integer = 1

        Public FluidDragResistance As Double = 0.025
        Public KineticDragCalculationMode As Integer = 1
        Public Const KineticDrag_DontCalculate As Integer = 0
        Public Const KineticDrag_ConstantMu As Integer = 1
        Public FluidHydrokineticPressure As Double = 10
        Public HydrokineticCalcMode As Integer = 0
        Public Const Hydrokinetic_ASTM_F1962 As Integer = 0
        Public Const Hydrokinetic_UserValue As Integer = 1

        Public PipeWeightMethod As Integer = 1 'from ASTM F1962
        Public Const PipeWeightMethod_Ignore As Integer = 0
        Public Const PipeWeightMethod_FullWater As Integer = 1
        Public Const PipeWeightMethod_Empty As Integer = 2
        Public Const PipeWeightMethod_Partial As Integer = 3
        Public PipePercentFilled As Double = 33
        Public PipeUpliftMethod As Integer = 0
        Public Const PipeUplift_Ignore As Integer = 0
        Public Const PipeUplift_FullWater As Integer = 1
        Public Const PipeUplift_DrillFluid As Integer = 2

        Public InstallationStressCalculation As Integer = 0

        Public FracEquation As Integer = 0 'f1962
        Public Const FracEquation_Pmax1 As Integer = 0
        Public Const FracEquation_MaxPmax123 As Integer = 1

        Public SettlementMode As Integer = 0
        ''' <summary>
        ''' Both tables have six entries, indices 0 to 5, and are filled by
        ''' SetDefaultSettlementFactors from the constructor.
        ''' </summary>
        Public SettlementFactorsSoft(0 To 5) As Double
        Public SettlementFactorsStiff(0 To 5) As Double

        Public MudFlowRate As Double = 300 '(Flow rate GPM)
        Public tFluid As Double = 12 'Amt of time after which flow will be maintained - used to calculate THIXOD
        Public FluidViscocity As Double = 20
        Public HDPE_PHIallow_Install As Double = 0.4
        Public HDPE_PHIallow_Operational As Double = 0.3
        Public HDPE_InstallTimeHours As Double = 24
        Public HDPE_DesignLife As Double = 50
        Public HDPE_PcFS_Install As Double = 2
        Public HDPE_PcFS_Operation As Double = 2
        Public TemperatureCalc As Integer = 0
        Public InstallationTemperature As Double = 60
        Public OperationalTemperature As Double = 73

        Public Sub New()
            SetDefaultSettlementFactors()

        End Sub

        ''' <summary>
        ''' ArraySetVal is called first with 0.67 and 0.50, then indices 1 to 5 are overwritten, so
        ''' only index 0 keeps what that call leaves. Resulting soft table from index 1: 1, 1, 2,
        ''' 0.5, 0.01; stiff table from index 1: 0.67, 0.67, 1, 0.35, 0.01.
        ''' </summary>
        Public Sub SetDefaultSettlementFactors()
            ArraySetVal(SettlementFactorsSoft, 0.67)
            ArraySetVal(SettlementFactorsStiff, 0.50)

            SettlementFactorsSoft(2) = 1
            SettlementFactorsStiff(2) = 0.67

            SettlementFactorsSoft(1) = 1
            SettlementFactorsStiff(1) = 0.67

            SettlementFactorsSoft(3) = 2
            SettlementFactorsStiff(3) = 1

            SettlementFactorsSoft(4) = 1 / 2
            SettlementFactorsStiff(4) = 0.35

            SettlementFactorsSoft(5) = 0.01
            SettlementFactorsStiff(5) = 0.01

        End Sub

        ''' <summary>
        ''' Rescales fields in place, so each call compounds on the previous values. CalcStep is
        ''' multiplied by U.L and rounded to three places, and the two pressure inputs are
        ''' multiplied by U.PR. The ByRef arguments are only read.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef U1 As Integer, ByRef U2 As Integer)
            CalcStep *= U.L
            CalcStep = Math.Round(CalcStep, 3)

            FluidDragResistance *= U.PR
            FluidHydrokineticPressure *= U.PR

            ' With U2 = 0 the flow rate is divided by 3.78541, e.g. 300 becomes about 79.25, and
            ' tFluid is multiplied by U.S and then by 100000.
            If U2 = 0 Then
                MudFlowRate *= 1 / 3.78541 'to Gal per min
                tFluid *= U.S

                tFluid *= 100000 'to US gal (because Cp = 20 in US gal based units)

            End If
            ' With U1 = 0 the flow rate is multiplied by 3.78541 and tFluid by 0.001 and 0.01
            ' (1e-5 in all) and then by U.S. These factors are the inverse of the U2 = 0 block
            ' apart from U.S. If both arguments are 0, both blocks run in turn.
            If U1 = 0 Then
                MudFlowRate *= 3.78541

                ' The two steps together scale tFluid by 0.00001, the reverse of the 100000 factor
                ' above.
                tFluid *= 0.001
                tFluid *= 0.01

                tFluid *= U.S '0.01 slugs to lb-sec2/in'

            End If

        End Sub

        ''' <summary>
        ''' Starts from a new instance, so the constructor sets the default settlement tables first.
        ''' Fields not assigned below, such as CalcStep, RPfactorUser and the two settlement tables,
        ''' keep their constructor defaults in the copy rather than the source's values.
        ''' </summary>
        Public Function Clone() As MicroTunnelHydraulicFractureCalculator

            Dim New1 As MicroTunnelHydraulicFractureCalculator = New MicroTunnelHydraulicFractureCalculator

            New1.OverburdenMode = OverburdenMode
            New1.StrengthMode = StrengthMode
            New1.RpFactorClays = RpFactorClays
            New1.RpFactorSands = RpFactorSands
            New1.RpFactorSilts = RpFactorSilts
            New1.RpFactorIntermediateGEO = RpFactorIntermediateGEO

            New1.RPmaxMode = RPmaxMode
            New1.FluidDensityFactor = FluidDensityFactor
            New1.HeadPressure = HeadPressure
            New1.FS = FS
            New1.FracEquation = FracEquation

            New1.ThrustCalcMode = ThrustCalcMode
            New1.PointMode = PointMode
            New1.TopArchingMode = TopArchingMode
            New1.AdhesionMode = AdhesionMode

            New1.AdhesionPercent = AdhesionPercent
            New1.DeltaPercent = DeltaPercent

            New1.FluidDragResistance = FluidDragResistance
            New1.KineticDragCalculationMode = KineticDragCalculationMode
            New1.FluidHydrokineticPressure = FluidHydrokineticPressure
            New1.HydrokineticCalcMode = HydrokineticCalcMode
            New1.PipePercentFilled = PipePercentFilled

            New1.PipeWeightMethod = PipeWeightMethod
            New1.PipeUpliftMethod = PipeUpliftMethod
            New1.InstallationStressCalculation = InstallationStressCalculation

            New1.SettlementMode = SettlementMode

            New1.MudFlowRate = MudFlowRate
            New1.tFluid = tFluid
            New1.FluidViscocity = FluidViscocity
            New1.HDPE_PHIallow_Install = HDPE_PHIallow_Install
            New1.HDPE_PHIallow_Operational = HDPE_PHIallow_Operational
            New1.HDPE_InstallTimeHours = HDPE_InstallTimeHours
            New1.HDPE_DesignLife = HDPE_DesignLife
            New1.HDPE_PcFS_Install = HDPE_PcFS_Install
            New1.HDPE_PcFS_Operation = HDPE_PcFS_Operation
            New1.InstallationTemperature = InstallationTemperature
            New1.OperationalTemperature = OperationalTemperature
            New1.TemperatureCalc = TemperatureCalc

            Return New1

        End Function
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute, then one child element per
        ''' setting. It closes only its own element; the caller owns the writer and its document.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter,
                            ByVal ID As String, Optional ByVal GENNAME As String = "MicroTunnelHydraulicFractureCalculator")
            With w
                .WriteStartElement(GENNAME)
                .WriteAttributeString("ID", ID)

                ' Numeric fields are passed where strings are expected, so Visual Basic converts
                ' them implicitly using the current culture's number format. Any reader has to
                ' parse them back the same way and match these element names.
                .WriteElementString("OverburdenMode", OverburdenMode)
                .WriteElementString("StrengthMode", StrengthMode)
                .WriteElementString("RpFactorClays", RpFactorClays)
                .WriteElementString("RpFactorSands", RpFactorSands)
                .WriteElementString("RpFactorSilts", RpFactorSilts)
                .WriteElementString("RpFactorIntermediateGEO", RpFactorIntermediateGEO)

                .WriteElementString("FluidDensityFactor", FluidDensityFactor)
                .WriteElementString("HeadPressure", HeadPressure)
                .WriteElementString("FS", FS)
                .WriteElementString("FracEquation", FracEquation)
                .WriteElementString("ThrustCalcMode", ThrustCalcMode)
                .WriteElementString("PointMode", PointMode)

                .WriteElementString("TopArchingMode", TopArchingMode)
                .WriteElementString("AdhesionMode", AdhesionMode)
                .WriteElementString("AdhesionPercent", AdhesionPercent)
                .WriteElementString("DeltaPercent", DeltaPercent)

                .WriteElementString("FluidDragResistance", FluidDragResistance)
                .WriteElementString("KineticDragCalculationMode", KineticDragCalculationMode)
                .WriteElementString("FluidHydrokineticPressure", FluidHydrokineticPressure)
                .WriteElementString("HydrokineticCalcMode", HydrokineticCalcMode)
                .WriteElementString("PipePercentFilled", PipePercentFilled)

                .WriteElementString("PipeWeightMethod", PipeWeightMethod)
                .WriteElementString("PipeUpliftMethod", PipeUpliftMethod)
                .WriteElementString("InstallationStressCalculation", InstallationStressCalculation)

                ' CalcStep, RPmaxMode, RPfactorUser and the settlement tables are not among the
                ' elements written.
                .WriteElementString("SettlementMode", SettlementMode)
                .WriteElementString("MudFlowRate", MudFlowRate)
                .WriteElementString("tFluid", tFluid)
                .WriteElementString("FluidViscocity", FluidViscocity)
                .WriteElementString("HDPE_PHIallow_Install", HDPE_PHIallow_Install)
                .WriteElementString("HDPE_PHIallow_Operational", HDPE_PHIallow_Operational)
                .WriteElementString("HDPE_InstallTimeHours", HDPE_InstallTimeHours)
                .WriteElementString("HDPE_DesignLife", HDPE_DesignLife)
                .WriteElementString("HDPE_PcFS_Install", HDPE_PcFS_Install)
                .WriteElementString("HDPE_PcFS_Operation", HDPE_PcFS_Operation)
                .WriteElementString("InstallationTemperature", InstallationTemperature)
                .WriteElementString("OperationalTemperature", OperationalTemperature)
                .WriteElementString("TemperatureCalc", TemperatureCalc)
                .WriteEndElement()

            End With

        End Sub


    End Class

End Module
