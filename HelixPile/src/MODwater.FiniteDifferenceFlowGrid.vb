' Builds and reads a two-dimensional finite-difference groundwater grid of GroundWaterPoint nodes
' around a wall. Nodes are indexed (column, row), with X increasing by column and Y decreasing
' down each column. Solve_FiniteDifferenceFlow drives the sequence: Set_GroundWaterGrid (or its
' inclined-wall variant) lays out the nodes, snaps rows to layer, ground and water lines, and
' assigns soil permeabilities; SetWaterNyA records each column's water-table row in Ny_A; then
' boundaries are set, heads are solved, and pressures, flows and velocities are derived.
' SVE_FlowNetXYZ and SVE_SectionPoints read SVE values of the solved grid back at a point or down
' a vertical line. WaterFlowSuggestedIterations chooses an iteration count from the spread of
' vertical permeability below the water level.
Option Explicit On
Imports System.Math
Partial Module MODwater


    ':%
    Public Function SVE_FlowNetXYZ(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef Xi As Double, ByRef Yi As Double) As Double
        ' Returns the SVE value at (Xi, Yi), interpolated from the four surrounding grid nodes, or
        ' 0 when the point lies above the top row or below the bottom row.
        Dim ix As Integer
        Dim Ny As Integer, iy As Integer, nxL As Integer
        Dim Yi_0 As Double, Yi_1 As Double, Zi_0 As Double, Zi_1 As Double
        Dim Yi_Interp As Double
        SVE_FlowNetXYZ = 0.0
        ' Upper bounds are read from the array itself, so rows or columns inserted after the grid
        ' was first sized are included.
        nxL = Pw.GetUpperBound(0)
        Ny = Pw.GetUpperBound(1)
        ' Points strictly inside the grid's X range use both neighbouring columns. A point exactly
        ' on the first or last column's X falls to the edge branches below, which use that single
        ' column.
        If Xi > Pw(0, 0).X And Xi < Pw(nxL, 0).X Then
            For ix = 0 To nxL - 1
                If Xi >= Pw(ix, 0).X And Xi <= Pw(ix + 1, 0).X Then
                    ' The top-row Y at Xi is taken along the segment between the two columns,
                    ' because rows snapped to ground or water lines need not be level.
                    Yi_Interp = Find_VALinBetweenX(Xi, Pw(ix, 0).X, Pw(ix, 0).Y, Pw(ix + 1, 0).X, Pw(ix + 1, 0).Y)
                    ' The lower limit uses only the left column's bottom node, so the bottom is
                    ' treated as level across the interval.
                    If Yi <= Yi_Interp And Yi >= Pw(ix, Ny).Y Then
                        For iy = 0 To Ny - 1
                            Yi_0 = Find_VALinBetweenX(Xi, Pw(ix, iy).X, Pw(ix, iy).Y, Pw(ix + 1, iy).X, Pw(ix + 1, iy).Y)
                            Yi_1 = Find_VALinBetweenX(Xi, Pw(ix, iy + 1).X, Pw(ix, iy + 1).Y, Pw(ix + 1, iy + 1).X, Pw(ix + 1, iy + 1).Y)
                            ' Rows run top to bottom, so the band containing Yi has Yi_0 above it
                            ' and Yi_1 below it. The first band that matches wins.
                            If Yi <= Yi_0 And Yi >= Yi_1 Then
                                ' SVE is first interpolated along X on the upper and lower rows.
                                ' The final value is then interpolated along Y between those two
                                ' results.
                                Zi_0 = Find_VALinBetweenX(Xi, Pw(ix, iy).X, Pw(ix, iy).SVE, Pw(ix + 1, iy).X, Pw(ix + 1, iy).SVE)
                                Zi_1 = Find_VALinBetweenX(Xi, Pw(ix, iy + 1).X, Pw(ix, iy + 1).SVE, Pw(ix + 1, iy + 1).X, Pw(ix + 1, iy + 1).SVE)
                                Try
                                    ' If the interpolation throws, for example on a band of zero
                                    ' height, the result is 0 instead of an exception.
                                    SVE_FlowNetXYZ = Mod_Math.Find_VALinBetweenX(Yi, Yi_0, Zi_0, Yi_1, Zi_1)
                                Catch ex As Exception
                                    SVE_FlowNetXYZ = 0
                                End Try
                                Exit Function
                            End If
                        Next
                    End If
                End If
            Next
        ElseIf Xi <= Pw(0, 0).X Then ' to the Left
            ' Beyond the left edge, the value is taken from column 0 and interpolated only
            ' vertically.
            If Yi <= Pw(0, 0).Y And Yi >= Pw(0, Ny).Y Then
                For iy = 0 To Ny - 1
                    ' The strict lower bound means a point exactly on a node belongs to the band
                    ' above it.
                    If Yi <= Pw(0, iy).Y And Yi > Pw(0, iy + 1).Y Then
                        ' Both band nodes must be active, meaning at or below the water-table row,
                        ' or the result is 0.
                        If Pw(0, iy).IsActive = True And Pw(0, iy + 1).IsActive = True Then
                            SVE_FlowNetXYZ = Find_VALinBetweenX(Yi, Pw(0, iy).Y, Pw(0, iy).SVE, Pw(0, iy + 1).Y, Pw(0, iy + 1).SVE)
                        Else
                            SVE_FlowNetXYZ = 0.0
                        End If
                        Exit For
                    End If
                Next
            ElseIf Yi > Pw(0, 0).Y Then
                SVE_FlowNetXYZ = 0
            ElseIf Yi < Pw(0, Ny).Y Then
                Zi_0 = Pw(0, Ny).H
                SVE_FlowNetXYZ = 0
            End If
        ElseIf Xi >= Pw(nxL, 0).X Then ' to the Right
            ' The right-edge branch mirrors the left one, using the last column nxL.
            If Yi <= Pw(nxL, 0).Y And Yi >= Pw(nxL, Ny).Y Then
                For iy = 0 To Ny - 1
                    If Yi <= Pw(nxL, iy).Y And Yi > Pw(nxL, iy + 1).Y Then
                        If Pw(nxL, iy).IsActive = True And Pw(nxL, iy + 1).IsActive = True Then
                            SVE_FlowNetXYZ = Find_VALinBetweenX(Yi, Pw(nxL, iy).Y, Pw(nxL, iy).SVE, Pw(nxL, iy + 1).Y, Pw(nxL, iy + 1).SVE)
                        Else
                            SVE_FlowNetXYZ = 0.0
                        End If
                        Exit For
                    End If
                Next
            ElseIf Yi > Pw(nxL, 0).Y Then
                SVE_FlowNetXYZ = 0
            ElseIf Yi < Pw(nxL, Ny).Y Then
                SVE_FlowNetXYZ = 0
            End If
        End If


    End Function


    ':%
    Public Sub SVE_SectionPoints(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef x As Double, ByRef DZ As Double, _
                               ByRef EL() As Double, ByRef SVals() As Double, ByRef P3 As Project3D_Deep)
        ' Samples SVE down a vertical line at x, from the general ground surface to the project
        ' bottom, at roughly DZ spacing, and fills EL and SVals.
        Dim Ybottom As Double, Ytop As Double
        Dim Np As Integer, i As Integer
        Ytop = Y_SurfaceGeneral(MyN, x, DS, P3) 'after 12/16/18
        Ybottom = DS.ProjectInfo.Bottom
        ' Assigning to an Integer rounds the count. Example: Ytop 10, Ybottom -20, DZ 2 gives Np
        ' 15, so EL(i) = 10 - 2i and spacing is exactly 30/15 = 2.
        Np = (Ytop - Ybottom) / DZ
        ReDim EL(Np), SVals(Np)
        ' The first point is nudged just below the surface so it passes SVE_FlowNetXYZ's top-row
        ' test (Yi <= top) despite rounding in the grid's surface nodes.
        EL(0) = Ytop - 0.00001
        For i = 1 To Np
            EL(i) = Ytop - (Ytop - Ybottom) * i / Np
        Next i
        For i = 0 To Np
            ' Values always come from the stage 0 grid of section MyN, whatever stage produced the
            ' surface.
            SVals(i) = SVE_FlowNetXYZ(MyN, DS.Staging(0).S(MyN).Pwp, x, EL(i))
        Next i
    End Sub
    ':%
    Public Function WaterFlowSuggestedIterations(ByRef B As Boring, ByRef MySoils As List(Of Soil), ByRef ELW As Double) As Integer
        ' Chooses the iteration count from the ratio of the largest to smallest vertical
        ' permeability (Kz) in the layers from the water level downward.
        Dim NiterSugg As Integer, maxkz As Double, minKz As Double, i As Integer
        Dim maxIt As Integer, Kratio As Double, LX As List(Of Double), Ilayer As Integer
        'get maximum and minimum permeability
        maxIt = 200
        ' Borings with two layers or fewer use the default of 200 iterations.
        If B.MyLayers.Count <= 2 Then
            WaterFlowSuggestedIterations = maxIt
            Exit Function
        End If
        NiterSugg = 1000
        Ilayer = LayerIndexAtEL(B, ELW)
        ' If the water level is in the last layer, only one layer lies below it, so there is no
        ' ratio to assess and the default is used.
        If Ilayer = B.MyLayers.Count - 1 Then
            WaterFlowSuggestedIterations = maxIt
            Exit Function
        End If
        LX = New List(Of Double)
        ' Kz is read through each layer's LayerIndx into MySoils, so every LayerIndx must be a
        ' valid index in that list.
        For i = Ilayer To B.MyLayers.Count - 1
            LX.Add(MySoils(B.MyLayers(i).LayerIndx).Kz)
        Next i
        maxkz = Mod_Math.List_FindMAX(LX)
        minKz = Mod_Math.List_FindMIN(LX)
        ' A zero permeability would make the ratio infinite, so a fixed 1000 is returned instead.
        If minKz = 0 Then
            WaterFlowSuggestedIterations = NiterSugg
            Exit Function
        End If
        Kratio = maxkz / minKz
        If Kratio > 100000 Then
            ' Strongly contrasting layers need many more sweeps. Example: ratio 1e8 gives sqrt/3 ≈
            ' 3333, raised to the 10000 floor; ratio 1e10 gives ≈ 33333. Any ratio above 1e5
            ' therefore yields at least 10000.
            maxIt = Math.Sqrt(Kratio) / 3
            maxIt = Math.Max(maxIt, 10000)
        End If
        WaterFlowSuggestedIterations = maxIt
    End Function

    ''' <summary>
    ''' Runs the whole flow-net calculation for one stage and sets FlowNetIsCalculated. Any
    ''' exception along the way leaves the flag False rather than propagating.
    ''' </summary>
    Public Sub Solve_FiniteDifferenceFlow(ByVal MyN As Integer, ByVal Niter As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, _
                                 ByRef GWT As GroundWaterStageData, ByRef GRF As GraphSetting, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), _
                                 ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Windex As Integer, _
                                 ByVal MyB As Boring, ByRef UseCustomLineMode As Boolean, ByRef MyWinst As WallInstance, _
                                 ByVal PlaceWaterPressuresFlowNet As Boolean, ByRef P3 As Project3D_Deep)
        Dim Ny_A() As Integer, nxW1 As Integer, nxW2 As Integer, nyW As Integer
        Dim NX As Integer
        Try
            If MyWinst.WallIsInclined = False Then
                'generates the finite difference grid obeying boundary conditions and inserting the layer lines
                Set_GroundWaterGrid(MyN, MyWinst, MyST, MyST.Pwp, GWT, GRF, Ny_A, nxW1, nxW2, nyW, _
                                    MySoils, tempUserCode, DS, Windex, MyB, UseCustomLineMode, DS.GetWallSection(Windex, P3), P3)
            Else   'generates the finite difference grid for an inclined wall
                Set_GroundWaterGrid_InclinedWall(MyN, MyWinst, MyST, MyST.Pwp, GWT, GRF, Ny_A, nxW1, nxW2, nyW, _
                                                 MySoils, tempUserCode, DS, Windex, MyB, UseCustomLineMode, DS.GetWallSection(Windex, P3), P3)
            End If
            'adjusts the water and soil codes to the general case:
            Set_FullFlowNodes(MyN, MyW, MyST.Pwp, GWT, Ny_A, nxW1, nxW2, nyW, MyST.AnyWallIsActive)
            'sets the default water boundaries (just used for the visualization of the finite difference grid):
            Set_DefaultFlowBoundaries(MyN, MyW, MyST, MyST.Pwp, GWT, nxW1, nxW2, nyW, MyST.AnyWallIsActive, DS.Staging(Windex).Water)
            ' The water-table node of both wall-face columns and of the last column is fixed as a
            ' defined head after the default boundaries are applied, so these heads stay fixed.
            MyST.Pwp(nxW2, Ny_A(nxW2)).DefinedHead = True
            MyST.Pwp(nxW1, Ny_A(nxW1)).DefinedHead = True
            NX = MyST.Pwp.GetUpperBound(0)
            MyST.Pwp(NX, Ny_A(NX)).DefinedHead = True
            ' Water mode 7 uses the FEM-based solver on the same node array. Every other mode uses
            ' the iterative finite-difference solver with Niter sweeps.
            If MyST.Water.Mode = 7 Then 'added on 11/7/23
                Perform_FiniteDifferenceFlowIterationsFEM(DS, MyN, MyST.Pwp)
            Else
                Perform_FiniteDifferenceFlowIterations(MyST.Pwp, Niter, Ny_A)
            End If
            ' The flag is raised here, before pressures and flows are derived from the solved
            ' grid. If a later step throws, the catch lowers it again.
            MyST.FlowNetIsCalculated = True
            PlaceU_FiniteDifferenceFlow(MyST.Pwp, MyU, DS.ProjectInfo, DS.Staging(Windex).Water) 'Modified to get U1, U2 from finite difference mesh
            If PlaceWaterPressuresFlowNet = True Then
                ' Wall water pressures are placed from the flow net only when the caller asks for
                ' it.
                U_Wall_FlowNet(MyN, MyST.Pwp, GWT, MyW, MyU, DS, Windex, MyWinst, DS.Staging(Windex).Water, P3)
            End If
            CalculateWaterFlows(MyN, MyST.Pwp, GWT, Ny_A, nxW1, nxW2, nyW, -1, -1, -1, DS)
            FlowNetCalculator.CalculateVelocityField(MyST.Pwp) 'added 5/17/19
            MyST.FlowNetIsCalculated = True
        Catch ex As Exception
            MyST.FlowNetIsCalculated = False
        End Try
    End Sub

    ''' <summary>
    ''' creates a space lattice for groundwater calculations based specified boundaries and maximum size of grid polygons    
    ''' </summary>    
    ''' <remarks></remarks>
    Public Sub Set_GroundWaterGrid(ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint, _
                           ByRef GWT As GroundWaterStageData, ByRef GRF As GraphSetting, ByRef Ny_A() As Integer, ByRef nxW1 As Integer, _
                           ByRef nxW2 As Integer, ByRef nyW As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                           ByRef DS As DesignSection, ByRef Windex As Integer, ByVal MyB As Boring, ByRef UseCustomLineMode As Boolean, _
                           ByRef Wsec As Wall, ByRef P3 As Project3D_Deep, Optional ByVal UserGridDensityX As Double = -1, Optional ByVal UserGridDensityY As Double = -1)
        ' Lays out the node array for a vertical wall, refines it at layer, ground and water
        ' lines, and assigns soil properties. It returns the wall-face columns in nxW1/nxW2, the
        ' wall-bottom row in nyW, and the water-table row of each column in Ny_A.
        Dim nx As Integer, Ny As Integer, nx1 As Integer, nx2 As Integer
        Dim nyBM As Integer
        Dim i As Integer, j As Integer, mysoil As Soil
        Dim YMAX As Double, Xloc As Double, Yloc As Double, Yinc As Double, YBase As Double
        Dim DX As Double, DY As Double, YWtop As Double, YWbot As Double, WallHeight As Double
        Dim PileOffset As Double = Wsec.GetPileOffsetBasedOnWallType
        'default density has at least five subdivisions of flow field from the wall to the left
        'default density has at least twenty subdivisions along the height of the wall
        Dim gz As Integer
        ' Spacing targets: at most 5 units, and at least 20 divisions over the wall height and 5
        ' between the left surface start and the wall. User densities can only make the spacing
        ' finer.
        DX = 5
        DY = 5
        ' Any other Windex leaves both wall limits at 0, so the zero-height fallback below
        ' applies.
        If Windex = 0 Then
            YWtop = DS.Staging(0).S(MyN).WallTopActive
            YWbot = DS.Staging(0).S(MyN).WallBottomActive
        ElseIf Windex = 1 Then
            YWtop = DS.Staging(1).S(MyN).WallTopActive
            YWbot = DS.Staging(1).S(MyN).WallBottomActive
        End If
        WallHeight = YWtop - YWbot
        ' With no active wall height, the stage 0 wall's top and length are used, so the spacing
        ' is never based on a zero height.
        If WallHeight = 0 Then
            YWtop = DS.Staging(0).MyWall.Top
            YWbot = YWtop - DS.Staging(0).MyWall.L
            WallHeight = DS.Staging(0).MyWall.L
        End If
        DY = Math.Min(DY, WallHeight / 20)
        ' Guards against zero spacing, for instance when the wall length is also 0.
        If DY = 0 Then DY = 1
        DX = DY
        Xloc = Math.Round((MyW.X - MyST.SurfaceL(0).X) / 5, 2)
        DX = Math.Min(DX, Xloc)
        DY = Math.Min(DY, DX)
        If UserGridDensityX > 0 Then
            DX = Math.Min(DX, UserGridDensityX)
        End If
        If UserGridDensityY > 0 Then
            DY = Math.Min(DY, UserGridDensityY)
        End If
        Dim DXinc As Double = 1
        Dim DYinc As Double = 1
        ' DXinc is added to the spacing when counting divisions, so the real node spacing is
        ' coarser than DX. It is 1 in the default unit system and 0.25 when UnitSystem exceeds 1.
        If DS.ProjectInfo.UnitSystem > 1 Then
            DXinc = 0.25
        End If
        DYinc = DXinc
        'top of grid:
        YMAX = YWtop
        ' The grid top is the highest of the wall top and every left and right ground surface
        ' point, so no surface lies above row 0.
        For gz = 0 To MyST.SurfaceL.GetUpperBound(0)
            YMAX = Math.Max(MyST.SurfaceL(gz).Y, YMAX)
        Next
        For gz = 0 To MyST.SurfaceR.GetUpperBound(0)
            YMAX = Math.Max(MyST.SurfaceR(gz).Y, YMAX)
        Next
        ' Example: wall at X 50, Xmin 0, DX 2, DXinc 1 gives nx1 = Int(50/3) = 16 divisions, so
        ' left columns are 3.125 apart.
        nx1 = Int((MyW.X - GRF.Xmin) / (DX + DXinc)) : Xloc = (MyW.X - GRF.Xmin) / nx1
        ' The right block starts past the wall width plus pile offset, so the wall body between
        ' columns nx1 and nx1+1 has no nodes.
        nx2 = Int((GRF.Xmax - MyW.X - (MyW.W + PileOffset)) / (DX + DXinc)) : Xloc = (GRF.Xmax - MyW.X - (MyW.W + PileOffset)) / nx2
        nx = nx1 + 1 + nx2
        ' Rows 0..nyW span from the grid top to the wall bottom. Below them, rows nyW+1..Ny divide
        ' the depth to GRF.Ymin into nyBM+1 bands.
        nyW = Int((YMAX - (YWtop - WallHeight)) / (DY + DYinc)) : Yinc = (YMAX - (YWtop - WallHeight)) / nyW
        nyBM = Int((YWtop - WallHeight - GRF.Ymin) / (DY + DXinc)) : Yinc = (YWtop - WallHeight - GRF.Ymin) / nyBM
        Ny = nyW + 1 + nyBM
        Try
            ' If the array cannot be allocated, the error is shown and the layout continues with
            ' the previous array.
            ReDim Pw(nx, Ny)
        Catch ex As Exception
            MsgBox(ex.ToString) : End Try
        ' Ny_A holds one water-table row index per column.
        ReDim Preserve Ny_A(nx)
        Pw(0, 0).X = GRF.Xmin
        Pw(0, 0).Y = YMAX
        For i = 0 To nx1
            Xloc = Pw(0, 0).X + (MyW.X - GRF.Xmin) * i / nx1
            Yloc = YMAX - YWtop + WallHeight
            For j = 0 To nyW
                Pw(i, j).X = Xloc
                ' Upper-block rows are evenly spaced, so row nyW lands exactly on the wall bottom.
                Pw(i, j).Y = YMAX - (Yloc) * j / nyW
            Next j
            Yloc = YWtop - WallHeight - GRF.Ymin
            YBase = YWtop - WallHeight
            For j = nyW + 1 To Ny
                Pw(i, j).X = Xloc
                Pw(i, j).Y = YBase - Yloc * (j - nyW) / (Ny - nyW)
            Next j
        Next i
        For j = 0 To Ny
            ' Column nx1 is set exactly to the wall face X so later equality tests against MyW.X
            ' match.
            Pw(nx1, j).X = MyW.X
        Next
        For i = nx1 + 1 To nx
            ' The (nx - nx1 - 1) = nx2 right-hand bands span from the far wall face to GRF.Xmax.
            Xloc = MyW.X + (MyW.W + PileOffset) + (GRF.Xmax - MyW.X - (MyW.W + PileOffset)) * (i - nx1 - 1) / (nx - nx1 - 1)
            Yloc = YMAX - YWtop + WallHeight
            For j = 0 To nyW
                Pw(i, j).X = Xloc
                Pw(i, j).Y = YMAX - Yloc * j / nyW
            Next j
            Yloc = YWtop - WallHeight - GRF.Ymin
            YBase = YWtop - WallHeight
            For j = nyW + 1 To Ny
                Pw(i, j).X = Xloc
                Pw(i, j).Y = YBase - Yloc * (j - nyW) / (Ny - nyW)
            Next j
        Next i
        ' These calls add rows at layer boundaries, mid-layers, stage surfaces and any custom
        ' water line. The array then grows, so the bounds are read again afterwards.
        WaterFlow_InsertBoundaryPointsAtLayers(MyB, Pw, DS.ProjectInfo)
        WaterFlow_InsertBoundaryPointsAtMidLayer(MyB, Pw, DS.ProjectInfo)
        Ny = Pw.GetUpperBound(1)
        InsertPointsForStageSurface(Pw, MyST.SurfaceL, P3.GeneralInfo.UnitSystem, nx1)
        InsertPointsForStageSurface(Pw, MyST.SurfaceR, P3.GeneralInfo.UnitSystem, nx1 + 1)
        If MyST.Water.UseCustomSurface = True Then
            InsertPointsForCustomWaterSurface(Pw, MyST.Water.CustomSurface, DS, MyN) 'inserts special waterline that might be specified outside of initial grid points
        End If
        Ny = Pw.GetUpperBound(1) : nx = Pw.GetUpperBound(0)
        Dim Yactual As Double, YServ As Double, Yserv1 As Double, Ynext As Double, Ip As Integer
        ' In each column, whichever node of the first band containing the ground surface is closer
        ' to it is moved onto it. Example: nodes 10 and 8 with ground 9.4 moves the node at 10 to
        ' 9.4.
        For i = 0 To nx
            For Ip = 0 To Ny - 1
                Yactual = Pw(i, Ip).Y
                Ynext = Pw(i, Ip + 1).Y
                Yserv1 = Y_Surface(MyN, Pw(i, Ip).X, MyST, MyW, P3, False)
                If Yactual >= Yserv1 And Yserv1 >= Ynext Then
                    If Yactual - Yserv1 < Yserv1 - Ynext Then
                        Pw(i, Ip).Y = Yserv1
                        Exit For
                    Else
                        Pw(i, Ip + 1).Y = Yserv1
                        Exit For
                    End If
                End If
            Next Ip
        Next i
        ' Inserted rows shift indices, so the wall-bottom row is found again by matching the wall
        ' column to YWbot to three decimals.
        For j = 0 To Ny ' adjusted bottom of wall point because of possible wall offset
            If Round(Pw(nx1, j).Y, 3) = Round(YWbot, 3) Then
                nyW = j
                Exit For
            End If
        Next j
        ReDim Preserve Ny_A(nx)
        ' Marks each column's water-table node and its row in Ny_A, which the activity flags below
        ' depend on.
        SetWaterNyA(MyN, Pw, MyW, MyST, P3, Ny_A)

        ' With a user vertical density and no custom water surface, extra rows are added one
        ' density step below each wall's water level and below the excavation-side level.
        If UserGridDensityY > 0 AndAlso MyST.Water.UseCustomSurface = False Then
            'Below code updated on 2/15/23: 
            Dim YinsNew As New List(Of Double)
            For i = 0 To DS.GetNumberOfWalls
                YinsNew.Add(DS.Staging(i).S(MyN).Water.Z - UserGridDensityY)
            Next
            YinsNew.Add(DS.Staging(DS.GetNumberOfWalls).S(MyN).Water.Zexc - UserGridDensityY)
            For i = 0 To YinsNew.Count - 1
                YinsNew(i) = Math.Round(YinsNew(i), 5)
            Next
            ' Levels equal to three decimals are reduced to one, keeping the earlier entry.
            For i = YinsNew.Count - 1 To 1 Step -1
                For j = i - 1 To 0 Step -1
                    If Math.Round(YinsNew(i), 3) = Math.Round(YinsNew(j), 3) Then
                        YinsNew.RemoveAt(i) : Exit For
                    ElseIf YinsNew.Count <= 1 Then
                        Exit For
                    End If
                Next
            Next
            ' Levels that already match a row in column 0 are dropped so no duplicate row is
            ' inserted.
            For i = YinsNew.Count - 1 To 0 Step -1
                For j = 0 To Pw.GetUpperBound(1)
                    If Math.Round(YinsNew(i), 3) = Math.Round(Pw(0, j).Y, 3) Then
                        YinsNew.RemoveAt(i) : Exit For
                    ElseIf YinsNew.Count <= 0 Then
                        Exit For
                    End If
                Next
            Next
            For Each y As Double In YinsNew
                ModWater.Insert_GWProw(Pw, y)
            Next
            Ny = Pw.GetUpperBound(1)
            If YinsNew.Count > 0 Then
                ' New rows move indices, so water-table rows are recomputed whenever any row was
                ' added.
                SetWaterNyA(MyN, Pw, MyW, MyST, P3, Ny_A)
            End If

        End If
        For i = 0 To nx
            ' Two coincident bottom nodes would give a zero-height band, so the upper one is moved
            ' halfway toward the node above it.
            If Pw(i, Ny).Y = Pw(i, Ny - 1).Y Then
                Pw(i, Ny - 1).Y = (Pw(i, Ny).Y + Pw(i, Ny - 2).Y) * 0.5
            End If
        Next i
        ' Only nodes at or below ground get soil data. kx comes from the soil's horizontal Kx and
        ' ky from its vertical Kz.
        If DS.UseCustomLineMode = False Then
            For i = 0 To nx
                For j = 0 To Ny
                    YServ = Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False)
                    If Pw(i, j).Y <= YServ Then
                        mysoil = ModMain.SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        Pw(i, j).SoilType = mysoil.SoilType
                        Pw(i, j).kx = mysoil.Kx
                        Pw(i, j).ky = mysoil.Kz
                        Pw(i, j).nPoisson = mysoil.v
                    End If
                Next
            Next i
        Else
            ' In custom layer-line mode, a copy of the boring is rebuilt at each column's X, so
            ' layering can vary across the section without altering MyB.
            Dim MyB2x As New Boring(False, False)
            MyB.CopyTo(MyB2x, False, False)
            For i = 0 To nx
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Pw(i, 0).X, DS, MyB2x, MySoils, P3)
                For j = 0 To Ny
                    YServ = Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False)
                    If Pw(i, j).Y <= YServ Then
                        mysoil = ModMain.SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB2x, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        Pw(i, j).SoilType = mysoil.SoilType
                        Pw(i, j).kx = mysoil.Kx
                        Pw(i, j).ky = mysoil.Kz
                        Pw(i, j).nPoisson = mysoil.v
                    End If
                Next
            Next i
        End If
        ' For GroundWaterPoint used by the discontinuous groundwater flow net
        For i = 0 To nx
            For j = 0 To Ny
                ' Nodes from the water-table row downward are active; nodes above it are not.
                If j >= Ny_A(i) Then
                    Pw(i, j).IsActive = True
                Else
                    Pw(i, j).IsActive = False
                End If
            Next j
        Next i

        'assume that nx1 and nx2 remain the same from the stabilized diaphragm wall section
        If Pw(nx1, 0).X <> MyW.X Then 'just checks array to find where X=MyW.X
            For i = 0 To Pw.GetUpperBound(0)
                If Pw(i, 0).X = MyW.X Then
                    nx1 = i : Exit For
                End If
            Next
        End If
        nx2 = nx1 + 1
        nxW1 = nx1
        nxW2 = nx2
    End Sub


    ''' <summary>
    ''' For each column, finds the water level, capped at ground, and snaps the closer node of the
    ''' first band containing it onto that level. That node is fixed as a defined head and its row
    ''' is stored in Ny_A.
    ''' </summary>
    Public Sub SetWaterNyA(ByRef MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef MyW As WallInstance, ByRef MyST As Stage, ByRef P3 As Project3D_Deep, ByRef Ny_A() As Integer)
        Dim i As Integer, j As Integer, Yactual As Double, Ynext As Double, YServ As Double
        Dim gs As Double
        Dim nx As Integer, Ny As Integer
        nx = Pw.GetUpperBound(0)
        Ny = Pw.GetUpperBound(1)
        For i = 0 To nx
            For j = 0 To Ny - 1
                Yactual = Pw(i, j).Y
                Ynext = Pw(i, j + 1).Y
                YServ = Y_water(MyN, MyST.Water, Pw(i, j).X, MyW.X) : gs = YServ
                ' Where water stands above ground, the node is placed at ground level, but its
                ' head H keeps the uncapped water level. Example: water 12, ground 10 gives Y 10
                ' and H 12.
                YServ = Math.Min(YServ, Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False))
                ' If no band contains the level, the column's Ny_A entry keeps its previous value.
                If Yactual >= YServ And YServ >= Ynext Then
                    If Yactual - YServ < YServ - Ynext Then
                        Pw(i, j).Y = YServ
                        Pw(i, j).DefinedHead = True
                        Pw(i, j).H = gs
                        Ny_A(i) = j
                        Exit For
                    Else
                        Pw(i, j + 1).Y = YServ
                        Pw(i, j + 1).DefinedHead = True
                        Pw(i, j + 1).H = gs
                        Ny_A(i) = j + 1
                        Exit For
                    End If
                End If
            Next j
        Next i
    End Sub

End Module
