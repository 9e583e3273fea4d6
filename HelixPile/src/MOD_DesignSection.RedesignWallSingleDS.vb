' Redesigns the section of one wall in a design section and returns the redesigned copy, or
' Nothing when no optimizer succeeds. It first picks the critical stages, then reads the critical
' moments, normal forces and their indices from the stage results. Reinforced concrete walls go to
' RCsolver with two factored load cases. Other walls are sized per wall type by the sheet pile,
' timber, steel beam or pipe optimizers from one governing point. Each branch that reaches an
' optimizer appends an old/new report to ECHO, and success also triggers the lagging thickness
' optimization before the working copy is returned.
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Soils
Imports HelixPile.MOD_Reports


Partial Module MOD_DesignSection
    ''' <summary>
    ''' The returned Wall is TempWall after optimization. Message boxes appear only when
    ''' OptionShowMSG is True, and OptAskSelectBest and OverrideFileNumber are only forwarded to the
    ''' steel optimizers.
    ''' </summary>
    Public Function RedesignWallNewSingleDS(ByRef iW As Integer, ByRef iD As Integer, ByRef IsWallElementB As Boolean, ByRef MyN As Integer, ByRef DS As DesignSection,
                                       ByRef OptionShowMSG As Boolean, ByRef ECHO As String, ByRef P3 As Project3D_Deep, ByRef OptAskSelectBest As Boolean, ByVal OverrideFileNumber As Integer) As MOD_Walls.Wall
        Dim myOut As String = ""
        Dim SS As String = ""
        ' VWI and VWE are passed to both critical-wall searches, so the same two lists travel from
        ' the first search to the steel-section search.
        Dim VWI As New List(Of Integer)
        Dim VWE As New List(Of Boolean)
        Dim Msmin, Msmax, s1, s2 As String
        Dim IsRcWall As Boolean = False
        ' Working section that the optimizers' results are written into and that the function
        ' returns; CopyWallSection fills it from the stored section before the optimized parts are
        ' written over it.
        Dim TempWall As New Wall
        Dim myWall As Wall
        Dim MaxMoment, MaxMoment3 As Double
        Dim O1box, O3Ubox, O3box, O5box As Integer
        Dim OK1, OK3 As Boolean
        Dim RebarGroups As Boolean
        Dim RcCheckValue As Double
        ' Filled by Redesign_Wall_DetCriticalFull, and only element 0 is read. The *_C index
        ' arrays select result rows (e.g. RES.EL(iL_C(0))) and the *_H index arrays select entries
        ' of Staging(...).S, as their uses below show.
        Dim M_H(), M_C(), N_H(), N_C() As Double
        Dim M_N(), N_N() As Double
        Dim iL_C(), jL_C(), iL_H(), jL_H(), iL_All() As Integer
        Dim iL_N(), jL_N() As Integer
        ' Unbraced lengths at the two critical points; they are only computed for a whole wall and
        ' otherwise stay 0 until they are replaced by 1 below.
        Dim L_H, L_C As Double
        Dim START As Integer
        ' Sets the stage indices O1box and O3box that the section strings and the concrete path
        ' read from.
        Call DetermineCriticalWallOrWallementSingleDS(iW, IsWallElementB, MyN, DS, VWI, VWE, MaxMoment, O1box, OK1, O3Ubox, MaxMoment3, O3box, OK3, O5box)

        ' Decide whether the wall is a reinforced concrete or not
        Dim RCSOLVER As New RCsolver
        Dim iOriginSoilCodeForCheck As Integer = 0  ' Need to temporariliy change soil index so that codes are extracted correctly
        ' Output target of every Return_TempUserCode call below; SC.S(0) is read right after each
        ' call, so it always reflects the latest call.
        Dim SC As New MOD_SoilCodes.General_SoilCode(0)


        ' Load factor for the optimizers. It is reset to 1.0 per case, set from the stage's
        ' FS_STR_Wall when UseWallFS is on, and then overridden by the temporary code's F_Wall
        ' when that flag is on. With 1.5 and 1.3 both enabled, the factor is 1.3.
        Dim DS_JG As Double = 1.0
        ' Stays False when no optimizer runs: the concrete path with more than one critical entry,
        ' wall type 8, or a beam type matching neither steel branch. In those cases Nothing is
        ' returned.
        Dim RunOptimization As Boolean = False

        myWall = DS.GetWallSection(O1box, P3)
        Call RETURN_WallStringSTR(myWall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, O1box, True, P3)
        ' s1 is the text of the section before optimization, shown as the "Old wall section" in
        ' every report below.
        myWall = DS.GetWallSection(O3box, P3)
        s1 = RETURN_WallStringSTR(myWall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, O3box, True, P3)
        myWall = DS.GetWallSection(O3box, P3)
        ' Decides which of the two large branches below runs.
        IsRcWall = WallUsesRConcrete(myWall, RebarGroups, RcCheckValue, DS.ProjectInfo)

        ' First determine the critical input 
        '***********************************
        Redesign_Wall_DetCriticalFull(DS.Staging(O3box).Wres, DS, M_H, M_C, N_H, N_C, iL_C, jL_C, iL_H, jL_H, iL_All, O3box, DS.GetWallSection(O3box, P3), P3.GeneralInfo)
        ' Only stage 0, entry 0 is checked. With multiple codes, the first included code gives the
        ' index passed to Return_TempUserCode. For Mult_CodesIsIncluded = {False, True, True}, the
        ' index comes from MultCode(1).
        If DS.Staging(0).S(0).UseMultipleCodes = True Then
            For i As Integer = 0 To DS.Staging(0).S(0).MultCode.Count - 1
                If DS.Staging(0).S(0).Mult_CodesIsIncluded(i) = True Then
                    iOriginSoilCodeForCheck = DS.Staging(0).S(0).MultCode(i).UserCodeIndex
                    Exit For
                End If
            Next
        End If
        ' Determine the critical effect
        '******************************
        If IsRcWall = True Then
            ' The concrete code must be handed to the solver before OptimizeConcreteSection runs.
            RCSOLVER.PassConcreteCodeSettings(MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex)
            ' Two load cases addressed through START: case 0 carries the H-side force and moment,
            ' and case 1 carries the C-side ones. JG holds the factor of each case.
            Dim JG((2 - 1)) As Double
            Dim EF((2 - 1)) As MOD_Loads.BeamLoad
            '************
            Redesign_Wall_DetCriticalFull(DS.Staging(O3box).Wres, DS, M_N, M_C, N_N, N_C, iL_C, iL_N, iL_H, jL_N, iL_All, O3box, DS.GetWallSection(O3box, P3), P3.GeneralInfo) ' Over long section
            ' try to use the same combination
            Redesign_Wall_DetCriticalFull(DS.Staging(O1box).Wres, DS, M_H, M_N, N_H, N_N, iL_N, jL_C, jL_N, jL_H, iL_All, O1box, DS.GetWallSection(O1box, P3), P3.GeneralInfo)

            ' The concrete optimization runs only when iL_All has a single element; any other
            ' upper bound skips it, and the function then returns Nothing.
            If iL_All.GetUpperBound(0) = 0 Then
                Dim DDDi As Integer = 0

                ' Working concrete section; it is filled from the stored wall's first diaphragm
                ' and, on success, copied into TempWall.
                Dim DIAPHRAGM As New MOD_ConcreteSections.ConcreteSection(DDDi)
                Dim w As Integer = DS.MyWallIndex(O3box)
                Call MOD_Walls.CopyWallSection(P3.WallSections(w), TempWall, True, True, True)
                P3.WallSections(w).Diaphragm(0).Copy(DIAPHRAGM)
                Dim IsNotDiaphragmWall As Boolean
                ' WallType 4 is optimized as section Type 0 with IsNotDiaphragmWall False. Every
                ' other wall type becomes section Type 4 with IsNotDiaphragmWall True.
                If P3.WallSections(w).WallType = 4 Then
                    IsNotDiaphragmWall = False
                    DIAPHRAGM.Type = 0
                Else
                    IsNotDiaphragmWall = True
                    DIAPHRAGM.Type = 4
                End If
                START = 0
                ' Case 0 keeps the moment sign and has no second-axis moment, torsion or shear.
                EF(START).P = N_H(0)
                EF(START).Mx = M_H(0)
                EF(START).Myy = 0
                EF(START).T = 0
                EF(START).Vx = 0
                EF(START).Vy = 0
                DS_JG = 1.0
                ' The case 0 factor follows the stage entry at jL_H(0), and the temporary code can
                ' then override it.
                If DS.Staging(0).S(jL_H(0)).UseWallFS = True Then
                    DS_JG = DS.Staging(0).S(jL_H(0)).FS_STR_Wall ' Dummy
                End If
                DS.Return_TempUserCode(jL_H(0), iOriginSoilCodeForCheck, SC)
                If SC.S(0).UseWallFS = True Then
                    DS_JG = SC.S(0).F_Wall ' Dummy
                End If
                JG(0) = DS_JG

                START = 1
                JG(1) = 1.0
                EF(START).P = N_C(0)
                ' The C-side moment enters with its sign reversed, e.g. M_C(0) = 80 gives Mx =
                ' -80.
                EF(START).Mx = -M_C(0)
                EF(START).Myy = 0
                EF(START).T = 0
                EF(START).Vx = 0
                EF(START).Vy = 0
                DS_JG = 1.0
                If DS.Staging(0).S(iL_H(0)).UseWallFS = True Then
                    DS_JG = DS.Staging(0).S(iL_H(0)).FS_STR_Wall ' Dummy
                End If
                DS.Return_TempUserCode(jL_H(0), iOriginSoilCodeForCheck, SC)
                If SC.S(0).UseWallFS = True Then
                    DS_JG = SC.S(0).F_Wall ' Dummy
                End If
                JG(1) = DS_JG
                ' Re-reads the min and max bars by name from Rebars, so their diameters match the
                ' current table before D is read.
                DS.DEEP_RED.WL_MinBar = MOD_Concrete.RebarFrom(Rebars, DS.DEEP_RED.WL_MinBar.Name)
                DS.DEEP_RED.WL_MaxBar = MOD_Concrete.RebarFrom(Rebars, DS.DEEP_RED.WL_MaxBar.Name)
                Dim DS_db As Double = DS.DEEP_RED.WL_MinBar.D
                Dim DS_Da As Double = DS.DEEP_RED.WL_MaxBar.D
                ' A zero maximum bar diameter falls back to the diameter of the last entry in
                ' Rebars.
                If DS_Da = 0.0 Then
                    DS_Da = Rebars(Rebars.GetUpperBound(0)).D
                End If

                ' The two cases in EF are checked with their factors in JG, and bar diameters are
                ' limited to the range DS_db to DS_Da.
                RunOptimization = RCSOLVER.OptimizeConcreteSection(DIAPHRAGM, IsNotDiaphragmWall, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), DS.ConcCodeIndex,
                                     DS.ExamineHighSeismicReinfRequire, DS.ProjectInfo, 1.0, False, JG, EF, DS_db, DS_Da, P3.RebarSteel, P3.Concrete,
                                     Msmin, DS.SizeStandard, False, False, 1, -1, -1.0, False)

                If RunOptimization = True Then
                    ' The optimized diaphragm becomes TempWall's first diaphragm, which is what is
                    ' returned.
                    DIAPHRAGM.Copy(TempWall.Diaphragm(0))
                    myWall = DS.GetWallSection(O3box, P3)
                    s2 = RETURN_WallStringSTR(myWall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, O3box, True, P3)
                    SS = "Old wall section was: " & vbNewLine & s1 & vbNewLine
                    SS = SS & "Optimized wall section is:"
                    SS = SS & vbNewLine & s2

                    If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Successful")
                Else
                    SS = "Wall optimizer failed to find proper solution"
                    If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Not Successful")
                End If
                ' ECHO gets the report with no separator, so successive calls produce texts placed
                ' directly one after another.
                ECHO = ECHO & SS
            End If
        Else
            ' MyMaxStaging is the stage index from which all steel-side results and sections are
            ' read below.
            Dim MyMaxStaging As Integer
            Dim ETAhor As Double
            Dim Is_FS_Change As Boolean
            ' Use staging for element (based in DS)
            Call DetermineCriticalWallOrWallementSingleDSsteelSEC(iW, IsWallElementB, MyN, DS, VWI, VWE, ETAhor, MyMaxStaging, Is_FS_Change)

            ' Dominant cases are not always the ones with the highest normal forces
            If IsWallElementB = False Then
                Dim my_SecAsPassedtoProgram As Wall = DS.GetWallSection(MyMaxStaging, P3)
                Call MOD_Walls.CopyWallSection(my_SecAsPassedtoProgram, TempWall, True, True, True)
                Redesign_Wall_DetCriticalFull(DS.Staging(MyMaxStaging).Wres, DS, M_H, M_C, N_H, N_C, iL_C, jL_C, iL_H, jL_H, iL_All, MyMaxStaging, TempWall, P3.GeneralInfo)
                'exist code, but we need also lb,ly,lx HERE
                Call DetermineUnbracedLengthsAtWallElevation(DS, MyMaxStaging, iL_H(0), jL_H(0), iL_C(0), jL_C(0), L_H, L_C, P3)
            End If

            Dim myForce As New MOD_Loads.BeamLoad
            Dim myBeam As New MOD_SteelBeams.SteelBeam
            ' The checks use unit Cb, Cm and K factors with no angle and no self weight; the
            ' lengths are filled per governing case below.
            Dim BmCheck As New MOD_SteelBeams.Beam_Check With {.AnA = 0.0, .AnB = 0.0, .Cb = 1.0, .CmX = 1.0, .CmY = 1.0, .Kx = 1.0, .Ky = 1.0,
                                        .UseAngleA = False, .IncludeWeight = False}
            Dim MatID As Integer
            Dim ERR As New MOD_SteelWorld.SteelWorld

            Dim iiWall As Integer = DS.MyWallIndex(MyMaxStaging)
            Dim iDStage As Integer
            START = iDStage 'for now...
            ' Stress-check values at the two critical points, (iL_C, iL_H) and (jL_C, jL_H). The
            ' larger one decides whose forces and length drive the design, and a tie goes to the
            ' second point.
            Dim MM As Double = DS.Staging(MyMaxStaging).Wres.RES.StressCheck(iL_C(0), iL_H(0))

            '20090418...
            Dim mC_uf As Double = DS.Staging(MyMaxStaging).Wres.RES.StressCheck(jL_C(0), jL_H(0))

            ' Determine proper factor for loading
            DS_JG = 1.0
            Dim IsService As Boolean = MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex).IsService
            ' Timber walls (type 10) take the service flag from the timber code; in service mode
            ' the factor stays 1.0.
            If P3.WallSections(iiWall).WallType = 10 Then IsService = MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).IsService
            Dim STR_ForceAnchorSHEAR As Boolean
            ' For example, MM = 0.9 and mC_uf = 0.7 select this branch, which uses M_C, N_C, the
            ' shear at (iL_C, iL_H) and length L_H.
            If MM > mC_uf Then ' Heigh stresses affect beam optimization
                '20090418...
                DS_JG = 1.0
                If IsService = False Then
                    If DS.Staging(0).S(iL_H(0)).UseWallFS = True Then
                        DS_JG = DS.Staging(0).S(iL_H(0)).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(jL_H(0), iOriginSoilCodeForCheck, SC)
                    If SC.S(0).UseWallFS = True Then
                        DS_JG = SC.S(0).F_Wall
                    End If
                End If
                ' create a temporary user code
                If IsService = False Then
                    If DS.Staging(0).S(iL_H(0)).UseWallFS = True Then
                        DS_JG = DS.Staging(0).S(iL_H(0)).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(jL_H(0), iOriginSoilCodeForCheck, SC)
                    If SC.S(0).UseWallFS = True Then
                        DS_JG = SC.S(0).F_Wall
                    End If
                End If

                '-------------------------
                myForce.Mx = M_C(0) * DS_JG
                myForce.Myy = 0.0
                myForce.P = N_C(0)
                ' Shear is the larger magnitude of the two end shears at the point, e.g. VI = -40
                ' and VJ = 25 give 40.
                myForce.Vx = Math.Max(Math.Abs(DS.Staging(MyMaxStaging).Wres.RES.VI(iL_C(0), iL_H(0))), Math.Abs(DS.Staging(MyMaxStaging).Wres.RES.VJ(iL_C(0), iL_H(0))))
                ' A zero length, as when a wall element skips the length calculation, becomes 1
                ' before the checks.
                If L_H = 0 Then L_H = 1
                BmCheck.Lb = L_H
                BmCheck.Lx = L_H
                BmCheck.Ly = L_H
                BmCheck.Ltotal = L_H
            Else ' Low stresses affect beam optimization
                '20090418...
                DS_JG = 1.0
                ' Flags the second point, which makes the sheet pile corrosion step use the stage
                ' entry at jL_H instead of iL_H.
                STR_ForceAnchorSHEAR = True
                If IsService = False Then
                    If DS.Staging(0).S(jL_H(0)).UseWallFS = True Then
                        DS_JG = DS.Staging(0).S(jL_H(0)).FS_STR_Wall
                    End If
                    DS.Return_TempUserCode(jL_H(0), iOriginSoilCodeForCheck, SC)
                    If SC.S(0).UseWallFS = True Then
                        DS_JG = SC.S(0).F_Wall
                    End If
                End If

                myForce.Mx = M_H(0) * DS_JG
                myForce.Myy = 0.0
                myForce.P = N_H(0)
                ' Uses the shear at the second point (jL_C, jL_H), matching the H-side moment and
                ' force above.
                myForce.Vx = Math.Max(Math.Abs(DS.Staging(MyMaxStaging).Wres.RES.VI(jL_C(0), jL_H(0))), Math.Abs(DS.Staging(MyMaxStaging).Wres.RES.VJ(jL_C(0), jL_H(0))))
                If L_C = 0 Then L_C = 1
                BmCheck.Lb = L_C
                BmCheck.Lx = L_C
                BmCheck.Ly = L_C
                BmCheck.Ltotal = L_C
            End If

            '20081207---
            Dim doShape As Boolean = DS.DEEP_RED.WL_SP_KeepWithinLimits
            ' doShape limits the section depth to the current depth plus WL_SP_Dplus and minus
            ' WL_SP_Dminus, as applied in the beam branch.
            Dim doShapeS As Boolean = doShape
            Dim s_DplusMax As Double = DS.DEEP_RED.WL_SP_Dplus
            Dim s_DminusMax As Double = DS.DEEP_RED.WL_SP_Dminus

            MatID = P3.WallSections(iiWall).SteelMatIndex


            ' Resolves to SteelWorldTempFiles in both branches of the flag test.
            Dim sWrite As String
            If WriteTemporaryFilesInMyDocuments = True Then
                sWrite = MOD_SteelWorld.SteelWorldTempFiles
            Else
                sWrite = MOD_SteelWorld.SteelWorldTempFiles
            End If

            '20090617---
            Dim sfolder As String = iDStage & "OPW" & MyMaxStaging
            Dim T As Integer
            Dim EL1 As Double

            ' Wall type 1 is sheet pile, 10 is timber and 8 runs nothing; all others are sized as
            ' a steel beam or pipe.
            Select Case P3.WallSections(iiWall).WallType
                Case 1  ' sheet piles
                    Dim SHP As New MOD_SheetPiles.SheetPile
                    ' Passed to the sheet pile optimizer together with the current manufacturer.
                    Dim bKeepSame As Boolean = DS.DEEP_RED.WL_SH_KeepSameMan
                    Dim sManufacture As String = P3.WallSections(iiWall).Sheet.Manufacturer
                    Dim DUMMY As New MOD_XmlResults.MyXML_Result
                    SHP = P3.WallSections(iiWall).Sheet
                    ' For laterally supported penetration
                    BmCheck.Lb = P3.WallSections(iiWall).Lb
                    BmCheck.Ly = P3.WallSections(iiWall).Lb
                    ' EL1 is set only when corrosion is examined at the governing point; otherwise
                    ' it reaches the optimizer as 0.
                    If STR_ForceAnchorSHEAR = False Then
                        If DS.Staging(MyMaxStaging).S(iL_H(0)).SheetPileCorrosionSettings.ExamineCorrosion = True Then
                            Dim dummyBeam As New MOD_SteelBeams.SteelBeam

                            DS.Staging(0).S(iL_H(0)).SheetPileCorrosionSettings.AdjustSheetBeamProperties(dummyBeam, DS.Staging(MyMaxStaging).Wres.RES.EL(iL_C(0)),
                                                                     DS.Staging(MyMaxStaging).S(iL_H(0)), iL_H(0), TempWall.Sheet, EL1, DS.Staging(MyMaxStaging).MyWall.X, DUMMY, DS.ProjectInfo)

                        End If
                    Else
                        If DS.Staging(MyMaxStaging).S(jL_H(0)).SheetPileCorrosionSettings.ExamineCorrosion = True Then
                            Dim dummyBeam As New MOD_SteelBeams.SteelBeam
                            DS.Staging(MyMaxStaging).S(jL_H(0)).SheetPileCorrosionSettings.AdjustSheetBeamProperties(dummyBeam,
                                                                     DS.Staging(MyMaxStaging).Wres.RES.EL(jL_C(0)),
                                                                     DS.Staging(MyMaxStaging).S(jL_H(0)), jL_H(0), TempWall.Sheet, EL1, DS.Staging(MyMaxStaging).MyWall.X, DUMMY, DS.ProjectInfo)

                        End If
                    End If
                    ' With an empty SheetPileList the overload taking OverrideFileNumber is
                    ' called; otherwise the list is passed in its place.
                    If ModelOptimizer.SheetPileList.Count = 0 Then
                        RunOptimization = ERR.Optimize_Steel_SheetPile(SHP, myForce, BmCheck, myOut, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), bKeepSame, sManufacture, DS.ProjectInfo.UnitSystem,
                         DS.ProjectInfo, MatID, 1.0, sWrite, sfolder, EL1, DS.Staging(MyMaxStaging).MyWall.S, P3, OptAskSelectBest, OverrideFileNumber)
                    Else
                        RunOptimization = ERR.Optimize_Steel_SheetPile(SHP, myForce, BmCheck, myOut, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), bKeepSame, sManufacture, DS.ProjectInfo.UnitSystem,
                         DS.ProjectInfo, MatID, 1.0, sWrite, sfolder, EL1, DS.Staging(MyMaxStaging).MyWall.S, P3, OptAskSelectBest, ModelOptimizer.SheetPileList)
                    End If
                    If RunOptimization = True Then
                        TempWall.Sheet = SHP

                        s2 = RETURN_WallStringSTR(TempWall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, MyMaxStaging, True, P3)
                        SS = "Old wall section was: " & vbNewLine & s1 & vbNewLine
                        SS = SS & "Optimized wall section is:"
                        SS = SS & vbNewLine & s2
                        If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Successful")
                    Else
                        SS = "Wall optimizer failed to find proper solution"
                        If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Not Successful")
                    End If
                    ECHO = ECHO & SS
                Case 10 ' timber walls
                    ' The timber redesign receives both critical index pairs and the governing
                    ' length, and the report reads the section back through DS.GetWallSection.
                    RunOptimization = MOD_Walls.Redesign_Wall_TimberSheetPile(TempWall, iL_H(0), iL_C(0), jL_H(0), jL_C(0), BmCheck.Lx, BmCheck.Lx, DS.TimberCodeIndex, DS.DEEP_RED, DS.ProjectInfo.UnitSystem,
                                                    DS, MyMaxStaging, DS.Staging(MyMaxStaging).Wres, True, P3)
                    If RunOptimization = True Then
                        Dim temp2Wall As Wall = DS.GetWallSection(MyMaxStaging, P3)
                        s2 = RETURN_WallStringSTR(temp2Wall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, MyMaxStaging, True, P3)
                        SS = "Old wall section was: " & vbNewLine & s1 & vbNewLine
                        SS = SS & "Optimized wall section is:"
                        SS = SS & vbNewLine & s2
                        If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Successful")
                    Else
                        SS = "Wall optimizer failed to find proper solution"
                        If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Not Successful")
                    End If
                    ECHO = ECHO & SS
                ' Wall type 8 runs no optimizer, so RunOptimization stays False and Nothing is
                ' returned.
                Case 8
                Case Else
                    myBeam = P3.WallSections(iiWall).Beam
                    ' For laterally supported penetration
                    BmCheck.Lb = P3.WallSections(iiWall).Lb
                    BmCheck.Ly = P3.WallSections(iiWall).Lb
                    Dim Dplus, Dminus As Double
                    ' Depth range for the search. Without shape limits, STR_DPmin = 300 gives 300
                    ' to 600. With limits, D = 400, Dplus allowance 100 and Dminus allowance 50
                    ' give 350 to 500.
                    If doShapeS = False Then
                        Dminus = DS.DEEP_RED.STR_DPmin
                        Dplus = Dminus * 2.0
                    Else
                        Dplus = myBeam.D + s_DplusMax
                        Dminus = myBeam.D - s_DminusMax
                    End If
                    Dim BEAMERR As New MOD_SteelBeamCalculator.SteelBeamCalculator
                    ' Beam types 0 and 3 use the beam optimizer and type 1 uses the pipe
                    ' optimizer; other types leave RunOptimization False.
                    If P3.WallSections(iiWall).Beam.Type = 0 Or P3.WallSections(iiWall).Beam.Type = 3 Then
                        If P3.WallSections(iiWall).UseDoubleChannel = True Then
                            ' Each channel of a double channel is sized for half the forces, e.g.
                            ' Mx 200 becomes 100.
                            myForce.Mx *= 0.5
                            myForce.P *= 0.5
                            myForce.Vx *= 0.5
                        End If
                        Dim PreferredPossibleSizes As List(Of Double) = DS.ModelOptOptions.ReturnPrefferedWallSizeArray(P3.WallSections(iiWall).WallType, False, DS.ProjectInfo)
                        RunOptimization = BEAMERR.Optimize_Steel_Beam(myBeam, myForce, BmCheck, myOut, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), doShape,
                                         doShapeS, Dplus, Dminus, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS.SizeStandard, MatID, 1.0, P3.Steel, DS.SteelCodeIndex,
                                         OptAskSelectBest, PreferredPossibleSizes, -1.0)
                    End If
                    ' this is pipe
                    If P3.WallSections(iiWall).Beam.Type = 1 Then
                        Dim tempDDs As Double = DS.DEEP_RED.STR_DPs
                        Dim tempTPmin As Double = DS.DEEP_RED.STR_Tpmin
                        Dim tempTPmax As Double = DS.DEEP_RED.STR_Tpmax
                        Dim DoBentPipe As Boolean = True
                        Dim Ds_As As Double
                        ' Bent pipes are allowed only when shape limits are off.
                        If doShapeS = True Then DoBentPipe = False
                        RunOptimization = BEAMERR.Optimize_Steel_Pipe(myBeam, myForce, BmCheck, myOut, MOD_SteelCodes.SteelCodes(DS.SteelCodeIndex), DoBentPipe,
                                         doShapeS, Dplus, Dminus, tempDDs, tempTPmin, tempTPmax, Ds_As, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, MatID, 1.0, sWrite, sfolder, P3.Steel)
                    End If
                    If RunOptimization = True Then
                        ' The stored spacings and width are captured before TempWall is changed.
                        ' DDb converts the beam depth with ConvDX so it can be compared with the
                        ' width.
                        Dim DSact = P3.WallSections(iiWall).Sact
                        Dim DSpass = P3.WallSections(iiWall).Spass
                        Dim DSs = P3.WallSections(iiWall).S
                        Dim DSwater = P3.WallSections(iiWall).Swater
                        Dim DW = P3.WallSections(iiWall).W
                        Dim DDb As Double = P3.WallSections(iiWall).Beam.D * DS.ProjectInfo.ConvDX
                        ' Check whether the orientation has changed
                        Dim fX As Double
                        Dim fY As Double
                        ' Spacing ratios are computed only for WallType 0. fY is Spass/Sact, e.g.
                        ' Sact 2.0 and Spass 1.0 give 0.5. When depth and width differ, fX is 1
                        ' for any nonzero Sact.
                        If P3.WallSections(iiWall).WallType = 0 Then
                            If Math.Round(DDb, 2) = Math.Round(DW, 2) Then
                                fX = DSact / SoldierPileSact(P3.WallSections(iiWall), DS.ProjectInfo)
                                fY = DSpass / DSact
                            Else
                                fX = DSact / DSact
                                fY = DSpass / DSact
                            End If
                        End If
                        ' Write optimized wall section for the current stage
                        TempWall.Beam = myBeam

                        Select Case P3.WallSections(iiWall).WallType
                            Case 0 ' soldier pile
                                ' When depth matched width to two decimals, AutoDimSoldierPileWall
                                ' re-derives the spacings from the ratios; otherwise the width
                                ' snaps to a preferred size.
                                If Math.Round(DDb, 2) = Math.Round(DW, 2) Then
                                    Call AutoDimSoldierPileWall(TempWall, DS.ProjectInfo, fY, fX)
                                Else

                                    Dim PPs As List(Of Double) = DS.ModelOptOptions.ReturnPrefferedWallSizeArray(0, False, DS.ProjectInfo)
                                    If PPs IsNot Nothing Then
                                        PPs.Sort()
                                        Dim D As Double
                                        Select Case TempWall.Beam.Type
                                            Case 0, 3
                                                If TempWall.UseDoubleChannel = True Then
                                                    ' D is the section diagonal; for a double channel
                                                    ' the width is twice bf plus the offset. D = 12, bf
                                                    ' = 4 and offset 1 give a width of 9 and sqrt(144 +
                                                    ' 81) = 15.
                                                    D = Math.Sqrt((TempWall.Beam.D ^ 2) + ((TempWall.Beam.bf * 2.0 + TempWall.ChannelOffset) ^ 2)) * DS.ProjectInfo.ConvDX
                                                Else
                                                    D = Math.Sqrt((TempWall.Beam.D ^ 2) + (TempWall.Beam.bf ^ 2)) * DS.ProjectInfo.ConvDX
                                                End If
                                            Case 2
                                                D = Math.Sqrt((TempWall.Beam.D ^ 2) + (TempWall.Beam.bf ^ 2)) * DS.ProjectInfo.ConvDX
                                        End Select


                                        ' D stays 0 for beam types other than 0, 2 and 3, and a
                                        ' selected size of 0 or less also leaves the widths
                                        ' unchanged.
                                        If D > 0 Then
                                            Dim SelDS As Double = MOD_ModelOptimizer.ModelOptimizer.ReturnSmallestSizeThatFits(D, PPs)
                                            If SelDS > 0 Then
                                                TempWall.W = SelDS
                                                ' S is kept at least W. Sact is reset to W and then
                                                ' scaled by fX up to S, and Spass is scaled from the
                                                ' new Sact. W = 0.6, S = 2.0, fX = 1 and fY = 0.5
                                                ' give Sact 0.6 and Spass 0.3.
                                                TempWall.S = Math.Max(TempWall.W, TempWall.S)
                                                TempWall.Sact = TempWall.W
                                                TempWall.Swater = TempWall.Sact

                                                TempWall.Sact = Math.Min(TempWall.S, TempWall.Sact * fX)
                                                TempWall.Spass = Math.Min(TempWall.S, TempWall.Sact * fY)
                                            End If
                                        End If

                                    End If
                                End If
                            Case 3 ' pile wall
                                Dim PPs As List(Of Double) = DS.ModelOptOptions.ReturnPrefferedWallSizeArray(3, False, DS.ProjectInfo)
                                If PPs IsNot Nothing Then
                                    PPs.Sort()
                                    Dim D As Double
                                    Select Case TempWall.Beam.Type
                                        Case 0, 3
                                            If TempWall.UseDoubleChannel = True Then
                                                D = Math.Sqrt((TempWall.Beam.D ^ 2) + ((TempWall.Beam.bf * 2.0 + TempWall.ChannelOffset) ^ 2)) * DS.ProjectInfo.ConvDX
                                            Else
                                                D = Math.Sqrt((TempWall.Beam.D ^ 2) + (TempWall.Beam.bf ^ 2)) * DS.ProjectInfo.ConvDX
                                            End If
                                        Case 2
                                            D = Math.Sqrt((TempWall.Beam.D ^ 2) + (TempWall.Beam.bf ^ 2)) * DS.ProjectInfo.ConvDX
                                    End Select
                                    If D > 0 Then
                                        Dim SelDS As Double = MOD_ModelOptimizer.ModelOptimizer.ReturnSmallestSizeThatFits(D, PPs)
                                        If SelDS > 0 Then
                                            ' For pile walls the width and every spacing equal the
                                            ' selected size.
                                            TempWall.W = SelDS
                                            TempWall.S = SelDS
                                            TempWall.Sact = SelDS
                                            TempWall.Swater = TempWall.Sact
                                            TempWall.Spass = SelDS
                                        End If
                                    End If
                                End If

                        End Select


                        s2 = RETURN_WallStringSTR(TempWall, vbNewLine, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, MyMaxStaging, True, P3)
                        SS = "Old wall section was: " & vbNewLine & s1 & vbNewLine
                        SS = SS & "Optimized wall section is:"
                        SS = SS & vbNewLine & s2
                        If OptionShowMSG = True Then MsgBox(SS, vbOKOnly, "Optimization: Successful")

                    Else
                        SS = "Wall optimizer failed to find proper solution"
                        If OptionShowMSG = True Then
                            MsgBox(SS, vbOKOnly, "Optimization: Not Successful")
                        End If

                    End If
                    ECHO = ECHO & SS

            End Select
        End If

        If RunOptimization = True Then
            ' Lagging thickness is optimized on TempWall only after a successful redesign and
            ' before it is returned.
            OptimizeLaggingThicknessDS(DS, iW, OptionShowMSG, TempWall, P3, True)
        End If

        ' Only a successful optimizer hands back TempWall; any other outcome returns Nothing.
        If RunOptimization = True Then
            RedesignWallNewSingleDS = TempWall
        Else
            RedesignWallNewSingleDS = Nothing
        End If
    End Function

End Module
