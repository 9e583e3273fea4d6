Imports HelixPile.MOD_SteelConnectionData

Partial Module MOD_SteelConnectionCalculator

#Region "Stiffener Equations LRFD Specifications 1999"
    Partial Public Class SteelConnectionCalculator
        ''' <summary>
        ''' Equation K1-9 and K1-10 and K1-11, K1-12
        ''' </summary>
        ''' <param name="C"></param>
        ''' <returns></returns>

        Public Function LRFDEquationK1_9(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad) As StiffenerEquationResult
            Dim Ra As Double, Rn As Double
            Dim PHI As Double = 0.9
            ' Only the magnitude of the beam axial load matters for panel shear.
            Dim Use As Double = Math.Abs(C.PaBeam)
            Dim fcrOuter As Double
            Dim Fy As Double = C.Beam.Fy
            Dim D As Double = C.Beam.D  ' Beam depth
            Dim tw As Double = C.Beam.tw ' Beam WEb Thickness
            Dim bf As Double = C.Beam.bf ' Beam Flange Width
            Dim TF As Double = C.Beam.tf ' Beam Flange Thickness
            Dim d1 As Double
            Dim result As New StiffenerEquationResult(10)
            Dim V As Double
            Dim DecribedEQ As String
            fcrOuter = 2 * C.Beam.bf * C.Beam.tf + (C.Beam.D - 2 * C.Beam.tf) * C.Beam.tw
            ' Keeps Ra above zero so that Use / Ra below cannot divide by zero. For example, bf 8,
            ' tf 0.5, D 12 and tw 0.3 give 8 + 11 * 0.3 = 11.3.
            If fcrOuter <= 0 Then fcrOuter = 0.00001
            Ra = C.Beam.Fy * fcrOuter ' F2-1
            Try
                ' These three blocks test mutually exclusive flag combinations, so at most one
                ' sets d1. Any other combination leaves d1 at zero.
                If Not C.UseDoubleWebAngles And Not C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            ' CInt(True) is -1 and CInt(False) is 0 in VB, so an unused angle
                            ' gives Cos(0) = 1 and the strut depth is not projected. A used angle
                            ' only flips sign, which Cos ignores. For example, D = 12 at 30
                            ' degrees gives 12 / 0.866 = 13.86.
                            d1 = C.Strut.D / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                        Case 2
                            d1 = 2 / 3 * C.Strut.bf / Math.Cos(C.StrutAngleBB * Math.PI / 180 * CInt(C.UseStrutAngleBB))
                            ' On the weak-axis layout, when the projected clear web depth of the
                            ' strut exceeds the beam flange width, the strut web thickness is used
                            ' instead of 2/3 of its flange width.
                            If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA)) > bf Then
                                d1 = C.Strut.tw / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                            End If
                    End Select
                End If
                If C.UseDoubleWebAngles And Not C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            ' The 0.1 floor keeps d1 positive, because d1 is a divisor in K1-11
                            ' and K1-12.
                            d1 = Math.Max(C.WebAnglesLtoBeam - RES.Nbear, 0.1)
                        Case 2
                            d1 = C.WebAnglesWtoBeam * 2
                    End Select
                End If
                If Not C.UseDoubleWebAngles And C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            d1 = C.Strut.D / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                        Case 2
                            d1 = 2 / 3 * C.Strut.bf / Math.Cos(C.StrutAngleBB * Math.PI / 180 * CInt(C.UseStrutAngleBB))
                            If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA)) > bf Then
                                d1 = C.Strut.tw / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                            End If
                    End Select
                    ' The base plate thickness is added to the bearing depth found for the strut.
                    d1 = d1 + C.BasePlate.T
                End If

                If Not C.ConsiderPanelDeformation Or d1 = 0 Then
                    ' The two branches meet at Use = 0.4 * Ra, where 1.4 - 0.4 = 1.0. For example,
                    ' Use/Ra = 0.6 cuts Rn to 0.8 of the K1-9 value.
                    If Use <= 0.4 * Ra Then
                        Rn = 0.6 * Fy * D * tw
                        DecribedEQ = "K1-9"
                    Else
                        Rn = 0.6 * Fy * D * tw * (1.4 - Use / Ra)
                        DecribedEQ = "K1-10"
                    End If
                Else
                    ' K1-12 joins K1-11 at Use = 0.75 * Ra, since 1.9 - 1.2 * 0.75 = 1.0. Above
                    ' that ratio the factor drops below one.
                    If Use <= 0.75 * Ra Then
                        Rn = 0.6 * Fy * D * tw * (1 + (3 * bf * TF ^ 2) / (d1 * D * tw)) ' K1-11
                        DecribedEQ = "K1-11"
                    Else
                        Rn = 0.6 * Fy * D * tw * (1 + (3 * bf * TF ^ 2) / (d1 * D * tw))
                        Rn = Rn * (1.9 - 1.2 * Use / Ra)    ' K1-12
                        DecribedEQ = "K1-12"
                    End If
                End If
                result.EquationName = "Panel Web Shear " & DecribedEQ
            Catch err As Exception
                Rn = 0
                DecribedEQ = "Panel Web Shear Does Not Apply"
            End Try
            ' Set again after the Try so the name is also filled in when the exception path ran.
            result.EquationName = "Panel Web Shear " & DecribedEQ
            ' Factored Resistance
            result.ResistanceProvided = Rn * PHI
            V = WebShear(C, C.Vy, MyPcomp, MyPtension, MyL)
            Dim myrad As Double
            Try
                ' The excess shear is carried along a line inclined at atan(EffectiveDb / D). If
                ' EffectiveDb throws, 45 degrees is used instead. For example, EffectiveDb = D
                ' gives 45 degrees, and an excess of 10 becomes 10 / 0.707 = 14.1.
                myrad = Math.Atan(EffectiveDb(C, RES) / C.Beam.D)
            Catch ex As Exception
                myrad = Math.PI / 4
            End Try
            ' Never negative. The same value is reported for tension and compression, because
            ' panel shear has no direction here.
            result.StiffenerForceReqT = Math.Max(0, (V - Rn * PHI) / Math.Cos(myrad))
            result.StiffenerForceReqC = result.StiffenerForceReqT
            Return result
        End Function
        ''' <summary>
        ''' Numbers 5 and 6 map to K-5a and K-5b, so every number above 6 shifts down by one; for
        ''' example, 10 gives "LRFD K-9".
        ''' </summary>
        Public Function LRFD2000_SetEquationNames(i As Integer) As String
            Dim EQno As String
            Select Case i
                Case 1, 2, 3, 4
                    EQno = "LRFD K-" & i
                Case 5
                    EQno = "LRFD K-5a"
                Case 6
                    EQno = "LRFD K-5b"
                Case Else
                    EQno = "LRFD K-" & i - 1
            End Select
            Return EQno
        End Function

        Sub DesignLRFD_13(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            LRFDEndPlateDesign(C, RES, MyL, False)
            If C.UseDoubleWebAngles Then Call DesignDoubleWebAngles(C)
            If Not C.UseDoubleWebAngles Then Call WeldCheck(C, RES, MyL)
            RES.STIFFEQ.Add(LRFDEquationK1_1(C, RES.Pbf, RES.PbfTension, RES)) ' Compression and Tensile Yielding of Flange or Column Web
            ' Local Web Yielding Eq K1-2 and k1-3
            RES.STIFFEQ.AddRange(LRFDEquationK1_2_3(C, RES.Pbf, RES.PbfTension, RES))
            ' Local Web Crippling Eq K1-4 and K-5
            RES.STIFFEQ.AddRange(LRFDEquationK1_4_5(C, RES.Pbf, RES.PbfTension, RES))

            ' Web Compression Buckling K1-6 and K1-7
            RES.STIFFEQ.AddRange(LRFDEquationK1_6_7(C, RES.Pbf, RES.PbfTension, RES))
            '  Eq K 1-8 For Tension (Rarely Used)
            RES.STIFFEQ.Add(LRFDEquationK1_8(C, RES.Pbf, RES.PbfTension))
            '  Eq K 1-9 and K1-10 Panel Web Shear
            RES.STIFFEQ.Add(LRFDEquationK1_9(C, RES.Pbf, RES.PbfTension, RES, MyL))

            ' Called only after all equation results are in RES.STIFFEQ.
            LRFDSTiffenerDesign(C, RES.Pbf, RES.PbfTension, RES)
        End Sub
        ''' <summary>
        ''' Design the connection according to AISC 360-16
        ''' </summary>
        ''' <param name="C"></param>
        ''' <param name="RES"></param>
        ''' <param name="MyL"></param>
        ''' <param name="IsASD"></param>
        Sub DesignAISC_360_16(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad, ByRef IsASD As Boolean)

            Dim phiy As Double = 0.9
            Dim phic As Double = 1.0#
            Dim phit As Double = 0.75
            Dim phiw As Double = 0.85
            Dim phid As Double = 0.9
            Dim phipp As Double = 0.9
            Dim LRFD_ASD As Double = 1.0#
            ' Under ASD each phi becomes the reciprocal of its safety factor, for example 1/1.67 =
            ' 0.599. LRFD_ASD is passed to J10-9 as its load factor.
            If IsASD = True Then
                phiy = 1 / 1.67
                phic = 2 / 3
                phit = 1 / 2
                phiw = 1 / 1.76
                phid = 1 / 1.67
                phipp = 1 / 1.67
                LRFD_ASD = 1.6
            End If


            LRFDEndPlateDesign(C, RES, MyL, IsASD)
            If C.UseDoubleWebAngles Then Call DesignDoubleWebAngles(C)
            If Not C.UseDoubleWebAngles Then Call WeldCheck(C, RES, MyL)
            ' Results are added in equation-number order. The equation number stored in each
            ' result also drives its name.
            RES.STIFFEQ.Add(LRFD13_EquationJ10_1(C, RES.Pbf, RES.PbfTension, RES, phiy)) ' Compression and Tensile Yielding of Flange or Column Web
            ' Local Web Yielding Eq K1-2 and k1-3
            RES.STIFFEQ.AddRange(LRFD13_EquationJ10_2_3(C, RES.Pbf, RES.PbfTension, RES, phic))
            ' Local Web Crippling Eq K1-4 and K-5
            RES.STIFFEQ.AddRange(LRFD13_EquationJ10_4_5(C, RES.Pbf, RES.PbfTension, RES, phit))

            ' Web Compression Buckling K1-6 and K1-7
            RES.STIFFEQ.AddRange(LRFD13_EquationJ10_6_7(C, RES.Pbf, RES.PbfTension, phiw))
            '  Eq K 1-8 For Tension (Rarely Used)
            RES.STIFFEQ.Add(LRFD13_EquationJ10_8(C, RES.Pbf, RES.PbfTension, phid))
            '  Eq K 1-9 and K1-10 Panel Web Shear
            RES.STIFFEQ.Add(LRFD13_EquationJ10_9(C, RES.Pbf, RES.PbfTension, RES, MyL, phipp, LRFD_ASD))

            ' Runs after every equation result has been added to RES.STIFFEQ.
            AISC_360_16_STiffenerDesign(C, RES.Pbf, RES.PbfTension, RES, IsASD)
        End Sub
        Function LRFD13_SetEquationNames(i As Integer)
            '            Fy is the Specified minimum yield stress of the beam flange or column web, N/mm2 (ksi) (see Footnote 10)
            'Fyw is the Specified minimum yield stress of the stiffener, N/mm2 (ksi)
            'kc is the Distance from the outer face of the flange to the web toe of the fillet, mm (in.)
            'Pcol is Column Axial Load
            'Pbf is the Required compression strength of the flange of the connected moment-resisting beam, N (Newton) (kips)
            'ccbw Distance from the centerline of the beam to the centerline of the connected 
            'member as a percentage of the beam depth
            'Lb is the Laterally unbraced length of the beam, mm (in.)
            '
            Dim EQno As Object      ' Below beam
            ' The same shift as the 1999 names applies; for example, 7 gives "LRFD J10-6". Zero or
            ' negative numbers return an empty string.
            Select Case i
                Case 1, 2, 3, 4
                    EQno = "LRFD J10-" & i
                Case 5
                    EQno = "LRFD J10-5a"
                Case 6
                    EQno = "LRFD J10-5b"
                Case Is > 6
                    EQno = "LRFD J10-" & i - 1
                Case Else
                    EQno = ""
            End Select
            Return EQno
        End Function

        Function LRFD13_EquationJ10_1(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef PHI As Double) As StiffenerEquationResult
            ' Applied Load P = Max of P given the direction of the load P is P = MAx of P1 and Pcomp

            'Fy, twc, kc are min of Beam Fy, min of beam tw, col tw, Col k
            Dim Pmax As Double = Math.Min(MyPcomp, MyPtension) 'must be negative
            Dim Pn As Double
            Dim ccbw As Double
            Dim result As New StiffenerEquationResult(1)


            result.EquationName = LRFD13_SetEquationNames(result.Equation)
            ' Descriptions:
            '            Fy is the Specified minimum yield stress of the beam flange or column web, N/mm2 (ksi) (see Footnote 10)
            'Fyw is the Specified minimum yield stress of the stiffener, N/mm2 (ksi)
            'kc is the Distance from the outer face of the flange to the web toe of the fillet, mm (in.)
            'Pcol is Column Axial Load
            'Pbf is the Required compression strength of the flange of the connected moment-resisting beam, N (Newton) (kips)
            'ccbw Distance from the centerline of the beam to the centerline of the connected 
            'member as a percentage of the beam depth
            'Lb is the Laterally unbraced length of the beam, mm (in.)

            Select Case C.StrutLocationOption
                Case 1
                    ccbw = 0.5
                Case 2
                    ccbw = 1.0#
                Case 3
                    'If P2 is applied more than d/2 from the column flange, use ccbw = 1/2
                    If C.BasePlateExists = False Then
                        Select Case C.StrutAlignment
                            Case 1 'StrongAxis GirtFlanges
                                ' The projected strut depth is subtracted from the strut position.
                                ' A strut closer than 10 tf takes half the flange bending
                                ' capacity; for example, tf = 0.5 gives a limit of 5.
                                Dim Dist As Double = C.XstrutLocation - C.Strut.D / Math.Cos(CInt(C.UseStrutAngleAA) * C.StrutAngleAA * Math.PI / 180)
                                If Dist < C.Beam.tf * 10 Then ' Beams to column connection
                                    ccbw = 0.5
                                Else
                                    ccbw = 1.0#
                                End If
                            Case 2
                                Dim Dist As Double = C.XstrutLocation - C.Strut.bf / Math.Cos(CInt(C.UseStrutAngleBB) * C.StrutAngleBB * Math.PI / 180)
                                If Dist < C.Beam.tf * 10 Then ' Struts to column connection
                                    ccbw = 0.5
                                Else
                                    ccbw = 1.0#
                                End If
                        End Select
                    End If
            End Select
            If Pmax >= 0.0# Then 'Skip this check
                result.StiffenersRequired = -1
                Return result 'Not required
            End If

            ' For example, ccbw 1, PHI 0.9, tf 0.5 and Fy 50 give 0.9 * 6.25 * 0.25 * 50 = 70.3.
            Pn = ccbw * PHI * 6.25 * C.Beam.tf ^ 2 * C.Beam.Fy
            result.ResistanceProvided = Pn
            If Pn < Math.Abs(Pmax) Then
                result.StiffenersRequired = 1
                result.StiffenerForceReqT = Math.Abs(Pmax) - Pn
            End If
            Return result
        End Function

        Function LRFD13_EquationJ10_2_3(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef PHI As Double) As List(Of StiffenerEquationResult)
            ' The beam axial load Pbf Generates a Local load Nbeam on the Column Web
            ' N is the dist for the load from the outside of the flange to the start of the beam web k + Lbearing
            ' Pbf is the Required compression strength of the flange of the connected moment-resisting beam, N (Newton) (kips)
            Dim Pf As Double = Math.Max(Math.Abs(MyPcomp), Math.Abs(MyPtension))
            Dim Df As Double
            Dim V As Double
            Dim result As New StiffenerEquationResult(2)
            result.EquationName = LRFD13_SetEquationNames(2)
            Dim result1 As New StiffenerEquationResult(3)
            result1.EquationName = LRFD13_SetEquationNames(3)
            ' J10-2
            If C.StrutLocationOption = 2 Then GoTo EndLabel
            If C.StrutLocationOption = 1 Then GoTo NonEnd

            If C.StrutAlignment = 1 Then
                Df = C.Strut.D / 2 'StrongAxis GirtFlanges
            End If
            If C.StrutAlignment = 2 Then
                Df = C.Strut.bf / 2 'StrongAxis GirtFlanges
            End If
            If C.StrutLocationOption = 3 Then
                If C.XstrutLocation <= C.Beam.D + Df Then GoTo NonEnd
            End If
