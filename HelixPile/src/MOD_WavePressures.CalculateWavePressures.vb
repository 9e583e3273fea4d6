Partial Module MOD_WavePressures

    'Settings.
    Partial Class WaveAnalysisSettings

        'Wave settings.

        'Calculate p_wave pressures for QUAY WALL.
        Public Sub CalculateWavePressures(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef P As Helical_Pile, ByRef MyXML As MyXML_Result, ByRef Wres As WaveResult, ByVal AmplifyWavePressures As Boolean, ByRef tempUserCode As General_SoilCode, ByVal UseStandardFactor As Boolean, ByVal StandardFactor As Double)

            ' When the quay module is off, Wres is left untouched.
            If EnableQuayModule = False Then Exit Sub

            Dim ST As Stage = DS.Stages(MyN)

            'Find average surface EL.
            Dim coords As New List(Of Node3D)
            coords.Add(New Node3D With {.X = P.X, .Y = P.Y, .Z = P.Z})
            Dim ELS As Double = Y_SurfaceNoWalls(MyN, coords(0).X, DS.Stages(MyN))
            ' avgEL equals ELS, so the tip test compares P.Z with the single surface level.
            Dim avgEL As Double = ELS

            'Only calculate if the wall tip is lower than the backfill elevation.
            'Otherwise checking for the top EL would be more appropriate - this can be done later.
            'Also this analysis can be analyzed only in 2D.
            If P.Z <= Math.Min(avgEL, ELS) Then Exit Sub

            'Left and right side elevations.
            Dim ELL As Double = Y_water(MyN, DS.Stages(MyN).Water, coords(0).X, P.X)
            ' The quay case has a single water level, so both sides use the left value.
            Dim ELR As Double = ELL
            MyXML.Add_SimpleText("Examine wave pressures for stage " & ST.Name)
            MyXML.Add_SimpleEqual("EL", "wL", Math.Round(ELL, 3), DS.ProjectInfo.UnitL & " water level of left side")
            MyXML.Add_SimpleEqual("EL", "wR", Math.Round(ELR, 3), DS.ProjectInfo.UnitL & " water level of right side")

            'Calculate the wave pressures.
            Dim ApplyLeft As Boolean
            Dim ApplyRight As Boolean
            ' Exactly one side is chosen here, even for Side 3. Both sides write the same Wres
            ' fields, so this keeps one side from overwriting the other.
            Select Case ST.WaveSettings.Side
                Case 0, 1, 3 'Left side.
                    ApplyLeft = True
                Case 2 'Right side.
                    ApplyRight = True
            End Select

            'LEFT SIDE.
            If ApplyLeft Then

                'Get water type on a wall at given stage.
                Dim WaterType As Integer = WaterTypeDirectionLeft(ST)
                If WaterType = 0 Then GoTo Jump_AfterLeft

                'Max. and main pressure H-L-1-2-3.
                Dim ELTOP As Double
                Dim ELBOT As Double
                Dim ELMAX As Double
                Dim PRMAX As Double
                Dim P1ret As Double
                Dim P1max As Double
                Dim P2base As Double
                Dim P3 As Double

                ' Both the advancing and the retreating base values are returned, but only the one
                ' matching the wave direction is stored.
                Dim pu_wave_baseL As Double
                Dim pu_wave_baseL_ret As Double

                '-------------------------------------------------------------------------------
                'Apply full wave pressures.
                GenerateWavePressureBaseValues(MyN, DS, P, ELL, ELS, MyXML, -1, ELTOP, ELMAX, ELBOT, P1max, P2base, P1ret, PRMAX, DesignMethod, P3, _
                                               pu_wave_baseL, pu_wave_baseL_ret)

                ' WaterType is -1 or 1 here, because 0 has already jumped past this block.
                If WaterType <> -1 Then

                    If WaterType = 1 Then

                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on left side")

                        'WAVE PRESSURES.
                        Wres.ELMAX = ELMAX
                        Wres.ELBOT = ELBOT
                        Wres.ELTOP = ELTOP
                        Wres.P1max = P1max
                        Wres.P2base = P2base
                        Wres.pu_wave_baseL = pu_wave_baseL
                    End If
                Else

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on left side")

                    'RETREATING WAVE - TAKE LEFT AND RIGHT SIDES AS WATER ON BOTH SIDES AND BALANCE THE WAVE PRESSURES.

                    'Change direction of wave pressures and base.
                    Wres.ELMAX = PRMAX
                    Wres.ELBOT = ELBOT
                    Wres.ELTOP = ELL
                    Wres.P1max = -P1ret
                    Wres.P2base = -P3

                    'Balance out wave pressures.
                    If LowWaveBaseAssumeUplift = False Then pu_wave_baseL_ret *= -1
                    Wres.pu_wave_baseL = pu_wave_baseL_ret
                End If

            End If
