' Works out stage-by-stage strengths for a deep wall's soil springs from SPT records, CPT logs and
' clay rules that tie Su to vertical stress, and routes standard spring property setup. The SPT
' and CPT routines turn a node elevation into a depth below a ground level, then overwrite that
' spring's friction, cohesion, OCR or Ko for stage index MyN. The CPT path walks every node and
' its four springs: SpLI and SpLJ read stresses from SvL, and SpRI and SpRJ read them from SvR.
' Most strength steps check the spring's SoilType(MyN) or IsActive(MyN), so the values set by
' SetUp_SoilSpringSoilTypes and RecheckSoilSpringAct decide which springs those steps change.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_ANEpile
Imports HelixPile.MOD_ImportCPT
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_SuProfile
Imports HelixPile.MOD_WallObjectDeep

Partial Module MOD_DeepCalculator

    Partial Class DeepCalculatorSimple


        ''' <summary>
        ''' Updates one spring at stage MyN from an SPT record, in three independent blocks, each
        ''' switched on by a flag in SL_EQ. Depth is measured from the record's TopEL, so a TopEL of
        ''' 100 and a node at 92 give a depth of 8. The blocks run in order, and each reads what the
        ''' one before it may have written into the spring.
        ''' </summary>
        Public Shared Sub Setup_SoilSpringStrengthSPT(ByRef MyEL As Double, ByRef MySP As MOD_SoilSpringDeepEX.SoilSpring, ByRef MySPT As MOD_SPT.SPT_Record, ByRef MyN As Integer, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef tempUserCode As General_SoilCode, ByRef MySVE As Double, ByRef IsRAD As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySVEcurrent As Double, ByVal AnalysisMethodTyp As Integer)

            Dim YgroundInit As Double = MySPT.TopEL
            Dim ydepth As Double = YgroundInit - MyEL

            ' Runs only when a friction equation is selected, meaning the value is greater than
            ' zero. The new friction replaces MySP.Fr(MyN), and SetFrictionAtElevation also
            ' returns SPT_N through a ByRef argument.
            If SL_EQ.SoilFrictionSPT_Equation > 0 Then
                Dim tempSoil1 As New MODsoils.Soil(False)
                tempSoil1.SoilType = MySP.SoilType(MyN)
                tempSoil1.Fr = MySP.Fr(MyN)
                Dim Tempres As New MOD_XmlResults.MyXML_Result
                Dim ResA As Double
                Dim ResB As Double
                Dim SPT_N As Double
                MySP.Fr(MyN) = MySPT.SetFrictionAtElevation(ydepth, tempSoil1, MySVE, tempUserCode,
                                                            SL_EQ.SoilFrictionSPT_Equation, IsRAD, MyI, Tempres, ResA, ResB, SPT_N, AnalysisMethodTyp)
                ' This call must come after the friction call, because it uses the SPT_N value
                ' that call produced. Its output goes into the local tempSoil1, not into the
                ' spring.
                MOD_SPT.SPT_Record.SetEffectiveCohesionMudstonesEtc(tempSoil1, SPT_N, MyI, tempUserCode,
                                                                tempSoil1.c)
            End If


            ' Su is estimated only for soil type 1 springs whose friction is exactly zero. That
            ' friction is read after the block above, so a friction value just set from SPT stops
            ' this block from running.
            If SL_EQ.EstimateSu_FromSPT Then
                If MySP.SoilType(MyN) = 1 Then
                    If MySP.Fr(MyN) = 0.0# Then
                        Dim tempSoil1 As New MODsoils.Soil(False)
                        tempSoil1.SoilType = MySP.SoilType(MyN)
                        tempSoil1.Fr = MySP.Fr(MyN)
                        tempSoil1.c = MySP.c(MyN)
                        Dim Tempres As New MOD_XmlResults.MyXML_Result
                        ' The estimated undrained strength is stored in the spring's cohesion
                        ' slot, c(MyN).
                        MySP.c(MyN) = MySPT.SetUndrainedStrengthAtElevation(ydepth, tempSoil1, MySVE, tempUserCode, Tempres, MyI)
                    End If
                End If
            End If


            ' This applies to soil types 0, 2 and 3 only. OCR is written first and Ko is then
            ' derived from that new OCR and the spring's friction, so the two lines cannot swap
            ' places.
            If SL_EQ.EstimateKoOCR_FromSPT Then
                If MySP.SoilType(MyN) = 0 Or MySP.SoilType(MyN) = 3 Or MySP.SoilType(MyN) = 2 Then
                    Dim tempSoil1 As New MODsoils.Soil(False)
                    tempSoil1.SoilType = MySP.SoilType(MyN)
                    tempSoil1.Fr = MySP.Fr(MyN)
                    tempSoil1.c = MySP.c(MyN)
                    tempSoil1.OCR = MySP.OCR(MyN)
                    ' SVEmaxx goes in as zero and is passed by reference. Whatever
                    ' SetOCRatElevation puts in it is not used here.
                    Dim SVEmaxx As Double
                    Dim Tempres1 As New MOD_XmlResults.MyXML_Result
                    MySP.OCR(MyN) = MySPT.SetOCRatElevation(ydepth, tempSoil1, MySVE, SVEmaxx, MySVEcurrent, MyI)
                    MySP.Ko(MyN) = MODsoils.Ko_MayneKullhawy_1982_Sands(MySP.OCR(MyN), tempSoil1.Fr, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing unless the design section's CPT index points inside the CPT list. A list of
        ''' 3 logs accepts indices 0 to 2, and a negative index skips the update.
        ''' </summary>
        Public Shared Sub Setup_SoilSpringStrengthsCPT(ByRef MyW As MOD_WallResults.WallResults, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean,
                                               ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection,
                                               ByRef UserSoilCode1 As General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MyN As Integer,
                                               ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As MOD_StageClass.Stage,
                                               ByRef Borings As List(Of MOD_BoringClass.Boring))

            If DS.CPTindex >= 0 AndAlso MyCPT IsNot Nothing AndAlso DS.CPTindex <= MyCPT.Count - 1 Then
                ' The ground level for CPT depths comes from layer entry 1 of the design section's
                ' boring. It is not taken from the CPT log itself.
                Dim YgroundInit As Double = Borings(DS.BoringIndex).MyLayers(1).EL

                SetUp_SoilSpringStrengthsCPTbase(MyW, MyCPT(DS.CPTindex), SL_EQ, IsRad,
                               MyI, UserSoilCode1, MyN, YgroundInit, MySoils, MyST)
            End If
        End Sub

        ''' <summary>
        ''' Loops over each node elevation in RES.EL and updates every spring at that node that is
        ''' active at stage MyN. Column 0 of SvL or SvR goes in as MySVE, and column MyN goes in as
        ''' the current stress for the stage.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStrengthsCPTbase(ByRef MyW As MOD_WallResults.WallResults, ByRef MyCPT As CPTlog, ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef IsRad As Boolean,
                                               ByRef MyI As MODprojectInfo.ProjectInformation,
                                               ByRef tempUserCode As General_SoilCode, ByRef MyN As Integer,
                                               ByRef YgroundInit As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef MYST As MOD_StageClass.Stage)

            For j = 0 To MyW.RES.EL.GetUpperBound(0)

                If MyW.SpLI(j).IsActive(MyN) = True Then
                    Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(j), MyW.SpLI(j), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(j, 0), IsRad, MyI, MyW.SvL(j, MyN), MySoils, MYST)

                End If
                If MyW.SpLJ(j).IsActive(MyN) = True Then
                    Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(j), MyW.SpLJ(j), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvL(j, 0), IsRad, MyI, MyW.SvL(j, MyN), MySoils, MYST)

                End If
                If MyW.SpRI(j).IsActive(MyN) = True Then
                    Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(j), MyW.SpRI(j), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(j, 0), IsRad, MyI, MyW.SvR(j, MyN), MySoils, MYST)

                End If

                If MyW.SpRJ(j).IsActive(MyN) = True Then
                    Setup_SoilSpringStrengthCPT(YgroundInit, MyW.RES.EL(j), MyW.SpRJ(j), MyCPT, MyN, SL_EQ, tempUserCode, MyW.SvR(j, 0), IsRad, MyI, MyW.SvR(j, MyN), MySoils, MYST)

                End If

            Next j

        End Sub

        ''' <summary>
        ''' Updates one spring from the CPT sample at its depth. A spring is left as it is when no
        ''' sample index is found or when the sample's SBTn is below 1.
        ''' </summary>
        Public Shared Sub Setup_SoilSpringStrengthCPT(ByRef YgroundInit As Double, ByRef MyEL As Double, ByRef MySP As MOD_SoilSpringDeepEX.SoilSpring, ByRef MyCPT As CPTlog, ByRef MyN As Integer,
                                              ByRef SL_EQ As MOD_Soil_Equations.Soil_Equations, ByRef tempUserCode As General_SoilCode, ByRef MySVE As Double, ByRef IsRAD As Boolean,
                                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MySVEcurrent As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As MOD_StageClass.Stage)

            Dim ydepth As Double = YgroundInit - MyEL
            Dim Ind As Integer = MyCPT.FindIndexAtDepth(ydepth)
            If Ind >= 0 Then
                If MyCPT.Samples(Ind).SBTn >= 1 Then
                    Dim tempSoil1 As New MODsoils.Soil(False)
                    ' The spring's soil is copied into a temporary object, so CPT adjustments
                    ' never change the shared entry in MySoils.
                    MySoils(MySP.SoilIndex(MyN)).CopyTo(tempSoil1, False, False)
                    tempSoil1.Fr = MySP.Fr(MyN)

                    ' When IsRAD is False, the spring's friction is converted to degrees for
                    ' AdjustSoilAtDepth and converted back afterwards. The spring therefore keeps
                    ' the same unit it started with.
                    If IsRAD = False Then
                        tempSoil1.Fr *= (180.0# / Math.PI)

                    End If

                    tempSoil1.c = MySP.c(MyN)
                    ' Su is seeded from the spring's cohesion, because this code keeps undrained
                    ' strength in c for clay springs.
                    tempSoil1.Su = MySP.c(MyN)

                    MyCPT.AdjustSoilAtDepth(tempSoil1, ydepth, MyI, IsRAD, SL_EQ.EstimateE_FromSPT, SL_EQ.EstimateKoOCR_FromSPT)

                    MySP.Fr(MyN) = tempSoil1.Fr

                    If IsRAD = False Then
                        MySP.Fr(MyN) = MySP.Fr(MyN) * (Math.PI / 180.0#)

                    End If

                    ' Applies the friction factor to tan(phi), and skips factors of 1 or of zero
                    ' and below. For example, 30 degrees gives tan 0.577; dividing by 1.25 gives
                    ' 0.462, which is about 24.8 degrees. Math.Tan works in radians, so the spring
                    ' value is expected to be in radians at this point.
                    If tempUserCode.S(0).F_Fr <> 1.0# And tempUserCode.S(0).F_Fr > 0.0# Then
                        Dim FrRad As Double = MySP.Fr(MyN)
                        Dim FrConv As Double = 1.0#
                        MySP.Fr(MyN) = Math.Atan(Math.Tan(FrRad) / tempUserCode.S(0).F_Fr) * FrConv
                    End If

                    ' For soil type 1 in a stage with UndrainedAnalysis above zero, friction is
                    ' cleared and cohesion is set to the CPT-derived Su. The factor is then
                    ' applied, so a Su of 70 with F_Su of 1.4 becomes 50.
                    If tempSoil1.SoilType = 1 Then
                        If MyST.UndrainedAnalysis > 0 Then
                            MySP.Fr(MyN) = 0.0#
                            MySP.c(MyN) = tempSoil1.Su
                        End If
                        If tempUserCode.S(0).F_Su <> 1.0# Then
                            MySP.c(MyN) *= 1.0# / tempUserCode.S(0).F_Su
                        End If
                    Else
                        ' All other soil types have their cohesion divided by F_C instead of F_Su.
                        If tempUserCode.S(0).F_C <> 1.0# Then
                            MySP.c(MyN) *= 1.0# / tempUserCode.S(0).F_C
                        End If
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Copies each spring's soil type from MySoils, using that spring's soil index, for stage
        ''' indices 0 through nST inclusive. nST must therefore be the last stage index, not the
        ''' number of stages. All four spring arrays are indexed with SpLI's upper bound.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringSoilTypes(ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil), ByRef nST As Integer)
            For ST As Integer = 0 To nST
                For j = 0 To MyW.SpLI.GetUpperBound(0)
                    MyW.SpLI(j).SoilType(ST) = MySoils(MyW.SpLI(j).SoilIndex(ST)).SoilType
                    MyW.SpLJ(j).SoilType(ST) = MySoils(MyW.SpLJ(j).SoilIndex(ST)).SoilType
                    MyW.SpRI(j).SoilType(ST) = MySoils(MyW.SpRI(j).SoilIndex(ST)).SoilType
                    MyW.SpRJ(j).SoilType(ST) = MySoils(MyW.SpRJ(j).SoilIndex(ST)).SoilType
                Next j
            Next ST
        End Sub

        ''' <summary>
        ''' Re-runs the activation check for every stage, passing each stage's position as its
        ''' index.
        ''' </summary>
        Public Shared Sub RecheckSoilSpringAct(ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage))

            For I = 0 To MyST.Count - 1
                RecheckSoilSpringAct(MyW, MyST(I), I)
            Next I

        End Sub

        ''' <summary>
        ''' Can only switch springs on, never off. Springs already active stay active even if they
        ''' sit above the surface.
        ''' </summary>
        Public Shared Sub RecheckSoilSpringAct(ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyN As Integer)

            ' With On Error Resume Next, a statement that fails is skipped and the loops carry on,
            ' so a spring may stay inactive with no error raised.
            On Error Resume Next
            '9.	Activate springs for all active not checked springs above excavation
            Dim VectorGY As Double = MOD_SVE.Y_SurfaceNoWalls(MyW.RES.x, MyST)
            ' Left and right springs compare against the same surface level, since
            ' VectorGY_initial is a copy of VectorGY.
            Dim VectorGY_initial As Double = VectorGY

            For j = 0 To MyW.SpLI.GetUpperBound(0)
                ' Uses a strict comparison, so with a surface at 95 a node at 94 is activated and
                ' a node at exactly 95 is not.
                If MyW.RES.EL(j) < VectorGY Then
                    MyW.SpLI(j).IsActive(MyN) = True
                End If
            Next
            For j = 0 To MyW.SpLJ.GetUpperBound(0)
                If MyW.RES.EL(j) < VectorGY Then
                    MyW.SpLJ(j).IsActive(MyN) = True
                End If
            Next
            For j = 0 To MyW.SpRI.GetUpperBound(0)
                If MyW.RES.EL(j) < VectorGY_initial Then
                    MyW.SpRI(j).IsActive(MyN) = True
                End If
            Next
            For j = 0 To MyW.SpRJ.GetUpperBound(0)
                If MyW.RES.EL(j) < VectorGY_initial Then
                    MyW.SpRJ(j).IsActive(MyN) = True
                End If
            Next
        End Sub


        ''' <summary>
        ''' Stages with UndrainedAnalysis equal to 3 are skipped. When OptUpdateSu is False, every
        ''' stage reads vertical stresses from the fixed column MyNo; when it is True, each stage
        ''' reads its own column i.
        ''' </summary>
        Public Shared Sub SetUp_SuSVE_ClayStrengthsAllStages(ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil),
                                         ByRef MyST As List(Of MOD_StageClass.Stage), ByRef UserSoilCode1 As General_SoilCode, ByRef OptUpdateSu As Boolean,
                                         ByRef MyI As MODprojectInfo.ProjectInformation)


            If OptUpdateSu = False Then
                For i = 0 To MyST.Count - 1
                    If MyST(i).UndrainedAnalysis <> 3 Then
                        SetUp_SuSVE_ClayStrengths(i, MyNo, MyW, MySoils,
                                            MyST(i), UserSoilCode1, MyI)
                    End If
                Next i

            Else
                For i = 0 To MyST.Count - 1
                    If MyST(i).UndrainedAnalysis <> 3 Then
                        SetUp_SuSVE_ClayStrengths(i, i, MyW, MySoils,
                                            MyST(i), UserSoilCode1, MyI)
                    End If
                Next i
            End If

        End Sub


        ''' <summary>
        ''' Chooses the Su factor. With a single soil code, the factor comes from the global
        ''' SoilCodes entry at the stage's index and case; with multiple codes, it comes from case 0
        ''' of UserSoilCode1; with neither, it is 1.
        ''' </summary>
        Public Shared Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil),
                                        ByRef MyST As MOD_StageClass.Stage, ByRef UserSoilCode1 As General_SoilCode, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim LocF_Su As Double
            If MyST.SoilCode_Use = True And MyST.UseMultipleCodes = False Then
                LocF_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
            Else
                If MyST.UseMultipleCodes = True Then
                    LocF_Su = UserSoilCode1.S(0).F_Su
                Else
                    LocF_Su = 1.0#
                End If
            End If
            SetUp_SuSVE_ClayStrengths(MyN, MyNo, MyW, MySoils,
                                        MyST, LocF_Su, MyI)

        End Sub

        ''' <summary>
        ''' Exits early when the stage has UndrainedAnalysis 0, or when no soil from index 1 upward
        ''' is type 1 with UseClaySVEslope set. Soil index 0 is never checked.
        ''' </summary>
        Public Shared Sub SetUp_SuSVE_ClayStrengths(ByRef MyN As Integer, ByRef MyNo As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MySoils As List(Of MODsoils.Soil),
                                        ByRef MyST As MOD_StageClass.Stage, ByRef LF_Su As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            If MyST.UndrainedAnalysis = 0 Then Exit Sub

            Dim UseCheck As Boolean = False
            For i = 1 To MySoils.Count - 1
                If MySoils(i).SoilType = 1 And MySoils(i).UseClaySVEslope = True Then
                    UseCheck = True
                    Exit For
                End If
            Next i

            If UseCheck = False Then Exit Sub

            ' These per-node arrays record the SpLJ Su, its vertical stress and its elevation for
            ' each node.
            Dim SU_END(MyW.RES.EL.GetUpperBound(0)) As Double
            Dim SVE_END(MyW.RES.EL.GetUpperBound(0)) As Double
            Dim EL_END(MyW.RES.EL.GetUpperBound(0)) As Double

            For i = 0 To MyW.RES.EL.GetUpperBound(0)



                ' Left springs take their stress from SvL and right springs from SvR, in column
                ' MyNo. The result is written into stage slot MyN.
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpLI(i), MyN, LF_Su,
                                              MyW.SvL(i, MyNo), MySoils, MyST, MyI)
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpLJ(i), MyN, LF_Su,
                                               MyW.SvL(i, MyNo), MySoils, MyST, MyI)

                ' This is read after SpLJ has been updated, so it holds that spring's new Su at
                ' the node.
                SU_END(i) = MyW.SpLJ(i).c(MyN)
                SVE_END(i) = MyW.SvL(i, MyNo)
                EL_END(i) = MyW.RES.EL(i)

                SetUpClaySoilSpringC_ForSuSVE(MyW.SpRI(i), MyN, LF_Su,
                                              MyW.SvR(i, MyNo), MySoils, MyST, MyI)
                SetUpClaySoilSpringC_ForSuSVE(MyW.SpRJ(i), MyN, LF_Su,
                                               MyW.SvR(i, MyNo), MySoils, MyST, MyI)
            Next i

        End Sub

        ''' <summary>
        ''' Sets a clay spring's cohesion to a starting Su plus a slope times the vertical stress,
        ''' divided by the strength factor. The final Su caps the result from above and zero caps it
        ''' from below. Springs that are inactive, not type 1, have no slope, or are drained in an
        ''' UndrainedAnalysis 2 stage are left unchanged.
        ''' </summary>
        Public Shared Sub SetUpClaySoilSpringC_ForSuSVE(ByRef S As MOD_SoilSpringDeepEX.SoilSpring, ByRef MyN As Integer, ByRef LF_Su As Double,
                                              ByRef SVE_0 As Double, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyST As MOD_StageClass.Stage, ByRef MyI As MODprojectInfo.ProjectInformation)

            If S.IsActive(MyN) = False Then Exit Sub
            If MySoils(S.SoilIndex(MyN)).SoilType <> 1 Then Exit Sub
            If MySoils(S.SoilIndex(MyN)).UseClaySVEslope = False Then Exit Sub
            If MyST.UndrainedAnalysis = 2 AndAlso MySoils(S.SoilIndex(MyN)).IsDrained = True Then Exit Sub 'drained condition for unload stage

            Dim LF_Su_Soil As Double = LF_Su
            ' Soils not marked UseInVariation ignore the stage factor and use 1.
            If MySoils(S.SoilIndex(MyN)).UseInVariation = False Then LF_Su_Soil = 1.0#


            Dim LF_Su_SVEstart As Double = MySoils(S.SoilIndex(MyN)).SuStart / LF_Su
            Dim LF_Su_Final As Double = MySoils(S.SoilIndex(MyN)).Su / LF_Su_Soil

            ' Worked example: SuStart 20, ConvC 1, slope 0.25 and SVE_0 100, with a factor of 1,
            ' give 20 + 25 = 45.
            S.c(MyN) = (MySoils(S.SoilIndex(MyN)).SuStart * MyI.ConvC + MySoils(S.SoilIndex(MyN)).fClaySVEslope * SVE_0) / LF_Su_Soil
            ' The result is capped at the soil's final Su over the same factor. In the example
            ' above, a final Su of 40 caps 45 down to 40.
            S.c(MyN) = Math.Min(S.c(MyN), LF_Su_Final * MyI.ConvC)
            ' The lower clamp stops a negative slope combined with a large stress from producing
            ' negative cohesion.
            S.c(MyN) = Math.Max(S.c(MyN), 0.0#)


        End Sub


        ''' <summary>
        ''' Picks one of four setup routines: borehole layers or custom layer lines, each with or
        ''' without soil zones. This overload passes UserSoilCode1 together with the 3D project's
        ''' soils and Su profiles to the zone-free borehole routine. The zone routines do not
        ''' receive them.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardProperties(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage),
                                            ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean,
                                            ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep,
                                            ByRef UserSoilCode1 As General_SoilCode)


            If UseCustomLineMode = False Then

                ' The scratch log line is written only when a scratch writer was supplied. Nothing
                ' else depends on it.
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.0.A: Soil spring standard properties for wall " & Windex & " defined from borehole " & MyB.Name)

                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStandardProp_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, P3.Soils, P3.SuProfiles)
                Else
                    SetUp_SoilSpringStandardProp_BASE_WithZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex)
                End If

            Else

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.0.B: Soil spring standard properties for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)

                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStandardPropCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3)
                Else
                    SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst, P3)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Same dispatch as the overload above, but without a user soil code. Its zone-free
        ''' borehole call goes to the BASE overload that takes Windex and Winst, not to the one that
        ''' takes the project's soils.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardProperties(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage),
                                            ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean,
                                            ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As Project3D_Deep)


            If UseCustomLineMode = False Then

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.0.A: Soil spring standard properties for wall " & Windex & " defined from borehole " & MyB.Name)

                If DS.SoilZones.Count = 0 Then
                    ' This call takes the wall index and instance, unlike the other overload's
                    ' call, which passes project soils and Su profiles.
                    SetUp_SoilSpringStandardProp_BASE(MyB, MyW, MyST, MyGWT, MySoils, DS, CheckActivationsB, Windex, Winst)
                Else
                    SetUp_SoilSpringStandardProp_BASE_WithZones(MyB, MyW, MyST, MyGWT, MySoils, DS,
                                          CheckActivationsB, Windex)
                End If

            Else

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("10.0.B: Soil spring standard properties for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.RES.x)

                If DS.SoilZones.Count = 0 Then
                    SetUp_SoilSpringStandardPropCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, DS,
                                    CheckActivationsB, Windex, Winst, P3)
                Else
                    SetUp_SoilSpringStandardPropCustomLayerLines_WitZones(MyB, MyW, MyST, MyGWT, MySoils, DS,
                                    CheckActivationsB, Windex, Winst, P3)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Sets properties stage by stage, doing the left-side springs before the right-side
        ''' springs at each stage. An empty stage list gives a MaxStage of -1, so nothing runs.
        ''' </summary>
        Public Shared Sub SetUp_SoilSpringStandardProp_BASE(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage),
                                            ByRef MyGWT As MODwater.GroundWater, ByRef MySoils As List(Of MODsoils.Soil), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection,
                                            ByRef CheckActivationsB As Boolean, ByRef Soils As List(Of MODsoils.Soil), ByRef SUPROFS As List(Of MOD_SuProfile.SuProfile))


            Dim nn = MyB.Nlayers
            Dim MaxStage As Integer = MyST.Count - 1

            Dim MyConvF As Double = 1.0# / DS.ProjectInfo.ConvC
            Dim MyConvL_square = DS.ProjectInfo.ConvLD ^ 2


            For strindex = 0 To MaxStage

                ' The user soil code, project soils and Su profiles are passed on to both sides
                ' unchanged.
                SetLeftSideSprings(MyB, strindex, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)
                SetRightSideSprings(MyB, strindex, MyW, MySoils, MyST, UserSoilCode1, DS, Soils, SUPROFS)

            Next strindex

        End Sub


    End Class


End Module
