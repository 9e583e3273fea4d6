Imports HelixPile.MOD_OrientData

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Rewrites the friction angle Fr and the cohesion c of the wall springs in MyW in place, phase
    ''' by phase, from the changes in SL. The passes run in a fixed order, and a later pass can
    ''' overwrite an earlier one: friction (VAR 4), effective cohesion (VAR 3), drained/undrained
    ''' flags (VAR 11 and 12), recomputation of strengths with the soil code factors, undrained
    ''' cohesion (VAR 12), and last the maximum undrained cohesion (VAR 8).
    ''' </summary>
    Sub MODIFY_WALLsprings_Change(ByRef Windex As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef SL As List(Of MOD_SoilChanges.SOIL_CHANGE), ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Soils As List(Of MODsoils.Soil))
        'Questa sub modifica tutte le molle della parete sulla base delle variazioni di parametri introdotte
        Dim i As Integer
        ' With no changes, the springs are left as they are and no flags or strengths are
        ' recomputed.
        If SL.Count = 0 Then Exit Sub
        Dim J As Integer
        Dim k As Integer
        Dim l As Integer
        Dim X As Double, Y As Double
        Dim t As Boolean
        Dim Nphi As Integer
        Dim Umc As Double = 1000
        Dim cuMod As Double     'coesione imposta dalla modifica
        Dim IsFlowI() As Integer     'per ogni fase: -1 superficie sx più alta, 1 superficie dx più alta, 0 stessa quota
        Dim Fr0 As Double
        Dim Fr1 As Double
        Dim Fcoh As Double
        Dim cuW(,) As Double  'coesione non drenata (lato I)
        Dim cuE(,) As Double   'coesione non drenata (lato J)

        ' The U_Su flags drive the L springs (SpLI, SpLJ) and the U_Fr flags drive the R springs
        ' (SpRI, SpRJ) in the recomputation and cu passes below.
        Dim U_SuI(,) As Boolean     'TRUE=molla I/L nello stage N è NON DRAINED
        Dim U_SuJ(,) As Boolean     'TRUE=molla J/L nello stage N è NON DRAINED
        Dim U_FrI(,) As Boolean     'TRUE=molla I/R nello stage N è Undrained Fr
        Dim U_FrJ(,) As Boolean     'TRUE=molla J/R nello stage N è Undrained Fr
        Dim InIL(MyW.Nd, ST.Count - 1) As Boolean      'TRUE=molla I/L è in terreno di tipo 1
        Dim InJR(MyW.Nd, ST.Count - 1) As Boolean      'TRUE=molla J/L è in terreno di tipo 1
        Dim qu As Double

        ' Any exception, such as an index past the end of a spring or stage array, ends the sub
        ' silently. Springs written before the failure keep their new values and the later passes
        ' are skipped.
        Try
            ' Nphi is the last phase index, read from the first SpLI spring, so the wall needs at
            ' least one spring. Stage loops run to ST.Count - 1, the flag arrays stop at Nphi, and
            ' the recomputation pass reads InIL up to Nphi, so ST.Count - 1 and Nphi are expected
            ' to be equal.
            Nphi = MyW.SpLI(0).IsActive.GetUpperBound(0)
            ReDim IsFlowI(Nphi)
            ReDim U_SuI(MyW.Nd, Nphi)
            ReDim U_SuJ(MyW.Nd, Nphi)
            ReDim U_FrI(MyW.Nd, Nphi)
            ReDim U_FrJ(MyW.Nd, Nphi)
            ' Umc replaces the default of 1000 with the project conversion factor. Every cohesion
            ' written below is a user or soil value times Umc.
            Umc = MyI.ConvC

            For k = 0 To Nphi
                ' Compares the elevation of the last point of the left surface with the first
                ' point of the right surface. Example: X = 0.0 and Y = -3.0 give IsFlowI = -1,
                ' left side higher. Equal elevations give 0, and most branches then change both
                ' the L and the R springs.
                X = ST(k).SurfaceL(ST(k).SurfaceL.GetUpperBound(0)).Y
                Y = ST(k).SurfaceR(0).Y
                If X > Y Then
                    IsFlowI(k) = -1
                ElseIf X < Y Then
                    IsFlowI(k) = 1
                Else
                    IsFlowI(k) = 0
                End If
            Next

            For k = 0 To ST.Count - 1   'x ogni STAGE
                For i = 0 To MyW.Nd
                    ' Only SoilType 1 springs get InIL/InJR set. Other springs stay False, are
                    ' never flagged undrained and are never recomputed, so only the FR and c'
                    ' passes touch them.
                    If MySoils(MyW.SpLI(i).SoilIndex(k)).SoilType = 1 Then
                        InIL(i, k) = True
                    End If
                    If MySoils(MyW.SpLJ(i).SoilIndex(k)).SoilType = 1 Then
                        InJR(i, k) = True
                    End If
                Next
            Next

            For k = 0 To SL.Count - 1   'x ogni MODIFICA

                '###############
                '##### FR ######
                '###############
                If SoilChangeIsApplicableToWindex(Windex, SL(k)) Then   'la modifica riguarda la parete
                    ' An angle written here survives only on springs that end up drained, because
                    ' the recomputation sets Fr to 0 on undrained springs. A value of 0 written
                    ' here is also replaced there by the soil angle.
                    If SL(k).VAR = 4 Then      'FR
                        For J = 0 To ST.Count - 1     'loop negli STAGE
                            For i = 0 To MyW.Nd
                                If SL(k).IsAppliedToLayer = False Then
                                    ' The match uses the soil or layer of spring i at stage J.
                                    ' When it matches, the new value is written to every phase
                                    ' from nACT to the capped end, not only to phase J.
                                    If SL(k).Soil_Index <> MyW.SpLI(i).SoilIndex(J) Then GoTo Skip
                                Else    'la modifica (SL(k)) riguarda il layer
                                    If SL(k).nLayer <> MyW.SpLI(i).LayerIndex(J) Then GoTo Skip
                                End If
                                ' The upper limit is capped at Nphi, so an nFin past the last
                                ' phase cannot index outside Fr. If nACT is greater than the cap,
                                ' the loop does nothing.
                                For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                    Select Case SL(k).TYPE
                                        Case Is = -1        'differential type
                                            ' For the differential type, only SpLI takes the new
                                            ' angle when the left surface is higher (-1), and only
                                            ' SpRI when the right is higher (1). The save and
                                            ' write-back through Fcoh leaves the other spring's
                                            ' value as it was.
                                            Select Case IsFlowI(l)
                                                Case Is = -1    'muro I a monte
                                                    Fcoh = MyW.SpRI(i).Fr(l)
                                                    ' VAL is in degrees and Fr is stored in radians, so
                                                    ' 30 becomes 30 * PI / 180 = 0.5236.
                                                    MyW.SpLI(i).Fr(l) = (SL(k).VAL * Math.PI / 180)
                                                    MyW.SpRI(i).Fr(l) = (Fcoh)

                                                Case Is = 0     'muro I B
                                                    MyW.SpLI(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                    MyW.SpRI(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                                Case Is = 1     'muro I Valle
                                                    Fcoh = MyW.SpLI(i).Fr(l)
                                                    MyW.SpRI(i).Fr(l) = (SL(k).VAL * Math.PI / 180)
                                                    MyW.SpLI(i).Fr(l) = Fcoh

                                            End Select

                                        Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                            MyW.SpLI(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                            MyW.SpRI(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                        Case Is = 1     'single type 

                                            ' The single type picks the opposite side to the
                                            ' differential type. When the left is higher (-1) only
                                            ' SpRI changes, and when the right is higher (1) only
                                            ' SpLI changes.
                                            If IsFlowI(l) = -1 Then     'I è monte
                                                Fcoh = SL(k).VAL * Math.PI / 180
                                                Fr1 = MyW.SpLI(i).Fr(l)
                                                MyW.SpRI(i).Fr(l) = Fcoh

                                            ElseIf IsFlowI(l) = 0 Then      'B
                                                MyW.SpLI(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                MyW.SpRI(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                            ElseIf IsFlowI(l) = 1 Then   'I è valle
                                                Fcoh = SL(k).VAL * Math.PI / 180
                                                Fr1 = MyW.SpRI(i).Fr(l)
                                                MyW.SpLI(i).Fr(l) = Fcoh
                                            End If

                                    End Select
                                Next

Skip:
                                If SL(k).IsAppliedToLayer = False Then
                                    If SL(k).Soil_Index <> MyW.SpLJ(i).SoilIndex(J) Then GoTo Skip2
                                Else    'la modifica (SL(k)) riguarda il layer
                                    If SL(k).nLayer <> MyW.SpLJ(i).LayerIndex(J) Then GoTo Skip2
                                End If
                                For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                    Select Case SL(k).TYPE
                                        Case Is = -1        'differential type
                                            Select Case IsFlowI(l)
                                                Case Is = -1    'muro J a monte
                                                    Fcoh = MyW.SpRJ(i).Fr(l)
                                                    MyW.SpLJ(i).Fr(l) = (SL(k).VAL * Math.PI / 180)
                                                    MyW.SpRJ(i).Fr(l) = (Fcoh)

                                                Case Is = 0     'muro J B
                                                    MyW.SpLJ(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                    MyW.SpRJ(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                                Case Is = 1     'muro J Valle
                                                    Fcoh = MyW.SpLJ(i).Fr(l)
                                                    MyW.SpRJ(i).Fr(l) = (SL(k).VAL * Math.PI / 180)
                                                    MyW.SpLJ(i).Fr(l) = Fcoh

                                            End Select

                                        Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                            MyW.SpLJ(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                            MyW.SpRJ(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                        Case Is = 1     'single type 

                                            If IsFlowI(l) = -1 Then     'J è monte
                                                Fcoh = MyW.SpLJ(i).Fr(l)
                                                MyW.SpRJ(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                MyW.SpLJ(i).Fr(l) = Fcoh

                                            ElseIf IsFlowI(l) = 0 Then      'B
                                                MyW.SpLJ(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                MyW.SpRJ(i).Fr(l) = SL(k).VAL * Math.PI / 180

                                            ElseIf IsFlowI(l) = 1 Then   'J è valle
                                                Fcoh = MyW.SpRJ(i).Fr(l)
                                                MyW.SpLJ(i).Fr(l) = SL(k).VAL * Math.PI / 180
                                                MyW.SpRJ(i).Fr(l) = Fcoh
                                            End If

                                    End Select
                                Next

Skip2:
                            Next    'loop sulle molle della parete
                        Next    'loop sugli stage
                    End If
                End If

                '################
                '#### c'KN/m2 ###
                '################
                If SoilChangeIsApplicableToWindex(Windex, SL(k)) Then   'la modifica riguarda la parete
                    ' A c' written here is overwritten by the undrained cohesion on springs that
                    ' end up undrained. On drained springs it is kept only if it differs from the
                    ' cu value computed for that spring.
                    If SL(k).VAR = 3 Then      'c'
                        For J = 0 To ST.Count - 1     'loop negli STAGE
                            For i = 0 To MyW.Nd
                                If SL(k).IsAppliedToLayer = False Then
                                    If SL(k).Soil_Index <> MyW.SpLI(i).SoilIndex(J) Then GoTo Skip3
                                Else    'la modifica (SL(k)) riguarda il layer
                                    If SL(k).nLayer <> MyW.SpLI(i).LayerIndex(J) Then GoTo Skip3
                                End If
                                For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                    Select Case SL(k).TYPE
                                        Case Is = -1        'differential type
                                            Select Case IsFlowI(l)
                                                Case Is = -1    'muro I a monte
                                                    ' The cohesion VAL is multiplied by Umc, so VAL = 10
                                                    ' with Umc = 1000 gives 10000. For the differential
                                                    ' type, a higher left side writes only the L spring
                                                    ' and a higher right side writes only the R spring.
                                                    MyW.SpLI(i).c(l) = (SL(k).VAL * Umc)

                                                Case Is = 0     'muro I B
                                                    MyW.SpLI(i).c(l) = SL(k).VAL * Umc
                                                    MyW.SpRI(i).c(l) = SL(k).VAL * Umc

                                                Case Is = 1     'muro I Valle
                                                    MyW.SpRI(i).c(l) = (SL(k).VAL * Umc)

                                            End Select

                                        Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                            MyW.SpLI(i).c(l) = SL(k).VAL * Umc
                                            MyW.SpRI(i).c(l) = SL(k).VAL * Umc

                                        ' The single type writes the opposite side: left higher
                                        ' changes only the R spring, right higher changes only the
                                        ' L spring.
                                        Case Is = 1     'single type 

                                            If IsFlowI(l) = -1 Then     'I è monte
                                                MyW.SpRI(i).c(l) = SL(k).VAL * Umc
                                            ElseIf IsFlowI(l) = 0 Then      'B
                                                MyW.SpLI(i).c(l) = SL(k).VAL * Umc
                                                MyW.SpRI(i).c(l) = SL(k).VAL * Umc
                                            ElseIf IsFlowI(l) = 1 Then   'I è valle
                                                MyW.SpLI(i).c(l) = SL(k).VAL * Umc
                                            End If

                                    End Select
                                Next

Skip3:
                                If SL(k).IsAppliedToLayer = False Then
                                    If SL(k).Soil_Index <> MyW.SpLJ(i).SoilIndex(J) Then GoTo Skip4
                                Else    'la modifica (SL(k)) riguarda il layer
                                    If SL(k).nLayer <> MyW.SpLJ(i).LayerIndex(J) Then GoTo Skip4
                                End If
                                For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                    Select Case SL(k).TYPE
                                        Case Is = -1        'differential type
                                            Select Case IsFlowI(l)
                                                Case Is = -1    'muro J a monte
                                                    MyW.SpLJ(i).c(l) = (SL(k).VAL * Umc)

                                                Case Is = 0     'muro J B
                                                    MyW.SpLJ(i).c(l) = SL(k).VAL * Umc
                                                    MyW.SpRJ(i).c(l) = SL(k).VAL * Umc

                                                Case Is = 1     'muro J Valle
                                                    MyW.SpRJ(i).c(l) = (SL(k).VAL * Umc)

                                            End Select

                                        Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                            MyW.SpLJ(i).c(l) = SL(k).VAL * Umc
                                            MyW.SpRJ(i).c(l) = SL(k).VAL * Umc

                                        Case Is = 1     'single type 

                                            If IsFlowI(l) = -1 Then     'J è monte
                                                MyW.SpRJ(i).c(l) = SL(k).VAL * Umc
                                            ElseIf IsFlowI(l) = 0 Then      'B
                                                MyW.SpLJ(i).c(l) = SL(k).VAL * Umc
                                                MyW.SpRJ(i).c(l) = SL(k).VAL * Umc
                                            ElseIf IsFlowI(l) = 1 Then   'J è valle
                                                MyW.SpLJ(i).c(l) = SL(k).VAL * Umc
                                            End If

                                    End Select
                                Next
Skip4:
                            Next
                        Next
                    End If
                End If
            Next   'loop sulle modifiche

            '################################################
            '### inizio la routine di calcolo delle matrici booleane
            '################################################
            '####### Non Drained/Partially Drained ###########
            '################################################
            For J = 0 To ST.Count - 1     'loop negli STAGE
                For i = 0 To MyW.Nd
                    If InIL(i, J) Then
                        Select Case ST(J).UndrainedAnalysis
                            Case 1
                                U_SuI(i, J) = True
                                U_FrI(i, J) = True
                            Case 2
                                U_SuI(i, J) = MySoils(MyW.SpLI(i).SoilIndex(J)).IsUndrained
                                ' The R spring of the same node takes the L spring's flag; its own
                                ' soil is not checked here.
                                U_FrI(i, J) = U_SuI(i, J)
                            Case Else

                        End Select
                    End If
                    If InJR(i, J) Then
                        Select Case ST(J).UndrainedAnalysis
                            Case 1
                                U_SuJ(i, J) = True
                                U_FrJ(i, J) = True
                            Case 2
                                U_SuJ(i, J) = MySoils(MyW.SpLJ(i).SoilIndex(J)).IsUndrained
                                U_FrJ(i, J) = U_SuJ(i, J)
                            Case Else

                        End Select
                    End If
                Next
            Next
            ' User flag changes are applied after the starting flags, so they override them for
            ' phases nACT to the capped nFin. When several changes hit the same springs, the last
            ' one in SL wins.
            For k = 0 To SL.Count - 1   'x ogni MODIFICA

                If SL(k).VAR = 11 Or SL(k).VAR = 12 Then      'drenato/notdrained
                    If SoilChangeIsApplicableToWindex(Windex, SL(k)) Then
                        If SL(k).IsAppliedToLayer = False Then
                            ' VAR 11 forces drained (False) and VAR 12 forces undrained (True).
                            ' Only these two values reach this branch.
                            If SL(k).VAR = 11 Then t = False    'drenato/notdrained
                            If SL(k).VAR = 12 Then t = True     'drenato/notdrained

                            ' Here the loop index is the phase itself, and the soil or layer match
                            ' is checked at that phase, unlike the FR and c' passes.
                            For J = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                Select Case SL(k).TYPE
                                    Case Is = -1        'differential type
                                        ' For the differential type, a higher left side (-1) sets
                                        ' only the Su flags (L springs), a higher right side (1)
                                        ' sets only the Fr flags (R springs), and equal surfaces
                                        ' set both.
                                        Select Case IsFlowI(J)
                                            Case Is = -1    'terreno I monte
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then U_SuI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then U_SuJ(i, J) = t
                                                Next
                                            Case Is = 0     'terreno I B
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_SuI(i, J) = t
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_SuJ(i, J) = t
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                            Case Is = 1     'terreno I Valle
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                        End Select
                                    Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                        For i = 0 To MyW.Nd
                                            If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                U_SuI(i, J) = t
                                                U_FrI(i, J) = t
                                            End If
                                            If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                U_SuJ(i, J) = t
                                                U_FrJ(i, J) = t
                                            End If
                                        Next
                                    Case Is = 1     'single type 
                                        ' The single type sets the opposite flags: left higher
                                        ' sets only Fr (R springs), right higher sets only Su (L
                                        ' springs).
                                        Select Case IsFlowI(J)
                                            Case Is = -1     'I è monte
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then U_FrI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then U_FrJ(i, J) = t
                                                Next
                                            Case Is = 0     'B
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_SuI(i, J) = t
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then
                                                        U_SuJ(i, J) = t
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                            Case Is = 1     'I è valle
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).SoilIndex(J) = SL(k).Soil_Index Then U_SuI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).SoilIndex(J) = SL(k).Soil_Index Then U_SuJ(i, J) = t
                                                Next
                                        End Select
                                End Select
                            Next
                        Else    'solo uno specifico Layer è influenzato
                            If SL(k).VAR = 11 Then t = False    'drenato/notdrained
                            If SL(k).VAR = 12 Then t = True     'drenato/notdrained

                            For J = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                Select Case SL(k).TYPE
                                    Case Is = -1        'differential type
                                        Select Case IsFlowI(J)
                                            Case Is = -1    'terreno I monte
                                                For i = 0 To MyW.Nd
                                                    ' Layer variant of the same side rules, matching
                                                    ' LayerIndex at the phase instead of SoilIndex.
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then U_SuI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then U_SuJ(i, J) = t
                                                Next
                                            Case Is = 0     'terreno I B
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_SuI(i, J) = t
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_SuJ(i, J) = t
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                            Case Is = 1     'terreno I Valle
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                        End Select
                                    Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                        For i = 0 To MyW.Nd
                                            If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then
                                                U_SuI(i, J) = t
                                                U_FrI(i, J) = t
                                            End If
                                            If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then
                                                U_SuJ(i, J) = t
                                                U_FrJ(i, J) = t
                                            End If
                                        Next
                                    Case Is = 1     'single type
                                        Select Case IsFlowI(J)
                                            Case Is = -1     'I è monte
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then U_FrI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then U_FrJ(i, J) = t
                                                Next
                                            Case Is = 0     'B
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_SuI(i, J) = t
                                                        U_FrI(i, J) = t
                                                    End If
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then
                                                        U_SuJ(i, J) = t
                                                        U_FrJ(i, J) = t
                                                    End If
                                                Next
                                            Case Is = 1     'I è valle
                                                For i = 0 To MyW.Nd
                                                    If InIL(i, J) And MyW.SpLI(i).LayerIndex(J) = SL(k).nLayer Then U_SuI(i, J) = t
                                                    If InJR(i, J) And MyW.SpLJ(i).LayerIndex(J) = SL(k).nLayer Then U_SuJ(i, J) = t
                                                Next
                                        End Select
                                End Select
                            Next
                        End If
                    End If
                End If

            Next
            ReDim cuW(MyW.Nd, Nphi)
            ReDim cuE(MyW.Nd, Nphi)
            '##################################################
            'determino la coesione e l FR NON DRAINED delle molle NON drenate
            'e la coesione e l FR drenate delle molle DRAINED
            For J = 0 To Nphi
                ' Factors start at 1, meaning no reduction. They are reset for each spring so that
                ' the previous spring's factors never carry over.
                Fcoh = 1
                Fr0 = 1
                Fr1 = 1
                For i = 0 To MyW.Nd
                    Fcoh = 1
                    Fr0 = 1
                    Fr1 = 1
                    If InIL(i, J) Then     'mi occupo di questa molla 

                        'se SoilCode_Use è TRUE e UseInVariation è TRUE allora devo ridurre FR e SU
                        If ST(J).SoilCode_Use And MySoils(MyW.SpLI(i).SoilIndex(J)).UseInVariation Then

                            'calcolo i fattori del NON-DRAINED della molla
                            Fcoh = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Su
                            ' F_Su divides Su and F_C divides c', with Fr1 holding F_C. Both stay
                            ' 1 unless the stage uses a soil code and the spring's soil has
                            ' UseInVariation set.
                            Fr1 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_C

                        End If

                        ' Example: Su = 50, Umc = 1000, F_Su = 1.4 gives cuW = 50 * 1000 / 1.4 =
                        ' 35714.3. It is computed for every SoilType 1 spring, drained or not,
                        ' because the drained branches compare against it.
                        cuW(i, J) = MySoils(MyW.SpLI(i).SoilIndex(J)).Su * Umc / Fcoh
                        If U_SuI(i, J) Then  'NON drained
                            MyW.SpLI(i).c(J) = cuW(i, J)       'NON drained
                            ' An undrained spring's strength is cu alone, so friction is zeroed
                            ' and any angle from the FR pass is dropped.
                            MyW.SpLI(i).Fr(J) = 0               'NON drained
                        Else
                            'questa molla nello stage j è drained
                            If MyW.SpLI(i).Fr(J) = 0 Then
                                If ST(J).SoilCode_Use And MySoils(MyW.SpLI(i).SoilIndex(J)).UseInVariation Then
                                    'calcolo i fattori del DRAINED della molla
                                    Fr0 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Fr
                                    ' The factor divides the tangent of the angle. Example: FR =
                                    ' 30 degrees with F_Fr = 1.25 gives atan(0.5774 / 1.25) =
                                    ' atan(0.4619), about 24.8 degrees or 0.4327 rad.
                                    qu = Math.Atan(Math.Tan(MySoils(MyW.SpLI(i).SoilIndex(J)).FR * Math.PI / 180) / Fr0)     'drained
                                Else
                                    qu = MySoils(MyW.SpLI(i).SoilIndex(J)).FR * Math.PI / 180
                                End If

                                MyW.SpLI(i).Fr(J) = qu
                                ' Cohesion is switched to the drained c' only while it still holds
                                ' the cu value. A c' from the VAR 3 pass is kept unless it happens
                                ' to equal cuW. Example: c = 5, Umc = 1000, F_C = 1.25 gives 5 *
                                ' 1000 / 1.25 = 4000.
                                If MyW.SpLI(i).c(J) = cuW(i, J) Then MyW.SpLI(i).c(J) = MySoils(MyW.SpLI(i).SoilIndex(J)).c * Umc / Fr1
                            End If
                        End If

                        ' Only Fr0 is reset for the R spring. Fcoh and Fr1 keep the values chosen
                        ' for the SpLI soil, so the R spring's cohesion uses that factor even when
                        ' its own soil is different.
                        Fr0 = 1
                        If U_FrI(i, J) Then      'NON drained
                            ' The R spring takes cuW, which was computed from the SpLI soil, not
                            ' from its own soil.
                            MyW.SpRI(i).c(J) = cuW(i, J)       'NON drained
                            MyW.SpRI(i).Fr(J) = 0               'NON drained
                        Else
                            If MyW.SpRI(i).Fr(J) = 0 Then
                                If ST(J).SoilCode_Use And MySoils(MyW.SpRI(i).SoilIndex(J)).UseInVariation Then
                                    Fr0 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Fr
                                    qu = Math.Atan(Math.Tan(Soils(MyW.SpRI(i).SoilIndex(J)).FR * Math.PI / 180) / Fr0)     'drained
                                Else
                                    qu = MySoils(MyW.SpRI(i).SoilIndex(J)).FR * Math.PI / 180
                                End If
                                MyW.SpRI(i).Fr(J) = qu

                                If MyW.SpRI(i).c(J) = cuW(i, J) Then MyW.SpRI(i).c(J) = MySoils(MyW.SpRI(i).SoilIndex(J)).c * Umc / Fr1
                            End If
                        End If
                    End If

                    'out
                    Fcoh = 1
                    Fr0 = 1
                    Fr1 = 1
                    ' Same recomputation for the J side, using cuE and the SpLJ soil.
                    If InJR(i, J) Then     'mi occupo di questa molla 

                        'se SoilCode_Use è TRUE e UseInVariation è TRUE allora devo ridurre FR e SU
                        If ST(J).SoilCode_Use And MySoils(MyW.SpLJ(i).SoilIndex(J)).UseInVariation Then

                            'calcolo i fattori del NON-DRAINED della molla
                            Fcoh = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Su
                            Fr1 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_C

                        End If

                        cuE(i, J) = MySoils(MyW.SpLJ(i).SoilIndex(J)).Su * Umc / Fcoh
                        If U_SuJ(i, J) Then  'NON drained
                            MyW.SpLJ(i).c(J) = cuE(i, J)        'NON drained
                            MyW.SpLJ(i).Fr(J) = 0           'NON drained
                        Else
                            If MyW.SpLJ(i).Fr(J) = 0 Then

                                If ST(J).SoilCode_Use And MySoils(MyW.SpLJ(i).SoilIndex(J)).UseInVariation Then
                                    'calcolo i fattori del DRAINED della molla
                                    Fr0 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Fr
                                    qu = Math.Atan(Math.Tan(MySoils(MyW.SpLJ(i).SoilIndex(J)).FR * Math.PI / 180) / Fr0)     'drained
                                Else
                                    qu = MySoils(MyW.SpLJ(i).SoilIndex(J)).FR * Math.PI / 180
                                End If
                                MyW.SpLJ(i).Fr(J) = qu

                                If MyW.SpLJ(i).c(J) = cuE(i, J) Then MyW.SpLJ(i).c(J) = MySoils(MyW.SpLJ(i).SoilIndex(J)).c * Umc / Fr1

                            End If
                        End If

                        Fr0 = 1
                        If U_FrJ(i, J) Then  'NON drained
                            MyW.SpRJ(i).c(J) = cuE(i, J)        'NON drained
                            MyW.SpRJ(i).Fr(J) = 0           'NON drained
                        Else
                            If MyW.SpRJ(i).Fr(J) = 0 Then

                                If ST(J).SoilCode_Use And MySoils(MyW.SpRJ(i).SoilIndex(J)).UseInVariation Then
                                    'calcolo i fattori del DRAINED della molla
                                    Fr0 = SoilCodes(ST(J).SoilCode_Index).S(ST(J).SoilCode_Case).F_Fr
                                    qu = Math.Atan(Math.Tan(MySoils(MyW.SpRJ(i).SoilIndex(J)).FR * Math.PI / 180) / Fr0)     'drained
                                Else
                                    qu = MySoils(MyW.SpRJ(i).SoilIndex(J)).FR * Math.PI / 180
                                End If
                                MyW.SpRJ(i).Fr(J) = qu

                                If MyW.SpRJ(i).c(J) = cuE(i, J) Then MyW.SpRJ(i).c(J) = MySoils(MyW.SpRJ(i).SoilIndex(J)).c * Umc / Fr1

                            End If
                        End If

                    End If

                Next
            Next

            ' This pass runs after the recomputation, so the user cu replaces the factored Su
            ' value. cuMod is VAL * Umc with no F_Su division. If this pass ran earlier, the
            ' recomputation would overwrite it.
            For k = 0 To SL.Count - 1   'x ogni MODIFICA
                If SL(k).VAR = 12 Then
                    If SoilChangeIsApplicableToWindex(Windex, SL(k)) Then   'la modifica riguarda la parete
                        cuMod = SL(k).VAL * Umc
                        ' A spring is processed if its soil or layer matches on either side in any
                        ' stage; otherwise Continue For moves to the next spring. The GoTo leaves
                        ' the stage loop at the first match.
                        For i = 0 To MyW.Nd
                            For J = 0 To ST.Count - 1     'loop negli STAGE
                                If SL(k).IsAppliedToLayer = False Then
                                    If SL(k).Soil_Index = MyW.SpLI(i).SoilIndex(J) OrElse SL(k).Soil_Index = MyW.SpLJ(i).SoilIndex(J) Then GoTo Skip6
                                Else
                                    If SL(k).nLayer = MyW.SpLI(i).LayerIndex(J) OrElse SL(k).nLayer = MyW.SpLJ(i).LayerIndex(J) Then GoTo Skip6
                                End If
                            Next
                            Continue For
Skip6:

                            ' Even for layer changes, the writes below also require the spring's
                            ' soil index at phase l to equal Soil_Index. Only springs already
                            ' flagged undrained are changed.
                            For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                Select Case SL(k).TYPE
                                    Case Is = -1        'differential type
                                        ' The side rule follows the flags. For the differential
                                        ' type, left higher touches the L springs (Su flags) and
                                        ' right higher the R springs (Fr flags); the single type
                                        ' is the reverse, and equal surfaces touch both.
                                        Select Case IsFlowI(l)
                                            Case Is = -1    'muro I a monte
                                                ' Only an L spring already flagged undrained in this
                                                ' phase is changed; drained springs keep their c and
                                                ' Fr.
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 0     'muro I B
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 1     'muro I valle
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                        End Select
                                    Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                        If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                            If U_SuI(i, l) Then
                                                MyW.SpLI(i).Fr(l) = 0
                                                MyW.SpLI(i).c(l) = cuMod
                                            End If
                                            If U_FrI(i, l) Then
                                                MyW.SpRI(i).Fr(l) = 0
                                                MyW.SpRI(i).c(l) = cuMod
                                            End If
                                        End If
                                        If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                            If U_SuJ(i, l) Then
                                                MyW.SpLJ(i).Fr(l) = 0
                                                MyW.SpLJ(i).c(l) = cuMod
                                            End If
                                            If U_FrJ(i, l) Then
                                                MyW.SpRJ(i).Fr(l) = 0
                                                MyW.SpRJ(i).c(l) = cuMod
                                            End If
                                        End If
                                    Case Is = 1     'single type 
                                        Select Case IsFlowI(l)
                                            Case Is = -1     'I è monte
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 0     'B
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 1     'I è valle
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                        End Select
                                End Select
                            Next
                        Next
                    End If
                End If
            Next

            For k = 0 To SL.Count - 1   'x ogni MODIFICA
                ' Uses the same matching and side rules as the VAR 12 pass and assigns cuMod to c
                ' directly. Because it runs last, it wins over a VAR 12 value on the same springs
                ' and phases.
                If SL(k).VAR = 8 Then  'soilCUMAX
                    If SoilChangeIsApplicableToWindex(Windex, SL(k)) Then   'la modifica riguarda la parete
                        cuMod = SL(k).VAL * Umc
                        For i = 0 To MyW.Nd
                            For J = 0 To ST.Count - 1     'loop negli STAGE
                                If SL(k).IsAppliedToLayer = False Then
                                    If SL(k).Soil_Index = MyW.SpLI(i).SoilIndex(J) OrElse SL(k).Soil_Index = MyW.SpLJ(i).SoilIndex(J) Then GoTo Skip7
                                Else
                                    If SL(k).nLayer = MyW.SpLI(i).LayerIndex(J) OrElse SL(k).nLayer = MyW.SpLJ(i).LayerIndex(J) Then GoTo Skip7
                                End If
                            Next
                            Continue For
Skip7:
                            For l = SL(k).nACT To Math.Min(SL(k).nFin, Nphi)    'min l'indice dell ultima fase
                                Select Case SL(k).TYPE
                                    Case Is = -1        'differential type
                                        Select Case IsFlowI(l)
                                            Case Is = -1    'muro I a monte
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 0     'muro I B
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 1     'muro I valle
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                        End Select
                                    Case Is = 0     'all type: la modifica è valida sia in sx che in dx
                                        If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                            If U_SuI(i, l) Then
                                                MyW.SpLI(i).Fr(l) = 0
                                                MyW.SpLI(i).c(l) = cuMod
                                            End If
                                            If U_FrI(i, l) Then
                                                MyW.SpRI(i).Fr(l) = 0
                                                MyW.SpRI(i).c(l) = cuMod
                                            End If
                                        End If
                                        If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                            If U_SuJ(i, l) Then
                                                MyW.SpLJ(i).Fr(l) = 0
                                                MyW.SpLJ(i).c(l) = cuMod
                                            End If
                                            If U_FrJ(i, l) Then
                                                MyW.SpRJ(i).Fr(l) = 0
                                                MyW.SpRJ(i).c(l) = cuMod
                                            End If
                                        End If
                                    Case Is = 1     'single type 
                                        Select Case IsFlowI(l)
                                            Case Is = -1     'I è monte
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 0     'B
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                    If U_FrI(i, l) Then
                                                        MyW.SpRI(i).Fr(l) = 0
                                                        MyW.SpRI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                    If U_FrJ(i, l) Then
                                                        MyW.SpRJ(i).Fr(l) = 0
                                                        MyW.SpRJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                            Case Is = 1     'I è valle
                                                If InIL(i, l) And MyW.SpLI(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuI(i, l) Then
                                                        MyW.SpLI(i).Fr(l) = 0
                                                        MyW.SpLI(i).c(l) = cuMod
                                                    End If
                                                End If
                                                If InJR(i, l) And MyW.SpLJ(i).SoilIndex(l) = SL(k).Soil_Index Then
                                                    If U_SuJ(i, l) Then
                                                        MyW.SpLJ(i).Fr(l) = 0
                                                        MyW.SpLJ(i).c(l) = cuMod
                                                    End If
                                                End If
                                        End Select
                                End Select
                            Next
                        Next
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

End Module
