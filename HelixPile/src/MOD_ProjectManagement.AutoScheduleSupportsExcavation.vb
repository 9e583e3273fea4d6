' Schedules the work of one excavation lift (stage MyN) on a calendar and turns it into cost on
' that stage's Cost_S. AUTO_SCHEDULE_SUPPORTS and AUTO_SCHEDULE_EXCAVATION handle each activity
' that has a positive quantity in the same way. They get a crew efficiency, fetch weekday,
' Saturday and Sunday output and cost through GET_PRODUCTIONRATES, and pass these to
' Schedule_Task, which walks the calendar until the quantity is covered. Each finish date becomes
' the next activity's start, with a one-day gap, except hauling, which runs from the lift start.
' SUM_EXC_COSTS_1 later turns the per-lift excavation costs into running totals across all stages.
Partial Module MOD_ProjectManagement

    ''' <summary>
    ''' Support quantities on each stage are cumulative, so this lift's share is the difference from
    ''' the previous stage. The order is soil tiebacks, rock tiebacks, wales, struts, then slabs.
    ''' Installation costs are stored as running totals too, so the previous stage must already hold
    ''' its own results. DAT_F returns the finish of the last scheduled task, plus curing when it
    ''' applies. If a zero efficiency stops the run, DAT_F and the stage costs are not written.
    ''' </summary>
    Public Sub AUTO_SCHEDULE_SUPPORTS(ByRef Minst As Double, ByRef MyN As Integer, ByRef ST As List(Of Stage), ByRef MyW As Wall, ByRef SP As List(Of Support), ByRef mYI As ProjectInformation, ByRef C As COST, ByRef TM As ConstructionTeam, ByRef DAT_S As Date, ByRef DAT_F As Date, ByRef WallLength As Double)
        'THIS PROCEDURE GETS COST PARAMETERS FOR BRACING ELEMENTS AND ALSO SCHEDULES THEM BASED ON FORECASTED MOVE IN DATES
        Dim EFF, D1 As Double
        Dim EB As Integer
        Dim TreatA As Double
        D1 = 1
        Dim Tb As Double
        Dim DAT1, DAT2 As System.DateTime
        Dim nGEN, nSUB As Integer
        Dim PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC As Double
        Dim Qtb_Ls, Qtb_Lr, Qstr, Qwales, Qslab As Double
        Dim Tb_S, Tb_R, TbT, STRT, Waletime As Double
        ' DAT1 is the start handed to the next task and DAT2 the finish of the last one. Both
        ' begin at DAT_S, so a lift with nothing to install returns DAT_F equal to DAT_S.
        DAT1 = DAT_S
        DAT2 = DAT_S

        'GET THE QUANTITIES INSTALLED IN THIS LIFT
        If MyN = 0 Then
            If ST(0).Cost_S.Qtb_Lrock > 0 Or ST(0).Cost_S.Qtb_Lsoil > 0 Then
                Qtb_Lr = ST(MyN).Cost_S.Qtb_Lrock
                Qtb_Ls = ST(MyN).Cost_S.Qtb_Lsoil
            End If
            If ST(0).Cost_S.Qstr_W > 0 Then
                Qstr = ST(MyN).Cost_S.Qstr_W
            End If
            If ST(MyN).Cost_S.Qwales_W > 0 Then
                Qwales = ST(MyN).Cost_S.Qwales_W
            End If

            If ST(MyN).Cost_S.Qslab_Vconc > 0 Then
                Qslab = ST(MyN).Cost_S.Qslab_Vconc
            End If
        Else
            If ST(MyN).Cost_S.Qtb_Lrock > 0 Or ST(MyN).Cost_S.Qtb_Lsoil > 0 Then
                ' Example: stage totals of 120 m of rock tieback now and 80 m at MyN-1 give 40 m
                ' for this lift. A zero or negative difference is skipped by the quantity tests
                ' below.
                Qtb_Lr = ST(MyN).Cost_S.Qtb_Lrock - ST(MyN - 1).Cost_S.Qtb_Lrock
                Qtb_Ls = ST(MyN).Cost_S.Qtb_Lsoil - ST(MyN - 1).Cost_S.Qtb_Lsoil
            End If
            If ST(MyN).Cost_S.Qstr_W > 0 Then
                Qstr = ST(MyN).Cost_S.Qstr_W - ST(MyN - 1).Cost_S.Qstr_W
            End If
            If ST(MyN).Cost_S.Qwales_W > 0 Then
                Qwales = ST(MyN).Cost_S.Qwales_W - ST(MyN - 1).Cost_S.Qwales_W
            End If

            If ST(MyN).Cost_S.Qslab_Vconc > 0 Then
                Qslab = ST(MyN).Cost_S.Qslab_Vconc - ST(MyN - 1).Cost_S.Qslab_Vconc
            End If

        End If
        If Qtb_Ls > 0 Then
            'DETERMINE THE AREA EFFICIENCY 
            nGEN = 2 'thd strut
            nSUB = 0 'tieback sys
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            ' A zero or negative efficiency means no output, and Schedule_Task could never reach
            ' the quantity. The run stops here, so later activities, the cost roll-up and DAT_F
            ' are all left untouched.
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero tieback production efficiency in soil. Tieback crews are too closely spaced." & vbCrLf & _
                       "Decrease number of tieback crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Wall autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If

            ' Fills PROD_D/PROD_SAT/PROD_SUN and C_D/C_SAT/C_SUN for the category chosen by
            ' nGEN/nSUB. These are the per-day output and cost that Schedule_Task consumes.
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            Tb = Qtb_Ls
            Call Schedule_Task(C, Tb, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TbT)
            ' TbT is the sum of daily crew costs over the scheduled days, scaled here by Minst
            ' before it is stored as the soil install cost.
            Tb_S = TbT * Minst
            ' Chains the schedule so the next activity starts from the day this one finished.
            DAT1 = DAT2
        End If
        If Qtb_Lr > 0 Then
            'SCHEDULE ROCK TIEBACKS NEXT
            nGEN = 2 'thd strut
            nSUB = 1 'tieback sys
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero tieback production efficiency in rock. Tieback crews are too closely spaced." & vbCrLf & _
                       "Decrease number of tieback crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            ' A one-day offset is added only when a preceding task was actually scheduled. Without
            ' soil tiebacks, rock work starts on DAT_S itself.
            If Qtb_Ls > 0 Then
                DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
            End If
            Tb = Qtb_Lr
            Call Schedule_Task(C, Tb, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TbT)
            Tb_R = TbT * Minst
            DAT1 = DAT2
        End If

        ' Wales and struts share one set of rates, fetched with nSUB 2, and wales are scheduled
        ' first. Either quantity alone is enough to enter this block.
        If Qstr > 0 Or Qwales > 0 Then
            'SCHEDULE STRUTS, WALES AND CIPs
            nGEN = 2 'thd strut
            nSUB = 2 'struts
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero strut production efficiency. Strut crews are too closely spaced." & vbCrLf & _
                       "Decrease number of strut crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            If Qtb_Ls > 0 Or Qtb_Lr > 0 Then
                DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
            End If
            If Qwales > 0 Then
                Tb = Qwales
                Call Schedule_Task(C, Tb, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TbT)
                Waletime = TbT * Minst
                DAT1 = DAT2
            End If
            If Qstr > 0 Then
                ' Struts get the one-day offset only after wales have been scheduled. The offset
                ' for tiebacks was already applied before the wales step.
                If Qwales > 0 Then
                    DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
                End If
                Tb = Qstr
                Call Schedule_Task(C, Tb, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TbT)
                STRT = TbT * Minst
                DAT1 = DAT2
            End If
        End If

        If Qslab > 0 Then
            'SCHEDULE SLABS AND SOG
            nGEN = 2 'thd strut
            nSUB = 3 'SLABS
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero slab production efficiency. Slab crews are too closely spaced." & vbCrLf & _
                       "Decrease number of slab crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            ' Slabs follow any earlier support work with a one-day gap. If no other support work
            ' was scheduled, they start on DAT_S.
            If Qtb_Ls > 0 Or Qtb_Lr > 0 Or Qstr > 0 Or Qwales > 0 Then
                DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
            End If
            Tb = Qslab
            Call Schedule_Task(C, Tb, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TbT)
            DAT1 = DAT2
            ' Curing days are added after DAT1 is set, so curing pushes back the lift finish
            ' (DAT_F) without adding any crew cost.
            If TM.SLABS_UseCuring Then DAT2 = DateAdd(DateInterval.Day, TM.Slabs_Tcuring, DAT2)
        End If
        ' For the first lift, the install costs are this lift's scheduled costs. Each total then
        ' adds the stage's grout, header, steel and material fields, which are already on Cost_S.
        If MyN = 0 Then
            ST(MyN).Cost_S.Ctb_INST_Soil = Tb_S
            ST(MyN).Cost_S.CTB_INST_Rock = Tb_R
            ST(MyN).Cost_S.Ctb_INST = ST(MyN).Cost_S.Ctb_INST_Grout + ST(MyN).Cost_S.CTB_INST_Rock + ST(MyN).Cost_S.Ctb_INST_Soil 'total tb install cost
            ST(MyN).Cost_S.Ctb_MAT = ST(MyN).Cost_S.Ctb_MAT_Grout + ST(MyN).Cost_S.Ctb_MAT_Header + ST(MyN).Cost_S.Ctb_MAT_Steel 'total tb material cost
            ST(MyN).Cost_S.Ctb = ST(MyN).Cost_S.Ctb_MAT + ST(MyN).Cost_S.Ctb_INST 'total tieback cost
            ST(MyN).Cost_S.Cstr_INST = STRT
            ST(MyN).Cost_S.Cstruts = ST(MyN).Cost_S.Cstr_MAT + ST(MyN).Cost_S.Cstr_INST
            ST(MyN).Cost_S.Cwales_INST = Waletime
            ST(MyN).Cost_S.Cwales = ST(MyN).Cost_S.Cwales_INST + ST(MyN).Cost_S.Cwales_MAT
            ST(MyN).Cost_S.Cslab_INST = ST(MyN).Cost_S.Cslab_INST_Conc + ST(MyN).Cost_S.Cslab_INST_Rebar
            ST(MyN).Cost_S.Cslabs = ST(MyN).Cost_S.Cslab_MAT + ST(MyN).Cost_S.Cslab_INST
        Else
            ' Running totals: a previous soil install cost of 2,000 plus this lift's Tb_S of 500
            ' gives 2,500. An activity that was not scheduled adds 0, so its total carries forward
            ' from MyN-1.
            ST(MyN).Cost_S.Ctb_INST_Soil = ST(MyN - 1).Cost_S.Ctb_INST_Soil + Tb_S
            ST(MyN).Cost_S.CTB_INST_Rock = ST(MyN - 1).Cost_S.CTB_INST_Rock + Tb_R
            ST(MyN).Cost_S.Ctb_INST = ST(MyN).Cost_S.Ctb_INST_Grout + ST(MyN).Cost_S.CTB_INST_Rock + ST(MyN).Cost_S.Ctb_INST_Soil 'total tb install cost
            ST(MyN).Cost_S.Ctb_MAT = ST(MyN).Cost_S.Ctb_MAT_Grout + ST(MyN).Cost_S.Ctb_MAT_Header + ST(MyN).Cost_S.Ctb_MAT_Steel 'total tb material cost
            ST(MyN).Cost_S.Ctb = ST(MyN).Cost_S.Ctb_MAT + ST(MyN).Cost_S.Ctb_INST 'total tieback cost
            ST(MyN).Cost_S.Cstr_INST = ST(MyN - 1).Cost_S.Cstr_INST + STRT
            ST(MyN).Cost_S.Cstruts = ST(MyN).Cost_S.Cstr_MAT + ST(MyN).Cost_S.Cstr_INST
            ST(MyN).Cost_S.Cwales_INST = ST(MyN - 1).Cost_S.Cwales_INST + Waletime
            ST(MyN).Cost_S.Cwales = ST(MyN).Cost_S.Cwales_INST + ST(MyN).Cost_S.Cwales_MAT
            ST(MyN).Cost_S.Cslab_INST = ST(MyN).Cost_S.Cslab_INST_Conc + ST(MyN).Cost_S.Cslab_INST_Rebar
            ST(MyN).Cost_S.Cslabs = ST(MyN).Cost_S.Cslab_MAT + ST(MyN).Cost_S.Cslab_INST
        End If
        DAT_F = DAT2
    End Sub

    ''' <summary>
    ''' Unlike supports, the quantities here are read straight from ST(MyN) without differencing.
    ''' Soil, rock and backfill are chained on DAT1/DAT2, while hauling runs on DAT1_H/DAT2_H from
    ''' DAT_S. The procedure then compares the digging finish with the hauling finish. The crew that
    ''' finishes first is treated as idle until the other finishes. Its downtime cost is returned in
    ''' DELAY_C and, when charging is on, added to that crew's cost field; DELAY_Start and DELAY_SUB
    ''' describe the idle window.
    ''' </summary>
    Public Sub AUTO_SCHEDULE_EXCAVATION(ByRef Minst As Double, ByRef MyN As Integer, ByRef ST As List(Of Stage), ByRef MyW As Wall, ByRef SP As List(Of Support), ByRef mYI As ProjectInformation, ByRef C As COST, ByRef TM As ConstructionTeam, ByRef DAT_S As Date, ByRef DAT_F As Date, ByRef DELAY_Start As Date, ByRef DELAY_C As Double, ByRef DELAY_SUB As Integer, ByRef WallLength As Double)
        'THIS PROCEDURE SCHEDULES EXCAVATION FOR ANY CURRENT LIFT
        Dim EFF, D1 As Double
        Dim EB As Integer
        Dim TreatA As Double
        D1 = 1
        Dim DAT1, DAT2, DAT1_H, DAT2_H As System.DateTime
        Dim nGEN, nSUB As Integer
        Dim Vexc As Double
        Dim TCexc As Double
        Dim Vexc_Soil, Vexc_Rock, Vexc_Back, Vexc_Haul As Double
        Dim PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC As Double
        Dim Tc_S, Tc_R, Tc_Back, Tc_EXCH As Double
        Dim DW_IDLE_DAYS As Integer
        Dim SubSelector As Integer
        Dim TC_DWIDLE As Double
        DAT1 = DAT_S
        DAT2 = DAT_S
        ' These end dates default to the lift start, so a skipped activity compares as finishing
        ' on DAT_S in the downtime checks below.
        Dim soil_end As Date = DAT_S
        Dim rock_end As Date = DAT_S
        Dim haul_end As Date = DAT_S
        DAT1_H = DAT1
        DAT2_H = DAT1

        'CALCULATE PARAMETERS FOR EXCAVATION
        'EXCAVATION AND HAULING
        If ST(MyN).Cost_S.Vexc_Soil > 0 Then
            Vexc_Soil = ST(MyN).Cost_S.Vexc_Soil
        End If
        If ST(MyN).Cost_S.Vexc_Rock > 0 Then
            Vexc_Rock = ST(MyN).Cost_S.Vexc_Rock
        End If
        If ST(MyN).Cost_S.Vexc_Back > 0 Then
            Vexc_Back = ST(MyN).Cost_S.Vexc_Back
        End If
        If ST(MyN).Cost_S.Vexc_Haul > 0 Then
            Vexc_Haul = ST(MyN).Cost_S.Vexc_Haul
        End If
        If Vexc_Soil > 0 Then
            nGEN = 1 'excavation
            nSUB = 0 'soil
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero soil excavation production efficiency. Soil excavation crews are too closely spaced." & vbCrLf & _
                       "Decrease number of soil excavation crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Wall autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            Vexc = Vexc_Soil
            Call Schedule_Task(C, Vexc, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TCexc)
            Tc_S = TCexc * Minst
            soil_end = DAT2
            DAT1 = DAT2
            ' The cost is written as soon as soil is scheduled, so a later early exit still leaves
            ' this value on the stage.
            ST(MyN).Cost_S.Cexc_Soil = Tc_S
        End If
        If Vexc_Rock > 0 Then
            nGEN = 1 'excavation
            nSUB = 1 'rock
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero rock excavation production efficiency. Rock excavation crews are too closely spaced." & vbCrLf & _
                       "Decrease number of rock excavation crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            ' Rock starts one day after soil only when soil work was scheduled.
            If Vexc_Soil > 0 Then
                DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
            End If
            Vexc = Vexc_Rock
            Call Schedule_Task(C, Vexc, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TCexc)
            Tc_R = TCexc * Minst
            rock_end = DAT2
            DAT1 = DAT2
            ST(MyN).Cost_S.Cexc_Rock = Tc_R
        End If
        ' Backfill extends DAT2, and so DAT_F, but it does not set soil_end or rock_end. It
        ' therefore takes no part in the downtime comparison.
        If Vexc_Back > 0 Then
            nGEN = 1 'excavation
            nSUB = 2 'backfill removal
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to work = fully blocked, no production
                MsgBox("Zero backfill production efficiency. Backfill crews are too closely spaced." & vbCrLf & _
                       "Decrease number of backfill crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            If Vexc_Soil > 0 Or Vexc_Rock > 0 Then
                DAT1 = DateAdd(DateInterval.Day, 1, DAT1)
            End If
            Vexc = Vexc_Back
            Call Schedule_Task(C, Vexc, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1, DAT2, TCexc)
            Tc_Back = TCexc * Minst
            ST(MyN).Cost_S.Cexc_BackI = Tc_Back
        End If
        If Vexc_Haul > 0 Or Vexc_Haul > 0 Then
            nGEN = 1 'excavation
            nSUB = 3 'haul
            EFF = CrewDensityEff(MyN, nGEN, nSUB, TM, MyW, ST, EB, C, TreatA, True) 'GET DIMENSIONLESS CREW EFFICIENCY FOR WORK (W)*****
            If EFF <= 0 Then
                ' no space to haul = fully blocked, no production
                MsgBox("Zero hauling production efficiency. Hauling crews are too closely spaced." & vbCrLf & _
                       "Decrease number of hauling crews or turn area " & vbCrLf & _
                       "efficiency option off." & vbCrLf & "Autoscheduling & cost calculations not performed", MsgBoxStyle.OkOnly, MyProgName & ": AUTOSCHEDULING CONFLICT")
                Exit Sub
            End If
            GET_PRODUCTIONRATES(MyN, nGEN, nSUB, EFF, ST, MyW, mYI, C, TM, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, U_CC, WallLength) 'GET PRODUCTION RATES FOR THIS (MyN) EXCAVATION LIFT
            Vexc = Vexc_Haul 'assume same hauling cost for total excavation
            ' Hauling uses its own date pair, which starts at DAT_S. It runs alongside the digging
            ' instead of after it.
            Call Schedule_Task(C, Vexc, PROD_D, PROD_SAT, PROD_SUN, C_D, C_SAT, C_SUN, DAT1_H, DAT2_H, TCexc)
            Tc_EXCH = TCexc * Minst
            haul_end = DAT2_H
            ST(MyN).Cost_S.Cexc_Haul = Tc_EXCH
        End If

        ' The lift finishes at the later of the chained digging/backfill work and hauling.
        ' Example: digging ends on the 12th and hauling on the 9th, so DAT_F is the 12th.
        If DAT2 > DAT2_H Then
            DAT_F = DAT2
        Else
            DAT_F = DAT2_H
        End If
        ' -1 means no crew waited. It matches no case below, so DELAY_Start is left as passed in
        ' and no downtime is added.
        DW_IDLE_Days = -1

        'ASSESS DOWNTIME (CHARGING AND IDLE DAYS) FOR CREWS
        If Vexc_Soil > 0 And Vexc_Rock = 0 Then
            If soil_end > haul_end Then
                SubSelector = 3
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, haul_end, soil_end, TC_DWIDLE)
                DW_IDLE_Days = 3
            End If
            If soil_end < haul_end Then
                SubSelector = 0
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, soil_end, haul_end, TC_DWIDLE)
                DW_IDLE_Days = 0
            End If
        End If
        ' Rock only. The same comparison is made with rock_end, and DW_IDLE_Days 1 ties the idle
        ' window and the charge to rock.
        If Vexc_Soil = 0 And Vexc_Rock > 0 Then
            If rock_end > haul_end Then
                SubSelector = 3
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, haul_end, rock_end, TC_DWIDLE)
                DW_IDLE_Days = 3
            End If
            If rock_end < haul_end Then
                SubSelector = 0
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, rock_end, haul_end, TC_DWIDLE)
                DW_IDLE_Days = 1
            End If

        End If
        ' With both soil and rock, only rock_end is compared. Rock follows soil in the chain, so
        ' it marks the end of digging.
        If Vexc_Soil > 0 And Vexc_Rock > 0 Then
            If rock_end > haul_end Then
                SubSelector = 3
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, haul_end, rock_end, TC_DWIDLE)
                DW_IDLE_Days = 3
            End If
            If rock_end < haul_end Then
                SubSelector = 0
                Call Charge_Downtime(MyN, Minst, C, nGEN, SubSelector, TM, rock_end, haul_end, TC_DWIDLE)
                DW_IDLE_Days = 1
            End If
        End If

        ' DELAY_Start becomes the end date of the crew that finished first, which is where its
        ' idle window begins.
        DELAY_SUB = DW_IDLE_Days
        Select Case DELAY_SUB

            Case 0
                DELAY_Start = soil_end
            Case 1
                DELAY_Start = rock_end
            Case 3
                DELAY_Start = haul_end
        End Select

        ' When downtime charging is on, the idle cost is added to the cost field of the crew that
        ' waited and also returned in DELAY_C. Otherwise DELAY_C is zero and the stage costs are
        ' left as scheduled.
        If TM.EXC_ChargeDownTime Then
            DELAY_C = TC_DWIDLE
            Select Case DELAY_SUB
                Case 2
                    Exit Sub
                Case 0
                    ST(MyN).Cost_S.Cexc_Soil += TC_DWIDLE
                    DELAY_C = TC_DWIDLE
                Case 1
                    ST(MyN).Cost_S.Cexc_Rock += TC_DWIDLE
                    DELAY_C = TC_DWIDLE
                Case 3
                    ST(MyN).Cost_S.Cexc_Haul += TC_DWIDLE
                    DELAY_C = TC_DWIDLE
            End Select
        Else
            DELAY_C = 0

        End If
    End Sub

    ''' <summary>
    ''' The routine has to be fed the daily output and cost for each kind of day. It walks day by
    ''' day from D_ST, adding that day's output to QL and its cost to CL until QL reaches Q. On a
    ''' Monday it jumps a whole working week at once when five weekdays still fall short of Q. D_FIN
    ''' is the day after the last day counted, and TC is the total cost.
    ''' </summary>
    Public Sub Schedule_Task(ByRef C As COST, ByRef Q As Double, ByRef PROD_D As Double, ByVal PROD_SAT As Double, ByVal PROD_SUN As Double, _
                             ByRef C_D As Double, ByRef C_SAT As Double, ByRef C_SUN As Double, ByRef D_ST As Date, ByRef D_FIN As Date, ByRef TC As Double)
        'THIS SUBROUTINE SCHEDULES A CONSTRUCTION ACTIVITY INCLUDING CONSIDERATION OF WORKDAYS AND SATURDAY AND SUNDAY WORK
        Dim QL, CL As Double
        Dim PROD_D_5 As Double
        Dim C_D_5 As Double
        QL = 0
        CL = 0
        ' With no output on any kind of day the loop could never end. The routine returns here
        ' without touching TC or D_FIN.
        If PROD_D + PROD_SAT + PROD_SUN <= 0 Then Exit Sub
        PROD_D_5 = PROD_D * 5
        C_D_5 = C_D * 5
        Dim i As Date
        i = D_ST
        ' The body runs at least once, so even a zero quantity is charged one working day.
        Do
            Select Case i.DayOfWeek

                Case DayOfWeek.Monday
                    If PROD_D_5 > 0 Then
                        ' Example: Q=100 and PROD_D=15, with no weekend work, starting on a
                        ' Monday. The first Monday jumps to Saturday with QL=75, and the weekend
                        ' days add nothing. The next Monday adds 15 (QL=90) and Tuesday adds 15
                        ' (QL=105). The loop then stops with D_FIN on Wednesday and TC = 7 × C_D.
                        If QL + PROD_D_5 < Q Then

                            i = DateAdd(DateInterval.Day, 5, i)
                            CL += C_D_5
                            QL += PROD_D_5
                        Else

                            i = DateAdd(DateInterval.Day, 1, i)
                            CL += C_D
                            QL += PROD_D
                        End If
                    Else
                        ' With no weekday output the weekdays are skipped, so only weekend days
                        ' can add to QL.
                        i = DateAdd(DateInterval.Day, 5, i)
                    End If
                Case DayOfWeek.Saturday
                    If PROD_SAT > 0 Then
                        i = DateAdd(DateInterval.Day, 1, i)
                        CL += C_SAT
                        QL += PROD_SAT
                    Else
                        i = DateAdd(DateInterval.Day, 1, i)
                    End If
                Case DayOfWeek.Sunday
                    If PROD_SUN > 0 Then
                        i = DateAdd(DateInterval.Day, 1, i)
                        CL += C_SUN
                        QL += PROD_SUN
                    Else
                        i = DateAdd(DateInterval.Day, 1, i)
                    End If
                ' Tuesday to Friday are always worked at the weekday rate; PROD_D is not checked
                ' here as it is on Monday.
                Case Else
                    i = DateAdd(DateInterval.Day, 1, i)
                    CL += C_D
                    QL += PROD_D
            End Select
        Loop While QL < Q

        TC = CL
        D_FIN = i
    End Sub

    ''' <summary>
    ''' Calls ProductionRate once for each kind of day the team works, with shift selector 0 for
    ''' weekdays, 1 for Saturday and 2 for Sunday. The excavation height of stage MyN is passed in.
    ''' Outputs for a kind of day that is not worked are not assigned here.
    ''' </summary>
    Public Sub GET_PRODUCTIONRATES(ByRef MyN As Integer, ByRef nGEN As Integer, ByRef nSUB As Integer, ByRef EFF_1 As Double, ByRef ST As List(Of Stage), ByRef MyW As Wall, ByRef mYI As ProjectInformation, ByRef C As COST, ByRef TM As ConstructionTeam, ByRef PROD_D As Double, ByRef PROD_SAT As Double, ByRef PROD_SUN As Double, ByRef C_D As Double, ByRef C_SAT As Double, ByRef C_SUN As Double, ByRef U_CC As Double, ByRef WallLength As Double)
        'THIS SUBROUTINE GETS PRODUCTION RATE AND COST FOR EACH EXCAVATION LIFT
        Dim EXH As Double
        Dim ExcavationHeight As Double = DesignSection.GetExcavationHeight(ST(MyN))
        EXH = ExcavationHeight
        If TM.SHIFTS_REG > 0 Then
            ProductionRate(MyN, nGEN, nSUB, False, TM, EFF_1, MyW, ST, C, mYI, 0, PROD_D, C_D, U_CC, WallLength, EXH) 'REGULAR SHIFT 1
        End If
        If TM.SAT_WORK And TM.SHIFTS_SAT > 0 Then
            ProductionRate(MyN, nGEN, nSUB, False, TM, EFF_1, MyW, ST, C, mYI, 1, PROD_SAT, C_SAT, U_CC, WallLength, EXH) 'SAT SHIFT 1
        End If
        If TM.SUN_WORK And TM.SHIFTS_SUN > 0 Then
            ProductionRate(MyN, nGEN, nSUB, False, TM, EFF_1, MyW, ST, C, mYI, 2, PROD_SUN, C_SUN, U_CC, WallLength, EXH) 'SUN SHIFT 1
        End If
    End Sub

    ''' <summary>
    ''' Must run after the per-lift excavation costs are filled in. The loop goes upward from stage
    ''' 0, so each stage's running totals (the fields ending in T) can add to those of the stage
    ''' before it. Each later stage first derives its backfill, contamination and lift total costs.
    ''' </summary>
    Public Sub SUM_EXC_COSTS_1(ByRef ST As List(Of Stage), ByRef C As COST)
        'THIS SUBROUTINE SUMS UP ALL DIRECT CONSTRUCTION COSTS ASSOCIATED WITH EACH EXCAVATION LIFT (MyN) LOOPS THROUGH ALL STAGES (N)
        Dim N, NL As Integer

        For N = 0 To ST.Count - 1

            'SUM UP STAGE DIRECT CONSTRUCTION COSTS AS CUMMULATIVE FROM START TO END
            If N = 0 Then 'FIRST ROW IN ST IS UNDISTURBED SOIL. NO COST ASSOCIATED WITH IT, SO IT WILL ALWAYS BE ZERO
                'INITIALIZE COSTS TO 0
                ST(N).Cost_S.Cexc = 0
                ST(N).Cost_S.Cexc_Back = 0
                ST(N).Cost_S.Cexc_BackI = 0
                ST(N).Cost_S.Cexc_BackM = 0
                ST(N).Cost_S.Cexc_Comp = 0
                ST(N).Cost_S.Cexc_Cont = 0
                ST(N).Cost_S.Cexc_Soil = 0
                ST(N).Cost_S.Cexc_Rock = 0
                ST(N).Cost_S.Cexc_Haul = 0
                ST(N).Cost_S.CexcT = 0
                ST(N).Cost_S.Cexc_BackT = 0
                ST(N).Cost_S.Cexc_BackIT = 0
                ST(N).Cost_S.Cexc_BackMT = 0
                ST(N).Cost_S.Cexc_CompT = 0
                ST(N).Cost_S.Cexc_ContT = 0
                ST(N).Cost_S.Cexc_SoilT = 0
                ST(N).Cost_S.Cexc_RockT = 0
                ST(N).Cost_S.Cexc_HaulT = 0
            Else
                NL = N - 1
                ST(N).Cost_S.Cexc_Back = ST(N).Cost_S.Cexc_BackI + ST(N).Cost_S.Cexc_BackM 'BACKFILL COSTS
                ' The contamination cost is the extra part of the selected multiplier applied to
                ' soil plus rock digging. Example: a multiplier of 1.25 on 8,000 of digging gives
                ' 2,000.
                ST(N).Cost_S.Cexc_Cont = (ST(N).Cost_S.Cexc_Soil + ST(N).Cost_S.Cexc_Rock) * (C.C_EXC.MC(C.C_EXC.ContaminationM) - 1)  'HAULING OF SOIL AND ROCK TO DISPOSAL
                ST(N).Cost_S.Cexc = ST(N).Cost_S.Cexc_Back + ST(N).Cost_S.Cexc_Comp +
                    ST(N).Cost_S.Cexc_Soil + ST(N).Cost_S.Cexc_Rock + ST(N).Cost_S.Cexc_Cont + ST(N).Cost_S.Cexc_Haul 'sum direct cost. indirect is added up from indirect factors in construction direct cost summary
                ' The running total equals the previous stage's total plus this lift's cost.
                ' Example: 30,000 plus 12,500 gives 42,500 at this stage.
                ST(N).Cost_S.CexcT = ST(NL).Cost_S.CexcT + ST(N).Cost_S.Cexc 'total cost
                ST(N).Cost_S.Cexc_BackT = ST(NL).Cost_S.Cexc_BackT + ST(N).Cost_S.Cexc_Back
                ST(N).Cost_S.Cexc_BackIT = ST(NL).Cost_S.Cexc_BackIT + ST(N).Cost_S.Cexc_BackI
                ST(N).Cost_S.Cexc_BackMT = ST(NL).Cost_S.Cexc_BackMT + ST(N).Cost_S.Cexc_BackM
                ST(N).Cost_S.Cexc_CompT = ST(NL).Cost_S.Cexc_CompT + ST(N).Cost_S.Cexc_Comp
                ST(N).Cost_S.Cexc_ContT = ST(NL).Cost_S.Cexc_ContT + ST(N).Cost_S.Cexc_Cont
                ST(N).Cost_S.Cexc_SoilT = ST(NL).Cost_S.Cexc_SoilT + ST(N).Cost_S.Cexc_Soil
                ST(N).Cost_S.Cexc_RockT = ST(NL).Cost_S.Cexc_RockT + ST(N).Cost_S.Cexc_Rock
                ST(N).Cost_S.Cexc_HaulT = ST(NL).Cost_S.Cexc_HaulT + ST(N).Cost_S.Cexc_Haul

            End If
        Next
    End Sub

End Module
