' Checks a steel beam-column against allowable stresses and writes each step of the calculation
' both as report rows in an MyXML_Result and as plain text. AREMA_2021_ALLOWABLE_BeamCheck is the
' entry point. It computes the axial and bending stresses and classifies the section. It then gets
' the allowable axial stress through AREMA_2021_Pn, AREMA_2021_Fa_Full and
' AREMA_2021_Fa_GrossSection, and the bending allowables from AREMA_2021_Fb1 and AREMA_2021_Fb2,
' before passing everything to AREMA_2021_SteelCheck. Results are stored on the Beam_Check object
' and in MyResult. Report rows are added in call order, so reordering the calls reorders the
' report. IS800_Check9322_2 is a separate interaction-ratio routine that writes its own symbolic
' and numeric equation rows.
Imports MathNet.Numerics
Partial Module MOD_SteelBeamCalculator
    Partial Public Class SteelBeamCalculator
        ''' <summary>
        ''' Returns the unrounded three-term interaction ratio and writes it to MyCalc twice: first
        ''' with symbols, then with the rounded input values substituted.
        ''' </summary>
        Function IS800_Check9322_2(ByRef Ned As Double, ByRef Pdz As Double, ByRef Ky As Double, ByRef Cmy As Double,
                ByRef Myy As Double, ByRef Mdy As Double, ByRef Kz As Double, ByRef Mxx As Double, ByRef Mdz As Double,
                ByRef MyCalc As MyXML_Result,
                ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Cmz As Double) As Double
            ' Moments enter as absolute values, so their sign never lowers the ratio. Example:
            ' Ned=100, Pdz=400 gives 0.25; Ky=Cmy=1, Myy=-50, Mdy=200 gives 0.6·50/200=0.15;
            ' Kz=Cmz=1, Mxx=120, Mdz=300 gives 0.4; the total is 0.8. A zero capacity gives an
            ' infinite or NaN ratio rather than an exception, because this is Double division.
            Dim CheckValue As Double = Ned / Pdz + 0.6 * Ky * Cmy * Math.Abs(Myy) / Mdy + Kz * Cmz * Math.Abs(Mxx) / Mdz
            '   Here we define a set of variables to write the final Check
            Dim Fraction(2) As String
            Dim topLine(0) As String
            Dim MIDLine(0) As String
            Dim bottomLine(0) As String
            Dim angsymb(0) As String
            Dim topLine1(0) As String
            Dim MIDLine1(0) As String
            Dim bottomLine1(0) As String
            Dim topLine2(0) As String

            ' In the symbolic pass, each array slot holds a symbol letter and the matching MIDLine
            ' slot holds its subscript text. topLine arrays form the numerator and
            ' topLine1/bottomLine1 the denominator.
            topLine(0) = "N"
            MIDLine(0) = "ed"
            topLine1(0) = "P"
            bottomLine1(0) = "dz"

            Fraction(0) = MyCalc.Return_FractionGeneric("", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            ' ReDim without Preserve replaces the array, so text left from the previous fraction
            ' (such as "ed") does not leak into this one. Each moment term gets three numerator
            ' slots and one denominator slot.
            ReDim topLine(2)
            ReDim MIDLine(2)
            ReDim bottomLine(2)
            ReDim angsymb(2)
            topLine(0) = "0.6 k"
            MIDLine(0) = "y"
            topLine(1) = "C"
            MIDLine(1) = "my"

            topLine(2) = "M"
            MIDLine(2) = "yy"

            ReDim topLine1(0)
            ReDim bottomLine1(0)
            ReDim MIDLine1(0)
            ReDim topLine2(0)
            topLine1(0) = "M"
            bottomLine1(0) = "dy"
            ' The leading "+" argument joins this fraction to the one before it, while the first
            ' fraction passes an empty string.
            Fraction(1) = MyCalc.Return_FractionGeneric("+", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            ReDim topLine(2)
            ReDim MIDLine(2)
            ReDim bottomLine(2)
            ReDim angsymb(2)
            topLine(0) = "K"
            MIDLine(0) = "LT"
            topLine(1) = "C"
            MIDLine(1) = "mz"
            topLine(2) = "M"
            MIDLine(2) = "zz"

            ReDim topLine1(0)
            ReDim bottomLine1(0)
            ReDim MIDLine1(0)
            ReDim topLine2(0)
            topLine1(0) = "M"
            bottomLine1(0) = "dz"
            Fraction(2) = MyCalc.Return_FractionGeneric("+", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            ' The ratio is rounded to 3 places only for display; the caller gets the full value.
            MyCalc.Add_GenericEquations("Combined stress check RAT", "1", Fraction, Math.Round(CheckValue, 3), " pg. 71 strong axis check")
            ReDim topLine(0)
            ReDim MIDLine(0)
            ReDim bottomLine(0)
            ReDim angsymb(0)
            ReDim topLine1(0)
            ReDim bottomLine1(0)
            ReDim MIDLine1(0)
            ReDim topLine2(0)
            ' In the numeric pass MIDLine stays empty after the ReDim, so values print without
            ' subscripts, and angsymb is never filled in either pass.
            topLine(0) = Math.Round(Ned, MyI.RoundF) & MyI.UnitF
            topLine1(0) = Math.Round(Pdz, MyI.RoundF) & MyI.UnitF
            Fraction(0) = MyCalc.Return_FractionGeneric("", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            ReDim topLine(2)
            ReDim MIDLine(2)
            ReDim bottomLine(2)
            ReDim angsymb(2)
            topLine(0) = "0.6 " & Math.Round(Ky, 3)
            topLine(1) = Math.Round(Cmy, 3)
            topLine(2) = Math.Round(Myy, MyI.RoundM) & MyI.UnitM
            ReDim topLine1(0)
            ReDim bottomLine1(0)
            ReDim MIDLine1(0)
            ReDim topLine2(0)
            topLine1(0) = Math.Round(Mdy, MyI.RoundM) & MyI.UnitM
            Fraction(1) = MyCalc.Return_FractionGeneric("+", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            ReDim topLine(2)
            ReDim MIDLine(2)
            ReDim bottomLine(2)
            ReDim angsymb(2)
            topLine(0) = Math.Round(Kz, 3)
            topLine(1) = Math.Round(Cmz, 3)
            topLine(2) = Math.Round(Mxx, MyI.RoundM) & MyI.UnitM
            ReDim topLine1(0)
            ReDim bottomLine1(0)
            ReDim MIDLine1(0)
            ReDim topLine2(0)
            topLine1(0) = Math.Round(Mdz, MyI.RoundM) & MyI.UnitM
            Fraction(2) = MyCalc.Return_FractionGeneric("+", "", angsymb, topLine, MIDLine, bottomLine, topLine2, topLine1, bottomLine1, MIDLine1)

            MyCalc.Add_GenericEquations("RAT", "1", Fraction, Math.Round(CheckValue, 3), " ")

            Return CheckValue
        End Function

        ''' <summary>
        ''' Runs the full allowable-stress check and writes the narrative to MyResult. It also sets
        ''' MyB.Pa, Fa, MaX, MaY and StressCheck.
        ''' </summary>
        Sub AREMA_2021_ALLOWABLE_BeamCheck(ByRef MyS As SteelBeam, ByRef MyC As Steel_Code, ByRef MyL As BeamLoad,
                                           ByRef MyB As Beam_Check, ByRef MyResult As String, ByRef MyXML As MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim Eq_Reference As String
            Dim ResultText As String
            Dim MyAllow As Double = 0.55
            Dim fb As Double = 0.55
            ' Live and dead moments are each taken as absolute values before adding, so opposite
            ' signs never cancel.
            Dim Mmax As Double = Math.Abs(MyL.Mx)
            Dim MDL As Double = Math.Abs(MyL.MxDL)
            Dim Myy As Double = Math.Abs(MyL.Myy)
            Dim MyyDL As Double = Math.Abs(MyL.MyDL)
            ' The sign of P carries through: positive N_FAC is treated as compression and negative
            ' as tension by the branch further down.
            Dim N_FAC As Double = MyL.P / MyS.A
            ' Example: Mx=40, MxDL=10, ConvLD=12, Sxx=100 gives (40+10)·12/100 = 6.
            Dim Fbx As Double = (Mmax + MDL) * MyI.ConvLD / MyS.Sxx
            Dim Fby As Double = (Myy + MyyDL) * MyI.ConvLD / MyS.Syy
            Dim STR_CALC As String
            STR_CALC = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(N_FAC, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            ' Each row wraps the text in a single-quoted attribute value of an XML fragment.
            MyXML.MyRow.Add("<row><c><x v='" & STR_CALC & "'/></c></row>")
            STR_CALC = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(Fbx, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & STR_CALC & "'/></c></row>")
            STR_CALC = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(Fby, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyXML.MyRow.Add("<row><c><x v='" & STR_CALC & "'/></c></row>")


            STR_CALC = "SECTION: " & MyS.DES & vbCrLf
            ' Only types 0, 1 and 2 get a wording here. Type 3 is still treated with the I-shape
            ' group in the slenderness text below.
            If MyS.Type = 0 Then STR_CALC = STR_CALC & "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then STR_CALC = STR_CALC & "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then STR_CALC = STR_CALC & "Section is hollow" & vbCrLf
            If MyS.IsCustom = True Then STR_CALC = STR_CALC & "Section is custom" & vbCrLf
            MyXML.MyRow.Add("<row><c><x v='" & STR_CALC & "'/></c></row>")
            ' MyS.Section is appended after the row was added, so it reaches ResultText but not
            ' the XML report.
            STR_CALC = STR_CALC & MyS.Section & vbCrLf
            ResultText = ResultText & STR_CALC & vbCrLf
            STR_CALC = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & MyI.UnitM & " , MyDL= " & Math.Round(MyL.MyDL, 2) & MyI.UnitM
            MyXML.MyRow.Add("<row><c><x v='" & STR_CALC & "'/></c></row>")
            ResultText = ResultText & STR_CALC & vbCrLf
            STR_CALC = Check_KLR(MyS, MyL, MyB)

            ResultText += STR_CALC


            Dim WebLimit As Double
            Dim webratio, flangeratio As Double
            Dim flangeLimit As Double
            Dim IS_TENSION As Boolean = False
            Dim Fa_Calc As Double
            Dim MrX, MrY As Double


            'AS BEAM IS DOUBLE SYMMETRIC 9th AASHTO CODE WILL BE USED TO DEFINE THE SLENDERNESS
            MyXML.Add_SimpleText("Utilize AASHTO 9TH edition beam classification system since AREMA is missing definitions:")
            ' Tension is passed as zero axial stress via Math.Max. The call sets the compactness
            ' flags on MyS and returns WebLimit and flangeLimit, which are later handed to
            ' AREMA_2021_Pn.
            AASHTO_9TH_IS_SLENDER(MyS, Math.Max(N_FAC, 0), MyS.WebIsCompact, MyS.WebIsCompactB, MyS.FlangeIsCompact, MyS.FlangeIsCompactB, MyXML, WebLimit, flangeLimit)

            ' For these shapes the web sentence goes only to ResultText, while the flange sentence
            ' goes to both outputs. A custom pipe passes both this test and the pipe test below,
            ' so it gets both texts.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 2 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        STR_CALC = "Section has non-slender compression"
                    Case Else
                        STR_CALC = "Section has slender web in compression"
                End Select
                ResultText = ResultText & STR_CALC & vbCrLf
                Select Case MyS.FlangeIsCompact
                    Case 0
                        STR_CALC = "Section has non-slender flange in compression"
                    Case Else
                        STR_CALC = "Section has slender flange in compression"
                End Select
                MyXML.Add_SimpleText((STR_CALC))

                ResultText = ResultText & STR_CALC & vbCrLf
            End If

            ' Pipes use only the web flag for their slenderness wording.
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        STR_CALC = "Pipe is nonslender"
                    Case Else
                        STR_CALC = "Pipe is slender"
                End Select
                MyXML.Add_SimpleText((STR_CALC))
                ResultText = ResultText & STR_CALC & vbCrLf
            End If

            ' Zero axial stress is reported as compression. Only a negative N_FAC switches the
            ' allowable to the tension branch.
            If N_FAC >= 0 Then
                ResultText = ResultText & "Axial Compression Stress, fa= " & Math.Round(Math.Abs(N_FAC), 2) & " ksi" & vbCrLf
            Else
                ResultText = ResultText & "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(N_FAC), 2) & " ksi" & vbCrLf
                IS_TENSION = True
            End If
            ResultText = ResultText & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(Fbx), 2) & " ksi" & vbCrLf
            ResultText = ResultText & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(Fby), 2) & " ksi" & vbCrLf


            '   Start with the AXIAL Check
            '   Calculate Pn (Axial Bearing Cap.)
            MyB.Pa = AREMA_2021_Pn(MyS, MyB, MyI, MyXML, MyS.WebIsCompact, MyS.FlangeIsCompact, WebLimit, flangeLimit, Fa_Calc, IS_TENSION, MyL.Myy)
            MyB.Fa = Fa_Calc
            Dim MyPn As Double = MyB.Pa
            If MyL.P >= 0.0 Then
                ResultText = ResultText & "Nominal Compression Cap. Pn= " & Math.Round(MyB.Pa, 2) & " k, Eq. " & Eq_Reference & vbCrLf
                MyXML.Add_TwoParameterMultiply("P", "r", Mod_Math.GREEK_PHI, "c", "P", "n", Math.Round(MyB.Pa, 3), "kips", MyAllow, Math.Round(MyPn, 3) & "k")
            Else
                ResultText = ResultText & "All. Tension Cap f Pn= " & Math.Round(MyB.Pa, 2) & " k" & vbCrLf
            End If
            '   Bending Check
            '   Calculate Nominal Moments MaX and MaY
            Dim FbAllowX As Double = AREMA_2021_Fb1(MyS, MyB, MyI, MyXML, Fa_Calc, MyL.Myy)
            ' Dividing by 12 gives the k-ft value shown in the text. Example: FbAllowX=30, Sxx=100
            ' gives 3000/12 = 250.
            MyB.MaX = FbAllowX * MyS.Sxx / 12
            MrX = MyB.MaX
            ResultText = ResultText & "Nominal Bending Cap. Mnx= " & Math.Round(MyB.MaX, 2) & " k-ft, Eq. " & Eq_Reference & vbCrLf
            Dim FbAllowY As Double = AREMA_2021_Fb2(MyS, MyB, MyI, MyXML, Fa_Calc, MyL.Myy)
            MyB.MaY = FbAllowY * MyS.Syy / 12
            MrY = MyB.MaY
            ResultText = ResultText & "Nominal Bending Cap. Mny= " & Math.Round(MyB.MaY, 2) & " k-ft, Eq. " & Eq_Reference & vbCrLf
            'Check for combined section
            MyXML.Add_TwoParameterMultiply("M", "rx", "F", "b1", "S", "xx", Math.Round(MyB.MaX, 3), "k-ft", fb, Math.Round(MrX, 3) & "k-ft")
            MyXML.Add_TwoParameterMultiply("M", "ry", "F", "b2", "S", "yy", Math.Round(MyB.MaY, 3), "k-ft", fb, Math.Round(MrY, 3) & "k-ft")
            ' The combined ratio uses the actual stresses (N_FAC, Fbx, Fby) against the allowables
            ' computed above, with the moment capacities also passed in.
            MyB.StressCheck = AREMA_2021_SteelCheck(MyS, MyB, MyC, N_FAC, Fbx, Fby, MyB.Fa, FbAllowX, FbAllowY, MyXML, MyB.MaX, MyB.MaY, MyI)
            ' A ratio of exactly 1.0 counts as adequate.
            If MyB.StressCheck > 1.0 Then
                STR_CALC = ">1.0 Section not adequate."
            Else
                STR_CALC = "<=1.0 Section adequate."
            End If
            ResultText = ResultText & "Combined Stress Check= " & MyB.StressCheck & " " & STR_CALC & " Eq. " & Eq_Reference & vbCrLf
            MyResult = ResultText

        End Sub

        ''' <summary>
        ''' Multiplies the allowable axial stress by the gross area. Fcr is written back by
        ''' reference, so the caller also receives the stress itself.
        ''' </summary>
        Function AREMA_2021_Pn(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check,
                           ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MyXML_Result, ByRef WebIsCompact As Integer, ByRef FlangeIsCompact As Integer, ByRef lamda_r_flange As Double, ByRef lamda_r_web As Double,
                           ByRef Fcr As Double, ByVal IsTension As Boolean, ByRef Myy As Double) As Double
            MyXML.Add_SimpleText("Calculate nominal axial allowable compression stress per Chapter 15")
            Fcr = AREMA_2021_Fa_Full(MyS, MyB, MyI, MyXML, IsTension, Myy)
            Dim pa As Double = Fcr * MyS.A
            MyXML.Add_TwoParameterMultiply("P", "n", "F", "a", "A", "s", Math.Round(pa, 3), MyI.UnitF & " without other loads")
            Return pa
        End Function

        ''' <summary>
        ''' Picks the tension allowable or the governing compression allowable of the two axes, then
        ''' scales it by MyB.Overstress when HasOverstress is set.
        ''' </summary>
        Function AREMA_2021_Fa_Full(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check,
            ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MyXML_Result,
            ByVal IsTension As Boolean, ByRef Myy As Double) As Double


            Dim FaTension, FaX, FaY, Fainelastic As Double
            MyXML.Add_SimpleText("Select allowable axial stress from Table 15-1-11:")
            If IsTension Then
                ' Example: Fy=50 gives 27.5. With an overstress factor of 1.25 it becomes 34.375.
                FaTension = 0.55 * MyS.Fy

                MyXML.Add_TwoParameterMultiply("F", "a", "0.55", "", "F", "y", Math.Round(FaTension, MyI.RoundF), MyI.UnitFy & " for tension on gross section")
                If MyB.HasOverstress Then
                    FaTension = FaTension * MyB.Overstress
                    MyXML.Add_TwoParameterMultiply("F", "a", "F", "a", Math.Round(MyB.Overstress, 3), "", Math.Round(FaTension, MyI.RoundF), MyI.UnitFy & " for case overstress")
                End If
                AREMA_2021_Fa_Full = FaTension
            Else
                ' K is capped at 0.875 but never raised. K=1.0 is used as 0.875, while K=0.65
                ' stays 0.65. ConvLD converts the member length to the units of r.
                Dim klbyrX As Double = Math.Min(MyB.Kx, 0.875) * MyB.Lx * MyI.ConvLD / MyS.rX
                Dim klbyrY As Double = Math.Min(MyB.Ky, 0.875) * MyB.Ly * MyI.ConvLD / MyS.rY

                FaX = AREMA_2021_Fa_GrossSection(klbyrX, MyS, MyI, MyXML, "xx", Myy, False, MyB.Lb)
                FaY = AREMA_2021_Fa_GrossSection(klbyrY, MyS, MyI, MyXML, "yy", Myy, True, MyB.Lb)
                ' The smaller axis allowable governs, and the overstress factor is applied after
                ' this minimum.
                Fainelastic = Math.Min(FaX, FaY)
                MyXML.Add_TwoParameterMinComma("F", "a", "F", "a.1", "F", "a.2", Math.Round(Fainelastic, MyI.RoundF + 1), MyI.UnitFy)
                If MyB.HasOverstress Then
                    Fainelastic = Fainelastic * MyB.Overstress
                    MyXML.Add_TwoParameterMultiply("F", "a", "F", "a", Math.Round(MyB.Overstress, 3), "", Math.Round(Fainelastic, MyI.RoundF), MyI.UnitFy & " for case overstress")
                End If
                AREMA_2021_Fa_Full = Fainelastic
            End If

        End Function


        ''' <summary>
        ''' Returns the allowable compression stress for one axis from one of three kl/r ranges.
        ''' myAXIS is used only to label the report rows.
        ''' </summary>
        Function AREMA_2021_Fa_GrossSection(ByRef klByr As Double,
                     ByRef MyS As SteelBeam,
                     ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyXML As MyXML_Result,
                     ByRef myAXIS As String, ByRef Myy As Double, ByRef IsWeakAxis As Boolean, ByRef Lb As Double) As Double


            Dim klbyr_limit1 As Double
            Dim klbyr_limit2 As Double
            Dim fa As Double
            ' Example: Fy=50, E=29000 gives sqrt(Fy/E)≈0.04152, so lim1≈15.08 and lim2≈121.2.
            klbyr_limit1 = 0.626 / Math.Sqrt(MyS.Fy / MyS.E)
            klbyr_limit2 = 5.034 / Math.Sqrt(MyS.Fy / MyS.E)
            ' A kl/r exactly at lim1 takes the short-column branch, and one exactly at lim2 takes
            ' the long-column branch.
            If klByr <= klbyr_limit1 Then
                MyXML.Add_FractionTwoByOne("Lim", "1", "0.626", "", "", "E", "", "0.5", "F", "y", "0.5", Math.Round(klbyr_limit1, 3), "")
                MyXML.Add_SimpleEqual("kl/r", myAXIS, Math.Round(klByr, 3), " smaller than lim1 therefore:")
                fa = (0.55 * MyS.Fy)
                MyXML.Add_TwoParameterMultiply("F", "a." & myAXIS, "0.55", "", "F", "y", Math.Round(fa, MyI.RoundF), MyI.UnitFy & " for compression")
            ElseIf klByr >= klbyr_limit2 Then
                MyXML.Add_FractionTwoByOne("Lim", "2", "5.034", "", "", "E", "", "0.5", "F", "y", "0.5", Math.Round(klbyr_limit2, 3), "")
                MyXML.Add_SimpleEqual("kl/r", myAXIS, Math.Round(klByr, 3), " greater than lim2 therefore:")
                ' The constant equals 0.514·π², which is the form printed in the report row. At
                ' kl/r=121.2 with E=29000 this gives about 10.0, close to the middle-range value
                ' of about 9.9 at that point.
                fa = (5.07297666215993 * MyS.E) / (klByr ^ 2)
                MyXML.Add_FractionTwoByOne("F", "a." & myAXIS, "0.514 E", "", "", Mod_Math.GREEK_PI, "", "2", "k L/r", myAXIS, "2", Math.Round(fa, MyI.RoundF), MyI.UnitFy)
            Else
                MyXML.Add_FractionTwoByOne("Lim", "1", "0.626", "", "", "E", "", "0.5", "F", "y", "0.5", Math.Round(klbyr_limit1, 3), "")
                MyXML.Add_FractionTwoByOne("Lim", "2", "5.034", "", "", "E", "", "0.5", "F", "y", "0.5", Math.Round(klbyr_limit2, 3), "")
                MyXML.Add_SimpleEqual("kl/r", myAXIS, Math.Round(klByr, 3), " between lim1 and lim2 therefore:")
                ' Example: Fy=50, E=29000 gives (17500·50/29000)^1.5/1000≈0.1657, so kl/r=60 gives
                ' 30−9.94≈20.06. At kl/r≈15.08 the formula returns about 27.5, which matches
                ' 0.55Fy.
                fa = (0.6 * MyS.Fy - (17500.0 * MyS.Fy / MyS.E) ^ 1.5 / 1000 * klByr)
                MyXML.Add_SimpleEqual("F", "a." & myAXIS, "0.6 Fy - 0.001*(17500 Fy/E)^1.5 Kl/r", Math.Round(fa, 3) & " ksi")
                ' The clamp stops a negative allowable being returned if the straight-line formula
                ' drops below zero.
                fa = Math.Max(fa, 0)
            End If


            Return fa
        End Function

    End Class
End Module
