' Builds the report rows for a single reinforced concrete beam and works out its required and
' provided tension steel at three sections along the member.
' Create_input_data_string_for_Single_beam writes the following into MyXML before any design
' result: code factors, geometry, the moments and shears of sections 0, 1 and 2, and material
' strengths. Beams_Calculate_As_req handles one section index per call. It takes the moment sign,
' gets a steel area from Return_As_calc and applies the code's minimum (plus an EC2 maximum at
' index 1). It then passes the area to Beams_Return_Number_of_placed_bars to choose bars. Both
' methods append to the same MyXML row list, so the order in which they are called sets the report
' order. Beams_Calculate_As_req also adds plain text to TempS and reports failure through
' Calc_resulted.
Imports ETABSv1.cComboRef
Imports ETABSv1.cSection
Imports System.Math
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_BeamRectangular
Imports HelixPile.MOD_ConcreteElements
Imports HelixPile.MOD_ConcreteSections
Imports MathNet.Numerics.LinearAlgebra.Double
Imports Microsoft.VisualBasic.ApplicationServices
Imports SAP2000v1.cSection
Imports HelixPile.Reports
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        ''' <summary>
        ''' Rows are appended in a fixed order. When Is_part_of_frame is True, the code and factor
        ''' header and the closing row are left out, and a heading naming the member's two joints is
        ''' written instead.
        ''' </summary>
        Public Sub Create_input_data_string_for_Single_beam(ByRef MyCe As ConcreteElement, ByRef MyI As ProjectInformation, ByRef Is_part_of_frame As Boolean, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)

            ' kT is computed once and used twice: in the kt report row and in the EC2 design
            ' concrete strength below.
            Dim kT As Double = Return_kt(MyI, MyCode)

            If Is_part_of_frame = False Then
                ' The two introductory rows appear only when equations are not being shown.
                If Version_Show_Equations = False Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6156) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6157) & "'/></c></row>")
                    ' space
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                End If
                ' Concrete data
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6106) & "'/></c></row>")
                ' Code
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6107) & Code_Selected_Str & lstr(6108) & National_Annex_Selected_Str & "'/></c></row>")

                ' The EC2 and ACI blocks are separate tests. A code matching neither gets no
                ' factor rows here, only the code, kt and eRu rows.
                If MyCode.IsEC2() Then
                    MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
                End If

                If MyCode.IsACI() Then
                    ' Each ACI strength reduction factor is rounded to three decimals. The failure
                    ' strain row is a fixed text value.
                    MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", Math.Round(MyCode.Fb, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", Math.Round(MyCode.Fa, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", Math.Round(MyCode.FaSpriral, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", Math.Round(MyCode.Fv, 3), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")
                End If

                ' kt
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6152) & kT & "'/></c></row>")

                MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")


                ' space
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                ' Section properties
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6109) & "'/></c></row>")
            End If


            ' Node_index1 and Node_index2 must be valid indexes into Joints, because their names
            ' are read directly.
            If Is_part_of_frame = True Then
                ' Section properties for joint
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6441) & Joints(MyCe.Node_index1).Name & lstr(6442) & Joints(MyCe.Node_index2).Name & "'/></c></row>")
            End If
            ' Lemma
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6110) & "L = " & MyCe.L & " " & MyI.UnitL & "'/></c></row>")

            ' section shape
            Select Case MyCe.Sections(0).Type
                ' Only the geometry of Sections(0) is reported. A section type not listed in this
                ' Select adds no shape row.
                Case ConcreteSectionType.Rectangular
                    MyXML.MyRow.Add("<row><c><x v='Column Section: Rectangular section, b'/><s v='w'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6111) & "b'/><s v='w'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Iso_Triangle_Section
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6112) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Rectangular_with_2_triangle_wings
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6113) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")

                Case ConcreteSectionType.Triangular_with_2_Triangle_Wings
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6114) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Circular
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6115) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
            End Select

            ' Loads
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6116) & "'/></c></row>")

            ' Sections 0 and 2 show the moment from Load_Max and the shear from Load_Min, while
            ' section 1 shows only its moment. The design in Beams_Calculate_As_req uses
            ' Load_Min(...).Mxx, not these Load_Max moments.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6117) & "M = " & MyCe.Load_Max(0).Mxx & " " & MyI.UnitM & " , V = " & MyCe.Load_Min(0).Vyy & " " & MyI.UnitF & "'/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(6118) & "M = " & MyCe.Load_Max(1).Mxx & " " & MyI.UnitM & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(6119) & "M = " & MyCe.Load_Max(2).Mxx & " " & MyI.UnitM & " , V = " & MyCe.Load_Min(2).Vyy & " " & MyI.UnitF & "'/></c></row>")


            ' Materials


            If MyCode.IsEC2() Then
                MyXML.MyRow.Add("<row><c><x v=' fck = " & MyCe.Sections(0).Fc & " " & MyI.UnitFy & "'/></c></row>")


                ' Return_Fcd_with_string writes its own rows. It receives the bending coefficient
                ' accBending rather than the acc shown in the header, together with kT.
                Return_Fcd_with_string(MyCe, 0, MyCode.gConc, MyCode.accBending, kT, MyXML)

                MyXML.MyRow.Add("<row><c><x v=' fyk = " & MyCe.Sections(0).Fy & " " & MyI.UnitFy & "'/></c></row>")
                ' The design steel strength uses the gSteel partial factor and writes its own
                ' rows.
                Return_Fyd_with_string(MyCode, MyCe, 0, MyCode.gSteel, MyXML, MyI)
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If

            ' For ACI, only the specified strengths are listed, rounded to MyI.RoundF decimals,
            ' with no design-strength rows.
            If MyCode.IsACI() Then
                MyXML.Add_SimpleEqual("f", "c", Math.Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_SimpleEqual("f", "y", Math.Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)
            End If


            ' The closing row is written only for a standalone beam, matching the header that only
            ' a standalone beam gets.
            If Is_part_of_frame = False Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6120) & "'/></c></row>")
            End If


        End Sub

        ''' <summary>
        ''' Index 1 follows one path and every other index follows a second path. The ByRef As_req
        ''' is assigned only on the second path; on the first, the final area goes only to TempS and
        ''' MyXML.
        ''' </summary>
        Public Sub Beams_Calculate_As_req(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef As_req As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef Calc_resulted As Boolean, ByRef MyXML As MyXML_Result)


            ' Assigned only by the EC2 maximum call; otherwise it keeps its default of 0.
            Dim As_req_Min_or_Max As Double
            Dim As_req_calc As Double
            Dim As_req_min_D_9_25_2 As Double

            ' Asprop is still 0 when it is passed to ACI_BeamMinReinforcement, since it is set
            ' only after bars are chosen.
            Dim Asprop As Double
            Dim Bar_area As Double

            Dim Number_of_bars As Integer
            Dim Bar_diameter_tension As Double
            Dim Bar_type_tension As String


            ' The flag starts False and is only ever set True. A negative Load_Min moment sets it
            ' at any index, and at indexes 0 and 2 a zero moment does too. For example, Mxx = 0
            ' gives True at index 0 but False at index 1.
            Dim Positive_reinforcement As Boolean
            If MyCE.Load_Min(Section_index).Mxx < 0 Then Positive_reinforcement = True
            If Section_index = 0 Or Section_index = 2 Then
                If MyCE.Load_Min(Section_index).Mxx <= 0 Then
                    Positive_reinforcement = True
                End If
            End If

            If Section_index = 1 Then

                ' Return_As_calc gets the signed Load_Min moment and the flag, writes its own rows
                ' and signals failure through Calc_resulted. The TempS line below is added even
                ' when it fails.
                As_req_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Positive_reinforcement, False)
                TempS += lstr(6121) & "As_req= " & As_req_calc & " " & MyI.UnitA & vbNewLine
                ' Limit checks and bar selection run only after a successful calculation.
                ' Otherwise the sub ends with Calc_resulted False.
                If Calc_resulted = True Then

                    Select Case MyCode.GeneralType
                        Case CodeType.ACI
                            ' The calculated area is raised to the ACI minimum; for example, a
                            ' calculated 4.2 with a minimum of 5.0 becomes 5.0.
                            As_req_min_D_9_25_2 = ACI_BeamMinReinforcement(Asprop, As_req_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, Positive_reinforcement, MyCode, MyI)
                            If As_req_min_D_9_25_2 > As_req_calc Then As_req_calc = As_req_min_D_9_25_2
                        Case CodeType.EC2
                            ' The EC2 maximum is compared with the area after it has been raised
                            ' to the minimum. A section whose minimum alone exceeds the maximum
                            ' therefore also sets Calc_resulted False and writes no required-area
                            ' or bar rows.
                            As_req_Min_or_Max = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, Positive_reinforcement)
                            As_req_min_D_9_25_2 = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, Positive_reinforcement)
                            If As_req_min_D_9_25_2 > As_req_calc Then As_req_calc = As_req_min_D_9_25_2

                            If As_req_calc > As_req_Min_or_Max Then
                                Calc_resulted = False
                                Exit Sub
                            End If
                        Case CodeType.AS3600_2018
                            As_req_min_D_9_25_2 = AS3600_2018_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, Positive_reinforcement)
                            If As_req_min_D_9_25_2 > As_req_calc Then As_req_calc = As_req_min_D_9_25_2

                            If As_req_Min_or_Max > 0 AndAlso As_req_calc > As_req_Min_or_Max Then
                                Calc_resulted = False
                                Exit Sub
                            End If
                    End Select

                    ' Written after the code-specific adjustment, so the report shows the
                    ' governing area.
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6121) & "A'/><s v='s,req'/><x v=' = " & As_req_calc & " " & MyI.UnitA & "'/></c></row>")

                    ' Fills the ByRef Number_of_bars, Bar_area and Bar_type_tension for the
                    ' required area; these three values drive the provided-area figure.
                    Beams_Return_Number_of_placed_bars(MyCE, Section_index, Number_of_bars, Bar_area, Bar_type_tension, As_req_calc, MyCode, MyXML, MyI)


                    ' At this index the bar count is never below the section's stirrup leg count;
                    ' for example, 3 chosen bars with 4 legs becomes 4 bars.
                    If Number_of_bars < MyCE.Sections(Section_index).N_stirrup_legs Then Number_of_bars = MyCE.Sections(Section_index).N_stirrup_legs

                    ' Provided area is count times single bar area; for example, 4 bars of 2.01
                    ' give 8.04, which is then rounded to three decimals.
                    Asprop = Number_of_bars * Bar_area

                    Asprop = Math.Round(Asprop, 3)
                    TempS = TempS & "Provided tensile reinforcement: " & Number_of_bars & Bar_type_tension & " ( " & Asprop & " " & MyI.UnitA & " )" & vbNewLine

                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6149) & Number_of_bars & Bar_type_tension & " ( " & Asprop & " " & MyI.UnitA & " )'/></c></row>")

                End If
            Else
                ' The step order depends on the code. ACI and AS3600 compute the minimum, which
                ' writes its rows, before Return_As_calc, while EC2 and EC8 compute it afterwards.
                ' In every case a failed calculation exits before As_req is set or bars are
                ' chosen.
                Select Case MyCode.GeneralType
                    Case CodeType.ACI
                        As_req_min_D_9_25_2 = ACI_BeamMinReinforcement(Asprop, As_req_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, Positive_reinforcement, MyCode, MyI)
                        As_req_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Positive_reinforcement, False)
                        ' When Return_As_calc reports a failure, the sub returns before bar
                        ' selection.
                        If Calc_resulted = False Then Exit Sub
                        As_req = As_req_calc

                        ' The larger of the calculated and minimum areas governs, rounded to three
                        ' decimals; for example, 3.14159 against 2.5 gives 3.142.
                        As_req = Math.Max(As_req, As_req_min_D_9_25_2)
                        As_req = Math.Round(As_req, 3)

                    Case CodeType.AS3600_2018
                        As_req_min_D_9_25_2 = AS3600_2018_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, Positive_reinforcement)
                        As_req_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Positive_reinforcement, False)
                        If Calc_resulted = False Then Exit Sub
                        As_req = As_req_calc

                        As_req = Math.Max(As_req, As_req_min_D_9_25_2)
                        As_req = Math.Round(As_req, 3)
                    ' EC8 shares the EC2 path, including the EC2 minimum.
                    Case CodeType.EC2, CodeType.EC8
                        As_req_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Positive_reinforcement, False)
                        If Calc_resulted = False Then Exit Sub
                        As_req_min_D_9_25_2 = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, Positive_reinforcement)
                        As_req = Math.Max(As_req_calc, As_req_min_D_9_25_2)
                        As_req = Math.Round(As_req, 3)
                End Select

                ' The unit is joined without a separating space in this plain-text line.
                TempS += "So, As_req= " & As_req & MyI.UnitA & vbNewLine

                MyXML.MyRow.Add("<row><c><x v='" & lstr(6121) & "A'/><s v='s,req'/><x v=' = " & As_req & " " & MyI.UnitA & "'/></c></row>")

                ' Bars are chosen for the rounded As_req. Unlike index 1, no stirrup-leg minimum
                ' is applied to the count here.
                Beams_Return_Number_of_placed_bars(MyCE, Section_index, Number_of_bars, Bar_area, Bar_type_tension, As_req, MyCode, MyXML, MyI)


                ' Same provided-area rule as at index 1: count times bar area, rounded to three
                ' decimals next.
                Asprop = Number_of_bars * Bar_area


                Asprop = Math.Round(Asprop, 3)
                TempS = TempS & "Provided tensile reinforcement: " & Number_of_bars & Bar_type_tension & " ( " & Asprop & " " & MyI.UnitA & " )" & vbNewLine
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6149) & Number_of_bars & Bar_type_tension & " ( " & Asprop & " " & MyI.UnitA & " )'/></c></row>")

                Select Case Code_Selected
                    Case Code_EC2_Danish
                End Select
            End If
        End Sub

    End Class
End Module
