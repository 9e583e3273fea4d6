' Builds and solves a two-dimensional seepage grid for a section with two walls. The stage MyST
' supplies ground and water for nodes up to the second wall, and MySTR supplies them for nodes
' beyond it. Solve_FiniteDifferenceFlow_2WALLS drives the sequence. First,
' Set_GroundWaterGrid_2WALLS allocates the node array and returns the wall-face columns, the
' wall-bottom rows and Ny_A, which holds the water-table row of each column. Node and boundary
' setup follow, then a solver pass, pore-pressure placement and flow calculation. The grid routine
' must run first because every later step reads the array and the indices it produces.
Option Explicit On
Imports HelixPile.PublicClass
Imports System.Numerics

Partial Module MODwater

    ''' <summary>
    ''' Runs the whole flow-net solution for stage MyN of a two-wall section. An exception in any
    ''' step, including those after the solve, leaves FlowNetIsCalculated False even when it has
    ''' already been set True.
    ''' </summary>
    Public Sub Solve_FiniteDifferenceFlow_2WALLS(MyN As Integer, Niter As Integer, ByRef MyST As MOD_StageClass.Stage,
                                                 ByRef MySTR As MOD_StageClass.Stage,
                                                 ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData, ByRef GRF As MODgraphs.GraphSetting,
                                                 ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                 ByRef DS As MOD_DesignSection.DesignSection, MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean,
                                                 PlaceWaterPressuresFlowNet As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim i As Integer
        ' nxW1/nxW2 and nxW1R/nxW2R receive the face columns of the first and second wall; nyW and
        ' nyWR receive the row at each wall's bottom.
        Dim nxW1, nxW2, nxW1R, nxW2R, nyW, nyWR As Integer
        ' Ny_A receives, per column, the row index of the node carrying the water table; rows from
        ' there down form the saturated region.
        Dim Ny_A() As Integer
        Try
            ' The grid step allocates MyST.Pwp through its ByRef Pw argument, so it has to come
            ' before the node and boundary steps that read that array.
            Set_GroundWaterGrid_2WALLS(MyN, MyST, MySTR, MyST.Pwp, GWT, GWTR, GRF, Ny_A, nxW1, nxW2, nyW, nxW1R, nxW2R, nyWR, MySoils, tempUserCode, MyB, DS, UseCustomLineMode, P3)
            Set_FullFlowNodes_2WALLS(MyN, MyST.Pwp, GWT, GWTR, Ny_A, nxW1, nxW2, nyW, nxW1R, nxW2R, nyWR, MyST.AnyWallIsActive, MySTR.AnyWallIsActive)
            Set_DefaultFlowBoundaries_2WALLS(MyN, MyST, MySTR, MyST.Pwp, GWT, GWTR, nxW1, nxW2, nyW, nxW1R, nxW2R, nyWR, DS)


            MyST.Pwp(nxW2, Ny_A(nxW2)).DefinedHead = True
            MyST.Pwp(nxW1, Ny_A(nxW1)).DefinedHead = True
            MyST.Pwp(nxW2R, Ny_A(nxW2R)).DefinedHead = True
            MyST.Pwp(nxW1R, Ny_A(nxW1R)).DefinedHead = True
            ' Every column's water-table node is fixed as a known head, including the four
            ' wall-face columns set just above; the solver treats these as boundary values.
            For i = 0 To MyST.Pwp.GetUpperBound(0)
                MyST.Pwp(i, Ny_A(i)).DefinedHead = True
            Next

            ' Water mode 7 takes the FEM solver, which works from DS and MyN rather than from Ny_A
            ' and Niter; all other modes use the finite-difference iteration.
            If MyST.Water.Mode = 7 Then
                Perform_FiniteDifferenceFlowIterationsFEM(DS, MyN, MyST.Pwp)
            Else
                Perform_FiniteDifferenceFlowIterations(MyST.Pwp, Niter, Ny_A)
            End If
            MyST.FlowNetIsCalculated = True

            ' Pore pressures are placed from the solved heads using the water settings of the
            ' first staging entry, not MyST.Water.
            PlaceU_FiniteDifferenceFlow(MyST.Pwp, MyU, DS.ProjectInfo, DS.Staging(0).Water)
            ' Wall pressures from the flow net are optional; the flow calculation below runs
            ' either way.
            If PlaceWaterPressuresFlowNet = True Then
                U_Wall_FlowNet_2WALLS(MyN, MyST.Pwp, GWT, GWTR, MyST, MySTR, MyU, DS.ProjectInfo, DS)
            End If

            CalculateWaterFlows(MyN, MyST.Pwp, GWT, Ny_A, nxW1, nxW2, nyW, nxW1R, nxW2R, nyWR, DS)

        Catch ex As Exception
            MyST.FlowNetIsCalculated = False
        End Try

    End Sub


    ''' <summary>
    ''' Lays out the node grid, snaps nodes to the ground surface and the water table, assigns soil
    ''' properties and returns the indices that later steps use. Columns fall into three zones: left
    ''' edge to first wall, between the walls, and second wall to right edge. Each column is split
    ''' vertically at the bottom of the wall that governs its zone.
    ''' </summary>
    Public Sub Set_GroundWaterGrid_2WALLS(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef MySTR As MOD_StageClass.Stage, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData, ByRef GRF As MODgraphs.GraphSetting,
                                          ByRef Ny_A() As Integer, ByRef nxW1 As Integer, ByRef nxW2 As Integer, ByRef nyW As Integer, ByRef nxW1R As Integer, ByRef nxW2R As Integer, ByRef nyWR As Integer,
                                          ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'Grid size & spacing

        Dim i As Integer
        Dim j As Integer
        ' stepV is cut by the left-edge-to-first-wall distance over 5, by 1.5 in British units, by
        ' the first wall length over 10 and by the second wall length over 20. Example:
        ' edge-to-wall 20 and lengths 30 and 40 give min(5, 4, 3, 2) = 2 in metric units.
        Dim stepD As Double = 5
        Dim stepV As Double = 5
        stepV = Math.Min(stepV, Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 1))
        If P3.GeneralInfo.UnitSystem >= UnitSystemEnum.BritishFPS Then stepV = Math.Min(stepV, 1.5)
        stepV = Math.Min(stepV, DS.Staging(0).MyWall.L / 10)
        stepV = Math.Min(stepV, DS.Staging(1).MyWall.L / 20) 'This is a major change 2023-06-09

        ' stepD, the horizontal spacing, also stays within a fifth of the clear gap between the
        ' walls, and stepV is then cut to stepD. Continuing the example, a first wall at X 20 of
        ' width 1 and a second wall at X 32 leave a gap of 11, so stepD = min(2, 4, 2.2) = 2.
        stepD = stepV
        Dim DX1 As Double = Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 2)
        stepD = Math.Min(stepD, DX1)
        stepD = Math.Min(stepD, (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X - DS.Staging(0).MyWall.W) / 5) 'This is a major change 2022-07-15
        stepV = Math.Min(stepV, stepD)

        Dim iy_max As Integer = MyST.SurfaceL.GetUpperBound(0)
        ' The top row sits at the highest of both active wall tops and every point of the left
        ' stage's left and right surfaces and the right stage's right surface, so no surface point
        ' lies above the grid.
        Dim y_max As Double = Math.Max(MyST.WallTopActive, MySTR.WallTopActive)
        For i = 0 To iy_max
            y_max = Math.Max(MyST.SurfaceL(i).Y, y_max)
        Next

        For i = 0 To MyST.SurfaceR.GetUpperBound(0)
            y_max = Math.Max(MyST.SurfaceR(i).Y, y_max)
        Next

        For i = 0 To MySTR.SurfaceR.GetUpperBound(0)
            y_max = Math.Max(MySTR.SurfaceR(i).Y, y_max)
        Next


        Dim nx1W As Integer
        Dim NX2W As Integer
        Dim NXR As Integer

        GRF.Xmax = MySTR.SurfaceR(MySTR.SurfaceR.GetUpperBound(0)).X
        GRF.Xmin = MyST.SurfaceL(0).X
        ' Columns per zone come from truncating each zone width by stepD. In the example, with the
        ' left edge at 0 and Xmax 60, the widths 20, 11 and 27 give 10, 5 and 13, so nx = 10 + 1 +
        ' 5 + 13 + 1 = 30.
        nx1W = Int((DS.Staging(0).MyWall.X - GRF.Xmin) / stepD)    'NOTE: D must be an even number!!!!
        NX2W = Int((DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X - DS.Staging(0).MyWall.W) / stepD)  'NOTE: D must be an even number!!!!
        NXR = Int((GRF.Xmax - DS.Staging(1).MyWall.X - DS.Staging(1).MyWall.W) / stepD)

        Dim nx As Integer
        Dim ny As Integer

        Dim x As Double
        Dim dy As Double
        Dim y_Water As Double
        Dim z_top As Double
        Dim z_bot As Double
        Dim ySurface As Double
        Dim ySurface_L As Double
        Dim ySurface_R As Double
        Dim MyS1 As MODsoils.Soil

        'Number of nodes

        nx = nx1W + 1 + NX2W + NXR + 1 'horizontal nodes

        ' Each wall's split elevation is its active bottom, or its tip (Top minus L) when that
        ' wall is not active in stage MyN; z_top is the second wall's split elevation.
        z_bot = DS.Staging(0).S(MyN).WallBottomActive
        z_top = DS.Staging(1).S(MyN).WallBottomActive
        If DS.Staging(0).S(MyN).AnyWallIsActive = False Then z_bot = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L
        If DS.Staging(1).S(MyN).AnyWallIsActive = False Then z_top = DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L
        ' Row counts divide by stepV + 1, so vertical spacing comes out coarser than stepV.
        ' Example: y_max 10, z_bot -20 and stepV 2 give Int(30 / 3) = 10 rows above the split;
        ' with Ymin -50, another 10 fall below, so ny = 21.
        nyW = Int((y_max - z_bot) / (stepV + 1))
        ny = Int((z_bot - GRF.Ymin) / (stepV + 1))

        ny = nyW + 1 + ny 'vertical nodes
        ' nyWR is the same count for the columns governed by the second wall.
        nyWR = Int((y_max - z_top) / (stepV + 1))

        'NOTE: Define all nodal locations

        Try
            ' An allocation failure is only reported in a message box, and the routine carries on.
            ReDim Pw(nx, ny)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        ' Ny_A gets one entry per column; entries not set by the water-table pass below keep their
        ' existing value.
        ReDim Preserve Ny_A(nx)
        Pw(0, 0).X = GRF.Xmin
        Pw(0, 0).Y = y_max
        For i = 0 To nx1W
            ' Left zone: column 0 is at Xmin and column nx1W lands on the first wall's X. Rows
            ' 0..nyW run evenly from y_max down to z_bot, and rows nyW+1..ny run from just below
            ' z_bot down to Ymin, so row nyW sits exactly on the wall bottom.
            x = Pw(0, 0).X + i * (DS.Staging(0).MyWall.X - GRF.Xmin) / nx1W
            dy = (y_max - z_bot)
            For j = 0 To nyW
                Pw(i, j).X = x
                Pw(i, j).Y = y_max - dy * j / nyW
            Next
            dy = z_bot - GRF.Ymin
            y_Water = z_bot
            For j = nyW + 1 To ny
                Pw(i, j).X = x
                Pw(i, j).Y = y_Water - dy * (j - nyW) / (ny - nyW)
            Next
        Next
        ' Pins the first wall's column to the exact wall X, removing any rounding from the
        ' interpolation.
        For j = 0 To ny
            Pw(nx1W, j).X = DS.Staging(0).MyWall.X
        Next

        For i = nx1W + 1 To nx1W + 1 + NX2W
            ' Between the walls, column nx1W+1 starts at the first wall's far face (X + W) and the
            ' last column reaches the second wall's X, still split at z_bot.
            x = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W() + (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X - DS.Staging(0).MyWall.W) * (i - nx1W - 1) / NX2W
            dy = y_max - z_bot
            For j = 0 To nyW
                Pw(i, j).X = x
                Pw(i, j).Y = y_max - dy * j / nyW
            Next
            dy = z_bot - GRF.Ymin
            y_Water = z_bot
            For j = nyW + 1 To ny
                Pw(i, j).X = x
                Pw(i, j).Y = y_Water - dy * (j - nyW) / (ny - nyW)
            Next
        Next

        ' The column at the second wall's X is then rebuilt with that wall's split at z_top using
        ' nyWR, replacing the z_bot layout just written there.
        x = DS.Staging(1).MyWall.X
        dy = y_max - z_top
        For j = 0 To nyWR
            Pw(NX2W + nx1W + 1, j).X = x
            Pw(NX2W + nx1W + 1, j).Y = y_max - dy * j / nyWR
        Next
        dy = z_top - GRF.Ymin
        y_Water = z_top
        For j = nyWR + 1 To ny
            Pw(NX2W + nx1W + 1, j).X = x
            Pw(NX2W + nx1W + 1, j).Y = y_Water - dy * (j - nyWR) / (ny - nyWR)
        Next

        For i = nx1W + 1 + NX2W + 1 To nx
            ' The right zone starts at the second wall's far face and ends at Xmax, split at
            ' z_top; the divisor here equals NXR.
            x = DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W + (GRF.Xmax - DS.Staging(1).MyWall.X - DS.Staging(1).MyWall.W) * (i - nx1W - 1 - NX2W - 1) / (nx - nx1W - 1 - NX2W - 1)
            dy = y_max - z_top
            For j = 0 To nyWR
                Pw(i, j).X = x
                Pw(i, j).Y = y_max - dy * j / nyWR
            Next
            dy = z_top - GRF.Ymin
            y_Water = z_top
            For j = nyWR + 1 To ny
                Pw(i, j).X = x
                Pw(i, j).Y = y_Water - dy * (j - nyWR) / (ny - nyWR)
            Next
        Next

        Call WaterFlow_InsertBoundaryPointsAtLayers(MyB, Pw, DS.ProjectInfo)
        Call WaterFlow_InsertBoundaryPointsAtMidLayer(MyB, Pw, DS.ProjectInfo)
        Dim bry1 As Double
        Dim bry2 As Double
        Dim dy1 As Double
        Dim dy2 As Double

        ' ny is re-read from the array bound after the two insertion calls, so the loops below
        ' follow the row count Pw has now.
        ny = Pw.GetUpperBound(1)
        ' Ground-surface snap: in each column, scanning downward, the first node pair that
        ' brackets the surface has its nearer node moved onto it, and a tie moves the lower node.
        ' Example: nodes at 10 and 8 with the surface at 9.5 move the upper node to 9.5.
        For i = 0 To nx
            For j = 0 To ny - 1
                bry1 = Pw(i, j).Y 'Current node being checked
                bry2 = Pw(i, j + 1).Y 'Reset values to be "one node up"
                If Pw(i, j).X <= DS.Staging(0).MyWall.X Then
                    ySurface = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                ElseIf Pw(i, j).X > DS.Staging(0).MyWall.X And Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                    ySurface = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                ElseIf Pw(i, j).X > DS.Staging(1).MyWall.X Then
                    ySurface = Y_Surface(MyN, Pw(i, j).X, MySTR, DS.Staging(1).MyWall, P3, False)
                End If

                If bry1 >= ySurface And ySurface >= bry2 Then
                    dy1 = bry1 - ySurface
                    dy2 = ySurface - bry2
                    If dy1 < dy2 Then
                        Pw(i, j).Y = ySurface
                    Else
                        Pw(i, j + 1).Y = ySurface
                    End If
                    Exit For
                End If
            Next
        Next


        ' Repins the first wall's column after the insertions and the snapping.
        For j = 0 To ny
            Pw(nx1W, j).X = DS.Staging(0).MyWall.X
        Next

        ' Water-table pass: the level sought is the lower of the water level and the ground
        ' surface. The node put on it gets DefinedHead with H equal to the water level, so ponded
        ' water is carried as head, not as nodes. Example: ground 5 and water 7 put a node at Y 5
        ' with H 7. Ny_A(i) records that row.
        For i = 0 To nx
            For j = 0 To ny - 1
                bry1 = Pw(i, j).Y 'Current node being checked
                bry2 = Pw(i, j + 1).Y 'Reset values to be "one node up"
                If Pw(i, j).X <= DS.Staging(0).MyWall.X Then
                    ySurface = MODwater.Y_water(MyN, MyST.Water, Pw(i, j).X, DS.Staging(0).MyWall.X)
                    ySurface_L = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                ElseIf Pw(i, j).X > DS.Staging(0).MyWall.X And Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                    ySurface = MODwater.Y_water(MyN, MyST.Water, Pw(i, j).X, DS.Staging(0).MyWall.X)
                    ySurface_L = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                ElseIf Pw(i, j).X > DS.Staging(1).MyWall.X Then
                    ySurface = MODwater.Y_water(MyN, MySTR.Water, Pw(i, j).X, DS.Staging(1).MyWall.X)
                    ySurface_L = Y_Surface(MyN, Pw(i, j).X, MySTR, DS.Staging(1).MyWall, P3, False)
                End If
                ySurface_R = ySurface
                ySurface = Math.Min(ySurface, ySurface_L)
                If bry1 >= ySurface And ySurface >= bry2 Then
                    dy1 = bry1 - ySurface 'dy1: vertical distance to the water surface
                    dy2 = ySurface - bry2 'dy2: vertical distance to "one node up"
                    If j > 0 Then
                        ' When the upper node already sits exactly on the ground from the snap and
                        ' the water is below it, the lower node is moved to the water level
                        ' instead, keeping the surface node in place.
                        If bry1 = ySurface_L And ySurface_R < bry1 Then
                            'Set Elevation and mark point as known
                            Pw(i, j + 1).Y = ySurface_R
                            Pw(i, j + 1).DefinedHead = True
                            Pw(i, j + 1).H = ySurface_R
                            Ny_A(i) = j + 1
                            Exit For
                        ElseIf dy1 < dy2 Then
                            Pw(i, j).Y = ySurface
                            Pw(i, j).DefinedHead = True
                            Pw(i, j).H = ySurface_R
                            Ny_A(i) = j
                            Exit For
                        Else
                            Pw(i, j + 1).Y = ySurface
                            Pw(i, j + 1).DefinedHead = True
                            Pw(i, j + 1).H = ySurface_R
                            Ny_A(i) = j + 1
                            Exit For
                        End If
                    Else
                        If bry1 = ySurface_L And ySurface_R < bry1 Then
                            'Set Elevation and mark point as known
                            Pw(i, j + 1).Y = ySurface_R
                            Pw(i, j + 1).DefinedHead = True
                            Pw(i, j + 1).H = ySurface_R
                            Ny_A(i) = j + 1
                            Exit For
                        End If

                        ' In the top pair, a lower node within about 0.0005 of the level takes the
                        ' water level; otherwise the top node is set to the ground surface and
                        ' receives the water-level head.
                        If System.Math.Round(dy2, 3) = 0 Then
                            Pw(i, j + 1).Y = ySurface_R
                            Pw(i, j + 1).DefinedHead = True
                            Pw(i, j + 1).H = ySurface_R
                            Ny_A(i) = j + 1
                            Exit For
                        Else
                            Pw(i, j).Y = ySurface_L
                            Pw(i, j).DefinedHead = True
                            Pw(i, j).H = ySurface_R
                            Ny_A(i) = j
                            Exit For
                        End If

                    End If
                End If
            Next
        Next

        ' Row indices have shifted through insertions and snapping, so the wall-bottom rows are
        ' found again by matching z_bot, and z_top below, to three decimals; if no row matches,
        ' the earlier count stays.
        For j = 0 To ny
            If System.Math.Round(Pw(nx1W, j).Y, 3) = System.Math.Round(z_bot, 3) Then
                nyW = j
                Exit For
            End If
        Next

        nxW1R = nx1W + 1 + NX2W
        For j = 0 To ny
            If System.Math.Round(Pw(nxW1R, j).Y, 3) = System.Math.Round(z_top, 3) Then
                nyWR = j
                Exit For
            End If
        Next


        ' Soil properties go only to nodes at or below the ground surface: kx takes the soil's Kx,
        ' ky its Kz and nPoisson its v. Nodes above the surface keep their earlier values.
        If UseCustomLineMode = False Then
            For i = 0 To nx
                For j = 0 To ny
                    If Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                        ySurface = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                    Else
                        ySurface = Y_Surface(MyN, Pw(i, j).X, MySTR, DS.Staging(1).MyWall, P3, False)
                    End If

                    If Pw(i, j).Y <= ySurface Then
                        If Pw(i, j).X <= DS.Staging(0).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB, DS.Staging(0).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        ElseIf Pw(i, j).X > DS.Staging(0).MyWall.X And Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB, DS.Staging(0).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        ElseIf Pw(i, j).X > DS.Staging(1).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MySTR, MyB, DS.Staging(1).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        End If

                        Pw(i, j).SoilType = MyS1.SoilType
                        Pw(i, j).kx = MyS1.Kx
                        Pw(i, j).ky = MyS1.Kz
                        Pw(i, j).nPoisson = MyS1.v
                    End If
                Next
            Next
        Else
            ' Custom layer-line mode regenerates a boring at each column's X into MyB2, seeded
            ' from MyB, and reads soils from that boring.
            Dim MyB2 As New MOD_BoringClass.Boring(False, False)
            MyB.CopyTo(MyB2, False, False)
            For i = 0 To nx

                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Pw(i, 0).X, DS, MyB2, MySoils, P3)
                For j = 0 To ny

                    If Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                        ySurface = Y_Surface(MyN, Pw(i, j).X, MyST, DS.Staging(0).MyWall, P3, False)
                    Else
                        ySurface = Y_Surface(MyN, Pw(i, j).X, MySTR, DS.Staging(1).MyWall, P3, False)
                    End If

                    If Pw(i, j).Y <= ySurface Then
                        If Pw(i, j).X <= DS.Staging(0).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB2, DS.Staging(0).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        ElseIf Pw(i, j).X > DS.Staging(0).MyWall.X And Pw(i, j).X <= DS.Staging(1).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB2, DS.Staging(0).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        ElseIf Pw(i, j).X > DS.Staging(1).MyWall.X Then
                            MyS1 = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MySTR, MyB2, DS.Staging(1).MyWall, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                        End If

                        Pw(i, j).SoilType = MyS1.SoilType
                        Pw(i, j).kx = MyS1.Kx
                        Pw(i, j).ky = MyS1.Kz
                        Pw(i, j).nPoisson = MyS1.v
                    End If
                Next
            Next

        End If
        ' Rows from each column's water-table row downward are active and below the water table;
        ' rows above it are inactive.
        For i = 0 To nx
            For j = 0 To ny
                If j >= Ny_A(i) Then
                    Pw(i, j).IsActive = True
                    Pw(i, j).IsAboveGWT = False
                Else
                    Pw(i, j).IsActive = False
                    Pw(i, j).IsAboveGWT = True
                End If
            Next
        Next
        ' nxW1 and nxW2 are the first wall's face columns; nxW1R is the column at the second
        ' wall's X and nxW2R the next one, at that wall's far face. NX2W is reused here to hold
        ' nxW2.
        nxW1R = nx1W + 1 + NX2W
        nxW2R = nxW1R + 1
        NX2W = nx1W + 1
        nxW1 = nx1W
        nxW2 = NX2W
        ' If the top node of the first wall's column is not exactly at the wall X, the first
        ' column whose top node is takes nxW1, with nxW2 next to it.
        If Pw(nx1W, 0).X <> DS.Staging(0).MyWall.X Then
            For i = 0 To Pw.GetUpperBound(0)
                If Pw(i, 0).X = DS.Staging(0).MyWall.X Then
                    nxW1 = i
                    NX2W = nxW1 + 1
                    Exit For
                End If
            Next
        End If

        If Pw(nxW1R, 0).X <> DS.Staging(1).MyWall.X Then
            For i = 0 To Pw.GetUpperBound(0)
                If Pw(i, 0).X = DS.Staging(0).MyWall.X Then
                    nxW1R = i
                    nxW2R = i + 1
                    Exit For
                End If
            Next
        End If
        Exit Sub
    End Sub

End Module
