' Builds a structured groundwater-flow grid around a wall whose faces lean by BetaWall degrees,
' then assigns its boundary conditions. Set_GroundWaterGrid_InclinedWall fills Pw column by column
' and bends the columns beside the wall to follow its faces. It then snaps rows to the ground
' surface and the water table and assigns soil permeabilities. It returns the wall column indices
' nxW1 and nxW2, the wall-bottom row nyW and the water-table row of each column in Ny_A.
' Set_DefaultFlowBoundaries takes that same grid and those indices to mark fixed-head and
' closed-flow nodes on the outer edges, the bottom and the wall faces. When flow through the wall
' is allowed, it hands off to Set_PermeableWallNodes.
Partial Module MODwater

    ''' <summary>
    ''' Pw is reallocated here, so any earlier contents are lost. Columns 0 to NxLeft run from
    ''' GRF.Xmin to the wall front face. The remaining columns run from the back face (MyW.X plus
    ''' MyW.W() plus the pile offset) to GRF.Xmax. Rows run from ySmax, the highest of the wall top
    ''' and every left or right surface vertex, down to the wall bottom in nyW steps, then on down
    ''' to GRF.Ymin.
    ''' </summary>
    Sub Set_GroundWaterGrid_InclinedWall(ByVal MyN As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef MyST As MOD_StageClass.Stage, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef GWT As MODwater.GroundWaterStageData,
                             ByRef GRF As MODgraphs.GraphSetting,
                             ByRef Ny_A() As Integer, ByRef nxW1 As Integer, ByRef nxW2 As Integer, ByRef nyW As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                             ByRef DS As MOD_DesignSection.DesignSection, ByRef Windex As Integer, ByVal MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean, ByRef Wsec As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim Nx, Ny, nyw1, nyw2 As Integer
        Dim DX, DY, DYw, DYww, yH, Xw1, Xw2, Yexc, x, y, XZmin, Yi, MyBetaWall, ywi, ywf, YZmin, DXW As Double
        Dim ySmin, ySmax, yMin0, yMaxExcav, yMaxWalls, xSmax As Double
        Dim MySoil As MODsoils.Soil
        Dim DxWall As Double = Wsec.GetPileOffsetBasedOnWallType()


        ' These 5.0 defaults are tightened below: the step becomes at most one twentieth of the
        ' wall height and at most one fifth of the distance from the first left surface vertex to
        ' the wall.
        DXW = 5.0#
        DX = 5.0#
        DY = 5.0#
        DYw = DY
        DYww = DY
        Dim yWall_ref, yWall_min As Double

        ' Windex picks which staging set supplies the active wall top and bottom. Any other value
        ' leaves both at 0, so DeltaY is 0 and the geometric fallback below is taken.
        If Windex = 0 Then
            yWall_ref = DS.Staging(0).S(MyN).WallTopActive
            yWall_min = DS.Staging(0).S(MyN).WallBottomActive
        ElseIf Windex = 1 Then
            yWall_ref = DS.Staging(1).S(MyN).WallTopActive
            yWall_min = DS.Staging(1).S(MyN).WallBottomActive
        End If
        Dim DeltaY As Double = yWall_ref - yWall_min
        'If the project is using an initial wall with no height, the the height is inferred from the geometry
        If DeltaY = 0 Then
            yWall_ref = DS.Staging(0).MyWall.Top
            yWall_min = yWall_ref - DS.Staging(0).MyWall.L
            DeltaY = DS.Staging(0).MyWall.L
        End If


        ' Example: a 10 m wall gives DYw = Min(5, 0.5) = 0.5. A wall 20 m right of the first left
        ' surface vertex gives DXW = 4, so DX stays 0.5. The zero guard keeps the step positive
        ' when the fallback length is also zero.
        DYw = System.Math.Min(DYw, DeltaY / 20)
        If DYw = 0 Then DYw = 1
        DX = DYw
        DXW = (MyW.X - MyST.SurfaceL(0).X) / 5
        DXW = Math.Round(DXW, 2)
        DX = System.Math.Min(DX, DXW)
        DYw = System.Math.Min(DYw, DX)
        ' xSl is the last left-surface vertex and xSr the first right-surface vertex, both rounded
        ' to 3 decimals. Nodes at or left of xSl, or at or right of xSr, lie outside the gap
        ' between the two surfaces and are snapped to the ground surface later.
        Dim xSl As Double = System.Math.Round(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X, 3)
        Dim xSr As Double = System.Math.Round(MyST.SurfaceR(0).X, 3)
        Dim NxLeft, NxRight As Integer
        'Find maximum elevation
        Dim upbound As Integer = MyST.SurfaceL.GetUpperBound(0)
        Dim i As Integer
        ' ySmax starts at the wall top, so the grid reaches at least that high even when every
        ' surface vertex is lower.
        ySmax = yWall_ref
        For i = 0 To upbound
            ySmax = System.Math.Max(MyST.SurfaceL(i).Y, ySmax)
        Next i
        upbound = MyST.SurfaceR.GetUpperBound(0)
        For i = 0 To upbound
            ySmax = System.Math.Max(MyST.SurfaceR(i).Y, ySmax)
        Next i

        ' Column counts use DX + 1 as the nominal spacing. For example, a wall at X = 20 with
        ' GRF.Xmin = 0 and DX = 0.5 gives NxLeft = Int(20 / 1.5) = 13. The right count is measured
        ' from the back face, not from MyW.X.
        NxLeft = Int((MyW.X - GRF.Xmin) / (DX + 1.0#))
        DXw = (MyW.X - GRF.Xmin) / NxLeft
        NxRight = Int((GRF.Xmax - MyW.X - (MyW.W() + DxWall)) / (DX + 1.0#))
        DXw = (GRF.Xmax - MyW.X - (MyW.W() + DxWall)) / NxRight

        ' Column NxLeft+1 sits on the back face, so Nx is the last column index rather than a
        ' count.
        Nx = NxLeft + 1 + NxRight

        ' Example: ySmax = 10 with the wall bottom at 0 and DYw = 0.5 gives nyW = Int(10 / 1.5) =
        ' 6. Rows below are counted the same way down to GRF.Ymin, so row nyW lies exactly on the
        ' wall bottom.
        nyW = Int((ySmax - (yWall_ref - DeltaY)) / (DYw + 1))
        DYWw = (ySmax - (yWall_ref - DeltaY)) / nyW
        ny = Int((yWall_ref - DeltaY - GRF.Ymin) / (DYw + 1))
        DYww = (yWall_ref - DeltaY - GRF.Ymin) / ny
        ny = nyW + 1 + ny
        ' A failed allocation is only reported in a message box, and execution then carries on.
        Try
            ReDim Pw(Nx, Ny)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        ReDim Preserve Ny_A(Nx)
        ' Pw(0,0).X anchors the left edge, and every left column is placed relative to it.
        Pw(0, 0).X = GRF.Xmin
        Pw(0, 0).Y = ySmax
        ' MyBetaWall is the tangent of the inclination, so the face at elevation y lies at MyW.X +
        ' (MyW.Top - y) * MyBetaWall. For example, a 10 degree lean moves the face about 0.176 to
        ' the right for each unit below the top.
        MyBetaWall = System.Math.Tan(MyW.BetaWall * System.Math.PI / 180.0#)

        Dim j As Integer
        Dim xwf As Double
        ' Above the wall bottom, each node is placed proportionally between GRF.Xmin and the
        ' inclined front face at that node's own elevation, so column NxLeft lies on the face.
        ' Below the bottom, each column keeps the x it had at row nyW and so runs vertically.
        For i = 0 To NxLeft
            XZmin = Pw(0, 0).X + (MyW.X - GRF.Xmin) * i / NxLeft   '  x min at the elevation zero
            Yi = ySmax - yWall_ref + DeltaY
            'First segment from top
            For j = 0 To nyW
                Pw(i, j).Y = ySmax - Yi * j / nyW
                XZmin = Pw(0, 0).X + (MyW.X + (MyW.Top - Pw(i, j).Y) * MyBetaWall - GRF.Xmin) * i / NxLeft  '  x min at the elevation zero
                Pw(i, j).X = XZmin
            Next
            'Second segment
            Yi = (yWall_ref - DeltaY) - GRF.Ymin
            YZmin = yWall_ref - DeltaY
            For j = nyW + 1 To ny Step 1
                Pw(i, j).X = XZmin
                Pw(i, j).Y = YZmin - Yi * (j - nyW) / (ny - nyW)
            Next j
        Next i

        'up-stream wall
        For i = NxLeft + 1 To Nx Step 1
            ' The right columns mirror the left ones. At each elevation, nodes are spread from the
            ' inclined back face to GRF.Xmax, with column NxLeft+1 on the face. Below the wall
            ' bottom, each column keeps its row-nyW x.
            Xw1 = MyW.X + (MyW.W() + DxWall) + ((GRF.Xmax - MyW.X - (MyW.W() + DxWall)) * (i - NxLeft - 1)) / (Nx - NxLeft - 1)
            Yi = ySmax - yWall_ref + DeltaY
            For j = 0 To nyW
                Pw(i, j).Y = ySmax - Yi * j / nyW
                Xw1 = MyW.X + (MyW.W() + DxWall) + (MyW.Top - Pw(i, j).Y) * MyBetaWall + (((GRF.Xmax - (MyW.X + (MyW.W() + DxWall) + (MyW.Top - Pw(i, j).Y) * MyBetaWall)) * (i - NxLeft - 1)) / (Nx - NxLeft - 1))
                Pw(i, j).X = Xw1
            Next j
            Yi = (yWall_ref - DeltaY) - GRF.Ymin
            YZmin = yWall_ref - DeltaY
            For j = nyW + 1 To ny Step 1

                Pw(i, j).X = Xw1
                Pw(i, j).Y = YZmin - Yi * (j - nyW) / (ny - nyW)
            Next j
        Next i



        'Insert vertex in the flow domain for each soil type boundary, and set LayerCode and LayerBottomELevation
        WaterFlow_InsertBoundaryPointsAtLayers(MyB, Pw, DS.ProjectInfo)

        ' Bounds are re-read after the insertion calls so that the loops below match the current
        ' size of Pw.
        ny = Pw.GetUpperBound(1)

        'Insert vertexes of the custom water surface
        If MyST.Water.UseCustomSurface Then
            InsertPointsForCustomWaterSurface(Pw, MyST.Water.CustomSurface, DS, MyN)
        End If
        ny = Pw.GetUpperBound(1)
        Nx = Pw.GetUpperBound(0)

        'Optimize the node layout
        Dim xS As Double
        Dim ysw, ysExc As Double

        ' Outside the gap between xSl and xSr, find the first pair of consecutive rows that
        ' brackets the ground surface and move the nearer one onto it. Example: y = 10, next row
        ' 9, surface 9.3 gives 0.7 against 0.3, so the lower row moves to 9.3. Columns inside the
        ' gap are left unchanged.
        For i = 0 To Nx
            For j = 0 To ny - 1
                If (System.Math.Round(Pw(i, j).X, 3) <= xSl Or System.Math.Round(Pw(i, j).X, 3) >= xSr) Then
                    y = Pw(i, j).Y
                    yH = Pw(i, j + 1).Y
                    ySmin = Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False)
                    If (y >= ySmin And ySmin >= yH) Then 'OSS
                        If (y - ySmin < ySmin - yH) Then
                            Pw(i, j).Y = ySmin
                            Exit For
                        Else
                            Pw(i, j + 1).Y = ySmin
                            Exit For
                        End If
                    End If
                End If
            Next j
        Next i


        For j = 0 To ny Step 1
            ' nyW is re-found as the first row of the front-face column whose elevation equals the
            ' wall bottom to 3 decimals, because that row's index may have changed since the grid
            ' was built. If no row matches, nyW keeps its earlier value.
            If (System.Math.Round(Pw(NxLeft, j).Y, 3) = System.Math.Round(yWall_min, 3)) Then
                nyW = j
                Exit For
            End If
        Next

        ' Ny_A is kept with ReDim Preserve. A column whose water level is never bracketed below
        ' therefore keeps its previous entry (zero for new entries) and stays fully active.
        ReDim Preserve Ny_A(Nx)
        For i = 0 To Nx
            For j = 0 To Ny - 1
                Xw1 = MyW.X + (MyW.Top - Pw(i, j).Y) * MyBetaWall
                y = Pw(i, j).Y
                yH = Pw(i, j + 1).Y
                ' The water elevation is capped by the ground surface. The surface is sampled at x
                ' clipped to at most xSl in front of the face and to at least xSr behind it. The
                ' uncapped level yMin0 is still stored as the node head H.
                ySmin = Y_water(MyN, MyST.Water, Pw(i, j).X, Xw1)
                yMin0 = ySmin
                Xw1 = MyW.X + (MyW.Top - Pw(i, j).Y) * MyBetaWall
                If (Pw(i, j).X <= Xw1) Then
                    ySmin = System.Math.Min(ySmin, Y_Surface(MyN, System.Math.Min(Pw(i, j).X, xSl), MyST, MyW, P3, False))
                Else
                    ySmin = System.Math.Min(ySmin, Y_Surface(MyN, System.Math.Max(Pw(i, j).X, xSr), MyST, MyW, P3, False))
                End If
                ' The same nearest-row rule as the surface snap picks the water-table node, which
                ' gets a defined head, and Ny_A(i) records its row. In the two wall columns the
                ' moved node is also shifted sideways so it stays on the inclined face at its new
                ' elevation.
                If (y >= ySmin And ySmin >= yH) Then 'OSS
                    If (y - ySmin < ySmin - yH) Then
                        ysw = j
                    Else
                        ysw = j + 1
                    End If
                    Pw(i, ysw).Y = ySmin
                    Pw(i, ysw).DefinedHead = True
                    Pw(i, ysw).H = yMin0
                    Ny_A(i) = ysw
                    If i = NxLeft Then
                        Pw(i, ysw).X = MyW.X + (MyW.Top - Pw(i, ysw).Y) * MyBetaWall
                    End If
                    If i = NxLeft + 1 Then
                        Pw(i, ysw).X = MyW.X + (MyW.W() + DxWall) + (MyW.Top - Pw(i, ysw).Y) * MyBetaWall
                    End If
                    Exit For

                End If

            Next j
        Next i

        'Set minimum layer thickness for fluid elements
        For i = 0 To Nx
            ' If the two bottom rows coincide, the upper one moves halfway toward the row above
            ' it. Example: -20, -20 with -18 above become -20, -19, -18, so no element has zero
            ' thickness.
            If Pw(i, ny).Y = Pw(i, ny - 1).Y Then
                Pw(i, ny - 1).Y = 0.5 * (Pw(i, ny).Y + Pw(i, ny - 2).Y)
            End If
        Next i
        'set the soil types
        If Not (DS.UseCustomLineMode) Then
            For i = 0 To Nx
                For j = 0 To ny
                    ySmin = Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False)
                    If Pw(i, j).Y <= ySmin Then
                        MySoil = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False,
                            P3.Slabs, P3, 0.0)
                        Pw(i, j).SoilType = MySoil.SoilType
                        Pw(i, j).kx = MySoil.Kx
                        ' Vertical permeability ky is taken from the soil's Kz.
                        Pw(i, j).ky = MySoil.Kz
                        Pw(i, j).nPoisson = MySoil.v
                    End If
                Next
            Next
        Else
            'custom mode
            Dim TempB As New MOD_BoringClass.Boring(False, False)
            MyB.CopyTo(TempB, False, False)
            For i = 0 To Nx

                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, Pw(i, 0).X, DS, TempB, MySoils, P3)

                For j = 0 To ny
                    ySmin = Y_Surface(MyN, Pw(i, j).X, MyST, MyW, P3, False)
                    If Pw(i, j).Y <= ySmin Then
                        MySoil = SoilAt_XYZ(MyN, Pw(i, j).X, Pw(i, j).Y, MyST, TempB, MyW, MySoils, tempUserCode, False, DS, False, False, False,
                            P3.Slabs, P3, 0.0)
                        Pw(i, j).SoilType = MySoil.SoilType
                        Pw(i, j).kx = MySoil.Kx
                        Pw(i, j).ky = MySoil.Kz
                        Pw(i, j).nPoisson = MySoil.v

                    End If
                Next
            Next

        End If

        ' Nodes above their column's water-table row Ny_A(i) are marked inactive; the row itself
        ' and everything below it stay active.
        For i = 0 To Nx
            For j = 0 To Ny
                If j < Ny_A(i) Then
                    Pw(i, j).IsActive = False
                Else
                    Pw(i, j).IsActive = True
                End If
            Next
        Next
        ' xSmax is the front-face x at the top-row elevation of column NxLeft. If that column's
        ' top node is off the face, the column whose top node matches xSmax is used instead. If
        ' none matches, NxLeft is unchanged.
        xSmax = MyW.X + (MyW.Top - Pw(NxLeft, 0).Y) * MyBetaWall
        'Controllo che il punto xSmax appartenga alla retta y0; in caso negativo, trovo il punto x della griglia sulla retta
        'passante per xSmax e parallela all'asse y
        If Math.Round(Pw(NxLeft, 0).X, 3) <> Math.Round(xSmax, 3) Then
            For i = 0 To Pw.GetUpperBound(0)
                If System.Math.Round(Pw(i, 0).X, 3) = System.Math.Round(xSmax, 3) Then
                    NxLeft = i
                    Exit For
                End If
            Next
        End If
        ' The wall columns returned are the front-face column and the column directly after it.
        NxRight = NxLeft + 1
        nxW1 = NxLeft
        nxW2 = NxRight
    End Sub

    ''' <summary>
    ''' Without a custom surface, the upstream and downstream levels are GWT.Z and GWT.Zexc. With
    ''' one, they are read from the surface at the wall columns and again at the grid edges. The
    ''' higher side's outer column is fixed-head. The lower side is fixed-head only with
    ''' GWT.ConstantHead; otherwise it is closed, with its level as the starting head.
    ''' </summary>
    Sub Set_DefaultFlowBoundaries(MyN As Integer, ByRef MyW As MOD_WallResults.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, nxW1 As Integer, nxW2 As Integer, nyW As Integer, ByRef LeftWallIsActiveB As Boolean, ByRef GW As GroundWater)
        Dim i, j As Integer
        Dim xw As Double = MyW.RES.x
        Dim Nx As Integer = PW.GetUpperBound(0)
        Dim Ny As Integer = PW.GetUpperBound(1)
        Dim ELup, ELdown As Double
        If Not (GWT.UseCustomSurface) Then

            ELup = GWT.Z
            ELdown = GWT.Zexc
            ' Wall nodes from row 1 to nyW-1 are closed on both faces. nxW1 starts from the
            ' upstream level and nxW2 from the downstream level, and Set_StandardGWTboundary
            ' supplies the boundary codes.
            If LeftWallIsActiveB = True Then
                For i = 1 To nyW - 1
                    PW(nxW1, i).ClosedFlow = True
                    PW(nxW1, i).DefinedHead = False
                    PW(nxW1, i).H = ELup
                    PW(nxW1, i).Ho = ELup
                    Set_StandardGWTboundary(PW, nxW1, i, 4)
                    PW(nxW2, i).ClosedFlow = True
                    PW(nxW2, i).DefinedHead = False
                    PW(nxW2, i).H = ELdown
                    PW(nxW2, i).Ho = ELdown
                    Set_StandardGWTboundary(PW, nxW2, i, 2)
                Next i

                ' After the loop, i equals nyW (for nyW of at least 1), so these calls set the
                ' wall-bottom nodes of both columns with their own codes.
                PW(nxW1, nyW).ClosedFlow = True
                PW(nxW1, nyW).DefinedHead = False
                PW(nxW1, nyW).H = ELup
                PW(nxW1, nyW).Ho = ELup
                Set_StandardGWTboundary(PW, nxW1, i, 7)
                PW(nxW2, i).ClosedFlow = True
                PW(nxW2, i).DefinedHead = False
                PW(nxW2, i).H = ELdown
                PW(nxW2, i).Ho = ELdown
                Set_StandardGWTboundary(PW, nxW2, i, 8)
            End If
            ' When upstream is higher, the whole left edge, row 0 included, is a fixed-head
            ' boundary.
            If ELup >= ELdown Then
                For i = 0 To Ny
                    PW(0, i).DefinedHead = True
                    PW(0, i).ClosedFlow = False
                    PW(0, i).Ho = ELup
                    PW(0, i).H = ELup

                Next i
                ' Without constant head, the right edge is closed and starts at the downstream
                ' level, with the bottom corner taking its own code. With constant head, rows 1 to
                ' Ny are fixed at that level and row 0 is not set here.
                If Not (GWT.ConstantHead) Then
                    For i = 1 To Ny - 1
                        PW(Nx, i).ClosedFlow = True
                        PW(Nx, i).DefinedHead = False
                        PW(Nx, i).Ho = ELdown
                        PW(Nx, i).H = ELdown
                        Set_StandardGWTboundary(PW, Nx, i, 4)
                    Next

                    PW(Nx, Ny).ClosedFlow = True
                    PW(Nx, Ny).DefinedHead = False
                    PW(Nx, Ny).Ho = ELdown
                    PW(Nx, Ny).H = ELdown
                    Set_StandardGWTboundary(PW, Nx, Ny, 6)
                Else
                    For i = 1 To Ny
                        PW(Nx, i).ClosedFlow = False
                        PW(Nx, i).DefinedHead = True
                        PW(Nx, i).Ho = ELdown
                        PW(Nx, i).H = ELdown
                    Next

                End If

                ' Interior bottom nodes are closed. Their starting head is the downstream level
                ' right of MyW.RES.x and the upstream level elsewhere.
                For i = 1 To Nx - 1
                    PW(i, Ny).ClosedFlow = True
                    PW(i, Ny).DefinedHead = False

                    If PW(i, Ny).X > MyW.RES.x Then
                        PW(i, Ny).Ho = ELdown
                        PW(i, Ny).H = ELdown

                    Else
                        PW(i, Ny).Ho = ELup
                        PW(i, Ny).H = ELup

                    End If

                    Set_StandardGWTboundary(PW, i, Ny, 1)


                Next i
            Else
                ' When downstream is higher the roles flip. The left edge is closed unless
                ' GWT.ConstantHead is set, and the whole right edge is fixed at the downstream
                ' level.
                If Not (GWT.ConstantHead) Then
                    For i = 1 To Ny - 1
                        PW(0, i).DefinedHead = False
                        PW(0, i).ClosedFlow = True
                        PW(0, i).Ho = ELup
                        PW(0, i).H = ELup
                        Set_StandardGWTboundary(PW, 0, i, 2)
                    Next

                    PW(0, Ny).ClosedFlow = True
                    PW(0, Ny).DefinedHead = False
                    PW(0, Ny).Ho = ELup
                    PW(0, Ny).H = ELup
                    Set_StandardGWTboundary(PW, 0, Ny, 5)
                Else
                    For i = 1 To Ny
                        PW(0, i).DefinedHead = True
                        PW(0, i).ClosedFlow = False
                        PW(0, i).Ho = ELup
                        PW(0, i).H = ELup
                    Next
                End If


                For i = 0 To Ny
                    PW(Nx, i).ClosedFlow = False
                    PW(Nx, i).DefinedHead = True
                    PW(Nx, i).Ho = ELdown
                    PW(Nx, i).H = ELdown
                Next

                For i = 1 To Nx - 1
                    PW(i, Ny).ClosedFlow = True
                    PW(i, Ny).DefinedHead = False

                    If PW(i, Ny).X > MyW.RES.x Then
                        PW(i, Ny).Ho = ELdown
                        PW(i, Ny).H = ELdown

                    Else

                        PW(i, Ny).Ho = ELup
                        PW(i, Ny).H = ELup
                    End If
                    Set_StandardGWTboundary(PW, i, Ny, 1)


                Next i
                ' Left-edge nodes lying exactly at the upstream level are fixed at it, even when
                ' the rest of that edge is closed.
                For j = 0 To Ny Step 1
                    If (PW(0, j).Y = ELup) Then
                        PW(0, j).DefinedHead = True
                        PW(0, j).H = ELup
                        PW(0, j).Ho = ELup
                    End If
                Next
            End If

        Else ' custom water surface
            ' With a custom surface, the wall levels are read at the top node of each wall column.
            ' They are replaced further down by the levels at the two outer columns.
            ELup = GWT.CustomSurface.Y_Surface(PW(nxW1, 0).X)
            ELdown = GWT.CustomSurface.Y_Surface(PW(nxW2, 0).X)
            If LeftWallIsActiveB = True Then
                For i = 1 To nyW - 1
                    PW(nxW1, i).ClosedFlow = True
                    PW(nxW1, i).DefinedHead = False
                    PW(nxW1, i).H = ELup
                    PW(nxW1, i).Ho = ELup
                    Set_StandardGWTboundary(PW, nxW1, i, 4)
                    PW(nxW2, i).ClosedFlow = True
                    PW(nxW2, i).DefinedHead = False
                    PW(nxW2, i).H = ELdown
                    PW(nxW2, i).Ho = ELdown
                    Set_StandardGWTboundary(PW, nxW2, i, 2)
                Next i

                PW(nxW1, nyW).ClosedFlow = True
                PW(nxW1, nyW).DefinedHead = False
                PW(nxW1, nyW).H = ELup
                PW(nxW1, nyW).Ho = ELup
                Set_StandardGWTboundary(PW, nxW1, i, 7)
                PW(nxW2, i).ClosedFlow = True
                PW(nxW2, i).DefinedHead = False
                PW(nxW2, i).H = ELdown
                PW(nxW2, i).Ho = ELdown
                Set_StandardGWTboundary(PW, nxW2, i, 8)
            End If

            ' Because ELup and ELdown are overwritten here with edge values, the permeable-wall
            ' step at the end reads the wall-column levels again.
            ELup = GWT.CustomSurface.Y_Surface(PW(0, 0).X)
            ELdown = GWT.CustomSurface.Y_Surface(PW(Nx, 0).X)


            If ELup >= ELdown Then
                For i = 0 To Ny
                    PW(0, i).DefinedHead = True
                    PW(0, i).ClosedFlow = False
                    PW(0, i).Ho = ELup
                    PW(0, i).H = ELup

                Next i
                If Not (GWT.ConstantHead) Then
                    For i = 1 To Ny - 1
                        PW(Nx, i).ClosedFlow = True
                        PW(Nx, i).DefinedHead = False
                        PW(Nx, i).Ho = ELdown
                        PW(Nx, i).H = ELdown
                        Set_StandardGWTboundary(PW, Nx, i, 4)
                    Next

                    PW(Nx, Ny).ClosedFlow = True
                    PW(Nx, Ny).DefinedHead = False
                    PW(Nx, Ny).Ho = ELdown
                    PW(Nx, Ny).H = ELdown
                    Set_StandardGWTboundary(PW, Nx, Ny, 6)
                Else
                    For i = 1 To Ny
                        PW(Nx, i).ClosedFlow = False
                        PW(Nx, i).DefinedHead = True
                        PW(Nx, i).Ho = ELdown
                        PW(Nx, i).H = ELdown
                    Next

                End If

                For i = 1 To Nx - 1
                    PW(i, Ny).ClosedFlow = True
                    PW(i, Ny).DefinedHead = False

                    If PW(i, Ny).X > MyW.RES.x Then
                        PW(i, Ny).Ho = ELdown
                        PW(i, Ny).H = ELdown

                    Else
                        PW(i, Ny).Ho = ELup
                        PW(i, Ny).H = ELup

                    End If

                    Set_StandardGWTboundary(PW, i, Ny, 1)
                Next i
            Else
                If Not (GWT.ConstantHead) Then
                    For i = 1 To Ny - 1
                        PW(0, i).DefinedHead = False
                        PW(0, i).ClosedFlow = True
                        PW(0, i).Ho = ELup
                        PW(0, i).H = ELup
                        Set_StandardGWTboundary(PW, 0, i, 2)
                    Next

                    PW(0, Ny).ClosedFlow = True
                    PW(0, Ny).DefinedHead = False
                    PW(0, Ny).Ho = ELup
                    PW(0, Ny).H = ELup
                    Set_StandardGWTboundary(PW, 0, Ny, 5)
                Else
                    For i = 1 To Ny
                        PW(0, i).DefinedHead = True
                        PW(0, i).ClosedFlow = False
                        PW(0, i).Ho = ELup
                        PW(0, i).H = ELup
                    Next
                End If


                For i = 0 To Ny
                    PW(Nx, i).ClosedFlow = False
                    PW(Nx, i).DefinedHead = True
                    PW(Nx, i).Ho = ELdown
                    PW(Nx, i).H = ELdown
                Next

                For i = 1 To Nx - 1
                    PW(i, Ny).ClosedFlow = True
                    PW(i, Ny).DefinedHead = False

                    If PW(i, Ny).X > MyW.RES.x Then
                        PW(i, Ny).Ho = ELdown
                        PW(i, Ny).H = ELdown

                    Else

                        PW(i, Ny).Ho = ELup
                        PW(i, Ny).H = ELup
                    End If
                    Set_StandardGWTboundary(PW, i, Ny, 1)


                Next i
                For j = 0 To Ny Step 1
                    If (PW(0, j).Y = ELup) Then
                        PW(0, j).DefinedHead = True
                        PW(0, j).H = ELup
                        PW(0, j).Ho = ELup
                    End If
                Next
            End If
        End If

        ' When flow through the wall is allowed, rows 1 to nyW of both wall columns are redone by
        ' Set_PermeableWallNodes. It uses GWT.Z and GWT.Zexc, or the custom-surface levels at the
        ' wall columns.
        If GW.AllowFlowThroughWall Then
            If GWT.UseCustomSurface Then
                ELup = GWT.CustomSurface.Y_Surface(PW(nxW1, 0).X)
                ELdown = GWT.CustomSurface.Y_Surface(PW(nxW2, 0).X)

            End If
            Set_PermeableWallNodes(PW, ELup, ELdown, nyW, nxW1, nxW2)
        End If

    End Sub

    ''' <summary>
    ''' Opens rows 1 to nyW of both wall columns to flow. Nodes at or above the lower of the two
    ''' levels get a fixed head equal to their own side's level; nodes below get only a starting
    ''' head and code 0. Example: ELwl = 10 and ELwr = 6 give ELinf = 6. A node at y = 8 is then
    ''' fixed at 10 on the left and 6 on the right, while a node at y = 4 is free on both sides.
    ''' </summary>
    Sub Set_PermeableWallNodes(ByRef PW(,) As GroundWaterPoint, ByRef ELwl As Double, ByRef ELwr As Double, ByRef nyW As Integer, ByRef nxW1 As Integer, ByRef nxW2 As Integer)
        Dim j As Integer
        Dim ELinf As Double = System.Math.Min(ELwl, ELwr)

        'Left side (saturated soil side)
        For j = 1 To nyW
            PW(nxW1, j).ClosedFlow = False
            PW(nxW1, j).DefinedHead = False
            PW(nxW1, j).H = ELwl
            PW(nxW1, j).Ho = ELwl

            If PW(nxW1, j).Y >= ELinf Then
                PW(nxW1, j).DefinedHead = True
                Set_StandardGWTboundary(PW, nxW1, j, 4)
            Else
                Set_StandardGWTboundary(PW, nxW1, j, 0)
            End If

            'Right side (dry side)
            PW(nxW2, j).ClosedFlow = False
            PW(nxW2, j).DefinedHead = False
            PW(nxW2, j).H = ELwr
            PW(nxW2, j).Ho = ELwr

            If PW(nxW2, j).Y >= ELinf Then
                PW(nxW2, j).DefinedHead = True
                Set_StandardGWTboundary(PW, nxW2, j, 2)
            Else
                Set_StandardGWTboundary(PW, nxW2, j, 0)
            End If
        Next
    End Sub



End Module
