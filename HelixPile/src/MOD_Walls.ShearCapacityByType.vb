' Computes shear capacities for steel plate, soldier pile, sheet pile, vinyl, corrugated and plain
' concrete pile walls, and writes them into the per-elevation, per-case arrays VultL and VultR of
' a WallBeamResults. It also appends calculation steps to the matching MyXML report rows.
' Tall_Steel turns a steel code index into a design shear stress. Vcap_SheetPile, and
' Vcap_SoldierPile outside EC3 codes, multiply that stress by a shear area. Elevations flagged in
' DoNotUseBaseWall are skipped: some loops use Continue For and others stop at the first flag.
' Set_Dummy_ConcreteSectionsFromWall builds one ConcreteSection per wall diaphragm, with factored
' strengths and optional user bars.
Partial Module MOD_Walls


    ''' <summary>
    ''' With OptionExamineWithExistingCap False the plate capacity overwrites VultL and VultR. With
    ''' True it can only lower them, so earlier values must already be in the arrays.
    ''' </summary>
    Public Sub VSPsteelPlate_Wall(ByRef P3 As Project3D_Deep, ByRef MyW As WallBeamResults,
                                  ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection,
                                  ByVal OptionExamineWithExistingCap As Boolean, ByRef MyWsec As Wall, Optional IsRect As Boolean = True)


        Dim i As Integer
        Dim FSsh As Double = 1 ' shear factor is already applied in design of wall

        Dim msg As String, s1 As String, s2 As String, s3 As String, s4 As String, s5 As String, s6 As String
        Dim Vcap As Double, A As Double
        ' The circular area is used only when IsRect is False. By precedence the rectangular area
        ' on the next line is W × ConvLD² × S; for example W = 1, ConvLD = 12 and S = 2 give 288.
        A = PI / 4 * (MyWsec.W * DS.ProjectInfo.ConvLD) ^ 2
        If IsRect = True Then A = MyWsec.W * DS.ProjectInfo.ConvLD ^ 2 * MyWsec.S

        Dim SteelFV As Double

        ' Design shear stress is the material Fb times the selected code's Rv, converted by
        ' ConvFY.
        SteelFV = P3.Steel(MyWsec.SteelMatIndex).Fb * SteelCodes(DS.SteelCodeIndex).Rv * DS.ProjectInfo.ConvFY

        If OptionExamineWithExistingCap = False Then
            'assign capacity

            For i = 0 To MyW.Nd
                ' Flagged elevations are skipped and keep whatever VultL and VultR they already
                ' held.
                If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For

                msg = "Examine wall shear capacity at El. " & Math.Round(MyW.EL(i), 3)
                MyW.MyXML(i, MyN).Add_SimpleText(msg)


                Vcap = A * SteelFV
                ' FSsh is 1, so the stored capacity equals A × SteelFV.
                MyW.VultL(i, MyN) = FSsh * Vcap


                'record calc
                msg = "Design steel plate shear capacity V" : s1 = "cap.des" : s2 = Math.Round(A, DS.ProjectInfo.RoundA) : s3 = "" : s4 = Math.Round(SteelFV, DS.ProjectInfo.RoundF + 1) : s5 = "" : s6 = Math.Round(MyW.VultL(i, MyN), P3.GeneralInfo.RoundF)
                MyW.MyXML(i, MyN).Add_TwoParameterMultiply(msg, s1, s2, s3, s4, s5, s6, P3.GeneralInfo.UnitF)


                ' The plate has one capacity, so the right side copies the left.
                MyW.VultR(i, MyN) = MyW.VultL(i, MyN)

            Next

            ' Returning here keeps the comparison loop below from running after a fresh
            ' assignment.
            Exit Sub
        End If

        For i = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For

            msg = "Examine wall shear capacity at El. " & Math.Round(MyW.EL(i), 3)
            MyW.MyXML(i, MyN).Add_SimpleText(msg)

            Dim secV As Double
            secV = SteelFV * A

            Vcap = FSsh * secV


            'record calc
            msg = "Design steel plate shear capacity V" : s1 = "ult" : s2 = Math.Round(A, DS.ProjectInfo.RoundA) & DS.ProjectInfo.UnitA : s3 = "" : s4 = Math.Round(SteelFV, DS.ProjectInfo.RoundF + 1) : s5 = "" : s6 = Math.Round(Vcap, P3.GeneralInfo.RoundF)
            MyW.MyXML(i, MyN).Add_TwoParameterMultiply(msg, s1, s2, s3, s4, s5, s6, P3.GeneralInfo.UnitF)

            ' Reports the smaller of the new capacity and the value already stored. For example,
            ' Vcap = 50 against a stored 40 keeps 40.
            msg = "Design shear capacity smaller than current value V" : s1 = "cap.des" : s2 = Math.Round(Vcap, P3.GeneralInfo.RoundF) : s3 = "" : s4 = Math.Round(MyW.VultL(i, MyN), P3.GeneralInfo.RoundF) : s5 = "" : s6 = Math.Round(Math.Min(Vcap, MyW.VultL(i, MyN)), P3.GeneralInfo.RoundF)
            MyW.MyXML(i, MyN).Add_TwoParameterMinComma(msg, s1, s2, s3, s4, s5, s6, P3.GeneralInfo.UnitF)

            ' assign
            MyW.VultL(i, MyN) = Math.Min(Vcap, MyW.VultL(i, MyN))
            ' The right side is compared against its own stored value, not against the new left
            ' value.
            MyW.VultR(i, MyN) = Math.Min(Vcap, MyW.VultR(i, MyN))

        Next



    End Sub

    ''' <summary>
    ''' Returns a design shear stress. Non-EC3 codes use Fy × f × Rv; EC3 codes use Fy / (√3 γM0)
    ''' and ignore f. Code indices not listed in the Select leave f at 1.
    ''' </summary>
    Public Function Tall_Steel(ByVal MyN As Integer, ByVal Fy As Double, ByRef MyXML As MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsEQK As Boolean, Optional Overstress As Double = 1) As Double


        Dim f As Double = 1
        Dim Fy_Fn As Double


        Fy_Fn = SteelCodes(MyN).Rv



        Select Case MyN
            Case MODsteelCodeDefinitionIndex.AISC360_10_LRFD_Vn
                f = 1.0
            Case MODsteelCodeDefinitionIndex.AISC360_16_ASD
                f = 0.9
            Case MODsteelCodeDefinitionIndex.AISC360_05_LRFD
                f = 0.9
            Case MODsteelCodeDefinitionIndex.AISC360_89_ASD
                f = 1.0
            Case MODsteelCodeDefinitionIndex.CSA_S16_LSD
                f = 0.85
            Case MODsteelCodeDefinitionIndex.AISC360_10_LSD, MODsteelCodeDefinitionIndex.AISC360_16_LSD
                f = 0.9
            Case MODsteelCodeDefinitionIndex.EC2_ENV_1992_1_2005_S355
                ' For this code a seismic case sets f to 1.5 and ignores Overstress. Otherwise any
                ' Overstress other than 1 becomes f; for example, 1.33 gives f = 1.33.
                If IsEQK = True Then f = 1.5 : MyXML.Add_SimpleText("Increase PHI for shear by 50% for seismic per Chapter 9") : Else If Overstress <> 1 Then f = Overstress : MyXML.Add_SimpleText("Increase PHI for shear times " & Math.Round(Overstress, 3) & " for ASD combination overstress")
            Case MODsteelCodeDefinitionIndex.EC2_ENV_1992_1_2005_Sbar_SY

        End Select



        Dim V_rd As Double


        If SteelCodes(MyN).IsEC3code = True Then
            ' Example: Fy = 355 and γM0 = 1.0 give 355 / 1.732 ≈ 205.
            V_rd = Fy / (Math.Sqrt(3) * SteelCodes(MyN).GammaM0)
            MyXML.Add_FractionOneByTwo("Design shear stress t", "des", "F", "y", "", "3", "", "0.5", GREEK_GAMMA, "M0", "", Math.Round(V_rd, MyI.RoundF), MyI.UnitFy)
        Else
            'Set the shear factor
            V_rd = Fy * f * Fy_Fn
            MyXML.Add_SimpleEqual("Reduction factor for shear " & GREEK_PHI, "v", Math.Round(f * Fy_Fn, 3), " ")
            MyXML.Add_TwoParameterMultiply("Design shear stress t", "des", GREEK_PHI & " F", "y", Math.Round(f * Fy_Fn, 3), "", Math.Round(V_rd, MyI.RoundF), MyI.UnitFy)
        End If


        Tall_Steel = V_rd

    End Function


    ''' <summary>
    ''' Returns the shear force capacity. Non-EC3 codes multiply the Tall_Steel stress by a shear
    ''' area chosen by beam type. EC3 codes hand both the area and the resistance to
    ''' SteelBeamCalculator, where IsEQK and Overstress are not used.
    ''' </summary>
    Public Function Vcap_SoldierPile(ByRef MyST As SteelBeam, ByVal MyN As Integer, ByRef MyU As Integer, ByRef MyXML As MyXML_Result, ByRef S As Steel_Code, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsEQK As Boolean, Optional Overstress As Double = 1) As Double
        Dim Avx As Double
        Dim Vcap As Double
        If S.IsEC3code = False Then

            'asuming shear reduction factor is 1.
            'So shear failure is pure stress based and no shear buckling is considered.

            Select Case MyST.Type
                Case SteelBeamType.WShape
                    ' The web between the flanges carries the shear. For example, D = 12, tf = 0.5
                    ' and tw = 0.3 give (12 − 1) × 0.3 = 3.3.
                    Avx = (MyST.D - 2 * MyST.tf) * MyST.tw
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "(D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Avx, MyI.RoundA), MyI.UnitA)
                Case SteelBeamType.HPShape
                    Avx = (MyST.D - 2 * MyST.tf) * MyST.tw
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "(D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Avx, MyI.RoundA), MyI.UnitA)
                Case SteelBeamType.twoWShape
                    Avx = (MyST.D - 2 * MyST.tf) * MyST.tw * 2
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "2 (D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Avx, MyI.RoundA), MyI.UnitA)
                Case SteelBeamType.PipeShape
                    ' Types not matched here leave Avx at 0, which gives a zero capacity.
                    Avx = MyST.A
                    MyXML.Add_SimpleEqual("Shear area is taken as user defined pipe area A", "v", Math.Round(Avx, MyI.RoundA), MyI.UnitA)
            End Select

            ' The stress is converted by ConvAE and ConvE before it is multiplied by the area.
            Vcap = (Tall_Steel(MyN, MyST.Fy, MyXML, MyI, IsEQK, Overstress)) * MyI.ConvAE * MyI.ConvE

            'Get shear
            MyXML.Add_TwoParameterMultiply("Design shear capacity V", "cap.des1", "t", "des", "A", "v", Math.Round(Vcap * Avx, MyI.RoundF), MyI.UnitF)
            Vcap_SoldierPile = Vcap * Avx

        Else


            Dim Calc1 As New SteelBeamCalculator

            Avx = Calc1.EC3_ShearArea_Avx(MyST, MyXML, MyI)


            Vcap_SoldierPile = Calc1.EC3_Shear_VplRD(Avx, MyST.Fy, S, MyI, MyXML, "y")


        End If


    End Function
    ''' <summary>
    ''' Scales a per-pile-width shear area (h × thickness / b) to the wall spacing. For example, h =
    ''' 10, thickness 0.4, b = 20 and S × ConvLD = 24 give an area of 4.8, which is then multiplied
    ''' by the stress and the conversion factors.
    ''' </summary>
    Public Function Vcap_SheetPile(ByRef SH As SheetPile, ByVal MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyXML As MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef IsEQK As Boolean, Optional Overstress As Double = 1) As Double

        Dim Vall As Double = Tall_Steel(MyN, MyW.FySteel, MyXML, MyI, IsEQK, Overstress)
        Dim thick As Double
        ' A zero web thickness falls back to the flange thickness.
        If SH.Tw = 0 Then thick = SH.Tf Else thick = SH.Tw


        Vcap_SheetPile = Vall * SH.h * thick * (MyW.S * MyI.ConvLD) * MyI.ConvAE * MyI.ConvE / SH.b
    End Function

    ''' <summary>
    ''' Vallow times spacing is kept as is for service checks. Otherwise it is divided by FS_STR.
    ''' </summary>
    Public Sub VvinylSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallBeamResults, ByVal isService As Boolean, ByRef FS_STR As Double)

        Dim i As Integer

        Dim Vcap As Double = MyWsec.MyVinylSheet.Vallow * MyWsec.S
        If isService = False Then Vcap = MyWsec.MyVinylSheet.Vallow * MyWsec.S / FS_STR


        For i = 0 To MyW.Nd

            ' Exit For stops at the first flagged elevation, so every later elevation keeps its
            ' previous values.
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Exit For


            MyW.VultL(i, MyN) = Vcap
            MyW.VultR(i, MyN) = MyW.VultL(i, MyN)

        Next

    End Sub

    Public Sub VcorrugatedSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByRef DS As DesignSection, ByRef MyW As WallBeamResults, ByRef FS_STR As Double)
        Dim MyXML As New MyXML_Result
        Dim i As Integer

        DS.IsSeismic(MyN)




        Dim Vcap As Double = 0

        Vcap = Vcap * MyWsec.S

        For i = 0 To MyW.Nd

            ' As in the vinyl case, assignment stops at the first flagged elevation.
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Exit For

            MyW.VultL(i, MyN) = Vcap
            MyW.VultR(i, MyN) = MyW.VultL(i, MyN)

        Next

    End Sub

    ''' <summary>
    ''' Replaces MySLB with one section per diaphragm and fills each from its diaphragm. For T
    ''' sections it also writes the widened web back into the caller's wall.
    ''' </summary>
    Public Sub Set_Dummy_ConcreteSectionsFromWall(ByRef RCS As RCsolver, ByRef MyW As Wall, ByRef MySLB() As ConcreteSection, ByRef CurrentCode As Integer, _
                                                  ByVal OptTreatAsSlab As Boolean, ByVal SectionType As Integer, ByRef OptSetAsUserBars As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim i As Integer

        'assign to the section itself

        Dim NL_slab As Integer = MyW.Diaphragm.GetUpperBound(0)
        ReDim MySLB(NL_slab)
        ' kt depends only on the project and the code, so it is computed once outside the loop.
        Dim kt As Double = RCS.Return_kt(MyI, MOD_Concrete.ConcreteCodes(CurrentCode))

        For i = 0 To NL_slab
            'dummy dimensions of sections
            MySLB(i) = New ConcreteSection(0)
            MyW.Diaphragm(i).Copy(MySLB(i))


            If SectionType = BeamColumnCalc.ConcreteBeamSectionType.TSection Then
                ' The web is raised to at least the flange width; for example, Tw = 12 and Bf = 18
                ' give 18.
                MySLB(i).Tw = Math.Max(MySLB(i).Tw, MySLB(i).Bf)
                MyW.Diaphragm(i).Tw = MySLB(i).Tw
            End If


            MySLB(i).UseGFRP = MyW.UseGFRP
            MySLB(i).GFRPmatIndex = MyW.GFRPmatIndex


            MySLB(i).RebarMatIndex = MyW.Diaphragm(i).RebarMatIndex



            MySLB(i).Type = SectionType



            MySLB(i).TreatAsSlab = OptTreatAsSlab
            ' Design strengths come from the code's partial factors for concrete and steel, so
            ' each Fc and Fy must already have been copied from the diaphragm.
            MySLB(i).Fcd = RCS.Return_Fcd(MySLB(i).Fc,
                         MOD_Concrete.ConcreteCodes(CurrentCode).gConc, MOD_Concrete.ConcreteCodes(CurrentCode).acc, kt)
            MySLB(i).Fyd = RCS.Return_Fyd(MOD_Concrete.ConcreteCodes(CurrentCode), MySLB(i).Fy, MOD_Concrete.ConcreteCodes(CurrentCode).gSteel, MyI)

            'assume drilled piles, check if any external casings


            If OptSetAsUserBars = True Then
                MySLB(i).UseUserRebars = True
                Select Case MyW.WallTypeClassIndex
                    Case MODstructureTypeClass.T_Walls

                        ' Diaphragms that already carry user rebars keep their bars and skip the
                        ' derivation.
                        If MyW.Diaphragm(i).UseUserRebars = True Then Exit Select 'int the wall sections are already assigned, this is used to treat dummy sections

                        ConcreteTsection_DetermineUserBarsFromWall(MySLB(i))
                    Case MODstructureTypeClass.Inverted_T_Walls

                        If MyW.Diaphragm(i).UseUserRebars = False Then ConcreteInvertedTsection_DetermineUserBarsFromWall(MySLB(i))
                        ' Every section takes its stirrup leg count from the first diaphragm.
                        MySLB(i).N_stirrup_legs = MyW.Diaphragm(0).N_stirrup_legs

                    Case Else
                        ConcreteRect_DetermineUserBarsFromWall(MySLB(i))
                        'WALL SHEAR BARS
                        If MyW.Diaphragm(i).Sh > 0 Then MySLB(i).N_stirrup_legs = MySLB(i).Bf / MyW.Diaphragm(i).Sh Else MySLB(i).N_stirrup_legs = 0



                End Select
            End If

            ' IsDrilledPile is only ever set to True here, and only for sections with no external
            ' casing and no prestress.
            If MySLB(i).HasExternalCasing = False AndAlso MySLB(i).PrestressType = SectionLib.ConcretePrestressType.None Then MySLB(i).IsDrilledPile = True 'assume all drilled shafts when there is no extra data

        Next


    End Sub

    ''' <summary>
    ''' Builds one shear capacity for the whole plain pile wall and its report. It then writes the
    ''' same value and rows to every elevation that is not flagged.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall(ByRef MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wres As WallBeamResults, ByRef IsPlainConcrete As Boolean)
        Dim i As Integer
        Dim unit As Double
        unit = 12
        ' Length values are scaled by 12 unless the unit type is USCS or above, in which case
        ' ConvLD is used.
        If MyU >= MODsettings.UnitType.USCS Then unit = MyI.ConvLD

        Dim s, D, R, A, nw, Vc, Vu, Vf As Double
        s = MyW.S * unit
        D = MyW.Diaphragm(0).H
        ' Without reinforcement the pile diameter comes from the wall width instead of the
        ' diaphragm depth.
        If MyW.UseReinforcement = False Then D = MyW.W * unit
        R = D / 2
        Dim GammaConc As Double = Project3D.Concrete(MyW.ConcMatIndex).g
        Dim MyXML As MyXML_Result

        Dim GammaWater As Double = MODwater.WaterSetDensity(0, MyI)
        Dim bright As Boolean = False
        Dim PHI As Double = 0.85
        Dim Lamda As Double = 1
        'ACI 2002 code (ACI 318-02, Chapter 22, Section 22.6 Walls)
        'The nominal shear strength of unreinforced concrete
        'walls, Vn, shall not exceed:    Vn = 2(lamda)fc^0.5 (Eq. 22-4)
        'where:
        '        lamda = 0.75, for lightweight concrete, and 1.0 for normal-weight concrete fc= the  unconfined compressive strength
        'ACI 2011 code same

        Select Case MyW.PlainConcreteCodeMode
            ' This mode keeps PHI = 0.85 and Lamda = 1.
            Case baseConcreteCodeMode.ACI_1602

            Case baseConcreteCodeMode.ACI_318_05_2014
                PHI = 0.6
                ' Concrete lighter than 2.25 times the water density is treated as lightweight.
                If GammaConc < GammaWater * 2.25 Then
                    bright = True
                    Lamda = 0.75
                End If

        End Select

        ' Vc is a factored shear stress, reduced by Lamda.
        Vc = VFrFvc_ACI318(0, MyW.Fc, PHI, MyU, MyI, True, IsPlainConcrete) * Lamda

        MyXML = New MyXML_Result
        MyXML.Add_SimpleText("Unreinforced concrete wall capacity per ACI 318-19 using concrete " & GREEK_PHI)
        If bright = True Then
            MyXML.Add_SimpleEqual(GREEK_Lamda, "", "0.75", "light weight concrete")
        Else
            MyXML.Add_SimpleEqual(GREEK_Lamda, "", "1", "normal weight concrete")
        End If

        MyXML.Add_SimpleEqual(GREEK_PHI & "f", "cv", Math.Round(PHI, 3) & " " & GREEK_Lamda & " 2 (fc.ksi)^0.5 = " & Math.Round(Vc, MyI.RoundF + 2), MyI.UnitF & "/" & MyI.UnitD & "2")

        A = MyW.Diaphragm(0).A
        ' Diameters up to the spacing, and non-interlaced walls, use half the stress over the
        ' defined wall area.
        If D <= s Or MyW.WallType = pilewallTypeCode.NotInterlacedPileWall Then

            'non-intersecting wall
            Vu = A * Vc / 2

            MyXML.Add_TwoParameterMultiply("V", "cap.ult", "0.5 A", "wall", GREEK_PHI & "f", "cv", Math.Round(Vu, MyI.RoundF + 2), MyI.UnitF & "/" & MyI.UnitD & "2 divided by two for non-intersecting walls")
        Else


            Dim angle, Aint As Double
            ' The branch condition keeps 0.5 s / R below 1, so Acos is defined. Example: s = 24, D
            ' = 30 gives acos(0.8) = 36.9 deg.
            angle = Math.Acos(s * 0.5 / R)
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "int", "acos(0.5 S/R)= " & Math.Round(DEG(angle), 1), " deg. (half intersection angle)")
            ' The overlap chord length. For s = 24 and D = 30, R = 15 and sin(36.9°) = 0.6, so the
            ' chord is 18.
            Aint = R * Math.Sin(angle) * 2
            MyXML.Add_TwoParameterMultiply("D", "vc", "2 R", "", "sin(" & GREEK_ALPHA & ".int)", "", Math.Round(Aint, MyI.RoundDX), MyI.UnitD & " pile overlap")

            'punch
            Vu = Aint * unit * Vc * 4 * 2 'interior at center of depth
            MyXML.Add_TwoParameterMultiply("V", "cap.u.p", "8 " & GREEK_PHI & "f", "vc", "D", "vc", Math.Round(Vu, MyI.RoundF), " intersecion shear cap for two piles (4 for punching)")

            Dim Bo, Ac, Ao As Double
            Bo = 0
            ' Aint is reused here as a circular segment area, R²(θ − sinθ cosθ). With R = 15 and θ
            ' = 0.6435 rad this is 225 × 0.1635 ≈ 36.8.
            Aint = 2 * (0.5 * R * R * angle - 0.5 * R * Math.Cos(angle) * R * Math.Sin(angle))
            MyXML.Add_SimpleEqual("A", "inter", "2 (0.5 R1^2 angle.rad - 0.5 R1 Cos(angle.rad) R1 sin(angle.rad)=" & Math.Round(Aint, MyI.RoundA) & MyI.UnitA, " half overlap area one pile")

            Ac = PI * R ^ 2
            MyXML.Add_SimpleEqual("A", "pile", Math.Round(Ac, MyI.RoundA) & MyI.UnitA, " single pile area based on radius")

            ' Continuing the example: 2 × 706.9 − 4 × 36.8 ≈ 1266.6.
            Ao = 2 * Ac - Aint * 2 * 2
            MyXML.Add_TwoParameterSubtract("A", "net.1", "2 A", "pile", "4 A", "inter", Math.Round(Ao, MyI.RoundA), MyI.UnitA & " net concrete area over wall spacing of " & Math.Round(MyW.S, 3) & MyI.UnitL)
            MyXML.Add_SimpleEqual("A", "wall", Math.Round(A, MyI.RoundA) & MyI.UnitA, " defined wall area from form")
            ' The smaller of the entered wall area and the net pile area is used for shear.
            A = Math.Min(A, Ao)
            MyXML.Add_TwoParameterMinComma("A", "shear", "A", "wall", "A", "net.1", Math.Round(A, MyI.RoundA) & MyI.UnitA, " for shear calculation on whole section")

            Vf = A * Vc
            MyXML.Add_TwoParameterMultiply("V", "cap.u.2", GREEK_PHI & "f", "cv", "A", "shear", Math.Round(Vf, MyI.RoundF), MyI.UnitF & " shear capacity on net area")

            ' The lower of the punching capacity and the net-area capacity governs.
            Vu = Math.Min(Vf, Vu)
            MyXML.Add_TwoParameterMinComma("V", "cap.u", "V", "cap.u.p", "V", "cap.u.2", Math.Round(Vu, MyI.RoundF), MyI.UnitF & " critical ultimate shear capacity")

        End If


        ' The loop runs over the first dimension of VultL and skips flagged elevations. The same
        ' report rows are added to each remaining elevation.
        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = True Then Continue For
            Wres.VultL(i, MyN) = Vu
            Wres.VultR(i, MyN) = Vu
            Wres.MyXML(i, MyN).MyRow.AddRange(MyXML.MyRow)
        Next

    End Sub


End Module
