' Finds the soil strength that applies at a point of a stage, and converts decimal separators and
' coordinate text. SoilAt_XYZ_BASE checks the point against the stage surface and picks a boring
' layer by its elevations. It then clones that layer's soil, chooses drained or Su values from the
' stage's UndrainedAnalysis, and can adjust Su from Project3D.SuProfiles. Next it divides by
' factors from the module-level SoilCodes table or from a caller-supplied code, and finally it can
' switch angles to radians. The other routines report layer or soil indices, read the Push flags
' and scale load drawings.
Imports DeepEx
Imports DeepEx.Utilities
Imports HelixPile.deepFEMProject
Imports HelixPile.PileSupport
Imports DeepEx.Soils

Partial Module ModMain


#Region "Draw"

#End Region

    ''' <summary>
    ''' Returns InitialVal unless NewVal differs and the user answers Yes in a modal Yes/No box. The
    ''' test is exact equality, so 10 against 10.0000001 still prompts, while 10 against 10 returns
    ''' 10 at once with no dialog.
    ''' </summary>
    Function TEXT_ReturnParameterWhenDifferent(ByRef InitialVal As Double, ByRef NewVal As Double, ByRef PARAM As String, ByRef UnitS As String) As Double

        ' The initial value is the default result, so both the early exit and a No answer keep it.
        TEXT_ReturnParameterWhenDifferent = InitialVal

        If NewVal = InitialVal Then Exit Function

        Dim YesNo As Integer
        Dim S As String
        Dim S2 As String

        S2 = MyProgName & ": Warning"
        ' The message shows both values with the unit text, then asks about the new one.
        S = "Initial value for " & PARAM & "= " & InitialVal & " " & UnitS & vbCrLf
        S = S & "New value for " & PARAM & "= " & NewVal & " " & UnitS & vbCrLf
        S = S & "Would you like to use the new value for " & PARAM & "?"
        YesNo = MsgBox(S, vbYesNo, S2)
        If YesNo = vbYes Then TEXT_ReturnParameterWhenDifferent = NewVal

    End Function

    ''' <summary>
    ''' Returns the soil at (X, Z) for stage MyN of design section DS. A point above the stage
    ''' surface returns a blank soil whose c, FR, gd and gt are zero, with no factoring or radian
    ''' conversion. A point in the soil goes through these steps in order: layer lookup, strength
    ''' selection, optional Su profile adjustment, code-factor division and optional conversion to
    ''' radians. The factors come either from the stage's entry in SoilCodes or from tempUserCode.
    ''' </summary>
    Public Function SoilAt_XYZ_BASE(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef UseSoilNailMassB As Boolean) As MODsoils.Soil
        Dim L As Integer
        Dim counter As Integer
        Dim YsoilLayer As Double
        ' This blank soil is the result for any point above the surface.
        SoilAt_XYZ_BASE = New MODsoils.Soil(False)
        SoilAt_XYZ_BASE.c = 0
        SoilAt_XYZ_BASE.FR = 0
        SoilAt_XYZ_BASE.gd = 0
        SoilAt_XYZ_BASE.gt = 0
        SoilAt_XYZ_BASE.c = 0

        ' Z equal to the surface counts as inside the soil, because only a point strictly above it
        ' exits.
        YsoilLayer = MOD_SVE.Y_SurfaceGeneral(MyN, X, DS)
        If Z > YsoilLayer Then Exit Function

        ' Layer search: each layer whose EL is above Z overwrites L, so the last match wins. With
        ' EL(1..3) = 10, 5, 0 and Z = 3, counters 1 and 2 match and L = 2. If no EL is above Z, L
        ' stays 1.
        L = 1
        For counter = 1 To MyB.Nlayers
            If Z < MyB.EL(counter) Then L = counter
        Next
        ' Later edits apply to the object Clone returns; c, FR, Su and FRu are read back from the
        ' MySoils entry where a case needs them.
        SoilAt_XYZ_BASE = MySoils(MyB.MyLayers(L).LayerIndx).Clone(False, False)

        Dim F_C As Double
        Dim F_Su As Double
        Dim F_Fr As Double
        Dim F_PL As Double
        Dim F_Final As Double

        ' useSu is set only by the branches that put Su into c, and only those branches allow a
        ' profile adjustment.
        Dim useSu As Boolean = False
        ' Only soilCohesivePlastic soils are switched, and the switch follows stage MyN's analysis
        ' type. UndrainedByLayer switches only layers flagged IsUndrained. DrainedUndrained uses
        ' FRu and Su but leaves useSu False, so it gets no profile adjustment. Other soil types
        ' keep their cloned values.
        If MySoils(MyB.MyLayers(L).LayerIndx).SoilType = soilCohesivePlastic Then
            Select Case DS.Stages(MyN).UndrainedAnalysis
                Case UndrainedAnalysisType.DrainedOnly
                    SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(L).LayerIndx).c
                    SoilAt_XYZ_BASE.FR = MySoils(MyB.MyLayers(L).LayerIndx).FR
                Case UndrainedAnalysisType.UndrainedOnly
                    SoilAt_XYZ_BASE.FR = 0.0#
                    SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(L).LayerIndx).Su
                    useSu = True
                Case UndrainedAnalysisType.UndrainedByLayer
                    If MySoils(MyB.MyLayers(L).LayerIndx).IsUndrained = True Then
                        SoilAt_XYZ_BASE.FR = 0.0#
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(L).LayerIndx).Su
                        useSu = True
                    End If
                Case UndrainedAnalysisType.DrainedUndrained
                    SoilAt_XYZ_BASE.FR = MySoils(MyB.MyLayers(L).LayerIndx).FRu
                    SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(L).LayerIndx).Su
            End Select

            'read Su value from custom profile, if tags are associated and if the code is active
            If DS.SuProfileTags.Count > 0 Then
                ' The profile adjustment runs only when DS has Su profile tags and Su was actually
                ' placed in c.
                If useSu Then 'adjust strength only if no peak residual, either for undrained or other analysis.
                    AdjustForSoilSuProfiles(SoilAt_XYZ_BASE, MyB.MyLayers(L).LayerIndx, MyN, MyB, DS, Z, Project3D.SuProfiles)
                End If
            End If
        End If

        '***********************************************************************
        '**changes made on 10/10/2015 in order to include Snail's soil code effects
        '***********************************************************************

        Dim UseStageCode As Boolean = DS.Stages(0).UseMultipleCodes Or Not UseSlopeSearchCode
        ' Code factors are considered when stage 0 uses multiple codes or when the caller did not
        ' request the slope-search code.
        If UseStageCode Then
            ' The stage-code path needs the soil's UseInVariation, stage MyN's SoilCode_Use, and
            ' stage 0 not using multiple codes. Otherwise UseStageCode is cleared so the ElseIf
            ' path below can decide.
            If SoilAt_XYZ_BASE.UseInVariation And DS.Stages(MyN).SoilCode_Use And (Not DS.Stages(0).UseMultipleCodes) Then


                ' Every factor starts at 1, so any factor the branches below do not set leaves its
                ' value unchanged when divided.
                F_C = 1.0#
                F_Su = 1.0#
                F_Fr = 1.0#
                F_PL = 1.0#
                F_Final = 1.0#

                ' UseSoilNailMassB selects the NailM set for FR, c and Su. F_PL comes from the
                ' same field in both sets.
                If UseSoilNailMassB = False Then
                    F_Fr = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_Fr
                    F_C = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_C
                    F_Su = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_Su
                    F_PL = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_PL
                Else
                    F_Fr = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_FrNailM
                    F_C = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_CnailM
                    F_Su = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_SuNailM
                    F_PL = SoilCodes(DS.Stages(MyN).SoilCode_Index).S(DS.Stages(MyN).SoilCode_Case).F_PL
                End If
            Else
                UseStageCode = False
            End If
        End If

        ' Applies the stage-code factors. A cohesive soil takes its c divisor from stage 0's
        ' UndrainedAnalysis and reduces its own FRcv and FRpeak. Other soils use F_C and rebuild
        ' FRcv and FRpeak from FR.
        If UseStageCode Then
            If MySoils(MyB.MyLayers(L).LayerIndx).SoilType = soilCohesivePlastic Then
                ' This Select reads stage 0, while the strength selection above read stage MyN.
                ' Cases not listed, including DrainedUndrained, leave F_Final at 1 and c
                ' undivided.
                Select Case DS.Stages(0).UndrainedAnalysis

                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoils(MyB.MyLayers(L).LayerIndx).IsUndrained = True Then
                            F_Final = F_Su
                        End If

                End Select
                ' The angle is reduced through its tangent. Example: 30° with F_Fr = 1.25 gives
                ' tan 30° = 0.5774, divided by 1.25 is 0.4619, and atan of that is about 24.79°.
                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI

            Else
                F_Final = F_C
                ' For a non-cohesive soil, FRcv and FRpeak are replaced by the reduced FR, so
                ' their cloned values are discarded.
                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            End If

            ' FR is reduced only after FRcv and FRpeak, because the branch above reads the
            ' unreduced FR. Moving this line up would reduce those two values twice.
            SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            ' Example: c = 20 with F_Final = 1.5 gives c = 13.33.
            SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / F_Final
            ' PL is divided only in this stage-code path; the multiple-codes path below leaves it
            ' unchanged.
            SoilAt_XYZ_BASE.PL = SoilAt_XYZ_BASE.PL / F_PL
        ElseIf SoilAt_XYZ_BASE.UseInVariation And DS.Stages(0).UseMultipleCodes Then
            F_C = 1.0#
            F_Su = 1.0#
            F_Fr = 1.0#
            F_PL = 1.0#
            F_Final = 1.0#

            If UseSoilNailMassB = False Then
                F_Fr = tempUserCode.S(0).F_Fr
                F_C = tempUserCode.S(0).F_C
                F_Su = tempUserCode.S(0).F_Su
            Else
                F_Fr = tempUserCode.S(0).F_FrNailM
                F_C = tempUserCode.S(0).F_CnailM
                F_Su = tempUserCode.S(0).F_SuNailM
            End If

            ' Same c divisor choice and angle reduction as the stage-code path, again keyed to
            ' stage 0's analysis type.
            If MySoils(MyB.MyLayers(L).LayerIndx).SoilType = soilCohesivePlastic Then
                Select Case DS.Stages(0).UndrainedAnalysis

                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoils(MyB.MyLayers(L).LayerIndx).IsUndrained = True Then
                            F_Final = F_Su
                        End If

                End Select
                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI

            Else
                F_Final = F_C
                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            End If

            ' As in the stage-code path, FR is reduced last so the non-cohesive branch reads the
            ' unreduced value.
            SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / F_Final
        End If

        '********************************end edited on 10/10/2015************************************
        If UseRadians = True Then
            ' The conversion runs last so that all the tangent steps above work in degrees; the
            ' caller then gets FR, FRcv and FRpeak in radians.
            SoilAt_XYZ_BASE.FR *= Math.PI / 180.0#
            SoilAt_XYZ_BASE.FRcv *= Math.PI / 180.0#
            SoilAt_XYZ_BASE.FRpeak *= Math.PI / 180.0#
        End If

    End Function

    ''' <summary>
    ''' Overload that takes the Stage directly and uses Y_SurfaceNoWalls and MyLayerIndex. Su tags
    ''' come in as a list instead of from a design section. A point above the surface does not
    ''' return early: the factor steps below still run on the blank soil with L left at 0.
    ''' </summary>
    Public Function SoilAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef SuTags As List(Of String)) As MODsoils.Soil
        Dim L As Integer
        Dim counter As Integer
        Dim YsoilLayer As Double

        SoilAt_XYZ_BASE = New MODsoils.Soil(False)
        SoilAt_XYZ_BASE.c = 0
        SoilAt_XYZ_BASE.FR = 0
        SoilAt_XYZ_BASE.gd = 0
        SoilAt_XYZ_BASE.gt = 0

        YsoilLayer = MOD_SVE.Y_SurfaceNoWalls(MyN, X, MyST)
        ' Z equal to the surface counts as inside the soil.
        If Z <= YsoilLayer Then

            L = 1
            ' The search runs only when Z is below EL(1); otherwise L stays 1. The loop starts at
            ' 0, so EL(0) is tested as well.
            If Z < MyB.EL(1) Then
                For counter = 0 To MyB.Nlayers()
                    If Z < MyB.EL(counter) Then L = counter
                Next
            End If

            SoilAt_XYZ_BASE = MySoils(MyB.MyLayerIndex(L)).Clone(False, False)

            If MySoils(MyB.MyLayerIndex(L)).SoilType = soilCohesivePlastic Then 'keep resistance as is if no Phi value

                Dim useSu As Boolean = False
                ' This Select has no DrainedUndrained case, so such a stage keeps the cloned c and
                ' FR.
                Select Case MyST.UndrainedAnalysis
                    Case UndrainedAnalysisType.DrainedOnly
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayerIndex(L)).c
                        SoilAt_XYZ_BASE.FR = MySoils(MyB.MyLayerIndex(L)).FR
                    Case UndrainedAnalysisType.UndrainedOnly
                        SoilAt_XYZ_BASE.FR = 0.0#
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayerIndex(L)).Su
                        useSu = True
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoils(MyB.MyLayerIndex(L)).IsUndrained = True Then 'change to phi=0 and undrained strength
                            SoilAt_XYZ_BASE.FR = 0.0#
                            SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayerIndex(L)).Su
                            useSu = True
                        End If
                End Select

                'read Su value from custom profile, if tags are associated and if the code is active
                If Not SuTags Is Nothing Then
                    ' The Nothing test comes first in its own If, so Count is never read on a
                    ' missing list.
                    If SuTags.Count > 0 Then
                        If useSu Then 'adjust strength only if no peak residual, either for undrained or other analysis.
                            AdjustForSoilSuProfiles(SoilAt_XYZ_BASE, MyB.MyLayers(L).LayerIndx, MyN, MyB, SuTags, Z, Project3D.SuProfiles)
                        End If
                    End If
                End If

            End If
        End If

        Dim F_C As Double
        Dim F_Su As Double
        Dim F_Fr As Double
        Dim F_Final As Double

        Dim UseStageCode As Boolean = MyST.UseMultipleCodes Or Not UseSlopeSearchCode
        If UseStageCode Then
            ' This overload has no nail-mass option and no F_PL, so PL is never divided here.
            If SoilAt_XYZ_BASE.UseInVariation And MyST.SoilCode_Use And (Not MyST.UseMultipleCodes) Then


                F_C = 1.0#
                F_Su = 1.0#
                F_Fr = 1.0#
                F_Final = 1.0#
                'compute Strength reduction factors
                F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
            Else
                UseStageCode = False
            End If
        End If

        If UseStageCode Then
            If MySoils(MyB.MyLayerIndex(L)).SoilType = soilCohesivePlastic Then
                ' Unlike the first overload, the c divisor follows the stage passed in, the same
                ' stage used for strength selection.
                Select Case MyST.UndrainedAnalysis
                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoils(MyB.MyLayerIndex(L)).IsUndrained = True Then
                            F_Final = F_Su
                        End If
                End Select

                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI
            Else
                ' Non-cohesive soils rebuild FRcv and FRpeak from the unreduced FR before FR
                ' itself is reduced.
                F_Final = F_C
                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            End If

            SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / F_Final
        ElseIf SoilAt_XYZ_BASE.UseInVariation And MyST.UseMultipleCodes Then
            F_C = 1.0#
            F_Su = 1.0#
            F_Fr = 1.0#
            F_Final = 1.0#

            F_Fr = tempUserCode.S(0).F_Fr
            F_C = tempUserCode.S(0).F_C
            F_Su = tempUserCode.S(0).F_Su

            If MySoils(MyB.MyLayerIndex(L)).SoilType = soilCohesivePlastic Then
                Select Case MyST.UndrainedAnalysis
                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoils(MyB.MyLayerIndex(L)).IsUndrained = True Then
                            F_Final = F_Su
                        End If
                End Select

                SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI
            Else
                F_Final = F_C
            End If

            ' The shared final steps: FR is reduced through its tangent and c is divided by the
            ' chosen factor.
            SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / F_Final
        End If

        '********************************end edited on 10/10/2015************************************
        If UseRadians = True Then
            ' The conversion to radians comes after every degree-based step above.
            SoilAt_XYZ_BASE.FR *= Math.PI / 180.0#
            SoilAt_XYZ_BASE.FRcv *= Math.PI / 180.0#
            SoilAt_XYZ_BASE.FRpeak *= Math.PI / 180.0#
        End If

    End Function

    ''' <summary>
    ''' Applies a stage's strength selection and code factors to the given soil, with no position or
    ''' surface lookup and no Su profile adjustment. The result follows the same rules as the second
    ''' SoilAt_XYZ_BASE overload.
    ''' </summary>
    Public Function SoilAt_Stage(ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef MySoil As MODsoils.Soil) As MODsoils.Soil

        SoilAt_Stage = New MODsoils.Soil(False)
        SoilAt_Stage.c = 0
        SoilAt_Stage.FR = 0
        SoilAt_Stage.gd = 0
        SoilAt_Stage.gt = 0

        ' The result is MySoil's clone, and later edits go to that clone.
        SoilAt_Stage = MySoil.Clone(False, False)

        ' UndrainedByLayer switches to FR = 0 and c = Su only for soils flagged IsUndrained. A
        ' DrainedUndrained stage keeps the cloned values.
        If MySoil.SoilType = soilCohesivePlastic Then
            Select Case MyST.UndrainedAnalysis
                Case UndrainedAnalysisType.DrainedOnly
                    SoilAt_Stage.c = MySoil.c
                    SoilAt_Stage.FR = MySoil.FR
                Case UndrainedAnalysisType.UndrainedOnly
                    SoilAt_Stage.FR = 0.0#
                    SoilAt_Stage.c = MySoil.Su
                Case UndrainedAnalysisType.UndrainedByLayer
                    If MySoil.IsUndrained = True Then
                        SoilAt_Stage.FR = 0.0#
                        SoilAt_Stage.c = MySoil.Su
                    End If
            End Select
        End If

        Dim F_C As Double
        Dim F_Su As Double
        Dim F_Fr As Double
        Dim F_Final As Double

        Dim UseStageCode As Boolean = MyST.UseMultipleCodes Or Not UseSlopeSearchCode
        If UseStageCode Then  'use soil code if 1. stage code is used, 2. not using multocode reanalysis setting 

            If SoilAt_Stage.UseInVariation And MyST.SoilCode_Use And (Not MyST.UseMultipleCodes) Then

                F_C = 1.0#
                F_Su = 1.0#
                F_Fr = 1.0#
                F_Final = 1.0#
                'compute Strength reduction factors
                F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr
                F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C
                F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
            Else
                UseStageCode = False
            End If
        End If

        ' For a cohesive soil, FRcv and FRpeak are reduced from their own values. Otherwise they
        ' are rebuilt from FR, which is why FR is reduced only after this block.
        If UseStageCode Then
            If MySoil.SoilType = soilCohesivePlastic Then
                Select Case MyST.UndrainedAnalysis
                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoil.IsUndrained = True Then
                            F_Final = F_Su
                        End If
                End Select
                SoilAt_Stage.FRcv = Math.Atan(Math.Tan(SoilAt_Stage.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_Stage.FRpeak = Math.Atan(Math.Tan(SoilAt_Stage.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI
            Else
                F_Final = F_C
                SoilAt_Stage.FRcv = Math.Atan(Math.Tan(SoilAt_Stage.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_Stage.FRpeak = Math.Atan(Math.Tan(SoilAt_Stage.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            End If

            SoilAt_Stage.FR = Math.Atan(Math.Tan(SoilAt_Stage.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            SoilAt_Stage.c = SoilAt_Stage.c / F_Final
        ElseIf SoilAt_Stage.UseInVariation And MyST.UseMultipleCodes Then
            F_C = 1.0#
            F_Su = 1.0#
            F_Fr = 1.0#
            F_Final = 1.0#

            F_Fr = tempUserCode.S(0).F_Fr
            F_C = tempUserCode.S(0).F_C
            F_Su = tempUserCode.S(0).F_Su

            If MySoil.SoilType = soilCohesivePlastic Then
                Select Case MyST.UndrainedAnalysis
                    Case UndrainedAnalysisType.DrainedOnly
                        F_Final = F_C
                    Case UndrainedAnalysisType.UndrainedOnly
                        F_Final = F_Su
                    Case UndrainedAnalysisType.UndrainedByLayer
                        If MySoil.IsUndrained = True Then
                            F_Final = F_Su
                        End If
                End Select
                SoilAt_Stage.FRcv = Math.Atan(Math.Tan(SoilAt_Stage.FRcv * Math.PI / 180) / F_Fr) * 180 / Math.PI
                SoilAt_Stage.FRpeak = Math.Atan(Math.Tan(SoilAt_Stage.FRpeak * Math.PI / 180) / F_Fr) * 180 / Math.PI
            Else
                F_Final = F_C
            End If

            SoilAt_Stage.FR = Math.Atan(Math.Tan(SoilAt_Stage.FR * Math.PI / 180) / F_Fr) * 180 / Math.PI
            SoilAt_Stage.c = SoilAt_Stage.c / F_Final
        End If

        ' Radian conversion comes last, after all degree-based reductions.
        If UseRadians = True Then
            SoilAt_Stage.FR *= Math.PI / 180.0#
            SoilAt_Stage.FRcv *= Math.PI / 180.0#
            SoilAt_Stage.FRpeak *= Math.PI / 180.0#
        End If

    End Function


    ''' <summary>
    ''' Returns the MySoils index of the layer at (X, Z), or -1 when Z is at or above the surface.
    ''' Unlike SoilAt_XYZ_BASE, a point exactly on the surface gives -1.
    ''' </summary>
    Function soilIDAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring) As Integer
        Dim counter As Integer
        Dim YsoilLayer As Double
        Dim L As Integer

        soilIDAt_XYZ_BASE = -1

        YsoilLayer = MOD_SVE.Y_SurfaceNoWalls(MyN, X, MyST)
        If Z >= YsoilLayer Then Exit Function

        ' The last layer whose EL is above Z wins, and EL(0) is included. With EL(0..2) = 12, 8, 4
        ' and Z = 6, L = 1.
        L = 1
        For counter = 0 To MyB.Nlayers
            If Z < MyB.EL(counter) Then L = counter
        Next

        soilIDAt_XYZ_BASE = MyB.MyLayers(L).LayerIndx

    End Function

    ''' <summary>
    ''' Same search as soilIDAt_XYZ_BASE, but it returns the layer number L instead of the soil
    ''' index, and -1 at or above the surface.
    ''' </summary>
    Function LayerAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring) As Integer
        Dim counter As Integer
        Dim YsoilLayer As Double
        Dim L As Integer
        LayerAt_XYZ_BASE = -1
        YsoilLayer = MOD_SVE.Y_SurfaceNoWalls(MyN, X, MyST)
        If Z < YsoilLayer Then
            L = 1
            For counter = 0 To MyB.Nlayers
                If Z < MyB.EL(counter) Then L = counter
            Next
            LayerAt_XYZ_BASE = L
        End If
    End Function

    ''' <summary>
    ''' Replaces every ExistDEC in s with the current culture's decimal separator. Example: under a
    ''' culture that formats 0.1 as "0,1", "2.5" becomes "2,5".
    ''' </summary>
    Public Sub Smart_DecimalStringReplace(ByRef s As String, ByRef ExistDEC As String)

        'find decimal character
        Dim x As Double = 1 / 10
        Dim FinalD As String = x.ToString
        ' Formatting 0.1 with the current culture gives "0" followed by the separator, so the
        ' character at position 1 is the separator.
        FinalD = FinalD.Substring(1, 1)

        ' When the separators already match, s is left as is.
        If FinalD = ExistDEC Then Exit Sub
        s = s.Replace(ExistDEC, FinalD)

    End Sub

    ''' <summary>
    ''' Returns "." if S contains a period, otherwise "," if it contains a comma, otherwise S
    ''' itself. The period is tested first, so "1,234.5" gives ".". A Nothing S makes IndexOf throw,
    ''' the Try blocks absorb it, and Nothing is returned.
    ''' </summary>
    Public Function Return_DecimalString(ByRef S As String) As String
        Return_DecimalString = S
        Try
            If S.IndexOf(".") >= 0 Then
                Return_DecimalString = "."
                Exit Function
            End If
        Catch ex As Exception

        End Try
        Try
            If S.IndexOf(",") >= 0 Then Return_DecimalString = ","
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Uses the same 0.1 formatting technique as Smart_DecimalStringReplace to return the current
    ''' decimal separator.
    ''' </summary>
    Public Function Return_CurrentDecimal() As String

        'find decimal character
        Dim x As Double = 1 / 10
        Dim FinalD As String = x.ToString
        Return FinalD.Substring(1, 1)

    End Function

    ''' <summary>
    ''' Splits S on SPACEchar into "X sep Z", or in 3D into "X sep Z sep Y". Note the order: Z is
    ''' second and Y is third. It returns True only when every part converts with CDbl under the
    ''' current culture. On failure, X may already hold a new value.
    ''' </summary>
    Public Function TEXT_ToCoordinates(ByRef S As String, ByRef X As Double, ByRef Z As Double, ByRef Y As Double,
                                       ByRef SPACEchar As String, ByVal is3D As Boolean, ByRef UseCommaB As Boolean) As Boolean

        Dim Xstr As String
        Dim Zstr As String
        Dim Ystr As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        TEXT_ToCoordinates = False
        Try
            ' When SPACEchar is absent, i = -1 and Substring(0, -1) throws; the Catch turns that
            ' into a False result.
            i = S.IndexOf(SPACEchar, 0)

            If is3D = False Then
                ' In 2D, everything after the first separator is Z, so a third value makes CDbl
                ' fail.
                j = S.Length
                Xstr = S.Substring(0, i)
                X = CDbl(Xstr)
                Zstr = S.Substring(i + 1, j - i - 1)
                Z = CDbl(Zstr)
                TEXT_ToCoordinates = True
            Else
                ' j is the second separator. If there is none, j = -1 and the Z substring length
                ' goes negative, which throws into the Catch.
                j = S.IndexOf(SPACEchar, i + 1)
                k = S.Length
                Xstr = S.Substring(0, i)
                X = CDbl(Xstr)
                Zstr = S.Substring(i + 1, j - i - 1)
                Z = CDbl(Zstr)
                Ystr = S.Substring(j + 1, k - j - 1)
                Y = CDbl(Ystr)
                TEXT_ToCoordinates = True
            End If

        Catch ex As Exception
        End Try

        ' On failure, one retry is made with a comma separator. Example: "1.5,2.0" with SPACEchar
        ' " " fails first, then parses as X = 1.5 and Z = 2.0 under a culture whose decimal is
        ' ".".
        If TEXT_ToCoordinates = False And UseCommaB = True Then
            If SPACEchar <> "," Then
                ' Passing False for UseCommaB stops the recursion after this single retry.
                TEXT_ToCoordinates = TEXT_ToCoordinates(S, X, Z, Y, ",", is3D, False)
            End If
        End If

    End Function

#Region "dxl"


    ''' <summary>
    ''' True when any module-level Push flag is set or DeepCommandManager reports a pushed draw
    ''' button. With no declared return type, callers receive the Boolean as an Object.
    ''' </summary>
    Public Function DrawButtonsArePushed()

        DrawButtonsArePushed = False

        If PushSelect = True Then DrawButtonsArePushed = True
        If PushDraw = True Then DrawButtonsArePushed = True
        If PushErase = True Then DrawButtonsArePushed = True
        If PushSplit = True Then DrawButtonsArePushed = True

        'New controls
        If PushAddWall = True Then DrawButtonsArePushed = True
        If PushAddTieback = True Then DrawButtonsArePushed = True
        If PushAddStrut = True Then DrawButtonsArePushed = True
        If PushAddRaker = True Then DrawButtonsArePushed = True
        If PushAddSlab = True Then DrawButtonsArePushed = True
        If PushAddFixity = True Then DrawButtonsArePushed = True
        If PushAddSpring = True Then DrawButtonsArePushed = True
        If PushAddSurcharge = True Then DrawButtonsArePushed = True
        If PushAddPointLoad = True Then DrawButtonsArePushed = True
        If PushAddWallSurcharge = True Then DrawButtonsArePushed = True
        If PushAddWallLineLoad = True Then DrawButtonsArePushed = True
        If PushExcavate = True Then DrawButtonsArePushed = True
        If PushBackfill = True Then DrawButtonsArePushed = True
        If PushAutodesign = True Then DrawButtonsArePushed = True

        Dim DXLPush As Boolean = False
        ' The command manager is queried even when a local flag is already set.
        DXLPush = DeepCommandManager.IsDrawButtonPushed()

        Return DrawButtonsArePushed Or DXLPush
    End Function

#End Region

    'calculate the bounds of the stage load drawing.
    Public Function DetermineLoadDrawingScale(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyG As MODgraphs.GraphSetting,
                                              ByRef IncludeLineLoadsB As Boolean, ByRef IncludeStripLoadsB As Boolean) As Double

        ' Extremes start at 0, so the range always includes zero. A set of loads that are all
        ' positive still has MinX = 0.
        Dim counter As Integer
        Dim MaxX As Double = 0.0#
        Dim MaxZ As Double = 0.0#
        Dim MinX As Double = 0.0#
        Dim MinZ As Double = 0.0#
        Dim tempScaleX As Double
        Dim tempScaleZ As Double
        Dim TotScaleZ As Integer
        Dim TotScaleX As Integer

        'line loads
        If IncludeLineLoadsB = True Then
            ' Each group has its own Try, so an exception ends only that group's loop. Values
            ' gathered so far are kept and later groups still run.
            Try
                For counter = 0 To DS.LineLoads.Count - 1
                    MaxX = Math.Max(MaxX, DS.LineLoads(counter).Px(MyN))
                    MaxZ = Math.Max(MaxZ, DS.LineLoads(counter).Pz(MyN))
                    MinX = Math.Min(MinX, DS.LineLoads(counter).Px(MyN))
                    MinZ = Math.Min(MinZ, DS.LineLoads(counter).Pz(MyN))
                Next
            Catch ex As Exception

            End Try
        End If

        'Support Forces
        If IncludeLineLoadsB = True Then
            Try
                ' Pile support forces use the IncludeLineLoadsB flag too. Compression Z feeds MaxZ
                ' and tension Z feeds MinZ.
                For counter = 0 To DS.PileSupports.Count - 1
                    MaxX = Math.Max(MaxX, DS.PileSupports(counter).MyLoads.TotalLoadXmax(MyN))
                    MaxZ = Math.Max(MaxZ, DS.PileSupports(counter).MyLoads.TotalLoadZcomp(MyN))
                    MinX = Math.Min(MinX, DS.PileSupports(counter).MyLoads.TotalLoadXmin(MyN))
                    MinZ = Math.Min(MinZ, DS.PileSupports(counter).MyLoads.TotalLoadZtension(MyN))
                Next
            Catch ex As Exception

            End Try
        End If

        If IncludeStripLoadsB = True Then
            Try
                ' Both end values of each surcharge, index 1 and index 2, enter the extremes.
                For counter = 0 To DS.Surcharges.Count - 1
                    MaxX = Math.Max(MaxX, DS.Surcharges(counter).Q(MyN).qX1)
                    MaxZ = Math.Max(MaxZ, DS.Surcharges(counter).Q(MyN).qZ1)
                    MinX = Math.Min(MinX, DS.Surcharges(counter).Q(MyN).qX1)
                    MinZ = Math.Min(MinZ, DS.Surcharges(counter).Q(MyN).qZ1)
                    MaxX = Math.Max(MaxX, DS.Surcharges(counter).Q(MyN).qX2)
                    MaxZ = Math.Max(MaxZ, DS.Surcharges(counter).Q(MyN).qZ2)
                    MinX = Math.Min(MinX, DS.Surcharges(counter).Q(MyN).qX2)
                    MinZ = Math.Min(MinZ, DS.Surcharges(counter).Q(MyN).qZ2)
                Next
            Catch ex As Exception

            End Try
        End If

        ' Each axis keeps its largest magnitude, so a load of -80 beats one of +50.
        MaxX = Math.Max(MaxX, Math.Abs(MinX))
        MaxZ = Math.Max(MaxZ, Math.Abs(MinZ))

        ' A floor of 1 avoids division by zero and keeps very small loads from blowing up the
        ' scale.
        MaxX = Math.Max(MaxX, 1.0)
        MaxZ = Math.Max(MaxZ, 1.0)

        ' The drawing extent is the graph scale times its coordinate range, rounded by CInt.
        TotScaleX = CInt(MyG.ScaleX * (MyG.Xmax - MyG.Xmin))
        TotScaleZ = CInt(MyG.ScaleY * (MyG.Ymax - MyG.Ymin))

        ' The largest X load is drawn at 5% of the width and the largest Z load at 10% of the
        ' height; the smaller scale fits both. Example: 800 / 50 gives 0.8 × 0.05 form as 800 ×
        ' 0.05 / 50 = 0.8, and 600 × 0.1 / 100 = 0.6, so the result is 0.6.
        tempScaleX = (TotScaleX * 0.05) / MaxX
        tempScaleZ = (TotScaleZ * 0.1) / MaxZ

        DetermineLoadDrawingScale = Math.Min(tempScaleX, tempScaleZ)
    End Function

End Module
