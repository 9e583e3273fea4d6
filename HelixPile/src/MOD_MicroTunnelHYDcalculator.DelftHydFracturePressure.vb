' Works out the limiting fluid pressure against hydraulic fracture at a point along a
' micro-tunnel, and loads the calculator's settings from XML. ReadXML copies numbered settings
' onto the class fields, and those fields then steer both calculations.
' CalculateHYDpressureDelftOnBoring works from one boring, its pore pressure and a groundwater
' level. CalculateHYDpressureDelftOnDesignSection first picks a boring at a station on a design
' section, then gets stresses and pore pressure from that section. Both find the soil layer at the
' elevation and pick an overburden pressure, then derive shear modulus from Young's modulus. They
' call PmaxFromEquation once, or sample elevations up to a recovery depth and take the minimum or
' the average, filling an optional result record along the way.
Partial Module MOD_MicroTunnelHYDcalculator


    Partial Public Class MicroTunnelHydraulicFractureCalculator


        ''' <summary>
        ''' Matches each node by local name. Unknown names are ignored, and settings with no node
        ''' keep their current values. CInt and CDbl read the text with current-culture number
        ''' formats and throw on text that is not numeric.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wn
                Select Case w.LocalName
                    Case "OverburdenMode" : OverburdenMode = CInt(w.InnerText)
                    Case "StrengthMode" : StrengthMode = CInt(w.InnerText)
                    Case "RpFactorClays" : RpFactorClays = CDbl(w.InnerText)
                    Case "RpFactorSands" : RpFactorSands = CDbl(w.InnerText)
                    Case "RpFactorSilts" : RpFactorSilts = CDbl(w.InnerText)
                    Case "RpFactorIntermediateGEO" : RpFactorIntermediateGEO = CDbl(w.InnerText)
                    Case "FluidDensityFactor" : FluidDensityFactor = CDbl(w.InnerText)
                    Case "HeadPressure" : HeadPressure = CDbl(w.InnerText)
                    Case "FS" : FS = CDbl(w.InnerText)
                    Case "FracEquation" : FracEquation = CInt(w.InnerText)
                    Case "ThrustCalcMode" : ThrustCalcMode = CInt(w.InnerText)
                    Case "TopArchingMode" : TopArchingMode = CInt(w.InnerText)
                    Case "PointMode" : PointMode = CInt(w.InnerText)
                    Case "AdhesionMode" : AdhesionMode = CInt(w.InnerText)
                    Case "AdhesionPercent" : AdhesionPercent = CDbl(w.InnerText)
                    Case "DeltaPercent" : DeltaPercent = CDbl(w.InnerText)
                    Case "FluidDragResistance" : FluidDragResistance = CDbl(w.InnerText)
                    Case "KineticDragCalculationMode" : KineticDragCalculationMode = CInt(w.InnerText)
                    Case "FluidHydrokineticPressure" : FluidHydrokineticPressure = CDbl(w.InnerText)
                    Case "HydrokineticCalcMode" : HydrokineticCalcMode = CInt(w.InnerText)
                    Case "PipePercentFilled" : PipePercentFilled = CDbl(w.InnerText)
                    Case "PipeWeightMethod" : PipeWeightMethod = CInt(w.InnerText)
                    Case "PipeUpliftMethod" : PipeUpliftMethod = CInt(w.InnerText)
                    Case "InstallationStressCalculation" : InstallationStressCalculation = CInt(w.InnerText)
                    Case "SettlementMode" : SettlementMode = CInt(w.InnerText)
                    Case "MudFlowRate" : MudFlowRate = CDbl(w.InnerText)
                    Case "tFluid" : tFluid = CDbl(w.InnerText)
                    Case "FluidViscocity" : FluidViscocity = CDbl(w.InnerText)
                    Case "HDPE_PHIallow_Install" : HDPE_PHIallow_Install = CDbl(w.InnerText)
                    Case "HDPE_PHIallow_Operational" : HDPE_PHIallow_Operational = CDbl(w.InnerText)
                    Case "HDPE_InstallTimeHours" : HDPE_InstallTimeHours = CDbl(w.InnerText)
                    Case "HDPE_DesignLife" : HDPE_DesignLife = CDbl(w.InnerText)
                    Case "HDPE_PcFS_Install" : HDPE_PcFS_Install = CDbl(w.InnerText)
                    Case "HDPE_PcFS_Operation" : HDPE_PcFS_Operation = CDbl(w.InnerText)
                    Case "InstallationTemperature" : InstallationTemperature = CDbl(w.InnerText)
                    Case "OperationalTemperature" : OperationalTemperature = CDbl(w.InnerText)
                    Case "TemperatureCalc" : TemperatureCalc = CInt(w.InnerText)
                End Select

            Next
        End Sub

        Public Function CalculateHYDpressureDelftOnBoring(ByRef B As Boring, ByRef z As Double, ByRef ELW As Double, ByRef u As Double, ByRef q As Double, ByRef Ro As Double, ByRef MyI As ProjectInformation, ByRef SL As List(Of Soil), ByRef gw As Double, ByVal UndrainedMode As Integer, Optional ByVal res As HYDfractureResultPoint = Nothing) As Double
            Dim Gradient As Double

            ' The effective vertical stress is computed before the layer lookup. The early exits
            ' below therefore never skip it.
            Dim SVE As Double = SVE_BASE_BORING(z, ELW, u, B, True, SL, MyI, gw)
            Dim ilay As Integer = B.LayerIndexAtEL(z)
            ' Returns -1 when the elevation lies in no layer of the boring, which sets this case
            ' apart from the 0 returned for bedrock or zero stress.
            If ilay < 0 Then Return -1

            ' The soil is copied so that the undrained adjustment below changes only this local
            ' copy and not the shared list SL.
            Dim MyS As New Soil(False)
            SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS)
            Dim cIndx As Integer = B.MyLayers(ilay).LayerIndx

            'if soil is bedrock (limestone) then we dont calculate for fracture and set it equal to RP = 0
            If MyS.SoilType = 3 Then Return 0

            'Zrec is the point of recovery.
            Dim h As Double = B.MyLayers(1).EL - z
            ' RpMax scales the depth below the elevation of layer 1 by a soil-dependent factor.
            ' For example, a factor of 0.5 and h = 10 give RpMax = 5 and Zrec = z + 5. If z lies
            ' above that elevation, h and RpMax are negative, Zrec falls below z, and the sampling
            ' loops below run no passes.
            Dim RpMax As Double = ReturnRPmaxFactor(MyS) * h
            Dim Zrec As Double = z + RpMax

            AdjustSoilForUndrainedState(UndrainedMode, MyS, MyS)
            ' Sets the elevation interval between samples in StrengthMode 1 and 2. With RpMax = 5
            ' and a step of 2, the loops sample z, z+2 and z+4, which is three points.
            Dim step_ As Double = 2.0
            If MyI.UnitSystem > 1 Then step_ = 0.5

            'calculate overburden pressure
            Dim qo As Double = SVE
            ' With SVE = 100 and Ko = 0.5, mode 0 gives 100, mode 2 gives 50 and mode 1 gives 75.
            ' Mode 2 keeps SVE whenever Ko is at least 1, and any other mode value leaves qo equal
            ' to SVE.
            Select Case OverburdenMode
                Case 0 : qo = SVE
                Case 2 : qo = Math.Min(qo, SVE * B.MyLayers(ilay).Ko)
                Case 1 : qo = 0.5 * (SVE + SVE * B.MyLayers(ilay).Ko)
            End Select

            'calculate modulus:
            Dim UseSecant As Boolean = True
            Dim ECF As Double = SoilModel_ReturnE(MyS, SVE)
            ' Elastic shear modulus from E and Poisson's ratio: E = 10000 and v = 0.3 give G ≈
            ' 3846.
            Dim G As Double = ECF / (2.0 * (1.0 + MyS.v))


            ' Records the starting-point values. The sampling modes below may overwrite soil,
            ' modulus and pMAX, but sv, sh and u keep these values.
            If Not res Is Nothing Then
                res.SoilIndex = cIndx
                res.RpMax = RpMax
                res.FR = MyS.FR
                res.c = MyS.c
                res.E = ECF
                res.G = G
                res.sv = SVE
                res.sh = SVE * B.MyLayers(ilay).Ko
                res.u = u
                If SVE = 0.0 Then Return 0.0
            End If

            ' Covers the case with no result record. Zero vertical stress returns 0 either way.
            If SVE = 0.0 Then Return 0.0

            ' A StrengthMode other than 0, 1 or 2 matches no case, so the function ends and
            ' returns the Double default of 0.
            Select Case StrengthMode
                Case 0
                    ' Single evaluation using the soil, overburden and modulus at the starting
                    ' elevation only.
                    Gradient = PmaxFromEquation(MyS, qo, MyI, G, UseSecant, Ro, RpMax, u, FracEquation)
                    If Not res Is Nothing Then res.pMAX = Gradient
                    Return Gradient
                Case 2
                    ' The minimum over all samples is returned. If the loop runs no passes, this
                    ' start value of 100000000 is returned unchanged.
                    Dim maxi As Double = 100000000
                    For ZZ = z To Zrec Step step_
                        ilay = B.LayerIndexAtEL(ZZ)
                        Dim MyS2 As New Soil(False)
                        SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS2)
                        AdjustSoilForUndrainedState(UndrainedMode, MyS2, MyS2)
                        ' Hydrostatic pore pressure at the sample, zero above the water level. For
                        ' example, ELW = 10, ZZ = 6 and gw = 9.81 with ConvG = 1 give 39.24.
                        Dim tempU As Double = Math.Max(ELW - ZZ, 0) * gw * MyI.ConvG
                        Dim tempSig As Double = SVE_BASE_BORING(ZZ, ELW, tempU, B, True, SL, MyI, gw)
                        ECF = SoilModel_ReturnE(MyS2, tempSig)
                        ' The modulus follows the sampled soil and its stress, but Poisson's ratio
                        ' stays that of the starting soil MyS.
                        G = ECF / (2.0 * (1.0 + MyS.v))

                        ' Only the soil and G change per sample. The overburden qo and pore
                        ' pressure u stay those of the starting elevation.
                        Dim tempPMAX As Double = PmaxFromEquation(MyS2, qo, MyI, G, UseSecant, Ro, RpMax, u, FracEquation)
                        ' The result record tracks the sample that yields the lowest pressure so
                        ' far, so it ends on the governing one.
                        If tempPMAX < maxi Then
                            If Not res Is Nothing Then
                                res.SoilIndex = B.MyLayers(ilay).LayerIndx
                                res.RpMax = RpMax
                                res.FR = MyS2.FR
                                res.c = MyS2.c
                                res.E = ECF
                                res.G = G
                                res.pMAX = tempPMAX

                            End If
                        End If
                        maxi = Math.Min(maxi, tempPMAX)
                    Next
                    Return maxi
                Case 1
                    ' The parallel lists gather one entry per sample, and each list is averaged
                    ' after the loop.
                    Dim Pmax As New List(Of Double)
                    Dim ERP As New List(Of Double)
                    Dim E_RP As New List(Of Double)
                    Dim G_RP As New List(Of Double)
                    Dim C_RP As New List(Of Double)
                    For Zi = z To Zrec Step step_
                        ilay = B.LayerIndexAtEL(Zi)
                        Dim MyS2 As New Soil(False)
                        SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS2)
                        AdjustSoilForUndrainedState(UndrainedMode, MyS2, MyS2)
                        Dim tempU As Double = Math.Max(ELW - Zi, 0) * gw * MyI.ConvG
                        Dim PT As Double = SVE_BASE_BORING(Zi, ELW, tempU, B, True, SL, MyI, gw)

                        'now calculate value
                        ECF = SoilModel_ReturnE(MyS2, PT)
                        G = ECF / (2.0 * (1.0 + MyS.v))

                        G_RP.Add(G)
                        E_RP.Add(ECF)
                        ERP.Add(MyS2.FR)
                        C_RP.Add(MyS2.c)


                        Dim tmpPmax As Double = PmaxFromEquation(MyS2, qo, MyI, G, UseSecant, Ro, RpMax, u, FracEquation)
                        Pmax.Add(tmpPmax)

                    Next
                    ' Mode 1 returns the plain mean of the sampled pressures. For example, samples
                    ' of 120, 100 and 110 give 110.
                    Dim MyPmax As Double = Mod_Math.List_FindAverage(Pmax)
                    ' Only E, G, friction, cohesion and pMAX are averaged. SoilIndex and RpMax
                    ' keep their starting-point values.
                    If Not res Is Nothing Then
                        res.E = Mod_Math.List_FindAverage(E_RP)
                        res.G = Mod_Math.List_FindAverage(G_RP)
                        res.FR = Mod_Math.List_FindAverage(ERP)
                        res.c = Mod_Math.List_FindAverage(C_RP)
                        res.pMAX = MyPmax
                    End If

                    Return MyPmax
            End Select

        End Function

        Public Function CalculateHYDpressureDelftOnDesignSection(ByRef x As Double, ByRef z As Double, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef Ro As Double, ByRef MyI As ProjectInformation, ByRef SL As List(Of Soil), ByRef P3 As Project3D_Deep, ByRef tempUserCode As General_SoilCode, Optional ByVal res As HYDfractureResultPoint = Nothing) As Double

            ' The boring is chosen for station x on section MyN. Its layers then supply the soil
            ' and Ko, while stresses come from the section.
            Dim B As Boring = DS.BoringAtX(x, MyN, SL, P3.Borings, P3, True)
            Dim dd As Double = 0.0
            ' SVE_DS also writes into dd through its last ByRef argument. Both the result record
            ' and every PmaxFromEquation call below use dd as the pore pressure.
            Dim SVE As Double = DS.SVE_DS(MyN, x, z, B, True, SL, DS, False, tempUserCode, False, P3.Slabs, P3, dd)
            Dim ilay As Integer = B.LayerIndexAtEL(z)
            If ilay < 0 Then Return -1

            Dim MyS As New Soil(False)
            Dim cIndx As Integer = B.MyLayers(ilay).LayerIndx
            SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS)

            'if soil is bedrock (limestone) then we dont calculate for fracture and set it equal to RP = 0
            If MyS.SoilType = 3 Then Return 0

            'Zrec is the point of recovery.
            Dim h As Double = B.MyLayers(1).EL - z
            Dim RpMax As Double = ReturnRPmaxFactor(MyS) * h
            Dim Zrec As Double = z + RpMax
            ' The undrained setting comes from the first stage of section MyN and is used for
            ' every sampled soil below.
            Dim UA As Integer = DS.Staging(0).S(MyN).UndrainedAnalysis
            AdjustSoilForUndrainedState(UA, MyS, MyS)
            Dim step_ As Double = 2.0
            If MyI.UnitSystem > 1 Then step_ = 0.5

            'calculate overburden pressure
            Dim qo As Double = SVE
            Select Case OverburdenMode
                Case 0 : qo = SVE
                Case 2 : qo = Math.Min(qo, SVE * B.MyLayers(ilay).Ko)
                Case 1 : qo = 0.5 * (SVE + SVE * B.MyLayers(ilay).Ko)
            End Select

            'calculate modulus:
            Dim UseSecant As Boolean = True
            Dim ECF As Double = SoilModel_ReturnE(MyS, SVE)
            Dim G As Double = ECF / (2.0 * (1.0 + MyS.v))


            If Not res Is Nothing Then
                res.SoilIndex = cIndx
                res.RpMax = RpMax
                res.FR = MyS.FR
                res.c = MyS.c
                res.E = ECF
                res.G = G
                res.sv = SVE
                res.sh = SVE * B.MyLayers(ilay).Ko
                res.u = dd
                ' The early return for zero or negative stress happens only when a result record
                ' is given. Without one, the strength calculation still runs.
                If SVE <= 0.0 Then Return 0.0

                ' Poisson's ratio here comes from the project soil list P3.Soils at the same
                ' index, not from the copy in SL. The result record must carry PT and INST,
                ' because the stress from Calculate_SZ3D_AtPointQuick is stored at res.PT.Y. UU
                ' receives an output that is not used.
                Dim vSoil As Double = P3.Soils(cIndx).v
                Dim UU As Double = 0.0
                res.INST.q = Calculate_SZ3D_AtPointQuick(MyN, x, res.PT.Y, z, vSoil, DS, tempUserCode, UU, False, P3)
            End If


            Select Case StrengthMode
                Case 0
                    ' Same single evaluation as on a boring, with dd in place of the u parameter.
                    Dim Gradient As Double = PmaxFromEquation(MyS, qo, MyI, G, UseSecant, Ro, RpMax, dd, FracEquation)
                    If Not res Is Nothing Then res.pMAX = Gradient
                    Return Gradient
                Case 2
                    Dim maxi As Double = 100000000
                    ' Seeds the record with the starting soil before the search. The first sample
                    ' then replaces it, because any pressure below 100000000 counts as a new
                    ' minimum.
                    If Not res Is Nothing Then
                        res.SoilIndex = cIndx
                        res.RpMax = RpMax
                        res.FR = MyS.FR
                        res.c = MyS.c
                        res.E = ECF
                        res.G = G
                    End If
                    For ZZ = z To Zrec Step step_
                        ilay = B.LayerIndexAtEL(ZZ)
                        Dim MyS2 As New Soil(False)
                        SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS2)
                        AdjustSoilForUndrainedState(UA, MyS2, MyS2)
                        ' Sample stress comes from the section without the pore-pressure output,
                        ' so dd from the starting elevation stays in use.
                        Dim tempSig As Double = DS.SVE_DS(MyN, x, ZZ, B, True, SL, DS, False, tempUserCode, False, P3.Slabs, P3)
                        ECF = SoilModel_ReturnE(MyS2, tempSig)
                        G = ECF / (2.0 * (1.0 + MyS.v))

                        Dim tempPMAX As Double = PmaxFromEquation(MyS2, qo, MyI, G, UseSecant, Ro, RpMax, dd, FracEquation)
                        If tempPMAX < maxi Then
                            If Not res Is Nothing Then
                                res.SoilIndex = B.MyLayers(ilay).LayerIndx
                                res.RpMax = RpMax
                                res.FR = MyS2.FR
                                res.c = MyS2.c
                                res.E = ECF
                                res.G = G
                                res.pMAX = tempPMAX

                            End If
                        End If
                        ' Keeps the lowest pressure. With an empty loop, the 100000000 start value
                        ' is returned.
                        maxi = Math.Min(maxi, tempPMAX)
                    Next
                    Return maxi
                Case 1
                    Dim Pmax As New List(Of Double)
                    Dim ERP As New List(Of Double)
                    Dim E_RP As New List(Of Double)
                    Dim G_RP As New List(Of Double)
                    Dim C_RP As New List(Of Double)
                    For Zi = z To Zrec Step step_
                        ilay = B.LayerIndexAtEL(Zi)
                        Dim MyS2 As New Soil(False)
                        SL(B.MyLayers(ilay).LayerIndx).CopyTo(MyS2)
                        AdjustSoilForUndrainedState(UA, MyS2, MyS2)
                        Dim tempSig As Double = DS.SVE_DS(MyN, x, Zi, B, True, SL, DS, False, tempUserCode, False, P3.Slabs, P3)

                        'now calculate value
                        ECF = SoilModel_ReturnE(MyS2, tempSig)
                        E_RP.Add(ECF)
                        G = ECF / (2.0 * (1.0 + MyS.v))
                        G_RP.Add(G)
                        ERP.Add(MyS2.FR)
                        C_RP.Add(MyS2.c)


                        Dim tmpPmax As Double = PmaxFromEquation(MyS2, qo, MyI, G, UseSecant, Ro, RpMax, dd, FracEquation)
                        Pmax.Add(tmpPmax)

                    Next
                    ' The mean of the sampled pressures, computed as in the boring version.
                    Dim MyPmax As Double = Mod_Math.List_FindAverage(Pmax)
                    ' As in the boring version, SoilIndex and RpMax keep the starting-point values
                    ' while the other fields become averages.
                    If Not res Is Nothing Then
                        res.E = Mod_Math.List_FindAverage(E_RP)
                        res.G = Mod_Math.List_FindAverage(G_RP)
                        res.FR = Mod_Math.List_FindAverage(ERP)
                        res.c = Mod_Math.List_FindAverage(C_RP)
                        res.pMAX = MyPmax
                    End If
                    Return MyPmax
            End Select

        End Function


    End Class


End Module
