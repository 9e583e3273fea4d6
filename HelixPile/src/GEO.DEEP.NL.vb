' Integrates lateral pressure results along a wall's elevation nodes into resultant forces, a
' water moment and an average vertical soil stress for one side of the wall, and also assigns a
' driving side and surface slope angles to each stage and checks whether any slave element is
' active. The integrating functions share one pattern: clamp the requested node range against the
' wall arrays, optionally cut the range at an elevation, pick the left or right arrays from
' MySide, and sum trapezoids over each node interval. Any exception inside them makes them return
' zero instead of propagating.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math
Imports HelixPile.MOD_ModifiedMohrCoulomb
Imports HelixPile.GeometryFunctions
Imports HelixPile.MOD_CPT
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_DEEP_ULS_Common

Partial Module MOD_NL


    ''' <summary>
    ''' Results come back only through the ByRef arrays, which are re-dimensioned here to one entry
    ''' per stage, so callers must read them after the call rather than use a return value. With an
    ''' empty stage list cnt is -1, the arrays become empty and none of the loops run.
    ''' </summary>
    Public Function PARATIE_DetermineDrivingSidesAndSurfaceAnglesStage(ByRef ST As List(Of MOD_StageClass.Stage), ByRef STF As List(Of MOD_StageClass.Stage), ByRef MyW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWater, ByRef DS As MOD_DesignSection.DesignSection, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef UseSingleAlphaUphill() As Boolean, ByRef AlphaUphill() As Double, ByRef UseSingleAlphaDownHill() As Boolean, ByRef AlphaDownHill() As Double, ByRef DR_Side() As Integer, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef DR_SideFinal As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim DR_SideMin As Integer
        Dim j As Integer, i As Integer, cnt As Integer
        cnt = ST.Count - 1
        'D E T E R M I N E   S U R F A C E   A L P H A   FOR   R /  P A S S I V E   W E D G E
        ReDim UseSingleAlphaUphill(cnt)
        ReDim AlphaUphill(cnt)
        ReDim UseSingleAlphaDownHill(cnt)
        ReDim AlphaDownHill(cnt)
        ReDim DR_Side(cnt)
        ' The first pass asks DrivingSide for each stage on its own, using the wall picked by
        ' Windex from DS.Staging. A result of zero means that stage has no driving side of its own
        ' yet.
        For i = 0 To cnt
            'D E T E R M I N E   D R I V I N G   S I D E   -   - - - - - - - - - - - -
            DR_SideMin = DrivingSide(i, MyW, ST(i), STF(i), ST(i).Water, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, Windex, UseCustomLineMode, DS.Staging(Windex).MyWall, P3)
            DR_Side(i) = DR_SideMin

        Next i
        'M E L D   A C T I V E   W I T H   P A S S I V E   D R I V I N G   S I D E S
        For i = 0 To cnt - 1
            If DR_Side(i) = 0 Then
                For j = i + 1 To cnt
                    If DR_Side(j) <> 0 Then
                        DR_Side(i) = DR_Side(j)
                        Exit For
                    End If
                Next j
            End If
        Next i
        ' Only zeros with no non-zero stage after them survive the pass above, for example the
        ' last two entries of [1, 0, 0]. They take the caller's DR_SideFinal.
        For i = 0 To cnt
            If DR_Side(i) = 0 Then DR_Side(i) = DR_SideFinal
        Next i

        For i = 0 To cnt

            'MOET 1X OP RECHTERZIJDE en 1X OP LINKERZIJDE
            ' LookLeft is False for a positive driving side and True for zero or negative; the
            ' second slope call gets the opposite flag.
            Dim LookLeftU As Boolean = DR_Side(i) <= 0
            ' The uphill and downhill slopes are read on opposite sides of the wall. The Boolean
            ' each call returns is stored in the matching UseSingle array for that stage.
            UseSingleAlphaUphill(i) = MOD_DeepCalculator.SingleStageSurfaceAlpha(AlphaUphill(i), ST(i), LookLeftU)
            UseSingleAlphaDownHill(i) = MOD_DeepCalculator.SingleStageSurfaceAlpha(AlphaDownHill(i), ST(i), Not LookLeftU)

        Next i

    End Function

    ''' <summary>
    ''' Returns the lateral soil force between node indices i0 and iEnd for load case or stage MyN.
    ''' It applies the trapezoid rule to the R values of the left (SpL) or right (SpR) spring
    ''' arrays. Per interval the force is half the elevation drop times the sum of the two end
    ''' pressures. For example, EL 10 to 8 with pressures 5 and 15 gives 0.5*2*20 = 20.
    ''' </summary>
    Public Function SoilForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer

        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double


        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            ' MaxE comes from the SpLI bound, not from RES.EL. E1 is first capped at MaxE and then
            ' raised to E0 if it is below it, so the loop can be empty but never runs backwards.
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            ' DoALL extends the sum to the last node. When the elevation limit is used and
            ' Find_iAtEL returns a positive index, that index still replaces E1 afterwards.
            If DoALL Then E1 = MaxE

            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        ' The top of each interval uses the J-end value at node i and the bottom
                        ' uses the I-end value at node i+1. The sum is positive only while EL
                        ' decreases with index.
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                ' E1 ends up as the found index capped at MaxE. A result of zero or less leaves E1
                ' as set above.
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN))
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            ' Any failure, such as an index outside RES.EL or a spring array, yields zero force
            ' rather than a partial sum.
            Return 0R
        End Try

    End Function

    ''' <summary>
    ''' Integrates surcharge pressure the same way as SoilForceOnWallSide, but the sign of
    ''' QpresJ/QpresI decides the side. The left side sums only the positive parts. The right side
    ''' sums only the negative parts and takes the absolute value of their sum.
    ''' </summary>
    Public Function SurchargeForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer
        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double

        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE


            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                            (Max(MyW.QpresJ(i, MyN), 0R) + Max(MyW.QpresI(i + 1, MyN), 0R))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        ' Example: QpresJ(i) = -3 and QpresI(i+1) = 2 add 2 to a left-side total.
                        ' They add |-3 + 0| = 3 to a right-side total. The two calls therefore
                        ' split one signed pressure array between the two faces.
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                                                    Math.Abs(Min(MyW.QpresJ(i, MyN), 0R) + Min(MyW.QpresI(i + 1, MyN), 0R))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                ' The elevation cut works exactly as in SoilForceOnWallSide, so a positive
                ' Find_iAtEL index overrides both iEnd and DoALL.
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                            (Max(MyW.QpresJ(i, MyN), 0R) + Max(MyW.QpresI(i + 1, MyN), 0R))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                                                    Math.Abs(Min(MyW.QpresJ(i, MyN), 0R) + Min(MyW.QpresI(i + 1, MyN), 0R))
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            Return 0R
        End Try

    End Function

    ''' <summary>
    ''' Integrates pore water pressure by the trapezoid rule. Unlike the soil force, it takes both
    ''' ends of each interval from the same two-dimensional array, WpresL or WpresR, at nodes i and
    ''' i+1.
    ''' </summary>
    Public Function WaterForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer
        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double

        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE

            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresL(i, MyN) + MyW.WpresL(i + 1, MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresR(i, MyN) + MyW.WpresR(i + 1, MyN))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresL(i, MyN) + MyW.WpresL(i + 1, MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresR(i, MyN) + MyW.WpresR(i + 1, MyN))
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            Return 0R
        End Try

    End Function

    ''' <summary>
    ''' Returns the moment of the water force about elevation Zrot. Each interval contributes its
    ''' trapezoid force times the height of its centroid above Zrot. Centroids below Zrot therefore
    ''' give negative contributions.
    ''' </summary>
    Public Function WaterMomentOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double, ByRef Zrot As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer
        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double

        Dim F As Double, EL As Double, elWater As Double, dEL As Double

        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE

            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        'dU (TO ROTATION POINT)
                        F = 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresL(i, MyN) + MyW.WpresL(i + 1, MyN))
                        ' dEL is the same drop used inside F. TrapezoidRight_Center gets it
                        ' together with the two end pressures in top-to-bottom order.
                        dEL = MyW.RES.EL(i) - MyW.RES.EL(i + 1) 'delta EL (should be > 0
                        elWater = TrapezoidRight_Center(dEL, MyW.WpresL(i, MyN), MyW.WpresL(i + 1, MyN))
                        EL = MyW.RES.EL(i) - elWater 'water centroid from given EL
                        ' The centroid elevation is EL(i) minus elWater. For example, with F = 20,
                        ' EL(i) = 10, elWater = 1.2 and Zrot = 5, the contribution is 20 * (8.8 -
                        ' 5) = 76.
                        tmpTotal += F * (EL - Zrot) ' elevation difference from rotation point
                    Next i
                Else
                    For i = E0 To E1 - 1
                        'dU (TO ROTATION POINT)
                        F = 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresR(i, MyN) + MyW.WpresR(i + 1, MyN))
                        dEL = MyW.RES.EL(i) - MyW.RES.EL(i + 1) 'delta EL (should be > 0
                        elWater = TrapezoidRight_Center(dEL, MyW.WpresR(i, MyN), MyW.WpresR(i + 1, MyN))
                        EL = MyW.RES.EL(i) - elWater 'water centroid from given EL
                        tmpTotal += F * (EL - Zrot) ' elevation difference from rotation point
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                ' The limited branch mirrors the unlimited one term for term, so any change to the
                ' moment formula has to be made in all four loops.
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        F = 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresL(i, MyN) + MyW.WpresL(i + 1, MyN))
                        dEL = MyW.RES.EL(i) - MyW.RES.EL(i + 1) 'delta EL (should be > 0
                        elWater = TrapezoidRight_Center(dEL, MyW.WpresL(i, MyN), MyW.WpresL(i + 1, MyN))
                        EL = MyW.RES.EL(i) - elWater 'water centroid from given EL
                        tmpTotal += F * (EL - Zrot) ' elevation difference from rotation point
                    Next i
                Else
                    For i = E0 To E1 - 1
                        F = 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.WpresR(i, MyN) + MyW.WpresR(i + 1, MyN))
                        dEL = MyW.RES.EL(i) - MyW.RES.EL(i + 1) 'delta EL (should be > 0
                        elWater = TrapezoidRight_Center(dEL, MyW.WpresR(i, MyN), MyW.WpresR(i + 1, MyN))
                        EL = MyW.RES.EL(i) - elWater 'water centroid from given EL
                        tmpTotal += F * (EL - Zrot) ' elevation difference from rotation point
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            Return 0R
        End Try

    End Function

    ''' <summary>
    ''' Integrates earthquake pressure from EQJ/EQI with the same sign split as the surcharge.
    ''' Positive values count toward the left side, and the absolute value of the summed negative
    ''' parts counts toward the right side.
    ''' </summary>
    Public Function EQForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer
        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double


        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE

            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (Max(MyW.EQJ(i, MyN), 0R) + Max(MyW.EQI(i + 1, MyN), 0R))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        ' Each negative end value contributes its magnitude, so an interval with
                        ' EQJ = -4 and EQI = -2 adds 0.5*dEL*6 to the right-side total.
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                                                    Math.Abs(Min(MyW.EQJ(i, MyN), 0R) + Min(MyW.EQI(i + 1, MyN), 0R))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (Max(MyW.EQJ(i, MyN), 0R) + Max(MyW.EQI(i + 1, MyN), 0R))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) *
                                                    Math.Abs(Min(MyW.EQJ(i, MyN), 0R) + Min(MyW.EQI(i + 1, MyN), 0R))
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            Return 0R
        End Try

    End Function

    ''' <summary>
    ''' Integrates wave pressure from uWaveL/uWaveR by the plain trapezoid rule, with both ends
    ''' taken from the same array at nodes i and i+1 and no sign filtering.
    ''' </summary>
    Public Function WaveForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer
        Dim E0 As Integer
        Dim E1 As Integer
        Dim MaxE As Integer
        Dim istart As Integer
        Dim tmpTotal As Double


        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE

            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.uWaveL(i, MyN) + MyW.uWaveL(i + 1, MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.uWaveR(i, MyN) + MyW.uWaveR(i + 1, MyN))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.uWaveL(i, MyN) + MyW.uWaveL(i + 1, MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpTotal += 0.5 * (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.uWaveR(i, MyN) + MyW.uWaveR(i + 1, MyN))
                    Next i
                End If
            End If

            Return tmpTotal

        Catch ex As Exception
            Return 0R
        End Try
    End Function

    ''' <summary>
    ''' Derives a lateral coefficient as force DXF divided by height DH times average vertical
    ''' stress AveSVE1, then floors it at MinVal. For example, 30 / (3 * 20) = 0.5 stays 0.5 when
    ''' MinVal is 0.3.
    ''' </summary>
    Public Function CalcEquivalentK(ByRef DXF As Double, ByRef DH As Double, ByRef AveSVE1 As Double, ByRef MinVal As Double) As Double
        Dim K As Double

        Try
            'ball park...
            K = DXF / (DH * AveSVE1)
        Catch ex As Exception
            ' Floating-point division by zero in VB gives infinity or NaN rather than an
            ' exception. This fallback therefore only covers exceptions thrown by the division
            ' itself.
            K = 1 ' Multiply by ...1.
        End Try
        ' MinVal is also applied to the fallback value, so with MinVal above 1 the result is
        ' MinVal.
        K = Max(K, MinVal)
        Return K
    End Function

    ''' <summary>
    ''' Returns the depth-averaged vertical soil stress Sv over the same clamped node range and side
    ''' rules as the force functions. The loop omits the trapezoid's 0.5, and the average is formed
    ''' after the Try block.
    ''' </summary>
    Public Function AverageSoilVerticalForceOnWallSide(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef i0 As Integer, ByRef iEnd As Integer, ByRef DoALL As Boolean, ByRef MySide As Integer, ByRef UseELlimit As Boolean, ByRef ELlimit As Double) As Double
        'MyN -> RES.EL has index from 'i0 to 'iEnd
        'MySide <=0 = LEFT SIDE.....Lateral pressure from the LEFT >=0 right
        Dim i As Integer, tmpAveVert As Double, E0 As Integer, E1 As Integer, MaxE As Integer
        Dim istart As Integer

        Try
            '**********************************************************
            ' TEST THE EL INDICES AGAINST POSSIBLE INCORRECT VALUES.....
            '**********************************************************
            MaxE = MyW.SpLI.GetUpperBound(0)
            E0 = Min(i0, MaxE)
            E0 = Max(i0, 0)
            E1 = iEnd
            E1 = Min(E1, MaxE)
            E1 = Max(E1, E0)

            If DoALL Then E1 = MaxE


            If Not UseELlimit Then
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        ' Example: EL 10, 8, 6 with Sv 0, 20, 40 sums 2*(0+20) + 2*(20+40) = 160.
                        ' Dividing by the span of 4 gives 40, and halving gives 20, the mean of a
                        ' linear 0 to 40 profile.
                        tmpAveVert += (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).Sv(MyN) + MyW.SpLI(i + 1).Sv(MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpAveVert += (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).Sv(MyN) + MyW.SpRI(i + 1).Sv(MyN))
                    Next i
                End If
            Else
                'FIND ACTIVE EL-INDEX AT EL LIMIT.....
                istart = MOD_Walls.Find_iAtEL(MyW, ELlimit)
                If istart > 0 Then
                    E1 = Max(istart, 0)
                    E1 = Min(istart, MaxE)
                End If
                If MySide <= 0 Then
                    For i = E0 To E1 - 1
                        tmpAveVert += (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpLJ(i).Sv(MyN) + MyW.SpLI(i + 1).Sv(MyN))
                    Next i
                Else
                    For i = E0 To E1 - 1
                        tmpAveVert += (MyW.RES.EL(i) - MyW.RES.EL(i + 1)) * (MyW.SpRJ(i).Sv(MyN) + MyW.SpRI(i + 1).Sv(MyN))
                    Next i
                End If
            End If

        Catch ex As Exception
            ' The division and halving below still run after a failure, so the result stays zero
            ' unless E0 and E1 already differ.
            tmpAveVert = 0R
        End Try

        ' When E0 equals E1 the loop adds nothing, and skipping the division keeps the result at
        ' zero instead of dividing by a zero span.
        If E0 <> E1 Then tmpAveVert /= (MyW.RES.EL(E0) - MyW.RES.EL(E1))
        tmpAveVert *= 0.5 'GEMIDDELDE , MAAR DAN OVER 2X de diepte (dEL)

        Return tmpAveVert
    End Function

    ''' <summary>
    ''' Searches three places in order: walls, then supports, then wall elements. It returns True as
    ''' soon as it finds an element marked IsSlave that is active in at least one stage, and False
    ''' only after all three searches find none.
    ''' </summary>
    Public Function SlaveElementsExist(ByRef DS As MOD_DesignSection.DesignSection) As Boolean
        Dim WA As Integer, SU As Integer, EL As Integer
        SlaveElementsExist = False
        'EERST WALLS
        For WA = 0 To DS.GetNumberOfWalls
            'ZIJN ER SLAVES ?
            If Not DS.Staging(WA).MyWall.IsSlave Then GoTo CheckSupports
            ' For a slave wall, each stage index is checked through DS.WallIsActive, and the first
            ' active one ends the search.
            For SU = 0 To DS.GetNumberOfStages()
                If DS.WallIsActive(WA, SU) Then
                    SlaveElementsExist = True
                    Exit Function
                End If
            Next SU
