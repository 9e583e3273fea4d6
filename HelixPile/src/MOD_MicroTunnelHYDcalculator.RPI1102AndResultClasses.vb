' Computes RPI1102 design factors and stores and summarises hydraulic-fracture results for
' microtunnel analyses. The RPI1102 functions bring inputs into one unit system, pick or blend
' between fixed curves, and return a factor. HydFractureAnalysisSettings holds the analysis inputs
' and can clone, save, load and convert them between unit systems. Each HydFractureStageResults
' reduces its point list to peak values through SetMaxValues. HYDfractureStageResultHolder gathers
' those stages per item and builds string tables from the peaks, so SetMaxValues must run before
' any holder query.
Imports OPENTK4
Imports OpenTK.Graphics.OpenGL4
Imports DeepEx2
Imports dxSectionTriangulator.dxSectionTri
Imports HelixPile.MOD_MicroTunnelHYDcalculator
Imports System.Xml
Imports Clipper2Lib
Imports HelixPile.ModMain

Partial Module MOD_MicroTunnelHYDcalculator
#Region "RPI1102 CLASSES"
    Partial Public Class MicroTunnelHydraulicFractureCalculator
#Region "RPI1102"

        Shared Function RPI1102_Be(SoilRelativeDensity As Double) As Double
            Dim SRD = Math.Min(Math.Max(SoilRelativeDensity, 0), 1)
            Dim y1 As Double
            Dim y2 As Double
            Return Find_VALinBetweenX(SoilRelativeDensity, 0, y1, 1, y2)
        End Function
        ''' <summary>
        ''' Gives a depth-based impact factor, with separate rules for train and non-train loads.
        ''' Depth is copied, so the caller's ByRef value is left unchanged. When UnitSystem is above
        ''' 1 the copy is scaled by ft_m, so the 5 and 30 breakpoints are always checked in one unit
        ''' system.
        ''' </summary>
        Shared Function RPI1102_ImpactFactor(ByRef Depth As Double, ByRef LOAD_IS_TRAIN As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim SecondDepth = Depth
            Dim IfSlope = 0.030
            If MyI.UnitSystem > 1 Then SecondDepth *= ft_m
            ' A train load gives 1.75 at depth 5 or less and 1 from depth 30. Between those it
            ' falls by 0.03 per unit of depth, for example depth 15 gives 1.75 - 0.03*10 = 1.45.
            ' At depth 30 the line reaches 1.0 exactly, so the value does not jump there.
            If LOAD_IS_TRAIN = True Then
                If SecondDepth <= 5 Then
                    Return 1.75
                ElseIf SecondDepth >= 30 Then
                    Return 1
                Else
                    Return Math.Max(1.75 - IfSlope * (SecondDepth - 5), 1)
                End If
            Else
                ' A non-train load starts at 1.5 and falls by the same slope, never going below 1.
                ' For example, depth 15 gives 1.2, while depth 25 would give 0.9 and is raised to
                ' 1.
                If SecondDepth <= 5 Then
                    Return 1.5
                Else
                    Return Math.Max(1.5 - IfSlope * (SecondDepth - 5), 1)
                End If
            End If
        End Function
        ''' <summary>
        ''' Picks between three curves keyed on soil modulus, each taking the ratio tw/D. Below the
        ''' first key or above the last, the end curve is used on its own. Between two keys, the
        ''' values of the two neighbouring curves and their keys go to Find_VALinBetweenX.
        ''' </summary>
        Shared Function RPI1102_Khr(ByRef tw As Double, ByRef D As Double, ByRef ERsoil As Double, ByRef MyI As ProjectInformation) As Double
            ' Modulus keys for curves 0, 1 and 2 must stay in ascending order, because the range
            ' checks below depend on it.
            Dim krarray(2) As Double
            krarray(0) = 720
            krarray(1) = 1440
            krarray(2) = 2880
            Dim MyE = ERsoil
            ' The modulus is brought into unit system 1 before comparing, since the keys are
            ' expressed in that system.
            If MyI.UnitSystem <> 1 Then MyE *= ModMain.DetermineUnitConvertorStress(MyI.UnitSystem, 1)
            Dim TwoDtRACTIO = tw / D
            Dim y1 As Double
            Dim y2 As Double

            If MyE <= krarray(0) Then Return RPI1102_Khr_CurveValue(0, TwoDtRACTIO)
            If MyE >= krarray(2) Then Return RPI1102_Khr_CurveValue(2, TwoDtRACTIO)
            ' For example, MyE = 1080 lies in (720, 1440], so curves 0 and 1 are evaluated at the
            ' same ratio and blended by MyE.
            If MyE > krarray(0) And MyE <= krarray(1) Then
                y1 = RPI1102_Khr_CurveValue(0, TwoDtRACTIO)
                y2 = RPI1102_Khr_CurveValue(1, TwoDtRACTIO)
                Return Find_VALinBetweenX(MyE, krarray(0), y1, krarray(1), y2)
            End If
            If MyE > krarray(1) And MyE <= krarray(2) Then
                y1 = RPI1102_Khr_CurveValue(1, TwoDtRACTIO)
                y2 = RPI1102_Khr_CurveValue(2, TwoDtRACTIO)
                Return Find_VALinBetweenX(MyE, krarray(1), y1, krarray(2), y2)
            End If
        End Function
        Shared Function RPI1102_Khr_CurveValue(CurveNumber As Int32, ByRef x As Double) As Double
            Select Case CurveNumber
                Case 0

                Case 1

                Case 2

            End Select
        End Function

        ''' <summary>
        ''' Picks between three curves keyed on H at 6, 10 and 14, in the same way RPI1102_Khr does
        ''' with modulus. Below 6 or above 14 the end curve is used; otherwise the two bracketing
        ''' curves are blended with Find_VALinBetweenX.
        ''' </summary>
        Shared Function RPI1102_Ghr(ByRef D As Double, ByRef H As Double, ByRef MyI As ProjectInformation) As Double
            Dim GhrArray(2) As Double
            GhrArray(0) = 6
            GhrArray(1) = 10
            GhrArray(2) = 14
            Dim MyH = H
            Dim y1 As Double
            Dim y2 As Double
            Dim MyD = D
            ' For unit systems above 1, H is scaled by the length factor and D by the Dx factor,
            ' so both match the keys.
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion
                UC = ModMain.DetermineUnitConvertor(MyI.UnitSystem, 1)
                MyH *= UC.L
                MyD *= UC.Dx
            End If
            Dim RatioDH = MyD
            If MyH <= GhrArray(0) Then Return RPI1102_Ghr_CurveValue(0, RatioDH)
            If MyH >= GhrArray(2) Then Return RPI1102_Ghr_CurveValue(2, RatioDH)
            If MyH > GhrArray(0) And MyH <= GhrArray(1) Then
                y1 = RPI1102_Ghr_CurveValue(0, RatioDH)
                y2 = RPI1102_Ghr_CurveValue(1, RatioDH)
                Return Find_VALinBetweenX(MyH, GhrArray(0), y1, GhrArray(1), y2)
            End If
            If MyH > GhrArray(1) And MyH <= GhrArray(2) Then
                y1 = RPI1102_Ghr_CurveValue(1, RatioDH)
                y2 = RPI1102_Ghr_CurveValue(2, RatioDH)
                Return Find_VALinBetweenX(MyH, GhrArray(1), y1, GhrArray(2), y2)
            End If
        End Function
        Shared Function RPI1102_Ghr_CurveValue(CurveNumber As Int32, ByRef x As Double) As Double
            Select Case CurveNumber
                Case 0

                Case 1

                Case 2

            End Select
        End Function
#End Region
    End Class
#Region "CLASSES"
    ''' <summary>
    ''' Holds the inputs for a hydraulic-fracture run; the values set on each field are the starting
    ''' defaults for a new object.
    ''' </summary>
    Public Class HydFractureAnalysisSettings
        Public PerformHYDanalysis As Boolean = False
        Public HeadPressure As Double = 20
        Public MudFlowRate As Double = 300
        Public tFluid As Double = 12
        Public FluidViscocity As Double = 20
        Public StartsFromMinX As Boolean = True
        Public StageToPerform As Int32 = -1
        ''' <summary>
        ''' Copies all seven fields into a new object, so later edits to the copy do not affect this
        ''' one.
        ''' </summary>
        Function Clone() As HydFractureAnalysisSettings
            Return New HydFractureAnalysisSettings With {.PerformHYDanalysis = PerformHYDanalysis, .HeadPressure = HeadPressure, .StartsFromMinX = StartsFromMinX, .StageToPerform = StageToPerform, .MudFlowRate = MudFlowRate, .tFluid = tFluid, .FluidViscocity = FluidViscocity}
        End Function
        ''' <summary>
        ''' Writes one element named GENNAME, carrying an ID attribute and one child element per
        ''' field. ReadXML matches those child names, so renaming one here needs the same change
        ''' there.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As String, Optional ByVal GENNAME As String = "HydFractureAnalysisSettings")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PerformHYDanalysis", PerformHYDanalysis)
            w.WriteElementString("HeadPressure", HeadPressure)
            w.WriteElementString("StartsFromMinX", StartsFromMinX)
            w.WriteElementString("StageToPerform", StageToPerform)

            w.WriteElementString("MudFlowRate", MudFlowRate)
            w.WriteElementString("tFluid", tFluid)
            w.WriteElementString("FluidViscocity", FluidViscocity)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads the children of a settings element by local name, converting each text value
        ''' through implicit conversion. Unknown names are ignored, and fields with no matching
        ''' child keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)

            For Each wnn As XmlNode In wn
                Select Case wnn.LocalName
                    Case "PerformHYDanalysis" : PerformHYDanalysis = wnn.InnerText
                    Case "HeadPressure" : HeadPressure = wnn.InnerText
                    Case "StartsFromMinX" : StartsFromMinX = wnn.InnerText
                    Case "StageToPerform" : StageToPerform = wnn.InnerText


                    Case "MudFlowRate" : MudFlowRate = wnn.InnerText
                    Case "tFluid" : tFluid = wnn.InnerText
                    Case "FluidViscocity" : FluidViscocity = wnn.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Converts stored values only when the two unit systems differ; HeadPressure is then
        ''' always scaled by the pressure factor. Flow rate is multiplied by 0.26417217685798894
        ''' going into system 0 and by 3.78541 coming out of it. These two factors are reciprocals,
        ''' so a round trip restores the value.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean, ByVal U1 As Int32, ByRef U2 As Int32)

            If U1 <> U2 Then
                HeadPressure *= u.PR
                ' Going into system 0, tFluid is multiplied by u.S and by 1e5. Coming out of
                ' system 0, it is multiplied by 1e-3, then 1e-2, then u.S, so the combined factor
                ' is 1e-5 times u.S.
                If U2 = 0 Then
                    MudFlowRate *= 0.26417217685798894
                    tFluid *= u.S
                    tFluid *= 100000
                End If
                If U1 = 0 Then
                    MudFlowRate *= 3.78541
                    tFluid *= 0.001
                    tFluid *= 0.01
                    tFluid *= u.S
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Collects the stage results for one item, with ItemName used as the row label in summary
    ''' tables.
    ''' </summary>
    Public Class HYDfractureStageResultHolder
        Public MyItemIndex As Int32
        Public ItemName As String = " "
        Public RES As New List(Of HydFractureStageResults)
        Sub New()

        End Sub
        ''' <summary>
        ''' Builds a table indexed (column, row) with one row per holder. Row 0 holds the column
        ''' titles and row 1 the units. For example, 3 holders give upper bounds (7, 4), so rows 2
        ''' to 4 hold data.
        ''' </summary>
        Shared Function GenerateSummaryTableForList(ByRef L As List(Of HYDfractureStageResultHolder), ByRef MyI As ProjectInformation) As String(,)
            Dim StageCount = L.Count - 1
            Dim OutputXXX(7, StageCount + 2) As String

            Dim cnt As Int32 = 0
            OutputXXX(0, cnt) = "Pipeline"
            OutputXXX(1, cnt) = "Pmax"
            OutputXXX(2, cnt) = "U.fluid.max"
            OutputXXX(3, cnt) = "sv'.max"
            OutputXXX(4, cnt) = "u.max"
            OutputXXX(5, cnt) = "Pull.max"
            OutputXXX(6, cnt) = "RAT.max"
            OutputXXX(7, cnt) = "RAT.max"
            cnt += 1
            OutputXXX(0, cnt) = "Name"
            OutputXXX(1, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(2, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(3, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(4, cnt) = "(" & MyI.UnitS & ")"

            OutputXXX(5, cnt) = "(" & MyI.UnitF & ")"
            OutputXXX(6, cnt) = "Inst."
            OutputXXX(7, cnt) = "Oper."

            For Each r In L
                cnt += 1
                ' An empty name is replaced with a space in the holder itself, not only in the
                ' table.
                If r.ItemName = "" Then r.ItemName = " "
                OutputXXX(0, cnt) = r.ItemName
                ' Pressure-type peaks are rounded to one more decimal than RoundF, while force and
                ' the two ratio columns use RoundF.
                OutputXXX(1, cnt) = Math.Round(r.ReturnPmax, MyI.RoundF + 1)
                OutputXXX(2, cnt) = Math.Round(r.ReturnUfluidmax, MyI.RoundF + 1)
                OutputXXX(3, cnt) = Math.Round(r.ReturnSvmax, MyI.RoundF + 1)
                OutputXXX(4, cnt) = Math.Round(r.ReturnUmax, MyI.RoundF + 1)
                OutputXXX(5, cnt) = Math.Round(r.ReturnPullmax, MyI.RoundF)
                OutputXXX(6, cnt) = Math.Round(r.ReturnStressMaxInst, MyI.RoundF)
                OutputXXX(7, cnt) = Math.Round(r.ReturnStressMaxOP, MyI.RoundF)
            Next
            Return OutputXXX
        End Function
        ''' <summary>
        ''' Builds the same table layout as GenerateSummaryTableForList, but with one row per stage
        ''' of this holder, labelled by MyN. The two ratio columns are rounded to a fixed 3
        ''' decimals.
        ''' </summary>
        Function GenerateAllRes(ByRef MyI As ProjectInformation) As String(,)
            Dim STAGECount = Me.RES.Count - 1
            Dim OutputXXX(7, STAGECount + 2) As String

            Dim cnt As Int32 = 0
            OutputXXX(0, cnt) = "Stage"
            OutputXXX(1, cnt) = "Pmax"
            OutputXXX(2, cnt) = "U.fluid.max"
            OutputXXX(3, cnt) = "sv'.max"
            OutputXXX(4, cnt) = "u.max"
            OutputXXX(5, cnt) = "Pull.max"
            OutputXXX(6, cnt) = "RAT.max"
            OutputXXX(7, cnt) = "RAT.max"
            cnt += 1
            OutputXXX(0, cnt) = "Number"
            OutputXXX(1, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(2, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(3, cnt) = "(" & MyI.UnitS & ")"
            OutputXXX(4, cnt) = "(" & MyI.UnitS & ")"

            OutputXXX(5, cnt) = "(" & MyI.UnitF & ")"
            OutputXXX(6, cnt) = "Inst."
            OutputXXX(7, cnt) = "Oper."

            For Each s In RES
                cnt += 1
                OutputXXX(0, cnt) = s.MyN
                OutputXXX(1, cnt) = Math.Round(s.Pmax, MyI.RoundF + 1)
                OutputXXX(2, cnt) = Math.Round(s.UfluidMax, MyI.RoundF + 1)
                OutputXXX(3, cnt) = Math.Round(s.svMAX, MyI.RoundF + 1)
                OutputXXX(4, cnt) = Math.Round(s.uMax, MyI.RoundF + 1)
                OutputXXX(5, cnt) = Math.Round(s.PullForceMax, MyI.RoundF)
                OutputXXX(6, cnt) = Math.Round(s.StressMaxInst, 3)
                OutputXXX(7, cnt) = Math.Round(s.StressMaxOP, 3)
            Next
            Return OutputXXX
        End Function
        ''' <summary>
        ''' The function name acts as the running maximum and starts at 0. An empty RES therefore
        ''' returns 0, and the result is never below 0. The other Return*max functions here follow
        ''' the same pattern.
        ''' </summary>
        Function ReturnPmax() As Double
            For Each r In Me.RES
                ReturnPmax = Math.Max(ReturnPmax, r.Pmax)
            Next
        End Function
        Function ReturnUfluidmax() As Double
            For Each r In Me.RES
                ReturnUfluidmax = Math.Max(ReturnUfluidmax, r.UfluidMax)
            Next
        End Function
        Function ReturnSvmax() As Double
            For Each r In Me.RES
                ReturnSvmax = Math.Max(ReturnSvmax, r.svMAX)
            Next
        End Function
        Function ReturnUmax() As Double
            For Each r In Me.RES
                ReturnUmax = Math.Max(ReturnUmax, r.uMax)
            Next
        End Function
        Function ReturnPullmax() As Double
            For Each r In Me.RES
                ReturnPullmax = Math.Max(ReturnPullmax, r.PullForceMax)
            Next
        End Function
        Function ReturnStressMaxInst() As Double
            For Each r In Me.RES
                ReturnStressMaxInst = Math.Max(ReturnStressMaxInst, r.StressMaxInst)
            Next
        End Function
        Function ReturnStressMaxOP() As Double
            For Each r In Me.RES
                ReturnStressMaxOP = Math.Max(ReturnStressMaxOP, r.StressMaxOP)
            Next
        End Function

        ''' <summary>
        ''' Gathers, in holder order, every stage from every holder whose MyN equals the given
        ''' number. A holder may contribute more than one stage.
        ''' </summary>
        Shared Function ReturnListOnStage(ByRef MyN As Int32, ByRef L As List(Of HYDfractureStageResultHolder)) As List(Of HydFractureStageResults)
            Dim RETURNLIST As New List(Of HydFractureStageResults)
            For Each ll In L
                For Each z In ll.RES
                    If z.MyN = MyN Then RETURNLIST.Add(z)
                Next
            Next
            Return RETURNLIST
        End Function
        ''' <summary>
        ''' Returns the largest peak over all holders for each requested code: 0 is Pmax, 1 is fluid
        ''' pressure, 2 is sv and 3 is u. Other codes are ignored. Results for all the codes share
        ''' one running maximum starting at 0, so listing a code twice has no extra effect.
        ''' </summary>
        Shared Function ReturnMaxVal(ByRef TYPERES As List(Of Int32), ByRef L As List(Of HYDfractureStageResultHolder)) As Double

            For Each r In TYPERES
                Select Case r
                    Case 0
                        For Each ll In L
                            ReturnMaxVal = Math.Max(ReturnMaxVal, ll.ReturnPmax)
                        Next
                    Case 1
                        For Each ll In L
                            ReturnMaxVal = Math.Max(ReturnMaxVal, ll.ReturnUfluidmax)
                        Next
                    Case 2
                        For Each ll In L
                            ReturnMaxVal = Math.Max(ReturnMaxVal, ll.ReturnSvmax)
                        Next
                    Case 3
                        For Each ll In L
                            ReturnMaxVal = Math.Max(ReturnMaxVal, ll.ReturnUmax)
                        Next

                End Select
            Next

        End Function
        ''' <summary>
        ''' Has no declared return type, so it returns an Object holding a Double; the shared
        ''' ReturnDisplacementMax converts it with CDbl.
        ''' </summary>
        Function ReturnDisplacementMaxDX()
            Dim MyVALUE As Double
            For Each r In Me.RES
                MyVALUE = Math.Max(MyVALUE, r.DisplacementMAXDX)
            Next
            Return MyVALUE
        End Function
        Shared Function ReturnDisplacementMax(ByRef L As List(Of HYDfractureStageResultHolder)) As Double
            Dim MyVALUE As Double = 0
            For Each ll In L
                MyVALUE = Math.Max(MyVALUE, CDbl(ll.ReturnDisplacementMaxDX))
            Next
            Return MyVALUE
        End Function
        Function ReturnMaxMoment() As Double
            For Each r In Me.RES
                ReturnMaxMoment = Math.Max(ReturnMaxMoment, r.MomentMax)
            Next
        End Function
        ''' <summary>
        ''' This shared version takes the largest of each holder's instance ReturnMaxMoment,
        ''' starting from 0.
        ''' </summary>
        Shared Function ReturnMaxMoment(ByRef L As List(Of HYDfractureStageResultHolder)) As Double
            Dim MyVALUE As Double = 0
            For Each ll In L
                MyVALUE = Math.Max(MyVALUE, ll.ReturnMaxMoment)
            Next
            Return MyVALUE
        End Function
        Function ReturnMaxAxialOper() As Double
            For Each r In Me.RES
                ReturnMaxAxialOper = Math.Max(ReturnMaxAxialOper, r.AxialOperMAX)
            Next
        End Function
        ''' <summary>
        ''' This shared version takes the largest of each holder's instance ReturnMaxAxialOper,
        ''' starting from 0.
        ''' </summary>
        Shared Function ReturnMaxAxialOper(ByRef L As List(Of HYDfractureStageResultHolder)) As Double
            Dim MyVALUE As Double = 0
            For Each ll In L
                MyVALUE = Math.Max(MyVALUE, ll.ReturnMaxAxialOper)
            Next
            Return MyVALUE
        End Function
    End Class
    Partial Public Class HydFractureStageResults
        ''' <summary>
        ''' Stage number, used for the table labels and for matching in ReturnListOnStage.
        ''' </summary>
        Public MyN As Int32
        Public Pmax As Double = 0
        Public UfluidMax As Double = 0
        Public svMAX As Double = 0
        Public uMax As Double = 0
        Public PullForceMax As Double = 0
        Public StressMaxInst As Double = 0
        Public StressMaxOP As Double = 0
        Public StressCheckMax As Double = 0
        Public SettlementMax As Double = 0
        Public PminMax As Double = 0
        Public MomentMax As Double = 0
        Public AxialOperMAX As Double = 0
        Public PT As New List(Of HYDfractureResultPoint)
        Public DisplacementMAXDX As Double

        ''' <summary>
        ''' Resets the peak fields, then scans every point so the peaks reflect the current PT list.
        ''' It must be called after PT is filled and before any holder query reads these fields.
        ''' Every peak starts at 0, so an empty PT leaves the scanned peaks at 0.
        ''' </summary>
        Public Sub SetMaxValues()
            Pmax = 0 : UfluidMax = 0 : svMAX = 0 : uMax = 0 : PullForceMax = 0 : StressMaxOP = 0
            StressMaxInst = 0 : SettlementMax = 0
            DisplacementMAXDX = 0
            PminMax = 0
            For Each ss In PT
                Pmax = Math.Max(Pmax, ss.pMAX)
                svMAX = Math.Max(svMAX, ss.sv)
                UfluidMax = Math.Max(UfluidMax, ss.uFluid)
                uMax = Math.Max(uMax, ss.u)
                PullForceMax = Math.Max(PullForceMax, ss.INST.TotalThrustToPoint)
                StressMaxOP = Math.Max(StressMaxOP, ss.INST.StressCheckOperation)
                StressMaxInst = Math.Max(StressMaxInst, ss.INST.StressCheckInstallation)
                SettlementMax = Math.Max(SettlementMax, ss.SettlementDX)
                PminMax = Math.Max(PminMax, ss.pMIN)
                ' Displacement is compared by vector length, so the peak is a magnitude regardless
                ' of direction.
                DisplacementMAXDX = Math.Max(ss.Displacement.Length, DisplacementMAXDX)
            Next
            ' StressCheckMax, MomentMax and AxialOperMAX are not reset above; they are overwritten
            ' here after the scan.
            StressCheckMax = Math.Max(StressMaxInst, StressMaxOP)
            MomentMax = ReturnMaxMoment()
            AxialOperMAX = ReturnMaxAxialOperational()
        End Sub
        ''' <summary>
        ''' Returns the higher Z of the first and last points. With a single point both ends are
        ''' that point, and with a null or empty list the result is 0.
        ''' </summary>
        Function ELmaxStartEnd() As Double
            If PT Is Nothing Then Return 0
            If PT.Count = 0 Then Return 0
            Return Math.Max(PT(0).PT.Z, PT(PT.Count - 1).PT.Z)
        End Function
    End Class
#End Region
#End Region
End Module
