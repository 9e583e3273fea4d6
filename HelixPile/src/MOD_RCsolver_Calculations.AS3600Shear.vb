Option Explicit On
Imports HelixPile.MOD_ConcreteCode
Imports HelixPile.MODprojectInfo

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver



        ''' <summary>
        ''' As per AS 3600-2109, 8.2.4.4 (Shear and Torsion)
        ''' </summary>
        ''' <param name="C"></param>
        ''' <param name="N"></param>
        ''' <param name="M"></param>
        ''' <param name="MyXML"></param>
        ''' <param name="OptionWriteXML"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AS_BeamConcreteShearStrength(ByRef C As ConcreteSection, ByRef N As Double, ByRef M As Double, ByRef MyXML As MyXML_Result, ByRef OptionWriteXML As Boolean, ByRef MyI As ProjectInformation, ByRef OptLookAtBot As Boolean) As Double
            Dim b1, k1, k2, Asv, LA1, f1 As Double
            Dim ConFactor As Double = 1.0# : Dim Nfactor As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            If MyI.UnitSystem = 1 Then ConFactor = ft_m
            Dim Nw As Double, Nu As Double, Mu As Double : Dim Tempb As Boolean

            If C.Type = CSType.Circular Then
                ' 0.7853981633974483 is pi/4, so Asv is the area of a circle whose diameter is H
                ' less the top cover.
                Asv = 0.7853981633974483# * (C.H - C.RStop(0).C) ^ 2
                b1 = 1.1 * (1.6 - (C.H - C.RStop(0).C) * ConFactor * MyI.ConvDX)
                Nu = C.H - C.RStop(0).C

                ' Circular sections pass False here whatever OptLookAtBot is. The returned area is
                ' discarded, and the call only adds the area line to the report. That line is
                ' written even when OptionWriteXML is False.
                Call AS_ReturnConcreteShearArea(C, False, MyXML, MyI)
            Else
                Call AS_ReturnConcreteShearArea(C, OptLookAtBot, MyXML, MyI)
                If Not OptLookAtBot Then
                    Asv = C.Tw * (C.H - C.RStop(0).C)
                    b1 = 1.1 * (1.6 - (C.H - C.RStop(0).C) * ConFactor * MyI.ConvDX)
                    Nu = C.H - C.RStop(0).C
                Else
                    Asv = C.Tw * (C.H - C.RSbot(0).C)
                    b1 = 1.1 * (1.6 - (C.H - C.RSbot(0).C) * ConFactor * MyI.ConvDX)
                    Nu = C.H - C.RSbot(0).C
                End If

            End If

            If OptionWriteXML Then
                ' The report records b1 before the 1.1 floor, so both the raw and the floored
                ' values appear.
                MyXML.Add_ThreeParameterMerge(GREEK_BETA, "1", "1.1(1.6", "", "", "-", "", "d", "o.meters", "", "", ")", "", "", "", CStr(Math.Round(b1, 3)), "")
            End If

            b1 = Math.Max(1.1, b1)
            If OptionWriteXML Then
                MyXML.Add_SimpleEqual(GREEK_BETA, "1", CStr(Math.Round(b1, 3)), " ,Max(1.1 , b1)")
            End If

            ' Nw and Mu are converted onto the basis of unit system 2 only when the project uses
            ' another system. N itself is left unchanged for the sign tests that follow.
            Nw = N : Mu = Asv
            If MyI.UnitSystem <> 2 Then
                Dim TempC As UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(1))
                Nw *= TempC.F : Mu *= TempC.A
            End If
            ' Mu holds the shear area here, not a moment; it is the Ag denominator of the two k1
            ' formulas below.
            Mu *= 100.0#

            If N = 0 Then
                k1 = 1.0#
                If OptionWriteXML Then
                    MyXML.Add_SimpleEqual(GREEK_BETA, "2", CStr(Math.Round(k1, 3)), "")
                End If
            ElseIf N > 0 Then
                k1 = 1.0# - Math.Abs(Nw) / (3.5 * Mu)
                If OptionWriteXML Then
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "2", "1", "", "-", "N", "kN", "3.5 A", "g.mm2", CStr(Math.Round(k1, 3)), " N (kN), Ag (mm2)")
                End If
                k1 = Math.Max(k1, 0.0#)
            Else
                ' Compression raises k1. With Nw = 140 and Mu = 100, k1 = 1 + 140/1400 = 1.1.
                k1 = 1.0# + Math.Abs(Nw) / (14.0# * Mu)
                If OptionWriteXML Then
                    MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "2", "1", "", "+", "N", "kN", "14 A", "g.mm2", CStr(Math.Round(k1, 3)), " N (kN), Ag (mm2)")
                End If
            End If

            k2 = 1.0#
            If OptionWriteXML Then
                MyXML.Add_SimpleEqual(GREEK_BETA, " 3", CStr(Math.Round(k2, 3)), "")
            End If

            ' 4- Calculate Fcm1/3
            f1 = Math.Min((C.Fc * Nfactor) ^ (1 / 3), 4.0#)
            f1 *= 1.0# / Nfactor

            ' 5- Calculate steel factor
            If C.Type <> CSType.Circular Then
                If OptLookAtBot Then
                    LA1 = C.RSbot(0).R.Ast * C.RSbot(0).N
                Else
                    LA1 = C.RStop(0).R.Ast * C.RStop(0).N
                End If
            Else
                LA1 = C.RSbot(0).R.Ast * C.RSbot(0).N
            End If

            ' calculate Vu
            AS_BeamConcreteShearStrength = b1 * k1 * k2 * C.Tw * Nu * f1 * MyI.ConvFY * (((LA1 / Asv) ^ (1 / 3)))
            If OptionWriteXML Then
                MyXML.Add_SimpleEqual("V", "uc", CStr(Math.Round(AS_BeamConcreteShearStrength, 3)), MyI.UnitF)
            End If
        End Function


        Public Function AS_ReturnConcreteShearArea(ByRef C As ConcreteSection, ByRef OptBotReinf As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            If C.Type = CSType.Circular Then
                AS_ReturnConcreteShearArea = Math.PI * C.H ^ 2 / 4

                MyXML.Add_TwoParameterLastParenthesesPower("Area for shear A", "vc", "0.25 " & GREEK_PI, "", "Diam", "", "2", CStr(Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA)), MyI.UnitA)

            Else

                If Not OptBotReinf Then

                    AS_ReturnConcreteShearArea = C.Tw * (C.H - C.RStop(0).C)
                    MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", "c", "", "", ")", CStr(Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA)), MyI.UnitA)
                Else
                    AS_ReturnConcreteShearArea = C.Tw * (C.H - C.RSbot(0).C)
                    MyXML.Add_ThreeParameterMerge("Area for shear A", "vc", "B", "", "", "", "(", "H", "", "", "-", "c", "", "", ")", CStr(Math.Round(AS_ReturnConcreteShearArea, MyI.RoundA)), MyI.UnitA)
                End If
            End If

        End Function

        ''' <summary>
        ''' Return the reinforcement shear strength
        ''' </summary>
        ''' <param name="C"></param>
        ''' <param name="Aw"></param>
        ''' <param name="d"></param>
        ''' <param name="PHI"></param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AS_Return_Shear_Reinforcement_Resistance(ByRef C As ConcreteSection, ByRef Aw As Double, ByRef d As Double, ByRef PHI As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            MyXML.Add_SimpleEqual("Steel strength for shear F", "yv", CStr(Math.Round(C.Fy, MyI.RoundF)), MyI.UnitFy)

            ' 2-  steel strength (f) is less than tensile yields strength (fsy). Otherwise take f equal to fsy 
            If C.Sv > 0.0# Then
                ' A spacing of zero or less gives no steel contribution instead of dividing by
                ' zero.
                AS_Return_Shear_Reinforcement_Resistance = PHI * Aw * C.Fy * d * MyI.ConvFY / C.Sv
            Else
                AS_Return_Shear_Reinforcement_Resistance = 0
            End If

            MyXML.Add_ThreeParameterMerge("Available steel shear strength " & GREEK_PHI & " V", "r.st", GREEK_PHI & " d A", "w", "", "", "", "F", "yv", "", "/", "s", "", "", "", CStr(Math.Round(AS_Return_Shear_Reinforcement_Resistance, MyI.RoundF)), MyI.UnitF)
        End Function


        ''' <summary>
        ''' This function calculates the design shear stress of a concrete section following the AS3600 code
        ''' </summary>
        ''' E.g., Ref: Reinforced concrete structure AS3600-2018, Example 8.1.5.2(3)
        Public Function AS_Vcap_Rect(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef Naxial As Double, ByRef M As Double, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation, ByRef ForceV As Double, TreatAsSlab As Boolean)


            Dim vc As Double, Vmin As Double, fv_AS As Double, AsWMin As Double, Vcap As Double
            Dim Temps As String

            ' 1- Calculate the w reinforcement area
            Dim MaterialE As Double, Dv As Double, Asw As Double, VC_Max As Double
            ' The modulus always comes from the first RebarSteel entry, not from the section.
            MaterialE = RebarSteel(0).E
            Asw = Return_Asw(CE, Temps, MyI, MyXML)

            ' 3- Calculate distance between the reinforced steel
            If Not OptLookAtBot Then
                Dv = CE.H - CE.RStop(0).C
            Else
                Dv = CE.H - CE.RSbot(0).C
            End If


            ' 4- Calculate concrete shear area (Table 8.2.4.2 and Section 8.2.4.2(b))
            Dim Av As Double
            ' This call also writes the area line to MyXML. For general type 2,
            ' AS_BeamConcreteShearStrength writes it again, so the report shows it twice.
            Av = Me.AS_ReturnConcreteShearArea(CE, OptLookAtBot, MyXML, MyI)

            ' 5- Calculate concrete shear
            Select Case CC.GeneralType
                Case 2
                    vc = Me.AS_BeamConcreteShearStrength(CE, Naxial, M, MyXML, True, MyI, OptLookAtBot)
                Case Else
                    ' For slabs AsWMin stays 0, so no minimum shear steel area is passed on.
                    If Not TreatAsSlab Then
                        AsWMin = AS3600_AvMin(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, Dv, CE.Tw, MyI)
                    End If
                    vc = AS3600_2018_BeamConcreteShearStrength(CE, Naxial, M, MyXML, True, MyI, OptLookAtBot, ForceV, MaterialE, Asw, AsWMin, Vmin)
            End Select

            ' 8 - Add steel shear to get vc capacity
            fv_AS = Me.AS_Return_PHI_Vc(CC.Fv, vc, MyXML, MyI)
            Vcap = Me.AS_Return_Shear_Reinforcement_Resistance(CE, Asw, Dv, CC.Fv, MyXML, MyI) + fv_AS
            MyXML.Add_TwoParameterAdd(GREEK_PHI & "V", "n.x", GREEK_PHI & " V", "r.st", GREEK_PHI & " V", "c", CStr(Math.Round(Vcap, MyI.RoundF)), MyI.UnitF)
            Select Case CC.GeneralType
                ' Type 2 takes its maximum directly as a force. Type 3 turns a stress into a force
                ' through Av and ConvFY.
                Case 2 ' Verified
                    VC_Max = Me.AS_Maximum_Shear_Strength(CE, MyI, OptLookAtBot)
                    ' 6- As per 8.2.4.3 - Review the maximum section
                    ' NOTE: There are cases where additional shear rebars are required then these are added in addition to those
                    '       neccessary to resit the shear force.
                    MyXML.Add_TwoParameterMultiply("V", "u.max", "0.2 f", "c", "A", "vc", CStr(Math.Round(VC_Max, MyI.RoundF)), " max. ult shear capacity 8.2.6")
                Case 3 ' Verified
                    VC_Max = Me.AS3600_2018_Return_VucMax(CE.Fc, MyXML, MyI, M, ForceV, Naxial, Dv, Vmin, MaterialE, True) * Av * MyI.ConvFY
            End Select

            ' Only general types 2 and 3 set VC_Max. For any other type it keeps its default of 0,
            ' so this cap brings Vcap down to zero or below.
            Vcap = Math.Min(Vcap, CC.Fv * VC_Max)
            If Vcap < 0.0# Then
                Vcap = Vcap
            End If
            Return Vcap
        End Function

        ''' <summary>
        ''' This function calculates the design shear stress of a concrete section following the AS3600 code
        ''' </summary>
        ''' E.g., Ref: Reinforced concrete structure AS3600-2018, Example 8.1.5.2(3)
        Public Function AS_vc(ByRef CE As ConcreteSection, ByRef CC As ConcreteCode, ByRef Naxial As Double, ByRef M As Double, ByRef MyXML As MyXML_Result, ByRef OptLookAtBot As Boolean, ByRef MyI As ProjectInformation, ByRef ForceV As Double, TreatAsSlab As Boolean)


            Dim vc As Double, Vmin As Double, fv_AS As Double, AsWMin As Double
            Dim Temps As String

            ' 1- Calculate the w reinforcement area
            Dim MaterialE As Double, Dv As Double, Asw As Double, VC_Max As Double
            MaterialE = RebarSteel(0).E
            Asw = Return_Asw(CE, Temps, MyI, MyXML)

            ' 3- Calculate distance between the reinforced steel
            If Not OptLookAtBot Then
                Dv = CE.H - CE.RStop(0).C
            Else
                Dv = CE.H - CE.RSbot(0).C
            End If


            ' 4- Calculate concrete shear area (Table 8.2.4.2 and Section 8.2.4.2(b))
            Dim Av As Double
            Av = Me.AS_ReturnConcreteShearArea(CE, OptLookAtBot, MyXML, MyI)

            ' 5- Calculate concrete shear
            Select Case CC.GeneralType
                Case 2
                    vc = Me.AS_BeamConcreteShearStrength(CE, Naxial, M, MyXML, True, MyI, OptLookAtBot)
                Case Else
                    If Not TreatAsSlab Then
                        AsWMin = AS3600_AvMin(CE.Fc, MyXML, Av, CC, CE.Sv, CE.Fy, Dv, CE.Tw, MyI)
                    End If
                    vc = AS3600_2018_BeamConcreteShearStrength(CE, Naxial, M, MyXML, True, MyI, OptLookAtBot, ForceV, MaterialE, Asw, AsWMin, VC_Max)
            End Select

            fv_AS = Me.AS_Return_PHI_Vc(CC.Fv, vc, MyXML, MyI)
            ' The result is a stress: the factored concrete shear over Av. A zero Av gives
            ' Infinity or NaN, not an exception.
            Return fv_AS / Av

        End Function


        Public Function AS_Return_PHI_Vc(ByRef PHI As Double, ByRef vc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            AS_Return_PHI_Vc = vc * PHI
            MyXML.Add_TwoParameterMultiply(GREEK_PHI & "V", "c", GREEK_PHI, "", "v", "c", CStr(Math.Round(AS_Return_PHI_Vc, MyI.RoundF)), MyI.UnitF, CStr(Math.Round(PHI, MyI.RoundF)), CStr(Math.Round(vc, MyI.RoundF)))
        End Function

        ''' <summary>
        ''' Calculates the shear reinforcement required
        ''' </summary>
        ''' <param name="PHI"></param>
        ''' <param name="fVc"></param>
        ''' <param name="Vdes"></param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AS_Shear_Required_SteelResistance_PHI_Vs(ByRef PHI As Double, ByRef fVc As Double, ByRef Vdes As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Worked numbers: Vdes = 300, fVc = 200 and PHI = 0.75 give (300 - 100)/0.75 = 266.7.
            ' The floor below raises any result under fVc to fVc, so Vdes = 150 gives 200.
            AS_Shear_Required_SteelResistance_PHI_Vs = (Vdes - 0.5 * fVc) / PHI

            MyXML.Add_FractionTwoByOne("Required steel strength V", "st", "V", "des", "", "- V", "c", "", GREEK_PHI, "", "", CStr(Math.Round(AS_Shear_Required_SteelResistance_PHI_Vs, MyI.RoundF)), MyI.UnitF)

            ' This option is if we want to make sure that section will have the minimum shear capacity =  fVc
            AS_Shear_Required_SteelResistance_PHI_Vs = Math.Max(AS_Shear_Required_SteelResistance_PHI_Vs, fVc)
            MyXML.Add_TwoParameterMaxComma("V", "st", "V", "s", " V", "c", CStr(Math.Round(AS_Shear_Required_SteelResistance_PHI_Vs, MyI.RoundF)), MyI.UnitF)

        End Function


        ''' <summary>
        ''' E.g., Ref: Reinforced concrete structure AS3600-2018, Example 8.1.5.2(3) (Bear with the axial load=0 in this example)
        ''' </summary>
        ''' <param name="fc">fc will be converted to MPa</param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyI"></param>
        ''' <param name="Mtotal">Mtotal, VxTotal, Paxial will be converted if necessary, and unit of MYI must be Metric Unit</param>
        ''' <param name="VxTotal"></param>
        ''' <param name="Paxial"></param>
        ''' <param name="dv">dv unit will be converted if necessary and unit of MYI must be Metric Unit</param>
        ''' <param name="Ast"></param>
        ''' <returns>The unit of the return is the same unit of those used for fc</returns>
        Public Function AS3600_2018_Return_Vuc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef Mtotal As Double, ByRef VxTotal As Double, ByRef Paxial As Double, ByRef dv As Double, ByRef Ast As Double, ByRef Esteel As Double, OptRecord As Boolean, ByRef Asv As Double, ByRef AsvMin As Double) As Double
            Dim Mu As Double = Mtotal, Vu As Double = VxTotal, pw As Double
            Dim ThetaVDeg As Double = 36.0#, ThetaV As Double, Epsilon As Double, FcMPA As Double, kv As Double, Aasv As Double ' the calculated fcMpa might different from the data stored in mycc because the db code might not be AS3600-2018

            ' Worked numbers: |M/dv| + |V| - 0.5P = 200 and 2 Es Ast = 200000 give epsilon =
            ' 0.001. Theta is then 29 + 7 = 36 degrees and kv = 0.4/2.5 = 0.16.
            Epsilon = (Math.Abs(Mu / (dv * MyI.ConvDX)) + Math.Abs(Vu) - 0.5 * Paxial) / (2.0# * Esteel * Ast * MyI.ConvFY)
            ' Epsilon is held within 0 to 0.003, so theta stays between 29 and 50 degrees and kv
            ' between 0.4 and about 0.073.
            Epsilon = Math.Min(Epsilon, 0.003)
            Epsilon = Math.Max(Epsilon, 0.0)

            If OptRecord Then ' This check will be done in steel desing code for every tension section
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_Epsilon, "x", CStr(Math.Round(Epsilon, 8)), " calculated ")

            End If


            ThetaVDeg = 29.0# + 7000.0# * Epsilon
            If OptRecord Then
                MyXML.Add_TwoParameterMultiply(GREEK_THETA, "v", "29 +7000", "", GREEK_Epsilon, "x", CStr(Math.Round(ThetaVDeg, 3)), "deg")
            End If

            ThetaV = RAD(ThetaVDeg)

            ' Need to convert fc unit to MPas
            FcMPA = Return_FcMPA(fc, MyI)

            kv = 0.4 / (1 + 1500 * Epsilon)

            ' 7-If the area of tension reinforcement can be shown to be equal or less than Ast  min.,kv shall be taken as the smallestofthe two values; one determined by Equation 8.2.4.4(3) the other by replacing dv by 1300 mm.
            If Mtotal <> 0 Then
                Epsilon = Epsilon
            End If
            If Asv < AsvMin Then
                Dim tempdvmm As Double
                If FcMPA <= 65 Then
                    tempdvmm = Math.Max(1.0#, 0.8) ' large amount of dv
                Else
                    tempdvmm = 2 ' small amount of dv
                End If
                ' Worked numbers: with tempdvmm = 1 and dv*ConvDX = 0.5, kv is multiplied by
                ' 1.3/1.5 = 0.867.
                kv *= 1.3 / (1.0# + tempdvmm * dv * MyI.ConvDX)
            End If
            Aasv = Math.Sqrt(FcMPA)
            ' The square root is capped at 8, so fc above 64 MPa adds no strength. The result is
            ' converted back to project units before being scaled by kv.
            Aasv = Math.Min(Aasv, 8)
            AS3600_2018_Return_Vuc = Return_FcFromMPA(Aasv, MyI) * Math.Max(kv, 0.0#)
        End Function
        ''' <summary>
        ''' Same as AS3600_2018_Return_Vuc without calculation of VUC. 
        ''' E.g., Ref: Reinforced concrete structure AS3600-2018, Example 8.1.5.2(3) (Bear with the axial load=0 in this example)
        ''' </summary>
        ''' <param name="fc">fc will be converted to MPa</param>
        ''' <param name="MyXML"></param>
        ''' <param name="MyI"></param>
        ''' <param name="Mtotal">Mtotal, VxTotal, Paxial will be converted if necessary, and unit of MYI must be Metric Unit</param>
        ''' <param name="VxTotal"></param>
        ''' <param name="Paxial"></param>
        ''' <param name="dv">dv unit will be converted if necessary and unit of MYI must be Metric Unit</param>
        ''' <param name="Ast"></param>
        ''' <returns>The unit of the return is the same unit of those used for fc</returns>
        Public Function AS3600_2018_Return_VucMax(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation, ByRef Mtotal As Double, ByRef VxTotal As Double, ByRef Paxial As Double, ByRef dv As Double, ByRef Ast As Double, ByRef Esteel As Double, OptRecord As Boolean) As Double
            Dim Mu As Double = Mtotal, Vu As Double = VxTotal, pw As Double
            Dim ThetaVDeg As Double = 36.0#, ThetaV As Double, Epsilon As Double, kv As Double ' the calculated fcMpa might different from the data stored in mycc because the db code might not be AS3600-2018

            ' Unlike AS3600_2018_Return_Vuc, epsilon is not clamped here, so a negative value or
            ' one above 0.003 feeds theta directly.
            Epsilon = (Math.Abs(Mu / (dv * MyI.ConvDX)) + Math.Abs(Vu) - 0.5 * Paxial) / (2.0# * Esteel * Ast * MyI.ConvFY)

            If OptRecord Then ' This check will be done in steel desing code for every tension section
                MyXML.Add_SimpleEqual(Mod_Math.GREEK_Epsilon, "x", CStr(Math.Round(Epsilon, 8)), " calculated ")

            End If


            ThetaVDeg = 29.0# + 7000.0# * Epsilon
            If OptRecord Then
                MyXML.Add_TwoParameterMultiply(GREEK_THETA, "v", "29 +7000", "", GREEK_Epsilon, "x", CStr(Math.Round(ThetaVDeg, 3)), "deg")
            End If

            ThetaV = RAD(ThetaVDeg)

            ' cot/(1 + cot^2) equals sin*cos. At theta = 36 degrees this is 0.4755, giving 0.2615
            ' fc. fc is not converted here, so the result keeps fc's units.
            Return (0.55 * fc) * (cot(ThetaV) / (1 + (cot(ThetaV)) ^ 2))
        End Function

        Public Function AS3600_AvMin(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Avc As Double, ByRef CC As ConcreteCode, ByRef Sv As Double, ByRef fy As Double, ByRef d As Double, ByRef bw As Double, ByRef MyI As ProjectInformation) As Double
            Dim vc As Double, Vmin As Double, fv_AS As Double, AsVMin As Double, Fc_MPA As Double, fy_MPA As Double


            Fc_MPA = Return_FcMPA(fc, MyI)
            ' fy uses the same stress converter as fc. Worked numbers: fc = 32, Avc/d = 300 and fy
            ' = 500 give 0.08 x 5.657 x 300 / 500 = 0.272.
            fy_MPA = Return_FcMPA(fy, MyI)

            ' 4- Calculate concrete shear area (Table 8.2.4.2 and Section 8.2.4.2(b))
            AS3600_AvMin = 0.08 * Math.Sqrt(Fc_MPA) * (Avc / d) / fy_MPA 'Verified 23/nov/2016

        End Function

        ''' <summary>
        ''' Current section must be a T section according to what said in the Concrete Design book pg.255
        ''' </summary>
        ''' <param name="MyCE"></param>
        ''' <param name="TempS">it is a printing message</param>
        ''' <param name="MyI">MyI is used for print reason</param>
        ''' <param name="MyXML"></param>
        ''' <param name="IsTopReinforcement">It indicates if the section has any reinforcement on top : true or bottom : false</param>
        ''' <returns></returns>
        Public Function AS3600_2018_Return_As_min(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim bv As Double, dv As Double, fsy As Double, D As Double, Dw As Double, Ds As Double, ab As Double

            ' Additional reinforcement require for torsion can be added to that calculated for shearwhere the web of any reinforced section is subjected to diagonal com - pression at ultimate limit state due to the combined effects of bending, axial loads, shear, and torsion

            bv = MyCE.Bf
            D = MyCE.H
            ' dv is the full height, so (dv/Ds)^3 is (H/Ds)^3. Worked numbers: H = 600, Ds = 550,
            ' ab = 0.2, fc/fy = 32/500 and Dw = 300 give about 274.
            dv = MyCE.H
            Dw = MyCE.Tw
            If IsTopReinforcement Then
                Ds = dv - MyCE.RStop(0).C
            Else
                Ds = dv - MyCE.RSbot(0).C
            End If

            ' Cross, L, Poly and Circular leave ab at 0, so As_min is 0 for them. Rectangles take
            ' ab = 0.2 with the flange width as Dw.
            Select Case MyCE.Type
                Case CSType.Cross, CSType.L, CSType.Poly
                Case CSType.Tprime, CSType.TsecondaryT2
                    ' T-prime and secondary T sections pass the inverse of IsTopReinforcement as
                    ' WebInTension, while TPrestress passes it unchanged.
                    ab = AS3600_2018_ab_Tsections(bv, MyCE.Tw, Ds, dv, Not IsTopReinforcement)
                Case CSType.TPrestress
                    ab = AS3600_2018_ab_Tsections(bv, MyCE.Tw, Ds, dv, IsTopReinforcement)
                Case CSType.Circular
                Case CSType.Rectangle, CSType.EU_Design
                    ' Dont see this ab range in AS3600-2018, hence a value of 0.2 has been assigned
                    ab = 0.2
                    Dw = MyCE.Bf
            End Select

            AS3600_2018_Return_As_min = ab * (dv / Ds) ^ 3 * (0.1 * MyCE.Fc / MyCE.Fy) * Dw * Ds

            ' Assign them for print reason
            TempS = TempS & "Minimum longitudinal reinforcement:" & vbNewLine
            ' TempS is passed ByRef and is appended to, so the caller's text accumulates over
            ' repeated calls.
            TempS = TempS & "So, As_min= " & AS3600_2018_Return_As_min & " " & MyI.UnitA & vbNewLine

            If Version_Show_Equations Then
                MyXML.Add_SimpleEqual("a", "b", CStr(Math.Round(ab, 3)), " Section 8.1.6")
                MyXML.Add_ThreeParameterMerge("a", "vmin", "a", "b", "", "", "", "(D/d)", "", "3", "", "(0.1 fc/fy) d b", "w", "", "", CStr(Math.Round(AS3600_2018_Return_As_min, MyI.RoundA)), " Eq. 8.1.6.1(2)")
            End If
        End Function


        Public Function AS3600_2018_ab_Tsections(ByRef bef As Double, ByRef bw As Double, ByRef Ds As Double, ByRef d As Double, WebInTension As Boolean) As Double
            If WebInTension Then
                ' Worked numbers: bef/bw = 3 and Ds/d = 0.9 give 0.56 with the web in tension
                ' (floor 0.263). With the web not in tension they give 0.49 (floor 0.416). A zero
                ' bw divides by zero.
                AS3600_2018_ab_Tsections = 0.2 + (bef / bw - 1) * (0.4 * Ds / d - 0.18)
                AS3600_2018_ab_Tsections = Math.Max(AS3600_2018_ab_Tsections, 0.2 * (bef / bw) ^ 0.25)
            Else
                AS3600_2018_ab_Tsections = 0.2 + (bef / bw - 1) * (0.25 * Ds / d - 0.08)
                AS3600_2018_ab_Tsections = Math.Max(AS3600_2018_ab_Tsections, 0.2 * (bef / bw) ^ (2 / 3))
            End If

        End Function

        Public Function AS3600_2028_Vvo_ShearStrengthSlabs(ByRef fc As Double, ByRef MyI As ProjectInformation, IncludesShearHead As Boolean, ByRef bH As Double, ByRef sigma_SCP As Double, ByRef PHI_CODE As Double) As Double
            ' 6.4.5(1) Slabs and footings without shear reinforcement
            Dim tempSigmaMPA As Double, tempFc As Double, PHI_Vc As Double
            tempSigmaMPA = Me.Return_FcMPA(sigma_SCP, MyI)
            tempFc = Me.Return_FcMPA(fc, MyI)

            ' 5- Calculate the net shear stress
            AS3600_2028_Vvo_ShearStrengthSlabs = 0.17 * (1 + 2 / bH) * System.Math.Sqrt(tempFc)
            ' 0.17(1 + 2/bH) reaches the 0.37 cap once bH is at most about 1.7. bH = 2 gives 0.34
            ' sqrt(fc), and bH = 1 is capped. A zero bH divides by zero.
            AS3600_2028_Vvo_ShearStrengthSlabs = Math.Min(AS3600_2028_Vvo_ShearStrengthSlabs, 0.37 * System.Math.Sqrt(tempFc))

            ' AKA return the capacity of the concrete section on shear area
            PHI_Vc = PHI_CODE * (AS3600_2028_Vvo_ShearStrengthSlabs + 0.3 * tempSigmaMPA) ' MPa is the unit

            ' 6- Finally return the factored shear stress in the unit of the project
            If MyI.UnitSystem <> 2 Then
                ' The result stays in MPa when UnitSystem is 2, matching the assumption in
                ' AS_fctm.
                PHI_Vc = Return_FcFromMPA(PHI_Vc, MyI)
            End If

            Return PHI_Vc
        End Function

        Public Function AS_fctm(ByRef fc As Double, ByRef MyI As ProjectInformation) As Double
            Dim FcMPA As Double, ConvertFactor As Double = 1.0# ' Unit in MPa
            FcMPA = Return_FcMPA(fc, MyI)

            ' Worked numbers: fc = 32 MPa gives 0.36 x 5.657 = 2.04 MPa before conversion to
            ' project units.
            AS_fctm = Peak_Gr_Acc_Double_036 * Math.Sqrt(FcMPA)


            ' Convert fc in MPa to the unit of the fc
            If MyI.UnitSystem <> 2 Then
                ConvertFactor = DetermineUnitConvertorFy(2, MyI.UnitSystem)
                AS_fctm *= ConvertFactor
            End If
        End Function

        Public Function ACI_318_Shear_stress_vc(ByRef fc As Double, ByRef MyXML As MyXML_Result, ByRef Av As Double, ByRef Avmin As Double, ByRef Nu As Double, ByRef Ag As Double, ByRef pw As Double, ByRef d As Double, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation, ByRef IsPrestressed As Boolean, ByRef Dp As Double, ByRef Mu As Double, ByRef Vu As Double, Optional TreatAsSlab As Boolean = False) As Double
            ' Prestressed sections under ACI318_19 and both AREMA codes share the 2019 approximate
            ' method. CSA ignores IsPrestressed. Any other code falls through to the 2011 method,
            ' which receives only fc. TreatAsSlab reaches only AREMA 2021.
            Select Case CC.Index
                Case IndexCodeACI.ACI318_19
                    If IsPrestressed Then
                        ACI_318_Shear_stress_vc = ACI_318_2019_Shear_stress_vc_PrestressAprox(fc, MyXML, Mu, Vu, Dp, MyI)
                    Else
                        ACI_318_Shear_stress_vc = ACI_318_2019_Shear_stress_vc(fc, MyXML, Av, Avmin, Nu, Ag, pw, d, MyI)
                    End If
                Case IndexCodeACI.AREMA_2015
                    If IsPrestressed Then
                        ACI_318_Shear_stress_vc = ACI_318_2019_Shear_stress_vc_PrestressAprox(fc, MyXML, Mu, Vu, Dp, MyI)
                    Else
                        ACI_318_Shear_stress_vc = AREMA_2015_Shear_stress_vc(fc, MyXML, Av, Avmin, Nu, Ag, pw, d, MyI, Mu, Vu)
                    End If
                Case IndexCodeACI.AREMA_Nov2021_2022
                    If IsPrestressed Then
                        ACI_318_Shear_stress_vc = ACI_318_2019_Shear_stress_vc_PrestressAprox(fc, MyXML, Mu, Vu, Dp, MyI)
                    Else
                        ACI_318_Shear_stress_vc = AREMA_2021_Shear_stress_vc(fc, MyXML, Av, Avmin, Nu, Ag, pw, d, MyI, Mu, Vu, TreatAsSlab)
                    End If

                Case IndexCodeACI.CSA_23_19
                    ACI_318_Shear_stress_vc = CSA_23_2019_Shear_stress_vc(fc, MyXML, Av, Avmin, Nu, Ag, pw, d, MyI)
                Case Else
                    ACI_318_Shear_stress_vc = ACI_318_2011_Shear_stress_vc(fc, MyXML, MyI)
            End Select
        End Function


    End Class

End Module
