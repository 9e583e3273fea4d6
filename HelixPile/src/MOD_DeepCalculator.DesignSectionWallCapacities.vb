' Runs the structural capacity checks for one wall of a design section, then the support and
' tunnel checks that follow them. The main routine resizes the wall's result arrays and can
' recompute axial loads. For each stage where the base wall is active, it picks a factor of safety
' and updates moment and shear capacity, then designs lagging and wall elements. Progress and
' failures go to the text box and, when one is given, to the scratch writer. The stage loops share
' one order of steps: load that stage's code with Return_TempUserCode, then call the design
' routine.
Partial Module MOD_DeepCalculator
    Public Sub Calculate_DesignSectionWallCapacities(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef nStages As Integer,
                                                     ByVal Windex As Integer, ByRef TXT_UP As Object,
                                                     ByVal DSindex As Integer, ByRef UserSoilCodeIndex1 As Integer,
                                                     ByRef UseCustomLineMode As Boolean, ByRef DoNotPerformWallDesignB As Boolean,
                                                     ByRef WSEC() As Wall, ByVal ResetAxialLoads As Boolean,
                                                     ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        Dim StageIndex As Integer, WallNumber As Integer
        Dim tempECHO As String
        Dim MySpaceS As String
        Dim CRITfsIS As Boolean = False
        Dim CRITfs As Double = 1
        ' tempCodeMain is refilled by Return_TempUserCode at each stage, so its values are only
        ' meaningful just after that call.
        Dim tempCodeMain = New General_SoilCode(0)
        Dim DriveFS As Double = 1
        ' Gives tempCodeMain a populated S(0) before any stage runs, so the later reads of
        ' UseWallFS, F_Wall and F_DriveEarth have an object to read from.
        tempCodeMain.S(0) = SoilCodes(0).S(0).Clone 'this initializes the variable
        Dim LagAndWalerCheck As Boolean = False

        Dim tempCodeUser As General_SoilCode
        '-----------Calculate Capacity Check of Wall Section
        '----- checks capacity against the containing stresses
        MySpaceS = "" & vbTab
        ' tempCodeUser, not the caller's tempUserCode, is the object handed to the support and
        ' tunnel checks, where each stage loads its own code into it.
        tempCodeUser = New General_SoilCode(0)
        '======limited changes are allowed due to load case combinations
        tempCodeUser.S(0) = tempUserCode.S(0).Clone
        '----------------CONCRETE CODE INDEX

        If DoNotPerformWallDesignB = False Then
            ' Stays 0 if the wall's Nd cannot be read, because the exception below is swallowed;
            ' the result arrays are then sized for a single point.
            Dim MaxPsupports As Integer
            Try
                MaxPsupports = DS.Staging(Windex).MyWall.Nd

            Catch ex As Exception
                'do nothing
            End Try


            ' The capacity, stress and XML result arrays must be sized to the wall's points and
            ' the stage count before any stage writes into them below.
            DS.Staging(Windex).Wres.RedimCapacityAndStressCheckResults(MaxPsupports, nStages, ResetAxialLoads)
            DS.Staging(Windex).Wres.Reset_Wall_XMLresults(MaxPsupports, nStages)
            ' Links the wall to its slab before capacities are computed, using the wall section
            ' that is resolved from the project.
            AssignSlabIndexToWall(DS.Staging(Windex), DS.GetWallSection(Windex, P3))

            '----------------CONCRETE CODE INDEX
            Dim ConcreteCodeIndex As Integer = DS.ConcCodeIndex
            'through this subroutine we are performing the stress checks , moment ,shear,lateral
            If DS.UseFE Then
                'this code is tricky to explain but trust me it works.
                For FEWallIndex As Integer = 0 To DS.GetNumberOfWalls()
                    For FEStageIndex As Integer = 0 To DS.GetNumberOfStages()
                        Try
                            DS.Staging(FEWallIndex).Wres.RES.iExc(FEStageIndex) = Find_iExc(DS.Staging(FEWallIndex).Wres, DS.Staging(FEWallIndex).S(FEStageIndex))
                        Catch ex As Exception

                        End Try
                    Next FEStageIndex
                Next FEWallIndex
            End If
            ' The call is made through the first element, but the whole element list and this
            ' wall's results are passed. This lets base-wall structure above the current wall top
            ' be switched off stage by stage before any capacity is computed.
            If DS.WallElements.Count <> 0 Then
                For StageIndex = 0 To DS.GetNumberOfStages() Step 1
                    Try
                        DS.WallElements(0).DeactivateBaseWallSTRaboveCurrentWallTop(StageIndex, DS.Staging(Windex).Wres, DS.WallElements, Windex)
                    Catch ex As Exception

                    End Try
                Next StageIndex
            End If

            ' VB sizes the array to Nd + 1 entries (0..Nd), one service axial load per wall point.
            Dim Pserv(DS.Staging(Windex).MyWall.Nd) As Double

            ' Axial loads are recomputed for every stage only on request; otherwise the loads
            ' already stored in the results are used. The UseWallAxial flag is always read from
            ' Staging(0), whichever wall is being designed.
            If ResetAxialLoads = True Then

                For StageIndex = 0 To DS.GetNumberOfStages() Step 1
                    Call Calc_AxialWallLoad(StageIndex, DS, Windex, Pserv, DS.Staging(0).S(StageIndex).UseWallAxial, WSEC, P3.Steel, P3.Concrete, P3.RebarSteel, P3)
                Next StageIndex
            End If

            ' Stages where the base wall is inactive are skipped, so their moment and shear
            ' results keep whatever the reset above left in them.
            For StageIndex = 0 To DS.GetNumberOfStages() Step 1
                If DS.BaseWallIsActive(Windex, StageIndex) = True Then

                    Calc_Message = "Calculating  structural capacity Wall: " + CStr(Windex) + ": " + DS.Staging(Windex).MyWall.Name + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    ' The factor of safety is chosen in rising priority: 1.0 with no factor
                    ' applied, then the stage's FS_STR_Wall if Staging(0) asks for it, then F_Wall
                    ' from the stage's user code. For example, with a stage FS of 1.5 and a user
                    ' code F_Wall of 2.0, CRITfs ends at 2.0 and the precedence message is
                    ' written.
                    CRITfs = 1.0
                    CRITfsIS = False
                    If DS.Staging(0).S(StageIndex).UseWallFS = True Then
                        CRITfsIS = True
                        CRITfs = DS.Staging(0).S(StageIndex).FS_STR_Wall
                    End If


                    ' Loads the code that applies to this stage into tempCodeMain. It must run
                    ' before the UseWallFS test below, or the previous stage's code would decide
                    ' the factor.
                    DS.Return_TempUserCode(StageIndex, UserSoilCodeIndex1, tempCodeMain)
                    If tempCodeMain.S(0).UseWallFS = True Then 'this is set to force the user defined code over the master
                        CRITfsIS = True
                        CRITfs = tempCodeMain.S(0).F_Wall

                        Calc_Message = "Stage: " + CStr(StageIndex) + " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " + CStr(CRITfs) + "(if applicable)" & vbCrLf

                        Update_TXTbox(TXT_UP, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    End If

                    ' Pserv is refilled from the stored axial loads for this stage, so the moment
                    ' and shear checks see the loads of the stage being checked.
                    For WallNumber = 0 To DS.Staging(Windex).Wres.Nd
                        Pserv(WallNumber) = DS.Staging(Windex).Wres.RES.P(WallNumber, StageIndex)
                    Next

                    'sets the unbraced length between supports
                    Dim UnBraceLengthTemp As New WallUnbracedLengthTemporary
                    ' The unbraced length is worked out from the supports in place at this stage
                    ' and passed only to the moment capacity check.
                    UnBraceLengthTemp.SetFromWallType(DS.Staging(Windex).Wres.RES, DS.Supports, Windex, StageIndex, DS.Staging(Windex).S(StageIndex), DS.GetWallSection(Windex, P3))

                    Update_WallCapacity_M(DS.Staging(Windex).Wres.RES, Pserv, StageIndex, DS.ProjectInfo, DS.Staging(Windex).MyWall, DS.Staging(Windex).S(StageIndex), DS,
                                          P3.Concrete, P3.RebarSteel, CRITfsIS, CRITfs, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), P3, UnBraceLengthTemp, Windex)

                    ' The shear check always uses the design concrete code index of the section,
                    ' not the service index chosen further down.
                    Update_WallCapacity_V(DS.GetWallSection(Windex, P3), Pserv, StageIndex, DS, Windex, CRITfsIS, CRITfs, DS.ConcCodeIndex, DS.Staging(Windex).Wres.RES, DS.UseRT_Wall(Windex), P3, DS.Staging(Windex).Wres)
                End If
            Next StageIndex


            ' Lagging is designed when a single left wall is a lagging wall, or when a right wall
            ' is used and at least one of the two walls has WallType 0. Note that this block
            ' covers all walls of the section, not only Windex.
            If (DS.UseRightWall = False AndAlso DS.Staging(0).MyWall.WallType = MOD_Walls.WallTypes.Lagging) OrElse
               (DS.UseRightWall = True AndAlso Not (DS.Staging(0).MyWall.WallType <> 0 And DS.Staging(1).MyWall.WallType <> 0)) Then
                'certain type of lagging walls present
                Calc_Message = "Walls have lagging - examine loads and capacity" & vbCrLf
                Update_TXTbox(TXT_UP, Calc_Message)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                '--------LAGGING-----------------little v---------was here--------------------------------
                For StageIndex = 0 To DS.GetNumberOfStages() Step 1
                    ' The factor is chosen the same way as in the capacity loop above, so the
                    ' lagging design of each stage uses the same precedence.
                    CRITfs = 1.0
                    CRITfsIS = False
                    If DS.Staging(0).S(StageIndex).UseWallFS = True Then
                        CRITfsIS = True
                        CRITfs = DS.Staging(0).S(StageIndex).FS_STR_Wall
                    End If


                    DS.Return_TempUserCode(StageIndex, UserSoilCodeIndex1, tempCodeMain)
                    If tempCodeMain.S(0).UseWallFS = True Then 'this is set to force the user defined code over the master
                        CRITfsIS = True
                        CRITfs = tempCodeMain.S(0).F_Wall

                        Calc_Message = "Stage: " + CStr(StageIndex) + " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " + CStr(CRITfs) + "(if applicable)" & vbCrLf

                        Update_TXTbox(TXT_UP, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    End If
                    'these variables are used to reduce the drive capacity of the soil in certain load cases
                    DriveFS = CRITfs
                    ' The drive factor is the larger of CRITfs and the code's F_DriveEarth, and
                    ' only when F_DriveEarth exceeds 1. For example, CRITfs 1.0 with F_DriveEarth
                    ' 1.3 gives 1.3; with F_DriveEarth 0.9, DriveFS stays 1.0.
                    If tempCodeMain.S(0).F_DriveEarth > 1 Then DriveFS = System.Math.Max(DriveFS, tempCodeMain.S(0).F_DriveEarth)

                    For LagWallIndex As Integer = 0 To DS.GetNumberOfWalls()
                        ' The concrete lagging min/max checks of every wall are reset at each
                        ' stage. Only walls of lagging type are then designed, with DriveFS rather
                        ' than CRITfs.
                        Call ResetConcLaggingMinMaxRchecks(DS.Staging(LagWallIndex).Wres.ConcreteLaggingMinMaxR)
                        If DS.Staging(LagWallIndex).MyWall.WallType = MOD_Walls.WallTypes.Lagging Then
                            Call Lagging_Design(DS.Staging(LagWallIndex).Wres, StageIndex, DS.Staging(LagWallIndex).S(StageIndex),
                        P3.TimberLaggingSections, P3.ConcreteLaggingSections, DS.ProjectInfo, CRITfsIS, DriveFS, DS.GetWallSection(LagWallIndex, P3), P3)
                        End If
                    Next LagWallIndex
                Next StageIndex
            End If

            If (DS.Staging(Windex).MyWall.WallType = MOD_Walls.WallTypes.PilePLAINconc) And LagAndWalerCheck Then
                For StageIndex = 0 To DS.GetNumberOfStages() Step 1
                    CRITfs = 1.0
                    CRITfsIS = False
                    If DS.Staging(0).S(StageIndex).UseWallFS = True Then
                        CRITfsIS = True
                        CRITfs = DS.Staging(0).S(StageIndex).FS_STR_Wall
                    End If

                    DS.Return_TempUserCode(StageIndex, UserSoilCodeIndex1, tempCodeMain)
                    If tempCodeMain.S(0).UseWallFS = True Then 'this is set to force the user defined code over the master
                        CRITfsIS = True
                        CRITfs = tempCodeMain.S(0).F_Wall

                        Calc_Message = "Stage: " + CStr(StageIndex) + " Design approach setting takes precedent: Ultimate Wall Cap divided by FS = " + CStr(CRITfs) + "(if applicable)" & vbCrLf

                        Update_TXTbox(TXT_UP, Calc_Message)
                        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)

                    End If

                    'these variables are used to reduce the drive capacity of the soil in certain load cases

                    DriveFS = CRITfs
                    If tempCodeMain.S(0).F_DriveEarth > 1 Then DriveFS = System.Math.Max(DriveFS, tempCodeMain.S(0).F_DriveEarth)


                    Call Vcapacity_PlainPileWall(StageIndex, DS.GetWallSection(Windex, P3), DS.ProjectInfo.UnitSystem, DS.ProjectInfo, True, CRITfs, DS.Staging(Windex).Wres.RES, False)
                Next
            End If

            ' The outer Try covers choosing the code index and walking the element list. A failure
            ' there, for example while choosing the service code, is swallowed without a message,
            ' and no element capacities are computed.
            Try
                'if the user selected to use Service concrete code for stress calculations
                'then examine the concrete code index to see if a service concrete code name is provided.
                'if this is the case we need to get the index from the concrete codes list
                'and do the exceed calcs with this concrete code, which will be a service based concrete code

                'start by setting concrete code index to the design code
                ConcreteCodeIndex = DS.ConcCodeIndex

                'then examine if service code needs to be used and if so if it should be used.
                'this is done via examining if there is a wall element and if it has a service
                'code name.
                If DS.UseServiceConcreteCodeIfApplicable = True Then

                    ' May return the index of a service-based concrete code for this soil code, or
                    ' give back the design index unchanged.
                    ConcreteCodeIndex = DS.ExamineIfServiceConcreteCodeCanBeApplied(ConcreteCodeIndex, UserSoilCodeIndex1)


                End If

                If DS.WallElements IsNot Nothing Then
                    ' Here StageIndex serves as the index into WallElements and is passed to
                    ' CalculateCapacity as such. Only elements that belong to this wall are
                    ' calculated.
                    For StageIndex = 0 To DS.WallElements.Count - 1 Step 1
                        Try
                            If DS.WallElements(StageIndex).WallIndex = Windex Then
                                DS.WallElements(StageIndex).CalculateCapacity(StageIndex, UserSoilCodeIndex1, DS, DSindex,
                                                                      ConcreteCodes(ConcreteCodeIndex), P3.WallSections, P3)
                            End If
                        Catch ex As Exception
                            ' A failing element is reported and the loop goes on to the next
                            ' element, so one bad element does not stop the others.
                            Calc_Message = "Wall element " + CStr(StageIndex) + " capacity calculation failed: " + ex.Message + vbCrLf
                            Update_TXTbox(TXT_UP, Calc_Message)
                            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                        End Try

                    Next StageIndex
                End If

            Catch ex As Exception

            End Try

        End If
        ' These checks sit outside the DoNotPerformWallDesignB block, so supports are still
        ' checked for spring or FE solutions when wall design is skipped.
        If DS.UseSprings Or DS.UseFE Then
            Call UpdateSupportChecks(DS, TXT_UP, Windex, UserSoilCodeIndex1, tempCodeUser, DSindex, UseCustomLineMode, tempECHO, MySpaceS, MyScratch, P3)
        End If
        ' Tunnel checks depend on the module-level Enable_FEM switch, not on the design section's
        ' settings.
        If Enable_FEM Then
            Call UpdatetunnelChecks(DS, TXT_UP, Windex, UserSoilCodeIndex1, tempCodeUser, DSindex, UseCustomLineMode, tempECHO, MySpaceS, MyScratch, P3)
        End If
    End Sub
    ''' <summary>
    ''' Updates tunnel design for every stage with that stage's code. A failure in one stage is
    ''' reported and the next stage still runs.
    ''' </summary>
    Sub UpdatetunnelChecks(ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef Windex As Integer,
                               ByRef UserSoilCodeIndex1 As Integer, ByRef tempCode1 As General_SoilCode,
                              ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String,
                              ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' Both branches on UseMultipleCodes make the same calls, so every stage is processed
        ' whatever the flag holds.
        Dim Stageindex As Integer
        For Stageindex = 0 To DS.GetNumberOfStages()
            If DS.Staging(0).S(Stageindex).UseMultipleCodes = False Then
                Try
                    Calc_Message = "Update tunnel capacity checks,stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    ' Each stage is designed with its own code, loaded into tempCode1 just before
                    ' the design call.
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    ' Tunnel design uses the boring selected by the section's BoringIndex and the
                    ' project's soils and unit system.
                    Call Update_TunnelDesign(Stageindex, DS.TunnelInstances, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                             P3.Soils, tempCode1, DS, DSindex, UseCustomLineMode, False, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                    ' The stage number and exception text are reported, and the loop carries on
                    ' with the next stage.
                    Calc_Message = "Tunnel capacity checks failed, stage: " + CStr(Stageindex) + ": " + ex.Message + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                End Try
            ElseIf DS.Staging(0).S(Stageindex).UseMultipleCodes = True Then
                Try

                    Calc_Message = "Update tunnel capacity checks ,stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    Call Update_TunnelDesign(Stageindex, DS.TunnelInstances, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                             P3.Soils, tempCode1, DS,
                                              DSindex, UseCustomLineMode, False, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                    Calc_Message = "Tunnel capacity checks failed, stage: " + CStr(Stageindex) + ": " + ex.Message + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                End Try
            End If
        Next Stageindex
    End Sub
    ''' <summary>
    ''' For each stage, loads that stage's code and runs the support design for all supports of the
    ''' section against this wall. It is called from the capacity routine only when springs or FE
    ''' are used. A failing stage is reported with the wall and stage numbers, and the remaining
    ''' stages still run.
    ''' </summary>
    Sub UpdateSupportChecks(ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef Windex As Integer,
                               ByRef UserSoilCodeIndex1 As Integer, ByRef tempCode1 As General_SoilCode,
                              ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String,
                              ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim Stageindex As Integer
        For Stageindex = 0 To DS.GetNumberOfStages()
            ' Both branches on UseMultipleCodes run the same steps, so every stage gets a support
            ' check.
            If DS.Staging(0).S(Stageindex).UseMultipleCodes = False Then
                Try
                    Calc_Message = "Update support capacity checks for soil spring solution for wall & " + CStr(Windex) + ",stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    ' The code must be loaded before Update_SupportDesign, which reads it through
                    ' tempCode1.
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    Call Update_SupportDesign(Stageindex, DS.Supports, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                              P3.Soils, tempCode1, DS,
                                               DSindex, UseCustomLineMode, False, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                    Calc_Message = "Support capacity checks failed for wall " + CStr(Windex) + ", stage: " + CStr(Stageindex) + ": " + ex.Message + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                End Try
            ElseIf DS.Staging(0).S(Stageindex).UseMultipleCodes = True Then
                Try

                    Calc_Message = "Update support capacity checks for soil spring solution for wall & " + CStr(Windex) + ",stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    Call Update_SupportDesign(Stageindex, DS.Supports, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                              P3.Soils, tempCode1, DS, DSindex,
                                                 UseCustomLineMode, False, tempECHO, MySpaceS, P3)

                Catch ex As Exception
                    Calc_Message = "Support capacity checks failed for wall " + CStr(Windex) + ", stage: " + CStr(Stageindex) + ": " + ex.Message + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                End Try
            End If
        Next Stageindex

    End Sub
    ''' <summary>
    ''' Same per-stage pattern as UpdateSupportChecks but for the single support SP, using
    ''' UpdateSingleSupportDesign. Here a failing stage is swallowed with no message, so the only
    ''' trace is the progress line written before the call.
    ''' </summary>
    Sub UpdateSingleSupportChecks(ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef Windex As Integer,
                               ByRef UserSoilCodeIndex1 As Integer, ByRef tempCode1 As General_SoilCode,
                              ByRef DSindex As Integer, ByRef UseCustomLineMode As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String,
                              ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef SP As Support)
        Dim Stageindex As Integer
        For Stageindex = 0 To DS.GetNumberOfStages()
            If DS.Staging(0).S(Stageindex).UseMultipleCodes = False Then
                Try
                    Calc_Message = "Update support capacity checks for soil spring solution for wall & " + CStr(Windex) + ",stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    ' Each stage's code is loaded before the single-support design, so each stage
                    ' is checked with its own factors.
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    UpdateSingleSupportDesign(SP, Stageindex, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                              P3.Soils, tempCode1, DS,
                                               DSindex, UseCustomLineMode, False, tempECHO, MySpaceS, P3, False)

                Catch ex As Exception

                End Try
            ElseIf DS.Staging(0).S(Stageindex).UseMultipleCodes = True Then
                Try

                    Calc_Message = "Update support capacity checks for soil spring solution for wall & " + CStr(Windex) + ",stage: " + CStr(Stageindex) + vbCrLf
                    Update_TXTbox(TXT_UP, Calc_Message)

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        " & Calc_Message)
                    DS.Return_TempUserCode(Stageindex, UserSoilCodeIndex1, tempCode1)
                    UpdateSingleSupportDesign(SP, Stageindex, DS.Staging(Windex).MyWall, P3.Borings(DS.BoringIndex), P3.GeneralInfo.UnitSystem,
                                              P3.Soils, tempCode1, DS, DSindex,
                                                 UseCustomLineMode, False, tempECHO, MySpaceS, P3, False)

                Catch ex As Exception
                End Try
            End If
        Next Stageindex

    End Sub
    ''' <summary>
    ''' Gives every wall, at every stage, a new empty XML result object, discarding earlier XML
    ''' output. Both loops include the values returned by GetNumberOfWalls and GetNumberOfStages as
    ''' upper bounds.
    ''' </summary>
    Sub ResetXMLcalcsForDS(ByRef DS As DesignSection)
        For Windex = 0 To DS.GetNumberOfWalls() Step 1
            For Stageindex = 0 To DS.GetNumberOfStages Step 1
                DS.Staging(Windex).S(Stageindex).MyXML = New MOD_XmlResults.MyXML_Result
            Next Stageindex
        Next Windex
    End Sub

End Module
