' Finds the soil layer at a point (X, Z) in a stage of a design section and returns that layer's
' strength parameters, layer index, OCR or Ko, with strengths optionally divided by partial
' factors from soil codes. The public wrappers first choose the boring. It is either the boring
' passed in, a zone-adjusted copy, or an equivalent boring generated at X from DS.LayerLines(0)
' when custom line mode is on. The BASE functions then compare Z with the ground surface elevation
' and scan the layer elevations; a point above the surface gives an all-zero soil or layer -1.
' SoilAt_XYZ_BASE copies the layer soil and picks drained or undrained strength by the
' UndrainedAnalysis mode. It then applies Su profiles and anisotropy, divides by code factors, and
' converts angles to radians last. SoilSuAt_XYZ builds an undrained strength that grows with the
' value from MOD_SVE.SVE and factors it the same way.
Imports DeepEx
Imports MOD_ConcreteSections
Imports MOD_SoilZone
Imports MOD_SVE
Partial Module ModMain


    ''' <summary>
    ''' Builds the soil at depth Z below offset X in stage MyN from the layer of MyB that contains
    ''' Z, then factors its strengths. If Z is above the surface, the zeroed soil made below is
    ''' returned, so callers get zero cohesion, friction and unit weights. ThetaAngleRad matters
    ''' only for soils with AnisotropyModel above zero.
    ''' </summary>
    Public Function SoilAt_XYZ_BASE(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef UseSoilNailMassB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal ThetaAngleRad As Double = 0.0) As MODsoils.Soil
        ' FC, FSu, FP and FT divide cohesion, Su, friction and PL; FcvR ends up as FC or FSu,
        ' whichever divides c.
        Dim FC As Double
        Dim FSu As Double
        Dim FP As Double
        Dim FT As Double
        Dim FcvR As Double


        '´Evaluate soil properties at EL
        SoilAt_XYZ_BASE = New MODsoils.Soil(False) 'this ensure that the coefficients c0, c1, ... c10 are filled with zeros
        SoilAt_XYZ_BASE.c = 0.0 'so that we do not get leftover values of cohesion and friction angle from previous loop run
        SoilAt_XYZ_BASE.FR = 0.0
        SoilAt_XYZ_BASE.gd = 0.0
        SoilAt_XYZ_BASE.gt = 0.0
        SoilAt_XYZ_BASE.c = 0.0
        Dim isort As Integer
        Dim MyLayer As Integer
        Dim mysoil As Integer
        Dim tempUndrainedState As Boolean
        ' yM is the surface elevation at X for stage MyN; no layer is looked up for points above
        ' it.
        Dim yM As Double = MOD_SVE.Y_SurfaceGeneral(MyN, X, DS, P3)

        If Z <= yM Then
            ' Layer 1 is the fallback. The loop keeps the last index whose EL is above Z. Example:
            ' ELs 10, 5, 0 and Z = 3 set 1, then 2; 3 < 0 fails, so layer 2. Below every EL, the
            ' last layer is kept.
            MyLayer = 1
            For isort = 1 To MyB.Nlayers
                If Z < MyB.MyLayers(isort).EL Then MyLayer = isort
            Next isort
            ' With both flags False, the zeroed coefficients from the constructor survive while
            ' the other properties are copied.
            MySoils(MyB.MyLayers(MyLayer).LayerIndx).CopyTo(SoilAt_XYZ_BASE, False, False) '-----> CopyTo(.., false::, false)does not  copy coefficients c0,c1,..,cNa
            ' Only SoilType 1 soils have their strength pair replaced; other types keep the copied
            ' c and FR.
            If MySoils(MyB.MyLayers(MyLayer).LayerIndx).SoilType = 1 Then
                ' Mode 0 keeps drained c and FR. Mode 1 uses Su with zero friction, and mode 2
                ' does the same only for IsUndrained soils. Mode 3 pairs Su with the undrained
                ' angle FRu.
                mysoil = DS.Staging(0).S(MyN).UndrainedAnalysis

                Select Case mysoil
                    Case 0
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(MyLayer).LayerIndx).c
                        SoilAt_XYZ_BASE.FR = MySoils(MyB.MyLayers(MyLayer).LayerIndx).FR
                    Case 1
                        SoilAt_XYZ_BASE.FR = 0.0
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(MyLayer).LayerIndx).Su
                        ' The flag is set only in modes 1 and 2, so mode 3 and drained soils skip
                        ' the Su profile step.
                        tempUndrainedState = True
                    Case 2
                        If MySoils(MyB.MyLayers(MyLayer).LayerIndx).IsUndrained Then
                            SoilAt_XYZ_BASE.FR = 0.0
                            SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(MyLayer).LayerIndx).Su
                            tempUndrainedState = True
                        End If
                    Case 3
                        SoilAt_XYZ_BASE.FR = MySoils(MyB.MyLayers(MyLayer).LayerIndx).FRu
                        SoilAt_XYZ_BASE.c = MySoils(MyB.MyLayers(MyLayer).LayerIndx).Su
                End Select

                ' Profiles act on the unfactored strength, so the code factors below divide the
                ' profiled value.
                If DS.SuProfileTags.Count > 0 Then
                    If tempUndrainedState Then
                        AdjustForSoilSuProfiles(SoilAt_XYZ_BASE, MyB.MyLayers(MyLayer).LayerIndx, MyN, MyB, DS, Z, P3.SuProfiles)
                    End If
                End If
            End If

            ' Anisotropy runs after the strength pair and profiles are set and before factoring;
            ' the angle is zero when the caller omits it.
            If SoilAt_XYZ_BASE.AnisotropyModel > 0 Then
                SoilAt_XYZ_BASE.SetAdjustedStrength(ThetaAngleRad, True, DS.Staging(0).S(MyN).UndrainedAnalysis)
            End If

            ' Entered when multiple codes are on or the slope search code is off, unless the soil
            ' is UseInVariation with the stage code in use and multiple codes off. Here factors
            ' apply only to UseInVariation soils with multiple codes; all others stay unfactored.
            If (DS.Staging(0).S(0).UseMultipleCodes Or (Not UseSlopeSearchCode)) AndAlso Not (SoilAt_XYZ_BASE.UseInVariation And DS.Staging(0).S(MyN).SoilCode_Use = True And DS.Staging(0).S(0).UseMultipleCodes = False) Then
                ' Every factor starts at 1, so a factor a path leaves unset does not change its
                ' parameter.
                If SoilAt_XYZ_BASE.UseInVariation And DS.Staging(0).S(0).UseMultipleCodes = True Then
                    FC = 1.0
                    FSu = 1.0
                    FP = 1.0
                    FT = 1.0
                    FcvR = 1.0
                    ' The nail-mass flag picks the alternative factor set from the same user code
                    ' entry S(0).
                    If Not UseSoilNailMassB Then
                        FP = tempUserCode.S(0).F_Fr
                        FC = tempUserCode.S(0).F_C
                        FSu = tempUserCode.S(0).F_Su
                    Else 'reinforcement calculation mode (tensile)
                        FP = tempUserCode.S(0).F_FrNailM
                        FC = tempUserCode.S(0).F_CnailM
                        FSu = tempUserCode.S(0).F_SuNailM
                    End If
                    ' For clay, the divisor of c follows stage 0's mode: FC for drained strength,
                    ' FSu where Su is used; other mode values leave FcvR at 1.
                    If MySoils(MyB.MyLayers(MyLayer).LayerIndx).SoilType = 1 Then
                        Select Case DS.Staging(0).S(0).UndrainedAnalysis
                            Case 0
                                FcvR = FC
                            Case 1
                                FcvR = FSu
                            Case 2
                                If MySoils(MyB.MyLayers(MyLayer).LayerIndx).IsUndrained Then
                                    FcvR = FSu
                                Else
                                    FcvR = FC
                                End If
                            Case 3
                                FcvR = FSu
                        End Select

                        ' Angles are factored on their tangent. Example: 30 degrees with factor
                        ' 1.25 gives atan(0.5774 / 1.25), about 24.8 degrees. FRu uses FSu; FRcv
                        ' and FRpeak use FP.
                        SoilAt_XYZ_BASE.FRu = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRu * Math.PI / 180) / FSu) * 180 / Math.PI
                        SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / FP) * 180 / Math.PI
                        SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / FP) * 180 / Math.PI
                    Else
                        ' For non-clay soils, FRcv and FRpeak are rebuilt from the
                        ' still-unfactored FR. This must run before FR is divided, or those angles
                        ' would be factored twice.
                        FcvR = FC
                        SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                        SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                    End If
                    ' Example: with FSu 1.4 and FP 1.25, a mode 3 clay has tan FR divided by 1.4.
                    If MySoils(MyB.MyLayers(MyLayer).LayerIndx).SoilType = 1 And DS.Staging(0).S(0).UndrainedAnalysis = 3 Then FP = FSu 'for FR undrain side condition always takes code factor from C, equal to design case 1
                    SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                    ' Cohesion is divided once: c = 10 with FcvR 1.25 gives 8. PL is left
                    ' unfactored in this branch.
                    SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / FcvR
                End If
            Else
                ' Factors come from the code selected by stage MyN's SoilCode_Index and
                ' SoilCode_Case; FT is read from F_PL in both sets.
                If DS.Staging(0).S(0).UseMultipleCodes Or (Not UseSlopeSearchCode) Then
                    FC = 1.0
                    FSu = 1.0
                    FP = 1.0
                    FT = 1.0
                    FcvR = 1.0
                    If Not UseSoilNailMassB Then
                        FP = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_Fr
                        FC = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_C
                        FSu = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_Su
                        FT = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_PL
                    Else 'reinforcement calculation mode (tensile) 
                        FP = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_FrNailM
                        FC = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_CnailM
                        FSu = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_SuNailM
                        FT = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_PL
                    End If
                End If
                If UseSlopeSearchCode Then 'this applies to wall B-C calculations is reported in the slope calculation results
                    FcvR = 1.0 'equal to 1 for C paramter kins to excavation
                    ' With the slope search code on, the friction, cohesion and Su factors come
                    ' from the first SlopeSR entry's code, while FT stays with the stage code.
                    FT = MOD_SoilCodes.SoilCodes(DS.Staging(0).S(MyN).SoilCode_Index).S(DS.Staging(0).S(MyN).SoilCode_Case).F_PL
                    If Not UseSoilNailMassB Then
                        FP = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_Fr
                        FC = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_C
                        FSu = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_Su
                    Else 'reinforcement calculation mode (tensile)
                        FP = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_FrNailM
                        FC = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_CnailM
                        FSu = MOD_SoilCodes.SoilCodes(DS.SlopeSR(0).SoilCode_Index).S(DS.SlopeSR(0).SoilCode_Case).F_SuNailM
                    End If
                End If


                ' Same FcvR choice and tangent factoring as the first branch, using the stage or
                ' slope factors.
                If MySoils(MyB.MyLayers(MyLayer).LayerIndx).SoilType = 1 Then
                    Select Case DS.Staging(0).S(0).UndrainedAnalysis
                        Case 0
                            FcvR = FC
                        Case 1
                            FcvR = FSu
                        Case 2
                            If MySoils(MyB.MyLayers(MyLayer).LayerIndx).IsUndrained Then
                                FcvR = FSu
                            Else
                                FcvR = FC
                            End If
                        Case 3
                            FcvR = FSu
                    End Select

                    SoilAt_XYZ_BASE.FRu = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRu * Math.PI / 180) / FSu) * 180 / Math.PI
                    SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRcv * Math.PI / 180) / FP) * 180 / Math.PI
                    SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FRpeak * Math.PI / 180) / FP) * 180 / Math.PI
                Else
                    FcvR = FC
                    SoilAt_XYZ_BASE.FRcv = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                    SoilAt_XYZ_BASE.FRpeak = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                End If
                If MySoils(MyB.MyLayers(MyLayer).LayerIndx).SoilType = 1 And DS.Staging(0).S(0).UndrainedAnalysis = 3 Then FP = FSu 'for FR undrain side condition always takes code factor from C, equal to design case 1
                SoilAt_XYZ_BASE.FR = Math.Atan(Math.Tan(SoilAt_XYZ_BASE.FR * Math.PI / 180) / FP) * 180 / Math.PI
                SoilAt_XYZ_BASE.c = SoilAt_XYZ_BASE.c / FcvR
                ' PL is divided by FT only in this branch.
                SoilAt_XYZ_BASE.PL = SoilAt_XYZ_BASE.PL / FT
            End If

            ' Conversion comes last so every factoring step above works in degrees; c and PL are
            ' not affected.
            If UseRadians Then
                SoilAt_XYZ_BASE.FRu *= Math.PI / 180
                SoilAt_XYZ_BASE.FR *= Math.PI / 180
                SoilAt_XYZ_BASE.FRcv *= Math.PI / 180
                SoilAt_XYZ_BASE.FRpeak *= Math.PI / 180
            End If
        End If

    End Function

    ''' <summary>
    ''' Chooses the boring, calls SoilAt_XYZ_BASE and may then replace cohesion for clays. In custom
    ''' line mode, a new boring is generated at X on every call, so MyB is not used for the base
    ''' lookup.
    ''' </summary>
    Public Function SoilAt_XYZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MODsoils.Soil

        SoilAt_XYZ = New MODsoils.Soil(False)

        If UseCustomLineMode = False Then
            SoilAt_XYZ = SoilAt_XYZ_BASE(MyN, X, Z, DS, MyB, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, ForceNailMassParametersB)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, MySoils, P3)
            SoilAt_XYZ = SoilAt_XYZ_BASE(MyN, X, Z, DS, MyB_, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, ForceNailMassParametersB)
        End If

        ' Applies to SoilType 1 soils with UseClaySVEslope when stage MyN's mode is not 3; c
        ' becomes the value DS.SoilSuAt_XYZ returns for this point and soil.
        If SoilAt_XYZ.SoilType = 1 And SoilAt_XYZ.UseClaySVEslope AndAlso DS.Stages(MyN).UndrainedAnalysis <> 3 Then
            'cohesion could also vary with slope effect (SELECTED BY USER)    
            SoilAt_XYZ.c = DS.SoilSuAt_XYZ(MyN, X, Z, DS.Stages(MyN), MyB, MySoils, tempUserCode, True, UseSlopeCodeB, SoilAt_XYZ, DS)
            If DS.SuProfileTags.Count > 0 Then
                ' The layer is found again on MyB by elevation, and a result of 0 or less skips
                ' the profile. The profiles come from the module-level Project3D, not from P3.
                Dim Ilayer As Integer = LayerIndexAtEL(MyB, Z)
                If Ilayer > 0 And SoilAt_XYZ.IsUndrainedState(DS.Stages(MyN).UndrainedAnalysis) Then
                    AdjustForSoilSuProfiles(SoilAt_XYZ, MyB.MyLayers(Ilayer).LayerIndx, MyN, MyB, DS, Z, Project3D.SuProfiles)
                End If
            End If
        End If


    End Function

    ''' <summary>
    ''' Same flow with an explicit stage MyST and DS.SuProfileTags passed to the base lookup; MyN, X
    ''' and Z are ByVal, so callers' variables cannot change through them.
    ''' </summary>
    Public Function SoilAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MODsoils.Soil

        SoilAt_XYZ = New MODsoils.Soil(False)

        If UseCustomLineMode = False Then
            SoilAt_XYZ = SoilAt_XYZ_BASE(MyN, X, Z, MyST, MyB, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, DS.SuProfileTags)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, MySoils, P3)
            SoilAt_XYZ = SoilAt_XYZ_BASE(MyN, X, Z, MyST, MyB_, MySoils, tempUserCode, UseRadians, UseSlopeCodeB, DS.SuProfileTags)
        End If

        If SoilAt_XYZ.SoilType = 1 And SoilAt_XYZ.UseClaySVEslope AndAlso DS.Stages(MyN).UndrainedAnalysis <> 3 Then
            'cohesion could also vary with slope effect (SELECTED BY USER)
            SoilAt_XYZ.c = DS.SoilSuAt_XYZ(MyN, X, Z, DS.Stages(MyN), MyB, MySoils, tempUserCode, True, UseSlopeCodeB, SoilAt_XYZ, DS)
            If DS.SuProfileTags.Count > 0 Then
                Dim Ilayer As Integer = LayerIndexAtEL(MyB, Z)
                If Ilayer > 0 And SoilAt_XYZ.IsUndrainedState(DS.Stages(MyN).UndrainedAnalysis) Then
                    AdjustForSoilSuProfiles(SoilAt_XYZ, MyB.MyLayers(Ilayer).LayerIndx, MyN, MyB, DS, Z, Project3D.SuProfiles)
                End If
            End If

        End If


    End Function

    Public Function SoilAt_XYZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef ForceNailMassParametersB As Boolean) As MODsoils.Soil
        ' Takes the stage from DS.Stages(MyN) and the module-level Project3D for the caller.
        Return SoilAt_XYZ(MyN, X, Z, DS.Stages(MyN), MyB, MySoils, tempUserCode, UseRadians, DS, UseCustomLineMode, UseSlopeCodeB, ForceNailMassParametersB, Project3D)
    End Function

    ''' <summary>
    ''' This is the index of SoilCode in General Foreground Codes, not Background Codes
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="X"></param>
    ''' <param name="Z"></param>
    ''' <param name="MyST"></param>
    ''' <param name="MyB"></param>
    ''' <param name="DS"></param>
    ''' <param name="UseCustomLineMode"></param>
    ''' <returns></returns>
    Public Function soilIDAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean) As Integer
        ' -1 stays if the lookup finds nothing; in custom line mode the boring is built from
        ' Project3D.Soils.
        Dim Myisort As Integer = -1
        If UseCustomLineMode = False Then
            Myisort = soilIDAt_XYZ_BASE(MyN, X, Z, MyST, MyB)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, Project3D.Soils, Project3D)
            Myisort = soilIDAt_XYZ_BASE(MyN, X, Z, MyST, MyB_)
        End If
        Return Myisort
    End Function

    Public Function LayerAt_XYZ_Simple(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection) As Integer
        ' Without a section, the boring's own LayerIndexAtEL is used, so X, MyN and the surface
        ' play no part; otherwise DS supplies the custom line flag.
        If DS IsNot Nothing Then
            Return LayerAt_XYZ(MyN, X, Z, DS.Stages(MyN), MyB, DS, DS.UseCustomLineMode)
        Else
            Return MyB.LayerIndexAtEL(Z)
        End If
    End Function

    Public Function LayerAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
        ' The wall index returned for X selects both the stage set and the wall instance used for
        ' the surface elevation.
        Dim W As Integer = DS.GetWallIndexAtX(X)
        Return LayerAt_XYZ(MyN, X, Z, DS.Staging(W).S(MyN), MyB, DS.Staging(W).MyWall, DS, UseCustomLineMode, Soils, P3)
    End Function

    Public Function LayerAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
        Dim MyLayer As Integer = -1
        If UseCustomLineMode = False Then
            ' Zones are skipped when there are none or DS.UseFE() is true. Otherwise MyB is copied
            ' before AdjustBoringForZones so the caller's boring is left unmodified.
            If DS.SoilZones.Count = 0 Or DS.UseFE() Then
                MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB, MyW, P3)
            Else
                'A. First-level boring copy
                Dim MyBfirstlevelcopy As New MOD_BoringClass.Boring(False, False)
                MyB.CopyTo(MyBfirstlevelcopy, False, False)
                'B. Adjust for Zones
                If DS.SoilZones.Count > 0 Then
                    SoilZone.AdjustBoringForZones(MyBfirstlevelcopy, MyN, X, Soils, DS.SoilZones)
                End If
                'C. Get LayerIndex on ADJUSTED BORING (if zones exist)
                MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyBfirstlevelcopy, MyW, P3)
            End If
        Else
            Dim MyB_am As New MOD_BoringClass.Boring(False, False)
            ' The generated boring is new to this call, so it is zone-adjusted in place; this path
            ' does not check UseFE.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_am, Soils, P3)
            If DS.SoilZones.Count > 0 Then
                SoilZone.AdjustBoringForZones(MyB_am, MyN, X, Soils, DS.SoilZones)
            End If
            MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB_am, MyW, P3)
        End If
        Return MyLayer
    End Function

    Public Function LayerAt_XYZ_BASE(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallResults.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal IncludeSurfaceAboveTopOfWall As Boolean = False) As Integer
        Dim MyLayer As Integer = -1
        Dim ii As Integer

        ' The surface here depends on the wall instance and, if asked, on ground above the top of
        ' the wall; a Z above it returns -1.
        Dim yM As Double = MOD_SVE.Y_Surface(MyN, X, MyST, MyW, P3, IncludeSurfaceAboveTopOfWall)
        If Z <= yM Then
            MyLayer = 1
            ' Unlike SoilAt_XYZ_BASE, the scan starts at index 0, so layer 0 can be returned when
            ' its EL is above Z.
            For ii = 0 To MyB.Nlayers
                If Z < MyB.MyLayers(ii).EL Then MyLayer = ii
            Next ii
        End If
        Return MyLayer
    End Function

    Public Function LayerAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean) As Integer
        Dim MyLayer As Integer = -1
        If UseCustomLineMode = False Then
            ' Both paths use a base lookup taking only stage and boring; the custom line boring
            ' comes from the module-level Project3D.
            MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, Project3D.Soils, Project3D)
            MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB_)
        End If
        Return MyLayer
    End Function

    Public Function LayerOCR_At_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean) As Double
        ' OCR stays 1.0 for points above the surface, where the layer index is -1.
        Dim OCR As Double = 1.0
        Dim MyLayer As Integer = -1
        If UseCustomLineMode = False Then
            MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB)
            ' OCR is read from the same boring that produced the index, the generated one in
            ' custom line mode.
            If MyLayer >= 0 Then OCR = MyB.OCR(MyLayer)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, Project3D.Soils, Project3D)
            MyLayer = LayerAt_XYZ_BASE(MyN, X, Z, MyST, MyB_)
            If MyLayer >= 0 Then OCR = MyB_.OCR(MyLayer)
        End If
        Return OCR
    End Function

    Public Function LayerKo_At_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef Soils As List(Of MODsoils.Soil), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        ' Ko defaults to 1.0. Both paths call the zone-aware LayerAt_XYZ with custom line mode
        ' False, so in custom line mode the generated boring is the one scanned.
        Dim Ko As Double = 1.0
        Dim MyLayer As Integer = -1
        If UseCustomLineMode = False Then
            MyLayer = LayerAt_XYZ(MyN, X, Z, DS, MyB, False, Soils, P3)
            If MyLayer >= 0 Then Ko = MyB.Ko(MyLayer)
        Else
            Dim MyB_ As New MOD_BoringClass.Boring(False, False)
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB_, Soils, P3)
            MyLayer = LayerAt_XYZ(MyN, X, Z, DS, MyB_, False, Soils, P3)
            If MyLayer >= 0 Then Ko = MyB_.Ko(MyLayer)
        End If
        Return Ko
    End Function

    Public Function SoilSuAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseRadians As Boolean, ByRef UseSlopeSearchCode As Boolean, ByRef SL As MOD_SlopeStabl.SlopeSearch, ByRef MySoil As MODsoils.Soil, ByRef DS As MOD_DesignSection.DesignSection, ByRef Slabs() As ConcreteSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim yM As Double, yZ As Double, UW As Double, Ilayer As Integer, undrainedMode As Integer, Ecsm As Double, Fcm As Double
        Dim StageIndex As Integer
        Dim Fcs As Double, mySbV0 As Double

        ' The value stays MySoil.c whenever the stage's UndrainedAnalysis is 0.
        SoilSuAt_XYZ = MySoil.c 'reset to design steady-state value

        'A. User may choose to use OCR=PI into calculation od drained soil strength, this is the opportunity for adjusting
        If MyST.UndrainedAnalysis <> 0 Then 'undrained analysis active only for this soil type

            ' With UpdateSuAtEveryStage, the SVE call uses stage MyN.
            If DS.UpdateSuAtEveryStage Then
                StageIndex = MyN
            Else
                StageIndex = 0 'undrained analysis always performed with height of wall at first Staging!!!
            End If
            yM = MOD_SVE.Y_SurfaceGeneral(MyN, X, DS, P3)
            If Z <= yM Then
                ' Water elevation comes from staging 0's stage MyN; UW stays 0 unless Z is below
                ' it.
                yZ = MODwater.Water_EL(MyN, X, DS, Ilayer, DS.Staging(0).S(MyN))
                If Z < yZ Then UW = MODwater.Water_UatXYZ(MyN, DS, X, Z, DS.Staging(0).MyWall.Y, DS.ProjectInfo)
                ' mySbV0 is the only input below that makes Su vary with position.
                mySbV0 = MOD_SVE.SVE(Slabs, StageIndex, X, Z, yZ, UW, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)

                If MySoil.SoilType = 1 Then
                    undrainedMode = MyST.UndrainedAnalysis
                    Select Case undrainedMode      'case raised to avoid else component to be executed
                        Case 0
                            SoilSuAt_XYZ = MySoil.c
                        Case 1
                            ' Su grows linearly from SuStart, clamped between 0 and Su. Example:
                            ' SuStart 20, slope 0.2, mySbV0 150 and ConvC 1 give 50, capped to Su
                            ' = 40. Other modes keep c.
                            SoilSuAt_XYZ = MySoil.SuStart + MySoil.fClaySVEslope * mySbV0 / DS.ProjectInfo.ConvC
                            SoilSuAt_XYZ = Math.Min(SoilSuAt_XYZ, MySoil.Su) 'never exceed starting su
                            SoilSuAt_XYZ = Math.Max(SoilSuAt_XYZ, 0.0)
                        Case 2
                            ' In mode 2, only IsUndrained soils get the varying value.
                            If MySoil.IsUndrained Then
                                SoilSuAt_XYZ = MySoil.SuStart + MySoil.fClaySVEslope * mySbV0 / DS.ProjectInfo.ConvC
                                SoilSuAt_XYZ = Math.Min(SoilSuAt_XYZ, MySoil.Su) 'never exceed starting su
                                SoilSuAt_XYZ = Math.Max(SoilSuAt_XYZ, 0.0)
                            End If
                    End Select
                End If
            End If
            ' The test matches SoilAt_XYZ_BASE, so Su is factored under the same conditions as
            ' cohesion there.
            If (MyST.UseMultipleCodes Or (Not UseSlopeSearchCode)) AndAlso Not (MySoil.UseInVariation And MyST.SoilCode_Use = True And MyST.UseMultipleCodes = False) Then
                If MySoil.UseInVariation And MyST.UseMultipleCodes = True Then
                    Fcm = 1.0

                    ' F_Su from the user code divides modes 1 and 2 (IsUndrained only); mode 3
                    ' leaves Fcm at 1.
                    Fcs = tempUserCode.S(0).F_Su
                    If MySoil.SoilType = 1 Then
                        Select Case MyST.UndrainedAnalysis
                            Case 0
                                Fcm = Ecsm
                            Case 1
                                Fcm = Fcs
                            Case 2
                                If MySoil.IsUndrained Then Fcm = Fcs
                        End Select
                    Else
                        Fcm = Ecsm
                    End If
                    SoilSuAt_XYZ = SoilSuAt_XYZ / Fcm
                End If
            Else
                If MyST.UseMultipleCodes Or (Not UseSlopeSearchCode) Then
                    Fcs = MOD_SoilCodes.SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su
                End If
                If UseSlopeSearchCode Then 'this applies to wall B-C calculations is reported in the slope calculation results
                    ' The slope factor overrides the stage factor. Example: Su 40 with Fcs 1.4 in
                    ' mode 1 returns about 28.6.
                    Fcs = MOD_SoilCodes.SoilCodes(SL.SoilCode_Index).S(SL.SoilCode_Case).F_Su
                End If
                Fcm = 1.0
                If MySoil.SoilType = 1 Then
                    Select Case MyST.UndrainedAnalysis
                        Case 0
                            Fcm = Ecsm
                        Case 1
                            Fcm = Fcs
                        Case 2
                            If MySoil.IsUndrained Then Fcm = Fcs
                    End Select
                End If
                SoilSuAt_XYZ = SoilSuAt_XYZ / Fcm
            End If
        End If
    End Function

End Module