EndLabel:
            ' The end case spreads the load over 5k + N, while the interior case below uses 2.5k +
            ' N. For example, k 1, N 4, Fy 50, tw 0.3 and PHI 1 give 9 * 50 * 0.3 = 135.
            V = (5 * C.Beam.k + RES.Nbear) * C.Beam.Fy * C.Beam.tw * PHI
            result.ResistanceProvided = V
            If V < Pf Then
                result.StiffenersRequired = 1
                ' Only the direction whose own magnitude exceeds V gets a force. Compression is
                ' positive and tension negative.
                If MyPtension < 0 And Math.Abs(MyPtension) > V Then result.StiffenerForceReqT = Math.Abs(MyPtension) - V
                If MyPcomp > 0 And MyPcomp > V Then result.StiffenerForceReqC = MyPcomp - V
            End If
            ' A value of -1 marks an equation that was not checked. Exactly one of the pair is
            ' evaluated.
            result1.StiffenersRequired = -1 'No Check
            GoTo EndSub
NonEnd:
            V = (2.5 * C.Beam.k + RES.Nbear) * C.Beam.Fy * C.Beam.tw * PHI
            result1.ResistanceProvided = V
            If V < Pf Then
                result1.StiffenersRequired = 1
                If MyPtension < 0 And Math.Abs(MyPtension) > V Then result1.StiffenerForceReqT = Math.Abs(MyPtension) - V
                If MyPcomp > 0 And MyPcomp > V Then result1.StiffenerForceReqC = MyPcomp - V
            End If
            result.StiffenersRequired = -1 'No Check

