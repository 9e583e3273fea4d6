Partial Module MOD_ProjectManagement

    Public Sub AutoACT_ConstructionTeam(ByRef MyN As Integer, ByRef myW As Wall, ByRef ST As List(Of Stage), ByRef T As ConstructionTeam,
                                         ByRef C As COST, ByRef DR_SIDE As Integer)

        'WALL CREWS
        If MyN = 0 Then
            Set_ACT_WallCrews(T, myW, C, ST)
        End If

        '2. Excavation
        If ST(MyN).Cost_S.Vexc_Soil > 0 Then
            T.Crews(1).SubCrews(0).IsActive(MyN) = True
            For I = 0 To T.Crews(1).SubCrews(0).Crews.GetUpperBound(0)
                T.Crews(1).SubCrews(0).Crews(I).IsActive(MyN) = True
            Next
        End If
        If ST(MyN).Cost_S.Vexc_Rock > 0 Then
            T.Crews(1).SubCrews(1).IsActive(MyN) = True
            For I = 0 To T.Crews(1).SubCrews(1).Crews.GetUpperBound(0)
                T.Crews(1).SubCrews(1).Crews(I).IsActive(MyN) = True
            Next
        End If
        If ST(MyN).Cost_S.Vexc_Back > 0 Then
            T.Crews(1).SubCrews(2).IsActive(MyN) = True
            For I = 0 To T.Crews(1).SubCrews(2).Crews.GetUpperBound(0)
                T.Crews(1).SubCrews(2).Crews(I).IsActive(MyN) = True
            Next
        End If
        If ST(MyN).Cost_S.Vexc_Haul > 0 Then
            T.Crews(1).SubCrews(3).IsActive(MyN) = True
            For I = 0 To T.Crews(1).SubCrews(3).Crews.GetUpperBound(0)
                T.Crews(1).SubCrews(3).Crews(I).IsActive(MyN) = True
            Next
        End If

        '4. Lagging installation
        If MyN = 0 Then
            If ST(MyN).Cost_S.Qtb_Lsoil > 0 Then
                T.Crews(2).SubCrews(0).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(0).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(0).Crews(I).IsActive(MyN) = True
                Next
            End If
            If ST(MyN).Cost_S.Qtb_Lrock > 0 Then
                T.Crews(2).SubCrews(1).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(1).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(1).Crews(I).IsActive(MyN) = True
                Next
            End If
            ' One sub-crew serves both wales and struts.
            If (ST(MyN).Cost_S.Qwales_W > 0) Or (ST(MyN).Cost_S.Qstr_W > 0) Then
                T.Crews(2).SubCrews(2).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(2).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(2).Crews(I).IsActive(MyN) = True
                Next
            End If
            If ST(MyN).Cost_S.Qslab_Vconc > 0 Then
                T.Crews(2).SubCrews(3).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(3).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(3).Crews(I).IsActive(MyN) = True
                Next
            End If
        Else
            'LAGGING INSTALLATION OCCURS ONLY IF LAGGING LENGTH HAS INCREASED VS PREV. STAGE
            If ST(MyN).Cost_S.Qtb_Lsoil > ST(MyN - 1).Cost_S.Qtb_Lsoil Then
                T.Crews(2).SubCrews(0).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(0).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(0).Crews(I).IsActive(MyN) = True
                Next
            End If
            If ST(MyN).Cost_S.Qtb_Lrock > ST(MyN - 1).Cost_S.Qtb_Lrock Then
                T.Crews(2).SubCrews(1).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(1).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(1).Crews(I).IsActive(MyN) = True
                Next
            End If
            If (ST(MyN).Cost_S.Qwales_W > ST(MyN - 1).Cost_S.Qwales_W) Or (ST(MyN).Cost_S.Qstr_W > ST(MyN - 1).Cost_S.Qstr_W) Then
                T.Crews(2).SubCrews(2).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(2).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(2).Crews(I).IsActive(MyN) = True
                Next
            End If
            If ST(MyN).Cost_S.Qslab_Vconc > ST(MyN - 1).Cost_S.Qslab_Vconc Then
                T.Crews(2).SubCrews(3).IsActive(MyN) = True
                For I = 0 To T.Crews(2).SubCrews(3).Crews.GetUpperBound(0)
                    T.Crews(2).SubCrews(3).Crews(I).IsActive(MyN) = True
                Next
            End If
        End If


    End Sub

    Public Sub Set_GeneralCrew_ACT(ByRef GN As GeneralCrew, ByVal MyN As Integer, ByVal VAL As Boolean, ByVal SetSmallCrew As Boolean)

        ' This sets only the sub-crew flags and, optionally, their individual crews. The group's
        ' own IsActive flag is left untouched.
        For A = 0 To GN.SubCrews.GetUpperBound(0)
            GN.SubCrews(A).IsActive(MyN) = VAL
            If SetSmallCrew Then
                For B = 0 To GN.SubCrews(A).Crews.GetUpperBound(0)
                    GN.SubCrews(A).Crews(B).IsActive(MyN) = VAL
                Next
            End If

        Next

    End Sub
    Public Sub Set_SubCrew_ACT(ByRef SB As SubCrew, ByRef MyN As Integer, ByRef VAL As Boolean, ByRef SetAllCrews As Boolean)
        SB.IsActive(MyN) = VAL
        Dim UB As Integer = SB.Crews.GetUpperBound(0)
        If SetAllCrews Then
            For I = 0 To UB
                SB.Crews(I).IsActive(MyN) = VAL
            Next
        End If

    End Sub
    Public Sub Set_ACT_WallCrews(ByRef T As ConstructionTeam, ByRef MyW As Wall, ByRef C As COST, ByRef ST As List(Of Stage))
        Dim WC As Integer
        Dim UseHammer As Boolean
        For I = 0 To ST.Count - 1
            Set_GeneralCrew_ACT(T.Crews(0), I, False, True)
        Next
        '1. MOBILIZE AUGER RIG TO SITE 
        T.Crews(0).IsActive(0) = True

        ' The WallType and SHP_Type combination selects the wall sub-crew index. WallType 4 and 5
        ' share index 6, and index 7 is the extra rock crew. Any other combination leaves WC at 0.
        Select Case MyW.WallType
            Case 0
                Select Case C.C_WALL.SHP_Type
                    Case 0
                        WC = 0  ' ("SOLDIER DRIVE")
                    Case 1
                        WC = 1  '  ("SOLDIER PUSH")
                End Select
            Case 1
                Select Case C.C_WALL.SHP_Type
                    Case 0
                        WC = 2   '("SOLDIER SOCKET")
                    Case 1
                        WC = 3  ' ("SOLDIER PUSH")

                End Select
            Case 2
                WC = 4  '("HELICAL PILE")
            Case 3 ' WALL PARAMETERS
                WC = 5   '("MICROPILE")
            Case 4 ' WALL PARAMETERS
                WC = 6   ' ("SECANT")
                ' A rock tremie volume adds sub-crew 7 on top of the main wall crew.
                If ST(0).Cost_S.Qwall_Tremie_Vrock > 0 Then
                    UseHammer = True
                End If
            Case 5 ' WALL PARAMETERS
                WC = 6   '("ALTERNATING SHAFTS")

                If ST(0).Cost_S.Qwall_Tremie_Vrock > 0 Then
                    UseHammer = True
                End If
        End Select


        Set_SubCrew_ACT(T.Crews(0).SubCrews(WC), 0, True, True)

        If UseHammer Then
            WC = 7

            ' The hammer sub-crew is activated only for stage 0, together with the main wall crew.
            Set_SubCrew_ACT(T.Crews(0).SubCrews(WC), 0, True, True)

        End If


    End Sub
    '-----------------------------------------------------------------------------------------------------------
    Public Sub AUTO_SCHEDULE(ByRef ST As List(Of Stage),
                             ByRef MyW As WallResults,
                             ByRef MyI As ProjectInformation,
                             ByRef C As COST,
                             ByRef TM As ConstructionTeam,
                             ByRef GWT As GroundWater,
                             ByRef MyB As Boring,
                             ByRef MySoils As List(Of Soil),
                             ByRef tempUserCode As General_SoilCode,
                             ByRef DS As DesignSection,
                             ByRef MyWi As WallInstance,
                             ByRef MyWsec As Wall)

        'Deterministic calculation of construction schedule 
        Dim I, LastI, LastE, NS As Integer
        Dim StartDate, EndDate, NextAnEndDate, NextExcStart, TopConstructionStart As Date
        Dim DurationDays, SUM_AB_Thanch, ABANCH, TotalExcavationAreaToDate, PrevExcStart, Hexc As Double
        ' Minst and Mmat are read once and passed to every scheduling and dewatering step so all
        ' stages use the same values.
        Dim Minst As Double = Get_Minst(C)
        Dim Mmat As Double = Get_Mmat(C)
        Dim DR_SIDE As Integer

        '1. ADIUST THE SIZE OF CONSTRUCTION TEAM ARRAY TO MATCH THE NUMBER OF CONSTRUCTION STAGES
        Redim_ContructionTeamForStages(TM, ST)
        ' NS is the last stage index, not the stage count.
        NS = ST.Count - 1

        '2. CONDUCT AUTOSCHEDULING TO UDPATE CONSTRUCTION STAGE START/END DATES AND DURATIONS
        'AND CALCULATE COSTS
        If ST(0).UseAutoSchedule Then
            Hexc = DesignSection.GetGroundLevel(ST(I)) - DesignSection.GetExcavationLevel(ST(I))
            DR_SIDE = DrivingSide(I, MyW, ST(I), ST(I), ST(I).Water, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, 0, DS.UseCustomLineMode, MyWi, Project3D)
            ' A driving side of 0 is stored as -1 so anchors are stepped back behind the wall.
            If DR_SIDE = 0 Then DR_SIDE = -1 'ANCHOR IS INSTALLED BEHIND WALL - STEP BACK ANCHORS


            AutoACT_ConstructionTeam(0, MyWsec, ST, TM, C, DR_SIDE)

            'DIMENSION WALL INSTALLATION SCHEDULE
            AUTO_SCHEDULE_WALL(Minst, ST, MyWsec, MyI, C, TM, MyWi.L, Hexc)

            'AUTOSCHEDULE ALL REMAINING STAGES
            For I = 1 To NS

                ' The wall is installed once, in stage 0. Every later stage carries the same wall
                ' cost breakdown, which is copied only when stage 0 is auto-scheduled.
                ST(I).Cost_S.Cwall = ST(0).Cost_S.Cwall
                ST(I).Cost_S.Cwall_MAT = ST(0).Cost_S.Cwall_MAT
                ST(I).Cost_S.Cwall_INST = ST(0).Cost_S.Cwall_INST
                ST(I).Cost_S.Cwall_MOB = ST(0).Cost_S.Cwall_MOB

                ST(I).Cost_S.Cwall_MAT_Conc = ST(0).Cost_S.Cwall_MAT_Conc
                ST(I).Cost_S.Cwall_MAT_Tremie = ST(0).Cost_S.Cwall_MAT_Tremie
                ST(I).Cost_S.Cwall_MAT_Steel = ST(0).Cost_S.Cwall_MAT_Steel
                ST(I).Cost_S.Cwall_MAT_Rebar = ST(0).Cost_S.Cwall_MAT_Rebar
                ST(I).Cost_S.Cwall_MAT_Sheet = ST(0).Cost_S.Cwall_MAT_Sheet
                ST(I).Cost_S.Cwall_MAT_Lagging = ST(0).Cost_S.Cwall_MAT_Lagging

                ST(I).Cost_S.Cwall_INST_Conc = ST(0).Cost_S.Cwall_INST_Conc
                ST(I).Cost_S.Cwall_INST_Tremie = ST(0).Cost_S.Cwall_INST_Tremie
                ST(I).Cost_S.Cwall_INST_Trench = ST(0).Cost_S.Cwall_INST_Trench
                ST(I).Cost_S.Cwall_INST_Steel = ST(0).Cost_S.Cwall_INST_Steel
                ST(I).Cost_S.Cwall_INST_Rebar = ST(0).Cost_S.Cwall_INST_Rebar
                ST(I).Cost_S.Cwall_INST_TrenchRock = ST(0).Cost_S.Cwall_INST_TrenchRock
                ST(I).Cost_S.Cwall_INST_TrenchSoil = ST(0).Cost_S.Cwall_INST_TrenchSoil
                ST(I).Cost_S.Cwall_INST_Sheet = ST(0).Cost_S.Cwall_INST_Sheet
                ST(I).Cost_S.Cwall_INST_Lagging = ST(0).Cost_S.Cwall_INST_Lagging

            Next
        End If

        'STAGE 1: TOP DOWN CONSTRUCTION
        LastI = -1
        LastE = -1
        ' After AUTO_SCHEDULE_WALL, stage 0's end date is the wall completion date, so support
        ' work in stage 0 starts from it.
        StartDate = ST(0).Stage_EndDate
        EndDate = StartDate
        NextExcStart = StartDate
        NextAnEndDate = StartDate
        PrevExcStart = DS.Staging(0).MyWall.L


        For I = 0 To NS
            ST(I).Stage_Overlap = 0
            If ST(I).UseAutoSchedule Then

                If I > 0 Then AutoACT_ConstructionTeam(I, MyWsec, ST, TM, C, DR_SIDE)

                'DELAY WALL CONSTRUCTION OF FIRST STAGE, IF REQUESTED
                If (TM.Use_Wall_Delay_ALL) And (I = 0) Then StartDate = DateAdd(DateInterval.Day, TM.Wall_Tdelay, StartDate)

                'STAGE_WALL & SUPPORTS INSTALLATION
                AUTO_SCHEDULE_SUPPORTS(Minst, I, ST, MyWsec, DS.Supports, MyI, C, TM, StartDate, EndDate, PrevExcStart)

                DurationDays = EndDate.ToOADate - StartDate.ToOADate

                'START EXCAVATION FOR STAGES 1-NS (SEE BELOW)
                If I > 0 Then
                    'EXCAVATION START DATES:
                    ' IF OVERLAP IS TO BE USED -> STARTS EXCAVATION BEFORE THE COMPLETION OF THE ACTIVITIES OF THE PREVIOUS WALL
                    ' IF NO OVERLAP IS USED -> EXCAVATION TOP STARTS AFTER STAGE COMPLETION
                    If TM.Use_EXC_Overlap Then
                        ' Overlap applies only when the stage has real duration. For example, with
                        ' EndDate on day 10 and EXC_Toverlap = 3, excavation starts on day 7. With
                        ' no duration, excavation starts the next day.
                        If EndDate > StartDate Then
                            NextExcStart = DateAdd(DateInterval.Day, -TM.EXC_Toverlap, EndDate)
                        Else
                            NextExcStart = DateAdd(DateInterval.Day, 1, EndDate)
                        End If
                    Else
                        NextExcStart = DateAdd(DateInterval.Day, 1, EndDate)
                    End If

                    AUTO_SCHEDULE_EXCAVATION(Minst, I, ST, MyWsec, DS.Supports, MyI, C, TM, NextExcStart, NextAnEndDate, TopConstructionStart, SUM_AB_Thanch, LastI, PrevExcStart)

                End If

                'EXCAVATION COMPLETION DATE TO BE USED IS DEPENDENT ON WHETHER TOP-DOWN CONSTRUCTION HAS OCCURRED, I.E., EXCAVATION HAS PROGRESSED
                'BELOW THE NEXT SUPPORT LEVEL. IN THAT CASE ANCHOR INSTALLATION MUST COMPLETE BEFORE EXCAVATION COMPLETES, IN THE CASE OF A SIMPLE CUT
                'EXCAVATION COMPLETION IS ALREADY ALLOCATED ENOUGH TIME IN THE EXCAVATION SCHEDULE TO ALLOW FOR TEMPORARY BACK FILLING AND SLOPING TO 
                'ALLOW FOR ANCHOR INSTALLATION TO START AFTER EXCAVATION COMPLETION. IN THAT CASE THE ANCHOR INSTALLATION END DATE IS USED
                If EndDate > NextAnEndDate Then
                    If EndDate < StartDate Then EndDate = StartDate
                    ST(I).Stage_EndDate = EndDate
                Else
                    If NextAnEndDate < StartDate Then NextAnEndDate = StartDate
                    ST(I).Stage_EndDate = NextAnEndDate
                    ' Anchor downtime is charged only when the anchor end date governs the stage
                    ' end.
                    If TM.TB_ChargeDownTime Then Charge_TiebackDownTime(I, Minst, C, ST, TM, EndDate, NextAnEndDate, ABANCH, LastE)
                End If

                'DETERMINE STAGE DURATION
                ST(I).Stage_Duration = ST(I).Stage_EndDate.ToOADate - ST(I).Stage_StartDate.ToOADate

                'PREPARE DATA FOR NEXT STAGE
                If I < NS Then
                    ST(I + 1).Stage_StartDate = DateAdd(DateInterval.Day, 1, ST(I).Stage_EndDate)
                    ' StartDate takes the end date itself, not the next day, while the next
                    ' stage's Stage_StartDate is one day later.
                    StartDate = ST(I).Stage_EndDate
                    EndDate = ST(I).Stage_EndDate

                    'DELAY WALL CONSTRUCTION OF FIRST STAGE 2-N, IF REQUESTED
                    If (I = 0) Then
                        If TM.Use_Wall_Delay_ALL Then
                            StartDate = DateAdd(DateInterval.Day, TM.Wall_Tdelay, ST(I).Stage_EndDate)
                            ST(I + 1).Stage_StartDate = StartDate
                            EndDate = StartDate
                        End If
                    End If
                End If
            Else
                ' Stages that are not auto-scheduled keep their entered duration, and their end
                ' date is derived from it.
                ST(I).Stage_EndDate = DateAdd(DateInterval.Day, ST(I).Stage_Duration, ST(I).Stage_StartDate)
                If I < NS Then
                    ST(I + 1).Stage_StartDate = DateAdd(DateInterval.Day, 1, ST(I).Stage_EndDate)
                    StartDate = ST(I).Stage_EndDate
                    EndDate = ST(I).Stage_EndDate
                    If I = 0 Then
                        If TM.Use_Wall_Delay_ALL Then
                            StartDate = DateAdd(DateInterval.Day, TM.Wall_Tdelay, ST(I).Stage_EndDate)
                            ST(I + 1).Stage_StartDate = StartDate
                            EndDate = StartDate
                        End If
                    End If
                End If
            End If

            ' Anchor accumulators are reset after every stage so tie-back totals and the
            ' last-anchor index do not carry into the next stage.
            SUM_AB_Thanch = 0 : LastI = -1
            ABANCH = 0 : LastE = -1
        Next

        'POST PROCESSING OF COSTS


        '3. SUM ALL SECONDARY ACTIVITY COSTS FOR WALL MATERIAL COST ITEMS FOR ALL SUBSEQUENT STAGES
        SUM_EXC_COSTS_1(ST, C)

        '4. CALCULATE DEWATERING COST FOR ALL SUBSEQUENT STAGES
        For I = 0 To NS
            'FIND PREVIOUS AVAILABLE DWCOST
            If I = 0 Then
                LastE = 0
            Else
                LastE = I - 1
            End If
            Calculate_DewateringCosts(Minst, Mmat, MyWi, I, LastE, ST(I).Cost_S, C, ST, False)
        Next 'NEXT CONSTRUCTION STAGE

        '5. SUM PRIMARY AND SECONDARY COSTS FOR EACH ACTIVITY
        For I = 0 To NS
            COST_ADD_TOTAL(ST(I).Cost_S, C)
            Try
                TotalExcavationAreaToDate = 1
                If C.Use_Length Then 'IF LENGTH OF WORK INCLUDED IN COSTS, THEN MEASURE EXCAVATION PROGRESS IN UNITS OF LENGTH
                    TotalExcavationAreaToDate = C.Exc_L
                End If
                Dim AB_F As Double
                ' The stage height is floored at 1.0 so a stage whose active wall top is at or
                ' barely above its excavation level cannot inflate the unit cost. For example, a
                ' top of 100.0 and an excavation level of 99.6 gives 0.4, which is raised to 1.0.
                AB_F = ST(I).WallTopActive - MyW.RES.EL(MyW.RES.iExc(I)) 'HEIGHT ABOVE THE EXCAVATION LEVEL OF THE STAGE
                AB_F = Math.Max(AB_F, 1.0#)
                ' Without Use_Length the divisor is 1 times the height, so the result is cost per
                ' unit height. Double division by zero returns Infinity rather than throwing, so
                ' the Catch below only handles failures such as an index outside RES.iExc.
                ST(I).Cost_S.C_TotalPerExcA = ST(I).Cost_S.C_Total / (TotalExcavationAreaToDate * AB_F) 'CALCULATE UNIT PRODUCTION COST FOR STRUCTURAL SLAB UNIT (LENGTH OR AREA DEPENDING ON COST TYPE)
            Catch ex As Exception
                ST(I).Cost_S.C_TotalPerExcA = 0
            End Try

        Next


    End Sub
    Public Sub AUTO_SCHEDULE_WALL(ByRef Minst As Double,
                                  ByRef ST As List(Of Stage),
                                  ByRef MyW As Wall,
                                  ByRef mYI As ProjectInformation,
                                  ByRef C As COST,
                                  ByRef TM As ConstructionTeam,
                                  ByRef WallLength As Double,
                                  ByRef Hexc As Double)

        Dim ReductionFactor As Double = 1
        Dim WorkQuantity, WorkQuantitydwwall As Double
        Dim WinstType As Integer
        Dim SubType As Integer
        Dim UseHammer As Boolean
        Dim LastE As Integer = -1
        Dim WorkQuanHammer, WorkQuanSun As Double
        Dim Temp_rate1, WallInstRate1, WallInstRate2, WallInstRate3 As Double
        Dim WArmering, WHammer As Double

        'TRACK END DATES OF VARIOUS ACTIVITIES 
        Dim WallStartDate, WallEndDate As Date

        Dim ReductionFactor1, TotalWallInstallationCost As Double


        '2. WALL INSTALLATION 
        Select Case MyW.WallType


            Case 0 ' WALL PARAMETERS
                ' The work quantity depends on the wall type: steel length, sheet width, or soil
                ' tremie volume. The rock tremie volume is handled only through the hammer pass.
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Steel_L
                Select Case C.C_WALL.SHP_Type
                    Case 0
                        WinstType = 0
                    Case 1
                        WinstType = 1
                End Select
            Case 1 ' WALL PARAMETERS
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Sheet_W
                Select Case C.C_WALL.SHP_Type
                    Case 0
                        WinstType = 2
                    Case 1
                        WinstType = 3
                End Select
            Case 2 ' WALL PARAMETERS
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Steel_L
                WinstType = 4
            Case 3 ' WALL PARAMETERS
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Steel_L
                WinstType = 5
            Case 4 ' WALL PARAMETERS
                'CALCULATE WINST VOLUME
                WinstType = 6
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Tremie_Vsoil
                If ST(0).Cost_S.Qwall_Tremie_Vrock > 0 Then
                    UseHammer = True
                End If

            Case 5 ' WALL PARAMETERS
                WinstType = 6
                WorkQuantitydwwall = ST(0).Cost_S.Qwall_Tremie_Vsoil
                If ST(0).Cost_S.Qwall_Tremie_Vrock > 0 Then
                    UseHammer = True
                End If
        End Select


        'SET SHIFTS IF REQUESTED
        'DIMENSION 
        '1. MEASURE PRODUCTION RATES FOR ALL 3 SHIFTS FIRST WITH NO EFFICIENCY
        '2. APPLY CREW SPACING FACTOR FOR ALL SHIFTS IN CASE OF MULTIPLE HOLES DRILLED SIMULTANEOUSLY
        '3. APPLY CREW ROTATION EFFICIENCY FACTOR
        'OTHERWISE NO EFFICIENCY FACTOR 

        ReductionFactor = CrewDensityEff(0, SubType, WinstType, TM, MyW, ST, LastE, C, Temp_rate1, True)


        ' A non-positive efficiency aborts wall scheduling. Stage 0 dates and wall installation
        ' costs keep whatever values they held before.
        If ReductionFactor <= 0 Then
            MsgBox("Zero wall production efficiency. Wall crews are too closely spaced." & vbNewLine &
                                "Decrease number of wall crews or turn area " & vbNewLine &
                                "efficiency option off." & vbNewLine &
                                 "Wall autoscheduling & cost calculations not performed", vbOKOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
            Exit Sub

        End If

        ' Rates are computed only for shift types that are worked. Rates for unworked shifts stay
        ' 0 when passed to Schedule_Task.
        If TM.SHIFTS_REG > 0 Then
            ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 0, WallInstRate1, WorkQuantity, ReductionFactor1, WallLength, Hexc)

        End If


        If (TM.SAT_WORK And (TM.SHIFTS_SAT > 0)) Then
            ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 1, WallInstRate2, WorkQuanHammer, ReductionFactor1, WallLength, Hexc)
        End If


        If (TM.SUN_WORK And (TM.SHIFTS_SUN > 0)) Then
            ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 2, WallInstRate3, WorkQuanSun, ReductionFactor1, WallLength, Hexc)
        End If

        WallStartDate = ST(0).Stage_StartDate
        WallEndDate = WallStartDate

        'DETERMINE Wall INSTALLATION TIME AND THE CONSTRUCTION SCHEDULE 
        Schedule_Task(C, WorkQuantitydwwall, WallInstRate1, WallInstRate2, WallInstRate3, WorkQuantity, WorkQuanHammer, WorkQuanSun, WallStartDate, WallEndDate, WArmering)

        ' Rock volume needs a second, sequential pass with sub-crew 7. It starts the day after the
        ' soil pass ends, so WallEndDate covers both passes.
        If UseHammer Then
            WinstType = 7
            ' CREATE PRECONE SCHEDULE FOR TEMPORARY CASING INSTALLATION
            ' DIMENSION PRODUCTION RATE FOR REGULAR SHIFTS
            'SOIL/ROCK MEASUREMENTS USED BELOW DON'T MATTER SINCE ROCK SOCKET AND SOIL SOCKET REQUIRE CASING ADVANCEMENT TO FULL DEPTH
            ReductionFactor = CrewDensityEff(0, 0, WinstType, TM, MyW, ST, LastE, C, Temp_rate1, True)



            If TM.SHIFTS_REG > 0 Then
                ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 0, WallInstRate1, WorkQuantity, ReductionFactor1, WallLength, Hexc)
            End If

            If (TM.SAT_WORK And (TM.SHIFTS_SAT > 0)) Then
                ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 1, WallInstRate2, WorkQuanHammer, ReductionFactor1, WallLength, Hexc)
            End If

            If (TM.SUN_WORK And (TM.SHIFTS_SUN > 0)) Then
                ProductionRate(0, 0, WinstType, False, TM, ReductionFactor, MyW, ST, C, mYI, 2, WallInstRate3, WorkQuanSun, ReductionFactor1, WallLength, Hexc)
            End If

            ' START WORK ON NEXT DAY:
            WallStartDate = DateAdd(DateInterval.Day, 1, WallEndDate)

            WallEndDate = WallStartDate

            'DETERMINE Wall INSTALLATION TIME AND THE CONSTRUCTION SCHEDULE 
            Schedule_Task(C, WorkQuantitydwwall, WallInstRate1, WallInstRate2, WallInstRate3, WorkQuantity, WorkQuanHammer, WorkQuanSun, WallStartDate, WallEndDate, WHammer)

        End If


        ' Schedule_Task leaves these costs unscaled. Minst is applied only after both passes are
        ' done.
        WArmering = WArmering * Minst

        WHammer = WHammer * Minst

        'IF DELAY IS REQUESTED -> EXCAVATION STARTS AFTER DELAY 
        'END DATE OF CURED CONCRETE ACTIVITIES IS SHIFTED BY TCURING.
        'NOTE THAT WORK ORDER IS NOT AFFECTED 
        If TM.Use_Wall_CONC_Delay Then
            ' The curing delay applies to WinstType 2 through 7, that is to every wall except
            ' WallType 0. It moves only the end date, not the work order.
            If (WinstType >= 2) And (WinstType <= 7) Then
                WallEndDate = DateAdd(DateInterval.Day, TM.Slabs_Tcuring, WallEndDate)
            End If
        End If


        ST(0).Stage_EndDate = WallEndDate
        ST(0).Stage_Duration = WallEndDate.ToOADate - ST(0).Stage_StartDate.ToOADate

        'UPDATE WALL COST
        Select Case MyW.WallType
            Case 0
                ST(0).Cost_S.Cwall_INST_Steel = WArmering
            Case 1
                '1. INSTALLATION PALPLANCHES  
                ST(0).Cost_S.Cwall_INST_Sheet = WArmering
            Case 2
                ST(0).Cost_S.Cwall_INST_Steel = WArmering
            Case 3
                ST(0).Cost_S.Cwall_INST_Steel = WArmering
            Case 4
                ST(0).Cost_S.Cwall_INST_TrenchSoil = WArmering
                If UseHammer Then ST(0).Cost_S.Cwall_INST_TrenchRock = WHammer
            Case 5
                ST(0).Cost_S.Cwall_INST_TrenchSoil = WArmering
                If UseHammer Then ST(0).Cost_S.Cwall_INST_TrenchRock = WHammer
        End Select

        ' The trench cost is the sum of the rock and soil parts. For non-trench wall types, both
        ' parts keep whatever values they already had.
        ST(0).Cost_S.Cwall_INST_Trench = ST(0).Cost_S.Cwall_INST_TrenchRock + ST(0).Cost_S.Cwall_INST_TrenchSoil

        TotalWallInstallationCost = (ST(0).Cost_S.Cwall_INST_Steel + ST(0).Cost_S.Cwall_INST_Rebar + ST(0).Cost_S.Cwall_INST_Sheet +
                        ST(0).Cost_S.Cwall_INST_Trench + ST(0).Cost_S.Cwall_INST_Lagging + ST(0).Cost_S.Cwall_INST_Tremie)

        ST(0).Cost_S.Cwall_INST = TotalWallInstallationCost
        ' Cwall_MAT must already be filled before this point. This routine sets only the
        ' installation part.
        ST(0).Cost_S.Cwall = ST(0).Cost_S.Cwall_MAT + ST(0).Cost_S.Cwall_INST

    End Sub

End Module
