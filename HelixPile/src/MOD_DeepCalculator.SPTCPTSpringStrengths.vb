' Sets the strength of soil springs along a wall from SPT or CPT correlations: friction angle, c
' or Su, OCR and Ko, and clay Su that grows with vertical effective stress. Springs sit in four
' elevation-indexed arrays (SpLI, SpLJ, SpRI, SpRJ), and each spring holds one value per stage, so
' every routine writes a single stage slot. The CPT and Su routines skip inactive springs, and the
' SPT routine tests the spring's own SoilType. RecheckSoilSpringAct and SetUp_SoilSpringSoilTypes
' therefore have to run first for those routines to see current flags and types. The last routine
' only chooses which standard-properties builder runs.
Option Strict Off
Option Explicit On
Imports DeepEx2
Imports GeometryLibNet
Imports MathNet.Numerics.Statistics
Imports HelixPile.MODsoils
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Updates one spring's stage-MyN values from an SPT record, with depth measured down from the
    ''' SPT top (TopEL 10 and MyEL 4 give 6). The three blocks run in order on the same spring.
    ''' Friction written by the first block decides whether the clay Su block runs, since that block
    ''' needs Fr = 0. The Ko block also reads that friction through SL.FR.
    ''' </summary>
    Public Sub Setup_SoilSpringStrengthSPT(ByRef MyEL As Double, ByRef MySP As MOD_SoilSpringDeepEX.SoilSpring, ByRef MySPT As MOD_SPT.SPT_Record, ByRef MyN As Integer, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySVE As Double, ByRef IsRAD As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySVEcurrent As Double)
        Dim LF As Double
        Dim La As Double
        Dim LL As Double
        Dim MyElevation As Double = MySPT.TopEL - MyEL 'El la profondita' sopra il piano campagna dove calcolare
        If SL_EQ.SoilFrictionSPT_Equation > 0 Then
            'setup soil type
            Dim SL As Soil = New Soil(False)
            'soil Type
            SL.SoilType = MySP.SoilType(MyN)
            SL.FR = MySP.Fr(MyN)
            Dim Sres As New MOD_XmlResults.MyXML_Result
            ' The result replaces MySP.Fr; LF, La, LL and Sres are filled by the call but not read
            ' here.
            MySP.Fr(MyN) = MySPT.SetFrictionAtElevation(MyElevation, SL, MySVE, tempUserCode, SL_EQ.SoilFrictionSPT_Equation, IsRAD, MyI, Sres, LF, La, LL, -1) 'valore in Gradi
        End If
        'Undrained Strength c
        If SL_EQ.EstimateSu_FromSPT = True Then
            If MySP.SoilType(MyN) = SoilClay Then
                ' Su is estimated only for clay springs whose friction is zero, and that friction
                ' may be the value just set above.
                If MySP.Fr(MyN) = 0.0# Then
                    Dim SL As Soil = New Soil(False)
                    'soil Type
                    SL.SoilType = MySP.SoilType(MyN)
                    SL.FR = MySP.Fr(MyN)
                    'da salvare 
                    SL.c = MySP.c(MyN)
                    Dim Sres As New MOD_XmlResults.MyXML_Result
                    MySP.c(MyN) = MySPT.SetUndrainedStrengthAtElevation(MyElevation, SL, MySVE, tempUserCode, Sres, MyI)
                End If
            End If
        End If
        'Ko/OCR
        If SL_EQ.EstimateKoOCR_FromSPT = True Then
            ' Soil type codes 0, 2 and 3 take the OCR/Ko correlation; springs of other types keep
            ' their stored OCR and Ko.
            If MySP.SoilType(MyN) = 0 Or MySP.SoilType(MyN) = 3 Or MySP.SoilType(MyN) = 2 Then
                Dim SL As Soil = New Soil(False)
                'soil Type
                SL.SoilType = MySP.SoilType(MyN)
                SL.FR = MySP.Fr(MyN)
                SL.c = MySP.c(MyN)
                SL.OCR = MySP.OCR(MyN)
                ' OCR is computed first because Ko is then derived from the new OCR and the
                ' friction held in SL.FR.
                Dim Sres As New MOD_XmlResults.MyXML_Result
                'OCR
                MySP.OCR(MyN) = MySPT.SetOCRatElevation(MyElevation, SL, MySVE, Nothing, MySVEcurrent, MyI)
                'Ko
                MySP.Ko(MyN) = MODsoils.Ko_MayneKullhawy_1982_Sands(MySP.OCR(MyN), SL.FR, True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs the CPT correlation only when the design section points at an existing CPT log; a
    ''' negative index, a missing list or an index past the end leaves every spring unchanged.
    ''' </summary>
    Public Sub Setup_SoilSpringStrengthsCPT(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MyCPT As List(Of MOD_ImportCPT.CPTlog), ByRef MyN As Integer, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage, ByRef Borings As List(Of MOD_BoringClass.Boring))
        If DS.CPTindex >= 0 Then
            If MyCPT Is Nothing = False Then
                If DS.CPTindex <= MyCPT.Count - 1 Then
                    ' The elevation of layer 1 of the section's boring is the reference level from
                    ' which CPT depths are measured.
                    Dim ElevationBase As Double = Borings(DS.BoringIndex).MyLayers(1).EL
                    SetUp_SoilSpringStrengthsCPTbase(MyW, MyCPT(DS.CPTindex), SL_EQ, IsRad, MyI, UserSoilCode1, MyN, ElevationBase, MySoils, MyST)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Walks every wall elevation and updates each of the four springs there that is active in
    ''' stage MyN. Left springs read stress from SvL and right springs from SvR. Column 0 is passed
    ''' as the reference stress and column MyN as the current one.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCPTbase(ByRef MyW As MOD_WallResults.WallResults, ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MyN As Integer, ByRef YgroundInit As Double, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage)
        For iEL = 0 To MyW.RES.EL.GetUpperBound(0)
            If MyW.SpLI(iEL).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(iEL), MyW.SpLI(iEL), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(iEL, 0), IsRad, MyI, MyW.SvL(iEL, MyN), MySoils, MyST)
            End If
            If MyW.SpLJ(iEL).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(iEL), MyW.SpLJ(iEL), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(iEL, 0), IsRad, MyI, MyW.SvL(iEL, MyN), MySoils, MyST)
            End If
            If MyW.SpRI(iEL).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(iEL), MyW.SpRI(iEL), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(iEL, 0), IsRad, MyI, MyW.SvR(iEL, MyN), MySoils, MyST)
            End If
            If MyW.SpRJ(iEL).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(iEL), MyW.SpRJ(iEL), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(iEL, 0), IsRad, MyI, MyW.SvR(iEL, MyN), MySoils, MyST)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Updates one spring for stage MyN from the CPT sample found at its depth. A working Soil copy
    ''' is adjusted by the CPT correlations, then friction and strength are written back with the
    ''' user-code factors applied. Nothing changes when no sample is found or its SBTn is below 1.
    ''' </summary>
    Public Sub Setup_SoilSpringStrengthCPT(ByRef YgroundInit As Double, ByRef MyEL As Double, ByRef MySP As MOD_SoilSpringDeepEX.SoilSpring, ByRef MyCPT As MOD_ImportCPT.CPTlog, ByRef MyN As Integer, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef MySVE As Double, ByRef IsRAD As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySVEcurrent As Double, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage)
        Dim MyElevation As Double = YgroundInit - MyEL 'El la profondita' sopra il piano campagna dove calcolare
        Dim mIndex As Integer = MyCPT.FindIndexAtDepth(MyElevation)
        If mIndex >= 0 Then
            'correlations with CPT
            If MyCPT.Samples(mIndex).SBTn >= 1 Then
                'setup soil type
                Dim SL As New Soil(False)
                ' Copying the spring's base soil gives the correlation every other property it
                ' needs; the spring's own friction and c then overwrite the copied values.
                MySoils(MySP.SoilIndex(MyN)).CopyTo(SL, False, False)
                SL.FR = MySP.Fr(MyN)
                ' Spring friction is held in radians; when IsRAD is False the soil routines work
                ' in degrees, so the angle is converted here and converted back after the
                ' adjustment.
                If IsRAD = False Then SL.FR *= toDEG 'soil.FR ---> DEG 
                SL.c = MySP.c(MyN)
                'Only New DeepEX 
                SL.Su = MySP.c(MyN)
                'Update the soil data with the Correlations
                MyCPT.AdjustSoilAtDepth(SL, MyElevation, MyI, IsRAD, SL_EQ.EstimateE_FromSPT, SL_EQ.EstimateKoOCR_FromSPT)
                'back to wall
                MySP.Fr(MyN) = SL.FR
                If IsRAD = False Then MySP.Fr(MyN) *= toRAD 'soil.FR ---> RAD
                'Standard
                If tempUserCode.S(0).F_Fr <> 1 Then
                    ' The friction factor divides tan(phi): phi 30 deg with F_Fr 1.25 gives
                    ' 0.577/1.25 = 0.462, about 24.8 deg. Math.Tan and Math.Atan work in radians,
                    ' which is why the conversion back comes first. A factor of 1 or one not above
                    ' 0 leaves friction unchanged.
                    If tempUserCode.S(0).F_Fr > 0 Then
                        MySP.Fr(MyN) = Math.Atan(Math.Tan(MySP.Fr(MyN)) / tempUserCode.S(0).F_Fr)
                    End If
                End If
                'c
                If SL.SoilType = SoilClay Then
                    'undrained?
                    If MyST.UndrainedAnalysis > 0 Then
                        ' Undrained stages treat clay as purely cohesive: friction is zeroed and
                        ' the adjusted Su replaces c. In drained stages the spring keeps its
                        ' existing c, which is only factored below.
                        MySP.Fr(MyN) = 0.0#
                        MySP.c(MyN) = SL.Su 'Update Su if Undrained
                    End If
                    ' Clay strength is divided by the Su factor and other soils by the c factor,
                    ' so c 30 with factor 1.5 becomes 20; a factor of exactly 1 skips the step.
                    If tempUserCode.S(0).F_Su <> 1 Then
                        MySP.c(MyN) *= 1 / tempUserCode.S(0).F_Su
                    End If
                Else
                    'standard
                    If tempUserCode.S(0).F_C <> 1 Then
                        MySP.c(MyN) *= 1 / tempUserCode.S(0).F_C
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes each spring's per-stage SoilType from the soil it indexes, for stages 0 through
    ''' nST inclusive. The SpLI bound drives all four arrays, so they must have the same length.
    ''' </summary>
    Public Sub SetUp_SoilSpringSoilTypes(ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of Soil), ByRef nST As Integer)
        For iSt = 0 To nST
            For iEL = 0 To MyW.SpLI.GetUpperBound(0)
                MyW.SpLI(iEL).SoilType(iSt) = MySoils(MyW.SpLI(iEL).SoilIndex(iSt)).SoilType
                MyW.SpLJ(iEL).SoilType(iSt) = MySoils(MyW.SpLJ(iEL).SoilIndex(iSt)).SoilType
                MyW.SpRI(iEL).SoilType(iSt) = MySoils(MyW.SpRI(iEL).SoilIndex(iSt)).SoilType
                MyW.SpRJ(iEL).SoilType(iSt) = MySoils(MyW.SpRJ(iEL).SoilIndex(iSt)).SoilType
            Next
        Next
    End Sub
    ''' <summary>
    ''' Rechecks every stage, passing each stage's position in the list as its stage index.
    ''' </summary>
    Public Sub RecheckSoilSpringAct(ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage))
        For mySTG = 0 To MyST.Count - 1
            RecheckSoilSpringAct(MyW, MyST(mySTG), mySTG)
        Next
    End Sub
    ''' <summary>
    ''' Activates springs lying below the ground on their side for stage MyN. The last left-surface
    ''' point sets the left level and the first right-surface point sets the right level. Flags are
    ''' only ever set here, never cleared.
    ''' </summary>
    Public Sub RecheckSoilSpringAct(ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyN As Integer)
        ' If a surface array is missing or empty, the read fails silently and the level stays at
        ' negative infinity, so no spring on that side is activated.
        On Error Resume Next
        Dim Yleft As Double = Double.NegativeInfinity
        Dim Yright As Double = Double.NegativeInfinity
        Yleft = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
        Yright = MyST.SurfaceR(0).Y
        For iEL = 0 To MyW.SpLI.GetUpperBound(0)
            ' The test is strict, so a spring exactly at the surface elevation is not activated.
            If MyW.RES.EL(iEL) < Yleft Then
                MyW.SpLI(iEL).IsActive(MyN) = True
            End If
        Next
        For iEL = 0 To MyW.SpLJ.GetUpperBound(0)
            If MyW.RES.EL(iEL) < Yleft Then
                MyW.SpLJ(iEL).IsActive(MyN) = True
            End If
        Next
        For iEL = 0 To MyW.SpRI.GetUpperBound(0)
            If MyW.RES.EL(iEL) < Yright Then
                MyW.SpRI(iEL).IsActive(MyN) = True
            End If
        Next
        For iEL = 0 To MyW.SpRJ.GetUpperBound(0)
            If MyW.RES.EL(iEL) < Yright Then
                MyW.SpRJ(iEL).IsActive(MyN) = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Applies the Su-versus-stress clay strengths to every stage except those with
    ''' UndrainedAnalysis 3. With OptUpdateSu False, all stages take stresses from column MyNo; with
    ''' True, each stage uses its own column.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengthsAllStages(ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of Soil), ByRef MyST As List(Of MOD_StageClass.Stage), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef OptUpdateSu As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        If OptUpdateSu = False Then
            For ST = 0 To MyST.Count - 1
                If MyST(ST).UndrainedAnalysis <> 3 Then
                    SetUp_SuSVE_ClayStrengths(ST, MyNo, MyW, MySoils, MyST(ST), UserSoilCode1, MyI)
                End If
            Next
        Else
            For ST = 0 To MyST.Count - 1
                If MyST(ST).UndrainedAnalysis <> 3 Then
                    SetUp_SuSVE_ClayStrengths(ST, ST, MyW, MySoils, MyST(ST), UserSoilCode1, MyI)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Picks the stage's Su factor. Multiple codes take the user code's first case, a single code
    ''' takes its selected case from the global table, and no code gives 1. UseMultipleCodes wins
    ''' even when SoilCode_Use is also set.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim LF_Su As Double
        If MyST.SoilCode_Use = True And MyST.UseMultipleCodes = False Then
            LF_Su = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
        Else
            If MyST.UseMultipleCodes = True Then
                LF_Su = UserSoilCode1.S(0).F_Su
            Else
                LF_Su = 1
            End If
        End If
        SetUp_SuSVE_ClayStrengths(MyN, MyNo, MyW, MySoils, MyST, LF_Su, MyI)
    End Sub
    ''' <summary>
    ''' Does nothing for stages with UndrainedAnalysis 0 or when no clay soil uses the stress slope.
    ''' </summary>
    Public Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage, ByRef LF_Su As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
        If MyST.UndrainedAnalysis <> 0 Then
            ' The scan starts at index 1, so soil 0 never qualifies the stage.
            For iSOL = 1 To MySoils.Count - 1
                If MySoils(iSOL).SoilType <> SoilClay Then Continue For
                If MySoils(iSOL).UseClaySVEslope = True Then GoTo ESCisOK
            Next
            'SOIL not suitable
            Exit Sub
