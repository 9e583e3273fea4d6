Option Strict Off
Option Explicit On

Imports DotNetCBIOS4NET
Imports Elegant.Ui
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation
Imports Newtonsoft.Json
Imports ZedGraph
Imports ZedGraph.ArrowObj
Imports ZedGraph.GraphPane

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' load initial code settings
    ''' </summary>
    ''' <param name="Dselection"></param>
    ''' <param name="tempLog"></param>
    ''' <returns></returns>
    Public Function InitialStructuralCodeSettings(ByRef Dselection As Integer, ByRef tempLog As String, ByRef AppLog As ScratchWriter, ByRef MyStructuralCodeSet As Boolean) As NODE

        ' Default result, returned only when no branch below returns its own value.
        InitialStructuralCodeSettings = New NODE(False)


        '**19 set code
        Try


            ' Only release builds run the check. Other builds skip it and turn every analysis
            ' feature on.
            If VersionRelease Then
                AppLog.WriteMSG("Initialize structural code settings")

                ' A stored mode of 0 counts as unset and becomes 3. Any other mode is copied into
                ' Dselection, which picks the label token used on each pass.
                If DXremote.LicenseMode = 0 Then
                    DXremote.LicenseMode = 3
                    AppLog.WriteMSG("Set structural code settings")
                Else
                    Dselection = DXremote.LicenseMode
                    AppLog.WriteMSG("Structural code set")
                End If

                ' There are at most two passes, 0 and 1. A GoTo to CONTINUE_WORK moves to the next
                ' pass, and every other exit is a Return.
                For retryCounter As Integer = 0 To 1  'check if new request is required

                    Dim CheckFirst As Boolean = False
                    ' With Dselection 1, token 5 is used on both passes. With Dselection 2 it is
                    ' used only on the second pass. For other selections the first pass keeps the
                    ' caller's tempLog.
                    If Dselection = 1 Or (Dselection = 2 And retryCounter = 1) Then  ' last attempt to set or first attempt to set from settings
                        tempLog = GetFlowToken(5)
                        CheckFirst = True
                    End If

                    ' On the second pass token 4 is used unless token 5 was already chosen.
                    If retryCounter > 0 And Not CheckFirst Then tempLog = GetFlowToken(4)
                    ' Holding Caps Lock clears the label before the check.
                    If My.Computer.Keyboard.CapsLock Then tempLog = ""
                    ' tempLog is passed ByRef, so the check can overwrite it. The tests below read
                    ' whatever value it leaves.
                    MyStructuralCodeSet = CheckDesignCodeSpecial(tempLog, AppLog)

                    If MyStructuralCodeSet Then
                        '*****************************
                        KpCustom33(2) = MyStructuralCodeSet

                        ' On success the flag goes into KpCustom33(2) before returning, because
                        ' this early return never reaches the store after the Try block.
                        Return Soil30DegreeFriction.Clone(False)
                    Else
                        '*****************************

                        If DXremote.LicenseMode <> 3 Then
                            tempLog = GetFlowToken(1)
                        End If

                        ' Token 2 ends the check with no retry. CheckDesignCodeSpecial also
                        ' returns False for this token.
                        If tempLog = GetFlowToken(2) Then Return Nothing

                        If DXremote.LicenseMode = 3 Then

                            If Not MyStructuralCodeSet Then  'this means that no message is given by the app at this stage
                                ' In mode 3 the first failure swaps in token 3 and tries again.
                                ' The second failure shows a message and returns Nothing.
                                If retryCounter = 0 Then
                                    tempLog = GetFlowToken(3)
                                    GoTo CONTINUE_WORK
                                Else
                                    MsgBox(GetFlowToken(3), , MyProgName + ": " + GetFlowToken(6))
                                    Return Nothing
                                End If

                            Else
                                retryCounter += 1
                                GoTo CONTINUE_WORK
                            End If

                        Else
                            Return Nothing
                        End If

                    End If
