' Computes allowable bending stresses and a combined axial-plus-bending stress ratio for a steel
' member, using the AREMA equations cited in the comments, and writes each step as a labelled line
' to a MyXML_Result report. AREMA_2021_Fb1 and AREMA_2021_Fb2 call AREMA_2021_Fa_Bending for the
' strong and weak axis and then apply the overstress factor. AREMA_2021_SteelCheck combines those
' results with the axial capacity and returns the governing ratio. When the axial ratio exceeds
' 0.15 it calls AREMA_2021_BendingCapAdjustForAxial for amplification factors. It also passes back
' design moments through ByRef arguments, so callers must compute Fb1, Fb2 and FaCAP first.
#Region "Option & Imports"

Option Explicit On
Imports DevExpress.XtraReports.UI
Imports Microsoft.Office.Interop.Word
Imports DevExpress.DXperience.Demos
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports DevExpress.Drawing
Imports System.Drawing.Design
Imports DevExpress.Utils.OAuth.Provider
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.IniFile
Imports System.Linq
Imports System
Imports DevExpress.Spreadsheet.API
Imports CenterSpace.Free
Imports DevExpress.PivotGrid.OLAP
Imports GMap.NET
Imports DevExpress.Compression
Imports System.Net.Security
Imports DevExpress.XtraMap
Imports DevExpress.CodeParser
Imports DevExpress.Office.Utils
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.DataAccess.Native.Json
Imports DevExpress.Diagram.Core
Imports DevExpress.XtraCharts
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraCharts.Wizard
#End Region

Partial Module MOD_SteelBeamCalculator
Partial Public Class SteelBeamCalculator

