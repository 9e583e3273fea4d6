' Computes the weak-axis nominal bending strength of steel members to AISC 360-22, and the
' strength of composite filled members about each axis, writing every step as an XML row into
' MyXML. MuY_AISC_360_22 branches on MyS.Type, sets a description of the governing equation in
' MyEQ, and narrows its result through successive Min checks. Every branch reaches the Mny_CIRCLE
' label, which scales the result by MyC.RbY and converts k-in to k-ft. The two composite functions
' choose a formula by ClassType and call the shared composite slenderness helpers, passing False
' for x and True for y. They then scale by RbX or RbY.
Option Explicit On
Imports System.Math
Imports HelixPile.MOD_ImperfectionBase

Partial Module MOD_SteelBeamCalculator


    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Returns the factored weak-axis moment in k-ft and reports the governing equation through
        ''' MyEQ. The Type blocks are separate Ifs, so a custom section with Type 1, 2, 5 or 6 runs
        ''' the first block and then has its result overwritten. A non-custom Type outside 0, 1, 2,
        ''' 3, 5 and 6 reaches the last line with the function's default value of 0.
        ''' </summary>
        Public Function MuY_AISC_360_22(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef MyEQ As String, ByRef MyXML As MyXML_Result) As Double
            Dim Mpy As Double
            Dim Fy_0p7 As Double
            Dim Fcr_2 As Double
            Dim Bf_2tf As Double
            Dim Lamdaf, LamdaPf, LamdaR As Double
            Dim Mn1 As Double
            Dim Cv1 As Integer
            Dim Cv2 As Integer
            ' Used as a residual stress of 10 ksi, so FL = Fy - 10; for example, Fy = 50 gives FL
            ' = 40 ksi.
            Dim Limit_Condition_Tension As Double = 10
            Dim NP_Fl As Double
            Dim ResidualInfo As String = "Examine weak axis bending:"
            'Check FB --> FL --> FR classification
            MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Then
                ' Taking the larger of Zyy and Syy means a section with Zyy left at zero still
                ' gets Fy·Syy as its plastic moment.
                Mpy = Max(MyS.Zyy, MyS.Syy) * MyS.Fy
                MyXML.MyRow.Add("<row><c><x v='M'/><s v='p.yy'/><x v='= F'/><s v='y'/><x v='Max(S'/><s v='yy'/><x v=', Z'/><s v='yy'/></c><c><x v=')= " & CStr(Round(Mpy, 2)) & "k-in'/></c></row>")
                ' Holds Fy·Syy with a factor of 1 and is only written to the report; the F6-2
                ' interpolation below computes 0.7·Fy·Syy itself.
                Fy_0p7 = 1 * MyS.Fy * MyS.Syy
                MyXML.MyRow.Add("<row><c><x v='M'/><s v='r.yy'/><x v='= F'/><s v='y'/><x v='S'/><s v='yy'/></c><c><x v='= " & CStr(Round(Fy_0p7, 2)) & "k-in'/></c></row>")
                NP_Fl = MyS.Fy - Limit_Condition_Tension
                MyXML.MyRow.Add("<row><c><x v='Residual stress F'/><s v='yr'/><x v='= '/></c><c><x v='" & CStr(Round(Limit_Condition_Tension, 2)) & "ksi'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='F'/><s v='L'/><x v='= F'/><s v='y'/><x v='- F'/><s v='yr'/></c><c><x v='= " & CStr(Round(NP_Fl, 2)) & "ksi'/></c></row>")
                'Check local buckling reduction
                Lamdaf = If(MyS.Type = 0, MyS.bf / (2 * MyS.tf), MyS.bf / MyS.tf)
                ' With E = 29000 and Fy = 50, λp = 0.38·√580 ≈ 9.15, and with FL = 40, λr = √725 ≈
                ' 26.9.
                LamdaPf = 0.38 * (MyS.E / MyS.Fy) ^ 0.5
                LamdaR = 1 * (MyS.E / NP_Fl) ^ 0.5
                ' Starts from the plastic moment capped at 1.6·Fy·Syy; for example, Zyy = 1.8·Syy
                ' gives 1.6·Fy·Syy. Flange buckling below can only lower this value.
                MuY_AISC_360_22 = Min(Mpy, 1.6 * MyS.Syy * MyS.Fy)
                MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= Min(1.6 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=', M'/><s v='p.yy'/></c><c><x v=')= " & CStr(Round(MuY_AISC_360_22, 2)) & "k-in'/></c></row>")
                ' This text is kept and written in the Else branch when λ does not exceed λp.
                MyEQ = "AISC 360-16: Mny = Mpz, because " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p"
                If LamdaPf < Lamdaf Then
                    If Lamdaf <= LamdaR Then
                        MyEQ = "Noncompact flange,  AISC 360-22: Eq. Mny F6-2 Local Flange Buckling"
                        MyXML.MyRow.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                        ResidualInfo = GREEK_Lamda & "p smaller than " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        ' Interpolates linearly from Mpy at λp to 0.7·Fy·Syy at λr. Because λp < λ
                        ' ≤ λr here, the denominator is positive. With the numbers above and λ =
                        ' 18, the ratio is 8.85/17.75 ≈ 0.50.
                        Mn1 = Mpy - (Mpy - 0.7 * MyS.Syy * MyS.Fy) * (Lamdaf - LamdaPf) / (LamdaR - LamdaPf)
                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= [M'/><s v='p.yy'/><x v=' - (M'/><s v='p.yy'/><x v=' - 0.7 F'/><s v='y'/><x v='S'/><s v='yy'/><x v=')'/></c><f v='0'><n><x v='" & GREEK_Lamda & "'/><x v=' - " & GREEK_Lamda & "'/><s v='p'/></n><d><x v='" & GREEK_Lamda & "'/><s v='r'/><x v='- " & GREEK_Lamda & "'/><s v='p'/></d></f><c><x v=']= " & CStr(Round(Mn1, 2)) & "k-in, Eq. F6-2'/></c></row>")
                        If Mn1 < MuY_AISC_360_22 Then
                            MuY_AISC_360_22 = Mn1
                            MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & CStr(Round(MuY_AISC_360_22, 2)) & "k-in'/></c></row>")
                        End If
                    End If
                    ' This is exclusive with the λ ≤ λr case above, so at most one flange-buckling
                    ' formula runs.
                    If Lamdaf > LamdaR Then
                        ResidualInfo = GREEK_Lamda & " greater than " & GREEK_Lamda & "r"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        ' For example, E = 29000 and λ = 30 give Fcr = 0.7·29000/900 ≈ 22.6 ksi.
                        Fcr_2 = 0.7 * MyS.E / Lamdaf ^ 2
                        Mn1 = Fcr_2 * MyS.Syy
                        MyXML.MyRow.Add("<row><c><x v='F'/><s v='cr'/><x v='= 0.70'/></c><f v='0'><n><x v='E'/></n><d><x v='" & GREEK_Lamda & "'/><e v='2'/></d></f><c><x v='= " & CStr(Round(Fcr_2, 3)) & "ksi, Eq. F6-4'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v='M'/><s v='n2.yy'/><x v='= F'/><s v='cr'/><x v='S'/><s v='yy'/></c><c><x v='= " & CStr(Round(Mn1, 3)) & "k-in, Eq. F6-3'/></c></row>")
                        If Mn1 < MuY_AISC_360_22 Then
                            MyEQ = "AISC 360-22: Eq. Mny F6-3, F6-4 Local Flange Buckling"
                            MuY_AISC_360_22 = Mn1
                            MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= M'/><s v='n.y2'/></c><c><x v='= " & CStr(Round(MuY_AISC_360_22, 2)) & "k-in'/></c></row>")
                        End If
                    End If
                Else
                    MyXML.MyRow.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                End If
            End If
            If MyS.Type = 1 Then
                ' Uses the diameter-to-wall ratio. With E/Fy = 580 the limits are 40.6 for λp,
                ' 179.8 for λr and 261 for the 0.45 cap, so the three ranges below are ordered and
                ' cover every λ up to the cap.
                Lamdaf = MyS.D / MyS.tP
                LamdaPf = 0.07 * MyS.E / MyS.Fy
                LamdaR = 0.31 * MyS.E / MyS.Fy
                Bf_2tf = 0.45 * MyS.E / MyS.Fy
                ' Beyond 0.45·E/Fy the strength is set to 0, and the jump goes straight to the
                ' final output row.
                If Lamdaf > Bf_2tf Then
                    MuY_AISC_360_22 = 0
                    MyEQ = "AISC 360-12: Mny Pipe Section " & GREEK_Lamda & " greater limit Lamda for slender members"
                    MyXML.MyRow.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    GoTo Mny_CIRCLE

                End If
                If Lamdaf <= LamdaPf Then
                    MyEQ = "AISC 360-22: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "p Eq F8.1"
                    MyXML.MyRow.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    MuY_AISC_360_22 = MyS.Fy * MyS.Zyy
                    MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= F'/><s v='y'/><x v='Z'/><s v='yy'/></c><c><x v='= " & CStr(Round(MuY_AISC_360_22, 2)) & "k-in, Eq. F8.1'/></c></row>")
                ElseIf Lamdaf > LamdaPf And Lamdaf <= LamdaR Then
                    MyEQ = "AISC 360-22: Mny " & GREEK_Lamda & " smaller " & GREEK_Lamda & "r but greater than " & GREEK_Lamda & "p Eq F8-2"
                    MyXML.MyRow.Add("<row><c><x v='" & MyEQ & "'/></c></row>")
                    ' The term E/(D/tP) is the same as E/λ, because λ was computed as D/tP above.
                    MuY_AISC_360_22 = (0.021 * MyS.E / (MyS.D / MyS.tP) + MyS.Fy) * MyS.Syy
                    MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= ('/></c><f v='0'><n><x v='0.021 E'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='+ F'/><s v='y'/><x v=') S'/><s v='yy'/><x v='= " & CStr(Round(MuY_AISC_360_22, 3)) & "k-in, Eq. F8-2'/></c></row>")
                ElseIf Lamdaf > LamdaR And Lamdaf <= Bf_2tf Then
                    MuY_AISC_360_22 = 0.33 * MyS.E * MyS.Syy / (MyS.D / MyS.tP)
                    MyEQ = "AISC 360-22: Mny, " & GREEK_Lamda & "greater than Limit maximum " & GREEK_Lamda & "Eq F8-3, F8-4"
                    MyXML.MyRow.Add("<row><c><x v='M'/><s v='n.yy'/><x v='= 0.33'/></c><f v='0'><n><x v='E S'/><s v='yy'/></n><d><x v='D/t'/><s v='p'/></d></f><c><x v='= " & CStr(Round(MuY_AISC_360_22, 3)) & "k-in, Eq. F8-4'/></c></row>")
                End If
            End If
            If MyS.Type = 2 Then
                ' Starts from the plastic moment Fy·Zyy; Mpy keeps this value as the upper end of
                ' every interpolation below.
                MuY_AISC_360_22 = MyS.Fy * MyS.Zyy
                Mpy = MuY_AISC_360_22
                MyEQ = "AISC 360-22: EQ. F7-1"
                'Check local buckling reduction
                Bf_2tf = MyS.D - 2 * MyS.tf
                LamdaPf = 1.12 * Sqrt(MyS.E / MyS.Fy)
                LamdaR = 1.4 * Sqrt(MyS.E / MyS.Fy)
                Lamdaf = Bf_2tf / MyS.tf
                ' Cv1 records the flange class: 0 is compact, 1 is noncompact and 2 is slender.
                ' Case 0 leaves the result at Fy·Zyy.
                If Lamdaf <= LamdaPf Then
                    Cv1 = 0
                ElseIf Lamdaf > LamdaPf And Lamdaf <= LamdaR Then
                    Cv1 = 1
                ElseIf Lamdaf > LamdaR Then
                    Cv1 = 2
                End If
                Dim Limit_Check As Double = MyS.Syy * MyS.Fy
                Select Case Cv1
                    Case 1
                        ' Interpolates from Mpy at λp down to Fy·Syy at λr; the denominator is
                        ' positive because λp < λ ≤ λr.
                        Mn1 = Mpy - (Mpy - MyS.Fy * MyS.Syy) * (Lamdaf - LamdaPf) / (LamdaR - LamdaPf)
                        ResidualInfo = "Mn2= Mp - (Mp - Fy Syy) * (Lamda - LamdaP) / (LamdaR - LamdaP) = " & CStr(Round(Mn1, 3)) & " EQ. F7-2"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        Mn1 = Min(Mpy, Mn1)
                        If Mn1 < MuY_AISC_360_22 Then MyEQ = "AISC 360-22: EQ. F7-2 controls"
                        MuY_AISC_360_22 = Min(Mn1, MuY_AISC_360_22)
                    Case 2
                        Dim Se_xx As Double
                        ' Effective width is capped at the full width b, so the ineffective part
                        ' b - be used below is never based on a width larger than b.
                        Dim Be As Double = 1.92 * MyS.tw * Sqrt(MyS.E / MyS.Fy) * (1 - 0.38 / Lamdaf * Sqrt(MyS.E / MyS.Fy))
                        Be = Min(Be, Bf_2tf)
                        ResidualInfo = "be= 1.92 tw Sqrt(E/Fy)(1 - (0.38 / Lamda) Sqrt(E / MyS.Fy)) = " & CStr(Round(Be, 3)) & " inch Eq. F7-4 not greater b Table 4.1"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        ' The ineffective flange strip's inertia is removed from Iyy and the
                        ' remainder divided by half the width bf to get an approximate effective
                        ' modulus.
                        Dim Ixx_m As Double = MyS.tf * (Bf_2tf - Be) * (0.5 * (MyS.bf - 0.5 * MyS.tf)) ^ 2
                        ResidualInfo = "reduction in compression flange Iyy.m = tf (b - be)(0.5 * (bf - 0.5tf)) ^ 2= " & CStr(Round(Ixx_m, 3)) & " in4"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        ' Dividing the removed inertia by half of bf turns it into a
                        ' section-modulus loss, which is taken off Syy.
                        Se_xx = MyS.Syy - Ixx_m / (0.5 * MyS.bf)
                        ResidualInfo = "Se.yy= Syy - Iyy.m/0.5bf = " & CStr(Round(Se_xx, 3)) & " in3 approximate"
                        Mn1 = MyS.Fy * Se_xx
                        ' Capped at Fy·Syy, so the effective-width result never exceeds the yield
                        ' moment.
                        Mn1 = Min(Mn1, Limit_Check)
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        If Mn1 < MuY_AISC_360_22 Then MyEQ = "AISC 360-22: EQ. F7-3, F7-4"
                        MuY_AISC_360_22 = Min(Mn1, MuY_AISC_360_22)
                    Case 0
                    Case Else
                End Select
                'Check local web buckling
                Bf_2tf = MyS.bf - 2 * MyS.tw
                Lamdaf = Bf_2tf / MyS.tf
                LamdaPf = 2.42 * Sqrt(MyS.E / MyS.Fy)
                LamdaR = 5.7 * Sqrt(MyS.E / MyS.Fy)
                If Lamdaf <= LamdaPf Then

                    Cv2 = 0
                ElseIf Lamdaf > LamdaPf And Lamdaf <= LamdaR Then
                    Cv2 = 1
                ElseIf Lamdaf > LamdaR Then
                    Cv2 = 2
                End If
                Select Case Cv2
                    Case 1
                        Dim Mn3 As Double
                        ' Interpolates between Mpy and Fy·Syy in the same way as the flange case,
                        ' and only a lower value replaces the current result.
                        Mn3 = Mpy - (Mpy - Limit_Check) * (Lamdaf - LamdaPf) / (LamdaR - LamdaPf)
                        ResidualInfo = "Mn3= Mp - (Mp - Fy Sxx) * (Lamdaw - LamdaPW) / (LamdaRW - LamdaPW) = " & CStr(Round(Mn3, 3)) & " EQ. F7-3"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        Mn3 = Min(Mn3, Mpy)
                        If Mn3 < MuY_AISC_360_22 Then
                            MyEQ = "AISC 360-22: F7-6 web local buckling controls"
                            MuY_AISC_360_22 = Mn3
                        End If
                    Case 2
                        ' A slender web replaces the result outright with Rpg Fy Syy instead of
                        ' taking the minimum, so any lower flange or earlier value is overwritten
                        ' here.
                        MuY_AISC_360_22 = 0
                        ' The tw factors cancel, so this equals 2(bf - 2tw)/D; for example, bf =
                        ' 8, tw = 0.5 and D = 8 give 1.75.
                        Dim Hae = 2 * (MyS.bf - 2 * MyS.tw) * MyS.tw / (MyS.D * MyS.tw)
                        ResidualInfo = GREEK_ALPHA & "w= 2 (bf -2 tw) * tw / (D tw) = " & CStr(Round(Hae, 3)) & " for slender HSS but calculated for flange"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        ' Since λ exceeds 5.7·√(E/Fy) in this case, the bracket is positive and
                        ' rpg is below 1.
                        Dim rpg = 1 - Hae / (1200 + 300 * Hae) * ((MyS.bf - 2 * MyS.tw) / MyS.tf - 5.7 * Sqrt(MyS.E / MyS.Fy))
                        ResidualInfo = "rpg= 1 - " & GREEK_ALPHA & "W/(1200 + 300 " & GREEK_ALPHA & "W) (T/tw - 5.7 (E/Fy)^0.5)= " & CStr(Round(rpg, 3)) & ",Eq. F5-6"
                        MyXML.MyRow.Add("<row><c><x v='" & ResidualInfo & "'/></c></row>")
                        MuY_AISC_360_22 = rpg * MyS.Fy * MyS.Syy
                        ResidualInfo = "Mn = Rpg Fy Syy = " & CStr(Round(MuY_AISC_360_22, 3)) & " k-in"
                        MyEQ = "AISC 360-22: EQ F7-7"
                    Case 0
                    Case Else
                End Select
                Dim Lrb As Double
                Dim Lvb As Double
                ' Lb and Ly are multiplied by 12, so they are taken in feet and compared in
                ' inches, and the shorter one governs. When that length does not exceed Lrb, no
                ' lateral-torsional reduction is applied.
                Lrb = 0.13 * MyS.E * MyS.rX * Sqrt(MyS.J * MyS.A) / Mpy
                Lvb = min(MyB.Lb * 12, MyB.Ly * 12)
                If Lvb > Lrb Then
                    Dim Lpb As Double
                    ' Lpb uses 0.7·Fy·Sxx in its denominator and decides between the two formulas
                    ' below.
                    Lpb = 2 * MyS.E * MyS.rX * Sqrt(MyS.J * MyS.A) / (0.7 * MyS.Fy * MyS.Sxx)
                    If Lvb > Lpb Then
                        Dim Fcr_4 As Double
                        ' Used when the length exceeds both Lrb and Lpb; Cb scales the value
                        ' directly, and it replaces the result only if it is lower.
                        Fcr_4 = 2 * MyS.E * MyB.Cb * Sqrt(MyS.J * MyS.A) / (Lvb / MyS.rY)
                        If Fcr_4 < MuY_AISC_360_22 Then
                            MuY_AISC_360_22 = Fcr_4
                            MyEQ = "AISC 360-22: EQ F7-11"
                        End If

                    Else
                        Dim Fcr_4 As Double
                        ' Here Lrb < Lvb ≤ Lpb, so Lpb - Lrb is positive. The value moves from
                        ' Cb·Mpy at Lrb toward Cb·0.7·Fy·Syy at Lpb and is capped at Mpy.
                        Fcr_4 = MyB.Cb * (Mpy - (Mpy - 0.7 * Limit_Check) * (Lvb - Lrb) / (Lpb - Lrb))
                        Fcr_4 = Min(Fcr_4, Mpy)
                        If Fcr_4 < MuY_AISC_360_22 Then
                            MuY_AISC_360_22 = Fcr_4
                            MyEQ = "AISC 360-22: EQ F7-10"
                        End If
                    End If
                End If
            End If
            If MyS.Type = 6 Or MyS.Type = 5 Then
                ' Types 5 and 6 take Fy·Syy with no slenderness or lateral checks.
                MuY_AISC_360_22 = MyS.Fy * MyS.Syy
            End If
