' Computes the cost of each construction stage for an excavation design section.
' Calculate_StageCost sizes and costs the base wall and each extra wall for the deepest excavation
' reached so far, then calls Calculate_NonWallStagesCostAndAddTotal, which adds tiebacks, struts,
' wales, slabs, excavation and dewatering and finishes with the stage total. Excavation results of
' the extra walls are folded into wall 0's stage cost in DS.Staging(0), while their dewatering
' results go into ST(MyN).Cost_S. Calculate_DewateringCosts turns water-level drops against a
' reference stage into well counts, pump counts and their costs. Running totals read the previous
' stage's StageCost, so stages must be costed in order from stage 0 upward.
Imports HelixPile.DeepEx
Imports HelixPile.Mohr_Circle
Imports ZedGraph
Imports HelixPile.RSort
Imports HelixPile.DeepEx2

Imports HelixPile.MOD_Bearing
Imports HelixPile.MOD_SPTR
Partial Module MOD_COST

#Region "Calculate_infield"

    ''' <summary>
    ''' Fills STC with the dewatering quantities and costs of stage MyN for wall MyW, comparing its
    ''' water levels with those of stage REF_N (MyN itself at stage 0, else MyN - 1 in the callers
    ''' here). Wells are priced at every stage, while pumping costs time times active pumps and is
    ''' zero when MyN equals REF_N. For MyN &gt; 0 it reads ST(MyN - 1).Cost_S, so the previous
    ''' stage must already be costed.
    ''' </summary>
    Public Sub Calculate_DewateringCosts(ByRef Minst As Double, _
                                        ByRef Mmat As Double, _
                                        ByRef MyW As MOD_WallResults.WallInstance, _
                                        ByVal MyN As Integer, _
                                        ByVal REF_N As Integer, _
                                        ByRef STC As StageCost, _
                                        ByRef C As COST, _
                                        ByRef ST As List(Of Stage), _
                                        ByVal IgnoreLeftSide As Boolean)

        '''' GET MY WALL EXCAVATION DEWATERING LEVEL
        Dim Zd, Zexc, Zrefd, Zrefexc As Double
        Dim Temp21, Temp22, SurfDepthL, SurfDepthR As Double
        Dim iiL, i As Integer

        ' OUTSIDE_D ends as the total well count and DEPTH_L_D as the active well count;
        ' OUTSIDE_Dexc, DEPTH_R_D and DEPTH_R_Dexc hold widths along the way.
        Dim OUTSIDE_D, OUTSIDE_Dexc, DEPTH_L_D, DEPTH_R_D, DEPTH_R_Dexc As Double
        Dim NoutsideD, NoutsideDexc, NleftD, NleftDexc As Boolean
        NoutsideD = False
        NoutsideDexc = False
        NleftD = False
        NleftDexc = False
        Dim zM, ZexcM As Double

        ' SurfDepthL is the wall X minus the X of stage 0's first left surface point. SurfDepthR
        ' is the X of its last right surface point plus MyW.W(). Both serve as widths in the
        ' computed well counts.
        SurfDepthL = MyW.X - ST(0).SurfaceL(0).X
        iiL = ST(0).SurfaceR.GetUpperBound(0)

        SurfDepthR = ST(0).SurfaceR(iiL).X + MyW.W()

        ' Reference levels come from stage REF_N; a current level below the reference marks a
        ' drawdown for this stage.
        Zrefd = ST(REF_N).Water.Z
        Zrefexc = ST(REF_N).Water.Zexc

        '''' Get De-watering depth At Active Stage Based
        '''' On Water Elevation
        Zd = ST(MyN).Water.Z
        Zexc = ST(MyN).Water.Zexc

        ' These two flags look at the active stage alone. They decide the active well count
        ' DEPTH_L_D and whether user-given pumps count as running.
        If Zd < Zrefd Then NoutsideD = True
        If Zexc < Zrefexc Then NoutsideDexc = True

        ''' CHECK IF IT IS NECESSARY TO KEEP WATER LEVEL AT THE INITIAL HEIGHT TO
        ''' ACCOUNT FOR LEFT SIDE OF EXCAVATION
        iiL = ST.Count - 1

        ' Scans every stage, not only MyN: if any stage's water elevation at the wall X lies below
        ' the reference, NleftD or NleftDexc is set, and those flags size the total well count.
        ' iiL keeps ST.Count - 1 after this loop and is used again for the time mode.
        For i = 0 To iiL
            ST(i).GetLeftRightWaterElev(zM, ZexcM, MyW.X)
            If zM < Zrefd Then NleftD = True
            If ZexcM < Zrefexc Then NleftDexc = True
        Next

        ' Ignoring the left side clears only the Z flags. The Zexc flags stay, so the SurfDepthR
        ' share can still be counted. Every caller shown passes False.
        If IgnoreLeftSide = True Then
            NoutsideD = False
            NleftD = False

        End If
        ''''''''''

        ''' GET NUMBER OF EXTRA WELLS OUTISDE MY WALL to be DEWATERED

        '''''' GET NUMBER OF WELLS IF NOT GIVEN BY THE USER
        If C.C_WTR.Include_wells = True Then
            ' With a user well count, OUTSIDE_D is Wells_Nuser, and DEPTH_L_D equals it only when
            ' this stage drops either level; otherwise DEPTH_L_D stays 0.
            If C.C_WTR.Wells_User = True Then
                OUTSIDE_D = C.C_WTR.Wells_Nuser
                If NoutsideD = True Then DEPTH_L_D = OUTSIDE_D
                If NoutsideDexc = True Then DEPTH_L_D = OUTSIDE_D

            Else


                ''' CHECK IF DEWATERING AREA OUTISDE EXCAVATION IS BASED ON EXCAVATION LENGTH OR
                ''' Single Stage Width


                Zd = 1
                ' Zd is reused here as a length multiplier: 1 for a single section, or C.Exc_PER
                ' when costs run over the excavation length.
                If C.Use_Length = True Then Zd = C.Exc_PER

                If NoutsideD = True Then OUTSIDE_D = SurfDepthL
                If NoutsideDexc = True Then OUTSIDE_Dexc = SurfDepthR

                ' Active well count is the width drawn down at this stage times the multiplier,
                ' over the square of the well spacing. E.g. SurfDepthL 20, SurfDepthR 30, both
                ' flags set, Zd 1 and Wells_SP 5 give (20 + 30) * 1 / 25 = 2 wells.
                DEPTH_L_D = (OUTSIDE_D + OUTSIDE_Dexc) * Zd / (C.C_WTR.Wells_SP ^ 2)

                If NleftD = True Then DEPTH_R_D = SurfDepthL
                If NleftDexc = True Then DEPTH_R_Dexc = SurfDepthR

                ' OUTSIDE_D is overwritten with the total well count from the any-stage flags,
                ' using the same formula.
                OUTSIDE_D = (DEPTH_R_D + DEPTH_R_Dexc) * Zd / (C.C_WTR.Wells_SP ^ 2)

            End If

        End If

        '''' GET WELL S TOTAL UNIT COST
        Temp21 = OUTSIDE_D * C.C_WTR.Wells_ST_D

        '''' GET ENTIRE WELL MATERIAL COST
        '''' Inside and outside
        Temp22 = Mmat * Temp21 * C.C_WTR.Wells_MAT

        '''' GET ENTIRE WELL INSTALLATION COST
        '''' Inside and outside
        Dim Mwell As Double
        ' Temp21 is the total well quantity, OUTSIDE_D times Wells_ST_D. Material (Temp22) and
        ' installation (Mwell) both scale it by a stage factor and a unit rate, so wells are
        ' priced from the total count, not the active one.
        Mwell = Minst * Temp21 * C.C_WTR.Wells_INST
        ''''''''''''''''

        Dim Npumps As Double
        Dim NpumpsACT As Double

        ''''' PUMPS

        If C.C_WTR.Include_Pumps = True Then
            ' A user pump count is always reported in Npumps, but counts as active only when this
            ' stage drops either water level.
            If C.C_WTR.Pumps_User = True Then
                Npumps = C.C_WTR.Pumps_Nuser
                If NoutsideD = True Then NpumpsACT = Npumps
                If NoutsideDexc = True Then NpumpsACT = Npumps
            Else

                ' Pumps for the total wells, rounded up and at least 1 when any wells exist.
                ' Assigning to the Integer i rounds to nearest with halves to even, so a mismatch
                ' means a fraction and Int(x + 1) gives the next whole number: 2.3 gives 3, 2.5
                ' gives 3, and 2.0 stays 2.
                Npumps = OUTSIDE_D / C.C_WTR.Pumps_Nwell
                If OUTSIDE_D > 0 Then
                    Npumps = Math.Max(Npumps, 1)
                    i = Npumps
                    If i <> Npumps Then
                        Npumps = Int(Npumps + 1)

                    End If
                End If

                ' Same rounding for the active pumps, based on DEPTH_L_D; only these drive the
                ' pumping cost.
                NpumpsACT = DEPTH_L_D / C.C_WTR.Pumps_Nwell
                If DEPTH_L_D > 0 Then

                    NpumpsACT = Math.Max(NpumpsACT, 1)
                    i = NpumpsACT
                    If i <> NpumpsACT Then
                        NpumpsACT = Int(NpumpsACT + 1)

                    End If
                End If

            End If
        End If
        ''''''''''''''

        ''' GET TIME MODE
        Dim mytime As Double

        ' Pumping duration: mode 0 uses a fixed time per stage, mode 1 divides the total time by
        ' iiL (ST.Count - 1 from the scan above), and mode 2 uses the stage's own duration. Any
        ' other TimeType leaves mytime at 0, so pumping then costs nothing.
        Select Case C.TimeType
            Case 0
                mytime = C.TimePerStage
            Case 1
                mytime = C.TimeTotal / iiL
            Case 2
                mytime = ST(MyN).Stage_Duration
        End Select
        ''''''''

        ''''''''''''
        ''' GET PAMPING COST

        Dim Mpump As Double

        ' A stage compared with itself, stage 0 in the callers here, has no pumping cost. E.g.
        ' time 10, 3 active pumps, Minst 1 and Pumps_INST 200 give 10 * 3 * 1 * 200 = 6000.
        If MyN = REF_N Then
            Mpump = 0.0#
        Else
            Mpump = mytime * NpumpsACT * Minst * C.C_WTR.Pumps_INST
        End If
        ''''''''''''''''''''''


        '''' GET TOTAL COSTS PER DEWATERING LENGTH PER STAGE

        STC.Time_Dewater = mytime

        ' Every cost field is cleared first, so that fields not set below, such as Cwtr_Pumps_IT
        ' at stage 0, keep no value from an earlier call.
        STC.Cwtr_Wells_INST = 0

        STC.Cwtr_Wells_MAT = 0

        STC.Cwtr_Pumps_I = 0

        STC.Cwtr_Pumps_IT = 0

        STC.Cwtr = 0

        STC.Cwtr_T = 0

        '''' GET REPORT QUANTITIES
        STC.WTR_Lwells = Temp21

        ' Report quantities: total and active pump counts, then total and active well counts.
        STC.WTR_nPumps = Npumps

        STC.WTR_nPumpsACT = NpumpsACT

        STC.WTR_nWells = OUTSIDE_D

        STC.WTR_nWellsACT = DEPTH_L_D

        '''''''''''''''''''

        STC.Cwtr_Wells_INST = Mwell

        STC.Cwtr_Wells_MAT = Temp22

        STC.Cwtr_Pumps_I = Mpump


        ' At stage 0 the running dewatering total equals the stage cost, wells included.
        If MyN = 0 Then

            STC.Cwtr = STC.Cwtr_Wells_INST + STC.Cwtr_Wells_MAT + STC.Cwtr_Pumps_I

            STC.Cwtr_T = STC.Cwtr

        End If

        If MyN > 0 Then

            DEPTH_L_D = ST(0).Cost_S.Cwtr_T
            DEPTH_R_D = ST(0).Cost_S.Cwtr_Pumps_I

            ' Cumulative pump cost starts from stage 0's pump cost, adds that of each stage from 0
            ' to MyN - 1, then this stage's. Stage 0 costed with REF_N = 0 has zero pump cost, so
            ' it adds nothing either time.
            For i = 0 To MyN - 1
                DEPTH_R_D = DEPTH_R_D + ST(i).Cost_S.Cwtr_Pumps_I
            Next

            STC.Cwtr_Pumps_IT = DEPTH_R_D + STC.Cwtr_Pumps_I

            ' After stage 0 the running total grows only by pumping: wells enter Cwtr_T once, at
            ' stage 0, while the per-stage Cwtr still carries well costs at every stage.
            STC.Cwtr_T = ST(MyN - 1).Cost_S.Cwtr_T + STC.Cwtr_Pumps_I

            STC.Cwtr = STC.Cwtr_Wells_INST + STC.Cwtr_Wells_MAT + STC.Cwtr_Pumps_I

        End If

    End Sub

    ''' <summary>
    ''' Costs stage MyN of design section DS. The base wall (index 0) and each extra wall
    ''' 1..GetNumberOfWalls are sized for the deepest excavation reached up to this stage, and their
    ''' quantities and costs are added into wall 0's stage cost. Then shared wall elements and
    ''' non-wall items are costed. Every wall's section comes from DS.GetWallSection.
    ''' </summary>
    Public Sub Calculate_StageCost(ByVal MyN As Integer, _
                                       ByRef ST As List(Of Stage), _
                                           ByRef SP As List(Of Support), _
                                            ByRef GWT As GroundWater, _
                                            ByRef B As Boring, _
                                       ByRef C As COST, _
                                       ByRef MyI As ProjectInformation, _
                                    ByRef DS As DesignSection, _
                                    ByRef OptUseUserLength As Boolean, _
                                    ByRef UserLength As Double, _
                                        ByRef P3 As Project3D_Deep, _
                                       ByRef MyStruts As List(Of Strut), _
                                            ByRef MyTiebacks() As Tieback)

        Dim iiL As Integer

        '''' GET BOUNDARY ELEVATIONS FOR COST CALCULATIONS PER STAGE
        Dim D_Stage As Double
        Dim D_Actual As Double
        Dim D_ActualB As Double

        Dim MOL1, MOL2 As Double

        ' MOL1 and MOL2 are passed on as the installation and material factors Minst and Mmat.
        COST_SetInstallationMaterialFactors(C, MOL1, MOL2)

        iiL = ST.Count - 1

        ' The base wall is sized for the greatest wall-top-to-excavation depth over stages 0..MyN,
        ' so a later shallower stage keeps the earlier depth. E.g. top 10 and levels 7, 4, 5 give
        ' depths 3, 6, 5 and D_Actual 6. D_Actual starts at 0, so negative depths give 0.
        For i As Integer = 0 To MyN

            D_Stage = DS.Staging(0).MyWall.Top - DS.Staging(0).S(i).GetExcavationLevel()
            D_Actual = Math.Max(D_Actual, D_Stage)

        Next

        ' Base wall quantities and costs go into ST(MyN).Cost_S only while that wall is active at
        ' this stage.
        If DS.BaseWallIsActive(0, MyN) Then


            ''''''''
            Calculate_Wall_Quantities(DS.GetWallSection(0, P3), ST(MyN).Cost_S, _
        C, B, C.Use_Length, MyI, D_Actual, _
       DS.Staging(0).RT_Wal, _
       DS.Staging(0).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(0).MyWall, P3)

            '''''
            CostCalc_Wall(MOL1, MOL2, _
                                        DS.GetWallSection(0, P3), C, ST(MyN).Cost_S, ST, MyN, B, MyI, DS.Staging(0).RT_Wal, _
                                        False, OptUseUserLength, UserLength, DS.Staging(0).Wres, DS.Staging(0).MyWall.L, DS.Staging(0).MyWall, P3)


        End If

        If DS.GetNumberOfWalls > 0 Then

            iiL = DS.GetNumberOfWalls


            For i As Integer = 1 To iiL
                D_ActualB = 0

                For j As Integer = 0 To MyN
                    Dim D_Stageb As Double
                    ' Extra walls take each stage's excavation elevation from their own results,
                    ' the EL entry at index iExc(j).
                    D_Stageb = DS.Staging(i).MyWall.Top - DS.Staging(i).Wres.RES.EL(DS.Staging(i).Wres.RES.iExc(j))

                    ' D_ActualB is reset per wall, so each wall is sized with the greatest
                    ' depth found for it.
                    D_ActualB = Math.Max(D_ActualB, D_Stageb)
                Next

                ' Quantities are recomputed only for an active wall, while the quantity add,
                ' CostCalc_Wall and the stage-cost add below run for every extra wall.
                If DS.BaseWallIsActive(i, MyN) Then

                    Calculate_Wall_Quantities(DS.GetWallSection(i, P3), DS.Staging(i).S(MyN).Cost_S, _
        C, B, C.Use_Length, MyI, D_ActualB, _
       DS.Staging(i).RT_Wal, _
       DS.Staging(i).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(i).MyWall, P3)


                End If

                ' Wall i's quantities are added into wall 0's stage cost before wall i is costed.
                COST_Add_WallQuantities(DS.Staging(0).S(MyN).Cost_S, DS.Staging(i).S(MyN).Cost_S)


                CostCalc_Wall(MOL1, MOL2, _
                                        DS.GetWallSection(i, P3), C, DS.Staging(i).S(MyN).Cost_S, DS.Staging(i).S, MyN, B, MyI, DS.Staging(i).RT_Wal, _
                                        False, OptUseUserLength, UserLength, DS.Staging(i).Wres, DS.Staging(i).MyWall.L, DS.Staging(i).MyWall, P3)


                ' Wall i's stage cost is added into wall 0's after CostCalc_Wall has filled it.
                COST_Add_WallStageCost(DS.Staging(0).S(MyN).Cost_S, DS.Staging(i).S(MyN).Cost_S)


            Next

        End If


        '''''''''''''
        Cost_AddAllWallElements(DS, MyN, C, DS.Staging(0).S(MyN).Cost_S, MOL1, MOL2, B, MyI, OptUseUserLength, UserLength, P3)
        ''''''''''''''

        Calculate_NonWallStagesCostAndAddTotal(MyN, ST, SP, GWT, B, C, MyI, DS, OptUseUserLength, UserLength, P3, MOL1, MOL2, MyStruts, MyTiebacks)


    End Sub


    ''' <summary>
    ''' Same as the overload above, except that wall 0 uses the given WallSec0. An extra wall whose
    ''' MyWallIndex matches wall 0's reuses WallSec0 instead of calling DS.GetWallSection. Here an
    ''' inactive extra wall also skips the quantity add and CostCalc_Wall; only
    ''' COST_Add_WallStageCost runs for every extra wall.
    ''' </summary>
    Public Sub Calculate_StageCost(ByVal MyN As Integer, _
                                      ByRef ST As List(Of Stage), _
                                          ByRef SP As List(Of Support), _
                                           ByRef GWT As GroundWater, _
                                           ByRef B As Boring, _
                                      ByRef C As COST, _
                                      ByRef MyI As ProjectInformation, _
                                   ByRef DS As DesignSection, _
                                   ByRef OptUseUserLength As Boolean, _
                                   ByRef UserLength As Double, _
                                       ByRef P3 As Project3D_Deep, _
                                      ByRef MyStruts As List(Of Strut), _
                                           ByRef MyTiebacks() As Tieback, _
                                           ByRef WallSec0 As Wall)

        Dim iiL As Integer

        '''' GET BOUNDARY ELEVATIONS FOR COST CALCULATIONS PER STAGE
        Dim D_Stage As Double
        Dim D_Actual As Double
        Dim D_ActualB As Double

        Dim MOL1, MOL2 As Double

        COST_SetInstallationMaterialFactors(C, MOL1, MOL2)

        iiL = ST.Count - 1

        For i As Integer = 0 To MyN

            D_Stage = DS.Staging(0).MyWall.Top - DS.Staging(0).S(i).GetExcavationLevel()
            D_Actual = Math.Max(D_Actual, D_Stage)

        Next

        If DS.BaseWallIsActive(0, MyN) Then


            ''''''''
            Calculate_Wall_Quantities(WallSec0, ST(MyN).Cost_S, _
        C, B, C.Use_Length, MyI, D_Actual, _
       DS.Staging(0).RT_Wal, _
       DS.Staging(0).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(0).MyWall, P3)

            '''''
            CostCalc_Wall(MOL1, MOL2, _
                                        WallSec0, C, ST(MyN).Cost_S, ST, MyN, B, MyI, DS.Staging(0).RT_Wal, _
                                        False, OptUseUserLength, UserLength, DS.Staging(0).Wres, DS.Staging(0).MyWall.L, DS.Staging(0).MyWall, P3)


        End If

        If DS.GetNumberOfWalls > 0 Then

            iiL = DS.GetNumberOfWalls


            For i As Integer = 1 To iiL
                D_ActualB = 0

                For j As Integer = 0 To MyN
                    Dim D_Stageb As Double
                    D_Stageb = DS.Staging(i).MyWall.Top - DS.Staging(i).Wres.RES.EL(DS.Staging(i).Wres.RES.iExc(j))

                    D_ActualB = Math.Max(D_ActualB, D_Stageb)
                Next

                If DS.MyWall(i).MyWallIndex = DS.MyWall(0).MyWallIndex Then

                    If DS.BaseWallIsActive(i, MyN) Then 'in case the other walls have different deformation profile
                        Calculate_Wall_Quantities(WallSec0, DS.Staging(i).S(MyN).Cost_S, _
      C, B, C.Use_Length, MyI, D_ActualB, _
     DS.Staging(i).RT_Wal, _
     DS.Staging(i).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(i).MyWall, P3)

                        COST_Add_WallQuantities(DS.Staging(0).S(MyN).Cost_S, DS.Staging(i).S(MyN).Cost_S)

                        CostCalc_Wall(MOL1, MOL2, _
                                            WallSec0, C, DS.Staging(i).S(MyN).Cost_S, DS.Staging(i).S, MyN, B, MyI, DS.Staging(i).RT_Wal, _
                                            False, OptUseUserLength, UserLength, DS.Staging(i).Wres, DS.Staging(i).MyWall.L, DS.Staging(i).MyWall, P3)

                    End If
                Else


                    If DS.BaseWallIsActive(i, MyN) Then
                        Calculate_Wall_Quantities(DS.GetWallSection(i, P3), DS.Staging(i).S(MyN).Cost_S, _
      C, B, C.Use_Length, MyI, D_ActualB, _
     DS.Staging(i).RT_Wal, _
     DS.Staging(i).MyWall.L, False, OptUseUserLength, UserLength, DS.Staging(i).MyWall, P3)

                        COST_Add_WallQuantities(DS.Staging(0).S(MyN).Cost_S, DS.Staging(i).S(MyN).Cost_S)

                        CostCalc_Wall(MOL1, MOL2, _
                                            DS.GetWallSection(i, P3), C, DS.Staging(i).S(MyN).Cost_S, DS.Staging(i).S, MyN, B, MyI, DS.Staging(i).RT_Wal, _
                                            False, OptUseUserLength, UserLength, DS.Staging(i).Wres, DS.Staging(i).MyWall.L, DS.Staging(i).MyWall, P3)

                    End If

                End If

                ' This runs even for an inactive wall, adding whatever wall i's Cost_S holds at
                ' this stage.
                COST_Add_WallStageCost(DS.Staging(0).S(MyN).Cost_S, DS.Staging(i).S(MyN).Cost_S)


            Next

        End If


        '''''''''''''
        Cost_AddAllWallElements(DS, MyN, C, DS.Staging(0).S(MyN).Cost_S, MOL1, MOL2, B, MyI, OptUseUserLength, UserLength, P3)
        ''''''''''''''

        Calculate_NonWallStagesCostAndAddTotal(MyN, ST, SP, GWT, B, C, MyI, DS, OptUseUserLength, UserLength, P3, MOL1, MOL2, MyStruts, MyTiebacks)


    End Sub

    ''' <summary>
    ''' Costs tiebacks, struts, wales, slabs, excavation and dewatering for stage MyN. It folds the
    ''' extra walls' results into the section's stage cost and finishes with the total and the cost
    ''' per excavated area. Excavation and dewatering compare stage MyN with MyN - 1, or with itself
    ''' at stage 0.
    ''' </summary>
    Public Sub Calculate_NonWallStagesCostAndAddTotal(MyN As Integer, ByRef ST As List(Of Stage), _
                                           ByRef SP As List(Of Support), _
                                            ByRef GWT As GroundWater, _
                                            ByRef B As Boring, _
                                       ByRef C As COST, _
                                       ByRef MyI As ProjectInformation, _
                                    ByRef DS As DesignSection, _
                                    ByRef OptUseUserLength As Boolean, _
                                    ByRef UserLength As Double, _
                                     ByRef P3 As Project3D_Deep, _
                                     ByRef Minst As Double, _
                                     ByRef Mmat As Double, _
                                        ByRef MyStruts As List(Of Strut), _
                                            ByRef MyTiebacks() As Tieback)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''' TIEBACK

        Calculate_TiebackCost(Minst, Mmat, MyN, ST(MyN).Cost_S, ST(MyN), SP, B, C, MyI, P3)


        '''''''''''END TIEBACK

        Calculate_StrutCost_SumStrutQuantities(Minst, Mmat, MyN, ST(MyN).Cost_S, C, SP, MyStruts, MyI, P3)


        '''''''''''''' WALE BEAMS 
        Calculate_WaleQuantities(ST(MyN).Cost_S, C, SP, MyN, MyI, DS)

        Calculate_WaleCost(Minst, Mmat, ST(MyN).Cost_S, C)

        Calculate_WaleBeamQuantitiesCosts(DS, ST(MyN).Cost_S, C, MyN, MyI, Minst, Mmat, P3)

        '''''''''''''' PREPARE SLABS
        CostCalc_Slabs(Minst, Mmat, SP, ST(MyN).Cost_S, C, MyN, MyI, P3)


        '''''''''''''

        ''''''''
        If MyN = 0 Then
            ' Stage 0 is compared with itself. The base wall passes False to Calc_Exc_COST, while
            ' the extra walls below pass True and use their own stage lists.
            Calc_Exc_COST(Minst, Mmat, MyN, MyN, ST(MyN).Cost_S, C, ST, DS.Staging(0).MyWall, B, MyI, False, P3)

        ElseIf MyN > 0 Then
            Dim iPrev As Integer = MyN - 1
            Calc_Exc_COST(Minst, Mmat, MyN, iPrev, ST(MyN).Cost_S, C, ST, DS.Staging(0).MyWall, B, MyI, False, P3)

        End If
        '''


        Dim iiL As Integer


        If DS.GetNumberOfWalls > 0 Then

            iiL = DS.GetNumberOfWalls
            ' Staging indices 1..GetNumberOfWalls are the extra walls; index 0 is the base wall.
            For i As Integer = 1 To iiL

                If MyN = 0 Then
                    Calc_Exc_COST(Minst, Mmat, MyN, MyN, DS.Staging(i).S(MyN).Cost_S, C, DS.Staging(i).S, DS.Staging(i).MyWall, B, MyI, True, P3)

                ElseIf MyN > 0 Then
                    Dim iPrev As Integer = MyN - 1
                    Calc_Exc_COST(Minst, Mmat, MyN, iPrev, DS.Staging(i).S(MyN).Cost_S, C, DS.Staging(i).S, DS.Staging(i).MyWall, B, MyI, True, P3)

                End If
                ' Wall i's costs at the previous stage; all zero at stage 0.
                Dim PrevI As StageCost = If(MyN > 0, DS.Staging(i).S(MyN - 1).Cost_S, New StageCost)

                'exc adds
                DS.Staging(0).S(MyN).Cost_S.Vexc_Back = DS.Staging(0).S(MyN).Cost_S.Vexc_Back + DS.Staging(i).S(MyN).Cost_S.Vexc_Back
                ' Every excavation volume and cost of wall i is added into wall 0's stage cost. A
                ' running total (...T) takes only wall i's increment over the previous stage, since
                ' wall 0's running total already holds wall i's earlier stages. A field left out
                ' here drops from the section total.
                DS.Staging(0).S(MyN).Cost_S.Vexc_BackT = DS.Staging(0).S(MyN).Cost_S.Vexc_BackT + DS.Staging(i).S(MyN).Cost_S.Vexc_BackT - PrevI.Vexc_BackT

                DS.Staging(0).S(MyN).Cost_S.Vexc_Comp = DS.Staging(0).S(MyN).Cost_S.Vexc_Comp + DS.Staging(i).S(MyN).Cost_S.Vexc_Comp
                DS.Staging(0).S(MyN).Cost_S.Vexc_CompT = DS.Staging(0).S(MyN).Cost_S.Vexc_CompT + DS.Staging(i).S(MyN).Cost_S.Vexc_CompT - PrevI.Vexc_CompT

                DS.Staging(0).S(MyN).Cost_S.Vexc_Cont = DS.Staging(0).S(MyN).Cost_S.Vexc_Cont + DS.Staging(i).S(MyN).Cost_S.Vexc_Cont
                DS.Staging(0).S(MyN).Cost_S.Vexc_ContT = DS.Staging(0).S(MyN).Cost_S.Vexc_ContT + DS.Staging(i).S(MyN).Cost_S.Vexc_ContT - PrevI.Vexc_ContT

                DS.Staging(0).S(MyN).Cost_S.Vexc_Haul = DS.Staging(0).S(MyN).Cost_S.Vexc_Haul + DS.Staging(i).S(MyN).Cost_S.Vexc_Haul
                DS.Staging(0).S(MyN).Cost_S.Vexc_HaulT = DS.Staging(0).S(MyN).Cost_S.Vexc_HaulT + DS.Staging(i).S(MyN).Cost_S.Vexc_HaulT - PrevI.Vexc_HaulT

                DS.Staging(0).S(MyN).Cost_S.Vexc_Rock = DS.Staging(0).S(MyN).Cost_S.Vexc_Rock + DS.Staging(i).S(MyN).Cost_S.Vexc_Rock
                DS.Staging(0).S(MyN).Cost_S.Vexc_RockT = DS.Staging(0).S(MyN).Cost_S.Vexc_RockT + DS.Staging(i).S(MyN).Cost_S.Vexc_RockT - PrevI.Vexc_RockT

                DS.Staging(0).S(MyN).Cost_S.Vexc_Soil = DS.Staging(0).S(MyN).Cost_S.Vexc_Soil + DS.Staging(i).S(MyN).Cost_S.Vexc_Soil
                DS.Staging(0).S(MyN).Cost_S.Vexc_SoilT = DS.Staging(0).S(MyN).Cost_S.Vexc_SoilT + DS.Staging(i).S(MyN).Cost_S.Vexc_SoilT - PrevI.Vexc_SoilT

                ' Cexc and the other fields without a T suffix are per-stage values, so each is
                ' added whole.
                DS.Staging(0).S(MyN).Cost_S.Cexc = DS.Staging(0).S(MyN).Cost_S.Cexc + DS.Staging(i).S(MyN).Cost_S.Cexc

                DS.Staging(0).S(MyN).Cost_S.Cexc_Back = DS.Staging(0).S(MyN).Cost_S.Cexc_Back + DS.Staging(i).S(MyN).Cost_S.Cexc_Back
                DS.Staging(0).S(MyN).Cost_S.Cexc_BackT = DS.Staging(0).S(MyN).Cost_S.Cexc_BackT + DS.Staging(i).S(MyN).Cost_S.Cexc_BackT - PrevI.Cexc_BackT

                DS.Staging(0).S(MyN).Cost_S.Cexc_Comp = DS.Staging(0).S(MyN).Cost_S.Cexc_Comp + DS.Staging(i).S(MyN).Cost_S.Cexc_Comp
                DS.Staging(0).S(MyN).Cost_S.Cexc_CompT = DS.Staging(0).S(MyN).Cost_S.Cexc_CompT + DS.Staging(i).S(MyN).Cost_S.Cexc_CompT - PrevI.Cexc_CompT

                DS.Staging(0).S(MyN).Cost_S.Cexc_Cont = DS.Staging(0).S(MyN).Cost_S.Cexc_Cont + DS.Staging(i).S(MyN).Cost_S.Cexc_Cont
                DS.Staging(0).S(MyN).Cost_S.Cexc_ContT = DS.Staging(0).S(MyN).Cost_S.Cexc_ContT + DS.Staging(i).S(MyN).Cost_S.Cexc_ContT - PrevI.Cexc_ContT

                DS.Staging(0).S(MyN).Cost_S.Cexc_Haul = DS.Staging(0).S(MyN).Cost_S.Cexc_Haul + DS.Staging(i).S(MyN).Cost_S.Cexc_Haul
                DS.Staging(0).S(MyN).Cost_S.Cexc_HaulT = DS.Staging(0).S(MyN).Cost_S.Cexc_HaulT + DS.Staging(i).S(MyN).Cost_S.Cexc_HaulT - PrevI.Cexc_HaulT

                DS.Staging(0).S(MyN).Cost_S.Cexc_Rock = DS.Staging(0).S(MyN).Cost_S.Cexc_Rock + DS.Staging(i).S(MyN).Cost_S.Cexc_Rock
                DS.Staging(0).S(MyN).Cost_S.Cexc_RockT = DS.Staging(0).S(MyN).Cost_S.Cexc_RockT + DS.Staging(i).S(MyN).Cost_S.Cexc_RockT - PrevI.Cexc_RockT

                DS.Staging(0).S(MyN).Cost_S.Cexc_Soil = DS.Staging(0).S(MyN).Cost_S.Cexc_Soil + DS.Staging(i).S(MyN).Cost_S.Cexc_Soil
                DS.Staging(0).S(MyN).Cost_S.Cexc_SoilT = DS.Staging(0).S(MyN).Cost_S.Cexc_SoilT + DS.Staging(i).S(MyN).Cost_S.Cexc_SoilT - PrevI.Cexc_SoilT

                DS.Staging(0).S(MyN).Cost_S.CexcT = DS.Staging(0).S(MyN).Cost_S.CexcT + DS.Staging(i).S(MyN).Cost_S.CexcT - PrevI.CexcT

            Next


        End If

        ''''''''''''
        If MyN = 0 Then
            ' Base wall dewatering goes into ST(MyN).Cost_S with IgnoreLeftSide False. Stage 0
            ' uses itself as reference, so it has no pumping cost.
            Calculate_DewateringCosts(Minst, Mmat, DS.Staging(0).MyWall, MyN, MyN, ST(MyN).Cost_S, C, ST, False)
        ElseIf MyN > 0 Then
            Dim iPrev As Integer = MyN - 1
            Calculate_DewateringCosts(Minst, Mmat, DS.Staging(0).MyWall, MyN, iPrev, ST(MyN).Cost_S, C, ST, False)

        End If

        If DS.GetNumberOfWalls > 0 Then

            iiL = DS.GetNumberOfWalls
            For i As Integer = 1 To iiL

                If MyN = 0 Then
                    Calculate_DewateringCosts(Minst, Mmat, DS.Staging(i).MyWall, MyN, MyN, DS.Staging(i).S(MyN).Cost_S, C, DS.Staging(i).S, False)
                ElseIf MyN > 0 Then
                    Dim iPrev As Integer = MyN - 1
                    Calculate_DewateringCosts(Minst, Mmat, DS.Staging(i).MyWall, MyN, iPrev, DS.Staging(i).S(MyN).Cost_S, C, DS.Staging(i).S, False)
                End If
                ' Wall i's costs at the previous stage; all zero at stage 0.
                Dim PrevI As StageCost = If(MyN > 0, DS.Staging(i).S(MyN - 1).Cost_S, New StageCost)

                ' Dewatering results of the extra walls are summed into ST(MyN).Cost_S, while
                ' excavation results above go into DS.Staging(0). As there, a running total takes
                ' only wall i's increment over the previous stage.
                ST(MyN).Cost_S.A_Dewater = ST(MyN).Cost_S.A_Dewater + DS.Staging(i).S(MyN).Cost_S.A_Dewater

                ST(MyN).Cost_S.Cwtr = ST(MyN).Cost_S.Cwtr + DS.Staging(i).S(MyN).Cost_S.Cwtr

                ST(MyN).Cost_S.Cwtr_Pumps_I = ST(MyN).Cost_S.Cwtr_Pumps_I + DS.Staging(i).S(MyN).Cost_S.Cwtr_Pumps_I
                ST(MyN).Cost_S.Cwtr_Pumps_IT = ST(MyN).Cost_S.Cwtr_Pumps_IT + DS.Staging(i).S(MyN).Cost_S.Cwtr_Pumps_IT - PrevI.Cwtr_Pumps_IT
                ST(MyN).Cost_S.Cwtr_T = ST(MyN).Cost_S.Cwtr_T + DS.Staging(i).S(MyN).Cost_S.Cwtr_T - PrevI.Cwtr_T

                ' Well costs are per-stage values and are added whole.
                ST(MyN).Cost_S.Cwtr_Wells_INST = ST(MyN).Cost_S.Cwtr_Wells_INST + DS.Staging(i).S(MyN).Cost_S.Cwtr_Wells_INST
                ST(MyN).Cost_S.Cwtr_Wells_MAT = ST(MyN).Cost_S.Cwtr_Wells_MAT + DS.Staging(i).S(MyN).Cost_S.Cwtr_Wells_MAT

            Next


        End If


        ' COST_ADD_TOTAL runs before C_Total is read for the ratio below.
        COST_ADD_TOTAL(ST(MyN).Cost_S, C)
        Try
            Dim iL As Double = 1
            If C.Use_Length = True Then iL = C.Exc_L
            ' Cost per excavated area is C_Total over length (C.Exc_L when Use_Length, else 1)
            ' times the active depth, with depth floored at 1. E.g. C_Total 50000, Exc_L 100, top
            ' 10 and level 2 give 50000 / (100 * 8) = 62.5.
            Dim Dactual As Double = ST(MyN).WallTopActive - DesignSection.GetExcavationLevel(ST(MyN))

            Dactual = Math.Max(Dactual, 1.0#)
            ST(MyN).Cost_S.C_TotalPerExcA = ST(MyN).Cost_S.C_Total / (iL * Dactual)

        Catch ex As Exception
            ' Any exception inside the block leaves the ratio at 0 instead of ending the stage
            ' costing.
            ST(MyN).Cost_S.C_TotalPerExcA = 0.0#

        End Try

    End Sub


#End Region

End Module