Jump_AfterLeft:

            'RIGHT SIDE.
            If ApplyRight Then

                'Get water type on a wall at given stage.
                Dim WaterType As Integer = WaterTypeDirectionRight(ST)
                If WaterType = 0 Then GoTo Jump_AfterRight

                'Max. and main pressure H-L-1-2-3.
                Dim ELTOP As Double
                Dim ELBOT As Double
                Dim ELMAX As Double
                Dim PRMAX As Double
                Dim P1ret As Double
                Dim P1max As Double
                Dim P2base As Double
                Dim P3 As Double

                Dim pu_wave_baseR As Double
                Dim pu_wave_baseR_ret As Double

                '-------------------------------------------------------------------------------
                'Apply full wave pressures.
                GenerateWavePressureBaseValues(MyN, DS, P, ELR, avgEL, MyXML, 1, ELTOP, ELMAX, ELBOT, P1max, P2base, P1ret, PRMAX, DesignMethod, P3, _
                                               pu_wave_baseR, pu_wave_baseR_ret)

                If WaterType <> -1 Then

                    If WaterType = 1 Then

                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on right side")

                        'WAVE PRESSURES.
                        Wres.ELMAX = ELMAX
                        Wres.ELBOT = ELBOT
                        Wres.ELTOP = ELTOP
                        Wres.P1max = P1max
                        Wres.P2base = P2base
                        Wres.pu_wave_baseR = pu_wave_baseR
                    End If
                Else

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on right side")

                    'RETREATING WAVE - TAKE LEFT AND RIGHT SIDES AS WATER ON BOTH SIDES AND BALANCE THE WAVE PRESSURES.

                    'Change direction of wave pressures and base.
                    Wres.ELMAX = PRMAX
                    Wres.ELBOT = ELBOT
                    Wres.ELTOP = ELL
                    Wres.P1max = -P1ret
                    Wres.P2base = -P3

                    'Balance out wave pressures.
                    If LowWaveBaseAssumeUplift = False Then pu_wave_baseR_ret *= -1
                    Wres.pu_wave_baseR = pu_wave_baseR_ret

                End If
            End If