EndSub:
            Return New List(Of StiffenerEquationResult) From {result, result1}
        End Function
        Function LRFD13_EquationJ10_4_5(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef PHI As Double) As List(Of StiffenerEquationResult)
            ' Pbf is the Required compression strength of the flange of the connected moment-resisting beam, N (Newton) (kips)
            ' N is Length of Bearing for the Load T defined by J10-2 and J10-3 but not more than 2*k for the end condition

            ' for J10-3 and J10-4 and above the inner toe of the fillet of the column web to the nearest edge of the stiffener or doubler plate as applicable, mm (in.)
            Dim Pf As Double = Math.Max(MyPcomp, MyPtension)
            Dim Df As Double
            Dim V As Double
            Dim result As New StiffenerEquationResult(4)
            Dim result1 As New StiffenerEquationResult(5)
            Dim result2 As New StiffenerEquationResult(6)
            result.EquationName = LRFD13_SetEquationNames(4)
            result1.EquationName = LRFD13_SetEquationNames(5)
            result2.EquationName = LRFD13_SetEquationNames(6)

            Dim t As Double = 1.0#
            If Pf < 0.0 Then
                result.StiffenersRequired = -1
                result1.StiffenersRequired = -1
                result2.StiffenersRequired = -1
            Else
                If C.StrutLocationOption = 2 Then GoTo EndLabel
                If C.StrutLocationOption = 1 Then GoTo NonEnd

                If C.StrutAlignment = 1 Then
                    Df = C.Strut.D / 2#
                End If
                If C.StrutAlignment = 2 Then
                    Df = C.Strut.bf / 2#
                End If

                If C.StrutLocationOption = 3 Then
                    ' The threshold here uses half the beam depth, D/2 + Df, whereas J10-2/3 uses
                    ' D + Df.
                    If C.XstrutLocation <= C.Beam.D / 2 + Df Then GoTo NonEnd
                End If

