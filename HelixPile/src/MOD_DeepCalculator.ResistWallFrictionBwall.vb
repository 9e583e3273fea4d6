' Rescales the resistance R and the Sp value of every eligible soil spring on one side of a wall
' for stage MyN so that they follow a passive coefficient that includes wall inclination and wall
' friction. The main routine walks the depth indices 0 to Nd on the chosen side. For each active
' spring with a positive friction angle it builds a Rankine coefficient and an inclined-wall
' Coulomb coefficient, then corrects the Coulomb one with the stage's chosen Kp equation.
' Resist_AdjustSoilSpringR_Bwall then multiplies the spring's existing R and Sp by a ratio of the
' two coefficients. Trace lines are written only when a scratch writer is supplied.
Imports System.Math

Partial Module MOD_DeepCalculator

    Public Sub Resist_ReCALC_WallFriction_With_Bwall(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As Stage, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter)
        'Assume that you're in a CASE = LIQU = USER or Close and complete soil diagram was already generated. now you want to ADD the wall friction effect
        Dim CC As Integer
        Dim Kcoul, kRank, FR, DFR, Bangle, temp1, temp2 As Double
        Dim MyLOG As String
        If DR_Side = -1 Then
            'possesso del terreno è a sinistra: uso le molle a sinistra
            '--------------------------------------
            'cicli ddi aggiornamento molle
            '------------------------------
            For CC = 0 To MyW.Nd
                'calcolo Bangle
                Bangle = MyW.BL(CC)
                '-----------
                If MyW.SpLI(CC).IsActive(MyN) AndAlso MyW.SpLI(CC).Fr(MyN) > 0 Then
                    ' Reached only for springs that are active at stage MyN and have a friction
                    ' angle above zero. Any other spring keeps its current R and Sp untouched.
                    FR = MyW.SpLI(CC).Fr(MyN)
                    'soil
                    temp1 = MyW.SpLI(CC).R(MyN)
                    ' These snapshots are the base values that the adjustment multiplies. Because
                    ' they come from the spring's current R and Sp, running this routine twice on
                    ' the same stage would scale values that were already scaled.
                    temp2 = MyW.SpLI(CC).Sp(MyN)
                    'wall
                    If MyST.UseWallFRA Then
                        ' FR and DFR go straight into Sin and Cos, so both are in radians. With
                        ' UseWallFRA off, DFR is 0 and the Coulomb formulas below fall back to
                        ' their frictionless-wall form.
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                    Else
                        DFR = 0
                    End If
                    ' Every trace line is guarded on MyScratch, so passing Nothing skips all
                    ' logging without changing any result.
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Soil Friction: FR = " & FR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Wall Friction: DFR = " & DFR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    ' This is the Rankine passive coefficient for a vertical wall with no wall
                    ' friction. For FR = 30 degrees, Sin(FR) = 0.5, so kRank = 1.5 / 0.5 = 3.
                    kRank = (1 + Sin(FR)) / (1 - Sin(FR))
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & kRank
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    ' This vertical-wall value only feeds the trace line; the next formula
                    ' overwrites Kcoul. For FR = 30 degrees and DFR = 0 it gives 0.75 / (1 * (1 -
                    ' 0.5)^2) = 3, which equals kRank, as it should when there is no wall
                    ' friction.
                    Kcoul = Cos(FR) * Cos(FR) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    ' This is the inclined-wall Coulomb form with Bangle as the wall angle. At
                    ' Bangle = PI / 2, Sin(Bangle - FR) becomes Cos(FR), Sin(Bangle) becomes 1 and
                    ' Sin(Bangle + DFR) becomes Cos(DFR), so it reduces exactly to the
                    ' vertical-wall value above.
                    Kcoul = Sin(Bangle - FR) * Sin(Bangle - FR) / (Sin(Bangle) * Sin(Bangle) * Sin(Bangle + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(Bangle + DFR) * Sin(Bangle)))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    ' This projects the coefficient onto the horizontal. For a vertical wall
                    ' (Bangle = PI / 2) the factor is Cos(DFR), for example about 0.94 for DFR =
                    ' 20 degrees, and it is 1 when DFR = 0.
                    Kcoul = Kcoul * Sin(Bangle + DFR)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    ' The inclined coefficient is rescaled by the ratio of the stage's selected Kp
                    ' equation to the vertical-wall Coulomb value. If no listed equation is
                    ' selected, it comes back unchanged.
                    Kcoul = Resist_AdjustKcoul_ForCaquotLancellota(Kcoul, MyST, FR, DFR, MyST.EQ_ax, MyST.EQ_ay)
                    'adjust spring resistance
                    Resist_AdjustSoilSpringR_Bwall(MyW.SpLI(CC), Winst, Kcoul, kRank, MyST, MyN, MyW.SvL(CC, MyN), temp1, temp2)

                End If
                If MyW.SpLJ(CC).IsActive(MyN) AndAlso MyW.SpLJ(CC).Fr(MyN) > 0 Then
                    FR = MyW.SpLJ(CC).Fr(MyN)
                    'soil
                    temp1 = MyW.SpLJ(CC).R(MyN)
                    temp2 = MyW.SpLJ(CC).Sp(MyN)
                    'wall
                    If MyST.UseWallFRA Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                    Else
                        DFR = 0
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Soil Friction: FR = " & FR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Wall Friction: DFR = " & DFR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    kRank = (1 + Sin(FR)) / (1 - Sin(FR))
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & kRank
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Cos(FR) * Cos(FR) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Sin(Bangle - FR) * Sin(Bangle - FR) / (Sin(Bangle) * Sin(Bangle) * Sin(Bangle + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(Bangle + DFR) * Sin(Bangle)))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Kcoul * Sin(Bangle + DFR)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Resist_AdjustKcoul_ForCaquotLancellota(Kcoul, MyST, FR, DFR, MyST.EQ_ax, MyST.EQ_ay)
                    'adjust spring resistance
                    Resist_AdjustSoilSpringR_Bwall(MyW.SpLJ(CC), Winst, Kcoul, kRank, MyST, MyN, MyW.SvL(CC, MyN), temp1, temp2)
                End If
            Next
        End If
        ' Right side. This mirrors the left-side loop, using BR for the wall angle and SvR as the
        ' vertical stress passed to the adjustment.
        If DR_Side = 1 Then
            'possesso del terreno è a destra: uso le molle a destra
            '--------------------------------------
            For CC = 0 To MyW.Nd
                'calcolo Bangle
                Bangle = MyW.BR(CC)
                '-----------
                If MyW.SpRI(CC).IsActive(MyN) AndAlso MyW.SpRI(CC).Fr(MyN) > 0 Then
                    ' As on the left, only active springs with a positive friction angle at stage
                    ' MyN reach this point.
                    FR = MyW.SpRI(CC).Fr(MyN)
                    'soil
                    temp1 = MyW.SpRI(CC).R(MyN)
                    temp2 = MyW.SpRI(CC).Sp(MyN)
                    'wall
                    If MyST.UseWallFRA Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                    Else
                        DFR = 0
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Soil Friction: FR = " & FR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Wall Friction: DFR = " & DFR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    kRank = (1 + Sin(FR)) / (1 - Sin(FR))
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & kRank
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Cos(FR) * Cos(FR) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Sin(Bangle - FR) * Sin(Bangle - FR) / (Sin(Bangle) * Sin(Bangle) * Sin(Bangle + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(Bangle + DFR) * Sin(Bangle)))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Kcoul * Sin(Bangle + DFR)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Resist_AdjustKcoul_ForCaquotLancellota(Kcoul, MyST, FR, DFR, MyST.EQ_ax, MyST.EQ_ay)
                    'adjust spring resistance
                    Resist_AdjustSoilSpringR_Bwall(MyW.SpRI(CC), Winst, Kcoul, kRank, MyST, MyN, MyW.SvR(CC, MyN), temp1, temp2)
                End If
                If MyW.SpRJ(CC).IsActive(MyN) AndAlso MyW.SpRJ(CC).Fr(MyN) > 0 Then
                    FR = MyW.SpRJ(CC).Fr(MyN)
                    'soil
                    temp1 = MyW.SpRJ(CC).R(MyN)
                    temp2 = MyW.SpRJ(CC).Sp(MyN)
                    'wall
                    If MyST.UseWallFRA Then
                        DFR = Return_ActiveWallFrictionDeltaRAD(Winst, FR)
                    Else
                        DFR = 0
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Soil Friction: FR = " & FR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Wall Friction: DFR = " & DFR
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    kRank = (1 + Sin(FR)) / (1 - Sin(FR))
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & kRank
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Cos(FR) * Cos(FR) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Sin(Bangle - FR) * Sin(Bangle - FR) / (Sin(Bangle) * Sin(Bangle) * Sin(Bangle + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(Bangle + DFR) * Sin(Bangle)))) ^ 2)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Kcoul * Sin(Bangle + DFR)
                    If MyScratch IsNot Nothing Then
                        MyLOG = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & Kcoul
                        MyScratch.WriteMSG(MyLOG)
                    End If
                    Kcoul = Resist_AdjustKcoul_ForCaquotLancellota(Kcoul, MyST, FR, DFR, MyST.EQ_ax, MyST.EQ_ay)
                    'adjust spring resistance
                    Resist_AdjustSoilSpringR_Bwall(MyW.SpRJ(CC), Winst, Kcoul, kRank, MyST, MyN, MyW.SvR(CC, MyN), temp1, temp2)

                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Converts the two coefficients into a multiplier by comparing a cohesive-frictional
    ''' resistance built from Kcoul with one built from kRank at the same vertical stress MySVE. It
    ''' then applies that multiplier to the snapshot values temp1 and temp2 and writes the results
    ''' into SP.R and SP.Sp for stage MyN. Only those two spring arrays are written.
    ''' </summary>
    Public Sub Resist_AdjustSoilSpringR_Bwall(ByRef SP As SoilSpring, ByRef MyW As MOD_WallResults.WallInstance, ByRef Kcoul As Double, ByRef kRank As Double, ByRef MyST As Stage, ByRef MyN As Integer, ByRef MySVE As Double, ByRef temp1 As Double, ByRef temp2 As Double)
        Dim KExt As Double
        Dim RSAT As Double
        Dim delta As Double = 0
        ' When wall adhesion is enabled for the stage, the percentage adhesionPerSu becomes a
        ' fraction that increases the cohesion term under both square roots. For example, 50 gives
        ' delta = 0.5, so both square roots use 1.5 times their coefficient.
        If MyST.UseWallKpC AndAlso MyW.adhesionPerSu > 0 Then delta = MyW.adhesionPerSu / 100
        ' Example with MySVE = 100, c = 10, delta = 0, Kcoul = 4.5 and kRank = 3. RSAT = 450 + 20
        ' * 2.121, about 492.4, and the Rankine value below is 300 + 20 * 1.732, about 334.6. The
        ' multiplier is then about 1.472.
        RSAT = Kcoul * MySVE + 2 * SP.c(MyN) * Math.Sqrt(Kcoul * (1 + delta))
        KExt = kRank * MySVE + 2 * SP.c(MyN) * Math.Sqrt(kRank * (1 + delta))
        ' A non-positive Rankine resistance would make the ratio meaningless, for example when
        ' MySVE and c are both 0. In that case the plain coefficient ratio is used instead: 4.5 /
        ' 3 = 1.5 in the example above.
        If KExt > 0 Then 'only if the soils has a Succio > 0 (bypass for CASE Liqu=2 Su1=0)
            KExt = RSAT / KExt
            SP.R(MyN) = temp1 * KExt
            SP.Sp(MyN) = temp2 * KExt
        Else
            SP.R(MyN) = temp1 * Kcoul / kRank
            SP.Sp(MyN) = temp2 * Kcoul / kRank
        End If
    End Sub
    ''' <summary>
    ''' Returns KcoulInclined multiplied by the ratio of the chosen method's Kp to Coulomb_Kp. Both
    ''' are evaluated with PI / 2 and the same FR and DFR, so the wall-inclination effect already in
    ''' KcoulInclined is kept while its base level follows the selected method. Ax and Ay are passed
    ''' only to Coulomb_Kp and Lancellota_Kp.
    ''' </summary>
    Public Function Resist_AdjustKcoul_ForCaquotLancellota(ByRef KcoulInclined As Double, ByRef MyST As Stage, ByRef FR As Double, ByRef DFR As Double, ByRef Ax As Double, ByRef Ay As Double)
        Dim kCoul90 As Double
        ' This is the default result: any RESIST_KP_EQUATION_DFR value not listed below returns
        ' the input coefficient unchanged.
        Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined
        ' This is the common denominator for every case. It is computed before the Select Case, so
        ' a selected method equal to it leaves the coefficient unchanged.
        kCoul90 = Coulomb_Kp(FR, 0, PI / 2, DFR, True, True, Ax, Ay)
        Select Case MyST.RESIST_KP_EQUATION_DFR
            Case SoilHorizontalResistencePressureEquation.Caquot_Lancellotta
                Dim kLanc As Double = Lancellota_Kp(FR, 0, DFR, True, True, Ax, Ay)
                ' Example: with KcoulInclined = 4.0, kCoul90 = 5.0 and kLanc = 4.5, the result is
                ' 4.0 * 4.5 / 5.0 = 3.6.
                Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined * kLanc / kCoul90

            Case SoilHorizontalResistencePressureEquation.BUTTEE
                ' The remaining cases apply the same ratio pattern. Only the numerator function
                ' and its argument order change, so each call must keep the argument order its own
                ' function expects.
                Dim kButtee As Double = Kp_ButteeTable(0, DFR, FR, True, True)
                Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined * kButtee / kCoul90

            Case SoilHorizontalResistencePressureEquation.Caquot_Kerisel_1948
                Dim kcaquot As Double = Kp_CaquotKerisel(FR, DFR, 0, True, True)
                Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined * kcaquot / kCoul90

            Case SoilHorizontalResistencePressureEquation.EC7_COULOMB_WALLFRICTION
                Dim kEC7 As Double = EC7_Kp(FR, 0, PI / 2, DFR, True, True)
                Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined * kEC7 / kCoul90

            Case SoilHorizontalResistencePressureEquation.EC7_Orr
                Dim kEC7 As Double = EC7_Kp_Orr(FR, 0, PI / 2, DFR, True, True)
                Resist_AdjustKcoul_ForCaquotLancellota = KcoulInclined * kEC7 / kCoul90

        End Select
    End Function


End Module
