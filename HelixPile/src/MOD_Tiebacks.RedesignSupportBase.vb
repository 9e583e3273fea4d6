' Resizes a tieback after analysis and refreshes the check ratios that depend on it. The
' structural routines collect every support that points at the selected tieback and find the
' active stage with the largest structural ratio. They size the steel area with Tieback_Amin for
' that stage's axial force, then write the new allowable force and ratios back into every
' collected active stage. The first routine works across all calculated design sections using the
' parallel arrays RED_SP and RED_DS; the single-section routine can also repoint supports to an
' existing matching tieback. The GEO routine redesigns the fixed length on the governing stage,
' copies it to every collected support and re-runs each active stage's support design.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Data.OleDb
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UserDesigner
Imports DevExpress.Utils
Imports System.Reflection
Imports DevExpress.XtraReports.Wizards3
Imports DevExpress.DataProcessing.InMemoryDataProcessor

Partial Module MOD_Tiebacks


    Partial Public Class Tieback
#Region "Properties"
#End Region


#Region "Tieback Design"


        ''' <summary>
        ''' Fills RED_SP and RED_DS, which are returned by reference, and overwrites tempECHO with a
        ''' short sizing report. The tieback object in TB is changed in place by Tieback_Amin, and
        ''' every collected support reads its new allowable force from that same entry afterwards.
        ''' </summary>
        Public Shared Sub Redesign_TiebackSupportBase(ByRef nSP As Integer, ByRef nDS As Integer, ByRef TB() As Tieback, ByRef MyW As MOD_WallResults.WallInstance, ByRef GWT As MODwater.GroundWater, ByRef MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef RED_SP() As Integer, ByRef RED_DS() As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS() As MOD_DesignSection.DesignSection, ByRef tempECHO As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim ii As Integer
            Dim i As Integer

            Dim doOPT As Boolean
            Dim DUM As Double
            Dim TbIndex As Integer
            Dim redIndex As Integer
            Dim lid As Integer
            Dim jd As Integer
            Dim sid As Double
            Dim used_pass As Double
            Dim fb As Double = 1, ff_anc_tb As Double = 1, ff_anc_p As Double = 1
            Dim doSTR As Boolean = False
            Dim nD As Integer


            'find tieback to be optimized
            TbIndex = DS(nDS).Supports(nSP).Index
            ' redIndex is the last used slot, so the first match grows the arrays to one element.
            ' A caller's longer array is trimmed to the match count, and with no match it is left
            ' as passed.
            redIndex = -1

            Dim MaxFGEO As Double, Max_Str_GEO As Double
            Dim Max_STR_SP As Integer, Max_STR_DS As Integer, Max_STR_STG As Integer

            ' Only calculated sections are searched, because the later loops read forces and
            ' ratios that exist only after analysis.
            For nD = 0 To DS.GetUpperBound(0)

                If DS(nD).IsCalculated = True Then

                    ' A failure in one section abandons the rest of that section's supports but
                    ' keeps the matches found so far and moves on to the next section.
                    Try

                        For s = 0 To DS(nD).Supports.Count - 1
                            ' Type 0 marks a tieback support. Matching on Index means every
                            ' collected support shares the same entry of TB, so resizing that one
                            ' entry affects them all.
                            If TbIndex = DS(nD).Supports(s).Index And DS(nD).Supports(s).Type = 0 Then
                                'found a tieback
                                redIndex = redIndex + 1
                                ' RED_SP and RED_DS stay parallel: entry k names support RED_SP(k)
                                ' in design section RED_DS(k).
                                ReDim Preserve RED_SP(redIndex)
                                RED_SP(redIndex) = s
                                ReDim Preserve RED_DS(redIndex)
                                RED_DS(redIndex) = nD
                            End If
                        Next

                    Catch ex As Exception

                    End Try
                End If
            Next
            MaxFGEO = 0
            For ii = 0 To RED_SP.GetUpperBound(0)
                nD = RED_DS(ii)
                ' The stage loop runs up to and including the value GetNumberOfStages returns, and
                ' only stages where the support is active take part.
                For i = 0 To DS(nD).GetNumberOfStages
                    If DS(nD).Supports(RED_SP(ii)).IsActive(i) = True Then

                        ' Anchor factors come from the first entry of tempUserCode only when the
                        ' stage uses a code set; otherwise both factors are 1, leaving the force
                        ' unfactored.
                        If DS(nD).Staging(0).S(i).UseMultipleCodes = True Or DS(nD).Staging(0).S(i).SoilCode_Use Then
                            ff_anc_tb = tempUserCode.S(0).F_ANCH_T
                            ff_anc_p = tempUserCode.S(0).F_ANCH_P
                        Else
                            ff_anc_tb = 1
                            ff_anc_p = 1
                        End If

                        ' Temporary tiebacks take the temporary anchor factor and permanent ones
                        ' the permanent factor. For example, Fx = 100 with a factor of 1.5
                        ' contributes 150 to the running maximum.
                        fb = 1
                        If DS(nD).Supports(RED_SP(ii)).IsPermanent = False Then
                            fb = ff_anc_tb
                        Else
                            fb = ff_anc_p
                        End If
                        MaxFGEO = Math.Max(MaxFGEO, DS(nD).Supports(RED_SP(ii)).Fx(i) * fb)

                        ' The comparison is strict, so with ratios 0.8, 1.1 and 1.1 the first
                        ' stage at 1.1 governs. If no ratio is above zero, the three indices keep
                        ' their default of zero.
                        If DS(nD).Supports(RED_SP(ii)).StressCheckSTR(i) > Max_Str_GEO Then
                            Max_Str_GEO = DS(nD).Supports(RED_SP(ii)).StressCheckSTR(i)
                            Max_STR_SP = RED_SP(ii)
                            Max_STR_DS = nD
                            Max_STR_STG = i
                        End If

                    End If
                Next
            Next

            ' The factored maximum gathered above is replaced by the unfactored Fx of the stage
            ' with the largest structural ratio, so that force is what Tieback_Amin sizes for.
            MaxFGEO = DS(Max_STR_DS).Supports(Max_STR_SP).Fx(Max_STR_STG)

            ' A zero governing force skips resizing, but the refresh loop below still recomputes
            ' ratios from the tieback's current allowable force.
            If Abs(MaxFGEO) > 0 Then

                ''START TIEBACK GEO OPTIMIZATION
                If doSTR = True Then

                    doOPT = True
                    used_pass = 1 / 0.9
                End If

                ' Reads the strand count and allowable ratio before sizing, so the report can
                ' compare them with the results.
                TbIndex = DS(Max_STR_DS).Supports(Max_STR_SP).Index
                lid = TB(TbIndex).Nstrands
                sid = TB(TbIndex).AllSTR

                ' The governing stage's mode chooses the allowable ratio. Modes 1 and 2 take it
                ' from the stage settings and turn on optimisation, and mode 2 prefers the steel
                ' code's tension profile when one is defined. Any other mode keeps the tieback's
                ' own AllSTR with optimisation off.
                Select Case DS(Max_STR_DS).Staging(0).S(Max_STR_STG).TiebackSTRmode
                    Case 1 ' "STR=Max Allowable Tension")
                        sid = DS(Max_STR_DS).Staging(0).S(Max_STR_STG).FS_TiebackSTR
                        doOPT = True
                    Case 2 ' "STR=Max Allowable Tension")
                        sid = DS(Max_STR_DS).Staging(0).S(Max_STR_STG).FS_TiebackSTR
                        ' The profile is used only when the flag is set and the profile object
                        ' exists, so a flagged code without a profile falls back to the stage
                        ' value.
                        If SteelCodes(DS(Max_STR_DS).SteelCodeIndex).HasAllowableTiebackProfile = True AndAlso Not SteelCodes(DS(Max_STR_DS).SteelCodeIndex).TiebackAllTensionProfile Is Nothing Then
                            sid = SteelCodes(DS(Max_STR_DS).SteelCodeIndex).TiebackAllTensionProfile.ReturnAlphaTieback(TB(TbIndex), DS(Max_STR_DS).ProjectInfo) 'return allowable tieback force
                        End If
                        doOPT = True
                    Case 0
                        'do not change Pall_Str
                        ' nothing
                    Case Else
                        'do not change Pall_Str
                        ' nothing

                End Select

                'END TIEBACK STR OPTIMIZATION

                If used_pass > 0 Then
                    ' When used_pass starts at zero it becomes the reciprocal of the allowable
                    ' ratio. For example, sid = 0.6 gives about 1.667.
                    used_pass = used_pass * (1 / sid)
                Else
                    used_pass = 1 / sid
                End If

                ' Assignment rather than append, so any text the caller passed in tempECHO is
                ' replaced by this report.
                tempECHO = "Tieback section: " & TB(TbIndex).Name & vbNewLine


                tempECHO = tempECHO & "Initial Asteel= " & Round(TB(TbIndex).Afree, 3) & P3.GeneralInfo.UnitA & vbNewLine
                tempECHO = tempECHO & "Initial number of strands = " & lid & vbNewLine
                ' Sizing is done for the magnitude of the force, so a negative Fx is treated the
                ' same as a positive one.
                Tieback_Amin(TB(DS(Max_STR_DS).Supports(Max_STR_SP).Index), Abs(MaxFGEO), True, MyI, True, True, doOPT, used_pass, DS(Max_STR_DS).SizeStandard, DS(Max_STR_DS).MySupportSteelCodeULT)
                tempECHO = tempECHO & "Optimized Asteel= " & Round(TB(TbIndex).Afree, 3) & P3.GeneralInfo.UnitA & vbNewLine
                jd = TB(TbIndex).Nstrands
                tempECHO = tempECHO & "Optimized number of strands= " & jd & vbNewLine

                ' The section is renamed only when the strand count changes; a change in area
                ' alone keeps the old name.
                If lid <> jd Then
                    TB(TbIndex).Name = "Optimized " & jd & " strands"
                    tempECHO = tempECHO & "Tieback section renamed to: " & TB(TbIndex).Name & vbNewLine
                End If

            End If

            ' Runs whether or not resizing happened, so every collected active stage reflects the
            ' tieback's current allowable force.
            For ii = 0 To RED_SP.GetUpperBound(0)
                nD = RED_DS(ii)
                For i = 0 To DS(nD).GetNumberOfStages
                    If DS(nD).Supports(RED_SP(ii)).IsActive(i) = True Then

                        Try
                            ' The allowable structural force is the magnitude of the tieback's
                            ' Fall, taken through each support's own Index.
                            DS(nD).Supports(RED_SP(ii)).PallSTR(i) = Math.Abs(TB(DS(nD).Supports(RED_SP(ii)).Index).Fall)
                            ' The ratio is force over allowable, rounded to three places. For
                            ' example, Fx = 120 with PallSTR = 200 gives 0.6.
                            DS(nD).Supports(RED_SP(ii)).StressCheckSTR(i) = Round(DS(nD).Supports(RED_SP(ii)).Fx(i) / DS(nD).Supports(RED_SP(ii)).PallSTR(i), 3)

                            ' For a support that ends on a right wall, the overall ratio uses the
                            ' smaller of the geotechnical and structural allowables. For example,
                            ' Fx = 120, PallGEO = 150 and PallSTR = 200 give 0.8.
                            If DS(nD).Supports(RED_SP(ii)).WallIndexEnd >= 0 And DS(nD).UseRightWall = True Then
                                DUM = Math.Min(DS(nD).Supports(RED_SP(ii)).PallGEO(i), DS(nD).Supports(RED_SP(ii)).PallSTR(i))
                                DS(nD).Supports(RED_SP(ii)).StressCheck(i) = Round(DS(nD).Supports(RED_SP(ii)).Fx(i) / DUM, 3)

                            Else
                                ' Otherwise the overall ratio is just the structural ratio.
                                DS(nD).Supports(RED_SP(ii)).StressCheck(i) = DS(nD).Supports(RED_SP(ii)).StressCheckSTR(i)
                            End If

                        Catch ex As Exception

                        End Try

                    End If
                Next
            Next


        End Sub

        ''' <summary>
        ''' Follows the same steps as Redesign_TiebackSupportBase within one design section, so only
        ''' RED_SP is filled. Unlike the other two routines it is not Shared, so it must be called
        ''' on a Tieback instance.
        ''' </summary>
        Sub Redesign_TiebackSupportSingleDS(ByRef nSP As Integer, ByRef nDS As Integer, ByRef TB() As Tieback, ByRef MyW As MOD_WallResults.WallInstance, ByRef GWT As MODwater.GroundWater, ByRef MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef RED_SP() As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef tempECHO As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim ii As Integer
            Dim i As Integer

            Dim doOPT As Boolean
            Dim DUM As Double
            Dim TbIndex As Integer
            Dim redIndex As Integer
            Dim lid As Integer
            Dim jd As Integer
            Dim sid As Double
            Dim used_pass As Double
            Dim fb As Double = 1, ff_anc_tb As Double = 1, ff_anc_p As Double = 1
            Dim doSTR As Boolean = False


            'find tieback to be optimized
            TbIndex = DS.Supports(nSP).Index
            ' Matches are again supports of Type 0 with the selected support's Index, collected
            ' with the same grow-by-one scheme.
            redIndex = -1

            Dim MaxFGEO As Double, Max_Str_GEO As Double
            Dim Max_STR_SP As Integer, Max_STR_STG As Integer

            ' An exception stops the search but keeps the matches already stored.
            Try

                For s = 0 To DS.Supports.Count - 1
                    If TbIndex = DS.Supports(s).Index And DS.Supports(s).Type = 0 Then
                        'found a tieback
                        redIndex = redIndex + 1
                        ReDim Preserve RED_SP(redIndex)
                        RED_SP(redIndex) = s
                    End If
                Next

            Catch ex As Exception

            End Try

            MaxFGEO = 0
            For ii = 0 To RED_SP.GetUpperBound(0)

                For i = 0 To DS.GetNumberOfStages
                    If DS.Supports(RED_SP(ii)).IsActive(i) = True Then

                        If DS.Staging(0).S(i).UseMultipleCodes = True Or DS.Staging(0).S(i).SoilCode_Use Then
                            ff_anc_tb = tempUserCode.S(0).F_ANCH_T
                            ff_anc_p = tempUserCode.S(0).F_ANCH_P
                        Else
                            ff_anc_tb = 1
                            ff_anc_p = 1
                        End If

                        fb = 1
                        If DS.Supports(RED_SP(ii)).IsPermanent = False Then
                            fb = ff_anc_tb
                        Else
                            fb = ff_anc_p
                        End If
                        MaxFGEO = Math.Max(MaxFGEO, DS.Supports(RED_SP(ii)).Fx(i) * fb)

                        If DS.Supports(RED_SP(ii)).StressCheckSTR(i) > Max_Str_GEO Then
                            Max_Str_GEO = DS.Supports(RED_SP(ii)).StressCheckSTR(i)
                            Max_STR_SP = RED_SP(ii)
                            Max_STR_STG = i
                        End If

                    End If
                Next
            Next

            ' As in the multi-section routine, the unfactored Fx of the highest structural-ratio
            ' stage is the force sent to sizing.
            MaxFGEO = DS.Supports(Max_STR_SP).Fx(Max_STR_STG)


            If Abs(MaxFGEO) > 0 Then

                ''START TIEBACK GEO OPTIMIZATION
                If doSTR = True Then

                    doOPT = True
                    used_pass = 1 / 0.9
                End If

                TbIndex = DS.Supports(Max_STR_SP).Index
                lid = TB(TbIndex).Nstrands
                sid = TB(TbIndex).AllSTR

                ' The modes behave as in Redesign_TiebackSupportBase, except that the tension
                ' profile here is evaluated for the entry in P3.Tiebacks at the same index.
                Select Case DS.Staging(0).S(Max_STR_STG).TiebackSTRmode
                    Case 1 ' "STR=Max Allowable Tension")
                        sid = DS.Staging(0).S(Max_STR_STG).FS_TiebackSTR
                        doOPT = True
                    Case 2 ' "STR=Max Allowable Tension")
                        sid = DS.Staging(0).S(Max_STR_STG).FS_TiebackSTR
                        If SteelCodes(DS.SteelCodeIndex).HasAllowableTiebackProfile = True AndAlso Not SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile Is Nothing Then
                            sid = SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile.ReturnAlphaTieback(P3.Tiebacks(TbIndex), DS.ProjectInfo) 'return allowable tieback force
                        End If
                        doOPT = True
                    Case 0
                        'do not change Pall_Str
                        ' nothing
                    Case Else
                        'do not change Pall_Str
                        ' nothing

                End Select

                'END TIEBACK STR OPTIMIZATION


                If used_pass > 0 Then
                    used_pass = used_pass * (1 / sid)
                Else
                    used_pass = 1 / sid
                End If


                tempECHO = "Tieback section: " & TB(TbIndex).Name & vbNewLine
                tempECHO = tempECHO & "Initial Asteel= " & Round(TB(TbIndex).Afree, 3) & P3.GeneralInfo.UnitA & vbNewLine

                tempECHO = tempECHO & "Initial number of strands = " & lid & vbNewLine
                ' OptTB refers to the same object held in TB, so the changes Tieback_Amin makes to
                ' it are also seen through TB.
                Dim OptTB As Tieback = TB(DS.Supports(Max_STR_SP).Index)
                ' Keeping the area before sizing lets the code below tell whether sizing changed
                ' anything.
                Dim iniAfree As Double = OptTB.Afree
                Tieback_Amin(OptTB, Abs(MaxFGEO), True, MyI, True, True, doOPT, used_pass, DS.SizeStandard, DS.MySupportSteelCodeULT)
                tempECHO = tempECHO & "Optimized Asteel= " & Round(OptTB.Afree, 3) & P3.GeneralInfo.UnitA & vbNewLine
                jd = OptTB.Nstrands
                tempECHO = tempECHO & "Optimized number of strands= " & jd & vbNewLine


                ' Renames the section to the plain strand count. The report reads the name through
                ' TB, which gives the same object.
                If lid <> jd Then
                    OptTB.Name = jd & " strands"
                    tempECHO = tempECHO & "Tieback section renamed to: " & TB(TbIndex).Name & vbNewLine
                End If


                ' When the area changed, an equal tieback already in TB is reused where possible
                ' instead of keeping a modified copy.
                If OptTB.Afree <> iniAfree Then
                    Dim jnew As Integer = ReturnTiebackMatchingIndex(OptTB, TB)
                    If jnew < 0 Then
                        TB(DS.Supports(Max_STR_SP).Index) = OptTB
                    Else
                        ' jd is reused here as the loop counter; the strand count it held has
                        ' already been written to the report. Every collected support is repointed
                        ' to the matching entry, so the refresh below reads that entry's Fall.
                        For jd = 0 To RED_SP.GetUpperBound(0)
                            DS.Supports(RED_SP(jd)).Index = jnew
                        Next
                    End If

                End If

            End If


            ' Refreshes the ratios for each collected active stage from the tieback each support
            ' now points to, using the same rules as the multi-section routine.
            For ii = 0 To RED_SP.GetUpperBound(0)

                For i = 0 To DS.GetNumberOfStages
                    If DS.Supports(RED_SP(ii)).IsActive(i) = True Then


                        Try
                            DS.Supports(RED_SP(ii)).PallSTR(i) = Math.Abs(TB(DS.Supports(RED_SP(ii)).Index).Fall)
                            DS.Supports(RED_SP(ii)).StressCheckSTR(i) = Round(DS.Supports(RED_SP(ii)).Fx(i) / DS.Supports(RED_SP(ii)).PallSTR(i), 3)

                            If DS.Supports(RED_SP(ii)).WallIndexEnd >= 0 And DS.UseRightWall = True Then
                                DUM = Math.Min(DS.Supports(RED_SP(ii)).PallGEO(i), DS.Supports(RED_SP(ii)).PallSTR(i))
                                DS.Supports(RED_SP(ii)).StressCheck(i) = Round(DS.Supports(RED_SP(ii)).Fx(i) / DUM, 3)

                            Else
                                DS.Supports(RED_SP(ii)).StressCheck(i) = DS.Supports(RED_SP(ii)).StressCheckSTR(i)
                            End If

                        Catch ex As Exception

                        End Try


                    End If
                Next

            Next

        End Sub

        ''' <summary>
        ''' Returns True when at least one stage's support design was re-run without an exception.
        ''' It returns False when nothing ran or when the selected support spans both walls of a
        ''' right-wall section. RED_SP and RED_DS are filled as in the structural routine.
        ''' </summary>
        Public Shared Function Redesign_TiebackSupportGEO(ByRef nSP As Integer, ByRef nDS As Integer, ByRef TB() As Tieback, ByRef MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef RED_SP() As Integer, ByRef RED_DS() As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS() As MOD_DesignSection.DesignSection, ByRef OptionRedesignLevel As Boolean, ByRef OptionRedesignLinked As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

            Dim ii As Integer
            Dim i As Integer
            Dim j As Integer
            ' Working soil code that Return_TempUserCode refills for each stage before that stage
            ' is designed.
            Dim tempUserCode As New General_SoilCode(0)
            Dim ref1 As String, ref2 As String = vbTab
            Dim lastMaxPP As Double
            Dim TbIndex As Integer
            Dim redIndex As Integer
            Dim id As Integer
            Dim lid As Integer
            Dim kd As Integer
            Dim maxpp_tb As Double
            Dim wid, code_id As Integer
            Dim ref3 As Boolean = False
            Dim ljd As Integer
            Dim jpar As Integer
            Dim jopt As Double
            'find tieback to be optimized
            Dim nD As Integer
            TbIndex = DS(nDS).Supports(nSP).Index
            redIndex = -1

            ' A support attached to both walls of a right-wall section is not redesigned here, and
            ' the routine returns False.
            If DS(nDS).UseRightWall = True Then
                If DS(nDS).Supports(nSP).WallIndex >= 0 And DS(nDS).Supports(nSP).WallIndexEnd >= 0 Then
                    GoTo no_GEO

                End If
            End If

            ' Linked mode collects the selected support, then the support at the same position in
            ' each other calculated section linked to the same parent. Tieback type and Index are
            ' not checked there.
            If OptionRedesignLinked = True Then
                'find parent design section group
                jpar = MOD_DesignSection.GetMyDSparent(DS, nDS)

                'add selected
                lid = nDS
                maxpp_tb = DS(lid).Supports(nSP).StressCheckMaxGEO
                kd = DS(lid).Supports(nSP).iSTmaxGEO

                ' The selected section is added first without checking IsCalculated.
                redIndex = redIndex + 1
                ReDim Preserve RED_SP(redIndex)
                RED_SP(redIndex) = nSP
                ReDim Preserve RED_DS(redIndex)
                RED_DS(redIndex) = nDS
                'find other instances of the selected parent design section group
                For nD = 0 To DS.GetUpperBound(0)
                    If nD <> nDS Then


                        If DS(nD).LinkToDesignSection = True And DS(nD).LinkIndex = jpar Then
                            If DS(nD).IsCalculated = True Then


                                redIndex = redIndex + 1
                                ReDim Preserve RED_SP(redIndex)
                                RED_SP(redIndex) = nSP
                                ReDim Preserve RED_DS(redIndex)
                                RED_DS(redIndex) = nD


                            End If

                        End If
                    End If

                Next


            Else
                ' When OptionRedesignLevel is False, every tieback in calculated sections that
                ' shares the selected Index is collected; otherwise every tieback at the selected
                ' position is collected, whatever its Index.
                If OptionRedesignLevel = False Then
                    For nD = 0 To DS.GetUpperBound(0)

                        If DS(nD).IsCalculated = True Then


                            Try

                                For s = 0 To DS(nD).Supports.Count - 1
                                    If DS(nD).Supports(s).Type = 0 Then

                                        ' Supports spanning both walls of a right-wall section are
                                        ' skipped in each of these searches, as the selected one
                                        ' would be.
                                        If DS(nD).UseRightWall = True Then
                                            If DS(nD).Supports(s).WallIndex >= 0 And DS(nD).Supports(s).WallIndexEnd >= 0 Then
                                                GoTo next_s

                                            End If
                                        End If
                                        If TbIndex = DS(nD).Supports(s).Index Then
                                            'found a tieback
                                            redIndex = redIndex + 1
                                            ReDim Preserve RED_SP(redIndex)
                                            RED_SP(redIndex) = s
                                            ReDim Preserve RED_DS(redIndex)
                                            RED_DS(redIndex) = nD
                                        End If
                                    End If
next_s:
                                Next

                            Catch ex As Exception

                            End Try

                        End If
                    Next
                Else
                    For nD = 0 To DS.GetUpperBound(0)

                        If DS(nD).IsCalculated = True Then


                            Try

                                For s = 0 To DS(nD).Supports.Count - 1
                                    ' Level mode matches by position nSP only, so supports with
                                    ' different tieback sections can be redesigned together.
                                    If DS(nD).Supports(s).Type = 0 And s = nSP Then

                                        If DS(nD).UseRightWall = True Then
                                            If DS(nD).Supports(s).WallIndex >= 0 And DS(nD).Supports(s).WallIndexEnd >= 0 Then
                                                GoTo next2_s

                                            End If
                                        End If

                                        'found a tieback
                                        redIndex = redIndex + 1
                                        ReDim Preserve RED_SP(redIndex)
                                        RED_SP(redIndex) = s
                                        ReDim Preserve RED_DS(redIndex)
                                        RED_DS(redIndex) = nD

                                    End If
next2_s:
                                Next

                            Catch ex As Exception

                            End Try

                        End If
                    Next


                End If
            End If


            ' The governing entry is the largest GEO ratio over all stages of all collected
            ' supports; this search does not filter by IsActive.
            maxpp_tb = 0
            For ii = 0 To RED_SP.GetUpperBound(0)
                nD = RED_DS(ii)
                For i = 0 To DS(nD).GetNumberOfStages

                    ' The comparison is strict, so ties keep the first found, and a ratio of zero
                    ' or less never governs.
                    If DS(nD).Supports(RED_SP(ii)).StressCheckGEO(i) > maxpp_tb Then
                        maxpp_tb = DS(nD).Supports(RED_SP(ii)).StressCheckGEO(i)
                        id = RED_SP(ii)
                        lid = nD
                        kd = i
                    End If

                Next
            Next

            jopt = DS(lid).Supports(id).Fx(kd)

            ' If no stage has a positive GEO ratio, Lfix is not redesigned and lastMaxPP stays 0,
            ' so the loop below keeps each collected support's own Lfix.
            If Math.Abs(maxpp_tb) > 0 Then

                wid = DS(lid).Supports(id).WallIndex
                ' With multiple codes, the first enabled code in the first stage of the first
                ' staging decides code_id. Otherwise code_id keeps its previous value, which
                ' starts at zero.
                If DS(lid).Staging(0).S(0).UseMultipleCodes = True Then

                    For j = 0 To DS(lid).Staging(0).S(0).MultCode.Count - 1
                        If DS(lid).Staging(0).S(0).Mult_Codes(j) = True Then
                            code_id = DS(lid).Staging(0).S(0).MultCode(j).UserCodeIndex
                            Exit For
                        End If
                    Next
                End If
                ' Loads the code for the governing stage before the redesign, which reads it
                ' through tempUserCode.
                DS(lid).Return_TempUserCode(kd, code_id, tempUserCode)

                ' The redesign runs on the governing support only, with its own wall staging and
                ' results. The new fixed length is read back from that support afterwards.
                Tieback_GEO_Redesign(DS(lid).Supports(id), kd, TB(DS(lid).Supports(id).Index), DS(lid).Staging(DS(lid).Supports(id).WallIndex).S, MyB, DS(lid).Staging(wid).MyWall, MyI, True, MySoils, tempUserCode, DS(lid), DS(lid).UseCustomLineMode, DS(lid).Staging(wid).Wres, P3)
                ' The length is rounded to three places before being copied to the other supports,
                ' so every collected support gets exactly the same value.
                lastMaxPP = Round(DS(lid).Supports(id).Lfix, 3)

            End If

            For ii = 0 To RED_SP.GetUpperBound(0)
                nD = RED_DS(ii)
                ' code_id is chosen per collected section, and a section without multiple codes
                ' reuses the value left by the previous one.
                If DS(nD).Staging(0).S(0).UseMultipleCodes = True Then

                    For j = 0 To DS(nD).Staging(0).S(0).MultCode.Count - 1
                        If DS(nD).Staging(0).S(0).Mult_Codes(j) = True Then
                            code_id = DS(nD).Staging(0).S(0).MultCode(j).UserCodeIndex
                            Exit For
                        End If
                    Next
                End If

                ' When a governing support was found, every collected support gets the same fixed
                ' length, taken from it, and then each of its active stages is re-run.
                If Math.Abs(maxpp_tb) > 0 Then DS(nD).Supports(RED_SP(ii)).Lfix = lastMaxPP
                ljd = RED_SP(ii)
                For i = 0 To DS(nD).GetNumberOfStages
                    If DS(nD).Supports(ljd).IsActive(i) = True Then
                        ' Reloads the code for this stage so each stage is designed with its own
                        ' settings.
                        DS(nD).Return_TempUserCode(i, code_id, tempUserCode)


                        wid = DS(nD).Supports(ljd).WallIndex
                        Try
                            ' Re-runs the support design for one stage with the updated fixed
                            ' length. A failure affects only that stage.
                            Update_SupportDesign(i, DS(nD).Supports, DS(nD).Staging(wid).MyWall, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS(nD), nD, DS(nD).UseCustomLineMode, ljd, ref1, ref2, P3)
                            ' Set after a successful call, so a single completed stage makes the
                            ' routine return True.
                            ref3 = True
                        Catch ex As Exception

                        End Try
                        ' Restores ljd after each stage, so every stage of this entry works on the
                        ' support collected for it, whatever the call left in the variable.
                        ljd = RED_SP(ii)
                    End If
                Next


            Next

' Reached directly for a support spanning both walls, in which case ref3 is still False.
no_GEO:

            Return ref3


        End Function


#End Region


    End Class

End Module
