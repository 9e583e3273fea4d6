' Runs the post-analysis passes for one design section, working on the section's stage, wall,
' support and soil-nail data in place. The dynamic-envelope routine imports each dynamic time step
' through the FEM interactor and folds wall moments, shears, deflections and support reactions
' into running minimum and maximum envelopes. The slope routine runs global stability stage by
' stage, or soil-nail capacity checks when FEM results exist, and then builds nail, reinforcement
' and facing envelopes. The Clough and settlement routine runs Clough for every wall before any
' settlement pass, sharing one copied boring between them.
Imports System.Math

Partial Module MOD_DesignSection
    ''' <summary>
    ''' Builds dynamic envelopes for stage stg by replaying every dynamic step after step 0 and
    ''' keeping extremes. Support envelopes are zeroed first, but wall envelopes are not reset here,
    ''' so they also keep any extreme they already held.
    ''' </summary>
    Public Sub CalculateDynamicAnalysisWallEnvelopes(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef stg As Integer)

        '*******************************************************************************************************************
        '----GET RESULTS FOLDER--------------
        Dim RESfolder As String = DS.FEMgetRegultsFolder(DSindex)

        '----(RE)SET/INITIALIZE ENVELOPE VALUES--------------
        If DS.Supports.Count > 0 Then
            For i As Integer = 0 To DS.Supports.Count - 1
                If DS.Supports(i).IsActive(stg) Then
                    ' Starting the support envelope at zero means the maximum can never fall below
                    ' 0 and the minimum never rise above 0; with Fx values 5 and 8 across steps,
                    ' RmaxDYNAMIC ends at 8 and RminDYNAMIC stays 0.
                    DS.Supports(i).RmaxDYNAMIC(stg) = 0.0#
                    DS.Supports(i).RminDYNAMIC(stg) = 0.0#
                End If
            Next
        End If

        '----READ AND PUSH ENVELOPE RESULTS--------------
        For i As Integer = 0 To DS.GetNumberOfWalls()
            ' The step count comes from wall 0's stage data for every wall; with dynaN = 4 the
            ' loop imports steps 1, 2 and 3, and step 0 is left for the reload after the loops.
            For j As Integer = 1 To DS.Staging(0).S(stg).dynaN - 1

                ' The import loads step j into the whole section, so each wall pass reads that
                ' step's results from the same structure.
                Call DS.femInteractorSYS.ImportDataStructDyna_Basics(RESfolder, DSindex, stg, DS, j)  '--femINTERACTOR

                ' Each station k keeps the smaller value in the N envelope and the larger in the P
                ' envelope; moments M(k, stg) of -4, 6, -9 over three steps leave MenvN = -9 and
                ' MenvP = 6 if both started at 0.
                For k As Integer = 0 To DS.Staging(i).Wres.RES.MenvN.GetUpperBound(0)
                    DS.Staging(i).Wres.RES.MenvN(k) = Min(DS.Staging(i).Wres.RES.MenvN(k), DS.Staging(i).Wres.RES.M(k, stg))
                    DS.Staging(i).Wres.RES.MenvP(k) = Max(DS.Staging(i).Wres.RES.MenvP(k), DS.Staging(i).Wres.RES.M(k, stg))
                    DS.Staging(i).Wres.DXenvN(k) = Min(DS.Staging(i).Wres.DXenvN(k), DS.Staging(i).Wres.dx(k, stg))
                    DS.Staging(i).Wres.DXenvP(k) = Max(DS.Staging(i).Wres.DXenvP(k), DS.Staging(i).Wres.dx(k, stg))
                    DS.Staging(i).Wres.RES.VIenvN(k) = Min(DS.Staging(i).Wres.RES.VIenvN(k), DS.Staging(i).Wres.RES.VI(k, stg))
                    DS.Staging(i).Wres.RES.VJenvP(k) = Max(DS.Staging(i).Wres.RES.VJenvP(k), DS.Staging(i).Wres.RES.VI(k, stg))
                Next

                ' Support reactions belong to the section rather than a wall, so they are folded
                ' in only during the wall 0 pass to avoid repeating the same update per wall.
                If i = 0 Then
                    If DS.Supports.Count > 0 Then
                        For m As Integer = 0 To DS.Supports.Count - 1
                            If DS.Supports(m).IsActive(stg) Then
                                DS.Supports(m).RmaxDYNAMIC(stg) = Max(DS.Supports(m).RmaxDYNAMIC(stg), DS.Supports(m).Fx(stg))
                                DS.Supports(m).RminDYNAMIC(stg) = Min(DS.Supports(m).RminDYNAMIC(stg), DS.Supports(m).Fx(stg))
                            End If
                        Next
                    End If
                End If

            Next
        Next

        ' Loading step 0 again makes it the last import before the four FEM post-processing calls
        ' below, instead of the final dynamic step.
        Call DS.femInteractorSYS.ImportDataStructDyna_Basics(RESfolder, DSindex, stg, DS, 0)  '--femINTERACTOR

        DS.AdjustMomentShearSupportFEM()
        DS.SetLeftRightMomentsFEMslabs()
        DS.PassSupportElementAxialForcesFromFEM()
        DS.PassSupportPileAxialForcesFromFEM()

    End Sub

    ''' <summary>
    ''' Runs slope stability or soil-nail checks for every stage, then builds nail, reinforcement
    ''' and facing envelopes; the same nonlinear-code flag from SlopeSR(0) is used for all stages.
    ''' </summary>
    Public Sub CalculateSlopeDS(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef tempSoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                        ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean,
                                        ByRef P3 As Project3D_Deep, ByRef MyB As Boring)

        ' Any exception raised in a stage ends the whole stage loop silently, and execution
        ' continues with the envelope blocks below.
        Try

            Calc_Message = "Analyze global stability with support results from Design section " & DS.Name & vbNewLine
            Update_TXTbox(TXT_Up, Calc_Message)
            If Not MyScratch Is Nothing Then Call MyScratch.WriteMSG("    " & Calc_Message)

            Dim tmpSND As SlidingSurface = New SlidingSurface
            Dim MyDrivingside, i As Integer
            Dim ErrMessg As String

            Dim UseNonLinearCode As Boolean = False
            UseNonLinearCode = DS.SlopeSR(0).UseCustomSoilCode

            For i = 0 To DS.GetNumberOfStages()

                '-------------------GLOBAL STABILITY--------------------
                If DS.Staging(0).S(i).AnalyzeSlopeStability Then

                    Dim SSrch = DS.ReturnSlopeSearchAssumptionsOnStage(i)
                    ChangeBishopSettingsIfApplicable(SSrch)
                    If EnableSlopeItems Then
                        ' Wall 0 decides the driving side first; a result of 0 triggers a second
                        ' try with the right wall when that wall is in use.
                        MyDrivingside = DrivingSide(i, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Staging(0).S(i), DS.Water(0, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils,
                                                tempUserCode, DS, 0, DS.UseCustomLineMode,
                                                DS.Staging(0).MyWall, P3)
                        Try
                            If MyDrivingside = 0 And DS.UseRightWall Then
                                MyDrivingside = DrivingSide(i, DS.Staging(1).Wres, DS.Staging(1).S(i), DS.Staging(1).S(i), DS.Water(1, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils,
                                                tempUserCode, DS, 1, DS.UseCustomLineMode,
                                                DS.Staging(1).MyWall, P3)
                            End If

                            ' The surface and suggested factor of safety are cleared before
                            ' analysis, with -1 marking that no suggested minimum has been found
                            ' yet.
                            DS.Staging(0).S(i).SlopeSur = New SlidingSurface
                            DS.Staging(0).S(i).FSslopeMinSuggested = -1.0#
                            Call tmpSND.AnalyzeSlopeStability(i, DS, tempUserCode, MyDrivingside, P3.Borings(DS.BoringIndex), tempSoils, SSrch, 0, DS.Staging(0).S(i).SLP, DS.Staging(0).S(i).SlopeSur,
                                                     TXT_Up, 0, DS.UseCustomLineMode, UseNonLinearCode, MyFRM, MyScratch, OptRecordScratch, P3)
                        Catch ex As Exception
                            ' A failed analysis leaves the stage flagged as not calculated and the
                            ' loop moves on to the next stage.
                            DS.Staging(0).S(i).SlopeStabIsCalculated = False  'SKIPPED DEFAULT, DISREGARD
                        End Try
                    Else
                        ErrMessg = "Slope stability module not activated"
                        MsgBox(ErrMessg, MsgBoxStyle.OkOnly, MyProgName & ":  Feature not activated.")
                        If Not MyScratch Is Nothing Then Call MyScratch.WriteMSG("    " & ErrMessg)
                        ' Leaving here from inside the Try ends the routine, so later stages and
                        ' the envelope blocks after the loop are not run.
                        Exit Sub
                    End If

                ElseIf DS.SoilNails.Count > 0 AndAlso (DS.UseFE And DS.Staging(0).S(i).FEM_IsCalculated) Then
                    ' This branch runs only for stages without a slope request that have soil
                    ' nails and a completed FEM solution; ultimate skin values are set before nail
                    ' capacities are computed.
                    Call SoilNails_SetUltSkin(DS, i, tempUserCode, tempSoils, MyB, DS.UseCustomLineMode, False, P3)
                    Dim usercode As Integer
                    usercode = DS.Return_CurrentUserSoilCode

                    MyDrivingside = DrivingSide(i, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Staging(0).S(i), DS.Water(0, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils,
                                                tempUserCode, DS, 0, DS.UseCustomLineMode,
                                                DS.Staging(0).MyWall, P3)

                    Try
                        ' Errors from the right-wall fallback are swallowed, leaving MyDrivingside
                        ' with the wall 0 result.
                        If MyDrivingside = 0 And DS.UseRightWall Then
                            MyDrivingside = DrivingSide(i, DS.Staging(1).Wres, DS.Staging(1).S(i), DS.Staging(1).S(i), DS.Water(1, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils,
                                                tempUserCode, DS, 1, DS.UseCustomLineMode,
                                                DS.Staging(1).MyWall, P3)
                        End If
                    Catch ex As Exception
                    End Try

                    For Each SN In DS.SoilNails
                        If SN.IsActive(i) Then

                            Dim PULTGEO, PallGEO As Double

                            ' Capacities are returned through PallGEO and PULTGEO and then stored
                            ' per stage on each active nail; inactive nails keep their earlier
                            ' values for stage i.
                            Call SN.CAP_SoilNail_Tension(i, SN, Nothing, MyB, P3.Tiebacks, PallGEO, PULTGEO, MyDrivingside, DS.ProjectInfo.UnitSystem, tempSoils, tempUserCode, DS,
                                                         0.0, 0.0, 0, False, 0)
                            SN.PallGEO(i) = PallGEO
                            SN.PultGEO(i) = PULTGEO

                        End If
                    Next

                    ' Stress checks run after every active nail has its stage capacity stored.
                    SlidingSurface.GenerateNailStressChecks(DS.SoilNails, i, DS, tempUserCode, False, usercode, DS.SlopeSR(0), Nothing)

                End If

            Next

        Catch ex As Exception
        End Try

        ' Each envelope group has its own Try, so a failure in nails does not stop reinforcements
        ' or facings; item 0 of each list computes the envelopes for the whole list.
        Try
            If DS.SoilNails.Count > 0 Then

                Call DS.SoilNails(0).Calculate_Envelopes(DS.SoilNails, DS, MyScratch)
                DS.SoilNails(0).SetInitialGlobalEnvelopes(DS.SoilNails)

            End If
        Catch ex As Exception
        End Try

        Try
            If DS.SoilReinforcements IsNot Nothing Then
                Call DS.SoilReinforcements(0).Calculate_Envelopes(DS.SoilReinforcements, DS, MyScratch)
                DS.SoilReinforcements(0).SetInitialGlobalEnvelopes(DS.SoilReinforcements)
            End If
        Catch ex As Exception
        End Try

        Try
            If DS.SoilNailFacings IsNot Nothing Then
                Call DS.SoilNailFacings(0).CalculateEnvelopes(DS.SoilNailFacings)
                DS.SoilNailFacings(0).SetInitialGlobalEnvelopes(DS.SoilNailFacings)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs Clough estimates and then settlements for every wall over all stages; a failure on one
    ''' wall is swallowed and the next wall still runs.
    ''' </summary>
    Public Sub CalculateCloughAndSettlements(ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef tempSoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                                         ByRef MySpace1 As String, ByRef MySpaceS As String, dsindex As Integer, ByRef MyScratch As ScratchWriter,
                                         ByRef P3 As Project3D_Deep)
        Dim ErrMsg As String = ""

        '--1.1 Create Empty Boring
        Dim Bsim As New Boring(False, False)
        ' Both passes work on this copy, so changes made by the calculations do not reach the
        ' project boring.
        P3.Borings(DS.BoringIndex).CopyTo(Bsim, False, False)

        '-------1-----CLOUGH------------------------------
        For i As Integer = 0 To DS.GetNumberOfWalls()
            Try
                ' ErrMsg is reset to this header on every wall, so only the last wall's text
                ' remains for the single write after the loop.
                ErrMsg = MySpace1 & "Calculations for wall " & CStr(i) & vbNewLine
                Call CLOUGH_MOD_ALLstages(DS.Staging(i).Wres, DS.Staging(i).S, DS.Supports, Bsim, i, DS.ProjectInfo.UnitSystem, tempSoils, tempUserCode, DS, DS.UseCustomLineMode,
                                          ErrMsg, MySpaceS, DS.EquationInclude.IncludeCloughEquations, DS.Staging(i).MyWall, DS.GetWallSection(i, P3), MyScratch, P3)

            Catch ex As Exception
            End Try
        Next
        If ErrMsg <> "" AndAlso MyScratch IsNot Nothing Then Call MyScratch.WriteMSG(ErrMsg)

        For i As Integer = 0 To DS.GetNumberOfWalls()
            Try

#Region "Calculations-7"
                Calc_Message = "Calculate settlements for wall " & CStr(i) & " for all stages." & vbNewLine
                Update_TXTbox(TXT_Up, Calc_Message)
                If Not MyScratch Is Nothing Then Call MyScratch.WriteMSG(MySpaceS & "* 7.1.A Calculate settlements for left wall for all stages.")
                Dim ErrMessg As String = ""
                ' Settlement messages come back in ErrMessg and are written per wall, then cleared
                ' before the next wall.
                Call CALC_SETTLEMENTS_ALLstages(DS.Staging(i).S, DS.Supports, DS.Staging(i).Wres, Bsim, i, DS.ProjectInfo.UnitSystem, tempSoils, tempUserCode, DS, DS.UseCustomLineMode, ErrMessg,
                                                    MySpaceS & vbTab, DS.EquationInclude.IncludeCloughEquations, DS.Staging(i).MyWall, dsindex, P3)
                If Not MyScratch Is Nothing Then Call MyScratch.WriteMSG(ErrMessg)
                ErrMessg = ""
#End Region

            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Returns True when every point has exactly the same Y, with no tolerance; Y values 0, 0,
    ''' 0.001 return False at the third point. An empty array skips the loop and returns True, while
    ''' an exception leaves the initial False.
    ''' </summary>
    Public Function CheckSurfaceIsLevel(ByRef S() As Dpoint) As Boolean
        CheckSurfaceIsLevel = False
        Try
            For i As Integer = 1 To S.GetUpperBound(0)
                If S(i).Y <> S(i - 1).Y Then Exit Function
            Next
            CheckSurfaceIsLevel = True
        Catch ex As Exception
        End Try
    End Function
End Module
