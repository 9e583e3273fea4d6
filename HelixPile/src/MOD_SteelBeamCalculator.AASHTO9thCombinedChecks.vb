' Computes AASHTO LRFD 9th-edition steel member resistances and logs each intermediate value to
' the MyXML_Result printout. The web local-buckling routine gets its slenderness limit from the
' Lamda_rw helper, classifies the web, and returns Mn in k-ft with Rpc and the compactness flag
' through ByRef arguments. The load-shedding routine compares web slenderness with a limit
' supplied by the caller. Only when that limit is exceeded does it get the web ratio from the Awc
' routine, which for section type 2 first fills plate coefficients and an effective width. The
' combined check weighs factored P, Mxx and Myy against the Beam_Check capacities, returns the
' interaction ratio and reports the remaining moment capacities.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Conversion
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Information
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.String
Imports System.Windows.Forms
Imports HelixPile.MOD_SteelBeams
Imports HelixPile.MOD_SteelCodes

Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator


#Region "AASHTO 9th EDITION"

        ''' <summary>
        ''' Fy times a section modulus is worked in kip-inches and divided by 12 only at the end.
        ''' IsCompactFlex is only ever set to True here, so on the non-compact and slender paths it
        ''' keeps whatever value the caller passed in. Rpc is returned as Zxx/Sxx on the compact and
        ''' slender paths and as the interpolated factor on the non-compact path.
        ''' </summary>
        Function AASHTO_9TH_H_Mnx(ByRef S As SteelBeam, ByRef MyB As MOD_SteelBeams.Beam_Check, ByRef MyI As ProjectInformation,
                                  ByRef MyXML As MyXML_Result, ByRef Rpc As Double, ByRef IsCompactFlex As Boolean) As Double
            'FOR AASHTO LRFD 9TH EDITION
            '-----------------------------------------------------------------------------
            'PURPOSE: TO FIND Mnx FOR WEB LOCAL BUCKLING OF I SECTIONS
            '         AS DEFINED IN (AASHTO LRFD 9th Ed. APPENDIX A6.2), accounting for section are compact or non-compact
            'INPUT  : S                : Section properties of the beam
            'OUTPUTS: AASHTO_9TH_H_Mnx : Mnx in k-ft
            '         Rpc              : Web plastification factor
            '         IsCompactFlex    : True if the web is compact
            '         MyXML            : Printout Steps

            'LOCAL VARIABLES
            Dim Dcp As Double 'Depth of the web in compression at the plastic moment
            Dim Dc As Double  'Depth of the web in compression in the elastic range
            Dim Mn As Double  'Nominal moment for local buckling
            Dim Lamda_pw As Double
            Dim Lamda_pwMax As Double
            Dim Myc As Double 'Yield moment for the compression flange
            Dim Mp As Double  'Plastic moment
            Dim Rh As Double
            Dim Lamda_rw As Double
            Dim Awc As Double

            MyXML.Add_SimpleText("Examine local buckling for I section A6.2, pg. 6-357")

            'STEP #1: ASSIGN Dcp, Dc, Myc, Mp
            Dcp = 0.5 * S.D - S.tf
            ' Dc is set equal to Dcp, which treats the web as split evenly about mid-depth. Dcp/Dc
            ' below is therefore 1, so Lamda_pwMax equals Lamda_rw and Lamda_pwDc equals Lamda_pw.
            Dc = 0.5 * S.D - S.tf
            Myc = S.Fy * S.Sxx
            Mp = S.Fy * S.Zxx
            Rh = 1.0# 'Only for homogeneous sections or non-hybrid sections
            ' Rpc starts as the shape factor Mp/Myc, for example Zxx 60 and Sxx 54 give 1.111.
            ' Only the non-compact branch replaces it.
            Rpc = S.Zxx / S.Sxx

            'STEP #2: FIND Lamda_rw, Lamda_pw
            Awc = 2 * Dc * S.tw / (S.bf * S.tf)
            Lamda_rw = AASHTO_9TH_LAMDA_rw(S, Awc)
            ' Example: E 29000 and Fy 50 give sqrt(E/Fy) = 24.08. With Mp/Myc = 1.12 the divisor
            ' is (0.6048 - 0.09)^2 = 0.265, so Lamda_pw is about 90.9 before the cap on the next
            ' lines.
            Lamda_pw = Math.Sqrt(S.E / S.Fy) / (0.54 * Mp / (Rh * Myc) - 0.09) ^ 2
            Lamda_pwMax = Lamda_rw * Dcp / Dc
            Lamda_pw = Math.Min(Lamda_pw, Lamda_pwMax)

            'STEP #3: DETERMINE IF SECTION IS COMPACT OR NON-COMPACT
            Dim lamda As Double
            Dim Lamda_pwDc As Double
            ' Uses the plastic compression depth. With Dcp 9.5 and tw 0.4 the ratio is 47.5, below
            ' 90.9, so Mn is the full Mp.
            If 2 * Dcp / S.tw <= Lamda_pw Then
                IsCompactFlex = True
                MyXML.Add_SimpleText("Section is compact for local buckling")
                Mn = Mp
            Else
                MyXML.Add_SimpleText("Section is non-compact for local buckling")
                lamda = 2 * Dc / S.tw
                ' Because Dc equals Dcp, reaching this branch means lamda already exceeds
                ' Lamda_pw. When lamda is also below Lamda_rw, the interpolation denominator below
                ' is therefore positive.
                If lamda < Lamda_rw Then
                    Lamda_pwDc = Lamda_pw * (Dc / Dcp)
                    Lamda_pwDc = Math.Min(Lamda_pwDc, Lamda_rw)
                    ' Interpolates linearly from Mp/Myc at lamda = Lamda_pwDc down to Rh at lamda
                    ' = Lamda_rw, and the Min cap keeps Rpc*Myc at or below Mp. Example: Mp/Myc
                    ' 1.12 and lamda halfway give a factor of 1 - 0.107*0.5 = 0.946, so Rpc =
                    ' 0.946*1.12 = 1.06.
                    Rpc = Math.Min(1 - (1 - Rh * Myc / Mp) * (lamda - Lamda_pwDc) / (Lamda_rw - Lamda_pwDc), 1) * Mp / Myc
                    Mn = Rpc * Myc
                Else
                    ' From Lamda_rw upward, Mn is the yield moment Myc while Rpc keeps its Zxx/Sxx
                    ' value.
                    MyXML.Add_SimpleText("Slender section, local equations not applible, set elastic moment strength, LTB only to be examined.")
                    Mn = Myc
                End If
            End If

            'Convert to k-ft
            Mn = Mn * (1 / 12)
            MyXML.Add_SimpleEqual("M", "nx.loc", CStr(Round(Mn, 3)), "k-ft")
            Return Mn
        End Function

        ''' <summary>
        ''' Clamps (3.1 + 5/awc)*sqrt(E/Fy) between 4.6 and 5.7 times sqrt(E/Fy). Example: awc 1.9
        ''' gives 5.73, which is clipped to 5.7; awc 5 gives 4.1, which is raised to 4.6. An awc of
        ''' zero yields Double infinity, which the Min reduces to the upper bound.
        ''' </summary>
        Function AASHTO_9TH_LAMDA_rw(ByRef S As SteelBeam,
                                     ByRef awc As Double) As Double
            Dim lamda_rw As Double
            Dim minLambda_rw As Double
            Dim maxLambda_rw As Double
            minLambda_rw = 4.6 * Math.Sqrt(S.E / S.Fy)
            maxLambda_rw = 5.7 * Math.Sqrt(S.E / S.Fy)
            lamda_rw = Math.Max((3.1 + 5 / awc) * Math.Sqrt(S.E / S.Fy), minLambda_rw)
            lamda_rw = Math.Min(lamda_rw, maxLambda_rw)
            Return lamda_rw
        End Function

        ''' <summary>
        ''' Fcr is only used when the web ratio has to be computed for section type 2, where it
        ''' feeds the effective width. Lamda_rweb is the limit for bending about x. For type 2 bent
        ''' about y, lamda_rflange replaces it, because the walls spanning bf then act as the web.
        ''' </summary>
        Function AASHTO_9TH_Rb(ByRef S As SteelBeam, ByRef IsXaxis As Boolean, ByRef Fcr As Double,
                               ByRef MyXML As MyXML_Result, ByRef Lamda_rweb As Double, ByRef lamda_rflange As Double) As Double
            'FOR AASHTO LRFD 9TH EDITION
            'PURPOSE: TO FIND Rb ACCORDING TO AASHTO LRFD Ed. ART. 6.10.1.10.2, 6-151, compressed web
            'INPUT  : S  : Section properties of the beam
            '         Awc: Area of the compression region of the web
            '         tw : thickness of the web
            '         Dc : Depth of the web in compression in its elastic range
            'OUTPUT : Rb : Web load-shedding factor
            'VERSION: 09.03.2017
            Dim Rb As Double
            Dim D As Double
            Dim tw As Double
            Dim m As Double
            Dim Lamda_rw As Double
            Lamda_rw = Lamda_rweb

            MyXML.Add_SimpleText("Calculate web load-shedding factor Rb, pgs. 6-151, 6-152")


            'STEP 1 - Dc, tw
            Select Case S.Type
                ' Type 2 uses tP for every wall. The compressed depth is half the dimension across
                ' the bending axis less one wall: D about x, bf about y.
                Case 2
                    If IsXaxis Then
                        D = 0.5 * S.D - S.tP
                    Else
                        D = 0.5 * S.bf - S.tP
                        Lamda_rw = lamda_rflange
                    End If
                    tw = S.tP
                ' All other types use half the depth less one flange, with the web thickness tw.
                Case Else
                    D = 0.5 * S.D - S.tf
                    tw = S.tw
            End Select

            MyXML.Add_SimpleEqual("D", "c", CStr(Round(D, 3)), "in")
            MyXML.Add_SimpleEqual("t", "w", CStr(Round(tw, 3)), "in")

            m = 2 * D / tw

            'STEP 2 - Lamda_rw
            MyXML.Add_FractionSimple("m", "", "", "D", "c", "", "", "t", "w", "", "", CStr(Round(m, 4)), ", Eq. 6.10.1.10.2-1")

            MyXML.Add_SimpleEqual(GREEK_Lamda, "rw", CStr(Round(Lamda_rw, 3)), " from previous calculations")

            ' This repeats m from above. At or below the limit there is no load shedding, so Rb
            ' stays 1 and Awc is never computed.
            If 2 * D / tw <= Lamda_rw Then 'Eq. 6.10.1.10.2-1
                Rb = 1
                MyXML.Add_SimpleEqual("R", "b", "1", " m smaller than " & GREEK_Lamda & ".rw")
            Else
                MyXML.Add_SimpleText("m greater than " & GREEK_Lamda & ".rw")

                Dim Awc As Double
                ' The axis flag and both limits are passed through so the Awc routine picks the
                ' matching width, thickness and slenderness limit for type 2.
                Awc = AASHTO_9TH_Awc(S, IsXaxis, Fcr, MyXML, Lamda_rweb, lamda_rflange)

                ' Example: awc=2 gives a coefficient of 2/1800 = 1.11e-3, so Rb drops by about
                ' 0.11 when m exceeds Lamda_rw by 100.
                Rb = 1 - Awc / (1200 + 300 * Awc) * (2 * D / tw - Lamda_rw) 'Eq. 6.10.1.10.2-3
                MyXML.Add_SimpleEqual("R", "b", "1 - awc /(1200 + 300 awc) (2 Dc/ tw - " & GREEK_Lamda & " rw)=" & CStr(Round(Rb, 3)), ", Eq. 6.10.1.10.2-3")

                ' Past Lamda_rw the expression is below 1 for any positive awc, so this cap
                ' only keeps Rb from rising above 1 when awc is negative.
                Rb = Math.Min(Rb, 1)
                MyXML.Add_SimpleEqual("R", "b", CStr(Round(Rb, 3)), " but one or smaller")

            End If

            Return Rb
        End Function

        ''' <summary>
        ''' For type 2 the ratio uses an effective compression area, half of the effective width be
        ''' times tP. Here be spans the plate with the opposite limit: the flange limit for bending
        ''' about x and the web limit about y. Other types reproduce the plain 2*Dc*tw/(bf*tf)
        ''' formula used by the moment routine.
        ''' </summary>
        Function AASHTO_9TH_Awc(ByRef S As SteelBeam, ByRef IsXaxis As Boolean, ByRef Fcr As Double,
                                ByRef MyXML As MyXML_Result, ByRef Lamda_rweb As Double, ByRef lamda_rflange As Double) As Double
            Dim be As Double
            Dim D As Double
            Dim C1 As Double
            Dim C2 As Double
            Dim C3 As Double
            Dim b1 As Double
            Dim t1 As Double
            Dim AddTwice As Boolean
            Dim Ac As Double
            Dim Lambda_r As Double

            If S.Type = 2 Then
                ' C1 to C3, b1, t1 and AddTwice are fresh locals here. Section types the
                ' coefficient routine does not assign therefore pass zeros to the effective-width
                ' call.
                AASHTO_9TH_SET_C1C2C3(S, IsXaxis, C1, C2, C3, b1, t1, AddTwice)
                If IsXaxis Then
                    Lambda_r = lamda_rflange
                    be = AASHTO_9TH_be(S.bf, S.tP, Lambda_r, S.Fy, Fcr, C1, C2, C3, MyXML)
                Else
                    Lambda_r = Lamda_rweb
                    be = AASHTO_9TH_be(S.D, S.tP, Lambda_r, S.Fy, Fcr, C1, C2, C3, MyXML)
                End If
                ' Only half of the effective width is counted as compression area. Example: be 6
                ' and tP 0.5 give Ac 1.5.
                Ac = 0.5 * be * S.tP
                If IsXaxis Then
                    D = 0.5 * S.D - S.tP
                Else
                    D = 0.5 * S.bf - S.tP
                End If
                ' Example about x: D 12 and tP 0.5 give a depth of 5.5, and with Ac 1.5 the ratio
                ' is 2*5.5*0.5/1.5 = 3.67.
                AASHTO_9TH_Awc = 2 * D * S.tP / Ac
            Else
                D = 0.5 * S.D - S.tf
                AASHTO_9TH_Awc = 2 * D * S.tw / (S.bf * S.tf)
            End If
        End Function

        ''' <summary>
        ''' Fills the width coefficients per section type and axis, and C3 is zero in every branch
        ''' that assigns values. Types 1, 5, 6 and 9 about x, and any type not listed on either
        ''' axis, leave every ByRef output as the caller passed it.
        ''' </summary>
        Sub AASHTO_9TH_SET_C1C2C3(ByRef S As SteelBeam, ByRef IsXaxis As Boolean,
                                  ByRef C1 As Double, ByRef C2 As Double, ByRef C3 As Double, ByRef b1 As Double, ByRef t1 As Double, ByRef AddTwice As Boolean)
            If IsXaxis Then
                Select Case S.Type
                    Case 1, 5, 6, 9
                    Case 0, 3, 8, 10
                        ' Welded sections deduct two flange thicknesses from the clear width,
                        ' while others deduct two times S.k.
                        If S.IsWelded Then
                            b1 = S.D - 2 * S.tf
                        Else
                            b1 = S.D - 2 * S.k
                        End If
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case 2
                        t1 = S.tP
                        ' Type 2 deducts three wall thicknesses. Cold-formed plates take C1 0.22
                        ' and others 0.2, both with C2 1.38, and AddTwice is set.
                        b1 = S.D - 3 * S.tP
                        If S.IsColdFormed Then
                            C1 = 0.22
                            C2 = 1.38
                            C3 = 0.0#
                        Else
                            C1 = 0.2
                            C2 = 1.38
                            C3 = 0.0#
                        End If
                        AddTwice = True
                    Case 7
                        b1 = S.D
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case 4
                        If S.IsWelded Then
                            b1 = S.D - 2 * S.tf
                        Else
                            b1 = S.D - 2 * S.k
                        End If
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case Else
                End Select

            Else
                Select Case S.Type
                    Case 0, 3, 8, 10
                        b1 = S.bf
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case 2
                        t1 = S.tP
                        ' The same type-2 rule as about x, applied across bf.
                        b1 = S.bf - 3 * S.tP
                        If S.IsColdFormed Then
                            C1 = 0.22
                            C2 = 1.38
                            C3 = 0.0#
                        Else
                            C1 = 0.2
                            C2 = 1.38
                            C3 = 0.0#
                        End If
                        AddTwice = True
                    Case 7
                        b1 = S.bf
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case 4
                        If S.IsWelded Then
                            b1 = S.bf - 2 * S.tf
                        Else
                            b1 = S.bf - 2 * S.k
                        End If
                        C1 = 0.18
                        C2 = 1.49
                        C3 = 0.0#
                    Case Else
                End Select

            End If
        End Sub

        ''' <summary>
        ''' P is positive in compression. MyC and MyEQ are not read here. Max and May return the
        ''' moment one axis could still carry with the other two actions held, or the full MaX and
        ''' MaY when the ratio exceeds 1.
        ''' </summary>
        Function AASHTO_9TH_COMBINED_CHECKS(ByRef S As SteelBeam, ByRef IsCompactFlex As Boolean, ByRef MyB As MOD_SteelBeams.Beam_Check,
                                             ByRef MyC As MOD_SteelCodes.Steel_Code, ByRef MyEQ As String, ByVal P As Double, ByVal Mxx As Double, ByVal Myy As Double,
                                             ByRef MyXML As MyXML_Result, ByRef Max As Double, ByRef May As Double) As Double

            Dim URatio As Double

            'AASHTO 9th Edition
            '-------------------------------------------------------------------------------------------------------------------------------
            'PURPOSE: TO EXAMINE COMBINED CHECKS FOR BEAM-COLUMN CASE
            '         ACCORDING TO 9th edition 6.8.2.2 and 6.9.2.2
            'INPUT  : P  : Factored axial load, compression positive
            '         Mxx, Myy :  Factored moment about xx and yy axes
            'OUTPUT : Max, May : Maximum allowable moment
            '         AASHTO_9TH_COMBINED_CHECKS : Combined stress ratio

            'local variables
            Dim TempRatio As Double
            TempRatio = 0

            ' This only chooses the printout heading. The arithmetic below branches again on
            ' compactness and on the sign of P.
            If P >= 0 Then
                MyXML.Add_SimpleText("Examine combined beam check with article 6.9.2.2.1 for compression.")
            Else
                MyXML.Add_SimpleText("Examine combined beam check with article 6.8.2.2.1 for tension.")
            End If

            'CASE 1-----------------
            'Compact and axially compressed----------------------------
            'Reference: Text Page : 329-330
            If IsCompactFlex Then
                ' When P is negative the compactness flag changes nothing, because only the
                ' tension block below runs.
                If P >= 0 Then
                    MyXML.Add_SimpleText("Section is compact for flexure under compression:")
                    TempRatio = P / MyB.Pa
                    ' The P/Pa ratio chooses between the two interaction forms at 0.2. Example for
                    ' the low form: P/Pa 0.1, Mxx/MaX 0.4 and Myy/MaY 0.3 give 0.05 + 0.4 + 0.3 =
                    ' 0.75.
                    If TempRatio < 0.2 Then
                        'Eq. 6.9.2.2.1-1
                        URatio = P / (2 * MyB.Pa) + Abs(Mxx) / MyB.MaX + Abs(Myy) / MyB.MaY
                        MyXML.Add_ThreeFractionsAddSubtract("Stress check", "", "", 0,
                                                            "P", "u", "", "2 P", "r", "",
                                                            "+", 0,
                                                            "M", "ux", "", "M", "rx", "",
                                                            "+", 0,
                                                            "M", "uy", "", "M", "ry", "",
                                                            CStr(Round(URatio, 3)), ", Eq. 6.9.2.2.1-1")

                    Else
                        'Eq. 6.9.2.2.1-2
                        URatio = P / MyB.Pa + 8 / 9 * (Abs(Mxx) / MyB.MaX + Abs(Myy) / MyB.MaY)
                        MyXML.Add_ThreeFractionsAddSubtract("Stress check", "", "", 0,
                                                            "P", "u", "", "P", "r", "",
                                                            "+", 0,
                                                            "8 M", "ux", "", "9 M", "rx", "",
                                                            "+", 0,
                                                            "8 M", "uy", "", "9 M", "ry", "",
                                                            CStr(Round(URatio, 3)), ", Eq. 6.9.2.2.1-2")
                    End If
                    ' Each remaining capacity solves the same equation for one moment with the
                    ' other terms held. When the check passes, Max is at least |Mxx| and May at
                    ' least |Myy|. With the example above, Max = (1 - 0.05 - 0.3)*MaX = 0.65*MaX.
                    If URatio <= 1 Then
                        If TempRatio < 0.2 Then
                            Max = (1 - P / (2 * MyB.Pa) - Abs(Myy) / MyB.MaY) * MyB.MaX
                            May = (1 - P / (2 * MyB.Pa) - Abs(Mxx) / MyB.MaX) * MyB.MaY
                        Else
                            ' The 9/8 factor undoes the 8/9 on the moment terms. Example: P/Pa 0.4
                            ' and Myy/MaY 0.3 give (1 - 0.4 - 0.267)*9/8 = 0.375*MaX.
                            Max = (1 - P / MyB.Pa - 8 / 9 * Abs(Myy) / MyB.MaY) * 9 * MyB.MaX / 8
                            May = (1 - P / MyB.Pa - 8 / 9 * Abs(Mxx) / MyB.MaX) * 9 * MyB.MaY / 8
                        End If
                    Else
                        Max = MyB.MaX
                        May = MyB.MaY
                    End If
                End If
            Else
                'Non-Compact and axially compressed----------------------------
                'Reference: Text Page: 335
                If P >= 0 Then
                    MyXML.Add_SimpleText("Section is non-compact for flexure under compression:")
                    ' Non-compact sections use one linear sum with the full axial term for every
                    ' P/Pa, with no 0.2 split.
                    URatio = P / MyB.Pa + Abs(Mxx) / MyB.MaX + Abs(Myy) / MyB.MaY

                    MyXML.Add_ThreeFractionsAddSubtract("Stress check", "", "", 0,
                                                        "P", "u", "", "P", "r", "",
                                                        "+", 0,
                                                        "M", "ux", "", "M", "rx", "",
                                                        "+", 0,
                                                        "M", "uy", "", "M", "ry", "",
                                                        CStr(Round(URatio, 3)), ", Eq. 6.9.2.2.1-1")

                    If URatio <= 1 Then
                        ' The remaining capacity follows the same linear sum. Example: P/Pa 0.3
                        ' and Myy/MaY 0.2 leave 0.5*MaX.
                        Max = (1 - P / MyB.Pa - Abs(Myy) / MyB.MaY) * MyB.MaX
                        May = (1 - P / MyB.Pa - Abs(Mxx) / MyB.MaX) * MyB.MaY
                    Else
                        Max = MyB.MaX
                        May = MyB.MaY
                    End If
                End If  'For compressive load
            End If  'Compact and non-compact cases

            'Case2-----------------
            'Axially tensioned
            If P < 0 Then
                Dim TensionRatio As Double
                ' Tension uses the magnitude of P and the same two forms and 0.2 threshold as
                ' compact compression, whatever the compactness flag holds.
                TensionRatio = Abs(P / MyB.Pa)
                If TensionRatio < 0.2 Then
                    'Eq. 6.8.2.2.1-1
                    URatio = Abs(P / (2 * MyB.Pa)) + Abs(Mxx) / MyB.MaX + Abs(Myy) / MyB.MaY
                    MyXML.Add_ThreeFractionsAddSubtract("Stress check", "", "", 0,
                                                        "P", "u", "", "2 P", "ry", "",
                                                        "+", "",
                                                        "M", "ux", "", "M", "rx", "",
                                                        "+", "",
                                                        "M", "uy", "", "M", "ry", "",
                                                        CStr(Round(URatio, 3)), ", Eq. 6.8.2.2.1-1")

                Else
                    'Eq. 6.8.2.2.1-2
                    URatio = Abs(P / MyB.Pa) + 8 / 9 * (Abs(Mxx) / MyB.MaX + Abs(Myy) / MyB.MaY)
                    MyXML.Add_ThreeFractionsAddSubtract("Stress check", "", "", 0,
                                                        "P", "u", "", "P", "r", "",
                                                        "+", "",
                                                        "8 M", "ux", "", "9 M", "rx", "",
                                                        "+", "",
                                                        "8 M", "uy", "", "9 M", "ry", "",
                                                        CStr(Round(URatio, 3)), ", Eq. 6.8.2.2.1-2")

                End If
                ' As for compression, the reserves are solved from the governing tension equation
                ' and fall back to the full MaX and MaY when the ratio exceeds 1.
                If URatio <= 1 Then
                    If TensionRatio < 0.2 Then
                        Max = (1 - Abs(P) / (2 * MyB.Pa) - Abs(Myy) / MyB.MaY) * MyB.MaX
                        May = (1 - Abs(P) / (2 * MyB.Pa) - Abs(Mxx) / MyB.MaX) * MyB.MaY
                    Else
                        Max = (1 - Abs(P) / MyB.Pa - 8 / 9 * Abs(Myy) / MyB.MaY) * 9 * MyB.MaX / 8
                        May = (1 - Abs(P) / MyB.Pa - 8 / 9 * Abs(Mxx) / MyB.MaX) * 9 * MyB.MaY / 8
                    End If
                Else
                    Max = MyB.MaX
                    May = MyB.MaY
                End If
            End If

            ' URatio comes from whichever branch matched the sign of P and the compactness flag;
            ' each value of P reaches exactly one of them.
            If URatio <= 1 Then
                MyXML.Add_SimpleText("Combined stress check is smaller than or equal to 1, stress check is ok.")
            Else
                MyXML.Add_SimpleText("Warning, beam is overstressed, combined stress check is greater than 1.")
            End If
            AASHTO_9TH_COMBINED_CHECKS = URatio
        End Function

#End Region


    End Class

End Module
