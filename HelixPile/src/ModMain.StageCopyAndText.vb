' Copies analysis options, support values and surface data from one stage to another, and supplies
' string-scanning helpers, file-line readers and tables of unit factors. CopyStage_Surfaces copies
' the SurfaceL array and can then call CopyStage_Methods, which copies option flags, EQ_ values
' and optional sub-collections field by field from ST1 into ST2. CopyStage_Supports works on
' per-stage slots inside each support rather than on Stage objects. Several text helpers take a
' start index ByRef and move it past the delimiter they find, while ReadFileLineAndResetN loads
' the next file line with CRLF appended and resets that index to zero, so the two walk a file
' field by field. The unit routines fill UnitConversion entries that callers select by array
' index.
Option Explicit On
Partial Module ModMain

    ''' <summary>
    ''' ST1 is the source and ST2 the destination. ST1 can still be changed, because its missing
    ''' settings objects are created before copying. CopyCustomPressuresB is accepted but not read
    ''' in this body.
    ''' </summary>
    Public Sub CopyStage_Methods(ByRef ST1 As MOD_StageClass.Stage, ByRef ST2 As MOD_StageClass.Stage,
                                 ByRef CopySoilCodeOptionsB As Boolean, ByRef CopyCustomPressuresB As Boolean, ByRef CopyCustomSlopeSurfaces As Boolean)

        ' Both stages need a HelicalSettings instance before CopyTo can write into ST2's. The
        ' source is filled in first so that CopyTo never runs on Nothing.
        If ST1.HelicalSettings Is Nothing Then ST1.HelicalSettings = New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings(MOD_3D_Project.GeneralInfo)
        If ST2.HelicalSettings Is Nothing Then ST2.HelicalSettings = New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings(MOD_3D_Project.GeneralInfo)
        ST1.HelicalSettings.CopyTo(ST2.HelicalSettings, MOD_3D_Project.Project3D.GeneralInfo)

        ' ST2 gets the result of Clone rather than ST1's reference, so replacing ST2.WaveSettings
        ' later does not replace ST1's. The null check runs first so that Clone always has an
        ' object to run on.
        If ST1.WaveSettings Is Nothing Then ST1.WaveSettings = New MOD_WavePressures.WaveAnalysisSettings
        ST2.WaveSettings = ST1.WaveSettings.Clone

        If ST1.FloodSettings Is Nothing Then ST1.FloodSettings = New MOD_FloodLoads.FloodAnalysisSettings
        ST2.FloodSettings = ST1.FloodSettings.Clone

        ' These are direct assignments. Any of these members that hold reference-type values leave
        ' both stages pointing at the same object.
        ST2.Calculate_BasalFS = ST1.Calculate_BasalFS
        ST2.Clough_Calculate = ST1.Clough_Calculate
        ST2.Converge = ST1.Converge
        ST2.Drive_Custom = ST1.Drive_Custom
        ST2.Drive_ForceKaBelowSubgrade = ST1.Drive_ForceKaBelowSubgrade
        ST2.Drive_Ka = ST1.Drive_Ka
        ST2.Drive_Ka_Htri = ST1.Drive_Ka_Htri
        ST2.Drive_Ka_HtriBot = ST1.Drive_Ka_HtriBot
        ST2.Drive_Ka_Mult = ST1.Drive_Ka_Mult
        ST2.Drive_KaTrapezoid = ST1.Drive_KaTrapezoid
        ST2.Drive_Ko = ST1.Drive_Ko
        ST2.Drive_Peck = ST1.Drive_Peck
        ST2.Drive_TwoStep_Rect = ST1.Drive_TwoStep_Rect
        ST2.Drive_TwoStep_RM1 = ST1.Drive_TwoStep_RM1
        ST2.Drive_TwoStep_RM2 = ST1.Drive_TwoStep_RM2
        ST2.Drive_Zero_BelowSubgrade = ST1.Drive_Zero_BelowSubgrade
        ST2.mClay = ST1.mClay
        ST2.Drive_FHWA = ST1.Drive_FHWA
        ST2.FixedEarth = ST1.FixedEarth
        ST2.FreeEarth = ST1.FreeEarth
        ST2.FS_STR_Wall = ST1.FS_STR_Wall
        ST2.Multi_Auto = ST1.Multi_Auto
        ST2.Multi_DistributeF = ST1.Multi_DistributeF
        ST2.Multi_Fixed = ST1.Multi_Fixed
        ST2.Mutli_PreviousDx = ST1.Mutli_PreviousDx
        ST2.Resist_Ko = ST1.Resist_Ko
        ST2.Resist_Ko_Custom = ST1.Resist_Ko_Custom
        ST2.Resist_Ko_M = ST1.Resist_Ko_M
        ST2.Resist_Kp = ST1.Resist_Kp
        ST2.Resist_KpDIV = ST1.Resist_KpDIV
        ST2.Resist_KpMult = ST1.Resist_KpMult
        ST2.Stage_Duration = ST1.Stage_Duration
        ST2.Stage_EndDate = ST1.Stage_EndDate
        ST2.Stage_Overlap = ST1.Stage_Overlap
        ST2.Stage_StartDate = ST1.Stage_StartDate
        ST2.UndrainedAnalysis = ST1.UndrainedAnalysis
        ST2.Use_FS_Embed = ST1.Use_FS_Embed
        ST2.Use_FS_PAS = ST1.Use_FS_PAS
        ST2.Use_FS_ROT = ST1.Use_FS_ROT
        ST2.UseConventional = ST1.UseConventional
        ST2.UseFE = ST1.UseFE
        ST2.UseSprings = ST1.UseSprings
        ST2.UseWallAxial = ST1.UseWallAxial
        ST2.UseWallFRA = ST1.UseWallFRA
        ST2.UseWallFRP = ST1.UseWallFRP
        ST2.UseWallFS = ST1.UseWallFS
        ST2.UseWallKaC = ST1.UseWallKaC
        ST2.UseWallKpC = ST1.UseWallKpC
        ST2.Resist_UseCaquot = ST1.Resist_UseCaquot
        ST2.Resist_CaquotEquation = ST1.Resist_CaquotEquation
        ST2.Clough_Factors = ST1.Clough_Factors
        ST2.STRIP_BETA = ST1.STRIP_BETA
        ST2.Use_Zcut = ST1.Use_Zcut
        ST2.Zcut = ST1.Zcut
        ST2.UseSimpleSpanMoments = ST1.UseSimpleSpanMoments

        ' With the flag set, ST2's MultCode list is rebuilt from clones of ST1's entries, so it
        ' ends with the same count, for example three entries for three. Any exception during the
        ' copy is swallowed, and at most one UseCode = True entry is added, only when nothing was
        ' copied.
        If CopySoilCodeOptionsB = True Then
            ST2.SoilCode_Case = ST1.SoilCode_Case
            ST2.SoilCode_Index = ST1.SoilCode_Index
            ST2.SoilCode_Use = ST1.SoilCode_Use
            ST2.UseMultipleCodes = ST1.UseMultipleCodes
            ' Clearing first means entries that ST2 already had never survive alongside the copied
            ' ones.
            ST2.MultCode.Clear()
            Try
                For Each MC As MOD_StageClass.MultCodeUse In ST1.MultCode
                    ST2.MultCode.Add(MC.Clone)
                Next
            Catch ex As Exception
                Dim Ncodes As Integer = UserSoilCodes.Count - 1
                If ST2.MultCode.Count = 0 Then
                    ST2.MultCode.Add(New MOD_StageClass.MultCodeUse With {.UseCode = True})
                End If
            End Try

            'multi layer here
        Else
            ' Without the flag, ST2's existing MultCode entries are kept as they are. One entry
            ' with UseCode = False is added only when the list is empty, so afterwards the list
            ' holds at least one item unless an exception is raised and swallowed here.
            Try
                Dim Ncodes As Integer = UserSoilCodes.Count - 1
                If ST2.MultCode.Count = 0 Then
                    ST2.MultCode.Add(New MOD_StageClass.MultCodeUse With {.UseCode = False})
                End If
            Catch ex As Exception

            End Try
        End If

        ST2.mElasticLoads = ST1.mElasticLoads
        ST2.Resist_UseLancellotta = ST1.Resist_UseLancellotta
        ST2.EQ_ax = ST1.EQ_ax
        ST2.EQ_ay = ST1.EQ_ay
        ST2.EQ_az = ST1.EQ_az
        ST2.EQ_UseCodeAx = ST1.EQ_UseCodeAx
        ST2.EQ_CodeIndex = ST1.EQ_CodeIndex
        ST2.EQ_Hexc = ST1.EQ_Hexc
        ST2.EQ_Method = ST1.EQ_Method
        ST2.EQ_Use = ST1.EQ_Use
        ST2.EQ_B = ST1.EQ_B
        ST2.EQ_kFlag = ST1.EQ_kFlag
        ST2.EQ_Ru = ST1.EQ_Ru
        ST2.EQ_Ubot = ST1.EQ_Ubot
        ST2.EQ_Utop = ST1.EQ_Utop
        ST2.EQ_Zbot = ST1.EQ_Zbot
        ST2.EQ_Ztop = ST1.EQ_Ztop
        ST2.EQ_aHbase = ST1.EQ_aHbase
        ST2.EQ_aMax = ST1.EQ_aMax
        ST2.EQ_DXallowDes = ST1.EQ_DXallowDes
        ST2.EQ_Gamma = ST1.EQ_Gamma
        ST2.EQ_R = ST1.EQ_R
        ST2.EQ_kH = ST1.EQ_kH
        ST2.EQ_Kv_DH = ST1.EQ_Kv_DH
        ST2.EQ_S = ST1.EQ_S
        ST2.EQ_St = ST1.EQ_St
        ST2.EQ_Tc = ST1.EQ_Tc
        ST2.EQ_vMax = ST1.EQ_vMax
        ST2.EQ_VmaxByAmax = ST1.EQ_VmaxByAmax
        ST2.EQ_ZS = ST1.EQ_ZS
        ST2.EQ_Fo = ST1.EQ_Fo
        ST2.EQ_UseCodeAx = ST1.EQ_UseCodeAx
        ST2.EQ_SoilType = ST1.EQ_SoilType
        ST2.EQ_WallIsRigid = ST1.EQ_WallIsRigid
        ST2.EQ_Rmethod = ST1.EQ_Rmethod
        ST2.EQ_ITA_alpha = ST1.EQ_ITA_alpha
        ST2.EQ_ITA_beta = ST1.EQ_ITA_beta
        ST2.EQ_ITA_Us = ST1.EQ_ITA_Us
        ST2.EQ_UseWallInertia = ST1.EQ_UseWallInertia
        ST2.EQ_UseCustomHwall = ST1.EQ_UseCustomHwall
        ST2.EQ_Hwall = ST1.EQ_Hwall
        ST2.UseNetWaterForceMethod = ST1.UseNetWaterForceMethod
        ST2.Use50PerCentLimitStiffProfiles = ST1.Use50PerCentLimitStiffProfiles
        ST2.EQ_HydroDynamic_UsePressures = ST1.EQ_HydroDynamic_UsePressures

        ST2.Use_UserTiebackGEOFS = ST1.Use_UserTiebackGEOFS
        ST2.FS_TiebackGEO = ST1.FS_TiebackGEO
        ST2.Use_UserTiebackSTRFS = ST1.Use_UserTiebackSTRFS
        ST2.FS_TiebackSTR = ST1.FS_TiebackSTR

        ST2.PassiveMaxPressure = ST1.PassiveMaxPressure
        ST2.UseMaxPassivePressure = ST1.UseMaxPassivePressure
        ST2.UseElasticityRigidityEquations = ST1.UseElasticityRigidityEquations
        ST2.PARATIE_UseConventionalFS = ST1.PARATIE_UseConventionalFS
        ST2.UseLongTermConditions = ST1.UseLongTermConditions
        ST2.UseWedgeOptimization = ST1.UseWedgeOptimization
        ST2.Wedge_PAS_DX = ST1.Wedge_PAS_DX
        ST2.Wedge_ACT_DX = ST1.Wedge_ACT_DX
        ST2.Wedge_ForceACT = ST1.Wedge_ForceACT
        ST2.Wedge_ForcePAS = ST1.Wedge_ForcePAS
        ST2.Wedge_ACTmax = ST1.Wedge_ACTmax
        ST2.Wedge_ACTmin = ST1.Wedge_ACTmin
        ST2.Wedge_PASmax = ST1.Wedge_PASmax
        ST2.Wedge_PASmin = ST1.Wedge_PASmin
        ST2.UseDifferentCenterWaterEL = ST1.UseDifferentCenterWaterEL
        ST2.OptionStoreIntermediateSlopes = ST1.OptionStoreIntermediateSlopes
        ST2.IncludeWallFrictionForClays = ST1.IncludeWallFrictionForClays
        ST2.SlopeCharacterize = ST1.SlopeCharacterize
        ST2.FSslopeMinSuggested = ST1.FSslopeMinSuggested
        ST2.Calculate_AxialGEO = ST1.Calculate_AxialGEO
        ST2.LoadTestIndex = ST1.LoadTestIndex
        ST2.LateralLoadIndex = ST1.LateralLoadIndex


        ' ST2's CustomSlopeSurface list is cleared before the source is checked. If ST1's list is
        ' Nothing, ST2 therefore ends with an empty list and the sub returns.
        If CopyCustomSlopeSurfaces = True Then
            Dim myS As New SurfaceLine
            ST2.CustomSlopeSurface.Clear()
            If ST1.CustomSlopeSurface Is Nothing Then
                Exit Sub
            End If
            ' Each new SurfaceLine is added before Copy runs, so that ST2.CustomSlopeSurface(i)
            ' exists as the target. myS serves only as the instance through which Copy is called.
            For i = 0 To ST1.CustomSlopeSurface.Count - 1
                ST2.CustomSlopeSurface.Add(New SurfaceLine)
                myS.Copy(ST1.CustomSlopeSurface(i), ST2.CustomSlopeSurface(i))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each support keeps arrays indexed by stage. This copies slot MyN1 into slot MyN2 for every
    ''' support in SP. For example, MyN1 = 2 and MyN2 = 3 overwrites each support's stage-3 values
    ''' with its stage-2 values, including result fields such as ResultsExist, moments and shears.
    ''' </summary>
    Public Sub CopyStage_Supports(ByRef SP() As MOD_Supports.Support, ByVal MyN1 As Integer, ByVal MyN2 As Integer)
        ' Any statement that fails, such as a stage index beyond one support's array bounds, is
        ' skipped and execution continues with the next assignment. The remaining fields and
        ' supports are still copied.
        On Error Resume Next

        Dim i As Integer
        Dim MyNsupports As Integer
        Dim IstageTo As Integer
        Dim IstageFrom As Integer

        ' GetUpperBound gives the last index, so the loop covers all elements from 0 to that
        ' bound.
        MyNsupports = SP.GetUpperBound(0)
        IstageFrom = MyN1
        IstageTo = MyN2
        For i = 0 To MyNsupports

            SP(i).AutoLength(IstageTo) = SP(i).AutoLength(IstageFrom)
            SP(i).Fx(IstageTo) = SP(i).Fx(IstageFrom)
            SP(i).IsActive(IstageTo) = SP(i).IsActive(IstageFrom)
            SP(i).IsFixedatEnd(IstageTo) = SP(i).IsFixedatEnd(IstageFrom)
            SP(i).IsFixedatWall(IstageTo) = SP(i).IsFixedatWall(IstageFrom)
            SP(i).IsPrestressed(IstageTo) = SP(i).IsPrestressed(IstageFrom)
            SP(i).Pall(IstageTo) = SP(i).Pall(IstageFrom)
            SP(i).PallGEO(IstageTo) = SP(i).PallGEO(IstageFrom)
            SP(i).PallSTR(IstageTo) = SP(i).PallSTR(IstageFrom)
            SP(i).Prestress(IstageTo) = SP(i).Prestress(IstageFrom)
            SP(i).Pult(IstageTo) = SP(i).Pult(IstageFrom)
            SP(i).PultGEO(IstageTo) = SP(i).PultGEO(IstageFrom)
            SP(i).PultSTR(IstageTo) = SP(i).PultSTR(IstageFrom)
            SP(i).ResultsExist(IstageTo) = SP(i).ResultsExist(IstageFrom)
            SP(i).StressCheck(IstageTo) = SP(i).StressCheck(IstageFrom)
            SP(i).wL(IstageTo) = SP(i).wL(IstageFrom)
            SP(i).ThermalE(IstageTo) = SP(i).ThermalE(IstageFrom)
            SP(i).TreatSlabAsPlug(IstageTo) = SP(i).TreatSlabAsPlug(IstageFrom)
            SP(i).ML(IstageTo) = SP(i).ML(IstageFrom)
            SP(i).MR(IstageTo) = SP(i).MR(IstageFrom)
            SP(i).MCFactored(IstageTo) = SP(i).MCFactored(IstageFrom)
            SP(i).MLfactored(IstageTo) = SP(i).MLfactored(IstageFrom)
            SP(i).MRfactored(IstageTo) = SP(i).MRfactored(IstageFrom)
            SP(i).MxULTtop(IstageTo) = SP(i).MxULTtop(IstageFrom)
            SP(i).VL(IstageTo) = SP(i).VL(IstageFrom)
            SP(i).VR(IstageTo) = SP(i).VR(IstageFrom)
            SP(i).VLfactored(IstageTo) = SP(i).VLfactored(IstageFrom)
            SP(i).VRfactored(IstageTo) = SP(i).VRfactored(IstageFrom)
            SP(i).VultL(IstageTo) = SP(i).VultL(IstageFrom)
            SP(i).VultR(IstageTo) = SP(i).VultR(IstageFrom)
            SP(i).uBottom(IstageTo) = SP(i).uBottom(IstageFrom)
        Next i
    End Sub
    ''' <summary>
    ''' ST1.SurfaceL has no error handling, so it must already be allocated. A Nothing array raises
    ''' an exception to the caller.
    ''' </summary>
    Public Sub CopyStage_Surfaces(ByRef ST1 As MOD_StageClass.Stage, ByRef ST2 As MOD_StageClass.Stage, ByRef CopyMethodsB As Boolean)
        Dim i As Integer
        Dim Ns As Integer
        Ns = ST1.SurfaceL.GetUpperBound(0)
        ' ReDim Preserve sizes ST2's array to match the source exactly. It grows or shrinks ST2,
        ' and every slot from 0 to Ns is then overwritten.
        ReDim Preserve ST2.SurfaceL(Ns)
        For i = 0 To Ns
            ST2.SurfaceL(i) = ST1.SurfaceL(i)
        Next
        ' The method copy here always passes False for soil codes and slope surfaces. ST2
        ' therefore keeps its own MultCode entries, with one default added if its list is empty,
        ' and its CustomSlopeSurface list is left untouched.
        If CopyMethodsB = True Then CopyStage_Methods(ST1, ST2, False, True, False)
    End Sub
    ''' <summary>
    ''' Scans positions Nstart to Nfin inclusive for the first character equal to the first
    ''' character of MyChar. For example, "ab,cd" with 0, 4 and "," gives "ab", or "ab," when the
    ''' delimiter is kept. It returns "" when there is no match or an index falls outside MyS.
    ''' Without MyChar the text runs to the end of the line, and the delimiter is left out unless
    ''' ExcludeLastChar is False.
    ''' </summary>
    Public Function GetTextToChar(ByVal MyS As String, ByVal Nstart As Integer, ByVal Nfin As Integer, Optional ByVal MyChar As String = vbCrLf, Optional ByVal ExcludeLastChar As Boolean = True) As String
        ' Only the first character of MyChar is compared, so with the default vbCrLf the scan
        ' stops at the carriage return.
        Dim MyChar1 As Integer
        Dim MyChar2 As Integer
        Dim MyEND As Integer
        Dim i As Integer
        Try
            For i = Nstart To Nfin
                ' Substring raises an exception once i passes the end of MyS. The outer Catch
                ' turns that into an empty result instead of a partial one.
                MyChar1 = Asc(MyS.Substring(i, 1))
                MyChar2 = Asc(MyChar)
                Try
                    MyS.Substring(i, 1)
                    MyS.Substring(i + 1, 1)
                Catch
                End Try
                If MyChar1 = MyChar2 Then
                    MyEND = i
                    If ExcludeLastChar Then
                        Return MyS.Substring(Nstart, MyEND - Nstart)
                    Else
                        Return MyS.Substring(Nstart, MyEND + 1 - Nstart)
                    End If
                End If
            Next
            ' The scan reached Nfin without finding the character.
            Return ""
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' The text from Nstart up to the first MyChar is returned, and Nstart is moved past the
    ''' delimiter. For example, "ab,cd" with Nstart 0 and "," gives "ab" and leaves Nstart at 3.
    ''' </summary>
    Public Function GetTextToCharNew(ByRef MyS As String, ByRef Nstart As Integer, ByRef MyChar As Char) As String
        Try
            ' IndexOf returns -1 when the character is missing. The negative length then makes
            ' Substring throw, so the result is an empty string and Nstart is left unchanged.
            Dim Nend As Integer = MyS.IndexOf(MyChar, Nstart)
            Dim Length As Integer = Nend - Nstart
            Dim Line As String = MyS.Substring(Nstart, Length)
            ' A carriage-return delimiter is taken to be followed by a line feed, so two
            ' characters are skipped. Any other character skips one.
            If Asc(MyChar) = 13 Then Nstart = Nend + 2 Else Nstart = Nend + 1
            Return Line
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' With a string delimiter, text is assigned only when the delimiter lies beyond Nstart. If it
    ''' sits exactly at Nstart, or is not found, nothing is assigned and the function returns
    ''' Nothing. Nstart moves only when PassNnextToNstartB is True.
    ''' </summary>
    Public Function GetTextToCharNew(ByRef MyS As String, ByRef Nstart As Integer, ByVal MyChar As String, ByVal ExcludeLastChar As Boolean, ByRef PassNnextToNstartB As Boolean) As String
        Try
            Dim Nend As Integer = MyS.IndexOf(MyChar, Nstart)
            Dim Length As Integer = Nend - Nstart
            If Nend > Nstart Then
                If ExcludeLastChar Then
                    GetTextToCharNew = MyS.Substring(Nstart, Length)
                Else
                    ' Length + 1 keeps just the first character of the delimiter. With vbCrLf, the
                    ' carriage return is kept and the line feed is dropped.
                    GetTextToCharNew = MyS.Substring(Nstart, Length + 1)
                End If
            End If
            If PassNnextToNstartB = True Then
                ' vbCrLf is two characters, so the cursor skips both. For example, "ab" & vbCrLf &
                ' "c" from 0 leaves Nstart at 4.
                If MyChar = vbCrLf Then Nstart = Nend + 2 Else Nstart = Nend + 1
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads one CRLF-terminated line from Nstart. For example, "12" &amp; vbCrLf &amp; "34" from 0
    ''' returns "12" and sets Nstart to 4, the start of the next line.
    ''' </summary>
    Public Function GetTextToCharNew(ByRef MyS As String, ByRef Nstart As Integer) As String
        Try
            ' If no CRLF follows Nstart, IndexOf gives -1 and Substring throws. The call then
            ' returns an empty string and leaves Nstart where it was, so callers looping on Nstart
            ' must stop on their own.
            Dim Nend As Integer = MyS.IndexOf(vbCrLf, Nstart)
            Dim Length As Integer = Nend - Nstart
            Dim Line As String = MyS.Substring(Nstart, Length)
            Nstart = Nstart + Line.Length + 2
            Return Line
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Unlike the String overload above, this one always moves Nstart by the line length plus one.
    ''' It therefore fits one-character delimiters. For example, "a;b" from 0 with ";" gives "a" and
    ''' moves Nstart to 2.
    ''' </summary>
    Public Function GetTextToCharNew(ByRef MyS As String, ByRef Nstart As Integer, ByRef MyChar As String, ByRef tempB As Boolean) As String
        Try
            Dim Nend As Integer = MyS.IndexOf(MyChar, Nstart)
            Dim Length As Integer = Nend - Nstart
            Dim Line As String = MyS.Substring(Nstart, Length)
            Nstart = Nstart + Line.Length + 1
            Return Line
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' LineInput strips the line terminator, so vbCrLf is appended to let the CRLF-searching
    ''' overloads of GetTextToCharNew find the line's end. n is reset to 0 as the cursor into the
    ''' new line. nFILE is a file number from the Visual Basic FileOpen family.
    ''' </summary>
    Public Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer)
        e = LineInput(nFILE) & vbCrLf
        n = 0
    End Sub
    Public Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer, ByRef skipNlines As Integer)
        Dim I As Integer
        ' Discards skipNlines lines before the one kept. A value of 0 or less skips none and
        ' behaves like the shorter overload.
        For I = 1 To skipNlines
            LineInput(nFILE)
        Next
        e = LineInput(nFILE) & vbCrLf
        n = 0
    End Sub
    ''' <summary>
    ''' Fills only entries 0 and 1 and does not resize U, so the caller must pass an array with at
    ''' least two elements. Each letter field is a multiplier for one kind of quantity. Each
    ''' r-prefixed field is a whole number paired with the factor of the same letter.
    ''' </summary>
    Public Sub SetUnitConversion(ByRef U() As UnitConversion)

        'conversion to metric(cm kg) from "SI" (inch lbs)
        U(0).A = 0.15500031000062
        U(0).c = 20.876826722338204700195040671155
        U(0).D = 0.39370078740157477240379855745843
        U(0).Dx = 0.39370078740157477240379855745843
        U(0).E = 0.14492753623188405797101449275362
        U(0).F = 0.22471910112359550561797752808989
        U(0).fc = 0.145
        U(0).g = 6.3694267515923566878980891719745
        U(0).I = 0.02402509610028829797056523411412
        U(0).L = 3.2808398950131233595800524934383
        U(0).M = 0.73746312684365781710914454277287
        U(0).S = 0.020876826722338204700195040671155
        U(0).Sx = 0.061023744094732274937299362424234
        U(0).W = 68.540095956134338356564127422916
        U(0).PR = 0.145
        U(0).Fsub = 0.0729224348
        U(0).rA = 2
        U(0).rc = 3
        U(0).rD = 3
        U(0).rDx = 3
        U(0).rE = 1
        U(0).rF = 3
        U(0).rg = 3
        U(0).rfc = 1
        U(0).rI = 1 '1 does not round
        U(0).rL = 3
        U(0).rM = 2
        U(0).rS = 4
        U(0).rSx = 1
        U(0).rW = 2

        'from "SI" (inch lbs) to SI(m kg)
        U(1).A = 6.4516
        U(1).c = 0.0479
        U(1).D = 2.54
        U(1).Dx = 2.54
        U(1).E = 6.9
        U(1).F = 4.45
        U(1).fc = 6.8965517241379310344827586206897
        U(1).g = 0.157
        U(1).I = 41.623142560000005
        U(1).L = ft_m
        U(1).M = 1.356
        U(1).S = 47.9
        U(1).Sx = 16.387064000000002
        U(1).W = 0.01459
        U(1).PR = 6.8965517241379310344827586206897
        U(1).Fsub = 13.713200920164558
        U(1).rA = 2
        U(1).rc = 3
        U(1).rD = 3
        U(1).rDx = 3
        U(1).rE = 1
        U(1).rF = 3
        U(1).rg = 3
        U(1).rfc = 1
        U(1).rI = 1 '1 does not round
        U(1).rL = 3
        U(1).rM = 2
        U(1).rS = 4
        U(1).rSx = 1
        U(1).rW = 2
    End Sub

    ''' <summary>
    ''' ReDim Preserve gives U seven entries, 0 through 6, and keeps any values already there. Every
    ''' field set below is then overwritten. Dmm is written only in entries 0 and 1, so entries 2 to
    ''' 6 keep their earlier Dmm, or the type's default for newly created elements.
    ''' </summary>
    Public Sub SetNewUnitConversions(ByRef U() As UnitConversion)
        Dim i As Integer = 0

        ReDim Preserve U(6)

        'conversion to metric(m kg) from "SI" (inch lbs)
        i = 0
        U(i).A = 6.4516                         'cm^2 to in^2
        U(i).c = 0.0479
        U(i).D = 2.54                            'mm to inch
        U(i).Dx = 2.54                           'cm to inch
        U(i).Dmm = 0.039370078740157480314960629921259843   'inch to mm
        U(i).E = 6.9                            'cm^3 to in^3
        U(i).F = 4.45                           'kN to kips
        U(i).fc = 6.8965517241379310344827586206897      'MPa to ksi
        U(i).g = 0.157                          'daN/cm^3 to lb/ft^3
        U(i).I = 41.623142560000005             'cm^4 to in^4
        U(i).L = ft_m                         'm to ft
        U(i).M = 1.356
        U(i).S = 47.9                           'MPa to psf
        U(i).Sx = 16.387064000000002            'cm^3 to in^3
        U(i).W = 0.01459                        'kN to kips
        U(i).PR = 6.8965517241379310344827586206897     'Mpa to ksi
        U(i).Fsub = 271.5556612215587
        U(i).rA = 3
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 4
        U(i).rSx = 1
        U(i).rW = 2

        'equal units
        i = 1
        U(i).A = 1
        U(i).c = 1
        U(i).D = 1
        U(i).Dx = 1
        U(i).Dmm = 1
        U(i).E = 1
        U(i).F = 1
        U(i).fc = 1
        U(i).g = 1
        U(i).I = 1
        U(i).L = 1
        U(i).M = 1
        U(i).S = 1
        U(i).Sx = 1
        U(i).W = 1
        U(i).PR = 1
        U(i).Fsub = 1
        U(i).rA = 2
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 4
        U(i).rSx = 1
        U(i).rW = 2

        'm,kN to cm daN
        i = 2
        U(i).A = 0.01
        U(i).c = 0.001
        U(i).D = 0.1
        U(i).Dx = 0.1
        U(i).E = 1
        U(i).F = 0.001
        U(i).fc = 1
        U(i).g = 0.001
        U(i).I = 0.00010000000000000002
        U(i).L = 1
        U(i).M = 0.001
        U(i).S = 0.001
        U(i).Sx = 0.0010000000000000002
        U(i).W = 0.001
        U(i).PR = 1000
        ' Fsub is copied from F, so F must be assigned first. Moving this line above the F
        ' assignment would copy a stale or default value.
        U(i).Fsub = U(i).F
        U(i).rA = 2
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 4
        U(i).rSx = 1
        U(i).rW = 2

        'from SI to KG-MM-S
        i = 3
        U(i).A = 1
        U(i).c = 9.80665
        U(i).D = 1
        U(i).Dx = 1
        U(i).E = 0.00980665
        U(i).F = 9.80665
        U(i).fc = 0.00980665
        U(i).g = 9.80665
        U(i).I = 1
        U(i).L = 1
        U(i).M = 9.80665
        U(i).S = 9.80665
        U(i).Sx = 1
        U(i).W = 9.80665
        U(i).PR = 9.80665
        U(i).Fsub = U(i).F
        U(i).rA = 2
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 2
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 3
        U(i).rSx = 1
        U(i).rW = 2

        'from SI to CM G S
        i = 4
        U(i).A = 1
        U(i).c = 0.00980665
        U(i).D = 1
        U(i).Dx = 1
        U(i).E = 0.0980665
        U(i).F = 0.00980665
        U(i).fc = 0.0980665
        U(i).g = 0.00980665
        U(i).I = 1
        U(i).L = 1
        U(i).M = 0.00980665
        U(i).S = 0.00980665
        U(i).Sx = 1
        U(i).W = 0.00980665
        U(i).PR = 98.06649999999999
        U(i).Fsub = U(i).F
        U(i).rA = 2
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 4
        U(i).rSx = 1
        U(i).rW = 2


        'from SI to H2Des
        i = 5
        U(i).A = 10000
        U(i).c = 1
        U(i).D = 100
        U(i).Dx = 100
        U(i).E = 1
        U(i).F = 1
        U(i).fc = 1
        U(i).g = 1
        ' 10 ^ 8 and 10 ^ 6 are evaluated as Double, giving 100000000 and 1000000. The paired rI
        ' and rSx of 6 differ from the 1 used in the other entries.
        U(i).I = (10 ^ 8) '(cmDes)^4
        U(i).L = 1
        U(i).M = 1
        U(i).S = 1
        U(i).Sx = 10 ^ 6 '(cmDes)^3
        U(i).W = 1
        U(i).PR = 1
        U(i).Fsub = U(i).F
        U(i).rA = 8
        U(i).rc = 6
        U(i).rD = 6
        U(i).rDx = 6
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 6
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 3
        U(i).rSx = 6
        U(i).rW = 2

        ' Entry 6 matches entry 2 in A, c, D, Dx, E, fc, I, L and Sx. It keeps F, g, M, S, W and
        ' PR at 1 where entry 2 scales them.
        i = 6
        U(i).A = 0.01
        U(i).c = 0.001
        U(i).D = 0.1
        U(i).Dx = 0.1
        U(i).E = 1
        U(i).F = 1
        U(i).fc = 1
        U(i).g = 1
        U(i).I = 0.00010000000000000002
        U(i).L = 1
        U(i).M = 1
        U(i).S = 1
        U(i).Sx = 0.0010000000000000002
        U(i).W = 1
        U(i).PR = 1
        U(i).Fsub = U(i).F
        U(i).rA = 2
        U(i).rc = 3
        U(i).rD = 3
        U(i).rDx = 3
        U(i).rE = 1
        U(i).rF = 3
        U(i).rg = 3
        U(i).rfc = 1
        U(i).rI = 1 '1 does not round
        U(i).rL = 3
        U(i).rM = 2
        U(i).rS = 4
        U(i).rSx = 1
        U(i).rW = 2

    End Sub

End Module
