' Fills a grid of groundwater points with vertical stresses for one stage and then adds the
' vertical stress from surface loads. The soil-stress routines (single wall, two walls, RT_Wall)
' set total stress SVT from SVE, take effective stress SVE as SVT minus pore pressure u, and set
' the ratio FS = SVT/u where u is positive. Calculate_GWT_SurchargeStresses then adds load
' increments to qZ, SVT and SVE, and splits them into permanent (qZperm) and temporary (qZtemp)
' parts. Because the soil routines assign SVT while the load routines add to it, the soil routine
' must run first for the same grid. Otherwise the load increments would be overwritten.
Imports System.Math
Imports Clipper2Lib
Imports DeepEx
Imports DeepEx.GWT_Utils
Imports DeepExCloud
Imports HelixPile.MOD_Surfaces
Imports GMap.NET.WindowsForms
Imports ZedGraph

Partial Module MODwater

    ''' <summary>
    ''' Βασισμένο στην επιφάνεια εδάφους άρα Stage
    ''' </summary>
    Public Sub Calculate_GWT_SoilStresses(ByRef GP(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByVal MyN As Integer, ByRef ST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

        ' NX and NY are inclusive upper bounds, so the nested loops visit every grid point once.
        Dim NX As Integer = GP.GetUpperBound(0)
        Dim NY As Integer = GP.GetUpperBound(1)
        Dim X, Y As Double
        ' Without a custom surface, the piezometric level depends on the side of the wall. Points
        ' at or left of MyW.X use GWT.Z and points to the right use GWT.Zexc. A point exactly at
        ' the wall X takes the left-side level.
        If GWT.UseCustomSurface = False Then
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    If X <= MyW.X Then
                        Zpiez = GWT.Z
                    Else
                        Zpiez = GWT.Zexc
                    End If
                    ' The value SVE returns for this point, computed with the chosen piezometric
                    ' level Zpiez, is stored as the total vertical stress.
                    GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, MyW, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                    ' Each point's u must already be set before this call. For example, SVT = 100
                    ' and u = 40 give SVE = 60.
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    ' At points with a defined head, the computed SVT is discarded: total stress
                    ' is set to the pore pressure and effective stress to zero.
                    If GP(I, K).DefinedHead Then
                        GP(I, K).SVE = 0
                        GP(I, K).SVT = GP(I, K).u
                    End If
                    ' The ratio is only formed where u > 0, which avoids division by zero. Other
                    ' points keep their previous FS. For example, SVT = 90 and u = 60 give FS =
                    ' 1.5, and FS below 1 means pore pressure exceeds total stress.
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                        If GP(I, K).FS < 1 Then
                            I = I
                        End If
                    End If
                Next
            Next
        Else
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    ' With a custom surface, the piezometric level is read from that surface at
                    ' the point's X, whatever side of the wall the point lies on.
                    Zpiez = GWT.CustomSurface.y_Surface(X)
                    GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, MyW, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    If GP(I, K).DefinedHead Then
                        GP(I, K).SVE = 0
                        GP(I, K).SVT = GP(I, K).u
                    End If
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                        If GP(I, K).FS < 1 Then
                            I = I
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Βασισμένο στην επιφάνεια εδάφους άρα Stage
    ''' </summary>
    Public Sub Calculate_GWT_SoilStresses_2WALLS(ByRef GP(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData, ByVal MyN As Integer, ByRef ST As Stage, ByRef STR As Stage, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

        ' The two-wall variant splits X into three zones: left of wall 0, between the walls, and
        ' right of wall 1. Unlike the single-wall routine, points with a defined head are not
        ' overridden here.
        Dim NX As Integer = GP.GetUpperBound(0)
        Dim NY As Integer = GP.GetUpperBound(1)
        Dim X, Y As Double
        If GWT.UseCustomSurface = False Then
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    ' The left zone uses GWT.Z with stage ST and wall 0. Each boundary X belongs
                    ' to the zone on its left.
                    If X <= DS.Staging(0).MyWall.X Then
                        Zpiez = GWT.Z
                        GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, DS.Staging(0).MyWall, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                    ElseIf X > DS.Staging(0).MyWall.X And X <= DS.Staging(1).MyWall.X Then
                        ' Between the walls, the excavated level GWT.Zexc of the first stage data
                        ' is used, still with ST and wall 0.
                        Zpiez = GWT.Zexc
                        GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, DS.Staging(0).MyWall, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                    ElseIf X > DS.Staging(1).MyWall.X Then
                        ' Right of wall 1, the second stage data GWTR and stage STR are used, with
                        ' wall 1 as the reference wall.
                        Zpiez = GWTR.Zexc
                        GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, STR, MyB, DS.Staging(1).MyWall, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                        K = K
                    End If
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                    End If
                Next
            Next
        Else
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    ' In the custom-surface branch, every point takes its level from GWT's custom
                    ' surface. That includes points right of the second wall.
                    Zpiez = GWT.CustomSurface.y_Surface(X)
                    If X >= DS.Staging(1).S(0).SurfaceR(0).X Then
                        I = I
                    End If
                    ' This SVE overload is called without stage and wall arguments.
                    GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, MyB, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                    End If
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same flow as Calculate_GWT_SoilStresses, except that the RT_Wall R is passed to SVE in place
    ''' of the True flag. There is no defined-head override.
    ''' </summary>
    Public Sub Calculate_GWT_SoilStresses_RT_Wal(ByRef GP(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByVal MyN As Integer, ByRef ST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)

        Dim NX As Integer = GP.GetUpperBound(0)
        Dim NY As Integer = GP.GetUpperBound(1)
        Dim X, Y As Double
        If GWT.UseCustomSurface = False Then
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    If X <= MyW.X Then
                        Zpiez = GWT.Z
                    Else
                        Zpiez = GWT.Zexc
                    End If
                    GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, tempUserCode, True, P3)
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                        If GP(I, K).FS < 1 Then
                            I = I
                        End If
                    End If
                Next
            Next
        Else
            For I = 0 To NX
                For K = 0 To NY
                    X = GP(I, K).X
                    Y = GP(I, K).Y
                    Dim Zpiez As Double
                    Zpiez = GWT.CustomSurface.y_Surface(X)
                    GP(I, K).SVT = SVE(P3.Slabs, MyN, X, Y, Zpiez, 0, ST, MyB, MyW, True, MyU, MySoils, DS, R, DS.UseCustomLineMode, tempUserCode, True, P3)
                    GP(I, K).SVE = GP(I, K).SVT - GP(I, K).u
                    If GP(I, K).u > 0 Then
                        GP(I, K).FS = GP(I, K).SVT / GP(I, K).u
                        If GP(I, K).FS < 1 Then
                            I = I
                        End If
                    End If
                Next
            Next
        End If
    End Sub
    Public Sub Calculate_GWT_SurchargeStresses(ByRef GP(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByVal MyN As Integer, ByRef ST As Stage, ByRef MyB As Boring, ByRef MyW As WallResults, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyWinst As WallInstance, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)

        Dim I As Integer, K As Integer
        Dim NX As Integer = GP.GetUpperBound(0)
        Dim NY As Integer = GP.GetUpperBound(1)
        Dim X, Y As Double
        ' M is passed to Calculate_SZ3D_AtPoint, and Yw (from MyW.RES.x) is passed as the Y
        ' coordinate of every evaluated point.
        Dim M As Double = 0.35
        Dim Yw As Double = MyW.RES.x
        Dim Act As Boolean = False
        ' The grid pass for buildings, footings, line loads and surcharges only runs when Act is
        ' set. Act needs at least one surcharge that is active in stage MyN and not on the wall,
        ' so buildings, footings or line loads alone do not start it.
        If P3.Buildings Is Nothing And P3.Footings Is Nothing And DS.LineLoads Is Nothing And DS.Surcharges.Count = 0 Then
        Else
            If DS.Surcharges.Count <> 0 Then
                For K = 0 To DS.Surcharges.Count - 1
                    If DS.Surcharges(K).IsActive(MyN) Then
                        If DS.Surcharges(K).IsOnWall = False Then
                            Act = True
                        End If
                    End If
                Next
            End If

            If Act Then
                For I = 0 To NX
                    For K = 0 To NY
                        X = GP(I, K).X
                        Y = GP(I, K).Y
                        ' YB is the ground surface at X for this stage. Points above it are
                        ' skipped and keep their existing qZ, SVT and SVE.
                        Dim YB As Double = MOD_SVE.Y_Surface(MyN, X, ST, MyWinst, P3, False)
                        Dim qzSurcharge As Double = 0
                        If Y <= YB Then             'ELSE DO NOT CALCULATE
                            ' Here qZ is assigned, not added, so any earlier qZ at the point is
                            ' replaced. The permanent part is taken as qzSurcharge after the call,
                            ' and the rest of qZ counts as temporary.
                            GP(I, K).qZ = Calculate_SZ3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, X, Yw, Y, M, ST, MyWinst, DS, tempUserCode, qzSurcharge, False, P3, RAD(DS.AngleFromY), False, 1)
                            GP(I, K).qZperm = qzSurcharge
                            GP(I, K).qZtemp = GP(I, K).qZ - qzSurcharge

                            GP(I, K).SVT += GP(I, K).qZ
                            GP(I, K).SVE += GP(I, K).qZ
                        End If
                    Next
                Next
                If P3.Buildings IsNot Nothing Then
                    For I = 0 To P3.Buildings.Count - 1
                        ' The stage index is clamped to the building's IsActive array. For
                        ' example, MyN = 5 with upper bound 3 uses entry 3.
                        Dim ST1 As Integer = Min(MyN, P3.Buildings(I).IsActive.GetUpperBound(0))
                        If P3.Buildings(I).IsActive(ST1) AndAlso P3.Buildings(I).UseBaseSlab Then
                            Try 'base slab
                                ' The building's base slab acts as a uniform area load on the
                                ' stage's own grid ST.Pwp, not on GP. Any failure is swallowed.
                                Calc_SZ3D_DueToUniformAreaSurcharge(MyN, MyWinst, ST.Pwp, P3.Buildings(I).BaseArea, ST, tempUserCode, Wsec, P3)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                End If
            End If
        End If
        'Uniform Area Surcharge
        Try
            ' Loads with LoadIsGlobalOnly are excluded. The inner Try lets the remaining area
            ' loads run when one load fails.
            For I = 0 To P3.UniformAreaSurcharges.Count - 1
                If P3.UniformAreaSurcharges(I).LoadIsGlobalOnly = False Then
                    Try
                        Calc_SZ3D_DueToUniformAreaSurcharge(MyN, MyWinst, GP, P3.UniformAreaSurcharges(I), ST, tempUserCode, Wsec, P3)
                    Catch ex As Exception
                    End Try
                End If
            Next

        Catch ex As Exception
        End Try
        ' The outer Try also covers P3.PointLoads being Nothing, where GetUpperBound would throw.
        ' The inner Try lets the remaining point loads run when one fails.
        Try
            'point loads
            For I = 0 To P3.PointLoads.GetUpperBound(0)
                Try
                    Calc_SZ3D_DuePointLoadSurcharge(MyN, MyWinst, GP, P3.PointLoads(I), ST, tempUserCode, P3)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try
        Try
            ' Vehicles follow the same pattern as point loads: a failure of one vehicle or a
            ' missing array is caught and skipped.
            For I = 0 To P3.Vehicles.GetUpperBound(0)
                Try
                    Calc_SZ3D_DueVehicleSurcharge(MyN, MyWinst, GP, P3.Vehicles(I), ST, tempUserCode, P3)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For each grid column, this finds the first row at or below both the ground surface and the
    ''' load level U.Z. It then asks CALC_UniformAreaSurchargeQz for stresses at every row from
    ''' there to NY and adds them to the grid.
    ''' </summary>
    Public Sub Calc_SZ3D_DueToUniformAreaSurcharge(ByRef MyN1 As Integer, ByRef MyW As WallInstance, ByRef GP(,) As GroundWaterPoint, ByRef U As UniformAreaSurcharge, ByRef ST As Stage, ByRef tempUserCode As General_SoilCode, ByRef Wsec As Wall, ByRef P3 As Project3D_Deep)
        ' Stages beyond the load's IsActive array reuse its last entry.
        Dim StageN As Integer = Min(MyN1, U.IsActive.GetUpperBound(0))
        Dim offsetBuried As Double
        Dim I As Integer, K As Integer
        If U.IsActive(StageN) Then
            ' The pile offset widens the wall band, so only points clear of the wall and offset
            ' count as being on the right side.
            offsetBuried = Wsec.GetPileOffsetBasedOnWallType
            Dim NX As Integer = GP.GetUpperBound(0)
            Dim NY As Integer = GP.GetUpperBound(1)
            Dim X(), Y(), z(), T(), GammaF() As Double    'tON Y ΜΠΟΡΕΙ ΝΑ ΕΙΝΑΙ ΚΑΙ OL GIA PROSZOKO STO LL
            Dim npit As Integer, i1, ipoint As Integer
            Dim xpit As Double
            Const yw As Double = 0.35
            Dim ypit As Double
            ' Kstart entries start at 0. If no row in a column lies at or below the working level,
            ' the whole column from row 0 is used.
            Dim Kstart(NX) As Double
            Dim Oros As Double = 1
            ' Oros is the load factor passed to the stress routine: F_LP for permanent loads and
            ' F_LV otherwise, both taken from the first entry of the code's S.
            If U.IsPerm Then
                Oros = tempUserCode.S(0).F_LP
            Else
                Oros = tempUserCode.S(0).F_LV
            End If
            For I = 0 To NX
                For K = 0 To NY
                    xpit = GP(I, K).X
                    Dim YK = GP(I, K).Y
                    ypit = MOD_SVE.Y_Surface(StageN, xpit, ST, MyW, P3, False)
                    ypit = Min(ypit, U.Z(StageN))
                    If YK <= ypit Then      'YW GIA NA KSERW KATW APO TO EPIPEDO DOULEIAS TOY VAROYS
                        Kstart(I) = K
                        Exit For
                    End If
                Next
                npit = -1
                ' Load and column must be on the same side of the wall. For example, MyW.X = 10, W
                ' = 0.6 and offset 0.2 put the right side at 10.8. A load at 12 then reaches a
                ' column at 11, but not one at 9 or 10.5.
                If (U.X(0) <= MyW.X And GP(I, 0).X <= MyW.X) OrElse (U.X(0) >= MyW.X + (MyW.W() + offsetBuried) And GP(I, 0).X >= MyW.X + (MyW.W() + offsetBuried)) Then
                    ' npit is the last index of the loaded rows. For example, NY = 20 and Kstart =
                    ' 5 give npit = 15, which is 16 points.
                    npit = NY - Kstart(I)
                    If npit >= 0 Then
                        ReDim T(npit), X(npit), Y(npit), z(npit), GammaF(npit)
                        For ipoint = 0 To npit
                            i1 = ipoint + Kstart(I)
                            X(ipoint) = GP(I, i1).X
                            z(ipoint) = GP(I, i1).Y
                            ' Every evaluation point takes the wall's Y as its Y coordinate, while
                            ' its depth z comes from the grid point's Y.
                            Y(ipoint) = MyW.Y
                            GammaF(ipoint) = yw
                        Next
                        ' The call fills T with one vertical stress per evaluation point.
                        CALC_UniformAreaSurchargeQz(StageN, T, X, Y, z, GammaF, U, 0.25, 5, Oros)
                    End If


                End If

                ' When npit stays -1 this loop does not run, so skipped columns receive nothing.
                For ipoint = 0 To npit
                    i1 = ipoint + Kstart(I)
                    ' The same increment goes into qZ, SVT and SVE. It is then booked as permanent
                    ' or temporary according to U.IsPerm.
                    GP(I, i1).qZ += T(ipoint)
                    GP(I, i1).SVT += T(ipoint)
                    GP(I, i1).SVE += T(ipoint)
                    If U.IsPerm Then
                        GP(I, i1).qZperm += T(ipoint)
                    Else
                        GP(I, i1).qZtemp += T(ipoint)
                    End If
                Next

            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Calc_SZ3D_DueToUniformAreaSurcharge for a single point load at U.X. The pile offset
    ''' comes from P3.WallSections at the wall's index, and the stresses come from CALC_PointLoadQz.
    ''' </summary>
    Public Sub Calc_SZ3D_DuePointLoadSurcharge(ByRef MyN1 As Integer, ByRef MyW As WallInstance, ByRef GP(,) As GroundWaterPoint, ByRef U As PointLoad, ByRef ST As Stage, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
        Dim StageN As Integer = Min(MyN1, U.IsActive.GetUpperBound(0))
        Dim offsetBuried As Double
        Dim I As Integer, K As Integer
        If U.IsActive(StageN) Then
            offsetBuried = P3.WallSections(MyW.MyWallIndex).GetPileOffsetBasedOnWallType

            Dim NX As Integer = GP.GetUpperBound(0)
            Dim NY As Integer = GP.GetUpperBound(1)
            Dim X(), Y(), z(), T(), GammaF() As Double
            Dim npit As Integer, i1, ipoint As Integer
            Dim xpit As Double
            Const yw As Double = 0.35
            Dim ypit As Double
            Dim Kstart(NX) As Double
            Dim Oros As Double = 1
            If U.IsPerm Then
                Oros = tempUserCode.S(0).F_LP
            Else
                Oros = tempUserCode.S(0).F_LV
            End If

            For I = 0 To NX
                For K = 0 To NY
                    xpit = GP(I, K).X
                    Dim YK = GP(I, K).Y
                    ypit = MOD_SVE.Y_Surface(StageN, xpit, ST, MyW, P3, False)
                    ypit = Min(ypit, U.Z(StageN))
                    If YK <= ypit Then      'YW GIA NA KSERW KATW APO TO EPIPEDO DOULEIAS TOY VAROYS
                        Kstart(I) = K
                        Exit For
                    End If
                Next
                npit = -1
                ' The same-side rule applies as for area loads, using the load's single X against
                ' the wall band widened by the offset.
                If (U.X <= MyW.X And GP(I, 0).X <= MyW.X) OrElse (U.X >= MyW.X + (MyW.W() + offsetBuried) And GP(I, 0).X >= MyW.X + (MyW.W() + offsetBuried)) Then
                    npit = NY - Kstart(I)
                    If npit >= 0 Then
                        ReDim T(npit), X(npit), Y(npit), z(npit), GammaF(npit)
                        For ipoint = 0 To npit
                            i1 = ipoint + Kstart(I)
                            X(ipoint) = GP(I, i1).X
                            z(ipoint) = GP(I, i1).Y
                            Y(ipoint) = MyW.Y
                            GammaF(ipoint) = yw
                        Next
                        ' CALC_PointLoadQz fills T for the loaded rows of this column, and those
                        ' values are then added below.
                        CALC_PointLoadQz(StageN, T, X, Y, z, GammaF, U, Oros)
                    End If


                End If

                For ipoint = 0 To npit
                    i1 = ipoint + Kstart(I)
                    GP(I, i1).qZ += T(ipoint)
                    GP(I, i1).SVT += T(ipoint)
                    GP(I, i1).SVE += T(ipoint)
                    If U.IsPerm Then
                        GP(I, i1).qZperm += T(ipoint)
                    Else
                        GP(I, i1).qZtemp += T(ipoint)
                    End If
                Next

            Next
        End If
    End Sub


End Module
