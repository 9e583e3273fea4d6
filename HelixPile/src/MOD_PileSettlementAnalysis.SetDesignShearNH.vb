' Computes, for one analysis stage, the unit side resistance at every stress point along a pile
' and writes an equation-by-equation explanation of the method to the XML result log. The routine
' first fixes unit and multiplier factors and logs the chosen lateral-stress and adhesion methods.
' It then finds the embedded pile length from the first stress point at or below the ground
' surface. Next it loops over the points, combining the average normal stress, the pile section's
' surface material and the layer's adhesion into tf_cylinder, tf_shaft and tf_shaftForTorque on
' STRP. Finally it zeroes the free length and can cap the results; c and fr on STRP can also be
' overwritten along the way.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.ModMain
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_HelicalPileResults


Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' STRP is updated in place, so callers read tf_shaft, tf_cylinder and tf_shaftForTorque
        ''' from it afterwards. Its c and fr arrays may also change for rock or soil-bond points.
        ''' tempECHO only ever has text appended, and MyN selects the stage used for the ground
        ''' surface lookup.
        ''' </summary>
        Public Sub SetStressPointDesignShearNH(ByRef MyN As Integer, ByRef STRP As MOD_HelicalPileResults.StressPoint, ByRef UseSoilBonds As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef HA As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef tempECHO As String, ByRef HS As MOD_Helical.Helical_Anchor, ByRef MyXL As MOD_XmlResults.MyXML_Result, ByRef HP As MOD_Helical.Helical_Pile)
            'New subroutine set stress point design shear resistance
            '- according to Shearing resistance values provided along helical piles

            Dim STD2kcm_s As Double
            Dim tempBSI As Integer

            ' convF is only used later to turn a layer's Bond value into the units of STRP.c. Unit
            ' system 1 uses the fixed factor, other systems use ConvC, and system 5 additionally
            ' scales it by 10^4.
            Dim convF As Double = 1
            If DS.ProjectInfo.UnitSystem = 1 Then
                STD2kcm_s = 1 / DS.ProjectInfo.ConvC
                convF = 0.144
            Else
                STD2kcm_s = 1 / DS.ProjectInfo.ConvC
                convF = DS.ProjectInfo.ConvC
                If DS.ProjectInfo.UnitSystem = 5 Then
                    convF = convF * 10 ^ 4
                End If
            End If
            ' The friction factor is capped at 1, so it can only reduce frictional shaft
            ' resistance. A value such as 0.85 is also echoed as " x FRmult(0.85)".
            Dim FMULT As Double = HA.Return_Friction_Factor()
            FMULT = Min(FMULT, 1)
            If FMULT <> 1 Then tempECHO = tempECHO & " x FRmult(" & Math.Round(FMULT, 3) & ")"
            Dim n As Integer
            ' Every per-point array on STRP is indexed 0..n, taking n from Z, and kcm_s is sized
            ' to match.
            n = STRP.Z.GetUpperBound(0)
            Dim ADHCORR As Double
            Dim kcm_s() As Double
            ReDim kcm_s(n)
            ' The pile angle is held in degrees and converted to radians for Sin/Cos. For example,
            ' 90 becomes PI/2.
            Dim SIbeta As Double = HP.Angle * PI / 180
            Dim ShaftDisturbance As Double = 1
            Dim MultFriction As Double = 1
            Dim MultCohesion As Double = 1
            Dim UseMultipliers As Boolean
            Dim friction_M As Double

            ' The logging below only documents the method. Of these settings, only the multipliers
            ' and the disturbance factor feed into the numbers computed further down.
            MyXL.Add_SimpleText("Basic description of shaft strength calculations, stage: " & MyN)
            If HA.Use_AdditionalMultipliersOnShaft Then
                MultCohesion = HA.MULT_Shaft_Cohesion
                MultFriction = HA.MULT_Shaft_Friction
                MyXL.Add_SimpleText("Additional multipliers are assumed on cohesive and frictional resistance:")
                MyXL.Add_SimpleEqual("M", "mult.C", CStr(Round(MultCohesion, 3)), " multiplier of cohesion or undrained shear strength")
                MyXL.Add_SimpleEqual("M", "mult." & GREEK_PHI, CStr(Round(MultFriction, 3)), " multiplier of frictional resistance")
                UseMultipliers = True
            End If
            If HA.UseShaftDisturbanceFactor Then
                ' Negative disturbance factors are floored at 0. A value of 0 removes the cohesive
                ' part of tf_shaft but leaves tf_cylinder unchanged.
                ShaftDisturbance = Max(HA.ShaftDistrurbanceFactor, 0)
                MyXL.Add_SimpleText("Additional disturbance factor is assumed on shaft resistance:")
                MyXL.Add_SimpleEqual(GREEK_ALPHA, "D.Shaft", CStr(Round(ShaftDisturbance, 3)), " additional factor on shaft resistance.")
            End If

            ' Only methods 0, 1 and 9 write a lateral-stress description here. Methods 4 and 7
            ' instead change the friction term inside the per-point loop.
            Select Case HA.Shaft_Friction_Method
                Case 0
                    MyXL.Add_SimpleText("Lateral earth stresses determined with Ko approach:")
                    MyXL.Add_TwoParameterSubtract("k", "h", "1", "", "sin(" & GREEK_PHI & ")", "", " at-rest earth pressure", "")
                Case 1
                    MyXL.Add_SimpleText("Lateral earth stresses determined with Mitch-Clemence approach:")
                    MyXL.Add_TwoParameterLastParenthesesPower("k", "h", "0.09", "", "e", "", "0.08 " & GREEK_PHI, " normal stress", " ")
                Case 9
                    MyXL.Add_TwoParameterLastParenthesesPower("k", "h", "(0.0012/tan(" & GREEK_PHI & "))", "", "e", "", "0.1536 " & GREEK_PHI, " normal stress", " ")
            End Select

            MyXL.Add_SimpleText("Adhesion values determine from cohesion or undrained shear strength with the following method:")
            Dim HyperbolicC As Double
            ' These cases only describe the adhesion rule in the log. The actual adhesion factor
            ' per point comes from TB_AdhesionTB.
            Select Case HA.MyTB.Adhesion_Mode
                Case 0
                    MyXL.Add_SimpleText("By using a tri-linear approach similar to API, where:")
                    MyXL.Add_SimpleEqual(GREEK_ALPHA, "c.factor.1", CStr(Round(HA.MyTB.aC1, 3)), " when c is smaller than c= " & Round(HA.MyTB.Clim1, Project3D.GeneralInfo.RoundF) & MOD_3D_Project.GeneralInfo().UnitS)
                    MyXL.Add_SimpleEqual(GREEK_ALPHA, "c.factor.2", CStr(Round(HA.MyTB.aC2, 3)), " when c is greater than c= " & Round(HA.MyTB.Clim2, Project3D.GeneralInfo.RoundF) & MOD_3D_Project.GeneralInfo().UnitS)
                    MyXL.Add_SimpleText("A linear interpolation is assumed for intermediate values")
                Case 1
                    MyXL.Add_SimpleEqual(GREEK_ALPHA, "c.single", CStr(Round(HA.MyTB.Cmult, 3)), " single factor for all soil types that have a cohesive component.")
                Case 2
                    ' HyperbolicC is used for display only. It is 1.12 by default and 56.2 for
                    ' unit system 2; for higher systems, 56.2 is rescaled by the ratio of the
                    ' UnitConvert S factors.
                    HyperbolicC = 1.12
                    If MOD_3D_Project.GeneralInfo().UnitSystem = 2 Then
                        HyperbolicC = 56.2
                    End If
                    If MOD_3D_Project.GeneralInfo().UnitSystem > 2 Then
                        HyperbolicC = Round(56.2 * UnitConvert(1).S / UnitConvert(MOD_3D_Project.GeneralInfo().UnitSystem - 1).S, Project3D.GeneralInfo.RoundF + 1)
                    End If
                    MyXL.Add_SimpleText("Alternative FHWA GEC 4 approach assumed, with hyperbolic method where:")
                    MyXL.Add_TwoParameterFraction(GREEK_ALPHA, "c.Hyperbolic", CStr(HyperbolicC) & MOD_3D_Project.GeneralInfo().UnitS, "", "c or S", "u", " adhesion factor, per FHWA GEC 4", " ")
                    MyXL.Add_SimpleText("But maximum factor is limited to 3.5")
                Case 3
                    MyXL.Add_SimpleText("FHWA GEC 8 approach assumed, with alpha between 0.55 and 0.45")
                Case 4
                    MyXL.Add_SimpleText("FHWA GEC 010 (2010) approach assumed, with alpha between 0.55 and 0.45")
                Case 12
                    MyXL.Add_SimpleText("FHWA 1999-O Neil-Reese Drilled piles, with alpha similar to FHWA GEC10")
                Case 5
                    MyXL.Add_SimpleText("AASHTO 2012: Adhesion for clays (consistent with FHWA-NHI 2006)")
                Case 8
                    MyXL.Add_SimpleText("Bowles foundation manual (1997)")
                Case 10
                    MyXL.Add_SimpleText("O Neil-Reise drilled piles (1987)")
                Case 6
                    MyXL.Add_SimpleText("Randolph-Murphy driven piles (1987)")
                Case 7
                    MyXL.Add_SimpleText("Semple-Rigden driven offshore piles (1984)")
                Case 9
                    MyXL.Add_FractionTwoByOne("Sladen " & GREEK_ALPHA, " ", "c", "1", "", "S", "u", "-0.45", GREEK_Sigma, "v.eff", "-0.45", " based on pile type", " ")
                    MyXL.Add_SimpleText("c1= 0.2 helicals (estimate), 0.4 drilled, 0.45 drilled-in-disp, 0.5 driven")
                Case 11
                    MyXL.Add_SimpleText("USACE trilinear approach 1.0 to Su=0.5 ksf, and 0.5 beyond Su= 1.5ksf")
                Case 13
                    MyXL.Add_SimpleText("IS 2911 (2010), 1 below Su 40 kPa, hyperbolic reduction same for all pile types")
            End Select

            MyXL.Add_SimpleEqual(GREEK_BETA, "", CStr(Round(SIbeta * 180 / PI, 2)), "degrees, pile angle")
            MyXL.Add_TwoParameterMultiply(GREEK_Sigma, "he", "K", "h", GREEK_Sigma, "ve", " lateral confining soil stress", " ")
            MyXL.Add_SimpleEqual(GREEK_Sigma, "ve", "Vertical effective soil stress", ": calculated along pile.")
            MyXL.Add_ThreeParameterAdd(GREEK_Sigma, "normal", "0.5 cos(" & GREEK_BETA & ") " & GREEK_Sigma, "ve", "", "+", "0.5 sin(" & GREEK_BETA & ") " & GREEK_Sigma, "he", "", "+", "0.5 " & GREEK_Sigma, "he", "", " average normal stress.", " ")
            MyXL.Add_SimpleText("For shaft-to-soil resistance the following general equations are used:")
            If UseMultipliers Then
                MyXL.Add_ThreeParameterMultiply(GREEK_TAU, "side." & GREEK_PHI, "M", "mult." & GREEK_PHI, GREEK_Sigma, "normal", "tan(" & GREEK_DELTA & " x " & GREEK_PHI & ")", "", " frictional resistance", " ")
                MyXL.Add_ThreeParameterMultiply(GREEK_TAU, "side.c or Su", "M", "mult.C", GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
            Else
                MyXL.Add_TwoParameterMultiply(GREEK_TAU, "side." & GREEK_PHI, GREEK_Sigma, "normal", "tan(" & GREEK_DELTA & " x " & GREEK_PHI & ")", "", " frictional resistance", " ")
                MyXL.Add_TwoParameterMultiply(GREEK_TAU, "side.c or Su", GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
            End If
            MyXL.Add_TwoParameterAdd(GREEK_TAU, "total", GREEK_TAU, "side." & GREEK_PHI, GREEK_TAU, "side.c or Su", " total side resistance equation", " ")
            If HP.IsHelical() Then
                MyXL.Add_SimpleText("Cylinder body strength determine from following approach:")
                MyXL.Add_TwoParameterMultiply(GREEK_TAU, "CYL." & GREEK_PHI, GREEK_Sigma, "normal", "tan(" & GREEK_PHI & ")", "", " frictional resistance", " ")
                MyXL.Add_TwoParameterMultiply(GREEK_TAU, "CYL.c or Su", GREEK_ALPHA, "all effects", " (c or Su)", "", " cohesional resistance", " ")
                MyXL.Add_TwoParameterAdd(GREEK_TAU, "total", GREEK_TAU, "CYL." & GREEK_PHI, GREEK_TAU, "CYL.c or Su", " total side resistance equation along cylinder body", " ")
            End If

            Dim FRPI As Double
            Dim FRPC As Double
            Dim s0 As Integer
            Dim sl As Integer
            Dim PileLength As Double
            Dim suav As Double
            Dim i As Integer
            Dim tangfrict As Double
            Dim tangfrict1 As Double

            'CALCULATE PILE LENGTH IN SOIL
            Dim YSurface As Double
            ' The loop scans from index 0 for the first point whose Z is at or below the surface
            ' elevation at its own X, and takes that point's distance from the pile start. If no
            ' point qualifies, PileLength stays 0.
            For i = 0 To n
                YSurface = MOD_SVE.Y_SurfaceGeneral(MyN, STRP.X(i), DS)
                If STRP.Z(i) <= YSurface Then
                    PileLength = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, STRP)
                    Exit For
                End If
            Next
            ' Embedded length is the total length minus the length above ground. For example, with
            ' a 10 length and the first soil point 1.5 from the start, PileLength becomes 8.5.
            PileLength = HP.GetLength() - PileLength

            Dim DistFromStart As Double
            Dim BDS As Boolean
            For i = 0 To n
                ' This is the average normal stress on the shaft, built from absolute stresses.
                ' For example, SVeff 100, SHeff 50 and angle 0 give (100 + 0)/2 + 50/2 = 75.
                kcm_s(i) = (Abs(STRP.SVeff(i) * Cos(SIbeta)) + Abs(STRP.SHeff(i) * Sin(SIbeta))) / 2 + Abs(STRP.SHeff(i)) / 2


                ' Both factors are reset for each point, so a rock or bond override at one point
                ' does not carry into the next through them.
                ADHCORR = 1
                friction_M = 1
                DistFromStart = MOD_PileSettlementAnalysis.StressPointDistanceFromStart(i, STRP)
                ' The first pile segment containing the point's distance from the start gives sl.
                ' If none contains it, sl keeps its previous value, which starts at 0.
                For s0 = 1 To HP.Li.Count
                    If HP.Li(s0 - 1).isWithIn(DistFromStart) Then
                        sl = s0 - 1
                        Exit For
                    End If
                Next
                ' The ratio of embedded length to shaft diameter (scaled by ConvDX) is passed to
                ' the adhesion routine. For example, 8.5 / 0.25 gives 34.
                suav = PileLength / (STRP.D_Shaft(i) * DS.ProjectInfo.ConvDX)
                'tempBSI based on HP
                '7	Pile Type	0 = Earth-Displacement, 1 = Earth-Replacement, 2 = Driven Pile, 9= Helical pile
                If NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 0 Then
                    ' The section's external material maps to the pile type code used by the
                    ' adhesion routine: 0 gives 2, 1 gives 0, and 2 gives 9. Any other material
                    ' keeps the previous point's tempBSI.
                    tempBSI = 2
                ElseIf NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 1 Then
                    tempBSI = 0
                ElseIf NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 2 Then
                    tempBSI = 9
                End If

                Dim NonSoil As Boolean = False
                ' Adhesion is only computed for points with cohesion or soil type 4. Otherwise
                ' ADHCORR stays 1, and with c = 0 the cohesive term is zero anyway.
                If STRP.c(i) > 0 Or STRP.SL(i).SoilType = 4 Then
                    ADHCORR = MOD_Tiebacks.Tieback.TB_AdhesionTB(HA.MyTB, STRP.c(i), tempBSI, suav, STRP.SL(i), DistFromStart, STRP.SVeff(i), HP.PileInstallMethod, NonSoil)
                    ' NonSoil is returned by reference. When it is set, the rock's Qu replaces c
                    ' and fr becomes 0, so tan(0) removes the frictional term. These values are
                    ' written back to STRP and persist.
                    If NonSoil Then
                        'if this condition triggered the Rock Qu shall be reqlloacted to cohesion = cu
                        STRP.c(i) = STRP.SL(i).RockQu
                        STRP.fr(i) = 0
                    End If
                End If

                'SPECIAL CASE:
                If HP.PileInstallMethod = 3 Or HP.PileInstallMethod = 1 Or HP.PileInstallMethod = 5 Then
                    'When dealing with pile in rock: check if the rock layer is classified with Qu or Qt (Q100 -> Q7-Q:
                    If STRP.SL(i).SoilType = 5 Then
                        '(0=Qu, 1= Qt and Qu, 2= Rockmass assumption, 5 = expert mode)
                        Select Case HA.DrilledPile_MethodSideRock
                            ' Method 0 leaves BDS unchanged, while methods 1 and 2 set it. In mode
                            ' 5, BDS is set only for rock of exact type 1 that has positive Qt, Qu
                            ' and REC.
                            Case 0 'Rock side resistance determined from Qu and use drill correlations
                            Case 1 'Rock side resistance determined from Qt, and tip from Qu. 
                                BDS = True
                            Case 2 'Rock side resistance determined from Qt, and tip from Qu. 
                                BDS = True
                            Case 5
                                'CASE FOR MIXED APPROACH.

                                If (STRP.SL(i).RockExactType = 1) _
                                        AndAlso ((STRP.SL(i).RockQt > 0) And (STRP.SL(i).RockQu > 0) And (STRP.SL(i).REC > 0)) Then
                                    'This is a Q7 pile in rock defined with Qt and Qu. The tip will be Qu, the side END will be QT
                                    BDS = True
                                Else
                                    'For Q-100 pile in rock, Rock side resisance determined from Qu and use drill correlations
                                End If

                        End Select
                    End If
                End If

                ' Steel surface: the percent friction input DFRP becomes a fraction. Adhesion
                ' modes 4 and 12 also apply the steel adhesion factor. Under BDS, both the
                ' frictional and cohesive shaft terms drop to zero.
                If NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 0 Then
                    'CASE FOR STEEL PIPE FRICTION.
                    FRPI = HA.DFRP / 100
                    If HA.MyTB.Adhesion_Mode = 4 Or HA.MyTB.Adhesion_Mode = 12 Then
                        ADHCORR = ADHCORR * HA.DrilledPile_SteelADH
                    End If
                    If BDS Then
                        friction_M = 0
                        ADHCORR = 0
                    End If

                ElseIf NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 1 Then
                    'CASE FOR CONCRETE FRICTION.
                    FRPI = HA.DFRC / 100

                    ' Concrete surface under BDS or soil bonds: friction is switched off and
                    ' ADHCORR is reset to 1, so the full c value acts as side resistance.
                    If BDS Then
                        friction_M = 0
                        ADHCORR = 1
                    End If
                    ' With soil bonds enabled, c is replaced by the layer Bond times convF,
                    ' floored at 0. This overrides any c set earlier for this point, including the
                    ' rock Qu.
                    If HA.UseSoilBonds Then
                        friction_M = 0
                        ADHCORR = 1
                        'save the STR% c value in the SL format for use with the soil bonds
                        STRP.c(i) = Math.Max(STRP.SL(i).Bond * convF, 0)
                    End If
                ElseIf NonHelicalSections(HP.Li(sl).NonHelicalIndex).getExternalMaterial = 2 Then
                    ' Material 2 uses the same percent friction value as concrete. FRPI keeps its
                    ' previous value for any other material code.
                    FRPI = HA.DFRC / 100
                    'Corrected on the 20/12 - to have same friction between drilled and helical for rock steel.
                End If

                ' FRPC scales the friction angle before the tangent is taken, and it only affects
                ' tf_shaft. For example, fr 30 with FRPC 0.8 gives tan(24°) ≈ 0.445 instead of
                ' tan(30°) ≈ 0.577.
                FRPC = FRPI
                '********************

                'COMPUTE IN TERMS OF fr.
                tangfrict = Tan(STRP.fr(i) * PI / 180)
                tangfrict1 = Tan(STRP.fr(i) * PI / 180 * FRPC)

                'COMPUTE IN TERMS OF DELTA:

                Select Case HA.Shaft_Friction_Method
                    ' For layers with positive FR that are not soil types 4 or 5, both tangents
                    ' become 1. The frictional term then equals kcm_s itself.
                    Case 4 'AASHTO alpha and beta approach (small modificaitons 

                        If STRP.SL(i).FR > 0 And Not STRP.SL(i).SoilType = 5 And Not STRP.SL(i).SoilType = 4 _
                        And Not STRP.SL(i).SoilType = 5 Then
                            'use only a fraction of adhesion for ADSS on this condtiion:
                            tangfrict = 1
                            tangfrict1 = 1
                        End If
                    Case 7 'FHWA NHI 10 approach with expert.
                        ' This case requires a valid SPT index, positive layer FR, and soil type
                        ' 0, 2 or 3 before both tangents are set to 1.
                        If DS.SPTindex >= 0 AndAlso STRP.SL(i).FR > 0 AndAlso (STRP.SL(i).SoilType = 0 _
                        Or STRP.SL(i).SoilType = 2 Or STRP.SL(i).SoilType = 3) Then
                            'use only a fraction of adhesion for ADSS on this condtiion:
                            tangfrict = 1
                            tangfrict1 = 1
                        End If

                End Select

                ' The cylinder term uses the full friction angle and the plain adhesion, with no
                ' multipliers, disturbance or FMULT. For example, kcm_s 75, tan 0.577, c 20 and
                ' ADHCORR 0.5 give 43.3 + 10 = 53.3. The shaft term that follows applies all the
                ' factors, and its value is copied for torque before any later capping.
                STRP.tf_cylinder(i) = kcm_s(i) * tangfrict + STRP.c(i) * ADHCORR

                'ADDITIONAL SHAFT ADHESION ON EQUATIONS
                STRP.tf_shaft(i) = friction_M * MultFriction * FMULT * kcm_s(i) * tangfrict1 + STRP.c(i) * ADHCORR * ShaftDisturbance * MultCohesion

                'For the torque application:
                STRP.tf_shaftForTorque(i) = STRP.tf_shaft(i)


            Next i

            'For free length:
            For i = 0 To n
                ' Points closer to the pile start than the free length get no side or q
                ' resistance. This happens after the per-point loop, so it overrides every value
                ' computed there.
                If StressPointDistanceFromPileStart(HP, STRP, i) < HP.Lfree Then
                    STRP.q(i) = 0
                    STRP.tf_shaft(i) = 0
                    STRP.tf_shaftForTorque(i) = 0
                    STRP.tf_cylinder(i) = 0
                    STRP.q(i) = 0
                End If
            Next

            'SCREW PILE LITERATURE USES LIMITS IN TERMS OF SHAFT AS WELL:
            'CASE FOR screw pile in cohesive soil: FHWA-1999 montana typical maximum which is given by Qs=202sc or 19.5sc
            'SL(iTemp).SoilType = 0 = Cohesionless (granular or frictional) 1 = Cohesive, 2= Organic, 3 = Fill, 4 = soil+rock mix, 5 = Bedrock
            Select Case HA.LimitShaftResistanceMode
                ' Only mode 1 caps the results. One limit from the FHWA 1999 routine is applied to
                ' both tf_shaft and tf_cylinder at every point that is not bedrock (soil type 5).
                Case 1 'YES In cohesive, followed 1999 MONTANA ,: Qs=202sc or 19.5sc
                    Dim MAXval As Double
                    MAXval = MOD_Pile_DRILLED.FHWA_DRILLED_PILE_METHODS.FHWA_1999_qsMaxSands(MOD_3D_Project.GeneralInfo())
                    For i = 0 To STRP.tf_shaft.GetUpperBound(0)
                        If STRP.SL(i).SoilType <> 5 _
                            Then
                            ' tf_shaftForTorque was copied before this cap and keeps the uncapped
                            ' value.
                            STRP.tf_shaft(i) = Math.Min(STRP.tf_shaft(i), MAXval)
                            STRP.tf_cylinder(i) = Math.Min(STRP.tf_cylinder(i), MAXval)
                        End If
                    Next
            End Select


        End Sub

    End Class
End Module
