' Draws random soil properties for a variation run and writes soil records into a text stream.
' SOIL_Statistical reads every mean, spread and limit from S1. For each parameter whose VAR_ flag
' is set, it passes a mean, a standard deviation and a lower and upper bound to GetGausse and
' stores the result in S2. When the friction angle is drawn, it also rescales S2's earth-pressure
' coefficients to match. SoilToString appends one soil to a caller-held string, adding line groups
' only when MyVER reaches each threshold, so the version decides how many lines are written.
Partial Module MODsoils

    '3.18	Επιδραση τυχαιοτητας των χαρακτηριστικεων του εδαφους στις παραμορφωσεις του
    '3.19	Επιδραση τυχαιοτητας των χαρακτηριστικων του εδαφους στις AAT



    Public Sub SOIL_Statistical(ByRef S1 As Soil, ByRef S2 As Soil)
        ' Nothing happens unless S1 is marked for variation, and then only parameters with their
        ' VAR_ flag set are written to S2. Every other field of S2 keeps whatever it held before
        ' the call, and S1 is only read.
        If S1.UseInVariation = True Then


            Dim dE As Double
            Dim dFR As Double
            Dim dSu As Double
            Dim dc As Double
            Dim rEUR As Double
            Dim dm As Double

            Dim STDe As Double

            Dim VD As Double
            Dim VU As Double

            Dim dtan As Double
            Dim dtan2 As Double

            ' In percentage mode, each STD_ value is a percent of its mean. For example, c = 20
            ' and STD_c = 10 give STDe = 2, and limits of -2 and 2 then give bounds 16 and 24. The
            ' limit factors are added as they are, so a lower limit must be negative to fall below
            ' the mean.
            If S1.Use_Percentages = True Then


                If S1.VAR_C = True Then
                    STDe = S1.c * S1.STD_c / 100
                    VD = S1.c + STDe * S1.LIMmD_c
                    ' Both bounds are floored at zero, so cohesion never gets a negative bound.
                    VD = Math.Max(VD, 0.0)
                    VU = S1.c + STDe * S1.LIMmU_c
                    VU = Math.Max(VU, 0.0)
                    dc = GetGausse(S1.c, STDe, True, VD, VU)

                    S2.c = dc

                End If

                If S1.VAR_FR = True Then
                    STDe = S1.FR * S1.STD_Fr / 100
                    VD = S1.FR + STDe * S1.LIMmD_Fr
                    VD = Math.Max(VD, 0.0)
                    VU = S1.FR + STDe * S1.LIMmU_Fr
                    VU = Math.Max(VU, 0.0)
                    dFR = GetGausse(S1.FR, STDe, True, VD, VU)

                    S2.FR = dFR


                    ' Each (1 - sin φ)/(1 + sin φ) term is the Rankine active ratio. S2.KaP is
                    ' S1.KaP multiplied by the new ratio over the old one, so any factor already
                    ' applied to the stored value carries over. For example, φ going from 30 to 33
                    ' gives 0.2948/0.3333 ≈ 0.885, so a KaP of 0.333 becomes about 0.295.
                    dtan = (1 - Math.Sin(S2.FR * Math.PI / 180)) / (1 + Math.Sin(S2.FR * Math.PI / 180))
                    dtan2 = (1 - Math.Sin(S1.FR * Math.PI / 180)) / (1 + Math.Sin(S1.FR * Math.PI / 180))
                    S2.KaP = S1.KaP * dtan / dtan2

                    ' The CV coefficients use the same scaling, but on the angle yAngle + FR
                    ' instead of FR alone.
                    dtan = (1 - Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180)) / (1 + Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180))
                    dtan2 = (1 - Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180)) / (1 + Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180))
                    S2.KaCV = S1.KaCV * dtan / dtan2


                    ' Passive coefficients use the inverse ratio, so a larger drawn angle raises
                    ' KpP and KpCV while lowering the active ones.
                    dtan = (1 + Math.Sin(S2.FR * Math.PI / 180)) / (1 - Math.Sin(S2.FR * Math.PI / 180))
                    dtan2 = (1 + Math.Sin(S1.FR * Math.PI / 180)) / (1 - Math.Sin(S1.FR * Math.PI / 180))
                    S2.KpP = S1.KpP * dtan / dtan2

                    dtan = (1 + Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180)) / (1 - Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180))
                    dtan2 = (1 + Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180)) / (1 - Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180))
                    S2.KpCV = S1.KpCV * dtan / dtan2


                End If

                ' Undrained strength is only varied when SoilType is 1. For other soil types S2.Su
                ' is left unchanged even if VAR_Su is set.
                If S1.VAR_Su = True And S1.SoilType = 1 Then
                    STDe = S1.Su * S1.STD_Su / 100
                    VD = S1.Su + STDe * S1.LIMmD_Su
                    VD = Math.Max(VD, 0.0)
                    VU = S1.Su + STDe * S1.LIMmU_Su
                    VU = Math.Max(VU, 0.0)
                    dSu = GetGausse(S1.Su, STDe, True, VD, VU)
                    S2.Su = dSu
                End If


                ' rEur is read from S1 before the stiffness blocks, so its draw is centred on the
                ' stored mean.
                rEUR = S1.rEur

                If S1.VAR_E = True Then
                    STDe = S1.E * S1.STD_E / 100
                    VD = S1.E + STDe * S1.LIMmD_E
                    ' Stiffness bounds are floored at 0.1 rather than zero.
                    VD = Math.Max(VD, 0.1)
                    VU = S1.E + STDe * S1.LIMmU_E
                    VU = Math.Max(VU, 0.1)
                    dE = GetGausse(S1.E, STDe, True, VD, VU)
                    S2.E = dE

                End If

                If S1.VAR_K = True Then
                    STDe = S1.f * S1.STD_K / 100
                    VD = S1.f + STDe * S1.LIMmD_K
                    VD = Math.Max(VD, 0.1)
                    VU = S1.f + STDe * S1.LIMmU_K
                    VU = Math.Max(VU, 0.1)
                    ' dE is reused here as a scratch variable for f; it no longer holds the
                    ' stiffness value.
                    dE = GetGausse(S1.f, STDe, True, VD, VU)
                    S2.f = dE
                End If


                If S1.VAR_Rur = True Then
                    STDe = rEUR * S1.STD_Rur / 100
                    VD = rEUR + STDe * S1.LIMmD_Rur
                    ' Both bounds of the unloading ratio are floored at 1.01, so neither bound
                    ' falls below that value.
                    VD = Math.Max(VD, 1.01)
                    VU = rEUR + STDe * S1.LIMmU_Rur
                    VU = Math.Max(VU, 1.01)
                    dE = GetGausse(rEUR, STDe, True, VD, VU)
                    S2.rEur = dE
                End If

                If S1.VAR_mE = True Then
                    STDe = S1.m * S1.STD_mE / 100
                    VD = S1.m + STDe * S1.LIMmD_mE
                    ' Both bounds of the exponent m are floored at 0.05.
                    VD = Math.Max(VD, 0.05)
                    VU = S1.m + STDe * S1.LIMmU_mE
                    VU = Math.Max(VU, 0.05)
                    dm = GetGausse(S1.m, STDe, True, VD, VU)
                    S2.m = dm
                End If
            ElseIf S1.Use_Percentages = False Then
                If S1.VAR_C = True Then
                    STDe = S1.STD_c
                    VD = S1.c + STDe * S1.LIMmD_c
                    VD = Math.Max(VD, 0.0)
                    VU = S1.c + STDe * S1.LIMmU_c
                    VU = Math.Max(VU, 0.0)
                    dc = GetGausse(S1.c, STDe, True, VD, VU)
                    S2.c = dc
                End If

                If S1.VAR_FR = True Then
                    STDe = S1.STD_Fr
                    VD = S1.FR + STDe * S1.LIMmD_Fr
                    VD = Math.Max(VD, 0.0)
                    VU = S1.FR + STDe * S1.LIMmU_Fr
                    VU = Math.Max(VU, 0.0)
                    dFR = GetGausse(S1.FR, STDe, True, VD, VU)
                    S2.FR = dFR

                    dtan = (1 - Math.Sin(S2.FR * Math.PI / 180)) / (1 + Math.Sin(S2.FR * Math.PI / 180))
                    dtan2 = (1 - Math.Sin(S1.FR * Math.PI / 180)) / (1 + Math.Sin(S1.FR * Math.PI / 180))
                    S2.KaP = S1.KaP * dtan / dtan2

                    dtan = (1 - Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180)) / (1 + Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180))
                    dtan2 = (1 - Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180)) / (1 + Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180))
                    S2.KaCV = S1.KaCV * dtan / dtan2

                    dtan = (1 + Math.Sin(S2.FR * Math.PI / 180)) / (1 - Math.Sin(S2.FR * Math.PI / 180))
                    dtan2 = (1 + Math.Sin(S1.FR * Math.PI / 180)) / (1 - Math.Sin(S1.FR * Math.PI / 180))
                    S2.KpP = S1.KpP * dtan / dtan2

                    dtan = (1 + Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180)) / (1 - Math.Sin((S2.yAngle + S2.FR) * Math.PI / 180))
                    dtan2 = (1 + Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180)) / (1 - Math.Sin((S1.yAngle + S1.FR) * Math.PI / 180))
                    S2.KpCV = S1.KpCV * dtan / dtan2

                End If

                If S1.VAR_Su = True And S1.SoilType = 1 Then
                    STDe = S1.STD_Su
                    VD = S1.Su + STDe * S1.LIMmD_Su
                    VD = Math.Max(VD, 0.0)
                    VU = S1.Su + STDe * S1.LIMmU_Su
                    VU = Math.Max(VU, 0.0)
                    dSu = GetGausse(S1.Su, STDe, True, VD, VU)
                    S2.Su = dSu
                End If

                rEUR = S1.rEur

                If S1.VAR_E = True Then
                    STDe = S1.STD_E
                    VD = S1.E + STDe * S1.LIMmD_E
                    VD = Math.Max(VD, 0.1)
                    VU = S1.E + STDe * S1.LIMmU_E
                    VU = Math.Max(VU, 0.1)
                    dE = GetGausse(S1.E, STDe, True, VD, VU)
                    S2.E = dE

                End If

                If S1.VAR_K = True Then
                    STDe = S1.STD_K
                    VD = S1.f + STDe * S1.LIMmD_K
                    VD = Math.Max(VD, 0.1)
                    VU = S1.f + STDe * S1.LIMmU_K
                    VU = Math.Max(VU, 0.1)
                    dE = GetGausse(S1.f, STDe, True, VD, VU)
                    S2.f = dE
                End If


                If S1.VAR_Rur = True Then
                    STDe = S1.STD_Rur
                    VD = rEUR + STDe * S1.LIMmD_Rur
                    VD = Math.Max(VD, 1.01)
                    VU = rEUR + STDe * S1.LIMmU_Rur
                    VU = Math.Max(VU, 1.01)
                    dE = GetGausse(rEUR, STDe, True, VD, VU)
                    S2.rEur = dE
                End If

                If S1.VAR_mE = True Then
                    STDe = S1.STD_mE
                    VD = S1.m + STDe * S1.LIMmD_mE
                    VD = Math.Max(VD, 0.05)
                    VU = S1.m + STDe * S1.LIMmU_mE
                    VU = Math.Max(VU, 0.05)
                    dm = GetGausse(S1.m, STDe, True, VD, VU)
                    S2.m = dm
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends soil S to e as newline-terminated lines, with fields on a line separated by DIVS.
    ''' The order of lines and the version thresholds together fix the layout of the record.
    ''' </summary>
    Public Sub SoilToString(ByRef e As String, ByRef S As Soil, ByRef DIVS As String, ByRef MyVER As Double)
        ' An empty name or description is replaced by one space, so its line is never blank.
        ' Because S is passed ByRef, the caller's soil is changed too.
        If S.Name = "" Then S.Name = " "
        If S.Description = "" Then S.Description = " "
        e = e & S.Name & vbNewLine
        If MyVER >= 8.136 Then
            e = e & S.Description & vbNewLine
        End If
        ' The colour is stored as its ARGB integer.
        e = e & S.Color.ToArgb & vbNewLine
        e = e & S.UseInVariation & vbNewLine
        ' Both drainage flags are written here and again, in swapped order, in the 6.01 block.
        e = e & S.IsDrained & DIVS & S.IsUndrained & DIVS & S.Model & vbNewLine
        e = e & S.c & DIVS & S.FR & DIVS & S.gd & DIVS & S.gt & DIVS & S.Kx & DIVS & S.Kz & vbNewLine
        e = e & S.Cc & DIVS & S.Ch & DIVS & S.Cr & DIVS & S.Cv & DIVS & S.e0 & vbNewLine
        e = e & S.E & DIVS & S.Eoed & DIVS & S.rEur & DIVS & S.m & DIVS & S.v & DIVS & S.vur & DIVS & S.yAngle & vbNewLine
        e = e & S.e50 & DIVS & S.f & DIVS & S.kReese & vbNewLine
        ' Each following block is written only when MyVER is at or above its threshold. A record
        ' at version 6.0 therefore stops after the e50/f/kReese line.
        If MyVER >= 6.01 Then
            e = e & S.IsUndrained & DIVS & S.IsDrained & DIVS & S.SpringType & vbNewLine
            e = e & S.Coefh & DIVS & S.Coefv & vbNewLine
            e = e & S.KaCV & DIVS & S.KaP & DIVS & S.KoNC & DIVS & S.KpCV & DIVS & S.KpP & vbNewLine
            ' This writes the product rkur × E, not rkur itself. For example, rkur = 3 and E =
            ' 20000 write 60000.
            e = e & S.rkur * S.E & DIVS & S.Kwu & DIVS & S.Pa & DIVS & S.Pref & vbNewLine
        End If
        If MyVER >= 6.1 Then
            e = e & S.Su & vbNewLine
        End If
        If MyVER >= 6.13 Then
            e = e & S.nSPT & DIVS & S.qC & DIVS & S.qS & DIVS & S.qNK & vbNewLine
        End If
        If MyVER >= 7.05 Then
            e = e & S.MinSh & vbNewLine
        End If

        ' This test is strictly greater than 7.07, unlike the others. A version of exactly 7.07
        ' omits these three lines, while 7.08 includes them.
        If MyVER > 7.07 Then
            e = e & S.Use_Percentages & vbNewLine
            ' The seven STD_ values and the seven VAR_ flags below are written in the same
            ' parameter order: c, E, Fr, K, mE, Rur, Su.
            e = e & S.STD_c & DIVS & S.STD_E & DIVS & S.STD_Fr & DIVS & S.STD_K & DIVS & S.STD_mE & DIVS & S.STD_Rur & DIVS & S.STD_Su & vbNewLine
            e = e & S.VAR_C & DIVS & S.VAR_E & DIVS & S.VAR_FR & DIVS & S.VAR_K & DIVS & S.VAR_mE & DIVS & S.VAR_Rur & DIVS & S.VAR_Su & vbNewLine
        End If
        If MyVER >= 7.09 Then
            e = e & S.MinK & vbNewLine
        End If
        If MyVER >= 8.061 Then
            e = e & S.Eu & vbNewLine
        End If
        If MyVER >= 8.082 Then
            e = e & S.Bond & vbNewLine
        End If

        If MyVER >= 8.089 Then
            e = e & S.UseParatieResistance & vbNewLine
        End If
        If MyVER >= 8.092 Then
            ' This statement does not end the line, so it and the next statement form a single
            ' text line. qC, qS and qNK appear again here after being written in the 6.13 block.
            e = e & S.nHammer & DIVS & S.qC & DIVS & S.qS & DIVS & S.qNK & DIVS & S.OCR & DIVS
            e = e & S.DR & DIVS & S.D50 & DIVS & S.FRcv & DIVS & S.FRpeak & DIVS & S.N60 & DIVS & S.SVeff & DIVS & S.SVtot & DIVS & S.PIindex & vbNewLine
        End If

        If MyVER >= 8.095 Then
            e = e & S.PL & vbNewLine
        End If

        If MyVER >= 8.153 Then
            e = e & S.nOCR & vbNewLine
        End If

        If MyVER >= 8.158 Then
            e = e & S.Ks_Nails & vbNewLine
        End If

        If MyVER >= 8.169 Then
            e = e & S.SimpleClayType & vbNewLine
        End If

        If MyVER >= 8.18 Then
            e = e & S.BondNails & vbNewLine
        End If

        ' Grain sizes, the void ratio, the solids weight and the two limits go on one line ending
        ' with the last field, with no separator after it.
        If MyVER >= 9.02 Then
            e = e & S.D10 & DIVS
            e = e & S.D30 & DIVS
            e = e & S.D60 & DIVS
            e = e & S.Cu & DIVS
            e = e & S.Ccc & DIVS
            e = e & S.eVoid & DIVS
            e = e & S.gSolids & DIVS
            e = e & S.LLlimit & DIVS
            e = e & S.PLlimit & vbNewLine
        End If

    End Sub

End Module
