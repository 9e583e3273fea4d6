' Collects routines that build and integrate horizontal pressures on a wall for one stage index
' MyN. The pressures live in a WallResults whose per-node arrays (EL, QpresI/QpresJ, SvL/SvR and
' the left and right SpLI/SpLJ/SpRI/SpRJ records) are indexed by node and by MyN. The placement
' routines add to the existing QpresI and QpresJ values, so the orchestrating sub resets them
' first and then applies line loads, strip surcharges, wall surcharges, footings and vertical
' impact stresses in that order. The Integrate_ functions sum trapezoids between two node indices
' on the left or right side. The factor-of-safety routines copy recommended minimums from a soil
' code case.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Adds up, at position X, the ordinates of every surcharge that is active in stage MyN and
    ''' flagged as both surface and field surcharge.
    ''' </summary>
    Public Function QfieldSuchargesAtX(ByRef MyN As Integer, ByRef X As Double,
                                       ByRef S As List(Of Surcharge)) As Double
        ' An empty list returns zero without entering the loop.
        If S.Count = 0 Then Return 0.0#
        Dim i As Integer = 0
        Dim qtemp As Double = 0.0#
        Dim L As Double = 0.0#
        Dim Qback As Double = 0.0#

        ' Any exception ends the loop silently, and the sum gathered so far is still returned.
        Try
            For i = 0 To S.Count - 1
                If S(i).IsActive(MyN) Then
                    If S(i).IsSurface And S(i).IsFieldSurcharge Then
                        ' The range check is inclusive, so an X exactly at x(0) or x(1) still
                        ' counts.
                        If X < S(i).x(0) Or X > S(i).x(1) Then Continue For
                        ' Takes the value at X between the end ordinates Qz(0, MyN) at x(0) and
                        ' Qz(1, MyN) at x(1). Overlapping surcharges simply add.
                        qtemp = Find_VALinBetweenX(X, S(i).x(0), S(i).Qz(0, MyN), S(i).x(1), S(i).Qz(1, MyN))
                        Qback += qtemp
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Return Qback
    End Function

    ''' <summary>
    ''' Spreads a load that varies linearly from qTop at Ztop to qBot at Zbot over the wall nodes
    ''' between those elevations. Each ordinate is scaled by MyLF and added to QpresI and QpresJ for
    ''' stage MyN.
    ''' </summary>
    Public Sub PlaceWallLoadOnWallSurcharge(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef qTop As Double,
                                          ByRef Ztop As Double, ByRef qBot1 As Double, ByRef Zbot As Double, ByRef MyLF As Double)

        Dim S1 As Integer = 0
        Dim S2 As Integer = 0
        Dim S3 As Integer = 0
        Dim ii As Integer = 0

        Dim qBot As Double = qBot1
        Dim SlopeL As Double

        ' A negative index from Find_iAtEL is treated as no matching node, and the sub exits below
        ' unless the special case sets S2.
        S1 = Find_iAtEL(MyW, Ztop)
        S2 = Find_iAtEL(MyW, Zbot)

        'CHECK FOR SPECIAL CASE OF WALL LOAD BELOW EL OF LAST WALL POINT!!!
        If S2 < 0 And S1 >= 0 Then
            ' j is the deepest wall node, and it becomes the lower end when the load runs past it.
            Dim j As Integer = MyW.RES.EL.GetUpperBound(0)
            If Zbot < MyW.RES.EL(j) Then
                ' If the load runs below the last wall point, qBot is interpolated between qTop and
                ' qBot1 at the last point. Example: qTop 0, qBot1 10, Ztop 0, Zbot -10, last EL -5
                ' gives qBot = 0 + 10*5/10 = 5, placed at the last point.
                qBot = qTop + (qBot1 - qTop) * (Ztop - MyW.RES.EL(j)) / (Ztop - Zbot)
                S2 = j
            End If
        End If
        'END SPECIAL CASE
        If S1 = -1 Or S2 = -1 Then Exit Sub
        ' A load whose two elevations fall on one node is stretched to the next node, so the slope
        ' below never divides by zero.
        If S1 = S2 Then S2 = S1 + 1
        ' The swap makes S1 the smaller index. The loop from S1 to S2 requires this to run at all.
        If S1 > S2 Then
            ii = S1
            S1 = S2
            S2 = ii
        End If
        'check for exit
        If S1 = S2 Then Exit Sub

        ' The slope is the load change per unit of elevation. Example: qTop 0, qBot 10, EL(S1) 0,
        ' EL(S2) -10 gives 1, so the node at EL -5 receives 5 times MyLF.
        SlopeL = (qBot - qTop) / (MyW.RES.EL(S1) - MyW.RES.EL(S2))

        For ii = S1 To S2
            MyW.QpresI(ii, MyN) = MyW.QpresI(ii, MyN) + MyLF * (qTop + SlopeL * (MyW.RES.EL(S1) - MyW.RES.EL(ii)))
            MyW.QpresJ(ii, MyN) = MyW.QpresJ(ii, MyN) + MyLF * (qTop + SlopeL * (MyW.RES.EL(S1) - MyW.RES.EL(ii)))
        Next

        ' The loop put MyLF*qTop into QpresI at S1 and, because slope times the span equals qBot -
        ' qTop, MyLF*qBot into QpresJ at S2. These two lines remove exactly those amounts, so the
        ' load acts only between the end nodes.
        MyW.QpresI(S1, MyN) = MyW.QpresI(S1, MyN) - qTop * MyLF
        MyW.QpresJ(S2, MyN) = MyW.QpresJ(S2, MyN) - qBot * MyLF

    End Sub
    ''' <summary>
    ''' Returns a new requirements object. It stays at its default values unless the soil code case
    ''' has recommendations.
    ''' </summary>
    Public Function SetMinToeFSrequirements(ByRef S As SoilCodeCase, ByVal IsCantilever As Boolean) As FS_RequirementsToe
        Dim v As New FS_RequirementsToe
        If S.HasFSrecommendations = True Then
            v.FS_toe = S.FSrecommend.FS_toe
            ' The basal values are filled through the shared helper so both routines copy the same
            ' set.
            SetMinBasalFSrequirements(v, S)
            v.FS_toe_Circular = S.FSrecommend.FS_toe_Circular
            v.FS_HYD = S.FSrecommend.FS_HYD
            v.FS_toe_Passive = S.FSrecommend.FS_toe_Passive
            ' Cantilever walls take the cantilever-specific length and rotation minimums, and
            ' other walls take the general ones.
            If IsCantilever Then
                v.FS_toe_Length = S.FSrecommend.FS_toe_Cantilever_L
                v.FS_toe_Rotation = S.FSrecommend.FS_toe_Cantilever
            Else
                v.FS_toe_Length = S.FSrecommend.FS_toe_Length
                v.FS_toe_Rotation = S.FSrecommend.FS_toe_Rotation
            End If
        End If
        Return v
    End Function
    ''' <summary>
    ''' Copies the four basal minimums from FSrecommend. It does not check HasFSrecommendations
    ''' itself, so callers decide whether it applies.
    ''' </summary>
    Public Sub SetMinBasalFSrequirements(ByRef v As FS_RequirementsToe, ByRef S As SoilCodeCase)
        v.FS_Basal = S.FSrecommend.FS_Basal
        v.FS_Basal_Circular = S.FSrecommend.FS_Basal_Circular
        v.FS_Basal_Prandtl = S.FSrecommend.FS_Basal_Prandtl
        v.FS_Basal_PrandtlCN = S.FSrecommend.FS_Basal_PrandtlCN
    End Sub
    ''' <summary>
    ''' Integrates the Sa ordinates over depth from node i1 to node i2 with the trapezoid rule. The
    ''' left side is used when DR_Side is zero or negative, and the right side otherwise. If i1
    ''' &gt;= i2, the loop does not run and the result is 0.
    ''' </summary>
    Public Function Integrate_ActivePressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer,
                                            ByRef i2 As Integer, ByRef DR_Side As Integer) As Double
        Dim i As Integer
        Dim Temp As Double = 0.0#
        ' Any runtime error jumps to the return and yields the partial sum.
        On Error GoTo 100
        If DR_Side <= 0 Then
            For i = i1 To i2 - 1
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).Sa(MyN) + MyW.SpLI(i + 1).Sa(MyN)) * 0.5
            Next
        Else
            For i = i1 To i2 - 1
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).Sa(MyN) + MyW.SpRI(i + 1).Sa(MyN)) * 0.5
            Next
        End If
