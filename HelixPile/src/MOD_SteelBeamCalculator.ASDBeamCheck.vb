' Builds the allowable-stress check of a steel member under axial load and bending about both
' axes, writing two outputs side by side: markup rows appended to MyCalc for a detailed report,
' and a plain-text summary returned through MyResult. ASD_BeamCheck computes the applied stresses
' fa, fbx and fby, then calls ASD_IsCompact, which writes the web and flange classification codes
' back into MyS. It then gets the allowable stresses from Fa_Comp_ASD or Fa_Tens_ASD, FbX_ASD and
' FbY_ASD, and the combined ratio from Check_SteelBeam_ASD. Compactness is classified and stored
' on MyS before any allowable-stress helper is called, and each result is kept on MyB as it is
' found. InsertLoadsAndDimensions stands apart: it writes the member lengths, factors and loads to
' a MyXML_Result, with axis labels chosen by IsEU.
Partial Module MOD_SteelBeamCalculator

    Partial Public Class SteelBeamCalculator

        ''' <summary>
        ''' Writes the input summary in one of two layouts. With IsEU the axis suffixes are y and z,
        ''' the axial load is labelled N with suffix ed, and the Cm and Cb factors are also listed;
        ''' otherwise the suffixes are xx and yy and those factor rows are left out. Lengths and
        ''' factors are rounded to 3 decimals, forces and moments to MyI.RoundF.
        ''' </summary>
        Public Sub InsertLoadsAndDimensions(ByRef MyB As MOD_SteelBeams.Beam_Check, ByRef MyL As MOD_Loads.BeamLoad, ByRef MyCalc As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsEU As Boolean)
            MyCalc.Add_SimpleText("Beam lengths and loads are:")
            If IsEU Then
                MyCalc.Add_SimpleEqual("Unbraced length for strong axis L", "y", Math.Round(MyB.Lx, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Unbraced length for weak axis L", "z", Math.Round(MyB.Ly, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Unbraced length for compression flange L", "b", Math.Round(MyB.Lb, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Effective unbraced length factor K", "y", Math.Round(MyB.Kx, 3), "")
                MyCalc.Add_SimpleEqual("Effective unbraced length factor K", "z", Math.Round(MyB.Ky, 3), "")
                MyCalc.Add_SimpleEqual("Equivalent strong axis uniform moment factor C", "my0", Math.Round(MyB.CmX, 3), "")
                MyCalc.Add_SimpleEqual("Equivalent weak axis uniform moment factor C", "mz0", Math.Round(MyB.CmY, 3), "")
                MyCalc.Add_SimpleEqual("Lateral torsional uniform moment factor C", "b", Math.Round(MyB.Cb, 3), "")
                MyCalc.Add_SimpleEqual("Axial load N", "ed", Math.Round(MyL.P, MyI.RoundF), MyI.UnitF)
                MyCalc.Add_SimpleEqual("Bending moment in strong axis M", "y.ed", Math.Round(MyL.Mx, MyI.RoundF), MyI.UnitM)
                MyCalc.Add_SimpleEqual("Bending moment in weak axis M", "z.ed", Math.Round(MyL.Myy, MyI.RoundF), MyI.UnitM)
            Else
                MyCalc.Add_SimpleEqual("Unbraced length for strong axis L", "xx", Math.Round(MyB.Lx, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Unbraced length for weak axis L", "yy", Math.Round(MyB.Ly, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Unbraced length for compression flange L", "b", Math.Round(MyB.Lb, 3), MyI.UnitL)
                MyCalc.Add_SimpleEqual("Effective unbraced length factor K", "xx", Math.Round(MyB.Kx, 3), "")
                MyCalc.Add_SimpleEqual("Effective unbraced length factor K", "yy", Math.Round(MyB.Ky, 3), "")
                MyCalc.Add_SimpleEqual("Axial load P", "", Math.Round(MyL.P, MyI.RoundF), MyI.UnitF)
                MyCalc.Add_SimpleEqual("Bending moment in strong axis M", "xx", Math.Round(MyL.Mx, MyI.RoundF), MyI.UnitM)
                MyCalc.Add_SimpleEqual("Bending moment in weak axis M", "yy", Math.Round(MyL.Myy, MyI.RoundF), MyI.UnitM)
            End If

        End Sub

        Public Sub ASD_BeamCheck(ByRef MyS As MOD_SteelBeams.SteelBeam,
                                 ByRef MyC As MOD_SteelCodes.Steel_Code,
                                 ByRef MyL As MOD_Loads.BeamLoad,
                                 ByRef MyB As MOD_SteelBeams.Beam_Check,
                                 ByRef MyResult As String,
                                 ByRef MyCalc As List(Of String),
                                 ByRef MyI As MODprojectInfo.ProjectInformation)


            Dim MyEq As String = ""
            Dim Txt As String = ""
            Dim ResultTxt As String = ""
            Dim fa As Double
            ' A positive P gives a positive fa, which the rest of the method treats as
            ' compression; a negative fa is tension. Example: P = 100 and A = 20 give fa = 5.
            fa = MyL.P / MyS.A
            Dim fbX As Double
            Dim fby As Double
            Dim MyContent As String = ""

            'axial stress
            MyContent = "Axial stress: fa= P/A = " & Math.Round(MyL.P, MyI.RoundF) & "/" & Math.Round(MyS.A, MyI.RoundA) & "= " & Math.Round(fa, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            ' Each report line becomes one row with a single cell whose x element carries the text
            ' in its v attribute; every MyCalc entry below uses the same wrapper.
            MyCalc.Add("<row><c><x v='" & MyContent & "'/></c></row>")
            'x-x bending
            fbX = (Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL)) * 12 / MyS.Sxx
            MyContent = "Bending stress in X-X: fbx= |Mxx + MxxDL|/Sxx = |" & Math.Round(Math.Abs(MyL.Mx), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MxDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Sxx, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fbX, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & MyContent & "'/></c></row>")
            'y-y bending
            fby = (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) * 12 / MyS.Syy
            MyContent = "Bending stress in Y-Y: fby |Myy + MyyDL|/Syy = |" & Math.Round(Math.Abs(MyL.Myy), MyI.RoundM) & "+" & Math.Round(Math.Abs(MyL.MyDL), MyI.RoundM) & "| x 12 in/ft /" & Math.Round(MyS.Syy, MyI.RoundSX) & MyI.UnitSxx & "= " & Math.Round(fby, MyI.RoundF) & MyI.UnitF & "/" & MyI.UnitA
            MyCalc.Add("<row><c><x v='" & MyContent & "'/></c></row>")

            'section dimensions
            Txt = "SECTION: " & MyS.DES & vbCrLf
            If MyS.Type = 0 Then Txt = Txt & "Section is W or I beam" & vbCrLf
            If MyS.Type = 1 Then Txt = Txt & "Section is pipe" & vbCrLf
            If MyS.Type = 2 Then Txt = Txt & "Section is hollow HS section" & vbCrLf
            If MyS.Type = 10 Then Txt = Txt & "Section is double H section" & vbCrLf
            If MyS.IsCustom Then Txt = Txt & "Section is custom" & vbCrLf
            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            ' MyS.Section is appended only to the plain-text summary, after the MyCalc row has
            ' been written.
            Txt = Txt & MyS.Section & vbCrLf
            ResultTxt = ResultTxt & Txt & vbCrLf
            Txt = "Dead Load Moments: MxDL= " & Math.Round(MyL.MxDL, 2) & " k-ft, MyDL= " & Math.Round(MyL.MyDL, 2) & " k-ft"
            ResultTxt = ResultTxt & Txt & vbCrLf
            Dim Result As Integer

            'check compactness 
            Result = ASD_IsCompact(MyS, Math.Max(fa, 0), MyS.WebIsCompact, MyS.FlangeIsCompact, MyCalc)

            'combine compactness of web and flange
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom Or MyS.Type = 10 Then
                ' For I-shaped, type 3, type 10 and custom sections, the web and flange codes set
                ' by ASD_IsCompact (0 compact, 1 noncompact, 2 slender) are reported separately.
                ' Tension reaches ASD_IsCompact as zero axial stress through Math.Max(fa, 0).
                Select Case MyS.WebIsCompact
                    Case 0
                        Txt = "Section has compact web"
                    Case 1
                        Txt = "Section has noncompact web"
                    Case 2
                        Txt = "Section has slender web"
                End Select
                MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
                ResultTxt = ResultTxt & Txt & vbCrLf

                Select Case MyS.FlangeIsCompact
                    Case 0
                        Txt = "Section has compact flange"
                    Case 1
                        Txt = "Section has noncompact flange"
                    Case 2
                        Txt = "Section has slender flange"
                End Select
                MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
                ResultTxt = ResultTxt & Txt & vbCrLf

            End If

            ' Pipes and hollow sections get a single line because ASD_IsCompact sets their web and
            ' flange codes equal; only the web code is read here.
            If MyS.Type = 1 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Txt = "Pipe is compact"
                    Case 1
                        Txt = "Pipe is noncompact"
                    Case 2
                        Txt = "Pipe is slender"
                End Select
                MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
                ResultTxt = ResultTxt & Txt & vbCrLf

            End If

            If MyS.Type = 2 Then
                Select Case MyS.WebIsCompact
                    Case 0
                        Txt = "HSS is compact"
                    Case 1
                        Txt = "HSS is noncompact"
                    Case 2
                        Txt = "HSS is slender"
                End Select
                MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
                ResultTxt = ResultTxt & Txt & vbCrLf

            End If

            'check if L < KLr
            Txt = Check_KLR(MyS, MyL, MyB)
            ' Check_KLR returns the slenderness text, which goes to both the summary and the
            ' report.
            ResultTxt = ResultTxt & Txt

            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            ' Zero axial stress is labelled as compression; Math.Abs keeps the printed value
            ' positive in both cases.
            If fa >= 0 Then
                Txt = "Axial Compression Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi"
            Else
                Txt = "Axial Tensile Stress, fa= " & Math.Round(Math.Abs(fa), 2) & " ksi"
            End If
            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            ResultTxt = ResultTxt & Txt & vbCrLf
            ResultTxt = ResultTxt & "Bending Stress in X-X, fbx= " & Math.Round(Math.Abs(fbX), 2) & " ksi" & vbCrLf
            ResultTxt = ResultTxt & "Bending Stress in Y-Y, fby= " & Math.Round(Math.Abs(fby), 2) & " ksi" & vbCrLf

            'calculate FA
            If fa >= 0 Then
                ' Compression and tension use different helpers, and MyEq is passed only to the
                ' compression helper, so the tension text carries no equation label.
                MyB.Fa = Fa_Comp_ASD(MyS, MyB, MyC, MyEq, MyCalc)
                Txt = "All. Compression Fa= " & Math.Round(MyB.Fa, 2) & " ksi, Eq. " & MyEq
            Else
                MyB.Fa = Fa_Tens_ASD(MyS, MyB, MyC)
                Txt = "All. Tension Fa= " & Math.Round(MyB.Fa, 2) & " ksi "
            End If


            ResultTxt = ResultTxt & Txt & vbCrLf
            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            ' Abs keeps the axial capacity positive whichever sign the allowable stress has.
            ' Example: Fa = 20 and A = 10 give Pa = 200.
            MyB.Pa = Math.Abs(MyB.Fa * MyS.A)
            Txt = "Axial capacity, Pa= Fa x Ast = " & Math.Round(MyB.Fa, 2) & " x " & Math.Round(MyS.A, 2) & "= " & Math.Round(MyB.Pa, 3) & "k"

            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            ' MyEq is passed again and printed right after each call, so the label shown is
            ' whatever the latest call left in it.
            MyB.Fbx = FbX_ASD(MyS, MyB, MyC, MyEq)
            Txt = "All. Bending Fbx= " & Math.Round(MyB.Fbx, 2) & " ksi, Eq. " & MyEq

            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
            ResultTxt = ResultTxt & Txt & vbCrLf

            MyB.Fby = FbY_ASD(MyS, MyB, MyC, MyEq)
            Txt = "All. Bending Fby= " & Math.Round(MyB.Fby, 2) & " ksi, Eq. " & MyEq

            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")
            ResultTxt = ResultTxt & Txt & vbCrLf

            ' Dividing by 12 turns the in units back into ft units, the reverse of the stress
            ' step. Example: Fbx = 30 and Sxx = 50 give MaX = 125.
            MyB.MaX = MyB.Fbx * MyS.Sxx / 12
            Txt = "All. Bending Max= Fbx x Sxx/12 = " & Math.Round(MyB.Fbx, 2) & " x " & Math.Round(MyS.Sxx, 2) & "/12= " & Math.Round(MyB.MaX, 2) & " k-ft"
            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")

            MyB.MaY = MyB.Fby * MyS.Syy / 12
            Txt = "All. Bending May= Fby x Syy/12 = " & Math.Round(MyB.Fby, 2) & " x " & Math.Round(MyS.Syy, 2) & "/12= " & Math.Round(MyB.MaY, 2) & " k-ft"

            MyCalc.Add("<row><c><x v='" & Txt & "'/></c></row>")


            'check yielding and bending due to dead load
            Dim MoMx As Double = 0
            ' The interaction check gets the signed axial load but the summed magnitudes of live
            ' and dead moments. Its ratio is rounded to 3 decimals before the 1.0 comparison, so
            ' 1.0004 becomes 1.0 and is reported as adequate.
            MyB.StressCheck = Math.Round(Check_SteelBeam_ASD(MyS, MyB, MyC, MyEq, MyL.P, Math.Abs(MyL.Mx) + Math.Abs(MyL.MxDL), Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL), MyCalc, MoMx), 3)
            ' MaX is replaced with the MoMx value present after the check; the MyCalc row above
            ' still shows the Fbx x Sxx/12 value.
            MyB.MaX = MoMx
            If MyB.StressCheck > 1.0 Then
                Txt = ">1.0 Section not adequate."
            Else
                Txt = "<=1.0 Section adequate."
            End If

            Txt = "Combined Stress Check= " & MyB.StressCheck & " " & Txt & " Eq. " & MyEq

            ResultTxt = ResultTxt & Txt & vbCrLf

            ' Only the ratio goes to MyCalc; the adequacy wording and the equation label appear
            ' only in the summary text.
            MyCalc.Add("<row><c><x v='Combined Stress Check= " & Math.Round(MyB.StressCheck, 3) & "'/></c></row>")

            ' MyResult is assigned once, at the end, with all the summary lines.
            MyResult = ResultTxt


        End Sub

        'for ASD and is compact at service load
        Public Function ASD_IsCompact(ByRef MyS As MOD_SteelBeams.SteelBeam,
                                  fa As Double,
                                  ByRef WebIsCompact As Integer,
                                  ByRef FlangeIsCompact As Integer,
                                  ByRef MyCalc As List(Of String)) As Integer

            ' Both codes are reset to 0 first, so section types not handled below (anything other
            ' than 0, 1, 2, 3, 10 or custom) come back as compact.
            FlangeIsCompact = 0
            WebIsCompact = 0
            Dim rLamda As Double
            Dim rLamdaP As Double
            Dim rLamdaR As Double
            Dim StrTxt As String


            ' The flange ratio uses half the flange width for I-type shapes and the full width for
            ' type 3, and both limits scale with 1/sqrt(Fy). Example: Fy = 50 gives λp = 65/7.071
            ' = 9.19 and λr = 95/7.071 = 13.44, so 0.5 x 8/0.6 = 6.67 is compact.
            If MyS.Type = 0 Or MyS.Type = 3 Or MyS.IsCustom = True Or MyS.Type = 10 Then
                'check compactness of the flange
                Dim myK As Double = 0.5
                If MyS.Type = 3 Then myK = 1
                rLamda = myK * MyS.bf / MyS.tf
                rLamdaP = 65 / (MyS.Fy ^ 0.5)
                rLamdaR = 95 / (MyS.Fy ^ 0.5)
                StrTxt = "Classify section flange for compact/noncompact status."
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                If MyS.Type = 3 Then
                    StrTxt = "Examine ratio " & GREEK_Lamda & "= bf/tf = " & Math.Round(MyS.bf, 3) & "/" & Math.Round(MyS.tf, 3) & "= " & Math.Round(rLamda, 3)
                Else
                    StrTxt = "Examine ratio " & GREEK_Lamda & "= 0.5 bf/tf = 0.5 " & Math.Round(MyS.bf, 3) & "/" & Math.Round(MyS.tf, 3) & "= " & Math.Round(rLamda, 3)
                End If
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                StrTxt = GREEK_Lamda & "p= 65/(Fy^0.5)= " & Math.Round(rLamdaP, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                StrTxt = GREEK_Lamda & "r= 95/(Fy^0.5)= " & Math.Round(rLamdaR, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                ' The three branches cover every ordered value, and a λ equal to a limit falls in
                ' the lower class.
                If rLamda <= rLamdaP Then
                    FlangeIsCompact = 0
                    StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, section flange is compact."
                ElseIf rLamda > rLamdaP And rLamda <= rLamdaR Then
                    FlangeIsCompact = 1
                    StrTxt = GREEK_Lamda & "p smaller " & GREEK_Lamda & ", " & GREEK_Lamda & "r, flange is non-compact."
                ElseIf rLamda > rLamdaR Then
                    FlangeIsCompact = 2
                    StrTxt = "Section flange is slender."
                    StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r, flange is slender."
                End If
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")

                'check compactness of the web
                rLamda = (MyS.D - MyS.k * 2) / MyS.tw
                StrTxt = "Classify section web for compact/noncompact status."
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                StrTxt = "Examine ratio " & GREEK_Lamda & "= (D-2 k)/tw = (" & Math.Round(MyS.D, 3) & "- 2 x " & Math.Round(MyS.k, 3) & ")/ " & Math.Round(MyS.tw, 3) & "= " & Math.Round(rLamda, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                Dim ratio_FaFy As Double
                ratio_FaFy = fa / MyS.Fy
                ' The web limit depends on fa/Fy. At or below 0.16 it shrinks linearly with axial
                ' stress: Fy = 50 and fa = 5 give 640 x (1 - 0.374)/7.071 = 56.7, against 90.5 at
                ' fa = 0. This branch yields only codes 0 or 1.
                If ratio_FaFy <= 0.16 Then
                    StrTxt = "fa/Fy smaller-equal than 0.16"
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")

                    rLamdaP = 640 * (1 - 3.74 * fa / MyS.Fy) / (MyS.Fy ^ 0.5)
                    StrTxt = GREEK_Lamda & "p= 640(1-3.74 x fa/fy)/(Fy^0.5)= " & Math.Round(rLamdaP, 3)
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                    If rLamda <= rLamdaP Then
                        WebIsCompact = 0
                        StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, section web is compact."
                    Else
                        WebIsCompact = 1
                        StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "p, section web is noncompact."
                    End If

                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")

                ElseIf ratio_FaFy > 0.16 Then
                    StrTxt = "fa/Fy greater than 0.16"
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                    ' Above 0.16 the limit is fixed at 257/sqrt(Fy), which is 36.3 for Fy = 50. A
                    ' second test of T/tw against 760/sqrt(Fy), which is 107.5 for Fy = 50, can
                    ' raise the code to 2.
                    rLamdaP = 257 / ((MyS.Fy) ^ 0.5)
                    StrTxt = GREEK_Lamda & "p= 257/(Fy^0.5)= " & Math.Round(rLamdaP, 3)
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                    If rLamda <= rLamdaP Then
                        WebIsCompact = 0
                        StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, section web is compact."
                    Else
                        WebIsCompact = 1
                        StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "p, section web is noncompact."
                    End If
                    rLamda = MyS.T / MyS.tw
                    rLamdaR = 760 / (MyS.Fy ^ 0.5)
                    StrTxt = GREEK_Lamda & "r= 760/(Fb^0.5)= " & Math.Round(rLamdaR, 3)
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                    StrTxt = GREEK_Lamda & "= T/tw= " & Math.Round(rLamda, 3)
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                    If rLamda <= rLamdaR Then
                        StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "r, section web classification not changed."
                    Else
                        WebIsCompact = 2
                        StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "r, section web is noncompact."
                    End If
                    MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                End If

            End If

            If MyS.Type = 1 Then
                'check compactness of the web
                rLamda = MyS.D / MyS.tP
                StrTxt = GREEK_Lamda & "= D/tp= " & Math.Round(rLamda, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                rLamdaP = 3330 / MyS.Fy
                StrTxt = GREEK_Lamda & "p = 3330/Fy= " & Math.Round(rLamdaP, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                If rLamda <= rLamdaP Then
                    WebIsCompact = 0
                    FlangeIsCompact = 0
                    StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, section web is compact."
                Else
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                    StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "p, section web is non-compact."
                End If
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")

            End If
            'for hollow sections
            If MyS.Type = 2 Then
                'check compactness of the web, for hollow sections Bf and Tf are sides dimensions
                rLamda = Math.Max(MyS.bf, MyS.D) / MyS.tP
                ' The ratio above takes the larger of bf and D, so the wider wall governs.
                ' Example: bf = 6, D = 8 and tP = 0.25 give 32; with Fy = 46, λp = 28.01 and λnp =
                ' 35.09, so both codes become 1.
                StrTxt = GREEK_Lamda & "= Bf/tp= " & Math.Round(rLamda, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                rLamdaP = 190 / (MyS.Fy ^ 0.5)
                StrTxt = GREEK_Lamda & "p = 190/(Fy^0.5)= " & Math.Round(rLamdaP, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")

                rLamdaR = 238 / (MyS.Fy ^ 0.5)
                StrTxt = GREEK_Lamda & "np = 238/(Fy^0.5)= " & Math.Round(rLamdaR, 3)
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")
                If rLamda <= rLamdaP Then
                    WebIsCompact = 0
                    FlangeIsCompact = 0
                    StrTxt = GREEK_Lamda & " smaller than " & GREEK_Lamda & "p, section web is compact."
                ElseIf rLamda > rLamdaP And rLamda <= rLamdaR Then
                    WebIsCompact = 1
                    FlangeIsCompact = 1
                    StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "p, but smaller than " & GREEK_Lamda & "np section web is non-compact."
                ElseIf rLamda > rLamdaR Then
                    WebIsCompact = 2
                    FlangeIsCompact = 2
                    StrTxt = GREEK_Lamda & " greater than " & GREEK_Lamda & "np, section web is slender"
                End If
                MyCalc.Add("<row><c><x v='" & StrTxt & "'/></c></row>")


            End If
            ' The returned code is the larger of the two, so the worse part decides; for example,
            ' web 1 and flange 2 return 2.
            Return Math.Max(WebIsCompact, FlangeIsCompact)
        End Function

    End Class

End Module
