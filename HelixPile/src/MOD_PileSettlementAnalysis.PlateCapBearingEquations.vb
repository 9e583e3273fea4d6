' Computes the ultimate end-bearing capacity of one helical plate for one stage and returns it as
' unit resistance times plate area. First it looks up the soil at the plate. Its cohesion,
' friction angle, OCR and modulus are then replaced in turn by crust averaging, SPT and CPT
' estimates, and installation adjustments, with later sources overriding earlier ones.
' HA.BearingCapEquation picks the Nq and Ngamma factors, while HA.BearingCapacityFormulation picks
' the capacity expression. Each intermediate value is written to the MyXL report, and the results
' go into P's per-stage arrays at index MyN according to OptSetCap.
Imports DeepEx
Imports MathNet.Numerics
Imports MathNet.Numerics.Distributions
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.LinearAlgebra.Double
Imports System.Runtime.InteropServices


Partial Module MOD_PileSettlementAnalysis

    Partial Public Class PileAnalysisCalculator

        ''' <summary>
        ''' P is written at index MyN (soil, E, G, phi, c, Nq, stress, capacities), and QT receives
        ''' the same value that is returned. OptSetCap decides which capacity arrays are filled (0
        ''' both, 1 compression, -1 tension); formulation 11 uses the compression cohesion factor
        ''' for any non-negative value.
        ''' </summary>
        Public Function CalculatePlateCapGEO_ULT_BearingEquations(ByRef P As HelicPlateResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS1 As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef SP As Helical_Pile, ByRef QT As Double, ByRef MyXL As MyXML_Result, ByRef HA As Helical_Analysis_Settings, ByRef IncludeSuInstallEffects As Boolean, OptSetCap As Integer, ByRef P3 As Project3D_Deep) As Double
            Dim tempSoil As Soil = New Soil(False)

            'NOTES:
            'nc =	9 undrained clay - from Nc table also applies to stiff,organic and fissured clays

            'Takes an input helical pile object P and calculates geotechnical CAPACITY/resistance
            Dim Uatel As Double
            ' Nq starts at 0. It stays 0 when the selected bearing equation is not one handled in
            ' the Nq selection, and when the user-supplied formulation 6 is used, so P.nQ then
            ' records 0.
            Dim qmax As Double
            Dim Nq As Double
            Dim CfactorConvert As Double
            Dim ConvL As Double
            Dim ConvLD As Double

            ' These are the default conversion factors; for unit systems 2 and above both come
            ' from GeneralInfo. ConvL divides stored cohesion to give the value used in the
            ' equations and scales SPT-derived Su back into stored units. ConvLD multiplies
            ' elevation differences in penetration ratios and divides the plate diameter in the
            ' density-based limit.
            ConvL = 1000
            ConvLD = 12
            If DS1.ProjectInfo.UnitSystem >= 2 Then
                ConvL = GeneralInfo().ConvC
                ConvLD = GeneralInfo().ConvLD  'multiplier to convert D to project units
            End If
            If DS1.ProjectInfo.UnitSystem = 1 Then
                CfactorConvert = 0.144
            Else
                CfactorConvert = DS1.ProjectInfo.ConvC
                If DS1.ProjectInfo.UnitSystem = 5 Then
                    CfactorConvert = CfactorConvert * 10000
                End If
            End If

            ' DGAMA first holds the plate's embedment in diameters for the adhesion call. It is
            ' later reused as the soil unit weight in the gamma term and in the density limit, and
            ' is multiplied by ConvG only in formulations 0, 8, 10 and 12.
            Dim ve, DGAMA As Double
            ' OCRUSED becomes True only when Su is estimated from SPT, and it then suppresses the
            ' cohesion report line. FRUSED becomes True when friction comes from SPT and
            ' suppresses the phi report line.
            Dim OCRUSED As Boolean = False
            Dim FRUSED As Boolean = False

            'Obtain a soil model for this location:
            tempSoil = SoilAt_XYZ(MyN, P.X, P.Z, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)
            ' A positive layer index at the plate means a layer exists there, and that layer's OCR
            ' then overrides the soil model's value.
            If LayerAt_XYZ(MyN, P.X, P.Z, DS1.Stages(MyN), MyB, DS1, UseCustomLineMode) > 0 Then
                tempSoil.OCR = LayerOCR_At_XYZ(MyN, P.X, P.Z, DS1.Stages(MyN), MyB, DS1, UseCustomLineMode)
            End If

            ' Temporary_c_si first serves as a sampling elevation in the crust check. It is later
            ' reassigned to the cohesion used in all bearing equations.
            Dim Temporary_c_si, avg_c_at_B, tempS As Double
            Dim cfactor, Deltad As Double
            Dim i As Integer
            Dim TempCList As List(Of Double)
            Dim LESS_c, use_c As Double
            Dim tempSoil_ave As Soil
            'Check for a surface crust and modify soil based on average of two below layer
            If DS1.SuProfileTags.Count > 0 Then
                If tempSoil.SoilType = 1 Then

                    ' This is half the plate diameter in length units, used as the sampling step
                    ' below the plate.
                    avg_c_at_B = P.D * DS1.ProjectInfo.ConvDX / 2


                    TempCList = New List(Of Double)
                    TempCList.Add(tempSoil.c)
                    For i = 1 To 2
                        ' Elsewhere depth is taken as surface elevation minus Z, so elevations
                        ' fall with depth and subtracting steps samples below the plate.
                        Temporary_c_si = P.Z - i * avg_c_at_B

                        tempSoil_ave = SoilAt_XYZ(MyN, P.X, Temporary_c_si, DS1, MyB, MySoils, tempUserCode, False, UseCustomLineMode, False, False, P3)
                        If tempSoil_ave.SoilType = 1 Then 'Keep own strength if not clay
                            TempCList.Add(tempSoil_ave.c)
                        End If
                    Next

                    ' Only the average is applied. The list always holds the plate's own c, so the
                    ' average is defined even when neither sample is clay.
                    use_c = List_FindAverage(TempCList)
                    LESS_c = List_FindMIN(TempCList)

                    tempSoil.c = Math.Min(use_c, tempSoil.c)

                End If
            End If

            ' Pore pressure at the plate and the water elevation at its X position feed the
            ' vertical effective stress ve, which every overburden term uses.
            Uatel = Water_UatXYZ(MyN, DS1, P.X, P.Z, 0, DS1.ProjectInfo)
            Dim waterelcheck As Double
            Dim WaterIndex As Integer
            waterelcheck = Water_EL(MyN, P.X, DS1, WaterIndex)

            ve = SVE(MyN, P.X, P.Z, waterelcheck, Uatel, MyB, True, DS1.ProjectInfo.UnitSystem, MySoils, DS1, True, UseCustomLineMode, SoilCodes(0), False, P3)
            MyXL.Add_SimpleEqual("Water table EL", "GWT", Math.Round(waterelcheck, 3), Project3D.GeneralInfo.UnitL)
            MyXL.Add_SimpleEqual("Water pressure u", "", Math.Round(Uatel, 3), Project3D.GeneralInfo.UnitS)

            ' If this report line fails, a message box is shown and the calculation continues.
            Try
                MyXL.Add_SimpleEqual("Effective stress at plate " & GREEK_Sigma, "ve", Math.Round(ve, 3), Project3D.GeneralInfo.UnitS)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' SPTqc is the mean of three SPT values: at the plate depth, half a diameter deeper
            ' and one diameter deeper. Depth is surface elevation minus plate elevation, clipped
            ' at 0 for plates above the surface. Example: values of 10, 14 and 18 give SPTqc = 14.
            ' It is used only by the OCR estimate below.
            Dim SPTqc = 0.0
            If DS1.SPTindex >= 0 Then
                Dim n As Integer = 0
                Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                Dim ZV As Double = Z_SURF - P.Z
                ZV = Math.Max(ZV, 0)
                Dim DELDL As Double = P.D * DS1.ProjectInfo.ConvDX / 2.0
                SPTqc = (P3.SPT_Records(DS1.SPTindex).GetSPTatDepth(ZV) + P3.SPT_Records(DS1.SPTindex).GetSPTatDepth(ZV + DELDL) + P3.SPT_Records(DS1.SPTindex).GetSPTatDepth(ZV + 2 * DELDL)) * (1 / 3)
            End If

            'input recommendations:
            If HA.Soil_EstimateOCR_FromSPT And DS1.SPTindex >= 0 Then
                ' OCR estimation applies to soil types 0, 2 and 3, needs the SPT record's DP data,
                ' and receives ve for two of its arguments.
                If tempSoil.SoilType = 0 Or tempSoil.SoilType = 2 Or tempSoil.SoilType = 3 Then
                    If P3.SPT_Records(DS1.SPTindex).DP IsNot Nothing Then
                        Dim n As Integer = 0
                        Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                        Dim ZV As Double = Z_SURF - P.Z
                        ZV = Math.Max(ZV, 0)
                        tempSoil.OCR = P3.SPT_Records(DS1.SPTindex).SetOCRatElevation(ZV, tempSoil, ve, SPTqc, ve, DS1.ProjectInfo)
                    End If
                End If
            End If

            ' Su comes from SPT only for clay in an undrained stage. UndrainedAnalysis 0 means
            ' drained, 1 means undrained, and 2 defers to the soil's IsUndrained flag; any other
            ' value leaves UA False.
            If HA.Soil_EstimateSu_FromSPT And DS1.SPTindex >= 0 Then 'special check for user
                If tempSoil.SoilType = 1 Then

                    Dim UA As Boolean
                    Select Case DS1.Stages(MyN).UndrainedAnalysis
                        Case 0
                            UA = False
                        Case 1
                            UA = True
                        Case 2
                            UA = tempSoil.IsUndrained
                    End Select
                    If UA = True Then
                        Dim n As Integer = 0
                        Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                        Dim ZV As Double = Z_SURF - P.Z
                        ZV = Math.Max(ZV, 0)
                        tempSoil.c = P3.SPT_Records(DS1.SPTindex).SetUndrainedStrengthAtElevation(ZV, tempSoil, ve, tempUserCode, MyXL, DS1.ProjectInfo)
                        ' The estimate is multiplied by ConvL to match stored c, because c is
                        ' divided by ConvL again before it enters the equations.
                        tempSoil.c = tempSoil.c * ConvL
                        OCRUSED = True
                    End If
                End If
            End If
            'SPT-based value:
            If HA.SoilFrictionFromSPT > 0 And Not tempSoil.SoilType = 1 And Not DS1.SPTindex < 0 Then 'special check for user
                Dim n As Integer = 0
                Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                Dim ZV As Double = Z_SURF - P.Z
                ZV = Math.Max(ZV, 0)
                tempSoil.FR = P3.SPT_Records(DS1.SPTindex).SetFrictionAtElevation(ZV, tempSoil, ve, tempUserCode, HA.SoilFrictionFromSPT, False, DS1.ProjectInfo, MyXL, cfactor, Deltad, tempS, HA.Shaft_Friction_Method)
                ' tempS passes through the Integer n to the cohesion helper and is read back
                ' afterwards, so any fraction in tempS is rounded to a whole number.
                n = tempS
                SPT_Record.SetEffectiveCohesionMudstonesEtc(tempSoil, n, DS1.ProjectInfo, tempUserCode, Math.Abs(tempSoil.c))
                tempS = n
                FRUSED = True
            End If

            Dim AvPHi, AveSu As Double
            ' CPT averages cover the range from the plate depth to two diameters below it. They
            ' override any SPT-based FR or c set above and apply whatever the soil type, under the
            ' same option flags as the SPT estimates. Each value is replaced only when its
            ' averaging call reports success.
            If P3.CPTlogs.Count > 0 And DS1.CPTindex >= 0 Then
                If HA.CPT_EstTipProperties Then
                    Dim n As Integer = 0
                    Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                    Dim Z1 As Double = Z_SURF - P.Z
                    Z1 = Math.Max(Z1, 0)
                    ' Example: a plate at depth 5 with a diameter of 0.3 in length units averages
                    ' from depth 5 to 5.6.
                    Dim Z2 As Double = Z1 + P.D * DS1.ProjectInfo.ConvDX * 2
                    If HA.SoilFrictionFromSPT > 0 Then
                        If P3.CPTlogs(DS1.CPTindex).FindAveragePHI(Z1, Z2, AvPHi, False, tempUserCode, ST.UndrainedAnalysis) Then
                            tempSoil.FR = AvPHi
                        End If
                    End If
                    If HA.Soil_EstimateSu_FromSPT Then
                        If P3.CPTlogs(DS1.CPTindex).FindAverageSU(Z1, Z2, AveSu, tempUserCode, ST.UndrainedAnalysis) Then
                            tempSoil.c = AveSu
                        End If
                    End If
                End If
            End If
            Dim Fau As Double = 1.0
            Dim AdhesionFlag As Boolean
            Dim DistanceBelowPile As Double
            Dim ZSURF As Double
            ' DistanceBelowPile is the straight-line distance from the pile point SP to the plate,
            ' less any height of SP above the ground surface, and floored at 1. Example: with SP 2
            ' above a surface at 0 and the plate at -8 on the same vertical, the result is 10 - 2
            ' = 8.
            DistanceBelowPile = Math.Sqrt((SP.X - P.X) ^ 2 + (SP.Y - P.Y) ^ 2 + (SP.Z - P.Z) ^ 2)
            ZSURF = Y_SurfaceGeneral(MyN, SP.X, DS1)
            Dim DistanceBelow As Double
            DistanceBelow = Math.Max((SP.Z - ZSURF), 0)
            DistanceBelowPile = DistanceBelowPile - DistanceBelow
            DistanceBelowPile = Math.Max(DistanceBelowPile, 1)
            ' This gives the embedment in plate diameters; a zero diameter falls back to 10.
            ' Example: 8 / 0.3 gives about 26.7.
            If P.D > 0 Then
                DGAMA = DistanceBelowPile / (P.D * Project3D.GeneralInfo.ConvDX)
            Else
                DGAMA = 10 'some high number.
            End If
            ' From here, Temporary_c_si is the cohesion in equation units, while tempSoil.c stays
            ' in stored units.
            Temporary_c_si = tempSoil.c / ConvL


            ' For clay only, the adhesion factor Fau from the tieback routine is capped at 1, so
            ' installation effects can only reduce strength. The factor scales c, Su and the
            ' equation cohesion together, and the initial value is reported before scaling.
            If IncludeSuInstallEffects Then
                If tempSoil.SoilType = 1 Then
                    MyXL.Add_SimpleText("Helical pile installation effects considered on bearing capacity for clay soil.")
                    MyXL.Add_SimpleText("Effects considered on Su or c with adhesion equations for general pile.")
                    Fau = Tieback.TB_AdhesionTB(HA.MyTB, Temporary_c_si, 2, DGAMA, tempSoil, DistanceBelowPile, ve, -1, AdhesionFlag)
                    Fau = Math.Min(Fau, 1)
                    MyXL.Add_SimpleEqual(GREEK_ALPHA, "Su or c", Math.Round(Fau, 3), " adjustment on Su or c")
                    MyXL.Add_SimpleEqual("Su or c", "initial", Math.Round(Temporary_c_si, DS1.ProjectInfo.RoundF + 1), DS1.ProjectInfo.UnitS & " initial Su or c")
                    Temporary_c_si = Temporary_c_si * Fau
                    tempSoil.c = tempSoil.c * Fau
                    tempSoil.Su = tempSoil.Su * Fau
                End If
            End If


            Dim phirad As Double
            Dim Nc, Ngamma, AveE As Double
            ' FR is in degrees; every trigonometric factor below uses phirad.
            phirad = tempSoil.FR * Math.PI / 180
            'NOTES:
            ' 1) undrained loading:(U=0), 2) drained loading:(U>0), 3) table 5.1.

            MyXL.Add_SimpleText("Soil type: " & tempSoil.Name)

            ' The report label depends on the soil: non-clay c is effective cohesion, clay with FR
            ' above 0 is drained cohesion, and clay with FR at or below 0 is undrained strength.
            If OCRUSED = False Then
                If Not tempSoil.SoilType = 1 Then
                    MyXL.Add_SimpleEqual("Effective cohesion c", "", Math.Round(Temporary_c_si, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS)
                Else
                    If Not tempSoil.FR <= 0 Then
                        MyXL.Add_SimpleEqual("Effective cohesion c", "", Math.Round(Temporary_c_si, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (drained clay)")
                    Else
                        MyXL.Add_SimpleEqual("Undrained shear strength S", "u", Math.Round(Temporary_c_si, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (undrained clay)")
                    End If
                End If
            End If

            If FRUSED = False Then
                MyXL.Add_SimpleEqual(GREEK_PHI, "", Math.Round(tempSoil.FR, 3), " degrees")
            End If

            ' Later branches read P.MySL(MyN) rather than tempSoil, so they see this soil only if
            ' the store succeeds; a failure is ignored.
            Try
                P.MySL(MyN) = tempSoil
            Catch ex As Exception

            End Try

            ' E is taken from the soil model at stress ve. G follows as E / (2(1 + v)); for
            ' example, E = 30000 with v = 0.3 gives G of about 11538.
            P.Esoil(MyN) = SoilModel_ReturnE(tempSoil, ve, False)

            'Consider shear modulus from Es:
            P.Gsoil(MyN) = P.Esoil(MyN) / (2 * (1 + tempSoil.v))


            'Compute bearing capacity:
            If HA.BearingCapacityFormulation = 6 Then
                'User supplied equation
                qmax = tempSoil.qBearingULT
                ' Formulation 6 takes the soil's own ultimate bearing value. It skips every factor
                ' and formula step, including the density-based limit.
                MyXL.Add_SimpleEqual("User defined bearing capacity q", "Bearing.ULT", Math.Round(qmax, DS1.ProjectInfo.RoundF), " for soil type " & tempSoil.Name)
            Else
                ' The Vesic and RIL forms take phi in degrees. Examples at phi = 30: Vesic
                ' 0.5·360^(30/54) ≈ 13.2; Meyerhoff-Hansen e^(π tan30°)·tan²60° ≈ 18.4; RIL
                ' 0.1766·e^(0.1592·30) ≈ 20.9.
                Select Case HA.BearingCapEquation
                    Case 0, 3, 8 'Vesic
                        Nq = 0.5 * (tempSoil.FR * 12) ^ (tempSoil.FR / 54)
                        MyXL.Add_TwoParameterMultiplyLastParenthesesPower("N", "q", "0.5", "", "(", "", GREEK_PHI, "", "12)", "", "(" & GREEK_PHI & "/54)", Math.Round(Nq, 3), " (Vesic 1974)")
                    Case 1, 4, 5, 6 'Meyerhoff-Hansen
                        Nq = Math.E ^ (Math.PI * Math.Tan(phirad)) * Math.Tan(Math.PI / 4 + phirad / 2) ^ 2
                        MyXL.Add_ThreeParameterMergePower("N", "q", "", "", "", "", "", "", "e", "", GREEK_PI & " tan(" & GREEK_PHI & ")", "", "(tan(0.25" & GREEK_PI & " + 0.5 " & GREEK_PHI & "))", "", "2", "", Math.Round(Nq, 3), " Meyerhoff-Hansen equation")
                    Case 10 'IS 2911 2010
                        Nq = Nq_IS_2911_2010_FULL(SP, phirad, True, MyXL)
                    Case 11 'RIL 230/2007 a modified Berezantzev method
                        Nq = 0.1766 * Math.Exp(0.1592 * DEG(phirad))
                        MyXL.Add_TwoParameterLastParenthesesPower("N", "q", "0.1766", "", "e", "", "(0.1766 " & GREEK_PHI & ")", Math.Round(Nq, 3), " RIL 230/2007")
                End Select

                'modify elasticity From soil model:
                CfactorConvert = 1.0
                ' SPT-based E replaces the soil-model E except for SoilType 5. The CPT average
                ' below, when it succeeds, overrides it again.
                If HA.Soil_EstimateE_FromSPT And DS1.SPTindex >= 0 Then
                    Dim n As Integer = 0
                    Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                    Dim ZV As Double = Z_SURF - P.Z
                    ZV = Math.Max(ZV, 0)
                    If tempSoil.SoilType <> 5 Then
                        P.Esoil(MyN) = P3.SPT_Records(DS1.SPTindex).SetElasticityAtElevation(ZV, tempSoil, ve, tempUserCode)
                    End If
                End If

                If P3.CPTlogs.Count > 0 And DS1.CPTindex >= 0 Then
                    If HA.CPT_EstTipProperties Then
                        If HA.Soil_EstimateE_FromSPT Then
                            Dim n As Integer = 0
                            Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                            Dim Z1 As Double = Z_SURF - P.Z
                            Z1 = Math.Max(Z1, 0)
                            Dim Z2 As Double = Z1 + (P.D * DS1.ProjectInfo.ConvDX) * 2
                            If P3.CPTlogs(DS1.CPTindex).FindAverageE(Z1, Z2, AveE) Then
                                P.Esoil(MyN) = AveE
                            End If
                        End If
                    End If
                End If
                ' Most formulations use Nc = 9. Formulations 3, 4, 7, 8, 9 and 12 derive their own
                ' cohesion factor, and 12 overwrites Nc itself.
                Nc = 9.0
                ' G is recomputed because the SPT or CPT estimate may have replaced E.
                P.Gsoil(MyN) = P.Esoil(MyN) / (2 * (1 + tempSoil.v))

                ' When the limit is on, the capped ve enters every overburden term and is the
                ' value stored in P.V_SVE.
                If HA.UseLimitingEffectiveStress Then
                    ve = Math.Min(ve, HA.LimitSVE)
                    MyXL.Add_SimpleEqual("Limiting vertical stress defined as: " & GREEK_Sigma, "ve.max", Math.Round(HA.LimitSVE, 3), Project3D.GeneralInfo.UnitS)
                End If

                MyXL.Add_SimpleEqual("Effective stress at plate " & GREEK_Sigma, "ve.calc", Math.Round(ve, 3), Project3D.GeneralInfo.UnitS)

                ' The default Ngamma = (Nq - 1)tan(1.4φ) uses Nq before the floor below is
                ' applied. Example: Nq = 18.4 at phi = 30 gives 17.4 · tan42° ≈ 15.7. With the
                ' option set, equations 0, 4, 5, 6, 8, 10 and 11 use their own forms, and any
                ' other equation keeps this default.
                Ngamma = (Nq - 1) * Math.Tan(1.4 * phirad)
                If HA.UseBearingEQ_Ngamma Then
                    Select Case HA.BearingCapEquation
                        Case 0, 8
                            Ngamma = 2 * (Nq + 1) * Math.Tan(phirad)
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "2 (N", "q", "", "+", "", "1)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " Vesic")
                        Case 4
                            Ngamma = 2 * (Nq - 1) * Math.Tan(phirad)
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "2 (N", "q", "", "-", "", "1)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " EC7")
                        Case 5
                            Ngamma = 1.1 * (Nq - 1) * Math.Tan(1.3 * phirad)
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "1.1 (N", "q", "", "-", "", "1)", "", "", "", "tan(1.3 " & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " Springler-Handy")
                        Case 6
                            Ngamma = 1.5 * (Nq - 1) * Math.Tan(phirad)
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "1.5 (N", "q", "", "-", "", "1)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " Brinch-Hansen")
                        Case 10
                            'IS 2911 2010
                            Ngamma = (Nq - 1) * Math.Tan(phirad)
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "1 (N", "q", "", "-", "", "1)", "", "", "", "tan(" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " Most conservative from Terzaghi Peck")
                        Case 11
                            'RIL 230/2007 a modified Berezantzev method
                            Ngamma = 0
                            MyXL.Add_SimpleEqual("N", "g", "0", "ignored in RIL calculations")
                        Case Else
                            MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "(N", "q", "", "-", "", "1)", "", "", "", "tan(1.4" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " Meyerhoff")
                    End Select
                Else
                    MyXL.Add_ThreeParameterMerge("N", GREEK_GAMMA, "(N", "q", "", "-", "", "1)", "", "", "", "tan(1.4" & GREEK_PHI & ")", "", "", "", Math.Round(Ngamma, 3), " ")
                End If


                ' DGAMA now becomes the unit weight. It is tempSoil.gd above the water table, or
                ' gt minus the water unit weight when the plate is at or below the water
                ' elevation.
                DGAMA = tempSoil.gd 'initialize
                If P.Z <= waterelcheck Then
                    'We use buoyant unit weight:
                    DGAMA = tempSoil.gt - DS1.Water.g
                    MyXL.Add_TwoParameterSubtract(GREEK_GAMMA, "soil", GREEK_GAMMA, "total", GREEK_GAMMA, "water", Math.Round(DGAMA, 3), Project3D.GeneralInfo.UnitDS)
                Else
                    'Above the water table
                    MyXL.Add_SimpleEqual(GREEK_GAMMA, "soil", Math.Round(DGAMA, 3), Project3D.GeneralInfo.UnitDS & " (moist above water table)")
                End If

                ' Flooring Nq at 1 keeps the (Nq - 1) overburden terms from going negative.
                ' Equation 11 is floored only at 0.
                If HA.BearingCapEquation <> 11 Then
                    Nq = Math.Max(Nq, 1) '1 is limit
                Else
                    Nq = Math.Max(Nq, 0)
                End If
                'Compute running bearing capacity:
                Dim itemp As Integer = HA.BearingCapacityFormulation
                ' The formulation picks the capacity expression. CfactorConvert is 1.0 at this
                ' point, so the overburden term is simply Nq or (Nq - 1) times ve, unless a branch
                ' adds its own factors.
                Select Case itemp
                    Case 0 'general bearing equation
                        ' Example: c = 50, Nq = 18.4, ve = 100, γ·ConvG = 18, P.D·ConvDX = 0.3 and
                        ' Nγ = 15.7 give 450 + 1740 + 42.4 ≈ 2232.
                        qmax = Nc * Temporary_c_si + CfactorConvert * (Nq - 1) * ve
                        DGAMA = DGAMA * DS1.ProjectInfo.ConvG
                        Dim BearingTemp_C As Double
                        BearingTemp_C = 0.5 * DGAMA * P.D * Ngamma * DS1.ProjectInfo.ConvDX
                        qmax = qmax + BearingTemp_C
                        Dim EqText(4), EqSub(4), EqPre(4), EqPost(4) As String
                        EqText(0) = "9 c + (N"
                        EqSub(0) = "q"
                        EqText(1) = "-1)" & GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        EqText(2) = "+0.5 " & GREEK_GAMMA
                        EqSub(2) = "soil"
                        EqText(3) = "D"
                        EqSub(3) = "PL"
                        EqText(4) = "N"
                        EqSub(4) = GREEK_GAMMA
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General bearing capacity eq)")

                    Case 1 'original helicap
                        ' Unlike formulation 0, this uses Nq rather than Nq - 1 and has no gamma
                        ' term.
                        qmax = Nc * Temporary_c_si + CfactorConvert * Nq * ve
                        Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                        EqText(0) = "9 c + N"
                        EqSub(0) = "q"
                        EqText(1) = GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General Helicap)")
                    Case 2 'Perko
                        ' With zero friction the overburden term is removed entirely, leaving 9c.
                        ' Formulations 3, 4, 7, 9 and 10 apply the same rule.
                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        qmax = Nc * Temporary_c_si + CfactorConvert * Nq * ve
                        Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                        EqText(0) = "Nc c + N"
                        EqSub(0) = "q"
                        EqText(1) = GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General Helicap, Perko)")
                    Case 10 'IS 2911 2010
                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        qmax = Nc * Temporary_c_si + CfactorConvert * Nq * ve
                        DGAMA = DGAMA * DS1.ProjectInfo.ConvG
                        ' The gamma term is added only for positive friction; at phi = 0, Nq is 0
                        ' and the result is 9c.
                        If phirad > 0 Then
                            Dim BearingTemp_C As Double
                            BearingTemp_C = 0.5 * DGAMA * P.D * Ngamma * DS1.ProjectInfo.ConvDX
                            qmax = qmax + BearingTemp_C
                            Dim EqText(4), EqSub(4), EqPre(4), EqPost(4) As String
                            EqText(0) = "Nc c + (N"
                            EqSub(0) = "q"
                            EqText(1) = ")" & GREEK_Sigma
                            EqSub(1) = "ve.calc"
                            EqText(2) = "+0.5 " & GREEK_GAMMA
                            EqSub(2) = "soil"
                            EqText(3) = "D"
                            EqSub(3) = "PL"
                            EqText(4) = "N"
                            EqSub(4) = GREEK_GAMMA
                            MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (IS 2911-2010 code)")

                        Else
                            'phi is zero
                            MyXL.Add_TwoParameterMultiply("q", "ult", "9", "", "c", "", Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (IS 2911-2010 code undrained soils)")
                        End If
                    Case 11
                        Nc = 9.0
                        ' Depth is measured from the surface at index 0 and clipped at 0.
                        Dim Z_SURF As Double = Y_SurfaceGeneral(0, P.X, DS1)
                        Dim ZV As Double = Z_SURF - P.Z
                        ZV = Math.Max(ZV, 0)
                        Dim B As Double = P.D * DS1.ProjectInfo.ConvDX
                        Dim tempNc As Double

                        tempNc = Nc 'initialize
                        MyXL.Add_SimpleEqual("D", "", Math.Round(ZV, 3), DS1.ProjectInfo.UnitL & " depth for bearing calculation.")
                        MyXL.Add_SimpleEqual("N", "c", "9", " for compression")

                        ' The shallow tension factor grows linearly with relative depth: ZV / B =
                        ' 3 gives Nct = 6. From 4.5 diameters down it stays at 9, and since 2 ·
                        ' 4.5 = 9 the switch has no jump.
                        If ZV / B < 4.5 Then
                            tempNc = 2 * ZV / B
                            MyXL.Add_OneParameterMergeTwoParameterFraction("N", "ct", "2", "", "", "Depth", "", "B", "", Math.Round(tempNc, 3), " for shallow tension")
                        Else
                            MyXL.Add_SimpleEqual("N", "ct", "9", " for tension with deep conditions")
                        End If


                        ' A non-negative OptSetCap uses the compression factor 9, and a negative
                        ' one uses the tension factor. Neither expression applies CfactorConvert.
                        If OptSetCap >= 0 Then
                            'For compression...
                            qmax = Nc * Temporary_c_si + Nq * ve
                            Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                            EqText(0) = "Nc c + N"
                            EqSub(0) = "q"
                            EqText(1) = GREEK_Sigma
                            EqSub(1) = "ve.calc"
                            MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General Helicap)")
                        Else
                            'For tension...
                            qmax = tempNc * Temporary_c_si + Nq * ve
                            Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                            EqText(0) = "Nc.Tension c + N"
                            EqSub(0) = "q"
                            EqText(1) = GREEK_Sigma
                            EqSub(1) = "ve.calc"
                            MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General Helicap)")

                        End If
                    ' The CFA cohesion factor comes from the CFA helper, using E, c and the
                    ' penetration ratio. Example: pile point at 0, plate at -6, ConvLD = 12 and D
                    ' = 12 give a ratio of 6.
                    Case 3 'FHWA for CFA tip bearing resistance (GEC8)
                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        Dim NcCFA As Double = 9   '9 is maximum and upper limit
                        Dim oCalc As FHWA_CFA_Methods = New FHWA_CFA_Methods
                        Dim Penetration_ratio As Double = Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0)
                        NcCFA = oCalc.FHWA_Nc(P.Esoil(MyN), Temporary_c_si, Penetration_ratio, Project3D.GeneralInfo)
                        qmax = NcCFA * Temporary_c_si + CfactorConvert * Nq * ve
                        Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                        EqText(0) = Math.Round(NcCFA, 3) & " c + N"
                        EqSub(0) = "q"
                        EqText(1) = GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (FHWA GEC8 - CFA Piles)")


                    Case 4  'FHWA GEC10 for drilled shafts in soils and rocks
                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        Dim NC_D As Double = 9   '9 is maximum and upper limit
                        Dim FHWADrilledObj As New FHWA_DRILLED_PILE_METHODS
                        Dim PenetrationD_ratio As Double = Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0)
                        ' For SoilType 5 with rock method 1, capacity is Ncr times the rock
                        ' compressive strength, ignoring c, Nq and ve. Otherwise the FHWA Nc
                        ' expression is used.
                        If P.MySL(MyN).SoilType = 5 And HA.DrilledPile_QRockMethod = 1 Then

                            qmax = HA.DrilledPile_NcrRock * P.MySL(MyN).RockQu
                            MyXL.Add_TwoParameterMultiply("q", "ult", "N", "cr*", "Q", "u.rock", Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & " FHWA-GEC10 For rock based On comp. strength", Math.Round(HA.DrilledPile_NcrRock, 3), Math.Round(P.MySL(MyN).RockQu, 3) & GeneralInfo().UnitQ)
                        Else

                            NC_D = FHWADrilledObj.FHWA_Nc(P.Esoil(MyN), Temporary_c_si, PenetrationD_ratio, Project3D.GeneralInfo)
                            qmax = NC_D * Temporary_c_si + CfactorConvert * Nq * ve
                            Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                            EqText(0) = Math.Round(NC_D, 3) & " c + N"
                            EqSub(0) = "q"
                            EqText(1) = GREEK_Sigma
                            EqSub(1) = "ve.calc"
                            MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (FHWA GEC10)")

                        End If

                    Case 7  'FHWA 1999-O'Neil & Reese capacity methods for drilled shafts
                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        Dim NC_D As Double = 9   '9 is maximum and upper limit
                        Dim FHWADrilledObj As New FHWA_DRILLED_PILE_METHODS
                        If P.MySL(MyN).SoilType = 5 And HA.DrilledPile_QRockMethod = 1 Then

                            qmax = HA.DrilledPile_NcrRock * P.MySL(MyN).RockQu
                            MyXL.Add_TwoParameterMultiply("q", "ult", "N", "cr*", "Q", "u.rock", Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & " FHWA-GEC10 For rock based On comp. strength", Math.Round(HA.DrilledPile_NcrRock, 3), Math.Round(P.MySL(MyN).RockQu, 3) & GeneralInfo().UnitQ)
                        Else

                            ' gotTip_from_FE1999 = True means the Nc fallback is still needed, and
                            ' a positive SPT sand tip or clay tip sets it False. The sand route
                            ' needs FR above 0 and the clay route needs FR equal to 0, so at most
                            ' one of them applies.
                            Dim gotTip_from_FE1999 As Boolean = True 'initialize to true
                            'for sands and gravels-
                            If DS1.SPTindex >= 0 AndAlso P.MySL(MyN).FR > 0 Then
                                ' SPT is averaged between the plate and two diameters below it.
                                ' N60 scales this by the record's efficiency over 60; for example,
                                ' N = 20 with efficiency 75 gives N60 = 25.
                                P.MyNSPT(MyN) = P3.SPT_Records(DS1.SPTindex).GetAverageSPTfrom_EL1_To_EL2(MyB, P.Z, P.Z - P.D * 2 * GeneralInfo().ConvDX)
                                Select Case P.MySL(MyN).SoilType
                                    Case 0, 2, 3, 4
                                        If P.MyNSPT(MyN) > 0 Then
                                            Dim N60 As Double = P.MyNSPT(MyN) * P3.SPT_Records(DS1.SPTindex).nEfficiency / 60.0
                                            Dim qtip_sand As Double = FHWADrilledObj.FHWA_1999_TipResistanceSPT(N60, ve, P.MySL(MyN), Project3D.GeneralInfo)
                                            If qtip_sand > 0 Then
                                                qmax = qtip_sand
                                                gotTip_from_FE1999 = False
                                            End If
                                        End If
                                End Select
                            End If
                            'for clays- 1.5Su
                            If P.MySL(MyN).SoilType = 1 Or P.MySL(MyN).SoilType = 2 Then
                                If P.MySL(MyN).FR = 0 Then
                                    'this is a cohesive soil.
                                    Dim qtipclay As Double = FHWADrilledObj.FHWA_1999_qtipClays(Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0), P.MySL(MyN).c, Project3D.GeneralInfo)
                                    If qtipclay > 0 Then
                                        qmax = qtipclay
                                        gotTip_from_FE1999 = False
                                    End If

                                End If
                            End If
                            If gotTip_from_FE1999 Then

                                NC_D = FHWADrilledObj.FHWA_Nc(P.Esoil(MyN), Temporary_c_si, Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0), Project3D.GeneralInfo)

                                qmax = NC_D * Temporary_c_si + CfactorConvert * Nq * ve
                                Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                                EqText(0) = Math.Round(NC_D, 3) & " c + N"
                                EqSub(0) = "q"
                                EqText(1) = GREEK_Sigma
                                EqSub(1) = "ve.calc"
                                MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (FHWA 1999-O Neil-Reese)")
                            End If
                        End If


                    ' Here qmax is 9c + (Nq - 1)ve. The Norlund block below runs for soil types 0,
                    ' 2 and 3 with phi of at least 20, reports only the alpha coefficient and Nq*,
                    ' and leaves qmax unchanged.
                    Case 5
                        'requires corrections for penetration factor outside of this function.
                        qmax = 9 * Temporary_c_si + CfactorConvert * (Nq - 1) * ve

                        If P.MySL(MyN).SoilType = 0 Or P.MySL(MyN).SoilType = 3 Or P.MySL(MyN).SoilType = 2 Then
                            Dim A As Double = 1
                            MyXL.Add_SimpleText("Norlund method used For tip resistance Of driven piles (sand Or gravel)")
                            Dim phi_lim_tip As Double = 20
                            If P.MySL(MyN).FR < phi_lim_tip Then
                                MyXL.Add_SimpleText("Norlund method cannot be used because friction angle Is smaller than 20 deg.")
                            Else
                                Dim Dratio As Double = Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0)
                                MyXL.Add_TwoParameterFraction("Depth To size ratio", "", "L", "", "B", "", Math.Round(Dratio, 3), " ")
                                Dim myNorlund As New NorlundMethod
                                Dim Nstar As Double = myNorlund.getNc(tempSoil.FR)
                                A = myNorlund.getAcoefficient(tempSoil.FR, SP)
                                MyXL.Add_SimpleEqual(GREEK_ALPHA, "T", Math.Round(A, 3), " from AASHTO LRFD 12: Fig. 10.7.3.8.6f-7")
                                MyXL.Add_SimpleEqual("N", "q*", Math.Round(Nstar, 3), " from AASHTO LRFD 12: Fig. 10.7.3.8.6f-8 (after Hannigan 2006, Bowles 1977)")


                            End If
                        End If
                    ' This is the Hansen form with depth and shape factors, treating the plate as
                    ' square (L = B). Example at phi = 0, c = 50, depth 5B, Nq = 1: Nc = 5.14, zQD
                    ' = 1, zCD = 1 + 2·atan(5)/5.14 ≈ 1.534 and zCS ≈ 1.195. The overburden and
                    ' gamma terms are then 0, so qmax ≈ 471.
                    Case 8 ' Hansen
                        'Add Hansen-Yan-Vesic depth factors:
                        Dim n As Integer = 0
                        Dim Z_SURF As Double = Y_SurfaceGeneral(n, P.X, DS1)
                        Dim ZV As Double = Z_SURF - P.Z
                        ZV = Math.Max(ZV, 0)
                        Dim B As Double = P.D * DS1.ProjectInfo.ConvDX
                        MyXL.Add_SimpleEqual("D", "", Math.Round(ZV, 3), DS1.ProjectInfo.UnitL & " depth for bearing calculation.")
                        Dim Nc_temp As Double = 5.14 'default
                        If phirad > 0 Then
                            Nc_temp = Math.Tan(Math.PI / 4 + phirad / 2) ^ 2 * Math.Exp(Math.PI * Math.Tan(phirad))
                            MyXL.Add_SimpleEqual("N", "c", "tan(45 + 0.5 " & GREEK_PHI & ")^2 e^(" & GREEK_PI & " tan(" & GREEK_PHI & ")= " & Math.Round(Nc_temp, 3), " ")
                        Else
                            MyXL.Add_SimpleEqual("N", "c", "5.14", " for zero friction angle")
                        End If

                        Dim zQD As Double = 1 + 2 * Math.Tan(phirad) * (1 - Math.Sin(phirad)) ^ 2 * Math.Atan(ZV / B)
                        MyXL.Add_ThreeParameterMerge("z", "qd", "1", "", "", "+", "", "2 tan(" & GREEK_PHI & ") [1-sin(" & GREEK_PHI & ")]", "", "2", "", "atan(D/B)", "", "", "", Math.Round(zQD, 3), " depth factor")
                        ' At phi = 0, zCD uses 1 + 2·atan(D/B)/Nc instead, which avoids dividing
                        ' by tan(0).
                        Dim zCD As Double = If(phirad <> 0, zQD - (1 - zQD) / (Nc_temp * Math.Tan(phirad)), 1 + 2 * Math.Atan(ZV / B) / Nc_temp)
                        MyXL.Add_OneParameterMergeTwoParameterFraction("z", "cd", "z", "qd", "-", "1 - z", "qd", "tan(" & GREEK_PHI & ") N", "c", Math.Round(zCD, 3), " cohesion depth factor")
                        MyXL.Add_SimpleEqual("z", "gd", "1", " depth factor for soil density")
                        Dim zCS As Double = 1 + Nq / Nc_temp
                        ' tempB is the overburden shape factor 1 + tan φ, which the report shows
                        ' as zqs.
                        Dim tempB As Double = 1 + Math.Tan(phirad)
                        MyXL.Add_OneParameterMergeTwoParameterFraction("z", "cs", "1", "", "+", "B N", "q", "L N", "c", Math.Round(zCS, 3), " shape factor for cohesion L=B")
                        MyXL.Add_OneParameterMergeTwoParameterFraction("z", "qs", "1", "", "+", "B tan(" & GREEK_PHI & ")", "", "L", "", Math.Round(tempB, 3), " shape factor for overburden L=B")
                        qmax = zCD * zCS * Nc_temp * Temporary_c_si + zQD * tempB * (Nq - 1) * ve
                        DGAMA = DGAMA * DS1.ProjectInfo.ConvG
                        Dim BearingTemp_C As Double
                        BearingTemp_C = 0.5 * DGAMA * P.D * Ngamma * DS1.ProjectInfo.ConvDX
                        qmax = qmax + BearingTemp_C

                        Dim EqText(4), EqSub(4), EqPre(4), EqPost(4) As String
                        EqText(0) = "zCD zCS Nc c + zQD zQS(N"
                        EqSub(0) = "q"
                        EqText(1) = "-1)" & GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        EqText(2) = "+0.5 " & GREEK_GAMMA
                        EqSub(2) = "soil"
                        EqText(3) = "D"
                        EqSub(3) = "PL"
                        EqText(4) = "N"
                        EqSub(4) = GREEK_GAMMA
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (General eq.)")

                    Case 9 ' FHWA GEC10 for shafts, CALTRANS method for clays

                        If phirad = 0 Then
                            MyXL.Add_SimpleEqual("Set N", "q", 0, " since friction angle " & GREEK_PHI & "= 0 deg")
                            Nq = 0
                        End If
                        Dim NC_D As Double = 9   '9 is maximum and upper limit
                        Dim FHWADrilledObj As New FHWA_DRILLED_PILE_METHODS
                        ' Clay with zero friction follows the CALTRANS clay routine, using how far
                        ' the plate is embedded in the layer at its elevation.
                        If P.MySL(MyN).SoilType = 1 And phirad = 0 Then
                            MyXL.Add_SimpleText("Follow CALTRANS 8th 2019 for tip resistance in clays.")
                            Dim drillO As New FHWA_DRILLED_PILE_METHODS
                            ' The layer index is floored at 1. Embedment is the lower of that
                            ' layer's EL and the surface, minus the plate elevation, clipped at 0.
                            ' Example: layer EL -3, surface 0 and plate -8 give 5.
                            Dim LAYERPILETIP As Integer = LayerIndexAtEL(MyB, P.Z)
                            LAYERPILETIP = Math.Max(LAYERPILETIP, 1)
                            Dim Z_SURF As Double = Y_SurfaceGeneral(0, P.X, DS1)
                            Dim Zembedded_in_base_layer As Double = Math.Min(MyB.EL(LAYERPILETIP), Z_SURF) - P.Z
                            Zembedded_in_base_layer = Math.Max(Zembedded_in_base_layer, 0)
                            MyXL.Add_SimpleEqual("Z", "base", Math.Round(Zembedded_in_base_layer, 3), Project3D.GeneralInfo.UnitL & " embedment into base clay layer")
                            qmax = drillO.CALTRANS8_Qu_Clays(Temporary_c_si, Zembedded_in_base_layer, P.D, Project3D.GeneralInfo, MyXL)
                        Else
                            If P.MySL(MyN).SoilType = 5 And HA.DrilledPile_QRockMethod = 1 Then

                                qmax = HA.DrilledPile_NcrRock * P.MySL(MyN).RockQu
                                MyXL.Add_TwoParameterMultiply("q", "ult", "N", "cr*", "Q", "u.rock", Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF & " FHWA-GEC10 for rock based on comp. strength", Math.Round(HA.DrilledPile_NcrRock, 3), Math.Round(P.MySL(MyN).RockQu, 3) & GeneralInfo().UnitQ)
                            Else

                                NC_D = FHWADrilledObj.FHWA_Nc(P.Esoil(MyN), Temporary_c_si, Math.Max(((SP.Z - P.Z) * GeneralInfo().ConvLD / P.D), 0), Project3D.GeneralInfo)
                                qmax = NC_D * Temporary_c_si + CfactorConvert * Nq * ve
                                Dim EqText(1), EqSub(1), EqPre(1), EqPost(1) As String
                                EqText(0) = Math.Round(NC_D, 3) & " c + N"
                                EqSub(0) = "q"
                                EqText(1) = GREEK_Sigma
                                EqSub(1) = "ve.calc"
                                MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (FHWA GEC10)")

                            End If
                        End If


                    Case 12 'Perko
                        ' Bearing capacity factors for depth and shape per section 4.5.2 and 4.5.3 of the Perko manual

                        Dim Sc As Double = 1.0, Sq As Double = 1.0, Sg As Double = 1.0, dc As Double = 1.0, dq As Double = 1.0, dg As Double = 1.0

                        ' NC and Nc are the same variable in Visual Basic, so this branch
                        ' overwrites the shared factor. For FR above 0, Nc = (Nq - 1)cot φ. Shape
                        ' factors use B over DistanceBelowPile, and the depth factors use k =
                        ' atan(L/B). Example at phi = 30 with Nq = 18.4, B = 0.3 and L = 6: Nc ≈
                        ' 30.1, Sc ≈ 1.031, Sq ≈ 1.029, Sg = 0.98, k ≈ 1.521, dc ≈ 1.608, dq ≈
                        ' 1.439.
                        NC = 9.0
                        If tempSoil.FR > 0 Then
                            NC = (Nq - 1.0) * cot(phirad)
                        End If

                        MyXL.Add_SimpleText("Shape and depth factors included per Perko Helical Pile Design Manual (less conservative approach)")

                        Sc = 1.0 + Nq / NC * (P.D * DS1.ProjectInfo.ConvDX / DistanceBelowPile)

                        MyXL.Add_OneParameterMergeTwoParameterFraction("S", "c", "1", "", "+", "B N", "q", "L N", "c", Math.Round(Sc, 3), " Hansen-Vesic")


                        Sq = 1.0 + P.D * DS1.ProjectInfo.ConvDX / DistanceBelowPile * Math.Tan(phirad)

                        MyXL.Add_OneParameterMergeTwoParameterFraction("S", "q", "1", "", "+", "tan(FR) B", "pl", "L ", "", Math.Round(Sq, 3), " Hansen-Vesic")

                        Sg = 1.0 - 0.4 * (P.D * DS1.ProjectInfo.ConvDX / DistanceBelowPile)

                        ' keep Sq positive
                        Sq = Math.Max(Sq, 0)

                        MyXL.Add_OneParameterMergeTwoParameterFraction("S", "g", "1", "", "-", "0.4 B", "pl", "L ", "", Math.Round(Sg, 3), " Hansen-Vesic")


                        Dim kP As Double = Math.Atan(DistanceBelowPile / (P.D * DS1.ProjectInfo.ConvDX))
                        MyXL.Add_SimpleEqual("k", "", "atan(L/Bpl) = " & Math.Round(kP, 3), "rad")

                        dc = 1.0 + 0.4 * kP

                        MyXL.Add_SimpleEqual("d", "c", "1 + 0.4 k = " & Math.Round(dc, 3), "")

                        dq = 1.0 + 2.0 * kP * Math.Tan(phirad) * (1.0 - Math.Sin(phirad)) ^ 2
                        MyXL.Add_ThreeParameterMerge("d", "q", "1", "", "", "+", "", "2 tan(" & GREEK_PHI & ") [1-sin(" & GREEK_PHI & ")]", "", "2", "", "atan(D/B)", "", "", "", Math.Round(dq, 3), " depth factor")

                        dg = 1.0
                        MyXL.Add_SimpleEqual("d", "g", "1", "")

                        ' bearing capacity terms with respective shape and depth factors (Eq 4.14 Perko Manual):

                        'a) cohesion term C Nc  S d 
                        Dim Ncp As Double
                        Ncp = NC * Sc * dc

                        'b)  overburden term qNqSd
                        Dim Nqp As Double
                        Nqp = Nq * Sq * dq

                        'c) gamma term gD Ngamma times S and d
                        Dim Ngp As Double
                        Ngp = Ngamma * Sg * dg

                        MyXL.Add_ThreeParameterMultiply("N", "c.p", "N", "c", "S", "c", "D", "c", Math.Round(Ncp, 3), " section near Eq. 4.14")
                        MyXL.Add_ThreeParameterMultiply("N", "q.p", "N", "q", "S", "q", "D", "q", Math.Round(Nqp, 3), " section near Eq. 4.14")
                        MyXL.Add_ThreeParameterMultiply("N", "g.p", "N", "g", "S", "g", "D", "g", Math.Round(Ngp, 3), " section near Eq. 4.14")

                        ' The overburden term uses (Nqp - 1), and the gamma term uses the earlier
                        ' Ngamma scaled only by Sg and dg (dg is 1).
                        qmax = Ncp * Temporary_c_si + (Nqp - 1) * ve
                        DGAMA = DGAMA * DS1.ProjectInfo.ConvG
                        Dim BearingTemp_C As Double
                        BearingTemp_C = 0.5 * DGAMA * P.D * Ngp * DS1.ProjectInfo.ConvDX
                        qmax = qmax + BearingTemp_C
                        Dim EqText(4), EqSub(4), EqPre(4), EqPost(4) As String
                        EqText(0) = "Nc.p c + (N"
                        EqSub(0) = "q.p"
                        EqText(1) = "-1)" & GREEK_Sigma
                        EqSub(1) = "ve.calc"
                        EqText(2) = "+0.5 " & GREEK_GAMMA
                        EqSub(2) = "soil"
                        EqText(3) = "D"
                        EqSub(3) = "PL"
                        EqText(4) = "N"
                        EqSub(4) = GREEK_GAMMA & ".p"
                        MyXL.Add_MergeGeneric("q", "ult", EqPre, EqText, EqSub, EqPost, Math.Round(qmax, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitS & " (Perko manual Eq. 4.14)")

                End Select

                ' For non-clay soil the capacity is capped at γ times the user factor times (Nq -
                ' 1) times D / ConvLD, where DGAMA holds the unit weight. Example: γ = 18, factor
                ' 10, Nq = 18.4, D = 12 and ConvLD = 12 give a cap of 3132.
                If HA.OptionLimitBearingDgamma Then
                    If tempSoil.SoilType <> 1 Then
                        'limit bearing capacity based on depth and density of soil
                        Dim qmaxDbased As Double
                        qmaxDbased = DGAMA * HA.LimitFactorBearingDgamma * (Nq - 1) * P.D / ConvLD
                        MyXL.Add_SimpleText("User has selected To limit bearing capacity according To:")
                        MyXL.Add_ThreeParameterMerge("q", "max", GREEK_GAMMA, "soil", "", "", "", _
                                                     HA.LimitFactorBearingDgamma & "(N", "q", "", "", "-1) D", "PL", "", "", Math.Round(qmaxDbased, 3), Project3D.GeneralInfo.UnitS)
                        qmax = Math.Min(qmax, qmaxDbased)

                        MyXL.Add_SimpleEqual("q", "ult", Math.Round(qmax, 3), Project3D.GeneralInfo.UnitS)
                    End If
                End If
            End If

            'Compute the limit load total capacity:
            Dim qultstore As Double
            ' Capacity is unit resistance times plate area P.Ah; for example, 500 per unit area on
            ' an area of 0.07 gives 35.
            qultstore = qmax
            qmax = qmax * P.Ah
            MyXL.Add_TwoParameterMultiply("Q", "ult", "q", "ult", "A", "pl", Math.Round(qmax, 3), Project3D.GeneralInfo.UnitF, Math.Round(qultstore, 3) & GeneralInfo().UnitS, Math.Round(P.Ah, 3) & GeneralInfo().UnitL & "2")

            ' Stored values: phi in degrees rounded to 3 places; c as the equation cohesion after
            ' any installation reduction; Nq as last set, which is 0 after the zero-friction rule
            ' or for formulation 6.
            P.PHI(MyN) = Math.Round((phirad * 180) / Math.PI, 3)
            P.c(MyN) = Temporary_c_si
            P.nQ(MyN) = Nq

            P.V_SVE(MyN) = ve

            ' This step depends on BearingCapEquation 8, not on the formulation. For SoilType 5, a
            ' non-negative Salman result replaces qmax whatever formulation produced it, and a
            ' negative result leaves qmax unchanged.
            If HA.BearingCapEquation = 8 Then
                'Tip resistance in rock from Salman 2024:
                If P.MySL(MyN).SoilType = 5 Then
                    Dim qResist As Double = MOD_TexasDotPiles.TXDOTpileCap.Fb_RockSalman2024FromQu(P.MySL(MyN), P.MySL(MyN).RQD, P.MySL(MyN).REC, Project3D.GeneralInfo, MyXL, HA.SalmanDontLimitTCPto2INCH)
                    If qResist >= 0 Then
                        MyXL.Add_SimpleText("Tip resistance set from Salman 2024 based on RQD, REC, MC from soil type dialog properties.")
                        qmax = qResist * P.Ah
                        MyXL.Add_TwoParameterMultiply("Q", "ult", "q", "ult.Salman24", "A", "pl", Math.Round(qmax, 3), Project3D.GeneralInfo.UnitF, Math.Round(qResist, 3) & GeneralInfo().UnitS, Math.Round(P.Ah, 3) & GeneralInfo().UnitL & "2")
                    Else
                        MyXL.Add_SimpleText("Tip resistance-Salman 2024 did not produce a result because data is missing or rock type is not applicable.")
                    End If
                Else
                    MyXL.Add_SimpleText("Tip resistance-Salman 2024 not applicable for soil types.")
                End If


            End If

            'Modify the values to be based on end of design:
            If OptSetCap = 0 Or OptSetCap = 1 Then 'compression capacity
                P.CAPGEOULT(MyN) = qmax
            End If

            If OptSetCap = 0 Or OptSetCap = -1 Then 'tension capacity
                P.CAPGEOULT_TENS(MyN) = qmax
            End If

            ' QT is passed ByRef, so the caller receives the capacity through it as well as
            ' through the return value.
            QT = qmax
            Return QT
        End Function

    End Class

End Module
