' Computes the nominal flexural capacity of a solid rectangular or round steel bar about one axis
' and writes each step of the calculation to the report object MyXML. It builds a slenderness
' value L from the unbraced length and the section dimensions. It then compares L with two limits
' that depend only on E and Fy to choose one of three capacity formulas. Whichever formula
' applies, the result is capped at the plastic moment Fy·Z and converted from kip-inches to
' kip-feet before being returned. Report entries are appended in the same order the values are
' computed.
Partial Module MOD_SteelBeamCalculator
Partial Public Class SteelBeamCalculator

    Function AASHTO_9TH_RECT_BARS_Mnx(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsXaxis As Boolean) As Double


        ' Effective unbraced length: MyB.Lb scaled by the Kx factor and by the project conversion
        ' factor ConvLD.
        Dim Lb As Double = MyB.Lb * MyB.Kx * MyI.ConvLD
        Dim L As Double
        Dim b As Double
        Dim m As Double
        Dim Mp As Double
        Dim Lim1 As Double
        Dim Lim2 As Double
        Dim Mn As Double
        Dim Mx As Double
        Dim Mnx As Double
        Dim Mcr As Double

        ' b and m are set so that Lb·b/m² equals L, which lets the middle-range formula reuse
        ' them; for a round rod both are D, so L reduces to Lb/D. Mp here is the yield moment
        ' Fy·S, not Fy·Z.
        If S.Type = SteelBeamSectionType.Rectangular_Rod Then
            L = (Lb / S.D)
            b = S.D
            m = S.D
            MyXML.Add_SimpleText("Examine section 6.12.2.2.7 for solid round:")
            MyXML.Add_FractionTwoByOne("m", "", "L", "b", "", "d", "", "", "d^2", "", "", Math.Round(L, 3), " ")
            Mp = S.Fy * S.Sxx
        ElseIf IsXaxis Then
            MyXML.Add_SimpleText("Examine section 6.12.2.2.7 for solid rect for x-axis:")
            L = (Lb * S.D) / (S.bf ^ 2)
            b = S.D
            m = S.bf
            MyXML.Add_FractionTwoByOne("m", "", "L", "b", "", "d", "", "", "b", "f", "2", Math.Round(L, 3), " ")
            Mp = S.Fy * S.Sxx
        Else
            MyXML.Add_SimpleText("Examine section 6.12.2.2.7 for solid rect for y-axis:")
            b = S.bf
            m = S.D
            L = (Lb * S.bf) / (S.D ^ 2)
            MyXML.Add_FractionTwoByOne("m", "", "L", "b", "", "b", "f", "", "d", "", "2", Math.Round(L, 3), " ")
            Mp = S.Fy * S.Syy
        End If
        ' With Fy = 50 ksi and E = 29000 ksi, Lim1 = 46.4 and Lim2 = 1102, so L = 200 falls in the
        ' middle range.
        Lim1 = (0.08 * S.E) / (S.Fy)
        MyXML.Add_FractionSimple("lim", "1", "", "0.08 E", "s", "", "", "f", "y", "", "", Math.Round(Lim1, 3), " in")
        If IsXaxis OrElse S.Type = SteelBeamSectionType.Rectangular_Rod Then
            Mx = S.Fy * S.Zxx
            MyXML.Add_TwoParameterMultiply("M", "p", "f", "y", "Z", "xx", Math.Round(Mx, 5), "k-in")
        Else
            Mx = S.Fy * S.Zyy
            MyXML.Add_TwoParameterMultiply("M", "p", "f", "y", "Z", "yy", Math.Round(Mx, 5), "k-in")
        End If
        If L <= Lim1 Then
            If IsXaxis Then
                Mn = 1.6 * S.Sxx * S.Fy
                Mx = S.Zxx * S.Fy
            Else
                Mn = 1.6 * S.Syy * S.Fy
                Mx = S.Zyy * S.Fy
            End If
            MyXML.Add_TwoParameterMultiply("M", "nymax", "1.6 S", "yy", "f", "y", Math.Round(Mn, 3), "k-in for channel sections")
            Mnx = Math.Min(Mx, Mn)
            MyXML.Add_TwoParameterMinComma("M", "ny", "M", "ny", "M", "n.ymax", Math.Round(Mnx, 3), "k-in limit for channel sections")
        Else
            Lim2 = (1.9 * S.E) / (S.Fy)
            MyXML.Add_FractionSimple("lim", "2", "", "1.9 E", "s", "", "", "f", "y", "", "", Math.Round(Lim2, 3), " in")
            If L <= Lim2 Then
                MyXML.Add_SimpleText("m is greater than lim1 and smaller equal than lim2:")
                ' Because Lb·b/m² equals L, the bracket is 1.52 − 0.274·L·Fy/E; for L = 200 with
                ' the values above it is 1.52 − 0.0945 ≈ 1.426, which is then multiplied by Cb and
                ' Fy·S.
                Mnx = MyB.Cb * (1.52 - 0.274 * Lb * b * S.Fy / (m ^ 2 * S.E)) * Mp
                MyXML.Add_SimpleEqual("M", "n", "Cb (1.52 - 0.274 Lb d Fy /(t^2 E)) My = ", Math.Round(Mnx, 3) & " k-in, Eq. 6.12.2.2.7-2")
            Else
                MyXML.Add_SimpleText("m is greater than lim2:")
                ' Despite the name, Mcr is a stress (ksi) that falls inversely with L; multiplying
                ' it by the elastic section modulus gives the moment.
                Mcr = ((1.9 * S.E * MyB.Cb) / L)
                MyXML.Add_FractionTwoByOne("F", "cr", "1.9 E", "s", "", "C", "b", "", "m", "", "", Math.Round(Mcr, 3), "ksi")
                If IsXaxis Then
                    Mnx = Mcr * S.Sxx
                    MyXML.Add_TwoParameterMultiply("M", "n", "F", "cr", "S", "xx", Math.Round(Mnx, 5), "k-in, Eq. 6.12.2.2.7-3")
                Else
                    Mnx = Mcr * S.Syy
                    MyXML.Add_TwoParameterMultiply("M", "n", "F", "cr", "S", "yy", Math.Round(Mnx, 5), "k-in, Eq. 6.12.2.2.7-3")
                End If
            End If
        End If
        ' Caps the result at Mx, which holds Fy·Z for the bending axis unless the L ≤ Lim1 branch reset it.
        Mnx = Math.Min(Mnx, Mx)
        If IsXaxis Then
            MyXML.Add_TwoParameterMinComma("M", "nx", "M", "n", "M", "p", Math.Round(Mnx, 3), "k-in")
        Else
            MyXML.Add_TwoParameterMinComma("M", "ny", "M", "n", "M", "p", Math.Round(Mnx, 3), "k-in")
        End If
        ' Converts kip-inches to kip-feet, e.g. 600 k-in becomes 50 k-ft.
        Mnx = Mnx * (1 / 12)
        If IsXaxis Then
            MyXML.Add_SimpleEqual("M", "nx", Math.Round(Mnx, 3), "k-ft")
        Else
            MyXML.Add_SimpleEqual("M", "ny", Math.Round(Mnx, 3), "k-ft")
        End If
        AASHTO_9TH_RECT_BARS_Mnx = Mnx
    End Function

End Class
End Module
