' Checks the welds that join a strut to a beam and finds which weld lines fit the beam or base
' plate, writing all results, flags and warning text into the shared RES object. WeldCheck takes
' an allowable weld stress from WeldStrength and scales it by DesignCode. It then either grows a
' fillet size step by step and falls back to full-penetration outer-flange welds, or checks a
' user-given size. It finishes with a stress ratio, an OK flag and a minimum size. The two size
' routines, one for wide-flange struts and one for the HSS form that trims lengths by multiples of
' tP, both work on the twelve C.UseWelds switches. Each run stores RES.LweldFlange and
' RES.LweldWeb, which WeldLengthMode 2 reads back on a later run.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module MOD_SteelConnectionCalculator


    Partial Public Class SteelConnectionCalculator


        ''' <summary>
        ''' Sizes or checks the strut welds and reports the result. Every path ends at FINISH, so
        ''' RES.WeldsStress, WeldsStressMax and TweldsMin are always written, even when the welds
        ''' are adequate or not used.
        ''' </summary>
        Private Sub WeldCheck(ByRef C As MOD_SteelConnectionData.SteelConnection, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults, ByRef MyL As MOD_Loads.BeamLoad)
            Dim FWeldsX As Double
            Dim FWeldsY As Double
            Dim fswelds As Double
            ' Allowable weld stress that each computed stress FWeldsY is compared against; the
            ' ratio FWeldsY / fyweldsL is what gets reported.
            Dim fyweldsL As Double


            Dim CW As Integer
            ' Holds the original strut depth while the full-penetration trial works on a reduced
            ' depth.
            Dim DW As Double

            'Weld Check
            WeldStrength(C, RES)

            ' A DesignCode outside 1 to 4 leaves fyweldsL at 0; the WeldsStressMax > 0 test at
            ' FINISH then skips the TweldsMin update.
            Select Case DesignCode
                Case 1
                    fswelds = RES.WeldStrength.faWeldsL
                    fyweldsL = RES.WeldStrength.faWelds
                Case 2
                    FWeldsX = RES.WeldStrength.fyWeldsL
                    ' The factor 0.707 (cos 45°) turns a fillet leg size into its effective
                    ' throat.
                    fyweldsL = RES.WeldStrengthStrut.fyWelds * 0.707
                Case 3
                    FWeldsX = RES.WeldStrength.fyWeldsL * 0.707 / 1.5
                    ' Also divides by 1.5; for example, fyWelds = 30 gives 30 * 0.707 / 1.5 =
                    ' 14.14.
                    fyweldsL = RES.WeldStrengthStrut.fyWelds * 0.707 / 1.5
                Case 4
                    FWeldsX = RES.WeldStrength.fyWeldsL
                    fyweldsL = RES.WeldStrengthStrut.fyWelds * 0.707
            End Select


            Select Case WeldDesignMode

                ' Mode 1 tries fillet sizes first and only turns to full-penetration welds when no
                ' fillet up to 0.75 in. works.
                Case 1 'Automatic increase of the weld size until welds are adequate
                    C.WeldsAreUsed = True
                    RES.TextWarnings.Add("WELD DESIGN: Weld Size Design is Automatic. ")

                    ' Starts at 3/16 in. and steps by 1/16 in., which tries the ten sizes 0.1875,
                    ' 0.25 … 0.75. These values are exact in binary, so the > 0.75 exit test is
                    ' reliable and stops after 0.8125.
                    C.tWelds = 0.1875
                    Do
                        'Determine Weld Properties
                        DetermineWeldProperties(C, C.tWelds, RES)
                        'Determine Force on the welds
                        FWeldsY = StressInWelds(C.tWelds, RES, MyL, C)
                        ' Twelds records the last size tried, so after the loop it holds 0.75, not
                        ' the later full-penetration size.
                        RES.Twelds = C.tWelds
                        ' The GoTo leaves the loop at the first adequate size, which skips the
                        ' full-penetration fallback below.
                        If FWeldsY <= fyweldsL Then C.WeldType = "Fillet" : GoTo FiletWelds
                        C.tWelds = C.tWelds + 0.0625
                    Loop Until C.tWelds > 0.75

                    ' The full-penetration trial uses only the outer flange welds 1 and 7; every
                    ' other weld switch is cleared first.
                    For CW = 1 To 12
                        C.SetUseWelds(CW, False)
                    Next
                    C.SetUseWelds(1, True)
                    C.SetUseWelds(7, True)

                    DW = C.Strut.D
                    ' The reduced depth applies only to the two calls below and is restored at the
                    ' next step; for example, D = 12 and tf = 0.5 give 11 during the calls.
                    C.Strut.D = C.Strut.D - 2 * C.Strut.tf
                    ' The weld size equals the flange thickness, so the TweldsMin and message at
                    ' FINISH report tf.
                    C.tWelds = C.Strut.tf
                    C.WeldType = "FULL PEN"
                    'Determine Weld Properties
                    DetermineWeldProperties(C, C.tWelds, RES)
                    'Determine Force on the welds
                    FWeldsY = StressInWelds(C.tWelds, RES, MyL, C)
                    C.Strut.D = DW
                    ' Dividing by 0.707 raises the allowable, because a full-penetration weld's
                    ' throat is the whole thickness rather than 0.707 of a leg.
                    fyweldsL = fyweldsL / 0.707

                    If FWeldsY <= fyweldsL Then
                        C.WeldType = "FULL PEN"
                        C.Strut.D = DW
                    Else
                        ' Adds the web weld as a tw-by-T rectangle, 1/12·tw·T³, divided once by
                        ' the cosine of the strut angle. The angle only counts when
                        ' UseStrutAngleAA is set; otherwise the cosine of 0 is 1. For example, tw
                        ' = 0.3 and T = 10 add 25.
                        RES.Ixwelds = RES.Ixwelds + 1 / 12 * C.Strut.tw * C.Strut.T ^ 3 / Cos(PI * C.StrutAngleAA * -CInt(C.UseStrutAngleAA) / 180)
                        ' The section modulus uses half of the saved full depth DW, not the
                        ' reduced depth; for example, Ixwelds = 100 and DW = 12 give 16.67.
                        RES.Sxwelds = RES.Ixwelds / (DW / 2)
                        C.SetUseWelds(10, True)
                        ' The web length is scaled by tw/tf; for example, T = 10, tw = 0.3 and tf
                        ' = 0.5 add 6.
                        RES.WeldsLength = RES.WeldsLength + C.Strut.T / Cos(PI * C.StrutAngleAA * -CInt(C.UseStrutAngleAA) / 180) * C.Strut.tw / C.Strut.tf 'Keep it constant so as not to increase Rx by inner flange weld llength
                        ' DetermineWeldProperties is not called again here, so the Ixwelds,
                        ' Sxwelds and WeldsLength values just adjusted are the ones StressInWelds
                        ' works with.
                        FWeldsY = StressInWelds(C.Strut.tf, RES, MyL, C)
                        ' When the stress is within the limit, control falls out of the Select and
                        ' reaches FiletWelds.
                        If FWeldsY > fyweldsL Then GoTo WeldSizeInadequate
                    End If

                ' Mode 2 uses C.tWelds exactly as entered; no minimum or step is enforced.
                Case 2 'User assigned Weld Size
                    C.WeldsAreUsed = True
                    RES.TextWarnings.Add("WELD DESIGN: User has defined Weld Size. ")
                    C.WeldType = "FILLET"
                    'Determine Weld Properties
                    DetermineWeldProperties(C, C.tWelds, RES)
                    'Determine Force on the welds
                    FWeldsY = StressInWelds(C.tWelds, RES, MyL, C)
                    RES.Twelds = C.tWelds
                    ' An adequate size falls through past End Select into FiletWelds.
                    If FWeldsY > fyweldsL Then GoTo WeldSizeInadequate

                ' Mode 3, and any unlisted mode, also falls into FiletWelds with FWeldsY still 0,
                ' so the ratio reports 0 and WeldsOK is set True.
                Case 3
                    C.WeldsAreUsed = False

            End Select

' Reached by GoTo from the fillet loop or by falling through the Select.
FiletWelds:
            ' For example, FWeldsY = 12.3456 and fyweldsL = 15 give a ratio of 0.823.
            RES.WeldsStressRatio = Math.Round(FWeldsY / fyweldsL, 3)
            RES.WeldsOK = True
            RES.TextWarnings.Add(C.WeldType & " Welds Are Used. Weld Size: " & C.tWelds & " in.")
            RES.TextWarnings.Add("WELD DESIGN: Strut Welds are adequate. Weld Stress Ratio =" & RES.WeldsStressRatio)
            ' Jumps past the inadequate block so that WeldsOK stays True.
            GoTo FINISH

WeldSizeInadequate:
            RES.WeldsStressRatio = Math.Round(FWeldsY / fyweldsL, 3)
            RES.WeldsOK = False
            RES.TextWarnings.Add(C.WeldType & " Welds Are Used. Weld Size: " & C.tWelds & " in.")
            RES.TextWarnings.Add("WARNING: WELD DESIGN: Strut Welds are NOT adequate. Weld Stress Ratio =" & RES.WeldsStressRatio)

' Both outcomes meet here to record the stresses and update TweldsMin.
FINISH:
            RES.WeldsStress = Math.Round(FWeldsY, 3)
            RES.WeldsStressMax = Math.Round(fyweldsL, 3)
            If (RES.WeldsStressMax > 0) Then
                ' Scales the current size linearly to a ratio of 1 and keeps the larger value
                ' already in RES, so TweldsMin never decreases on a given RES. For example, a size
                ' of 0.25, stress 12 and allowable 16 give 0.1875.
                RES.TweldsMin = Math.Max(RES.TweldsMin, ((C.tWelds) * Abs(RES.WeldsStress) / RES.WeldsStressMax))
            End If

        End Sub


        ''' <summary>
        ''' Computes weld lengths and weld-line offsets for a wide-flange strut, clears the weld
        ''' switches whose lines fall outside the supporting half-widths dAWeb and dAFlange, adds
        ''' notes only when a cleared weld had been selected, and stores the final lengths in RES.
        ''' </summary>
        Private Sub DetermineStrutWeldSizes(ByRef C As MOD_SteelConnectionData.SteelConnection, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults)
            Dim dAWeb As Double 'Location from theCL to the web attachment of the beam
            Dim dAFlange As Double 'Location from the CL to the outer flange attachment of the beam
            Dim DX(0 To 8) As Double 'Distance of the centroid of the weld group from the web of the strut
            Dim DY(0 To 8) As Double 'Distance of the centroid of the weld group from the CL of the strut
            Dim II As Integer
            Dim Lweld_flange As Double
            Dim Lweld_web As Double

            ' The Use flags multiply the angles, so a cleared flag gives cos(0) = 1; the sign does
            ' not matter because cosine is even.
            Dim Cos_L As Double = Cos(-C.UseStrutAngleAA * C.StrutAngleAA * PI / 180)
            Dim Cos_T As Double = Cos(-C.UseStrutAngleBB * C.StrutAngleBB * PI / 180)

            ' A WeldLengthMode other than 1 or 2 leaves both lengths at 0.
            Select Case C.WeldLengthMode
                Case 1
                    Lweld_flange = C.Strut.bf / Cos_T
                    Lweld_web = C.Strut.T / Cos_L
                Case 2
                    Lweld_flange = C.Strut.bf / Cos_T
                    Lweld_web = C.Strut.T / Cos_L
                    ' Mode 2 caps each length by the matching result of an earlier call.
                    ' If those results are still 0, both
                    ' lengths become 0.
                    Lweld_flange = Min(Lweld_flange, RES.LweldFlange)
                    ' RES.LweldWeb and RES.LweldFlange are set at the end of this routine, so mode
                    ' 2 needs a previous run to have filled them.
                    Lweld_web = Min(Lweld_web, RES.LweldWeb)
            End Select


            ' Alignment chooses which base plate side limits each direction. With no base plate,
            ' the direction along the strut gets a bound of its own length plus 10, which its
            ' check here never reaches. Other alignment values leave both bounds at 0.
            Select Case C.StrutAlignment
                Case 1
                    If C.BasePlateExists Then
                        dAWeb = C.BasePlate.W / 2 'Change to account for a centered strut
                        dAFlange = C.BasePlate.B / 2
                    Else
                        ' DY(3) = (D − tf)/(2·Cos_L) is always below D/Cos_L + 10 for positive
                        ' sizes, so without a base plate the web-direction tests cannot fire in
                        ' alignment 1.
                        dAWeb = C.Strut.D / Cos_L + 10
                        dAFlange = C.Beam.bf / 2
                    End If
                Case 2
                    If C.BasePlateExists Then
                        dAWeb = C.BasePlate.B / 2 'Change to account for a centered strut
                        dAFlange = C.BasePlate.W / 2
                    Else
                        ' Likewise DX(5) = bf/(2·Cos_T) stays below bf/Cos_T + 10, so the
                        ' flange-direction tests cannot fire in alignment 2.
                        dAFlange = C.Strut.bf / Cos_T + 10
                        dAWeb = C.Beam.bf / 2
                    End If
            End Select


            'Location of Welds
            '                               |--->---|------------------|-------->----------------->-------------------|--<--------| 
            '                               |       |                  |                                           Lweld_flag         |
            '                               |___________               |                                          |                   |    
            '                               |           |       xmax___|                                          |                   |    ___
            '                               5     7     |                  9                         3           |        1          |     | tf
            '                               |<-tw/2->|  |        |         |                         |           |       |                 |   __|__
            '            beam (W3)          |___________|        |         |_________________________|           |___________________|     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        6           8                           4               |        2                  |     | D    |
            '                                        |           |                           |               |                           |     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        |_____<-----|------------<--------------|------><-----------------------------------|   __|__    | tf
            '                                             Lweld_w|                           |               |                                 |    |
            '                                                    |                           |               0                                 |    |
            '                                                    |                           |               |                                 |    |
            '                                                    |                           |               |                                 |    |
            '                                                    |                           |                                                 |    |

            '-> X 
            '|              
            'v Y 


            DY(1) = 0
            ' Half the web weld length, measured from the centerline.
            DY(2) = Lweld_web / 2
            ' Mid-thickness of a flange measured from the centerline, stretched by the strut
            ' angle.
            DY(3) = (C.Strut.D - C.Strut.tf) / (2 * Cos_L)
            DY(4) = DY(3)
            DY(5) = DY(3)
            ' The outer face of the flange, at half the depth.
            DY(6) = C.Strut.D / (2 * Cos_L)
            DY(7) = DY(6)
            DY(8) = DY(6)

            DX(1) = C.Strut.tw / (2 * Cos_T)
            DX(2) = DX(1)
            DX(3) = DX(1)
            ' Lweld_flange already carries 1/Cos_T and is divided by Cos_T again; for example, bf
            ' = 8 with no angle gives 4.
            DX(4) = Lweld_flange / (2 * Cos_T)
            DX(5) = C.Strut.bf / (2 * Cos_T)
            DX(6) = DX(5)
            DX(7) = DX(4)
            DX(8) = 0

            'Check Welds
            'Strut Check Web
            If DX(1) > dAFlange Then
                ' When even half the web thickness lies outside the beam half-width, every weld is
                ' cleared and the later checks only refine flags that are already off.
                For II = 1 To 12
                    C.SetUseWelds(II, False)
                Next
                RES.TextWarnings.Add("WARNING: STRUT WELDS DO NOT INTERSECT WITH BEAM. CONNECTION UNSTABLE.")
            End If

            'Strut Check Inner Flange
            If DX(7) > dAFlange Then
                ' Clamps the stored flange weld length to the full available width; for example,
                ' dAFlange = 3 gives 6.
                RES.LweldFlange = dAFlange * 2
                DX(4) = dAFlange / 2
            End If

            'Strut Check Side Flange Welds
            If DX(6) > dAFlange Then
                ' The note is added only when at least one of these side-flange welds was
                ' selected; the switches are cleared either way.
                If C.UseWelds(2) Or C.UseWelds(6) Or C.UseWelds(8) Or C.UseWelds(12) Then
                    RES.TextWarnings.Add("NOTE: Side Flange Welds are automatically deselected.")
                End If
                C.SetUseWelds(2, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(12, False)
            End If

            'Strut Check Inner Flange Welds
            If DX(3) > dAFlange Then
                ' DX(3) equals DX(1), so this test fires exactly when the web test above did.
                If C.UseWelds(3) Or C.UseWelds(5) Or C.UseWelds(9) Or C.UseWelds(11) Then
                    RES.TextWarnings.Add("NOTE: Inner Flange Welds are automatically deselected.")
                End If
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
            End If

            'Strut Check Flange Welds
            If DY(3) > dAWeb Then
                ' The web weld length is clamped to the available depth 2·dAWeb.
                RES.LweldWeb = 2 * dAWeb
                For II = 1 To 12
                    ' Moves past 4 and 11 to check 5 and 12 instead.
                    If II = 4 Or II = 11 Then II = II + 1
                    If C.UseWelds(II) Then
                        RES.TextWarnings.Add("NOTE: All Flange Welds are automatically deselected.")
                        ' Setting II to 12 ends the scan at the first selected weld, so the note
                        ' appears once.
                        II = 12
                    End If
                Next
                ' Every weld except 4 and 10 is cleared.
                C.SetUseWelds(1, False)
                C.SetUseWelds(2, False)
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(7, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
                C.SetUseWelds(12, False)

            ElseIf DY(3) > dAWeb Then

                For II = 1 To 12
                    If II = 4 Or II = 11 Then II = II + 1
                    If C.UseWelds(II) Then
                        RES.TextWarnings.Add("NOTE: All Flange Welds are automatically deselected.")
                        II = 12
                    End If
                Next
                C.SetUseWelds(1, False)
                C.SetUseWelds(2, False)
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(7, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
                C.SetUseWelds(12, False)

            Else
                ' DY(6) is the outer flange face; if it exceeds dAWeb, the side-flange welds
                ' cannot bear.
                If DY(6) > dAWeb Or DY(5) > dAWeb Then
                    If C.UseWelds(2) Or C.UseWelds(6) Or C.UseWelds(8) Or C.UseWelds(12) Then
                        RES.TextWarnings.Add("NOTE: All Side Flange Welds are automatically deselected.")
                    End If

                    C.SetUseWelds(2, False)
                    C.SetUseWelds(6, False)
                    C.SetUseWelds(8, False)
                    C.SetUseWelds(12, False)
                End If
                ' DY(7) equals DY(6), so the outer flange welds are cleared whenever the
                ' side-flange test above also holds.
                If DY(7) > dAWeb Then
                    If C.UseWelds(7) Or C.UseWelds(1) Then
                        RES.TextWarnings.Add("NOTE: Outer Flange Welds are automatically deselected.")
                    End If

                    C.SetUseWelds(1, False)
                    C.SetUseWelds(7, False)
                End If
            End If

            ' Stores the full flange weld length when it fits. For example, DX(7) = 4 and dAFlange
            ' = 5 store 8; otherwise the clamp set earlier stays.
            If DX(7) <= dAFlange Then RES.LweldFlange = DX(7) * 2
            ' Stores DY(2)·2, which is Lweld_web, unless the clamp above already set the length.
            If DY(3) <= dAWeb Then RES.LweldWeb = DY(2) * 2

        End Sub


        ''' <summary>
        ''' Does the same checks as the wide-flange routine for an HSS strut. Weld lengths are
        ''' shortened by 6·tP and the beam half-width by 3·tP; weld offsets and the deselect rules
        ''' are unchanged.
        ''' </summary>
        Private Sub DetermineStrutWeldSizesHSS(ByRef C As MOD_SteelConnectionData.SteelConnection, ByRef RES As MOD_SteelConnectionData.SteelConnectionResults)
            Dim dAWeb As Double 'Location from the CL to the web attachment of the beam
            Dim dAFlange As Double 'Location from the CL to the outer flange attachment of the beam
            Dim DX(0 To 8) As Double 'Distance of the centroid of the weld group from the web of the strut
            Dim DY(0 To 8) As Double 'Distance of the centroid of the weld group from the CL of the strut
            Dim II As Integer
            Dim Lweld_flange As Double
            Dim Lweld_web As Double

            Dim Cos_L As Double = Cos(-C.UseStrutAngleAA * C.StrutAngleAA * PI / 180)
            Dim Cos_T As Double = Cos(-C.UseStrutAngleBB * C.StrutAngleBB * PI / 180)

            Select Case C.WeldLengthMode
                Case 1
                    ' For example, bf = 6 and tP = 0.25 with no angle give 6 − 1.5 = 4.5.
                    Lweld_flange = (C.Strut.bf - 6 * C.Strut.tP) / Cos_T
                    Lweld_web = (C.Strut.D - 6 * C.Strut.tP) / Cos_L
                Case 2
                    Lweld_flange = (C.Strut.bf - 6 * C.Strut.tP) / Cos_T
                    Lweld_web = (C.Strut.D - 6 * C.Strut.tP) / Cos_L
                    ' The caps come from RES values that the end of this routine writes, so a
                    ' first run in mode 2 gets the cap of a fresh RES.
                    Lweld_flange = Min(Lweld_flange, RES.LweldFlange)
                    Lweld_web = Min(Lweld_web, RES.LweldWeb)
            End Select


            Select Case C.StrutAlignment
                Case 1
                    If C.BasePlateExists Then
                        dAWeb = C.BasePlate.W / 2 'Change to account for a centered strut
                        dAFlange = C.BasePlate.B / 2
                    Else
                        ' Without a base plate, the bound along the strut is its trimmed depth
                        ' plus 10.
                        dAWeb = (C.Strut.D - 6 * C.Strut.tP) / Cos_L + 10
                        ' The beam half-width is reduced by 3·tP; for example, a beam bf = 8 and
                        ' tP = 0.25 give 3.625.
                        dAFlange = (C.Beam.bf - 3 * C.Strut.tP) / 2
                    End If
                Case 2
                    If C.BasePlateExists Then
                        dAWeb = C.BasePlate.B / 2 'Change to account for a centered strut
                        dAFlange = C.BasePlate.W / 2
                    Else
                        dAFlange = (C.Strut.bf - 6 * C.Strut.tP) / Cos_T + 10
                        dAWeb = (C.Beam.bf - 3 * C.Strut.tP) / 2
                    End If
            End Select


            'Location of Welds
            '                               |--->---|------------------|-------->----------------->-------------------|--<--------| 
            '                               |       |                  |                                           Lweld_flag         |
            '                               |___________               |                                          |                   |    
            '                               |           |       xmax___|                                          |                   |    ___
            '                               5     7     |                  9                         3           |        1          |     | tf
            '                               |<-tw/2->|  |        |         |                         |           |       |                 |   __|__
            '            beam (W3)          |___________|        |         |_________________________|           |___________________|     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        6           8                           4               |        2                  |     | D    |
            '                                        |           |                           |               |                           |     |      |
            '                                        |           |                           |               |                           |     |      |
            '                                        |_____<-----|------------<--------------|------><-----------------------------------|   __|__    | tf
            '                                             Lweld_w|                           |               |                                 |    |
            '                                                    |                           |               0                                 |    |
            '                                                    |                           |               |                                 |    |
            '                                                    |                           |               |                                 |    |
            '                                                    |                           |                                                 |    |

            '-> X 
            '|              
            'v Y 


            DY(1) = 0
            ' Uses the trimmed Lweld_web, while DY(3) and DY(6) below still use the untrimmed D.
            DY(2) = Lweld_web / 2
            DY(3) = (C.Strut.D - C.Strut.tf) / (2 * Cos_L)
            DY(4) = DY(3)
            DY(5) = DY(3)
            DY(6) = C.Strut.D / (2 * Cos_L)
            DY(7) = DY(6)
            DY(8) = DY(6)

            DX(1) = C.Strut.tw / (2 * Cos_T)
            DX(2) = DX(1)
            DX(3) = DX(1)
            ' Uses the trimmed flange length, while DX(5) uses the full bf.
            DX(4) = Lweld_flange / (2 * Cos_T)
            DX(5) = C.Strut.bf / (2 * Cos_T)
            DX(6) = DX(5)
            DX(7) = DX(4)
            DX(8) = 0

            'Check Welds
            'Strut Check Web
            If DX(1) > dAFlange Then
                For II = 1 To 12
                    C.SetUseWelds(II, False)
                Next
                RES.TextWarnings.Add("WARNING: STRUT WELDS DO NOT INTERSECT WITH BEAM. CONNECTION UNSTABLE.")
            End If

            'Strut Check Inner Flange
            If DX(7) > dAFlange Then
                ' Clamps the stored flange length to twice the trimmed beam half-width.
                RES.LweldFlange = dAFlange * 2
                DX(4) = dAFlange / 2
            End If

            'Strut Check Side Flange Welds
            If DX(6) > dAFlange Then
                If C.UseWelds(2) Or C.UseWelds(6) Or C.UseWelds(8) Or C.UseWelds(12) Then
                    RES.TextWarnings.Add("NOTE: Side Flange Welds are automatically deselected.")
                End If
                C.SetUseWelds(2, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(12, False)
            End If

            'Strut Check Inner Flange Welds
            If DX(3) > dAFlange Then
                If C.UseWelds(3) Or C.UseWelds(5) Or C.UseWelds(9) Or C.UseWelds(11) Then
                    RES.TextWarnings.Add("NOTE: Inner Flange Welds are automatically deselected.")
                End If
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
            End If

            'Strut Check Flange Welds
            If DY(3) > dAWeb Then
                ' Clamps the web length to the available depth 2·dAWeb.
                RES.LweldWeb = 2 * dAWeb
                For II = 1 To 12
                    If II = 4 Or II = 11 Then II = II + 1
                    If C.UseWelds(II) Then
                        RES.TextWarnings.Add("NOTE: All Flange Welds are automatically deselected.")
                        II = 12
                    End If
                Next
                C.SetUseWelds(1, False)
                C.SetUseWelds(2, False)
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(7, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
                C.SetUseWelds(12, False)

            ElseIf DY(3) > dAWeb Then

                For II = 1 To 12
                    If II = 4 Or II = 11 Then II = II + 1
                    If C.UseWelds(II) Then
                        RES.TextWarnings.Add("NOTE: All Flange Welds are automatically deselected.")
                        II = 12
                    End If
                Next
                C.SetUseWelds(1, False)
                C.SetUseWelds(2, False)
                C.SetUseWelds(3, False)
                C.SetUseWelds(5, False)
                C.SetUseWelds(6, False)
                C.SetUseWelds(7, False)
                C.SetUseWelds(8, False)
                C.SetUseWelds(9, False)
                C.SetUseWelds(11, False)
                C.SetUseWelds(12, False)

            Else
                If DY(6) > dAWeb Or DY(5) > dAWeb Then
                    If C.UseWelds(2) Or C.UseWelds(6) Or C.UseWelds(8) Or C.UseWelds(12) Then
                        RES.TextWarnings.Add("NOTE: All Side Flange Welds are automatically deselected.")
                    End If

                    C.SetUseWelds(2, False)
                    C.SetUseWelds(6, False)
                    C.SetUseWelds(8, False)
                    C.SetUseWelds(12, False)
                End If
                If DY(7) > dAWeb Then
                    If C.UseWelds(7) Or C.UseWelds(1) Then
                        RES.TextWarnings.Add("NOTE: Outer Flange Welds are automatically deselected.")
                    End If

                    C.SetUseWelds(1, False)
                    C.SetUseWelds(7, False)
                End If
            End If

            ' The stored lengths feed the mode 2 caps of the next run.
            If DX(7) <= dAFlange Then RES.LweldFlange = DX(7) * 2
            If DY(3) <= dAWeb Then RES.LweldWeb = DY(2) * 2

        End Sub

    End Class

End Module
