'''<summary>
'''Module containing warning checks, as user messages in console of the software
'''</summary>
Partial Module MOD_Warnings
    ''' <summary>
    ''' Scans one design section and adds console warnings to W by testing computed values against
    ''' the standard warning templates in STW, each picked by a fixed warning number. The values
    ''' tested are wall mesh values, settlement setup, tieback diameter, safety factors and lengths,
    ''' geotechnical versus structural capacity, and axisymmetric hoop results. A typical check
    ''' reads a value, asks STW(i).CompareToValue whether it triggers, and if so calls
    ''' AddFromStandardWarning with the section, wall, stage and item indices plus context text.
    ''' Several checks then set ValueRec on the last entry of W, treating it as the warning just
    ''' added. Warnings_TiebackSections passes each qualifying tieback to Warnings_TiebackSection,
    ''' and several routines discard exceptions so that a failing check ends quietly.
    ''' </summary>
    Public Sub Warnings_MeshDensity_Nodes(ByRef DS As MOD_DesignSection.DesignSection, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer)

        Dim i As Integer
        Dim d As Double
        Dim iStage As Integer

        Dim iw As Integer

        'Wall mesh-computational node density - warning
        If DS.UseConventional Then
            ' The loop runs from 0 through GetNumberOfWalls inclusive, and iw serves both to pick
            ' Staging(iw) and as the wall and item index of any warning raised.
            For iw = 0 To DS.GetNumberOfWalls
                d = DS.Staging(iw).MyWall.Nd
                i = 69
                ' Warnings 69 and 70 test the same Nd value against two separate templates, so a
                ' wall can raise both, either or neither, depending on each template's own
                ' comparison.
                If STW(i).CompareToValue(STW(i), d) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                              iw, -1, iw,
                                              " (Wall " & CStr(iw) & ")",
                                              d,
                                              " (Wall " & CStr(iw) & ")")
                End If
                d = DS.Staging(iw).MyWall.Nd
                i = 70
                If STW(i).CompareToValue(STW(i), d) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                              iw, -1, iw,
                                              " (Wall " & CStr(iw) & ")",
                                              d,
                                              " (Wall " & CStr(iw) & ")")
                End If

            Next
        End If
        ' With springs in use, the value checked is the number of mesh divisions along the wall
        ' rather than Nd.
        If DS.UseSprings Then
            For iw = 0 To DS.GetNumberOfWalls
                ' Wall length divided by mesh size, rounded to a whole count with Math.Round's
                ' default banker's rounding: L = 12 and PARATIE_Mesh = 0.5 give 24, while 12.5
                ' divisions round to 12.
                d = Math.Round(DS.Staging(iw).MyWall.L / DS.PARATIE_Mesh, 0)
                i = 71
                If STW(i).CompareToValue(STW(i), d) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                              iw, -1, iw,
                                              " (Wall " & CStr(iw) & ")",
                                              d,
                                              " (Wall " & CStr(iw) & ")")
                End If
                ' Warning 72 reuses the count d computed for warning 71 without recomputing it.
                i = 72
                If STW(i).CompareToValue(STW(i), d) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                              iw, -1, iw,
                                              " (Wall " & CStr(iw) & ")",
                                              d,
                                              " (Wall " & CStr(iw) & ")")
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Per stage, checks the first wall and, when UseRightWall is set, also Staging(1). It raises
    ''' warning 66 when settlements are calculated without Clough factors, and warning 67 when no
    ''' clay is found below the lower ground level within the sampled depth and UseSlopeFSforClough
    ''' is off.
    ''' </summary>
    Public Sub Warnings_Settlement(ByRef DS As MOD_DesignSection.DesignSection, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim i As Integer
        Dim e As Double
        Dim eTop As Double
        Dim eFinal As Double
        Dim deY As Double
        Dim iStage As Integer

        Dim j As Integer

        Dim v As Object
        Try
            Dim LastSupport As Integer = DS.Supports.Count - 1
        Catch ex As Exception

        End Try
        ' Builds a working soil code from a clone of the first user soil code and sets every
        ' listed partial factor on the clone to 1, so the soil lookups below use this code with
        ' those factors at 1.
        Dim MySoilCode As New MOD_SoilCodes.General_SoilCode(0)
        MySoilCode.S(0) = MOD_SoilCodes.UserSoilCodes(0).S(0).Clone
        MySoilCode.S(0).F_ANCH_P = 1
        MySoilCode.S(0).F_ANCH_T = 1
        MySoilCode.S(0).F_C = 1
        MySoilCode.S(0).F_EQ = 1
        MySoilCode.S(0).F_Fr = 1
        MySoilCode.S(0).F_LP = 1
        MySoilCode.S(0).F_LV = 1
        MySoilCode.S(0).F_Su = 1
        MySoilCode.S(0).F_Wall = 1
        MySoilCode.S(0).F_gDSTAB = 1
        MySoilCode.S(0).F_gSTAB = 1
        MySoilCode.S(0).F_RES = 1

        'WARNING 66, 67: Settlements
        Try
            ' Stages run 0 through GetNumberOfStages inclusive. Each stage has its own Try, so an
            ' exception such as indexing an empty surface array ends only that stage, and it also
            ' skips that stage's right-wall check.
            For iStage = 0 To DS.GetNumberOfStages
                Try
                ' Index of the last point of the left surface. Its elevation is compared with the
                ' first point of the right surface and with the wall top to find the top and
                ' bottom levels.
                Dim SoilsCLOUGH_GW As Integer = DS.Staging(0).S(iStage).SurfaceL.GetUpperBound(0)
                Dim SoilsCLOUGH_YTOP As Double = Math.Max(DS.Staging(0).S(iStage).SurfaceL(SoilsCLOUGH_GW).Y, DS.Staging(0).S(iStage).SurfaceR(0).Y)
                SoilsCLOUGH_YTOP = Math.Max(SoilsCLOUGH_YTOP, DS.Staging(0).MyWall.Top)

                Dim SoilsCLOUGH_YBOT As Double = Math.Min(DS.Staging(0).S(iStage).SurfaceL(SoilsCLOUGH_GW).Y, DS.Staging(0).S(iStage).SurfaceR(0).Y)
                SoilsCLOUGH_YBOT = Math.Min(SoilsCLOUGH_YBOT, DS.Staging(0).MyWall.Top)

                ' The height is the spread between the highest and lowest of those levels, clamped
                ' at zero. For example, surfaces at 10 and 4 with the wall top at 10 give YTOP 10,
                ' YBOT 4 and H 6.
                Dim SoilsCLOUGH_H As Double = SoilsCLOUGH_YTOP - SoilsCLOUGH_YBOT : SoilsCLOUGH_H = Math.Max(SoilsCLOUGH_H, 0.0#)
                ' Both settlement warnings are considered only for stages flagged for settlement
                ' calculation.
                If DS.Staging(0).S(iStage).SETTL_Calc Then
                    If DS.Staging(0).S(iStage).Clough_Factors = False Then
                        v = "Clouph Factors for stage settlements not used"
                        i = 66
                        STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                    0, iStage, iStage,
                    " (1st wall)",
                    v,
                    "( 1st Wall)")
                    End If
                    ' With zero height no soil is sampled, so warning 67 cannot fire for this
                    ' wall.
                    If SoilsCLOUGH_H > 0 Then
                        'Soil Considered Clay
                        deY = 1.5 * SoilsCLOUGH_H / 15.0#
                        ' Sixteen samples spaced deY apart go down from YBOT to YBOT minus 1.5·H.
                        ' For H = 6, deY = 0.6 and the last sample sits 9 below YBOT.
                        For j = 0 To 15
                            Dim eYcSoil As Double = SoilsCLOUGH_YBOT - deY * j
                            Dim MySoil As MODsoils.Soil = SoilAt_XYZ(iStage, DS.Staging(0).MyWall.X, eYcSoil, DS.Staging(0).S(iStage), MyB, DS.Staging(0).MyWall, P3.Soils, MySoilCode, False, DS, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                            ' The first sample with SoilType 1 jumps to LeftWallDone, which skips
                            ' warning 67 but still runs the right-wall check.
                            If MySoil.SoilType = 1 Then GoTo LeftWallDone
                        Next
                        ' Reached only when none of the 16 samples returned SoilType 1.
                        If DS.UseSlopeFSforClough = False Then
                            i = 67
                            v = "Basal stability used for settlements but no clay layer can be found in influence depth."
                            STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                    0, iStage, iStage,
                    "(1st wall)",
                    v,
                    "( 1st wall)")
                        End If
                    End If
                End If
LeftWallDone:
                ' The right-wall block repeats the left-wall logic on Staging(1), reusing the same
                ' local variables.
                If DS.UseRightWall Then
                    SoilsCLOUGH_GW = DS.Staging(1).S(iStage).SurfaceL.GetUpperBound(0)
                    SoilsCLOUGH_YTOP = Math.Max(DS.Staging(1).S(iStage).SurfaceL(SoilsCLOUGH_GW).Y, DS.Staging(1).S(iStage).SurfaceR(0).Y)
                    SoilsCLOUGH_YTOP = Math.Max(SoilsCLOUGH_YTOP, DS.Staging(1).MyWall.Top)
                    SoilsCLOUGH_YBOT = Math.Min(DS.Staging(1).S(iStage).SurfaceL(SoilsCLOUGH_GW).Y, DS.Staging(1).S(iStage).SurfaceR(0).Y)
                    SoilsCLOUGH_YBOT = Math.Min(SoilsCLOUGH_YBOT, DS.Staging(1).MyWall.Top)

                    SoilsCLOUGH_H = SoilsCLOUGH_YTOP - SoilsCLOUGH_YBOT : SoilsCLOUGH_H = Math.Max(SoilsCLOUGH_H, 0.0#)
                    If DS.Staging(1).S(iStage).SETTL_Calc Then
                        If DS.Staging(1).S(iStage).Clough_Factors = False Then
                            v = "Clouph Factors for stage settlements not used"
                            i = 66
                            STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                    0, iStage, iStage,
                    " (Right Wall)",
                    v,
                    " (Right Wall)")
                        End If
                        If SoilsCLOUGH_H > 0 Then
                            'Soil Considered Clay
                            deY = 1.5 * SoilsCLOUGH_H / 15.0#
                            For j = 0 To 15
                                Dim eYcSoil As Double = SoilsCLOUGH_YBOT - deY * j
                                Dim MySoil As MODsoils.Soil = SoilAt_XYZ(iStage, DS.Staging(1).MyWall.X, eYcSoil, DS.Staging(1).S(iStage), MyB, DS.Staging(1).MyWall, P3.Soils, MySoilCode, False, DS, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                                ' Unlike the left wall, finding clay here jumps to RightWallDone
                                ' past the stage Try, and the loop simply moves on to the next
                                ' stage.
                                If MySoil.SoilType = 1 Then GoTo RightWallDone
                            Next
                            If DS.UseSlopeFSforClough = False Then
                                i = 67
                                v = "Basal stability used for settlements but no clay layer can be found in influence depth."
                                STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                    0, iStage, iStage,
                    "(Right wall)",
                    v,
                     " (Right Wall)")
                            End If
                        End If
                    End If
                End If
                Catch exStage As Exception
                End Try
RightWallDone:
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Decides once whether the service-analysis safety checks apply. It then runs
    ''' Warnings_TiebackSection for each tieback support with a negative WallIndexEnd, passing the
    ''' support's index and its permanence flag, with -1 as the stage index.
    ''' </summary>
    Public Sub Warnings_TiebackSections(ByRef DS As MOD_DesignSection.DesignSection, ByRef TB() As MOD_Tiebacks.Tieback, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer)

        Dim i As Integer
        Dim CheckServiceAnalysisOptions As Boolean = True
        Try

            'WARNING 78, 79: Dfix
            For i = 0 To DS.GetNumberOfStages
                ' If any stage of the first wall uses a soil code or multiple codes, checks 80 to
                ' 83 are switched off for every tieback, not only for that stage.
                If DS.Staging(0).S(i).SoilCode_Use Or DS.Staging(0).S(i).UseMultipleCodes Then
                    CheckServiceAnalysisOptions = False
                    Exit For
                End If
            Next
            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).Type = eSupportType.Tieback Then
                    If DS.Supports(i).WallIndexEnd < 0 Then
                        ' TB is indexed by the support's own Index, not by its position i in
                        ' Supports.
                        Warnings_TiebackSection(TB(DS.Supports(i).Index),
                                            W, STW, DS_Index, DS.Supports(i).Index, DS.Supports(i).WallIndex, -1,
                                            CheckServiceAnalysisOptions, DS.Supports(i).IsPermanent)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Checks one tieback. Warnings 78 and 79 on Dfix always run. When the caller allows
    ''' service-analysis checks, FSgeo and AllSTR are then tested against templates 80 and 82 for
    ''' temporary anchors, or 81 and 83 for permanent ones.
    ''' </summary>
    Public Sub Warnings_TiebackSection(ByRef TB As MOD_Tiebacks.Tieback,
                                       ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef DS_Index As Integer, ByRef TB_Index As Integer, ByRef Windex As Integer, ByRef iST As Integer, ByRef CheckServiceAnalysisOptionsB As Boolean, ByRef IsPermanentB As Boolean)

        Dim eLt As Double
        Dim e As Double
        Dim i As Integer
        Dim v As Object

        'WARNING 78, 79: Dfix
        i = 78
        e = TB.Dfix
        If STW(i).CompareToValue(STW(i), e) Then
            STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
        End If
        ' Both Dfix templates receive the same value, and each applies its own comparison.
        i = 79
        e = TB.Dfix
        If STW(i).CompareToValue(STW(i), e) Then
            STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
        End If
        ' IsPermanentB selects which pair of templates applies, so a tieback raises at most one
        ' FSgeo warning and one AllSTR warning here.
        If CheckServiceAnalysisOptionsB Then
            If IsPermanentB = False Then
                i = 80 : e = TB.FSgeo : If STW(i).CompareToValue(STW(i), e) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
                End If
                i = 82 : e = TB.AllSTR : If STW(i).CompareToValue(STW(i), e) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
                End If
            Else
                'Permanent
                i = 81 : e = TB.FSgeo : If STW(i).CompareToValue(STW(i), e) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
                End If
                i = 83 : e = TB.AllSTR : If STW(i).CompareToValue(STW(i), e) Then
                    STW(i).AddFromStandardWarning(W, STW(i), DS_Index,
                                                      Windex, iST, TB_Index,
                                                      "",
                                                      e,
                                                      "")
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gets each support's minimum free length from MinLengthTiebackSupports and raises warning 84
    ''' for each support whose Lfree is shorter, storing the required length as ValueRec.
    ''' </summary>
    Public Sub Warnings_TiebackSupportsLfree(ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef SL As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim i As Integer
        Dim e As Double
        Dim j As Integer

        Dim v As String
        Dim Lmin() As Double

        'WARNING 84: Tieback length at the dead zone
        Try
            ' If this call throws, Lmin may stay unassigned. The loop below then fails at
            ' GetUpperBound, and its own Try ends the check with no warning 84.
            DS.MinLengthTiebackSupports(SL, MyB, Lmin, DS.UseCustomLineMode, P3)
        Catch ex As Exception

        End Try
        Try
            For i = 0 To Lmin.GetUpperBound(0)
                ' Lmin is read in step with DS.Supports by position i, and a minimum of zero or
                ' less is skipped. For example, Lfree 4.2 with Lmin 5 raises the warning with
                ' value 4.2 and ValueRec "5".
                If Lmin(i) > 0.0# Then
                    If DS.Supports(i).Lfree < Lmin(i) Then

                        j = 84
                        e = Math.Round(DS.Supports(i).Lfree, 3)
                        ' The context text gives the support elevation rounded to three decimals
                        ' and the project length unit, and it is passed as both text arguments.
                        v = ". Support at El. " & CStr(Math.Round(DS.Supports(i).Z, 3)) & " " & P3.GeneralInfo.UnitL
                        STW(j).AddFromStandardWarning(W, STW(j), DS_Index,
                            DS.Supports(i).WallIndex, -1, i,
                            v,
                            e,
                            v)
                        ' The required length is stored unrounded, even though the reported Lfree
                        ' is rounded to three decimals.
                        W(W.Count - 1).ValueRec = CStr(Lmin(i))
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For each tieback support with a negative WallIndexEnd, compares ultimate geotechnical and
    ''' structural capacity on every stage where the support is active.
    ''' </summary>
    Public Sub Warnings_TiebackSupportsLGEO_vs_STR(ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef MyI As MODprojectInfo.ProjectInformation)


        Dim j As Integer
        Dim e As Double
        Dim i As Integer
        Dim k As Integer

        Dim v As String

        Try
            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).Type = eSupportType.Tieback And DS.Supports(i).WallIndexEnd < 0 Then
                    ' IsActive, PultGEO and PultSTR share the stage index k, which is bounded by
                    ' IsActive's upper bound.
                    For k = 0 To DS.Supports(i).IsActive.GetUpperBound(0)
                        If DS.Supports(i).IsActive(k) Then
                            ' Equal capacities raise nothing. For example, PultGEO 350 against
                            ' PultSTR 300 on stage 2 raises warning 94 with value 350, the stage
                            ' named in the text, and the unrounded PultGEO as ValueRec.
                            If DS.Supports(i).PultGEO(k) > DS.Supports(i).PultSTR(k) Then
                                j = 94
                                e = Math.Round(DS.Supports(i).PultGEO(k), 3)
                                v = ". Support at El. " & CStr(Math.Round(DS.Supports(i).Z, 3)) & " " & MyI.UnitL & ", stage " & CStr(k)
                                STW(j).AddFromStandardWarning(W, STW(j), DS_Index,
                        DS.Supports(i).WallIndex, -1, i,
                        v,
                        e,
                        v)
                                W(W.Count - 1).ValueRec = CStr(DS.Supports(i).PultGEO(k))
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For axisymmetric sections only, checks the first wall's hoop results. Depending on wall type
    ''' it checks either the minimum hoop value (warning 95) or the maximum (warning 96), then
    ''' checks the buckling-hoop safety factor on each active stage (warning 97).
    ''' </summary>
    Public Sub Warnings_Axisymmetric(ByRef DS As MOD_DesignSection.DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW As List(Of Warning), ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim i As Integer
        Dim j As Integer
        Dim e As Double
        Dim k As Integer
        Dim v As String

        If DS.ShapeType = eZshape.Axisymmetric Then
            ' Wall types of 1 or less are warned when the smallest hoop value over all results is
            ' negative. Other types are warned when the largest is positive.
            If DS.GetWallSection(0, P3).WallType <= 1 Then
                e = DS.Staging(0).Wres.RES.HoopMinAll
                If e < 0.0# Then
                    j = 95
                    v = "Wall type cannot resist axisymmetric compression (Sheet pile or soldier pile)"
                    STW(j).AddFromStandardWarning(W, STW(j), DS_Index,
                            0, -1, i,
                            v,
                            e,
                            v)
                    W(W.Count - 1).ValueRec = "Change wall type, or inspect if tension is acceptable for base wall"
                End If
            Else
                e = DS.Staging(0).Wres.RES.HoopMaxALL
                j = 96
                If e > 0.0# Then
                    v = "Wall experiences axisymmetric hoop tension (may be acceptable). Please inspect."
                    STW(j).AddFromStandardWarning(W, STW(j), DS_Index,
                            0, -1, i,
                            v,
                            e,
                            v)
                    W(W.Count - 1).ValueRec = "Change wall type, or inspect if compression is acceptable for base wall"

                End If
            End If
            ' Stages run 0 through GetNumberOfStages inclusive, and only stages with an active
            ' base wall and a buckling-hoop FS are checked.
            For i = 0 To DS.GetNumberOfStages
                If DS.Staging(0).S(i).BaseWallIsActive Then
                    If DS.Staging(0).S(i).HasFS_Buckling_Hoop Then
                        e = DS.Staging(0).S(i).FS_BucklingHoop
                        j = 97
                        ' Here the template's ValueRec serves directly as the threshold instead of
                        ' CompareToValue, and the warning fires when the stage FS is below it. The
                        ' value is passed as text rounded to three decimals.
                        If STW(j).ValueRec > e Then
                            v = "Wall safety factor against axisymmetric buckling hoop is smaller than 6 (may be acceptable) on stage " & CStr(i) & ". Please inspect."
                            STW(j).AddFromStandardWarning(W, STW(j), DS_Index,
                            0, i, i,
                            v,
                            CStr(Math.Round(e, 3)),
                            v)
                            W(W.Count - 1).ValueRec = "Change wall type, increase wall thickness. Please inspect."
                        End If
                    End If
                End If
            Next
        End If
    End Sub
End Module
