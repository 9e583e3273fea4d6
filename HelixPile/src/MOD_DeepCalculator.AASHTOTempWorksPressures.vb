' Computes AASHTO temporary-works apparent (driving) earth pressures for one wall stage and
' records each step in the scratch log and the XML report. The routine reads the excavation
' geometry and vertical stresses from the wall results and finds the supports above excavation. It
' then checks whether the soil above excavation is one uniform layer or stratified, and derives a
' basal stability number from the basal safety factor. From the soil type and that number it picks
' a maximum apparent pressure, using active pressures, a clay multiplier or a Henkel equivalent
' Ka. It passes that pressure to FHWA_TotalMaxPressure and FHWA_DistributePressures; stratified
' soil with a stability number of 6 or less goes instead to Drive_Ka_Trap and
' FHWA_SetUndrainedClaysPeck. Spring pressures in the wall results are changed in place, so active
' pressures are recalculated and minimum pressures set before any redistribution.
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_ScratchWriter
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_XmlResults

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' MyN selects the stage column in every per-grid array of MyW, and i2 (negative or zero left,
    ''' positive right) selects which side's springs and stresses are read and changed. MyDRside is
    ''' the fallback side when the excavation setup reports side 0. AlphaSur feeds the default
    ''' pressure factor. The results are written into the spring pressure arrays of MyW rather than
    ''' returned.
    ''' </summary>
    Public Sub AASHTO_TEMP_WORKS_PRESSURES(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef SP As List(Of MOD_Supports.Support), _
    ByVal MyB As MOD_BoringClass.Boring, ByRef SL As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef Windex As Integer, ByVal SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, _
    ByRef MyXML As MyXML_Result, ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, ByRef MyDRside As Integer, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim MyPath As String = ""
        Dim SPi As Integer

        Dim Di, SDi As Double
        Dim k, l As Double


        Dim m, u As Double
        Dim v As Double

        Dim y, z As Double
        Dim i, ii, jj, i2 As Integer
        Dim m1, m2, qMax, qS As Double
        Dim STR As String
        Dim APPR As String = vbTab & vbTab
        Dim Ap, Ar As Double
        Dim ApR2 As Double
        Dim Pmax As Double
        Dim FhTotal As Double
        ' Default pressure increase factor is 1 + sin(AlphaSur), with AlphaSur in radians because
        ' Math.Sin takes radians; for example 0.3 rad gives about 1.2955. When UseSingleAlpha is
        ' False and Ar is positive, it is replaced below by a wedge-to-Rankine force ratio.
        Dim PressureIncreaseFactor As Double = 1.0 + Math.Sin(AlphaSur)
        Dim ExcavationSvTotal As Double
        Dim TRAP1 As Boolean
        Dim mB As Double
        Dim mClay As Double
        Dim BasalFS As Double
        Dim BasalNs As Double
        Dim SCALEF As Double
        Dim apH As Double
        Dim OBLIQUE As Boolean

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(" ")

        ' SPi starts at -1, the value the later branch treats as "no active support above
        ' excavation", unless GetTopBottomSupportElevations sets it to 0 (one support) or a
        ' positive value (several supports).
        SPi = -1 'support index
        ii = 0
        jj = 0
        i2 = 0

        MyXML.Add_SimpleText(" ")

        '- sets and gets boundary indexes and LEFT, RIGHT, or NONE side grid
        SetExcavationLevelsAndIndexes(ST, MyW, Di, SDi, m, i2, jj, ii)

        ' A side index of 0 from the excavation setup gives no side, so the caller's MyDRside
        ' decides whether the left or right arrays are used from here on.
        If i2 = 0 Then
            i2 = MyDRside
        End If

        ' ExcavationSvTotal reads SvL/SvR at the excavation row ii, which the reports label
        ' effective stress. ApR2 reads SvTL/SvTR, which they label total stress. The Ka formulas
        ' below divide by ApR2 but multiply ExcavationSvTotal by Ka to get forces, so the two are
        ' not interchangeable.
        If i2 <= 0 Then
            ExcavationSvTotal = MyW.SvL(ii, MyN)
        Else
            ExcavationSvTotal = MyW.SvR(ii, MyN)
        End If

        Select Case i2
            Case Is <= 0
                ApR2 = MyW.SvTL(ii, MyN)
            Case Is > 0
                ApR2 = MyW.SvTR(ii, MyN)
        End Select
        ' With UseSingleAlpha False, the slope effect is approximated by comparing integrated
        ' forces rather than by the surface angle.
        If UseSingleAlpha = False Then
            '- m = Ap / Ar shall be approximated over the excavation height. It may be greater
            '   than one for large surcharges or sloped ground.

            '- calculates total (without activation) active pressures per grid line
            '- calculates total (no activation) active TRIANGULAR earth pressures (Rankine)
            Ap = Integrate_ActivePressures(MyW, MyN, 0, ii, i2)
            ' Both integrations run from grid row 0 to the excavation row ii on side i2 and give
            ' total forces with no activation. Ap comes from the general active pressures and Ar
            ' from a triangular Rankine distribution.
            Ar = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, ii, i2)

            'get the clay part of the earth pressures
            mClay = Integrate_mClayPressures(MyW, MyN, 0, ii, i2, ST.mClay)

            'adds the clay part of the earth pressures excluded from Rankine
            'to the (linear) sand / silt RANKINE part
            Ap += mClay
            Ar += mClay
            ' Adding the clay force to both terms keeps clay from distorting the ratio. For
            ' example, Ap=120, Ar=100 and mClay=20 give 140/120 ≈ 1.167. When Ar is zero or
            ' negative, the 1 + sin(AlphaSur) default stays in force.
            If Ar > 0 Then PressureIncreaseFactor = Ap / Ar
        End If

        ' STR collects the plain-text scratch log, which is written only when MyScratch exists;
        ' the XML report is built separately, entry by entry.
        STR = APPR & "AASHTO GUIDE DESIGN SPECIFICATIONS FOR TEMPORARY WORKS 2nd Edition, selected for driving earth pressures" & vbCrLf
        STR = STR & APPR & "Excavation height H= " & m & ", Surface ELtop: = " & SDi & ", Excavation ELexc: " & Math.Round(Di, 3) & vbCrLf
        STR = STR & APPR & "Total vertical stress at excavation svtBOT = " & Math.Round(ApR2, 3) & MyI.UnitS & vbCrLf
        STR = STR & APPR & "Effective vertical stress at excavation sveBOT = " & Math.Round(ExcavationSvTotal, 3) & MyI.UnitS

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
        MyXML.Add_SimpleText("AASHTO GUIDE DESIGN SPEC. FOR TEMPORARY WORKS 2nd Edition, selected for driving earth pressures, stage: " & ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " & Math.Round(m, 3) & ", Surface ELtop: = " & Math.Round(SDi, 3) & ", Excavation ELexc: " & Math.Round(Di, 3))
        MyXML.Add_SimpleEqual("Total vertical stress " & Mod_Math.GREEK_Sigma, "vt.Bot", Math.Round(ApR2, 3), MyI.UnitS & " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " & Mod_Math.GREEK_Sigma, "ve.Bot", Math.Round(ExcavationSvTotal, 3), MyI.UnitS & " at excavation level.")
        ' Gives m1 as the top support elevation and m2 as the bottom support elevation, and sets
        ' SPi for the branch below. Di and SDi bound the search between excavation and surface.
        GetTopBottomSupportElevations(SP, MyN, Windex, m1, m2, Di, SDi, SPi)

        TRAP1 = True
        Try
            ' H1 = surface minus top support and Hn = bottom support minus excavation, both as
            ' percentages of H. For example SDi=100, m1=98, m2=94, Di=90 and H=10 give k=2, l=4,
            ' y=20% and z=40%.
            k = SDi - m1
            l = m2 - Di
            y = k / m * 100.0
            z = l / m * 100.0
        Catch ex As Exception

        End Try

        ' TRAP1 is cleared for several supports and for no support, so it stays True only in the
        ' single-support case; it is later passed to FHWA_TotalMaxPressure.
        If SPi > 0 Then
            TRAP1 = False
            STR = APPR & "AASHTO Trapezoidal earth pressure distribution for multiple supports is applied." & vbCrLf
            STR = STR & APPR & "Top support elevation ELsp1: " & m1 & ", bottom support elevation ELspn= " & m2 & vbCrLf
            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution for multiple supports is applied.")
            MyXML.Add_SimpleEqual("Top support elevation EL", "sp1", Math.Round(m1, 3), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("Bottom support elevation EL", "spn", Math.Round(m2, 3), P3.GeneralInfo.UnitL)
        ElseIf SPi = 0 Then
            STR = APPR & "AASHTO Trapezoidal earth pressure distribution for one support is applied." & vbCrLf
            STR = STR & APPR & "Support elevation ELsp1: " & m1 & vbCrLf
            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution for one supports is applied.")
            MyXML.Add_SimpleEqual("Support elevation EL", "sp1", Math.Round(m1, 3), P3.GeneralInfo.UnitL)
        Else
            MyXML.Add_SimpleText("AASHTO Trapezoidal earth pressure distribution is assumed by user.")
            MyXML.Add_SimpleText("AASHTO approach though is not applicable because no support is active above excavation level.")
            MyXML.Add_SimpleText("Active or other method pressures to be used.")
            TRAP1 = False
            ' With no support above excavation, no apparent pressures are built. The stage keeps
            ' plain active pressures, recalculated with optional wall friction, or is left
            ' untouched when SkipKaCalcs is True.
            If SkipKaCalcs = True Then Exit Sub
            Drive_Ka(MyN, MyW, i2)
            If ST.UseWallFRA = True Then
                STR = STR & ", with active wall friction"
                MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                Drive_ReCALC_WallFriction(MyN, i2, MyW, ST, MyPath, APPR, False, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            End If
            Exit Sub
        End If
        ' From here on the routine runs only when at least one support is above excavation (SPi >=
        ' 0).
        STR = STR & APPR & "H1= ELtop - ELsp1= " & k & ", Hn= ELspn - ELexc = " & l & vbCrLf
        STR = STR & APPR & "HPtr(%)= H1/H = " & Math.Round(y, 3) & ", HptrB (%)= Hn/H = " & Math.Round(z, 3) & vbCrLf

        MyXML.Add_TwoParameterSubtract("Top height H", "1", "EL", "top.Surface", "EL", "sp1", Math.Round(k, 3), MyI.unitL)
        MyXML.Add_TwoParameterSubtract("Bottom height H", "n", "EL", "bot.support", "EL", "excavation", Math.Round(l, 3), MyI.unitL)

        MyXML.Add_TwoParameterFraction("Top height percentage HP", "trT", "H", "1", "H", "", Math.Round(y, 3), "% for trapezoidal pressure distribution.")
        MyXML.Add_TwoParameterFraction("Bottom height percentage HP", "trB", "H", "n", "H", "", Math.Round(z, 3), "% for trapezoidal pressure distribution.")

        ' Both branches only report the factor; it is applied later to clay pressures and
        ' equivalent Ka values.
        If PressureIncreaseFactor <> 1.0 And UseSingleAlpha = True Then
            MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1", "", "sin(" & Mod_Math.GREEK_ALPHA & ")", "", Math.Round(PressureIncreaseFactor, 3), " (approximate factor)")
        ElseIf UseSingleAlpha = False And PressureIncreaseFactor <> 1.0 Then
            MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "", Math.Round(PressureIncreaseFactor, 3), " (approximation)", Math.Round(Ap, 3), 1.0, 1.0, Math.Round(Ar, 3))
            MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
        End If


        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
        ' m1 and m2 are reused here. From now on they hold the cohesion and friction of the J-end
        ' spring at the top row jj, not support elevations, while k and l keep the support
        ' heights.
        OBLIQUE = True
        If i2 <= 0 Then
            qMax = MyW.SpLJ(jj).Fr(MyN)
            qS = MyW.SpLJ(jj).c(MyN)
            m2 = qMax
            m1 = qS
            ' Rows jj to ii-1 are compared with the top row. Any change in friction or cohesion
            ' marks the profile as stratified and ends the scan early. For example, friction 0.5,
            ' 0.5, 0.6 makes OBLIQUE False at the third row.
            For i = jj To ii - 1
                If MyW.SpLJ(i).Fr(MyN) <> qMax Then
                    OBLIQUE = False
                    Exit For
                End If
                If MyW.SpLJ(i).c(MyN) <> qS Then
                    OBLIQUE = False
                    Exit For
                End If
            Next
        Else
            qMax = MyW.SpRJ(jj).Fr(MyN)
            qS = MyW.SpRJ(jj).c(MyN)
            m2 = qMax
            m1 = qS
            For i = jj To ii - 1
                If MyW.SpRJ(i).Fr(MyN) <> qMax Then
                    OBLIQUE = False
                    Exit For
                End If
                If MyW.SpRJ(i).c(MyN) <> qS Then
                    OBLIQUE = False
                    Exit For
                End If
            Next
        End If
        If OBLIQUE = True Then
            STR = APPR & "AASHTO solution will be applied for one layer above excavation"
            MyXML.Add_SimpleText("AASHTO solution with one layer above excavation is applied:")
        Else
            STR = APPR & "AASHTO solution will be applied with recommendations for stratified soil layers (multiple layers)"
            MyXML.Add_SimpleText("AASHTO solution for stratified soil layers (more than one soil layer) is applied:")
        End If

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

        ' -1 is a placeholder only; the Try either computes a stability number or falls back to 5.
        BasalNs = -1.0
        Try
            ' Besides the safety factor, this call fills v, which is read afterwards as the depth
            ' to the firm base layer in the Henkel term.
            BasalFS = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, v, UseCustomLineMode, STR, APPR, True, MyXML, MyWinst, P3, Windex)

            MyXML.Add_SimpleEqual("FS", "basal", Math.Round(BasalFS, 3), " basal stability safety factor")
            STR = APPR & "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " & Math.Round(v, 3) & MyI.UnitL & vbCrLf
            MyXML.Add_SimpleEqual("d", "base", Math.Round(v, 3), MyI.UnitL & " depth to base rock or other firm layer to bottom of model.")
            ' Back-calculating the base shear strength from FS = 5.7 Su / σvt makes the stability
            ' number simply 5.7 / FS when ApR2 is non-zero. For example, FS=1.2 gives Ns ≈ 4.75
            ' and FS=0.9 gives Ns ≈ 6.33.
            u = BasalFS * ApR2 / 5.7
            BasalNs = ApR2 / u
            STR = STR & APPR & "FS basal = " & Math.Round(BasalFS, 3) & ", SuBase(average)= FS Basal x svtBot/ 5.7 = " & Math.Round(u, 3) & MyI.UnitS & vbCrLf
            STR = STR & APPR & "NsIndex = svtBOT / SuBase = " & Math.Round(BasalNs)
            MyXML.Add_FractionTwoByOne("Average base undrained shear strength S", "u.Base", "FS", "basal", "", GREEK_Sigma, "vt.Bot", "", "5.7", "", "", Math.Round(u, 3), MyI.UnitS)
            MyXML.Add_TwoParameterFraction("Stability number (index) N", "sIndex", GREEK_Sigma, "vt.Bot", "S", "u.Base", Math.Round(BasalNs, 3), " per FHWA.")
        Catch ex As Exception
            ' The fallback value 5 lies in the 4-to-6 band, so a failed basal check still triggers
            ' the modified soft-clay pressures when cohesion is present.
            STR = APPR & "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
            BasalNs = 5.0
            MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex", "5", " error in FSbasal or FSbasal not applicable.")
        End Try

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

        '- sets temporary values for refining process below
        mB = 1.0

        ' Active pressures on side i2 are rebuilt before any apparent pressure is derived, because
        ' the branches below read the spring Sa values and integrate them.
        If SkipKaCalcs = False Then
            STR = APPR & "AASHTO: Recalculate active earth pressures"
            MyXML.Add_SimpleText("Recalculate active earth pressures.")
            Drive_Ka(MyN, MyW, i2)
            If ST.UseWallFRA = True Then
                STR = STR & ", with active wall friction"
                MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                Drive_ReCALC_WallFriction(MyN, i2, MyW, ST, MyPath, APPR, False, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            End If
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
        End If

        ' Applies the Ka changes to the wall springs with a factor of 1.0, so the springs match
        ' the recalculated active pressures before the minimum checks.
        MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, True, MyWinst, 1.0)

        'get the minimum active pressures for each excavation level
        ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, i2, ST, DS, Windex, -1)

        'gets min resultant forces at springs -after min active pressures have been checked-
        ST.MinPressureOpts.SetSpringMinR(MyW, MyN, i2, ST, DS, Windex)

        ' When Drive_KaTrap_UseHdefinition is True this whole block is skipped. The final
        ' FHWA_DistributePressures then receives Pmax at its Double default of 0, with k and l
        ' still the support heights.
        If ST.Drive_KaTrap_UseHdefinition = False Then
            If OBLIQUE = True Then

                ' Uniform layer with friction but no cohesion. The apparent pressure comes from
                ' the active spring pressure at the excavation row ii on the chosen side.
                If m1 = 0 And m2 > 0 Then
                    'soil strength is frictional only (no clay)
                    If i2 <= 0 Then
                        Pmax = MyW.SpLI(ii).Sa(MyN)
                    Else
                        Pmax = MyW.SpRI(ii).Sa(MyN)
                    End If
                    ' Triangular resultant, used here only for the report. For example, Sa=30 and
                    ' H=10 give 150.
                    FhTotal = Pmax * m / 2.0

                    STR = STR & APPR & "    Total horizontal load= qMax1 x H / 2= " & Math.Round(FhTotal, 3)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                    STR = APPR & "Active pressure at excavation (one layer with only friction) sh.active1= " & Math.Round(Pmax / ST.Drive_Ka_Mult, 3) & MyI.UnitS & vbCrLf
                    STR = STR & APPR & "    qMax1 = sh.active1 = " & Math.Round(Pmax, 3) & ", qMax = " & Math.Round(Pmax, 3) & MyI.UnitS & vbCrLf

                    MyXML.Add_SimpleEqual("Active pressure at excavation " & Mod_Math.GREEK_Sigma, "h.active", Math.Round(Pmax, 3), MyI.UnitS & " (El. " & Math.Round(MyW.RES.EL(ii), 3) & MyI.UnitL & ")")
                    MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", Math.Round(FhTotal, MyI.RoundF + 1), MyI.UnitF)
                    If SPi = 0 Then
                        MyXML.Add_SimpleEqual("Max apparent pressure set to active q", "max", Math.Round(Pmax, 3), MyI.UnitS & " for one support.")
                    ElseIf SPi >= 1 Then
                        ' Scales the excavation pressure to the trapezoid used for several
                        ' supports. For example, H=10, H1=2 and Hn=2 give a denominator of 15 - 1
                        ' - 1 = 13, so qmax = Sa × 10/13. With one support, qmax stays equal to
                        ' Sa.
                        Pmax = Pmax * m / (1.5 * m - 0.5 * k - 0.5 * l)
                        MyXML.Add_FractionSimple("q", "max", "H " & GREEK_Sigma, "h.active", "", "", "", "1.5 H - 0.5 H1 - 0.5 Hn", "", "", "", Math.Round(Pmax, 3), MyI.UnitS & " for mult. supports)")
                    End If

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
                Else
                    ' Uniform layer with both friction and cohesion. The active pressures are
                    ' raised by 4/3 before the total force is converted to a maximum pressure.
                    If m2 > 0 And m1 > 0 Then
                        'soil has a frictional and cohesive behavior
                        SCALEF = 4.0 / 3.0
                        If i2 <= 0 Then
                            Pmax = SCALEF * MyW.SpLI(ii).Sa(MyN)
                        Else
                            Pmax = SCALEF * MyW.SpRI(ii).Sa(MyN)
                        End If

                        STR = APPR & "Active pressure at excavation (one layer with friction and c') sh.active1= " & Math.Round(Pmax / SCALEF, 3) & MyI.UnitS & vbCrLf
                        STR = STR & APPR & "    qMax1 = sh.active1 x Pressure multiplier= " & Math.Round(Pmax / SCALEF, 3) & " x " & SCALEF & ", qMax = " & Math.Round(Pmax, 3) & MyI.UnitS & vbCrLf

                        FhTotal = Pmax * m / 2.0

                        STR = STR & APPR & "    Total horizontal load= qMax1 x H / 2= " & Math.Round(FhTotal, 3)

                        MyXML.Add_SimpleEqual("Active pressure at excavation " & Mod_Math.GREEK_Sigma, "h.active", Math.Round(Pmax / SCALEF, 3), MyI.UnitS & " (El. " & Math.Round(MyW.RES.EL(ii), 3) & MyI.UnitL & ")")
                        ' The force passed on is the integral of the current active pressures from
                        ' row 0 to ii, times 4/3, and not the triangular estimate in the scratch
                        ' text above.
                        FhTotal = Integrate_ActivePressures(MyW, MyN, 0, ii, i2)
                        MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", Math.Round(FhTotal, MyI.RoundF + 1), MyI.UnitF)
                        MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", Math.Round(SCALEF, 3), " deduced from total thrust equations.")
                        MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "m", "Ka.factor", "F", "h.active", Math.Round(FhTotal * SCALEF, MyI.RoundF + 1), MyI.UnitF)
                        FhTotal = FhTotal * SCALEF

                        ' FHWA_TotalMaxPressure turns the total force into the maximum apparent
                        ' pressure, using H, H1, Hn and TRAP1. This Pmax replaces the 4/3 × Sa
                        ' value.
                        Pmax = FHWA_TotalMaxPressure(FhTotal, TRAP1, m, k, l, STR, MyXML, MyI)
                        STR = APPR & STR

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
                    End If

                    ' Uniform purely cohesive layer. qmax is the clay multiplier times the
                    ' vertical stress at excavation, later scaled by any slope factor.
                    If m2 = 0 And m1 > 0 Then
                        'soil is cohesive (clay)
                        STR = APPR & "Active pressure at excavation (cohesive only, likely clay layer) " & vbCrLf
                        MyXML.Add_SimpleText("Calculate pressure at excavation for solution with single cohesive layer (likely clay):")
                        If i2 <= 0 Then
                            ' For example, mClay=0.4 and a stress of 100 at row ii give qmax=40.
                            Pmax = ST.mClay * MyW.SvL(ii, MyN)
                            STR = STR & APPR & "    qMax1 = mClay x sveBOT (left side)= " & ST.mClay & " x " & Math.Round(MyW.SvL(ii, MyN), 3) & ", qMax = " & Math.Round(Pmax, 3) & MyI.UnitS & vbCrLf
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", Math.Round(Pmax, 3), MyI.UnitS)
                        Else
                            Pmax = ST.mClay * MyW.SvR(ii, MyN)
                            STR = STR & APPR & "    qMax1 = mClay x sveBOT (right side)= " & ST.mClay & " x " & Math.Round(MyW.SvR(ii, MyN), 3) & ", qMax = " & Math.Round(Pmax, 3) & MyI.UnitS & vbCrLf
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", Math.Round(Pmax, 3), MyI.UnitS)
                        End If
                        'sloped ground for cohesive only soil, use the FHWA sloped ground approach
                        If PressureIncreaseFactor <> 1.0 Then
                            Pmax = Pmax * PressureIncreaseFactor
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max.sloped", "m", "slope", "q", "max.horizontal", Math.Round(Pmax, 3), MyI.UnitS & " (approximation).")
                        End If

                        STR = STR & APPR & "Note: qMax may be later modified if NsIndex>4 and NsIndex <=6"


                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
                    End If

                    ' For cohesive layers whose stability number is above 4 and at most 6, this
                    ' block replaces the Pmax from the branches above with one derived from a
                    ' reduced Ka.
                    If BasalNs > 4 And BasalNs <= 6 And m1 > 0 Then

                        MyXML.Add_SimpleText("Stability index is between 4 and 6, modifications to FHWA apparent pressures are applied:")

                        mB = 1.0

                        '- 1 - 4 * Su / Pv
                        apH = 1.0 - 4.0 * m1 / ApR2

                        MyXML.Add_OneParameterMergeTwoParameterFraction("Equivalent K", "a", "1", "", "-", "4 S", "u", GREEK_Sigma, "v.total", Math.Round(apH, 3), "")

                        ' The Ka from 1 - 4 Su/σvt is kept at 0.22 or more. For example, Su=20 and
                        ' σvt=100 give 0.2, which becomes 0.22.
                        If apH < 0.22 Then
                            apH = 0.22
                            MyXML.Add_SimpleEqual("K", "a.min", "0.22", " as set by FHWA GEC7 for Ns between 4 and 6.")
                        End If
                        'set k, l as used in the altered FHWA redistribution process.
                        k = 0.25 * m
                        ' k and l are overwritten to H1 = 0.25H and Hn = 0 for the soft-clay
                        ' diagram. These values reach both FHWA_TotalMaxPressure and the final
                        ' FHWA_DistributePressures.
                        l = 0.0

                        MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                        MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & Math.Round(k, 3), MyI.UnitL)
                        MyXML.Add_SimpleEqual("H", "n", "0H " & Math.Round(l, 3), MyI.UnitL)

                        If PressureIncreaseFactor <> 1.0 Then
                            apH = apH * PressureIncreaseFactor
                            MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", Math.Round(apH, 3), " (approximation).")
                        End If
                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(BasalNs, 3), " typically indicates that basal stability is not an issue.")

                        STR = APPR & "AASHTO: NsIndex = " & Math.Round(BasalNs, 3) & " between 4 and 6, typically indicates that basal stability is not an issue" & vbCrLf
                        STR = STR & APPR & "kA1 = 1 - 4 x Su / svtBOT = 1 - 4 x " & Math.Round(m1, 3) & "/" & Math.Round(ExcavationSvTotal, 3) & " = " & Math.Round(apH, 3) & vbCrLf
                        'Add total load
                        Try
                            ' Total force = 0.875 × Ka × stress × H. For example, Ka=0.22, a
                            ' stress of 80 and H=10 give 154. If anything in this Try throws, Pmax
                            ' keeps its earlier value.
                            FhTotal = 0.875 * apH * ExcavationSvTotal * m 'kA * sveBOT * 0.875 * H
                            STR = STR & APPR & "    Total horizontal load= 0.875 x kA1 x sveBOT x  H= " & Math.Round(FhTotal, 3) & vbCrLf
                            MyXML.Add_TwoParameterMultiply("Total horizontal soil load F", "h.total", "0.875 H K", "a", GREEK_Sigma, "v.total", Math.Round(FhTotal, MyI.RoundF + 1), MyI.UnitF)

                            'get the max pressure from the total load
                            Pmax = FHWA_TotalMaxPressure(FhTotal, TRAP1, m, k, l, STR, MyXML, MyI)
                            STR = APPR & STR

                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)
                        Catch ex1 As Exception

                        End Try
                    End If


                    'If the basal stability number is high, FHWA Equation 12 is used to alter the earth pressures,
                    'k1a=1-4Su/Pv+2(2^0.5)(D/H)(1-5.14Su/Pv)
                    If BasalNs > 6 And m1 > 0 Then
                        ' For cohesive layers with a stability number above 6, the Henkel
                        ' basal-heave form of Ka is used instead, again replacing the earlier
                        ' Pmax.
                        STR = APPR & "AASHTO: NsIndex = " & Math.Round(BasalNs, 3) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf

                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(BasalNs, 3), " greater than 6 indicates that basal stability may be an issue.")

                        Try

                            'set k, l as used in the altered FHWA redistribution process.
                            k = 0.25 * m
                            l = 0.0

                            MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                            MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & Math.Round(k, 3), MyI.UnitL)
                            MyXML.Add_SimpleEqual("H", "n", "0H " & Math.Round(l, 3), MyI.UnitL)

                            'Henkel (FHWA Eq 12 solution)
                            STR = STR & APPR & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                            ' For example, Su=20, σvt=200, d=5, H=10 and SuBase=25 give 1 - 0.4 +
                            ' 2.8284 × 0.5 × (1 - 0.6425) ≈ 1.106.
                            apH = 1.0 - 4.0 * m1 / ApR2 + 2.0 * Math.Sqrt(2.0) * (v / m) * (1.0 - 5.14 * u / ApR2)    ' FHWA Eq. 12

                            Dim txtLines(2) As String
                            txtLines(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 c", "", GREEK_Sigma, "vt.Bot", "")
                            txtLines(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                            txtLines(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                            MyXML.Add_GenericEquations("Equivalent K", "a.horizontal", txtLines, Math.Round(apH, 3), " (Henkel basal mechanism.")

                            If PressureIncreaseFactor <> 1.0 Then
                                apH = apH * PressureIncreaseFactor
                                MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", Math.Round(apH, 3), " (approximation).")
                            End If

                            STR = STR & APPR & "Ka1 = 1 - 4 x " & Math.Round(m1, 3) & " / " & Math.Round(ApR2, 3) & " + 2 x 2^0.5 x (" & Math.Round(v, 3) & "/" & Math.Round(m, 3) & ") x "
                            STR = STR & "(1 - 5.14 x " & Math.Round(u, 3) & "/" & Math.Round(ApR2, 3) & ")"
                            STR = STR & " = " & Math.Round(apH, 3) & vbCrLf

                        Catch ex As Exception
                            ' If computing Ka throws, Ka falls back to 1, so the total force
                            ' becomes 0.875 × stress × H.
                            apH = 1.0
                            STR = STR & APPR & "Likely error with zero total stress at excavation level, use Ka1= 1"
                        End Try

                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                        'Add total load kA x (sveBOT) x 0.875 x H
                        Try
                            ' Same force form as the 4-to-6 band, with the Henkel Ka. If this Try
                            ' throws, Pmax keeps its value from before this block.
                            FhTotal = 0.875 * apH * ExcavationSvTotal * m 'kA * sveBOT * 0.875 * H
                            STR = STR & APPR & "    Total horizontal load= kA1 x sveBOT x  0.875= " & Math.Round(FhTotal, 3) & vbCrLf
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                            'FHWA REDISTRIBUTION
                            'get the max pressure from the total load
                            Pmax = FHWA_TotalMaxPressure(FhTotal, TRAP1, m, k, l, STR, MyXML, MyI)
                            STR = APPR & STR

                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                        Catch ex As Exception

                        End Try
                    End If
                End If

            Else
                'cohesive-frictional soils

                If SPi = 0 Then
                    ' With one support there is no lower support, so the bottom percentage is
                    ' reset to two thirds of the height below the support. For example, H=10 and
                    ' H1=2 give z = 2 × 8 / 30 × 100 ≈ 53.3%.
                    z = 2.0 * (m - k) / (3.0 * m) * 100.0
                End If

                'pressure multiplier kA= 1.3333
                apH = 4.0 / 3.0
                STR = APPR & "AASHTO Pressure multiplier for frictional soils kA= " & apH
                MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", Math.Round(ST.Drive_Ka_Mult, 3), " as deduced from Manual")
                ' Stratified soil with a stability number above 6 is reduced to a single
                ' equivalent undrained strength, so that the Henkel equation can be applied.
                If BasalNs > 6 Then
                    'soil strength applied will be a combined Su + (svEffectiveAverage x tan(phi))
                    Select Case i2
                        Case Is <= 0
                            m1 = 0.0
                            qMax = 0.0
                            ' Averages over rows jj to ii inclusive, so the count is ii-jj+1.
                            ' Friction goes through Math.Tan and is therefore in radians. For
                            ' example, c values 10 and 20 with σv·tanφ values 5 and 15 give 15 +
                            ' 10 = 25.
                            For i = jj To ii
                                m1 = m1 + MyW.SpLJ(i).c(MyN)
                                qMax = qMax + MyW.SvL(i, MyN) * Math.Tan(MyW.SpLJ(i).Fr(MyN))
                            Next
                            m1 = m1 / (ii - jj + 1)
                            qMax = qMax / (ii - jj + 1)
                        Case Is > 0
                            m1 = 0.0
                            qMax = 0.0
                            For i = jj To ii
                                m1 = m1 + MyW.SpRJ(i).c(MyN)
                                qMax = qMax + MyW.SvR(i, MyN) * Math.Tan(MyW.SpRJ(i).Fr(MyN))
                            Next
                            m1 = m1 / (ii - jj + 1)
                            qMax = qMax / (ii - jj + 1)
                    End Select
                    STR = APPR & "AASHTO: NsIndex = " & Math.Round(BasalNs, 3) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf
                    STR = STR & APPR & " To approximate the solution, the program combines the frictional and cohesive resistances into SuAve= Su.temp + Average(SVeffective x tan(Friction) = " & Math.Round(m1, 3) & " + " & Math.Round(qMax, 3) & vbCrLf
                    m1 = m1 + qMax 'SuAverage
                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(BasalNs, 3), " greater than 6 indicates that basal stability may be an issue.")
                    MyXML.Add_SimpleText("With stratified soils, " & GREEK_PHI & " cohesive resistances averaged above the excavation as:")
                    MyXML.Add_ThreeParameterMerge("S", "u.Average", "S", "u", "", "+ Average ", "(", GREEK_Sigma, "v.Eff", "", " ", "tan(" & GREEK_PHI & ")", "", "", ")", Math.Round(m1, 3), MyI.UnitS)
                    STR = STR & APPR & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                    ' Same Henkel form as the uniform clay case, but with the averaged strength in
                    ' place of the layer cohesion.
                    apH = 1.0 - 4.0 * m1 / ApR2 + 2.0 * Math.Sqrt(2.0) * (v / m) * (1.0 - 5.14 * u / ApR2)

                    Dim txtLines(2) As String
                    txtLines(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 S", "u.Average", GREEK_Sigma, "vt.Bot", "")
                    txtLines(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                    txtLines(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                    MyXML.Add_GenericEquations("Equivalent K", "a.eq", txtLines, Math.Round(apH, 3), " FHWA Eq. 12 (Henkel basal mechanism).")

                    STR = STR & APPR & "Ka1 = 1 - 4 x " & Math.Round(m1, 3) & " / " & Math.Round(ApR2, 3) & " + 2 x 2^0.5 x (" & Math.Round(v, 3) & "/" & Math.Round(m, 3) & ") x "
                    STR = STR & "(1 - 5.14 x " & Math.Round(u, 3) & "/" & Math.Round(ApR2, 3) & ")"
                    STR = STR & " = " & Math.Round(apH, 3) & vbCrLf

                    If PressureIncreaseFactor <> 1.0 Then
                        apH = apH * PressureIncreaseFactor
                        MyXML.Add_TwoParameterMultiply("Equivalent K", "a.eq", "m", "slope", "K", "a.eq.horizontal", Math.Round(apH, 3), " (approximation).")
                    End If

                    ' Here the total force uses a triangular 0.5 factor instead of the 0.875 used
                    ' for the uniform layer. This branch then distributes the pressure itself and
                    ' exits at the end of the stratified block.
                    FhTotal = 0.5 * apH * ExcavationSvTotal * m
                    MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "0.5 H K", "a.eq", GREEK_Sigma, "vEff.bot", Math.Round(FhTotal, MyI.RoundF + 1), MyI.UnitF)
                    STR = STR & APPR & "    Total horizontal load= kA1 x sveBOT x  H / 2= " & Math.Round(FhTotal, 3) & vbCrLf

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                    Pmax = FHWA_TotalMaxPressure(FhTotal, TRAP1, m, k, l, STR, MyXML, MyI)
                    STR = APPR & STR

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                    FHWA_DistributePressures(SPi, MyW, MyN, Pmax, i2, jj, ii, k, m, l, ST.Use50PerCentLimitStiffProfiles)

                Else

                    ' Stratified soil with a stability number of 6 or less takes the trapezoidal
                    ' active-times-factor route instead of a single qmax.
                    STR = APPR & "FHWA: earth pressures from active x factor, with top triangular portion= " & Math.Round(y, 3) & "% of H , bottom triangular portion= " & Math.Round(z, 3) & "% of H, and factor kA=" & Math.Round(apH, 3)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                    MyXML.Add_SimpleEqual("Stability index number N", "sIndex", Math.Round(BasalNs, 3), " smaller than 6 indicates that basal stability should not be an issue.")

                    ' The report shows y/150 × H, which equals two thirds of y% of H. For example,
                    ' y=20 and H=10 give about 1.33.
                    MyXML.Add_SimpleEqual("Top triangular portion percentage H", "tr.top", "0.666 Htop= " & Math.Round(y / 150.0 * m), MyI.UnitL)
                    MyXML.Add_SimpleEqual("Bottom triangular portion percentage H", "tr.bot", "0.666 Htop= " & Math.Round(z / 150.0 * m), MyI.UnitL)

                    ' Builds the trapezoid from the active pressures with multiplier apH = 4/3.
                    ' The top and bottom triangle percentages are reduced to two thirds of y and
                    ' z.
                    Drive_Ka_Trap(MyN, MyW, i2, apH, y * 2.0 / 3.0, z * 2.0 / 3.0, ST.UseWallFRA, ST, MyB, SL, tempUserCode, SkipKaCalcs, MyPath, APPR, MyXML, DS, Windex, MyWinst, True, P3.Soils)

                    mClay = ST.mClay
                    Dim mtmpB As Double
                    Dim mtmpT As Double

                    ' mtmpB is derived from the top percentage y and mtmpT from the bottom
                    ' percentage z. They are passed to FHWA_SetUndrainedClaysPeck in that order.
                    mtmpB = m * (y / 100.0) * 2.0 / 3.0
                    mtmpT = m * (z / 100.0) * 2.0 / 3.0
                    FHWA_SetUndrainedClaysPeck(MyN, MyW, i2, mClay, ST.Use50PerCentLimitStiffProfiles, MyPath, APPR, UseSingleAlpha, AlphaSur, MyXML, mtmpB, mtmpT, BasalNs, P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)

                    ' This optional step keeps the pressure in the lower band from dropping below
                    ' half of the largest pressure found above excavation.
                    If ST.Use50PerCentLimitStiffProfiles = True Then
                        Dim SMaxR, SaX, lefSaX As Double
                        Select Case i2
                            Case Is <= 0
                                For i = 0 To ii
                                    ' SMaxR starts at the Double default 0 and takes the largest R
                                    ' from both spring ends over rows 0 to ii.
                                    SMaxR = Math.Max(SMaxR, MyW.SpLI(i).R(MyN))
                                    SMaxR = Math.Max(SMaxR, MyW.SpLJ(i).R(MyN))
                                Next
                            Case Is > 0
                                For i = 0 To ii
                                    SMaxR = Math.Max(SMaxR, MyW.SpRI(i).R(MyN))
                                    SMaxR = Math.Max(SMaxR, MyW.SpRJ(i).R(MyN))
                                Next
                        End Select

                        Try
                            lefSaX = 0.5 * SMaxR
                            STR = APPR & "FHWA: User has selected the option not to allow hor. earth pressure smaller than 50% of the max earth pressure below the lowest support." & vbCrLf
                            STR = STR & APPR & "    Pressure increased on lower triangular portion from 50% =  plim= " & Math.Round(lefSaX, 3) & " to max at excavation."

                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(STR)

                            'increase slope of distribution from existing value to max at excavation
                            SaX = SMaxR / (z * m / 100.0)
                            'lower elevation at which the distribution of earth pressure above the excavation changes
                            m1 = MyW.RES.EL(ii) + 0.5 * z * m / 100.0
                            ' SPi is reused as the row index; its support meaning is no longer
                            ' needed because the routine exits after this block. Rows below m1
                            ' with R under half the maximum are lifted along a line from that half
                            ' value. For example, SMaxR=30, z=20 and H=10 give a slope of 15 and
                            ' m1 = EL(ii)+1, so a row 0.5 above excavation becomes 15 + 15 × 0.5 =
                            ' 22.5.
                            For SPi = 0 To ii - 1
                                If MyW.RES.EL(SPi) < m1 Then
                                    Select Case i2
                                        Case Is <= 0
                                            If MyW.SpLI(SPi).R(MyN) < lefSaX Then
                                                MyW.SpLI(SPi).R(MyN) = lefSaX + SaX * (m1 - MyW.RES.EL(SPi))
                                                MyW.SpLJ(SPi).R(MyN) = MyW.SpLI(SPi).R(MyN)
                                            End If
                                        Case Is > 0
                                            If MyW.SpRI(SPi).R(MyN) < lefSaX Then
                                                MyW.SpRI(SPi).R(MyN) = lefSaX + SaX * (m1 - MyW.RES.EL(SPi))
                                                MyW.SpRJ(SPi).R(MyN) = MyW.SpRI(SPi).R(MyN)
                                            End If
                                    End Select
                                End If
                            Next
                            'set max soil earth pressure at excavation
                            SPi = ii
                            ' Only the I-end spring at the excavation row is set back to the
                            ' maximum; the J end keeps its value.
                            Select Case i2
                                Case Is <= 0
                                    MyW.SpLI(SPi).R(MyN) = SMaxR 'set the pressure at excavation to the old max value.
                                Case Is > 0
                                    MyW.SpRI(SPi).R(MyN) = SMaxR 'set the pressure at excavation to the old max value.
                            End Select
                        Catch ex As Exception
                        End Try

                    End If
                End If

                ' Every stratified case ends here, so the final distribution below is reached only
                ' by uniform-layer cases or when Drive_KaTrap_UseHdefinition is True.
                Exit Sub
            End If
        End If

        ' Spreads Pmax over rows jj to ii on side i2, using whatever H1 and Hn (k and l) the
        ' chosen branch left. Both the soft-clay bands and the single-support case change these
        ' values.
        FHWA_DistributePressures(SPi, MyW, MyN, Pmax, i2, jj, ii, k, m, l, ST.Use50PerCentLimitStiffProfiles)

    End Sub

End Module
