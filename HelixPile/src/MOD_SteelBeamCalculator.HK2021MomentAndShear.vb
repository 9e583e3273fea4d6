' Computes steel-section bending capacities about two axes, shear capacity and shear areas, and
' appends each intermediate value to the MyCalc report as it goes. The two moment functions branch
' on applied shear V against a capacity VCAP. At or below 0.6 VCAP they use the class-dependent
' modulus directly. Above it they reduce that modulus by a factor p = (2V/VCAP − 1)² times Zv, a
' modulus of the shear-carrying part. The shear area functions supply the Av that
' HK2021_Shear_VplRD turns into a capacity, and HK2021_ReductionInMomentCap_DueToShear returns the
' same p factor on its own with the same 0.6 threshold. Each function both returns a number and
' writes report lines, so the order of calls sets the order of the report.
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator

#Region "Shear in members"

#Region "Checks for flexure"


        ''' <summary>
        ''' Design moment about x: chosen modulus × Fy × unit factor / GammaM0. Class 1–2 uses a
        ''' capped plastic modulus, class 3 uses the supplied ZxEFF, and any higher class gives 0.
        ''' The caller passes V and VCAP to select the low or high shear branch.
        ''' </summary>
        Private Function HK2021_Moment_Mb_XX(ByRef S As MOD_SteelBeams.SteelBeam,
                                              ByRef MyFy As Double,
                                              ByRef C As MOD_SteelCodes.Steel_Code,
                                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySectionClass As Integer, ByRef GammaM0 As Double,
                                             ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef subscr As String, subcr2 As String, ByRef ZxEFF As Double, ByRef V As Double, ByRef VCAP As Double) As Double

            Dim UsedMz As Double
            ' Strength and length conversion factors are combined so that modulus × Fy comes out
            ' in the report's moment unit; every branch uses the same factor.
            Dim Concr = MyI.ConvFY * MyI.ConvDX

            ' The boundary is inclusive: V exactly 0.6 VCAP is treated as low shear, so p is only
            ' ever computed for larger V.
            If V <= 0.6 * VCAP Then
                MyCalc.Add_SimpleText("Low shear condition with shear smaller or equal to 0.6 Vcap")
                If MySectionClass <= 2 Then
                    ' The plastic modulus is capped at 1.2 times the elastic modulus; e.g. Sxx =
                    ' 1000, Zxx = 1150 gives min(1200, 1150) = 1150.
                    Dim Zxx As Double = Math.Min(1.2 * S.Sxx, S.Zxx)
                    MyCalc.Add_TwoParameterMinComma("W",
                                                        "plx.c", "1.2 S", "xx",
                                                 "Z", "xx",
                                                 Math.Round(Zxx, MyI.RoundSX),
                                                 MyI.UnitSxx & " Eq. 8.2")
                    ' E.g. modulus 1150, Fy 275, Concr 1, GammaM0 1.0 gives 316250 in the
                    ' project's moment units before rounding.
                    UsedMz = Zxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "plx.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                                  Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.2",
                                  Math.Round(Zxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                ElseIf MySectionClass = 3 Then
                    ' Class 3 uses the effective modulus exactly as supplied, with no 1.2 cap.
                    UsedMz = ZxEFF * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "el.x.eff", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                         Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.4",
                         Math.Round(ZxEFF, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                Else
                    ' Any class above 3 gets zero capacity, and the report marks it as Class 4.
                    UsedMz = 0
                    MyCalc.Add_SimpleEqual("M", subscr & ".x" & subcr2, Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Class 4.")
                End If
            Else
                MyCalc.Add_SimpleText("High shear condition with shear greater than 0.6 Vcap")

                ' E.g. V = 0.8 VCAP gives (1.6 − 1)² = 0.36, and V = VCAP gives 1. Just above the
                ' threshold p is about 0.04, so capacity steps down slightly rather than starting
                ' from zero reduction.
                Dim Pshear As Double = (2 * V / VCAP - 1) ^ 2

                MyCalc.Add_SimpleEqual("p", "", "(2 V/Vcap-1)^0.5= " & Math.Round(Pshear, 3), " Section 8.2.2.2")

                Dim Zv As Double
                ' Zv depends on section type. Any type not listed leaves Zv at 0, so the
                ' high-shear formulas then reduce nothing.
                Select Case S.Type
                    Case eSteelSectionType.I_Symm
                        ' For I_Symm this is twice RectZxx of the web thickness over the depth
                        ' less 2k.
                        Zv = 2.0 * RectZxx(S.tw, S.D - 2.0 * S.k)
                    Case eSteelSectionType.Pipe
                        ' For pipes the shear part's modulus is taken as 0.6 of the full plastic
                        ' modulus.
                        Zv = 0.6 * S.Zxx
                    Case eSteelSectionType.IB, eSteelSectionType.I_asymm
                        Zv = RectZxx(S.tw, S.D - 2.0 * S.tf)
                    Case eSteelSectionType.Box, eSteelSectionType.Tubo
                        Zv = S.Zxx
                End Select
                MyCalc.Add_SimpleEqual("Z", "v", Math.Round(Zv, MyI.RoundSX), MyI.UnitSxx & " for shear area only")

                If MySectionClass <= 2 Then
                    ' Both bounds are reduced: the elastic one by p Zv/1.5 before the 1.2 factor,
                    ' the plastic one by p Zv. E.g. Sxx 1000, Zxx 1150, p 0.36, Zv 300 gives
                    ' min(1113.6, 1042) = 1042.
                    Dim Zxx As Double = Math.Min(1.2 * (S.Sxx - Pshear * Zv / 1.5), S.Zxx - Pshear * Zv)
                    MyCalc.Add_TwoParameterMinComma("W",
                                                        "plx.c", "1.2 Sxx - p Zv/1.5", "",
                                                 "Zxx - p Zv", "",
                                                 Math.Round(Zxx, MyI.RoundSX),
                                                 MyI.UnitSxx & " Eq. 8.7")
                    UsedMz = Zxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "plx.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                    Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.7",
                    Math.Round(Zxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                ElseIf MySectionClass = 3 Then
                    ' Class 3 subtracts p Zv/1.5 from the effective modulus; e.g. ZxEFF 900, p
                    ' 0.36, Zv 300 gives 828.
                    Dim El_Met_Sxx As Double = ZxEFF - Pshear * Zv / 1.5
                    MyCalc.Add_SimpleEqual("W", "el.x.c", "Zx.eff - p Zv/1.5 = " & Math.Round(El_Met_Sxx, MyI.RoundSX), MyI.UnitSxx)

                    UsedMz = El_Met_Sxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "el.x.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                         Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.9",
                         Math.Round(ZxEFF, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                End If
            End If
            ' In the high-shear branch, a class above 3 assigns nothing, so the default 0 is
            ' returned without a report line.
            Return UsedMz

        End Function


        ''' <summary>
        ''' Same flow as the x-axis function, but it uses Syy, Zyy and ZyEFF. The difference lies in
        ''' how Zv is formed for the y axis.
        ''' </summary>
        Private Function HK2021_Moment_Mb_YY(ByRef S As MOD_SteelBeams.SteelBeam,
                                              ByRef MyFy As Double,
                                              ByRef C As MOD_SteelCodes.Steel_Code,
                                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySectionClass As Integer, ByRef GammaM0 As Double,
                                             ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef subscr As String, ByRef subcr2 As String, ByRef ZyEFF As Double, ByRef V As Double, ByRef VCAP As Double) As Double

            Dim UsedMz As Double
            Dim Concr = MyI.ConvFY * MyI.ConvDX

            If V <= 0.6 * VCAP Then
                MyCalc.Add_SimpleText("Low shear condition with shear smaller or equal to 0.6 Vcap")
                If MySectionClass <= 2 Then
                    Dim Zxx As Double = Math.Min(1.2 * S.Syy, S.Zyy)
                    MyCalc.Add_TwoParameterMinComma("W",
                                                        "ply.c", "1.2 S", "yy",
                                                 "Z", "yy",
                                                 Math.Round(Zxx, MyI.RoundSX),
                                                 MyI.UnitSxx & " Eq. 8.2")
                    UsedMz = Zxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".y" & subcr2, "W", "ply.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                                  Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.2",
                                  Math.Round(Zxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                ElseIf MySectionClass = 3 Then
                    UsedMz = ZyEFF * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "el.y.eff", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                         Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.4",
                         Math.Round(ZyEFF, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                Else
                    UsedMz = 0
                    MyCalc.Add_SimpleEqual("M", subscr & ".x" & subcr2, Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Class 4.")
                End If
            Else
                MyCalc.Add_SimpleText("High shear condition with shear greater than 0.6 Vcap")

                ' Same p factor as the x-axis function; e.g. V = 0.7 VCAP gives 0.4² = 0.16.
                Dim Pshear As Double = (2 * V / VCAP - 1) ^ 2
                MyCalc.Add_SimpleEqual("p", "", "(2 V/Vcap-1)^0.5= " & Math.Round(Pshear, 3), " Section 8.2.2.2")
                Dim Zv As Double
                Select Case S.Type
                    Case eSteelSectionType.I_Symm
                        ' For I_Symm the rectangle is web thickness over flange width less 2k,
                        ' doubled.
                        Zv = 2.0 * RectZxx(S.tw, S.bf - 2.0 * S.k)
                    Case eSteelSectionType.Pipe
                        Zv = 0.6 * S.Zxx
                    Case eSteelSectionType.IB
                        ' IB counts two flange rectangles of tf by bf, while I_asymm below counts
                        ' one.
                        Zv = 2.0 * RectZxx(S.tf, S.bf)
                    Case eSteelSectionType.I_asymm
                        Zv = RectZxx(S.tf, S.bf)
                    Case eSteelSectionType.Box, eSteelSectionType.Tubo
                        ' Box and Tubo use the full Zyy, so at p = 1 the plastic bound Zyy − p Zv
                        ' drops to zero.
                        Zv = S.Zyy
                End Select
                MyCalc.Add_SimpleEqual("Z", "v", Math.Round(Zv, MyI.RoundSX), MyI.UnitSxx & " for shear area only")
                If MySectionClass <= 2 Then
                    ' The same two reduced bounds as the x axis, built from the y-axis moduli.
                    Dim Zxx As Double = Math.Min(1.2 * (S.Syy - Pshear * Zv / 1.5), S.Zyy - Pshear * Zv)
                    MyCalc.Add_TwoParameterMinComma("W",
                                                        "ply.c", "1.2 Syy - p Zv/1.5", "",
                                                 "Zyy - p Zv", "",
                                                 Math.Round(Zxx, MyI.RoundSX),
                                                 MyI.UnitSxx & " Eq. 8.7")
                    UsedMz = Zxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "ply.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                  Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.7",
                  Math.Round(Zxx, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))

                ElseIf MySectionClass = 3 Then

                    ' Class 3 reduces the supplied ZyEFF by p Zv/1.5.
                    Dim El_Met_Sxx As Double = ZyEFF - Pshear * Zv / 1.5
                    MyCalc.Add_SimpleEqual("W", "el.y.c", "Zy.eff - p Zv/1.5 = " & Math.Round(El_Met_Sxx, MyI.RoundSX), MyI.UnitSxx)

                    UsedMz = El_Met_Sxx * MyFy * Concr / GammaM0
                    MyCalc.Add_FractionTwoByOneExtended("M", subscr & ".x" & subcr2, "W", "el.y.c", "", "p", "b", "", GREEK_GAMMA, "M0", "",
                         Math.Round(UsedMz, MyI.RoundM), MyI.UnitM & " Eq. 8.9",
                         Math.Round(ZyEFF, MyI.RoundSX), 1, 1, Math.Round(MyFy, MyI.RoundF), 1, Math.Round(GammaM0, 3))
                End If
            End If
            Return UsedMz

        End Function

#End Region

#Region "Shear in members"

        ''' <summary>
        ''' Shear capacity is Av × Fy / √3 with force conversion. Av is expected in the same area
        ''' units the shear area functions return.
        ''' </summary>
        Public Function HK2021_Shear_VplRD(ByRef Av As Double, ByRef MyFy As Double, ByRef C As MOD_SteelCodes.Steel_Code,
                                           ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef SUBsc As String) As Double
            ' Only ConvFY applies here because area × stress is a force; ConvDX is not involved.
            ' E.g. Av 2000, Fy 275 gives 550000 / 1.732 ≈ 317543.
            Dim V As Double = (Av * MyFy * MyI.ConvFY / Math.Sqrt(3.0))
            ' The report shows Av multiplied by 0.57735, which is 1/√3 to five places, so its
            ' factor can differ slightly from the exact divisor used in V.
            MyCalc.Add_TwoParameterMultiply("Shear capacity P", "v." & SUBsc,
                   "0.57735 A", "v" & SUBsc, "F", "y",
                   Math.Round(V, MyI.RoundF), " Sec. 8.1",
                   Math.Round(0.57735 * Av, MyI.RoundA), Math.Round(MyFy, 3))
            Return V

        End Function

        ''' <summary>
        ''' Shear area in the direction the report labels vy, chosen by section type. Types not
        ''' listed return 0 with no report line.
        ''' </summary>
        Public Function HK2021_ShearArea_Avx(ByRef S As MOD_SteelBeams.SteelBeam,
                                            ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim An As Double
            Select Case S.Type
                Case eSteelSectionType.IB
                    ' Both flanges are removed, then a strip of thickness tf and width tw + 2(k −
                    ' tf) is added back. E.g. A 5000, bf 150, tf 10, tw 6, k 15 gives 5000 − 3000
                    ' + 160 = 2160.
                    An = S.A - 2.0 * S.bf * S.tf + (S.tw + 2.0 * (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + 2(k - tf)] tf", "", "",
                                                 Math.Round(S.A, MyI.RoundA),
                                                 Math.Round(2.0 * S.bf * S.tf, MyI.RoundA),
                                                 Math.Round((S.tw + 2.0 * (S.k - S.tf)) * S.tf, MyI.RoundA),
                                                 Math.Round(An, MyI.RoundA), " ")
                    ' The area is never taken below web thickness × T; with tw 6 and T 200 the
                    ' floor is 1200, so 2160 stands.
                    An = Math.Max(An, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Math.Round(An, MyI.RoundA), "")

                Case eSteelSectionType.I_asymm
                    An = S.A - 2.0 * S.bf * S.tf + (S.tw + (S.k - S.tf)) * S.tf
                    MyCalc.Add_ThreeParameterAdd("Section shear area A", "vy", "A", "st", "", "-", "2 bf tf", "", "", "+", "[tw + (k - tf)] tf", "", "",
                                                 Math.Round(S.A, MyI.RoundA),
                                                 Math.Round(2.0 * S.bf * S.tf, MyI.RoundA),
                                                 Math.Round((S.tw + (S.k - S.tf)) * S.tf, MyI.RoundA),
                                                 Math.Round(An, MyI.RoundA), " ")
                    An = Math.Max(An, S.tw * S.T)
                    MyCalc.Add_TwoParameterMultiply("A", "vy", "greater than t", "w", "T", "", Math.Round(An, MyI.RoundA), "")

                Case eSteelSectionType.I_Symm
                    ' Area is split in proportion to depth; e.g. A 3000, D 200, bf 100 gives 2000.
                    ' HK2021_ShearArea_Avy gives 1000 for the same section, so the two shares sum
                    ' to A.
                    An = S.A * S.D / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vy", "D x A", "st", "D + b", "f",
                          Math.Round(An, MyI.RoundA), "")

                ' This Pipe case has a derivation, and the existing comment already notes the two
                ' pipe directions.
                Case eSteelSectionType.Pipe
                    ' Pipe shear area is 0.6 A in this direction. The other direction uses 2 A
                    ' / π.
                    An = 0.6 * S.A
                    MyCalc.Add_TwoParameterMultiply("Pipe section shear area A", "vy", "0.6", "", "A", "st", Math.Round(An, MyI.RoundA), "")

            End Select

            Return An

        End Function

        ''' <summary>
        ''' Shear area in the other direction, using the same section-type cases; types not listed
        ''' return 0.
        ''' </summary>
        Private Function HK2021_ShearArea_Avy(ByRef S As MOD_SteelBeams.SteelBeam,
                                                  ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim An As Double
            Select Case S.Type
                Case eSteelSectionType.IB
                    An = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Math.Round(An, MyI.RoundA), " ")

                Case eSteelSectionType.I_asymm
                    An = S.A - S.T * S.tw
                    MyCalc.Add_TwoParameterSubtract("Shear area A", "vz", "A", "st", "T t", "w", Math.Round(An, MyI.RoundA), " ")

                Case eSteelSectionType.I_Symm
                    ' The width share of the same split used for the other direction.
                    An = S.A * S.bf / (S.bf + S.D)
                    MyCalc.Add_TwoParameterFraction("HS section shear area A", "vz", "D x A", "st", "D + b", "f",
                          Math.Round(An, MyI.RoundA), "")

                Case eSteelSectionType.Pipe
                    ' E.g. A 1000 gives 2000 / π ≈ 636.6.
                    An = 2.0 * S.A / Math.PI
                    MyCalc.Add_TwoParameterMultiply("Pipe section shear area A", "vy", "0.6", "", "A", "st", Math.Round(An, MyI.RoundA), "")
            End Select
            Return An

        End Function


        ''' <summary>
        ''' Returns the p factor on its own, without applying it to any modulus. It is 0 up to and
        ''' including 0.6 VplRD and (2 Ved/VplRD − 1)² above; e.g. Ved = 0.9 VplRD gives 0.64.
        ''' </summary>
        Private Function HK2021_ReductionInMomentCap_DueToShear(ByRef Ved As Double, ByRef VplRD As Double,
                                              ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef subsc As String) As Double

            Dim Pred As Double = 0
            MyCalc.Add_SimpleText("Examine if strength needs to be reduced due to shear forces:")
            If Ved <= 0.6 * VplRD Then
                Pred = 0
                ' At low shear the report line records a zero value.
                MyCalc.Add_TwoParameterMultiply("Shear force V", "ed." & subsc, " smaller than 0.6", "", "P", "v." & subsc, 0, "")
            Else
                Pred = (2 * Ved / VplRD - 1) ^ 2
                MyCalc.Add_ParenthesesTwoParameterFractionMergeParameterParPower("Reduction in steel strength due to shear RED",
                           "v." & subsc, "2 V", "ed." & subsc, "", "P", "v." & subsc, "",
                           "-", "1", "", "2",
                           Math.Round(Pred, 3), " Sec. 4.2.5.3")
            End If

            Return Pred
        End Function

#End Region
#End Region

    End Class

End Module