ESCisOK:
            ' Per-elevation c, stress and elevation values are collected here while the springs
            ' are updated; MySu receives elevations.
            Dim MyC() As Double = New Double(MyW.RES.EL.GetUpperBound(0)) {}
            Dim MySVE() As Double = New Double(MyW.RES.EL.GetUpperBound(0)) {}
            Dim MySu() As Double = New Double(MyW.RES.EL.GetUpperBound(0)) {}
            For iEL = 0 To MyW.RES.EL.GetUpperBound(0)
                ' Left springs take stress from SvL and right springs from SvR, both from column
                ' MyNo, while the result is written to stage MyN.
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpLI(iEL), MyN, LF_Su, MyW.SvL(iEL, MyNo), MySoils, MyST, MyI)
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpLJ(iEL), MyN, LF_Su, MyW.SvL(iEL, MyNo), MySoils, MyST, MyI)
                MyC(iEL) = MyW.SpLJ(iEL).c(MyN)
                MySVE(iEL) = MyW.SvL(iEL, MyNo)
                MySu(iEL) = MyW.RES.EL(iEL)
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpRI(iEL), MyN, LF_Su, MyW.SvR(iEL, MyNo), MySoils, MyST, MyI)
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpRJ(iEL), MyN, LF_Su, MyW.SvR(iEL, MyNo), MySoils, MyST, MyI)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets a clay spring's c for stage MyN as a line in vertical effective stress, capped by the
    ''' soil's Su and floored at zero. With SuStart 20, slope 0.25, SVE 100, ConvC 1 and factor
    ''' 1.25: (20 + 25)/1.25 = 36. With Su 50 the cap is 40, so c = 36.
    ''' </summary>
    Public Sub SetUpClaySoilSpringC_ForSuSVE(ByRef S As MOD_SoilSpringDeepEX.SoilSpring, ByRef MyN As Integer, ByRef LF_Su As Double, ByRef SVE_0 As Double, ByRef MySoils As List(Of Soil), ByRef MyST As MOD_StageClass.Stage, ByRef MyI As MODprojectInfo.ProjectInformation)
        If S.IsActive(MyN) = False Then Exit Sub 'Spring is not active...
        If MySoils(S.SoilIndex(MyN)).SoilType <> SoilClay Then Exit Sub 'Spring soil is not clay...
        If MySoils(S.SoilIndex(MyN)).UseClaySVEslope = False Then Exit Sub 'Spring soil is clay but doesn't havw Sue/SVEslope correlation
        ' In mode 2, soils flagged drained keep their existing c.
        If MyST.UndrainedAnalysis = 2 Then
            If MySoils(S.SoilIndex(MyN)).IsDrained = True Then Exit Sub 'Spring soil is drained (and loaded)...
        End If
        'Spring Sue is a correlation of SVE (based on calculated delta sigma vs depth)
        Dim f_SVE As Double = LF_Su
        ' Soils with UseInVariation off keep the unfactored Su line and the unfactored cap below.
        If MySoils(S.SoilIndex(MyN)).UseInVariation = False Then f_SVE = 1.0#
        Dim MySuStart As Double = MySoils(S.SoilIndex(MyN)).SuStart / LF_Su
        Dim MySuMAX As Double = MySoils(S.SoilIndex(MyN)).Su / f_SVE
        'SVE current
        'SVE current current stage (N) and stage (No) will be adjusted in analysis or the operation function
        S.c(MyN) = (MySoils(S.SoilIndex(MyN)).SuStart * MyI.ConvC + MySoils(S.SoilIndex(MyN)).fClaySVEslope * SVE_0) / f_SVE
        ' The cap uses the same divisor as the line, so changing the factor scales both together.
        S.c(MyN) = Math.Min(S.c(MyN), (MySuMAX * MyI.ConvC))
        ' Without this floor, a negative SuStart or stress would give negative strength.
        S.c(MyN) = Math.Max(S.c(MyN), 0)
    End Sub
    ''' <summary>
    ''' Chooses one of four builders: boring layers or custom layer lines at the wall coordinates,
    ''' each with or without soil zones depending on whether the design section defines any. The
    ''' scratch message is written only when a writer is supplied.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardProperties(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If UseCustomLineMode = False Then
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG("10.0.A: Soil spring standard properties for wall " & Windex & " defined from borehole " & MyB.Name)
            If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStandardProp_BASE(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst)
            Else
                SetUp_SoilSpringStandardProp_BASE_WithZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst)
            End If
        Else
            'FROM CUSTOM LINES
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG("10.0.B: Soil spring standard properties for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)
            If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStandardPropCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3) '@CustomGroundSurface 
            Else
                SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3) '@CustomGroundSurface 
            End If
        End If
    End Sub
End Module
