' Checks steel members: a combined axial-plus-bending utilisation, buckling-curve selection,
' flexural buckling resistance about both axes, whether a lateral-torsional buckling (LTB) check
' is needed, LTB slenderness, a limiting slenderness and a buckling strength interpolated across
' steel grades. Every reporting method appends its symbolic and numeric rows to the shared MyCalc
' result in call order, so the order of calls fixes the order of the printed calculation.
' ProjectInformation (MyI) supplies the unit system, unit labels and rounding digits used in the
' conversions and the report. HK2021_Design_CompressionBuckling_NbRd calls
' HK2021_ReturnBucklingCurve once per axis and feeds each curve index into the imperfection-factor
' lookup.
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_Eurocode7_DA1
Imports HelixPile.MOD_Eurocode7
Imports HelixPile.MOD_BeamEquations
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator


        ''' <summary>
        ''' Returns |Ned|/Nrk + mmxx·|Mxx|/MxRK + mmyy·|Myy|/MyRK. It also writes, through ByRef,
        ''' the residual capacity of each action that would bring the sum to exactly 1 with the
        ''' other two held fixed. Example: Ned=100, Nrk=400, mmxx=1, Mxx=20, MxRK=100, mmyy=1,
        ''' Myy=5, MyRK=50 gives 0.25+0.2+0.1=0.55, MxDES=(1−0.25−0.1)·100=65,
        ''' MyDES=(1−0.25−0.2)·50=27.5 and FCAPdes=(1−0.2−0.1)·400=280.
        ''' </summary>
        Private Function HK2021_CombinedCheck_General_1(ByRef Ned As Double, ByRef Nrk As Double, ByRef mmxx As Double, ByRef Mxx As Double, ByRef MxRK As Double, ByRef mmyy As Double, ByRef Myy As Double, ByRef MyRK As Double, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef MxDES As Double, ByRef MyDES As Double, ByRef FCAPdes As Double, ByRef Fy As Double, ByRef WelXX As Double, ByRef WelYY As Double) As Double
            ' Any runtime error jumps to L0 and keeps the values assigned so far. Zero
            ' denominators do not trip this handler, because Double division yields Infinity or
            ' NaN instead of throwing.
            On Error GoTo L0
            ' Preset so that a failure before the real ratio is assigned returns 100, far above
            ' the unity limit that the residual capacities below are measured against.
            HK2021_CombinedCheck_General_1 = 100.0
            HK2021_CombinedCheck_General_1 = Math.Abs(Ned) / Nrk + mmxx * Math.Abs(Mxx) / MxRK + mmyy * Math.Abs(Myy) / MyRK

            ' Solves the interaction sum = 1 for Mxx. The clamp on the next line turns a negative
            ' result into 0 when axial force and weak-axis bending already use up the whole ratio.
            MxDES = (1 - Math.Abs(Ned) / Nrk - mmyy * Math.Abs(Myy) / MyRK) * MxRK / mmxx
            MxDES = Math.Max(MxDES, 0)
            MyDES = (1 - Math.Abs(Ned) / Nrk - mmxx * Math.Abs(Mxx) / MxRK) * MyRK / mmyy
            MyDES = Math.Max(MyDES, 0)
            ' FCAPdes is handed back only through ByRef and is not written to the report.
            FCAPdes = (1 - mmxx * Math.Abs(Mxx) / MxRK - mmyy * Math.Abs(Myy) / MyRK) * Nrk
            FCAPdes = Math.Max(FCAPdes, 0)

            ' Equation 6.12
            Dim fractionF1_MK(2) As String
            ' Each array holds the parallel pieces of one fraction: symbol, subscript, units and
            ' extras. Index i of every array describes the same factor, so all arrays in a group
            ' must have the same length.
            Dim txtNominator_1() As String = {"F"}
            Dim txtPostFix_1() As String = {"c"}
            Dim txtUnitNo_1() As String = {""}
            Dim txtDenominatorSuffix_1() As String = {""}
            Dim txtUnitDeno_1() As String = {""}
            Dim txtDenominator_1() As String = {"P"}
            Dim txtDenominatorPostFix_1() As String = {"c"}
            Dim txtDenominatorExtra_1() As String = {""}

            ' The first term gets no leading operator; the next two are prefixed with " + " so the
            ' three strings join into one sum.
            fractionF1_MK(0) = MyCalc.Return_FractionGeneric("", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)


            ' Two entries per array make the term print as a product of two symbols over a product
            ' of two symbols.
            txtNominator_1 = {"m", "M"}
            txtPostFix_1 = {"x", "xx"}
            txtUnitNo_1 = {"", ""}
            txtDenominatorSuffix_1 = {"", ""}
            txtUnitDeno_1 = {"", ""}
            txtDenominator_1 = {"p", "W"}
            txtDenominatorPostFix_1 = {"y", "el.x"}
            txtDenominatorExtra_1 = {"", ""}

            fractionF1_MK(1) = MyCalc.Return_FractionGeneric(" + ", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)

            txtNominator_1 = {"m", "M"}
            txtPostFix_1 = {"y", "yy"}
            txtUnitNo_1 = {"", ""}
            txtDenominatorSuffix_1 = {"", ""}
            txtUnitDeno_1 = {"", ""}
            txtDenominator_1 = {"p", "W"}
            txtDenominatorPostFix_1 = {"y", "el.y"}
            txtDenominatorExtra_1 = {"", ""}

            fractionF1_MK(2) = MyCalc.Return_FractionGeneric(" + ", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)


            ' Writes the symbolic form of the check together with the ratio rounded to three
            ' decimals.
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", fractionF1_MK, Math.Round(HK2021_CombinedCheck_General_1, 3), " eq. 6.12 pg 61")

            '--------------------------------------------------------------------------
            txtNominator_1 = {Math.Round(Ned, MyI.RoundF) & MyI.UnitF}
            txtPostFix_1 = {""}
            txtUnitNo_1 = {""}
            txtDenominatorSuffix_1 = {""}

            ' The axial term shows Ned and Nrk, rounded with the force digits and suffixed with
            ' the force unit.
            txtDenominator_1 = {Math.Round(Nrk, MyI.RoundF) & MyI.UnitF, " "}
            txtDenominatorPostFix_1 = {""}
            txtUnitDeno_1 = {""}
            txtDenominatorExtra_1 = {""}

            fractionF1_MK(0) = MyCalc.Return_FractionGeneric("", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)

            ' Array literals mix numbers and strings, so the rounded coefficient is turned into
            ' its string form when the array is built.
            txtNominator_1 = {Math.Round(mmxx, 3), Math.Round(Mxx, MyI.RoundM) & MyI.UnitM}
            txtPostFix_1 = {""}
            txtUnitNo_1 = {""}
            txtDenominatorSuffix_1 = {""}

            ' The report shows the strong-axis moment capacity as Fy times WelXX. The ratio itself
            ' uses MxRK as passed, so the printed and computed values agree only when the caller
            ' built MxRK that way.
            txtDenominator_1 = {Math.Round(Fy, 3) & MyI.UnitFy, Math.Round(WelXX, MyI.RoundSX) & MyI.UnitSxx}
            txtDenominatorPostFix_1 = {""}
            txtUnitDeno_1 = {""}
            txtDenominatorExtra_1 = {""}

            fractionF1_MK(1) = MyCalc.Return_FractionGeneric(" + ", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)

            txtNominator_1 = {Math.Round(mmyy, 3), Math.Round(Myy, MyI.RoundM) & MyI.UnitM}
            txtPostFix_1 = {""}
            txtUnitNo_1 = {""}
            txtDenominatorSuffix_1 = {""}
            txtDenominator_1 = {Math.Round(Fy, 3) & MyI.UnitFy, Math.Round(WelYY, MyI.RoundSX) & MyI.UnitSxx}
            txtDenominatorPostFix_1 = {""}
            txtUnitDeno_1 = {""}
            txtDenominatorExtra_1 = {""}

            fractionF1_MK(2) = MyCalc.Return_FractionGeneric(" + ", "", txtUnitNo_1, txtNominator_1, txtPostFix_1, txtDenominatorSuffix_1, txtUnitDeno_1, txtDenominator_1, txtDenominatorPostFix_1, txtDenominatorExtra_1)


            ' Numeric version of the same equation, followed by the two residual moment
            ' capacities.
            MyCalc.Add_GenericEquations("RAT", "1", fractionF1_MK, Math.Round(HK2021_CombinedCheck_General_1, 3), " Eq. 6.12 pg. 61")
            MyCalc.Add_SimpleEqual("Strong axis moment capacity from above M", "x.cap.1", Math.Round(MxDES, MyI.RoundM), MyI.UnitM)
            MyCalc.Add_SimpleEqual("Weak axis moment capacity from above M", "y.cap.1", Math.Round(MyDES, MyI.RoundM), MyI.UnitM)


' Both normal completion and the error jump end here.
L0:
        End Function

        ''' <summary>
        ''' Returns an index 0–4 into {"a0","a","b","c","d"}, starting from 1. It branches first on
        ''' S.Type, then on welded versus rolled, then on axis and flange thickness. A name
        ''' beginning with "H" moves a rolled section one curve worse. Any S.Type outside 0–3 keeps
        ''' curve 1.
        ''' </summary>
        Private Function HK2021_ReturnBucklingCurve(ByRef S As SteelBeam, ByRef MyFY As Double, isWeakAxis As Boolean, ByRef MyI As ProjectInformation, ByRef MyCalc As MyXML_Result, ByRef IsWelded As Boolean, ByRef IsColdFormed As Boolean) As Integer
            Dim MyBU As Integer = 1
            Dim GR34, GR35 As Double
            ' Thickness limits in the reference unit system (2). Other systems scale them by the
            ' ratio of the two UnitConvert Dx factors, so they can be compared with S.tf in its
            ' own unit.
            GR34 = 4.0
            GR35 = 10.0
            Dim txtGR() As String = {"a0", "a", "b", "c", "d"}
            Dim E As Double
            If MyI.UnitSystem <> 2 Then
                E = UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                GR34 *= E
                GR35 *= E
            End If
            MyCalc.Add_SimpleText("Determine buckling curve according to table 23:")

            ' Type 0 goes through the welded/axis/thickness tree. Types 1 and 2 depend only on
            ' cold forming, and type 3 always gets curve 3.
            Select Case S.Type
                Case 0
                    Select Case IsWelded
                        Case False
                            Select Case isWeakAxis
                                Case False
                                    '--Rolled
                                    '-------------------------------------------------------------------------------------------------


                                    MyCalc.Add_SimpleText("Examine strong axis buckling curve rolled section:")

                                    ' For rolled I and H-sections the buckling curve depends on the
                                    ' flange thickness t f and the axis on which buckling occurs.
                                    If S.tf <= GR34 Then
                                        ' Rolled strong axis, thin flange: curve 1, or 2 when the
                                        ' name starts with "H".
                                        MyBU = 1
                                        ' StartsWith is case-sensitive, so a name beginning with a
                                        ' lowercase "h" keeps the lower curve.
                                        If S.Section.StartsWith("H") Then
                                            MyCalc.Add_SimpleText("Based on name section is classified as H")
                                            MyBU = 2
                                        End If

                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(GR35, MyI.RoundDX))
                                    Else

                                        ' Rolled strong axis, thicker flange: curve 2, or 3 for an
                                        ' H name.
                                        MyBU = 2


                                        If S.Section.StartsWith("H") Then
                                            MyCalc.Add_SimpleText("Based on name section is classified as H")
                                            MyBU = 3
                                        End If
                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(GR35, MyI.RoundDX))
                                    End If

                                Case True
                                    '-------------------------------------------------------------------------------------------------
                                    ' Rolled
                                    MyCalc.Add_SimpleText("Examine weak axis buckling curve rolled section:")

                                    If S.tf <= GR34 Then
                                        ' Rolled weak axis is one curve worse than the strong
                                        ' axis: 2 or 3 for a thin flange, 3 or 4 for a thick one.
                                        MyBU = 2


                                        If S.Section.StartsWith("H") Then
                                            MyCalc.Add_SimpleText("Based on name section is classified as H")
                                            MyBU = 3
                                        End If

                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(GR34, MyI.RoundDX))
                                    Else

                                        MyBU = 3


                                        If S.Section.StartsWith("H") Then
                                            MyCalc.Add_SimpleText("Based on name section is classified as H")
                                            MyBU = 4
                                        End If

                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(GR34, MyI.RoundDX))

                                    End If

                            End Select
                        Case True
                            '-------------------------------------------------------------------------------------------------
                            ' Built up section
                            '-------------------------------------------------------------------------------------------------

                            Select Case isWeakAxis
                                Case False

                                    MyCalc.Add_SimpleText("Examine strong axis buckling curve welded section:")
                                    ' Welded sections ignore the section name: strong axis uses 2
                                    ' (thin) or 3 (thick), weak axis uses 3 or 4.
                                    If S.tf <= GR34 Then
                                        MyBU = 2


                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(GR35, MyI.RoundDX))
                                    Else
                                        MyBU = 3


                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(GR35, MyI.RoundDX))
                                    End If
                                Case True

                                    MyCalc.Add_SimpleText("Examine weak axis buckling curve welded section:")
                                    If S.tf <= GR34 Then
                                        MyBU = 3


                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " smaller equal to " & Math.Round(GR34, MyI.RoundDX))
                                    Else
                                        MyBU = 4


                                        MyCalc.Add_SimpleEqual("t", "f", Math.Round(S.tf, MyI.RoundDX), MyI.UnitD & " greater than " & Math.Round(GR34, MyI.RoundDX))

                                    End If

                            End Select
                    End Select
                    '-------------------------------------------------------------------------------------------------
                Case 2
                    '-------------------------------------------------------------------------------------------------
                    If IsColdFormed = True Then
                        ' Type 2 uses curve 3 when cold-formed and curve 1 otherwise; type 1 below
                        ' applies the same rule.
                        MyBU = 3
                    Else
                        MyBU = 1
                    End If

                Case 1
                    If IsColdFormed = True Then
                        MyBU = 3
                    Else
                        MyBU = 1
                    End If

                Case 3
                    MyBU = 3
            End Select

            ' The label comes from indexing txtGR, e.g. 2 gives "b", so MyBU must stay within 0–4.
            MyCalc.Add_SimpleText("Selected buckling curve " & txtGR(MyBU))

            Return MyBU
        End Function
        ''' <summary>
        ''' Computes flexural buckling resistance about both axes and returns the smaller.
        ''' Slenderness, reduction factors and both resistances go back through ByRef. NbRX pairs
        ''' with XyC (strong axis, reported as N bRY) and NbRY pairs with XzC (weak axis, reported
        ''' as N bRZ). Example with ConvFY=1, A=1000, fy=275, γM1=1, XyC=0.8, XzC=0.5: NbRX=220000
        ''' and NbRY=137500, so 137500 is returned.
        ''' </summary>
        Private Function HK2021_Design_CompressionBuckling_NbRd(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef Ned As Double, ByRef MyFY As Double, ByRef MyI As ProjectInformation, ByRef GammaM1 As Double, ByRef NbRX As Double, ByRef NbRY As Double, ByRef LamdaYC As Double, ByRef LamdaZC As Double, ByRef XyC As Double, ByRef XzC As Double, ByRef MyCalc As MyXML_Result, ByRef OptIsWelded As Boolean, ByRef IsColdFormed As Boolean) As Double
            Dim MyDSAL As Integer
            ' The strong axis is evaluated first, so its curve text comes before the weak-axis
            ' text in the report.
            MyDSAL = HK2021_ReturnBucklingCurve(S, MyFY, False, MyI, MyCalc, OptIsWelded, IsColdFormed) ' Strong axis buckling curve
            Dim MyDSAW As Integer
            MyDSAW = HK2021_ReturnBucklingCurve(S, MyFY, True, MyI, MyCalc, OptIsWelded, IsColdFormed) ' Weak axis buckling curve
            Dim AlphaY, AlphaZ As Double
            AlphaY = EC3_ReturnImperfectionFactor_Alpha(MyDSAL)
            MyCalc.Add_SimpleEqual("Based on buckling curve in strong axis imperfection factor " & GREEK_ALPHA, "y", Math.Round(AlphaY, 3), "")
            AlphaZ = EC3_ReturnImperfectionFactor_Alpha(MyDSAW)
            MyCalc.Add_SimpleEqual("Based on buckling curve in weak axis imperfection factor " & GREEK_ALPHA, "z", Math.Round(AlphaZ, 3), "")
            Dim PhiY, PhiZ As Double

            ' Flexural buckling


            Dim l_YY, l_ZZ As Double

            ' Effective length = member length × effective-length factor. The strong axis pairs
            ' Lx·Kx with Ixx and rX; the weak axis pairs Ly·Ky with Iyy and rY.
            l_YY = B.Lx * B.Kx
            l_ZZ = B.Ly * B.Ky

            ' Only MyCalc receives anything from these two calls; nothing they return enters the
            ' resistance below.
            Euler_Buckling_Load(S.E, S.Ixx, l_YY, MyI, MyCalc, "crY", "Y", "yy", "N")
            Euler_Buckling_Load(S.E, S.Iyy, l_ZZ, MyI, MyCalc, "crZ", "z", "zz", "N")

            Dim RES_LamdaY, RES_LamdaZ As Double
            ' A single Lamda1 from E and fy serves both axes.
            Dim Lamda1 As Double = EC3_Compression_FlexuralBuckling_Lamda1(S.E, MyFY, MyI, MyCalc)


            RES_LamdaY = EC3_Compression_Bucling_LamdaDash(S.A, l_YY, S.rX, Lamda1, MyI, MyCalc, "yc")
            RES_LamdaZ = EC3_Compression_Bucling_LamdaDash(S.A, l_ZZ, S.rY, Lamda1, MyI, MyCalc, "zc")

            LamdaYC = RES_LamdaY
            LamdaZC = RES_LamdaZ

            PhiY = EC3_Compression_Buckling_PHIfactor(AlphaY, RES_LamdaY, MyCalc, "yc")
            PhiZ = EC3_Compression_Buckling_PHIfactor(AlphaZ, RES_LamdaZ, MyCalc, "zc")


            XyC = EC3_Compression_Bucling_Xfactor(PhiY, RES_LamdaY, MyCalc, "yC")
            ' Capping each reduction factor at 1 keeps each resistance at or below
            ' A·fy·ConvFY/γM1.
            XyC = Math.Min(XyC, 1)
            XzC = EC3_Compression_Bucling_Xfactor(PhiZ, RES_LamdaZ, MyCalc, "zC")
            XzC = Math.Min(XzC, 1)


            NbRX = XyC * S.A * MyFY * MyI.ConvFY / GammaM1
            NbRY = XzC * S.A * MyFY * MyI.ConvFY / GammaM1


            MyCalc.Add_FractionTwoByOneExtended("N", "bRY", "A X", "yC", "", "F", "y", "", GREEK_GAMMA, "M1", "", Math.Round(NbRX, MyI.RoundF), MyI.UnitF, Math.Round(XyC * S.A, MyI.RoundA), 1.0#, 1.0#, Math.Round(MyFY, MyI.RoundF), 1.0#, Math.Round(GammaM1, 3))


            MyCalc.Add_FractionTwoByOneExtended("N", "bRZ", "A X", "zC", "", "F", "y", "", GREEK_GAMMA, "M1", "", Math.Round(NbRY, MyI.RoundF), MyI.UnitF, Math.Round(XzC * S.A, MyI.RoundA), 1.0#, 1.0#, Math.Round(MyFY, MyI.RoundF), 1.0#, Math.Round(GammaM1, 3))

            ' The lower of the two axis resistances governs.
            Return Math.Min(NbRX, NbRY)

        End Function


        ''' <summary>
        ''' Decides whether an LTB check is needed. Types 0 and 3 need one whenever the strong-axis
        ''' moment is non-zero. Type 2 compares Le/ry with a limit read from the D/bf table below.
        ''' Type 1, any other type and every path that does not assign a value return the Boolean
        ''' default False.
        ''' </summary>
        Private Function HK2021_LTBCheckRequired(ByRef S As SteelBeam, ByRef MyCalc As MyXML_Result, ByRef Mxx As Double, ByRef Myy As Double, ByRef Leff As Double, ByRef MyI As ProjectInformation, fy As Double) As Boolean
            MyCalc.Add_SimpleText("Examine if LTB checks are required according to 4.3.6.1:")
            Select Case S.Type
                Case 0
                    ' In a single-line If, the statements after Then joined by colons all belong
                    ' to the If, so both the message and the Return run only when Mxx is non-zero.
                    If Mxx <> 0 Then MyCalc.Add_SimpleText("Strong axis moment is present, LTB check required for I or H beam") : Return True
                Case 3
                    If Mxx <> 0 Then MyCalc.Add_SimpleText("Strong axis moment is present, LTB check required for channels") : Return True
                Case 2

                    '------------------------------------------------------------------------
                    ' D/b=Ratio of large axis of H-Section
                    Dim LeRy, RatioDb As Double
                    Dim m As Double
                    Dim mOut As Double
                    Dim gro, Mout2 As Double()
                    HK2021_LTBCheckRequired = False
                    ' When D equals bf the table is skipped and the result stays False.
                    If S.D <> S.bf Then
                        ' Paired tables: Mout2 holds D/bf ratios in ascending order and gro holds
                        ' the matching limit values. Find_VALatX reads the limit at RatioDb into
                        ' mOut. If the lookup fails, nothing is reported and False is returned.
                        gro = {770.0, 770.0, 670.0, 580.0, 550.0, 515.0, 435.0, 410.0, 395.0, 340.0, 275.0, 225.0, 170}
                        Mout2 = {1.0, 1.25, 1.33, 1.4, 1.44, 1.5, 1.67, 1.75, 1.8, 2.0, 2.5, 3.0, 4.0}
                        RatioDb = S.D / S.bf

                        ' ry is multiplied by ConvDX so that it is in the same length unit as Leff
                        ' before dividing.
                        LeRy = Leff / (S.rY * MyI.ConvDX)
                        ' Table 15: Limiting values
                        Dim idx As Integer = 0
                        If Find_VALatX(Mout2, gro, RatioDb, mOut, idx) Then

                            ' 275 is the reference yield strength the table is based on (reported
                            ' as "275 MPa"). It is converted into the project's stress unit for
                            ' other unit systems.
                            Dim Newtablelimit As Double = 275 'fy (in tab lambda0)
                            If MyI.UnitSystem <> 2 Then
                                Newtablelimit *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
                            End If

                            ' Scales the limit by 275/fy. Example: mOut=435 and fy=355 give
                            ' m=435·275/355≈336.97.
                            Dim Fyratio As Double = Newtablelimit / fy
                            m = mOut * Fyratio
                            MyCalc.Add_SimpleEqual("D/B", "f", Math.Round(RatioDb, 3), " ")
                            MyCalc.Add_FractionTwoByOne("Limiting value m", "LeRy", Math.Round(mOut, 1), "", "", "275 MPa", "", "", "f", "y", "", Math.Round(m, 3), " Table 15")

                            ' The comparison is strict, so Le/ry exactly equal to the limit does
                            ' not require the check.
                            If LeRy > m Then
                                HK2021_LTBCheckRequired = True
                                MyCalc.Add_TwoParameterFraction("m", "LeRy", "L", "effective", "r", "y", Math.Round(LeRy, 3), " exceeds limit LTB check required.")

                            Else
                                MyCalc.Add_TwoParameterFraction("m", "LeRy", "L", "effective", "r", "y", Math.Round(LeRy, 3), " below limit LTB check not required.")

                            End If

                        End If

                    End If

                Case 1
                    HK2021_LTBCheckRequired = False

            End Select
        End Function
        ''' <summary>
        ''' Returns the LTB slenderness. A class 1 or 2 section uses a modulus ratio of 1; higher
        ''' classes use ZxEff/Zxx. Types 0 and 3 use the simplified I/H formula, type 2 uses its own
        ''' torsion-based formula, and any other type returns the Double default 0.
        ''' </summary>
        Private Function HK2021_LamdaLT(ByRef S As SteelBeam, ByRef Leff As Double, ByRef MyI As ProjectInformation, ByRef SectionClass As Integer, ByRef ZxEff As Double) As Double
            Dim BetaLT As Double = 0.9
            Dim LeRy As Double = Leff / (S.rY * MyI.ConvDX)
            Dim WlyWpl As Double
            ' For class 1 and 2 sections W_ef,y is taken as W_pl,y
            If SectionClass <= 2 Then
                WlyWpl = 1.0
            Else
                WlyWpl = ZxEff / S.Zxx
            End If

            LeRy = Leff / (S.rY * MyI.ConvDX)
            Dim CLT, fX As Double
            Select Case S.Type
                Case 0, 3
                    ' 4.3.5.3(4) Simplified check for doubly or mono symmetric I 
                    ' or H section  beams
                    fX = S.D / (S.D - 2 * S.k)
                    CLT = 1.0 / ((1.0 + 0.05 * ((LeRy / fX) ^ 2)) ^ 0.25)
                    HK2021_LamdaLT = BetaLT * CLT * LeRy * Math.Sqrt(WlyWpl)

                Case 2
                    ' If Iyy exceeds Ixx the first factor turns negative, A2 turns negative and
                    ' the ^0.5 below yields NaN.
                    Dim A2 As Double = (1.0 - (S.Iyy / S.Ixx)) * (1 - S.J / (2.6 * S.Ixx))
                    Dim Gorfa As Double = ((S.Sxx) ^ 2 * A2 / (S.A * S.J)) ^ 0.5
                    ' Here the modulus ratio sits inside the square root with Gorfa and Le/ry, not
                    ' under a separate square root as in the I/H branch.
                    HK2021_LamdaLT = 2.25 * ((Gorfa * LeRy * WlyWpl) ^ 0.5)

            End Select
        End Function
        ''' <summary>
        ''' Converts fy into the reference unit system (2) and evaluates a fifth-degree polynomial
        ''' with the fixed coefficients below. The result does not depend on the project unit; MyU
        ''' is the unit-system code, and 2 means no conversion.
        ''' </summary>
        Private Function HK2021_LamdaL0(ByRef fy As Double, ByRef MyU As Integer) As Double
            Dim Mfy As Double = fy
            If MyU <> 2 Then
                Mfy *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            Dim Fy0 As Double
            ' Fy0 from table 15
            Dim Dxx As Double = Mfy
            Const A0 As Double = 130.433293727613
            Const A1 As Double = -1.14223914131804
            Const A2 As Double = 0.005930497217881
            Const A3 As Double = -0.000016486969723
            Const A4 As Double = 0.000000023254606
            Const A5 As Double = -0.000000000013101
            Fy0 = A5 * Dxx ^ 5 + A4 * Dxx ^ 4 + A3 * Dxx ^ 3 + A2 * Dxx ^ 2 + A1 * Dxx + A0
            HK2021_LamdaL0 = Fy0
        End Function
        ''' <summary>
        ''' Returns the buckling strength for slenderness Lamda. Fy is converted to the reference
        ''' unit and clamped to the 235–460 grade range. The function then interpolates linearly
        ''' between the strengths that HK2021_Return_Fy_from_Lamda gives for the two neighbouring
        ''' grades and converts the result back into the caller's unit.
        ''' </summary>
        Public Function HK2021_Return_Buckling_Fy(ByRef Lamda As Double, ByRef Fy As Double, ByRef MyI As ProjectInformation) As Double

            Dim Mfy As Double = Fy
            If MyI.UnitSystem <> 2 Then
                Mfy *= UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            End If

            Const ALLOWm235 As Double = 235.0
            Const ALLOWm245 As Double = 245.0
            Const ALLOWm255 As Double = 255.0
            Const ALLOWm265 As Double = 265.0
            Const ALLOWm275 As Double = 275.0
            Const ALLOWm315 As Double = 315.0
            Const ALLOWm325 As Double = 325.0
            Const ALLOWm335 As Double = 335.0
            Const ALLOWm345 As Double = 345.0
            Const ALLOWm355 As Double = 355.0
            Const ALLOWm400 As Double = 400.0
            Const ALLOWm410 As Double = 410.0
            Const ALLOWm430 As Double = 430.0
            Const ALLOWm440 As Double = 440.0
            Const ALLOWm460 As Double = 460.0

            ' Must stay ascending: the clamp tests read the first and last entries, and the
            ' bracket search assumes sorted grades.
            Dim FYARR() As Double = {ALLOWm235, ALLOWm245, ALLOWm255, ALLOWm265, ALLOWm275, ALLOWm315, ALLOWm325, ALLOWm335, ALLOWm345, ALLOWm355, ALLOWm400, ALLOWm410, ALLOWm430, ALLOWm440, ALLOWm460}

            Dim cUB As Integer = FYARR.GetUpperBound(0)
            Dim k As Integer
            Dim k1 As Integer

            Dim FY1, FY2 As Double
            Dim Fy3 As Double

            ' A value exactly equal to 235 also takes this branch and gets the 235 result
            ' directly.
            If Mfy <= FYARR(0) Then
                k = 0
                k1 = 0
                FY1 = HK2021_Return_Fy_from_Lamda(FYARR(k), Lamda)
                ' Below 235 the 235 grade's buckling strength is returned unchanged rather than
                ' extrapolated. The same holds above 460 with the 460 grade.
                Fy3 = FY1

            ElseIf Mfy >= FYARR(cUB) Then
                k = cUB
                k1 = cUB
                FY1 = HK2021_Return_Fy_from_Lamda(FYARR(k), Lamda)
                Fy3 = FY1
            Else
                ' Find_StartPointInX gives the start of the bracket and k1 is the next grade. The
                ' interior branch is reached only when 235 < Mfy < 460, so k1 stays within cUB
                ' whenever k is a bracket start.
                k = Find_StartPointInX(FYARR, Mfy)
                k1 = k + 1

                FY1 = HK2021_Return_Fy_from_Lamda(FYARR(k), Lamda)
                FY2 = HK2021_Return_Fy_from_Lamda(FYARR(k1), Lamda)


                ' Example: Mfy=300 lies between 275 and 315, so Fy3 = FY1 + 25·(FY2−FY1)/40 = FY1
                ' + 0.625·(FY2−FY1). A value exactly on an interior grade reproduces that grade's
                ' strength whichever side brackets it.
                Fy3 = FY1 + (Mfy - FYARR(k)) * (FY2 - FY1) / (FYARR(k1) - FYARR(k))
            End If

            ' The inverse of the factor applied on entry, so the caller gets the result back in
            ' its own stress unit.
            If MyI.UnitSystem <> 2 Then
                Fy3 *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            End If

            Return Fy3

        End Function

    End Class
End Module
