' Computes ACI 318 slab design quantities: top edge reinforcement and its spacing, a
' minimum-thickness check, and one-way, prestressed-approximate and punching shear stresses, plus
' concrete tensile strengths. Every routine appends its steps to the shared MyXML report as it
' goes, so the report reads in the order the caller invokes them. The edge routine also extends
' the TempS text log. The stress functions share one pattern: convert inputs to the base unit
' system when UnitSystem > 1, multiply by 1000 so the formulas run in psi, apply the code
' equation, then divide by 1000 and convert back.
Option Strict Off
Imports System.Math
Imports MathNet.Numerics
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraEditors
Imports GeometryLib
Imports System.Linq
Imports HelixPile.ModMain
Imports HelixPile.ConstantsRelibilityANDStuff
Imports HelixPile.My.Resources
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraSpreadsheet.Model
Partial Module MOD_RCsolver_Calculations


    Partial Public Class RCsolver

        ''' <summary>
        ''' Designs the top rebars along one pair of opposite slab edges, chosen by Direction. For
        ''' each edge it gets the required area from As_req_slab, then a maximum spacing from
        ''' Return_Smax_slab_Place. The spacing is rounded down to a multiple of DIVx and stored in
        ''' that edge section's S_add(0), and the bars are written to the report.
        ''' </summary>
        Public Sub ACI_Calculate_Reinf_For_edges(ByRef MyCE As Slab_RC, ByRef Direction As Integer, ByRef As_min As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef AS_MinX As Double, ByRef DIVx As Double, ByRef RebarSteel() As StructuralMaterial)
            Dim As_req(1) As Double
            Dim As_max(1) As Double
            Dim S_max As Double
            ' Only 0 (left and right edges) and 1 (bottom and top edges) are handled; any other
            ' Direction adds nothing to TempS, MyXML or the sections.
            Select Case Direction
                Case 0 'Left
                    TempS = TempS & "Left Edge Calculations" & vbNewLine

                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6327) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The left edge is section 3 with moment Mx(0); As_max(0) is passed ByRef to
                    ' both callees for this edge.
                    As_req(0) = As_req_slab(MyCE, 3, MyCE.Mx(0), As_min, TempS, True, MyI, MyCode, MyXML, As_max(0), RebarSteel)

                    ' A required area of zero or less skips the spacing calculation, so S_add(0)
                    ' for this section keeps whatever value it had.
                    If As_req(0) > 0 Then
                        S_max = Return_Smax_slab_Place(MyCE, 3, MyCE.Sections(3).Rx(0), MyCE.Mx(0), As_min, As_req(0), TempS, MyI, MyCode, MyXML, As_max(0), RebarSteel)
                        ' Rounds the spacing down to the detailing increment, e.g. S_max = 237 and
                        ' DIVx = 25 give Int(9.48) * 25 = 225.
                        MyCE.Sections(3).S_add(0) = Int(S_max / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Left edge rebars (top) : ", MyCE.Sections(3).Rx(0), MyCE.Sections(3).S_add(0), MyXML, MyI)
                    Else
                        MyXML.Add_SimpleText("No reinforcement is required on the left edge.")
                    End If

                    TempS = TempS & "Right Edge Calculations" & vbNewLine

                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6329) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The right edge is section 4 with moment Mx(2), and uses the second slot of
                    ' As_req and As_max.
                    As_req(1) = As_req_slab(MyCE, 4, MyCE.Mx(2), As_min, TempS, True, MyI, MyCode, MyXML, As_max(1), RebarSteel)

                    If As_req(1) > 0 Then
                        S_max = Return_Smax_slab_Place(MyCE, 4, MyCE.Sections(4).Rx(0), MyCE.Mx(2), As_min, As_req(1), TempS, MyI, MyCode, MyXML, As_max(1), RebarSteel)
                        MyCE.Sections(4).S_add(0) = Int(S_max / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Right edge rebars (top) : ", MyCE.Sections(4).Rx(0), MyCE.Sections(4).S_add(0), MyXML, MyI)
                    Else
                        MyXML.Add_SimpleText("No reinforcement is required on the right edge.")
                    End If

                Case 1 'Bottom
                    TempS = TempS & "Bottom Edge Calculations" & vbNewLine

                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6323) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")

                    ' The bottom edge is section 2 with Myy(2); the top edge below is section 1
                    ' with Myy(0).
                    As_req(0) = As_req_slab(MyCE, 2, MyCE.Myy(2), As_min, TempS, True, MyI, MyCode, MyXML, As_max(0), RebarSteel)

                    If As_req(0) > 0 Then
                        S_max = Return_Smax_slab_Place(MyCE, 2, MyCE.Sections(2).Rx(0), MyCE.Myy(2), As_min, As_req(0), TempS, MyI, MyCode, MyXML, As_max(0), RebarSteel)
                        MyCE.Sections(2).S_add(0) = Int(S_max / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Bottom edge rebars (top) : ", MyCE.Sections(2).Rx(0), MyCE.Sections(2).S_add(0), MyXML, MyI)
                    Else
                        MyXML.Add_SimpleText("No reinforcement is required on the bottom edge.")
                    End If


                    TempS = TempS & "Top Edge Calculations" & vbNewLine

                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6325) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    As_req(1) = As_req_slab(MyCE, 1, MyCE.Myy(0), As_min, TempS, True, MyI, MyCode, MyXML, As_max(1), RebarSteel)
                    If As_req(1) > 0 Then
                        S_max = Return_Smax_slab_Place(MyCE, 1, MyCE.Sections(1).Rx(0), MyCE.Myy(0), As_min, As_req(1), TempS, MyI, MyCode, MyXML, As_max(1), RebarSteel)
                        MyCE.Sections(1).S_add(0) = Int(S_max / DIVx) * DIVx
                        XML_report_AddSpacedReinforcement("Top edge rebars (top) : ", MyCE.Sections(1).Rx(0), MyCE.Sections(1).S_add(0), MyXML, MyI)
                    Else
                        MyXML.Add_SimpleText("No reinforcement is required on the top edge.")
                    End If


            End Select
        End Sub
        ''' <summary>
        ''' Returns the minimum slab thickness as span / 20, converted by ConvLD. It reports whether
        ''' Sections(0).h passes, but the returned value is the same either way.
        ''' </summary>
        Function ACI_Slab_MinSlabThickness(ByRef S As Slab_RC, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim h As Double
            ' Despite the variable name, the larger of Lx and Ly is used as the governing span.
            Dim Smallest_span As Double = Max(S.Lx, S.Ly)
            MyXML.Add_SimpleText("Examine slab thickness against min. required:")
            MyXML.Add_SimpleEqual("Max. slab span L", "max", Round(Smallest_span, 3), MyI.UnitL)
            Dim mytext As String
            Dim DIVlmax As Double
            DIVlmax = 20
            mytext = "Slab is not fixed on all sides, "
            ' For example, a span of 6 gives 6 / 20 = 0.3 in span units, which ConvLD then scales
            ' into the thickness unit.
            h = Smallest_span / DIVlmax * MyI.ConvLD

            MyXML.Add_TwoParameterFractionExtended(mytext & " min. slab thickness h", "min", "L", "max", "", DIVlmax, "", "", Round(h, MyI.RoundDX), MyI.UnitD & " ACI Chapter 9.5")
            ' A thickness exactly equal to the minimum falls into the "exceeds" branch.
            If S.Sections(0).h < h Then
                MyXML.Add_SimpleEqual("Slab thickness h", "slab", Round(S.Sections(0).h, MyI.RoundDX), MyI.UnitD & " is smaller than min. permitted.")
            Else
                MyXML.Add_SimpleEqual("Slab thickness h", "slab", Round(S.Sections(0).h, MyI.RoundDX), MyI.UnitD & " exceeds min. permitted.")
            End If

            MyXML.Add_SimpleText("Other more stringent requirements may apply for min. slab thickness. Please check code.")
            ACI_Slab_MinSlabThickness = h
        End Function

        ''' <summary>
        ''' Returns the slab shear capacity per unit width. It feeds the smaller effective depth and
        ''' the shear stress from ACI_318_2011_Shear_stress_vc into ACI_Return_PHI_Vc, together with
        ''' MyC.Fv.
        ''' </summary>
        Public Function ACI_Slab_ShearCap(ByRef S As Slab_Section, ByRef MyC As ConcreteCode, ByRef OptIncludeAxial As Boolean, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double


            MyXML.Add_SimpleText("Examine slab shear capacity:")

            Dim dref, fc, vc, Vcap As Double
            ' Uses the smaller of the two directional depths, so the weaker direction governs.
            dref = MyI.ConvLD * Min(S.Dx, S.Dy)
            fc = ACI_318_2011_Shear_stress_vc(S.Fc, MyXML, MyI)
            vc = ACI_Return_PHI_Vc(dref, MyC.Fv, fc, MyXML, MyI)
            MyXML.Add_SimpleEqual("Slab shear capacity V", "cap.slab", Round(vc, MyI.RoundF), MyI.UnitF & "/" & MyI.UnitL)
            Vcap = vc
            Return Vcap
        End Function

        ''' <summary>
        ''' Gives the ACI 318-19 one-way shear stress vc in the caller's stress unit. It takes the
        ''' sum of a concrete term and an axial term, capped at 5 sqrt(fc) and floored at zero. The
        ''' Av &gt;= Avmin test chooses between the 2 sqrt(fc) term and the size-effect term with
        ''' pw.
        ''' </summary>
        Function ACI_318_2019_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef MyI As ProjectInformation) As Double

            Dim FF As Double = fc
            Dim NuL As Double = Nu
            Dim vc As Double
            Dim AgL As Double = Ag
            Dim dd As Double = d
            Dim kn As Double
            Dim vc_1 As Double
            Dim vc_2 As Double
            Dim vc_3 As Double
            ' Inputs are scaled by the ratio of the active UnitConvert entry to entry 0, so each
            ' formula sees base-system values. UnitSystem 1 is treated as the base and left
            ' unchanged.
            If MyI.UnitSystem > 1 Then
                FF = FF * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                NuL = NuL * UnitConvert(MyI.UnitSystem - 1).F / UnitConvert(0).F
                AgL = AgL * UnitConvert(MyI.UnitSystem - 1).A / UnitConvert(0).A
                dd = dd * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If
            ' The factor 1000 puts fc into psi, which the report lines label, and puts Nu into the
            ' matching force unit.
            NuL = NuL * 1000
            FF = FF * 1000
            MyXML.Add_SimpleEqual("converted f", "c", Round(FF, 2), " psi")
            vc_1 = 5 * Sqrt(FF)
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.max", "5", "", "f", "c", "0.5", Round(vc_1, 2), " psi")
            ' The axial term is limited to 0.05 fc. Compression (positive Nu) adds to vc, while a
            ' negative Nu lowers it.
            vc_2 = Min(NuL / (6 * AgL), 0.05 * FF)
            MyXML.Add_TwoParameterFraction("f", "vc.2", "N", "u", "6 A", "g", Round(NuL / (6 * AgL), 2), "psi, smaller equal to 0.05 fc")


            ' Example with Av >= Avmin, fc = 4000 psi and Nu = 0: 2 * 63.25 = 126.5 psi, below the
            ' 5 * 63.25 = 316.2 psi cap.
            If Av >= Avmin Then
                ' use 22.5.5.1b- V c shall be taken as the least of (a), (b), and (c):
                MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "2", "", "f", "c", "0.5", Round(2 * Sqrt(FF), 2), " psi")

                vc = 2 * Sqrt(FF) + vc_2
            Else
                'use 22.5.5.1b- V c shall be taken as the least of (a), (b), and (c):
                kn = Min(Sqrt(2 / (1 + dd / 10)), 1)
                MyXML.Return_FractionSimple(GREEK_Lamda, "s", "", "2", "", "", "", "1 +d/10", "", "", "0.5")
                ' Example: pw = 0.01, kn = 1 and fc = 4000 psi give 8 * 0.2154 * 63.25 = 109.0
                ' psi.
                vc_3 = 8 * kn * (pw) ^ (1 / 3) * Sqrt(FF)
                Dim mytext(2) As String
                Dim mytext_ss(2) As String
                Dim powers(2) As String
                Dim mytext_pre(2) As String
                mytext(0) = "8 " & GREEK_Lamda
                mytext_ss(0) = "s"
                mytext(1) = "p"
                mytext_ss(1) = "w"
                powers(1) = "1/3"
                mytext(2) = "f"
                mytext_ss(2) = "c"
                powers(2) = "0.5"
                MyXML.Add_MergeGeneric("f", "vc1", mytext_pre, mytext, mytext_ss, powers, Round(vc_3, 2), " ")
                vc = vc_3 + vc_2
            End If


            MyXML.Add_TwoParameterAdd("f", "vc", "f", "vc1", "f", "vs2", Round(vc, 2), " psi")

            ' The 5 sqrt(fc) cap applies after the axial term is added, in both branches.
            vc = Math.Min(vc, vc_1)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc", "f", "vc.max", Round(vc, 2), " psi")

            ' These steps reverse the psi scaling and the unit conversion. The Max floors a result
            ' made negative by axial tension at zero; e.g. 126.5 psi returns 0.1265 in base-system
            ' units.
            vc = vc * 0.001
            vc = Math.Max(vc, 0)
            vc = vc * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", Round(vc, MyI.RoundF), MyI.UnitFy)
            ACI_318_2019_Shear_stress_vc = vc
        End Function
        ''' <summary>
        ''' Returns the size-effect factor, bounded above by 1, for depth d in inches after
        ''' conversion.
        ''' </summary>
        Function ACI_318_19_SizeFactorShear(ByRef d As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

            Dim kn As Double
            Dim dd As Double = d

            ' This scales by entry 0 over the active entry's Dx field, the reverse order from the
            ' D-field scaling in the stress functions.
            If MyI.UnitSystem > 1 Then
                dd = dd * UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If

            ' For example, d = 20 in gives the square root of 2/3 = 0.816. Any d ≤ 10 in reaches
            ' 1 or more and is then capped.
            kn = Sqrt(2 / (1 + dd / 10))
            MyXML.Add_TwoParameterFractionExtendedWithRoot(GREEK_Lamda, "s", "2", "", "", "1+ 0.1 d (inches)", "", "", Round(kn, 3), " size effect factor", 2, 1, 1, 1 + 0.1 * dd, 1)
            ' The report first shows the uncapped root, then the capped value that is returned.
            kn = Min(kn, 1)
            MyXML.Add_SimpleEqual(GREEK_Lamda, "s", Round(kn, 3), " but smaller or equal to 1")
            ACI_318_19_SizeFactorShear = kn
        End Function
        ''' <summary>
        ''' Gives the approximate prestressed shear stress. It is the least of 0.6 sqrt(fc) + 700|Vu
        ''' dp/Mu|, 0.6 sqrt(fc) + 700 and 5 sqrt(fc), floored at zero and returned in the caller's
        ''' unit.
        ''' </summary>
        Function ACI_318_2019_Shear_stress_vc_PrestressAprox(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Mu As Double, ByRef Vu As Double, ByRef dp1 As Double, ByRef MyI As ProjectInformation) As Double
            Dim vc_1 As Double
            Dim vc_2 As Double
            Dim vc As Double
            Dim vc_a As Double
            Dim vc_b As Double
            Dim vc_max As Double
            Dim FF As Double = fc
            Dim dp As Double = dp1
            If MyI.UnitSystem > 1 Then
                FF = FF * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
                dp = dp * UnitConvert(MyI.UnitSystem - 1).D / UnitConvert(0).D
            End If
            FF = FF * 1000
            MyXML.Add_SimpleText("Calculate shear capacity approximate method Table 22.5.6.2")
            MyXML.Add_SimpleEqual("converted f", "c", Round(FF, 2), " psi")
            vc_1 = 5 * Sqrt(FF)
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.max", "5", "", "f", "c", "0.5", Round(vc_1, 2), " psi")
            vc_2 = 0.6 * Sqrt(FF) + 700
            MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.b", "700 + 0.6", "", "f", "c", "0.5", Round(vc_2, 2), " psi")
            vc_a = 0.6 * Sqrt(FF)
            vc_max = vc_1
            ' With Mu = 0 the ratio cannot be formed, so the first candidate is taken as the 5
            ' sqrt(fc) cap and the result becomes the smaller of the cap and vc_2.
            If Mu <> 0 Then
                ' Abs makes the result independent of the signs of Vu and Mu. Only dp is
                ' unit-converted here; Vu and Mu enter solely as a ratio.
                vc_b = 700 * Abs(Vu * dp / Mu)
                MyXML.Add_TwoParameterLastParenthesesPower(" f", "vc.1", "0.6", "", "f", "c", "0.5", Round(vc_a, 2), " psi")
                MyXML.Add_FractionTwoByOne("f", "vc.2", "700 V", "u", "", "d", "p", "", "M", "u", "", Round(vc_b, 3), " psi")
                vc_max = vc_a + vc_b
                MyXML.Add_TwoParameterAdd("f", "vc.a", "f", "vc1", "f", "vs2", Round(vc_max, 2), " psi")
            Else
                MyXML.Add_SimpleEqual("f", "ca", "set to fvc.max value because Mu=0", " ")
            End If

            ' Example: fc = 5000 psi and Vu dp / Mu = 0.5 give 42.4 + 350 = 392.4, then min with
            ' 742.4 gives 392.4, and the cap yields 353.6 psi.
            vc = Math.Min(vc_max, vc_2)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc.a", "f", "vc.b", Round(vc, 2), " psi")

            vc = Math.Min(vc, vc_1)
            MyXML.Add_TwoParameterMinComma("f", "vc", "f", "vc", "f", "vc.max", Round(vc, 2), " psi")

            vc = vc * 0.001
            vc = Math.Max(vc, 0)
            vc = vc * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual("Thus f", "vc", Round(vc, MyI.RoundF), MyI.UnitFy)
            ACI_318_2019_Shear_stress_vc_PrestressAprox = vc
        End Function

        ''' <summary>
        ''' Returns the punching shear stress with the strength factor already included, in the
        ''' caller's stress unit.
        ''' </summary>
        Function ACI_318_2019_PunchingShearStressVc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double

            Dim vc_1 As Double
            Dim FF As Double = fc

            If MyI.UnitSystem > 1 Then
                FF = FF * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(0).fc
            End If

            FF = FF * 1000
            MyXML.Add_SimpleEqual("converted f", "c", Round(FF, 2), " psi")

            ' The factor 3 is 0.75 * 4, as the report line shows; fc = 4000 psi gives 189.7 psi,
            ' returned as 0.1897 in base units.
            vc_1 = 3 * Sqrt(FF)
            MyXML.Add_TwoParameterLastParenthesesPower(GREEK_PHI & " f", "vc", "0.75 * 4", "", "f", "c", "0.5", Round(vc_1, 2), " psi")

            vc_1 = vc_1 * 0.001
            vc_1 = Math.Max(vc_1, 0)
            vc_1 = vc_1 * UnitConvert(0).fc / UnitConvert(MyI.UnitSystem - 1).fc
            MyXML.Add_SimpleEqual(GREEK_PHI & " f", "vc", Round(vc_1, MyI.RoundF), MyI.UnitFy)
            ACI_318_2019_PunchingShearStressVc = vc_1
        End Function


        ''' <summary>
        ''' Computes 4 sqrt(fc) with fc in ksi taken to psi and back, using the
        ''' DetermineUnitConvertorFy factor for non-base unit systems.
        ''' </summary>
        Function ACI_318_fctm(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Dim F As Double = fc
            Dim fctm As Double
            Dim UnitConvF As Double = 1.0#
            If MyI.UnitSystem > 1 Then
                UnitConvF = DetermineUnitConvertorFy(MyI.UnitSystem, 1)
                F = F * UnitConvF
            End If
            ' Example: 4 ksi gives 4 * sqrt(4000) / 1000 = 0.253 ksi.
            fctm = 4 * System.Math.Sqrt(F * 1000) / 1000
            ' Dividing by the same factor returns the result in the caller's stress unit.
            If UnitConvF <> 1.0# Then fctm *= 1 / UnitConvF
            Return fctm
        End Function
        ''' <summary>
        ''' Shared, and same conversion path as ACI_318_fctm, but uses 5 sqrt(fc) and optionally
        ''' writes one report line.
        ''' </summary>
        Public Shared Function ACI_318_fcTension(ByRef fc As Double, ByRef MyI As ProjectInformation, Optional ByVal MyXML As MyXML_Result = Nothing) As Double
            Dim F As Double = fc
            Dim fctm As Double
            Dim UnitConvF As Double = 1.0#
            If MyI.UnitSystem > 1 Then
                UnitConvF = DetermineUnitConvertorFy(MyI.UnitSystem, 1)
                F = F * UnitConvF
            End If
            ' Example: 4 ksi gives 5 * 63.25 / 1000 = 0.316 ksi.
            fctm = 5 * System.Math.Sqrt(F * 1000) / 1000
            If UnitConvF <> 1.0# Then fctm *= 1 / UnitConvF

            ' Without a report object the value is only computed; the report rounds to one more
            ' digit than RoundF.
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("f", "c.tension", "5 (fc.ksi)^0.5 = " & Round(fctm, MyI.RoundF + 1) & " " & MyI.UnitFy, " ACI 318-19 Eq. 14.5.1.2 a")
            End If

            Return fctm
        End Function

    End Class

End Module
