' Builds, for one stage column MyN, the per-node values wi and wj for nodes 0 to MyW.Nd, and
' provides a routine that clears the excavation-level spring. Each value combines spring
' reactions, surcharge and earthquake terms with static, wave and flow water pressures on the two
' faces of a wall. Each Place_TotalPres routine picks its multipliers from MyW by comparing the
' node elevation with ELpass and by which side Dr_Side marks as driving. It then adds the water
' terms either face by face or as a signed net difference. The three variants differ in how they
' handle water: plain, total stress with clay springs masking static water, or with static water
' zeroed on the driving face down to a given node. SetExcavationSpringsToZero fans out from a
' design section over walls and stages and edits the spring IsActive and R values that the
' placement routines read, so it must run before them for its effect to show.
Partial Module MOD_DeepCalculator

    'Debug: Assign water pressures acc to options...
    Public Sub Place_TotalPres_Base(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double,
                                    ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double,
                                    ByVal UseNetWaterPressureMethodB As Boolean,
                                    ByRef WaveFDR As Double, ByRef WaveFRES As Double, ByRef WflowDR As Double, ByRef WflowRES As Double)

        ' Fills wi and wj for stage MyN. Both arrays need at least Nd+1 elements, and each entry
        ' is first assigned and then added to, so earlier contents never carry over. MyW is
        ' changed only by the NaN repair of left spring reactions below.
        Dim I As Integer
        Dim WkR, WkaR, WkC, WkaC, FwI, FwJ As Double
        Dim WpR, WpC, WkWave, WkWaveH, WkFlow, WkFlowH As Double
        ' FpR and FpC are declared Object and only ever receive MyW multiplier members, so
        ' products with them are resolved at run time.
        Dim FpR, FpC As Object
        Dim NetWP, NetWWave, NetWFlow As Double

        ' The pairs are oriented so that WpR, WkWave and WkFlow always act on the left face: with
        ' Dr_Side 0 or below the driving factors go left, otherwise right. Only method A (flag
        ' False) uses these six locals; method B reads the raw parameters again.
        If Dr_Side <= 0 Then
            WpR = WaterFDR : WpC = WaterFRES
            WkWave = WaveFDR : WkWaveH = WaveFRES
            WkFlow = WflowDR : WkFlowH = WflowRES
        Else
            WpR = WaterFRES : WpC = WaterFDR
            WkWave = WaveFRES : WkWaveH = WaveFDR
            WkFlow = WflowRES : WkFlowH = WflowDR
        End If

        For I = 0 To MyW.Nd

            ' Above ELpass all eight multipliers take MyW.S. Below it, the spring and surcharge
            ' multipliers switch to MyW.Sact or MyW.Spass and the water ones to MyW.Swater. A node
            ' exactly at ELpass is split: wi keeps the above-level factors while wj takes the
            ' below-level ones. The test is exact Double equality, so only an elevation equal to
            ' ELpass reaches the middle branch.
            If Dr_Side <= 0 Then
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Sact : WkC = MyW.S : WkaC = MyW.Spass : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Sact : WkaR = MyW.Sact : WkC = MyW.Spass : WkaC = MyW.Spass : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            Else
                ' Mirror of the left-driving case: below ELpass the left springs take MyW.Spass
                ' and the right springs MyW.Sact, while FpR and FpC are MyW.Sact in both cases.
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Spass : WkC = MyW.S : WkaC = MyW.Sact : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Spass : WkaR = MyW.Spass : WkC = MyW.Sact : WkaC = MyW.Sact : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            End If

            ' wi uses the I-end springs and wj the J-end springs: the left reaction minus the
            ' right reaction, each scaled, plus surcharge and earthquake scaled by FpR or FpC. For
            ' example, WkR 1, SpLI.R 10, WkC 1, SpRI.R 4, FpR 1, QpresI 2 and EQI 0 give wi = 10 +
            ' 2 - 4 + 0 = 8.
            wi(I) = WkR * MyW.SpLI(I).R(MyN) + FpR * MyW.QpresI(I, MyN) - MyW.SpRI(I).R(MyN) * WkC + FpR * MyW.EQI(I, MyN)
            wj(I) = WkaR * MyW.SpLJ(I).R(MyN) + FpC * MyW.QpresJ(I, MyN) - MyW.SpRJ(I).R(MyN) * WkaC + FpC * MyW.EQJ(I, MyN)

            ' A NaN at an interior node is patched by replacing a NaN left reaction with the mean
            ' of its neighbours; neighbours 6 and 10 give 8. The patched value is written back
            ' into MyW, so later readers see it. Nodes 0 and Nd are not patched, and neither are
            ' right reactions or other terms, so a NaN coming from them remains after
            ' recomputation.
            If Double.IsNaN(wi(I)) Then
                If I > 0 And I < MyW.Nd Then
                    If Double.IsNaN(MyW.SpLI(I).R(MyN)) Then MyW.SpLI(I).R(MyN) = 0.5 * (MyW.SpLI(I - 1).R(MyN) + MyW.SpLI(I + 1).R(MyN))
                    If Double.IsNaN(MyW.SpLJ(I).R(MyN)) Then MyW.SpLJ(I).R(MyN) = 0.5 * (MyW.SpLJ(I - 1).R(MyN) + MyW.SpLJ(I + 1).R(MyN))
                    wi(I) = WkR * MyW.SpLI(I).R(MyN) + FpR * MyW.QpresI(I, MyN) - MyW.SpRI(I).R(MyN) * WkC + FpR * MyW.EQI(I, MyN)
                    wj(I) = WkaR * MyW.SpLJ(I).R(MyN) + FpC * MyW.QpresJ(I, MyN) - MyW.SpRJ(I).R(MyN) * WkaC + FpC * MyW.EQJ(I, MyN)
                End If
            End If

            '---------WATER PRESSURE------------

            If UseNetWaterPressureMethodB = False Then
                'here the polarity of pressure is crucial for the active and passive pressure calculation:
                wi(I) += FwI * (WpR * MyW.WpresL(I, MyN) - WpC * MyW.WpresR(I, MyN))
                wj(I) += FwJ * (WpR * MyW.WpresL(I, MyN) - WpC * MyW.WpresR(I, MyN))

                'Wave Pressure
                wi(I) += FwI * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))
                wj(I) += FwJ * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))

                'FLOW Pressure
                wi(I) += FwI * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
                wj(I) += FwJ * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
            Else
                'We have net water pressures here.
                NetWP = MyW.WpresL(I, MyN) - MyW.WpresR(I, MyN)
                NetWWave = MyW.uWaveL(I, MyN) - MyW.uWaveR(I, MyN)
                NetWFlow = MyW.uFlowL(I, MyN) - MyW.uFlowR(I, MyN)
                If Dr_Side <= 0 Then
                    If NetWP > 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP < 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWFlow > 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow < 0 Then
                        NetWFlow *= WflowRES

                    End If
                    ' Wave is scaled after flow here and before flow in the other branch; each
                    ' component is scaled on its own, so the order does not change the result.
                    If NetWWave > 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave < 0 Then
                        NetWWave *= WaveFRES

                    End If
                Else
                    ' For a right-driving wall the sign test flips, and a negative net (right face
                    ' higher) counts as driving: WpresL 20, WpresR 50 and WaterFDR 1.2 give -30,
                    ' scaled to -36.
                    If NetWP < 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP > 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWWave < 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave > 0 Then
                        NetWWave *= WaveFRES

                    End If
                    If NetWFlow < 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow > 0 Then
                        NetWFlow *= WflowRES

                    End If
                End If
                ' Net terms are multiplied by FpR and FpC rather than FwI and FwJ, so in method B
                ' water follows the surcharge multipliers, and both ends receive the same net
                ' values.
                wi(I) += FpR * NetWP
                wj(I) += FpC * NetWP
                'Midas model:
                wi(I) += FpR * NetWWave
                wj(I) += FpC * NetWWave
                'Midas model:
                wi(I) += FpR * NetWFlow
                wj(I) += FpC * NetWFlow
            End If
            '-----------------------------------
        Next
    End Sub

    'Debug: Assign water pressures acc to options...
    Public Sub Place_TotalPres_TotalStress(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double,
                                           ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double,
                                           ByVal UseNetWaterPressureMethodB As Boolean,
                                           ByRef WaveFDR As Double, ByRef WaveFRES As Double, ByRef WflowDR As Double, ByRef WflowRES As Double)

        ' Same placement as Place_TotalPres_Base, but with no NaN repair. Static water on a face
        ' is also removed from wi or wj wherever the spring at that end and face is active with
        ' SoilType 1. Wave and flow pressures are never masked.
        Dim I As Integer
        Dim WkR, WkaR, WkC, WkaC, FwI, FwJ As Double
        Dim WpR, WpC, WkWave, WkWaveH, WkFlow, WkFlowH As Double
        Dim FpR, FpC As Object
        Dim NetWP, NetWWave, NetWFlow As Double

        Dim fGammaA_Left, fGammaA_Right, fGammaP_Left, fGammaP_Right As Double


        If Dr_Side <= 0 Then
            WpR = WaterFDR : WpC = WaterFRES
            WkWave = WaveFDR : WkWaveH = WaveFRES
            WkFlow = WflowDR : WkFlowH = WflowRES
        Else
            WpR = WaterFRES : WpC = WaterFDR
            WkWave = WaveFRES : WkWaveH = WaveFDR
            WkFlow = WflowRES : WkFlowH = WflowDR
        End If

        For I = 0 To MyW.Nd

            'In case of total stress method, do not multiply the pore water pressure coefficients with a factor
            fGammaA_Left = 1.0#
            ' All four masks are reset to 1 at every node because the tests below can only lower
            ' them to 0; without the reset, a node would inherit a zero from an earlier node.
            fGammaP_Left = 1.0#
            fGammaA_Right = 1.0#
            fGammaP_Right = 1.0#

            If Dr_Side <= 0 Then
                '--- 1) left and right springs are set to zero; 2) Left Springs constant; 3) Right Springs are mobilized
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Sact : WkC = MyW.S : WkaC = MyW.Spass : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Sact : WkaR = MyW.Sact : WkC = MyW.Spass : WkaC = MyW.Spass : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            Else
                '--- 1) left and right springs are set to zero; 2) Left Springs constant; 3) Right Springs are mobilized
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Spass : WkC = MyW.S : WkaC = MyW.Sact : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Spass : WkaR = MyW.Spass : WkC = MyW.Sact : WkaC = MyW.Sact : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            End If

            'In case of total stress method, do not mobilize spings that are in undrained clay
            'If the spring is interpolated in clay, check drainage type of the interpolating springs
            If MyW.SpLI(I).SoilType(MyN) = 1 And MyW.SpLI(I).IsActive(MyN) Then fGammaA_Left = 0.0#
            ' The A masks follow the I-end springs and feed wi; the P masks follow the J-end
            ' springs and feed wj. Left and Right select the face. A spring disabled by
            ' SetExcavationSpringToZero has IsActive False and so never masks water.
            If MyW.SpLJ(I).SoilType(MyN) = 1 And MyW.SpLJ(I).IsActive(MyN) Then fGammaP_Left = 0.0#
            If MyW.SpRI(I).SoilType(MyN) = 1 And MyW.SpRI(I).IsActive(MyN) Then fGammaA_Right = 0.0#
            If MyW.SpRJ(I).SoilType(MyN) = 1 And MyW.SpRJ(I).IsActive(MyN) Then fGammaP_Right = 0.0#

            ' A NaN here is left as it is, unlike in the base variant.
            wi(I) = WkR * MyW.SpLI(I).R(MyN) + FpR * MyW.QpresI(I, MyN) - MyW.SpRI(I).R(MyN) * WkC + FpR * MyW.EQI(I, MyN)
            wj(I) = WkaR * MyW.SpLJ(I).R(MyN) + FpC * MyW.QpresJ(I, MyN) - MyW.SpRJ(I).R(MyN) * WkaC + FpC * MyW.EQJ(I, MyN)

            '---------WATER PRESSURE------------

            If UseNetWaterPressureMethodB = False Then
                'here the polarity of pressure is crucial for the active and passive pressure calculation:
                wi(I) += FwI * (WpR * fGammaA_Left * MyW.WpresL(I, MyN) - WpC * fGammaA_Right * MyW.WpresR(I, MyN))
                ' A masked face adds no static water at that end. For example, WpresL 40, WpresR
                ' 10, WpR and WpC 1, and fGammaA_Left 0 give an I-end water term of FwI times -10.
                wj(I) += FwJ * (WpR * fGammaP_Left * MyW.WpresL(I, MyN) - WpC * fGammaP_Right * MyW.WpresR(I, MyN))

                'Wave Pressure
                wi(I) += FwI * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))
                wj(I) += FwJ * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))

                'FLOW Pressure
                wi(I) += FwI * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
                wj(I) += FwJ * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
            Else
                'We have net water pressures here.
                '1) Water pressure
                NetWP = fGammaA_Left * MyW.WpresL(I, MyN) - fGammaA_Right * MyW.WpresR(I, MyN)
                NetWFlow = MyW.uFlowL(I, MyN) - MyW.uFlowR(I, MyN)
                NetWWave = MyW.uWaveL(I, MyN) - MyW.uWaveR(I, MyN)

                If Dr_Side <= 0 Then
                    If NetWP > 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP < 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWFlow > 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow < 0 Then
                        NetWFlow *= WflowRES

                    End If
                    If NetWWave > 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave < 0 Then
                        NetWWave *= WaveFRES

                    End If
                Else
                    If NetWP < 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP > 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWWave < 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave > 0 Then
                        NetWWave *= WaveFRES

                    End If
                    If NetWFlow < 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow > 0 Then
                        NetWFlow *= WflowRES

                    End If
                End If

                ' wi takes all three scaled nets at once through FpR. NetWP is overwritten next,
                ' so anything needing the I-end static net must read it before this point.
                wi(I) += FpR * (NetWP + NetWFlow + NetWWave)
                '2) Pore pressure
                NetWP = fGammaP_Left * MyW.WpresL(I, MyN) - fGammaP_Right * MyW.WpresR(I, MyN)
                ' The sign rule is repeated because the J-end masks can change the sign and
                ' therefore the factor. For example, a J-end left mask of 0 turns 40 - 10 = 30
                ' into -10, which takes WaterFRES when Dr_Side is 0.
                If Dr_Side <= 0 Then
                    If NetWP > 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP < 0 Then
                        NetWP *= WaterFRES

                    End If
                Else
                    If NetWP < 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP > 0 Then
                        NetWP *= WaterFRES

                    End If
                End If

                'Add the pore water pressures
                wj(I) += FpC * (NetWP + NetWFlow + NetWWave)
            End If
            '-----------------------------------
        Next
    End Sub

    'Debug: Assign water pressures acc to options...
    Public Sub Place_TotalPres_BaseIgnoreWaterAboveI(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double,
                                                     ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double,
                                                     ByVal UseNetWaterPressureMethodB As Boolean,
                                                     ByRef WaveFDR As Double, ByRef WaveFRES As Double, ByRef WflowDR As Double, ByRef WflowRES As Double,
                                                     ByRef iIGNOREwater As Integer)
        ' These are local copies of the static water profiles, sized Nd+1 to match the node range,
        ' so the zeroing below leaves MyW.WpresL and MyW.WpresR unchanged.
        Dim WaterpressureL(MyW.Nd), WaterpressureR(MyW.Nd) As Double

        Dim I As Integer
        Dim WkR, WkaR, WkC, WkaC, FwI, FwJ As Double
        Dim WpR, WpC, WkWave, WkWaveH, WkFlow, WkFlowH As Double
        Dim FpR, FpC As Object
        Dim NetWP, NetWWave, NetWFlow As Double

        'Ignor water pressures at some specific elevations......
        For I = 0 To MyW.Nd
            WaterpressureL(I) = MyW.WpresL(I, MyN)
            WaterpressureR(I) = MyW.WpresR(I, MyN)
        Next
        If Dr_Side <= 0 Then
            WpR = WaterFDR : WpC = WaterFRES
            WkWave = WaveFDR : WkWaveH = WaveFRES
            WkFlow = WflowDR : WkFlowH = WflowRES

            ' Nodes 0 through iIGNOREwater lose static water on the driving face only (left here,
            ' right in the other branch); wave and flow are kept. A negative iIGNOREwater zeroes
            ' nothing, and a value above MyW.Nd indexes past the local arrays and throws.
            For I = 0 To iIGNOREwater
                WaterpressureL(I) = 0.0#
            Next
        Else
            WpR = WaterFRES : WpC = WaterFDR
            WkWave = WaveFRES : WkWaveH = WaveFDR
            WkFlow = WflowRES : WkFlowH = WflowDR
            For I = 0 To iIGNOREwater
                WaterpressureR(I) = 0.0#
            Next
        End If

        ' From here on the routine matches Place_TotalPres_Base, including the NaN repair, except
        ' that static water comes from the local, partly zeroed arrays.
        For I = 0 To MyW.Nd

            If Dr_Side <= 0 Then
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Sact : WkC = MyW.S : WkaC = MyW.Spass : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Sact : WkaR = MyW.Sact : WkC = MyW.Spass : WkaC = MyW.Spass : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            Else
                If MyW.RES.EL(I) > ELpass Then
                    WkR = MyW.S : WkaR = MyW.S : WkC = MyW.S : WkaC = MyW.S : FwI = MyW.S : FwJ = MyW.S : FpR = MyW.S : FpC = MyW.S
                ElseIf MyW.RES.EL(I) = ELpass Then
                    WkR = MyW.S : WkaR = MyW.Spass : WkC = MyW.S : WkaC = MyW.Sact : FwI = MyW.S : FwJ = MyW.Swater : FpR = MyW.S : FpC = MyW.Sact
                ElseIf MyW.RES.EL(I) < ELpass Then
                    WkR = MyW.Spass : WkaR = MyW.Spass : WkC = MyW.Sact : WkaC = MyW.Sact : FwI = MyW.Swater : FwJ = MyW.Swater : FpR = MyW.Sact : FpC = MyW.Sact
                End If
            End If

            wi(I) = WkR * MyW.SpLI(I).R(MyN) + FpR * MyW.QpresI(I, MyN) - MyW.SpRI(I).R(MyN) * WkC + FpR * MyW.EQI(I, MyN)
            wj(I) = WkaR * MyW.SpLJ(I).R(MyN) + FpC * MyW.QpresJ(I, MyN) - MyW.SpRJ(I).R(MyN) * WkaC + FpC * MyW.EQJ(I, MyN)

            If Double.IsNaN(wi(I)) Then
                If I > 0 And I < MyW.Nd Then
                    If Double.IsNaN(MyW.SpLI(I).R(MyN)) Then MyW.SpLI(I).R(MyN) = 0.5 * (MyW.SpLI(I - 1).R(MyN) + MyW.SpLI(I + 1).R(MyN))
                    If Double.IsNaN(MyW.SpLJ(I).R(MyN)) Then MyW.SpLJ(I).R(MyN) = 0.5 * (MyW.SpLJ(I - 1).R(MyN) + MyW.SpLJ(I + 1).R(MyN))
                    wi(I) = WkR * MyW.SpLI(I).R(MyN) + FpR * MyW.QpresI(I, MyN) - MyW.SpRI(I).R(MyN) * WkC + FpR * MyW.EQI(I, MyN)
                    wj(I) = WkaR * MyW.SpLJ(I).R(MyN) + FpC * MyW.QpresJ(I, MyN) - MyW.SpRJ(I).R(MyN) * WkaC + FpC * MyW.EQJ(I, MyN)
                End If
            End If

            '---------WATER PRESSURE------------

            If UseNetWaterPressureMethodB = False Then
                'here the polarity of pressure is crucial for the active and passive pressure calculation:
                wi(I) += FwI * (WpR * WaterpressureL(I) - WpC * WaterpressureR(I))
                wj(I) += FwJ * (WpR * WaterpressureL(I) - WpC * WaterpressureR(I))

                'Wave Pressure
                wi(I) += FwI * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))
                wj(I) += FwJ * (WkWave * MyW.uWaveL(I, MyN) - WkWaveH * MyW.uWaveR(I, MyN))

                'FLOW Pressure
                wi(I) += FwI * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
                wj(I) += FwJ * (WkFlow * MyW.uFlowL(I, MyN) - WkFlowH * MyW.uFlowR(I, MyN))
            Else
                'We have net water pressures here.
                NetWP = WaterpressureL(I) - WaterpressureR(I)
                NetWWave = MyW.uWaveL(I, MyN) - MyW.uWaveR(I, MyN)
                NetWFlow = MyW.uFlowL(I, MyN) - MyW.uFlowR(I, MyN)
                If Dr_Side <= 0 Then
                    If NetWP > 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP < 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWFlow > 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow < 0 Then
                        NetWFlow *= WflowRES

                    End If
                    If NetWWave > 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave < 0 Then
                        NetWWave *= WaveFRES

                    End If
                Else
                    If NetWP < 0 Then
                        NetWP *= WaterFDR
                    ElseIf NetWP > 0 Then
                        NetWP *= WaterFRES

                    End If
                    If NetWWave < 0 Then
                        NetWWave *= WaveFDR
                    ElseIf NetWWave > 0 Then
                        NetWWave *= WaveFRES

                    End If
                    If NetWFlow < 0 Then
                        NetWFlow *= WflowDR
                    ElseIf NetWFlow > 0 Then
                        NetWFlow *= WflowRES

                    End If
                End If
                wi(I) += FpR * NetWP
                wj(I) += FpC * NetWP
                'Midas model:
                wi(I) += FpR * NetWWave
                wj(I) += FpC * NetWWave
                'Midas model:
                wi(I) += FpR * NetWFlow
                wj(I) += FpC * NetWFlow
            End If
            '-----------------------------------
        Next
    End Sub

    ''' <summary>
    ''' Applies the excavation spring reset to each wall index from 0 to DS.GetNumberOfWalls
    ''' inclusive, passing that wall's stage list and results. An exception is caught and discarded,
    ''' which ends the loop, so walls after the failing one keep their springs and the caller is not
    ''' informed.
    ''' </summary>
    Public Sub SetExcavationSpringsToZero(ByRef DS As DesignSection)
        Try
            For n As Integer = 0 To DS.GetNumberOfWalls
                SetExcavationSpringsToZero(DS.Staging(n).S, DS.Staging(n).Wres)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each stage's position in the list is passed as the stage column MyN, so the list order must
    ''' match the column order of the spring arrays in MyW.
    ''' </summary>
    Public Sub SetExcavationSpringsToZero(ByRef ST As List(Of Stage), ByRef MyW As WallResults)
        For n As Integer = 0 To ST.Count - 1
            SetExcavationSpringToZero(ST(n), MyW, n)
        Next
    End Sub
    Public Sub SetExcavationSpringToZero(ByRef ST As Stage, ByRef MyW As WallResults, ByRef MyN As Integer)
        ' Find_iExc supplies a node index; a negative value skips the stage and changes nothing.
        Dim iIndexExcavation As Integer = Find_iExc(MyW, ST)
        If iIndexExcavation >= 0 Then
            ' Only the I-end spring at that node is cleared: on the right face when DR_Side is 0
            ' or below, on the left face otherwise, and the J-end spring keeps its state. R 0
            ' removes its reaction from wi in the placement routines, and IsActive False stops it
            ' from masking water in the total stress variant.
            If ST.DR_Side <= 0 Then
                'Active Springs on left
                MyW.SpRI(iIndexExcavation).IsActive(MyN) = False
                MyW.SpRI(iIndexExcavation).R(MyN) = 0.0#
            Else
                'Active Springs on right
                MyW.SpLI(iIndexExcavation).IsActive(MyN) = False
                MyW.SpLI(iIndexExcavation).R(MyN) = 0.0#
            End If
        End If
    End Sub

End Module
