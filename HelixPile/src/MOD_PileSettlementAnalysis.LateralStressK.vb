' Picks the lateral earth pressure coefficient K for one stress point on a pile shaft, choosing
' the formula by the shaft friction method number in the analysis settings. Most methods first
' take the boring's stored Ko for the layer index, then replace it with a method-specific estimate
' when the soil type and the SPT data allow it. The Norlund-style method 4 instead builds K from
' helper lookups for delta, Kd and Cd, with three sub-methods that cap or split those values. One
' method also clears the layer's cohesion on the caller's soil object. The chosen K is returned to
' the caller.
Imports System.Math

Imports GMap.NET

Imports MathNet.Numerics
Imports MathNet.Numerics.Integration
Imports MathNet.Numerics.Interpolation
Imports MathNet.Numerics.RootFinding
Imports MathNet.Numerics.Statistics



Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator


        Public Function Set_StressPointLateralStress_K(ByVal H As Helical_Analysis_Settings, ByRef MyB As Boring, ByRef MyL1 As Integer, ByRef SL1 As Soil, ByRef N60 As Double, ByRef Zdepth As Double,
                                                       ByRef Vpile As Double, ByRef omega As Double, ByRef NorlundPileType As Integer, ByRef SPTindex As Integer, ByRef MyOCR As Double, ByRef MySVE As Double, ByRef N60_NoDepthCor As Double,
                                                       ByRef HP As Helical_Pile, ByRef HAS_EXTERNAL_CASING As Boolean, ByRef DCPindex As Integer) As Double

            ' MyK starts at 0, so a method number with no matching Case, or a branch whose
            ' conditions all fail, returns 0.
            Dim MyK As Double





            ' Cases appear out of numeric order; only the value of Shaft_Friction_Method selects
            ' the branch.
            Select Case H.Shaft_Friction_Method
                Case 0
                    ' Calculating K
                    If MyL1 >= 0 Then
                        ' A negative layer index means no stored Ko is read, and K stays 0 unless
                        ' a later estimate sets it.
                        MyK = MyB.Ko(MyL1)
                    End If

                    ' The OCR-based estimate replaces the stored Ko only when an SPT index exists,
                    ' the OCR-from-SPT setting is on, and the soil type is 0, 2 or 3.
                    If SPTindex >= 0 And H.Soil_EstimateOCR_FromSPT Then
                        If SL1.SoilType = 2 Or SL1.SoilType = 0 Or SL1.SoilType = 3 Then
                            MyK = Ko_MayneKullhawy_1982_Sands(MyOCR, SL1.FR, False)
                        End If
                    End If

                Case 1
                    ' Exponential in the friction angle in degrees; for FR = 30, 0.09 × e^2.4 ≈
                    ' 0.09 × 11.02 ≈ 0.99.
                    MyK = 0.09 * Exp(0.08 * SL1.FR)

                Case 9
                    If SL1.FR > 0.0# Then
                        ' For FR = 30 the numerator is 0.0012 × e^4.608 ≈ 0.120, which is then
                        ' divided by the tangent of the friction angle.
                        MyK = (0.0012 * Math.Exp(0.1536 * SL1.FR)) / Math.Tan(RAD(SL1.FR))
                    ElseIf MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If

                Case 2
                    ' Calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If


                    ' The FHWA estimate needs a positive friction angle, non-negative uncorrected
                    ' N60 and depth, and an SPT index; the angle is passed in radians.
                    If SL1.FR > 0.0# And N60_NoDepthCor >= 0.0# And Zdepth >= 0.0# And SPTindex >= 0 Then
                        Dim F As New FHWA_CFA_Methods
                        MyK = F.FHWA_Ksands_Nspt(N60_NoDepthCor, Zdepth, Project3D.GeneralInfo, SL1.FR * PI / 180.0)
                    End If



                Case 5
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If


                    ' Soil types 0 and 2 use the alternate FHWA call with no SPT checks, while
                    ' type 3 goes through the N60-based call and needs all of its inputs to be
                    ' valid.
                    If SL1.SoilType = 2 Or SL1.SoilType = 0 Then
                        Dim F As New FHWA_CFA_Methods
                        MyK = F.FHWA_KsandsSilts_Alt(SL1, Zdepth, Project3D.GeneralInfo, MySVE, False)
                    ElseIf SL1.FR > 0.0# And N60_NoDepthCor >= 0.0# And Zdepth >= 0.0# And SPTindex >= 0 And SL1.SoilType = 3 Then

                        Dim F As New FHWA_CFA_Methods
                        MyK = F.FHWA_Ksands_Nspt(N60_NoDepthCor, Zdepth, Project3D.GeneralInfo, SL1.FR * PI / 180.0)

                    End If

                Case 6

                    ' Calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If


                    If SL1.FR > 0.0# And N60_NoDepthCor >= 0.0# And Zdepth >= 0.0# And SPTindex >= 0 Then
                        Dim F As New FHWA_CFA_Methods
                        ' The stored Ko, or 0 if no layer index was given, is passed in as the
                        ' current K.
                        MyK = F.FHWA_DDpiles_KsandsSilts_n60(N60_NoDepthCor, SL1, Project3D.GeneralInfo, MyK, MySVE, False)

                        ' SL1 is ByRef, so zeroing cohesion here changes the soil object the
                        ' caller holds for soil types 0 and 2.
                        If SL1.SoilType = 0 Or SL1.SoilType = 2 Then
                            SL1.c = 0.0#
                        End If
                    End If


                ' Same steps as method 0: stored Ko, then the OCR-based estimate under the same
                ' conditions.
                Case 3
                    'calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If
                    If SPTindex >= 0 And H.Soil_EstimateOCR_FromSPT Then
                        If SL1.SoilType = 2 Or SL1.SoilType = 0 Or SL1.SoilType = 3 Then
                            MyK = Ko_MayneKullhawy_1982_Sands(MyOCR, SL1.FR, False)
                        End If
                    End If

                Case 7
                    ' Calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If

                    If SPTindex >= 0 Then

                        If SL1.SoilType = 2 Or SL1.SoilType = 0 Or SL1.SoilType = 3 Then
                            Dim DS As New FHWA_DRILLED_PILE_METHODS
                            ' The casing flag and gravel percentage go into the FHWA beta call,
                            ' with the layer index as the second argument.
                            MyK = DS.FHWA_1999_BetaSands(N60_NoDepthCor, MyL1, Project3D.GeneralInfo, SL1.SoilType, HAS_EXTERNAL_CASING, SL1.PercentGravel)
                        End If

                        ' Stiff Fissured Clay IGM
                        If SL1.SoilType = 4 And SL1.c = 0.0# And H.Soil_EstimateOCR_FromSPT Then

                            MyK = Estimate_IGM_Koi_FHWA_1999(N60_NoDepthCor, MySVE, SL1.FR * PI / 180.0, Project3D.GeneralInfo, False)

                        End If
                    End If

                Case 4
                    'calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If

                    ' The sub-method decides how delta and Kd are limited before K is formed.
                    Select Case H.NorlandAdjustmentMethod
                        Case 0
                            ' Needs a positive friction angle and a soil type other than 4 or 5.
                            If SL1.FR > 0.0 And SL1.SoilType <> 5 And SL1.SoilType <> 4 And SL1.SoilType <> 5 Then
                                Dim NM As New NorlundMethod
                                Dim kd, CDValue As Double
                                Dim delta As Double = 1.0

                                delta = NM.Norlund_DeltaByFriction_for_PileType(Vpile, NorlundPileType, Project3D.GeneralInfo)
                                kd = NM.getKdvalues(HP, SL1.FR, NorlundPileType, Vpile, omega, Project3D.GeneralInfo)
                                ' A delta ratio of exactly 1 skips the Cd lookup and uses Cd = 1.
                                If delta <> 1.0# Then
                                    CDValue = NM.getCdValues(SL1.FR, delta, Project3D.GeneralInfo)
                                Else
                                    CDValue = 1.0#
                                End If

                                ' K = Cd·Kd·sin(φ·δ + ω)/cos(ω) with angles in degrees; for Cd =
                                ' 1, Kd = 1, φ = 30, δ = 1 and ω = 0 this gives sin 30° = 0.5.
                                MyK = ((CDValue * kd * Sin(SL1.FR * PI / 180.0 * delta + omega * PI / 180.0)) / Cos(omega * PI / 180.0))
                            End If

                        Case 1
                            If SL1.FR > 0.0 And SL1.SoilType <> 5 And SL1.SoilType <> 4 And SL1.SoilType <> 5 Then
                                Dim NM As New NorlundMethod
                                Dim kd, CDValue As Double
                                Dim delta As Double = 1.0

                                delta = NM.Norlund_DeltaByFriction_for_PileType(Vpile, NorlundPileType, Project3D.GeneralInfo)
                                kd = NM.getKdvalues(HP, SL1.FR, NorlundPileType, Vpile, omega, Project3D.GeneralInfo)
                                If delta <> 1.0# Then

                                    ' Delta is capped by a percentage setting from H over 100, so
                                    ' 80 caps it at 0.8; pile types not listed keep the looked-up
                                    ' delta.
                                    Select Case NorlundPileType
                                        Case NorlundMethod.PileType.Concrete
                                            delta = Min(delta, H.DFRC / 100.0)
                                        Case NorlundMethod.PileType.Steel_600mm
                                            delta = Min(delta, H.DFRP / 100.0)

                                        Case NorlundMethod.PileType.Steel_PipeOpenEnd
                                            delta = Min(delta, H.DFRp / 100.0)


                                    End Select
                                    CDValue = NM.getCdValues(SL1.FR, delta, Project3D.GeneralInfo)
                                Else
                                    CDValue = 1.0#
                                End If

                                MyK = ((CDValue * kd * Sin(SL1.FR * PI / 180.0 * delta + omega * PI / 180.0)) / Cos(omega * PI / 180.0))
                            End If

                        Case 2
                            If SL1.FR > 0.0 And SL1.SoilType <> 5 And SL1.SoilType <> 4 And SL1.SoilType <> 5 Then
                                Dim NM As New NorlundMethod
                                Dim kd, CDValue As Double
                                Dim delta As Double
                                ' Keeps the stored Ko so that it can later be split out of the Kd
                                ' term and added back as its own friction term.
                                Dim KAlphaDisplacement As Double = MyK
                                Dim Vpile2 As Double = Vpile
                                Dim L As Double = Zdepth
                                ' For Vpile = 0.785 this gives √1.0 = 1.0.
                                Dim DotPileRadius As Double = Sqrt(4 * Vpile / PI)
                                Dim dotL_Ro_Ratio As Double = L / DotPileRadius
                                ' The ratio is floored at 30, so PsiD_Adjustment equals 30/ratio
                                ' and is at most 1; L = 60 with a value of 1.0 gives a ratio of 60
                                ' and PsiD = 0.5.
                                dotL_Ro_Ratio = Math.Max(30.0#, dotL_Ro_Ratio)
                                Dim PsiD_Adjustment As Double = Min(1.0#, 30 / dotL_Ro_Ratio)
                                Dim F_60 As Double = 1.0
                                Dim RegolaDaMisuraUno As Double = 1.0
                                ' Unit systems above 1 scale the 60 and 90 depth limits by ft_m.
                                If Project3D.GeneralInfo.UnitSystem > 1 Then RegolaDaMisuraUno = ft_m
                                Dim D1 = 60.0 * RegolaDaMisuraUno
                                Dim D2 = 90.0 * RegolaDaMisuraUno

                                ' F_60 falls linearly from 1 at D1 to 0.4 at D2; at Zdepth = 75 in
                                ' unit system 1 it is 1 − 0.6 × 15/30 = 0.7.
                                If Zdepth > D1 And Zdepth <= D2 Then
                                    F_60 = 1 - 0.6 * (Zdepth - D1) / (D2 - D1)
                                ElseIf Zdepth > D2 Then
                                    F_60 = 0.4
                                End If
                                ' The volume used for the delta and Kd lookups shrinks by PsiD³,
                                ' so PsiD = 0.5 scales it by 0.125.
                                Vpile2 = Vpile2 * PsiD_Adjustment ^ 3


                                delta = NM.Norlund_DeltaByFriction_for_PileType(Vpile2, NorlundPileType, Project3D.GeneralInfo)
                                kd = NM.getKdvalues(HP, SL1.FR, NorlundPileType, Vpile2, omega, Project3D.GeneralInfo)

                                Dim Q_STAR As Double
                                If delta <> 1.0# Then
                                    Select Case NorlundPileType
                                        Case NorlundMethod.PileType.Steel_PipeOpenEnd
                                            delta = Min(delta, H.DFRp / 100.0)
                                            ' Kd is also capped at F_60 times the Rankine passive
                                            ' coefficient, which limits it at depth.
                                            kd = Min(kd, F_60 * Rankine_Kp(SL1.FR, False))
                                        Case NorlundMethod.PileType.Concrete
                                            delta = Min(delta, H.DFRC / 100.0)
                                            kd = Min(kd, F_60 * Rankine_Kp(SL1.FR, False))
                                        Case NorlundMethod.PileType.Steel_HP_H_Caisson
                                            delta = Min(delta, H.DFRp / 100.0)
                                            kd = Min(kd, F_60 * Rankine_Kp(SL1.FR, False))
                                        Case NorlundMethod.PileType.Steel_600mm
                                            delta = Min(delta, H.DFRp / 100.0)
                                            kd = Min(kd, F_60 * Rankine_Kp(SL1.FR, False))
                                    End Select


                                    CDValue = NM.getCdValues(SL1.FR, delta, Project3D.GeneralInfo)
                                Else
                                    CDValue = 1.0#
                                End If

                                ' Only the part of Kd above the stored Ko counts, never negative,
                                ' scaled by √PsiD; Kd = 2, Ko = 0.5 and PsiD = 0.25 give 1.5 × 0.5
                                ' = 0.75.
                                Q_STAR = Max((kd) - KAlphaDisplacement, 0)
                                Q_STAR *= PsiD_Adjustment ^ 0.5


                                ' Sums the Norlund-form term built on the excess Kd and a friction
                                ' term for the stored Ko, tan(φ·δ)·cos(ω).
                                MyK = ((CDValue * Q_STAR * Sin(SL1.FR * PI / 180.0 * delta + omega * PI / 180.0)) / Cos(omega * PI / 180.0) +
                                       KAlphaDisplacement * Tan(SL1.FR * PI / 180.0 * delta) * Cos(omega * PI / 180.0))


                            End If

                    End Select
                Case 8
                    ' Calculating K
                    If MyL1 >= 0 Then
                        MyK = MyB.Ko(MyL1)
                    End If

                    If SPTindex >= 0 Then
                        Dim DS As New FHWA_DRILLED_PILE_METHODS

                        ' Soil type 4 qualifies only when the pile has an external casing.
                        If SL1.SoilType = 2 Or SL1.SoilType = 0 Or SL1.SoilType = 3 Or (SL1.SoilType = 4 And HAS_EXTERNAL_CASING) Then

                            If Not HAS_EXTERNAL_CASING Then
                                ' Uncased shafts use the Caltrans estimate, which takes N60 rather
                                ' than the uncorrected value used by the FHWA calls.
                                MyK = DS.CALTRANS_CohesionlessSideResistanceDrilledShafts_Ko(MySVE, Project3D.GeneralInfo, Zdepth, N60, SL1.SoilType)
                            Else
                                If SL1.SoilType = 2 Or SL1.SoilType = 0 Or SL1.SoilType = 3 Then
                                    ' Cased shafts in soil types 0, 2 or 3 use the same FHWA beta
                                    ' call as method 7.
                                    MyK = DS.FHWA_1999_BetaSands(N60_NoDepthCor, MyL1, Project3D.GeneralInfo, SL1.SoilType, HAS_EXTERNAL_CASING, SL1.PercentGravel)
                                End If


                                ' Stiff Fissured Clay IGM
                                If SL1.SoilType = 4 And SL1.c = 0.0# And H.Soil_EstimateOCR_FromSPT Then

                                    ' For cased shafts in soil type 4 with zero cohesion and the
                                    ' OCR-from-SPT setting on, the IGM estimate sets K.
                                    MyK = Estimate_IGM_Koi_FHWA_1999(N60_NoDepthCor, MySVE, SL1.FR * PI / 180.0, Project3D.GeneralInfo, False)
                                End If
                            End If


                        End If

                    End If
            End Select

            ' When no branch set a value, this is the stored Ko or 0.
            Return MyK

        End Function


    End Class

End Module
