' These routines handle surcharges for one design section. They assign off-wall line loads to a
' side of the walls and copy the first stage's soil-code settings to every wall and stage. The
' main routine gathers every surcharge source for one stage into the wall result arrays, and two
' smaller routines add on-wall vertical loads to axial force. The result arrays are indexed by
' node and stage, and most contributions are added onto the values already there with +=. Most
' steps sit in their own Try with an empty Catch, so a failing step is skipped silently and the
' next one still runs.
Option Explicit On
Imports Microsoft.VisualBasic.ApplicationServices
Imports MathNet.Numerics
Imports HelixPile.MODmain
Imports HelixPile.MODConstants
Imports HelixPile.MOD_XmlResults
Imports HelixPile.MODdsply
Imports HelixPile.MOD_ScratchWriter

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' method to segment the line load region against the wall
    ''' indexes
    ''' </summary>
    ''' <param name="S"></param>
    ''' <param name="DS"></param>
    ''' <param name="UseRwall"></param>
    Sub LineLoad_WallIndexes(ByRef S As List(Of LineLoad), ByRef DS As DesignSection, ByVal UseRwall As Boolean)
        If S.Count = 0 Then Exit Sub
        Dim I As Integer
        Dim J As Integer
        Dim Nwall As Integer = DS.GetNumberOfWalls
        ' Any exception, such as a missing Staging(1), ends the loop silently and leaves the
        ' remaining loads with their old WallIndex.
        Try
            J = S.Count - 1
            ' Only zero walls or one wall with UseRwall set are handled; any other wall count
            ' leaves every WallIndex untouched.
            If Nwall = 0 Then
                'all indexes should be left wall
                For I = 0 To J
                    S(I).WallIndex = 0
                Next
            ElseIf Nwall = 1 And UseRwall Then
                For I = 0 To J
                    ' Loads flagged IsOnWall keep their existing index; only loads standing in the
                    ' soil are classified here.
                    If S(I).IsOnWall = False Then 'means it's in the retained wall region
                        ' Example: left wall at X=0 with W=1 and right wall at X=10 with W=1 give
                        ' index 0 for a load at X=-2, -1 at X=5 and 1 at X=12. A load at X=0.5,
                        ' inside the left wall's width, matches no branch and keeps its index.
                        If S(I).X <= DS.Staging(0).MyWall.X Then
                            S(I).WallIndex = 0
                        ElseIf S(I).X > DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W And _
                            S(I).X <= DS.Staging(1).MyWall.X Then
                            S(I).WallIndex = -1
                        ElseIf S(I).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W And _
                               S(I).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W Then
                            ' The right-side branch needs X at or beyond the right wall's far edge
                            ' X+W; a load inside the right wall's width is left unchanged.
                            S(I).WallIndex = 1
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Copies the multiple-code list of stage 0 of Staging(0) onto every stage of walls 1 to
    ''' GetNumberOfWalls, after normalising that source list. Staging(0) is the source and is never
    ''' rewritten here.
    ''' </summary>
    Sub PassZeroStageMultipleCodeSettingsToAllStages(ByRef DS As DesignSection)
        Dim I As Integer
        Dim L As Integer
        Dim nSTG As Integer
        nSTG = DS.GetNumberOfStages()
        Try
            I = DS.Staging(0).S(0).MultCode.Count - 1
            ' L is the highest valid index into UserSoilCodes, which is -1 when that list is
            ' empty.
            L = UserSoilCodes.Count - 1

            'sync all codes to the parent section and fix indexes
            Dim ANY_CODES_ACTIVE As Boolean = False
            For Each mc In DS.Staging(0).S(0).MultCode
                ' Inclusion flags are cleared on every source entry, so every cloned copy also
                ' starts with them cleared.
                mc.CodesIsIncluded = False
                If mc.UseCode Then
                    ANY_CODES_ACTIVE = True
                End If
                ' Only the upper end is clamped. With three user codes (L=2), an index of 5
                ' becomes 2, while a negative index passes through unchanged.
                mc.UserCodeIndex = Math.Min(mc.UserCodeIndex, L)
            Next

            ' At least one code must end up active. Either the first existing entry is switched
            ' on, or a new entry that points at user code 0 is added.
            If Not ANY_CODES_ACTIVE Then
                If DS.Staging(0).S(0).MultCode.Count > 0 Then
                    DS.Staging(0).S(0).MultCode(0).UseCode = True
                Else
                    DS.Staging(0).S(0).MultCode.Add(New MultCodeUse With {.UseCode = True, .UserCodeIndex = 0})
                End If

            End If

            If nSTG >= 0 Then
                For J As Integer = 1 To DS.GetNumberOfWalls
                    ' Each stage from 0 to nSTG of each wall gets its own clone, so a later edit
                    ' to one stage's list does not reach the others through the clone.
                    For I = 0 To nSTG
                        ' Clear empties the old list object before the reference is replaced, so
                        ' anything else still holding that old list sees it emptied.
                        DS.Staging(J).S(I).MultCode.Clear()
                        DS.Staging(J).S(I).MultCode = MultCodeUse.CloneList(DS.Staging(0).S(0).MultCode)
                    Next I
                Next J
            End If

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' method to calculate impact of ALL WALL SURCHARGES
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="MyW"></param>
    ''' <param name="MyST"></param>
    ''' <param name="MyB"></param>
    ''' <param name="MyI"></param>
    ''' <param name="MyGWT"></param>
    ''' <remarks></remarks>
    Sub Calc_ALL_WallSurcharges(ByVal MyN As Integer,
                                ByRef MyW As WallResults,
                                ByRef MyST As Stage,
                                ByRef MyB As Boring,
                                ByRef MyI As ProjectInformation,
                                ByRef MyGWT As GroundWaterStageData,
                                ByVal IncludeWallSurcharges As Boolean,
                                ByRef IncludeSeismic As Boolean,
                                ByVal Use_Seismic_WOODcommands As Boolean,
                                ByVal DR_SIDE As Integer,
                                ByRef Windex As Integer,
                                ByRef MySoils As List(Of Soil),
                                ByRef DS As DesignSection,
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
                                ByRef UseCustomLineMode As Boolean,
                                ByRef MySpaceS As String,
                                ByRef MyXML As MyXML_Result,
                                ByRef OptConsiderSoilArching As Boolean,
                                ByRef optAddArchingToSurcharge As Boolean,
                                ByRef OptConsiderDistributionAngle As Integer,
                                ByRef MyWinst As WallInstance,
                                ByRef Wsec As Wall,
                                ByRef MyScratch As ScratchWriter,
                                ByRef P3 As Project3D_Deep,
                                ByRef OptConsiderWavePressures As Boolean,
                                ByRef OptAddWavePressuresToSurcharge As Boolean)
        Dim I As Integer
        Dim FOUnd As Boolean = False
        ' Both flags start True; only the surcharge flag can be set False below, and FoundFootings
        ' is never changed.
        Dim FOUndLineSurEXISTS As Boolean = True
        Dim FoundFootings As Boolean = True
        Dim J As Integer

        If DS.LineLoads.Count > 0 Then
            FOUnd = True
        Else
            'no line loads
        End If

        Try
            ' If Surcharges is Nothing, the exception is swallowed and J keeps its default of 0,
            ' so the strip step is still attempted and fails quietly in its own Try.
            J = DS.Surcharges.Count - 1
        Catch ex As Exception
        End Try
        If J < 0 Then
            FOUndLineSurEXISTS = False
        Else
            'there are surcharges 
        End If

        Try
            ' The later steps visible here add onto MyW with +=, so the surcharge arrays for stage
            ' MyN must be reset before anything accumulates.
            Reset_Surcharges(MyN, MyW)
        Catch ex As Exception
        End Try
        Try
            If FOUnd = True Then
                Calculate_LineSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, MyST.UseElasticityRigidityEquations, MyXML, OptConsiderDistributionAngle,
                                         MyB, MySoils, MyWinst, Wsec, MyScratch, P3)
            End If
        Catch ex As Exception
        End Try

        Try
            ' Strip surcharges are skipped entirely under the simplified approach, even when
            ' strips exist.
            If FOUndLineSurEXISTS = True And UseParatieSimplifiedApproachB = False Then
                Calculate_StripSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, AddFieldSurchargesToWallVerticalB, IgnoreFieldSurchargesB, MyST.UseElasticityRigidityEquations, True,
                                          MyXML, OptConsiderDistributionAngle, MyB, MySoils, MyWinst, MyScratch, P3)
            End If
        Catch ex As Exception
        End Try

        'now include any additional surcharges
        If IncludeWallSurcharges Then
            Try
                ' The extra wall surcharges are computed only when at least one line load or strip
                ' surcharge is present.
                If FOUnd = False And FOUndLineSurEXISTS = False Then
                    Exit Try
                End If
                Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor,
                                         StandardLoadFactor, True, MyXML, MyScratch)
            Catch ex As Exception
            End Try
        End If

        Try
            If P3.Footings.Count > 0 Then
                Dim IncludeUniformSurcharge As Boolean = True
                FootingCalculator.Calculate_FootingStressesOnWall(P3.Footings, MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, IncludeUniformSurcharge, MyScratch, P3, True)
            End If
        Catch ex As Exception
        End Try
        Try
            ' Vertical impact stresses are computed only for sections that report at least one
            ' wall.
            If DS.GetNumberOfWalls > 0 Then
                DeepCalculatorSimple.CalculateVerticalImpactStresses(MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSVEImpactApproachLEM, False, MyScratch, P3)
            End If
        Catch ex As Exception
        End Try
        Dim LoadFactor As Double = 1.0
        Try
            ' FoundFootings is always True, so buildings are processed whether or not any footings
            ' exist.
            If FoundFootings = True Then
                For I = 0 To P3.Buildings.Count - 1
                    If P3.Buildings(I).IsActive(MyN) Then
                        J = MyW.QpresI.GetUpperBound(0)
                        LoadFactor = 1.0#
                        ' The factor is recomputed for each active building and then passed to the
                        ' building surcharge step, which applies it to that building's load.
                        LoadFactor = LoadFactor_Building(MyN, P3.Buildings(I), I, DS, MyST, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, MyW)
                        Calculate_BuildingSurchargeOnWall(MyN, P3.Buildings(I), P3.Buildings(I).Foot, MyW, MyB, MyST, DS, LoadFactor,
                                                          MyWinst, MyScratch, P3)
                        ' The inner Try lets a failed relief-load calculation skip only that
                        ' building's relief load. A failure in the surcharge call itself jumps to
                        ' the outer Catch and stops the remaining buildings.
                        Try
                            If P3.Buildings(I).IncludeReliefLoad Then
                                P3.Buildings(I).CALC_BuildingReliefLoad(MyN, MyWinst, MyST, MyB, MyGWT, MyI.UnitSystem, MySoils, DS, MyW, MyScratch, P3)

                            End If
                        Catch ex As Exception
                        End Try

                    End If
                Next
            End If
        Catch ex As Exception
            I = I
        End Try

        'now add the uniform area surcharges
        Try
            ' A failure on one uniform area surcharge stops the rest of this loop, because the Try
            ' wraps the whole For.
            For I = 0 To P3.UniformAreaSurcharges.Count - 1
                UniformSurcharge_PlaceToWall(MyN, P3.UniformAreaSurcharges(I), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1, I, DS, DR_SIDE, EchoString, UseStandardizedFactor, StandardLoadFactor, P3)
            Next I
        Catch ex As Exception
        End Try

        Try
            ' Point loads and vehicles are arrays, so an empty array with an upper bound of -1
            ' runs no iterations. A Nothing array throws, and the empty Catch ignores it.
            For I = 0 To P3.PointLoads.GetUpperBound(0)
                PointLoad_PlaceToWall(MyN, P3.PointLoads(I), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1,
                                      DS, DR_SIDE, EchoString, I, UseStandardizedFactor, StandardLoadFactor, P3)
            Next I
        Catch ex As Exception
        End Try

        Try
            For I = 0 To P3.Vehicles.GetUpperBound(0)
                Vehicle_PlaceQxToWall(MyN, P3.Vehicles(I), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1, DS,
                                      DR_SIDE, EchoString, I, UseStandardizedFactor, StandardLoadFactor, P3)
            Next I
        Catch ex As Exception
        End Try
        Try
            Call TrainLoadCalculator.CalculateTrainTrackLoads(DS.Trains, MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, True, MyST.MyXML, MyB, MySoils,
                                                              MyWinst, Wsec, MyScratch, P3)
        Catch ex As Exception

        End Try

        Try
            'now add the extruded surcharges 
            If Project3D.ExtrudedStructures Is Nothing Then
                GoTo SkipEX
            End If
            If Project3D.ExtrudedStructures.Count = 0 Then
                GoTo SkipEX
            End If
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.4 Extruded Structure Surcharge Calculations")
            End If

            Call ExtrudedStructure.CalculateLoadsOnSection(MyN, Project3D.ExtrudedStructures, MyST, MyW, Windex, tempUserCode, SoilCase1, DS, DR_SIDE, EchoString, False, 1.0#, MySoils, MyScratch, P3)
        Catch ex As Exception
            ' Any failure in the extruded calculation is logged to the scratch file with this
            ' fixed message and is not raised.
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(vbTab & "No Uniform area surcharges on wall")
            End If
        End Try
SkipEX:


        If IncludeSeismic Then
            If MyST.EQ_Use = False Then GoTo SkipSeismic
            ' With two walls, the section's two-wall seismic mode can exclude one wall. LEFT skips
            ' wall index 1 and RIGHT skips wall index 0.
            If DS.UseRightWall Then 'must be two walls
                'right wall
                Select Case DS.EQ_SeismicModeTwoWalls
                    ' NEITHER, and any value not listed, skips no wall, so both walls receive
                    ' seismic pressures.
                    Case SeismicResultTypeTwoWalls.NEITHER
                    Case SeismicResultTypeTwoWalls.LEFT
                        If Windex = 1 Then GoTo SkipSeismic
                    Case SeismicResultTypeTwoWalls.RIGHT
                        If Windex = 0 Then GoTo SkipSeismic
                End Select
            End If
            'first calc seismic pressures
            If Use_Seismic_WOODcommands = False Then
                ' Without the WOOD command set, the hydrodynamic-only and wall-inertia-to-hydro
                ' options are forced to False whatever the caller passed.
                SeismicWallResultCalculator.Calculate_Seismic_Pres(MyN, DR_SIDE, MyW, MyST, DS.Staging(Windex).Water, MyI, MyB, tempUserCode, False,
                           EchoString, PassSeismicToStageResultsB, False, DS, Windex, UseCustomLineMode, MySoils,
                           MySpaceS, False, MyXML, MyScratch, P3)
            Else
                SeismicWallResultCalculator.Calculate_Seismic_Pres(MyN, DR_SIDE, MyW, MyST, DS.Staging(Windex).Water, MyI, MyB, tempUserCode, IncludeOnlyHydronamicEffectsB,
                           EchoString, PassSeismicToStageResultsB, AddWallEQinertiaToHyrdoB, DS, Windex, UseCustomLineMode, MySoils,
                           MySpaceS, False, MyXML, MyScratch, P3)
            End If
            ' The rows added below are limited by both arrays and by Nd. For example, Nd=50 with a
            ' QpresI upper bound of 60 and an EQI upper bound of 45 adds rows 0 to 45.
            J = MyW.EQI.GetUpperBound(0)
            I = MyW.QpresI.GetUpperBound(0)
            If J <> I Then
                I = Math.Min(I, J)
            End If

            ' Seismic pressures are always stored in EQI and EQJ; this flag only decides whether
            ' they are also folded into the surcharge totals.
            If AddSeismicToSurchargeB Then
                For J = 0 To Math.Min(MyW.Nd, I)
                    MyW.QpresI(J, MyN) += MyW.EQI(J, MyN)
                    MyW.QpresJ(J, MyN) += MyW.EQJ(J, MyN)
                Next J
            End If
SkipSeismic:

        End If

        ' Arching and wave steps are not wrapped in Try, so an exception here reaches the caller,
        ' unlike the earlier steps.
        If OptConsiderSoilArching Then
            J = MyW.RES.EL.GetUpperBound(0)
            ' Both buffers have one entry per elevation in RES.EL and start at zero, so any
            ' entries that GenerateArchingPressures leaves unset add nothing.
            Dim LESFP() As Double = New Double(J) {}
            Dim RESFP() As Double = New Double(J) {}
            MyST.ArchingSettingsNL.GenerateArchingPressures(MyW, MyN, DS, Windex, LESFP, RESFP, DR_SIDE)
            For I = 0 To MyW.RES.EL.GetUpperBound(0)
                ' Arching pressures always accumulate into ArchPressI and ArchPressJ;
                ' optAddArchingToSurcharge decides whether they also go into Qpres.
                MyW.ArchPressI(I, MyN) += LESFP(I)
                MyW.ArchPressJ(I, MyN) += RESFP(I)
            Next
            If optAddArchingToSurcharge Then
                For I = 0 To MyW.RES.EL.GetUpperBound(0)
                    MyW.QpresI(I, MyN) += LESFP(I)
                    MyW.QpresJ(I, MyN) += RESFP(I)
                Next
            End If
        End If
        If OptConsiderWavePressures Then
            Dim isCALC As Boolean = False
            ' Wave pressures need a DesignMethod above zero, and flood pressures need a
            ' CalculationMode above zero for this wall and stage. isCALC records whether either of
            ' them ran.
            If MyST.WaveSettings.DesignMethod > 0 Then
                MyST.WaveSettings.CalculateWavePressures(MyN, DS, Windex, MyST.MyXML, MyW, P3, True, tempUserCode, UseStandardizedFactor, StandardLoadFactor)
                isCALC = True
            Else
                'no wave pressures 
            End If
            If DS.Staging(Windex).S(MyN).FloodSettings.CalculationMode > 0 Then
                FloodLoadCalculatorASCE7.CalculateFloodPressuresOnWallSide(DS, MyN, Windex, MyW, tempUserCode.S(0), P3.WallSections, UseStandardizedFactor, StandardLoadFactor, False, False, MyST.MyXML)
                isCALC = True
            End If
            ' Only the net left-minus-right value is added, and it goes equally to QpresI and
            ' QpresJ. For example, uWaveL=3 and uWaveR=1 add 2 to both.
            If OptAddWavePressuresToSurcharge And isCALC Then
                For I = 0 To MyW.RES.EL.GetUpperBound(0)
                    MyW.QpresI(I, MyN) += MyW.uWaveL(I, MyN) - MyW.uWaveR(I, MyN)
                    MyW.QpresJ(I, MyN) += MyW.uWaveL(I, MyN) - MyW.uWaveR(I, MyN)
                Next
                For I = 0 To MyW.RES.EL.GetUpperBound(0)
                    ' Flow pressures are folded in the same way as wave pressures. They are added
                    ' even when only the wave step ran, using whatever the uFlow arrays already
                    ' hold.
                    MyW.QpresI(I, MyN) += MyW.uFlowL(I, MyN) - MyW.uFlowR(I, MyN)
                    MyW.QpresJ(I, MyN) += MyW.uFlowL(I, MyN) - MyW.uFlowR(I, MyN)
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' method to apply vertical line loads on the wall
    ''' </summary>
    ''' <param name="L"></param>
    ''' <param name="MyW"></param>
    ''' <param name="nWINDEX"></param>
    ''' <param name="MyN"></param>
    ''' <remarks></remarks>
    Sub PAXIAL_VerticalLineLoads(ByRef L As List(Of LineLoad),
                                 ByRef MyW As WallResults,
                                 ByRef nWINDEX As Integer, ByRef MyN As Integer)
        Dim I As Integer
        Dim J As Integer
        If L.Count = 0 Then Exit Sub
        Dim nSP As Integer
        Try
            nSP = L.Count - 1
            For J = 0 To nSP
                ' Only on-wall loads assigned to this wall index and active in stage MyN
                ' contribute.
                If L(J).WallIndex = nWINDEX And L(J).IsOnWall = True And L(J).IsActive(MyN) Then
                    For I = 0 To MyW.Nd
                        ' The load's force, scaled by MyW.S, is added at every node whose
                        ' elevation is at or below the load's elevation Z. For example, Pz=10 and
                        ' S=2 with Z=4 add 20 to the nodes at elevations 3 and 1, but not to the
                        ' node at 5.
                        If MyW.RES.EL(I) <= L(J).Z(MyN) Then
                            MyW.RES.P(I, MyN) += L(J).Pz(MyN) * MyW.S
                        End If
                    Next I

                End If
            Next J

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' method to apply vertical strip surcharges on the wall
    ''' </summary>
    ''' <param name="S"></param>
    ''' <param name="MyN"></param>
    ''' <param name="MyW"></param>
    ''' <param name="nWINDEX"></param>
    ''' <remarks></remarks>
    Sub PAXIAL_VerticalSurcharge(ByRef S As List(Of Surcharge),
                                 ByRef MyN As Integer,
                                 ByRef MyW As WallResults,
                                 ByRef nWINDEX As Integer)
        ' An empty list returns at once; otherwise any exception inside the loop is swallowed and
        ' the remaining strips are skipped.
        If S.Count = 0 Then Exit Sub
        Dim I As Integer
        Dim J As Integer
        Dim m As Double
        Dim YZ1 As Double
        Dim YZ2 As Double
        Dim q1 As Double
        Dim q2 As Double

        Try
            For J = 0 To S.Count - 1
                If S(J).WallIndex = nWINDEX And S(J).IsOnWall = True And S(J).IsActive(MyN) Then
                    'get slope
                    YZ1 = Math.Max(S(J).z(0, MyN), S(J).z(1, MyN))
                    ' YZ1 is the strip's upper elevation and YZ2 its lower one, whichever end of
                    ' the strip is given first.
                    YZ2 = Math.Min(S(J).z(0, MyN), S(J).z(1, MyN))
                    ' q1 is always the scaled intensity at the upper end and q2 the intensity at
                    ' the lower end. m is their change per unit of elevation.
                    If S(J).z(0, MyN) > S(J).z(1, MyN) Then
                        q1 = S(J).Qz(0, MyN) * MyW.S
                        q2 = S(J).Qz(1, MyN) * MyW.S
                        ' Example: z=(10,4), Qz=(2,8) and S=1 give YZ1=10, YZ2=4, q1=2, q2=8 and
                        ' m=(8-2)/(4-10)=-1. A node below elevation 4 then gains (2+8)*6/2=30.
                        m = (q2 - q1) / (YZ2 - YZ1)
                    ElseIf S(J).z(0, MyN) < S(J).z(1, MyN) Then
                        q1 = S(J).Qz(1, MyN) * MyW.S
                        q2 = S(J).Qz(0, MyN) * MyW.S
                        m = (q2 - q1) / (YZ2 - YZ1)
                    End If

                    'lesser is always at bottom
                    If YZ2 <> YZ1 Then
                        ' When both ends share one elevation, neither branch above sets q1, q2 or
                        ' m, and this check skips the strip so those values are never used. Node 0
                        ' is never loaded because the loop starts at 1.
                        For I = 1 To MyW.Nd
                            ' A node inside the strip's band, from its bottom up to but not
                            ' including its top, gets the element length EL(I+1)-EL(I) times half
                            ' of (2*q1 + m*(YZ1-EL(I))).
                            If MyW.RES.EL(I) < YZ1 And MyW.RES.EL(I) >= YZ2 Then
                                MyW.RES.P(I, MyN) += (MyW.RES.EL(I + 1) - MyW.RES.EL(I)) * (2.0 * q1 + m * (YZ1 - MyW.RES.EL(I))) / 2
                            ElseIf MyW.RES.EL(I) < YZ2 Then
                                ' Every node below the strip's bottom takes the strip's total
                                ' resultant, so axial force carries on down the wall.
                                MyW.RES.P(I, MyN) += (q1 + q2) * (YZ1 - YZ2) / 2
                            End If
                        Next I
                    End If
                End If
            Next J
        Catch ex As Exception

        End Try

    End Sub


End Module
