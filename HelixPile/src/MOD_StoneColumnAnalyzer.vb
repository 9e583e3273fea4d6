' Builds load–settlement curves for an encased stone column, one for each depth index of a stress
' point from 1 up, stored as PYresponse pairs of column load and shortening. Two drivers loop over
' the depths. One applies vertical stress in equal steps and uses a secant search for the soil's
' share, so that the soil's vertical strain matches the column's strain from radial bulging. The
' other steps the radial bulge along a doubling series and gets the column stress from a soil
' spring plus the geotextile hoop force. Both write into STRP.PYpileSTR, overwrite
' STRP.FRADIAL(iP) with load against hoop force, and drop points whose shortening is negative.
Imports HelixPile.MODsoils
Imports HelixPile.MOD_Geogrids
Imports HelixPile.MOD_PileSettlementAnalysis
Imports HelixPile.MOD_StoneColumn
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_3D_Project
Imports HelixPile.Mod_Math

Module MOD_StoneColumnAnalyzer

    Public Class StoneColumnAnalyzer

        Public Function ColumnSegmentElasticCurve(ByRef so As HelixPile.MODsoils.Soil, ByRef sc As HelixPile.MODsoils.Soil, ByRef SigmaInit As Double, ByRef LoadInc As Double, ByRef MyC As HelixPile.MOD_StoneColumn.StoneColumn, ByRef MyI As HelixPile.MODprojectInfo.ProjectInformation, ByRef dyMAX As Double) As Double

            Dim nIter As Double = 2
            Dim r0 As Double = MyC.D / 2

            ' initially assume constant stress within the column

            Return Nothing

        End Function
        ''' <summary>
        ''' Inverts Delta_shc, solving delta_shs1 = Kac*(x + Delta_SigmaVoc) for the vertical column
        ''' stress x; e.g. 30 with Kac 0.3 and no overburden increment gives 100.
        ''' </summary>
        Public Function Delta_sVC(ByRef delta_shs1 As Double, ByRef Kac As Double, ByRef Delta_SigmaVoc As Double) As Double
            Return (delta_shs1 - Delta_SigmaVoc * Kac) / Kac
        End Function
        ''' <summary>
        ''' Horizontal stress increase in the column, taken as Kac times the total vertical
        ''' increase; e.g. Kac 0.3, 100 and 20 give 36.
        ''' </summary>
        Public Function Delta_shc(ByRef Delta_SigmaVc As Double, ByRef Kac As Double, ByRef Delta_SigmaVoc As Double) As Double
            Return Delta_SigmaVc * Kac + Delta_SigmaVoc * Kac
        End Function
        ''' <summary>
        ''' Soil horizontal increase, with K0s on the load increment and K0sStar on the overburden
        ''' increment.
        ''' </summary>
        Public Function Delta_shs(ByRef Delta_SigmaVs As Double, ByRef K0s As Double, ByRef Delta_SigmaVos As Double, ByRef K0sStar As Double) As Double
            Return Delta_SigmaVs * K0s + Delta_SigmaVos * K0sStar
        End Function
        ''' <summary>
        ''' Hoop force from ring stiffness times hoop strain DR_geo/rGEO; e.g. j 2000, DR_geo 0.01,
        ''' rGEO 0.5 gives 40.
        ''' </summary>
        Public Function FgeoH(ByRef j As Double, ByRef DR_geo As Double, ByRef rGEO As Double) As Double
            Return j * DR_geo / rGEO
        End Function
        ''' <summary>
        ''' Converts hoop force to the confining pressure it exerts on a ring of radius rGEO; 40
        ''' over 0.5 gives 80.
        ''' </summary>
        Public Function Delta_Sh_GEO(ByRef FgeoH As Double, ByRef rGEO As Double) As Double
            Return FgeoH / rGEO
        End Function
        ''' <summary>
        ''' Net horizontal push of the column against soil plus geotextile; a positive value drives
        ''' outward bulging.
        ''' </summary>
        Public Function Delta_Sigma_hDiff(ByRef Delta_shc As Double, ByRef Delta_shs As Double, ByRef Delta_shGEO As Double) As Double
            Return Delta_shc - (Delta_shs + Delta_shGEO)
        End Function
        ''' <summary>
        ''' Radial growth of the column from the stress imbalance; alphaE of 1 gives zero growth,
        ''' and alphaE of 0 divides by zero.
        ''' </summary>
        Public Function Delta_rc(ByRef Delta_shDIFF As Double, ByRef Estar As Double, ByRef alphaE As Double, ByRef rC As Double) As Double
            Return Delta_shDIFF / Estar * (1 / alphaE - 1) * rC
        End Function
        ''' <summary>
        ''' Combined stiffness from Poisson's ratio, alphaE and the oedometric modulus; e.g. vs 0.3,
        ''' alphaE 0.5, Eoed_s 1000 gives about 2204, and vs of 1 divides by zero.
        ''' </summary>
        Public Function Estar(ByRef vs As Double, ByRef alphaE As Double, ByRef Eoed_s As Double) As Double
            Return (1 / (1 - vs) + 1 / ((1 + vs) * alphaE)) * (1 + vs) * (1 - 2 * vs) * Eoed_s / (1 - vs)
        End Function
        ''' <summary>
        ''' Soil segment settlement: height times vertical strain, less a Poisson term driven by the
        ''' horizontal imbalance.
        ''' </summary>
        Public Function Settlement_S(ByRef Delta_sVS As Double, ByRef Estar As Double, ByRef vs As Double, ByRef Delta_sHdiff As Double, ByRef Ho As Double, ByRef Eoeds As Double) As Double
            Return Ho * (Delta_sVS / Eoeds - 2 / Estar * (vs / (1 - vs)) * Delta_sHdiff)
        End Function
        ''' <summary>
        ''' Overload chosen by argument count: the column radius change equals the geotextile radius
        ''' change plus the gap rGEO - rC.
        ''' </summary>
        Public Function Delta_rc(ByRef Delta_rGEO As Double, ByRef rGEO As Double, ByRef rC As Double) As Double
            Return Delta_rGEO + rGEO - rC
        End Function
        ''' <summary>
        ''' Power-law stress dependence of the modulus, with c*cot(PHIrad) shifting the stress for
        ''' cohesion; declared without a return type, so it returns Object.
        ''' </summary>
        Public Function Eoed_s(ByRef EoedRef As Double, ByRef pref As Double, ByRef pStar As Double, ByRef c As Double, ByRef PHIrad As Double, ByRef m As Double)
            Return EoedRef * ((pStar + c * Mod_Math.cot(PHIrad)) / pref) ^ m
        End Function
        ''' <summary>
        ''' Closed-form radial growth. Vertical equilibrium gives the column stress (Delta_sv - (1 -
        ''' alphaE)*Delta_sVs)/alphaE, and geotextile pressure is J*(Delta_rc + rC - rGEO)/rGEO^2.
        ''' Setting the resulting imbalance equal to Estar*Delta_rc/((1/alphaE - 1)*rC) and solving
        ''' for Delta_rc gives this quotient.
        ''' </summary>
        Public Function Delta_rc_Complete(ByRef Kac As Double, ByRef Delta_sv As Double, ByRef Delta_sVs As Double, ByRef alphaE As Double, ByRef Delta_svOc As Double, ByRef Delta_svOs As Double, ByRef Kos As Double, ByRef Kos_Star As Double, ByRef J As Double, ByRef rGEO As Double, ByRef rC As Double, ByRef Estar As Double) As Double
            Return (Kac * (Delta_sv / alphaE - Delta_sVs * (1 - alphaE) / alphaE + Delta_svOc) - Kos * Delta_sVs - Kos_Star * Delta_svOs + J * (rGEO - rC) / rGEO ^ 2) / (Estar / ((1 / alphaE - 1) * rC) + J / rGEO ^ 2)
        End Function

        ''' <summary>
        ''' Residual for the secant search: soil vertical strain (Settlement_S per unit height, with
        ''' the imbalance rebuilt from column, soil and geotextile terms) minus the column's strain
        ''' 1 - rC^2/(rC + DeltaRC)^2 from bulging at constant volume. Zero means soil and column
        ''' settle alike.
        ''' </summary>
        Public Function SigmaH_balanceDifference(ByRef DeltaRC As Double, ByRef vs As Double, ByRef Kac As Double, ByRef svOS As Double, ByRef Delta_sv As Double, ByRef Delta_sVs As Double, ByRef alphaE As Double, ByRef Delta_svOc As Double, ByRef Delta_svOs As Double, ByRef Kos As Double, ByRef Kos_Star As Double, ByRef J As Double, ByRef rGEO As Double, ByRef rC As Double, ByRef Estar As Double, ByRef Eoed_s As Double) As Double

            Return (Delta_sVs / Eoed_s - 2 / Estar * (vs / (1 - vs)) * (Kac * _
           (Delta_sv / alphaE - (1 - alphaE) * Delta_sVs / alphaE) + Delta_svOc - Kos_Star * _
           Delta_sVs - Kos * svOS + J * (rGEO - rC) / rGEO ^ 2 - J * DeltaRC / rGEO ^ 2)) - (1 - rC ^ 2 / (rC + DeltaRC) ^ 2)
        End Function
        ''' <summary>
        ''' The first entry uses the section's stored diameter at ip 1. The loop then adds ip 1
        ''' again with the shaft diameter, so from list position 1 on, position k matches depth
        ''' index k. Depth index 0 gets no curve, and the second ip 1 call overwrites FRADIAL(1).
        ''' </summary>
        Public Sub ColumnSettlementForStressPoints(ByRef MyN As Integer, ByRef STRP As StressPoint, ByRef MyI As ProjectInformation, ByRef alphaE As Double, ByRef MaxStress As Double, ByRef MySoils As System.Collections.Generic.List(Of Soil))

            STRP.PYpileSTR = New List(Of PYresponse)
            Dim ip As Integer = 1
            Dim C As New StoneColumn
            C = (Project3D.StoneColumnSections(STRP.NHsectionID(ip)))
            STRP.PYpileSTR.Add(ColumnSettlementForStressPoint(MyN, STRP, C, ip, alphaE, MyI, MaxStress, MySoils))

            For ip = 1 To STRP.Z.GetUpperBound(0)
                C = New StoneColumn
                C = (Project3D.StoneColumnSections(STRP.NHsectionID(ip)))
                C.D = STRP.D_Shaft(ip)
                STRP.PYpileSTR.Add(ColumnSettlementForStressPoint(MyN, STRP, C, ip, alphaE, MyI, MaxStress, MySoils))
            Next
        End Sub
        ''' <summary>
        ''' Same traversal and list layout as ColumnSettlementForStressPoints, but each curve comes
        ''' from the radial-increase method.
        ''' </summary>
        Public Sub ColumnSettlementForStressPoints_DK(ByRef MyN As Integer, ByRef STRP As StressPoint, ByRef MyI As ProjectInformation, ByRef alphaE As Double, ByRef MaxStress As Double, ByRef MySoils As System.Collections.Generic.List(Of Soil))

            STRP.PYpileSTR = New List(Of PYresponse)
            Dim ip As Integer = 1
            Dim C As New StoneColumn
            C = (Project3D.StoneColumnSections(STRP.NHsectionID(ip)))
            STRP.PYpileSTR.Add(ColumnSettlementForStressPointRadialIncrease(MyN, STRP, C, ip, alphaE, MyI, MaxStress, MySoils))

            For ip = 1 To STRP.Z.GetUpperBound(0)
                C = New StoneColumn
                C = (Project3D.StoneColumnSections(STRP.NHsectionID(ip)))
                C.D = STRP.D_Shaft(ip)
                STRP.PYpileSTR.Add(ColumnSettlementForStressPointRadialIncrease(MyN, STRP, C, ip, alphaE, MyI, MaxStress, MySoils))
            Next
        End Sub

        ''' <summary>
        ''' Applies MaxStress in Num_steps equal steps. For each step it searches for the vertical
        ''' stress taken by the soil (Step_end) that zeroes the ReturnShDIFF residual. It then
        ''' derives the column stress from vertical equilibrium and records load against the
        ''' column's shortening.
        ''' </summary>
        Public Function ColumnSettlementForStressPoint(ByRef MyN As Integer, ByRef STRP As StressPoint, ByRef c As StoneColumn, ByRef iP As Integer,
                                                       ByRef alphaE As Double, ByRef MyI As ProjectInformation, ByRef MaxStress As Double, ByRef MySoils As System.Collections.Generic.List(Of Soil)) As PYresponse
            ColumnSettlementForStressPoint = New PYresponse

            Dim Num_steps As Double = 20
            Dim SLtemp As Soil = STRP.SL(iP)

            ' The geotextile radius sits 0.1% of D outside the column radius; D 0.8 gives r0 0.4
            ' and rC 0.4008. That gap feeds the J*(rGEO - rC) term, because ReturnShDIFF receives
            ' rC as rGEO and r0 as rC.
            Dim rC As Double = c.D / 2 + 0.001 * c.D

            Dim r0 As Double = c.D / 2


            'soil properties
            Dim EffStage As Double = 1
            ' Column fill material for stage MyN; its friction angle sets Kac, while Kos comes
            ' from the surrounding soil at this depth.
            Dim MySc As Soil = MySoils(c.MyZone.GetSoilIndexAtStage(MyN, EffStage))
            Dim Kac As Double = Rankine_Ka(MySc.FR, False) 'active soil pressure, J/EA
            Dim Kos As Double = Ko_nOCR(SLtemp, 1)
            Dim KoStar As Double = Kos
            Dim delta_sVs1 As Double = 0
            'set result PY response
            ColumnSettlementForStressPoint.P = New Double((Num_steps)) {}
            ColumnSettlementForStressPoint.y = New Double((Num_steps)) {}

            ' Tributary height of this depth: half the span between its neighbours, or half the
            ' single spacing at either end; e.g. neighbours at elevations 10 and 8 give 1.
            Dim effDepth As Double = 0
            If iP = 0 Then
                effDepth = (STRP.Z(0) - STRP.Z(1)) / 2
            ElseIf iP = STRP.Z.GetUpperBound(0) Then
                effDepth = (STRP.Z(STRP.Z.GetUpperBound(0) - 1) - STRP.Z(STRP.Z.GetUpperBound(0))) / 2
            Else
                effDepth = (STRP.Z(iP - 1) - STRP.Z(iP + 1)) / 2
            End If
            If iP = 17 Then
                iP = iP
            End If
            Dim Delta_SigmaVoc As Double = 0
            Dim delta_sVos As Double = 0
            ' Overburden gained between the top point and this depth; it is passed into
            ' ReturnShDIFF in the SvOS position.
            Dim DR_geo As Double = STRP.SVeff(iP) - STRP.SVeff(0)
            Dim J As Double = ReturnStoneColumnJ(c, Project3D)
            ' The first trial gives the soil 10% of the step stress. Convergence needs a residual
            ' below 0.5% of the step stress times Kac.
            Dim Delta_Sc As Double = 0.1 'for setting the iterative increment
            Dim minErr As Double = 0.005
            Dim ErrLast As Double = 0
            Dim ErrFound As Double = 0
            Dim Step_end As Double = 0
            Dim wLast As Double = 0
            Dim dy As Double = 0
            Dim dyMAX As Double = 0
            Dim Estar_Last As Double
            Dim ComprModE As Double
            Dim delta_shDIFF_last As Double
            Dim EcEstar As Double
            Dim ComprModS As Double
            Dim delta_shDIFF_recent As Double
            Dim AreaEff As Double = Math.PI * (r0 ^ 2)
            Dim cntP As Integer = ColumnSettlementForStressPoint.P.GetUpperBound(0)
            ' Radial results for this depth are reallocated here, so any earlier results for the
            ' same iP are replaced.
            STRP.FRADIAL(iP).P = New Double(cntP) {}
            STRP.FRADIAL(iP).y = New Double(cntP) {}

            For ik As Integer = 1 To Num_steps
                'For the increment ik, within the stress, find the balance that provides for no increase in h
                delta_sVs1 = MaxStress * ik / Num_steps
                ' E.g. MaxStress 200 at ik 5: step stress 50, first soil trial 5, second trial
                ' point 2.5.
                Step_end = delta_sVs1 * Delta_Sc
                dy = Step_end * 0.5

                ' Residual at the half-size trial supplies the second point for the secant slope.
                ' Its Estar, modulus and radius outputs land in the _last variables.
                ErrLast = ReturnShDIFF(STRP, iP, SLtemp, delta_sVs1, Kac, Kos, KoStar, dy, alphaE, Delta_SigmaVoc, delta_sVos, DR_geo, J, rC, r0, Estar_Last, ComprModE, delta_shDIFF_last, MyI)
                wLast = ErrLast
                ErrFound = minErr * delta_sVs1 * Kac

                ' Secant iteration capped at 101 passes. It stops on tolerance after the first
                ' pass, or when the trial no longer moves, which would otherwise make the slope
                ' divide by zero.
                For i As Integer = 0 To 100
                    If i > 0 AndAlso Math.Abs(ErrLast) < ErrFound Then Exit For
                    ErrLast = ReturnShDIFF(STRP, iP, SLtemp, delta_sVs1, Kac, Kos, KoStar, Step_end, alphaE, Delta_SigmaVoc, delta_sVos, DR_geo, J, rC, r0, EcEstar, ComprModS, delta_shDIFF_recent, MyI)
                    If dy = Step_end Then Exit For
                    dyMAX = (ErrLast - wLast) / (Step_end - dy)
                    dy = Step_end
                    wLast = ErrLast

                    'Constraint: If any of the volumetric stresses becomes negative, the increment size should be halved.

                    Step_end -= ErrLast / dyMAX
                    ' Halving keeps the soil share below the current effective stress; e.g. SVeff
                    ' 40 and trial 100 go to 50, then 25. A negative trial passes at once.
                    Do
                        If STRP.SVeff(iP) - Step_end <= 0 Then
                            Step_end *= 0.5
                        Else
                            Exit Do
                        End If
                    Loop
                    ' Keeps this pass's outputs as fallbacks for when the next evaluation gives a
                    ' non-positive modulus.
                    Estar_Last = EcEstar
                    ComprModE = ComprModS
                    delta_shDIFF_last = delta_shDIFF_recent
                Next

                ' delta_shDIFF_recent holds the radius change returned by ReturnShDIFF, so this is
                ' the hoop force J*Δr/rC.
                Dim Fgeo_H = FgeoH(J, delta_shDIFF_recent, rC)
                Dim DELTA_SHGEO = Delta_Sh_GEO(Fgeo_H, rC)

                ' Vertical equilibrium: step stress = alphaE*column + (1 - alphaE)*soil; e.g. 50,
                ' soil 20 and alphaE 0.25 give a column stress of 140.
                Dim DeltaSigVc As Double = (delta_sVs1 - Step_end * (1 - alphaE)) / alphaE
                Dim DeltaSigHc = Delta_shc(DeltaSigVc, Kac, Delta_SigmaVoc)
                Dim DeltaSigHs = Delta_shs(Step_end, Kos, delta_sVos, KoStar)
                Dim DeltaSigHgeo = Delta_Sigma_hDiff(DeltaSigHc, DeltaSigHs, DELTA_SHGEO)
                If ComprModS <= 0 Then ComprModS = ComprModE 'here to prevent where the ovbercharge stress was zero...
                If EcEstar <= 0 Then EcEstar = Estar_Last
                Dim DSettlement_S = Settlement_S(Step_end, EcEstar, SLtemp.v, DeltaSigHgeo, effDepth, ComprModS)

                ' now estimate settlement due to deltaSVC as the preconsolidation pressure Pc, and pressure increase qc...
                Dim ColAreaDeltaShc As Double = effDepth - (effDepth * (r0 ^ 2 / (r0 + delta_shDIFF_recent) ^ 2))
                Dim PAvg As Double = STRP.SVeff(iP) + 0.5 * DeltaSigVc

                ' Stone modulus at the mean of vertical and lateral stress at mid-increment,
                ' converted to oedometric, then to a log-law index. That index is matched over
                ' half the increment and applied to the full increment.
                Dim ComprMod_Stone = ReturnERef(MySc, PAvg, (0.5 * DeltaSigVc + STRP.SVeff(iP)) * Kos, MyI)
                ComprMod_Stone = EoedFromEref(ComprMod_Stone, MySc.v)
                Dim Cc_Stone = CceFromEoed(STRP.SVeff(iP), ComprMod_Stone, 0.5 * DeltaSigVc)
                Dim deltaSEP = ReturnSettlementFromCcLog(STRP.SVeff(iP), DeltaSigVc, STRP.SVeff(iP), effDepth, Cc_Stone)

                ColAreaDeltaShc += deltaSEP
                ColumnSettlementForStressPoint.P(ik) = DeltaSigVc * AreaEff
                ColumnSettlementForStressPoint.y(ik) = -DSettlement_S * MyI.ConvLD
                ' The stored y is the column shortening (bulge plus stone compression) scaled by
                ' ConvLD; P is the column stress on the original area.
                ColumnSettlementForStressPoint.y(ik) = ColAreaDeltaShc * MyI.ConvLD
                STRP.FRADIAL(iP).P(ik) = ColumnSettlementForStressPoint.P(ik)
                ' The radial record pairs column load with hoop force, not with displacement.
                STRP.FRADIAL(iP).y(ik) = Fgeo_H
            Next

            ' Goes from the top index down so that removing an item does not shift indices still
            ' to be checked; index 0 is never tested.
            For ik As Integer = ColumnSettlementForStressPoint.P.GetUpperBound(0) To 1 Step -1
                If ColumnSettlementForStressPoint.y(ik) < 0 Then
                    Mod_Math.Array_RemoveItem(ColumnSettlementForStressPoint.y, ik)
                    Mod_Math.Array_RemoveItem(ColumnSettlementForStressPoint.P, ik)
                    Mod_Math.Array_RemoveItem(STRP.FRADIAL(iP).y, ik)
                    Mod_Math.Array_RemoveItem(STRP.FRADIAL(iP).P, ik)
                End If
            Next

            'return the soil PY
            Return ColumnSettlementForStressPoint

        End Function
        ''' <summary>
        ''' Evaluates the stress-dependent soil modulus at mid-increment, then Estar, then the
        ''' closed-form radius change, and returns the strain residual. Estar1, Eoeds and DeltaRC
        ''' are passed back through ByRef for reuse.
        ''' </summary>
        Public Function ReturnShDIFF(ByRef STRP As StressPoint, ByRef iP As Integer, ByRef MySL As Soil, ByRef q As Double, ByRef Kac As Double, ByRef Kos As Double, ByRef KoSTAR As Double,
                                     ByRef delta_sVS As Double, ByRef alphaE As Double, ByRef DeltaSvOC As Double, ByRef DeltaSVoS As Double, ByRef SvOS As Double, ByRef J As Double,
                                     ByRef rGEO As Double, ByRef rC As Double, ByRef Estar1 As Double, ByRef Eoeds As Double, ByRef DeltaRC As Double, ByRef MyI As ProjectInformation) As Double
            Dim SVave = STRP.SVeff(iP) + delta_sVS / 2
            ' The cohesion shift needs a positive friction angle because cot would be undefined at
            ' 0. Without friction the modulus depends on stress alone, and zero stress gives zero
            ' modulus.
            If MySL.FR > 0 Then
                Eoeds = MySL.Eoed * ((SVave + MyI.ConvC * MySL.c * Mod_Math.cot(Mod_Math.RAD(MySL.FR))) / MySL.Pref) ^ MySL.m
            Else
                Eoeds = MySL.Eoed * ((SVave + MyI.ConvC * MySL.c * 0) / MySL.Pref) ^ MySL.m
            End If
            Estar1 = Estar(MySL.v, alphaE, Eoeds)
            DeltaRC = Delta_rc_Complete(Kac, q, delta_sVS, alphaE, DeltaSvOC, DeltaSVoS, Kos, KoSTAR, J, rGEO, rC, Estar1)
            Return SigmaH_balanceDifference(DeltaRC, MySL.v, Kac, SvOS, q, delta_sVS, alphaE, DeltaSvOC, DeltaSVoS, Kos, KoSTAR, J, rGEO, rC, Estar1, Eoeds)
        End Function
        ''' <summary>
        ''' Same power law as ReturnShDIFF, but using the mean of the vertical and lateral stresses.
        ''' </summary>
        Public Function ReturnEoedsRef(ByRef MySL As Soil, ByRef svEFF As Double, ByRef LatStress As Double, ByRef MyI As ProjectInformation) As Double
            Dim SVave = (svEFF + LatStress) / 2D
            If MySL.FR > 0 Then
                Return MySL.Eoed * ((SVave + MyI.ConvC * MySL.c * Mod_Math.cot(Mod_Math.RAD(MySL.FR))) / MySL.Pref) ^ MySL.m
            Else
                Return MySL.Eoed * ((SVave + MyI.ConvC * MySL.c * 0) / MySL.Pref) ^ MySL.m
            End If
        End Function
        ''' <summary>
        ''' Young's modulus version of the power law, floored at half the reference E; with low
        ''' stress the floor governs.
        ''' </summary>
        Public Function ReturnERef(ByRef MySL As Soil, ByRef svEFF As Double, ByRef LatStress As Double, ByRef MyI As ProjectInformation) As Double
            Dim SVave = (svEFF + LatStress) / 2
            If MySL.FR > 0 Then
                ReturnERef = MySL.E * ((SVave + MyI.ConvC * MySL.c * Mod_Math.cot(Mod_Math.RAD(MySL.FR))) / MySL.Pref) ^ MySL.m
            Else
                ReturnERef = MySL.E * ((SVave + MyI.ConvC * MySL.c * 0) / MySL.Pref) ^ MySL.m
            End If
            Return Math.Max(ReturnERef, 0.5 * MySL.E)
        End Function
        ''' <summary>
        ''' Log-law compression; e.g. Cce 0.1, Ho 2, svo 50, q 50, svp 50 gives about 0.060.
        ''' </summary>
        Public Function ReturnSettlementFromCcLog(ByRef svo As Double, ByRef q As Double, ByRef svp As Double, ByRef Ho As Double, ByRef Cce As Double) As Double
            Return Cce * Ho * Math.Log10((svo + q) / svp)
        End Function
        ''' <summary>
        ''' Converts E to the constrained modulus E(1 - v)/((1 + v)(1 - 2v)); v 0.3 multiplies E by
        ''' about 1.346.
        ''' </summary>
        Public Function EoedFromEref(ByRef E As Double, ByRef v As Double) As Double
            Return E / (1 - 2 * v ^ 2 / (1 - v))
        End Function
        ''' <summary>
        ''' Index that makes the log law reproduce the linear strain q/Eoed; svo 50, Eoed 10000, q
        ''' 25 gives about 0.0142.
        ''' </summary>
        Public Function CceFromEoed(ByRef svo As Double, ByRef Eoed As Double, ByRef q As Double) As Double
            Return q / (Eoed * Math.Log10((svo + q) / svo))
        End Function

        ''' <summary>
        ''' Drives the column by imposed radial bulge rather than load. For each bulge it takes soil
        ''' resistance from a passive spring plus geotextile pressure, back-computes the column
        ''' vertical stress through Kac, and records load on the bulged area against shortening.
        ''' </summary>
        Public Function ColumnSettlementForStressPointRadialIncrease(ByRef MyN As Integer, ByRef STRP As StressPoint, ByRef c As StoneColumn, ByRef iP As Integer,
                                                                     ByRef alphaE As Double, ByRef MyI As ProjectInformation, ByRef MaxStress As Double, ByRef MySoils As System.Collections.Generic.List(Of Soil)) As PYresponse

            ColumnSettlementForStressPointRadialIncrease = New PYresponse
            Dim Num_steps As Double = 20

            Dim SLtemp As Soil = STRP.SL(iP)

            Dim rC As Double = c.D / 2 + 0.001 * c.D

            Dim r0 As Double = c.D / 2

            'soil properties
            Dim EffStage As Double = 1
            Dim MySc As Soil = MySoils(c.MyZone.GetSoilIndexAtStage(MyN, EffStage))
            Dim Kac As Double = Rankine_Ka(MySc.FR, False) 'active soil pressure, J/EA
            Dim Kos As Double = Ko_nOCR(SLtemp, 1)

            Dim effDepth As Double = 0
            If iP = 0 Then
                effDepth = (STRP.Z(0) - STRP.Z(1)) / 2
            ElseIf iP = STRP.Z.GetUpperBound(0) Then
                effDepth = (STRP.Z(STRP.Z.GetUpperBound(0) - 1) - STRP.Z(STRP.Z.GetUpperBound(0))) / 2
            Else
                effDepth = (STRP.Z(iP - 1) - STRP.Z(iP + 1)) / 2
            End If
            If iP = 17 Then
                iP = iP
            End If
            Dim Delta_SigmaVoc As Double = 0
            Dim DR_geo As Double = STRP.SVeff(iP) - STRP.SVeff(0)
            Dim J As Double = ReturnStoneColumnJ(c, Project3D)
            Dim AreaEff As Double = Math.PI * (r0 ^ 2)

            'next find the settlement of the column for this increment
            Dim PYColumn As PYresponse
            Dim SVeff_ave As Double
            Dim Dist As Double
            Dim YF As Double
            Dim KpStone As Double
            Dim maxPassiveStressDepth As Double
            ' Bulges start at the smaller of 0.1% of rC and 10% of y50 and double up to 0.15*rC;
            ' rC 0.4 gives 0.0004 to 0.0512, which is 8 steps. A start that is not positive would
            ' never reach YF.
            Dist = 2
            YF = (rC * 0.15)
            ' Spring length: the smaller of r0/alphaE and three times the depth below the top
            ' point; e.g. r0 0.4, alphaE 0.2 and depth 0.5 give 1.5.
            maxPassiveStressDepth = Math.Min((1 / alphaE) * r0, 3 * (STRP.Z(0) - STRP.Z(iP)))
            'get average overburden stress at depth
            Dim DepthLimit As Double = 8 * rC * 2
            SVeff_ave = STRP.SVeff(iP)
            Dim DepthBelow As Double = 0
            For iz As Integer = 0 To STRP.Z.GetUpperBound(0)
                DepthBelow = STRP.Z(0) - STRP.Z(iz)
                If DepthBelow >= DepthLimit Then
                    SVeff_ave = Math.Min(STRP.SVeff(iz), STRP.SVeff(iP))
                    Exit For
                End If
            Next
            KpStone = Rankine_Kp(SLtemp.FR, False)
            ' here lets get the passive pressure without any shear enhancement at the surface
            ' this includes soil density between 0 and z
            Dim PpassMaxFRonly = SVeff_ave * (KpStone - Kos)
            'find maximum Passive Pressure with shear and bearing enhancement...

            Dim PpassMax = PpassMaxFRonly + 2 * STRP.c(iP) * Math.Sqrt(KpStone)
            Dim EpasEff = ReturnERef(SLtemp, STRP.SVeff(iP), (STRP.SVeff(iP) * Kos), MyI) * SLtemp.rEur
            ' Strain at half the passive capacity on the unloading-reloading modulus; y50 scales
            ' it by the spring length.
            Dim del_Soil As Double = 0.5 * PpassMax / (EpasEff)

            Dim SigmaSOIL As Double
            Dim y50 = maxPassiveStressDepth * del_Soil
            Dim RadialStress As Double

            Dim FPasive As List(Of Double) = New List(Of Double)
            FPasive.Add(0.0)
            Dim Inc As Double = 0.0
            Inc = Math.Min(0.001 * rC, 0.1 * y50)

            While Inc < YF
                FPasive.Add(Inc)
                Inc *= Dist
            End While
            Num_steps = FPasive.Count - 1
            ColumnSettlementForStressPointRadialIncrease.P = New Double((Num_steps)) {}
            ColumnSettlementForStressPointRadialIncrease.y = New Double((Num_steps)) {}
            PYColumn = New PYresponse
            ' Sho is the at-rest pressure on the averaged stress. A nonzero last argument forces
            ' the final displacement to at least 4 spring lengths.
            SetPYresponse_PassiveSoilSpring(PYColumn, PpassMax, Kos * SVeff_ave, EpasEff, 4, SVeff_ave, 0.9, maxPassiveStressDepth, -1)

            Dim aX As Double
            Dim bX As Double
            Dim cX As Double
            ' Cubic hoop-force curve for this stiffness, fitted through typical strain points.
            SetGeotextileTypicalPolyTypical(J, aX, bX, cX)
            Dim delta_sHC As Double
            Dim cep As Double
            Dim r_Sep As Double
            Dim p_StoneSigV As Double
            Dim F_geo As Double
            Dim delta_SigmaH_c As Double
            Dim deltaSEP As Double
            Dim r_c As Double

            Dim iRecPos As Integer = 1
            Dim cntP As Integer = ColumnSettlementForStressPointRadialIncrease.P.GetUpperBound(0)
            STRP.FRADIAL(iP).P = New Double(cntP) {}
            STRP.FRADIAL(iP).y = New Double(cntP) {}

            For ik As Integer = 1 To Num_steps

                RadialStress = FPasive(ik)
                Dim maxSoilBearingStress = CalculateSigmoidY(RadialStress, PpassMax, y50)
                maxSoilBearingStress = Math.Min(maxSoilBearingStress, PpassMax)
                SigmaSOIL = PileAnalysisCalculator.ReturnPatY(PYColumn, RadialStress)
                F_geo = FgeoH(J, RadialStress, rC)
                ' iRecPos stays at 1, so the hoop force comes from the fitted curve at hoop strain
                ' r_Sep rather than from J times strain.
                If iRecPos = 1 Then
                    r_Sep = RadialStress / rC
                    cep = 0.0
                    F_geo = CDbl(PolyThirdOrderValue(r_Sep, aX, bX, cX, cep))
                End If
                ' Total confinement: geotextile pressure plus the soil spring's resistance at this
                ' bulge.
                delta_SigmaH_c = Delta_Sh_GEO(F_geo, rC) + SigmaSOIL
                ' Column vertical stress whose active horizontal stress equals that confinement.
                delta_sHC = Delta_sVC(delta_SigmaH_c, Kac, Delta_SigmaVoc)
                r_c = effDepth - (effDepth * (r0 ^ 2 / (r0 + RadialStress) ^ 2))

                p_StoneSigV = STRP.SVeff(iP) + 0.5 * delta_sHC

                Dim ComprMod_Stone = ReturnERef(MySc, p_StoneSigV, (0.5 * delta_sHC + STRP.SVeff(iP)) * Kos, MyI)
                ComprMod_Stone = EoedFromEref(ComprMod_Stone, MySc.v)
                Dim Cc_Stone = CceFromEoed(STRP.SVeff(iP), ComprMod_Stone, 0.5 * delta_sHC)
                ' Stone compression uses the height left after bulge shortening.
                deltaSEP = ReturnSettlementFromCcLog(STRP.SVeff(iP), delta_sHC, STRP.SVeff(iP), effDepth - r_c, Cc_Stone)

                r_c += deltaSEP
                If r_c > 0.75 * effDepth Then 'check to see if total strain at the center is zero...
                    r_c = r_c
                End If
                ' Column stress on the bulged area; r0 0.4 and bulge 0.04 scale the area by 1.21.
                ColumnSettlementForStressPointRadialIncrease.P(ik) = delta_sHC * AreaEff * ((r0 + RadialStress) ^ 2 / r0 ^ 2)

                ColumnSettlementForStressPointRadialIncrease.y(ik) = r_c * MyI.ConvLD
                STRP.FRADIAL(iP).P(ik) = ColumnSettlementForStressPointRadialIncrease.P(ik)
                STRP.FRADIAL(iP).y(ik) = F_geo
            Next

            For ik As Integer = ColumnSettlementForStressPointRadialIncrease.P.GetUpperBound(0) To 1 Step -1
                If ColumnSettlementForStressPointRadialIncrease.y(ik) < 0 Then
                    Mod_Math.Array_RemoveItem(ColumnSettlementForStressPointRadialIncrease.y, ik)
                    Mod_Math.Array_RemoveItem(ColumnSettlementForStressPointRadialIncrease.P, ik)
                    Mod_Math.Array_RemoveItem(STRP.FRADIAL(iP).y, ik)
                    Mod_Math.Array_RemoveItem(STRP.FRADIAL(iP).P, ik)
                End If
            Next
            Return ColumnSettlementForStressPointRadialIncrease
        End Function
        ''' <summary>
        ''' Logistic curve reaching YF/2 at x50/2 and about 0.88*YF at x50; at x = 0 it already
        ''' gives about 0.12*YF.
        ''' </summary>
        Public Function CalculateSigmoidY(ByVal x As Double, ByRef YF As Double, ByRef x50 As Double) As Double
            Dim x0 As Double = x50 / 2                       ' Midpoint of the sigmoid function
            Dim k As Double = 4 / x50                     ' Steepness parameter
            Return YF / (1 + Math.Exp(-k * (x - x0)))
        End Function
        ''' <summary>
        ''' Builds the passive spring: loads come from PassPtoPYresponse, and each interior
        ''' displacement is the strain from the exponential model times Lelement. The last point
        ''' extends the previous displacement by mPLastic at SigmaUltimate.
        ''' </summary>
        Private Sub SetPYresponse_PassiveSoilSpring(ByRef PY As PYresponse, ByRef SigmaUltimate As Double, ByRef Sho As Double, ByRef E50 As Double, ByRef mPLastic As Double, ByRef sV As Double, ByRef myRF As Double, ByRef Lelement As Double, ByVal OptCheckMax As Double)

            Dim e As Double

            ' Failure ratio clamped to the range 0.25 to 1.
            Dim myRFeff = Math.Max(Math.Min(1, myRF), 0.25)
            Dim Pmax = SigmaUltimate + Sho 'total stress
            Dim YMAX As Double = 1
            Dim MaxNumSteps As Integer = 20

            PileAnalysisCalculator.PassPtoPYresponse(PY, SigmaUltimate, MaxNumSteps, 0.99, False, 1, 1)
            Dim MaxPowerLawNum = PY.P.GetUpperBound(0)
            PY.P(0) = 0
            PY.y(0) = 0
            For i = 1 To MaxPowerLawNum - 1
                Dim Pincr = PY.P(i) + Sho - Sho
                e = PileAnalysisCalculator.ExponentialModel_Strain(E50, myRFeff, Pincr, 0, Pmax, YMAX)
                PY.y(i) = e * Lelement
            Next
            PY.y(MaxPowerLawNum) = PY.y(MaxPowerLawNum - 1) * mPLastic
            If OptCheckMax <> 0 Then
                PY.y(MaxPowerLawNum) = Math.Max(PY.y(MaxPowerLawNum), Lelement * 4)
            End If
            PY.P(MaxPowerLawNum) = SigmaUltimate 'imposed load is sigV

        End Sub
        ''' <summary>
        ''' Typical points: strain 0.05, 0.1, 0.2 with force j*0.0625, j*0.1, j*0.28.
        ''' </summary>
        Public Sub SetGeotextileTypicalPolyTypical(ByRef J10 As Double, ByRef a As Double, ByRef b As Double, ByRef c As Double)

            SetGeotextileTypicalPolyBase(J10, 0.1, 1.25, 0.2, 1.4, a, b, c)

        End Sub
        ''' <summary>
        ''' Builds three strain–force points scaled by j; index 0 of each array stays unused.
        ''' </summary>
        Public Sub SetGeotextileTypicalPolyBase(ByRef j As Double, ByRef eJ As Double, ByRef m50 As Double, ByRef eRU As Double, ByRef mRU As Double, ByRef a As Double, ByRef b As Double, ByRef c As Double)
            'base typical without knowing SigV (as a fraction of soil Eref)
            Dim x(3) As Double
            Dim y(3) As Double
            x(1) = eJ * 0.5
            x(2) = eJ
            x(3) = eRU
            y(2) = j * (eJ)
            y(1) = j * (x(1)) * m50
            y(3) = j * (x(3)) * mRU
            ' fit a cubic polynomial to these three data points
            FitThirdOrderPoly(x, y, a, b, c)
        End Sub

        ''' <summary>
        ''' Least-squares normal equations for y = a*x^3 + b*x^2 + c*x with no constant term; three
        ''' distinct nonzero points fit exactly.
        ''' </summary>
        Public Sub FitThirdOrderPoly(ByRef x() As Double, ByRef y() As Double, ByRef a1 As Double, ByRef b1 As Double, ByRef c1 As Double)
            Dim x_matrix(2, 2) As Double
            Dim y_matrix(2) As Double
            For i = 1 To 3
                x_matrix(0, 0) += x(i) ^ 6
                x_matrix(0, 1) += x(i) ^ 5
                x_matrix(0, 2) += x(i) ^ 4

                x_matrix(1, 0) += x(i) ^ 5
                x_matrix(1, 1) += x(i) ^ 4
                x_matrix(1, 2) += x(i) ^ 3

                x_matrix(2, 0) += x(i) ^ 4
                x_matrix(2, 1) += x(i) ^ 3
                x_matrix(2, 2) += x(i) ^ 2

                y_matrix(0) += (x(i) ^ 3) * y(i)
                y_matrix(1) += (x(i) ^ 2) * y(i)
                y_matrix(2) += (x(i)) * y(i)

            Next
            Dim abc() As Double = LinearAlgebra3D.solve3x3(x_matrix, y_matrix)
            a1 = abc(0)
            b1 = abc(1)
            c1 = abc(2)

        End Sub

        ''' <summary>
        ''' Mode 1 falls back to the column's own J, or 1 if that is zero, when the tag is not
        ''' found; any other mode returns the default 0.
        ''' </summary>
        Public Function ReturnStoneColumnJ(ByRef c As StoneColumn, ByRef P3 As Project3D_Deep) As Double
            'returns J based on either user input or a referenced geotextile (J = E.t)

            Select Case c.J_MODE
                Case 0
                    ReturnStoneColumnJ = c.J
                Case 1
                    Dim iT = Geotextile.ReturnIndexFromTag(c.GeosyntheticTag, P3.GeoTextiles)
                    If iT < 0 Then
                        If c.J = 0 Then
                            ReturnStoneColumnJ = 1
                        Else
                            ReturnStoneColumnJ = c.J
                        End If
                    Else
                        ReturnStoneColumnJ = P3.GeoTextiles(iT).J
                    End If

            End Select
        End Function

    End Class
End Module