Mny_CIRCLE:
            ' Multiplies by the resistance factor and divides by 12 to report k-ft; for example,
            ' RbY = 0.9 and 600 k-in give 45 k-ft.
            MyXML.MyRow.Add("<row><c><x v='" & GREEK_PHI & "M'/><s v='n.y'/><x v='= " & CStr(Round(MyC.RbY, 3)) & " x " & CStr(Round(MuY_AISC_360_22, 2)) & "k-in/12 in/ft'/></c><c><x v='= " & CStr(Round((MyC.RbY * MuY_AISC_360_22 / 12), 2)) & "k-ft'/></c></row>")
            Return MyC.RbY * MuY_AISC_360_22 / 12
        End Function
        ''' <summary>
        ''' ClassType 0 takes the plastic moment Mpls_xx, 1 interpolates toward Mel_xx, and any
        ''' other value uses Mel_xx reduced by Fn/Fy. The result is then multiplied by RbX. Unlike
        ''' the steel-only function, there is no division by 12, and units and rounding come from
        ''' MyI.
        ''' </summary>
        Public Function AISC_360_Mnuxx_CompositeFilled(ByRef MyS As SteelBeam, ByRef ClassType As Integer, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As Steel_Code) As Double
            Select Case ClassType
                Case 0
                    AISC_360_Mnuxx_CompositeFilled = MyS.Mpls_xx
                    MyXML.Add_SimpleEqual("M", "u.xx", "Mpls.xx = " & CStr(Round(AISC_360_Mnuxx_CompositeFilled, MyI.RoundM)), MyI.UnitM & " for compact section")
                Case 1
                    MyXML.Add_SimpleText("Section is non-compact:")
                    Dim Ungla = AISC_360_22_LamdaComposite(MyS, False, MyXML)
                    Dim LamdaP_Comp = AISC_360_22_Composite_LamdaP_Bending(MyS, False, MyXML)
                    Dim LamdaR_Comp = AISC_360_22_Composite_LamdaR_Bending(MyS, False, MyXML)
                    ' This is the fraction of the way from λp to λr; for example, λ halfway
                    ' between them gives 0.5, so Mn is the average of Mpls_xx and Mel_xx.
                    Dim RatioT = (Ungla - LamdaP_Comp) / (LamdaR_Comp - LamdaP_Comp)
                    MyXML.Add_FractionTwoByTwo("rat", "1", GREEK_Lamda, "comp", "", "-" & GREEK_Lamda, "pf", "", GREEK_Lamda, "rf", "", GREEK_Lamda, "pf", "", CStr(Round(RatioT, 3)), " ")
                    AISC_360_Mnuxx_CompositeFilled = MyS.Mpls_xx - (MyS.Mpls_xx - MyS.Mel_xx) * RatioT
                    MyXML.Add_ThreeParameterMerge("M", "u.xx", "M", "pls.xx", "", "-", "rat.1 (", "M", "pls.xx", "", "-", "M", "el.xx", "", ")", CStr(Round(AISC_360_Mnuxx_CompositeFilled, MyI.RoundM)), MyI.UnitM & " Eq. I3-5b")
                Case Else
                    Dim Lamda = AISC_360_22_LamdaComposite(MyS, False, MyXML)
                    Dim Fcr = AISC_360_22_FnComposite(MyS, Lamda, MyXML)
                    ' Min with 1 keeps the slender result at or below Mel_xx even when Fn exceeds
                    ' Fy.
                    AISC_360_Mnuxx_CompositeFilled = MyS.Mel_xx * Min(Fcr / MyS.Fy, 1)
                    MyXML.Add_FractionTwoByOne("M", "u.xx", "M", "el.xx", "", "f", "n", "", "f", "y", "", CStr(Round(AISC_360_Mnuxx_CompositeFilled, MyI.RoundM)), MyI.UnitM & " approximate equation, fn smaller equal to fy")
            End Select
            ' Applies the resistance factor to whichever branch ran, so the function returns a
            ' factored moment.
            AISC_360_Mnuxx_CompositeFilled = AISC_360_Mnuxx_CompositeFilled * MyC.RbX
            MyXML.Add_TwoParameterMultiply("M", "nu.xx", GREEK_PHI, "b", "M", "u.xx", CStr(Round(AISC_360_Mnuxx_CompositeFilled, MyI.RoundM)), " ")
        End Function
        ''' <summary>
        ''' The same three-way choice as the x-axis function, using the y-axis properties, True for
        ''' the helpers' axis flag and RbY as the factor.
        ''' </summary>
        Public Function AISC_360_Mnuyy_CompositeFilled(ByRef MyS As SteelBeam, ByRef ClassType As Integer, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As Steel_Code) As Double
            Select Case ClassType
                Case 0
                    AISC_360_Mnuyy_CompositeFilled = MyS.Mpls_yy
                    MyXML.Add_SimpleEqual("M", "u.yy", "Mpls.yy = " & CStr(Round(AISC_360_Mnuyy_CompositeFilled, MyI.RoundM)), MyI.UnitM & " for compact section")
                Case 1
                    MyXML.Add_SimpleText("Section is non-compact:")
                    Dim Ungla = AISC_360_22_LamdaComposite(MyS, True, MyXML)
                    Dim LamdaP_Comp = AISC_360_22_Composite_LamdaP_Bending(MyS, True, MyXML)
                    Dim LamdaR_Comp = AISC_360_22_Composite_LamdaR_Bending(MyS, True, MyXML)
                    Dim RatioT = (Ungla - LamdaP_Comp) / (LamdaR_Comp - LamdaP_Comp)
                    MyXML.Add_FractionTwoByTwo("rat", "1y", GREEK_Lamda, "comp", "", "-" & GREEK_Lamda, "pf", "", GREEK_Lamda, "rf", "", GREEK_Lamda, "pf", "", CStr(Round(RatioT, 3)), " ")
                    ' Repeats the RatioT expression inline, so the reported ratio and the value
                    ' used here are the same.
                    AISC_360_Mnuyy_CompositeFilled = MyS.Mpls_yy - (MyS.Mpls_yy - MyS.Mel_yy) * (Ungla - LamdaP_Comp) / (LamdaR_Comp - LamdaP_Comp)
                    MyXML.Add_ThreeParameterMerge("M", "u.yy", "M", "pls.yy", "", "-", "rat.1y (", "M", "pls.yy", "", "-", "M", "el.yy", "", ")", CStr(Round(AISC_360_Mnuyy_CompositeFilled, MyI.RoundM)), MyI.UnitM & " Eq. I3-5b")
                Case Else
                    Dim Lamda = AISC_360_22_LamdaComposite(MyS, True, MyXML)
                    Dim Fcr = AISC_360_22_FnComposite(MyS, Lamda, MyXML)
                    AISC_360_Mnuyy_CompositeFilled = MyS.Mel_yy * Min(Fcr / MyS.Fy, 1)
                    MyXML.Add_FractionTwoByOne("M", "u.yy", "M", "el.yy", "", "f", "n", "", "f", "y", "", CStr(Round(AISC_360_Mnuyy_CompositeFilled, MyI.RoundM)), MyI.UnitM & " approximate equation, fn smaller equal to fy")
            End Select
            ' The factored y-axis result is returned in the units of MyI.UnitM.
            AISC_360_Mnuyy_CompositeFilled = AISC_360_Mnuyy_CompositeFilled * MyC.RbY
            MyXML.Add_TwoParameterMultiply("M", "nu.yy", GREEK_PHI, "b", "M", "u.yy", CStr(Round(AISC_360_Mnuyy_CompositeFilled, MyI.RoundM)), " ")
        End Function
    End Class
End Module
