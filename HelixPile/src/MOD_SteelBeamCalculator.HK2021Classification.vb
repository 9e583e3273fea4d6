' Classifies a steel beam cross-section by comparing width-to-thickness ratios against limits
' scaled by the square root of 275 over fy, then checks the beam for shear, bending, axial force
' and combined action. HK2021_Analyze drives the whole run. It classifies first and stops on Class
' 4. Next it works out shear capacities, effective moduli and buckling moment capacities. It then
' runs one combined check, through a compression path or a tension path depending on the sign of
' the axial load. Every step is written to the MyCalc report and summarised in the MyResult text,
' and capacities and ratios are stored on B for the caller.
Imports System.Runtime.InteropServices.WindowsRuntime
Imports ETABSv1
Imports Microsoft.SqlServer.Server
Imports Microsoft.VisualBasic.ApplicationServices
Imports netDxf.Header

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

#Region "HK 2021 Code Checks"

        'HK CODE 2021
        Private Sub HK2021_Analyze(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef L As BeamLoad,
                                ByRef MyI As ProjectInformation, ByRef C As Steel_Code,
                                ByRef MyCalc As MyXML_Result, ByRef MyResult As String,
                                ByRef IsWelded As Boolean, ByRef IsColdFormed As Boolean)

            ' FyM and FyC both start as S.Fy. FyM feeds the resistance formulas, while FyC feeds
            ' the buckling moments and the combined check, and a non-positive FyC ends the
            ' analysis after the shear check.
            Dim FyM As Double = S.Fy
            Dim FyC As Double = S.Fy
            ' E/2.6 equals E/(2(1+0.3)), which uses a Poisson's ratio of 0.3, matching the report
            ' line below; for example, E = 205000 gives G ≈ 78846 in the same unit.
            Dim ShearModulusG As Double = S.E / 2.6

            MyResult += "Steel section examine according to BS5950" + vbCrLf

            Dim WebClass As Integer
            Dim FlangeClass As Integer
            Dim SectionClass As Integer
            ' Results come back through the ByRef arguments. A beam type not handled by the Select
            ' Case leaves SectionClass at 0, which is not 4, so the analysis continues.
            HK2021_Classify_Section(S, L, MyI, WebClass, SectionClass, FlangeClass, MyCalc, IsWelded, IsColdFormed)

            MyResult += "Steel section classified as Class " & SectionClass & vbCrLf

            ' Class 4 exits before any capacity or ratio is written to B, so B keeps whatever
            ' values it held before this call.
            If SectionClass = 4 Then
                MyResult += "Class 4 section cannot be analyzed." + vbCrLf
                MyCalc.Add_SimpleText("Class 4 sections cannot be analyzed.")
                Exit Sub
            Else
                MyCalc.Add_TwoParameterFraction("Shear modulus G", "", "E", "", "2(1+0.3)", "", Math.Round(ShearModulusG, MyI.RoundF), MyI.UnitFy)
            End If

            'Shear Capacity
            Dim VxCapacity As Double
            Dim VyCapacity As Double

            ' The live and dead moments are summed before the absolute value is taken, so the
            ' combined check only ever sees magnitudes, whatever the sign of the moment.
            Dim MxD As Double = Math.Abs(L.Mx + L.MxDL) 'make all positive for easier calculations
            Dim MyD As Double = Math.Abs(L.Myy + L.MyDL)
            ' AxD keeps its sign. Negative means net tension and selects the tension branch below;
            ' zero or positive goes through the buckling branch.
            Dim AxD As Double = L.P

            'CHECK CAPACITIES
            'Shear Capacity
            Dim RATvx As Double
            Dim RATvy As Double

            'SECTION CAPACITES (Ac.x and Ac.y)
            Dim Avx As Double = HK2021_ShearArea_Avx(S, MyCalc, MyI)
            Dim Avy As Double = HK2021_ShearArea_Avy(S, MyCalc, MyI)

            ' Avx is reported with the "y" subscripts and Avy with the "z" subscripts, so the
            ' beam's x/y axes appear as y/z in the report.
            VxCapacity = HK2021_Shear_VplRD(Avx, FyM, C, MyI, MyCalc, "y")
            VyCapacity = HK2021_Shear_VplRD(Avy, FyM, C, MyI, MyCalc, "z")

            'COMPRESSIVE WEB BUCKLING OF OPEN SECTIONS
            If S.Type = E_BeamType.HE_HL Or S.Type = E_BeamType.IPE_L Then 'MAIN STANDARD AND LATTICE BEAMS
                Dim BlBuckShear As Double = HK_ShearBucklingWebStrength(S, FyM, MyI, B) '[N/mm]
                MyCalc.Add_SimpleEqual("p", "cw", Math.Round(BlBuckShear, MyI.RoundF + 1), MyI.UnitFy & " compressive web buckling strength")
                Dim V_bw_zc_RD1 = Avy * BlBuckShear * MyI.ConvFY
                MyCalc.Add_TwoParameterMultiply("V", "zc.web", "A", "vz", "p", "cw", Math.Round(V_bw_zc_RD1, MyI.RoundF), MyI.UnitF)
                VyCapacity = Math.Min(VyCapacity, V_bw_zc_RD1)
                MyCalc.Add_TwoParameterMinComma("V", "z.RD", "V", "z.RD", "V", "zc.web", Math.Round(VyCapacity, MyI.RoundF), MyI.UnitF)
            End If

            ' These are Double divisions, so a zero capacity gives Infinity (or NaN with zero
            ' shear) rather than raising an exception.
            RATvx = Math.Abs(L.Vx) / VxCapacity
            RATvy = Math.Abs(L.Vy) / VyCapacity

            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vy", "V", "y.ed", "", "V", "yRD", "", Math.Round(RATvx, 3), " ")
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vz", "V", "z.ed", "", "V", "zRD", "", Math.Round(RATvy, 3), " ")

            ' The larger ratio governs; for example, 0.4 and 0.7 give 0.7. This value is stored
            ' apart from StressCheck, which only the combined check or the fy guard sets.
            B.StressCheckV = Math.Max(RATvx, RATvy)
            MyCalc.Add_TwoParameterMaxComma("Shear stress check RAT", "V", "RAT", "vy", "RAT", "vz", Math.Round(B.StressCheckV, 3), " ")
            B.VcapXX = VxCapacity
            B.VcapYY = VyCapacity

            ' This guard runs after the shear results are stored, so StressCheckV and both shear
            ' capacities stay on B even when the yield strength is not positive. StressCheck = 100
            ' marks the beam as failed.
            If FyC <= 0 Then
                B.StressCheck = 100
                Exit Sub
            End If

            'CALCULATE EFFECTIVE SECTIONAL PROPERTIES
            '----------------------------------------------------
            Dim Zef_xx As Double = HK2021_ZxxEff(S, FyM, MyI.UnitSystem, MyCalc, MyI, SectionClass, False, IsWelded)
            Dim Zef_yy As Double = HK2021_ZyyEff(S, FyM, MyI.UnitSystem, MyCalc, MyI, SectionClass, False, IsWelded)

            Dim Mb_xx_Buck As Double = HK2021_Moment_Mb_XX(S, FyC, C, MyI, SectionClass, 1, MyCalc, "c", "", Zef_xx, L.Vx, VxCapacity)
            Dim Mb_yy_Buck As Double = HK2021_Moment_Mb_YY(S, FyC, C, MyI, SectionClass, 1, MyCalc, "c", "", Zef_yy, L.Vy, VyCapacity)

            'AXIAL STRENGTH
            Dim Pc As Double
            Dim Nbz As Integer
            Dim Nby As Integer
            Dim CrX As Double
            Dim CrY As Double
            Dim MaX_cap As Double
            Dim MaY_cap As Double

            'RdP st y 
            Dim Pc_RD_st_y As Double = S.A * FyM * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("N", "cRD", "A", "st", "F", "y", Math.Round(Pc_RD_st_y, MyI.RoundF), MyI.UnitF & " Eq. 6.10")

            ' MaX_cap and MaY_cap are still 0 at this point, so B.MaX and B.MaY are cleared here
            ' and only given real values by the branch below.
            B.MaX = MaX_cap
            B.MaY = MaY_cap

            Dim A_axial As Double = S.A

            'APPLY COMPLETE 3D BUCKLING ANALYSIS

            If Not (AxD < 0) Then
                ' The False/True flag selects the axis for each buckling curve. HK2021_Pc_Force
                ' also fills CrX, CrY and fields of B through its ByRef arguments.
                Nbz = HK2021_ReturnBucklingCurve(S, FyM, False, MyI, MyCalc, IsWelded, IsColdFormed)
                Nby = HK2021_ReturnBucklingCurve(S, FyM, True, MyI, MyCalc, IsWelded, IsColdFormed)
                Pc = HK2021_Pc_Force(S, A_axial, FyM, SectionClass, Nbz, Nby, MyI, MyCalc, B, CrX, CrY, S.E, Zef_xx)

                MaX_cap = Mb_xx_Buck
                MaY_cap = Mb_yy_Buck

                ' For hollow sections, both capacities are capped by the single BS 5950
                ' strong-axis lateral-torsional value. For example, MaX 120, MaY 80 and LT 100
                ' give 100 and 80.
                If S.Type = E_BeamType.HS Then 'RHS, SHS
                    MyCalc.Add_SimpleText("HK code missing provisions for HS sections and lat-torsional buckling. Allows appropriate codes, use BS 5950")

                    Dim MaX_Cap_LT As Double = BS5950_Mbx_Buckling(S, SectionClass, FyC, B.Lb, Zef_xx, MyI)
                    MyCalc.Add_SimpleEqual("M", "xxLT.BS5950", Math.Round(MaX_Cap_LT, MyI.RoundM), MyI.UnitM)
                    MaX_cap = Math.Min(MaX_cap, MaX_Cap_LT)
                    MaY_cap = Math.Min(MaY_cap, MaX_Cap_LT)
                    MyCalc.Add_TwoParameterMinComma("M", "rx", "M", "rx", "M", "xxLT.BS5950", Math.Round(MaX_cap, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_TwoParameterMinComma("M", "ry", "M", "ry", "M", "xxLT.BS5950", Math.Round(MaY_cap, MyI.RoundM), MyI.UnitM)
                End If

                Dim TmpDspMaX As Double
                Dim TmpDspMaY As Double
                Dim Tmp_Pc As Double
                ' The combined check returns the governing ratio and fills the display capacities
                ' and axial resistance through ByRef. Those outputs, not MaX_cap and MaY_cap, are
                ' what get stored on B.
                Dim SC_Buck_CHK As Double = HK2021_CombinedCheck_General_1(AxD, Pc, 1, Math.Abs(MxD), MaX_cap, 1, Math.Abs(MyD), MaY_cap,
                                                                 MyCalc, MyI, TmpDspMaX, TmpDspMaY, Tmp_Pc, FyC, Zef_xx, Zef_yy)
                B.Pa = Tmp_Pc
                B.MaX = TmpDspMaX
                B.MaY = TmpDspMaY
                B.StressCheck = SC_Buck_CHK

            Else 'NET TENSILE AXIAL FORCE
                ' The tension branch replaces the compression buckling resistance with the tension
                ' resistance. B.Pa then takes that resistance directly rather than Tmp_Pc.
                Pc_RD_st_y = EC3_Tension_NplRD(S, FyM, C, MyI, MyCalc)
                MaX_cap = Mb_xx_Buck
                MaY_cap = Mb_yy_Buck
                Dim TmpDspMaX As Double
                Dim TmpDspMaY As Double
                Dim Tmp_Pc As Double
                B.StressCheck = HK2021_CombinedCheck_General_1(AxD, Pc_RD_st_y, 1, Math.Abs(MxD), MaX_cap, 1, Math.Abs(MyD), MaY_cap,
                                                                 MyCalc, MyI, TmpDspMaX, TmpDspMaY, Tmp_Pc, FyC, Zef_xx, Zef_yy)
                B.Pa = Pc_RD_st_y
                B.MaX = TmpDspMaX
                B.MaY = TmpDspMaY
            End If


            MyResult += "Strong axis moment capacity Mc.x= " & Math.Round(B.MaX, MyI.RoundM) & MyI.UnitM & vbCrLf
            MyResult += "Weax axis moment capacity Mc.y= " & Math.Round(B.MaY, MyI.RoundM) & MyI.UnitM & vbCrLf
            MyResult += "Stress check= " & Math.Round(B.StressCheck, 3) & vbCrLf

            ' A ratio of exactly 1 counts as adequate; only values above 1 are reported as
            ' overstressed.
            Dim Eval As String = ", section is adequate."
            If B.StressCheck > 1 Then Eval = ", N.G. section is overstressed!"

            MyResult += "Critical stress check RAT= " & Math.Round(B.StressCheck, 3) & Eval & vbCrLf
            MyCalc.Add_SimpleEqual("Critical combined stress check RAT", "", Math.Round(B.StressCheck, 3), Eval)

        End Sub

        Private Sub HK2021_Classify_Section(ByRef S As SteelBeam, ByRef MyL As BeamLoad, ByRef MyI As ProjectInformation, ByRef WebClass As Integer, ByRef SectionClass As Integer, ByRef FlangeClass As Integer, ByRef MyCalc As MyXML_Result, ByRef IsWelded As Boolean, ByRef IsColdFormed As Boolean)
            Dim FyX As Double = S.Fy
            Dim AxD As Double = MyL.P

            Select Case S.Type
                Case E_BeamType.HE_HL 'I SECTION

                    WebClass = HK2021_Classify_WebClass(S, FyX, MyI.UnitSystem, MyCalc, MyI)
                    FlangeClass = HK2021_Classify_FlangeClass(S, FyX, MyI.UnitSystem, MyCalc, MyI, False, IsWelded)
                    ' The worse element governs the section; for example, web Class 1 with flange
                    ' Class 3 gives Class 3.
                    SectionClass = Math.Max(FlangeClass, WebClass)

                Case E_BeamType.UNP_UNP 'CHANNELS
                    ' Channels get one combined class directly, so WebClass and FlangeClass stay
                    ' unchanged for this type.
                    SectionClass = HK2021_Classify_ChannelClass(S, FyX, MyI.UnitSystem, MyCalc, MyI)


                Case E_BeamType.HS 'RHS

                    ' The same max-of-elements rule applies here, with limits that depend on
                    ' IsColdFormed.
                    FlangeClass = HK2021_Classify_RHS_FlangeClass(S, FyX, MyI.UnitSystem, MyCalc, MyI, IsColdFormed)
                    WebClass = HK2021_Classify_RHS_WebClass(S, FyX, MyI.UnitSystem, MyCalc, MyI, IsColdFormed)
                    SectionClass = Math.Max(FlangeClass, WebClass)


                Case E_BeamType.Pipe 'CHS
                    ' Only an axial load of exactly zero uses the bending class alone. Any nonzero
                    ' load, tension included, takes the worse of the compression and bending
                    ' classes; for example, compression 2 and bending 3 give 3.
                    If AxD = 0 Then
                        SectionClass = HK2021_Classify_PipeBending(S, FyX, MyI.UnitSystem, MyCalc, MyI)
                    Else
                        SectionClass = HK2021_Classify_PipeCompression(S, FyX, MyI.UnitSystem, MyCalc, MyI)
                        Dim TmP As Integer = HK2021_Classify_PipeBending(S, FyX, MyI.UnitSystem, MyCalc, MyI)
                        SectionClass = Math.Max(SectionClass, TmP)
                    End If

            End Select

        End Sub

        'Determination of cross-section class
        'web class
        ' use sqrt of 275/fy for ease of generality when other types of steel are used

        Private Function HK2021_Classify_WebClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer,
                                                  ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer

            Dim Fy275 As Double = 275
            Dim FParameter As Double
            Dim WebClass As Integer = 1

            ' For non-US unit systems, 275 MPa is rescaled into the project's stress unit by the
            ' ratio of two UnitConvert factors, indexed by MyU − 1. For US units, 275 is used
            ' unconverted.
            If Not (MyU = E_UnitSystem.US) Then
                Fy275 *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            ' With fy = 355, ε ≈ 0.880, giving web limits of 70.4, 88.0 and 105.6.
            FParameter = Math.Sqrt(Fy275 / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(Greek_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(FParameter, 3), " ", Math.Round(Fy275, 3), 0, 0, Math.Round(Fy, 3), 1)

            Dim c1w_limit As Double = 80 * FParameter 'for class 1
            Dim c2w_limit As Double = 100 * FParameter 'for class 2
            Dim c3w_limit As Double = 120 * FParameter

            MyCalc.Add_TwoParameterMultiply("Web class 1 limit, LIM", "1", "80", "", Greek_Epsilon, "", Math.Round(c1w_limit, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Web class 2 limit, LIM", "2", "100", "", Greek_Epsilon, "", Math.Round(c2w_limit, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Web class 3 limit, LIM", "3", "120", "", Greek_Epsilon, "", Math.Round(c3w_limit, 3), ", Table 7.1")

            ' For example, T = 400 and tw = 8 give 50, which is below 70.4 at fy = 355, so the web
            ' is Class 1. A ratio exactly equal to a limit takes the lower class because each test
            ' uses <=.
            Dim c_tw As Double = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("T/tw = C/t =", "", "T", "", "", "t", "w", "", Math.Round(c_tw, 3), " ", Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))

            ' The branches are tested from Class 2 upward; any ratio not above the Class 1 limit
            ' falls through to the Else branch and keeps the initial Class 1.
            If c_tw > c1w_limit And c_tw <= c2w_limit Then
                WebClass = 2
                MyCalc.Add_SimpleText("T/tw between Web class 1 and 2 limits. Web classified as Class 2")
            ElseIf c_tw > c2w_limit And c_tw <= c3w_limit Then
                WebClass = 3
                MyCalc.Add_SimpleText("T/tw between Web class 2 and 3 limits. Web classified as Class 3")
            ElseIf c_tw > c3w_limit Then
                WebClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
            Else
                MyCalc.Add_SimpleText("T/tw smaller than Web Class 1 limit. Web classified as Class 1")
            End If

            Return WebClass
        End Function

        'Determination of cross-section class
        'flange class Table 7.1

        Private Function HK2021_Classify_FlangeClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer,
                                                     ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation, ByRef IsInternalElement As Boolean, ByRef IsWelded As Boolean) As Integer
            Dim c1_limit As Double
            Dim c2_limit As Double
            Dim c3_limit As Double
            Dim FParameter As Double
            Dim FlangeClass As Integer = 1 '1 for Class1

            Dim Fy275 As Double = 275
            If Not (MyU = E_UnitSystem.US) Then Fy275 *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc


            FParameter = Math.Sqrt(Fy275 / Fy)
            MyCalc.Add_TwoParameterFractionExtendedWithRoot(Greek_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(FParameter, 3), " ", Math.Round(Fy275, 3), 0, 0, Math.Round(Fy, 3), 1)

            ' Internal elements use 28/32/40. Outstands use 8/9/13 when welded and 9/10/15 when
            ' rolled. HK2021_Classify_Section passes False here, so I-section flanges always get
            ' outstand limits.
            If IsInternalElement = True Then
                c1_limit = 28 * FParameter
                c2_limit = 32 * FParameter
                c3_limit = 40 * FParameter
            ElseIf IsWelded = True Then 'Welded I section
                c1_limit = 8 * FParameter
                c2_limit = 9 * FParameter
                c3_limit = 13 * FParameter
            Else  'Rolled steel Sections
                c1_limit = 9 * FParameter
                c2_limit = 10 * FParameter
                c3_limit = 15 * FParameter
            End If


            MyCalc.Add_TwoParameterMultiply("Flange class 1 limit, LIM", "1", "80", "", Greek_Epsilon, "", Math.Round(c1_limit, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Flange class 2 limit, LIM", "2", "100", "", Greek_Epsilon, "", Math.Round(c2_limit, 3), ", Table 7.1")
            MyCalc.Add_TwoParameterMultiply("Flange class 3 limit, LIM", "3", "120", "", Greek_Epsilon, "", Math.Round(c3_limit, 3), ", Table 7.1")


            ' Half the flange width over its thickness gives the outstand ratio. For example, bf =
            ' 200 and tf = 12 give 8.33; at ε = 1 that is Class 1 if rolled (≤ 9) but Class 2 if
            ' welded (> 8 and ≤ 9).
            Dim bf_tf As Double = 0.5 * S.bf / S.tf


            MyCalc.Add_TwoParameterFractionExtended("b/T = 0.5 bf/tf", "", "0.5 b", "f", "", "t", "f", "", Math.Round(bf_tf, 3), " ", Math.Round(0.5 * S.bf, MyI.RoundDX), 1, 1, Math.Round(S.tf, MyI.RoundDX))

            If bf_tf > c1_limit And bf_tf <= c2_limit Then
                FlangeClass = 2
                MyCalc.Add_SimpleText("b/T between flange class 1 and 2 limits. Flange classified as Class 2")
            ElseIf bf_tf > c2_limit And bf_tf <= c3_limit Then
                FlangeClass = 3
                MyCalc.Add_SimpleText("b/T between flange class 2 and 3 limits. Flange classified as Class 3")
            ElseIf bf_tf > c3_limit Then
                FlangeClass = 4
                MyCalc.Add_SimpleText("b/T greater than flange class 3 limit. Flange classified as Class 4")
            Else
                MyCalc.Add_SimpleText("b/T smaller than flange Class 1 limit. Flange classified as Class 1")
            End If

            Return FlangeClass

        End Function

        'Channel classification
        'use same approach for translating to other grades of steel
        ' class 3 is only given

        Private Function HK2021_Classify_ChannelClass(ByRef S As SteelBeam, ByRef Fy As Double, ByRef MyU As Integer, ByRef MyCalc As MyXML_Result, ByRef MyI As ProjectInformation) As Integer


            ' The starting value of 1 is always overwritten below, so this function only ever
            ' returns 3 or 4.
            Dim ChannelClass As Integer = 1
            Dim Fy275 As Double = 275
            If Not (MyU = E_UnitSystem.US) Then
                Fy275 *= UnitConvert(1).fc / UnitConvert(MyU - 1).fc
            End If

            ' Same ε as the web and flange checks; for example, fy = 355 gives 0.880 and a limit
            ' of 35.2.
            Dim FyFy As Double = Math.Sqrt(Fy275 / Fy)

            MyCalc.Add_TwoParameterFractionExtendedWithRoot(Greek_Epsilon, "", "275 MPa", "", "", "F", "y", "", Math.Round(FyFy, 3), " ", Math.Round(Fy275, 3), 0, 0, Math.Round(Fy, 3), 1)

            'Flange class 3
            Dim c_limit As Double = 40 * FyFy
            ' A single 40ε limit separates Class 3 from Class 4. There are no Class 1 or Class 2
            ' limits for channels here.
            MyCalc.Add_TwoParameterMultiply("Channel class 3 combined limit, LIM", "3", "40", "", Greek_Epsilon, "", Math.Round(c_limit, 3), ", Table 7.1")

            'flange class check
            Dim b_over_t = S.bf / S.tf
            MyCalc.Add_TwoParameterFractionExtended("b/t", "", "B", "f", "", "t", "f", "", Math.Round(b_over_t, 3), " ", Math.Round(S.bf, MyI.RoundDX), 1, 1, Math.Round(S.tf, MyI.RoundDX))

            Dim cw_over_tw = S.T / S.tw
            MyCalc.Add_TwoParameterFractionExtended("d/t = T/tw", "", "T", "", "", "t", "w", "", Math.Round(cw_over_tw, 3), " ",
                                                    Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))

            ' The report line for this ratio shows only T over tw as its operands, even though the
            ' value includes the flange width.
            Dim b_t_bf_tw As Double = (S.T + S.bf) / S.tw
            MyCalc.Add_TwoParameterFractionExtended("(b+T)/tw", "", "T", "", "", "t", "w", "", Math.Round(b_t_bf_tw, 3), " ", Math.Round(S.T, MyI.RoundDX), 1, 1, Math.Round(S.tw, MyI.RoundDX))

            ' Only cw_over_tw decides the class; the other two ratios are written to the report
            ' only.
            If cw_over_tw > c_limit Then
                ChannelClass = 4
                MyCalc.Add_SimpleText("T/tw greater than Web class 3 limit. Web classified as Class 4")
            Else
                ChannelClass = 3
                MyCalc.Add_SimpleText("Section classified as Class 3")
            End If

            Return ChannelClass
        End Function

#End Region

    End Class 'SteelBeamCalculator

End Module 'MOD_SteelBeamCalculator