EndLabel:


                ' J10-4
                V = PHI * 0.8 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.E * C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5 * t
                result.ResistanceProvided = V
                result.StiffenersRequired = 0
                If RES.Pbf > V Then
                    result.StiffenersRequired = 1
                    result.StiffenerForceReqC = Pf - V
                End If
                result1.StiffenersRequired = -1
                result2.StiffenersRequired = -1
                GoTo EndSub
NonEnd:
                ' J10-5a and J10-5b meet at N/D = 0.2. Both then give 1 + 0.6 * (tw/tf)^1.5; for
                ' example, D 12 with N 2.4 sits on the boundary.
                If RES.Nbear / C.Beam.D <= 0.2 Then
                    'Equation 8.2.4 - 11 of AISC 360-16 J10-5a
                    V = PHI * 0.4 * C.Beam.tw ^ 2 * (1 + 3 * (RES.Nbear / C.Beam.D) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.E * C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5 * t
                    result1.ResistanceProvided = V
                    result.StiffenersRequired = -1
                    result1.StiffenersRequired = 0
                    result2.StiffenersRequired = -1
                    result2.ResistanceProvided = 0
                    If RES.Pbf > V Then
                        result1.StiffenersRequired = 1
                        result1.StiffenerForceReqC = Pf - V
                    End If
                End If
                If RES.Nbear / C.Beam.D > 0.2 Then
                    'Equation 8.2.4 - 12 of AISC 360-16 J10-5b
                    V = PHI * 0.4 * C.Beam.tw ^ 2 * (1 + (4 * (RES.Nbear / C.Beam.D) - 0.2) * (C.Beam.tw / C.Beam.tf) ^ 1.5) * (C.Beam.E * C.Beam.Fy * C.Beam.tf / C.Beam.tw) ^ 0.5 * t

                    result2.ResistanceProvided = V
                    result.StiffenersRequired = -1
                    result1.StiffenersRequired = -1
                    result2.StiffenersRequired = 0
                    result1.ResistanceProvided = 0
                    If RES.Pbf > V Then
                        result2.StiffenersRequired = 1
                        result2.StiffenerForceReqC = Pf - V
                    End If
                End If
                ' Whichever interior equation applied, the end equation J10-4 is reported as not
                ' checked.
                result.StiffenersRequired = -1
            End If
EndSub:
            Return New List(Of StiffenerEquationResult) From {result, result1, result2}
        End Function
        Function LRFD13_EquationJ10_6_7(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef PHI As Double) As List(Of StiffenerEquationResult)
            ' Halved below when the beam moment reaches the section yield moment Sxx * Fy.
            Dim ctr As Double = 960000 'N (5260kips)
            Dim Mmax As Double = C.Beam.Sxx * C.Beam.Fy
            ' Only the LRFD path passes 0.85 here; ASD passes 1/1.76. So this test also chooses
            ' whether Mbeam is compared directly with Sxx*Fy or first scaled by 1.5. Either way,
            ' reaching the limit halves ctr.
            If PHI = 0.85 Then
                If C.Mbeam >= Mmax Then
                    ctr = ctr * 0.5
                End If
            Else
                If 1.5 * C.Mbeam >= Mmax Then
                    ctr = ctr * 0.5
                End If
            End If


            Dim V As Double
            Dim dw As Double
            Dim Pf As Double
            Dim result As New StiffenerEquationResult(7)
            Dim result1 As New StiffenerEquationResult(8)
            result.EquationName = LRFD13_SetEquationNames(7)
            result1.EquationName = LRFD13_SetEquationNames(8)

            result.EquationName = LRFD13_SetEquationNames(7)
            result1.EquationName = LRFD13_SetEquationNames(8)


            Pf = Math.Max(MyPcomp, MyPtension)
            If Pf < 0.0# Then
                result.StiffenersRequired = -1
                result1.StiffenersRequired = -1
            Else
                ' This ratio decides which sidesway equation applies. For example, T 10, tw 0.5,
                ' Lunbraced 10 and bf 8 give 20 / 15 = 1.33.
                dw = C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)
                ' A restrained flange is checked only up to 2.3, and an unrestrained flange only
                ' below 1.7. Beyond those limits both results are reported as not checked.
                If C.FlangeRestrained = True And dw <= 2.3 Then GoTo Restrained
                If C.FlangeRestrained = False And dw < 1.7 Then GoTo UnRestrained
                result.StiffenersRequired = -1 'Not Checked
                result1.StiffenersRequired = -1 'Not Checked
                GoTo endSub