Jump_AfterRight:

            'Apply load factor modifier.
            If AmplifyWavePressures Then
                Dim LF As Double = tempUserCode.S(0).ReturnWaveFactorUnfavorable(False, True)
                Dim LF_Overall As Double = LF
                If UseStandardFactor Then
                    ' Dividing by StandardFactor expresses the wave factor relative to the
                    ' standard factor. For example, 1.5 with a standard of 1.5 gives 1.0.
                    LF *= 1 / StandardFactor
                    LF_Overall *= 1 / StandardFactor
                End If
                If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("LF", "wave.pressures", Math.Round(LF, 3), " multiplier for waver pressures")
                Wres.P1max *= LF
                Wres.P2base *= LF
                Wres.pu_wave_baseL *= LF_Overall
                Wres.pu_wave_baseR *= LF_Overall
            End If

        End Sub

        'Calculate p_wave pressures for WALL.
        Public Sub CalculateWavePressures(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyXML As MyXML_Result, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep, ByVal AmplifyWavePressures As Boolean, ByRef tempUserCode As General_SoilCode, ByVal UseStandardFactor As Boolean, ByVal StandardFactor As Double)

            ' When the quay module is off, neither pressures nor overtopping flow are written for
            ' this stage.
            If EnableQuayModule = False Then Exit Sub

            'Stage.
            Dim ST As Stage = DS.Staging(Windex).S(MyN)

            'Find surface EL on both sides.
            Dim ELLcheck As Double = ST.GetSurfaceELleft()
            ' The wall is skipped when its top is at or below the lower of these two surface
            ' levels, except under wave run-up design.
            Dim ELRcheck As Double = ST.GetSurfaceELright()

            'Only calculate if the wall tip is lower than the backfill elevation.
            'Otherwise checking for the top EL would be more appropriate - this can be done later.
            'Also this analysis is only applicable in 2D.
            If ST.WallTopActive <= Math.Min(ELLcheck, ELRcheck) AndAlso DesignMethod <> DesignMethod_WaveRunup Then Exit Sub

            'VERTICAL WALL-----------------------------------------------------------------------------
            Dim overtopQ As Double = 0
            Dim ELL As Double
            Dim ELR As Double
            ST.GetLeftRightWaterElev(ELL, ELR, DS.Staging(Windex).MyWall.X)

            MyXML.Add_SimpleText("Examine wave pressures for stage " & ST.Name)
            MyXML.Add_SimpleEqual("EL", "wL", Math.Round(ELL, 3), DS.ProjectInfo.UnitL & " water level of left side")
            MyXML.Add_SimpleEqual("EL", "wR", Math.Round(ELR, 3), DS.ProjectInfo.UnitL & " water level of right side")

            Dim ApplyLeft As Boolean
            Dim ApplyRight As Boolean

            ' A side is loaded if its water is above the surface level at the wall, or above the
            ' first point of the left surface.
            If ELL + overtopQ > ELLcheck Then
                ApplyLeft = True
            ElseIf ELL > ST.SurfaceL(0).Y Then
                ApplyLeft = True
            End If
            If ELR + overtopQ > ELRcheck Then
                ApplyRight = True
            ElseIf ELR > ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y Then
                ApplyRight = True
            End If

            'Verify if water pressures are higher than current wall top (overtopping->then waves are with higher elevation).
            Try

                ' ELhigher is -1 when the left water governs overtopping and 1 when the right
                ' does. If neither side applies, both elevations stay 0 and ELhigher stays 1.
                Dim ELhigher As Integer = 1
                Dim ELelsewall As Double
                Dim ELloweratAtWall As Double

                'Check easier cases.
                If ApplyLeft = True And ApplyRight = False Then
                    ELelsewall = ELL
                    ELloweratAtWall = ELLcheck
                    ELhigher = -1
                ElseIf ApplyLeft = False And ApplyRight = True Then
                    ELelsewall = ELR
                    ELloweratAtWall = ELRcheck
                    ELhigher = 1
                ElseIf ApplyLeft = True And ApplyRight = True Then
                    ' When both sides have water, the left governs only if its wave advances.
                    If WaterTypeDirectionLeft(ST) > 0 Then
                        ELelsewall = ELL
                        ELloweratAtWall = ELLcheck
                        ELhigher = -1
                    Else
                        ELelsewall = ELR
                        ELloweratAtWall = ELRcheck
                        ELhigher = 1
                    End If
                Else
                    'Not true, but does not matter.
                End If

                Wres.q_overtop(MyN) = OvertopFlowRate(MyN, DS, Windex, ELelsewall, ELloweratAtWall, MyXML, ELhigher, Wres.overTopEQ(MyN), P3)

            Catch ex As Exception
                ' Any failure in the overtopping estimate stores -1 as the flow rate, and the wave
                ' pressure steps below still run.
                Wres.q_overtop(MyN) = -1
            End Try

            If ApplyLeft Then

                'Get water type on a wall at given stage.
                Dim WaterType As Integer = WaterTypeDirectionLeft(ST)
                If WaterType = 0 Then GoTo Jump_AfterLeft

                'Wave run-up design: a retreating wave is taken as advancing.
                If DesignMethod = DesignMethod_WaveRunup AndAlso WaterType < 0 Then
                    ' Under wave run-up design, Side 1 or 3 with wave type 0 turns the retreating
                    ' wave into an advancing one, which the next check then skips. Left pressures
                    ' therefore come only from Side 0 when DR_Side is positive.
                    Select Case Side
                        Case 1
                            If WaveType = 0 Then WaterType = 1
                        Case 3
                            If WaveTypeLeft = 0 Then WaterType = 1
                    End Select
                End If

                'No wave pressures for an advancing wave in wave run-up design.
                If WaterType = 1 And DesignMethod = DesignMethod_WaveRunup Then GoTo Jump_AfterLeft

                'Max. and main pressure H-L-1-2-3.
                Dim ELTOP As Double
                Dim ELBOT As Double
                Dim ELMAX As Double
                Dim PRMAX As Double
                Dim P1ret As Double
                Dim P1max As Double
                Dim P2base As Double
                Dim P3wave As Double

                Dim pu_wave_baseL As Double
                Dim pu_wave_baseL_ret As Double

                '-------------------------------------------------------------------------------
                'Apply full wave pressures.
                GenerateWavePressureBaseValues(MyN, DS, Windex, ELL, ELLcheck, MyXML, -1, ELTOP, ELMAX, ELBOT, P1max, P2base, P1ret, PRMAX, DesignMethod, P3wave, _
                                               pu_wave_baseL, pu_wave_baseL_ret, P3)

                If WaterType <> -1 Then

                    If WaterType = 1 Then

                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on left side")

                        'WAVE PRESSURES.
                        ApplyWavePressuresLeft(MyN, Wres, ELTOP, ELMAX, ELBOT, P1max, P2base)
                        ' Results are stored per stage, indexed by MyN.
                        Wres.pu_wave_baseL(MyN) = pu_wave_baseL
                    End If
                Else

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on left side")

                    'RETREATING WAVE - TAKE LEFT AND RIGHT SIDES AS WATER ON BOTH SIDES AND BALANCE THE WAVE PRESSURES.

                    'Change direction of wave pressures and base.
                    ApplyWavePressuresLeft(MyN, Wres, ELL, PRMAX, ELBOT, -P1ret, -P3wave)

                    'Balance out wave pressures.
                    If LowWaveBaseAssumeUplift = False Then pu_wave_baseL_ret *= -1
                    Wres.pu_wave_baseL(MyN) = pu_wave_baseL_ret

                End If
            End If
