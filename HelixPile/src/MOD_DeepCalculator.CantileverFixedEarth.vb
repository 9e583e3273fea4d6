' Checks a cantilever wall stage for fixed-earth behaviour, starting from the result of a
' free-earth run. It records two sets of driving and resisting pressures, one for each side
' arrangement, and finds the depth of peak moment below the excavation. It then searches node
' pairs below that depth for a cut-off node where the moment about the peak balances it and the
' net force nearly closes. Pressures below the cut-off are made equal on both sides. The routine
' then rebuilds total pressures, shear, moment, slope and deflection for stage MyN and stores them
' in the wall results. Place_LineLoadQ places line loads on wall nodes, and Place_TotalPres
' chooses which total-pressure builder to use.
Option Explicit On
Option Strict On
Imports HelixPile.MOD_DeepGlobals
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MOD_ScratchWriter
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODsoils
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_Angle
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_PassiveFailure
Imports HelixPile.MODsections
Imports HelixPile.MODwater
Imports HelixPile.MOD_Stages
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MOD_LoadCombinations
Imports HelixPile.MOD_SoilErosion
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StandardSegments
Imports DeepEx
Imports DeepEx.MOD_DeepEx
Imports HelixPile.MOD_Location

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Overwrites MyW.RES moment and shear, MyW.an and MyW.dx for stage MyN, and sets
    ''' MYST.HasFailed, ReqToe and ToeFS. Dr_Side must be -1 or 1; any other value skips every
    ''' pressure swap, and the search then runs on unswapped arrays.
    ''' </summary>
    Public Sub Cantilever_FixedEarth(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MySTF As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring,
                                     ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef TXT_UP As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyFRM As FormMainNew, ByRef OptAllow3D As Boolean, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim tempstring As String
        '****************************************************************************
        '*                                                                          *
        '*  Name: Cantilever_FixedEarth          Date: 5/17/2009                    *
        '*                                                                          *
        '*  Description: This routine calculates the deflections of any given      *
        '*   stage for either right or left sides of the excavation, based on      *
        '*   equilibrium and a fixed earth analysis.                               *
        '*                                                                          *
        '****************************************************************************
        Dim i As Integer, Z As Double, nI As Integer, i5 As Integer, M As Double, C_i As Double, C_j As Double
        Dim Mbot As Double, Rcur As Double, M1 As Double, M2 As Double, i1 As Integer, i2 As Integer, i3 As Integer, Cj As Double
        Dim Mdr As Double, Mres As Double, Area() As Double, B() As Double, Sb As Double, Fbal As Double, UseNetWater As Boolean
        Dim M_active As Double, M_passive As Double, N As Integer, MTop As Double, Ubound As Integer
        Dim RTop As Double, RE As Double
        Dim DR_LeftI() As Double, DR_LeftJ() As Double, DR_RightI() As Double, DR_RightJ() As Double
        Dim RES_LeftI() As Double, RES_LeftJ() As Double, RES_RightI() As Double, RES_RightJ() As Double, ELPASS As Double
        Dim TotPresI() As Double, TotPresJ() As Double, QL() As Double, VE() As Double
        Dim DELTA() As Double, OMEGA() As Double, DE() As Double, Oe() As Double
        Dim isStress2 As Boolean, Fwater_DR As Double, Fwater_RES As Double, Tempi As Integer, i4 As Integer
        Dim MyXML_Res1 As MyXML_Result
        Dim VJmax As Double, iAx As Integer, VAx As Double
        Dim MaxTemp As Double
        Dim bm As Double, IBreak As Integer, bmOLD As Double, iBreakOLD As Integer
        Dim FirstWithReverseMomentsB As Boolean, Isectras As Integer, RsectA1 As Integer
        Dim JTemp As Integer, SeismicFactorDr As Double, Seisfactor As Double, SeisFactorRes As Double, IsCoastal As Boolean
        Dim FloodFactorDr As Double
        ' All work arrays run from index 0 to Nd, one slot per wall node.
        N = MyW.Nd()
        ReDim Area(N)
        ReDim B(N)
        ReDim TotPresI(N)
        ReDim TotPresJ(N)
        ReDim QL(N)
        ReDim VE(N)
        ReDim DELTA(N)
        ReDim OMEGA(N)
        ReDim DE(N)
        ReDim Oe(N)
        MYST.ToeFS_CALC_TYPE = 0
        For i = 0 To N
            Oe(i) = 0.0#
            VE(i) = 0.0#
        Next i
        ' The free-earth run supplies the SpL/SpR pressures and the RES moments and shears that
        ' are read below. If it sets HasFailed, the whole fixed-earth pass is skipped.
        Cantilever_FreeEarth(MyN, MyW, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor,
                             EchoString, MySpaceS, False, MyXML, Winst, P3)

        If Not MYST.HasFailed Then
            Fwater_DR = tempUserCode.S(SoilCase1).F_WaterDR
            Fwater_RES = tempUserCode.S(SoilCase1).F_WaterRES
            i2 = MYST.SurfaceL.GetUpperBound(0)
            ' The passive elevation is the lower of the last left-surface point and the first
            ' right-surface point. Winst.ELpass can only lower it further.
            ELPASS = Min(MYST.SurfaceL(i2).Y, MYST.SurfaceR(0).Y)
            If Winst.UseElPass Then
                ELPASS = Min(ELPASS, Winst.ELpass)
            End If
            isStress2 = UseNetWaterMethod(MYST, tempUserCode.S(0))

            ' Line loads are needed before any total-pressure or moment sum, because Mbot_about_i,
            ' Total_F_i1toi2 and Place_Shear all take QL.
            Place_LineLoadQ(MyN, QL, MyW, MYST, MyGWT, MyB, ELPASS, Dr_Side, Windex, DS, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
            Array_TransferSingleRowToDoubleArray(QL, MyW.QL, MyN)
            ReDim DR_LeftI(MyW.Nd)
            ReDim DR_LeftJ(MyW.Nd)
            ReDim DR_RightI(MyW.Nd)
            ReDim DR_RightJ(MyW.Nd())
            ReDim RES_LeftI(MyW.Nd)
            ReDim RES_LeftJ(MyW.Nd)
            ReDim RES_RightI(MyW.Nd)
            ReDim RES_RightJ(MyW.Nd())

            ' First capture. The wall pressures are still those left by the free-earth run, so
            ' they are stored as the driving set for the Dr_Side face and the resisting set for
            ' the opposite face.
            Select Case Dr_Side
                Case -1
                    'place driving pressures
                    For i = 0 To MyW.Nd()
                        DR_LeftI(i) = MyW.SpLI(i).R(MyN)
                        DR_LeftJ(i) = MyW.SpLJ(i).R(MyN)
                        RES_RightI(i) = MyW.SpRI(i).R(MyN)
                        RES_RightJ(i) = MyW.SpRJ(i).R(MyN)
                    Next i
                Case 1
                    'place driving pressures
                    For i = 0 To MyW.Nd()
                        DR_RightI(i) = MyW.SpLI(i).R(MyN)
                        DR_RightJ(i) = MyW.SpLJ(i).R(MyN)
                        RES_LeftI(i) = MyW.SpRI(i).R(MyN)
                        RES_LeftJ(i) = MyW.SpRJ(i).R(MyN)
                    Next i
            End Select
            'first assume net resisting pressure EQ to net driving pressure
            'for the entire wall over the sloping segment
            'store the results
            MyXML_Res1 = New MyXML_Result
            ' Pressures are placed again with the side codes swapped (1 for acting and -1 for
            ' resisting when Dr_Side is -1), so the wall arrays now hold the reverse arrangement.
            Select Case Dr_Side
                Case -1
                    Place_ActingPressures1(MyN, MyW, MYST, MySTF, MyGWT, MyB, MyU, 1, MySoils, tempUserCode, DS, False, TXT_UP, UseCustomLineMode, MyXML_Res1, MyFRM, False, Windex, OptAllow3D, Winst, MyScratch, P3)
                    'place resisting pressures
                    Place_ResistingPressures1(Windex, MyN, MyW, MYST, MySTF, MyGWT, MyB, -1, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MySpaceS, tempstring, False, MyXML, TXT_UP, MyFRM, False, Winst, P3)
                Case 1
                    'place driving pressures
                    Place_ActingPressures1(MyN, MyW, MYST, MySTF, MyGWT, MyB, MyU, -1, MySoils, tempUserCode, DS, False, TXT_UP, UseCustomLineMode, MyXML_Res1, MyFRM, False, Windex, OptAllow3D, Winst, MyScratch, P3)
                    'place resisting pressures
                    Place_ResistingPressures1(Windex, MyN, MyW, MYST, MySTF, MyGWT, MyB, 1, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MySpaceS, tempstring, False, MyXML, TXT_UP, MyFRM, False, Winst, P3)
            End Select
            ' Second capture. It fills the two arrays the first capture left empty, so all eight
            ' arrays are filled for the search that follows.
            Select Case Dr_Side
                Case -1
                    For i = 0 To MyW.Nd()
                        DR_RightI(i) = MyW.SpLI(i).R(MyN)
                        DR_RightJ(i) = MyW.SpLJ(i).R(MyN)
                        RES_LeftI(i) = MyW.SpRI(i).R(MyN)
                        RES_LeftJ(i) = MyW.SpRJ(i).R(MyN)
                    Next i
                Case 1
                    For i = 0 To MyW.Nd()
                        DR_LeftI(i) = MyW.SpLI(i).R(MyN)
                        DR_LeftJ(i) = MyW.SpLJ(i).R(MyN)
                        RES_RightI(i) = MyW.SpRI(i).R(MyN)
                        RES_RightJ(i) = MyW.SpRJ(i).R(MyN)
                    Next i
            End Select


            'For each wall gridpoint, find the lowest point of intsect with pp=ppdr
            MaxTemp = MyW.RES.M(0, MyN)
            ' Moment search from the excavation node down. For Dr_Side -1 it keeps the largest
            ' moment and for 1 the smallest. iAx and M keep the node and value, and VAx keeps the
            ' shear at the excavation node. M is only assigned when a node beats M(0).
            iAx = MyW.RES.iExc(MyN)
            VAx = MyW.RES.VI(MyW.RES.iExc(MyN), MyN)
            Select Case Dr_Side
                Case -1
                    For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                        If MaxTemp < MyW.RES.M(i, MyN) Then MaxTemp = MyW.RES.M(i, MyN) : M = MyW.RES.M(i, MyN) : VJmax = MyW.RES.VJ(i, MyN) : iAx = i
                    Next i
                Case 1
                    For i = MyW.RES.iExc(MyN) + 1 To MyW.Nd
                        If MaxTemp > MyW.RES.M(i, MyN) Then MaxTemp = MyW.RES.M(i, MyN) : M = MyW.RES.M(i, MyN) : VJmax = MyW.RES.VJ(i, MyN) : iAx = i
                    Next i
            End Select
            'RE-PLACE DRIVING PRESSURES TO REFLECT
            'THE INITIAL ACTIVE EQUATION
            Select Case Dr_Side
                ' Nodes down to the peak-moment node get the first-captured arrangement back,
                ' because the reverse placement overwrote them.
                Case -1
                    For i = 0 To iAx
                        MyW.SpLI(i).R(MyN) = DR_LeftI(i)
                        MyW.SpLJ(i).R(MyN) = DR_LeftJ(i)
                        MyW.SpRI(i).R(MyN) = RES_RightI(i)
                        MyW.SpRJ(i).R(MyN) = RES_RightJ(i)
                    Next i
                Case 1
                    For i = 0 To iAx
                        MyW.SpLI(i).R(MyN) = DR_RightI(i)
                        MyW.SpLJ(i).R(MyN) = DR_RightJ(i)
                        MyW.SpRI(i).R(MyN) = RES_LeftI(i)
                        MyW.SpRJ(i).R(MyN) = RES_LeftJ(i)
                    Next i
            End Select

            'NOW ITERATE BOTTOM
            For i = iAx To MyW.Nd() - 2

                ' Candidate start node i runs from the peak down to Nd-2. It is reset to the
                ' original arrangement each pass, so earlier trials do not leave altered pressures
                ' behind.
                Select Case Dr_Side
                    Case -1
                        MyW.SpLI(i).R(MyN) = DR_LeftI(i)
                        MyW.SpLJ(i).R(MyN) = DR_LeftJ(i)
                        MyW.SpRI(i).R(MyN) = RES_RightI(i)
                        MyW.SpRJ(i).R(MyN) = RES_RightJ(i)
                    Case 1
                        MyW.SpLI(i).R(MyN) = DR_RightI(i)
                        MyW.SpLJ(i).R(MyN) = DR_RightJ(i)
                        MyW.SpRI(i).R(MyN) = RES_LeftI(i)
                        MyW.SpRJ(i).R(MyN) = RES_LeftJ(i)
                End Select
                ' The reversal flag and the previous force are cleared for each start node, so
                ' only trials from the same i are compared.
                FirstWithReverseMomentsB = False
                bmOLD = 0.0#
                ' Candidate cut-off node i1 runs from just below i to the toe.
                For i1 = i + 1 To MyW.Nd()

                    'alter resisting stress pressures
                    If i = 97 And i1 = 108 Then i = i
                    ' Place_FixedCantR rewrites the resisting pressures for the trial pair (i, i1)
                    ' from the captured arrays. Then total pressure, moment about the peak and net
                    ' force are all taken from iAx down to i1.
                    Place_FixedCantR(MyN, Dr_Side, MyW, i, i1, DR_LeftI, DR_LeftJ, DR_RightI, DR_RightJ, RES_LeftI, RES_LeftJ, RES_RightI, RES_RightJ, Winst)
                    Place_TotalPresI1toI2(MyN, MyW, iAx, i1, TotPresI, TotPresJ, MyW.RES.iExc(MyN), Dr_Side, Fwater_DR, Fwater_RES, isStress2)
                    Mbot = Mbot_about_i(iAx, i1, MyW, QL, TotPresI, TotPresJ, 0.0#, Dr_Side, Winst)
                    Sb = Total_F_i1toi2(MyN, MyW, iAx, i1, TotPresI, TotPresJ, QL, VE)
                    Select Case Dr_Side
                        Case -1
                            ' A trial is accepted when Mbot is between -1.05M and -0.9M and Sb is
                            ' between -0.9VAx and 0.1VAx. For example, with M = 100 and VAx = 50,
                            ' Mbot must be in [-105, -90] and Sb in (-45, 5]. The first accepted
                            ' pair ends both loops.
                            If Mbot <= -0.9 * M And Mbot >= -1.05 * M Then
                                'cut off at the equilibrium depth
                                If Sb > 0.0# And bmOLD < 0.0# Then
                                    FirstWithReverseMomentsB = True
                                End If
                                If Sb <= 0.1 * VAx And Sb > -0.9 * VAx Then
                                    i5 = i1
                                    nI = i
                                    GoTo Line60
                                End If
                                bmOLD = Sb
                            End If
                        Case 1
                            ' Mirrored window for Dr_Side 1, where M is the most negative moment.
                            ' For M = -100, Mbot must be in [90, 105].
                            If Mbot >= -0.9 * M And Mbot <= -1.05 * M Then
                                If Sb <= -0.9 * VAx And Sb > 0.1 * VAx Then
                                    i5 = i1
                                    nI = i
                                    GoTo Line60
                                End If
                            End If
                    End Select

                Next i1
            Next i

            ' Reached only when no pair passed. i5 and nI then keep their default of 0, which
            ' later marks the stage as failed.
            GoTo Line100
Line60:
            ' At the cut-off node, the J end of both faces gets the same captured value.
            i = i5
            Select Case Dr_Side
                Case -1
                    MyW.SpLJ(i).R(MyN) = RES_LeftJ(i)
                    MyW.SpRJ(i).R(MyN) = RES_LeftJ(i)
                Case 1
                    MyW.SpLJ(i).R(MyN) = DR_LeftJ(i)
                    MyW.SpRJ(i).R(MyN) = DR_LeftJ(i)
            End Select
            'next, reset the bottom nodes back to absolute, and net
            For i = i5 + 1 To MyW.Nd()
                ' Every node below the cut-off gets identical pressures on both faces. It uses the
                ' resisting-left set for Dr_Side -1 and the driving-left set for 1.
                Select Case Dr_Side
                    Case -1
                        MyW.SpLI(i).R(MyN) = RES_LeftI(i)
                        MyW.SpLJ(i).R(MyN) = RES_LeftJ(i)
                        MyW.SpRI(i).R(MyN) = RES_LeftI(i)
                        MyW.SpRJ(i).R(MyN) = RES_LeftJ(i)
                    Case 1
                        MyW.SpLI(i).R(MyN) = DR_LeftI(i)
                        MyW.SpLJ(i).R(MyN) = DR_LeftJ(i)
                        MyW.SpRI(i).R(MyN) = DR_LeftI(i)
                        MyW.SpRJ(i).R(MyN) = DR_LeftJ(i)
                End Select
            Next i
Line100:

            ' UndrainedAnalysis code 3 sets the flag that Place_TotalPres takes as
            ' OptUseTotalStress, which picks the total-stress builder.
            If MYST.UndrainedAnalysis = 3 Then
                IsCoastal = True
            End If
            'Seisfactor
            SeismicFactorDr = 1
            SeisFactorRes = 1

            ' The wave factor is applied at full value on the driving side. On the resisting side
            ' it is capped at 1: a factor of 1.3 gives 1.3 driving and 1.0 resisting, while 0.8
            ' gives 0.8 on both. The water-flow factors come from the driving and resisting
            ' flood-wall lookups.
            Seisfactor = tempUserCode.S(SoilCase1).ReturnWaveFactorUnfavorable(MYST.Water.WavesAreFloodLoads, MYST.FloodSettings.IsCoastal)
            FloodFactorDr = tempUserCode.S(SoilCase1).ReturnFloodWallFactor(MYST.FloodSettings.IsCoastal, MYST.Water.WaterFlowAreFloodLoads)
            SeismicFactorDr = Min(Seisfactor, SeismicFactorDr)
            SeisFactorRes = tempUserCode.S(SoilCase1).ReturnFloodWallFactorResisting(MYST.FloodSettings.IsCoastal, MYST.Water.WaterFlowAreFloodLoads)

            ' Total pressures are rebuilt over the full wall from the final arrangement set above,
            ' rather than only from iAx to i1.
            Place_TotalPres(MyN, MyW, TotPresI, TotPresJ, ELPASS, Dr_Side, tempUserCode.S(SoilCase1).F_WaterDR, tempUserCode.S(SoilCase1).F_WaterRES, isStress2, IsCoastal,
                            WaveFDR:=Seisfactor, WaveFRES:=SeismicFactorDr, WflowDR:=FloodFactorDr, WflowRES:=SeisFactorRes)


            Pass_WL_ToWall(MyW, MyN, TotPresI, TotPresJ)
            ' Place_Shear fills Area and B, and Place_Moment fills DELTA. These three arrays
            ' become the stored VI, VJ and M.
            Place_Shear(MyN, MyW, Area, B, TotPresI, TotPresJ, QL, VE, Winst)
            Rcur = CDbl(Place_Moment(MyN, MyW, DELTA, Area, B, TotPresI, TotPresJ, QL, Winst))
            ' From the peak-moment node down, moments with the sign opposite to the driving
            ' direction are set to zero, together with both shears at that node. When no cut-off
            ' was found, nI is 0 and the whole wall is clipped.
            Select Case Dr_Side
                Case -1
                    For i = nI To MyW.Nd()
                        If DELTA(i) < 0.0# Then
                            DELTA(i) = 0.0#
                            MyW.RES.M(i, MyN) = 0.0#
                            MyW.RES.VJ(i, MyN) = 0.0#
                            MyW.RES.VI(i, MyN) = 0.0#
                        End If
                    Next i
                Case 1
                    For i = nI To MyW.Nd()
                        If DELTA(i) > 0.0# Then
                            DELTA(i) = 0.0#
                            MyW.RES.M(i, MyN) = 0.0#
                            MyW.RES.VJ(i, MyN) = 0.0#
                            MyW.RES.VI(i, MyN) = 0.0#
                        End If
                    Next i
            End Select
            ' Required toe depth is measured from the excavation node to the cut-off node. For
            ' example, 12.5 required against 20 available gives ToeFS = 1.6. If the required depth
            ' reaches or exceeds the available embedment, ToeFS is 0.
            If i5 > 0 Then
                Set_Value(0.0#, i5, MyW.Nd, DELTA)
                MYST.HasFailed = False
                MYST.ReqToe = MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(i5)
                If MYST.ReqToe < (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(MyW.Nd)) Then
                    MYST.HasFailed = False
                    Try
                        MYST.ToeFS = (MyW.RES.EL(MyW.RES.iExc(MyN)) - MyW.RES.EL(MyW.Nd)) / MYST.ReqToe
                    Catch ex As Exception
                        MYST.ToeFS = 0.0#
                    End Try
                Else
                    MYST.ToeFS = 0.0#
                End If
            Else
                ' With no cut-off, the stage is marked failed and ReqToe is -1 as a marker. ToeFS
                ' is not changed here.
                MYST.HasFailed = True
                MYST.ReqToe = -1.0#
            End If
            If i5 > 0 Then
                Set_Value(0.0#, i5, MyW.Nd, B)
                ' VAx is reused as a temporary so that the cut-off node's I-end shear survives the
                ' zeroing below it.
                VAx = Area(i5)
                Set_Value(0.0#, i5, MyW.Nd, Area)
                Area(i5) = VAx
                ' The J-end total pressure at the cut-off and all total pressures below it are
                ' cleared, so slope and deflection see no load under the toe.
                If i5 + 1 <= MyW.Nd Then
                    TotPresJ(i5) = 0.0#
                    For i = i5 + 1 To MyW.Nd
                        TotPresI(i) = 0.0#
                        TotPresJ(i) = 0.0#
                    Next i
                End If
            End If
            ' Stiffness is set up from the final moment array before slope and deflection are
            ' integrated. Place_CantDeflections also needs the OMEGA array that Place_CantSlope
            ' produces.
            SetUpWallEI(MyW, MyN, DELTA, MyU, DS, CType(DS.GetWallSection(Windex, P3), Wall), DS.UseRT_Wall(Windex), Windex, P3)
            Place_CantSlope(MyN, MyW, OMEGA, DELTA, Area, B, TotPresI, TotPresJ, QL, DS.ProjectInfo, Winst)
            Place_CantDeflections(MyN, MyW, DE, Oe, OMEGA, DELTA, Area, B, TotPresI, TotPresJ, QL, DS.ProjectInfo, Winst)
            ' The results for stage MyN are written back node by node, replacing the free-earth
            ' values.
            For i = 0 To MyW.Nd()
                MyW.RES.M(i, MyN) = DELTA(i)
                MyW.RES.VI(i, MyN) = Area(i)
                MyW.RES.VJ(i, MyN) = B(i)
                MyW.an(i, MyN) = OMEGA(i)
                MyW.dx(i, MyN) = DE(i)
            Next i
            'i5 is j for point of zero shear
            'nI is i for location of maximum moment
        End If
    End Sub

    ''' <summary>
    ''' Builds the line-load array QL for stage MyN on wall Windex. It zeroes QL and then adds each
    ''' active on-wall load to a single wall node.
    ''' </summary>
    Public Sub Place_LineLoadQ(ByVal MyN As Integer, ByRef QL() As Double, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal ElPass As Double, ByVal Dr_Side As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String)
        Dim N As Integer = MyW.Nd()
        Dim i As Integer, j As Integer
        Dim Zload As Double, dZ As Double, Sfac As Double
        Dim LFactor As Double = 1.0#
        For i = 0 To N
            QL(i) = 0.0#
        Next i
        ' Any exception raised while placing loads ends the loop. QL then keeps whatever loads
        ' were already added.
        If DS.LineLoads.Count <> 0 Then
            Try
                For j = 0 To DS.LineLoads.Count - 1
                    LFactor = 1.0#
                    If DS.LineLoads(j).IsActive(MyN) And DS.LineLoads(j).IsOnWall Then
                        ' The load factor is computed for every active on-wall load before the
                        ' wall-index check, so the factor call runs even for loads on other walls.
                        LFactor = LoadFactor_LineLoad(MyN, DS.LineLoads(j), j, DS, MYST, TempUserCode, SoilCase1, EchoString, Dr_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                        If DS.LineLoads(j).WallIndex = Windex Then
                            Zload = DS.LineLoads(j).Z(MyN)
                            ' Elevations fall with node index, so the load goes into the first
                            ' segment (i-1, i) that brackets its elevation. The scan starts at i =
                            ' 1, so a load exactly at EL(0) lands on node 1. A load outside the
                            ' wall's elevation range is never placed.
                            For i = 1 To N
                                If Zload <= MyW.RES.EL(i - 1) And Zload >= MyW.RES.EL(i) Then
                                    dZ = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
                                    If Zload > MyW.RES.EL(i) + dZ Then
                                        If MyW.RES.EL(i - 1) >= ElPass Then
                                            Sfac = MyW.S
                                        Else
                                            Sfac = MyW.Sact
                                        End If
                                        QL(i - 1) = QL(i - 1) + DS.LineLoads(j).Px(MyN) * LFactor
                                        Exit For
                                    End If
                                    ' The spacing factor depends on whether the receiving node is
                                    ' at or above the passive elevation (MyW.S) or below it
                                    ' (MyW.Sact).
                                    If MyW.RES.EL(i) >= ElPass Then
                                        Sfac = MyW.S
                                    Else
                                        Sfac = MyW.Sact
                                    End If
                                    ' The lower node of the segment receives Px times spacing
                                    ' times load factor. For example, with nodes at 10 and 9, a
                                    ' load at 9.4 goes to the node at 9.
                                    QL(i) = QL(i) + DS.LineLoads(j).Px(MyN) * Sfac * LFactor
                                    Exit For
                                End If
                            Next i
                        End If
                    End If
                Next j
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Chooses one of three total-pressure builders. Total stress takes priority over the
    ''' ignore-index option.
    ''' </summary>
    Public Sub Place_TotalPres(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double, ByVal ELpass As Double, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean, ByRef OptUseTotalStress As Boolean, ByRef WaveFDR As Double, ByRef WaveFRES As Double, ByRef WflowDR As Double, ByRef WflowRES As Double, Optional ByVal IgnoreDrivingWaterAboveI As Integer = -1)
        If OptUseTotalStress Then
            Place_TotalPres_TotalStress(MyN, MyW, wi, wj, ELpass, Dr_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB, WaveFDR, WaveFRES, WflowDR, WflowRES)
        ElseIf IgnoreDrivingWaterAboveI <= 0 Then
            Place_TotalPres_Base(MyN, MyW, wi, wj, ELpass, Dr_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB, WaveFDR, WaveFRES, WflowDR, WflowRES)
        Else
            Place_TotalPres_BaseIgnoreWaterAboveI(MyN, MyW, wi, wj, ELpass, Dr_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB, WaveFDR, WaveFRES, WflowDR, WflowRES, IgnoreDrivingWaterAboveI)
        End If
    End Sub

End Module
