' Recomputes finite-element flow-net water pressures for stages whose water mode is 3, and
' searches for a deeper wall toe until the critical stage reaches the cantilever toe factor of
' safety. The toe search first picks the stage with the lowest toe FS, then hands off to a routine
' with or without supports. The no-supports routine lowers the wall bottom step by step and, after
' each step, rebuilds elevations, water, stresses and springs before rerunning the stage. The
' DesignSection and WallResults passed ByRef carry the wall length and stage results between all
' of these calls.
Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple

        Public Shared Sub CalcWaterFlowNetFE(ByRef DS As DesignSection, ByRef SoilCodeIndex1 As Integer, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

            ' Runs only when finite elements are the sole selected method, so conventional or
            ' spring analyses never trigger a flow-net recalculation.
            If Not DS.UseConventional And Not DS.UseSprings And DS.UseFE Then
                Dim MyI = DS.ProjectInfo
                Dim SoilCodeIndex0 As General_SoilCode = New General_SoilCode
                Dim MYusecustcode = DS.UseCustomLineMode
                Reset_SoilCode(SoilCodeIndex0)

                For I6 As Integer = 0 To DS.GetNumberOfStages
                    If DS.Staging(0).S(I6).Water.Mode = 3 Then

                        DS.Return_TempUserCode(I6, SoilCodeIndex1, SoilCodeIndex0)

                        ' Each stage is wrapped on its own, so one failing stage is logged (only
                        ' when a scratch writer exists) and the loop still continues to later
                        ' stages.
                        Try
                            'reset calculation
                            DS.Staging(0).S(I6).FlowNetIsCalculated = False
                            If DS.UseRightWall Then
                                DS.Staging(1).S(I6).FlowNetIsCalculated = False
                                Calculate_WaterPressures_2WALLS(I6, DS.Staging(0).Wres, DS.Staging(0).S(I6), DS.Staging(1).S(I6), DS.Staging(0).S(I6).Water, DS.Staging(1).S(I6).Water, MyB, 0, MyI, MySoils, UserSoilCodes(0), DS, MYusecustcode, False, MyScratch, P3)
                                ' The right wall copies the left wall's flag, so both walls of a
                                ' stage report the same flow-net state.
                                DS.Staging(1).S(I6).FlowNetIsCalculated = DS.Staging(0).S(I6).FlowNetIsCalculated
                            Else
                                Calculate_WaterPressures(I6, DS.Staging(0).Wres, DS.Staging(0).S(I6), DS.Staging(0).S(I6).Water, MyB, MyI, MySoils, UserSoilCodes(0), DS, MYusecustcode, DS.Staging(0).MyWall, False, MyScratch, P3)
                                'recalculate water data flow FE
                            End If
                        Catch ex As Exception
                            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Water pressure calculation failed for Stage " & I6 & ": " & ex.Message)
                        End Try
                    End If
                Next
            End If

        End Sub

    End Class

    Partial Public Class DeepCalculationManager

        ''' <summary>
        ''' Uses the stage with the lowest toe FS. A section without a supports list falls back to
        ''' the no-supports routine.
        ''' </summary>
        Public Function Optimize_ToeEmbedment(ByRef MyB As Boring, ByRef MyR As DEEP_Redesign, ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByVal ImpactIndex As Integer, ByRef DSindex As Integer, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer, ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef ImpactFromWindex() As Integer, ByRef tempsoils As List(Of Soil), ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
            Dim MyI = DS.ProjectInfo

            'find the most critical deep FS
            Dim MyN As Integer = StageCriticalToeFS(DS, Windex)
            ' The minimum toe FS is only written to the log; the stage index MyN is what drives
            ' the optimization.
            Dim minVal As Double = DS.Staging(Windex).S(MyN).ToeFS

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Use a Toe FS= " & minVal)

            ' A Nothing supports list selects the no-supports routine; every other section takes
            ' the with-supports routine.
            If DS.Supports Is Nothing Then Return Optimize_ToeEmbedment_NoSupports(MyN, DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), DS.DEEP_RED, MyI, Windex, tempsoils, tempUserCode, DS, TXT_Up, ImpactFromWindex(MyN), DSindex, DS.UseCustomLineMode, TXT_MSG, PBAR, PBARbase, MyFRM, MyScratch, P3)
            Return Optimize_ToeEmbedment_withSupports(MyN, DS.Staging(Windex).Wres, DS.Staging(Windex).S, DS.Staging(Windex).Water, P3.Borings(DS.BoringIndex), DS.Supports, DS.DEEP_RED, MyI, Windex, tempsoils, tempUserCode, DS, TXT_Up, ImpactFromWindex(MyN), DSindex, TXT_MSG, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, MyScratch, P3)


        End Function
        Private Function Optimize_ToeEmbedment_NoSupports(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As List(Of Stage), ByRef GWT As GroundWater, ByRef MyB As Boring, ByRef MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, ByVal Windex As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByVal ImpactFromWindex1 As Integer, ByVal DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARBASE As Integer, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean

            Dim tries As Double
            Dim tempMsg As String
            Dim MyBT, dshort As Double
            Const MAXtries As Integer = 100
            Dim FND As Boolean = False
            ' This is the clearance kept above the project bottom: 5 by default, or 1 when
            ' UnitSystem is 2 or more.
            Dim tolL As Double = 5
            Dim IT As Integer = 0

            If MyI.UnitSystem >= 2 Then
                tolL = 1
            End If

            dshort = MyR.Toe_DL

            ' A conventional analysis runs first to obtain ReqToe, which sets the starting toe
            ' elevation.
            Conventional_Method(MyN, MyW, ST(MyN), DS.Supports, ST(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, DSindex, IT, tempMsg, UseCustomLineMode, ST(MyN).MyXML, MyFRM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
            ' With FS of at least 1, the search starts at the excavation level minus the required
            ' toe; otherwise it starts at the excavation level itself.
            If ST(MyN).ToeFS >= 1 Then
                MyBT = MyW.RES.EL(MyW.RES.iExc(MyN)) - ST(MyN).ReqToe
            Else
                MyBT = MyW.RES.EL(MyW.RES.iExc(MyN))
            End If

            ' Div is the grid that wall length is rounded down to, and also the smallest allowed
            ' step: 0.5, or 0.25 when UnitSystem is greater than 1.
            Dim Div As Double = 0.5
            Dim MaxFS_canttip As Double = 1.5

            If DS.ProjectInfo.UnitSystem > 1 Then
                Div = 0.25
            End If
            If dshort < Div Then dshort = Div

            ' Forcing ToeFS to 1 lets the loop run whenever the cantilever target is above 1.
            ST(MyN).ToeFS = 1

            If ST(MyN).ToeFS < MyR.Toe_FS_Cantilever Then
                Do
                    tries += 1
                    If tries > MAXtries Then
                        Exit Do
                    End If
                    ' Example with Top=10, MyBT=2.3, step 0.5 and Div 0.5: MyBT becomes 1.8 and L
                    ' becomes 8.2. Int(16.4)*0.5 gives L=8.0, so MyBT ends at 2.0. Snapping L can
                    ' therefore move the bottom by less than one full step.
                    MyBT = Math.Round(MyBT - dshort, 2)
                    MyW.RES.L = Math.Round(MyW.RES.Top - MyBT, 3)
                    MyW.RES.L = Math.Round(Int(MyW.RES.L / Div) * Div, 3)
                    MyBT = MyW.RES.Top - MyW.RES.L
                    'just update wall bottom
                    ST(MyN).WallBottomActive = MyBT

                    ' When the bottom comes within tolL of the project bottom, the search stops
                    ' and FND stays False.
                    If MyBT < MyI.Bottom + tolL Then
                        'stop here too deep
                        Exit Do
                    Else
                        ' If elevation setup fails at the new length, the search ends without
                        ' success.
                        Try
                            SetUpWallElevationsNew(DS.Supports, DS.Staging(Windex), MyB, DS, Windex, True, P3)
                        Catch ex As Exception
                            Exit Do
                        End Try
                        RedimensionWallParameters(MyW, ST.Count - 1, DS, False, -1, Windex, DS.Staging(Windex).MyWall, P3)
                    End If
                    Try
                        ' Errors while setting groundwater are ignored, so the iteration goes on
                        ' with the existing water levels.
                        Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.GetNumberOfStages, DS, 0)
                    Catch ex As Exception

                    End Try
                    ' Pressures, stresses and springs are rebuilt at the new length before
                    ' CalculateStage runs, since the stage result depends on them.
                    DeepCalculatorSimple.CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, ST(MyN), GWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, DS.Staging(Windex).MyWall, MyScratch, P3)
                    SetUp_SoilSpringStrengths(MyB, MyW, ST, GWT, MySoils, tempUserCode, DS, True, Windex, UseCustomLineMode, True, DS.Staging(Windex).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
                    SetUp_SoilSprings_AtRest(0, MyW)
                    Reset_SoilSprings(0, MyW)

                    Calc_Message = "Optimizing toe embedment for Stage " & MyN & vbCrLf
                    ' ToeFS still holds the previous iteration's value at this point, so the
                    ' message reports the last result.
                    Calc_Message += "Previous Iteration " & tries - 1 & ", Wall bottom EL= " & Math.Round(MyW.RES.Top - MyW.RES.L, 3) & ", FS= " & Math.Round(ST(MyN).ToeFS, 3) & vbCrLf
                    Calc_Message += "Performing iteration " & tries

                    ' PBARBASE is saved and restored around CalculateStage, so repeated iterations
                    ' do not keep shifting the progress bar's base.
                    Dim tempInt = PBARBASE
                    DeepCalculatorSimple.CalculateStage(MyN, MyW, ST(MyN), DS.Supports, DS.Staging(Windex).S(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
                    PBARBASE = tempInt

                    If ST(MyN).Use_FS_AxialGeotech_ForOpt Then
                        MyW.SetMaxMinAxialForces(MyN)
                        PileSettings(0).WallAxialGeotechCapacityCalcs(MyN, DS, Windex, ST(MyN).DR_Side, PileSettings(0), MyB, MySoils, PileSettings(0).UseBonds, MyScratch, P3)
                        ' A compression ratio above 1 sends the loop to a deeper toe without
                        ' checking the toe FS.
                        If MyW.RAT_PileComp(MyN) > 1 Then
                            Continue Do
                        End If
                    End If
                    If ST(MyN).USE_FS_HYD_ForOpt Then
                        If ST(MyN).FShydIsCalculated Then
                            ' The hydraulic check applies only once FShyd has been calculated; a
                            ' value below 1.5 forces another, deeper iteration.
                            If ST(MyN).FShyd < MaxFS_canttip Then
                                Continue Do
                            End If
                        End If
                    End If

                    ' On success, the optimized length is copied to the stage wall before leaving
                    ' the loop.
                    If ST(MyN).ToeFS >= MyR.Toe_FS_Cantilever Then
                        FND = True
                        DS.Staging(Windex).MyWall.L = MyW.RES.L
                        Exit Do
                    End If

                Loop
            End If
            ' This is False when the try limit, the depth limit or a setup failure ended the loop
            ' before the target FS was reached.
            Return FND

        End Function

        ''' <summary>
        ''' Resolves the stage list of the given wall index and defers to the list overload.
        ''' </summary>
        Public Function StageCriticalToeFS(ByRef DS As DesignSection, ByRef Windex As Integer) As Integer
            Return StageCriticalToeFS(DS.Staging(Windex).S)
        End Function
        Public Function StageCriticalToeFS(ByRef ST As List(Of Stage)) As Integer
            ' The large starting value guarantees that the first stage's FS replaces it.
            Dim MyN As Double = 1000000000.0
            Dim mymin As Integer = 0
            For n As Integer = 0 To ST.Count - 1
                ' Using <= means ties go to the later stage; for example, FS values 1.2, 0.9, 0.9
                ' return index 2. An empty list returns 0.
                If ST(n).ToeFS <= MyN Then
                    mymin = n
                    MyN = ST(n).ToeFS
                End If
            Next

            Return mymin
        End Function


    End Class

End Module
