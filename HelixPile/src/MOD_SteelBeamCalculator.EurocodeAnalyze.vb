' Checks a steel member against Eurocode 3 and reports the result in three places: text appended
' to MyResult, calculation lines added to MyCalc, and capacity and ratio fields written to B. The
' section class is found first, because it decides whether the check stops (class 4) and which
' moment and combined checks apply. Shear resistances are computed next and reduce the yield
' strength used for bending, so the moment resistances must come after that reduction. A class 1
' or 2 member with NEd of zero or less ends with a cross-section combined check. Any other member
' goes through the buckling checks and interaction method 1, method 2, or both, and the governing
' ratio goes into B.StressCheck.
Imports System.Math
Imports HelixPile.MOD_SteelCodes
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_Loads
Imports HelixPile.MOD_SheetPiles
Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' There are three early exits: class 4 returns before any B field is written, a fully
        ''' shear-reduced strength sets B.StressCheck to 100, and a class 1 or 2 section with NEd of
        ''' zero or less returns after the cross-section check without any buckling checks.
        ''' </summary>
        Private Sub EC3_Analyze(ByRef S As SteelBeam, ByRef B As Beam_Check, ByRef L As BeamLoad, ByRef MyI As ProjectInformation, ByRef C As Steel_Code, ByRef MyCalc As MyXML_Result, ByRef MyResult As String, ByRef MySheet As SheetPile)
            'According to EC3
            'Yield strength (Fym is reduced for shear)
            Dim Fy As Double = S.Fy
            ' Only Fym is lowered by the shear reduction; Fy stays unreduced for the shear, axial,
            ' tension and buckling resistances.
            Dim Fym As Double = S.Fy
            'Shear modulus
            Dim G As Double = S.E / 2.6
            'Examine section classificaiton
            MyResult += "Steel section examine according To EC3" & vbCrLf
            ' These are read only after EC3_Classify_Section returns, so that call must fill them;
            ' the arguments are passed in the order cr_web, SecClass, cr_flange.
            Dim cr_web As Integer, cr_flange As Integer, SecClass As Integer
            EC3_Classify_Section(S, L, MyI, cr_web, SecClass, cr_flange, MyCalc, MySheet)
            MyResult += "Steel section classified As Class " & SecClass & vbCrLf
            'Section classified
            If SecClass = 4 Then
                ' Nothing is stored on B on this path, so B keeps whatever values it already held.
                MyResult += "Class 4 section cannot be analyzed." & vbCrLf
                MyCalc.Add_SimpleText("Class 4 sections cannot be analyzed.")
                Exit Sub
            End If
            ' G was computed as E/2.6, which is E/(2(1+0.3)); for example, E = 210000 gives G ≈
            ' 80769.
            MyCalc.Add_TwoParameterFraction("Shear modulus G", "", "E", "", "2(1+0.3)", "", Round(G, MyI.RoundF), MyI.UnitFy)
            '---------------------------------------------
            ' 1. Maximum Internal Forces:
            '---------------------------------------------
            'Maximum moment
            Dim Mex As Double = L.Mx + L.MxDL
            ' Each component pair is added with its sign before Abs, so opposite parts cancel; for
            ' example, Mx = -50 and MxDL = 20 give -30, which becomes 30.
            Dim Mey As Double = L.Myy + L.MyDL
            'Maximum internal forces
            Mex = Abs(Mex)
            Mey = Abs(Mey)
            '---------------------------------------------
            ' 2. Reduce Section Steel Strength due to shear:
            '---------------------------------------------
            'Maximum axial force
            Dim NEd As Double = L.P
            'Shear Area
            Dim AvX As Double = EC3_ShearArea_Avx(S, MyCalc, MyI, MySheet)
            ' The "y" and "z" tags passed below only label the reported lines: AvX and Vx are
            ' reported as the y direction, AvY and Vy as z.
            Dim AvY As Double = EC3_ShearArea_Avy(S, MyCalc, MyI)
            'Examine shear stress
            Dim VplRdx As Double = EC3_Shear_VplRD(AvX, Fy, C, MyI, MyCalc, "y")
            Dim VplRdy As Double = EC3_Shear_VplRD(AvY, Fy, C, MyI, MyCalc, "z")
            ' The shear ratio uses absolute shear. A zero resistance makes the ratio Infinity, or
            ' NaN when the shear is also zero.
            Dim ShearCheckx As Double = Abs(L.Vx) / VplRdx
            Dim ShearChecky As Double = Abs(L.Vy) / VplRdy
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vy", "V", "y.ed", "", "V", "yRD", "", Round(ShearCheckx, 3), " ")
            MyCalc.Add_TwoParameterFractionExtended("Shear capacity stress check RAT", "vz", "V", "z.ed", "", "V", "zRD", "", Round(ShearChecky, 3), " ")
            ' The larger of the two shear ratios is kept as the member's shear check.
            B.StressCheckV = Max(ShearCheckx, ShearChecky)
            MyCalc.Add_TwoParameterMaxComma("Shear stress check RAT", "V", "RAT", "vy", "RAT", "vz", Round(B.StressCheckV, 3), " ")
            'reduction in maximum bending steel strength
            Dim MRed As Double = EC3_ReductionInMomentCap_DueToShear(L.Vx, VplRdx, MyCalc, "y")
            Dim MRedy As Double = EC3_ReductionInMomentCap_DueToShear(L.Vy, VplRdy, MyCalc, "z")
            ' Only the larger of the two reductions is applied to the bending strength.
            Dim MRedMax As Double = Max(MRed, MRedy)
            If MRedMax > 0 Then
                MyCalc.Add_SimpleEqual("Maximum reduction If yield strength due To shear RED", "max", Round(MRedMax, 3), " ")
            End If
            ' For example, Fy = 355 and MRedMax = 0.2 give Fym = 284; a reduction of 1 or more is
            ' clamped to 0 on the next line.
            Fym *= 1 - MRedMax
            Fym = Max(Fym, 0.0)
            If MRedMax > 0 Then
                MyCalc.Add_ThreeParameterMerge("Reduced steel strength For bending F", "ym", "F", "y", "", "", "(", "1", "", "", "-", "RED", "max", "", ")", Round(Fy, MyI.RoundF), 1.0, Round(MRedMax, 3), Round(Fym, MyI.RoundF), MyI.UnitFy)
            End If
            ' The shear resistances are stored before the Fym = 0 exit, so they survive that exit.
            B.VcapXX = VplRdx
            B.VcapYY = VplRdy
            'Hence steel iss overstress will be increased and cannot be verified
            If Fym = 0 Then
                B.StressCheck = 100.0
                Exit Sub
            End If
            '---------------------------------------------
            ' 3. Examine moment capacities about both axes:
            '---------------------------------------------
            'Design moment resistances
            Dim McRdUP As Double = EC3_Moment_Mcrd_XX(S, Fym, C, MyI, SecClass, C.GammaM0, MyCalc, "pl", "RD")
            Dim McRdlow As Double = EC3_Moment_Mcrd_YY(S, Fym, C, MyI, SecClass, C.GammaM0, MyCalc, "pl", "RD")
            'Characteristic moment resistances
            Dim McRkUP As Double = EC3_Moment_Mcrd_XX(S, Fym, C, MyI, SecClass, 1.0, MyCalc, "", "RK")
            Dim McRkLOW As Double = EC3_Moment_Mcrd_YY(S, Fym, C, MyI, SecClass, 1.0, MyCalc, "", "RK")
            '---------------------------------------------
            ' 4. Axial capacities:
            '---------------------------------------------
            Dim PlRd As Double = S.A * Fy * MyI.ConvFY
            MyCalc.Add_TwoParameterMultiply("N", "cRD", "A", "st", "F", "y", Round(PlRd, MyI.RoundF), MyI.UnitF & " Eq. 6.10")
            '---------------------------------------------
            ' 5. Examine capacities moments with axial force:
            '---------------------------------------------
            'Resistance of cross-sections to combined bending and axial forces
            Dim MxNRd As Double = 0.0
            Dim MYNRd As Double = 0.0
            'CHECK capacities moments with axial force:
            If SecClass <= 2 Then 'Class 1 or 2
                EC3_Moment_Class_1_2_MnyRD_XX(S, Fy, C, MyI, McRdUP, McRdlow, L.P, PlRd, MxNRd, MYNRd, MyCalc)
            End If
            B.MaX = MxNRd
            B.MaY = MYNRd
            '---------------------------------------------
            ' 6. Examine combined capacities:
            '---------------------------------------------
            Dim MxComb As Double = 0.0, MyComb As Double = 0.0
            ' For NEd of zero or less, PlRd is replaced by the tension resistance. Class 1 and 2
            ' sections finish here. Class 3 sections store it in B.Pa and still continue to the
            ' buckling checks.
            If NEd <= 0 Then
                PlRd = EC3_Tension_NplRD(S, Fy, C, MyI, MyCalc)
                If SecClass <= 2 Then 'Class 1 or 2
                    B.StressCheck = EC3_Combined_Check_Class_1_2(S, NEd, PlRd, Abs(Mex), MxNRd, Abs(Mey), MYNRd, MyCalc, MyI, MxComb, MyComb)
                    B.Pa = PlRd
                    B.MaX = MxComb
                    B.MaY = MyComb
                    Exit Sub
                End If
                'will check with maximum
                B.Pa = PlRd
            End If
            '------------------
            'EC3 Buckling
            '------------------
            'Bucking Resistance of Compression members
            MyCalc.Add_SimpleText("Examine compression buckling according To section 6.3.1.1:")
            Dim Nh1 As Double = 0.0, Nh2 As Double = 0.0, NhT As Double = 0.0, Nhx As Double = 0.0, Nhy As Double = 0.0, Nhz As Double = 0.0
            ' The routine fills Nh1 through Nhz through its arguments; only NhT, Nhx, Nhy and Nhz
            ' are used later, and the returned value is only reported.
            Dim Ncr As Double = EC3_Design_CompressionBuckling_NbRd(S, B, NEd, Fy, MyI, C.GammaM1, Nh1, Nh2, NhT, Nhx, Nhy, Nhz, MyCalc)
            MyCalc.Add_SimpleEqual("N", "bRD", Round(Ncr, MyI.RoundF), MyI.UnitF)
            'Flexural buckling
            '------------------
            MyCalc.Add_SimpleText("Examine flexural buckling according to section 6.3.1.1 and 6.3.1.3:")
            Dim NfX As Double = 0.0, NfY As Double = 0.0, MfX As Double = 0.0, MfY As Double = 0.0, NrKf As Double = 0.0, MrKf As Double = 0.0
            ' NfX, NfY, NrKf and MrKf from this routine are combined with the compression-buckling
            ' outputs below.
            Dim NbRd As Double = EC3_FlexuralBuckling_NbRd(S, B, NEd, Fy, MyI, C.GammaM1, NfX, NfY, MfX, MfY, NrKf, MrKf, MyCalc)
            MyCalc.Add_SimpleEqual("N", "FbRD", Round(NbRd, MyI.RoundF), MyI.UnitF)
            'Torsional buckling and flexural
            '------------------
            If S.Type = 0 Or S.Type = 3 Then
                MyCalc.Add_SimpleText("Examine torsional  and torsional flexural buckling according to section 6.3.1.4:")
                Dim NcrTF As Double = EC3_TorsionalFlexural_NbRd(S, B, Fy, MyI, C.GammaM1, MyCalc)
                MyCalc.Add_SimpleEqual("N", "ctRD", Round(NcrTF, MyI.RoundF), MyI.UnitF)
            End If
            ' The plastic axial resistance is recomputed because PlRd may have been overwritten by
            ' the tension resistance above.
            Dim PlRdf As Double = S.A * Fy * MyI.ConvFY
            'minimum in plane stress capacity
            Dim Nhx_min As Double = Min(Nhy, NfX)
            Dim Nhy_min As Double = Min(Nhz, NfY)
            Dim Mhx_min As Double = Max(NhT, NrKf)
            Dim Mhy_min As Double = Max(Nhx, MrKf)
            ' Ky starts at 1.0. Only the method 1 block passes it to the lateral torsional
            ' routine, so with method 2 alone it goes into EQ 6.61/6.62 as 1.0.
            Dim Ky As Double = 1.0
            'Interaction factors and results shared by both methods
            Dim Kyy As Double = 0.0, Kzy As Double = 0.0, Kzz As Double = 0.0, Kyz As Double = 0.0
            Dim CheckY As Double = 0.0, Checkz As Double = 0.0, RatioSteelStress As Double = 0.0
            Dim NkqRd As Double = 0.0, MkxRd As Double = 0.0, NkqRC As Double = 0.0, MkyRd As Double = 0.0
            Dim PaY As Double = 0.0, PaZ As Double = 0.0
            '------------------
            'Strength factors for cross sections 
            '______________________________________
            If C.InteractionMethod = 1 Or C.InteractionMethod = 0 Then
                MyCalc.Add_SimpleText("EC3 annex considers interaction method 1 factors:")
                'Torsional buckling factor
                '------------------
                MyCalc.Add_SimpleText("Examine lateral torsional buckling:")
                Dim Lamda0 As Double = EC3_LateralTorsional_Lamda0(S, Fy, B, SecClass, MyI, NEd, MyCalc)
                'Euler Elastic buckling stress
                '------------------
                MyCalc.Add_SimpleText("Calculate euler elastic buckling loads NcrY, NcrZ")
                ' Each Euler load uses the member length times its effective length factor for
                ' that axis.
                Dim NcrY As Double = Euler_Buckling_Load(S.E, S.Ixx, B.Lx * B.Kx, MyI, MyCalc, "crY", "y", "yy", "N")
                Dim NcrZ As Double = Euler_Buckling_Load(S.E, S.Iyy, B.Ly * B.Ky, MyI, MyCalc, "crZ", "z", "zz", "N")
                'Torsiolal Elastic Buckling Load
                MyCalc.Add_SimpleText("Calculate elastic torsional buckling force NcrT")
                Dim NcrT As Double = EC3_TorsiolalBuckling_NcrT(S, B, G, MyI, MyCalc)
                MyCalc.Add_SimpleEqual("Torsional buckling resistance N", "cRT", Round(NcrT, MyI.RoundF), MyI.UnitF)
                'Torsional Flexural Elastic Buckling Load
                MyCalc.Add_SimpleText("Calculate elastic torsional flexural buckling force NcrT")
                Dim NcrTF1 As Double = EC3_TorsionalFlexural_NcrTF(S, NcrT, NcrY, MyCalc, MyI)
                MyCalc.Add_SimpleEqual("Torsional flexural buckling resistance N", "cRTF", Round(NcrTF1, MyI.RoundF), MyI.UnitF)
                'Lateral Torsional Buckling Moment
                EC3_LateralTorsionalBucklign_MbRd(S, Fy, B, SecClass, MyI, C.GammaM1, Ky, MyCalc)
                'BEAM-COLUMN BUCKLING Interaction Factors
                'Calculate interaction factors Kyy,Kyz,Kzy,Kzz
                EC3_Interaction_Factor_Kii_Method1(S, B, SecClass, Fy, MyI, NEd, NcrY, NcrZ, NcrT, PlRdf, Nhx_min, Nhy_min, Ky, C.GammaM1, C.GammaM0, Mex, Mey, McRdUP, McRdlow, Lamda0, Mhx_min, Mhy_min, Kyy, Kzz, Kzy, Kyz, MyCalc)
                'end of calculation factors
                'EQ 6.61 and 6.62
                CheckY = EC3_CombinedCheck_General_EQ_661(NEd, Nhx_min, PlRdf, Kyy, Mex, 0.0, Ky, McRkUP, Kyz, Mey, 0.0, McRkLOW, C.GammaM1, MyCalc, MyI, NkqRd, MkxRd, PaY)
                Checkz = EC3_CombinedCheck_General_EQ_662(NEd, Nhy_min, PlRdf, Kzy, Mex, 0.0, Ky, McRkUP, Kzz, Mey, 0.0, McRkLOW, C.GammaM1, MyCalc, MyI, NkqRC, MkyRd, PaZ)
                RatioSteelStress = Max(CheckY, Checkz)
                'Save
                B.MaX = Min(NkqRd, NkqRC)
                B.MaY = Min(MkxRd, MkyRd)
                B.Pa = Min(PaY, PaZ)
                MyCalc.Add_SimpleEqual("Strong axis moment capacity M", "y.cap", Round(B.MaX, MyI.RoundM), MyI.UnitM)
                MyCalc.Add_SimpleEqual("Weax axis moment capacity M", "z.cap", Round(B.MaY, MyI.RoundM), MyI.UnitM)
                MyCalc.Add_SimpleText("End of calculations for interaction method 1.")
            End If
            Dim PaY2 As Double = 0.0, PaZ2 As Double = 0.0
            If C.InteractionMethod = 2 Or C.InteractionMethod = 0 Then
                'Interaction factors METHOD 2
                MyCalc.Add_SimpleText("EC3 annex considers interaction method 2 factors:")
                'Calculate interaction factors Kyy,Kyz,Kzy,Kzz
                If S.Type = 0 Or S.Type = 3 Then 'torsion considered
                    EC3_Interaction_Factor_Kii_Method2_Torsion(S, B, SecClass, Fy, MyI, NEd, PlRdf, Nhx_min, Nhy_min, C.GammaM1, Mhx_min, Mhy_min, Kyy, Kzz, Kzy, Kyz, MyCalc)
                Else
                    EC3_Interaction_Factor_Kii_Method2_NoTorsion(S, B, SecClass, Fy, MyI, NEd, PlRdf, Nhx_min, Nhy_min, C.GammaM1, Mhx_min, Mhy_min, Kyy, Kzz, Kzy, Kyz, MyCalc)
                End If
                'end of calculation factors
                'EQ 6.61 and 6.62
                CheckY = EC3_CombinedCheck_General_EQ_661(NEd, Nhx_min, PlRdf, Kyy, Mex, 0.0, Ky, McRkUP, Kyz, Mey, 0.0, McRkLOW, C.GammaM1, MyCalc, MyI, NkqRd, MkxRd, PaY2)
                Checkz = EC3_CombinedCheck_General_EQ_662(NEd, Nhy_min, PlRdf, Kzy, Mex, 0.0, Ky, McRkUP, Kzz, Mey, 0.0, McRkLOW, C.GammaM1, MyCalc, MyI, NkqRC, MkyRd, PaZ2)
                '----------------------------------
                'set Moment Capacities
                '----------------------------------
                Dim NkqRd2_min As Double = Min(NkqRd, NkqRC)
                Dim MkxRd2_min As Double = Min(MkxRd, MkyRd)
                Dim Mbrd2_min As Double = Min(PaY2, PaZ2)
                ' With method 2 alone its minima are stored directly. With method 0, method 1's
                ' values are already in B and the smaller of the two wins; for example, 120 from
                ' method 1 and 110 from method 2 stores 110.
                If C.InteractionMethod <> 0 Then
                    'save values
                    B.MaX = NkqRd2_min
                    B.MaY = MkxRd2_min
                    B.Pa = Mbrd2_min
                    MyCalc.Add_SimpleEqual("Strong axis moment capacity M", "y.cap", Round(B.MaX, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Weax axis moment capacity M", "z.cap", Round(B.MaY, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Axial capacity N", "cap", Round(B.Pa, MyI.RoundDX), MyI.UnitF)
                Else
                    MyCalc.Add_SimpleEqual("Method 2 Strong axis moment capacity M", "y2.cap", Round(NkqRd2_min, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Method 2 Weax axis moment capacity M", "z2.cap", Round(MkxRd2_min, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Method 2 Axial capacity N", "2.cap", Round(Mbrd2_min, MyI.RoundDX), MyI.UnitF)
                    B.MaX = Min(NkqRd2_min, B.MaX)
                    B.MaY = Min(MkxRd2_min, B.MaY)
                    B.Pa = Min(Mbrd2_min, B.Pa)
                    MyCalc.Add_SimpleEqual("Strong axis moment capacity M", "y.cap", Round(B.MaX, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Weax axis moment capacity M", "z.cap", Round(B.MaY, MyI.RoundM), MyI.UnitM)
                    MyCalc.Add_SimpleEqual("Axial capacity N", "cap", Round(B.Pa, MyI.RoundDX), MyI.UnitF)
                End If
                MyCalc.Add_SimpleText("End of calculations for interaction method 2.")
            End If
            '----------------------------------
            'Save results 
            '----------------------------------
            MyResult += "Strong axis moment capacity My.cap= " & Round(B.MaX, MyI.RoundM) & MyI.UnitM & vbCrLf
            MyResult += "Weax axis moment capacity Mz.cap= " & Round(B.MaY, MyI.RoundM) & MyI.UnitM & vbCrLf

            ' These are the ratios of the last method run, so method 2's when InteractionMethod is
            ' 0.
            MyResult += "Stress check Eq. 6.61 RAT1= " & Round(CheckY, 3) & vbCrLf
            MyResult += "Stress check Eq. 6.62 RAT2= " & Round(Checkz, 3) & vbCrLf
            'stress of the last interaction method used
            B.StressCheck = Max(CheckY, Checkz)
            If C.InteractionMethod = 0 Then
                B.StressCheck = Max(B.StressCheck, RatioSteelStress)
            End If

            Dim MySuffix As String = ", section is adequate."
            ' Only a ratio strictly above 1.0 fails, so exactly 1.0 is reported as adequate.
            If B.StressCheck > 1.0 Then MySuffix = ", N.G. section is overstressed!"
            MyResult += "Critical stress check RAT= " & Round(B.StressCheck, 3) & MySuffix & vbCrLf
            MyCalc.Add_SimpleEqual("Critical combined stress check RAT", "", Round(B.StressCheck, 3), MySuffix)
        End Sub

    End Class


End Module
