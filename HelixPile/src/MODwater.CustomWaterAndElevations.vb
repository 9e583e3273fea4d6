' Computes pore-water pressures and water levels along a retaining wall for one design stage. The
' pressure sources are a hydrostatic distribution reduced for seepage under a wall of finite
' thickness, pressures interpolated from user-defined profiles on either side, and point values
' taken from those same profiles. Water levels come from the stage levels, a custom surface, a
' transient surface or flood-level overrides. Pressures are kept in WpresL/WpresR, indexed by wall
' node and stage MyN; the net-pressure routine reads both arrays, so it must run after one of the
' routines that fills them. The loops treat node elevations RES.EL as falling as the node index
' grows.
Option Strict Off
Option Explicit On

Partial Module MODwater



    ''' <summary>
    ''' Starts from hydrostatic pressures and rescales them for a head difference across the wall,
    ''' so seepage runs down one face, under the toe and up the other. TW lengthens that path.
    ''' </summary>
    Public Sub Water_Balanced1D_WithWallThickness(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
        Dim TW As Double            ' Total wall thickness
        Dim Zl As Double            ' Left water surface
        Dim Zr As Double
        Dim il As Integer
        Dim ir As Integer
        Dim izero As Integer
        Dim NV As Integer
        Dim i As Integer
        ' Wall thickness is the horizontal gap between the last left-surface point and the first
        ' right-surface point.
        TW = MyST.SurfaceR(0).X - MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
        Zl = MyGWT.Z
        Zr = MyGWT.Zexc

        ' Fills WpresL/WpresR with hydrostatic values for stage MyN, which the steps below scale
        ' and overwrite in place.
        Water_Hydrostatic(MyN, MyW, MyST, MyGWT, DS, MyScratch)

        ' Nothing changes when both levels are at or below the active wall bottom, or when the two
        ' levels are equal, because then there is no head difference to dissipate.
        If Zl > MyST.WallBottomActive Or Zr > MyST.WallBottomActive Then '----------------------------------------------------------------------
            If Zl = Zr Then
            Else
                ' Water levels are clamped between the wall bottom and the top of each side's
                ' surface before they are turned into node indices.
                izero = Find_iAtEL(MyW, MyST.WallBottomActive)  'Find the node number at wall bottom
                il = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, System.Math.Max(Zl, MyST.WallBottomActive)))
                ir = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceR(0).Y, System.Math.Max(Zr, MyST.WallBottomActive)))
                Dim WL As Double = MyW.WpresL(il, MyN)
                Dim WR As Double = MyW.WpresR(ir, MyN)
                ' The pressure at the wall toe is the average of the two hydrostatic values; both
                ' faces are later graded towards this shared value.
                Dim WZero As Double = 0.5 * (MyW.WpresL(izero, MyN) + MyW.WpresR(izero, MyN))
                il = System.Math.Max(il, NV)
                ir = System.Math.Max(ir, NV)
                Dim DEL As Double
                Dim afactor As Double
                Dim Delz As Double
                ' The higher side loses head over the band between its own water level and the
                ' lower water level. The factor is the lower-side path length (2·Delz + TW) over
                ' the whole path length. Example: Zl=10, Zr=4, bottom 0, TW=1 gives DEL=6, Delz=4
                ' and afactor = 9/15 = 0.6.
                If Zl > Zr Then

                    '----------------------------------------------------Water on left side higher---------------------------------
                    il = System.Math.Max(il, ir)

                    Dim idnewl As Integer
                    idnewl = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, System.Math.Max(Zl, MyST.WallBottomActive)))

                    DEL = MyW.RES.EL(idnewl) - MyW.RES.EL(ir)
                    Delz = System.Math.Max(Zr, MyST.WallBottomActive) - MyST.WallBottomActive
                    afactor = (2.0# * Delz + TW) / (DEL + 2.0# * Delz + TW)


                    ' Only left nodes from the left water level down to the right water level are
                    ' scaled; nodes below are rebuilt by the toe grading.
                    For i = idnewl To il
                        MyW.WpresL(i, MyN) *= afactor
                    Next
                ElseIf Zl < Zr Then

                    ' Mirror of the left case: ir moves down to the left water level's node and
                    ' the right pressures above it are scaled.
                    ir = System.Math.Max(il, ir)
                    Dim idnewr As Integer

                    idnewr = Find_iAtEL(MyW, System.Math.Min(MyST.SurfaceR(0).Y, System.Math.Max(Zr, MyST.WallBottomActive)))
                    DEL = MyW.RES.EL(idnewr) - MyW.RES.EL(il)
                    Delz = System.Math.Max(Zl, MyST.WallBottomActive) - MyST.WallBottomActive
                    afactor = (2.0# * Delz + TW) / (DEL + 2.0# * Delz + TW)

                    For i = idnewr To ir
                        MyW.WpresR(i, MyN) *= afactor
                    Next
                End If
                ' Below the band, the pressure varies linearly with depth down to the toe node.
                ' The gradient spreads the jump to WZero over the depth plus half the wall
                ' thickness, so the toe itself reaches only part of that jump. Example: W(il)=30
                ' at EL 4, WZero=70, bottom 0, TW=1 gives a gradient of 40/4.5 ≈ 8.9, so the toe
                ' gets about 65.6.
                If il < izero Then
                    afactor = (WZero - MyW.WpresL(il, MyN)) / (0.5 * TW + MyW.RES.EL(il) - MyST.WallBottomActive)
                    For i = (il + 1) To izero
                        MyW.WpresL(i, MyN) = MyW.WpresL(il, MyN) + afactor * (MyW.RES.EL(il) - MyW.RES.EL(i))
                    Next
                End If
                ' Same grading for the right face, starting from the right band's lowest node.
                If ir < izero Then

                    afactor = (WZero - MyW.WpresR(ir, MyN)) / (0.5 * TW + MyW.RES.EL(ir) - MyST.WallBottomActive)
                    For i = ir + 1 To izero
                        MyW.WpresR(i, MyN) = MyW.WpresR(ir, MyN) + afactor * (MyW.RES.EL(ir) - MyW.RES.EL(i))
                    Next
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds both pressure columns for stage MyN from the stage's left and right pressure
    ''' profiles, each a list of points (Y elevation, P pressure) ordered from top to bottom. Nodes
    ''' that no rule reaches keep zero.
    ''' </summary>
    Public Sub Water_Custom(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyScratch As ScratchWriter)
        Dim i As Integer
        Dim j As Integer
        Dim nwall As Integer = MyW.Nd
        Dim du As Double
        Dim dv As Double
        Dim Slope As Double
        Dim di As Double
        Dim PresLeft(nwall) As Double
        Dim PresRight(nwall) As Double

        ' j is the last profile index. With no points it is -1, so neither branch runs and the
        ' left column stays zero.
        j = ST.UPRESSL.PT.Count - 1
        If j > 0 Then
            ' The loop bound is fixed when the loop starts, so reusing j as the node counter
            ' inside does not change how many segments are visited.
            For i = 0 To j - 1
                If ST.UPRESSL.Y(i + 1) < ST.UPRESSL.Y(i) Then
                    Try
                        Slope = (ST.UPRESSL.P(i + 1) - ST.UPRESSL.P(i)) / (ST.UPRESSL.Y(i + 1) - ST.UPRESSL.Y(i))

                    Catch ex As Exception

                    End Try
                    ' Within a falling segment, pressure is interpolated linearly in elevation.
                    ' The scan stops at the first node below the segment, which relies on node
                    ' elevations decreasing with index.
                    For j = 0 To MyW.Nd
                        If MyW.RES.EL(j) <= ST.UPRESSL.Y(i) And MyW.RES.EL(j) >= ST.UPRESSL.Y(i + 1) Then
                            di = ST.UPRESSL.P(i) + Slope * (MyW.RES.EL(j) - ST.UPRESSL.Y(i))
                            PresLeft(j) = di
                        End If
                        If MyW.RES.EL(j) < ST.UPRESSL.Y(i + 1) Then Exit For
                    Next j
                ElseIf ST.UPRESSL.Y(i) = ST.UPRESSL.Y(i + 1) Then

                    ' A segment with two equal elevations is a pressure jump: the node at or just
                    ' above it takes the upper value P(i).
                    For j = 0 To MyW.Nd - 1
                        If ST.UPRESSL.Y(i) <= MyW.RES.EL(j) And ST.UPRESSL.Y(i) > MyW.RES.EL(j + 1) Then
                            PresLeft(j) = ST.UPRESSL.P(i)
                        End If

                    Next
                End If   'Else cycle forward thru the soil
            Next i

            ' Nodes above the first point take its pressure, and nodes below the last point take
            ' the last pressure, so the profile is extended as constants at both ends.
            For j = 0 To MyW.Nd
                If MyW.RES.EL(j) > ST.UPRESSL.Y(0) Then
                    PresLeft(j) = ST.UPRESSL.P(0)
                ElseIf MyW.RES.EL(j) < ST.UPRESSL.Y(CInt(ST.UPRESSL.PT.Count - 1)) Then
                    PresLeft(j) = ST.UPRESSL.P(CInt(ST.UPRESSL.PT.Count - 1))
                End If
            Next j


        ElseIf j = 0 Then 'Only one point in UProfile
            ' With one point, nodes at or below its elevation get its pressure, and nodes above it
            ' stay zero.
            du = ST.UPRESSL.P(0)
            For j = 0 To MyW.Nd
                If MyW.RES.EL(j) < ST.UPRESSL.Y(0) Then PresLeft(j) = du
                If MyW.RES.EL(j) = ST.UPRESSL.Y(0) Then PresLeft(j) = du
            Next j
        End If

        For j = 0 To MyW.Nd
            MyW.WpresL(j, MyN) = PresLeft(j)
            ' The message is written once per node, not once per side.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            Assign water pressures on left")
        Next


        ' Right side repeats the left-side procedure with UPRESSR and PresRight.
        j = ST.UPRESSR.PT.Count - 1
        If j > 0 Then
            For i = 0 To j - 1

                If ST.UPRESSR.Y(i + 1) < ST.UPRESSR.Y(i) Then
                    Try
                        Slope = (ST.UPRESSR.P(i + 1) - ST.UPRESSR.P(i)) / (ST.UPRESSR.Y(i + 1) - ST.UPRESSR.Y(i))

                    Catch ex As Exception

                    End Try

                    For j = 0 To MyW.Nd
                        If MyW.RES.EL(j) <= ST.UPRESSR.Y(i) And MyW.RES.EL(j) >= ST.UPRESSR.Y(i + 1) Then
                            di = ST.UPRESSR.P(i) + Slope * (MyW.RES.EL(j) - ST.UPRESSR.Y(i))
                            PresRight(j) = di
                        End If
                        If MyW.RES.EL(j) < ST.UPRESSR.Y(i + 1) Then
                            Exit For
                        End If
                    Next j
                ElseIf ST.UPRESSR.Y(i) = ST.UPRESSR.Y(i + 1) Then
                    For j = 0 To MyW.Nd - 1
                        If ST.UPRESSR.Y(i) <= MyW.RES.EL(j) And ST.UPRESSR.Y(i) > MyW.RES.EL(j + 1) Then
                            PresRight(j) = ST.UPRESSR.P(i)
                        End If
                    Next
                End If   'Else cycle forward thru the soil
            Next i

            For j = 0 To MyW.Nd
                If MyW.RES.EL(j) > ST.UPRESSR.Y(0) Then
                    PresRight(j) = ST.UPRESSR.P(0)
                ElseIf MyW.RES.EL(j) < ST.UPRESSR.Y(CInt(ST.UPRESSR.PT.Count - 1)) Then
                    PresRight(j) = ST.UPRESSR.P(CInt(ST.UPRESSR.PT.Count - 1))
                End If
            Next j


        ElseIf j = 0 Then 'Only one point in UProfile
            dv = ST.UPRESSR.P(0)
            For j = 0 To MyW.Nd
                If MyW.RES.EL(j) < ST.UPRESSR.Y(0) Then PresRight(j) = dv
                If MyW.RES.EL(j) = ST.UPRESSR.Y(0) Then PresRight(j) = dv
            Next j
        End If

        For j = 0 To MyW.Nd
            MyW.WpresR(j, MyN) = PresRight(j)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("            Assign water pressures on right")
        Next

    End Sub
    ''' <summary>
    ''' Returns the profile pressure at one point, using the left profile when X is at or left of
    ''' the wall's X and the right profile otherwise. The same interpolation rules as Water_Custom
    ''' apply, but they are applied to a single elevation Z. The result is 0 when no rule matches.
    ''' </summary>
    Public Function Water_Custom_UatXZ(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByRef X As Double, ByRef Z As Double) As Double
        Dim j As Integer
        Dim nwall As Integer = MyW.Nd

        Dim dv As Double
        Dim Slope As Double
        Dim di As Double
        Dim Water As Double


        If X <= MyW.RES.x Then ' left side
            j = ST.UPRESSL.PT.Count - 1
            ' Above the top point the top pressure is used only when there are at least two
            ' points; a single-point profile returns 0 above its point.
            If Z > ST.UPRESSL.Y(0) And j > 0 Then   'Stratigraphy in above profile - take stratigraphy top values
                Water = ST.UPRESSL.P(0)
            ElseIf Z < ST.UPRESSL.Y(CInt(ST.UPRESSL.PT.Count - 1)) Then
                Water = ST.UPRESSL.P(CInt(ST.UPRESSL.PT.Count - 1))
            ElseIf j > 0 Then
                ' All segments are visited and a later match overwrites an earlier one. At a
                ' breakpoint shared by a jump and the falling segment below it, the lower
                ' segment's value is returned.
                For k = 0 To j - 1

                    If ST.UPRESSL.Y(k + 1) < ST.UPRESSL.Y(k) Then
                        Try
                            Slope = (ST.UPRESSL.P(k + 1) - ST.UPRESSL.P(k)) / (ST.UPRESSL.Y(k + 1) - ST.UPRESSL.Y(k))

                        Catch ex As Exception

                        End Try

                        If Z <= ST.UPRESSL.Y(k) And Z >= ST.UPRESSL.Y(k + 1) Then
                            di = ST.UPRESSL.P(k) + Slope * (Z - ST.UPRESSL.Y(k))
                            Water = di
                        End If


                    ElseIf ST.UPRESSL.Y(k) = ST.UPRESSL.Y(k + 1) Then
                        If ST.UPRESSL.Y(k) = Z Then
                            Water = ST.UPRESSL.P(k)
                        End If
                    End If   'Else cycle forward thru the soil
                Next k

            ElseIf j = 0 Then 'Only one point in UProfile
                dv = ST.UPRESSL.P(0)
                ' With one point, the pressure applies at or below its elevation; nwall >= 0 holds
                ' for any wall with nodes.
                If nwall >= 0 And Z <= ST.UPRESSL.Y(0) Then Water = dv
            End If
        Else        ' right side
            j = ST.UPRESSR.PT.Count - 1
            If Z > ST.UPRESSR.Y(0) And j > 0 Then   'Stratigraphy in above profile - take stratigraphy top values
                Water = ST.UPRESSR.P(0)
            ElseIf Z < ST.UPRESSR.Y(CInt(ST.UPRESSR.PT.Count - 1)) Then
                Water = ST.UPRESSR.P(CInt(ST.UPRESSR.PT.Count - 1))
            ElseIf j > 0 Then
                For k = 0 To j - 1
                    If ST.UPRESSR.Y(k + 1) < ST.UPRESSR.Y(k) Then
                        Try
                            Slope = (ST.UPRESSR.P(k + 1) - ST.UPRESSR.P(k)) / (ST.UPRESSR.Y(k + 1) - ST.UPRESSR.Y(k))
                        Catch ex As Exception

                        End Try

                        If Z <= ST.UPRESSR.Y(k) And Z >= ST.UPRESSR.Y(k + 1) Then
                            di = ST.UPRESSR.P(k) + Slope * (Z - ST.UPRESSR.Y(k))
                            Water = di
                        End If


                    ElseIf ST.UPRESSR.Y(k) = ST.UPRESSR.Y(k + 1) Then
                        If ST.UPRESSR.Y(k) = Z Then
                            Water = ST.UPRESSR.P(k)
                        End If
                    End If   'Else cycle forward thru the soil
                Next k

            ElseIf j = 0 Then 'Only one point in UProfile
                dv = ST.UPRESSR.P(0)
                If nwall >= 0 And Z <= ST.UPRESSR.Y(0) Then Water = dv
            End If

        End If
        Return Water  'return the value of water at the point

    End Function

    ''' <summary>Convert GroundWater</summary>
    ''' <param name="GW">Ground Water object to convert</param>
    ''' <param name="U">Unit conversion specs</param>
    ''' <param name="DoRound">Option True/False to round to specified number of decimal places</param>
    ''' <remarks></remarks>
    Public Sub ModifyUnits_GroundWater(ByRef GW As GroundWater, ByVal U As UnitConversion, ByVal DoRound As Boolean, ByRef DS As DesignSection) 'obsolete
        Dim NStages As Integer = DS.Stages.Count - 1


        GW.g *= U.g
        If DoRound = True Then GW.g = System.Math.Round(GW.g, U.rg) 'number of decimal places

    End Sub


    ''' <summary>
    ''' Replaces stage water levels with a flood stillwater elevation, but only in ASCE 24
    ''' calculator mode when the stage is not set to keep its own levels.
    ''' </summary>
    Public Sub AdjustWaterElevationsForFlooding(ByRef ST As Stage, ByRef MyW As GroundWaterStageData)
        If ST.FloodSettings.CalculationMode = FloodSettingStruct.TypeOfLoadCalculation.ASCE24_LoadCalculator Then
            If ST.FloodSettings.WaterElevationMode <> FloodSettingStruct.RiverWaterLevelMode.UseSTAGE_WATER_ELEVATIONS Then

                ' No override happens when the 100-year stillwater level does not rise above the
                ' datum.
                If ST.FloodSettings.SWEL100 <= ST.FloodSettings.Zdatum Then Exit Sub
                Dim FLEL As Double = FloodLoadCalculatorASCE7.SWELmri(ST.FloodSettings)
                Select Case ST.FloodSettings.WaterElevationMode
                    Case FloodSettingStruct.RiverWaterLevelMode.UseLOAD_CALCULATOR_TO_CALCULATE_WSEL
                        MyW.Z = FLEL
                        MyW.Zexc = FLEL
                    ' Landward level goes into Z, the level used for the left side (X at or left
                    ' of the wall) by Water_EL; the stream-side level goes into Zexc.
                    Case FloodSettingStruct.RiverWaterLevelMode.ASCE7_LEVEL_ON_LANDWARD_SIDE_OF_MODELED_WALL
                        MyW.Z = FLEL
                    Case FloodSettingStruct.RiverWaterLevelMode.ASCE7_LEVEL_ON_STREAM_SIDE_OF_MODELED_WALL
                        MyW.Zexc = FLEL

                End Select
            End If


        End If

    End Sub

    ''' <summary>Water elevation for the required soil profile node</summary>
    ''' <param name="MyN">Current soil profile node number (from the stage)</param>
    ''' <param name="GWT">Ground Water Table Specification for the given stage</param>
    ''' <param name="X">Current X coordinate</param>
    ''' <param name="Xwall">Current wall X coordinate</param>
    ''' <returns>Water elevation corresponding to the given soil profile node number on the given X side of the Wall</returns>
    ''' <remarks></remarks>
    Public Function Water_EL(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, Optional ByVal Xwall As Double = Double.MaxValue, Optional ByRef STtransient As Stage = Nothing) As Double
        Dim zw As Double            ' water elevation
        If X <= Xwall Then
            zw = GWT.Z
        Else
            zw = GWT.Zexc
        End If

        Try
            If GWT.UseCustomSurface Then
                zw = GWT.CustomSurface.Y_Surface(X)
            End If
        Catch ex As Exception

        End Try

        Try
            If STtransient IsNot Nothing Then
                If STtransient.Water.TransientSurfaceIsCalculated Then
                    If STtransient.Water.TransientSurface IsNot Nothing Then
                        If STtransient.Water.TransientSurface.PT IsNot Nothing Then
                            If STtransient.Water.TransientSurface.PT.GetUpperBound(0) > 0 Then
                                zw = STtransient.Water.TransientSurface.Y_Surface(X)
                            End If

                        End If
                    End If

                End If

            End If
        Catch ex As Exception

        End Try


        Return zw
    End Function


    ''' <summary>
    ''' For a section with several walls, finds the level at X from the staging of the wall region
    ''' containing X and returns that staging index in ReturnGWTindex. Example, walls at X=0 and 20:
    ''' X=10 gives Staging(0).Zexc, index 0; X=25 gives Staging(1).Zexc, index 1; X=-5 gives
    ''' Staging(0).Z.
    ''' </summary>
    Public Function Water_EL(ByRef MyN As Integer, ByRef X As Double, ByRef DS As DesignSection, Optional ByRef ReturnGWTindex As Integer = 0, Optional ByRef STtransient As Stage = Nothing) As Double  ' at x is point lies to left or right

        Dim i As Integer
        Dim ProfileIndex As Integer
        Dim myC As Integer
        Dim zw As Double            ' water elevation
        ReturnGWTindex = 0
        ProfileIndex = DS.Staging(0).S(MyN).Water.Mode
        If DS.Staging(0).S(MyN).Water.UseCustomSurface = False Then
            myC = DS.GetNumberOfWalls()
            ' Walls are checked in index order, which assumes their X increases with index; if no
            ' branch fires, zw stays 0.
            For i = 0 To myC
                If X <= DS.Staging(i).MyWall.X Then
                    zw = DS.Staging(0).S(MyN).Water.Z
                    ReturnGWTindex = i
                    ' Every branch in this loop leaves it, so the transient override below is
                    ' applied to these levels as well.
                    Exit For
                End If
                If i < myC Then
                    If X <= DS.Staging(i + 1).MyWall.X Then
                        zw = DS.Staging(i).S(MyN).Water.Zexc
                        ReturnGWTindex = i
                        Exit For
                    End If
                Else
                    If X > DS.Staging(i).MyWall.X Then
                        zw = DS.Staging(i).S(MyN).Water.Zexc
                        ReturnGWTindex = i
                        Exit For
                    End If
                End If
            Next
        Else
            ' The custom surface is always taken from stage 0's water data; if the lookup throws,
            ' zw stays 0.
            Try
                zw = DS.Staging(0).S(MyN).Water.CustomSurface.Y_Surface(X)
            Catch ex As Exception

            End Try


        End If

        ' A calculated transient surface with at least two points overrides every level found
        ' above, and unlike the other overload this check is not guarded by Try.
        If STtransient IsNot Nothing Then
            If STtransient.Water.TransientSurfaceIsCalculated Then
                If STtransient.Water.TransientSurface IsNot Nothing Then
                    If STtransient.Water.TransientSurface.PT IsNot Nothing Then
                        If STtransient.Water.TransientSurface.PT.GetUpperBound(0) > 0 Then
                            zw = STtransient.Water.TransientSurface.Y_Surface(X)
                        End If

                    End If
                End If

            End If

        End If


        Return zw
    End Function


    ''' <summary>
    ''' Combines the two pressure columns into net pressures for stage MyN with load factors.
    ''' WaterFDR goes to the driving side, which is the left side when Dr_Side &lt;= 0 and the right
    ''' side otherwise, and WaterFRES goes to the resisting side.
    ''' </summary>
    Public Sub Place_NetWaterPressuresToWall(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal Dr_Side As Integer, ByVal WaterFDR As Double, ByVal WaterFRES As Double, ByVal UseNetWaterPressureMethodB As Boolean)
        Dim i As Integer
        Dim WaterFDRtransfer As Double
        Dim WaterFRESraster As Double
        If Dr_Side <= 0 Then
            WaterFDRtransfer = WaterFDR
            WaterFRESraster = WaterFRES
        Else
            WaterFDRtransfer = WaterFRES
            WaterFRESraster = WaterFDR
        End If
        Dim PresN As Double
        For i = 0 To MyW.WpresL.GetUpperBound(0)
            ' Method A factors each side and then subtracts. Method B subtracts first and then
            ' factors the net by the side it pushes from. Example: L=50, R=20, FDR=1.2, FRES=1.0,
            ' Dr_Side 0 gives 40 under A and 36 under B.
            If Not UseNetWaterPressureMethodB Then
                PresN = WaterFDRtransfer * MyW.WpresL(i, MyN) - WaterFRESraster * MyW.WpresR(i, MyN)
            Else
                PresN = MyW.WpresL(i, MyN) - MyW.WpresR(i, MyN)
                If Dr_Side <= 0 Then
                    If PresN > 0 Then
                        PresN *= WaterFDR
                    ElseIf PresN < 0 Then
                        PresN *= WaterFRES
                    End If
                Else
                    If PresN < 0 Then
                        PresN *= WaterFDR
                    ElseIf PresN > 0 Then
                        PresN *= WaterFRES
                    End If
                End If
            End If
            ' The stored value is negated, so Wnet has the opposite sign of left minus right.
            MyW.Wnet(i, MyN) = -PresN 'Sign convection changed-now +pressure points inward
        Next
    End Sub


    ''' <summary>
    ''' For simple-flow water mode only, stores the hydraulic safety factor and, when it is valid,
    ''' the uplift factor. A result of -1 marks a failed calculation, and FSupl is then also set to
    ''' -1.
    ''' </summary>
    Public Sub Calculate_FShyd_SimpleFlow(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef GWT As GroundWaterStageData, ByRef tempCodeCase As SoilCodeCase, ByRef MyI As ProjectInformation, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef GW As GroundWater)
        Try
            If ST.Water.Mode = 2 Then 'Simple flow
                Dim FShyd As Double = FSHYD_SimpleFlow(MyN, MyW, ST, GWT, MyI, tempCodeCase, OptRecordXML, MyXML, GW)
                If FShyd <> -1 Then
                    ST.FShydIsCalculated = True
                    ST.FShyd = FShyd
                Else
                    ST.FShydIsCalculated = False
                    ST.FShyd = FShyd
                End If
                If FShyd <> -1 Then
                    Try
                        Dim FSupl As Double = FSUPL_SimpleFlow(MyN, MyW, ST, GWT, MyI, tempCodeCase.F_gSTAB, tempCodeCase.F_gDSTAB, OptRecordXML, MyXML, GW)
                        ST.FSupl = FSupl
                    Catch ex As Exception
                        ' An uplift failure sets only FSupl to -1; the already stored FShyd is
                        ' kept.
                        ST.FSupl = -1
                    End Try
                Else
                    ST.FSupl = -1
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


End Module