' The label sits before Next so that GoTo advances the loop instead of leaving it.
CONTINUE_WORK:

                Next

            Else
                ' Non-release path: no licence check, and every feature flag is enabled.
                MyStructuralCodeSet = True
                EnableLateralPileAnalysis = True
                EnablePileGroups = True
                EnablePileRafts = True
                EnableFEM = True
                EnablePileCapDesign = True

            End If

        Catch ex As Exception
            ' Any exception gives Nothing, the same as a failed check, so callers must handle
            ' Nothing.
            Return Nothing
        End Try

        ' In non-release builds KpCustom33 is left untouched.
        If VersionRelease Then KpCustom33(2) = MyStructuralCodeSet

        Return InitialStructuralCodeSettings
    End Function

    ''' <summary>
    ''' check design code
    ''' </summary>
    ''' <param name="LabelRet"></param>
    ''' <returns></returns>
    Function CheckDesignCodeSpecial(ByRef LabelRet As String, Optional ByRef MyAPPlog As ScratchWriter = Nothing) As Boolean
        ' Global status is cleared on every call so an earlier result cannot linger.
        GeneralLicStatus = ""
        USBkeyFound = False
        ' The mode is forced to 3 just before the test below, so the remote check always runs.
        DXremote.LicenseMode = 3

        '**20 r
        Dim TempRet As Boolean
        If DXremote.LicenseMode = 3 Or My.Computer.Keyboard.CapsLock Then  'remote
            TempRet = CheckRemote(True, LabelRet, MyAPPlog)

            ' A token 1 result falls through to the shared exit. Both exits store a clone of
            ' Soil30DegreeFriction in GlobalNodeSoilTemp only on success.
            If LabelRet <> GetFlowToken(1) Then
                If LabelRet = GetFlowToken(2) Then Return False
                If TempRet Then GlobalNodeSoilTemp = Soil30DegreeFriction.Clone(True)
                Return TempRet
            End If
        End If

        If TempRet Then GlobalNodeSoilTemp = Soil30DegreeFriction.Clone(True)
        Return TempRet

    End Function

    ''' <summary>
    ''' Passive strength at node MyN for one stage: Sp = max(0, Kp*sv + 2c*sqrt(Kp*(1+KpC))) /
    ''' FS_PASS. For example, with Kp=3, sv=50, c=10, KpC=0 and FS_PASS=1.5: 150 + 34.64 = 184.64,
    ''' then / 1.5 = 123.09.
    ''' </summary>
    Public Sub SoilSpringPressuresKp(ByVal MyN As Integer, ByRef SPR As SoilSpring, ByRef sv1 As Double, ByRef ST As Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef Kp As Double, ByVal PassToSpringReaction As Boolean, ByRef SVT As Double, ByRef MyI As ProjectInformation, Optional ByVal FS_PASS As Double = 1)

        '* Rev. 1 - 7/27/04

        '**22 g
        'Tension of soils ignored for the active pressure of piles
        'Compression of soils ignored for the PASSIVE pressure of piles

        'If activity is checked off
        'However, the spring always needs to be recalculated
        'for the next activities changes
        'so, reset the values in the spring to zero

        Dim Sv_driving As Double = sv1

        ' An inactive spring has its strengths zeroed but still stores sv1. It exits before any
        ' report output.
        If Not SPR.IsActive(MyN) Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
            '*ignore deactivated springs
            Exit Sub
        End If

        ' Only cohesive soils with UndrainedAnalysis 3 switch the driving stress to total stress
        ' SVT. Every other case drives with sv1.
        If SPR.SoilType(MyN) = 1 Then  'cohesive soil

            'depends on the undrain analysis type
            Select Case ST.UndrainedAnalysis

                Case 1 'No Undrained Analysis

                    'NOT applicable

                Case 2 'total stresses - Case 1   (stress relief is the 0 position)

                    If SPR.InitialUndrained(MyN) Then
                    End If

                Case 3 'All cases
                    Sv_driving = SVT
            End Select

        End If

        ' Report lines are written only when the driving stress is nonzero. The equation block
        ' below uses the same guard.
        If OptRecordXML And Sv_driving <> 0 Then MyXML.Add_SimpleEqual("K", "p.h", Math.Round(Kp, 3), " user defined")

        ' KpC stays 0 unless UseWallKpC is set, and then the root term reduces to sqrt(Kp).
        Dim KpC As Double
        'Phase 3 caclulated subgrade reaction sprigs test
        If ST.UseWallKpC Then
            KpC = aSuP
        End If


        ' Sv always stores sv1, even when SVT drove the pressure.
        SPR.Sv(MyN) = sv1
        ' A negative result is clipped to zero on the next line before dividing by FS_PASS.
        SPR.Sp(MyN) = Kp * Sv_driving + 2 * SPR.c(MyN) * ((Kp * (1 + KpC)) ^ 0.5)

        'RevUS - Dec 2, 2007
        'trim of the adhesive part of the passive sprign strength - no tension allowed
        SPR.Sp(MyN) = Math.Max(0, SPR.Sp(MyN)) / FS_PASS


        ' R is overwritten only on request. Otherwise it keeps its previous value.
        If PassToSpringReaction Then
            SPR.R(MyN) = SPR.Sp(MyN)
        End If

        If OptRecordXML And Sv_driving <> 0 Then
            ' These are five equation fragments with matching subscripts. Only the last fragment
            ' carries the 0.5 power, and val is passed empty.
            Dim eq(4) As String
            Dim mgString(4) As String
            Dim powers(4) As String
            Dim val(4) As String

            eq(0) = "K" : mgString(0) = "p.h"
            eq(1) = GREEK_Sigma : mgString(1) = "v.eff"
            eq(2) = "+ 2 c (K" : mgString(2) = "p.h"
            eq(3) = " (1+ " + GREEK_ALPHA : mgString(3) = "KpC"
            eq(4) = "))" : powers(4) = "0.5"

            ' The cohesive total-stress case relabels the stress and cohesion so the report
            ' matches the stress actually used.
            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                mgString(1) = "v.tot" : eq(2) = "+ 2 Su (K"
            End If

            MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p", val, eq, mgString, powers, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS + " for horizontal ground.")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(KpC, 3), " factor for cohesive adhesion on vertical face.")

        End If

    End Sub
    ''' <summary>
    ''' Active strength: Sa = max(0, Ka*sv - 2c*sqrt(Ka*(1+KaC))) * FS_DRIVE. For example, with
    ''' Ka=0.33, sv=60, c=5 and KaC=0: 19.8 - 5.75 = 14.05. With c=20 the result is negative and is
    ''' clipped to 0.
    ''' </summary>
    Public Sub SoilSpringPressuresKa(ByVal MyN As Integer, ByRef SPR As SoilSpring, ByRef sv1 As Double, ByRef ST As Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef Ka As Double, ByVal PassToSpringReaction As Boolean, ByRef SVT As Double, ByRef MyI As ProjectInformation, Optional ByVal FS_DRIVE As Double = 1)

        '* Rev. 1 - 7/27/04

        '**21 j
        'Tension of soils ignored for the active pressure of piles
        'Compression of soils ignored for the PASSIVE pressure of piles

        Dim Sv_driving As Double = sv1

        ' Inactive springs are handled as in the passive routine: strengths zeroed, Sv kept, no
        ' report.
        If Not SPR.IsActive(MyN) Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
            '*ignore deactivated springs

            Exit Sub
        End If

        If SPR.SoilType(MyN) = 1 Then  'cohesive soil
            'depends on the undrain analysis type
            Select Case ST.UndrainedAnalysis

                Case 1 'No Undrained Analysis
                    'NOT applicable
                Case 2 'total stresses - Case 1
                    If SPR.InitialUndrained(MyN) Then

                    End If
                Case 3 'CT
                    Sv_driving = SVT
            End Select

        End If

        If OptRecordXML And Sv_driving <> 0 Then MyXML.Add_SimpleEqual("K", "a.h", Math.Round(Ka, 3), " user defined")


        Dim KaC As Double


        'Phase 3 caclulated subgrade reaction sprigs test
        If ST.UseWallKaC Then
            KaC = aSuP
        End If

        SPR.Sv(MyN) = sv1

        ' The factor multiplies here, so FS_DRIVE above 1 raises the driving pressure. The clip to
        ' zero happens first.
        SPR.Sa(MyN) = Ka * Sv_driving - 2 * SPR.c(MyN) * ((Ka * (1 + KaC)) ^ 0.5)

        'RevUS - Dec 2, 2007
        'trim of the adhesive part of the passive sprign strength - no tension allowed
        SPR.Sa(MyN) = Math.Max(0, SPR.Sa(MyN)) * FS_DRIVE

        If PassToSpringReaction Then
            SPR.R(MyN) = SPR.Sa(MyN)
        End If

        If OptRecordXML And Sv_driving <> 0 Then
            Dim eq(4) As String
            Dim mgString(4) As String
            Dim powers(4) As String
            Dim val(4) As String

            eq(0) = "K" : mgString(0) = "a.h"
            eq(1) = GREEK_Sigma : mgString(1) = "v.eff"
            eq(2) = "- 2 c (K" : mgString(2) = "a.h"
            eq(3) = " (1+ " + GREEK_ALPHA : mgString(3) = "KaC"
            eq(4) = "))" : powers(4) = "0.5"

            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                mgString(1) = "v.tot" : eq(2) = "- 2 Su (K"
            End If

            MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p", val, eq, mgString, powers, Math.Round(SPR.Sa(MyN), 3), MyI.UnitS + " for horizontal ground.")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "KaC", Math.Round(KaC, 3), " factor for cohesive adhesion on vertical face.")

        End If


    End Sub
    ''' <summary>
    ''' Picks the strength source: boring or custom layer lines, with or without soil zones, or the
    ''' gravity wall path, which ignores soil zones. The shared steps that follow run in a fixed
    ''' order for every source, and activation is rechecked last.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengths(ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByVal MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef OptCheckSuSVE_LEM As Boolean, ByVal MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef Borings As List(Of Boring), ByRef Soils As List(Of Soil), ByRef SPT_Records As List(Of SPT_Record), ByRef CPTlogs As List(Of CPTlog), ByRef P3 As Project3D_Deep)

        If Not UseCustomLineMode Then

            ' MyScratch may be Nothing, so every log call is guarded.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.A: Soil spring strengths for wall " & Windex & " defined from borehole " & MyB.Name)
            If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStrengths_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
            Else
                SetUp_SoilSpringStrengths_BASE_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3.SuProfiles)
            End If
        Else
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.1.B: Soil spring strengths for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.X)
            If Not MyWinst.UseRT_Wall Then
                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStrengthsCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                Else
                    SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                End If
            Else
                SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, DS.Staging(Windex).RT_Wal, MyWinst, Soils, P3)
            End If
        End If


        '** 23
        SetUp_SoilSpringSoilTypes(MyW, MySoils, MyST.Count - 1)

        SetUp_SoilSpringStrengthsSPT_DS(MyW, DS.Soil_Equation, True, DS.ProjectInfo, DS, UserSoilCode1, SPT_Records)

        SetUp_SoilSpringStrengthsCPT_DS(MyW, DS.Soil_Equation, False, DS.ProjectInfo, DS, UserSoilCode1, CPTlogs, MySoils, Borings)

        ' Su update for clay runs only when the option is set, starting from stage 0.
        If OptCheckSuSVE_LEM Then SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, UserSoilCode1, DS.UpdateSuAtEveryStage, DS.ProjectInfo)

        '** 24 for unsaturated soils
        For sti As Integer = 0 To DS.GetNumberOfStages()
            ' Only stages with an unsaturated mode above 0 are adjusted, each with its own
            ' cohesion factor.
            If MyST(sti).UnsatSettings.AnalysisMode > 0 Then
                Dim FSslope As Double = MyST(sti).ReturnFScohesion(UserSoilCode1)
                AdjustSoilSpringStrengthsForUnsaturatedBehavior(sti, DS, MyST, MyW, MySoils, FSslope, P3)
            End If
        Next

        '** 29

        'refresh activation states following changes in the wall depth lider..may have fixed previous issues..to be cross checked.
        RecheckSoilSpringAct(MyW, MyST)

    End Sub


    Public Sub SetUp_SoilSpringStrengths_BASE(ByVal MyB As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef SUPROFS As List(Of SuProfile))

        Dim layers As Integer = MyB.Nlayers '@ 1.2 layers start from 1 in the spring layer notation
        Dim lz, RLC As Integer
        Dim Nseg As Integer = MyST.Count - 1

        Dim ConvL1 As Double = 1 / DS.ProjectInfo.ConvC
        Dim ConvL2 As Double = DS.ProjectInfo.ConvLD ^ 2

        'Rev 2.1 - "StageInx" index added
        'Rev2.0 - 06/17/13  - clean code revision - the entire stage settings are passed
        For StageInx = 0 To Nseg

            ' Left springs are set before right springs for each stage.
            SetLeftSideSprings(MyB, StageInx, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)

            SetRightSideSprings(MyB, StageInx, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)

        Next


        'REV4 - jan 12, 2009
        'setting a maxium value that the spring could develop is not enough.
        'The grandeter maxim load is actually the spring top load generated by the water when the water gets under the toe of the wall.
        'theferore to solve the issue must be tracked in the calculation sequence. The wall itself has be analyzed in two stages to make this work.
        'Stage A - wall analysisis when the water level is above the toe of the embedment
        'Stage B - the toe of the wall has a set level (created as a temporary boring for Stage B) and the water level is set to the excavation grade. Water imposes 1 Kw.max = Yh * h pressure and the temporary lateral prop at the toe is defined by the increment of the spring pressure at the toe between stage A and stage B plus change of water pressure and water H load due to change from the passing of the toe of the embedment by the ground water lwvel



        For sti As Integer = 0 To Nseg
            'LHS SPRINGS
            lz = MyST(sti).SurfaceL.GetUpperBound(0)
            ' Left ground is read at the last point of SurfaceL. Right ground is read at the first
            ' point of SurfaceR.
            RLC = 0
            Dim WaterLeft As Double = MyST(sti).Water.Z
            Dim WaterRight As Double = MyST(sti).Water.Zexc
            ' A custom water surface is evaluated at the wall X on the left and at the X of the
            ' first right surface point on the right.
            If MyST(sti).Water.UseCustomSurface Then
                WaterLeft = MyST(sti).Water.CustomSurface.Y_Surface(MyW.RES.X)
                WaterRight = MyST(sti).Water.CustomSurface.Y_Surface(MyST(sti).SurfaceR(0).X)
            End If

            For J = 0 To MyW.Nd()

                'returns if the spring is active, not active and if takes a load or not.  All these
                'are lineabe only. Its arrays have the size of MyW.Spr()
                If CheckActivationsB Then  're decativates the springs not to be considered for the current stage
                    If MyW.RES.EL(J) < MyST(sti).SurfaceL(lz).Y Then 'embedded
                        MyW.SpLI(J).IsActive(sti) = True  'active spring
                        MyW.SpLJ(J).IsActive(sti) = True  'active spring
                    End If
                    If MyW.RES.EL(J) > MyST(sti).SurfaceL(lz).Y Then 'partially hanging - partially exposed
                        MyW.SpLI(J).IsActive(sti) = False  'inactive spring
                        MyW.SpLJ(J).IsActive(sti) = False  'inactive spring
                    End If

                    If MyW.RES.EL(J) = MyST(sti).SurfaceL(lz).Y Then 'hang from the top node at the LHS Ground
                        MyW.SpLI(J).IsActive(sti) = False  'inactive stiffness spring at node I of the element
                        MyW.SpLJ(J).IsActive(sti) = True  'active spring passive and load at node J of the element
                    End If

                    'RHS SPRINGS
                    If MyW.RES.EL(J) < MyST(sti).SurfaceR(RLC).Y Then 'embedded
                        MyW.SpRI(J).IsActive(sti) = True
                        MyW.SpRJ(J).IsActive(sti) = True
                    End If

                    If MyW.RES.EL(J) > MyST(sti).SurfaceR(RLC).Y Then 'partially hanging - partially exposed
                        MyW.SpRI(J).IsActive(sti) = False  'inactive spring
                        MyW.SpRJ(J).IsActive(sti) = False  'inactive spring
                    End If

                    If MyW.RES.EL(J) = MyST(sti).SurfaceR(RLC).Y Then 'hang from the top node at the RHS Ground
                        MyW.SpRI(J).IsActive(sti) = False
                        MyW.SpRJ(J).IsActive(sti) = True
                    End If
                End If


                '---- identify if the springs are submerged or not -
                '------ no checking based on review
                MyW.SpLI(J).IsSubmerged(sti) = False 'false - above water level on LHS
                MyW.SpLJ(J).IsSubmerged(sti) = False
                If MyW.RES.EL(J) < WaterLeft Then
                    MyW.SpLI(J).IsSubmerged(sti) = True 'true - below water level on LHS
                    MyW.SpLJ(J).IsSubmerged(sti) = True
                End If


                MyW.SpRI(J).IsSubmerged(sti) = False 'false - above water level on RHS
                MyW.SpRJ(J).IsSubmerged(sti) = False
                If MyW.RES.EL(J) < WaterRight Then
                    MyW.SpRI(J).IsSubmerged(sti) = True 'true - below water level on RHS
                    MyW.SpRJ(J).IsSubmerged(sti) = True
                End If

            Next

            'deactivates the spring above the current wall top elevation
            '@2.1 --> new mthod for above ground level softwre  - hanging wall is permitted
            Try
                ' This runs after the node loop, so it overrides the activation set above. An
                ' exception here leaves the node-loop activation in place.
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(sti, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception
            End Try


        Next


    End Sub

    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MySoils As List(Of Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef Soils As List(Of Soil), ByRef P3 As Project3D_Deep)


        ' Works on a copy, so generating equivalent borings never changes the caller's boring.
        Dim MyB As New Boring(False, False)
        MyB1.CopyTo(MyB, False, False)

        Dim lz, RLC As Integer

        Dim layers As Integer = MyB.Nlayers '@ 1.2 layers start from 1 in the spring layer notation
        Dim Nseg As Integer = MyST.Count - 1

        '** 23
        Dim ConvL1 As Double = 1 / DS.ProjectInfo.ConvC
        Dim ConvL2 As Double = DS.ProjectInfo.ConvLD ^ 2

        '===============================================
        'if CustomLayerLines have been assigned
        '===============================================

        'Only One line is inputed at this time.
        'REV 3 MORE - June 7, 2008
        'this idea to make the spring diapear abruptly - instead of 1 inch at depth (giving a variation in prssure) resulted in the non symetric distribution of the soil pressure
        'before the code introduces multiple effective stresses at the same leevel...
        'and linear interpolation to multiple effective street is not done in the code.
        ' MyB is generated for each stage, at the wall X for the left side and at that stage's
        ' first right-surface X for the right side.
        For StageInx = 0 To Nseg
            '** 22 g
            'assign the boring to the left
            DS.LayerLines(0).GenerateEquivalentBoringAtX(StageInx, MyW.RES.X, DS, MyB, MySoils, P3)
            SetLeftSideSprings(MyB, StageInx, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
        Next

        For StageInx = 0 To Nseg
            'assign the boring to the right
            DS.LayerLines(0).GenerateEquivalentBoringAtX(StageInx, MyST(StageInx).SurfaceR(0).X, DS, MyB, MySoils, P3)
            'Rev2.0 - 06/17/13  - clean code revision - the entire stage settings are passed
            SetRightSideSprings(MyB, StageInx, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, P3.SuProfiles)
        Next


        ' Uses the same activation and submergence rules as the boring-based setup.
        For sti As Integer = 0 To Nseg
            'LHS SPRINGS
            lz = MyST(sti).SurfaceL.GetUpperBound(0)
            RLC = 0
            Dim WaterLeft As Double = MyST(sti).Water.Z
            Dim WaterRight As Double = MyST(sti).Water.Zexc
            If MyST(sti).Water.UseCustomSurface Then
                WaterLeft = MyST(sti).Water.CustomSurface.Y_Surface(MyW.RES.X)
                WaterRight = MyST(sti).Water.CustomSurface.Y_Surface(MyST(sti).SurfaceR(0).X)
            End If

            For J = 0 To MyW.Nd()

                'returns if the spring is active, not active and if takes a load or not.  All these
                'are lineabe only. Its arrays have the size of MyW.Spr()
                If CheckActivationsB Then  're decativates the springs not to be considered for the current stage
                    If MyW.RES.EL(J) < MyST(sti).SurfaceL(lz).Y Then 'embedded
                        MyW.SpLI(J).IsActive(sti) = True  'active spring
                        MyW.SpLJ(J).IsActive(sti) = True  'active spring
                    End If
                    If MyW.RES.EL(J) > MyST(sti).SurfaceL(lz).Y Then 'partially hanging - partially exposed
                        MyW.SpLI(J).IsActive(sti) = False  'inactive spring
                        MyW.SpLJ(J).IsActive(sti) = False  'inactive spring
                    End If

                    If MyW.RES.EL(J) = MyST(sti).SurfaceL(lz).Y Then 'hang from the top node at the LHS Ground
                        MyW.SpLI(J).IsActive(sti) = False  'inactive stiffness spring at node I of the element
                        MyW.SpLJ(J).IsActive(sti) = True  'active spring passive and load at node J of the element
                    End If

                    'RHS SPRINGS
                    If MyW.RES.EL(J) < MyST(sti).SurfaceR(RLC).Y Then 'embedded
                        MyW.SpRI(J).IsActive(sti) = True
                        MyW.SpRJ(J).IsActive(sti) = True
                    End If

                    If MyW.RES.EL(J) > MyST(sti).SurfaceR(RLC).Y Then 'partially hanging - partially exposed
                        MyW.SpRI(J).IsActive(sti) = False  'inactive spring
                        MyW.SpRJ(J).IsActive(sti) = False  'inactive spring
                    End If

                    If MyW.RES.EL(J) = MyST(sti).SurfaceR(RLC).Y Then 'hang from the top node at the RHS Ground
                        MyW.SpRI(J).IsActive(sti) = False
                        MyW.SpRJ(J).IsActive(sti) = True
                    End If
                End If


                '---- identify if the springs are submerged or not -
                '------ no checking based on review
                MyW.SpLI(J).IsSubmerged(sti) = False 'false - above water level on LHS
                MyW.SpLJ(J).IsSubmerged(sti) = False
                If MyW.RES.EL(J) < WaterLeft Then
                    MyW.SpLI(J).IsSubmerged(sti) = True 'true - below water level on LHS
                    MyW.SpLJ(J).IsSubmerged(sti) = True
                End If


                MyW.SpRI(J).IsSubmerged(sti) = False 'false - above water level on RHS
                MyW.SpRJ(J).IsSubmerged(sti) = False
                If MyW.RES.EL(J) < WaterRight Then
                    MyW.SpRI(J).IsSubmerged(sti) = True 'true - below water level on RHS
                    MyW.SpRJ(J).IsSubmerged(sti) = True
                End If

            Next

            'deactivates the spring above the current wall top elevation
            '@2.1 --> new mthod for above ground level softwre  - hanging wall is permitted
            Try
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(sti, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception
            End Try


        Next


    End Sub


End Module
