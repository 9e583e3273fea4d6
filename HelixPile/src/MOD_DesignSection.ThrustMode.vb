' Support routines for a design section: they copy stage surfaces, reposition supports against the
' first wall, save and load the thrust options as text, push those options into per-stage
' wall-friction and Kp-equation flags, add slab vertical stress at a point, and run the envelope
' calculations. The thrust options are module-level globals. StringToThrustOptions fills them,
' ThrustOptionsToString writes them in the same layout, and the array overload of
' ThrustMode_ApplySettingsToDS reads them. Loading must therefore happen before applying. The list
' overload of Recheck_SupportCoord calls the single-support overload for each entry in order.
Partial Module MOD_DesignSection
    ''' <summary>
    ''' For each index k of ST1, hands the right surface of ST1(k) and the left surface of ST2(k) to
    ''' Copy_Surface. ST2 needs at least as many stages as ST1, or indexing it fails.
    ''' </summary>
    Public Sub CopyStageSurfaceRightSideToLeft(ByRef ST1 As List(Of MOD_StageClass.Stage), ByRef ST2 As List(Of MOD_StageClass.Stage))
        For k As Integer = 0 To ST1.Count - 1
            Copy_Surface(ST1(k).SurfaceR, ST2(k).SurfaceL)
        Next
    End Sub

    ''' <summary>
    ''' Resets a support's X to the face of wall 0 and, for auto-length tie-backs and base slabs,
    ''' sets Lfree. Wall supports that point back toward the wall are snapped to their wall's X. Any
    ''' exception inside the Try is swallowed, so the support can be left partly updated.
    ''' </summary>
    Public Sub Recheck_SupportCoord(ByRef MySP As Support, ByRef MyST As List(Of Stage), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim m As Integer
        Dim k As Integer
        Dim cnt As Integer
        Dim LminA As Double
        Dim Ldefault As Double
        ' Pile offset of wall 0. It is added to the wall X and width to place the support.
        Dim TwallHalf As Double = DS.GetWallSection(0, P3).GetPileOffsetBasedOnWallType
        Dim Awall As Double

        Awall = DS.GetWallSection(0, P3).W

        ' LminA is the X of the last point of the first stage's right surface. This runs before
        ' the Try, so an empty MyST throws to the caller.
        cnt = MyST(0).SurfaceR.GetUpperBound(0)
        LminA = MyST(0).SurfaceR(cnt).X
        m = MyST.Count - 1
        k = 0
        ' Clear length from the support origin to the end of the surface. Example: LminA 20, wall
        ' X 0, Awall 0.6, offset 0.3 gives 19.1.
        Ldefault = LminA - DS.Staging(0).MyWall.X - Awall - TwallHalf

        Try
            ' With UseRT_Wall set, the routine leaves the support untouched, including X and
            ' Lfree.
            If DS.Staging(0).MyWall.UseRT_Wall = True Then Exit Sub

            MySP.X = DS.Staging(0).MyWall.X + Awall + TwallHalf


            ' Wall type 0 without reinforcement: if the width exceeds the beam depth (converted by
            ' ConvDX), the support moves by half the excess. Ldefault shrinks by the same amount.
            ' Comparing after rounding to 3 decimals ignores tiny differences.
            If DS.GetWallSection(0, P3).WallType = 0 And DS.GetWallSection(0, P3).UseReinforcement = False Then
                If Math.Round(Awall, 3) > Math.Round(DS.GetWallSection(0, P3).Beam.D * DS.ProjectInfo.ConvDX, 3) Then
                    ' Example: W 1.0 and converted depth 0.6 shift X by 0.2.
                    MySP.X += (DS.GetWallSection(0, P3).W - DS.GetWallSection(0, P3).Beam.D * DS.ProjectInfo.ConvDX) * 0.5R
                    Ldefault += (DS.GetWallSection(0, P3).W - DS.GetWallSection(0, P3).Beam.D * DS.ProjectInfo.ConvDX) * 0.5R
                End If
            End If


            ' AutoLength is indexed by stage, but the Lfree it sets does not depend on k. Any auto
            ' stage therefore yields the same value.
            For k = 0 To m
                If MySP.AutoLength(k) = True Then

                    ' VB cases do not fall through, so only tie-back and base-slab supports get a
                    ' length here. The other listed types are left alone. Example: Ldefault 19.1
                    ' gives Lfree 38.2.
                    Select Case MySP.Type
                        Case eSupportType.ssWall
                        Case eSupportType.ssSlabInclined
                        Case eSupportType.ssSlabBaseVar
                        Case eSupportType.ssTieBack
                            MySP.Lfree = 2.0R * Ldefault
                        Case eSupportType.ssSlabBase
                            MySP.Lfree = 2.0R * Ldefault
                    End Select

                End If

                ' A negative cosine means the support is inclined back past vertical (angle
                ' between 90 and 270 degrees), so it starts at its own wall's X. With a right wall
                ' this only applies when WallIndexEnd is negative and differs from WallIndex.
                If MySP.Type = eSupportType.ssWall Then
                    If DS.UseRightWall = False Then
                        If Math.Cos(MySP.Angle * PI / 180) < 0 Then MySP.X = DS.Staging(MySP.WallIndex).MyWall.X
                    Else
                        If (MySP.WallIndexEnd < 0) And (MySP.WallIndex <> MySP.WallIndexEnd) Then
                            If Math.Cos(MySP.Angle * PI / 180) < 0 Then
                                MySP.X = DS.Staging(MySP.WallIndex).MyWall.X
                            End If
                        End If
                    End If ' If DS.UseRightWall = False Then
                End If

            Next
        Catch ex2 As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Rechecks every support in list order. An empty list returns at once.
    ''' </summary>
    Public Sub Recheck_SupportCoord(ByRef MySP As List(Of Support), ByRef MyST As List(Of Stage), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim k As Integer

        If MySP.Count = 0 Then Exit Sub

        For k = 0 To MySP.Count - 1
            Recheck_SupportCoord(MySP(k), MyST, DS, P3)
        Next

    End Sub
    ''' <summary>
    ''' Maps codes 1 and 2 to 6 and returns any other code unchanged.
    ''' </summary>
    Public Function NewerSteelCodeExists(ByRef MyCode As Integer) As Integer
        NewerSteelCodeExists = MyCode
        Select Case MyCode
            Case 1
                NewerSteelCodeExists = 6
            Case 2
                NewerSteelCodeExists = 6
        End Select

    End Function
    ''' <summary>
    ''' Reads the thrust options into the module globals in the order ThrustOptionsToString writes
    ''' them. Fields followed by DIVS are read with DIVS, and the last field on each line without
    ''' it. e and n are passed ByRef to every read.
    ''' </summary>
    Public Sub StringToThrustOptions(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
        ' Data at version 9.044 or lower holds no thrust options. The globals get defaults and
        ' nothing is read from e.
        If MyVER <= 9.044 Then

            Show_SoilTestData = False
            ThrustUserMode = 0
            ThrustModeAuto = False
            Use_GlobalKaKpMethod = False
            Global_KaMethod = 0
            Global_KpMethod = 0


            GoTo jmp
        End If
        Show_SoilTestData = GetTextToCharNew(e, n)
        ThrustUserMode = GetTextToCharNew(e, n, DIVS)
        ThrustModeAuto = GetTextToCharNew(e, n)
        Use_GlobalKaKpMethod = GetTextToCharNew(e, n, DIVS)
        Global_KaMethod = GetTextToCharNew(e, n, DIVS)
        Global_KpMethod = GetTextToCharNew(e, n)

jmp:
        ' Reached on both paths. Auto mode switches on the three adjust flags. With auto off, they
        ' keep their earlier values.
        If ThrustModeAuto Then
            EnableWallFrictionAdjust = True
            EnableSlopeAngleAdjust = True
            EnableEqKpChanges = True
        End If

    End Sub

    ''' <summary>
    ''' Produces three lines: the soil-test flag; user mode and auto flag; then the global Ka/Kp
    ''' flag with both method codes. Versions below 9.045 get an empty string, which matches the
    ''' reader's cutoff.
    ''' </summary>
    Public Function ThrustOptionsToString(ByRef DIVS As String, ByRef MyVER As Double) As String

        ThrustOptionsToString = ""

        If MyVER < 9.045 Then Exit Function

        ThrustOptionsToString = Show_SoilTestData & vbNewLine
        ThrustOptionsToString += ThrustUserMode & DIVS & ThrustModeAuto & vbNewLine
        ThrustOptionsToString += Use_GlobalKaKpMethod & DIVS & Global_KaMethod & DIVS & Global_KpMethod & vbNewLine

    End Function
    ''' <summary>
    ''' Applies the current global thrust settings to every section in the array. An exception in
    ''' one section is swallowed and the loop goes on to the next.
    ''' </summary>
    Public Sub ThrustMode_ApplySettingsToDS(ByRef DS() As DesignSection)


        Dim k As Integer

        For k = 0 To DS.GetUpperBound(0)

            Try
                ThrustMode_ApplySettingsToDS(DS(k), ThrustModeAuto, ThrustUserMode, Global_KaMethod, Global_KpMethod)
            Catch ex As Exception

            End Try

        Next


    End Sub
    ''' <summary>
    ''' Sets UseWallFRA, UseWallFRP and RESIST_KP_EQUATION_DFR for each stage of each wall. By
    ''' default the range is stages 0 to GetNumberOfStages inclusive. OptApplyToStageB narrows it to
    ''' stage MyN alone. Because of On Error Resume Next, a failing statement is skipped and
    ''' execution continues.
    ''' </summary>
    Public Sub ThrustMode_ApplySettingsToDS(ByRef DS As DesignSection, ByRef THauto As Boolean, ByRef THmodeUser As Integer, ByRef KaMETHOD As Integer, ByRef KpMETHOD As Integer, Optional OptApplyToStageB As Boolean = False, Optional MyN As Integer = 0)
        'Thrust Mode Auto:
        'Force apply settings from Thrust Mode Fric/slope angle/Kp equations to all Active =True


        Dim bdFRA As Boolean
        Dim bdFRP As Boolean
        Dim eqKp As Boolean
        Dim eqKpUSER As Boolean
        On Error Resume Next
        Dim nn As Integer
        Dim i As Integer
        Dim N1 As Integer = 0
        Dim N2 As Integer = DS.GetNumberOfStages

        If OptApplyToStageB Then

            N1 = MyN
            N2 = MyN

        End If

        ' Auto mode derives the flags from each wall's own friction settings, then exits without
        ' reaching the user-mode branch.
        If THauto = True Then

            ' UC0 is reset once and refilled for each stage by Return_TempUserCode. Its F_EQ
            ' decides whether the seismic Kp form is used.
            Dim UC0 As General_SoilCode = New MOD_SoilCodes.General_SoilCode
            Dim CurUSERCODEINDEX As Integer = DS.Return_CurrentUserSoilCode
            Call Reset_SoilCode(UC0)

            DS.UseActualKpEquationsInParatie = True

            For nn = N1 To N2

                bdFRA = False
                bdFRP = False
                eqKp = False

                DS.Return_TempUserCode(nn, CurUSERCODEINDEX, UC0)

                ' Type 1 tests DFRP and type 2 tests DFR. A positive value, or
                ' OptUseDifferentActiveDelta, sets both friction flags. Type 0 leaves both False.
                If DS.Staging(0).MyWall.DFrictionType > 0 Then

                    Select Case DS.Staging(0).MyWall.DFrictionType
                        Case 1
                            If DS.Staging(0).MyWall.DFRP > 0 Then
                                bdFRA = True
                                bdFRP = True
                            End If
                            If DS.Staging(0).MyWall.OptUseDifferentActiveDelta = True Then
                                bdFRA = True
                                bdFRP = True
                                GoTo jmp
                            End If

                        Case 2
                            If DS.Staging(0).MyWall.DFR > 0 Then
                                bdFRA = True
                                bdFRP = True
                            End If
                            If DS.Staging(0).MyWall.OptUseDifferentActiveDelta = True Then
                                bdFRA = True
                                bdFRP = True
                            End If

                    End Select

                End If

jmp:

                DS.Staging(0).S(nn).UseWallFRA = bdFRA
                DS.Staging(0).S(nn).UseWallFRP = bdFRP

                ' The seismic Kp form needs both EQ_Use on the stage and a positive F_EQ factor in
                ' the stage's soil code.
                If DS.Staging(0).S(nn).EQ_Use Then
                    If UC0.S(0).F_EQ > 0 Then
                        eqKp = True
                    End If

                End If


                ' Code 0 means no passive wall friction, 3 means friction with the seismic form,
                ' and 1 means friction without it. Example: DFR 15 with type 2 and EQ_Use with
                ' F_EQ 1 gives 3. Without EQ_Use it gives 1.
                DS.Staging(0).S(nn).RESIST_KP_EQUATION_DFR = 0
                If eqKp Then
                    If bdFRP Then
                        DS.Staging(0).S(nn).RESIST_KP_EQUATION_DFR = 3
                    End If
                Else
                    If bdFRP Then
                        DS.Staging(0).S(nn).RESIST_KP_EQUATION_DFR = 1
                    End If
                End If
            Next

            ' Walls 1 to GetNumberOfWalls follow the same rules with their own friction data. The
            ' seismic test below reads EQ_Use from Staging(0), so every wall follows the first
            ' wall's stages there.
            If DS.GetNumberOfWalls > 0 Then

                For i = 1 To DS.GetNumberOfWalls
                    For nn = N1 To N2

                        bdFRA = False
                        bdFRP = False
                        eqKp = False

                        DS.Return_TempUserCode(nn, CurUSERCODEINDEX, UC0)

                        If DS.Staging(i).MyWall.DFrictionType > 0 Then

                            Select Case DS.Staging(i).MyWall.DFrictionType
                                Case 1
                                    If DS.Staging(i).MyWall.DFRP > 0 Then
                                        bdFRA = True
                                        bdFRP = True
                                    End If
                                    If DS.Staging(i).MyWall.OptUseDifferentActiveDelta = True Then
                                        bdFRA = True
                                        bdFRP = True
                                        GoTo jmp2
                                    End If

                                Case 2
                                    If DS.Staging(i).MyWall.DFR > 0 Then
                                        bdFRA = True
                                        bdFRP = True
                                    End If
                                    If DS.Staging(i).MyWall.OptUseDifferentActiveDelta = True Then
                                        bdFRA = True
                                        bdFRP = True
                                    End If
                            End Select

                        End If

jmp2:

                        DS.Staging(i).S(nn).UseWallFRA = bdFRA
                        DS.Staging(i).S(nn).UseWallFRP = bdFRP

                        If DS.Staging(0).S(nn).EQ_Use Then
                            If UC0.S(0).F_EQ > 0 Then
                                eqKp = True
                            End If

                        End If

                        DS.Staging(i).S(nn).RESIST_KP_EQUATION_DFR = 0
                        If eqKp Then
                            If bdFRP Then
                                DS.Staging(i).S(nn).RESIST_KP_EQUATION_DFR = 3
                            End If
                        Else
                            If bdFRP Then
                                DS.Staging(i).S(nn).RESIST_KP_EQUATION_DFR = 1
                            End If
                        End If

                    Next
                Next

            End If
            ' Ends auto mode so the user settings below are not applied.
            Exit Sub
        End If

        DS.UseActualKpEquationsInParatie = False

        ' User mode 0 changes nothing unless the global Use_GlobalKaKpMethod is set. In this
        ' branch UseWallFRA is always False.
        Select Case THmodeUser
            Case 0
                If Use_GlobalKaKpMethod = False Then Exit Sub

                ' KpMETHOD 1 gives code 3, 2 gives code 1, and 3 and 0 give code 0. Methods 1 to 3
                ' all set UseWallFRP through eqKpUSER.
                Select Case KpMETHOD
                    Case 1
                        eqKpUSER = True
                        eqKp = True
                    Case 2
                        eqKpUSER = True
                        bdFRP = True
                    Case 3
                        eqKpUSER = True
                    Case 0

                End Select
                Dim val As Integer = 0
                If bdFRP Then val = 1
                ' The seismic choice overrides friction, so val ends at 3 whenever eqKp is set.
                If eqKp Then val = 3

                For nn = N1 To N2
                    DS.Staging(0).S(nn).UseWallFRA = bdFRA
                    DS.Staging(0).S(nn).UseWallFRP = eqKpUSER
                    DS.Staging(0).S(nn).RESIST_KP_EQUATION_DFR = val
                Next

                If DS.GetNumberOfWalls > 0 Then
                    For i = 1 To DS.GetNumberOfWalls

                        For nn = N1 To N2
                            DS.Staging(i).S(nn).UseWallFRA = bdFRA
                            DS.Staging(i).S(nn).UseWallFRP = eqKpUSER
                            DS.Staging(i).S(nn).RESIST_KP_EQUATION_DFR = val
                        Next
                    Next
                End If

            ' Any other user mode clears every stage to no friction and code 0. It also switches
            ' off two of the global adjust flags. eqKpUSER is only set in case 0, so it is False
            ' here.
            Case Else
                DS.UseActualKpEquationsInParatie = False
                bdFRA = False
                bdFRP = False
                EnableEqKpChanges = False
                EnableSlopeAngleAdjust = False
                Dim val1 As Integer = 0

                For nn = N1 To N2
                    DS.Staging(0).S(nn).UseWallFRA = bdFRA
                    DS.Staging(0).S(nn).UseWallFRP = eqKpUSER
                    DS.Staging(0).S(nn).RESIST_KP_EQUATION_DFR = val1
                Next

                If DS.GetNumberOfWalls > 0 Then
                    For i = 1 To DS.GetNumberOfWalls

                        For nn = N1 To N2
                            DS.Staging(i).S(nn).UseWallFRA = bdFRA
                            DS.Staging(i).S(nn).UseWallFRP = eqKpUSER
                            DS.Staging(i).S(nn).RESIST_KP_EQUATION_DFR = val1
                        Next

                    Next
                End If


        End Select

    End Sub
    ''' <summary>
    ''' Adds up the vertical stress at point (X, Z) for stage MyN from active base-slab supports
    ''' treated as plugs. Z must not lie above a slab's bottom, and X must fall inside the slab's
    ''' horizontal span. The result is 0 when there are no supports. Each slab adds its dead weight
    ''' per unit spacing, scaled by F_gSTAB, plus the scaled live load. It also adds prestress
    ''' pressure from attached tiedown elements.
    ''' </summary>
    Public Function Slab_VerticalStressAtXZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef Slabs() As ConcreteSection) As Double
        Dim k As Integer
        Dim X1 As Double
        Dim X2 As Double
        Dim D As Double
        Dim D2 As Double
        Dim f As Double

        If DS.Supports.Count = 0 Then Exit Function
        For k = 0 To DS.Supports.Count - 1
            If DS.Supports(k).IsActive(MyN) = False Then GoTo jmp
            If DS.Supports(k).Type <> eSupportType.ssSlabBase Then GoTo jmp
            If DS.Supports(k).TreatSlabAsPlug(MyN) = False Then GoTo jmp
            ' D2 is the slab bottom: the center Z minus half the converted thickness. Example: Z
            ' -5, H 0.4, ConvDX 1 gives -5.2. A point at -5.1 is skipped.
            D2 = DS.Supports(k).Z - Slabs(DS.Supports(k).Index).H * DS.ProjectInfo.ConvDX / 2.0R
            If Z > D2 Then GoTo jmp
            D = Math.Cos(DS.Supports(k).Angle * PI / 180)
            X1 = DS.Supports(k).X

            X2 = X1 + DS.Supports(k).Lfree * D
            ' A slab that runs forward (positive cosine) starts at its wall's X. Otherwise it
            ' starts at the first point of that wall's right surface for the stage.
            If D > 0 Then
                X1 = DS.MyWall(DS.Supports(k).WallIndex).X
            Else
                X1 = DS.Staging(DS.Supports(k).WallIndex).S(MyN).SurfaceR(0).X
            End If

            ' Between two walls, the far end snaps to the other wall. End index 0 uses the surface
            ' start of staging 0, and index 1 uses wall 1's X.
            If (DS.UseRightWall = True) Then
                If (DS.Supports(k).WallIndexEnd >= 0) And (DS.Supports(k).WallIndex <> DS.Supports(k).WallIndexEnd) Then
                    If DS.Supports(k).WallIndexEnd = 0 Then X2 = DS.Staging(0).S(MyN).SurfaceR(0).X
                    If DS.Supports(k).WallIndexEnd = 1 Then X2 = DS.Staging(1).MyWall.X
                End If
            End If

            ' Orders the span so X1 <= X2, since a slab pointing back gives X2 below X1.
            If X2 < X1 Then
                SwapValues(X2, X1)
            End If

            ' Widens the span by 0.02 on each side so points on the slab edges are included.
            X1 -= 0.02
            X2 += 0.02

            If X >= X1 And X <= X2 Then
                ' Example: F_gSTAB 1.0, W 12, S 3, F_LVfavor 0 gives f = 4.
                f = tempUserCode.S(0).F_gSTAB * Slabs(DS.Supports(k).Index).W / DS.Supports(k).S + tempUserCode.S(0).F_LVfavor * DS.Supports(k).wL(MyN)

                Slab_VerticalStressAtXZ += f

                ' Only tiedown elements tagged to this support contribute, evaluated at depth Z
                ' over the slab's Lfree.
                If DS.SupportElements.Count > 0 Then
                    Dim listCables As List(Of Integer) = New List(Of Integer)
                    listCables = SupportElement.ListOfAttachedTiedownElements(DS.SupportElements, DS.Supports(k).Tag)

                    Slab_VerticalStressAtXZ += SupportElement.TotalPressureFromTiedownPrestress(MyN, DS.Supports(k).Lfree, DS.SupportElements, listCables, Z)

                End If
            End If

jmp:
        Next


    End Function


    ''' <summary>
    ''' Same slab sum as the overload above, but it also appends a trace of each included slab to
    ''' tempECHO. It adds no tiedown prestress. For a backward slab, X1 is set only when WallIndex
    ''' is 0 or 1; otherwise it stays at the support X.
    ''' </summary>
    Public Function Slab_VerticalStressAtXZ(ByRef MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef tempECHO As String, ByVal tempSpace As String, ByRef Slabs() As ConcreteSection) As Double
        Dim k As Integer
        Dim X1 As Double
        Dim X2 As Double
        Dim D As Double
        Dim D2 As Double
        Dim f As Double
        Dim tempSpace2 As String

        ' The header line is written only when supports exist, but the closing line is always
        ' appended.
        If DS.Supports.Count <> 0 Then

            ' Slab detail lines are indented twice as deep as the header.
            tempSpace2 = tempSpace & tempSpace

            tempECHO += tempSpace & "* ADD SLABS TO VERTICAL TOTAL STRESS OR VERTICAL EFFECTIVE IF SLABS ARE TREATED AS BASE SLABS" & vbCrLf

            For k = 0 To DS.Supports.Count - 1
                If DS.Supports(k).IsActive(MyN) = False Then GoTo jmp
                If DS.Supports(k).Type <> eSupportType.ssSlabBase Then GoTo jmp
                If DS.Supports(k).TreatSlabAsPlug(MyN) = False Then GoTo jmp
                D2 = DS.Supports(k).Z - Slabs(DS.Supports(k).Index).H * DS.ProjectInfo.ConvDX / 2.0R
                If Z > D2 Then GoTo jmp
                D = Math.Cos(DS.Supports(k).Angle * PI / 180)
                X1 = DS.Supports(k).X

                X2 = X1 + DS.Supports(k).Lfree * D
                If D > 0 Then
                    X1 = DS.MyWall(DS.Supports(k).WallIndex).X
                Else
                    If DS.Supports(k).WallIndex = 0 Then X1 = DS.Staging(0).S(MyN).SurfaceR(0).X
                    If DS.Supports(k).WallIndex = 1 Then X1 = DS.Staging(1).S(MyN).SurfaceR(0).X
                End If

                If (DS.UseRightWall = True) Then
                    If (DS.Supports(k).WallIndexEnd >= 0) And (DS.Supports(k).WallIndex <> DS.Supports(k).WallIndexEnd) Then
                        If DS.Supports(k).WallIndexEnd = 0 Then X2 = DS.Staging(0).S(MyN).SurfaceR(0).X
                        If DS.Supports(k).WallIndexEnd = 1 Then X2 = DS.Staging(1).MyWall.X
                    End If
                End If

                If X2 < X1 Then
                    SwapValues(X2, X1)
                End If

                X1 -= 0.02
                X2 += 0.02
                If X >= X1 And X <= X2 Then
                    f = tempUserCode.S(0).F_gSTAB * Slabs(DS.Supports(k).Index).W / DS.Supports(k).S + tempUserCode.S(0).F_LVfavor * DS.Supports(k).wL(MyN)
                    tempECHO += tempSpace2 & "* Slab " & k & " EL= " & DS.Supports(k).Z & "(center), use vertical stress at x= " & X
                    tempECHO += ", bottom of slab at: " & D2 & vbCrLf
                    tempECHO += tempSpace2 & "*      w= F_Gstab x Wdead/ Spacing + F_Gstab x F_LVfavor x Wlive= " & tempUserCode.S(0).F_gSTAB & " x" & Math.Round(Slabs(DS.Supports(k).Index).W, 4) & "/" & Math.Round(DS.Supports(k).S, 3) & " + " & tempUserCode.S(0).F_gSTAB & "x" & tempUserCode.S(0).F_LVfavor & "x" & DS.Supports(k).wL(MyN) & "= " & Math.Round(f, 5) & vbCrLf & vbCrLf

                    Slab_VerticalStressAtXZ += f
                End If

jmp:
            Next

        End If


        tempECHO += tempSpace & "*END ADD SLABS TO VERTICAL TOTAL STRESS OR VERTICAL EFFECTIVE IF SLABS ARE TREATED AS BASE SLABS" & vbCrLf & vbCrLf

    End Function
    ''' <summary>
    ''' Calculates the envelopes for each wall from 0 to GetNumberOfWalls, then for the wall
    ''' elements, then for dynamic FE stages and supports. Each wall, the wall-element step and the
    ''' support step run in their own Try, so a failure in one does not stop the others. The FE
    ''' stage loop has no Try.
    ''' </summary>
    Public Sub CalculateEnvelopes(ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef OptRecordXML As Boolean, ByRef OptCrossCheckRATM_RATC As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim i As Integer
        Dim e As Integer

        For i = 0 To DS.GetNumberOfWalls
            Try
                ' Caps the wall's node count at the upper bound of the moment results. The
                ' envelope arrays are resized to it before the moment envelope is computed.
                ' Example: Nd 120 and bound 100 set Nd to 100.
                e = Math.Min(DS.Staging(i).MyWall.Nd, DS.Staging(i).Wres.RES.M.GetUpperBound(0))

                DS.Staging(i).Wres.RedimPreserveEnvelopeResults(e)
                DS.Staging(i).MyWall.Nd = e
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    5.1.A. Calculate moment envelope for wall " & i)
                Call DeepCalculatorSimple.Calculate_Menvelope(DS.Staging(i).Wres, DS, OptRecordXML, OptCrossCheckRATM_RATC, DS.Staging(i).S, DS.GetWallSection(i, P3), MyScratch, i, P3)

            Catch ex As Exception

            End Try
        Next

        Try
            If DS.WallElements IsNot Nothing Then
                ' SetEnvelopes is called on the first element and is given the whole collection
                ' together with the section.
                DS.WallElements(0).SetEnvelopes(DS.WallElements, DS)
            End If
        Catch ex As Exception
        End Try

        If DS.UseFE Then

            ' Stages 0 to Nstages inclusive. The analysis type is read from wall 0's staging, and
            ' type 2 stages get dynamic wall envelopes.
            For i = 0 To DS.Nstages
                If DS.Staging(0).S(i).Analysistype = 2 Then
                    CalculateDynamicAnalysisWallEnvelopes(DS, DSindex, i)
                End If
            Next

        End If

        Try
            ' Support reaction envelopes run last, after all wall envelopes exist. Errors are
            ' swallowed.
            Calculate_RsupportEnvelopes(DS.Supports, DS, MyScratch)
        Catch ex As Exception

        End Try


    End Sub

End Module
