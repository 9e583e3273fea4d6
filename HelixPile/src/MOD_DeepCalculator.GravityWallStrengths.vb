' Fills per-stage soil spring properties at every wall node on four spring sets: SpLJ and SpLI on
' the left of the wall, SpRJ and SpRI on the right. For each node elevation and stage, the first
' routine builds an equivalent boring from the layer lines at a point just outside the wall and
' finds the layer there. It then writes code-reduced friction and cohesion, unit weights, e50,
' stiffness, Ko and Kz into that node's springs. The second routine takes its layers from MyB1
' adjusted by soil zones and hands the spring filling to SetLeftSideSprings and
' SetRightSideSprings. Both routines end with the same per-stage pass that sets activation and
' submergence flags and then calls the wall-element deactivation, so that pass sees the strengths
' already written.
Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Runs four node loops, one for each spring set, with the same strength logic in each, then
    ''' one stage loop for the flags. Bw is reused and regenerated for every stage and position, so
    ''' values read from it are only valid right after the GenerateEquivalentBoringAtX call that
    ''' precedes them. Spring arrays MyW.SpLJ/SpLI/SpRJ/SpRI must already be sized to Nd+1 nodes
    ''' with one slot per stage.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode,
                                                             ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer,
                                            ByRef R As MOD_RT_WALL.RT_Wall, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim ii As Integer
        Dim Xl, Xr, Yy As Double
        Dim iz As Integer = 1
        Dim npL As Integer = MySoils.Count - 1
        Dim Ilayer As Integer
        Dim v, Fi As Double
        Dim nST As Integer = MyST.Count - 1
        ' Bi starts as a copy of MyB1, but it is regenerated below for each stage's right surface
        ' before any of its layers are read.
        Dim Bi As New MOD_BoringClass.Boring(False, False)
        MyB1.CopyTo(Bi, False, False)
        Dim jj, IsUndrSt As Integer
        Dim fcu, fsu, ffi, su, RR, qo, qmax, qw, kpw, IntEq_S As Double
        fcu = 1 : fsu = 1 : ffi = 1
        Dim uni, zi, zbw, ps, hcuni, FiU As Double
        Dim soilindx As Integer
        Dim gStemp As Double = 1000
        Dim kTemp As Double = 144
        Dim RunUndrained As Boolean
        Dim ALFA As Double
        Dim LayerIndxL As Integer
        ' Dividing by gStemp multiplies by ConvC. For example, with ConvC = 0.001, gStemp is 1000,
        ' so a cohesion of 20 becomes 0.02.
        gStemp = 1 / DS.ProjectInfo.ConvC
        ' kTemp is ConvLD squared, so stiffness ends up as kReese * ConvC * ConvLD^2. With ConvC =
        ' 1 and ConvLD = 12, a kReese of 100 gives 14400.
        kTemp = (DS.ProjectInfo.ConvLD ^ 2)
        iz = 1
        Dim Bw As New MOD_BoringClass.Boring(False, False)
        'left side
        For ii = 0 To MyW.Nd Step 1

            ' Only Xl is used by the left-side loops. Shifting it 0.01 further left puts the
            ' lookup point in the soil beside the wall, not on its boundary.
            MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, MyW.RES.EL(ii), Xl, Xr) 'find xr only for this depth
            Xl = Xl - 0.01 'left side Xl+ Xr- should not be very large ,lets say 10 m

            If ii >= 11 Then
                ii = ii
            End If

            'MyW.RES.EL(ii) is elevation 
            For kk = 0 To nST Step 1
                ' The boring and the layer are found for each stage kk, from that stage's layer
                ' lines and ground. A negative result means no layer was found.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(kk, Xl, DS, Bw, MySoils, P3)
                ' The returned value is a layer index into Bw.MyLayers, not a soil index. The soil
                ' index is read from that layer's LayerIndx below.
                iz = ModMain.LayerAt_XYZ(Xl, Xl, MyW.RES.EL(ii), MyST(kk), Bw, Winst, DS, False, MySoils, P3)
                LayerIndxL = iz
                jj = LayerIndxL 'xrisi tis jj tou prohgou stage
                If jj < 0 Then
                    ' The fallback uses layer 1 of this stage's Bw, and jj is then set to 1.
                    iz = Bw.MyLayers(1).LayerIndx 'Xrisimopoioume tou "AN-TERA" gia na min xalasei mas to programma
                    jj = 1
                Else
                    ' Bw layer jj maps to MySoils through LayerIndx. Every following MySoils(iz)
                    ' read depends on this mapping.
                    iz = Bw.MyLayers(jj).LayerIndx  'Xrisimopoioume tou "AN-TERA" gia na min xalasei mas to programma
                End If
                ' Only cohesive soils write InitialUndrained for SpLJ. For other soil types the
                ' stage's existing value is left as it was, unlike SpLI, which sets False.
                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then MyW.SpLJ(ii).InitialUndrained(kk) = MySoils(iz).IsUndrained
                MyW.SpLJ(ii).SoilIndex(kk) = iz
                MyW.SpLJ(ii).LayerIndex(kk) = jj

                ' Resets the factors for each stage so that one stage's code factors do not carry
                ' into the next stage, or into a stage where no code applies.
                fcu = 1 : fsu = 1 : ffi = 1
                su = MySoils(iz).c / gStemp

                ' There are three cases. A single code with a varied soil takes factors from the
                ' global SoilCodes table at the stage's code index and case. Multiple codes take
                ' case 0 of UserSoilCode1. Otherwise the factors stay 1 and the friction angle is
                ' not reduced. The reduced angle is atan(tan(phi)/F_Fr): for phi = 30° and F_Fr =
                ' 1.25, tan 30° = 0.5774, divided by 1.25 gives 0.4619, and atan of that is 0.4324
                ' rad, about 24.8°.
                If MyST(kk).SoilCode_Use And MySoils(iz).UseInVariation And Not MyST(kk).UseMultipleCodes Then
                    fsu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Su
                    fcu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_C
                    ffi = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Fr
                    FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                Else
                    If MySoils(iz).UseInVariation And MyST(kk).UseMultipleCodes Then
                        fsu = UserSoilCode1.S(0).F_Su
                        fcu = UserSoilCode1.S(0).F_C
                        ffi = UserSoilCode1.S(0).F_Fr
                        FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                    Else
                        FiU = MySoils(iz).FR * Math.PI / 180
                        su = MySoils(iz).c / gStemp
                    End If
                End If

                ' Cohesive soils pick their strength by the stage's undrained option, while other
                ' soils get c/F_C. An option not listed in the Select leaves su as the converted c
                ' and FiU as set above. PHI_ZERO example: Su = 50, F_Su = 1.4, gStemp = 1 gives su
                ' = 35.7 and zero friction.
                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpLJ(ii).SoilType(kk) = ModMain.General_SoilType.COHESIVE_1
                    IsUndrSt = MyST(kk).UndrainedAnalysis

                    Select Case IsUndrSt
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_CU
                            su = su / fcu
                        Case ModMain.UndrainedAnalysisSelected.PHI_ZERO
                            FiU = 0
                            su = MySoils(iz).Su / (fsu * gStemp)
                        Case ModMain.UndrainedAnalysisSelected.KEEP_CL_SR_MENTION_UNDRAINED
                            ' Only soils flagged undrained switch to Su with zero friction.
                            ' Unflagged soils keep the converted c divided by F_C.
                            If MySoils(iz).IsUndrained = True Then
                                su = MySoils(iz).Su / (fsu * gStemp)
                                FiU = 0
                            Else
                                su = su / fcu
                            End If
                        ' This option reduces the undrained friction angle FRu by F_Su rather than
                        ' F_Fr, and also uses Su/F_Su as the strength.
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_FIU
                            FiU = Math.Atan(Math.Tan(Soils(iz).FRu * Math.PI / 180) / fsu)
                            su = MySoils(iz).Su / (fsu * gStemp)

                    End Select
                Else
                    ' In the no-code branch fcu is 1, so this leaves the converted c unchanged.
                    su = su / fcu
                End If

                ' FiU is in radians in every branch. Code consumers of Fr must not treat it as
                ' degrees.
                MyW.SpLJ(ii).Fr(kk) = FiU
                MyW.SpLJ(ii).c(kk) = su
                MyW.SpLJ(ii).SoilIndex(kk) = iz
                MyW.SpLJ(ii).gT(kk) = MySoils(iz).gt / gStemp
                MyW.SpLJ(ii).gD(kk) = MySoils(iz).gd / gStemp
                ' e50 is stored divided by 100, so an input of 1 becomes 0.01.
                MyW.SpLJ(ii).e50(kk) = MySoils(iz).e50 / 100
                MyW.SpLJ(ii).k(kk) = MySoils(iz).kReese / gStemp * kTemp
                ' Ko comes from the boring layer jj, not from the soil record, so two layers with
                ' the same soil can carry different Ko.
                MyW.SpLJ(ii).Ko(kk) = Bw.MyLayers(jj).Ko
                MyW.SpLJ(ii).Kx(kk) = MySoils(iz).Kz
            Next

            ' OCR is taken only from the stage-0 boring at this x and is written only to slot 0.
            ' LayerIndexAtEL falls back to layer 1 when the elevation is not found.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, Xl, DS, Bw, MySoils, P3)
            Dim LayJ As Integer = Bw.LayerIndexAtEL(MyW.RES.EL(ii))
            If LayJ < 0 Then LayJ = 1
            MyW.SpLJ(ii).OCR(0) = Bw.MyLayers(LayJ).OCR

            ' iz still holds the soil from the last stage (kk = nST), so fDM7 and Poisson's ratio
            ' reflect the final stage's soil at this node.
            MyW.SpLJ(ii).fDM7 = MySoils(iz).f
            ' The SpRJ loop below writes nPoissonJ again for every node, so the value left after
            ' the routine is the right-side soil's.
            MyW.nPoissonJ(ii) = MySoils(iz).v

        Next

        ' The second left pass fills SpLI at the same left x with the same lookup and strength
        ' rules as SpLJ.
        iz = 1
        For ii = 0 To MyW.Nd Step 1
            MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, MyW.RES.EL(ii), Xl, Xr) 'find xr only for this depth
            Xl = Xl - 0.01  'xr+ Not enough in some cases must increse Scale from 20 to 100 m!!!!!!!!!!!!!!!!!!!!!!!!
            For kk = 0 To nST Step 1
                DS.LayerLines(0).GenerateEquivalentBoringAtX(kk, Xl, DS, Bw, MySoils, P3)
                iz = ModMain.LayerAt_XYZ(Xl, Xl, MyW.RES.EL(ii), MyST(kk), Bw, Winst, DS, False, Soils, P3)
                'assigns layer for force point and checkbyIspangi
                LayerIndxL = iz
                jj = LayerIndxL 'xrisi tis jj tou prohgou stage
                ' A failed lookup falls back to layer 1.
                If jj < 0 Then jj = 1
                ' With jj forced to 1 on a failed lookup, the soil index comes from layer 1 of
                ' this stage's Bw. This is the same result as the explicit fallback in the SpLJ
                ' pass.
                iz = Bw.MyLayers(jj).LayerIndx
                MyW.SpLI(ii).SoilIndex(kk) = iz
                MyW.SpLI(ii).LayerIndex(kk) = jj


                ' SpLI always receives an InitialUndrained value for every soil type: False for
                ' non-cohesive soil, otherwise the soil's IsUndrained flag.
                If MySoils(iz).SoilType <> ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpLI(ii).InitialUndrained(kk) = False
                Else
                    MyW.SpLI(ii).InitialUndrained(kk) = MySoils(iz).IsUndrained
                End If
                fcu = 1 : fsu = 1 : ffi = 1

                su = MySoils(iz).c / gStemp

                If MyST(kk).SoilCode_Use And MySoils(iz).UseInVariation And Not MyST(kk).UseMultipleCodes Then
                    fsu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Su
                    fcu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_C
                    ffi = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Fr
                    FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                Else
                    If MySoils(iz).UseInVariation And MyST(kk).UseMultipleCodes Then
                        fsu = UserSoilCode1.S(0).F_Su
                        fcu = UserSoilCode1.S(0).F_C
                        ffi = UserSoilCode1.S(0).F_Fr
                        FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                    Else
                        FiU = MySoils(iz).FR * Math.PI / 180
                        su = MySoils(iz).c / gStemp
                    End If
                End If
                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpLI(ii).SoilType(kk) = ModMain.General_SoilType.COHESIVE_1
                    IsUndrSt = MyST(kk).UndrainedAnalysis

                    Select Case IsUndrSt
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_CU
                            su = su / fcu
                        Case ModMain.UndrainedAnalysisSelected.PHI_ZERO
                            FiU = 0
                            su = MySoils(iz).Su / (gStemp * fsu)
                        Case ModMain.UndrainedAnalysisSelected.KEEP_CL_SR_MENTION_UNDRAINED
                            If MySoils(iz).IsUndrained = True Then
                                su = MySoils(iz).Su / (gStemp * fsu)
                                FiU = 0
                            Else
                                su = su / fcu
                            End If
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_FIU
                            FiU = Math.Atan(Math.Tan(Soils(iz).FRu * Math.PI / 180) / fsu)
                            su = MySoils(iz).Su / (fsu * gStemp)
                    End Select
                Else
                    su = su / fcu
                End If
                MyW.SpLI(ii).Fr(kk) = FiU
                MyW.SpLI(ii).c(kk) = su
                MyW.SpLI(ii).SoilIndex(kk) = iz
                MyW.SpLI(ii).gT(kk) = MySoils(iz).gt / gStemp
                MyW.SpLI(ii).gD(kk) = MySoils(iz).gd / gStemp
                MyW.SpLI(ii).e50(kk) = MySoils(iz).e50 / 100
                MyW.SpLI(ii).k(kk) = MySoils(iz).kReese / gStemp * kTemp
                MyW.SpLI(ii).Ko(kk) = Bw.MyLayers(jj).Ko
                MyW.SpLI(ii).Kx(kk) = MySoils(iz).Kz

            Next
            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, Xl, DS, Bw, MySoils, P3)
            Dim Laj As Integer = Bw.LayerIndexAtEL(MyW.RES.EL(ii))
            If Laj < 0 Then Laj = 1
            MyW.SpLI(ii).OCR(0) = Bw.MyLayers(Laj).OCR

            ' SpLI stores fDM7 but no Poisson's ratio. nPoissonI is written only by the SpRI pass.
            MyW.SpLI(ii).fDM7 = MySoils(iz).f

        Next


        ' Bi is rebuilt at the first point of each stage's right surface, so the right-side
        ' fallbacks read layer 1 of the ground on that side. Only its soil index is read, so it is
        ' kept per stage.
        Dim RightFallbackSoil(nST) As Integer
        ' Each stage needs its own fallback soil because the right ground surface, and so the
        ' boring at its first point, can change between stages.
        For kk = 0 To nST
            DS.LayerLines(0).GenerateEquivalentBoringAtX(kk, MyST(kk).SurfaceR(0).X, DS, Bi, MySoils, P3)
            RightFallbackSoil(kk) = Bi.MyLayers(1).LayerIndx
        Next
        iz = 1


        'right side to the nearest to the wall top layer
        For ii = 0 To MyW.Nd Step 1

            ' Both output arguments are Xr, so only the right limit is kept. Xl keeps its value
            ' from the left passes.
            MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, MyW.RES.EL(ii), Xr, Xr) 'find xr only for this depth
            ' Moves the lookup point 0.01 to the right of the wall boundary, into the soil on that
            ' side.
            Xr = Xr + 0.01

            For kk = 0 To nST Step 1
                ' Bw and the layer are found for this stage at Xr.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(kk, Xr, DS, Bw, MySoils, P3)
                iz = ModMain.LayerAt_XYZ(Xr, Xr, MyW.RES.EL(ii), MyST(kk), Bw, Winst, DS, False, Soils, P3)
                LayerIndxL = iz
                jj = LayerIndxL
                ' jj falls back to layer 1 of Bw for LayerIndex and Ko. The soil index instead
                ' falls back to the stage's right-surface soil.
                If jj < 0 Then jj = 1

                If iz < 0 Then
                    iz = RightFallbackSoil(kk)
                Else
                    iz = Bw.MyLayers(jj).LayerIndx
                End If

                ' This catches a negative LayerIndx stored on a found Bw layer. For example, if jj
                ' = 3 and Bw.MyLayers(3).LayerIndx is -1, iz becomes RightFallbackSoil(kk).
                If iz < 0 Then iz = RightFallbackSoil(kk)


                ' As on the left J springs, InitialUndrained is written only for cohesive soils.
                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then MyW.SpRJ(ii).InitialUndrained(kk) = MySoils(iz).IsUndrained
                MyW.SpRJ(ii).SoilIndex(kk) = iz
                MyW.SpRJ(ii).LayerIndex(kk) = jj


                fcu = 1 : fsu = 1 : ffi = 1
                su = MySoils(iz).c / gStemp

                If MyST(kk).SoilCode_Use And MySoils(iz).UseInVariation And Not MyST(kk).UseMultipleCodes Then
                    fsu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Su
                    fcu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_C
                    ffi = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Fr
                    FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                Else
                    If MySoils(iz).UseInVariation And MyST(kk).UseMultipleCodes Then
                        fsu = UserSoilCode1.S(0).F_Su
                        fcu = UserSoilCode1.S(0).F_C
                        ffi = UserSoilCode1.S(0).F_Fr
                        FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                    Else
                        FiU = MySoils(iz).FR * Math.PI / 180
                        su = MySoils(iz).c / gStemp
                    End If
                End If


                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpRJ(ii).SoilType(kk) = ModMain.General_SoilType.COHESIVE_1
                    IsUndrSt = MyST(kk).UndrainedAnalysis

                    Select Case IsUndrSt
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_CU
                            su = su / fcu
                        Case ModMain.UndrainedAnalysisSelected.PHI_ZERO
                            FiU = 0
                            su = MySoils(iz).Su / (fsu * gStemp)
                        Case ModMain.UndrainedAnalysisSelected.KEEP_CL_SR_MENTION_UNDRAINED
                            If MySoils(iz).IsUndrained = True Then
                                su = MySoils(iz).Su / (fsu * gStemp)
                                FiU = 0
                            Else
                                su = su / fcu
                            End If
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_FIU
                            FiU = Math.Atan(Math.Tan(Soils(iz).FRu * Math.PI / 180) / fsu)
                            su = MySoils(iz).Su / (fsu * gStemp)
                    End Select
                Else
                    su = su / fcu
                End If
                ' The SpRJ strength results follow the same rules as the left passes, using the
                ' soil found at Xr.
                MyW.SpRJ(ii).Fr(kk) = FiU
                MyW.SpRJ(ii).c(kk) = su
                MyW.SpRJ(ii).SoilIndex(kk) = iz
                MyW.SpRJ(ii).gT(kk) = MySoils(iz).gt / gStemp
                MyW.SpRJ(ii).gD(kk) = MySoils(iz).gd / gStemp
                MyW.SpRJ(ii).e50(kk) = MySoils(iz).e50 / 100
                MyW.SpRJ(ii).k(kk) = MySoils(iz).kReese / gStemp * kTemp
                MyW.SpRJ(ii).Ko(kk) = Bw.MyLayers(jj).Ko
                MyW.SpRJ(ii).Kx(kk) = MySoils(iz).Kz

            Next

            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, Xr, DS, Bw, MySoils, P3)
            Dim LayJ As Integer = Bw.LayerIndexAtEL(MyW.RES.EL(ii))
            If LayJ < 0 Then LayJ = 1

            MyW.SpRJ(ii).OCR(0) = Bw.MyLayers(LayJ).OCR

            ' iz here is the last stage's right-side soil, so fDM7 for SpRJ reflects the final
            ' stage.
            MyW.SpRJ(ii).fDM7 = MySoils(iz).f
            ' This overwrites the nPoissonJ value written in the first left pass, so the J Poisson
            ' ratio ends up taken from the right side.
            MyW.nPoissonJ(ii) = MySoils(iz).v


        Next


        ' The fourth pass fills SpRI at the same right x with the same rules as SpRJ.
        iz = 1
        'right size
        For ii = 0 To MyW.Nd Step 1

            'Find the layer.

            MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, MyW.RES.EL(ii), Xr, Xr) 'find xr only for this depth
            Xr = Xr + 0.01

            For kk = 0 To nST Step 1
                'intercept MyW.Res.EL(ii) at R.X )or near)
                DS.LayerLines(0).GenerateEquivalentBoringAtX(kk, Xr, DS, Bw, MySoils, P3)
                iz = ModMain.LayerAt_XYZ(Xr, Xr, MyW.RES.EL(ii), MyST(kk), Bw, Winst, DS, False, Soils, P3)
                LayerIndxL = iz
                jj = LayerIndxL
                If jj < 0 Then jj = 1
                ' Unlike the SpRJ pass, a found layer whose LayerIndx is negative is not replaced
                ' here.
                If iz < 0 Then
                    iz = RightFallbackSoil(kk)
                Else
                    iz = Bw.MyLayers(jj).LayerIndx
                End If


                MyW.SpRI(ii).SoilIndex(kk) = iz
                MyW.SpRI(ii).LayerIndex(kk) = jj


                If MySoils(iz).SoilType <> ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpRI(ii).InitialUndrained(kk) = False
                Else
                    MyW.SpRI(ii).InitialUndrained(kk) = MySoils(iz).IsUndrained
                End If

                fcu = 1 : fsu = 1 : ffi = 1

                su = MySoils(iz).c / gStemp

                If MyST(kk).SoilCode_Use And MySoils(iz).UseInVariation And Not MyST(kk).UseMultipleCodes Then
                    fsu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Su
                    fcu = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_C
                    ffi = MOD_SoilCodes.SoilCodes(MyST(kk).SoilCode_Index).S(MyST(kk).SoilCode_Case).F_Fr
                    FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                Else
                    If MySoils(iz).UseInVariation And MyST(kk).UseMultipleCodes Then
                        fsu = UserSoilCode1.S(0).F_Su
                        fcu = UserSoilCode1.S(0).F_C
                        ffi = UserSoilCode1.S(0).F_Fr
                        FiU = Math.Atan(Math.Tan(Soils(iz).FR * Math.PI / 180) / ffi)
                    Else
                        FiU = MySoils(iz).FR * Math.PI / 180
                        su = MySoils(iz).c / gStemp
                    End If
                End If

                If MySoils(iz).SoilType = ModMain.General_SoilType.COHESIVE_1 Then
                    MyW.SpRI(ii).SoilType(kk) = ModMain.General_SoilType.COHESIVE_1
                    IsUndrSt = MyST(kk).UndrainedAnalysis

                    Select Case IsUndrSt
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_CU
                            su = su / fcu
                        Case ModMain.UndrainedAnalysisSelected.PHI_ZERO

                            FiU = 0
                            su = MySoils(iz).Su / (fsu * gStemp)
                        Case ModMain.UndrainedAnalysisSelected.KEEP_CL_SR_MENTION_UNDRAINED
                            If MySoils(iz).IsUndrained = True Then
                                su = MySoils(iz).Su / (fsu * gStemp)
                                FiU = 0
                            Else
                                su = su / fcu
                            End If
                        Case ModMain.UndrainedAnalysisSelected.USER_CINI_IGNORE_PHI_RED_FIU
                            FiU = Math.Atan(Math.Tan(Soils(iz).FRu * Math.PI / 180) / fsu)
                            su = MySoils(iz).Su / (fsu * gStemp)

                    End Select
                Else
                    su = su / fcu
                End If
                MyW.SpRI(ii).Fr(kk) = FiU
                MyW.SpRI(ii).c(kk) = su
                MyW.SpRI(ii).SoilIndex(kk) = iz
                MyW.SpRI(ii).gT(kk) = MySoils(iz).gt / gStemp
                MyW.SpRI(ii).gD(kk) = MySoils(iz).gd / gStemp
                MyW.SpRI(ii).e50(kk) = MySoils(iz).e50 / 100
                MyW.SpRI(ii).k(kk) = MySoils(iz).kReese / gStemp * kTemp
                MyW.SpRI(ii).Ko(kk) = Bw.MyLayers(jj).Ko
                MyW.SpRI(ii).Kx(kk) = MySoils(iz).Kz

            Next

            DS.LayerLines(0).GenerateEquivalentBoringAtX(0, Xr, DS, Bw, MySoils, P3)
            Dim LayJ As Integer = Bw.LayerIndexAtEL(MyW.RES.EL(ii))
            If LayJ < 0 Then LayJ = 1

            MyW.SpRI(ii).OCR(0) = Bw.MyLayers(LayJ).OCR

            MyW.SpRI(ii).fDM7 = MySoils(iz).f
            ' nPoissonI is set only here, from the last stage's right-side soil at this node.
            MyW.nPoissonI(ii) = MySoils(iz).v


        Next




        Dim KuZone As Integer
        Dim CheckR, CheckL As Integer
        ' The flags are set per stage after all strengths are in place, because the deactivation
        ' call at the end of each stage works on the springs already filled.
        For KuZone = 0 To nST Step 1
            ' The left ground is checked at its last surface point (upper bound) and the right
            ' ground at its first point (index 0).
            CheckR = MyST(KuZone).SurfaceL.GetUpperBound(0)
            CheckL = 0

            'ground water
            Dim EqWSurface, DredgedWaterLevelL As Double
            Dim EqWSurfaceExc, DredgedWaterLevel As Double

            ' The left springs test against Water.Z and the right springs against Water.Zexc. With
            ' a custom surface, the left level is read at the wall x and the right level at the
            ' right surface's first x.
            EqWSurface = MyST(KuZone).Water.Z
            EqWSurfaceExc = MyST(KuZone).Water.Zexc
            If MyST(KuZone).Water.UseCustomSurface Then
                EqWSurface = MyST(KuZone).Water.CustomSurface.Y_Surface(MyW.RES.x)
                EqWSurfaceExc = MyST(KuZone).Water.CustomSurface.Y_Surface(MyST(KuZone).SurfaceR(0).X)
            End If

            For ii = 0 To MyW.Nd Step 1


                If CheckActivationsB Then
                    If MyW.RES.EL(ii) < MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = True
                        MyW.SpLJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) > MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = False
                        MyW.SpLJ(ii).IsActive(KuZone) = False
                    End If
                    If MyW.RES.EL(ii) = MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = False
                        MyW.SpLJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) < MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = True
                        MyW.SpRJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) > MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = False
                        MyW.SpRJ(ii).IsActive(KuZone) = False
                    End If
                    If MyW.RES.EL(ii) = MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = False
                        MyW.SpRJ(ii).IsActive(KuZone) = True
                    End If
                End If

                ' The flag is cleared first, so a node exactly at the water level, or above it,
                ' ends up not submerged. Only nodes strictly below the level are marked.
                MyW.SpLI(ii).IsSubmerged(KuZone) = False
                MyW.SpLJ(ii).IsSubmerged(KuZone) = False
                If MyW.RES.EL(ii) < EqWSurface Then
                    MyW.SpLI(ii).IsSubmerged(KuZone) = True
                    MyW.SpLJ(ii).IsSubmerged(KuZone) = True
                End If

                MyW.SpRI(ii).IsSubmerged(KuZone) = False
                MyW.SpRJ(ii).IsSubmerged(KuZone) = False
                If MyW.RES.EL(ii) < EqWSurfaceExc Then
                    MyW.SpRI(ii).IsSubmerged(KuZone) = True
                    MyW.SpRJ(ii).IsSubmerged(KuZone) = True
                End If
            Next
            ' Any exception from the deactivation step is caught and ignored, so the remaining
            ' stages are still processed with the flags set above.
            Try
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(KuZone, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Starts every stage from a fresh copy of MyB1 adjusted by the soil zones for that stage. The
    ''' left side uses the wall's X and the right side uses the first point of the stage's right
    ''' surface. Each adjusted boring goes to the side-specific spring setters together with the Su
    ''' profiles. The routine then applies the same activation and submergence rules as the first
    ''' routine.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengths_BASE_WithSoilZones(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode,
                                                             ByRef DS As MOD_DesignSection.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallResults.WallInstance, ByRef Soils As List(Of MODsoils.Soil), ByRef SUPROFS As List(Of MOD_SuProfile.SuProfile))

        Dim KuZone As Integer


        Dim CheckR, CheckL As Integer
        Dim ii As Integer


        Dim nST As Integer = MyST.Count - 1
        Dim Bw As New MOD_BoringClass.Boring(False, False)
        MyB1.CopyTo(Bw, False, False)
        Dim gStemp As Double
        Dim kTemp As Double
        Dim IsUndrSt As Integer

        MOD_SoilZone.SoilZone.AdjustBoringForZones(Bw, 0, Winst.X, MySoils, DS.SoilZones)

        ' The same unit factors as the first routine are computed here, but the side setters below
        ' do not receive them as arguments.
        gStemp = 1 / DS.ProjectInfo.ConvC
        kTemp = (DS.ProjectInfo.ConvLD ^ 2)


        'left side
        For KuZone = 0 To nST Step 1
            ' Recopying before each adjustment makes every stage start from the unadjusted boring,
            ' so one stage's zone edits never stack onto the next.
            MyB1.CopyTo(Bw, False, False)
            MOD_SoilZone.SoilZone.AdjustBoringForZones(Bw, KuZone, Winst.X, MySoils, DS.SoilZones)
            Bw.Nlayers()
            SetLeftSideSprings(Bw, KuZone, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
        Next

        'right side to the nearest to the wall top layer
        For KuZone = 0 To nST Step 1
            MyB1.CopyTo(Bw, False, False)
            ' The right side is adjusted at the right surface's first x for that stage, which can
            ' differ from the wall X used for the left side.
            MOD_SoilZone.SoilZone.AdjustBoringForZones(Bw, KuZone, MyST(KuZone).SurfaceR(0).X, MySoils, DS.SoilZones)
            SetRightSideSprings(Bw, KuZone, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
        Next

        For KuZone = 0 To nST Step 1
            CheckR = MyST(KuZone).SurfaceL.GetUpperBound(0)
            CheckL = 0

            'ground water
            Dim EqWSurface, DredgedWaterLevelL As Double
            Dim EqWSurfaceExc, DredgedWaterLevel As Double

            EqWSurface = MyST(KuZone).Water.Z
            EqWSurfaceExc = MyST(KuZone).Water.Zexc
            If MyST(KuZone).Water.UseCustomSurface Then
                EqWSurface = MyST(KuZone).Water.CustomSurface.Y_Surface(MyW.RES.x)
                EqWSurfaceExc = MyST(KuZone).Water.CustomSurface.Y_Surface(MyST(KuZone).SurfaceR(0).X)
            End If
            For ii = 0 To MyW.Nd Step 1

                If CheckActivationsB Then
                    If MyW.RES.EL(ii) < MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = True
                        MyW.SpLJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) > MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = False
                        MyW.SpLJ(ii).IsActive(KuZone) = False
                    End If
                    If MyW.RES.EL(ii) = MyST(KuZone).SurfaceL(CheckR).Y Then
                        MyW.SpLI(ii).IsActive(KuZone) = False
                        MyW.SpLJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) < MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = True
                        MyW.SpRJ(ii).IsActive(KuZone) = True
                    End If
                    If MyW.RES.EL(ii) > MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = False
                        MyW.SpRJ(ii).IsActive(KuZone) = False
                    End If
                    If MyW.RES.EL(ii) = MyST(KuZone).SurfaceR(CheckL).Y Then
                        MyW.SpRI(ii).IsActive(KuZone) = False
                        MyW.SpRJ(ii).IsActive(KuZone) = True
                    End If
                End If

                MyW.SpLI(ii).IsSubmerged(KuZone) = False
                MyW.SpLJ(ii).IsSubmerged(KuZone) = False
                If MyW.RES.EL(ii) < EqWSurface Then
                    MyW.SpLI(ii).IsSubmerged(KuZone) = True
                    MyW.SpLJ(ii).IsSubmerged(KuZone) = True
                End If

                MyW.SpRI(ii).IsSubmerged(KuZone) = False
                MyW.SpRJ(ii).IsSubmerged(KuZone) = False
                If MyW.RES.EL(ii) < EqWSurfaceExc Then
                    MyW.SpRI(ii).IsSubmerged(KuZone) = True
                    MyW.SpRJ(ii).IsSubmerged(KuZone) = True
                End If
            Next
            Try
                ' The Count check also guards the WallElements(0) access against an empty list.
                ' Any exception is still swallowed.
                If DS.WallElements IsNot Nothing AndAlso DS.WallElements.Count > 0 Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(KuZone, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub


End Module
