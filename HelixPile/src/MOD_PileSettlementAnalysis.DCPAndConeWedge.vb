' Computes per-plate geotechnical values for a pile: ultimate plate capacity in compression and
' tension from DCP blow counts, a cap on tension tied to vertical effective stress, CPT averaging
' depths around a tip, length-weighted AASHTO resistance factors, masking of shaft cylinder
' strength between plates, installation torque along the shaft, cone-wedge uplift weight, and
' per-stage dispatch of settlement analysis. Results are written back into arrays of
' HelicPlateResults indexed by the stage number MyN, while MyXL collects a readable calculation
' trace. LimitTensionToPercentOfVerticalEffectiveStress reads V_SVE and CAPGEOULT_TENS, which
' CalculatePlateCapGEO_ULT_DCP writes, so it is meaningful only after that call for the same plate
' and stage.
Option Explicit On 'Requires that all variables are defined

Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator

#Region "Tension via CPT"


#Region "Geotechnical PILE Capacity via CPTs"


        ''' <summary>
        ''' Looks up the soil and vertical effective stress at the plate, then asks the DCP record
        ''' for an average bearing pressure twice. The compression call passes the span QzLimitD and
        ''' the tension call passes -QzLimitD, which selects the zone on the opposite side of the
        ''' plate. Both pressures are multiplied by plate area Ah. The compression force is
        ''' returned, and the tension force comes back through ByRef Q1T.
        ''' </summary>
        Function CalculatePlateCapGEO_ULT_DCP(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                              ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean,
                                              ByRef SP As Helical_Pile, ByRef SPTrec As DCP_Record, ByRef SPTbearingAssume As SPT_Bearing_Analysis, ByRef Q1T As Double,
                                              ByRef MyXL As MyXML_Result, ByRef MyDES As String,
                                              ByRef HA As Helical_Analysis_Settings,
                                              ByRef P3 As Project3D_Deep) As Double

            'This function provides the Ultimate Capacity of the Pile Plate based on DCP blow counts
            'MUST be sure that the area has been defined already

            Dim S1 As Soil = New Soil(False)
            Dim qtmp As Double
            Dim FdN As Double
            Dim SVEo As Double
            Dim Eur_Comp As Double
            Dim Gt_Comp As Double
            Dim Eur_Tens As Double
            Dim Gt_Tens As Double
            Dim rEur As Double

            Dim c As Double
            Dim FR As Double

            Q1T = 0.0#

            ' Cohesion is divided by ConvPP. It is 1000 for UnitSystem below 2 and
            ' GeneralInfo.ConvC otherwise.
            Dim ConvPP = 1000.0#
            If ((DS1.ProjectInfo.UnitSystem >= 2)) Then
                ConvPP = GeneralInfo.ConvC
                ConvPP = GeneralInfo.ConvC
            End If

            ' Only c and FR of this soil are used below. They are stored in the results, and the
            ' soil itself is kept in P.MySL.
            S1 = SoilAt_XYZ(MyN, P.X, P.Z, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)

            c = S1.c / ConvPP
            ' FR is held in radians here and converted back to degrees (rounded to 3 places) when
            ' stored in P.PHI.
            FR = S1.FR * Math.PI / 180.0#

            ' Any exception from storing the soil is discarded, so the capacity calculation still
            ' proceeds.
            Try
                P.MySL(MyN) = S1
            Catch ex As Exception
            End Try

            Dim u0 As Double
            ' Pore pressure at the plate is taken with a zero offset and fed to SVE for the
            ' effective stress.
            u0 = Water_UatXYZ(MyN, DS1, P.X, P.Z, 0.0#, DS1.ProjectInfo)

            Dim El_grWater As Double
            Dim WaterIndex As Integer
            El_grWater = Water_EL(MyN, P.X, DS1, WaterIndex)

            Dim QzLimitD As Double
            ' The averaging zone is 2 plate diameters, or 1.5 for helical piles. For example, if
            ' P.D·ConvDX = 0.3, a helical plate averages over 0.45 below the plate (compression)
            ' and 0.45 above it (tension).
            QzLimitD = P.D * DS1.ProjectInfo.ConvDX * 2.0#
            If (SP.IsHelical) Then
                QzLimitD = P.D * DS1.ProjectInfo.ConvDX * 1.5#
            End If

            SVEo = SVE(MyN, P.X, P.Z, El_grWater, u0, MyB, True,
                         DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, SoilCodes(0), False, P3)
            MyXL.Add_SimpleText("For compression: Examine DCP N10 counts from El. " &
                                Math.Round(P.Z, 3) & GeneralInfo.UnitL & " to El. " & Math.Round(P.Z - QzLimitD, 3) & GeneralInfo.UnitL)
            ' Besides the pressure, this fills Eur_Comp, Gt_Comp, rEur and P.MyNSPT(MyN).
            qtmp = SPTrec.GetAverageBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2.0#, QzLimitD, UseCustomLineMode, True, Eur_Comp, Gt_Comp, P.MyNSPT(MyN), MyXL, SP.PileInstallMethod, rEur, P3)


            MyXL.Add_SimpleText("For tension: Examine DCP blow counts from El. " &
                                Math.Round(P.Z, 3) & GeneralInfo.UnitL & " to El. " & Math.Round(P.Z + QzLimitD, 3) & GeneralInfo.UnitL)

            ' This call also writes rEur again, so the rEur stored on the soil later is the
            ' tension-side value. Eur_Tens and Gt_Tens are filled but never stored.
            Q1T = SPTrec.GetAverageBearingPressure(MyN, DS1, ST, MyB, MySoils, tempUserCode, SPTbearingAssume, P.Z, P.X, 2.0#, -QzLimitD, UseCustomLineMode, True, Eur_Tens, Gt_Tens, P.MyNSPT_TENS(MyN), MyXL, SP.PileInstallMethod, rEur, P3)

            ' FdN = q/σ've + 1 is only reported, yet it is still saved in P.nQ. For example, q =
            ' 500 and σ've = 100 give FdN = 6. When σ've ≤ 0, both capacities are zeroed and FdN
            ' stays 0.
            If (SVEo > 0) Then
                FdN = qtmp / SVEo + 1.0#
                MyXL.Add_OneParameterMergeTwoParameterFraction("N", "q", "1", "", "+", "q", "comp", GREEK_Sigma, "ve", Math.Round(FdN, 3), " for reference, not used")

            Else
                qtmp = 0.0#
                Q1T = 0.0#
            End If

            ' This converts pressures to forces. For example, q = 500 on Ah = 0.1 gives 50.
            qtmp *= P.Ah
            Q1T *= P.Ah

            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Comp", "q", "comp.ULT", "A", "PL", Math.Round(qtmp, 3), Project3D.GeneralInfo.UnitS)
            MyXL.Add_TwoParameterMultiply("Q", MyDES & ".ULT.Tension", "q", "tension.ULT", "A", "PL", Math.Round(Q1T, 3), Project3D.GeneralInfo.UnitS)

            P.Esoil(MyN) = Eur_Comp
            P.Gsoil(MyN) = Gt_Comp
            P.MySL(MyN).rEur = rEur
            P.PHI(MyN) = Math.Round(FR * 180.0# / Math.PI, 3)
            P.c(MyN) = c
            P.nQ(MyN) = FdN
            P.V_SVE(MyN) = SVEo
            P.CAPGEOULT(MyN) = qtmp
            P.CAPGEOULT_TENS(MyN) = Q1T

            CalculatePlateCapGEO_ULT_DCP = qtmp

        End Function


#End Region

        ''' <summary>
        ''' Caps tension capacity at Ah·σ've·PercentMaxUpliftSVE/100. For example, σ've = 80 and 50
        ''' % give 40; with Ah = 0.1 the cap is 4. A stored tension of 6 is then lowered to 4, while
        ''' a stored 3 is left unchanged.
        ''' </summary>
        Public Sub LimitTensionToPercentOfVerticalEffectiveStress(ByRef p As HelicPlateResults, ByRef MyN As Integer, ByRef HA As Helical_Analysis_Settings,
                                                                  ByRef MyXL As MyXML_Result)
            Dim mAxT As Double = p.V_SVE(MyN) * HA.PercentMaxUpliftSVE / 100.0#
            MyXL.Add_SimpleText("Max bearing pressure set as percentage of vertical effective stress at plate:")
            MyXL.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(p.V_SVE(MyN), Project3D.GeneralInfo.RoundF + 2), Project3D.GeneralInfo.UnitS)
            MyXL.Add_TwoParameterMultiply("q", "u.Tension.max", Math.Round(HA.PercentMaxUpliftSVE / 100.0#, 3), "", GREEK_Sigma, "v.eff", Math.Round(mAxT, Project3D.GeneralInfo.RoundF + 2), Project3D.GeneralInfo.UnitS)

            Dim Q_Tension_max As Double = p.Ah * mAxT
            MyXL.Add_TwoParameterMultiply("Q", "u.Tension.max", "A", "h", "q", "u.Tension.max", Math.Round(Q_Tension_max, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)

            'Make the ultimate tension the lesser value
            p.CAPGEOULT_TENS(MyN) = Math.Min(p.CAPGEOULT_TENS(MyN), Q_Tension_max)
            MyXL.Add_SimpleEqual("Q", "u.Tension", Math.Round(p.CAPGEOULT_TENS(MyN), Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)

        End Sub

        ''' <summary>
        ''' Sets the averaging window around a CPT tip: 8 diameters above and 4 below, scaled by
        ''' |sin(angle)| so inclined piles use vertical depth, and clamped at 0. For example, a
        ''' vertical pile with D = 0.3 at depth 10 gives a window from 7.6 to 11.2.
        ''' </summary>
        Public Sub GetCPT_EslamiFellenius_DepthAboveAndBelowTip(ByRef CPTrec As CPTlog, ByRef P As HelicPlateResults,
                                                                ByRef MyI As ProjectInformation, ByRef MyDepth As Double,
                                                                ByRef MyDepthAbove As Double, ByRef MyDepthBelow As Double,
                                                                ByRef HP As Helical_Pile)
            Dim D As Double = P.D * MyI.ConvDX
            Dim Depth_avg As Double = 8.0#
            MyDepthAbove = Math.Max(0.0#, MyDepth - Depth_avg * D * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180.0#)))
            MyDepthBelow = Math.Max(0.0#, MyDepth + 4.0# * D * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180.0#)))

            ' The window above shrinks from 8D to 2D when qt over 4D above exceeds 1.1× the
            ' average over 4D below, and qt over 1.5D below exceeds 1.25× that same average. In
            ' the example above, the top then moves to 9.4. MyDepthBelow is unchanged.
            Dim qz_ref1, qz_ref2, qz_ref3 As Double
            Dim Z1 As Double = Math.Max(0.0#, MyDepth - 4.0# * D * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180.0#)))
            Dim Z2 As Double = Math.Max(0.0#, MyDepth + 1.5 * D * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180.0#)))
            CPTrec.Findaverage_qt(Z1, MyDepth, qz_ref1)
            CPTrec.Findaverage_qt(MyDepth, MyDepthBelow, qz_ref2)
            CPTrec.Findaverage_qt(MyDepth, Z2, qz_ref3)

            If (qz_ref1 > 1.1 * qz_ref2 And qz_ref3 > 1.25 * qz_ref2) Then
                Depth_avg = 2.0#
                MyDepthAbove = Math.Max(0.0#, MyDepth - Depth_avg * D * Math.Abs(Math.Sin(HP.Angle * Math.PI / 180.0#)))
            End If
        End Sub

        ''' <summary>
        ''' Returns length-weighted averages of the compression and uplift side resistance factors,
        ''' using tf_cylinder at each stress point as the weight. For example, weights 1 and 3 with
        ''' factors 0.6 and 0.4 give (0.6 + 1.2)/4 = 0.45. If all weights are zero, PHIcomp and
        ''' PHItens keep their incoming values.
        ''' </summary>
        Public Sub ReturnEquivalentPhi_AASHTOtype(ByRef PHIcomp As Double, ByRef PHItens As Double, ByRef STRP As StressPoint, ByRef PR As Pile_ResistaceFactorsAASHTO, ByRef AASHTO_PILETYPE As Integer, ByRef SideShearMethod1 As Integer)
            Dim SUMATOR As Double = 0.0#
            Dim SUMATORuplift As Double = 0.0#
            Dim L1 As Double = 0.0#
            For u = 0 To STRP.SL.GetUpperBound(0)

                SUMATOR += STRP.tf_cylinder(u) * PR.Return_SideResist(STRP.SL(u).SoilType, AASHTO_PILETYPE, SideShearMethod1)
                SUMATORuplift += STRP.tf_cylinder(u) * PR.Return_SideResistUplift(STRP.SL(u).SoilType, AASHTO_PILETYPE, SideShearMethod1)
                L1 += STRP.tf_cylinder(u)
            Next
            If (L1 > 0.0#) Then
                PHIcomp = SUMATOR / L1
                PHItens = SUMATORuplift / L1
            End If
        End Sub
        ''' <summary>
        ''' This is the same weighted average, but the loop stops at the first stress point whose
        ''' distance from the start exceeds Llimit. Points after that one are never counted.
        ''' </summary>
        Public Sub ReturnEquivalentPhi_AASHTOtype(ByRef PHIcomp As Double, ByRef PHItens As Double, ByRef STRP As StressPoint, ByRef PR As Pile_ResistaceFactorsAASHTO, ByRef AASHTO_PILETYPE As Integer, ByRef SideShearMethod1 As Integer, ByRef Llimit As Double)
            Dim SUMATOR As Double = 0.0#
            Dim SUMATORuplift As Double = 0.0#
            Dim L1 As Double = 0.0#
            For u = 0 To STRP.SL.GetUpperBound(0)
                If (StressPointDistanceFromStart(u, STRP) > Llimit) Then Exit For
                SUMATOR += STRP.tf_cylinder(u) * PR.Return_SideResist(STRP.SL(u).SoilType, AASHTO_PILETYPE, SideShearMethod1)
                SUMATORuplift += STRP.tf_cylinder(u) * PR.Return_SideResistUplift(STRP.SL(u).SoilType, AASHTO_PILETYPE, SideShearMethod1)
                L1 += STRP.tf_cylinder(u)
            Next
            If (L1 > 0.0#) Then
                PHIcomp = SUMATOR / L1
                PHItens = SUMATORuplift / L1
            End If
        End Sub


        Sub SetCylinderStrenghtToZero(ByRef STRP As StressPoint, ByRef HP As Helical_Pile)
            'make all STRP.tfcylinder() = 0.0# if points are outside Zpl(n-2)>Z>zpl(0) D, where n is the total number of helical plates
            Dim i As Integer
            Dim j1 As Integer
            Dim iklim As Integer
            Dim ktmp As Integer
            ' With one plate there is no cylinder between plates, so every point's cylinder
            ' strength is cleared.
            If (HP.MyPlates.GetUpperBound(0) = 0) Then 'set all to zero if this is a single helix pile
                For i = 0 To STRP.X.GetUpperBound(0)
                    STRP.tf_cylinder(i) = 0.0#
                Next
                Exit Sub
            End If

            j1 = HP.MyPlates.GetUpperBound(0)
            Dim Xo As Double = STRP.X(0)
            Dim Zo As Double = STRP.Z(0)

            Dim Llimit_forShaft As Double
            ' The straight 3D distance from stress point 0 to the last plate sets the front limit,
            ' and the distance to plate 0 (hi) sets the back limit.
            Llimit_forShaft = Math.Sqrt((HP.MyPlates(j1).X - Xo) ^ 2 + (HP.MyPlates(j1).Z - Zo) ^ 2 + (HP.MyPlates(j1).Y - STRP.Y(0)) ^ 2)
            Dim hi As Double
            hi = Math.Sqrt((HP.MyPlates(0).X - Xo) ^ 2 + (HP.MyPlates(0).Z - Zo) ^ 2 + (HP.MyPlates(0).Y - STRP.Y(0)) ^ 2)

            ' iklim becomes the last point not beyond the last plate. If no point goes beyond it,
            ' iklim stays 0 and nothing at the front is cleared, because of the iklim > 0 test
            ' below. Point 0 is likewise left untouched when iklim is 0.
            For i = 0 To STRP.X.GetUpperBound(0)
                If StressPointDistanceFromStart(i, STRP) > Llimit_forShaft Then
                    iklim = i - 1
                    Exit For
                End If
            Next

            ktmp = STRP.X.GetUpperBound(0)
            ' Scans back from the end to the first point closer than hi and starts clearing just
            ' after it. If no point is closer, ktmp keeps the last index, so only the last point
            ' is cleared. If the last point itself is closer, nothing is cleared.
            For i = STRP.X.GetUpperBound(0) To iklim Step -1
                If (StressPointDistanceFromStart(i, STRP) < hi) Then
                    ktmp = i + 1
                    Exit For
                End If
            Next

            If (iklim > 0) Then
                For i = 0 To iklim
                    STRP.tf_cylinder(i) = 0.0#
                Next
            End If

            If (ktmp <= STRP.X.GetUpperBound(0)) Then
                For i = ktmp To STRP.X.GetUpperBound(0)
                    STRP.tf_cylinder(i) = 0.0#
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the Required Installation Torque based on a points on a pile shaft boundary
        ''' </summary>
        ''' <param name="H">Helical Anchor Object Entry</param>
        ''' <param name="DS">Design Section Object Entry</param>
        Function Return_InstallationTorque(ByRef H As Helical_Anchor, ByRef DS As DesignSection,
                                           ByRef SP As StressPoint, ByRef HP As Helical_Pile) As Double
            'Returns Design Installation Torque


            Dim Dp As Double = H.Dp
            Dim ICON As ProjectInformation = DS.ProjectInfo
            ' With more than one plate, interpolates a diameter at each shaft point between plate
            ' diameters, floored at the shaft diameter DxT. It then integrates
            ' π·Dia·strength·|cos(taper angle)|·Dia/2 along the shaft between the nearest and
            ' farthest plate. With a single plate the result stays 0.
            Dim Nplates As Integer = HP.MyPlates.GetUpperBound(0) 'Number of Plates - 1
            Dim nPts As Integer = SP.Z.GetUpperBound(0)
            Dim iRes As Double = 0.0#
            If (Nplates <> 0) Then
                Dim BFR(nPts) As Double
                Dim Dia(nPts) As Double
                Dim VDn(Nplates) As Double
                Dim DenM(Nplates) As Double
                Dim k As Integer
                Dim L As Integer

                Dim DxT As Double
                DxT = Dp * DS.ProjectInfo.ConvDX


                'Setup arrays of plate positions for interpolations
                For k = Nplates To 0 Step -1
                    ' Plates are stored in reverse index order, so VDn runs from the plate nearest
                    ' stress point 0 to plate 0. For example, with three plates, plate 2 goes to
                    ' slot 0 and plate 0 goes to slot 2.
                    L = Nplates - k
                    VDn(L) = Math.Sqrt((SP.X(0) - HP.MyPlates(k).X) ^ 2 + (SP.Z(0) - HP.MyPlates(k).Z) ^ 2 + (SP.Y(0) - HP.MyPlates(k).Y) ^ 2)
                    DenM(L) = HP.MyPlates(k).D * DS.ProjectInfo.ConvDX
                Next
                'Cycle through each point on the shaft
                For k = 0 To nPts
                    BFR(k) = StressPointDistanceFromStart(k, SP)
                    ' Points before the first plate or past the last plate take that end plate's
                    ' diameter instead of interpolating.
                    If (BFR(k) <= VDn(0)) Then
                        Dia(k) = DenM(0)
                    ElseIf (BFR(k) >= VDn(Nplates)) Then
                        Dia(k) = DenM(Nplates)
                    Else
                        Call Find_VALatX(VDn, DenM, BFR(k), Dia(k), 0)
                    End If
                    Dia(k) = Math.Max(Dia(k), DxT)
                Next

                'push first and last values
                BFR(0) = 0.0#
                ' The end points are forced to distance 0 and HP.Lfix, with their end plate
                ' diameters.
                Dia(0) = Math.Max(DenM(0), DxT)
                BFR(nPts) = HP.Lfix
                Dia(nPts) = Math.Max(DenM(Nplates), DxT)

                Dim PERIMD(nPts) As Double
                Dim ANGm(nPts) As Double

                ANGm(0) = 0.0#
                For k = 1 To nPts
                    ' ANGm(k) is the taper angle between consecutive points from their radii.
                    ' ANGm(0) is 0 because it has no predecessor.
                    ANGm(k) = FindAnglefromX(BFR(k - 1), Dia(k - 1) / 2.0#, BFR(k), Dia(k) / 2.0#)
                Next

                For k = 0 To nPts
                    If (SP.tf_cylinder(k) > 0.0#) Then
                        ' This is perimeter × shear strength × lever arm Dia/2. Cylinder strength
                        ' is used where it is positive, and shaft strength otherwise. For example,
                        ' Dia = 0.3 with strength 50 gives about 7.07 per unit length on a
                        ' straight segment.
                        PERIMD(k) = Dia(k) * SP.tf_cylinder(k) * Math.PI * Math.Abs(Math.Cos(ANGm(k))) * Dia(k) / 2.0#
                    Else
                        PERIMD(k) = Dia(k) * SP.tf_shaft(k) * Math.PI * Math.Abs(Math.Cos(ANGm(k))) * Dia(k) / 2.0#
                    End If
                Next
                iRes = Integral_Array(BFR, PERIMD, VDn(0), VDn(Nplates))
            End If

            Return_InstallationTorque = iRes
        End Function







#Region "Tension via WAK Load Tests"


#Region "Geotechnical PILE Capacity via WAK"


#End Region

#End Region

        ''' <summary>
        ''' Sums the weight of a soil wedge that widens from the plate toward the ground. The
        ''' routine steps along the pile axis by Delta (0.5, or 0.25 for UnitSystem above 1), adding
        ''' 2·Delta·tan(FR) to the diameter at each step, capped at Al. The sum is scaled by ConvG.
        ''' </summary>
        Function ConeWedgeWeightResistance(ByRef p As HelicPlateResults, ByRef HP As Helical_Pile, ByRef DS As DesignSection, ByRef MyN As Integer,
                                           ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef HA As Helical_Analysis_Settings, ByRef P3 As Project3D_Deep) As Double
            Dim Wo As Double = 0.0#
            Dim Bo As Double = 0.0#
            Dim GAMAp As Double
            Dim VEST As Double
            Dim X2 As Double
            Dim Y2 As Double

            'THIS IS THE ULTIMATE UPLIFT CAPACITY WITH CONE TRIANGLE

            Dim Wat_L As Double
            Wat_L = Y_water(MyN, DS.Stages(MyN).Water, p.X, p.X)

            VEST = SVE(MyN, p.X, p.Z, Wat_L, 0.0#, P3.Borings(DS.BoringIndex), False,
                         DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)

            ' Returns 0 when there is no effective stress at the plate, since no overburden is
            ' available to resist uplift.
            If (VEST <= 0) Then
                Return 0.0#
            End If

            'CASE 1)  pile is vertical
            If (Math.Round(Math.Sin(RAD(HP.Angle)), 2) = 1.0#) Then
                X2 = p.X
                Y2 = Y_SurfaceGeneral(MyN, p.X, DS)
            Else
                'Case 2)  Pile is horizontal  or at an angle
                Dim mPILE As Double = Math.Tan(RAD(HP.Angle))

                ' Inclined piles project along slope tan(angle) to the stage line. If there is no
                ' intersection, the wedge has no weight.
                If (Find_Line_StageIntersection(True, p.X, p.Z, mPILE, DS.Stages(MyN), X2, Y2) = False) Then
                    Return 0.0#
                End If
            End If


            ' A surface at or below the plate leaves no wedge.
            If (Y2 <= p.Z) Then
                Return 0.0#
            End If

            Dim SL As Double = Math.Abs(Y2 - p.Z)


            Dim D As Double = p.D * DS.ProjectInfo.ConvDX
            ' Without the diameter limit method, Al is 1000·D, which in practice leaves the
            ' widening uncapped.
            Dim Al As Double = 1000.0# * D
            If (HA.UpliftDiameterMethod = 1) Then
                Al = HA.UpliftDiameterLimit * D
            End If

            Dim Delta As Double = 0.5
            If (DS.ProjectInfo.UnitSystem > 1) Then Delta = 0.25

            Dim XX As Double = p.X
            Dim YY As Double = p.Z

            Dim m As Double = Delta


            Dim DD As Double = D
            ' VEST/SL only needs to be positive to start the loop. It is overwritten on the first
            ' step.
            GAMAp = VEST / SL

            ' The loop continues while the unit weight picked for the latest step is positive.
            ' That is the buoyant weight gt − γw below water, or gd above the water line.
            While (GAMAp > 0.0#)

                Dim S1 As Soil = New Soil(False)
                'add a horizontal section of area
                XX += Delta * Math.Cos(RAD(HP.Angle))
                YY += Delta * Math.Sin(RAD(HP.Angle))
                Dim FR As Double
                S1 = SoilAt_XYZ(MyN, XX, YY, DS, P3.Borings(DS.BoringIndex), MySoils, tempUserCode, True,
                                DS.UseCustomLineMode, False, False, P3)
                FR = S1.FR
                ' A zero friction angle on SoilType 1 is replaced by π/4 before it goes into
                ' Math.Tan.
                If (S1.FR = 0.0#) And (S1.SoilType = 1) Then FR = Math.PI / 4.0#
                m = 2.0# * Delta * Math.Tan(FR)


                'check soil type at X=xx,Y=y
                GAMAp = S1.gt - DS.Water.g
                GAMAp = Math.Max(GAMAp, 0.0#)

                'add W & TanFr gainz
                DD += m
                DD = Math.Min(DD, Al)

                Wat_L = Y_water(MyN, DS.Stages(MyN).Water, XX, YY)
                If (YY > Wat_L) Then
                    GAMAp = S1.gd
                End If

                ' Each slice uses the mean of the areas at DD and at the plate diameter D. For
                ' example, with D = 0.3, Delta = 0.5 and tan(FR) = 0.6, the first step gives DD =
                ' 0.9 and a slice of π/4·0.90·0.5/2 ≈ 0.177·γ.
                Wo = Math.PI / 4.0# * ((DD) ^ 2.0# + D ^ 2.0#) * Delta * GAMAp / 2.0#
                Bo += Wo

            End While

            Bo *= DS.ProjectInfo.ConvG

            'Return the total weight of the cone
            ConeWedgeWeightResistance = Bo
            Return ConeWedgeWeightResistance
        End Function

        ''' <summary>
        ''' For each active stage, refreshes the stage's user soil code, picks settings entry
        ''' min(MyN, Count − 1) so a short settings list reuses its last entry, decides the load
        ''' sense, and dispatches by pile GeneralType: 1 helical, 0 NH, 2 stone column. Any other
        ''' type is skipped.
        ''' </summary>
        Public Sub PerformSettlementAnalysis(ByRef tempSoils As List(Of Soil), ByRef SP As Helical_Pile, ByRef DS As DesignSection,
                                             ByRef HA As List(Of Helical_Analysis_Settings), ByRef RES As HelicalPileResults,
                                             OptIncludeExternalRC As Boolean, ByRef P3 As Project3D_Deep)
            Dim tempUserCode As General_SoilCode = New General_SoilCode()
            Reset_SoilCode(tempUserCode)
            Dim IsTension As Boolean
            Dim UserCodeIndex As Integer = DS.Return_UserCodeIndex()
            For MyN As Integer = 0 To RES.IsActive.GetUpperBound(0)
                If (RES.IsActive(MyN)) Then
                    DS.Return_TempUserCode(MyN, UserCodeIndex, tempUserCode)
                    Dim HAindex As Integer = Math.Min(MyN, HA.Count - 1)
                    If (HA(HAindex).PerformSettlementAnalysis) Then
                        ' The load counts as tension when Fx is negative, or when Fx is exactly 0
                        ' and FxTension is negative. For example, Fx = 0 with FxTension = −5 is
                        ' treated as tension.
                        If (RES.Fx(MyN) >= 0.0#) Then
                            IsTension = False
                            If (RES.Fx(MyN) = 0.0# AndAlso RES.FxTension(MyN) < 0.0#) Then
                                IsTension = True
                            End If
                        Else
                            IsTension = True
                        End If

                        Select Case SP.GeneralType
                            Case 1
                                PerformSettlementAnalysisHelical(MyN, DS, tempUserCode, P3.Borings(DS.BoringIndex), tempSoils, P3.HelicalAnchors(SP.Index),
                                                                 IsTension, RES, HA(HAindex), SP, OptIncludeExternalRC, P3)
                            Case 0
                                PerformSettlementAnalysisNH(MyN, DS, tempUserCode, P3.Borings(DS.BoringIndex), tempSoils, IsTension, RES, HA(HAindex), SP, P3)
                            Case 2
                                PerformSettlementAnalysisStoneColumn(MyN, DS, tempUserCode, P3.Borings(DS.BoringIndex), tempSoils, IsTension, RES, HA(HAindex), SP, P3)
                        End Select
                    End If
                End If
            Next
        End Sub

#End Region

    End Class

End Module