Jump_AfterLeft:

            If ApplyRight Then

                'Get water type on a wall at given stage.
                Dim WaterType As Integer = WaterTypeDirectionRight(ST)
                If WaterType = 0 Then GoTo Jump_AfterRight

                'Wave run-up design: a retreating wave is taken as advancing.
                If DesignMethod = DesignMethod_WaveRunup AndAlso WaterType < 0 Then
                    ' This mirrors the left side. Under wave run-up design, right-side pressures
                    ' come only from Side 0 when DR_Side is zero or negative.
                    Select Case Side
                        Case 2
                            If WaveType = 0 Then WaterType = 1
                        Case 3
                            If WaveTypeRight = 0 Then WaterType = 1
                    End Select
                End If

                'No wave pressures for an advancing wave in wave run-up design.
                If WaterType = 1 And DesignMethod = DesignMethod_WaveRunup Then GoTo Jump_AfterRight

                'Max. and main pressure H-L-1-2-3.
                Dim ELTOP As Double
                Dim ELBOT As Double
                Dim ELMAX As Double
                Dim PRMAX As Double
                Dim P1ret As Double
                Dim P1max As Double
                Dim P2base As Double
                Dim P3wave As Double

                Dim pu_wave_baseR As Double
                Dim pu_wave_baseR_ret As Double

                '-------------------------------------------------------------------------------
                'Apply full wave pressures.
                GenerateWavePressureBaseValues(MyN, DS, Windex, ELR, ELRcheck, MyXML, 1, ELTOP, ELMAX, ELBOT, P1max, P2base, P1ret, PRMAX, DesignMethod, P3wave, _
                                               pu_wave_baseR, pu_wave_baseR_ret, P3)

                If WaterType <> -1 Then

                    If WaterType = 1 Then

                        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply high wave pressures on right side")

                        'WAVE PRESSURES.
                        ApplyWavePressuresRight(MyN, Wres, ELTOP, ELMAX, ELBOT, P1max, P2base)
                        Wres.pu_wave_baseR(MyN) = pu_wave_baseR
                    End If
                Else

                    If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Apply retreating wave pressures on right side")

                    'RETREATING WAVE - TAKE LEFT AND RIGHT SIDES AS WATER ON BOTH SIDES AND BALANCE THE WAVE PRESSURES.

                    'Change direction of wave pressures and base.
                    ApplyWavePressuresRight(MyN, Wres, ELR, PRMAX, ELBOT, -P1ret, -P3wave)

                    'Balance out wave pressures.
                    If LowWaveBaseAssumeUplift = False Then pu_wave_baseR_ret *= -1
                    Wres.pu_wave_baseR(MyN) = pu_wave_baseR_ret

                End If
            End If
