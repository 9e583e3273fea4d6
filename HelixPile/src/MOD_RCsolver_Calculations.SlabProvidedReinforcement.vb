' Works out and reports the provided reinforcement of reinforced concrete slabs, writing each step
' both to a plain text log string and as rows of an XML result. The two-way routine makes one pass
' per direction: Slab_Return_As_min gives a value that feeds Return_Smax_slab_Place, the spacing
' it returns is rounded down, and edge reinforcement is then handed to the EC2 or ACI routine.
' Calculate_Slab_longitudinal_As_req prints the input data, then runs
' Calculate_Provided_Reinf_slabs and then Pass_To_SlabReinforcements, in that order. The remaining
' helpers turn a spacing into a provided area or into report text.
Imports System.Math

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        Public Sub Calculate_Provided_Reinf_slabs_Two_Way(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)

            Dim As_Max_x As Double
            Dim As_Max_y As Double

            Dim S_max_x As Double
            Dim S_max_y As Double

            Dim S1_provided_x_initial As Double
            Dim S1_provided_y_initial As Double
            Dim S1_max_x As Double
            Dim S1_max_y As Double

            Dim Myy_Free_Side_1 As Double
            Dim Myy_Free_Side_2 As Double
            Dim Mx_Free_Side_1 As Double
            Dim Mx_Free_Side_2 As Double

            Dim Extra_dX As Double
            Dim Extra_dY As Double
            Dim UnitSystemCorrection As Double

            ' Spacings are later rounded down to a multiple of this step. It is 1 for unit system
            ' 1 and 5 for unit system 2. For any other system, 5 is scaled by UnitConvert(1).Dx
            ' over that system's Dx; system 2 itself maps to UnitConvert(1), so its ratio would be
            ' 1.
            UnitSystemCorrection = 5

            If MyI.UnitSystem = 1 Then
                UnitSystemCorrection = 1
            ElseIf MyI.UnitSystem <> 2 Then
                UnitSystemCorrection *= UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If

            Dim Start_min_max As Double

            Start_min_max = 45
            If MyI.UnitSystem <> 2 Then
                Start_min_max = Start_min_max * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If


            ' Calc_D_Slab runs before the thickness values are copied into locals, so the locals
            ' hold whatever the section contains after this call.
            Calc_D_Slab(MyCE, Section_index, MyCE.Sections(Section_index).Dx, MyCE.Sections(Section_index).Dy, MyI)

            Dim Local_Slab_Thickness_Dx As Double = MyCE.Sections(Section_index).Dx
            Dim Local_Slab_Thickness_Dy As Double = MyCE.Sections(Section_index).Dy


            TempS = TempS & "y-y direction calculations" & vbCrLf


            TempS = TempS & "Slab span" & vbCrLf
            ' Direction is set before the As_min and spacing calls and is read again by the edge
            ' routines. This pass is tagged 1 and works with Rx(0), Dx, S_x and the Myy(1) moment.
            MyCE.Sections(Section_index).Direction = 1
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6311) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6306) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
            ' The value returned here feeds both Return_Smax_slab_Place and the edge reinforcement
            ' routine chosen below.
            Myy_Free_Side_1 = Slab_Return_As_min(MyCE, Section_index, Myy_Free_Side_2, As_Max_x, Local_Slab_Thickness_Dx, TempS, MyI, MyXML, MyCode, TempUserCode_g)
            S1_max_x = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Rx(0), MyCE.Myy(1), Myy_Free_Side_1, S1_provided_x_initial, TempS, MyI, MyCode, MyXML, Extra_dX, RebarSteel)
            ' Rounds the spacing down to a whole number of steps. For example, 187 with a step of
            ' 5 gives Int(37.4) = 37 and so 185. With a step of 1, 187.6 becomes 187.
            MyCE.Sections(Section_index).S_x(0) = Int(S1_max_x / UnitSystemCorrection) * UnitSystemCorrection

            ' Extra_dX starts at zero and only exceeds it if Return_Smax_slab_Place raises it. The
            ' slab is then flagged in the report, but the rounded spacing is still stored and
            ' printed.
            If Extra_dX > 0 Then
                MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                MyXML.Add_SimpleText("Moment loads on center X-X direction exceed max. permitted tensile reinforcement requirements")
                MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                MyXML.Add_SimpleText("Please increase slab thickness!")
            End If


            S_max_x = MyCE.Sections(Section_index).S_x(0)

            TempS = TempS & "Provided Reinforcement X-X: " & MyCE.Sections(Section_index).Rx(0).Name & " / " & S_max_x & vbCrLf
            Dim Tstr As String
            Tstr = "<row><c><x v='" & lstr(6307) & "'/></c>"
            ' The f element pairs the bar name (n) with the rounded spacing (d) so the report
            ' shows them as name over spacing.
            Tstr = Tstr & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & S_max_x & "'/></d></f></row>"
            MyXML.MyRow.Add(Tstr)
            TempS = TempS & vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' Edge reinforcement is added only under EC2 or ACI; with any other code this pass
            ' ends after the spacing. The ACI routine also receives the rounding step and gets
            ' Myy_Free_Side_1 in two argument slots.
            If MyCode.IsEC2 Then
                EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Myy_Free_Side_1, TempS, MyI, MyCode, MyXML, RebarSteel)
            ElseIf MyCode.IsACI Then
                ACI_Calculate_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Myy_Free_Side_1, TempS, MyI, MyCode, MyXML, Myy_Free_Side_1, UnitSystemCorrection, RebarSteel)
            End If
            TempS = TempS & "x-x direction" & vbCrLf
            TempS = TempS & "Slab span" & vbCrLf

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6312) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='*******************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6306) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------'/></c></row>")
            ' The second pass is tagged 0 and mirrors the first with Ry(0), Dy, Mx(1) and S_y. It
            ' has its own As_Max_y, Mx_Free_Side_2 and Extra_dY, so nothing carries over from the
            ' first pass except the text and XML already written.
            MyCE.Sections(Section_index).Direction = 0

            Mx_Free_Side_1 = Slab_Return_As_min(MyCE, Section_index, Mx_Free_Side_2, As_Max_y, Local_Slab_Thickness_Dy, TempS, MyI, MyXML, MyCode, TempUserCode_g)


            S1_max_y = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Ry(0), MyCE.Mx(1), Mx_Free_Side_1, S1_provided_y_initial, TempS, MyI, MyCode, MyXML, Extra_dY, RebarSteel)

            ' Same round-down as the first pass, so both stored spacings are whole multiples of
            ' UnitSystemCorrection.
            MyCE.Sections(Section_index).S_y(0) = Int(S1_max_y / UnitSystemCorrection) * UnitSystemCorrection

            If Extra_dY > 0 Then
                MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                MyXML.Add_SimpleText("Moment loads on center Y-Y direction exceed max. permitted tensile reinforcement requirements")
                MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                MyXML.Add_SimpleText("Please increase slab thickness!")
            End If


            S_max_y = MyCE.Sections(Section_index).S_y(0)

            TempS = TempS & "Provided Reinforcement Y-Y: " & MyCE.Sections(Section_index).Ry(0).Name & " / " & S_max_y
            Tstr = "<row><c><x v='" & lstr(6307) & "'/></c>"
            Tstr = Tstr & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & S_max_y & "'/></d></f></row>"
            MyXML.MyRow.Add(Tstr)
            TempS = TempS & vbCrLf

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' Direction is 0 at this point, so the edge routines see the second pass, not the
            ' first.
            If MyCode.IsEC2 Then
                EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Mx_Free_Side_1, TempS, MyI, MyCode, MyXML, RebarSteel)
            ElseIf MyCode.IsACI Then
                ACI_Calculate_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, Mx_Free_Side_1, TempS, MyI, MyCode, MyXML, Mx_Free_Side_1, UnitSystemCorrection, RebarSteel)
            End If


        End Sub
        Public Sub Create_input_data_string_for_Single_Slab(ByRef MyCe As Slab_RC, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            Dim kt As Double
            Dim Stemp As String
            ' kt is computed once here and printed with the code parameters further down.
            kt = Return_kt(MyI, MyCode)
            ' These two notice rows appear only when equations are hidden from the report.
            If Not Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6156) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6157) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If


            MyXML.MyRow.Add("<row><c><x v='" & lstr(6313) & "'/></c></row>")

            ' EC2 prints the selected code, its annex and the partial factors; ACI prints its
            ' strength reduction factors and concrete strain instead.
            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6107) & Code_Selected_Str & lstr(6108) & National_Annex_Selected_Str & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
            End If

            If MyCode.IsACI Then

                MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", Round(MyCode.Fb, 3), " ACI 318-11")

                MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", Round(MyCode.Fa, 3), " ACI 318-11")

                MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", Round(MyCode.FaSpriral, 3), " ACI 318-11")

                MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", Round(MyCode.Fv, 3), " ACI 318-11")

                MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")

            End If

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6152) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6153) & kt & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6109) & "'/></c></row>")

            ' Lengths are printed with UnitL, and the thickness with UnitD from section 0 only.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6332) & "L'/><s v='x'/><x v=' = " & MyCe.Lx & " " & MyI.UnitL & " , L'/><s v='y'/><x v=' = " & MyCe.Ly & " " & MyI.UnitL & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6314) & "h = " & MyCe.Sections(0).h & " " & MyI.UnitD & "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6315) & "'/></c></row>")

            ' Moment and shear are printed together for indices 0 and 2 in each direction, while
            ' index 1 is printed as a moment pair in both directions with no shear.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6316) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(0) & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & MyCe.Vy(0) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6317) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(2) & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & MyCe.Vy(2) & " " & MyI.UnitF & "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6318) & "M'/><s v='x'/><x v=' = " & MyCe.Mx(0) & " " & MyI.UnitM & " , V'/><s v='x'/><x v=' = " & MyCe.Vx(0) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6319) & "M'/><s v='x'/><x v=' = " & MyCe.Mx(2) & " " & MyI.UnitM & " , V'/><s v='x'/><x v=' = " & MyCe.Vx(2) & " " & MyI.UnitF & "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6320) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(1) & " " & MyI.UnitM & " , M'/><s v='x'/><x v=' = " & MyCe.Mx(1) & " " & MyI.UnitM & "'/></c></row>")

            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v=' fck = " & MyCe.Sections(0).Fc & " " & MyI.UnitFy & "'/></c></row>")
                ' Each design-strength helper receives MyXML and is called right after its
                ' characteristic-strength row, so design values follow their inputs in the report.
                Stemp = Return_Fcd_Slab_with_string(MyCe, 0, MyCode.gConc, MyCode.acc, kt, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' fyk = " & MyCe.Sections(0).Fy & " " & MyI.UnitFy & "'/></c></row>")
                Stemp = Return_Fyd_slab_with_string(MyCe, 0, MyCode.gSteel, MyXML)
            End If
            If MyCode.IsACI Then

                ' ACI strengths are rounded to MyI.RoundF decimals before printing.
                MyXML.Add_SimpleEqual("f", "c", Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_SimpleEqual("f", "y", Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)

            End If

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6120) & "'/></c></row>")


        End Sub
        Public Sub Calculate_Slab_longitudinal_As_req(ByRef MyCE As Slab_RC, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)

            'Στόχος της μεθόδου αυτής είναι ο υπολογισμός του εμβαδόν του εφελκυόμενου οπλισμού
            'ως προς τα Χ,Υ.

            Dim fcd As Double

            ' The value taken here is the concrete partial factor gConc of the globally selected
            ' code CurrentConcreteCode, not of MyCode. It is passed on to
            ' Calculate_Provided_Reinf_slabs.
            fcd = MOD_Concrete.ConcreteCodes(CurrentConcreteCode).gConc

            Try

                ' The progress log is reset to a header on every call, so text from an earlier
                ' slab is discarded.
                Calc_progress_S_Slab = "Slab Calculations" & vbCrLf

                ' The input echo must come first so the reinforcement rows follow it in the XML
                ' result.
                Create_input_data_string_for_Single_Slab(MyCE, MyI, MyXML, MyCode)
                Calculate_Provided_Reinf_slabs(MyCE, Calc_progress_S_Slab, fcd, MyI, MyXML, MyCode, RebarSteel)
                ' ACI slabs are passed on as not two-way; every other code passes them as two-way.
                Dim TwoWay As Boolean = True
                If MyCode.IsACI Then
                    TwoWay = False
                End If
                MyCE.Pass_To_SlabReinforcements(TwoWay, MyI)

            Catch e As Exception
                ' Any exception is shown in a message box and swallowed, so the later steps are
                ' skipped and the caller gets no error.
                MsgBox(e.ToString)
            End Try
        End Sub
        Public Function Return_As_prov_from_spacing(ByRef S As Double, ByRef R As Rebar, ByRef MyI As ProjectInformation) As Double

            ' Counts the bars that fit in a ConvLD width at spacing S, plus one, times the bar
            ' area. For example, ConvLD = 100 and S = 15 give Int(6.67) + 1 = 7 bars, so 7 × Ast.
            ' With S = 0 the quotient is infinite and CInt throws an OverflowException.
            Return CInt(Int(MyI.ConvLD / S) + 1) * R.Ast

        End Function
        Public Function Return_As_prov_String_from_spacing(ByRef S As Double, ByRef R As Rebar, ByRef As_prov As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String


            Dim C_conv As Double
            Dim Locstr As String


            ' Only the spacing is scaled, by ConvDX/ConvDC, for display; As_prov is printed as
            ' given.
            C_conv = MyI.ConvDX / MyI.ConvDC


            ' The same line is appended to TempS and returned, while a matching name-over-spacing
            ' row goes to the XML.
            Locstr = "Existing Reinforcement: " & R.Name & "/" & S * C_conv & " (" & As_prov & " " & MyI.UnitA & " )"
            TempS = TempS & Locstr & vbCrLf

            Dim Tstr As String
            Tstr = "<row><c><x v='" & lstr(6322) & "'/></c>"
            Tstr = Tstr & "<f v='0'><n><x v='" & R.Name & "'/></n><d><x v='" & S * C_conv & "'/></d></f></row>"
            MyXML.MyRow.Add(Tstr)

            Return Locstr

        End Function
        Public Function Return_Extra_reinf_String(ByRef S As Double, ByRef R As Rebar, ByRef TempS As String, ByRef MyXML As MyXML_Result) As String

            Dim Locstr As String
            Dim Tstr As String


            ' The spacing is multiplied by a fixed 10 rather than a unit conversion. For example,
            ' S = 15 is shown as 150. A blank line follows in both TempS and the XML.
            Locstr = "Extra Reinforcement: " & R.Name & "/" & S * 10
            TempS = TempS & Locstr & vbCrLf
            TempS = TempS & vbCrLf
            Tstr = "<row><c><x v='" & lstr(6322) & "'/></c>"
            Tstr = Tstr + "<f v='0'><n><x v='" & R.Name & "'/></n><d><x v='" & S * 10 & "'/></d></f></row>"

            MyXML.MyRow.Add(Tstr)
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            Return Locstr

        End Function
        Public Sub XML_report_AddSpacedReinforcement(ByRef initText As String, ByRef R As Rebar, ByRef S As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)

            ' S is printed unscaled, with UnitD appended directly after it and no space between
            ' them.
            MyXML.Add_SimpleText(initText & R.Name & "/" & S & MyI.UnitD)

        End Sub

    End Class

End Module
