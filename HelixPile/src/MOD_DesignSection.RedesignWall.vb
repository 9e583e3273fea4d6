' Redesigns the structural section of one wall. It finds the governing wall location and the
' governing load point, then resizes the section so it carries the governing forces. The section
' can be concrete reinforcement, a steel sheet pile, a timber sheet pile, or a steel beam or pipe.
' Control flows from the critical-location lookup, through force extraction from the wall results
' held in DS, to an optimizer chosen by wall and beam type. A successful result is written back
' into the wall sections held by P3. One gravity wall type goes to a separate block-dimension
' optimizer and other gravity walls end in a heel and toe reinforcement pass. Where the code
' reaches the end, a before-and-after description is appended to ECHO and lagging thickness is
' optimized last.
Partial Module MOD_DesignSection

    ''' <summary>
    ''' iD and iW pick the design section and stage where the redesign starts. IsWallElementB and
    ''' MyN are passed on to the critical-location lookup. OptionShowMSG controls every confirmation
    ''' and result box. OptAskToSelectFromBestOpts goes to the sheet pile and beam optimizers.
    ''' OverrideFileNumber is used only by the sheet pile optimizer, and only when no candidate list
    ''' is preset.
    ''' </summary>
    Sub RedesignWallNew(ByRef iW As Integer, ByRef iD As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef OptionShowMSG As Boolean, ByRef ECHO As String, ByRef P3 As Project3D_Deep, ByRef OptAskToSelectFromBestOpts As Boolean, Optional OverrideFileNumber As Integer = -1)
        Dim MyE As String = ""
        ' Confirmation is asked only when OptionShowMSG is set. With messages off, a Type 14 wall
        ' skips this block, and the Type check further down then bypasses all redesign, so only
        ' the lookups run.
        If DS(iD).Staging(iW).MyWall.UseRT_Wall Then
            If OptionShowMSG Then
                If DS(iD).Staging(iW).RT_Wal.Type = 14 Then
                    MyE = "This action will optimize the wall block dimensions. Do you want to proceed?"
                    If MsgBox(MyE, MsgBoxStyle.YesNo, ModMain.MyProgName & ": Optimize segmental wall dimensions?") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    ' The block optimizer works from the original iD and iW indices, not from the
                    ' critical location found below.
                    GravityWallOptimizer.OptimizeGravityWall(iD, iW, P3)
                    Exit Sub
                Else
                    MyE = "This action will optimize the gravity wall reinforcement. Do you want to proceed?"
                    If MsgBox(MyE, MsgBoxStyle.YesNo, ModMain.MyProgName & ": Optimize reinforcement?") = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
            End If
        End If

        MyE = ""
        Dim ResultMsg As String = ""
        Dim WallString, SecWallString As String
        Dim IsConcrete As Boolean = False
        Dim IWc(), IDc() As Integer
        Dim IsCriticalWall() As Boolean

        '1. Initiate
        '1.2. Find the new design location for wN
        Dim IC1, IC2, ID1, ID2, CritElemI, ElemI2 As Integer
        Dim Critdist, Critdist2 As Double
        Dim IsCritElement, WallSummaryBoolean As Boolean

        ' Returns two data set and stage index pairs into DS. The section at ID1/ID2 is the one
        ' the concrete path rewrites and the one described as the old section. IC1/IC2 supplies
        ' the moment-governed forces of the concrete load set.
        Call DetermineCriticalWallOrWallement(iW, iD, IsWallElementB, MyN, DS, IWc, IDc, IsCriticalWall, Critdist, IC1, IC2, IsCritElement, CritElemI, Critdist2, ID1, ID2, WallSummaryBoolean, ElemI2)

        Dim jj As Integer
        Dim WallI As Integer
        Dim RCS As New RCsolver
        Dim ConcCodeI As General_SoilCode
        Dim MyF As Double
        Dim LL As Integer
        ' Scratch code object. Return_TempUserCode refills it before each load factor lookup, and
        ' only its first S entry is read.
        ConcCodeI = New General_SoilCode(0)
        MyF = 1.0
        Dim Kr2, Kt2 As Double
        Dim OK1 As Boolean

        '3. Call the appropriate redesign sub---------------------------------------
        RETURN_WallStringSTR(DS(IC1).GetWallSection(IC2, P3), vbCrLf, DS(IC1).ProjectInfo.UnitSystem, DS(IC1).ProjectInfo, DS(IC1), IC2, True, P3)
        ' Taken before any change so the result message can show the old section next to the
        ' optimized one.
        WallString = RETURN_WallStringSTR(DS(ID1).GetWallSection(ID2, P3), vbCrLf, DS(ID1).ProjectInfo.UnitSystem, DS(ID1).ProjectInfo, DS(ID1), ID2, True, P3)
        Dim IsSTEEL As Boolean
        Dim Cwidth As Double

        '4.2.	Concrete Redesign
        IsConcrete = WallUsesRConcrete(DS(ID1).GetWallSection(ID2, P3), IsSTEEL, Cwidth, DS(ID1).ProjectInfo)
        Dim RealM(), RealM_V(), RealP(), RealP_V() As Double
        Dim ElIndexV(), ElIndexM(), IndexV(), IndexM(), RecMaxInt() As Integer
        ' Fills two force sets for ID1/ID2: the moment-governed RealM/RealP with element and stage
        ' indices ElIndexM/IndexM, and the shear-governed RealM_V/RealP_V with ElIndexV/IndexV.
        ' Only element 0 of each array is read later, and RecMaxInt's length is checked.
        Redesign_Wall_DetCriticalFull(DS(ID1).Staging(ID2).Wres, DS(ID1), RealM, RealM_V, RealP, RealP_V, ElIndexV, ElIndexM, IndexV, IndexM, RecMaxInt, ID2, DS(ID1).GetWallSection(ID2, P3), P3.GeneralInfo)

        'we will assume that all load factors are the same ....just use the first stage and first design
        If DS(ID1).Staging(0).S(0).UseMultipleCodes Then
            For jj = 0 To DS(ID1).Staging(0).S(0).MultCode.Count - 1
                If DS(ID1).Staging(0).S(0).Mult_CodesIsIncluded(jj) Then
                    LL = DS(ID1).Staging(0).S(0).MultCode(jj).UserCodeIndex
                    Exit For
                End If
            Next jj
        End If
        Dim SteelWorldTempFiles1 As String = ""
        Dim SheetFile1 As String = ""
        Dim LagBack As String = ""
        If DS(iD).Staging(iW).MyWall.UseRT_Wall Then
            IsConcrete = True
        End If

        ' For Type 14 everything below is skipped, including the lagging pass.
        If DS(iD).Staging(iW).RT_Wal.Type <> 14 Then
            If IsConcrete = True Then
                'concrete section
                RCS.PassConcreteCodeSettings(ConcreteCodes(DS(ID1).ConcCodeIndex), DS(ID1).ConcCodeIndex)
                Dim IgnoreMinimumBarLimits As Boolean = DS(ID1).DEEP_RED.IgnoreMinColumnReinforcement

                '0. Pass load factor properties
                Dim ControlPhi(1) As Double
                ' Two load cases: index 0 is the moment-governed point and index 1 the
                ' shear-governed point, each paired with its own factor in ControlPhi.
                Dim MCollect(1) As BeamLoad
                MCollect(0) = New BeamLoad
                MCollect(1) = New BeamLoad
                Dim RealM2(), RealP2() As Double
                Dim ElIndexM2(), IndexM2() As Integer

                If DS(ID1).Staging(ID2).MyWall.UseRT_Wall = True Then
                    OptimizeReinforcementBasedOnPoint(DS(ID1).Staging(ID2).Wres, DS(ID1), DS(ID1).Staging(iW).RT_Wal, Nothing, ElIndexV(0), IndexV(0), ElIndexM(0), IndexM(0), DS(ID1).DEEP_RED, P3, P3.RT_WallSections(DS(iD).Staging(iW).MyWall.MyRT_WallIndex))
                Else
                    ' Recomputes the design location's forces. The moment outputs land in the
                    ' RealM2/RealP2/ElIndexM2/IndexM2 scratch arrays, while the shear-governed
                    ' outputs refill RealM_V, RealP_V, ElIndexV and IndexV.
                    Redesign_Wall_DetCriticalFull(DS(ID1).Staging(ID2).Wres, DS(ID1), RealM2, RealM_V, RealP2, RealP_V, ElIndexV, ElIndexM2, IndexV, IndexM2, RecMaxInt, ID2, DS(ID1).GetWallSection(ID2, P3), P3.GeneralInfo)
                End If
                If DS(IC1).Staging(IC2).MyWall.UseRT_Wall = True Then
                    If IC1 <> ID1 Then
                        ' Runs only when the critical data set differs from the design data set.
                        OptimizeReinforcementBasedOnPoint(DS(IC1).Staging(IC2).Wres, DS(IC1), DS(IC1).Staging(IC2).RT_Wal, Nothing, ElIndexV(0), IndexV(0), ElIndexM(0), IndexM(0), DS(IC1).DEEP_RED, P3, P3.RT_WallSections(DS(iD).Staging(iW).MyWall.MyRT_WallIndex))
                    End If
                Else
                    ' The argument order is shuffled here. The critical location's moment results
                    ' fill RealM, RealP, ElIndexM and IndexM, and its shear-governed outputs go
                    ' into the scratch arrays, so RealM_V, RealP_V, ElIndexV and IndexV keep the
                    ' design location's values. The two load cases below therefore mix both
                    ' locations.
                    Redesign_Wall_DetCriticalFull(DS(IC1).Staging(IC2).Wres, DS(IC1), RealM, RealM2, RealP, RealP2, ElIndexM2, ElIndexM, IndexM2, IndexM, RecMaxInt, IC2, DS(IC1).GetWallSection(IC2, P3), P3.GeneralInfo)
                End If

                ' RT walls finish here after the heel and toe pass, so the generic section
                ' optimizer and the lagging pass below serve only other concrete walls.
                If DS(iD).Staging(iW).MyWall.UseRT_Wall = True Then
                    OptimizeRTheelToeReinforcement(DS, iW, iD, P3)
                    Return
                End If

                ' The section optimizer runs only when RecMaxInt has exactly one entry. Otherwise
                ' the concrete path goes straight on to the lagging pass.
                If RecMaxInt.GetUpperBound(0) = 0 Then

                    Dim CS As New ConcreteSection(0)
                    Dim IsRC As Boolean
                    WallI = DS(ID1).MyWallIndex(ID2)
                    ' Works on a copy so the stored diaphragm changes only if the optimizer
                    ' succeeds.
                    P3.WallSections(WallI).Diaphragm(0).Copy(CS)

                    ' Wall type 4 is optimized as plain concrete (section Type 0). Every other
                    ' wall type is optimized as reinforced (section Type 4).
                    If P3.WallSections(WallI).WallType = 4 Then
                        IsRC = False
                        CS.Type = 0
                    Else
                        IsRC = True
                        CS.Type = 4
                    End If

                    'b.	Calculate the Load Factor.  For some designs, there is no load factor.  The default Value is 1.0
                    jj = 0
                    With MCollect(jj)
                        .P = RealP(0)
                        .Mx = RealM(0)
                        .Myy = 0.0#
                        .T = 0.0#
                        .Vx = 0.0#
                        .Vy = 0.0#
                    End With
                    ' Factor precedence: start at 1.0, replace with the stage's FS_STR_Wall when
                    ' that stage enables it, then with the temporary code's F_Wall when that code
                    ' enables it. The code value wins when both apply, so FS_STR_Wall 1.5 and
                    ' F_Wall 1.3 give ControlPhi(0) = 1.3.
                    MyF = 1.0
                    If DS(IC1).Staging(0).S(IndexM(0)).UseWallFS = True Then MyF = DS(IC1).Staging(0).S(IndexM(0)).FS_STR_Wall
                    DS(IC1).Return_TempUserCode(IndexM(0), LL, ConcCodeI)
                    If ConcCodeI.S(0).UseWallFS = True Then MyF = ConcCodeI.S(0).F_Wall
                    ControlPhi(0) = MyF

                    jj = 1
                    ControlPhi(1) = 1.0
                    With MCollect(jj)
                        .P = RealP_V(0)
                        ' The moment sign is flipped, so this case loads the section with the
                        ' opposite sense of bending to case 0.
                        .Mx = -RealM_V(0)
                        .Myy = 0.0#
                        .T = 0.0#
                        .Vx = 0.0#
                        .Vy = 0.0#
                    End With
                    MyF = 1.0
                    ' The stage factor here comes from IndexV(0), while the code lookup on the
                    ' next line uses IndexM(0).
                    If DS(ID1).Staging(0).S(IndexV(0)).UseWallFS = True Then MyF = DS(ID1).Staging(0).S(IndexV(0)).FS_STR_Wall
                    DS(ID1).Return_TempUserCode(IndexM(0), LL, ConcCodeI)
                    If ConcCodeI.S(0).UseWallFS = True Then MyF = ConcCodeI.S(0).F_Wall
                    ControlPhi(1) = MyF
                    Dim AA1 As Double
                    Dim AA2 As Double
                    ' Named minimum and maximum bars are looked up in the Rebars() table, which
                    ' refreshes the stored bar and gives its diameter D. An unnamed bar leaves AA1
                    ' or AA2 at 0.
                    If DS(ID1).DEEP_RED.WL_MinBar.Name IsNot Nothing Then
                        DS(ID1).DEEP_RED.WL_MinBar = MOD_Concrete.RebarFrom(Rebars(), DS(ID1).DEEP_RED.WL_MinBar.Name)
                        AA1 = DS(ID1).DEEP_RED.WL_MinBar.D
                    End If
                    If DS(ID1).DEEP_RED.WL_MaxBar.Name IsNot Nothing Then
                        DS(ID1).DEEP_RED.WL_MaxBar = MOD_Concrete.RebarFrom(Rebars(), DS(ID1).DEEP_RED.WL_MaxBar.Name)
                        AA2 = DS(ID1).DEEP_RED.WL_MaxBar.D
                    End If

                    ' With no maximum bar set, the largest diameter in the table becomes the upper
                    ' limit.
                    If AA2 = 0 Then
                        For Each RB1 As Rebar In Rebars()
                            AA2 = Math.Max(AA2, RB1.D)
                        Next
                    End If

                    '.5  Conduct the reinforcement optimization 
                    OK1 = RCS.OptimizeConcreteSection(CS, IsRC, ConcreteCodes(DS(ID1).ConcCodeIndex) _
                                               , DS(ID1).ConcCodeIndex, DS(ID1).ExamineHighSeismicReinfRequire _
                                               , DS(ID1).ProjectInfo, 1.0, False, ControlPhi, MCollect, AA1, AA2 _
                                               , P3.RebarSteel, P3.Concrete, LagBack, DS(ID1).SizeStandard, False, False, 1, -1, -1.0, IgnoreMinimumBarLimits)
                    ' On success the section is copied into both the project wall list and the
                    ' section returned for ID1/ID2, so both hold the result.
                    If OK1 Then
                        CS.Copy(P3.WallSections(WallI).Diaphragm(0))
                        CS.Copy(DS(ID1).GetWallSection(ID2, P3).Diaphragm(0))

                        SecWallString = RETURN_WallStringSTR(DS(ID1).GetWallSection(ID2, P3), vbCrLf, DS(ID1).ProjectInfo.UnitSystem, DS(ID1).ProjectInfo, DS(ID1), ID2, True, P3)
                        ResultMsg = "Old wall section was: " & vbCrLf & WallString & vbCrLf
                        ResultMsg = ResultMsg & "Optimized wall section is:" & vbCrLf & SecWallString

                        If OptionShowMSG Then
                            MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Successful")
                        End If
                    Else
                        ResultMsg = "Wall optimizer failed to find proper solution"
                        If OptionShowMSG Then
                            MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Not Successful")
                        End If
                        ' Exiting here skips the ECHO update and the lagging pass.
                        Exit Sub
                    End If
                    ECHO = ECHO & ResultMsg
                End If

            Else
                ' For non-concrete walls the critical location is looked up again with the short
                ' argument list. That call supplies StID1/StID2 for the steel, sheet pile or
                ' timber redesign.
                Dim StCritdist As Double
                Dim StID1, StID2 As Integer
                Dim StSummaryBoolean As Boolean
                Dim Lx, Ly As Double

                DetermineCriticalWallOrWallement(iW, iD, IsWallElementB, MyN, DS, IWc, IDc, IsCriticalWall, StCritdist, StID1, StID2, StSummaryBoolean)

                ' Forces and unbraced lengths are recomputed only when the critical item is a
                ' wall. Otherwise the arrays from the first call are kept, and Lx and Ly stay
                ' 0.
                If StSummaryBoolean = False Then
                    Redesign_Wall_DetCriticalFull(DS(StID1).Staging(StID2).Wres, DS(StID1), RealM, RealM_V, RealP, RealP_V, ElIndexV, ElIndexM, IndexV, IndexM, RecMaxInt, StID2, DS(StID1).GetWallSection(StID2, P3), P3.GeneralInfo)
                    Call DetermineUnbracedLengthsAtWallElevation(DS(StID1), StID2, IndexV(0), IndexM(0), ElIndexV(0), ElIndexM(0), Lx, Ly, P3)
                End If

                Dim BC1 As New BeamLoad
                Dim BS1 As New SteelBeam
                Dim StrFlexCheck1 As New Beam_Check
                ' Neutral check settings: unit moment gradient and effective length factors, no
                ' angle data and no self weight.
                With StrFlexCheck1
                    .AnA = 0.0
                    .AnB = 0.0
                    .Cb = 1.0
                    .CmX = 1.0
                    .CmY = 1.0
                    .Kx = 1.0
                    .Ky = 1.0
                    .UseAngleA = False
                    .AnB = 0.0
                    .IncludeWeight = False
                End With

                Dim sheetmatI As Integer
                Dim SSW As New SteelWorld

                WallI = DS(StID1).MyWallIndex(StID2)
                jj = StID1
                ' The stress ratios at the shear-governed and moment-governed points decide which
                ' force set drives the design. A tie goes to the moment set.
                Dim StressV As Double = DS(jj).Staging(StID2).Wres.RES.StressCheck(ElIndexV(0), IndexV(0))
                Dim StressM As Double = DS(jj).Staging(StID2).Wres.RES.StressCheck(ElIndexM(0), IndexM(0))
                ' Service codes leave MyF at 1.0. Timber walls (type 10) read the flag from the
                ' timber code instead of the steel code.
                Dim IsService As Boolean = SteelCodes(DS(StID1).SteelCodeIndex).IsService
                If P3.WallSections(WallI).WallType = 10 Then
                    IsService = MOD_TimberDesign.TimberCodes(DS(StID1).TimberCodeIndex).IsService
                End If
                Dim PassThis As Boolean

                If StressV > StressM Then
                    MyF = 1.0
                    If IsService = False Then
                        If DS(StID1).Staging(0).S(IndexV(0)).UseWallFS = True Then MyF = DS(StID1).Staging(0).S(IndexV(0)).FS_STR_Wall
                        DS(StID1).Return_TempUserCode(IndexM(0), LL, ConcCodeI)
                        If ConcCodeI.S(0).UseWallFS = True Then MyF = ConcCodeI.S(0).F_Wall
                    End If

                    If IsService = False Then
                        If DS(StID1).Staging(0).S(IndexV(0)).UseWallFS = True Then MyF = DS(StID1).Staging(0).S(IndexV(0)).FS_STR_Wall
                        DS(StID1).Return_TempUserCode(IndexM(0), LL, ConcCodeI)
                        If ConcCodeI.S(0).UseWallFS = True Then MyF = ConcCodeI.S(0).F_Wall
                    End If

                    'Conduct the redesign.
                    With BC1
                        ' Only the moment is factored. Axial load stays unfactored, and shear is
                        ' the larger end magnitude of the element, so VI -8 and VJ 5 give Vx 8.
                        .Mx = RealM_V(0) * MyF
                        .Myy = 0.0#
                        .P = RealP_V(0)
                        .Vx = Math.Max(Math.Abs(DS(jj).Staging(StID2).Wres.RES.VI(ElIndexV(0), IndexV(0))), Math.Abs(DS(jj).Staging(StID2).Wres.RES.VJ(ElIndexV(0), IndexV(0))))
                        ' A zero length falls back to 1.0, and the one length then fills every
                        ' check length.
                        If Lx = 0 Then Lx = 1.0
                        With StrFlexCheck1
                            .Lb = Lx
                            .Lx = Lx
                            .Ly = Lx
                            .Ltotal = Lx
                        End With
                    End With
                Else
                    MyF = 1.0
                    ' PassThis marks the moment-governed case, which starts False. The sheet pile
                    ' corrosion step reads it to pick the stage and element to adjust.
                    PassThis = True
                    If IsService = False Then
                        If DS(StID1).Staging(0).S(IndexM(0)).UseWallFS = True Then MyF = DS(StID1).Staging(0).S(IndexM(0)).FS_STR_Wall
                        DS(StID1).Return_TempUserCode(IndexM(0), LL, ConcCodeI)
                        If ConcCodeI.S(0).UseWallFS = True Then MyF = ConcCodeI.S(0).F_Wall
                    End If

                    'Conduct the redesign.
                    With BC1
                        .Mx = RealM(0) * MyF
                        .Myy = 0.0#
                        .P = RealP(0)
                        .Vx = Math.Max(Math.Abs(DS(jj).Staging(StID2).Wres.RES.VI(ElIndexM(0), IndexM(0))), Math.Abs(DS(jj).Staging(StID2).Wres.RES.VJ(ElIndexM(0), IndexM(0))))
                        If Ly = 0 Then Ly = 1.0
                        With StrFlexCheck1
                            .Lb = Ly
                            .Lx = Ly
                            .Ly = Ly
                            .Ltotal = Ly
                        End With
                    End With
                End If

                ' Size limits used by the sheet pile and beam optimizers. The beam flag is a copy
                ' of the sheet pile flag.
                Dim KeepWithinLimits_SP As Boolean = DS(jj).DEEP_RED.WL_SP_KeepWithinLimits
                Dim KeepWithinLimits_Beam As Boolean = KeepWithinLimits_SP
                Dim DPlus As Double = DS(jj).DEEP_RED.WL_SP_Dplus
                Dim DMinus As Double = DS(jj).DEEP_RED.WL_SP_Dminus

                'Establish current dimensions for sheet and simple beam independent of wall type
                sheetmatI = P3.WallSections(WallI).SteelMatIndex

                SteelWorldTempFiles1 = SteelWorldTempFiles
                If WriteTemporaryFilesInMyDocuments = True Then
                    SteelWorldTempFiles1 = SteelWorldTempFiles
                End If

                ' The temporary file name is built from the indices, so StID1 2 and StID2 5 give
                ' 2OPW5.
                SheetFile1 = CStr(StID1) & "OPW" & CStr(StID2)

                Select Case P3.WallSections(WallI).WallType
                    ' Wall type 8 gets no section redesign and no message, only the lagging pass.
                    Case 8

                    Case 1
                        Dim SheetData1 As New SheetPile
                        Dim WShMasterKeepSameManufacturer As Boolean
                        Dim PreferredMan As String
                        Dim CorrAdjust As Double
                        Dim PT As New MyXML_Result
                        ' The manufacturer of the current sheet is the preferred one, and the
                        ' keep-same-manufacturer option may hold the search to it.
                        WShMasterKeepSameManufacturer = DS(jj).DEEP_RED.WL_SH_KeepSameMan
                        PreferredMan = P3.WallSections(WallI).Sheet.Manufacturer
                        SheetData1 = P3.WallSections(WallI).Sheet
                        ' The section's own Lb replaces Lb and Ly. Lx and Ltotal keep the length
                        ' set above.
                        StrFlexCheck1.Lb = P3.WallSections(WallI).Lb
                        StrFlexCheck1.Ly = P3.WallSections(WallI).Lb
                        ' Corrosion is applied at the governing stage and element and returns
                        ' CorrAdjust for the optimizer. When that stage does not examine
                        ' corrosion, CorrAdjust stays 0.
                        If PassThis = False Then
                            If DS(jj).Staging(StID2).S(IndexV(0)).SheetPileCorrosionSettings.ExamineCorrosion = True Then
                                DS(jj).Staging(0).S(IndexV(0)).SheetPileCorrosionSettings.AdjustSheetBeamProperties(New SteelBeam, DS(jj).Staging(StID2).Wres.RES.EL(ElIndexV(0)), DS(jj).Staging(StID2).S(IndexV(0)), IndexV(0), DS(jj).GetWallSection(StID2, P3).Sheet, CorrAdjust, DS(jj).Staging(StID2).MyWall.X, PT, DS(jj).ProjectInfo)
                            End If
                        ElseIf DS(jj).Staging(StID2).S(IndexM(0)).SheetPileCorrosionSettings.ExamineCorrosion = True Then
                            DS(jj).Staging(StID2).S(IndexM(0)).SheetPileCorrosionSettings.AdjustSheetBeamProperties(New SteelBeam, DS(jj).Staging(StID2).Wres.RES.EL(ElIndexM(0)), DS(jj).Staging(StID2).S(IndexM(0)), IndexM(0), DS(jj).GetWallSection(StID2, P3).Sheet, CorrAdjust, DS(jj).Staging(StID2).MyWall.X, PT, DS(jj).ProjectInfo)
                        End If

                        ' With no preset candidate list, the optimizer gets OverrideFileNumber.
                        ' Otherwise it searches the list held by ModelOptimizer.
                        If ModelOptimizer.SheetPileList.Count = 0 Then
                            OK1 = SSW.Optimize_Steel_SheetPile(SheetData1, BC1, StrFlexCheck1,
                            MyE, SteelCodes(DS(jj).SteelCodeIndex), WShMasterKeepSameManufacturer, PreferredMan, DS(jj).ProjectInfo.UnitSystem, DS(jj).ProjectInfo, sheetmatI, 1.0, SteelWorldTempFiles1, SheetFile1, CorrAdjust, DS(jj).Staging(StID2).MyWall.S(), P3, OptAskToSelectFromBestOpts, OverrideFileNumber)
                        Else
                            OK1 = SSW.Optimize_Steel_SheetPile(SheetData1, BC1, StrFlexCheck1,
                            MyE, SteelCodes(DS(jj).SteelCodeIndex), WShMasterKeepSameManufacturer, PreferredMan, DS(jj).ProjectInfo.UnitSystem, DS(jj).ProjectInfo, sheetmatI, 1.0, SteelWorldTempFiles1, SheetFile1, CorrAdjust, DS(jj).Staging(StID2).MyWall.S(), P3, OptAskToSelectFromBestOpts, ModelOptimizer.SheetPileList)
                        End If

                        If OK1 = True Then
                            ' Only a successful search writes SheetData1 back to the wall section.
                            P3.WallSections(WallI).Sheet = SheetData1

                            SecWallString = RETURN_WallStringSTR(DS(StID1).GetWallSection(StID2, P3), vbCrLf, DS(StID1).ProjectInfo.UnitSystem, DS(StID1).ProjectInfo, DS(StID1), StID2, True, P3)

                            ResultMsg = "Old wall section was: " & vbCrLf & WallString & vbCrLf
                            ResultMsg = ResultMsg & "Optimized wall section is:" & vbCrLf & SecWallString
                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Successful")
                            End If
                        Else
                            ResultMsg = "Wall optimizer failed to find proper solution"
                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Not Successful")
                            End If
                        End If
                        ECHO = ECHO & ResultMsg
                    Case 10
                        ' The timber routine takes Wres and the governing indices directly and
                        ' receives Lx for both length arguments. Its result is converted with
                        ' CBool.
                        OK1 = CBool(Redesign_Wall_TimberSheetPile(DS(StID1).GetWallSection(StID2, P3), IndexV(0), ElIndexV(0), IndexM(0), ElIndexM(0), StrFlexCheck1.Lx, StrFlexCheck1.Lx, DS(StID1).TimberCodeIndex, DS(StID1).DEEP_RED, DS(StID1).ProjectInfo.UnitSystem, DS(StID1), StID2, DS(StID1).Staging(StID2).Wres, True, P3))

                        If OK1 = True Then
                            SecWallString = RETURN_WallStringSTR(DS(StID1).GetWallSection(StID2, P3), vbCrLf, DS(StID1).ProjectInfo.UnitSystem, DS(StID1).ProjectInfo, DS(StID1), StID2, True, P3)
                            ResultMsg = "Old wall section was: " & vbCrLf & WallString & vbCrLf
                            ResultMsg = ResultMsg & "Optimized wall section is:" & vbCrLf & SecWallString
                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Successful")
                            End If
                        Else
                            ResultMsg = "Wall optimizer failed to find proper solution"
                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Not Successful")
                            End If
                        End If
                        ECHO = ECHO & ResultMsg
                    Case Else
                        Dim UpperLimit, LowerLimit As Double
                        BS1 = P3.WallSections(WallI).Beam
                        StrFlexCheck1.Lb = P3.WallSections(WallI).Lb
                        StrFlexCheck1.Ly = P3.WallSections(WallI).Lb
                        ' Without limits the depth range is STR_DPmin to twice that value, so 12
                        ' gives 12 to 24. With limits the range is the current depth plus DPlus
                        ' and minus DMinus, so D 14, DPlus 2 and DMinus 1 give 13 to 16.
                        If KeepWithinLimits_Beam = False Then
                            LowerLimit = DS(jj).DEEP_RED.STR_DPmin
                            UpperLimit = LowerLimit * 2.0
                        Else
                            UpperLimit = BS1.D + DPlus
                            LowerLimit = BS1.D - DMinus
                        End If
                        Dim SBC As New SteelBeamCalculator
                        Dim PipeDs, TplateMin, TplateMax, PipeD As Double
                        Dim FreeSize As Boolean

                        ' Beam types 0 and 3 go to the beam optimizer and type 1 to the pipe
                        ' optimizer. For any other beam type OK1 stays False and the failure
                        ' message is reported.
                        If P3.WallSections(WallI).Beam.Type = 0 Or P3.WallSections(WallI).Beam.Type = 3 Then
                            If P3.WallSections(WallI).UseDoubleChannel Then
                                ' A double channel halves every force, so each channel is sized
                                ' for its share.
                                BC1.Mx *= 0.5
                                BC1.P *= 0.5
                                BC1.Vx *= 0.5
                            End If
                            ' Preferred sizes come from the model options for this wall type and
                            ' guide the beam search.
                            Dim PrefferedSizeArray As List(Of Double) = DS(jj).ModelOptOptions.ReturnPrefferedWallSizeArray(P3.WallSections(WallI).WallType, False, DS(jj).ProjectInfo)
                            OK1 = SBC.Optimize_Steel_Beam(BS1, BC1, StrFlexCheck1, MyE, SteelCodes(DS(jj).SteelCodeIndex), KeepWithinLimits_SP,
                            KeepWithinLimits_Beam, UpperLimit, LowerLimit, DS(jj).ProjectInfo.UnitSystem, DS(jj).ProjectInfo, DS(jj).SizeStandard, sheetmatI, 1.0, P3.Steel, DS(jj).SteelCodeIndex, OptAskToSelectFromBestOpts, PrefferedSizeArray, -1.0)
                        End If
                        'leave this alone, it is for buried cross braces (steel pipes)
                        If P3.WallSections(WallI).Beam.Type = 1 Then
                            PipeDs = DS(jj).DEEP_RED.STR_DPs
                            TplateMin = DS(jj).DEEP_RED.STR_Tpmin
                            TplateMax = DS(jj).DEEP_RED.STR_Tpmax
                            FreeSize = True
                            ' FreeSize is the opposite of the keep-within-limits flag.
                            If KeepWithinLimits_Beam Then
                                FreeSize = False
                            End If
                            OK1 = SBC.Optimize_Steel_Pipe(BS1, BC1, StrFlexCheck1, MyE, SteelCodes(DS(jj).SteelCodeIndex), FreeSize, KeepWithinLimits_Beam,
                            UpperLimit, LowerLimit, PipeDs, TplateMin, TplateMax, PipeD, DS(jj).ProjectInfo.UnitSystem, DS(jj).ProjectInfo, sheetmatI, 1.0, SteelWorldTempFiles1, SheetFile1, P3.Steel)
                        End If

                        If OK1 = True Then
                            'see if you can tweak the values to get the wall thickness.
                            Dim Sact1 As Double = P3.WallSections(WallI).Sact
                            Dim SPass1 As Double = P3.WallSections(WallI).Spass
                            Dim Wth1 As Double = P3.WallSections(WallI).W
                            Dim ChannelD As Double = P3.WallSections(WallI).Beam.D * DS(jj).ProjectInfo.ConvDX
                            ' Kr2 and Kt2 keep the old spacing proportions for rescaling after the
                            ' resize. Kt2 is SPass1 over Sact1, so 3.0 over 2.0 gives 1.5. When
                            ' the old beam depth matched the wall width, Kr2 is Sact1 over
                            ' SoldierPileSact; otherwise it is 1.
                            If P3.WallSections(WallI).WallType = 0 Then
                                If Math.Round(ChannelD, 2) = Math.Round(Wth1, 2) Then
                                    Kr2 = Sact1 / SoldierPileSact(P3.WallSections(WallI), DS(jj).ProjectInfo)
                                    Kt2 = SPass1 / Sact1
                                Else
                                    Kr2 = Sact1 / Sact1
                                    Kt2 = SPass1 / Sact1
                                End If
                            End If

                            P3.WallSections(WallI).Beam = BS1

                            ' The auto-dimension routine runs here when the old beam depth matched
                            ' the wall width, and the type 0 case below calls it again under the
                            ' same test.
                            If P3.WallSections(WallI).WallType = 0 AndAlso Math.Round(ChannelD, 2) = Math.Round(Wth1, 2) Then
                                Call AutoDimSoldierPileWall(P3.WallSections(WallI), DS(jj).ProjectInfo, Kt2, Kr2)
                            End If

                            Select Case P3.WallSections(WallI).WallType
                                Case 0
                                    If Math.Round(ChannelD, 2) = Math.Round(Wth1, 2) Then
                                        Call AutoDimSoldierPileWall(P3.WallSections(WallI), DS(jj).ProjectInfo, Kt2, Kr2)
                                    Else
                                        With DS(jj).ModelOptOptions
                                            Dim Wdepth As Double
                                            Dim PrefferedSizeArray As List(Of Double) = .ReturnPrefferedWallSizeArray(0, False, DS(jj).ProjectInfo)
                                            'further optimize the wall thickness if we are at a smaller thickness
                                            If PrefferedSizeArray IsNot Nothing Then
                                                ' The preferred sizes are sorted ascending before
                                                ' the smallest-fitting lookup.
                                                PrefferedSizeArray.Sort()
                                                Select Case P3.WallSections(WallI).Beam.Type
                                                    Case 0, 3
                                                        If P3.WallSections(WallI).UseDoubleChannel Then
                                                            ' Wdepth is the diagonal of depth and flange width.
                                                            ' A double channel's width is two flanges plus the
                                                            ' offset. For example, D 10 and bf 4 give about
                                                            ' 10.77 before ConvDX. Other beam types leave Wdepth
                                                            ' 0, and the width is not changed.
                                                            Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf * 2.0 + P3.WallSections(WallI).ChannelOffset) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                                        Else
                                                            Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                                        End If
                                                    Case 2 'WT
                                                        Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                                End Select
                                                If Wdepth > 0 Then
                                                    Dim SmallestThatFits As Double = ModelOptimizer.ReturnSmallestSizeThatFits(Wdepth, PrefferedSizeArray)
                                                    If SmallestThatFits > 0 Then
                                                        ' Worked values: fitted W 24, S 60, Kr2 1 and Kt2 2
                                                        ' give Sact 24, Swater 24 and Spass min(60, 48) =
                                                        ' 48. Spass uses the already rescaled Sact, and
                                                        ' Swater keeps the unscaled width.
                                                        P3.WallSections(WallI).W = SmallestThatFits
                                                        P3.WallSections(WallI).S = Math.Max(P3.WallSections(WallI).W, P3.WallSections(WallI).S)
                                                        P3.WallSections(WallI).Sact = P3.WallSections(WallI).W
                                                        P3.WallSections(WallI).Swater = P3.WallSections(WallI).Sact
                                                        P3.WallSections(WallI).Sact = Math.Min(P3.WallSections(WallI).S, P3.WallSections(WallI).Sact * Kr2)
                                                        P3.WallSections(WallI).Spass = Math.Min(P3.WallSections(WallI).S, P3.WallSections(WallI).Sact * Kt2)
                                                    End If
                                                End If
                                            End If
                                        End With
                                    End If
                                ' For wall type 3, width, spacing, Sact, Swater and Spass all take
                                ' the fitted size.
                                Case 3
                                    With DS(jj).ModelOptOptions
                                        Dim PrefferedSizeArray As List(Of Double) = .ReturnPrefferedWallSizeArray(3, False, DS(jj).ProjectInfo)
                                        'further optimize the wall thickness if we are at a smaller thickness
                                        If PrefferedSizeArray IsNot Nothing Then
                                            PrefferedSizeArray.Sort()
                                            Dim Wdepth As Double
                                            Select Case P3.WallSections(WallI).Beam.Type
                                                Case 0, 3
                                                    If P3.WallSections(WallI).UseDoubleChannel Then
                                                        Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf * 2.0 + P3.WallSections(WallI).ChannelOffset) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                                    Else
                                                        Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                                    End If
                                                Case 2 'WT
                                                    Wdepth = Math.Sqrt((P3.WallSections(WallI).Beam.D) ^ 2 + (P3.WallSections(WallI).Beam.bf) ^ 2) * DS(jj).ProjectInfo.ConvDX
                                            End Select
                                            If Wdepth > 0 Then
                                                Dim SmallestThatFits As Double = ModelOptimizer.ReturnSmallestSizeThatFits(Wdepth, PrefferedSizeArray)
                                                If SmallestThatFits > 0 Then
                                                    P3.WallSections(WallI).W = SmallestThatFits
                                                    P3.WallSections(WallI).S = SmallestThatFits
                                                    P3.WallSections(WallI).Sact = SmallestThatFits
                                                    P3.WallSections(WallI).Swater = P3.WallSections(WallI).Sact
                                                    P3.WallSections(WallI).Spass = SmallestThatFits
                                                End If
                                            End If
                                        End If
                                    End With
                            End Select

                            ' The new description is read from the stored section, so it reflects
                            ' the new beam and any width and spacing changes.
                            SecWallString = RETURN_WallStringSTR(DS(StID1).GetWallSection(StID2, P3), vbCrLf, DS(StID1).ProjectInfo.UnitSystem, DS(StID1).ProjectInfo, DS(StID1), StID2, True, P3)

                            ResultMsg = "Old wall section was: " & vbCrLf & WallString & vbCrLf
                            ResultMsg = ResultMsg & "Optimized wall section is:" & vbCrLf & SecWallString

                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Successful")
                            End If
                        Else
                            ResultMsg = "Wall optimizer failed to find proper solution"
                            If OptionShowMSG Then
                                MsgBox(ResultMsg, MsgBoxStyle.OkOnly, "Optimization: Not Successful")
                            End If
                        End If
                        ECHO = ECHO & ResultMsg
                End Select
            End If
            ' Runs after the steel path, and after concrete paths that did not return or exit
            ' early.
            OptimizeLaggingThickness(DS, iD, iW, OptionShowMSG, P3.WallSections, P3)
        End If
    End Sub

End Module
