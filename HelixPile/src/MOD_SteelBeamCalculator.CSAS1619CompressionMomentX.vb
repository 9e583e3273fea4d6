' Computes the factored compressive resistance and the strong-axis factored moment resistance of a
' steel member, writing each intermediate value to the MyCalc report as it goes. CSA_S16_19_Cr
' gets the governing elastic buckling stress from CSA_S16_19_Cr_FlexTorsionalFe, then applies an
' n-exponent column curve to it. CSA_S16_19_Mrx works on its own and branches first on the section
' type code in MyS.Type, then on the section class. Lengths are scaled by MyI.ConvLD and force or
' moment results by MyI.ConvFY and MyI.ConvDX. MyI also supplies the rounding and unit labels used
' in the report, so report lines follow the order of computation.
Imports System.Data.SqlTypes
Imports System.Net.NetworkInformation
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports HelixPile.ModMain
Imports HelixPile.MathNetExtension
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator




        ''' <summary>
        ''' Returns Cr. When LamdaC3Max is negative the gross area is used; otherwise the area is
        ''' reduced in proportion to LamdaC3Max over lamdaCrit. The report receives the n choice, Fe
        ''' steps, lambda and the final Cr in that order.
        ''' </summary>
        Function CSA_S16_19_Cr(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef IsWeldedB As Boolean, ByRef LamdaC3Max As Double, ByRef lamdaCrit As Double) As Double
            MyCalc.Add_SimpleText("Examine flexural-torsional buckling accoring to section 13.3:")
            Dim n As Double = 1.34
            ' n starts at 1.34 and becomes 2.24 only when IsWeldedB is True; n sets how sharply
            ' the curve drops near lambda = 1.
            If IsWeldedB = True Then
                n = 2.24
                MyCalc.Add_SimpleEqual("n", "", n, "for doubly symmetric welded three-plated flange etc.")
            Else
                MyCalc.Add_SimpleEqual("n", "", n, "for hot-rolled sections")
            End If
            Dim fe As Double = CSA_S16_19_Cr_FlexTorsionalFe(MyS, MyB, MyI, MyCalc, IsWeldedB)
            ' Nondimensional slenderness from the governing Fe; a smaller Fe gives a larger lambda
            ' and a lower Cr.
            Dim lam = Math.Sqrt(MyS.Fy / fe)
            MyCalc.Add_SimpleEqual(GREEK_Lamda, "", "(Fy/Fe)^0.5 = " & Math.Round(lam, 3), " ")
            Dim C As Double
            If LamdaC3Max < 0 Then
                ' Worked example with n = 1.34 and lambda = 1: the denominator is 2^(1/1.34),
                ' about 1.677, so C is about 0.537 Fy A times ConvFY.
                C = 0.9 * MyS.Fy * MyS.A * MyI.ConvFY / (1 + lam ^ (2 * n)) ^ (1 / n)
                MyCalc.Add_SimpleEqual("C", "r", "0.9 Fy A/(1 +" & GREEK_Lamda, " ^(2 * n))^(1/n)= " & Math.Round(C, MyI.RoundF) & MyI.UnitF)
            Else
                ' Effective area scales A linearly, for example LamdaC3Max = 30 and lamdaCrit = 40
                ' give 0.75 A.
                Dim ASmaller As Double = MyS.A * LamdaC3Max / lamdaCrit
                MyCalc.Add_TwoParameterFraction("A", "eff", GREEK_Lamda, "c3.max", GREEK_Lamda, "crit", Math.Round(ASmaller, MyI.RoundA), MyI.UnitA)
                C = 0.9 * MyS.Fy * ASmaller * MyI.ConvFY / (1 + lam ^ (2 * n)) ^ (1 / n)
                MyCalc.Add_SimpleEqual("C", "r", "0.9 Fy Aeff/(1 +" & GREEK_Lamda, " ^(2 * n))^(1/n)= " & Math.Round(C, MyI.RoundF) & MyI.UnitF)
            End If
            Return C
        End Function
        ''' <summary>
        ''' Returns the elastic buckling stress Fe that governs for the section type: the minimum of
        ''' the flexural stresses about x and y, and for some types a torsional or
        ''' flexural-torsional value as well. A type code outside 0 to 3 and 5 to 7 leaves the
        ''' result at zero.
        ''' </summary>
        Function CSA_S16_19_Cr_FlexTorsionalFe(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef IsWeldedB As Boolean) As Double
            ' Slenderness ratios k L / r about each axis; only the lengths are multiplied by
            ' ConvLD, the radii of gyration are used as stored.
            Dim Lambdax As Double = MyB.Kx * MyB.Lx * MyI.ConvLD / MyS.rX
            Dim Lambday As Double = MyB.Ky * MyB.Ly * MyI.ConvLD / MyS.rY
            MyCalc.Add_FractionTwoByOne("m", "x1", "k", "x", "", "L", "x", "", "r", "x", "", Math.Round(Lambdax, 3), "")
            MyCalc.Add_FractionTwoByOne("m", "y1", "k", "y", "", "L", "y", "", "r", "y", "", Math.Round(Lambday, 3), "")
            Dim FExx As Double = Math.PI ^ 2 * MyS.E / Lambdax ^ 2
            Dim FEyy As Double = Math.PI ^ 2 * MyS.E / Lambday ^ 2
            MyCalc.Add_FractionTwoByOne("F", "ex", GREEK_PI, "", "2", "E", "", "", "m", "1x", "2", Math.Round(FExx, MyI.RoundF), MyI.UnitFy)
            MyCalc.Add_FractionTwoByOne("F", "ey", GREEK_PI, "", "2", "E", "", "", "m", "1y", "2", Math.Round(FEyy, MyI.RoundF), MyI.UnitFy)
            ' Polar radius term ro^2 is taken as rx^2 + ry^2, with no shear-centre offset added.
            Dim rr As Double = MyS.rX ^ 2 + MyS.rY ^ 2
            ' Numerator and denominator are the same expression, so omega is always 1 here, as the
            ' report line states.
            Dim omega As Double = (MyS.rX ^ 2 + MyS.rY ^ 2) / rr
            MyCalc.Add_TwoParameterAdd("ro^2", "", "rx^2", "", "ry^2", "", Math.Round(rr, MyI.RoundDX), "")
            MyCalc.Add_SimpleEqual(GREEK_omega, "", "1", " only sections with shear center at 0, 0 considered for now")
            Dim FeTorsion As Double
            Dim FeFlexu As Double
            ' FeT is used as the shear modulus G in the G J term of the torsional buckling stress
            ' below.
            Dim FeT As Double = MyS.E * 11.5 / 29
            Select Case MyS.Type
                Case 0, 2 'WSection
                    ' Torsional buckling stress Fez combines warping resistance (Cw over the
                    ' unbraced length Lb squared) and St. Venant torsion (G J), divided by A ro^2.
                    FeTorsion = (Math.PI ^ 2 * MyS.E * MyS.Cw / (MyB.Lb * MyI.ConvLD) ^ 2 + FeT * MyS.J) / (MyS.A * rr)
                    MyCalc.Add_SimpleEqual("F", "ez", "(" & GREEK_PI & "^2 E Cw/Lb^2 + G J)/(A ro^2) = " & Math.Round(FeTorsion, MyI.RoundF), MyI.UnitFy)
                    FeFlexu = Math.Min(FExx, FEyy)
                    MyCalc.Add_TwoParameterMinComma("F", "e", "F", "ex", "F", "ey", Math.Round(FeFlexu, MyI.RoundF), MyI.UnitFy)
                    ' For types 0 and 2 the result is the smallest of Fex, Fey and Fez, reported
                    ' in two min steps.
                    FeFlexu = Math.Min(FeFlexu, FeTorsion)
                    MyCalc.Add_TwoParameterMinComma("F", "e", "F", "e", "F", "ez", Math.Round(FeFlexu, MyI.RoundF), MyI.UnitFy)
                ' Types 1, 5, 6 and 7 consider flexural buckling only; no torsional term is
                ' computed for them.
                Case 1, 5, 6, 7 'CSection
                    FeFlexu = Math.Min(FExx, FEyy)
                    MyCalc.Add_TwoParameterMinComma("F", "e", "F", "ex", "F", "ey", Math.Round(FeFlexu, MyI.RoundF), MyI.UnitFy)
                Case 3 '3-D :Monosymmetric Area
                    FeTorsion = (Math.PI ^ 2 * MyS.E * MyS.Cw / (MyB.Lb * MyI.ConvLD) ^ 2 + FeT * MyS.J) / (MyS.A * rr)
                    ' With omega equal to 1 this expression reduces to the smaller of Fey and Fez,
                    ' for example Fey = 200 and Fez = 300 give 250 (1 - 0.2) = 200.
                    Dim FPrime As Double = (FEyy + FeTorsion) / (2 * omega) * (1 - Math.Sqrt(1 - 4 * FEyy * FeTorsion * omega / (FEyy + FeTorsion) ^ 2))
                    MyCalc.Add_SimpleEqual("F", "eyz", "((Fey + Fez) / (2 omega))(1 - Sqrt(1 - 4 Fey Fez  omega / (Fey + Fez) ^ 2))" & Math.Round(FPrime, MyI.RoundF), MyI.UnitFy)
                    ' Type 3 compares the x-axis flexural value against the combined y-torsional
                    ' value Feyz.
                    FeFlexu = Math.Min(FExx, FPrime)
                    MyCalc.Add_TwoParameterMinComma("F", "e", "F", "ex", "F", "eyz", Math.Round(FeFlexu, MyI.RoundF), MyI.UnitFy)
            End Select
            Return FeFlexu
        End Function
        ''' <summary>
        ''' Returns the factored moment resistance Mr about x. Types 0 and 3 use the
        ''' lateral-torsional buckling moment Mu; types 1 and 2 use class-based plastic, yield or
        ''' reduced-stress capacity; types 5 and 6 always use 0.9 Mpx. Any other type code, or a
        ''' class outside 1 to 4, returns zero.
        ''' </summary>
        Function CSA_S16_19_Mrx(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef IsClass As Integer, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result) As Double
            Dim Lambday As Double = MyB.Ly * MyB.Ky * MyI.ConvLD / MyS.rY
            ' Plastic moment Mpx uses the plastic modulus Zxx and yield moment Myx uses the
            ' elastic modulus Sxx, both converted to report moment units.
            Dim Mpx As Double = MyS.Zxx * MyS.Fy * MyI.ConvFY * MyI.ConvDX
            Dim Myx As Double = MyS.Sxx * MyS.Fy * MyI.ConvFY * MyI.ConvDX
            Dim Mr As Double
            MyCalc.Add_TwoParameterMultiply("M", "px", "Z", "xx", "f", "y", Math.Round(Mpx, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_TwoParameterMultiply("M", "yx", "S", "xx", "f", "y", Math.Round(Myx, MyI.RoundM), MyI.UnitM)
            Dim Lx As Double = MyB.Lx * MyB.Kx * MyI.ConvLD
            MyCalc.Add_TwoParameterMultiply("L", "x", "k", "x", "L", "x", Math.Round(Lx, MyI.RoundDX), MyI.UnitD)
            ' Gs and Es are converted stresses used only in the Mu formula; the report shows G
            ' before conversion.
            Dim Gs As Double = MyS.E / 2.6 * MyI.ConvFY
            Dim Es As Double = MyS.E * MyI.ConvFY
            MyCalc.Add_SimpleEqual("G", "s", Math.Round(MyS.E / 2.6, MyI.RoundF), MyI.UnitFy)
            Dim Mu As Double
            Select Case MyS.Type
                Case 0, 3
                    ' Elastic lateral-torsional buckling moment over unbraced length Lb, with the
                    ' moment gradient factor taken as 1 even though the report label shows omega.
                    Mu = 1 * Math.PI / (MyB.Lb * MyI.ConvLD) * Math.Sqrt(Es * MyS.Iyy * Gs * MyS.J + (Math.PI * Es / (MyB.Lb * MyI.ConvLD)) ^ 2 * MyS.Iyy * MyS.Cw)
                    ' Mu is brought into moment units here so it can be compared directly with Mpx
                    ' and Myx.
                    Mu *= MyI.ConvDX
                    MyCalc.Add_SimpleEqual("M", "u", "(" & GREEK_omega & " " & GREEK_PI & "/Lb) [Es Iyy G J + (" & GREEK_PI & " Es/Lb)^ 2 Iyy Cw]^0.5 =", Math.Round(Mu, MyI.RoundM) & MyI.UnitM)
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            ' Above 0.67 Mpx the inelastic formula applies. For Mu = Mpx it gives
                            ' 1.035 (1 - 0.28) Mpx, about 0.745 Mpx; for Mu = 3 Mpx it gives about
                            ' 0.938 Mpx, which the cap below lowers to 0.9 Mpx.
                            If Mu > 0.67 * Mpx Then
                                MyCalc.Add_SimpleText("Mu greater than 0.67 MPx")
                                Mr = 1.035 * Mpx * (1 - 0.28 * Mpx / Mu)
                                MyCalc.Add_SimpleEqual("M", "rx", "0.9 1.15 Mpx (1 - 0.28 Mpx/Mu) = ", Math.Round(Mr, MyI.RoundM) & MyI.UnitM)
                                Mr = Math.Min(Mr, 0.9 * Mpx)
                                MyCalc.Add_TwoParameterMinComma("M", "rx", "M", "rx", "0.9 M", "px", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            Else
                                ' Below the 0.67 threshold the elastic buckling moment governs
                                ' directly with resistance factor 0.9.
                                Mr = 0.9 * Mu
                                MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "u", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            End If
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            ' Class 3 repeats the class 1-2 logic with Myx in place of Mpx, since
                            ' only elastic capacity is counted.
                            If Mu > 0.67 * Myx Then
                                MyCalc.Add_SimpleText("Mu greater than 0.67 Myx")
                                Mr = 1.035 * Myx * (1 - 0.28 * Myx / Mu)
                                MyCalc.Add_SimpleEqual("M", "rx", "0.9 1.15 Myx (1 - 0.28 Myx/Mu) = ", Math.Round(Mr, MyI.RoundM) & MyI.UnitM)
                                Mr = Math.Min(Mr, 0.9 * Myx)
                                MyCalc.Add_TwoParameterMinComma("M", "rx", "M", "rx", "0.9 M", "yx", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            Else
                                Mr = 0.9 * Mu
                                MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "u", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            End If
                        ' Class 4 uses the same Myx-based formulas as class 3 in this branch.
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            If Mu > 0.67 * Myx Then
                                MyCalc.Add_SimpleText("Mu greater than 0.67 Myx")
                                Mr = 1.035 * Myx * (1 - 0.28 * Myx / Mu)
                                MyCalc.Add_SimpleEqual("M", "rx", "0.9 1.15 Myx (1 - 0.28 Myx/Mu) = ", Math.Round(Mr, MyI.RoundM) & MyI.UnitM)
                                Mr = Math.Min(Mr, 0.9 * Myx)
                                MyCalc.Add_TwoParameterMinComma("M", "rx", "M", "rx", "0.9 M", "yx", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            Else
                                Mr = 0.9 * Mu
                                MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "u", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                            End If
                    End Select
                Case 1
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            Mr = 0.9 * Mpx
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "px", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            Mr = 0.9 * Myx
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "yx", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            ' Reduced yield stress from the thickness to diameter ratio, always
                            ' computed in MPa, for example tP = 10 and D = 300 give 2200.
                            Dim fyePrime As Double = 66000 * MyS.tP / MyS.D
                            MyCalc.Add_TwoParameterFraction("f", "ye", "66000 t", "p", "D", "", Math.Round(fyePrime, 3), "MPa")
                            ' For unit systems other than 2 the MPa value is rescaled by the ratio
                            ' of the UnitConvert fc entries so it matches Fy units before the
                            ' moment is formed.
                            If MyI.UnitSystem <> 2 Then
                                'convert to fy FYPrime
                                fyePrime *= ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(1).fc
                                MyCalc.Add_SimpleEqual("f", "ye", Math.Round(fyePrime, MyI.RoundF), MyI.UnitFy)
                            End If
                            ' Class 4 capacity uses the elastic modulus with the reduced stress in
                            ' place of Fy.
                            Mr = 0.9 * MyS.Sxx * fyePrime * MyI.ConvFY * MyI.ConvDX
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9 S", "xx", "f", "ye", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                    End Select
                ' Type 2 follows exactly the same class rules as type 1, including the
                ' diameter-based reduced stress for class 4.
                Case 2 'RectHSS
                    Select Case IsClass
                        Case 1, 2
                            MyCalc.Add_SimpleText("Class 1-2 section")
                            Mr = 0.9 * Mpx
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "px", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                        Case 3
                            MyCalc.Add_SimpleText("Class 3 section")
                            Mr = 0.9 * Myx
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "yx", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                        Case 4
                            MyCalc.Add_SimpleText("Class 4 section")
                            Dim fyePrime As Double = 66000 * MyS.tP / MyS.D
                            MyCalc.Add_TwoParameterFraction("f", "ye", "66000 t", "p", "D", "", Math.Round(fyePrime, 3), "MPa")
                            If MyI.UnitSystem <> 2 Then
                                'convert to fy FYPrime
                                fyePrime *= ModMain.UnitConvert(MyI.UnitSystem - 1).fc / ModMain.UnitConvert(1).fc
                                MyCalc.Add_SimpleEqual("f", "ye", Math.Round(fyePrime, MyI.RoundF), MyI.UnitFy)
                            End If
                            Mr = 0.9 * MyS.Sxx * fyePrime * MyI.ConvFY * MyI.ConvDX
                            MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9 S", "xx", "f", "ye", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
                    End Select
                ' Types 5 and 6 ignore both class and lateral buckling and take full plastic
                ' capacity.
                Case 5, 6
                    Mr = 0.9 * Mpx
                    MyCalc.Add_TwoParameterMultiply("M", "rx", "0.9", "", "M", "px", Math.Round(Mr, MyI.RoundM), MyI.UnitM)
            End Select
            ' Mr is never assigned on unmatched type or class combinations, so it keeps its
            ' default of zero.
            Return Mr
        End Function
    End Class
End Module