' The label sits just before Next WA, so jumping to it from a non-slave wall only moves on to the
' next wall.
CheckSupports:
        Next WA
        'DAN SUPPORTS
        If DS.Supports.Count <> 0 Then
            For SU = 0 To DS.Supports.Count - 1
                ' Supports and wall elements keep their own per-stage IsActive arrays, which are
                ' scanned to their upper bound. The CheckElements label, like CheckSupports, only
                ' skips to the next support.
                If Not DS.Supports(SU).IsSlave Then GoTo CheckElements
                'ZIJN ER SLAVES
                For EL = 0 To DS.Supports(SU).IsActive.GetUpperBound(0)
                    If DS.Supports(SU).IsActive(EL) Then
                        SlaveElementsExist = True
                        Exit Function
                    End If
                Next
CheckElements:
            Next SU
        End If
        ' Wall elements follow the same rule as supports, with Continue For doing the skipping. An
        ' empty list skips the section and leaves the result False.
        If Not DS.WallElements.Count = 0 Then
            For EL = 0 To DS.WallElements.Count - 1
                If Not DS.WallElements(EL).IsSlave Then Continue For
                For SU = 0 To DS.WallElements(EL).IsActive.GetUpperBound(0)
                    If DS.WallElements(EL).IsActive(SU) Then
                        'ZIJN ER SLAVES
                        SlaveElementsExist = True
                        Exit Function
                    End If
                Next
            Next EL
        End If
    End Function

End Module
