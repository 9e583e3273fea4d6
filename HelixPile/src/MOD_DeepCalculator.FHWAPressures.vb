' Computes apparent earth pressures on the driving side of a braced excavation wall for one stage,
' and writes each step both to a scratch log and to an XML calculation report. FHWA_PRESSURES
' first fixes the excavation level, the driving side and a slope factor. It then reads support
' elevations to size the top and bottom triangles of a trapezoid, checks whether the soil above
' subgrade has a single friction and cohesion pair, and turns a basal safety factor into a
' stability number. After active pressures and wall springs are refreshed, the soil type and the
' stability number choose how the peak pressure Qmax, or a support-based trapezoid, is formed.
' Most paths end by passing Qmax, H1, H and H2 to FHWA_DistributePressures; the layered case with
' a stability number of 6 or less writes its trapezoid itself and returns early.
Imports Microsoft.VisualBasic.FileIO

Imports Word = Microsoft.Office.Interop.Word
Imports ZedGraph

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' MyW is changed in place for load case MyN, both directly in the 50% limit loop and through
    ''' the pressure routines called here. MyN selects the load-case column in every MyW array and
    ''' Windex selects the wall. DrivesB, found inside, picks the left arrays when zero or less and
    ''' the right arrays when positive. AlphaSur goes to Math.Sin, so it is in radians. Every user
    ''' option is read from the stage ST.
    ''' </summary>
    Sub FHWA_PRESSURES(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef SP As List(Of Support), MyB As Boring, ByRef SL As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef Windex As Integer, ByVal SkipKaCalcs As Boolean, ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, ByRef UseSingleAlpha As Boolean, ByRef AlphaSur As Double, ByRef MyDRside As Integer, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim SvtBOT, svAveTop, SvKtop, SvKBOT, svAveBOT, ActS As Double
        Dim WatL, WatR, watA As Double
        Dim dBase As Double 'Distance to base rock or firm layer as taken from boring log.
        Dim Su As Double, SuAverage As Double, SuBase As Double, SuTEMP As Double, SuL2 As Double, TopH As Double, BotH As Double
        Dim KaL, KaR As Double, Ka1 As Double
        Dim ActP As String
        Dim BotEl As Double, TopEl As Double, NsIndex As Double, gMClay As Double, SuGroundwater As Double
        Dim SvtT, SvtB, KaLT, KaLB, KaRT, KaRB As Double, SuL, SuR, tempLayerThickness As Double
        Dim KaTOP, KaBOT, KaRa As Double, SvsUnderExcava, ProjectExcavationLevel As Double
        Dim SingleFR, SingleC As Boolean, PhiP, cp, FSBASAL, AddWaterThrust As Double
        Dim FSbasX As Double
        Dim H, H1, H2, HPtr, HPtrB, SupportTopEL, SupportBottomEL As Double
        Dim TempFHWA As Double
        Dim i As Integer, j As Integer, a As Integer, tx As Integer, DrivesB As Integer
        Dim T As String
        Dim DebugTEXT As String = ""
        Dim OneBasedOnBoringSoilLayers As Boolean

        ' Writes a blank separator line to the scratch log before this stage's block.
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(" ")

        ' tx is set by GetTopBottomSupportElevations and read as a support indicator. Above zero
        ' means several supports, zero means one support, and any other value makes the routine
        ' return right after its report notes.
        tx = -1


        i = 0 'temp variable for soil layer
        j = 0 'temp variable for soil layer
        DrivesB = 0

        ' ActP is two tabs, the indent put in front of every scratch line.
        ActP = vbTab & vbTab
        ' KaTOP is the slope factor m that later multiplies the clay and equivalent-Ka results. It
        ' starts as 1 + sin(AlphaSur): for example 0.1745 rad gives 1.174. Level ground gives
        ' exactly 1, which every later KaTOP <> 1 test treats as no slope correction.
        KaTOP = 1 + Math.Sin(AlphaSur)

        'SET TOP AND EXCAVATION DEPTHS.
        MyXML.Add_SimpleText(" ")
        ' Fills ProjectExcavationLevel, svAveTop, H, DrivesB and the node indexes j and i. Node i
        ' is read as the excavation level, since Sa, Sv and EL are all taken at i. Node j starts
        ' the range scanned for layer properties.
        SetExcavationLevelsAndIndexes(ST, MyW, ProjectExcavationLevel, svAveTop, H, DrivesB, j, i)
        ' A zero side from the call falls back to MyDRside, so any nonzero side found above takes
        ' precedence.
        If DrivesB = 0 Then
            DrivesB = MyDRside
        End If

        ' Effective vertical stress at node i on the driving side. The trapezoid thrusts below
        ' (0.875 or 0.5 x Ka1 x stress x H) use this effective value.
        If DrivesB <= 0 Then
            SvsUnderExcava = MyW.SvL(i, MyN)
        Else
            SvsUnderExcava = MyW.SvR(i, MyN)
        End If
        ' Total vertical stress at node i. It is the denominator of every Su/svt ratio below and
        ' feeds SuBase. A zero here yields infinite ratios rather than an exception, because
        ' Double division does not throw.
        Select Case DrivesB
            Case Is <= 0
                SvtBOT = MyW.SvTL(i, MyN)
            Case Is > 0
                SvtBOT = MyW.SvTR(i, MyN)

        End Select

        ' Without a single slope angle, the 1 + sin value is replaced by a ratio of forces
        ' integrated from node 0 to i: the active wedge force over the Rankine active force, each
        ' plus the same mClay force. For example, 120 over 100 gives KaTOP 1.2. If the Rankine sum
        ' is zero or negative, the 1 + sin value stays.
        If Not UseSingleAlpha Then
            ActS = Integrate_ActivePressures(MyW, MyN, 0, i, DrivesB)
            TempFHWA = IntegrateCalculate_ActiveRankinePressures(MyW, MyN, 0, i, DrivesB)
            Dim TempAmount As Double = Integrate_mClayPressures(MyW, MyN, 0, i, DrivesB, ST.mClay)
            ActS += TempAmount
            TempFHWA += TempAmount

            If TempFHWA > 0 Then KaTOP = ActS / TempFHWA
        End If


        ' T is the scratch message buffer; it is overwritten or appended to before each WriteMSG
        ' call.
        T = ActP + "FHWA (Federal Highway Administration) selected for driving earth pressures" & vbCrLf
        T &= ActP & "Excavation height H= " & CStr(H) & ", Surface ELtop: = " & CStr(svAveTop) & ", Excavation ELexc: " & CStr(Math.Round(ProjectExcavationLevel, 3)) & vbCrLf
        T &= ActP & "Total vertical stress at excavation svtBOT = " & CStr(Math.Round(SvtBOT, 3)) & MyI.UnitS & vbCrLf
        T &= ActP & "Effective vertical stress at excavation sveBOT = " & CStr(Math.Round(SvsUnderExcava, 3)) & MyI.UnitS
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)

        MyXML.Add_SimpleText("FHWA (Federal Highway Administration) selected for driving earth pressures, stage: " & ST.Name)
        MyXML.Add_SimpleText("Excavation height H= " & CStr(Math.Round(H, 3)) & ", Surface ELtop: = " & CStr(Math.Round(svAveTop, 3)) & ", Excavation ELexc: " & CStr(Math.Round(ProjectExcavationLevel, 3)))
        MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", CStr(Math.Round(SvtBOT, 3)), MyI.UnitS & " at excavation level.")
        MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", CStr(Math.Round(SvsUnderExcava, 3)), MyI.UnitS & " at excavation level.")

        'SET SUPPORT ELLEVATIONS AND SELECT PRESSURE DISTRIBUTION.
        GetTopBottomSupportElevations(SP, MyN, Windex, SupportTopEL, SupportBottomEL, ProjectExcavationLevel, Math.Max(svAveTop, ST.WallTopActive), tx)
        ' Stays true only on the one-support path, because the several-support and no-support
        ' paths both set it false. It is then passed to FHWA_TotalMaxPressure.
        OneBasedOnBoringSoilLayers = True

        Try
            ' H1 runs from the surface to the top support and is floored at zero for a support
            ' above grade. H2 runs from the bottom support to subgrade. Both become percentages of
            ' H. Example: surface 100, top support 97, bottom support 90, subgrade 85, H 15 gives
            ' H1 3, H2 5, HPtr 20 and HPtrB 33.3. With H of zero the percentages become infinite
            ' or NaN rather than raising.
            H1 = Math.Max(svAveTop - SupportTopEL, 0)
            H2 = SupportBottomEL - ProjectExcavationLevel
            HPtr = H1 / H * 100
            HPtrB = H2 / H * 100
        Catch ex As Exception
        End Try

        ' Several supports: HPtr and HPtrB both come from the support geometry above, and the
        ' layered branch uses HPtrB unchanged.
        If tx > 0 Then
            OneBasedOnBoringSoilLayers = False
            T = ActP + "FHWA Trapezoidal earth pressure distribution for multiple supports is applied." & vbCrLf
            T &= ActP & "Top support elevation ELsp1: " & CStr(SupportTopEL) & ", bottom support elevation ELspn= " & CStr(SupportBottomEL) & vbCrLf
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution for multiple supports is applied.")
            MyXML.Add_SimpleEqual("Top support elevation EL", "sp1", CStr(Math.Round(SupportTopEL, 3)), DS.ProjectInfo.UnitL)
            MyXML.Add_SimpleEqual("Bottom support elevation EL", "spn", CStr(Math.Round(SupportBottomEL, 3)), DS.ProjectInfo.UnitL)
        ElseIf tx = 0 Then 'only one support
            ' With one support only the top distance is meaningful. The layered branch later
            ' rebuilds HPtrB from the height below that support.
            T = ActP + "FHWA Trapezoidal earth pressure distribution for one support is applied." & vbCrLf
            T &= ActP & "Support elevation ELsp1: " & CStr(SupportTopEL) & vbCrLf
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution for one supports is applied.")
            MyXML.Add_SimpleEqual("Support elevation EL", "sp1", CStr(Math.Round(SupportTopEL, 3)), DS.ProjectInfo.UnitL)
        Else
            ' No support above subgrade: the report says another method must be used. The routine
            ' then returns before the basal check, the Ka recalculation or any pressure
            ' distribution.
            MyXML.Add_SimpleText("FHWA Trapezoidal earth pressure distribution is assumed by user.")
            MyXML.Add_SimpleText("FHWA approach though is not applicable because no support is active above excavation level.")
            MyXML.Add_SimpleText("Active or other method pressures to be used.")
            OneBasedOnBoringSoilLayers = False
            Exit Sub
        End If

        T &= ActP & "H1= ELtop - ELsp1= " & CStr(H1) & ", Hn= ELspn - ELexc = " & CStr(H2) & vbCrLf
        T &= ActP & "HPtr(%)= H1/H = " & CStr(Math.Round(HPtr, 3)) & ", HptrB (%)= Hn/H = " & CStr(Math.Round(HPtrB, 3)) & vbCrLf
        MyXML.Add_TwoParameterSubtract("Top height H", "1", "EL", "top.Surface", "EL", "sp1", CStr(Math.Round(H1, 3)), DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterSubtract("Bottom height H", "n", "EL", "bot.support", "EL", "excavation", CStr(Math.Round(H2, 3)), DS.ProjectInfo.UnitL)
        MyXML.Add_TwoParameterFraction("Top height percentage HP", "trT", "H", "1", "H", "", CStr(Math.Round(HPtr, 3)), "% for trapezoidal pressure distribution.")
        MyXML.Add_TwoParameterFraction("Bottom height percentage HP", "trB", "H", "n", "H", "", CStr(Math.Round(HPtrB, 3)), "% for trapezoidal pressure distribution.")

        'ESTIMATE APPROXIMATE KA AND BASAL HEAVE VALUES

        Dim Qmax As Double
        ' With the H-definition option, the peak pressure is a user coefficient times H; for
        ' example, RM1 2.5 with H 10 gives 25. The soil-based selection further down is skipped,
        ' so this Qmax goes straight to FHWA_DistributePressures.
        If ST.Drive_KaTrap_UseHdefinition Then
            Qmax = H * ST.Drive_TwoStep_RM1
            MyXML.Add_TwoParameterMultiply("Maximum pressure defined from q", "max", "B", "", "H", "exc", CStr(Math.Round(Qmax, 3)), MyI.UnitS, CStr(Math.Round(ST.Drive_TwoStep_RM1, 6)), CStr(Math.Round(H, 3)))
        Else
            ' Only the report is written here, since KaTOP was already settled above. The two
            ' forms record whether it came from the single slope angle or from the force ratio.
            If KaTOP <> 1 And UseSingleAlpha Then
                MyXML.Add_TwoParameterAdd("Pressure factor for slopped ground m", "slope", "1", "", "sin(" & GREEK_ALPHA & ")", "", CStr(Math.Round(KaTOP, 3)), " (approximate factor)")
            ElseIf (Not UseSingleAlpha) And KaTOP <> 1 Then
                MyXML.Add_TwoParameterFractionExtended("Approximate pressure increase factor m", "slope", "F", "h.WedgeAnalysis", "", "F", "h.ActiveRankine", "", CStr(Math.Round(KaTOP, 3)), " (approximation)", Math.Round(ActS, 3), 1, 1, Math.Round(TempFHWA, 3))
                MyXML.Add_SimpleText("Note: m factor calculated from top of wall to excavation subgrade.")
            End If

            ' Writes the support-geometry text gathered in T since the support check.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
        End If

        'SET FR AND C THRESHOLD (IF SINGLE FR AND C THEN USE FHWA METHOD for one layer, else stratified soil layers.
        SingleFR = True
        If DrivesB <= 0 Then
            ' SuTEMP and SuL2 take the friction value at node j, while SuGroundwater and Su take
            ' the cohesion value. SuL2 and Su later choose between the frictional,
            ' frictional-cohesive and cohesive single-layer cases.
            SuTEMP = MyW.SpLJ(j).Fr(MyN) 'AT EXCAVATION LEVEL.
            SuGroundwater = MyW.SpLJ(j).c(MyN)
            SuL2 = SuTEMP
            Su = SuGroundwater
            For a = j To i - 1
                If MyW.SpLJ(a).Fr(MyN) <> SuTEMP Then
                    SingleFR = False
                    Exit For
                End If
                If MyW.SpLJ(a).c(MyN) <> SuGroundwater Then
                    SingleFR = False
                    Exit For
                End If
            Next
        Else
            ' Same scan on the right-side J-end arrays.
            SuTEMP = MyW.SpRJ(j).Fr(MyN) 'AT EXCAVATION LEVEL.
            SuGroundwater = MyW.SpRJ(j).c(MyN)
            SuL2 = SuTEMP
            Su = SuGroundwater
            For a = j To i - 1
                If MyW.SpRJ(a).Fr(MyN) <> SuTEMP Then
                    SingleFR = False
                    Exit For
                End If
                If MyW.SpRJ(a).c(MyN) <> SuGroundwater Then
                    SingleFR = False
                    Exit For
                End If
            Next
        End If

        ' This wording only labels the logs; the branch switch itself is the SingleFR test in the
        ' Qmax selection.
        If SingleFR Then
            T = ActP & "FHWA solution will be applied for one layer above excavation"
            MyXML.Add_SimpleText("FHWA solution with one layer above excavation is applied:")
        Else
            T = ActP & "FHWA solution will be applied with recommendations for stratified soil layers (multiple layers)"
            MyXML.Add_SimpleText("FHWA solution for stratified soil layers (more than one soil layer) is applied:")
        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)

        'check basal heave and fs with safety factors to bottom of wall, only in cases that the wall decouples from soil.
        FSBASAL = -1
        Try
            ' The circular-slope FS is used only when this option is on and the excavation level
            ' is above the active wall bottom. That path also computes dBase with its own call.
            ' Otherwise the basic equations give the FS, with dBase passed into them.
            If ST.FHWA_UseRotationalFS_ForBasal Then
                If ST.GetExcavationLevel - ST.WallBottomActive > 0 Then
                    FSbasX = Calculate_BasalFSIndex_CircularSlope(P3, MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, dBase, UseCustomLineMode, T, ActP, True, MyXML, Windex, False)
                    dBase = Calculate_Dbase(P3, MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, UseCustomLineMode, T, ActP, False, MyXML, Windex)
                    MyXML.Add_SimpleEqual("FS", "basal", CStr(Math.Round(FSbasX, 3)), " basal stability safety factor from circular slope analysis to wall bottom")
                    MyXML.Add_SimpleEqual("D", "base", CStr(Math.Round(dBase, 3)), MyI.UnitL & " depth for basal stability below subgrade")
                Else
                    FSbasX = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, dBase, UseCustomLineMode, T, ActP, True, MyXML, MyWinst, P3, Windex)
                    MyXML.Add_SimpleEqual("FS", "basal", CStr(Math.Round(FSbasX, 3)), " basal stability safety factor from traditional equations ignoring wall embedment")
                End If
            Else
                FSbasX = Calculate_BasalFSIndex_Basic(MyN, MyW, MyB, ST, ST, GWT, MyI, SL, tempUserCode, DS, dBase, UseCustomLineMode, T, ActP, True, MyXML, MyWinst, P3, Windex)
                MyXML.Add_SimpleEqual("FS", "basal", CStr(Math.Round(FSbasX, 3)), " basal stability safety factor from traditional equations ignoring wall embedment")
            End If
            ' Logged after either FS branch; an exception replaces this text with the fallback
            ' message.
            T = ActP & "Depth to base rock layer (or other firm layer ot bottom of model) dBase = " & CStr(Math.Round(dBase, 3)) & MyI.UnitL & vbCrLf
            MyXML.Add_SimpleEqual("d", "base", CStr(Math.Round(dBase, 3)), MyI.UnitL & " depth to base rock or other firm layer to bottom of model.")
            ' Inverts FS = 5.7 x SuBase / svtBOT to get an average base strength, so the stability
            ' number svtBOT / SuBase reduces to 5.7 / FS. Example: FS 1.5 and svtBOT 114 give
            ' SuBase 30 and Ns 3.8. Any FS below 0.95 gives Ns above 6 and selects the base-heave
            ' Ka formula later.
            SuBase = FSbasX * SvtBOT / 5.7
            FSBASAL = SvtBOT / SuBase
            T &= ActP & "FS basal = " & CStr(Math.Round(FSbasX, 3)) & ", SuBase(average)= FS Basal x svtBot/ 5.7 = " & CStr(Math.Round(SuBase, 3)) & MyI.UnitS & vbCrLf
            T &= ActP & "NsIndex = svtBOT / SuBase = " & CStr(Math.Round(FSBASAL))
            MyXML.Add_FractionTwoByOne("Average base undrained shear strength S", "u.Base", "FS", "basal", "", GREEK_Sigma, "vt.Bot", "", "5.7", "", "", CStr(Math.Round(SuBase, 3)), MyI.UnitS)
            MyXML.Add_TwoParameterFraction("Stability number (index) N", "sIndex", GREEK_Sigma, "vt.Bot", "S", "u.Base", CStr(Math.Round(FSBASAL, 3)), " per FHWA.")
        Catch ex As Exception
            ' An exception from the basal routines or from the report calls lands here and sets Ns
            ' to 5, which falls in the 4-to-6 band below. SuBase and dBase keep whatever values
            ' they held at that point.
            T = ActP & "Error in FSbasal or FSbasal not applicable, use NsIndex = 5 "
            FSBASAL = 5
            MyXML.Add_SimpleEqual("Assumed stability index N", "sIndex", "5", " error in FSbasal or FSbasal not applicable.")
        End Try
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)

        ' gMClay starts at 1 and takes ST.mClay only on the layered support-trapezoid path, where
        ' it is passed to FHWA_SetUndrainedClaysPeck.
        gMClay = 1
        ' Active pressures are rebuilt before any Qmax is read, because the single-layer branches
        ' read Sa at node i and integrate active pressures from these arrays. SkipKaCalcs keeps
        ' the existing values.
        If Not SkipKaCalcs Then
            T = ActP & "FHWA: Recalculate active earth pressures"
            MyXML.Add_SimpleText("Recalculate active earth pressures.")
            Drive_Ka(MyN, MyW, DrivesB)
            If ST.UseWallFRA Then
                T &= ", with active wall friction"
                MyXML.Add_SimpleText("Active earth pressures recalculated with wall friction:")
                Drive_ReCALC_WallFriction(MyN, DrivesB, MyW, ST, DebugTEXT, ActP, False, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            End If
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
        End If
        ' These three calls run even when SkipKaCalcs is set, and they come before the Qmax
        ' branches. The Sa values and integrals read below therefore reflect the spring changes
        ' and the minimum active pressure settings.
        MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, SL, DS.ProjectInfo, True, MyWinst, 1)
        ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, DrivesB, ST, DS, Windex, -1)
        ST.MinPressureOpts.SetSpringMinR(MyW, MyN, DrivesB, ST, DS, Windex)

        ' Soil-based selection of Qmax; skipped entirely for the H-definition option, whose Qmax
        ' is already set.
        If ST.Drive_KaTrap_UseHdefinition = False Then
            If SingleFR Then
                ' Purely frictional single layer. Qmax first holds the multiplied active pressure
                ' at subgrade, for the log only. The value actually used comes from
                ' FHWA_TotalMaxPressure applied to the total force.
                If Su = 0 And SuL2 > 0 Then 'frictional soils only.
                    If DrivesB <= 0 Then
                        Qmax = ST.Drive_Ka_Mult * MyW.SpLI(i).Sa(MyN)
                    Else
                        Qmax = ST.Drive_Ka_Mult * MyW.SpRI(i).Sa(MyN)
                    End If
                    T = ActP & "Active pressure at excavation (one layer with only friction) sh.active1= " & CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)) & MyI.UnitS & vbCrLf
                    T &= ActP & "    qMax1 = sh.active1 x Pressure multiplier= " & CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)) & " x " & CStr(ST.Drive_Ka_Mult) & ", qMax = " & CStr(Math.Round(Qmax, 3)) & MyI.UnitS & vbCrLf
                    WatR = Qmax * H / 2 'FOR PRINTING PURPOSES ONLY.
                    T &= ActP & "    Total horizontal load= qMax1 x H / 2= " & CStr(Math.Round(WatR, 3))
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                    'FOR XML
                    MyXML.Add_SimpleEqual("Active pressure at excavation " & GREEK_Sigma, "h.active", CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)), MyI.UnitS & " (El. " & CStr(Math.Round(MyW.RES.EL(i), 3)) & MyI.UnitL & ")")
                    ' The real driving force is the active pressure integrated from node 0 to i,
                    ' multiplied by Drive_Ka_Mult; for example, 100 with a multiplier of 1.2 gives
                    ' 120.
                    WatR = Integrate_ActivePressures(MyW, MyN, 0, i, DrivesB)
                    MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                    MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", CStr(Math.Round(ST.Drive_Ka_Mult, 3)), " user defined value (1.1 to 1.3 recommended range.)")
                    MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "m", "Ka.factor", "F", "h.active", CStr(Math.Round(WatR * ST.Drive_Ka_Mult, MyI.RoundF + 1)), MyI.UnitF)
                    WatR *= ST.Drive_Ka_Mult

                    ' Optional water thrust down to subgrade is added to the soil force before it
                    ' becomes a peak pressure. Its multiplier is Drive_Ka_Mult but never below 1.
                    ' Example: water 30 with multiplier 1.2 gives 120 + 36 = 156, and a multiplier
                    ' of 0.9 would use 1.
                    If ST.FHWA_UseWaterThrustInTrapezoid Then
                        MyXML.Add_SimpleText("Water thrust to trapezoidal force redistribution per user selection.")
                        MyXML.Add_SimpleText("While this method is suggested in CALTRANS, it is not consistent with recommendations by Peck.")
                        Dim tempWatR As Double = WaterThrustToExcavationSubgrade(MyN, DrivesB, ST, MyW)
                        MyXML.Add_SimpleEqual("F", "h.water1", CStr(Math.Round(tempWatR, MyI.RoundF + 1)), MyI.UnitF & " water force on driving side above excavation")
                        Dim WatMult As Double = 1
                        If ST.FHWA_MultiplyWaterByKaMult Then
                            WatMult = Math.Max(ST.Drive_Ka_Mult, 1)
                            MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures from Ka.mult")
                        Else
                            MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures")
                        End If
                        WatR += tempWatR * WatMult
                        MyXML.Add_TwoParameterAdd("Total driving soil force F", "h.total", "F", "h.total", "mw F", "h.water1", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                    End If

                    ' Converts the total force into the trapezoid's peak pressure from H, H1 and
                    ' H2. The indent is added to T afterwards, and T is then logged.
                    Qmax = FHWA_TotalMaxPressure(WatR, OneBasedOnBoringSoilLayers, H, H1, H2, T, MyXML, MyI)
                    T = ActP & T
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                Else
                    ' Frictional-cohesive single layer: the force route is the same as the
                    ' frictional case. Because Su is positive, the stability-number blocks below
                    ' can still overwrite Qmax, H1 and H2.
                    If SuL2 > 0 And Su > 0 Then 'friction and cohesion.
                        If DrivesB <= 0 Then
                            Qmax = ST.Drive_Ka_Mult * MyW.SpLI(i).Sa(MyN)
                        Else
                            Qmax = ST.Drive_Ka_Mult * MyW.SpRI(i).Sa(MyN)
                        End If
                        T = ActP & "Active pressure at excavation (one layer with friction and c') sh.active1= " & CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)) & MyI.UnitS & vbCrLf
                        T &= ActP & "    qMax1 = sh.active1 x Pressure multiplier= " & CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)) & " x " & CStr(ST.Drive_Ka_Mult) & ", qMax = " & CStr(Math.Round(Qmax, 3)) & MyI.UnitS & vbCrLf
                        WatR = Qmax * H / 2 'FOR PRINTING PURPOSES ONLY.
                        T &= ActP & "    Total horizontal load= qMax1 x H / 2= " & CStr(Math.Round(WatR, 3))
                        'FOR XML
                        MyXML.Add_SimpleEqual("Active pressure at excavation " & GREEK_Sigma, "h.active", CStr(Math.Round(Qmax / ST.Drive_Ka_Mult, 3)), MyI.UnitS & " (El. " & CStr(Math.Round(MyW.RES.EL(i), 3)) & MyI.UnitL & ")")
                        WatR = Integrate_ActivePressures(MyW, MyN, 0, i, DrivesB)
                        MyXML.Add_SimpleEqual("Total horizontal active soil force F", "h.active", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                        MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", CStr(Math.Round(ST.Drive_Ka_Mult, 3)), " user defined value (1.1 to 1.3 recommended range.)")
                        MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "m", "Ka.factor", "F", "h.active", CStr(Math.Round(WatR * ST.Drive_Ka_Mult, MyI.RoundF + 1)), MyI.UnitF)
                        WatR *= ST.Drive_Ka_Mult

                        If ST.FHWA_UseWaterThrustInTrapezoid Then
                            MyXML.Add_SimpleText("Water thrust to trapezoidal force redistribution per user selection.")
                            MyXML.Add_SimpleText("While this method is suggested in CALTRANS, it is not consistent with recommendations by Peck.")
                            Dim tempWatR As Double = WaterThrustToExcavationSubgrade(MyN, DrivesB, ST, MyW)
                            MyXML.Add_SimpleEqual("F", "h.water1", CStr(Math.Round(tempWatR, MyI.RoundF + 1)), MyI.UnitF & " water force on driving side above excavation")
                            Dim WatMult As Double = 1
                            If ST.FHWA_MultiplyWaterByKaMult Then
                                WatMult = Math.Max(ST.Drive_Ka_Mult, 1)
                                MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures from Ka.mult")
                            Else
                                MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures")
                            End If
                            WatR += tempWatR * WatMult
                            MyXML.Add_TwoParameterAdd("Total driving soil force F", "h.total", "F", "h.total", "mw F", "h.water1", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                        End If

                        Qmax = FHWA_TotalMaxPressure(WatR, OneBasedOnBoringSoilLayers, H, H1, H2, T, MyXML, MyI)
                        T = ActP & T
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                    End If

                    ' Cohesive single layer: Qmax is mClay times the effective vertical stress at
                    ' subgrade, for example 0.4 x 100 = 40, then times the slope factor (1.1 gives
                    ' 44). This Qmax skips FHWA_TotalMaxPressure, and a stability-number block
                    ' below replaces it when one applies. When friction and cohesion are both
                    ' zero, no branch sets Qmax, so it stays at its initial 0.
                    If SuL2 = 0 And Su > 0 Then
                        T = ActP & "Active pressure at excavation (cohesive only, likely clay layer) " & vbCrLf
                        MyXML.Add_SimpleText("Calculate pressure at excavation for solution with single cohesive layer (likely clay):")
                        If DrivesB <= 0 Then
                            Qmax = ST.mClay * MyW.SvL(i, MyN)
                            T &= ActP & "    qMax1 = mClay x sveBOT (left side)= " & CStr(ST.mClay) & " x " & CStr(Math.Round(MyW.SvL(i, MyN), 3)) & ", qMax = " & CStr(Math.Round(Qmax, 3)) & MyI.UnitS & vbCrLf
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", CStr(Math.Round(Qmax, 3)), DS.ProjectInfo.UnitS)
                        Else
                            Qmax = ST.mClay * MyW.SvR(i, MyN)
                            T &= ActP & "    qMax1 = mClay x sveBOT (right side)= " & CStr(ST.mClay) & " x " & CStr(Math.Round(MyW.SvR(i, MyN), 3)) & ", qMax = " & CStr(Math.Round(Qmax, 3)) & MyI.UnitS & vbCrLf
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max", "m", "clay", GREEK_Sigma, "v.eff", CStr(Math.Round(Qmax, 3)), DS.ProjectInfo.UnitS)
                        End If
                        If KaTOP <> 1 Then
                            Qmax *= KaTOP
                            MyXML.Add_TwoParameterMultiply("Max. soil apparent pressure q", "max.sloped", "m", "slope", "q", "max.horizontal", CStr(Math.Round(Qmax, 3)), DS.ProjectInfo.UnitS & " (approximation).")
                        End If
                        T &= ActP & "Note: qMax may be later modified if NsIndex>4 and NsIndex <=6"
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                    End If

                    ' Soft-clay adjustment for 4 < Ns <= 6. It needs positive cohesion, so it
                    ' never applies to a purely frictional layer but does apply to a
                    ' frictional-cohesive one.
                    If FSBASAL > 4 And FSBASAL <= 6 And Su > 0 Then 'guidelines to modify pressures, soft clay trapezoid as suggested by Peck.

                        MyXML.Add_SimpleText("Stability index is between 4 and 6, modifications to FHWA apparent pressures are applied:")

                        gMClay = 1
                        ' Equivalent Ka from cohesion and total stress, floored at 0.22 before the
                        ' slope factor is applied. Example: Su 20 and svtBOT 100 give 0.2, which
                        ' is raised to 0.22; with KaTOP 1.2 it becomes 0.264.
                        Ka1 = 1 - 4 * Su / SvtBOT
                        MyXML.Add_OneParameterMergeTwoParameterFraction("Equivalent K", "a", "1", "", "-", "4 S", "u", GREEK_Sigma, "v.total", CStr(Math.Round(Ka1, 3)), "")
                        If Ka1 < 0.22 Then
                            Ka1 = 0.22
                            MyXML.Add_SimpleEqual("K", "a.min", "0.22", " as set by FHWA GEC7 for Ns between 4 and 6.")
                        End If
                        ' The soft-clay diagram replaces the support-based heights with a top
                        ' triangle over a quarter of H and no bottom triangle.
                        ' FHWA_TotalMaxPressure and the final distribution then use these values.
                        H1 = 0.25 * H
                        H2 = 0
                        MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                        MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & CStr(Math.Round(H1, 3)), MyI.UnitL)
                        MyXML.Add_SimpleEqual("H", "n", "0H " & CStr(Math.Round(H2, 3)), MyI.UnitL)
                        If KaTOP <> 1 Then
                            Ka1 *= KaTOP
                            MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", CStr(Math.Round(Ka1, 3)), " (approximation).")
                        End If

                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", CStr(Math.Round(FSBASAL, 3)), " typically indicates that basal stability is not an issue.")
                        T = ActP & "FHWA: NsIndex = " & CStr(Math.Round(FSBASAL, 3)) & " between 4 and 6, typically indicates that basal stability is not an issue" & vbCrLf
                        T &= ActP & "kA1 = 1 - 4 x Su / svtBOT = 1 - 4 x " & CStr(Math.Round(Su, 3)) & "/" & CStr(Math.Round(SvtBOT, 3)) & " = " & CStr(Math.Round(Ka1, 3)) & vbCrLf
                        Try
                            ' 0.875 H is the area of this trapezoid per unit peak, (H + 0.75 H) /
                            ' 2. Example: Ka1 0.22, effective stress 80 and H 10 give 154.
                            WatR = 0.875 * Ka1 * SvsUnderExcava * H 'trapezoidal average for Peck method.
                            T &= ActP & "    Total horizontal load= 0.875 x kA1 x sveBOT x  H= " & CStr(Math.Round(WatR, 3)) & vbCrLf
                            MyXML.Add_SimpleText("Calculate total thrust from Peck soft clay diagram trapezoid, 0.875 is equal to 0.5 (H + 0.75H)")
                            MyXML.Add_TwoParameterMultiply("Total horizontal soil load F", "h.total", "0.875 H K", "a", GREEK_Sigma, "v.total", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                            If ST.FHWA_UseWaterThrustInTrapezoid Then
                                MyXML.Add_SimpleText("Water thrust to trapezoidal force redistribution per user selection.")
                                MyXML.Add_SimpleText("While this method is suggested in CALTRANS, it is not consistent with recommendations by Peck.")
                                Dim tempWatR As Double = WaterThrustToExcavationSubgrade(MyN, DrivesB, ST, MyW)
                                MyXML.Add_SimpleEqual("F", "h.water1", CStr(Math.Round(tempWatR, MyI.RoundF + 1)), MyI.UnitF & " water force on driving side above excavation")
                                Dim WatMult As Double = 1
                                If ST.FHWA_MultiplyWaterByKaMult Then
                                    WatMult = Math.Max(ST.Drive_Ka_Mult, 1)
                                    MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures from Ka.mult")
                                Else
                                    MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures")
                                End If
                                WatR += tempWatR * WatMult
                                MyXML.Add_TwoParameterAdd("Total driving soil force F", "h.total", "F", "h.total", "mw F", "h.water1", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                            End If
                            Qmax = FHWA_TotalMaxPressure(WatR, OneBasedOnBoringSoilLayers, H, H1, H2, T, MyXML, MyI)
                            T = ActP & T
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                        Catch ex As Exception

                        End Try
                    End If

                    ' Ns above 6 with cohesion uses the base-heave form of Ka. This block and the
                    ' 4-to-6 block test FSBASAL in disjoint ranges, so at most one of them runs.
                    If FSBASAL > 6 And Su > 0 Then  'Henkel basal mechanism.
                        T = ActP & "FHWA: NsIndex = " & CStr(Math.Round(FSBASAL, 3)) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf
                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", CStr(Math.Round(FSBASAL, 3)), " greater than 6 indicates that basal stability may be an issue.")
                        Try
                            H1 = 0.25 * H
                            H2 = 0
                            MyXML.Add_SimpleText("Soft clay diagram 23.c used according to Terzaghi-Peck")
                            MyXML.Add_SimpleEqual("H", "1", "0.25 H = " & CStr(Math.Round(H1, 3)), MyI.UnitL)
                            MyXML.Add_SimpleEqual("H", "n", "0H " & CStr(Math.Round(H2, 3)), MyI.UnitL)

                            T &= ActP & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                            ' No 0.22 floor applies here. Example: Su 20, svtBOT 200, dBase 5, H
                            ' 10, SuBase 25 give 1 - 0.4 + 1.414 x (1 - 0.6425) = 1.106. The
                            ' second term grows with the depth to the firm layer and shrinks as
                            ' the base strength rises.
                            Ka1 = 1 - 4 * Su / SvtBOT + 2 * Math.Sqrt(2) * (dBase / H) * (1 - 5.14 * SuBase / SvtBOT)
                            ' eqaRef holds three report fragments that Add_GenericEquations joins
                            ' into one displayed equation.
                            Dim eqaRef(2) As String
                            eqaRef(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 c", "", GREEK_Sigma, "vt.Bot", "")
                            eqaRef(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                            eqaRef(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                            MyXML.Add_GenericEquations("Equivalent K", "a.horizontal", eqaRef, CStr(Math.Round(Ka1, 3)), " (Henkel basal mechanism.")

                            If KaTOP <> 1 Then
                                Ka1 *= KaTOP
                                MyXML.Add_TwoParameterMultiply("Equivalent K", "a", "m", "slope", "K", "a.horizontal", CStr(Math.Round(Ka1, 3)), " (approximation).")
                            End If
                            T &= ActP & "Ka1 = 1 - 4 x " & CStr(Math.Round(Su, 3)) & " / " & CStr(Math.Round(SvtBOT, 3)) & " + 2 x 2^0.5 x (" & CStr(Math.Round(dBase, 3)) & "/" & CStr(Math.Round(H, 3)) & ") x "
                            T &= "(1 - 5.14 x " & CStr(Math.Round(SuBase, 3)) & "/" & CStr(Math.Round(SvtBOT, 3)) & ")" & " = " & CStr(Math.Round(Ka1, 3)) & vbCrLf
                        Catch ex As Exception
                            ' On an exception Ka1 falls back to 1, so the thrust below uses the
                            ' full effective stress.
                            Ka1 = 1
                            T &= ActP & "Likely error with zero total stress at excavation level, use Ka1= 1"
                        End Try
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                        Try
                            ' Same trapezoid thrust as the 4-to-6 case, using the base-heave Ka1
                            ' and the quarter-H top triangle set above.
                            WatR = 0.875 * Ka1 * SvsUnderExcava * H 'trapezoidal average for Peck method.
                            T &= ActP & "    Total horizontal load= kA1 x sveBOT x  0.875= " & CStr(Math.Round(WatR, 3)) & vbCrLf
                            MyXML.Add_SimpleText("Calculate total thrust from Peck soft clay diagram trapezoid, 0.875 is equal to 0.5 (H + 0.75H)")
                            MyXML.Add_TwoParameterMultiply("Total horizontal soil load F", "h.total", "0.875 H K", "a", GREEK_Sigma, "v.total", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                            If ST.FHWA_UseWaterThrustInTrapezoid Then
                                MyXML.Add_SimpleText("Water thrust to trapezoidal force redistribution per user selection.")
                                MyXML.Add_SimpleText("While this method is suggested in CALTRANS, it is not consistent with recommendations by Peck.")
                                Dim tempWatR As Double = WaterThrustToExcavationSubgrade(MyN, DrivesB, ST, MyW)
                                MyXML.Add_SimpleEqual("F", "h.water1", CStr(Math.Round(tempWatR, MyI.RoundF + 1)), MyI.UnitF & " water force on driving side above excavation")
                                Dim WatMult As Double = 1
                                If ST.FHWA_MultiplyWaterByKaMult Then
                                    WatMult = Math.Max(ST.Drive_Ka_Mult, 1)
                                    MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures from Ka.mult")
                                Else
                                    MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures")
                                End If
                                WatR += tempWatR * WatMult
                                MyXML.Add_TwoParameterAdd("Total driving soil force F", "h.total", "F", "h.total", "mw F", "h.water1", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                            End If
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                            Qmax = FHWA_TotalMaxPressure(WatR, OneBasedOnBoringSoilLayers, H, H1, H2, T, MyXML, MyI)
                            T = ActP & T
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Else ''''''''''''''''''''''''' stratified soil layer cases.
                ' Layered soil with one support: the bottom percentage becomes two thirds of the
                ' height below the support; for example, H 10 and H1 4 give 40%. With several
                ' supports the geometric HPtrB from above stays.
                If tx = 0 Then
                    HPtrB = 2 * (H - H1) / (3 * H) * 100
                End If
                If Not ST.Drive_KaTrap_UseHdefinition Then
                    ' For layered soil, Ka1 starts as the plain user multiplier. The
                    ' support-trapezoid path passes it to Drive_Ka_Trap as the factor on active
                    ' pressures.
                    Ka1 = ST.Drive_Ka_Mult
                    T = ActP & "FHWA: Pressure multiplier for frictional soils kA= " & CStr(Ka1)
                    MyXML.Add_SimpleEqual("Multiplication factor on active forces m", "Ka.factor", CStr(Math.Round(ST.Drive_Ka_Mult, 3)), " user defined value (1.1 to 1.3 recommended range.)")

                    ' Ns above 6 in layered soil: friction is folded into an equivalent cohesion,
                    ' so the same base-heave Ka formula can be reused.
                    If FSBASAL > 6 Then
                        ' get average su but also the average phi so as to come to a condition equivalent to su / svEff = tanfi
                        If DrivesB <= 0 Then
                            Su = 0
                            SuTEMP = 0
                            ' Averages over the i-j+1 nodes from j to i inclusive, on J ends;
                            ' Math.Tan expects radians. Example: cohesions 10 and 20 average 15,
                            ' and stress x tan(friction) values of 30 and 50 average 40, so Su
                            ' becomes 55.
                            For a = j To i
                                Su += MyW.SpLJ(a).c(MyN)
                                SuTEMP += MyW.SvL(a, MyN) * Math.Tan(MyW.SpLJ(a).Fr(MyN))
                            Next
                            Su /= (i - j + 1)
                            SuTEMP /= (i - j + 1)
                        ElseIf DrivesB > 0 Then
                            Su = 0
                            SuTEMP = 0
                            For a = j To i
                                Su += MyW.SpRJ(a).c(MyN)
                                SuTEMP += MyW.SvR(a, MyN) * Math.Tan(MyW.SpRJ(a).Fr(MyN))
                            Next
                            Su /= (i - j + 1)
                            SuTEMP /= (i - j + 1)
                        End If
                        T = ActP & "FHWA: NsIndex = " & CStr(Math.Round(FSBASAL, 3)) & " > 6, typically indicates that basal stability can be issue. Use Henkel equation for kA (Eq. 12, pg 58 FHWA)." & vbCrLf
                        T &= ActP & " To approximate the solution, the program combines the frictional and cohesive resistances into SuAve= Su.temp + Average(SVeffective x tan(Friction) = " & CStr(Math.Round(Su, 3)) & " + " & CStr(Math.Round(SuTEMP, 3)) & vbCrLf
                        Su = Su + SuTEMP
                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", CStr(Math.Round(FSBASAL, 3)), " greater than 6 indicates that basal stability may be an issue.")
                        MyXML.Add_SimpleText("With stratified soils, " & GREEK_PHI & " cohesive resistances averaged above the excavation as:")
                        MyXML.Add_ThreeParameterMerge("S", "u.Average", "S", "u", "", "+ Average ", "(", GREEK_Sigma, "v.Eff", "", " ", "tan(" & GREEK_PHI & ")", "", "", ")", CStr(Math.Round(Su, 3)), MyI.UnitS)
                        T &= ActP & "kA1 = 1 - 4 x Su / svtBOT + 2 x (2)^0.5 x (Dbase/H) x (1-5.14 x SuBase /svtBOT) " & vbCrLf
                        Ka1 = 1 - 4 * Su / SvtBOT + 2 * Math.Sqrt(2) * (dBase / H) * (1 - 5.14 * SuBase / SvtBOT)
                        Dim eqaRef(2) As String
                        eqaRef(0) = MyXML.Return_OneParameterMergeTwoParameterFraction("", "1", "", "-", "4 S", "u.Average", GREEK_Sigma, "vt.Bot", "")
                        eqaRef(1) = MyXML.Return_TwoParameterFraction("+", "2.8284 D", "base", "H", "")
                        eqaRef(2) = MyXML.Return_OneParameterMergeTwoParameterFraction("(", "1", "", "-", "5.14 S", "u.Base", GREEK_Sigma, "vt.Bot", ")")
                        MyXML.Add_GenericEquations("Equivalent K", "a.eq", eqaRef, CStr(Math.Round(Ka1, 3)), " FHWA Eq. 12 (Henkel basal mechanism).")
                        T &= ActP & "Ka1 = 1 - 4 x " & CStr(Math.Round(Su, 3)) & " / " & CStr(Math.Round(SvtBOT, 3)) & " + 2 x 2^0.5 x (" & CStr(Math.Round(dBase, 3)) & "/" & CStr(Math.Round(H, 3)) & ") x "
                        T &= "(1 - 5.14 x " & CStr(Math.Round(SuBase, 3)) & "/" & CStr(Math.Round(SvtBOT, 3)) & ")" & " = " & CStr(Math.Round(Ka1, 3)) & vbCrLf
                        If KaTOP <> 1 Then
                            Ka1 *= KaTOP
                            MyXML.Add_TwoParameterMultiply("Equivalent K", "a.eq", "m", "slope", "K", "a.eq.horizontal", CStr(Math.Round(Ka1, 3)), " (approximation).")
                        End If
                        'Peck earth pressure for soft to medium clay.
                        WatR = 0.5 * Ka1 * SvsUnderExcava * H
                        ' The force just computed uses 0.5 x Ka1 x effective stress x H, not the
                        ' 0.875 factor of the single-layer paths. H1 and H2 keep their
                        ' support-based values, because this path does not reset them.
                        MyXML.Add_TwoParameterMultiply("Total driving soil force F", "h.total", "0.5 H K", "a.eq", GREEK_Sigma, "vEff.bot", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                        T &= ActP & "    Total horizontal load= kA1 x sveBOT x  H / 2= " & CStr(Math.Round(WatR, 3)) & vbCrLf
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                        If ST.FHWA_UseWaterThrustInTrapezoid Then
                            MyXML.Add_SimpleText("Water thrust to trapezoidal force redistribution per user selection.")
                            MyXML.Add_SimpleText("While this method is suggested in CALTRANS, it is not consistent with recommendations by Peck.")
                            Dim tempWatR As Double = WaterThrustToExcavationSubgrade(MyN, DrivesB, ST, MyW)
                            MyXML.Add_SimpleEqual("F", "h.water1", CStr(Math.Round(tempWatR, MyI.RoundF + 1)), MyI.UnitF & " water force on driving side above excavation")
                            Dim WatMult As Double = 1
                            If ST.FHWA_MultiplyWaterByKaMult Then
                                WatMult = Math.Max(ST.Drive_Ka_Mult, 1)
                                MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures from Ka.mult")
                            Else
                                MyXML.Add_SimpleEqual("m", "w", CStr(Math.Round(WatMult, 3)), " multiplier for water pressures")
                            End If
                            WatR += tempWatR * WatMult
                            MyXML.Add_TwoParameterAdd("Total driving soil force F", "h.total", "F", "h.total", "mw F", "h.water1", CStr(Math.Round(WatR, MyI.RoundF + 1)), MyI.UnitF)
                        End If
                        ' This Qmax goes to the common FHWA_DistributePressures call at the end of
                        ' the routine.
                        Qmax = FHWA_TotalMaxPressure(WatR, OneBasedOnBoringSoilLayers, H, H1, H2, T, MyXML, MyI)
                        T = ActP & T
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                    Else
                        'ACTUAL EARTH PRESSURE DIAGRAM (TRAPEZOIDAL FROM USERS SUPPORT INPUT).
                        T = ActP & "FHWA: earth pressures from active x factor, with top triangular portion= " & CStr(Math.Round(HPtr, 3)) & "% of H , bottom triangular portion= " & CStr(Math.Round(HPtrB, 3)) & "% of H, and factor kA=" & CStr(Math.Round(Ka1, 3))
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                        MyXML.Add_SimpleEqual("Stability index number N", "sIndex", CStr(Math.Round(FSBASAL, 3)), " smaller than 6 indicates that basal stability should not be an issue.")

                        ' The reported heights are two thirds of the percentage heights: HPtr/150
                        ' x H equals (2/3)(HPtr/100)H, so 20% of H 10 gives 1.33 before rounding.
                        MyXML.Add_SimpleEqual("Top triangular portion percentage H", "tr.top", "0.666 Htop= " & CStr(Math.Round(HPtr / 150 * H)), DS.ProjectInfo.UnitL)
                        ' Drive_Ka_Trap takes percentages of H. With several supports the bottom
                        ' one is two thirds of HPtrB, so 33.3% becomes 22.2%. With one support
                        ' HPtrB is passed as is, because it already carries the 2/3 factor.
                        Dim TrTBot As Double = HPtrB * 2 / 3
                        Dim MyHt, MyHb As Double

                        If tx = 0 Then ' one support
                            TrTBot = HPtrB
                            MyHb = 2 * (H - H1) / 3
                            MyXML.Add_SimpleEqual("Bottom triangular portion percentage H", "tr.bot", "0.666 (H-h1)= " & CStr(Math.Round(TrTBot / 100 * H)), DS.ProjectInfo.UnitL)
                        Else
                            MyXML.Add_SimpleEqual("Bottom triangular portion percentage H", "tr.bot", "0.666 (H-h1)= " & CStr(Math.Round(HPtrB / 150 * H)), DS.ProjectInfo.UnitL)

                            MyHb = H * (HPtrB / 100) * 2 / 3
                        End If

                        Drive_Ka_Trap(MyN, MyW, DrivesB, Ka1, HPtr * 2 / 3, TrTBot, ST.UseWallFRA, ST, MyB, SL, tempUserCode, SkipKaCalcs, DebugTEXT, ActP, MyXML, DS, Windex, MyWinst, True, P3.Soils)

                        gMClay = ST.mClay
                        ' Top triangle height in length units, matching the HPtr x 2/3 percentage
                        ' given to Drive_Ka_Trap. MyHb is the matching bottom height.
                        MyHt = H * (HPtr / 100) * 2 / 3
                        ' Runs after Drive_Ka_Trap, so the clay treatment (using mClay, the 50%
                        ' option, the slope data and Ns) acts on the trapezoid pressures just
                        ' written.
                        FHWA_SetUndrainedClaysPeck(MyN, MyW, DrivesB, gMClay, ST.Use50PerCentLimitStiffProfiles, DebugTEXT, ActP, UseSingleAlpha, AlphaSur, MyXML, MyHt, MyHb, FSBASAL, P3.Soils, P3.GeneralInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)


                        ' Optional 50% floor: below the midpoint of the bottom triangle, pressures
                        ' under half the peak are lifted.
                        If ST.Use50PerCentLimitStiffProfiles Then
                            Dim MaxPrs, slopeB, ELrb, tempBrk As Double
                            Select Case DrivesB
                                Case Is <= 0
                                    For a = 0 To i
                                        MaxPrs = Math.Max(MaxPrs, MyW.SpLI(a).R(MyN))
                                        MaxPrs = Math.Max(MaxPrs, MyW.SpLJ(a).R(MyN))
                                    Next
                                Case Is > 0
                                    For a = 0 To i
                                        MaxPrs = Math.Max(MaxPrs, MyW.SpRI(a).R(MyN))
                                        MaxPrs = Math.Max(MaxPrs, MyW.SpRJ(a).R(MyN))
                                    Next
                            End Select
                            Try
                                tempBrk = 0.5 * MaxPrs

                                T = ActP & "FHWA: User has selected the option not to allow hor. earth pressure smaller than 50% of the max earth pressure below the lowest support." & vbCrLf
                                T &= ActP & "    Pressure increased on lower triangular portion from 50% =  plim= " & CStr(Math.Round(tempBrk, 3)) & " to max at excavation."
                                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(T)
                                ' slopeB spreads the peak over the bottom triangle height, and
                                ' ELrb is the midpoint of that triangle above subgrade. Nodes
                                ' below ELrb whose R is under half the peak get half the peak plus
                                ' slopeB times their distance below ELrb. Example: peak 40, HPtrB
                                ' 20%, H 10 give height 2, slopeB 20 and ELrb 1 above subgrade; a
                                ' node 0.5 above subgrade with R 15 becomes 30.
                                slopeB = MaxPrs / (HPtrB * H / 100)
                                ELrb = MyW.RES.EL(i) + 0.5 * HPtrB * H / 100 ' middle of bottom triangular portion.
                                For a = 0 To i - 1 'find elevation of midway between excavation and min pressure.
                                    If MyW.RES.EL(a) < ELrb Then
                                        Select Case DrivesB
                                            Case Is <= 0
                                                If MyW.SpLI(a).R(MyN) < tempBrk Then
                                                    MyW.SpLI(a).R(MyN) = tempBrk + slopeB * (ELrb - MyW.RES.EL(a))
                                                    MyW.SpLJ(a).R(MyN) = MyW.SpLI(a).R(MyN)
                                                End If
                                            Case Is > 0
                                                If MyW.SpRI(a).R(MyN) < tempBrk Then
                                                    MyW.SpRI(a).R(MyN) = tempBrk + slopeB * (ELrb - MyW.RES.EL(a))
                                                    MyW.SpRJ(a).R(MyN) = MyW.SpRI(a).R(MyN)
                                                End If
                                        End Select
                                    End If
                                Next
                                a = i
                                Select Case DrivesB
                                    Case Is <= 0
                                        MyW.SpLI(a).R(MyN) = MaxPrs
                                    Case Is > 0
                                        MyW.SpRI(a).R(MyN) = MaxPrs
                                End Select


                            Catch ex As Exception
                                'error in calculating distributed pressure, do not need to revise Kab etc.
                            End Try
                        End If
                        ' Returning here skips FHWA_DistributePressures, because the trapezoid has
                        ' already been written by Drive_Ka_Trap and the steps above.
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' Shared finish for the H-definition path, the single-layer paths and layered soil with Ns
        ' above 6. It spreads Qmax over the driving side using H1, H and H2, which the soft-clay
        ' paths may have reset to 0.25 H and 0, together with the 50% option.
        FHWA_DistributePressures(tx, MyW, MyN, Qmax, DrivesB, j, i, H1, H, H2, ST.Use50PerCentLimitStiffProfiles)

    End Sub

End Module