Jump_AfterRight:

            'Apply load factor modifier.
            If AmplifyWavePressures Then
                Dim LF As Double = tempUserCode.S(0).ReturnWaveFactorUnfavorable(False, True)
                ' LF_Overall starts equal to LF and is scaled the same way, so both factors passed
                ' on are always equal.
                Dim LF_Overall As Double = LF
                If UseStandardFactor Then
                    LF *= 1 / StandardFactor
                    LF_Overall *= 1 / StandardFactor
                End If
                If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("LF", "wave.pressures", Math.Round(LF, 3), " multiplier for waver pressures")
                ' This applies only when AmplifyWavePressures is set. Otherwise stage MyN keeps
                ' unfactored values.
                AmplifyStageWavePressures(LF, LF_Overall, Wres, MyN)
            End If

        End Sub

        'Return water type on a left side (-1 -retreating, 0-not present or NONE, 1-advancing).
        Public Function WaterTypeDirectionLeft(ByRef ST As Stage) As Integer
            ' A Side or wave type outside the cases below falls through to the default Integer 0,
            ' so that side gets no wave pressures.
            Select Case Side
                Case 0 're-settings.
                    ' Side 0 takes the direction from the stage. With DR_Side of zero or less the
                    ' left wave advances and the right one retreats; WaterTypeDirectionRight
                    ' returns the opposite.
                    If ST.DR_Side <= 0 Then Return 1 Else Return -1
                Case 1 'left--SWAPPED.
                    Select Case WaveType
                        Case 0
                            Return -1
                        Case 1
                            Return 1
                    End Select
                Case 2 'right.
                    Return 0
                Case 3 'both.
                    Select Case WaveTypeLeft
                        Case 0
                            Return -1
                        Case 1
                            Return 1
                    End Select
            End Select
        End Function
        'Return water type on a right side (-1 -retreating, 0-not present or NONE, 1-advancing).
        Public Function WaterTypeDirectionRight(ST As Stage) As Integer
            Select Case Side
                Case 0 're-settings.
                    If ST.DR_Side <= 0 Then Return -1 Else Return 1
                Case 1 'left.
                    Return 0
                Case 2 'right--SWAPPED.
                    Select Case WaveType
                        Case 0
                            Return -1
                        Case 1
                            Return 1
                    End Select
                Case 3 'both.
                    Select Case WaveTypeRight
                        Case 0
                            Return -1
                        Case 1
                            Return 1
                    End Select
            End Select
        End Function

    End Class

End Module