100:
        Return Temp
    End Function
    ''' <summary>
    ''' Same trapezoid integration and side selection as Integrate_ActivePressures, but it sums the
    ''' R values.
    ''' </summary>
    Public Function Integrate_PressuresR(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer,
                                       ByRef i2 As Integer, ByRef DR_Side As Integer) As Double
        Dim i As Integer
        ' Temp starts at the default Double value of zero.
        Dim Temp As Double
        On Error GoTo 100
        If DR_Side <= 0 Then
            For i = i1 To i2 - 1
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * 0.5
            Next
        Else
            For i = i1 To i2 - 1
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * 0.5
            Next
        End If
100:
        Return Temp
    End Function
    ''' <summary>
    ''' Instead of using stored values, this recomputes each ordinate as Ka times SvL or SvR minus 2
    ''' times c times the square root of Ka, with Ka from Rankine_Ka. It then integrates the result
    ''' with the trapezoid rule.
    ''' </summary>
    Public Function IntegrateCalculate_ActiveRankinePressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer,
                                                            ByRef i2 As Integer, ByRef DR_Side As Integer) As Double
        Dim i As Integer
        Dim Temp As Double
        Dim YT, YB, Ka, Kal As Double

        On Error GoTo 100
        If DR_Side <= 0 Then
            For i = i1 To i2 - 1
                Ka = Rankine_Ka(MyW.SpLJ(i).Fr(MyN), True)
                ' Negative ordinates are clamped to zero. Example: Ka 0.25, SvL 40 and c 5 give 10
                ' - 5 = 5, while c 15 gives -5, which becomes 0.
                YT = Math.Max((Ka * MyW.SvL(i, MyN)) - (2 * MyW.SpLJ(i).c(MyN) * Math.Sqrt(Ka)), 0.0#)
                Kal = Rankine_Ka(MyW.SpLI(i + 1).Fr(MyN), True)
                YB = Math.Max((Kal * MyW.SvL(i + 1, MyN)) - (2 * MyW.SpLI(i + 1).c(MyN) * Math.Sqrt(Kal)), 0.0#)
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (YT + YB) * 0.5
            Next
        Else
            For i = i1 To i2 - 1
                Ka = Rankine_Ka(MyW.SpRJ(i).Fr(MyN), True)
                YT = Math.Max((Ka * MyW.SvR(i, MyN)) - (2 * MyW.SpRJ(i).c(MyN) * Math.Sqrt(Ka)), 0.0#)
                Kal = Rankine_Ka(MyW.SpRI(i + 1).Fr(MyN), True)
                YB = Math.Max((Kal * MyW.SvR(i + 1, MyN)) - (2 * MyW.SpRI(i + 1).c(MyN) * Math.Sqrt(Kal)), 0.0#)
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (YT + YB) * 0.5
            Next
        End If
100:
        Return Temp
    End Function
    ''' <summary>
    ''' Integrates SvL or SvR times mCLAY, but only at segment ends that meet every condition below.
    ''' All other ends count as zero. Example: a segment 2 long, with both ends qualifying, SvL 40
    ''' and 60, and mCLAY 0.25, adds 2*(10+15)*0.5 = 25.
    ''' </summary>
    Public Function Integrate_mClayPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer,
                                           ByRef i2 As Integer, ByRef DR_Side As Integer, ByRef mCLAY As Double) As Double
        Dim i As Integer
        Dim Temp As Double = 0.0#
        Dim YT As Double
        Dim YB As Double

        On Error GoTo 100
        If DR_Side <= 0 Then
            For i = i1 To i2 - 1
                YT = 0.0#
                YB = 0.0#
                If MyW.SpLJ(i).SoilType(MyN) = SoilTypes.MCLAY And MyW.SpLJ(i).Fr(MyN) = 0.0# And
   MyW.SpLJ(i).IsActive(MyN) Then
                    ' An end qualifies only if its soil type is MCLAY, its Fr is exactly zero, it
                    ' is active in stage MyN, and its Sa is exactly zero. So this fills only where
                    ' Sa came out zero.
                    If MyW.SpLJ(i).Sa(MyN) = 0.0# Then YT = MyW.SvL(i, MyN) * mCLAY
                End If
                If MyW.SpLI(i + 1).SoilType(MyN) = SoilTypes.MCLAY And MyW.SpLI(i + 1).Fr(MyN) = 0.0# And
  MyW.SpLI(i + 1).IsActive(MyN) Then
                    If MyW.SpLI(i + 1).Sa(MyN) = 0.0# Then YB = MyW.SvL(i + 1, MyN) * mCLAY
                End If
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (YT + YB) * 0.5
            Next
        Else
            For i = i1 To i2 - 1
                YT = 0.0#
                YB = 0.0#
                If MyW.SpRJ(i).SoilType(MyN) = SoilTypes.MCLAY And MyW.SpRJ(i).Fr(MyN) = 0.0# And
   MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.SpRJ(i).Sa(MyN) = 0.0# Then YT = MyW.SvR(i, MyN) * mCLAY
                End If
                If MyW.SpRI(i + 1).SoilType(MyN) = SoilTypes.MCLAY And MyW.SpRI(i + 1).Fr(MyN) = 0.0# And
   MyW.SpRI(i + 1).IsActive(MyN) Then
                    If MyW.SpRI(i + 1).Sa(MyN) = 0.0# Then YB = MyW.SvR(i + 1, MyN) * mCLAY
                End If
                Temp = Temp + (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (YT + YB) * 0.5
            Next
        End If
100:
        Return Temp
    End Function
    ''' <summary>
    ''' Rebuilds the surcharge pressures on the wall for stage MyN. Each kind of load is applied in
    ''' its own Try block, so a failure in one kind leaves the others applied and is not reported.
    ''' </summary>
    Public Sub PlaceHorizontallyLoadingSurchargesOnlyOnWall(ByVal MyN As Integer, ByRef MyW As WallResults,
                                                            ByRef MyST As Stage, ByRef MyB As Boring,
                                                            ByRef MyI As ProjectInformation, ByRef MyGWT As GroundWaterStageData,
                                                            ByVal IncludeWallSurcharges As Boolean,
                                                            ByRef IncludeSeismic As Boolean,
                                                            ByVal Use_Seismic_WOODcommands As Boolean,
                                                            ByVal DR_SIDE As Integer, ByRef Windex As Integer,
                                                            ByRef MySoils As List(Of Soil), ByRef DS As DesignSection,
                                                            ByVal tempUserCode As General_SoilCode,
                                                            ByRef UseStandardizedFactor As Boolean,
                                                            ByRef StandardLoadFactor As Double,
                                                            ByVal IncludeOnlyHydronamicEffectsB As Boolean,
                                                            ByRef EchoString As String,
                                                            ByRef SoilCase1 As Integer,
                                                            ByVal AddFieldSurchargesToWallVerticalB As Boolean,
                                                            ByRef IgnoreFieldSurchargesB As Boolean,
                                                            ByVal PassSeismicToStageResultsB As Boolean,
                                                            ByRef AddSeismicToSurchargeB As Boolean,
                                                            ByRef AddWallEQinertiaToHyrdoB As Boolean,
                                                            ByRef UseParatieSimplifiedApproachB As Boolean,
                                                            ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String,
                                                            ByRef MyXML As MyXML_Result,
                                                            ByRef OptConsiderSoilArching As Boolean,
                                                            ByRef optAddArchingToSurcharge As Boolean,
                                                            ByRef OptConsiderDistributionAngle As Integer,
                                                            ByRef MyWinst As WallInstance, ByRef Wsec As Wall,
                                                            ByRef MyScratch As ScratchWriter,
                                                            ByRef P3 As Project3D_Deep,
                                                            ByRef OptConsiderWavePressures As Boolean,
                                                            ByRef OptAddWavePressuresToSurcharge As Boolean)

        Dim i As Integer
        Dim SoilCase As Integer
        Dim Qqhydrostatic As Double
        Dim QcondensedHyd As Double
        Dim MajorLoadCondition As Integer
        Dim F As Double
        Dim pti1, pti2 As Integer
        Dim MaxX As Double
        Dim FlipDRside As Integer
        Dim Is3Dbuttress As Boolean
        Dim HasLines, HasSurcharges As Boolean
        Dim AddPressure As Boolean = False
        Dim IncludeWsurcharges As Boolean = True

        HasLines = False
        HasSurcharges = True

        ' HasLines decides whether line loads are applied and, together with HasSurcharges,
        ' whether wall surcharges are.
        If DS.LineLoads.Count > 0 Then HasLines = True

        Try
            i = DS.Surcharges.Count - 1
        Catch ex As Exception

        End Try

        ' A surcharge count of zero leaves i at -1 and clears HasSurcharges.
        If i < 0 Then HasSurcharges = False

        'Reset Surcharge Array to 0
        Try
            ' Resetting must come first because the later steps accumulate onto the surcharge
            ' arrays.
            Reset_Surcharges(MyN, MyW)
        Catch ex As Exception

        End Try

        Try
            'Apply Distributed Line Loads (No Infinite Strip Theory Here)
            If HasLines Then
                ' Line loads are applied as distributed loads, not through infinite strip theory.
                Calculate_LineSurchargesOnlyHorizontal(MyN, MyW, MyST, Windex,
                                             DS, tempUserCode, SoilCase1,
                                             EchoString, DR_SIDE,
                                             UseStandardizedFactor,
                                             StandardLoadFactor,
                                             MyST.UseElasticityRigidityEquations,
                                             MyXML, OptConsiderDistributionAngle,
                                             MyB, MySoils, MyWinst, Wsec,
                                             MyScratch, P3) '***********Apply Active Line Loads**************
            End If
        Catch ex As Exception
        End Try
        'Apply ISTs (with embedded open portion)
        If HasSurcharges And UseParatieSimplifiedApproachB = False Then
            ' Strip surcharges are skipped entirely when the Paratie simplified approach is
            ' selected.
            Try
                Calculate_StripSurchargesOnlyHorizontal(MyN, MyW, MyST, Windex, DS, tempUserCode,
                                                  SoilCase1, EchoString, DR_SIDE,
                                                  UseStandardizedFactor, StandardLoadFactor,
                                                  AddFieldSurchargesToWallVerticalB,
                                                  IgnoreFieldSurchargesB,
                                                  MyST.UseElasticityRigidityEquations,
                                                  True,
                                                  MyXML, OptConsiderDistributionAngle,
                                                  MyB, MySoils, MyWinst, MyScratch, P3)
            Catch ex As Exception
            End Try
        End If

        'Apply Wall Surcharges to wall(if not doing footings!! None otherwise)
        If IncludeWallSurcharges Then
            Try
                'Exit this if there are no surcharges and no lines
                If HasLines = False And HasSurcharges = False Then Exit Try
                ' Wall surcharges run only when IncludeWallSurcharges is set and at least one line
                ' load or surcharge exists.
                Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode,
                                       SoilCase1, EchoString, DR_SIDE,
                                       UseStandardizedFactor,
                                       StandardLoadFactor,
                                       True, MyXML, MyScratch)
            Catch ex As Exception
            End Try
        End If

        Try

            If P3.Footings.Count > 0 Then
                ' Footing stresses on the wall are added only when the 3D project holds at least
                ' one footing.
                FootingCalculator.Calculate_FootingStressesOnWall(P3.Footings, MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, True, MyScratch, P3, True)
            End If
        Catch ex As Exception
        End Try
        Try
            ' Vertical impact stresses are added last, and only when the design section reports at
            ' least one wall.
            If DS.GetNumberOfWalls > 0 Then DeepCalculatorSimple.CalculateVerticalImpactStresses(MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSVEImpactApproachLEM, False, MyScratch, P3)
        Catch ex As Exception
        End Try
    End Sub

End Module