''' <summary>
''' Starts from the cap 0.55 Fy and lowers it by whichever formulas apply to the section type. A
''' type not matched by any Case returns the plain 0.55 Fy cap and writes nothing to the report.
''' </summary>
Public Function AREMA_2021_Fa_Bending(ByRef klByr As Double, ByRef MyS As SteelBeam, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef myAXIS As String, ByRef Myy As Double, ByRef IsWeakAxis As Boolean, ByRef Lb As Double) As Double
        Dim Fa As Double = 0.55 * MyS.Fy
        ' Used as mu under the square root in m, giving Sqrt(1.28) ≈ 1.1314.
        Dim Fe As Double = 0.28

        Select Case MyS.Type
            Case mySectionType.Symmetrical_Doubly_Flexural
                ' The strong axis runs both lateral-buckling formulas. The weak axis only applies
                ' the 0.55 Fy cap.
                If Not IsWeakAxis Then
                    MyXML.Add_SimpleText("Examine symmetrical I member")

                    ' Uses Lb converted by ConvLD over rY, not the klByr argument, so the
                    ' effective-length factor does not enter here.
                    Dim first As Double = 0.55 * MyS.Fy - 0.55 * System.Math.Pow(MyS.Fy, 2.0) / (6.3 * System.Math.Pow(3.14159265358979, 2.0) * MyS.E) * System.Math.Pow(Lb * MyI.ConvLD / MyS.rY, 2)       'Eq. 15.6-7
                    MyXML.Add_SimpleEqual("F", "a.1" & myAXIS, "0.55 Fy - (0.55 Fy ^ 2) / (6.3 " & Mod_Math.GREEK_PI & "^ 2 * E) (Lb /rY))", Math.Round(first, MyI.RoundF) & MyI.UnitFy)

                    ' Example: Lb=10, ConvLD=12, D=12, bf=6, tf=0.5 gives m = 120*12*1.1314/3 ≈
                    ' 543.1.
                    Dim m As Double = Lb * MyS.D * MyI.ConvLD * Math.Sqrt(1 + Fe) / (MyS.bf * MyS.tf)
                    MyXML.Add_SimpleEqual("m", "a.1" & myAXIS, "Lb D * Sqrt(1 + mu) / (bf * tf)", Math.Round(m, MyI.RoundF + 1))

                    ' With E=29000 and m≈543.1 this gives 0.131*π*29000/543.1 ≈ 21.98. A zero m,
                    ' from zero Lb or D, makes this infinite, so the Min calls ignore it.
                    Dim second As Double = 0.131 * Math.PI * MyS.E / m       'Eq. 15.6-8
                    MyXML.Add_FractionSimple("F", "a.2" & myAXIS, "", "0.131 " & Mod_Math.GREEK_PI & " E", "", "", "", "m", "a.1" & myAXIS, "", "", Math.Round(second, MyI.RoundF) & MyI.UnitFy, " ")


                    Dim smallest As Double = Math.Min(first, second)
                    ' Fa already holds 0.55 Fy, so the result can never exceed that cap even
                    ' before the explicit MaxFa step below.
                    Fa = Math.Min(Fa, smallest)
                    MyXML.Add_TwoParameterMinComma("F", "a.min" & myAXIS, "F", "a.1" & myAXIS, "F", "a.2" & myAXIS, Math.Round(smallest, MyI.RoundF) & MyI.UnitFy, " ")

                    MyXML.Add_TwoParameterMinComma("F", "a" & myAXIS, "F", "a.min" & myAXIS, "F", "a.min" & myAXIS, Math.Round(Fa, MyI.RoundF) & MyI.UnitFy, " ")

                    Dim MaxFa As Double = 0.55 * MyS.Fy
                    MyXML.Add_TwoParameterMultiply("F", "a.max." & myAXIS, "0.55", "", "F", "y", Math.Round(MaxFa, MyI.RoundF), MyI.UnitFy & " for compression")
                    Fa = Math.Min(Fa, MaxFa)

                    MyXML.Add_TwoParameterMinComma("F", "a" & myAXIS, "F", "a" & myAXIS, "F", "a.max" & myAXIS, Math.Round(Fa, MyI.RoundF) & MyI.UnitFy, " ")

                Else
                    Dim MaxFa As Double = 0.55 * MyS.Fy
                    MyXML.Add_TwoParameterMultiply("F", "a.max." & myAXIS, "0.55", "", "F", "y", Math.Round(MaxFa, MyI.RoundF), MyI.UnitFy & " for flex compression of weak axis extreme fibers")
                    Fa = Math.Min(Fa, MaxFa)
                End If


            Case mySectionType.Channel
                MyXML.Add_SimpleText("Examine channel member")

                ' Channels skip the first formula and are limited only by the m-based formula and
                ' the 0.55 Fy cap.
                Dim m As Double = Lb * MyS.D * MyI.ConvLD * Math.Sqrt(1 + Fe) / (MyS.bf * MyS.tf)
                MyXML.Add_SimpleEqual("m", "a.1" & myAXIS, "Lb D * Sqrt(1 + mu) / (bf * tf)", Math.Round(m, MyI.RoundF + 1))
                Dim second As Double = 0.131 * Math.PI * MyS.E / m       'Eq. 15.6-8
                MyXML.Add_FractionSimple("F", "a.2" & myAXIS, "", "0.131 " & Mod_Math.GREEK_PI & " E", "", "", "", "m", "a.1" & myAXIS, "", "", Math.Round(second, MyI.RoundF) & MyI.UnitFy, " ")

                Fa = Math.Min(Fa, second)
                MyXML.Add_TwoParameterMinComma("F", "a" & myAXIS, "F", "a" & myAXIS, "F", "a.2" & myAXIS, Math.Round(Fa, MyI.RoundF) & MyI.UnitFy, " ")

                Dim MaxFa As Double = 0.55 * MyS.Fy
                MyXML.Add_TwoParameterMultiply("F", "a.max." & myAXIS, "0.55", "", "F", "y", Math.Round(MaxFa, MyI.RoundF), MyI.UnitFy & " for flex compression extreme fibers")
                Fa = Math.Min(Fa, MaxFa)

                MyXML.Add_TwoParameterMinComma("F", "a" & myAXIS, "F", "a" & myAXIS, "F", "a.max" & myAXIS, Math.Round(Fa, MyI.RoundF) & MyI.UnitFy, " ")


            Case mySectionType.Symmetrical_Box_Flexural
                MyXML.Add_SimpleText("Examine symmetrical box member welded or built flexural")

                ' This is the only case that uses klByr, the slenderness passed in by Fb1 or Fb2.
                ' Lb is not used here.
                Dim Fa1 As Double = (0.55 * MyS.Fy - 0.55 * System.Math.Pow(MyS.Fy, 2.0) / (6.3 * System.Math.Pow(3.14159265358979, 2.0) * MyS.E) * System.Math.Pow(klByr, 2))      'Eq. 15.6-7
                MyXML.Add_SimpleEqual("F", "a.1" & myAXIS, "0.55 Fy - (0.55 Fy ^ 2) / (6.3 " & Mod_Math.GREEK_PI & "^ 2 * E) (k L /r))", Math.Round(Fa1, MyI.RoundF) & MyI.UnitFy)

                ' For a box section no separate MaxFa step follows, because Fa already started at
                ' 0.55 Fy.
                Fa = Math.Min(Fa1, Fa)
                MyXML.Add_TwoParameterMinComma("F", "a" & myAXIS, "F", "a" & myAXIS, "F", "a.1" & myAXIS, Math.Round(Fa, MyI.RoundF) & MyI.UnitFy, " ")
        End Select

        Return Fa
    End Function


    Public Function AREMA_2021_Fb1(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef Fcr As Double, ByRef Myy As Double) As Double      'Eq. 15.6-7
        ' Slenderness is Kx*Lx converted by ConvLD over rX. The fixed "xx" suffix tags every
        ' report label produced for this axis.
        Dim Fb1 As Double = AREMA_2021_Fa_Bending(MyB.Kx * MyB.Lx * MyI.ConvLD / S.rX, S, MyI, MyXML, "xx", Myy, False, MyB.Lb)

        ' The overstress factor multiplies the already capped stress. An overstress of 1.33 on
        ' Fa=27.5 gives 36.575.
        If MyB.HasOverstress Then
            Fb1 *= MyB.Overstress
            MyXML.Add_TwoParameterMultiply("F", "a.xx", "F", "a.xx", Math.Round(MyB.Overstress, 3), "", Math.Round(Fb1, MyI.RoundF), MyI.UnitFy & " for case overstress")
        End If

        Return Fb1
    End Function

    Public Function AREMA_2021_Fb2(ByRef S As SteelBeam, ByRef MyB As Beam_Check, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef Fcr As Double, ByRef Myy As Double) As Double      'Eq. 15.6-9
        Dim Fb2 As Double = AREMA_2021_Fa_Bending(MyB.Ky * MyB.Ly * MyI.ConvLD / S.rY, S, MyI, MyXML, "yy", Myy, True, MyB.Lb)

        If MyB.HasOverstress Then
            Fb2 *= MyB.Overstress
            MyXML.Add_TwoParameterMultiply("F", "a.yy", "F", "a.yy", Math.Round(MyB.Overstress, 3), "", Math.Round(Fb2, MyI.RoundF), MyI.UnitFy & " for case overstress")
        End If

        Return Fb2
    End Function


    ''' <summary>
    ''' Fb1 and Fb2 are expected to include any overstress already. Mdes_XX and Mdes_yy are
    ''' overwritten on every path, and the return value is the governing sum of ratios.
    ''' </summary>
    Public Function AREMA_2021_SteelCheck(ByRef MyS As SteelBeam, ByRef MyB As Beam_Check, ByRef MyC As Steel_Code, ByRef fa As Double, ByRef fax As Double, ByRef fay As Double, ByRef FaCAP As Double, ByRef Fb1 As Double, ByRef Fb2 As Double, ByRef MyXML As MyXML_Result, ByRef Mdes_XX As Double, ByRef Mdes_yy As Double, ByRef MyI As ProjectInformation) As Double     'Eq. 15.6-11,15.6-14
        Dim TotalCheck As Double
        Dim RATIOX As Double
        Dim RATIOy As Double
        Dim Rat1 As Double = (fa / FaCAP)
        ' Example: fa=5 and FaCAP=20 give 0.25, which skips this simple sum and takes the
        ' amplified path below.
        If Rat1 <= 0.15 Then
            'Use formula 15.6-13
            MyXML.Add_FractionSimple("rat", "a", "", "f", "a", "", "", "F", "a", "", "", Math.Round(fa / FaCAP, 3), " axial stress ratio smaller equal than 0.15")
            ' Absolute values keep compressive and tensile signs from cancelling each other in the
            ' sum.
            TotalCheck = (System.Math.Abs(fa / FaCAP) + System.Math.Abs(fax / Fb1) + System.Math.Abs(fay / Fb2))   'AREMA Eq. 15.6-13
            RATIOX = System.Math.Abs(fax / Fb1)
            RATIOy = System.Math.Abs(fay / Fb2)
            MyXML.Add_FractionSimple("rat", "mx", "", "f", "bx", "", "", "F", "b1", "", "", Math.Round(RATIOX, 3), " bending stress ratio in x axis")
            MyXML.Add_FractionSimple("rat", "my", "", "f", "by", "", "", "F", "b2", "", "", Math.Round(RATIOy, 3), " bending stress ratio in y axis")

            ' Each axis gets the ratio left over after the other two terms, clamped at zero. With
            ' Fb1=30, axial ratio 0.1 and y ratio 0.2, this gives 30*0.7*Sxx/12.
            Mdes_XX = Fb1 * Math.Max(1.0 - System.Math.Abs(fa / FaCAP) - System.Math.Abs(fay / Fb2), 0) * MyS.Sxx / 12
            Mdes_yy = Fb2 * Math.Max(1.0 - System.Math.Abs(fa / FaCAP) - System.Math.Abs(fax / Fb1), 0) * MyS.Syy / 12

            MyXML.Add_ThreeParameterAdd("RAT", "STR", "rat", "a", "", "+", "rat", "mx", "", "+", "rat", "my", "", Math.Round(TotalCheck, 3), " combined stress check")

            Return TotalCheck
        End If

        'ADJUST FOR COMBINED STRESS
        Dim FRAT As Double = MyB.Kx * MyB.Lx * MyI.ConvLD / MyS.rX
        ' These slenderness values feed the amplification factors. They must use the same ConvLD
        ' conversion as in Fb1 and Fb2.
        Dim FRaty As Double = MyB.Ky * MyB.Ly * MyI.ConvLD / MyS.rY

        ' Each factor is floored at 1e-6 by the called function, so the divisions below never
        ' reach zero.
        Dim FBX As Double = AREMA_2021_BendingCapAdjustForAxial(fa, FRAT, "x", MyXML, MyS.E)
        Dim Fby As Double = AREMA_2021_BendingCapAdjustForAxial(fa, FRaty, "y", MyXML, MyS.E)

        MyXML.Add_FractionSimple("rat", "a", "", "f", "a", "", "", "F", "a", "", "", Math.Round(fa / FaCAP, 3), " axial stress ratio smaller equal than 0.15")

        ' Dividing by Fb times alpha raises the bending ratio. With alpha=0.8, a plain ratio of
        ' 0.4 becomes 0.5.
        RATIOX = System.Math.Abs(fax / (Fb1 * FBX))
        RATIOy = System.Math.Abs(fay / (Fb2 * Fby))
        TotalCheck = System.Math.Abs(Rat1) + System.Math.Abs(RATIOX) + System.Math.Abs(RATIOy)    'AREMA page 15-35

        MyXML.Add_FractionOneByTwo("rat", "mx", "f", "bx", "", "F", "b1", "", Mod_Math.GREEK_ALPHA, "b.x", "", Math.Round(RATIOX, 3), " bending stress ratio in x axis")
        MyXML.Add_FractionOneByTwo("rat", "my", "f", "by", "", "F", "b2", "", Mod_Math.GREEK_ALPHA, "b.y", "", Math.Round(RATIOy, 3), " bending stress ratio in y axis")

        ' Uses the amplified ratio of the other axis, so the design moments here are lower than
        ' the unamplified ones from the second check.
        Mdes_XX = Fb1 * Math.Max(1.0 - System.Math.Abs(Rat1) - System.Math.Abs(RATIOy), 0) * MyS.Sxx / 12
        Mdes_yy = Fb2 * Math.Max(1.0 - System.Math.Abs(Rat1) - System.Math.Abs(RATIOX), 0) * MyS.Syy / 12

        MyXML.Add_ThreeParameterAdd("RAT", "STR", "rat", "a", "", "+", "rat", "mx", "", "+", "rat", "my", "", Math.Round(TotalCheck, 3), " combined stress check")

        'SECOND CHECK for Rat>0.15

        Dim Fcap As Double = 0.55
        ' Only the 0.55 factor is scaled here, so this check uses Fcap*Fy and not FaCAP.
        If MyB.HasOverstress Then
            Fcap *= MyB.Overstress
            MyXML.Add_SimpleEqual(Mod_Math.GREEK_ALPHA, "axial", Math.Round(Fcap, 3), " increased for overstress in the following check")
        End If

        ' Example: fa=10, Fy=50 and no overstress give 10/27.5 ≈ 0.364.
        Dim Rat2 As Double = (fa / (Fcap * MyS.Fy))
        MyXML.Add_FractionSimple("rat", "a2", "", "f", "a", "", "", Fcap & " F", "y", "", "", Math.Round(Rat2, 3), " additional check")

        RATIOX = System.Math.Abs(fax / Fb1)
        RATIOy = System.Math.Abs(fay / Fb2)
        MyXML.Add_FractionSimple("rat", "m.x2", "", "f", "bx", "", "", "F", "b1", "", "", Math.Round(RATIOX, 3), " bending stress ratio in x axis")
        MyXML.Add_FractionSimple("rat", "m.y2", "", "f", "by", "", "", "F", "b2", "", "", Math.Round(RATIOy, 3), " bending stress ratio in y axis")

        ' Bending ratios here are unamplified. Only the axial term differs from the simple form
        ' above.
        Dim TotalCheck2 As Double = System.Math.Abs(Rat2) + System.Math.Abs(RATIOX) + System.Math.Abs(RATIOy)    'AREMA page 15-35
        MyXML.Add_ThreeParameterAdd("RAT", "STR2", "rat", "a2", "", "+", "rat", "mx2", "", "+", "rat", "my2", "", Math.Round(TotalCheck2, 3), " combined stress check")

        ' The larger of the two sums governs. Design moments are replaced only when this second
        ' check wins, so they always match the returned ratio.
        If TotalCheck2 > TotalCheck Then
            Mdes_XX = Fb1 * Math.Max(1.0 - System.Math.Abs(Rat2) - System.Math.Abs(RATIOy), 0) * MyS.Sxx / 12
            Mdes_yy = Fb2 * Math.Max(1.0 - System.Math.Abs(Rat2) - System.Math.Abs(RATIOX), 0) * MyS.Syy / 12
            TotalCheck = TotalCheck2
        End If

        MyXML.Add_TwoParameterMinComma("RAT", "STR", "RAT", "STR", "RAT", "STR2", Math.Round(TotalCheck, 3), " critical check")

        Return TotalCheck
    End Function

    Public Function AREMA_2021_BendingCapAdjustForAxial(ByRef fa As Double, ByRef klbyR As Double, ByRef myAxis As String, ByRef MyXML As MyXML_Result, ByRef Esteel As Double) As Double     'AREMA Approach. 15.6-15, 15.6-16'15.6-17
        Dim myF As Double = 1 - fa / (5.07297666215993 * Esteel) * klbyR ^ 2    'AREMA Eq. 15.6-16

        ' A high fa can drive the factor to zero or below. The floor keeps it positive, so the
        ' bending ratios become very large instead of dividing by zero or flipping sign.
        myF = Math.Max(myF, 0.000001)

        MyXML.Add_OneParameterMergeTwoParameterFraction(Mod_Math.GREEK_ALPHA, "b." & myAxis, "1", "", "-", "f", "a", "0.514 " & Mod_Math.GREEK_PI & "^2 E (k L" & myAxis & "/r " & myAxis & ")^2", "", Math.Round(myF, 6), " adjustment for axial load bukcling")
        Return myF
    End Function

End Class
End Module
