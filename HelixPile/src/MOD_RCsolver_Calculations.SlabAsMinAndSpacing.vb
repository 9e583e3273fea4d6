' Sizes the flexural reinforcement of reinforced-concrete slabs under EC2 or ACI rules and turns
' it into bar spacings. Calculate_Provided_Reinf_slabs chooses the one-way or two-way path. The
' one-way path computes a minimum steel area and passes it, with the design moment, to
' Return_Smax_slab_Place. That routine gets the required area and the governing maximum spacing,
' which is then floored to a unit-dependent step and used to derive the secondary spacing. Most
' routines append plain text to the ByRef TempS string and add rows to MyXML, formula rows only
' when Version_Show_Equations is True, so the order of calls is also the order of the report.
' Results come back through ByRef arguments and through section fields such as S_x, S_y and
' S_MaxPermitted.
Imports System.Math
Imports HelixPile.ModMain
Imports HelixPile.ModMoment_X
Imports HelixPile.MOD_DeepLib

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Region "Reinforcement for internal actions"

        ''' <summary> Calculation of the necessary longitudinal rebar As_req for bending or tension only (without normal force)
        ''' </summary> 
        Public Function EC2_As_req_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef x As Double, ByRef M As Double, ByRef As_min As Double, ByRef TempS As String, ByRef ShowString As Boolean, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result) As Double

            'EC2: 9.2.1.1 Flexural reinforcement

            Dim fyd, As_req As Double

            'gs=1.15 EC2 2.4.2.4
            fyd = Return_Fyd_slab(MyCE, Section_index, 1.15, MyXML)

            ' Lever arm x is used directly, so As_req = |M| / (fyd·x) after the ConvLD and ConvFY
            ' unit factors. The sign of M is dropped, so hogging and sagging moments give the same
            ' area; x and fyd must be nonzero.
            As_req = Round(Abs(M * MyI.ConvLD) / (fyd * x * MyI.ConvFY), MyI.RoundA)

            'Add Text
            TempS = TempS & "Required longitudinal reinforcement:" & vbCrLf

            'Add Text
            TempS = TempS & "Asreq = M / (fyd * x)= " & As_req & " " & MyI.UnitA & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6300) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,req'/><x v=' = '/></c><f v='0'><n><x v='M'/></n><d><x v='f'/><s v='yd'/><x v=' · x'/></d></f><c><x v=' = " & As_req & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If

            ' The minimum is applied only after the unclamped value has been reported, so the
            ' report shows both the bending demand and the governing area; e.g. 0.18 from bending
            ' with As_min 0.256 returns 0.256.
            As_req = Max(As_req, As_min)

            TempS = TempS & "Asreq = Max{Asreq,As_min} = " & As_req & " " & MyI.UnitA & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,req'/><x v=' = Max{A'/><s v='s,req'/><x v=',A'/><s v='s,min'/><x v='} = " & As_req & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If


            Return As_req
        End Function
        ''' <summary>
        ''' Returns the EC2 minimum 0.26·fctm·b·d/fyk per unit width, with ConvLD standing for the
        ''' width b; the 0.0013·b·d floor is computed in Slab_Return_As_min_nom and the two are
        ''' combined in Slab_Return_As_min.
        ''' </summary>
        Public Function Return_As_min_calc(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double 'for all section types
            'EC2: §9.2.1.1(1)
            Dim As_min As Double
            Dim fyk, fctm As Double

            ' Steel strength always comes from the first section, whatever Section_index is; the
            ' drivers in this file only pass index 0.
            fyk = MyCE.Sections(0).Fy
            fctm = Return_Fctm(MyCE, MyI)
            'As_min = max(0.26·Fctm/Fyk,0.0013)·bt·d

            As_min = 0.26 * fctm * MyI.ConvLD * d / fyk
            ' Example: fctm = 2.9, fyk = 500 and ConvLD·d = 170 give 0.26·2.9·170/500 = 0.25636
            ' before rounding to RoundA places.
            As_min = Round(As_min, MyI.RoundA)

            'Add Text
            TempS = TempS & "Minimum longitudinal reinforcement independently of the slab support:" & vbCrLf

            'Add Text
            TempS = TempS & "As_min_calc = 0.26 * Fctm * b * d / Fyk= " & As_min & " " & MyI.UnitA & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6301) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,calc'/><x v=' = 0.26 · F'/><s v='ctm'/><x v=' · b · '/></c><f v='0'><n><x v='d'/></n><d><x v='f'/><s v='yd'/><x v=' · x'/></d></f><c><x v=' = " & As_min & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If


            Return As_min
        End Function

        ''' <summary>
        ''' Produces the report line for the minimum ratio 0.26·fctm/fyk and returns that ratio;
        ''' Slab_Return_As_min calls it only for its output.
        ''' </summary>
        Public Function Return_pmin_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double 'for all section types
            'EC2: §9.2.1.1(1)
            Dim pmin As Double
            Dim fyk, fctm As Double
            Dim pmin_calc_database As Double

            fyk = MyCE.Sections(0).Fy
            fctm = Return_Fctm(MyCE, MyI)

            pmin_calc_database = 0.26 * fctm / fyk
            ' Rounded to a fixed four decimals, independent of RoundA: 0.26·2.9/500 = 0.001508
            ' becomes 0.0015.
            pmin_calc_database = Round(pmin_calc_database, 4)

            'Add Text
            TempS = TempS & "pmin = 0.26 * Fctm / Fyk= " & pmin_calc_database & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v=' = 0.26 '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & pmin_calc_database & "'/></c></row>")
            End If

            pmin = pmin_calc_database
            Return pmin
        End Function
        ''' <summary>
        ''' Same ratio as the slab overload, but reads fy and fctm from a single ConcreteSection
        ''' instead of from the first section of a slab.
        ''' </summary>
        Public Function Return_pmin_slab(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double 'for all section types
            'EC2: §9.2.1.1(1)
            Dim pmin As Double
            Dim fyk, fctm As Double
            Dim pmin_calc_database As Double

            fyk = MyCE.Fy
            fctm = Return_Fctm(MyCE, MyI)

            pmin_calc_database = 0.26 * fctm / fyk
            pmin_calc_database = Round(pmin_calc_database, 4)

            'Add Text
            TempS = TempS & "pmin = 0.26 * Fctm / Fyk= " & pmin_calc_database & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v=' = 0.26 '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yd'/></d></f><c><x v=' = " & pmin_calc_database & "'/></c></row>")
            End If

            pmin = pmin_calc_database
            Return pmin
        End Function

        ''' <summary>
        ''' EC2 absolute floor 0.0013·b·d per unit width, with ConvLD standing for b; e.g. ConvLD·d
        ''' = 170 gives 0.221. It rounds to three decimals rather than to RoundA.
        ''' </summary>
        Public Function Slab_Return_As_min_nom(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef d As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            'EC2: §9.3.1.1(1)

            Dim As_min As Double

            As_min = 0.0013 * MyI.ConvLD * d
            As_min = Round(As_min, 3)

            'Add Text
            TempS = TempS & "Maximum longitudinal reinforcement:" & vbCrLf

            'Add Text
            TempS = TempS & "As_min_nom = 0.0013 * b * d= " & As_min & " " & MyI.UnitA & vbCrLf

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6302) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,nom'/><x v=' = 0.0013 · b · d = " & As_min & " " & MyI.UnitD & "'/><e v='2'/><x v='/" & MyI.UnitL & "'/></c></row>")
            End If

            Return As_min
        End Function
        ''' <summary>
        ''' Chooses the governing minimum area by code. For EC2 it takes the larger of the nominal
        ''' and fctm-based values, which are also written back through As_min_nom and As_min_calc.
        ''' For ACI it uses the shrinkage reinforcement from fy and thickness h. For any other code
        ''' As_min stays 0, so the required area later falls to the bending demand alone.
        ''' </summary>
        Public Function Slab_Return_As_min(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef As_min_nom As Double, ByRef As_min_calc As Double, ByRef d As Double, ByRef TempS As String,
                                                                    ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyC As ConcreteCode, ByRef tempUserCode_g As Double) As Double 'for all section types

            Dim As_min As Double
            If MyC.IsEC2() Then
                ' Called for its report lines only; the ratio it returns is discarded.
                Return_pmin_slab(MyCE, Section_index, d, TempS, MyI, MyXML)
                As_min_nom = Slab_Return_As_min_nom(MyCE, Section_index, d, TempS, MyI, MyXML)
                As_min_calc = Return_As_min_calc(MyCE, Section_index, d, TempS, MyI, MyXML)
                ' Example: calc 0.256 against nom 0.221 gives 0.256.
                As_min = Max(As_min_calc, As_min_nom)
            ElseIf MyC.IsACI() Then
                As_min = ACI_Slab_ShrinkageReinforcement(MyCE.Sections(Section_index).Fy, MyI.ConvLD, MyCE.Sections(Section_index).h, MyXML, MyI)
            End If
            ' Rounded to one decimal more than RoundA, so a value already rounded to RoundA, such
            ' as the fctm-based one, passes through unchanged.
            As_min = Round(As_min, MyI.RoundA + 1)
            'Add Text
            TempS = TempS & "Minimum longitudinal reinforcement:" & vbCrLf

            'Add Text
            TempS = TempS & "So, As_min= " & As_min & " " & MyI.UnitA & vbCrLf

            If Version_Show_Equations = True Then
                ' The explanatory line is added only for EC2; the result row follows for every
                ' code.
                If MyC.IsEC2() Then MyXML.MyRow.Add("<row><c><x v='" & lstr(6104) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='So, A'/><s v='s,min'/><x v='= " & As_min & " " & MyI.UnitD & "'/><e v='2'/><x v='/" & MyI.UnitL & "'/></c></row>")
            End If

            Return As_min
        End Function
        ''' <summary>
        ''' Computes the required area for moment M, raises it to As_min, and returns the governing
        ''' maximum spacing for bar R. Asreq and Ast_Comp are outputs to the caller, and both code
        ''' branches store the code's spacing cap in the section's S_MaxPermitted.
        ''' </summary>
        Public Function Return_Smax_slab_Place(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef R As Rebar, ByRef M As Double, ByRef As_min As Double, ByRef Asreq As Double, ByRef TempS As String,
                                                    ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef Ast_Comp As Double, ByRef RebarSteel As StructuralMaterial()) As Double

            ' Reset so Ast_Comp starts at zero before As_req_slab receives it by reference.
            Ast_Comp = 0


            Asreq = As_req_slab(MyCE, Section_index, Abs(M), As_min, TempS, True, MyI, MyCode, MyXML, Ast_Comp, RebarSteel)

            ' Keeps Asreq at least As_min, which matters because Return_Smax_calc_slab divides the
            ' bar area by Asreq.
            Asreq = Max(Asreq, As_min)


            Dim Smax, Smax_cal As Double

            ' For EC2 the returned spacing already includes the nominal cap, so Smax_cal is set
            ' equal to it and the Min below leaves it unchanged.
            If MyCode.IsEC2 Then
                Smax = EC2_Return_Smax_slab(MyCE, Section_index, R, M, Asreq, TempS, MyI, MyCode, MyXML)
                Smax_cal = Smax
            End If
            ' For ACI the code cap and the area-based spacing are computed separately and the
            ' smaller wins; e.g. a cap of 450 against a calculated 306 returns 306. If the code is
            ' neither EC2 nor ACI, both stay 0 and 0 is returned.
            If MyCode.IsACI Then

                Smax_cal = ACI_Slab_MaxReinforcementSpacing(MyCE.Sections(Section_index), MyI, MyXML)
                MyCE.Sections(Section_index).S_MaxPermitted = Smax_cal
                Smax = Return_Smax_calc_slab(R, Asreq, TempS, MyI, MyXML)
            End If

            Smax = Min(Smax, Smax_cal)
            Return Smax

        End Function

        ''' <summary>
        ''' Spacing at which one bar of area R.Ast supplies Asreq per unit width: ConvLD·Ast/Asreq,
        ''' floored by Int. Example: Ast = 0.785, Asreq = 0.256 and ConvLD = 100 give 306.64,
        ''' returned as 306.
        ''' </summary>
        Public Function Return_Smax_calc_slab(ByRef R As Rebar, ByRef Asreq As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double


            Dim Smax As Double
            Dim Ast As Double
            Ast = R.Ast
            'EN 1992-1-1:9.3.1.1(3)
            Smax = Ast / Asreq
            ' Overwrites the unscaled ratio from the line above; only this scaled, floored value
            ' is reported and returned.
            Smax = Int(MyI.ConvLD * Ast / Asreq)

            'Add Text
            TempS = TempS & "Maximum calculated distance between bars:" & vbCrLf

            'Add Text
            TempS = TempS & " Smax,calc = AsF / Asreq = " & Smax & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(6303) & "'/></c></row>")
                ' The XML row shows the value rounded to RoundDX, while the text and the return
                ' value keep the floored integer.
                MyXML.Add_TwoParameterFraction("S", "max,calc", "A", "sf", "A", "sReq", Round(Smax, MyI.RoundDX), MyI.UnitD)
            End If


            Return Smax

        End Function
        ''' <summary>
        ''' EC2 maximum spacing is the smaller of the area-based spacing and the nominal limit
        ''' min(2h, 25 units). The nominal limit is stored on the section as S_MaxPermitted before
        ''' the Min is taken.
        ''' </summary>
        Public Function EC2_Return_Smax_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef R As Rebar, ByRef M As Double, ByRef Asreq As Double, ByRef TempS As String,
                                                    ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result) As Double
            Dim h As Double = MyCE.Sections(Section_index).h
            Dim Smax_cal As Double = Return_Smax_calc_slab(R, Asreq, TempS, MyI, MyXML)
            Dim Smax As Double

            Dim Smax_nom As Double = EC2_Slab_MaxReinforcementSpacing(MyCE, Section_index, MyI)
            MyCE.Sections(Section_index).S_MaxPermitted = Smax_nom
            Smax = Min(Smax_cal, Smax_nom)

            'Add Text
            TempS = TempS & "Maximum distance between bars:" & vbCrLf

            'Add Text
            TempS = TempS & "Smax = " & Smax & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.Add_SimpleText(lstr(6304))
                MyXML.Add_SimpleEqual("S", "max", Round(Smax, MyI.RoundDX), MyI.UnitD)
            End If

            Return Smax
        End Function
        ''' <summary>
        ''' The 25 cap is defined in unit system 2 and scaled by the ratio of UnitConvert Dx factors
        ''' for other systems, then rounded to RoundDX; for system 2 that ratio would be 1. Example
        ''' in consistent units: h = 10 returns 20, while h = 20 returns the cap of 25.
        ''' </summary>
        Public Function EC2_Slab_MaxReinforcementSpacing(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef MyI As ProjectInformation) As Double
            Dim max As Double = 25
            Dim h As Double = MyCE.Sections(Section_index).h
            If Not MyI.UnitSystem = 2 Then
                max = max * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
                max = Round(max, MyI.RoundDX)
            End If
            Return Min(2 * h, max)

        End Function

#End Region

#Region "Detailing"

        ''' <summary>
        ''' Provided area per unit width is the number of bars in ConvLD, ConvLD/Smax, times one
        ''' bar's area; e.g. 100/20·0.785 = 3.925. Smax must be nonzero.
        ''' </summary>
        Public Sub Calc_Final_Slab_Reinf(ByRef Myce As Slab_RC, ByRef Section_Index As Integer, ByRef Smax As Double, ByRef Asreq As Double, ByRef Asprov As Double, ByRef Reb As Rebar, ByRef MyI As ProjectInformation)
            Asprov = MyI.ConvLD / Smax * Reb.Ast
        End Sub

#End Region

#Region "Void Calculations"

        ''' <summary>
        ''' Entry point for a slab. ACI designs first check minimum thickness; then Type 0 runs the
        ''' one-way design and Type 1 the two-way design, always on section 0, while other Type
        ''' values skip reinforcement design. ACI shear is checked last.
        ''' </summary>
        Public Sub Calculate_Provided_Reinf_slabs(ByRef MyCE As Slab_RC, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)
            'EC2 9.3.1.1 Slabs

            If MyCode.IsACI Then
                ACI_Slab_MinSlabThickness(MyCE, MyI, MyXML)
            End If
            Select Case MyCE.Type
                Case 0
                    Calculate_Provided_Reinf_slabs_One_Way(MyCE, 0, TempS, TempUserCode_g, MyI, MyXML, MyCode, RebarSteel)
                Case 1
                    Calculate_Provided_Reinf_slabs_Two_Way(MyCE, 0, TempS, TempUserCode_g, MyI, MyXML, MyCode, RebarSteel)
            End Select

            If MyCode.IsACI Then
                Slab_Examine_Shear(MyCE, MyI, MyXML, MyCode)
            End If
        End Sub

        Public Sub Calculate_Provided_Reinf_slabs_One_Way(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)

            Dim Ast_cal, Ast_As_min As Double
            Dim Ast1, Ast2, As_min As Double
            Dim Ast_Compression As Double
            Dim dx_round, dy_round As Double
            Dim S_L_mr1, S_L_mr2, S_L_ms As Double
            Dim Smax_s_rounded, Smax_rounded_user As Double

            Dim TEMPSTR As String


            ' DS is the rounding step for spacings: 10 in unit system 2, 1 in system 1, and for
            ' other systems 10 converted with the ratio of UnitConvert Dx factors.
            Dim DS As Double = 10
            If MyI.UnitSystem = 1 Then
                DS = 1
            ElseIf Not MyI.UnitSystem = 2 Then
                DS = 10 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If
            '---------------------------------

            'As min (10.3.2)

            Calc_D_Slab(MyCE, Section_index, MyCE.Sections(Section_index).Dx, MyCE.Sections(Section_index).Dy, MyI)

            ' The effective depths are read after Calc_D_Slab has filled Dx and Dy, so the minimum
            ' area uses the depths it computed.
            dx_round = MyCE.Sections(Section_index).Dx
            dy_round = MyCE.Sections(Section_index).Dy
            ' MainDirection chooses which axis carries the span. Case 0 designs Ry with moment
            ' Myy(1) and depth Dy as main reinforcement, with Rx secondary; case 1 swaps the roles
            ' to Rx, Mx(1) and Dx, with Ry secondary.
            Select Case MyCE.MainDirection
                Case 0
                    'Add Text
                    TempS = TempS & "Main direction (x-x direction) calculations" & vbCrLf


                    'Add Text
                    TempS = TempS & "Slab span" & vbCrLf


                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6312) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")


                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6331) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='------------------------------'/></c></row>")
                    'As min (10.3.2)

                    MyCE.Sections(Section_index).Direction = 0
                    ' Ast_As_min and Ast_cal receive the nominal and fctm-based minima through
                    ' ByRef. Direction was set first because the edge reinforcement routine below
                    ' reads it.
                    As_min = Slab_Return_As_min(MyCE, Section_index, Ast_As_min, Ast_cal, dy_round, TempS, MyI, MyXML, MyCode, TempUserCode_g)
                    S_L_mr1 = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Ry(0), MyCE.Myy(1), As_min, Ast1, TempS, MyI, MyCode, MyXML, Ast_Compression, RebarSteel)
                    ' Floors the spacing to a multiple of DS, so 306 with DS = 10 becomes 300 and
                    ' the provided spacing never exceeds the allowed one.
                    MyCE.Sections(Section_index).S_y(0) = Int(S_L_mr1 / DS) * DS

                    Smax_rounded_user = (MyCE.Sections(Section_index).S_y(0) * DS)
                    ' write upper main
                    TempS = TempS & "Provided Reinforcement: " & MyCE.Sections(0).Ry(0).Name & " / " & Smax_rounded_user

                    TEMPSTR = "<row><c><x v='" & lstr(6307) & "'/></c>"
                    TEMPSTR = TEMPSTR & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & Smax_rounded_user & "'/></d></f></row>"
                    MyXML.MyRow.Add(TEMPSTR)

                    TempS = TempS & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    ' Edge reinforcement uses the same routine and the main-direction As_min for
                    ' both EC2 and ACI; other codes skip it in this branch.
                    If MyCode.IsEC2 Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, As_min, TempS, MyI, MyCode, MyXML, RebarSteel)
                    ElseIf MyCode.IsACI Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, As_min, TempS, MyI, MyCode, MyXML, RebarSteel)
                    End If
                    MyXML.Add_SimpleText("Examine secondary reinforcement spacing in X direction:")

                    ' Secondary spacing depends on the main spacing just stored in S_y(0), so it
                    ' must run after that assignment; it is floored to a multiple of DS the same
                    ' way.
                    S_L_ms = Slab_MaxSecondaryReinforcementSpacing(MyCE.Sections(Section_index), MyCE.Sections(Section_index).S_y(0), MyI, MyXML, MyCode)
                    MyCE.Sections(Section_index).S_x(0) = Int(S_L_ms / DS) * DS

                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")

                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6311) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6309) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
                    Smax_s_rounded = MyCE.Sections(Section_index).S_x(0) * DS

                    TEMPSTR = "<row><c><x v='Provided Reinforcement: '/></c>"
                    TEMPSTR = TEMPSTR & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & Smax_s_rounded & "'/></d></f></row>"
                    MyXML.MyRow.Add(TEMPSTR)
                Case 1
                    'Add Text
                    TempS = TempS & "Main direction (y-y direction) calculations" & vbCrLf


                    'Add Text
                    TempS = TempS & "Slab span" & vbCrLf


                    MyCE.Sections(Section_index).Direction = 1
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6311) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")


                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6331) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
                    ' Same sequence as direction 0 with the axes swapped: depth Dx, bars Rx(0),
                    ' moment Mx(1), and the main spacing stored in S_x(0).
                    As_min = Slab_Return_As_min(MyCE, Section_index, Ast_As_min, Ast_cal, dx_round, TempS, MyI, MyXML, MyCode, TempUserCode_g)

                    S_L_mr2 = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Rx(0), MyCE.Mx(1), As_min, Ast2, TempS, MyI, MyCode, MyXML, Ast_Compression, RebarSteel)
                    MyCE.Sections(Section_index).S_x(0) = Int(S_L_mr2 / DS) * DS

                    Smax_rounded_user = (MyCE.Sections(Section_index).S_x(0) * DS)
                    TempS = TempS & "Provided Reinforcement: " & MyCE.Sections(Section_index).Rx(0).Name & " / " & Smax_rounded_user & vbCrLf
                    TEMPSTR = "<row><c><x v='" & lstr(6307) & "'/></c>"
                    TEMPSTR = TEMPSTR & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & Smax_rounded_user & "'/></d></f></row>"
                    MyXML.MyRow.Add(TEMPSTR)

                    TempS = TempS & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    ' Unlike direction 0, this branch runs the edge routine for every code, not
                    ' only for EC2 and ACI.
                    If MyCode.IsEC2 Then
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, As_min, TempS, MyI, MyCode, MyXML, RebarSteel)
                    Else
                        EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, As_min, TempS, MyI, MyCode, MyXML, RebarSteel)
                    End If
                    MyXML.Add_SimpleText("Examine secondary reinforcement spacing in Y direction:")

                    ' Secondary Ry spacing is derived from the main S_x(0) just set and floored to
                    ' a multiple of DS.
                    S_L_ms = Slab_MaxSecondaryReinforcementSpacing(MyCE.Sections(Section_index), MyCE.Sections(Section_index).S_x(0), MyI, MyXML, MyCode)
                    MyCE.Sections(Section_index).S_y(0) = Int(S_L_ms / DS) * DS
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")

                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6312) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(6309) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
                    Smax_s_rounded = MyCE.Sections(Section_index).S_y(0) * DS

                    TEMPSTR = "<row><c><x v='" & lstr(6307) & "'/></c>"
                    TEMPSTR = TEMPSTR & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & Smax_s_rounded & "'/></d></f></row>"
                    MyXML.MyRow.Add(TEMPSTR)

            End Select

        End Sub

#End Region

    End Class

End Module