Restrained:
                'J10-6
                V = PHI * ctr * (C.Beam.tw ^ 3 * C.Beam.tf / (C.Beam.T ^ 2)) * (1 + 0.4 * (C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3)
                result.ResistanceProvided = V
                If V < Pf Then
                    result.StiffenersRequired = 1
                    result.StiffenerForceReqC = Pf - V
                End If
                result1.StiffenersRequired = -1
                GoTo endSub

UnRestrained:
                'J10-7
                V = PHI * ctr * (C.Beam.tw ^ 3 * C.Beam.tf / (C.Beam.T ^ 2)) * (0.4 * (C.Beam.T / C.Beam.tw / (C.Lunbraced * 12 / C.Beam.bf)) ^ 3)
                result1.ResistanceProvided = V
                If V < Pf Then
                    result1.StiffenersRequired = 1
                    result1.StiffenerForceReqC = Pf - V
                End If
                result.StiffenersRequired = -1
            End If

endSub:
            Return New List(Of StiffenerEquationResult) From {result, result1}
        End Function
        Function LRFD13_EquationJ10_8(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef PHI As Double) As StiffenerEquationResult
            ' The pane zone between the beam flanges strength is checked wind J10-8 and J10-9, J10-10 and J10-11
            ' The required shear strength of the web panel zone shall be determined by structural analysis based on factored loads using the load combinations in the applicable building code. Alternatively, the required shear strength of the web panel zone at a beam-to-column connection may be estimated as the sum of the moments at the column faces divided by the depth of the beam. Moments at the column faces may be calculated by proportioning the sum of the moments at the column centerline, based on the relative joint rotational stiffness of the girder (or girders) and the column above and below the connection.
            Dim Pmax As Double = Math.Max(MyPcomp, MyPtension)
            Dim V As Double 'Shear
            Dim result As New StiffenerEquationResult(9)
            result.EquationName = LRFD13_SetEquationNames(9)

            Dim t As Double = 1.0#
            ' The web compression buckling check needs some compression. If both loads are zero or
            ' tension, it is skipped.
            If Pmax <= 0.0# Then
                result.StiffenersRequired = -1
            Else

                V = PHI * 24 * C.Beam.tw ^ 3 * (C.Beam.E * C.Beam.Fy) ^ 0.5 / C.Beam.T * t
                result.ResistanceProvided = V
                result.StiffenersRequired = 0
                If Pmax > V Then
                    result.StiffenersRequired = 1
                    result.StiffenerForceReqC = Pmax - V
                End If
            End If
            Return result
        End Function
        Function LRFD13_EquationJ10_9(ByRef C As SteelConnection, MyPcomp As Double, MyPtension As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad, ByRef PHI As Double, ByRef alpha_load As Double) As StiffenerEquationResult
            ' alpha_load is 1.6 on the ASD path and 1.0 otherwise, so the beam axial load is
            ' scaled before it is compared with ctwF.
            Dim Pr As Double = Math.Abs(C.PaBeam) * alpha_load
            Dim Aw As Double
            Dim ctwF As Double
            Dim Rn As Double
            Dim Vn As Double
            Dim DesString As String
            Dim Ag As Double = C.Beam.Fy
            Dim D As Double = C.Beam.D
            Dim tw As Double = C.Beam.tw
            Dim bf As Double = C.Beam.bf
            Dim TF As Double = C.Beam.tf
            Dim dc As Double
            Dim result As New StiffenerEquationResult(10)
            result.EquationName = LRFD13_SetEquationNames(10)
            Aw = 2 * C.Beam.bf * C.Beam.tf + (C.Beam.D - 2 * C.Beam.tf) * C.Beam.tw
            If Aw <= 0 Then Aw = 0.00001
            ctwF = C.Beam.Fy * Aw ' F2-1
            Try
                If Not C.UseDoubleWebAngles And Not C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            dc = C.Strut.D / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                        Case 2
                            dc = 2 / 3 * C.Strut.bf / Math.Cos(C.StrutAngleBB * Math.PI / 180 * CInt(C.UseStrutAngleBB))
                            If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA)) > bf Then
                                dc = C.Strut.tw / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                            End If
                    End Select
                End If
                If C.UseDoubleWebAngles And Not C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            dc = Math.Max(C.WebAnglesLtoBeam - RES.Nbear, 0.1)
                        Case 2
                            dc = C.WebAnglesWtoBeam * 2
                    End Select
                End If
                If Not C.UseDoubleWebAngles And C.BasePlateExists And Not C.UseMomentAngles Then
                    Select Case C.StrutAlignment
                        Case 1 'StrongAxis GirtFlanges
                            dc = C.Strut.D / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                        Case 2
                            dc = 2 / 3 * C.Strut.bf / Math.Cos(C.StrutAngleBB * Math.PI / 180 * CInt(C.UseStrutAngleBB))
                            If (C.Strut.D - C.Strut.tf * 2) / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA)) > bf Then
                                dc = C.Strut.tw / Math.Cos(C.StrutAngleAA * Math.PI / 180 * CInt(C.UseStrutAngleAA))
                            End If
                    End Select
                    dc = dc + C.BasePlate.T
                End If

                If Not C.ConsiderPanelDeformation Or dc = 0 Then
                    If Pr <= 0.4 * ctwF Then
                        Rn = 0.6 * Ag * D * tw ' J10-9
                        DesString = "J10-9"
                    Else
                        Rn = 0.6 * Ag * D * tw * (1.4 - Pr / ctwF) ' J10-10
                        DesString = "J10-10"
                    End If
                Else
                    If Pr <= 0.75 * ctwF Then
                        Rn = 0.6 * Ag * D * tw * (1 + (3 * bf * TF ^ 2) / (dc * D * tw)) ' J10-11
                        DesString = "J10-11"
                    Else
                        Rn = 0.6 * Ag * D * tw * (1 + (3 * bf * TF ^ 2) / (dc * D * tw))
                        Rn = Rn * (1.9 - 1.2 * Pr / ctwF)    ' J10-12
                        DesString = "LRFD J10-12"
                    End If
                End If
                result.EquationName = DesString & " Panel Web Shear "
            Catch ex As Exception
                Rn = 0
                DesString = "Panel Web Shear Does Not Apply"
            End Try
            ' Overwrites the name set inside the Try, so the exception path is labelled the same
            ' way.
            result.EquationName = "Panel Web Shear " & DesString
            ' Factored Resistance
            result.ResistanceProvided = Rn * PHI
            Vn = WebShear(C, C.Vy, MyPcomp, MyPtension, MyL)
            Dim myrad As Double
            Try
                myrad = Math.Atan(EffectiveDb(C, RES) / C.Beam.D)
            Catch ex As Exception
                myrad = Math.PI / 4
            End Try
            result.StiffenerForceReqT = Math.Max(0, (Vn - Rn * PHI) / Math.Cos(myrad))
            result.StiffenerForceReqC = result.StiffenerForceReqT
            Return result
        End Function
        ''' <summary>
        ''' Both alignments use the same rule. A non-negative Mx subtracts MyV from each load, and a
        ''' negative Mx adds it. For example, Pcomp 50, Ptension -20 and MyV 10 give 40 when Mx is
        ''' zero or more and 60 when it is negative. Any other alignment returns zero.
        ''' </summary>
        Function WebShear(ByRef C As SteelConnection, MyV As Double, MyPcomp As Double, MyPtension As Double, ByRef MyL As BeamLoad) As Double
            Dim V As Double
            Select Case C.StrutAlignment
                Case 1 'End Over Flanges
                    If MyL.Mx >= 0.0# Then
                        V = Math.Max(Math.Abs(MyPcomp - MyV), Math.Abs(MyPtension - MyV))
                    Else
                        V = Math.Max(Math.Abs(MyPcomp + MyV), Math.Abs(MyPtension + MyV))
                    End If
                Case 2
                    If MyL.Mx >= 0.0# Then
                        V = Math.Max(Math.Abs(MyPcomp - MyV), Math.Abs(MyPtension - MyV))
                    Else
                        V = Math.Max(Math.Abs(MyPcomp + MyV), Math.Abs(MyPtension + MyV))
                    End If
            End Select
            Return V
        End Function

    End Class
#End Region

End Module
