Imports System.Math

Partial Module MOD_RCsolver_Calculations


    Partial Public Class RCsolver

        ''' <summary>
        ''' Calculates the final shear verification for columns, for the given section
        ''' </summary>
        ''' <param name="MyCE">the column to be checked</param>
        ''' <param name="TempS">reports</param>
        ''' <param name="MyI">Project Settings</param>
        ''' <param name="MyCode">Design code of member</param>
        ''' <param name="Naxial">the axial force od the column</param>
        ''' <param name="ElementType">the element type (1 = beam, 2 = column)</param>
        Sub Calculate_Shear_Reinforcement_for_Column_Section_EC2(ByRef MyCE As ConcreteSection,
                                                               ByRef TempS As String,
                                                               ByRef MyI As ProjectInformation,
                                                               ByRef MyCode As ConcreteCode,
                                                               ByRef MyXML As MyXML_Result,
                                                               ByRef VE2 As Double,
                                                               ByRef VE1 As Double,
                                                               ByRef Naxial As Double,
                                                               ByRef ElementType As Integer)

            ' Note that for columns, VE2 defines the design shear force
            Dim k_t As Double = Return_kt(MyI, MyCode)
            ' C_Rd,c here depends on the code's concrete partial factor.
            Dim C_RDC As Double = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)
            Dim k_factor As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, True)
            Dim Scp As Double = return_SCP(MyCE, TempS, MyI, MyXML, Naxial)

            Dim D As Double = Return_D(MyCE)
            Dim bw As Double
            If MyCE.Type = ConcreteSectionType.Circular Then
                ' A circular section uses half of H as web width. The cap and capacity functions
                ' apply the same rule, so change them together.
                bw = MyCE.H / 2
            Else
                bw = MyCE.Tw
            End If
            Dim Fck As Double = MyCE.Fc
            Dim Z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            Dim V1 As Double = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)
            Dim Fcd As Double = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, k_t)

            ' Uses conc, height and rebar code.
            ' Note for columns, characteristic yield strength Fykey used instead of the design value


            ' EQ 6.2b

            Dim VRD_1 As Double = Return_VRD1(MyCE, C_RDC, k_factor, pl, Scp, D, bw, Fck, 0.15, TempS, MyI, MyXML)


            '*******************************
            ' MAXIMUM SHEAR RESISTANCE
            '******************************
            Dim VRD_2 As Double = Return_VRD2(MyCE, k_factor, Fck, Scp, D, bw, 0.15, TempS, MyI, MyXML)

            ' SHEAR CONCRETE:
            Dim VRD_C As Double = Return_VRDC(VRD_1, VRD_2, TempS, MyI, MyXML)

            ' Check if reinforcement is required
            Dim CheckShear As Double = VE2
            Dim IsRnorm As Boolean
            ' Need for links is decided on VE2 against VRD_C, and IsRnorm is set through the ByRef
            ' argument.
            Is_Shear_reinf_needed(CheckShear, VRD_C, TempS, IsRnorm, True, MyXML)

            ' get maximum shear resistance.
            ' option 1 is always lower with EC2
            Dim VRD_max_T As Double
            Dim Is_Full_Rein As Boolean
            Dim ASw As Double
            If IsRnorm = False Then

                ' NO SHEAR REINFORCEMENT REQUIRED
                ' SET THE Max VALUE, MIN AND DELETE.
                Return_minimum_shear_reinf_String_Columns(MyCE, ASw, bw, MyCE.Sh, MyCE.Sh_crit, Z, TempS, MyI, MyXML)

            Else

                '*******************************
                ' MAXIMUM SHEAR RESISTANCE USING STEEL
                VRD_max_T = Return_VRDmax(MyCE, bw, Z, Fcd, V1, 1, TempS, MyI, MyXML)

                ' SUFFICIENT INFILL CAPACITY?
                Is_Shear_reinf_needed(VE1, VRD_max_T, TempS, Is_Full_Rein, False, MyXML)


                ' SHEAR STEEL REQUIRED
                ASw = Return_Asw(MyCE, TempS, MyI, MyXML)
                ' Spacing and the strut check use VE1, while the need check above used VE2.
                Return_Calculated_Spacing_String(MyCE, Z, MyCE.Sh, TempS, MyI, MyXML, VE1, MyCode)
                Dim Size As Double = MyCE.Sh

                '******************************
                ' GET LIMITS
                Dim Pw_min As Double = Return_pw_min(MyCE, TempS, MyI, MyXML)
                ' INSERT REPORT
                Return_Placed_Shear_Reinf_String(MyCE, ASw, bw, Pw_min, MyCE.Sh, Z, TempS, MyI, MyXML, ElementType)

            End If

        End Sub


        ''' <summary>
        ''' Performs shear calculations for vertical columns
        ''' </summary>
        ''' <param name="MyCE">the column</param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyCode"></param>
        ''' <param name="MyI"></param>
        Sub Calculate_Shear_Reinforcement_for_Column(ByRef MyCE As ConcreteElement,
                                                     ByRef MyXML As MyXML_Result,
                                                     ByRef MyCode As ConcreteCode,
                                                     ByRef MyI As ProjectInformation)


            ' Set the report string for the selected section.
            Calc_progress_S_Column_Shear_Top = " " & vbNewLine
            ' This line assigns rather than appends, so the top report restarts on every call.
            Calc_progress_S_Column_Shear_Top = "********************************" & vbNewLine
            Calc_progress_S_Column_Shear_Top += "Shear Reinforcement Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Top += "********************************" & vbNewLine
            Calc_progress_S_Column_Shear_Top += " " & vbNewLine
            Calc_progress_S_Column_Shear_Top += "Top Column Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Top += "-----------------------" & vbNewLine
            ' Rows are appended to MyXML.MyRow and nothing here clears them, while the text
            ' reports are rebuilt on each call.
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6221) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='******************************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6219) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")


            ' Perfom top section
            Dim RNorm(1) As Boolean
            Dim VE_1_top As Double = Return_VE1(MyCE, 1)
            Dim VE_2_top As Double = Return_VE2(MyCE, 1)
            Dim Naxial_top As Double = Return_Ned(MyCE, 1) ' Find the axial force
            Dim MEdy_top As Double = Return_MedY(MyCE, 1)
            ' The top section is Sections(1) but its flag goes to RNorm(0), so the RNorm index
            ' runs opposite to the section index.
            Calculate_Shear_Reinforcement_for_Column_Section(MyCE.Sections(1), Calc_progress_S_Column_Shear_Top, MyXML, MyCode, MyI, RNorm(0), VE_2_top, VE_1_top, Naxial_top, 1, MEdy_top)


            ' Report String: Display the bottom section
            Calc_progress_S_Column_Shear_Bot = " " & vbNewLine
            Calc_progress_S_Column_Shear_Bot += "Bottom Column Calculations" & vbNewLine
            Calc_progress_S_Column_Shear_Bot += "-----------------------" & vbNewLine
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(6220) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------------------------------'/></c></row>")

            ' Perform the bottom section
            Dim VE_1_bot As Double = Return_VE1(MyCE, 0)
            Dim VE_2_bot As Double = Return_VE2(MyCE, 0)
            Dim Naxial_bot As Double = Return_Ned(MyCE, 0) ' Find the axial force
            Dim MEdz_bot As Double = Return_MedY(MyCE, 0)

            ' Perform shear verification for bottom section
            Calculate_Shear_Reinforcement_for_Column_Section(MyCE.Sections(0), Calc_progress_S_Column_Shear_Bot, MyXML, MyCode, MyI, RNorm(1), VE_2_bot, VE_1_bot, Naxial_bot, 1, MEdz_bot)

            ' Pass the values to rectangular column for the time being
            MyCE.Sections(1).Shear_Spacing = Int(MyCE.Sections(1).Sh)
            MyCE.Sections(1).Shear_Spacing_Critical = Int(MyCE.Sections(1).Sh_crit)
            MyCE.Sections(0).Shear_Spacing = Int(MyCE.Sections(0).Sh)
            MyCE.Sections(0).Shear_Spacing_Critical = Int(MyCE.Sections(0).Sh_crit)

            ' The non-critical spacing is governed by the tighter of the two ends.
            MyCE.ShearReinfSpacing_NotCritical = Min(MyCE.Sections(0).Sh, MyCE.Sections(1).Sh)
            MyCE.L_first_bar_Start = 0.05
            MyCE.L_first_bar_End = 0.05
            MyCE.L_offser_Start = 0
            MyCE.L_offset_End = 0

            ' Check if section is critical
            Dim L As Double = MyCE.L
            Dim L_critical_end As Double
            Dim Lnot_critical As Double
            ' For Eurocodes use the critical length of the column
            If MOD_Concrete.ConcreteCodes(CurrentConcreteCode).IsACI = False Then
                L_critical_end = MyCE.Lcrit_Start
                ' The Eurocode branch uses Lcrit_Start for both ends. Example: L 3.0, Lcrit 0.5
                ' and first bars 0.05 each give 3.0 - 1.0 - 0.1 = 1.9. Columns whose critical
                ' zones overlap get 0.
                Lnot_critical = Max(L - 2 * L_critical_end - MyCE.L_first_bar_Start - MyCE.L_first_bar_End, 0)

            Else
                ' For American codes use half the depth
                Dim Temp_D As Double = Return_D(MyCE, 0) * MyI.ConvDX
                L_critical_end = Temp_D / 2
                MyCE.Lcrit_End = Temp_D / 2
                MyCE.Lcrit_Start = Temp_D / 2
                Lnot_critical = Max(L - 2 * L_critical_end - MyCE.L_first_bar_Start - MyCE.L_first_bar_End, 0)
            End If

            ' Calculate the reinforcement position table.
            Calculate_shear_reinf_possition_table_columns(MyCE, L, L_critical_end, Lnot_critical, MyI)
        End Sub

        ''' <summary>
        ''' Calculate the design shear resistance for a cap section
        ''' </summary>
        ''' <param name="MyCE">the cap section</param>
        ''' <param name="TempS">reports</param>
        ''' <param name="Naxial">the axial force for section</param>
        ''' <param name="MyI">Project Settings</param>
        ''' <param name="MyCode">Design Code</param>
        ''' <param name="IsTopSideB">Deck Side</param>
        Public Function Calculate_Shear_CAP_Section_EC2(ByRef MyCE As ConcreteSection,
                                                    ByRef TempS As String,
                                                    ByRef Naxial As Double,
                                                    ByRef MyI As ProjectInformation,
                                                    ByRef MyCode As ConcreteCode,
                                                    ByRef MyXML As MyXML_Result,
                                                    ByRef IsTopSideB As Boolean)


            Dim k_t As Double = Return_kt(MyI, MyCode)

            ' The cap always uses a fixed 1.5 for C_Rd,c, so changing MyCode.gConc does not change
            ' the cap's VRd,c; the column routines pass gConc.
            Dim C_RDC As Double = Return_CRDC(1.5, TempS, MyI, MyXML)
            Dim k_factor As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)

            ' Caps choose the reinforcement ratio side from IsTopSideB, while the column routines
            ' always pass True.
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, IsTopSideB)
            Dim Scp As Double = return_SCP(MyCE, TempS, MyI, MyXML, Naxial)

            Dim D As Double = Return_D(MyCE)
            Dim bw As Double
            If MyCE.Type = ConcreteSectionType.Circular Then
                bw = MyCE.H / 2
            Else
                bw = MyCE.Tw
            End If
            Dim Fck As Double = MyCE.Fc
            Dim Z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            Dim V1 As Double = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)

            ' Uses conc, height and rebar code.
            ' Note for columns, characteristic yield strength Fykey used instead of the design value
            Dim Fcd As Double = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, k_t)

            ' EQ 6.2b

            Dim VRD_1 As Double = Return_VRD1(MyCE, C_RDC, k_factor, pl, Scp, D, bw, Fck, 0.15, TempS, MyI, MyXML)

            ' MAXIMUM SHEAR RESISTANCE
            Dim VRD_2 As Double = Return_VRD2(MyCE, k_factor, Fck, Scp, D, bw, 0.15, TempS, MyI, MyXML)

            ' SHEAR CONCRETE:
            Dim VRD_C As Double = Return_VRDC(VRD_1, VRD_2, TempS, MyI, MyXML)

            '*******************************
            ' MAXIMUM SHEAR RESISTANCE USING STEEL
            Dim VRD_max_T As Double = Return_VRDmax(MyCE, bw, Z, Fcd, V1, 1, TempS, MyI, MyXML)

            ' Returned only when no shear steel is found: the lower of the concrete and strut
            ' limits.
            Dim Temp_VRD_min As Double = Min(VRD_C, VRD_max_T)


            ' ALWAYS ASSUME THE CAP WILL BE REINFORCING, 
            Dim ASw As Double = Return_Asw(MyCE, TempS, MyI, MyXML)
            ' With steel present the cap takes the larger of the steel and concrete resistance,
            ' limited by the strut capacity VRD_max_T.
            If ASw > 0 Then
                ' check the steel strength is declared
                Dim Endofsub As Double
                ' Capcity of steel
                Dim VRD_s As Double = VR_Steel(ASw, Endofsub, MyCE.Sh, D, MyI)
                Dim Rho_min As Double = Return_pw_min(MyCE, TempS, MyI, MyXML)
                Return Min(Max(VRD_s, VRD_C), VRD_max_T)
            End If

            Return Temp_VRD_min ' If ASw = 0 then use the minimum shear resistance.
        End Function

        ''' <summary>
        ''' Returns the shear resistance cased by the reinforcement
        ''' </summary>
        ''' <param name="Asw">Area of shear reinforcement per leg</param>
        ''' <param name="S">spacing between each leg</param>
        ''' <param name="d">the effective depth</param>
        ''' <returns></returns>
        Public Function VR_Steel(ByRef Asw As Double,
                                 ByRef Fyd As Double,
                                 ByRef S As Double,
                                 ByRef d As Double,
                                 ByRef MyI As ProjectInformation) As Double
            ' Used to return VRDs


            Dim VRD As Double
            ' If spacing =0 then there is an error with the verificaiton. 
            If S > 0 Then
                ' There is no 0.9, cot theta or design yield term here; the steel strength enters
                ' only through MyI.ConvFY. Example: Asw 100, d 500, S 200 give 250 times ConvFY.
                ' When S is zero or negative the result stays 0.
                VRD = (Asw) * MyI.ConvFY * d / S
            End If
            Return VRD
        End Function


        ''' <summary>
        ''' Returns shear resistance of column without steel.
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="OptTreatAsSlab"></param>
        ''' <param name="MyI"></param>
        ''' <param name="MyCode"></param>
        ''' <param name="MyXML"></param>
        ''' <param name="OptIncludeAxial"></param>
        ''' <param name="Naxial1"></param>
        ''' <returns></returns>
        Public Function EC2_Column_Shear_Capacity(ByRef MyCE As ConcreteSection,
                                                  ByRef OptTreatAsSlab As Boolean,
                                                  ByRef MyI As ProjectInformation,
                                                  ByRef MyCode As ConcreteCode,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef OptIncludeAxial As Boolean,
                                                  ByRef Naxial1 As Double) As Double
            ' also find beam shear to report
            Dim naxial As Double = 0
            ' When OptIncludeAxial is False, Scp is computed with zero axial force whatever
            ' Naxial1 holds.
            If OptIncludeAxial = True Then naxial = Naxial1
            Dim Theta As Double = MyCE.Theta
            Theta *= PI / 180
            ' Theta is given in degrees, converted to radians, then clamped to 21.8 to 45 degrees,
            ' which keeps cot theta between about 2.5 and 1. An input of 15 degrees is used as
            ' 21.8.
            Theta = Max(Theta, 21.8 * PI / 180)
            Theta = Min(Theta, 45 * PI / 180)
            Dim KT As Double = Return_kt(MyI, MyCode)

            ' TempS is local, so any text written into it is discarded; only MyXML carries this
            ' report.
            Dim TempS As String
            'strings

            MyXML.Add_SimpleEqual("K", "t", CStr(Round(KT, 3)), " by code")
            Dim C_RDC As Double = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)
            Dim k_factor As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, True)
            Dim Scp As Double = return_SCP(MyCE, TempS, MyI, MyXML,
                                   naxial) ' If the cross section contains prestress force must be taken into account
            '*****************************************************'
            ' CALCUALTE THE SHEAR CONCRETE OF THE CROSS SECTION
            '****************************************************'
            Dim D As Double = Return_D(MyCE)
            Dim BW As Double
            If MyCE.Type = ConcreteSectionType.Circular Then
                BW = MyCE.H / 2
                MyXML.Add_SimpleEqual("Diameter OD", "", CStr(Round(MyCE.H, MyI.RoundDX)), MyI.UnitD)
                MyXML.Add_TwoParameterMultiply("b", "w", "0.5", "", "OD", "", CStr(Round(BW, MyI.RoundDX)), MyI.UnitD)
            Else
                BW = MyCE.Tw
                MyXML.Add_SimpleEqual("Diameter b", "", CStr(Round(MyCE.Tw, MyI.RoundDX)), MyI.UnitD)
            End If

            Dim Fck As Double = MyCE.Fc
            MyXML.Add_SimpleEqual("f", "ck", CStr(Round(Fck, MyI.RoundF)), MyI.UnitE)

            Dim Z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            Dim V1 As Double = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)

            ' Uses conc, height and rebar code.
            ' Note for columns, characteristic yield strength Fykey used instead of the design value
            Dim Fcd As Double = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, KT, MyXML, MyI)
            Dim Fywd As Double = Return_Fyd(MyCode, MyCE.Fy, MyCode.gSteel, MyXML, MyI)


            ' EQ 6.2b
            Dim VRD_1 As Double = Return_VRD1(MyCE, C_RDC, k_factor, pl, Scp, D, BW, Fck, 0.15, TempS, MyI, MyXML)

            ' MAXIMUM SHEAR RESISTANCE
            Dim VRD_2 As Double = Return_VRD2(MyCE, k_factor, Fck, Scp, D, BW, 0.15, TempS, MyI, MyXML)

            ' SHEAR CONCRETE:
            Dim VRD_C As Double = Return_VRDC(VRD_1, VRD_2, TempS, MyI, MyXML)

            '*******************************
            ' MAXIMUM SHEAR RESISTANCE USING STEEL
            Dim VRD_max_T As Double = Return_VRDmax(MyCE, BW, Z, Fcd, V1, 1, TempS, MyI, MyXML)

            Dim ASw As Double
            Dim VRD_s As Double
            ' CAPACITY OF THE STEEL FRAME
            If OptTreatAsSlab = False Then
                ASw = Return_Asw(MyCE, TempS, MyI, MyXML)
            ElseIf MyCE.Sh > 0 And MyCE.Sv > 0 Then
                ' For slabs the link area is the vertical bar area times Bf over the vertical
                ' spacing Sv. The steel capacity below still uses Sh as the spacing.
                ASw = MyCE.Rv.Ast * MyCE.Bf / MyCE.Sv  ' use ast from rebar, spacing from vertical
            End If

            If ASw > 0 Then
                VRD_s = EC2_ShearCapacity_Steel(ASw, MyCE.Sh, D, Fywd, Theta, MyXML, MyI)

            ElseIf OptTreatAsSlab = True Then
                VRD_s = VRD_C
            End If

            ' MAX AND MIN SHEAR RESISTANCE FROM CODE
            If VRD_s > VRD_max_T Then
                MyXML.Add_SimpleEqual("Shear strength limited by V", "Rd,max", CStr(Round(VRD_max_T, MyI.RoundF)), MyI.UnitF)
                VRD_s = VRD_max_T
            End If
            Return VRD_s


        End Function

        ''' <summary>
        ''' Returns the shear steel resistance
        ''' </summary>
        ''' <param name="Asw">Total shear area , parallel to direction considred</param>
        ''' <param name="s">spacing</param>
        ''' <param name="d">depth</param>
        ''' <param name="fywd">steel yield stress</param>
        ''' <param name="theta">inclination of the truss - mewmber</param>
        ''' <param name="MyXML">Reports</param>
        ''' <param name="MyI">ProjectInfo</param>
        Function EC2_ShearCapacity_Steel(ByRef Asw As Double,
                                         ByRef s As Double,
                                         ByRef d As Double,
                                         ByRef fywd As Double,
                                         ByRef theta As Double,
                                         ByRef MyXML As MyXML_Result,
                                         ByRef MyI As ProjectInformation) As Double
            ' theta must be in radians and s must be non-zero. Example: Asw 157, s 150, d 450,
            ' theta 45 degrees (cot 1), fywd 435 give about 184,400 times ConvFY.
            Dim VR As Double = (Asw / s) * 0.9 * d * (1 / Math.Tan(theta)) * fywd * MyI.ConvFY
            MyXML.Add_ThreeParameterMultiply("Shear capacity V", "st", "0.9 (d/s) A", "sw", "f", "ywd", "cot(" & GREEK_THETA & ")", "", CStr(Round(VR, MyI.RoundF)), MyI.UnitF)

            Return VR
        End Function

        ''' <summary>
        ''' Returns the smaller of VRD_max_T and the concrete resistance. The steel strength is
        ''' reported but does not enter the result.
        ''' </summary>
        Public Function EC2_vc(ByRef MyCE As ConcreteSection,
                                                  ByRef OptTreatAsSlab As Boolean,
                                                  ByRef MyI As ProjectInformation,
                                                  ByRef MyCode As ConcreteCode,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef OptIncludeAxial As Boolean,
                                                  ByRef Naxial1 As Double) As Double
            ' also find beam shear to report
            Dim naxial As Double = 0
            If OptIncludeAxial = True Then naxial = Naxial1
            Dim Theta As Double = MyCE.Theta
            Theta *= PI / 180
            Theta = Max(Theta, 21.8 * PI / 180)
            Theta = Min(Theta, 45 * PI / 180)

            Dim KT As Double = Return_kt(MyI, MyCode)

            Dim TempS As String
            'strings

            MyXML.Add_SimpleEqual("K", "t", CStr(Round(KT, 3)), " by code")
            Dim C_RDC As Double = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)
            Dim k_factor As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, True)
            Dim Scp As Double = return_SCP(MyCE, TempS, MyI, MyXML, naxial)

            '*****************************************************'
            ' CALCUALTE THE SHEAR CONCRETE OF THE CROSS SECTION
            '****************************************************'
            Dim D As Double = Return_D(MyCE)
            Dim BW As Double
            If MyCE.Type = ConcreteSectionType.Circular Then
                BW = MyCE.H / 2
                MyXML.Add_SimpleEqual("Diameter OD", "", CStr(Round(MyCE.H, MyI.RoundDX)), MyI.UnitD)
                MyXML.Add_TwoParameterMultiply("b", "w", "0.5", "", "OD", "", CStr(Round(BW, MyI.RoundDX)), MyI.UnitD)
            Else
                BW = MyCE.Tw
                MyXML.Add_SimpleEqual("Diameter b", "", CStr(Round(MyCE.Tw, MyI.RoundDX)), MyI.UnitD)
            End If


            Dim Fck As Double = MyCE.Fc
            MyXML.Add_SimpleEqual("f", "ck", CStr(Round(Fck, MyI.RoundF)), MyI.UnitE)

            Dim Z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            Dim V1 As Double = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)

            ' Uses conc, height and rebar code.
            ' Note for columns, characteristic yield strength Fykey used instead of the design value
            Dim Fcd As Double = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, KT, MyXML, MyI)
            Dim Fywd As Double = Return_Fyd(MyCode, MyCE.Fy, MyCode.gSteel, MyXML, MyI)
            ' EQ 6.2b
            Dim VRD_1 As Double = Return_VRD1(MyCE, C_RDC, k_factor, pl, Scp, 1, 1, Fck, 0.15, TempS, MyI, MyXML)

            ' MAXIMUM SHEAR RESISTANCE
            Dim VRD_2 As Double = Return_VRD2(MyCE, k_factor, Fck, Scp, 1, 1, 0.15, TempS, MyI, MyXML)

            ' SHEAR CONCRETE:
            Dim VRD_C As Double = Return_VRDC(VRD_1, VRD_2, TempS, MyI, MyXML)


            '*******************************
            ' MAXIMUM SHEAR RESISTANCE USING STEEL
            Dim VRD_max_T As Double = Return_VRDmax(MyCE, BW, Z, Fcd, V1, 1, TempS, MyI, MyXML)
            Return Min(VRD_max_T, VRD_C)
        End Function

        ''' <summary>
        ''' Fc is scaled by UnitConvert(UnitSystem-1).fc / UnitConvert(1).fc, 8 is added, then the
        ''' inverse ratio is applied. The offset is therefore in the units of UnitConvert(1). For
        ''' example, 30 becomes 38.
        ''' </summary>
        Function Return_Fcm_Slab(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation) As Double

            ' Calculate mean value of the concrete compressive strength.
            Return (MyCE.Sections(0).Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc + 8) * (UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc)
        End Function

        ' Concrete mean tensile strength
        Function Return_Fctm(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation) As Double

            ' Formula to be implemented is only valid for Fck bellow 50MPa.

            ' characteristic strength of the concrete
            Dim Fck As Double = MyCE.Sections(0).Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            ' convert to system units


            ' Calculate mean value of the concrete compressive strength.
            Dim Fcm As Double = Return_Fcm_Slab(MyCE, MyI) * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            ' Calculate the  mean value of the axial tensile strength of the concrete.
            Dim Temp As Double

            ' The test and the lower branch both use the converted Fck. Example: 30
            ' gives 0.3 x 30^(2/3), about 2.90, and Fcm 68 gives 2.12 x ln(7.8), about 4.35.
            If Fck < 50 Then
                ' Calculate mean tensile strength.
                Temp = 0.3 * (Fck) ^ (2 / 3)
            Else
                ' Calculate mean tensile strength for 50MPa or above.
                Temp = 2.12 * Log(1 + Fcm / 10)
            End If

            ' convert back to SI
            Temp *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            ' Rounded to 3 decimals after conversion, so callers see the rounded value.
            Temp = Round(Temp, 3)

            Return Temp
        End Function

        ''' <summary>
        ''' Returns Fcddesign compressive strength, Fcd
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="Section_index"></param>
        ''' <param name="tempCode_g"></param>
        ''' <param name="tempCode_kt"></param>
        ''' <param name="tempCode_acc"></param>
        ''' <returns></returns>
        Function Return_Fcd_Slab(ByRef MyCE As Slab_RC,
                            ByRef Section_index As Integer,
                            ByRef tempCode_g As Double,
                       ByRef tempCode_kt As Double,
                       ByRef tempCode_acc As Double) As Double

            ' As in Return_Fcd_Slab_with_string, kt is applied here, so the two give the same
            ' value. For example, kt 1, acc 0.85, Fc 30 and g 1.5 give 17.0.
            Return Round(tempCode_kt * tempCode_acc * MyCE.Sections(Section_index).Fc / tempCode_g, 3)


        End Function

        Function Return_Fcd_Slab_with_string(ByRef MyCE As Slab_RC,
                             ByRef Section_index As Integer,
                             ByRef tempCode_g As Double,
                        ByRef tempCode_kt As Double,
                        ByRef tempCode_acc As Double,
                        ByRef MyXML As MyXML_Result) As Double

            ' kt is applied here as in Return_Fcd_Slab, which Return_K_Slab uses. The value
            ' is rounded to 3 decimals before it is reported and returned.
            Dim Fcd As Double = tempCode_kt * tempCode_acc * MyCE.Sections(Section_index).Fc / tempCode_g

            Fcd = Round(Fcd, 3)
            ' FORMULATION:  
            If Version_Show_Equations Then
                Dim s1 As String = "<row><c><x v='f'/><s v='cd'/><x v=' = kt · acc · '/></c>" &
                                "<f v='0'><n><x v='fck'/></n><d><x v='γc'/></d></f>" &
                                "<c><x v=' = " & Round(Fcd, 3) & " MPa'/></c></row>"

                MyXML.MyRow.Add(s1)
            End If

            Return Fcd

        End Function

        ''' <summary>
        ''' Reutrns the design yield strength of the section
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="Section_index">The index of the section to be considered</param>
        ''' <param name="tempCode_g">The design code to be considered</param>
        Function Return_Fyd_slab(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef tempCode_g As Double,
                             ByRef MyXML As MyXML_Result) As Double


            Dim Fyd As Double

            ' Example: Fy 500 and gamma 1.15 give 434.783 after rounding.
            Fyd = MyCE.Sections(Section_index).Fy / tempCode_g
            Return Round(Fyd, 3)

        End Function

        ''' <summary>
        ''' Reutrns the design yield strength of the section
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="Section_index">The index of the section to be considered</param>
        ''' <param name="tempCode_g">The design code to be considered</param>
        Function Return_Fyd_slab_with_string(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef tempCode_g As Double,
                             ByRef MyXML As MyXML_Result) As Double
            Dim Fyd As Double

            Fyd = MyCE.Sections(Section_index).Fy / tempCode_g
            Fyd = Round(Fyd, 3)
            ' FORMULATION:  
            If Version_Show_Equations Then
                Dim s1 As String = "<row><c><x v='f'/><s v='yd'/><x v=' = '/></c>" &
                                "<f v='0'><n><x v='fyk'/></n><d><x v='γs'/></d></f>" &
                                "<c><x v=' = " & Round(Fyd, 3) & " MPa'/></c></row>"

                MyXML.MyRow.Add(s1)
            End If

            Return Fyd

        End Function

        ' Calculate d and ds (distance from tension to centre of tension rebars at mid span section)
        Sub Calc_D_Slab(ByRef MyCE As Slab_RC,
                        ByRef Section_index As Integer,
                        ByRef Dx As Double,
                        ByRef Dy As Double, ByRef myI As ProjectInformation)

            ' Calculate the effective depth for bending
            ' assume the reinforced layer is the same for several rebar diam.

            Dim t As Double = MyCE.Sections(Section_index).h
            Dim c As Double = MyCE.Sections(Section_index).C
            Dim Dia_1 As Double = MyCE.Sections(Section_index).Rx(0).D
            Dim Dia_2 As Double = MyCE.Sections(Section_index).Ry(0).D

            ' The direction with the larger moment at index 1 gets the outer layer whatever
            ' Section_index is, and equal moments put y outside. Example: t 200, c 25, bars 12 and
            ' 10 give Dx 169 and Dy 158.
            If MyCE.Mx(1) > MyCE.Myy(1) Then
                Dx = t - c - (Dia_1 / 2)
                Dy = Dx - (Dia_1 / 2) - (Dia_2 / 2)
            Else
                Dy = t - c - (Dia_2 / 2)
                Dx = Dy - (Dia_2 / 2) - (Dia_1 / 2)
            End If
        End Sub
        ' Return the k factor for ultimate bending moments, classic method
        Function Return_K_Slab(ByRef MyCE As Slab_RC,
                     ByRef Section_index As Integer,
                     ByRef Msd As Double, ByRef d As Double,
                     ByRef TempCode_g As Double, ByRef MyI As ProjectInformation) As Double

            Dim Fcd As Double = Return_Fcd_Slab(MyCE, Section_index, TempCode_g, ConcreteCodes(CurrentConcreteCode).kt, ConcreteCodes(CurrentConcreteCode).acc)
            Dim Conv_kN As Double = MyI.ConvLD

            ' ConvLD appears above and below, so it cancels when positive. Example with ConvFY 1:
            ' M 50e6, d 169, Fcd 17 give K of about 0.103.
            Return Abs(Msd * Conv_kN) / (Conv_kN * d ^ 2 * Fcd * MyI.ConvFY)

        End Function
        ' Return the relative depth of the neutral axis
        Function ReturnX_d_slab(ByRef K As Double) As Double

            ' The result lies between 0.5 and 1. K of 0.103 gives 0.899. From K of about 0.283
            ' (1/3.53) upward it falls back to 0.5.
            If 1 - 3.53 * K > 0 Then
                Return 1 / 2 * (1 + Math.Sqrt((1 - 3.53 * K)))
            Else
                ' too high rebar percentage, the section needs re-desing
                Return 0.5
            End If

        End Function

        Function Return_Momentarm(ByRef MyCE As Slab_RC,
                                  ByRef Section_index As Integer, ByRef X_d As Double, ByRef D As Double) As Double

            ' MyCE and Section_index are not read. Example: 0.899 times 169 gives about 151.9.
            Return X_d * D

        End Function
        Function As_req_slab(ByRef MyCE As Slab_RC,
                        ByRef Section_index As Integer,
                        ByRef M As Double, ByRef As_min As Double,
                        ByRef TempS As String, ByRef ShowString As Boolean, ByRef MyI As ProjectInformation,
                        ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result,
                        ByRef AST_Comp As Double,
                        ByRef RebarSteel() As StructuralMaterial) As Double
            ' based on M
            Dim X_d As Double, z As Double, Denomin As Double, D As Double

            If MyCode.IsEC2 Then
                ' GET K
                Dim K As Double = Return_K_Slab(MyCE, Section_index, M, MyCE.Sections(Section_index).Dx, MyCode.gConc, MyI)

                ' relative depth of the neutral axis
                X_d = ReturnX_d_slab(K)

                ' moment arm
                z = Return_Momentarm(MyCE, 2, X_d, MyCE.Sections(Section_index).Dx)
                Return EC2_As_req_slab(MyCE, Section_index, z, M, As_min, TempS, ShowString, MyI, MyCode, MyXML)
            ElseIf MyCode.IsACI Then


                ' ACI receives the magnitude of M, so the sign of the moment does not matter
                ' there.
                Return ACI_RECT_TensileArea(MyCE.Sections(Section_index), Math.Abs(M), MyI, MyCode, MyXML, AST_Comp, RebarSteel)

            End If
            ' When the code is neither EC2 nor ACI this returns 0, because Nothing converts to 0
            ' for a Double.
            Return Nothing
        End Function

    End Class

End Module
