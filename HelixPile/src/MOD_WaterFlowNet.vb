''' <summary>
''' Builds a finite-difference groundwater grid around one or more walls of a design section, gives
''' it starting heads and boundary flags, and turns solved heads into wall pressure tables, per-wall
''' flow quantities and nodal stresses. It also advances a transient head solution in time while
''' lowering the water-table row column by column. Grid setup must run first, since it sizes Pw and
''' fills the index arrays: Ny_A(i) is the water-table row of column i, nxW(Nw) the column on wall
''' Nw's left face, nxW(Nw)+1 the column on its right face, and nyW(Nw) the row at its tip. The head
''' and boundary routines then write H, Ho and the ClosedFlow and DefinedHead flags, and the
''' routines that compute results read those grid values. Each transient step snapshots heads,
''' flags, Ny_A and the Shared zCredit array, iterates with relaxation, passes the outcome through a
''' time-step policy, then promotes seepage faces and lets accumulated credit move the water table,
''' going back to the snapshot when a stage fails.
''' </summary>
Module MOD_WaterFlowNet

    ''' <summary>
    ''' Every member is Shared, so the class keeps no per-instance data. TF, zCredit and
    ''' consecutiveNoWTMove are the only values that survive between calls, and they carry over from
    ''' one transient run to the next within the same process.
    ''' </summary>
    Public Class FlowNetCalculator

        ' Persistent settings for movement style and limits (enable smooth stepping and throttling)
        Private Shared ReadOnly TF As New TransientFlowSettings()

        ' Persistent credit across time steps for water-table motion (stick/slip)
        Private Shared zCredit() As Double = Nothing
        ''' <summary>
        ''' Counts accepted steps in a row in which no Ny_A entry changed. UpdateTimeStepPolicy and
        ''' UpdateTimeStepPolicyPhase2 grow the step only once this count reaches their thresholds.
        ''' Every failed solve, every movement and every too-large move sets it back to zero, and
        ''' because it is Shared a new run starts from whatever count the last run left.
        ''' </summary>
        Private Shared consecutiveNoWTMove As Integer = 0


        ''' <summary>
        ''' Lays nodes out in column segments: the margin left of wall 0, each clear gap from one
        ''' wall's right face to the next wall, and the margin right of the last wall. Rows run from
        ''' TopElev down to each segment's wall tip and then on to GRF.Ymin. Afterwards it snaps
        ''' nodes to the ground, sets Ny_A and nyW through SubSetNyAmultWalls, assigns soil
        ''' properties and active flags, and rechecks nxW. On return nxW holds cumulative column
        ''' indexes, so Pw(nxW(Nw), 0).X is wall Nw's X and the next column is its right face.
        ''' </summary>
        Public Shared Sub Set_GroundWaterGrid_MultWalls(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef GRF As MODgraphs.GraphSetting, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByVal MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal UserGridDensityX As Double = -1, Optional ByVal UserGridDensityY As Double = -1)
            ' This sub sets up the X and Y coordinates of the water flow grid
            Dim Nw As Integer
            Dim nx, ny As Integer
            ' 5.0 is only the starting spacing. Every rule below can lower Delx and Dely, and none
            ' raises them.
            Dim Delx As Double = 5.0# 'grid spacing in x direction
            Dim Dely As Double = 5.0# 'grid spacing in y direction


            '*******************************************************************************************
            ' limit the grid spacing by the margin in front of the first wall and by the wall lengths

            Dim tempDelx As Double
            ' Takes one fifth of the margin between the first surface point and wall 0, rounded to
            ' 0.1. A wall at X=30 with the surface starting at X=20 gives Round(2.0,1)=2.0, so
            ' Dely becomes 2.0.
            Dely = Math.Min(Dely, Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 1))

            ' For a UnitSystem of 2 or more, the vertical spacing is further capped at 1.5.
            If P3.GeneralInfo.UnitSystem >= 2 Then
                Dely = Math.Min(Dely, 1.5)
            End If

            ' Keeps at least ten rows along the first wall's length (L=12 caps Dely at 1.2). When
            ' a second wall exists, it also keeps at least twenty rows along that wall's length.
            Dely = Math.Min(Dely, DS.Staging(0).MyWall.L / 10)
            If DS.GetNumberOfWalls > 0 Then Dely = Math.Min(Dely, DS.Staging(1).MyWall.L / 20)

            '****************************
            Delx = Dely

            Dim MarginLength As Double
            Dim MarginNodes As Integer
            ' MarginLength repeats the fifth-of-margin measure at two decimals and is made
            ' positive. This way a surface that begins right of wall 0 still yields a positive
            ' column spacing.
            MarginLength = Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 2)
            If MarginLength < 0 Then MarginLength = Math.Abs(MarginLength)
            Delx = Math.Min(Delx, Math.Abs(MarginLength))
            ' Only the clear gap between walls 0 and 1, measured from wall 0's X plus W, limits
            ' Delx. A 9.5 gap keeps Delx at or below 1.9.
            If DS.GetNumberOfWalls > 0 Then Delx = Math.Min(Delx, (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X - DS.Staging(0).MyWall.W) / 5)
            ' Keeps cells no taller than they are wide once all horizontal limits have been
            ' applied.
            Dely = Math.Min(Dely, Delx)

            ' Apply user-specified grid density if provided
            If UserGridDensityX > 0 Then
                ' User densities can only shrink the spacing. The default of -1, or any value of
                ' zero or less, leaves the computed spacing in place.
                Delx = Math.Min(Delx, UserGridDensityX)
            End If
            If UserGridDensityY > 0 Then
                Dely = Math.Min(Dely, UserGridDensityY)
            End If
            '**********************
            ' as Delx and Dely are known, it is now time to define the x and y coordinates of the grid
            ' first let find Topelev of grid
            Dim j As Integer, x_temp As Double, y_temp As Double, h1 As Double, h2 As Double
            Dim xSpan As Double, xStart As Double
            Dim i As Integer
            ' GetNumberOfWalls is used as the highest wall index, not as a count: every wall loop
            ' runs 0 To N_Walls, and Staging(1) is touched only when the value is above zero. The
            ' arrays below therefore get N_Walls+1 slots.
            Dim N_Walls As Integer = DS.GetNumberOfWalls
            Dim dy(N_Walls) As Double, XatWall(N_Walls) As Double
            Dim ZwallTipAtWall() As Double

            ' TopElev becomes the highest of wall 0's top, every wall's WallTopActive and every
            ' left and right surface point. Row 0 therefore starts at or above all ground in the
            ' section.
            Dim TopElev As Double = DS.Staging(0).MyWall.Top
            Dim Ncount As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
            TopElev = Math.Max(DS.Staging(0).S(MyN).WallTopActive, TopElev)
            For i = 0 To Ncount
                TopElev = Math.Max(DS.Staging(0).S(MyN).SurfaceL(i).Y, TopElev)
            Next
            Dim ncr As Integer
            For Nw = 0 To N_Walls
                ncr = DS.Staging(Nw).S(MyN).SurfaceR.GetUpperBound(0)
                For i = 0 To ncr
                    TopElev = Math.Max(DS.Staging(Nw).S(MyN).SurfaceR(i).Y, TopElev)
                Next

                TopElev = Math.Max(DS.Staging(Nw).S(MyN).WallTopActive, TopElev)

            Next


            ' ******************************************
            ' Next, figure out the right limit
            GRF.Xmax = DS.Staging(N_Walls).S(MyN).GetRightXlimit
            ' The grid spans from the first left surface point to the last wall's right limit.
            ' GRF.Ymin is read further down but is not set here, so it must already hold the
            ' bottom elevation of the grid.
            GRF.Xmin = DS.Staging(0).S(MyN).SurfaceL(0).X
            ' *******************************
            ' find nxW and nyW for left most part of the grid
            Dim dx(N_Walls) As Double
            ' Int truncates the count, and the columns placed below spread the exact distance
            ' evenly. A 23.0 distance with Delx 5 gives nxW(0)=4 intervals of 5.75.
            nxW(0) = Int((DS.Staging(0).MyWall.X - GRF.Xmin) / Delx)
            dx(0) = (DS.Staging(0).MyWall.X - GRF.Xmin) / nxW(0)
            ' Counts intervals right of the last wall, from its X plus section width to GRF.Xmax.
            ' The right segment gets MarginNodes+1 columns, the last one on GRF.Xmax.
            MarginNodes = Int((GRF.Xmax - DS.Staging(N_Walls).MyWall.X - DS.GetWallSection(N_Walls, P3).GetSectionWidth) / Delx)
            If N_Walls > 0 Then
                For Nw = 1 To N_Walls
                    ' Counts intervals for each clear gap, from the previous wall's right face (X
                    ' plus section width) to this wall's X.
                    nxW(Nw) = Int((DS.Staging(Nw).MyWall.X - DS.Staging(Nw - 1).MyWall.X - DS.GetWallSection(Nw - 1, P3).GetSectionWidth) / Delx)
                    dx(Nw) = (DS.Staging(Nw).MyWall.X - DS.Staging(Nw - 1).MyWall.X - DS.GetWallSection(Nw - 1, P3).GetSectionWidth) / nxW(Nw)
                Next
                tempDelx = (GRF.Xmax - DS.Staging(1).MyWall.X - DS.Staging(1).MyWall.W) / MarginNodes
            End If
            ' Each segment contributes its interval count plus one column. Example: interval
            ' counts {4, 3} and MarginNodes 5 give nx = 5 + 4 + 5 = 14.
            nx = 0
            For i = 0 To N_Walls

                nx = nx + nxW(i) + 1
            Next
            nx = nx + MarginNodes
            For Nw = 1 To N_Walls
                ' Turns interval counts into the cumulative column index of each wall's left face.
                ' With {4, 3} this gives {4, 8}: columns 5..8 fill the gap and column 9 sits on
                ' wall 1's right face.
                nxW(Nw) = nxW(Nw - 1) + nxW(Nw) + 1

            Next
            ' When a stage has no active wall, the full wall length below its top is used as the
            ' tip, so the grid still gets a split row there.
            ReDim ZwallTipAtWall(N_Walls)
            For Nw = 0 To N_Walls
                ZwallTipAtWall(Nw) = DS.Staging(Nw).S(MyN).WallBottomActive
                If Not DS.Staging(Nw).S(MyN).AnyWallIsActive Then
                    ZwallTipAtWall(Nw) = DS.Staging(Nw).MyWall.Top - DS.Staging(Nw).MyWall.L
                End If
                nyW(Nw) = Int((TopElev - ZwallTipAtWall(Nw)) / (Dely + 1))
                dy(Nw) = (TopElev - ZwallTipAtWall(Nw)) / nyW(Nw)
            Next
            ny = CInt(Int((ZwallTipAtWall(0) - GRF.Ymin) / (Dely + 1)))
            ' The row total comes from wall 0 alone: nyW(0) rows above its tip, the tip row, and
            ' the rows down to GRF.Ymin. Other walls share this ny but put their own tip at row
            ' nyW(Nw), so the same row index can sit at different elevations in different
            ' segments.
            ny = nyW(0) + 1 + ny
            For Nw = 0 To N_Walls
                ' find equivalent, mirrored elevation of wall tip at wall
                XatWall(Nw) = (ZwallTipAtWall(Nw) - GRF.Ymin) / ny
            Next
            ' ****************************************************
            ' Now that nx and ny are known, the X,Y data points can be assembled

            ''''''''''''''''''''''''''''''''''''''''
            ''''''Set up arrays '''''''''''''''''''''
            Try
                ' ReDim without Preserve replaces the whole array, so any earlier nodes and flags
                ' are lost. An allocation error is only shown in a message box.
                ReDim Pw(nx, ny)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' Preserve keeps the existing Ny_A entries. New entries start at zero until
            ' SubSetNyAmultWalls writes them.
            ReDim Preserve Ny_A(0 To nx)

            ' *****************************************************************
            ' fill in the left part of the grid
            Pw(0, 0).X = GRF.Xmin
            ' Left segment: columns 0..nxW(0) are spread evenly from GRF.Xmin to wall 0's X, so
            ' column nxW(0) lies exactly on the wall's left face.
            Pw(0, 0).Y = TopElev
            For i = 0 To nxW(0)
                x_temp = Pw(0, 0).X + (DS.Staging(0).MyWall.X - GRF.Xmin) * i / nxW(0)
                h1 = TopElev - ZwallTipAtWall(0)
                For j = 0 To nyW(0)
                    Pw(i, j).X = x_temp
                    ' Above the tip, rows are evenly spaced from TopElev down to the tip, which
                    ' lands exactly on row nyW(0).
                    Pw(i, j).Y = TopElev - h1 * j / nyW(0)
                Next
                h1 = ZwallTipAtWall(0) - GRF.Ymin
                h2 = ZwallTipAtWall(0)
                For j = nyW(0) + 1 To ny
                    Pw(i, j).X = x_temp
                    ' Below the tip the spacing is (tip - Ymin)/(ny - nyW), which generally
                    ' differs from the spacing above. Row ny lands exactly on GRF.Ymin.
                    Pw(i, j).Y = h2 - h1 * (j - nyW(0)) / (ny - nyW(0))
                Next
            Next

            ' then fill in the part between the walls
            For Nw = 0 To N_Walls - 1
                ' A gap runs from wall Nw's right face (X plus section width) to wall Nw+1's X.
                xSpan = DS.Staging(Nw + 1).MyWall.X - DS.Staging(Nw).MyWall.X - DS.GetWallSection(Nw, P3).GetSectionWidth
                xStart = DS.Staging(Nw).MyWall.X + DS.GetWallSection(Nw, P3).GetSectionWidth
                For i = nxW(Nw) + 1 To nxW(Nw + 1)
                    ' The divisor is the gap's interval count, so the first column sits on wall
                    ' Nw's right face and the last on wall Nw+1's left face. The whole gap,
                    ' including that last column, takes its row split from wall Nw's tip.
                    x_temp = xStart + xSpan * (i - nxW(Nw) - 1) / (nxW(Nw + 1) - nxW(Nw) - 1)
                    h1 = TopElev - ZwallTipAtWall(Nw)
                    For j = 0 To nyW(Nw)
                        Pw(i, j).X = x_temp
                        Pw(i, j).Y = TopElev - h1 * j / nyW(Nw)
                    Next
                    h1 = ZwallTipAtWall(Nw) - GRF.Ymin
                    h2 = ZwallTipAtWall(Nw)
                    For j = nyW(Nw) + 1 To ny
                        Pw(i, j).X = x_temp
                        Pw(i, j).Y = h2 - h1 * (j - nyW(Nw)) / (ny - nyW(Nw))
                    Next
                Next
            Next

            ' then fill in the right part of the grid
            x_temp = DS.Staging(N_Walls).S(MyN).GetRightXlimit

            ' Right segment: starts at the last wall's right face and ends at GetRightXlimit, with
            ' column nx on that limit.
            i = N_Walls
            xSpan = x_temp - DS.Staging(i).MyWall.X - DS.GetWallSection(i, P3).GetSectionWidth
            xStart = DS.Staging(i).MyWall.X + DS.GetWallSection(i, P3).GetSectionWidth
            For i = nxW(N_Walls) + 1 To nx
                ' The divisor nx - nxW(N_Walls) - 1 equals MarginNodes, so the spacing matches the
                ' count chosen earlier. With the earlier example it is 14 - 8 - 1 = 5.
                x_temp = xStart + xSpan * (i - nxW(N_Walls) - 1) / (nx - nxW(N_Walls) - 1)
                h1 = TopElev - ZwallTipAtWall(N_Walls)
                For j = 0 To nyW(N_Walls)
                    Pw(i, j).X = x_temp
                    Pw(i, j).Y = TopElev - h1 * j / nyW(N_Walls)
                Next
                h1 = ZwallTipAtWall(N_Walls) - GRF.Ymin
                h2 = ZwallTipAtWall(N_Walls)
                For j = nyW(N_Walls) + 1 To ny
                    Pw(i, j).X = x_temp
                    Pw(i, j).Y = h2 - h1 * (j - nyW(N_Walls)) / (ny - nyW(N_Walls))
                Next
            Next

            ' the next lines insert Pw nodes at the layers, if required
            MODwater.WaterFlow_InsertBoundaryPointsAtLayers(MyB, Pw, DS.ProjectInfo)
            ' Both insert calls receive Pw by reference, and the row bound is read again from the
            ' array right after them. Everything below therefore works on the array as these calls
            ' leave it.
            MODwater.WaterFlow_InsertBoundaryPointsAtMidLayer(MyB, Pw, DS.ProjectInfo)

            ' next lines check to make sure first nodes are engaged with the surface.
            ny = Pw.GetUpperBound(1)
            Dim Yref As Double
            ' For each column, the first cell from the top that brackets the ground elevation has
            ' its nearer node moved onto the ground; only that one node per column moves. Example:
            ' nodes at 10.0 and 8.0 with ground at 9.4 give 0.6 < 1.4, so the upper node drops to
            ' 9.4. An exact tie moves the lower node.
            For i = 0 To nx
                For j = 0 To ny - 1
                    h1 = Pw(i, j).Y
                    h2 = Pw(i, j + 1).Y
                    Yref = Y_SurfaceGeneral(MyN, Pw(i, j).X, DS, P3)
                    If h1 >= Yref And Yref >= h2 Then
                        If h1 - Yref < Yref - h2 Then
                            Pw(i, j).Y = Yref
                            Exit For
                        Else
                            Pw(i, j + 1).Y = Yref
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Must run after the surface snap, because its h1 = yref test relies on a node already
            ' lying on the ground.
            SubSetNyAmultWalls(MyN, Pw, DS, Ny_A, ZwallTipAtWall, N_Walls, nxW, nyW, P3)


            '' *************
            ' set soil codes
            Dim temp As MODsoils.Soil
            ' Only nodes at or below the ground get soil data; nodes above keep whatever SoilType,
            ' kx, ky and nPoisson they had. ky is taken from the soil's Kz.
            For i = 0 To nx
                For j = 0 To ny
                    Yref = Y_SurfaceGeneral(MyN, Pw(i, j).X, DS, P3)
                    If Pw(i, j).Y <= Yref Then
                        temp = SoilAt_XYZ_DS(MyN, Pw(i, j).X, Pw(i, j).Y, DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0)
                        Pw(i, j).SoilType = temp.SoilType
                        Pw(i, j).kx = temp.Kx
                        Pw(i, j).ky = temp.Kz
                        Pw(i, j).nPoisson = temp.v
                    End If
                Next
            Next

            'Set all active point in the GWT and below
            For i = 0 To nx
                ' Ny_A(i) splits each column: that row and everything below it are active and
                ' below the water table, and the rows above are inactive.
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

            ' final pass to make sure NxW is proper
            For Nw = 0 To N_Walls
                ' Compares the top node's X with the wall X using exact Double equality. When they
                ' differ, nxW(Nw) moves to the first column whose row-0 X matches exactly, and it
                ' stays unchanged if none does.
                If Pw(nxW(Nw), 0).X <> DS.Staging(Nw).MyWall.X Then
                    For i = 0 To Pw.GetUpperBound(0)
                        If Pw(i, 0).X = DS.Staging(Nw).MyWall.X Then
                            nxW(Nw) = i
                            Exit For
                        End If
                    Next
                End If

            Next

        End Sub

        ''' <summary>
        ''' Places the water table. For each column, walks cells from the top until one brackets the
        ''' water level (the Water_EL value clipped to the ground). It moves one node onto that
        ''' level, gives the node DefinedHead with H equal to the unclipped Water_EL value, and
        ''' records the node's row in Ny_A. Columns with no bracketing cell keep their earlier Ny_A.
        ''' Finally it resets nyw from the wall-face columns.
        ''' </summary>
        Public Shared Sub SubSetNyAmultWalls(ByRef MyN As Integer, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef DS As MOD_DesignSection.DesignSection, ByRef Ny_A() As Integer, ByRef botWallLeft() As Double, ByRef nWalls As Integer, ByRef nxw() As Integer, ByRef nyw() As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' *******************************************************************
            ' now compare to Yref, and modify points that cross
            ' determine Ny_A
            Dim yref As Double, h1 As Double, h2 As Double, i As Integer, j As Integer, nx As Integer, ny As Integer
            Dim hWater As Double, exitnum As Integer, Twater As Double
            Dim dh1 As Double, dh2 As Double
            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)
            For i = 0 To nx
                For j = 0 To ny - 1
                    ' look for the cell crossed by the water table
                    h1 = Pw(i, j).Y
                    h2 = Pw(i, j + 1).Y
                    ' Get Twater
                    Twater = Water_EL(MyN, Pw(i, j).X, DS, exitnum, Nothing)
                    hWater = Twater
                    yref = Y_SurfaceGeneral(MyN, Pw(i, j).X, DS, P3)
                    Twater = Math.Min(Twater, yref)   ' the water table cannot lie above the ground surface
                    ' lies between h1 and h2, then proceed
                    If h1 >= Twater And Twater >= h2 Then
                        ' need to determine if Twater is closer to h1 or h2
                        dh1 = h1 - Twater
                        dh2 = Twater - h2
                        ' This next line picks the correct node to change based on its current position
                        ' note if j just started as the ground in front of the excavation, then do not change
                        ' Za to the ground surface in front. It will cause Ny_A to vanish during the solution process

                        If j > 0 Then

                            ' When the cell's upper node already lies on the ground and the water
                            ' is below it, the lower node moves to the water level even if the
                            ' upper node is nearer. Example: ground node at 10.0, next node at
                            ' 8.0, water at 9.5 → the 8.0 node moves up to 9.5.
                            If h1 = yref And hWater < h1 Then
                                Pw(i, j + 1).Y = hWater
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = hWater
                                Ny_A(i) = j + 1
                                Exit For
                            ElseIf dh1 < dh2 Then
                                Pw(i, j).Y = Twater
                                Pw(i, j).DefinedHead = True
                                Pw(i, j).H = hWater
                                Ny_A(i) = j
                                Exit For

                            Else
                                Pw(i, j + 1).Y = Twater
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = hWater
                                Ny_A(i) = j + 1
                                Exit For

                            End If
                        Else

                            If h1 = yref And hWater < h1 Then
                                Pw(i, j + 1).Y = hWater
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = hWater
                                Ny_A(i) = j + 1
                                Exit For

                            Else
                                ' If the lower node is already within 0.0005 of the water level,
                                ' it becomes the water-table node at that level. Otherwise row 0
                                ' is set to the ground elevation, not the water level, and becomes
                                ' the water-table node with H equal to the Water_EL value.
                                If Math.Round(dh2, 3) = 0.0# Then
                                    Pw(i, j + 1).Y = hWater
                                    Pw(i, j + 1).DefinedHead = True
                                    Pw(i, j + 1).H = hWater
                                    Ny_A(i) = j + 1
                                    Exit For
                                Else
                                    Pw(i, j).Y = yref
                                    Pw(i, j).DefinedHead = True
                                    Pw(i, j).H = hWater
                                    Ny_A(i) = j
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            'Make sure the correct nyw() is determined based on the position of the wall tip
            For Nw As Integer = 0 To nWalls
                For j = 0 To ny
                    ' nyw(Nw) becomes the first row in the wall's left-face column whose Y matches
                    ' the wall tip to three decimals. If no row matches, nyw(Nw) keeps its earlier
                    ' value.
                    If Math.Round(Pw(nxw(Nw), j).Y, 3) = Math.Round(botWallLeft(Nw), 3) Then
                        nyw(Nw) = j
                        Exit For
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Assigns starting heads. Walks the wall segments left to right and gives every interior
        ''' row from max(Ny_A(i),1) to ny-1 an H and Ho from Water_EL. Row 0, row ny, column 0 and
        ''' column nx are left to Set_DefaultFlowBoundaries_MultWALLS. Below an active wall's tip,
        ''' the two face columns instead get a head that varies linearly across the wall thickness.
        ''' </summary>
        Public Shared Sub Set_FullFlowNodes_MultWALLS(ByVal MyN As Integer, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            ' ********************************************
            ' Set Height And Seepage Force at All Nodes EXCEPT:
            '               Column i=0 which are used for Drawing the GWT line
            '               Next Column which are boundary conditions

            ' or columns under the excavation

            Dim i As Integer, j As Integer, nx As Integer, ny As Integer, Nw As Integer, Hex As Double, H_In As Double
            Dim HLTemp As Double, HRTemp As Double
            Dim X2left As Integer, dHdx As Double
            Dim N_walls As Integer = DS.GetNumberOfWalls

            Dim Exitnum As Integer
            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)
            Dim previousWallRightMostEdgeX As Integer
            ' Starting at column 1 leaves column 0 to the left boundary routine.
            previousWallRightMostEdgeX = 1
            For Nw = 0 To N_walls
                ' The column just left of wall Nw's left face.
                X2left = nxW(Nw) - 1
                If DS.Staging(Nw).S(MyN).AnyWallIsActive Then
                    ' With an active wall, the face columns above the tip are skipped here.
                    ' Set_DefaultFlowBoundaries_MultWALLS gives them closed-flow starting heads.
                    For i = previousWallRightMostEdgeX To X2left
                        ' first set apriori
                        For j = Math.Max(Ny_A(i), 1) To ny - 1
                            Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, Exitnum, Nothing)
                            Pw(i, j).Ho = Pw(i, j).H
                            Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next
                    ' then using lowest and highest values set the free nodes that lie in the saturated zone
                    ' first, get the elevation of the water surface at the edges
                    DS.Staging(Nw).S(MyN).GetLeftRightWaterElev(HLTemp, HRTemp, DS.Staging(Nw).MyWall.X)

                    ' Head slope across the wall, from HLTemp at the left face to HRTemp at the
                    ' right face, measured on the tip row. Example: HLTemp 10, HRTemp 4, faces at
                    ' X 20 and 21 → dHdx = -6, so the left-face column gets 10 and the right-face
                    ' column 4.
                    dHdx = (HRTemp - HLTemp) / (Pw(nxW(Nw) + 1, nyW(Nw)).X - Pw(nxW(Nw), nyW(Nw)).X)

                    ' Only rows below the tip are set here; the face rows above it belong to the
                    ' wall boundary.
                    For i = nxW(Nw) To nxW(Nw) + 1
                        For j = nyW(Nw) + 1 To ny - 1
                            Pw(i, j).H = HLTemp + dHdx * (Pw(i, j).X - Pw(nxW(Nw), nyW(Nw)).X)
                            Pw(i, j).Ho = Pw(i, j).H
                            Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next
                Else
                    ' With no active wall, X2left+2 equals nxW(Nw)+1, so both face columns are
                    ' treated as ordinary soil.
                    For i = previousWallRightMostEdgeX To X2left + 2
                        For j = Math.Max(Ny_A(i), 1) To ny - 1
                            Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, Exitnum, Nothing)
                            Pw(i, j).Ho = Pw(i, j).H
                            Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next
                End If

                ' The next segment starts at this wall's right-face column.
                previousWallRightMostEdgeX = nxW(Nw) + 1
            Next

            ' finally for all the points to the right of all the walls
            Nw = N_walls
            ' Right of the last wall, the loop starts past its right-face column and stops before
            ' column nx, which the right boundary owns.
            X2left = nxW(Nw) + 2
            For i = X2left To Pw.GetUpperBound(0) - 1
                For j = Math.Max(Ny_A(i), 1) To ny - 1
                    Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, Exitnum, Nothing)
                    Pw(i, j).Ho = Pw(i, j).H
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next
            Next

        End Sub

        ''' <summary>
        ''' Sets boundary flags. The faces of each active wall above its tip become closed-flow
        ''' nodes that hold the left or right water elevation as a start value. Column 0 and column
        ''' nx become defined-head columns, and the bottom row between them becomes closed flow.
        ''' Wall faces are set first and the outer boundaries after; row 0 of the wall faces and of
        ''' column nx is not touched. The last argument to Set_StandardGWTboundary is an integer
        ''' code chosen per position.
        ''' </summary>
        Public Shared Sub Set_DefaultFlowBoundaries_MultWALLS(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            'This sub sets the default Flow Boundaries
            Dim nx As Integer, ny As Integer


            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)

            Dim Exitnum As Integer
            Dim i As Integer, j As Integer, hR As Double, hL As Double, Nw As Integer, htemp As Double, spacing As Double
            Dim numWalls As Integer = DS.GetNumberOfWalls
            Dim X_First As Double = DS.Staging(0).MyWall.X
            ' *******************
            ' first set the boundaries along the walls:
            For Nw = 0 To numWalls
                DS.Staging(Nw).S(MyN).GetLeftRightWaterElev(hL, hR, DS.Staging(Nw).MyWall.X) ' Does not use hRavg
                ' Set water at allWalls left and right of excavation but not under

                If DS.Staging(Nw).S(MyN).AnyWallIsActive Then
                    ' ClosedFlow keeps these nodes out of the neighbour sums in the transient
                    ' iterations and in CalculateVelocityField. With DefinedHead False, the
                    ' iterations may still update their own heads while they are active.
                    For j = 1 To nyW(Nw) - 1
                        ' Left side
                        Pw(nxW(Nw), j).ClosedFlow = True ' mark these nodes as subject to no flow
                        Pw(nxW(Nw), j).DefinedHead = False
                        Pw(nxW(Nw), j).H = hL
                        Pw(nxW(Nw), j).Ho = hL
                        Set_StandardGWTboundary(Pw, nxW(Nw), j, 4)
                        'right side
                        Pw(nxW(Nw) + 1, j).ClosedFlow = True
                        Pw(nxW(Nw) + 1, j).DefinedHead = False
                        Pw(nxW(Nw) + 1, j).H = hR
                        Pw(nxW(Nw) + 1, j).Ho = hR
                        Set_StandardGWTboundary(Pw, nxW(Nw) + 1, j, 2)

                    Next
                    ' Left side
                    Pw(nxW(Nw), nyW(Nw)).ClosedFlow = True ' mark these nodes as subject to no flow


                    ' The tip node of each face is set on its own, with codes 7 on the left and 8
                    ' on the right.
                    Pw(nxW(Nw), nyW(Nw)).DefinedHead = False
                    Pw(nxW(Nw), nyW(Nw)).H = hL
                    Pw(nxW(Nw), nyW(Nw)).Ho = hL
                    Set_StandardGWTboundary(Pw, nxW(Nw), j, 7)
                    'right side
                    j = nyW(Nw)
                    Pw(nxW(Nw) + 1, j).ClosedFlow = True
                    Pw(nxW(Nw) + 1, j).DefinedHead = False
                    Pw(nxW(Nw) + 1, j).H = hR
                    Pw(nxW(Nw) + 1, j).Ho = hR
                    Set_StandardGWTboundary(Pw, nxW(Nw) + 1, j, 8)
                End If
            Next

            '******************
            ' set left and right boundaries:
            hL = Water_EL(MyN, Pw(0, 0).X, DS, Exitnum, Nothing)
            ' Every row of column 0, from row 0 to row ny, gets the same defined head, taken from
            ' Water_EL at the column's top X.
            For j = 0 To ny
                Pw(0, j).DefinedHead = True
                Pw(0, j).ClosedFlow = False
                Pw(0, j).Ho = hL
                Pw(0, j).H = hL
            Next
            hR = Water_EL(MyN, Pw(nx, 0).X, DS, Exitnum, Nothing)

            ' Column nx gets one defined head for rows 1..ny-1 and for the corner row ny below it,
            ' which uses a different code. Its row 0 keeps its earlier values.
            For j = 1 To ny - 1
                Pw(nx, j).ClosedFlow = False
                Pw(nx, j).DefinedHead = True
                Pw(nx, j).Ho = hR
                Pw(nx, j).H = hR
                Set_StandardGWTboundary(Pw, nx, j, 4)
            Next
            Pw(nx, ny).ClosedFlow = False
            Pw(nx, ny).DefinedHead = True
            Pw(nx, ny).Ho = hR
            Pw(nx, ny).H = hR
            Set_StandardGWTboundary(Pw, nx, ny, 6)

            ' Bottom nodes between the side columns are closed to flow but not fixed. Water_EL at
            ' each X serves only as their starting head.
            For i = 1 To nx - 1
                Pw(i, ny).ClosedFlow = True
                Pw(i, ny).DefinedHead = False
                Pw(i, ny).Ho = Water_EL(MyN, Pw(i, ny).X, DS, Exitnum, Nothing)
                Pw(i, ny).H = Pw(i, ny).Ho
                Set_StandardGWTboundary(Pw, i, ny, 1)
            Next

        End Sub

        ''' <summary>
        ''' Fills water pressure tables for each wall. It finds the columns at the wall's left face
        ''' (X_to_idx) and right face (Y_to_idx) and the row at the tip. It then walks node pairs
        ''' down each face and fills WpresL or WpresR at every RES.EL elevation by linear
        ''' interpolation of u, or with zero where a node is inactive. Free water standing above the
        ''' ground beside a wall then overrides the upper entries with hydrostatic values. On a
        ''' lined wall, each plugged side gets zeros above that side's ground.
        ''' </summary>
        Public Shared Sub U_Wall_FlowNet_MultWalls(ByVal MyN As Integer, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' *****************************************************************************************************************************
            ' Update Pore Pressures on the walls using the flow Net
            Dim wBar As Double = 1000
            Dim i As Integer, nx As Integer, j As Integer, ny As Integer, k As Integer, TopCDZ As Integer, IndexRow2Add As Integer
            Dim Ybase As Double, Ytop As Double
            Dim Nw As Integer, X_to_idx As Integer
            Dim Y_to_idx As Integer
            Dim HL As Double, HR As Double, grad As Double, gWref As Double

            ' First set wBar

            Select Case MyU
                ' wBar is used only for the right-side free-water pressure. For MyU of 2 or more,
                ' dividing by 1/ConvG equals multiplying by ConvG, as the left-side formula does.
                Case 1
                    wBar = 1000
                Case Is >= 2
                    ' It is more straight forward simply to define the PW relative to the datum
                    wBar = 1 / MyI.ConvG
            End Select


            nx = Pw.GetUpperBound(0)
            ny = Pw.GetUpperBound(1)
            Dim NumWalls As Integer = DS.GetNumberOfWalls
            Dim XwallL As Double
            For Nw = 0 To NumWalls
                Dim STG As MOD_StageClass.Stage = DS.Staging(Nw).S(MyN)
                XwallL = DS.GetWallSection(Nw, P3).GetSectionWidth
                ' Zero means "not found" for all four indexes. Leaving TopCDZ at 0 makes both face
                ' loops below run no iterations.
                X_to_idx = 0
                Y_to_idx = 0
                TopCDZ = 0
                IndexRow2Add = 0
                If STG.AnyWallIsActive Then
                    Dim ZwallL As Double = STG.WallTopActive
                    Dim ZwallLbase As Double = STG.WallBottomActive
                    Dim XwallR As Double = DS.Staging(Nw).MyWall.X
                    DS.Staging(Nw).S(MyN).GetLeftRightWaterElev(HL, HR, XwallR)
                    ' Columns are matched on row 0 to four decimals. If several columns share the
                    ' wall's X, the last one before the right-face match is kept, and the loop
                    ' ends at the right-face match.
                    For i = 0 To nx
                        ' find the grid columns at the left and right faces of the wall
                        If Math.Round(Pw(i, 0).X, 4) = Math.Round(XwallR, 4) Then
                            X_to_idx = i
                        End If
                        If Math.Round(Pw(i, 0).X, 4) = Math.Round(XwallR + XwallL, 4) Then
                            Y_to_idx = i
                            Exit For
                        End If

                    Next
                    ' if not found exactly, search within a tolerance
                    If X_to_idx = 0 Then
                        ' Fallback: the first column whose row-0 X lies within 0.25 of the wall's
                        ' X.
                        For i = 0 To nx
                            If Pw(i, 0).X >= XwallR - 0.25 And Pw(i, 0).X <= XwallR + 0.25 Then
                                X_to_idx = i
                                Exit For
                            End If
                        Next
                    End If

                    If Y_to_idx = 0 Then
                        For i = 0 To nx
                            If Pw(i, 0).X >= XwallR + XwallL - 0.25 And Pw(i, 0).X <= XwallR + XwallL + 0.25 Then
                                Y_to_idx = i
                                Exit For
                            End If
                        Next
                    End If

743:                For j = 0 To ny
                        ' TopCDZ is the first row in the left-face column that matches the active
                        ' wall bottom to two decimals. Only the left column is searched, and the
                        ' right face reuses this row.
                        If Math.Round(Pw(X_to_idx, j).Y, 2) = Math.Round(ZwallLbase, 2) Then
                            TopCDZ = j
                            Exit For
                        End If
                    Next
                    If TopCDZ = 0 Then
                        For j = 0 To ny
                            If Pw(X_to_idx, j).Y >= ZwallLbase - 0.25 And Pw(X_to_idx, j).Y <= ZwallLbase + 0.25 Then
                                TopCDZ = j
                                GoTo 743
                            End If
                        Next
                    End If

                    ' Walks node pairs (j, j+1) from row 0 down to the tip. Example: Ytop 10 with
                    ' u 0 and Ybase 8 with u 19.6 give grad = 19.6/(8-10) = -9.8, so an entry at
                    ' EL 9 gets 0 + (-9.8)(9-10) = 9.8.
                    For j = 0 To TopCDZ - 1
                        If Pw(X_to_idx, j).IsActive And Pw(X_to_idx, j + 1).IsActive Then
                            Ytop = Pw(X_to_idx, j).Y
                            Ybase = Pw(X_to_idx, j + 1).Y
                            grad = (Pw(X_to_idx, j + 1).u - Pw(X_to_idx, j).u) / (Ybase - Ytop)
                            gWref = Pw(X_to_idx, j).u
                            ' The scan relies on RES.EL decreasing as k grows. It stops at the
                            ' first entry below Ybase, and the next pair resumes from one entry
                            ' before it. An entry lying exactly on a shared node elevation is
                            ' therefore written by both pairs, the lower pair last.
                            For k = IndexRow2Add To DS.Staging(Nw).Wres.Nd
                                If DS.Staging(Nw).Wres.RES.EL(k) <= Ytop And DS.Staging(Nw).Wres.RES.EL(k) >= Ybase Then
                                    DS.Staging(Nw).Wres.WpresL(k, MyN) = gWref + grad * (DS.Staging(Nw).Wres.RES.EL(k) - Ytop)
                                End If
                                If DS.Staging(Nw).Wres.RES.EL(k) < Ybase Then
                                    IndexRow2Add = Math.Max(0, k - 1)
                                    Exit For
                                End If


                            Next k
                            ' The last pair also writes entry Nd with u at the tip row, so the
                            ' final table entry takes the grid value at the tip.
                            If j + 1 = TopCDZ Then
                                DS.Staging(Nw).Wres.WpresL(DS.Staging(Nw).Wres.Nd, MyN) = Pw(X_to_idx, j + 1).u
                            End If
                        Else
                            For k = IndexRow2Add To DS.Staging(Nw).Wres.Nd
                                If DS.Staging(Nw).Wres.RES.EL(k) <= Ytop And DS.Staging(Nw).Wres.RES.EL(k) >= Ybase Then
                                    DS.Staging(Nw).Wres.WpresL(k, MyN) = 0
                                End If
                                If DS.Staging(Nw).Wres.RES.EL(k) < Ybase Then
                                    Exit For
                                End If
                            Next k
                        End If


                    Next
                    ' Ytop is the last left surface point, the ground beside the wall on its left.
                    Ytop = STG.SurfaceL(STG.SurfaceL.GetUpperBound(0)).Y
                    If HL > Ytop Then
                        Ybase = HL
                        For i = 0 To DS.Staging(Nw).Wres.Nd
                            If DS.Staging(Nw).Wres.RES.EL(i) < Ytop Then

                                Exit For
                            End If
                            ' Entries from the top down to that ground are replaced by ConvG·g·(HL
                            ' - EL), clamped at zero. With HL 12, EL 11, g 9.81 and ConvG 1 this
                            ' gives 9.81.
                            DS.Staging(Nw).Wres.WpresL(i, MyN) = Math.Max(MyI.ConvG * DS.Staging(0).Water.g * (Ybase - DS.Staging(Nw).Wres.RES.EL(i)), 0.0#)
                        Next i
                    End If

                End If
                ' The right face restarts its scan from the first entry.
                IndexRow2Add = 0


                ' For an inactive wall TopCDZ is still 0, so this loop does nothing and WpresR
                ' keeps its earlier values.
                For j = 0 To TopCDZ - 1
                    Ytop = Pw(Y_to_idx, j).Y
                    Ybase = Pw(Y_to_idx, j + 1).Y

                    If Pw(Y_to_idx, j).IsActive And Pw(Y_to_idx, j + 1).IsActive Then
                        ' Same interpolation as on the left face, using the right-face column and
                        ' the tip row found on the left.
                        grad = (Pw(Y_to_idx, j + 1).u - Pw(Y_to_idx, j).u) / (Ybase - Ytop)
                        gWref = Pw(Y_to_idx, j).u
                        For k = IndexRow2Add To DS.Staging(Nw).Wres.Nd

                            If DS.Staging(Nw).Wres.RES.EL(k) <= Ytop And DS.Staging(Nw).Wres.RES.EL(k) >= Ybase Then
                                DS.Staging(Nw).Wres.WpresR(k, MyN) = gWref + grad * (DS.Staging(Nw).Wres.RES.EL(k) - Ytop)
                            End If
                            If DS.Staging(Nw).Wres.RES.EL(k) < Ybase Then
                                Exit For
                            End If

                        Next k
                        If j + 1 = TopCDZ Then
                            DS.Staging(Nw).Wres.WpresR(DS.Staging(Nw).Wres.Nd, MyN) = Pw(Y_to_idx, j + 1).u
                        End If
                    Else
                        For k = IndexRow2Add To DS.Staging(Nw).Wres.Nd

                            If DS.Staging(Nw).Wres.RES.EL(k) <= Ytop And DS.Staging(Nw).Wres.RES.EL(k) >= Ybase Then
                                DS.Staging(Nw).Wres.WpresR(k, MyN) = 0.0#
                            End If
                            If DS.Staging(Nw).Wres.RES.EL(k) < Ybase And IndexRow2Add = 0 Then
                                IndexRow2Add = Math.Max(0, k - 1)
                                Exit For

                            End If

                        Next k
                    End If
                Next
                ' now adjust the right side if project is in the phreatic zone
                If STG.AnyWallIsActive AndAlso HR > STG.SurfaceR(0).Y Then ' project is in partial phreatic zone to the right
                    Ybase = HR
                    For i = 0 To DS.Staging(Nw).Wres.Nd
                        If DS.Staging(Nw).Wres.RES.EL(i) < STG.SurfaceR(0).Y Then
                            Exit For
                        End If
                        ' Right-side free water above the first right surface point, clamped at
                        ' zero. Dividing by wBar applies the pressure scaling chosen at the top.
                        DS.Staging(Nw).Wres.WpresR(i, MyN) = Math.Max(DS.Staging(0).Water.g * (Ybase - DS.Staging(Nw).Wres.RES.EL(i)) / wBar, 0.0#)

                    Next i
                End If

                ' add lined wall condition here
                If DS.Staging(Nw).S(MyN).Water.UseLining Then
                    ' With lining, a plugged side has every entry above that side's ground zeroed:
                    ' the last left surface point on the left, the first right surface point on
                    ' the right.
                    Dim Y_Lo_L As Double = STG.SurfaceL(STG.SurfaceL.GetUpperBound(0)).Y
                    Dim Y_Lo_r As Double = STG.SurfaceR(0).Y
                    Dim Y_L_min = DS.Staging(Nw).Wres.RES.x
                    Dim Y_R_Max = STG.SurfaceR(Nw)
                    If STG.WaterIsPluggedLeft Then
                        For i = 0 To DS.Staging(Nw).Wres.Nd
                            If DS.Staging(Nw).Wres.RES.EL(i) > Y_Lo_L Then DS.Staging(Nw).Wres.WpresL(i, MyN) = 0.0#
                        Next
                    End If
                    If STG.WaterIsPluggedRight Then
                        For i = 0 To DS.Staging(Nw).Wres.Nd
                            If DS.Staging(Nw).Wres.RES.EL(i) > Y_Lo_r Then DS.Staging(Nw).Wres.WpresR(i, MyN) = 0.0#
                        Next
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Computes per-wall flow. FlowQuantity is evaluated over the column range of each segment
        ''' (left margin, each gap, right margin) and scaled by 3600. Each wall then stores in
        ''' QwaterFlow the positive part of the segment on its left plus the positive part of the
        ''' segment on its right.
        ''' </summary>
        Public Shared Sub CalculateWaterFlowsMultWalls(ByRef MyN As Integer, ByRef PW(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            Dim Nw As Integer, Nwalls As Integer = DS.GetNumberOfWalls
            ' one flow value for each wall
            Dim Q(Nwalls), Qx(Nwalls) As Double
            Dim i As Integer, nx As Integer = PW.GetUpperBound(0), ny As Integer = PW.GetUpperBound(1)
            Dim flowLeft As Double
            ' *******************************************************************
            'LEFTMOST BOUNDARY
            Q(0) = FlowQuantity(PW, 0, nxW(0), Ny_A)
            Q(0) *= 3600.0#
            ' Qx(Nw) covers the gap right of wall Nw, from its right-face column to the next
            ' wall's left-face column.
            For Nw = 0 To Nwalls - 1
                Qx(Nw) = FlowQuantity(PW, nxW(Nw) + 1, nxW(Nw + 1), Ny_A)
                Qx(Nw) *= 3600.0#
            Next
            ' The last segment runs from the last wall's right face to column nx.
            Qx(Nwalls) = FlowQuantity(PW, nxW(Nwalls) + 1, nx, Ny_A)
            Qx(Nwalls) *= 3600.0#
            ' ********************
            For i = 1 To Nwalls
                ' The segment left of wall i is the gap right of wall i-1, so the two arrays share
                ' their inner values.
                Q(i) = Qx(i - 1)
            Next


            For i = 0 To Nwalls

                ' **************************

                flowLeft = Math.Max(Q(i), 0) + Math.Max(Qx(i), 0)

                ' Negative segment flows are dropped: Q of -2 and Qx of 5 store 5, and two
                ' negative values store 0.
                DS.Staging(i).S(MyN).QwaterFlow = flowLeft


            Next
        End Sub

        ''' <summary>
        ''' For every node, SVE computes SVT using the Water_EL value at the node's X for the
        ''' transient stage. SVE is then SVT minus u, which is read here and not computed. FS
        ''' becomes SVT/u only where u is positive, so nodes with u of zero or less keep their
        ''' earlier FS.
        ''' </summary>
        Public Shared Sub Calculate_GWT_SoilStresses_MultWALLS(ByRef GP(,) As MODwater.GroundWaterPoint, ByVal MyN As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef StageTransient As MOD_StageClass.Stage)
            'routine that calculates the total stresses in soil (Pw sigmaZ' SigmaX', and gw
            ' This depends on a call to CalcSoilCode that is called outside of the routine
            Dim j As Integer, i As Integer, nx As Integer = GP.GetUpperBound(0), ny As Integer = GP.GetUpperBound(1)
            Dim Xdim As Double
            ' Find the Stress block In this is structured so that it is calculated at each pont, GP
            Dim Ydim As Double
            Dim gw As Double
            Dim DumInt As Integer

            For i = 0 To nx
                For j = 0 To ny

                    Xdim = GP(i, j).X
                    Ydim = GP(i, j).Y

                    gw = Water_EL(MyN, GP(i, j).X, DS, DumInt, StageTransient)

                    GP(i, j).SVT = SVE(P3.Slabs, MyN, Xdim, Ydim, gw, 0, MyB, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)

                    GP(i, j).SVE = GP(i, j).SVT - GP(i, j).u
                    ' Guarding on u > 0 avoids dividing by zero or by a negative value.
                    If GP(i, j).u > 0.0# Then GP(i, j).FS = GP(i, j).SVT / GP(i, j).u


                Next
            Next
        End Sub

        Public Shared Sub CalculateVelocityField(ByRef Pw(,) As MODwater.GroundWaterPoint)
            ' Compute nodal velocities Vx and Vy from the scalar head H.
            ' Vx = -kx * dH/dx,  Vy = -ky * dH/dy  (Darcy's law)
            ' Interior nodes: central difference. Boundary nodes: one-sided.
            ' Also handles closed-flow nodes (Vx/Vy remain 0).
            ' *******************************************************************

            'First set Vx And Vy to 0.0#, since not all values are computed
            EnsureKyIsInitialized(Pw)
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)
            Dim i As Integer, j As Integer

            For i = 0 To nx
                For j = 0 To ny
                    Pw(i, j).Vx = 0.0#
                    Pw(i, j).Vy = 0.0#

                    If Pw(i, j).ky <= 0.0# Then
                        Pw(i, j).ky = Pw(i, j).kx
                    End If
                Next
            Next
            For i = 0 To nx
                For j = 0 To ny
                    Dim dHdx As Double, dHdy As Double
                    If Pw(i, j).IsActive Then
                        dHdx = 0.0#
                        dHdy = 0.0#
                        ' Central difference where both neighbours are active and open, otherwise a one-sided difference
                        If i > 0 AndAlso i < nx AndAlso Pw(i - 1, j).IsActive AndAlso Pw(i + 1, j).IsActive AndAlso Not Pw(i - 1, j).ClosedFlow AndAlso Not Pw(i + 1, j).ClosedFlow Then
                            Dim span As Double = Pw(i + 1, j).X - Pw(i - 1, j).X
                            If Math.Abs(span) > 1.0E-20 Then dHdx = (Pw(i + 1, j).H - Pw(i - 1, j).H) / span Else dHdx = 0.0#
                        Else

                            ' The forward difference is tried first. The backward difference is
                            ' used only when the forward one came out exactly zero, so a truly
                            ' flat forward gradient is also replaced by the backward one.
                            If i < nx AndAlso Pw(i + 1, j).IsActive AndAlso Not Pw(i + 1, j).ClosedFlow Then
                                Dim span As Double = Pw(i + 1, j).X - Pw(i, j).X
                                If Math.Abs(span) > 1.0E-20 Then dHdx = (Pw(i + 1, j).H - Pw(i, j).H) / span
                            End If

                            If dHdx = 0.0# AndAlso i > 0 AndAlso Pw(i - 1, j).IsActive AndAlso Not Pw(i - 1, j).ClosedFlow Then
                                Dim span As Double = Pw(i, j).X - Pw(i - 1, j).X
                                If Math.Abs(span) > 1.0E-20 Then dHdx = (Pw(i, j).H - Pw(i - 1, j).H) / span
                            End If
                        End If

                        ' Now look  in the y direction
                        If j > 0 AndAlso j < ny AndAlso Pw(i, j - 1).IsActive AndAlso Pw(i, j + 1).IsActive AndAlso Not Pw(i, j - 1).ClosedFlow AndAlso Not Pw(i, j + 1).ClosedFlow Then
                            ' Y decreases with j, but numerator and denominator flip together, so
                            ' dHdy is the slope with elevation. Example: H 10 at Y 12 and H 9 at Y
                            ' 10 give 0.5, and Vy = -0.5·ky, a downward flow.
                            Dim span As Double = Pw(i, j + 1).Y - Pw(i, j - 1).Y
                            If Math.Abs(span) > 1.0E-20 Then dHdy = (Pw(i, j + 1).H - Pw(i, j - 1).H) / span Else dHdy = 0.0#
                        Else
                            If j < ny AndAlso Pw(i, j + 1).IsActive AndAlso Not Pw(i, j + 1).ClosedFlow Then
                                Dim ySpan As Double = Pw(i, j + 1).Y - Pw(i, j).Y
                                If Math.Abs(ySpan) > 1.0E-20 Then dHdy = (Pw(i, j + 1).H - Pw(i, j).H) / ySpan
                            End If
                            If dHdy = 0.0# AndAlso j > 0 AndAlso Pw(i, j - 1).IsActive AndAlso Not Pw(i, j - 1).ClosedFlow Then
                                Dim ySpan As Double = Pw(i, j).Y - Pw(i, j - 1).Y
                                If Math.Abs(ySpan) > 1.0E-20 Then dHdy = (Pw(i, j).H - Pw(i, j - 1).H) / ySpan
                            End If

                        End If

                        ' Positive Vx points toward increasing X, and positive Vy points upward.
                        Dim Vx As Double = -Pw(i, j).kx * dHdx
                        Dim Vy As Double = -Pw(i, j).ky * dHdy

                        ' Zero-out velocity next to a closed boundary
                        If (i > 0 AndAlso Pw(i - 1, j).ClosedFlow) OrElse (i < nx AndAlso Pw(i + 1, j).ClosedFlow) Then Vx = 0
                        ' A closed node on either side cancels the whole vertical component, not
                        ' just the flow toward that node.
                        If (j > 0 AndAlso Pw(i, j - 1).ClosedFlow) OrElse (j < ny AndAlso Pw(i, j + 1).ClosedFlow) Then Vy = 0

                        ' Also zero the node if it is a closed node
                        If Pw(i, j).ClosedFlow Then
                            Vx = 0
                            Vy = 0
                        End If


                        Pw(i, j).Vx = Vx : Pw(i, j).Vy = Vy
                    End If
                Next
            Next

        End Sub


        ''' <summary>
        ''' Fills in missing vertical permeability. A NaN or non-positive ky takes defaultIfMissing
        ''' when one is given, otherwise kx, and the result is then raised to minKy. Infinite values
        ''' pass through unchanged. Example: ky 0 with kx 1e-5 gives 1e-5.
        ''' </summary>
        Public Shared Sub EnsureKyIsInitialized(ByRef Pw(,) As MODwater.GroundWaterPoint,
                                  Optional ByVal defaultIfMissing As Double = Double.NaN,
                                  Optional ByVal minKy As Double = 0.0#)
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)

            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    Dim kyTemp As Double = Pw(i, j).ky


                    ' When kx is also zero or negative, the defaults leave the node with ky 0,
                    ' because minKy 0 lifts a negative value only to 0.
                    If Double.IsNaN(kyTemp) OrElse kyTemp <= 0.0# Then
                        If Not Double.IsNaN(defaultIfMissing) Then
                            kyTemp = defaultIfMissing
                        Else
                            kyTemp = Pw(i, j).kx
                        End If
                    End If


                    If kyTemp < minKy Then kyTemp = minKy

                    Pw(i, j).ky = kyTemp
                Next
            Next

        End Sub

        ''' <summary>
        ''' Builds one surface point per column at the X of its water-table node. Y is the higher of
        ''' that node's elevation and head, so a head above the node raises the drawn surface. Every
        ''' Ny_A entry must be a valid row index.
        ''' </summary>
        Public Shared Function SetTransientWaterSurface(ByRef pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer) As ModBorings.SurfaceLine
            Dim PH As New List(Of MODgraphs.Dpoint)

            For i As Integer = 0 To pw.GetUpperBound(0)

                Dim WH As Double = Math.Max(pw(i, Ny_A(i)).Y, pw(i, Ny_A(i)).H)

                PH.Add(New MODgraphs.Dpoint With {.X = pw(i, Ny_A(i)).X, .Y = WH})

            Next
            Dim WaterSurface As New ModBorings.SurfaceLine

            Dim n As Integer = PH.Count - 1
            ' The surface gets its own copies of the points.
            ReDim WaterSurface.PT(0 To n)
            For i As Integer = 0 To n
                WaterSurface.PT(i) = New MODgraphs.Dpoint With {.X = PH(i).X, .Y = PH(i).Y}
            Next
            Return WaterSurface

        End Function

        ''' <summary>
        ''' Marks the water-table node of selected columns FreeToMove; UpdateWaterTableStickSlip
        ''' moves only such nodes. Flags already set are never cleared here, and columns with a
        ''' negative Ny_A are skipped.
        ''' </summary>
        Public Shared Sub SetMovableIntitialGridPoints(ByRef MyN As Integer, ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef Ny_A() As Integer, ByRef DS As MOD_DesignSection.DesignSection)
            Dim HL As Double, HR As Double, HRAvg As Double, Nw As Integer = DS.GetNumberOfWalls()
            Dim MyW As MODwater.GroundWaterStageData = DS.Staging(0).S(MyN).Water
            Dim nx = Pw.GetUpperBound(0)
            Const SMALLGRADIENT As Double = 0.000000001

            ' Nw here is the highest wall index, so 0 means a single wall.
            If Nw = 0 Then
                If MyW.UseCustomSurface = False AndAlso MyW.Z <> MyW.Zexc Then

                    ' Single wall with MyW.Z above MyW.Zexc: columns 1 through the wall's left
                    ' face may move. Otherwise columns from its right face to nx-1 may move.
                    ' Nothing is freed with a custom surface or when the two values are equal.
                    If MyW.Z > MyW.Zexc Then
                        For i As Integer = 1 To nxW(0)
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                    Else 'Zw(0) lesser than Zexc
                        For i As Integer = nxW(0) + 1 To nx - 1
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                    End If
                End If

            Else 'Several walls

                ' Compares the Ho of three nodes: column 0's water-table node, column nx's, and
                ' the one in the column midway between the last two walls' left faces.
                HL = Pw(0, Ny_A(0)).Ho
                ' CInt rounds halves to even: faces at 4 and 8 give 6, and faces at 4 and 9 give
                ' CInt(6.5) = 6.
                Dim Index As Integer = CInt((nxW(Nw) + nxW(Nw - 1)) / 2)
                HR = Pw(nx, Ny_A(nx)).Ho
                HRAvg = Pw(Index, Ny_A(Index)).Ho

                If MyW.UseCustomSurface = False Then
                    ' When the middle is lower than both ends, both outer margins may move:
                    ' columns 1 to wall 0's left face, and the last wall's right face to nx-1.
                    If HRAvg < HR And HRAvg < HL Then
                        For i As Integer = 1 To nxW(0)
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                        For i As Integer = nxW(Nw) + 1 To nx - 1
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                    ElseIf HR < HRAvg AndAlso HRAvg < HL Then 'HR lower than HRAvg
                        For i As Integer = 1 To nxW(Nw - 1)
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                    ElseIf HL < HRAvg AndAlso HRAvg < HR Then ' HL lower than HRAvg
                        ' When heads rise from left to right, columns from nx-1 back to wall 1's
                        ' right face may move. A tie among the three heads frees nothing.
                        For i As Integer = nx - 1 To nxW(1) + 1 Step -1
                            If Ny_A(i) >= 0 Then Pw(i, Ny_A(i)).FreeToMove = True
                        Next
                    End If
                End If
            End If

        End Sub

        '==================================================================================================================
        '*******************TRANSIENT FLOW**********************************************************************************
        '==================================================================================================================

        ' Helper to (re)initialize transient fields (specific storage and porosity)
        Private Shared Sub InitializeTransientFields(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyN As Integer, ByRef gw As Double)
            ' Sets SpecificStorage and Porosity on active nodes from the soil found at each node.
            ' Nodes whose lookup returns Nothing keep their earlier values.
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)
            ' A freshly reset soil code is passed to every lookup.
            Dim HP As New MOD_SoilCodes.General_SoilCode
            Call MOD_SoilCodes.Reset_SoilCode(HP)


            Dim i As Integer, j As Integer, tempSoil As MODsoils.Soil
            For i = 0 To nx
                For j = 0 To ny
                    If (Pw(i, j).IsActive) Then
                        tempSoil = DS.SoilAt_XYZ_DS(MyN, Pw(i, j).X, Pw(i, j).Y, MySoils, HP, False, False, False, P3.Slabs, P3.Borings, P3)
                        If Not tempSoil Is Nothing Then
                            Pw(i, j).SpecificStorage = GetSpecificStorageFromSoil(tempSoil, gw)
                            Pw(i, j).Porosity = GetPorosityFromSoil(tempSoil)
                        End If
                    End If
                Next
            Next


        End Sub

        'Sub to set the heads at the beginning of the transient analysis from the previous stage
        Private Shared Sub InitializeWaterHeadsFromPreviousStage(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef TransientMode As Integer)
            ' Seeds transient heads from u: H = u/gw + Y for active nodes without a defined head,
            ' and Ho takes the same value. Example: u 19.62, gw 9.81 and Y 5 give H = 7.
            Dim gw, Zw As Double

            gw = DS.Water(0).g
            If DS.ProjectInfo.UnitSystem = 1 Then gw *= 0.001 'change from kPa to MPa
            ' Zw comes from the first wall's Y and is passed to every Water_UatXYZ call.
            Zw = DS.MyWall(0).Y

            ' Mode 1 seeds every eligible node, mode 2 seeds only nodes of SoilType 1, and any
            ' other mode changes nothing. An exception stops the seeding silently and leaves the
            ' remaining nodes as they were.
            Select Case TransientMode
                Case 1
                    Try

                        For i As Integer = 0 To Pw.GetUpperBound(0)
                            For j As Integer = 0 To Pw.GetUpperBound(1)
                                If Pw(i, j).IsActive And Not Pw(i, j).DefinedHead Then
                                    'Find the current inital head and waterTable at Xentry
                                    Pw(i, j).u = Water_UatXYZ(MyN, DS, Pw(i, j).X, Pw(i, j).Y, Zw, DS.ProjectInfo)
                                    Pw(i, j).H = Pw(i, j).u / gw + Pw(i, j).Y
                                    Pw(i, j).Ho = Pw(i, j).H
                                End If
                            Next
                        Next
                    Catch ex As Exception

                    End Try

                Case 2
                    Try
                        For i As Integer = 0 To Pw.GetUpperBound(0)
                            For j As Integer = 0 To Pw.GetUpperBound(1)
                                If Pw(i, j).IsActive And Not Pw(i, j).DefinedHead AndAlso Pw(i, j).SoilType = 1 Then
                                    'Find the current inital head and waterTable at Xentry
                                    Pw(i, j).u = Water_UatXYZ(MyN, DS, Pw(i, j).X, Pw(i, j).Y, Zw, DS.ProjectInfo)
                                    Pw(i, j).H = Pw(i, j).u / gw + Pw(i, j).Y
                                    Pw(i, j).Ho = Pw(i, j).H
                                End If
                            Next
                        Next
                    Catch ex As Exception

                    End Try
                Case Else

            End Select

        End Sub

        ' Promote seepage faces AFTER moving Ny_A and BEFORE Credit block:
        ' Scan the right boundary column; if any node above the water-table node has a head above its elevation,
        ' it acts as seepage face -> convert to DefinedHead
        Private Shared Sub PromoteSeepageFace_PostSolve_NyA(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, Optional ByVal pTol As Double = 0.0001)
            ' Scans only column nx. Any active node above the water-table node whose head exceeds
            ' its own elevation by more than pTol is fixed with head equal to elevation. Example:
            ' water-table node at Y 4 and a node at Y 5 with H 5.3 → DefinedHead, H = 5. Ny_A is
            ' not changed.
            Dim nx = Pw.GetUpperBound(0), ny = Pw.GetUpperBound(1)
            Dim i5 = nx
            ' Nothing happens unless Ny_A exists, is long enough, and holds a row index within the
            ' grid for that column.
            If i5 >= 0 AndAlso Not Ny_A Is Nothing AndAlso Ny_A.Length > i5 AndAlso Ny_A(i5) >= 0 AndAlso Ny_A(i5) <= ny Then
                Dim yWT As Double = Pw(i5, Ny_A(i5)).Y
                For j6 As Integer = 0 To ny
                    If Pw(i5, j6).IsActive Then
                        ' a node above the WT whose head exceeds its elevation is saturated
                        If ((Pw(i5, j6).Y > yWT) AndAlso ((Pw(i5, j6).H - Pw(i5, j6).Y) > pTol)) Then
                            Pw(i5, j6).DefinedHead = True
                            Pw(i5, j6).H = Pw(i5, j6).Y
                        End If
                    End If
                Next
            End If
        End Sub

        ' Persistent credit across time steps for water-table motion (stick/slip)
        Private Shared Sub EnsurePersistentZCredit(ByRef Pw(,) As MODwater.GroundWaterPoint)


            ' Sizes zCredit to one entry per column and keeps existing entries on a resize.
            ' Example: 10 entries resized to 12 keep entries 0..9 and add two zeros; shrinking
            ' drops the tail.
            Dim n = Pw.GetUpperBound(0)
            If zCredit Is Nothing Then
                ReDim zCredit(n)
            ElseIf zCredit.Length <> n + 1 Then
                Dim old = zCredit
                ReDim zCredit(n)
                Dim copyN As Integer = Math.Min(old.Length, zCredit.Length)
                For i2 As Integer = 0 To copyN - 1 : zCredit(i2) = old(i2) : Next
                For i2 As Integer = copyN To n : zCredit(i2) = 0.0 : Next
            End If


        End Sub

        ''' <summary>
        ''' Moves the water table by stick/slip. For each FreeToMove water-table node, downward flux
        ''' across the cell below adds credit to the column. Once the credit reaches 0.75 of the
        ''' cell height, the water table drops one row and that amount is taken back. Upward flux
        ''' adds nothing, so the water table only falls. Returns the number of columns that moved in
        ''' this call.
        ''' </summary>
        Private Shared Function UpdateWaterTableStickSlip(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, ByVal dt As Double, Optional ByVal allowUpward As Boolean = False) As Integer
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)


            If zCredit Is Nothing OrElse zCredit.Length <> nx + 1 Then EnsurePersistentZCredit(Pw)

            Dim movesThisStep As Integer = 0

            For i As Integer = 0 To nx

                ' A Ny_A shorter than the grid ends the scan early.
                If Ny_A Is Nothing OrElse i >= Ny_A.Length Then Exit For

                Dim jWT As Integer = Ny_A(i)

                ' The water-table row needs a row below it, so the bottom row and negative rows
                ' are skipped.
                If jWT < 0 OrElse jWT >= ny Then Continue For

                ' Strict guard: consider movement only if the cell specified is free to move

                If (Not Pw(i, jWT).IsActive) OrElse (Not Pw(i, jWT + 1).IsActive) OrElse (Not Pw(i, jWT).FreeToMove) Then Continue For
                ' A zero cell height is replaced by 1.0.
                Dim delZ As Double = Math.Abs(Pw(i, jWT + 1).Y - Pw(i, jWT).Y)
                If delZ <= 0.0# Then delZ = 1.0# ' safeguard


                ' Harmonic mean of ky across the interface (water table face)
                Dim ky1 As Double = Math.Max(Pw(i, jWT).ky, 1.0E-12)
                Dim ky2 As Double = Math.Max(Pw(i, jWT + 1).ky, 1.0E-12)
                ' The lower permeability dominates: ky of 1e-4 and 1e-6 give 2e-10/1.01e-4, about
                ' 1.98e-6.
                Dim kEff As Double = (2.0# * ky1 * ky2) / (ky1 + ky2)
                ' Positive when the water-table node's head exceeds the head below, which drives
                ' water downward out of the cell.
                Dim dHdz As Double = (Pw(i, jWT).H - Pw(i, jWT + 1).H) / delZ
                Dim Vz As Double = kEff * dHdz
                If Vz < 0.0# Then Vz = 0.0# ' For now for the WT...
                ' Available void for that column ~ one layer of thickness

                Dim phi As Double = Math.Max(Pw(i, jWT).Porosity, 0.0#)
                Dim thR As Double = Math.Max(Pw(i, jWT).WaterContentResidual, 0)
                ' The release is floored at 0.05, so each step adds at most 20·Vz·dt of credit.
                Dim dtheta As Double = Math.Max(phi - thR, 0.05)
                ' Kinematic wave: accumulate "motion credit" by flux displaced
                zCredit(i) += Vz * dt / Math.Max(dtheta, 1.0E-09)
                ' Allow stored credit to exceed one layer up to a safe cap

                Dim layerCap As Double = 2.0# * delZ
                ' The cap of two cell heights stops a long run of flux from piling up credit; at
                ' most one move per column happens per call.
                If zCredit(i) > layerCap Then zCredit(i) = layerCap

                ' Promote WT movement when credit >= 75% of the layer thickness
                If zCredit(i) >= 0.75 * delZ Then
                    'Deactivate the current water-table node
                    Pw(i, jWT).DefinedHead = False
                    ' The old node leaves the solution as an inactive node above the water table.
                    Pw(i, jWT).FreeToMove = False
                    Pw(i, jWT).IsActive = False
                    Pw(i, jWT).IsAboveGWT = True


                    'Set same column downward to next index as WT head and defined head node
                    Dim nextIndex As Integer = jWT + 1
                    ' Example: a cell height of 0.5 gives a threshold of 0.375. Credit of 0.4
                    ' moves the water table down one row and leaves 0.025.
                    Ny_A(i) = nextIndex
                    Pw(i, nextIndex).DefinedHead = True
                    Pw(i, nextIndex).FreeToMove = True
                    Pw(i, nextIndex).H = Pw(i, nextIndex).Y
                    Pw(i, nextIndex).IsActive = True

                    ' The leftover credit carries into the next step.
                    zCredit(i) -= 0.75 * delZ   ' retain leftover credit
                    If zCredit(i) < 0.0# Then zCredit(i) = 0.0#
                    movesThisStep += 1
                End If
            Next

            Return movesThisStep
        End Function


        ''' <summary>
        ''' For each column whose node at the Previous_NyA row has FreeToMove cleared
        ''' (UpdateWaterTableStickSlip clears it on the node it leaves), the current water-table
        ''' node is fixed again with head at its elevation and made free to move, if it is active.
        ''' Previous_NyA must have an entry for every column in Ny_A's range.
        ''' </summary>
        Private Shared Sub PostStepWTNodeHygiene(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, ByRef Previous_NyA() As Integer)
            ' Post-step hygiene: ensure cells that stopped moving are actually saturated at WT elevation.
            Dim nx = Pw.GetUpperBound(0)
            Dim ny = Pw.GetUpperBound(1)
            If Ny_A Is Nothing Then Return
            For i As Integer = 0 To nx
                If i >= Ny_A.Length Then Exit For

                ' The loops clone Previous_NyA once and never refresh it, so this always tests the
                ' row that held the water table when the transient run began.
                If Not Pw(i, Previous_NyA(i)).FreeToMove Then
                    Dim jWT As Integer = Ny_A(i)
                    If jWT >= 0 AndAlso jWT <= ny Then
                        If Pw(i, jWT).IsActive Then

                            Pw(i, jWT).DefinedHead = True
                            Pw(i, jWT).FreeToMove = True
                            Pw(i, jWT).H = Pw(i, jWT).Y

                        End If
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' Adaptive time stepping, with an optional second phase for strong permeability contrast
        ''' below the water table. Each pass snapshots credit, Ny_A and nodal state and solves one
        ''' step. It then either reverts and shrinks the step, or accepts it, moves the water table
        ''' and grows the step. Every 1000 attempted steps the maximum step is relearned from
        ''' history. The loop ends at the target time, at the iteration limit, or after enough
        ''' steady steps, and the final water surface is then stored on the stage.
        ''' </summary>
        Private Shared Sub PerformTransientTimeSteppingLoop_MultiPhase(ByRef MyST As MOD_StageClass.Stage, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim currentTime As Double = 0.0R
            ' Simulated time is kept in seconds; TransientDuration is scaled by 86400.
            Dim targetTime As Double = MyST.Water.TransientDuration * 86400.0R

            ' ANALYZE PERMEABILITY RATIO
            Dim permeabilityRatio As Double = AnalyzePermeabilityRatioBelowWaterTable(MyST.Pwp, Ny_A)
            ' 1296000 seconds is the 15 days named in the comment.
            Dim requiresTwoPhaseFlow As Boolean = (permeabilityRatio > 500 AndAlso targetTime > 1296000) ' > 15 days

            ' PHASE MANAGEMENT
            Dim currentPhase As Integer = 1
            ' Phase 2 is first looked for after 15% of the target time.
            Dim expectedTransitionTime As Double = targetTime * 0.15
            Dim phaseTransitionDetected As Boolean = False
            Dim phase1MaxTimeStep As Double = Double.NaN
            Dim hardCutoffPhase2Time As Double = -1

            ' TIME STEP PARAMETERS
            Dim TSecs As Double = 0.1
            Dim minTimeStepFixed As Double = 0.025
            ' In two-phase mode the first maximum step scales with the ratio: a ratio of 2000
            ' gives 2.0. Otherwise it is 5.0.
            Dim initialMaxTimeStep As Double = If(requiresTwoPhaseFlow, permeabilityRatio / 1000, 5.0)
            Dim currentMaxTimeStep As Double = initialMaxTimeStep
            Dim itersAllowed As Integer = 100000

            ' Above a ratio of 1000, the expected transition is capped at 1,000,000 seconds and
            ' becomes the hard cutoff for phase 2, and the iteration budget grows to 10,000,000.
            If (requiresTwoPhaseFlow) Then
                If permeabilityRatio > 1000 Then
                    expectedTransitionTime = Math.Min(expectedTransitionTime, 1000000.0)
                    hardCutoffPhase2Time = expectedTransitionTime
                    itersAllowed *= 100

                End If

            End If

            Dim totalIterationCount As Integer = 0
            Dim learningInterval As Integer = 1000
            Dim successfulSteps As Integer = 0
            Dim failedSteps As Integer = 0
            Dim timeStepHistory As New List(Of Double)
            Dim attemptedHistory As New List(Of Double)
            Dim learningCyclesPerformed As Integer = 0
            Dim significantTimeStepDrops As New List(Of Double)
            Dim stepsSinceSignificantDrop As Integer = 0
            Dim learningThreshold As Double = currentMaxTimeStep * 0.1
            Dim recentFailedSteps As Integer = 0
            Dim stepsAtMaxTimeLimitSinceLastAdjustment As Integer = 0

            ' CONVERGENCE PARAMETERS
            Dim steadyMinStepsAtWT As Integer = 5 'Constant for steady state detection
            Dim consecutiveSteadySteps As Integer = 0
            Dim convergenceTolerance As Double = MyST.Water.ConvergenceTolerance

            ' ADJUST SETTINGS FOR HIGH PERMEABILITY RATIO
            AdjustSteadyStateDetectionForPermeabilityRatio(permeabilityRatio, steadyMinStepsAtWT, convergenceTolerance, expectedTransitionTime, targetTime)
            ' The call above raised expectedTransitionTime to at least its share of the target,
            ' after the hard cutoff had been taken from the earlier value. Example: target
            ' 2,592,000 s and ratio 2000: the transition time 388,800 becomes 777,600 while the
            ' cutoff stays at 388,800. The required steady steps become 5·5 = 25, and this check
            ' then lifts them to 2000.
            If permeabilityRatio > 1000 Then
                steadyMinStepsAtWT = CInt(Math.Max(steadyMinStepsAtWT, permeabilityRatio))
            End If

            ' INITIALIZE ARRAYS
            Dim prevNy_A(Ny_A.GetUpperBound(0)) As Integer
            ' Cloned once for PostStepWTNodeHygiene and never refreshed.
            Dim Previous_NyA() As Integer = DirectCast(Ny_A.Clone(), Integer())
            ' Passed by reference to the solver, which writes back the relaxation factor that
            ' converged, so each step starts from the last successful value.
            Dim ConvergedRelaxationHigh As Double = 0.05

            ' INITIALIZE CREDIT ARRAY IF NEEDED
            EnsureCredit(MyST.Pwp.GetUpperBound(0) + 1)

            Dim startTime As Date = Date.Now
            Dim consecutiveFailedSteps As Integer = 0


            ' MAIN TIME STEPPING LOOP
            While currentTime < targetTime AndAlso totalIterationCount < itersAllowed


                ' Counts every attempted step, successful or not, against itersAllowed.
                totalIterationCount += 1

                ' AUTONOMOUS PHASE TRANSITION DETECTION
                If requiresTwoPhaseFlow AndAlso Not phaseTransitionDetected Then
                    ' Detection waits until after the expected transition time and then looks for
                    ' a sharp fall in accepted step sizes.
                    If currentTime > expectedTransitionTime Then
                        If DetectPhaseTransition(timeStepHistory, attemptedHistory, currentTime, expectedTransitionTime, currentMaxTimeStep) Then
                            phaseTransitionDetected = True
                            phase1MaxTimeStep = currentMaxTimeStep
                            ExecutePhaseTransition(currentMaxTimeStep, timeStepHistory, attemptedHistory, learningCyclesPerformed, currentPhase, currentTime)
                            currentPhase = 2
                        End If
                    End If
                End If

                ' FIXED TIME PHASE CONTROL (back-up if there is no detection)
                If hardCutoffPhase2Time > 0 AndAlso currentTime > hardCutoffPhase2Time Then
                    ' The hard cutoff switches to phase 2 without calling ExecutePhaseTransition,
                    ' so on this path the history is kept and the maximum step is not lowered to
                    ' 10.
                    currentPhase = 2
                    expectedTransitionTime = hardCutoffPhase2Time
                    phaseTransitionDetected = True
                End If

                ' STORE TIME-STEP BEGINNING CONDITIONS 
                Dim previousCreditBeforeTimeStep As Double() = DirectCast(zCredit.Clone(), Double())
                ' Ny_A is copied into prevNy_A, not shared, so a revert can write the old rows
                ' back.
                Array.Copy(Ny_A, prevNy_A, Ny_A.Length)

                ' ADJUST TIME STEP TO AVOID OVERSHOOTING TARGET TIME
                If currentTime + TSecs > targetTime Then
                    ' Shortens the last step so it lands exactly on the target time.
                    TSecs = targetTime - currentTime
                End If

                Dim attemptedTimeStep As Double = TSecs

                ' STORE PREVIOUS STATE FOR TIME STEPPING
                StoreCurrentStateAsPrevious(MyST.Pwp)

                ' APPLY FRONT STORAGE BOOST
                ApplyFrontStorageBoost(MyST.Pwp, Ny_A)

                ' SOLVE TIME STEP
                Dim stepSuccess As Boolean = SolveTransientTimeStepInitialCodeAdaptiveRelaxation(MyST.Pwp, TSecs, MyST.Water, Ny_A, nxW, nyW, MyN, DS, P3, ConvergedRelaxationHigh)

                ' Failure path: the step is cut to two thirds with a floor of 0.025 (0.3 becomes
                ' 0.2). Credit, heads, flags and Ny_A then go back to the snapshot, and hygiene
                ' fixes the water-table nodes again. This loop has no consecutive-failure limit;
                ' only itersAllowed bounds it.
                If Not stepSuccess Then
                    ' REDUCE DT by repeated time step cutting
                    TSecs = Math.Max(minTimeStepFixed, TSecs / 1.5)
                    ' A failure also restarts the no-movement count.
                    consecutiveNoWTMove = 0
                    consecutiveFailedSteps += 1
                    failedSteps += 1
                    recentFailedSteps += 1
                    attemptedHistory.Add(attemptedTimeStep)
                    If requiresTwoPhaseFlow AndAlso Not phaseTransitionDetected Then
                        TrackTimeStepDrop(significantTimeStepDrops, attemptedTimeStep, TSecs)
                    End If

                    ' Reset credit and revert GW head to the previous time step
                    zCredit = previousCreditBeforeTimeStep

                    ' revert head to previous converged values
                    RestoreHeadsFromPrev(MyST.Pwp)

                    ' revert Ny_A  to previous converged values
                    Array.Copy(prevNy_A, Ny_A, Ny_A.Length)

                    ' Make Any column that did not move set defined and freetomove
                    PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)

                Else
                    Dim stepAccepted As Boolean

                    ' UPDATE TIME STEP POLICY based on convergence and phase
                    If requiresTwoPhaseFlow AndAlso permeabilityRatio > 1000 Then
                        ' The phase-aware policy is used only for ratios above 1000; otherwise the
                        ' single policy applies. Both may change TSecs through ByRef.
                        stepAccepted = UpdateTimeStepPolicyForHighPermeabilityContrast(MyST.Pwp, prevNy_A, Ny_A, TSecs, minTimeStepFixed, currentMaxTimeStep, permeabilityRatio, currentPhase)
                    Else
                        stepAccepted = UpdateTimeStepPolicy(prevNy_A, Ny_A, TSecs, minTimeStepFixed, currentMaxTimeStep)
                    End If
                    ' A rejected step keeps the smaller TSecs chosen by the policy and restores
                    ' the same snapshot as a failed solve.
                    If Not stepAccepted Then
                        ' Step rejected - treat as failed and retry
                        failedSteps += 1
                        recentFailedSteps += 1
                        attemptedHistory.Add(attemptedTimeStep)
                        If requiresTwoPhaseFlow AndAlso Not phaseTransitionDetected Then
                            TrackTimeStepDrop(significantTimeStepDrops, attemptedTimeStep, TSecs)
                        End If
                        ' zCredit is replaced by the snapshot array itself rather than copied
                        ' into.
                        zCredit = previousCreditBeforeTimeStep
                        RestoreHeadsFromPrev(MyST.Pwp)
                        Array.Copy(prevNy_A, Ny_A, Ny_A.Length)
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)
                        consecutiveFailedSteps += 1
                    Else


                        ' Seepage face promotion (if any) has moved Ny_A to correct value based on where those seepage faces are.
                        PromoteSeepageFace_PostSolve_NyA(MyST.Pwp, Ny_A)

                        ' Ensure persistent Credit is initialized
                        EnsurePersistentZCredit(MyST.Pwp)

                        ' Stick - slip WT movement
                        Dim movesThisStep As Integer = UpdateWaterTableStickSlip(MyST.Pwp, Ny_A, TSecs, False)

                        ' Any above-WT Pw cells that stopped moving get set a return to defined head
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)

                        ' Record successful performance
                        successfulSteps += 1
                        ' Only accepted steps enter timeStepHistory, while attemptedHistory
                        ' records every attempt.
                        timeStepHistory.Add(TSecs)
                        attemptedHistory.Add(attemptedTimeStep)

                        ' A successful time step at maximum time step
                        If Math.Abs(TSecs - currentMaxTimeStep) < 0.01 Then
                            ' A step within 0.01 of the current maximum counts as running at the
                            ' limit.
                            stepsAtMaxTimeLimitSinceLastAdjustment += 1
                        End If

                        ' IF two-phase, count successful time steps below the learning threshold
                        If requiresTwoPhaseFlow AndAlso Not phaseTransitionDetected Then
                            If TSecs < learningThreshold Then
                                stepsSinceSignificantDrop += 1
                            Else
                                stepsSinceSignificantDrop = 0
                            End If
                        End If

                        ' Update time and step-size
                        currentTime += TSecs

                        ' currentTime is advanced by the step just solved, and the next attempt
                        ' grows by 5%.
                        TSecs = TSecs * 1.05  ' Slow growth

                        ' WITH SUFFICIENT TIMESTEP HISTORY, DETERMINE NEW MAXTIMESTEP
                        If successfulSteps + failedSteps > 0 AndAlso (successfulSteps + failedSteps) Mod learningInterval = 0 Then
                            ' A learning cycle fires on an accepted step when the attempted-step
                            ' total is a multiple of 1000. If the 1000th attempt fails, learning
                            ' waits for the next multiple.
                            learningCyclesPerformed += 1

                            ' LEARNING BLEND
                            Dim newMaxTimeStep As Double
                            ' Phase-2 learning is capped relative to phase1MaxTimeStep.
                            If requiresTwoPhaseFlow AndAlso currentPhase = 2 Then
                                newMaxTimeStep = LearnOptimalMaxTimeStepPhase2(currentMaxTimeStep, timeStepHistory, attemptedHistory, successfulSteps, failedSteps, stepsAtMaxTimeLimitSinceLastAdjustment, learningCyclesPerformed, phase1MaxTimeStep)
                                ' phase1MaxTimeStep defaults to 10 when no transition has set it,
                                ' so later phase-2 cycles cap the maximum at 5.
                                If Double.IsNaN(phase1MaxTimeStep) Then
                                    phase1MaxTimeStep = 10.0
                                End If
                            Else
                                newMaxTimeStep = LearnOptimalMaxTimeStep(currentMaxTimeStep, timeStepHistory, attemptedHistory, successfulSteps, failedSteps, stepsAtMaxTimeLimitSinceLastAdjustment, learningCyclesPerformed, initialMaxTimeStep)
                                If Double.IsNaN(phase1MaxTimeStep) Then
                                    phase1MaxTimeStep = 10.0
                                End If
                            End If
                            Dim changeInMax As Double = Math.Abs(newMaxTimeStep - currentMaxTimeStep)

                            currentMaxTimeStep = newMaxTimeStep

                            ' ENHANCEMENT FOR PHASE 1
                            If Not requiresTwoPhaseFlow OrElse currentPhase = 1 Then
                                ' failedRatio divides the failures since the last cycle by the
                                ' all-time total. Example: 40 recent failures out of 3,000
                                ' attempts give about 0.013. With more than 800 successes, from
                                ' the third cycle on the maximum doubles, up to 3600.
                                Dim failedRatio As Double = CDbl(recentFailedSteps) / CDbl(Math.Max(1, successfulSteps + failedSteps))
                                If successfulSteps > 800 AndAlso failedRatio < 0.02 AndAlso learningCyclesPerformed >= 3 Then
                                    Dim enhance As Double = If(currentPhase = 2, 1.2, 2.0)
                                    currentMaxTimeStep = Math.Min(currentMaxTimeStep * enhance, 3600.0)
                                End If
                            End If

                            ' RESET STEP TRACKING
                            stepsAtMaxTimeLimitSinceLastAdjustment = 0
                            recentFailedSteps = 0

                            ' TRIM HISTORY
                            If timeStepHistory.Count > 500 Then

                                ' Only the last 500 entries of each history are kept.
                                timeStepHistory.RemoveRange(0, timeStepHistory.Count - 500)
                                attemptedHistory.RemoveRange(0, attemptedHistory.Count - 500)

                            End If
                        End If

                        ' EVALUATE CONVERGENCE CONDITIONS 
                        Dim maxStepCheck As Double = If(requiresTwoPhaseFlow, targetTime * 0.3, targetTime * 0.1)
                        ' Steady checks start after 50 iterations and after 30% (two-phase) or 10%
                        ' of the target time.
                        If totalIterationCount >= 50 AndAlso currentTime >= maxStepCheck Then
                            Dim maxHeadChange As Double = CalculateMaxHeadChange(MyST.Pwp)
                            ' A steady step needs every active head within tolerance of its
                            ' start-of-step value and no water-table move. Any other step restarts
                            ' the count.
                            If maxHeadChange < convergenceTolerance AndAlso movesThisStep = 0 Then
                                consecutiveSteadySteps += 1
                            Else
                                consecutiveSteadySteps = 0
                            End If
                            If consecutiveSteadySteps >= steadyMinStepsAtWT Then
                                Exit While
                            End If
                        End If

                        consecutiveFailedSteps = 0
                    End If
                End If

            End While

            ' FINAL RESULTS
            Dim endTime As Date = Date.Now
            Dim totalTime As Double = endTime.Subtract(startTime).TotalSeconds

            ' CALCULATE FINAL SUCCESS RATE
            Dim finalSuccessRate As Double = 100.0 * CDbl(successfulSteps) / Math.Max(1, successfulSteps + failedSteps)


            ' Update water surface
            If zCredit IsNot Nothing Then
                ' In columns 1..nx-1, a water-table node that is fixed and free to move is lowered
                ' by its leftover credit, so partial progress toward the next row shows in the
                ' surface. Example: Y 6.0 with credit 0.2 becomes 5.8, and H follows.
                For i As Integer = 1 To MyST.Pwp.GetUpperBound(0) - 1
                    Dim jWT = Ny_A(i)
                    If MyST.Pwp(i, jWT).DefinedHead And MyST.Pwp(i, jWT).FreeToMove Then
                        MyST.Pwp(i, jWT).Y -= zCredit(i)
                        MyST.Pwp(i, jWT).H = MyST.Pwp(i, jWT).Y

                    End If
                Next

                ' The stored surface is built from the adjusted nodes and flagged as calculated.
                MyST.Water.TransientSurface = SetTransientWaterSurface(MyST.Pwp, Ny_A)
                MyST.Water.TransientSurfaceIsCalculated = True
            End If

        End Sub

        'Check whether a transition to phase 2 occured
        Private Shared Function DetectPhaseTransition(ByRef timeStepHistory As List(Of Double), ByRef attemptedHistory As List(Of Double), ByVal currentTime As Double, ByVal expectedTransitionTime As Double, ByVal currentMaxTimeStep As Double) As Boolean
            ' Only check for transition after expected transition time
            If currentTime < expectedTransitionTime Then
                ' Repeats the caller's time test so the function stands on its own.
                Return False
            End If


            ' Need sufficient history to detect pattern
            If timeStepHistory.Count < 200 Then
                ' Needs 200 accepted steps: the last 100 and the 100 before them.
                Return False
            End If


            ' Look at recent time step patterns
            Dim recentSteps As List(Of Double) = timeStepHistory.Skip(Math.Max(0, timeStepHistory.Count - 100)).Take(100).ToList()
            Dim previousSteps As List(Of Double) = timeStepHistory.Skip(Math.Max(0, timeStepHistory.Count - 200)).Take(100).ToList()

            If previousSteps.Count < 50 Then
                Return False
            End If


            ' Calculate time step statistics
            Dim recentAvg As Double = recentSteps.Average()
            Dim previousAvg As Double = previousSteps.Average()

            ' Look for a sharp drop in the recent time steps
            Dim timeStepRatio As Double = previousAvg / Math.Max(recentAvg, 0.001)
            ' A transition is a drop of more than three times in average step size, with the
            ' recent average floored at 0.001. Example: an earlier average of 6 and a recent one
            ' of 1.5 give a ratio of 4, so this returns True.
            If timeStepRatio > 3.0 Then
                Return True
            End If


            Return False
        End Function

        'Set-up if shift to Phase 2 detected 
        Private Shared Sub ExecutePhaseTransition(ByRef maxTimeStepSeconds As Double, ByRef timeStepHistory As List(Of Double), ByRef attemptedHistory As List(Of Double), ByRef learningCycleCount As Integer, ByRef currentPhase As Integer, ByVal currentTime As Double)


            ' Reset learning system for Phase 2
            timeStepHistory.Clear()
            ' Clearing both histories and the cycle count makes phase-2 learning start fresh.
            ' currentPhase is not changed here; the caller sets it.
            attemptedHistory.Clear()
            learningCycleCount = 0

            ' Apply conservative maximum in Phase 2
            maxTimeStepSeconds = Math.Min(maxTimeStepSeconds, 10.0)
        End Sub

        'Learn the largest time step that works in phase 2
        Private Shared Function LearnOptimalMaxTimeStepPhase2(ByVal currentMaxTimeStep As Double, ByRef timeStepHistory As List(Of Double), ByRef attemptedHistory As List(Of Double), ByVal successfulSteps As Integer, ByVal failedSteps As Integer, ByVal stepsAtMaxLimit As Integer, ByVal learningCycle As Integer, ByVal phase1MaxTimeStep As Double) As Double

            ' Phase-2 rule: raises the maximum step only when nearly all steps succeed and most of
            ' them ran at the limit, cuts it when success is low, and never goes below 0.5.
            Dim totalSteps As Integer = successfulSteps + failedSteps
            If totalSteps = 0 Then Return currentMaxTimeStep

            Dim successRate As Double = CDbl(successfulSteps) / CDbl(totalSteps)
            ' The percentage of accepted steps that ran at the current maximum.
            Dim maxLimitUsageRate As Double = CDbl(stepsAtMaxLimit) / CDbl(Math.Max(1, successfulSteps)) * 100.0

            Dim newMaxTimeStep As Double = currentMaxTimeStep

            'Adjust according to the success rate
            If successRate >= 0.95 AndAlso maxLimitUsageRate > 70 Then
                ' Example: 96% success with 75% of steps at the limit gives ×1.2, and 65% success
                ' gives ×0.5.
                newMaxTimeStep = currentMaxTimeStep * 1.2
            ElseIf successRate >= 0.9 AndAlso maxLimitUsageRate > 50 Then
                newMaxTimeStep = currentMaxTimeStep * 1.1
            ElseIf successRate < 0.7 Then
                newMaxTimeStep = currentMaxTimeStep * 0.5
            ElseIf successRate < 0.85 Then
                newMaxTimeStep = currentMaxTimeStep * 0.7
            End If

            newMaxTimeStep = Math.Max(0.5, newMaxTimeStep)

            'Apply Limits
            If stepsAtMaxLimit > 900 Then
                ' More than 900 steps at the limit doubles the result and returns before the 30
                ' and phase-1 caps apply.
                newMaxTimeStep = newMaxTimeStep * 2.0
                Return newMaxTimeStep
            Else
                newMaxTimeStep = Math.Min(30.0, newMaxTimeStep)

                ' Hard cap at a percentage of Phase 1 max
                If Not Double.IsNaN(phase1MaxTimeStep) Then
                    ' Example: a phase1MaxTimeStep of 10 caps the result at 5.
                    newMaxTimeStep = Math.Min(newMaxTimeStep, phase1MaxTimeStep * 0.5)
                End If

                Return newMaxTimeStep
            End If
        End Function
        ''' <summary>
        ''' Records the shrink ratio whenever the attempted step was more than twice the step that
        ''' followed, keeping the 50 most recent ratios.
        ''' </summary>
        Private Shared Sub TrackTimeStepDrop(ByRef recentDrops As List(Of Double), ByVal attemptedStep As Double, ByVal actualStep As Double)
            If attemptedStep > actualStep * 2.0 Then
                recentDrops.Add(attemptedStep / actualStep)
                If recentDrops.Count > 50 Then recentDrops.RemoveAt(0)
            End If
        End Sub

        ''' <summary>
        ''' Single-phase adaptive stepping with the same snapshot, revert, accept and learning cycle
        ''' as the multi-phase loop. It starts each solve from relaxation 0.05 and gives up after
        ''' more than 20 failed solves in a row.
        ''' </summary>
        Private Shared Sub PerformTransientTimeSteppingLoop_FixedTimeStep(ByRef MyST As MOD_StageClass.Stage, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' simpler alternative to PerformTransientTimeSteppingLoop_MultiPhase, with a single phase
            ' Initialize time tracking
            Dim currentTime As Double = 0.0R
            Dim targetTime As Double = MyST.Water.TransientDuration * 86400.0R

            ' INITIALIZE TIME STEP PARAMETERS (like the learning method)
            Dim TSecs As Double = 0.1
            Dim minTimeStepFixed As Double = 0.025
            Dim maxTimeStep As Double = 5.0
            Dim initialMaxTimeStep As Double = maxTimeStep
            Dim itersAllowed As Integer = 100000
            Dim stepsThisTimeStep As Integer = 0
            Dim learningInterval As Integer = 1000
            Dim successfulSteps As Integer = 0
            Dim failedSteps As Integer = 0
            Dim timeStepHistory As New List(Of Double)
            Dim attemptedHistory As New List(Of Double)
            Dim learningCyclesPerformed As Integer = 0
            Dim recentFailedSteps As Integer = 0
            Dim stepsAtMaxTimeLimitSinceLastAdjustment As Integer = 0

            ' CONVERGENCE PARAMETERS
            Dim steadyMinStepsAtWT As Integer = 10 ' Constant for steady state detection
            Dim consecutiveSteadySteps As Integer = 0
            Dim convergenceTolerance As Double = MyST.Water.ConvergenceTolerance
            Dim prevNy_A(Ny_A.GetUpperBound(0)) As Integer
            Dim Previous_NyA() As Integer = DirectCast(Ny_A.Clone(), Integer())

            ' EnsureCredit keeps existing credit when the length already matches, so credit from
            ' an earlier run carries over.
            EnsureCredit(MyST.Pwp.GetUpperBound(0) + 1)

            Dim minSteadyTime As Double = EstimateMinSteadyTimeSeconds(MyST.Pwp)

            ' CONSECUTIVE FAILURES COUNTER
            Dim consecutiveFailures As Integer = 0
            Dim iterAllowed As Integer = 20 ' maximum number of consecutive failed time steps

            Dim permeabilityRatio As Double = AnalyzePermeabilityRatioBelowWaterTable(MyST.Pwp, Ny_A)
            AdjustSteadyStateDetectionForPermeabilityRatio(permeabilityRatio, steadyMinStepsAtWT, convergenceTolerance, minSteadyTime, targetTime)

            ' The required steady count is at least the permeability ratio. Example: a ratio of 50
            ' triples the base 10 to 30, and this line then lifts it to 50.
            steadyMinStepsAtWT = CInt(Math.Max(steadyMinStepsAtWT, permeabilityRatio))


            Dim startTime As Date = Date.Now
            ' MAIN TIME STEPPING LOOP
            While currentTime < targetTime AndAlso stepsThisTimeStep < itersAllowed

                stepsThisTimeStep += 1

                ' STORE TIME-STEP BEGINNING CONDITIONS (by saving these up front we can simply return to them is we need to revert due to failure)
                Dim previousCreditBeforeTimeStep As Double() = DirectCast(zCredit.Clone(), Double())

                Array.Copy(Ny_A, prevNy_A, Ny_A.Length)

                ' AVOID OVERSHOOTING TARGET TIME
                If currentTime + TSecs > targetTime Then
                    TSecs = targetTime - currentTime
                End If

                ' SET ATTEMPTED TIME STEP
                Dim attemptedTimeStep As Double = TSecs

                ' STORE PREVIOUS STATE FOR TIME STEPPING
                StoreCurrentStateAsPrevious(MyST.Pwp)

                ' APPLY FRONT STORAGE BOOST

                ApplyFrontStorageBoost(MyST.Pwp, Ny_A)

                ' SOLVE TIME STEP

                Dim stepSuccess As Boolean = SolveTransientTimeStepInitialCodeAdaptiveRelaxation(MyST.Pwp, TSecs, MyST.Water, Ny_A, nxW, nyW, MyN, DS, P3)

                ' Same revert sequence as in the multi-phase loop.
                If Not stepSuccess Then
                    ' REDUCE DT by repeated time step cutting
                    TSecs = Math.Max(minTimeStepFixed, TSecs / 1.5)
                    consecutiveNoWTMove = 0
                    consecutiveFailures += 1
                    failedSteps += 1
                    recentFailedSteps += 1
                    attemptedHistory.Add(attemptedTimeStep)

                    ' Reset credit and revert GW head to the previous time step
                    zCredit = previousCreditBeforeTimeStep

                    ' revert head to previous converged values
                    RestoreHeadsFromPrev(MyST.Pwp)

                    ' revert Ny_A  to previous converged values
                    Array.Copy(prevNy_A, Ny_A, Ny_A.Length)

                    ' Make Any column that did not move set defined and freetomove
                    PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)
                    ' Returning here skips the water surface update, so this run does not set
                    ' TransientSurfaceIsCalculated.
                    If consecutiveFailures > iterAllowed Then
                        Return
                    End If

                Else
                    ' Any successful solve resets the failure count, even when the policy then
                    ' rejects the step.
                    consecutiveFailures = 0

                    ' UPDATE TIME STEP POLICY
                    If Not UpdateTimeStepPolicy(prevNy_A, Ny_A, TSecs, minTimeStepFixed, maxTimeStep) Then
                        ' Step rejected - treat as failed and retry
                        failedSteps += 1
                        recentFailedSteps += 1
                        attemptedHistory.Add(attemptedTimeStep)
                        zCredit = previousCreditBeforeTimeStep
                        RestoreHeadsFromPrev(MyST.Pwp)
                        Array.Copy(prevNy_A, Ny_A, Ny_A.Length)
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)
                    Else
                        ' Seepage face promotion (if any) has moved Ny_A to correct value based on where those seepage faces are.
                        PromoteSeepageFace_PostSolve_NyA(MyST.Pwp, Ny_A)

                        ' Ensure persistent Credit is initialized
                        EnsurePersistentZCredit(MyST.Pwp)

                        ' Stick - slip WT movement
                        Dim movesThisStep As Integer = UpdateWaterTableStickSlip(MyST.Pwp, Ny_A, TSecs, False)

                        ' Any above-WT Pw cells that stopped moving get set a return to defined head
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)

                        ' RECORD SUCCESSFUL PERFORMANCE
                        successfulSteps += 1
                        timeStepHistory.Add(TSecs)
                        attemptedHistory.Add(attemptedTimeStep)

                        ' A step within 0.01 of the current maximum counts as running at the
                        ' limit.
                        If Math.Abs(TSecs - maxTimeStep) < 0.01 Then
                            stepsAtMaxTimeLimitSinceLastAdjustment += 1
                        End If

                        ' UPDATE TIME AND STEP-SIZE
                        currentTime += TSecs
                        TSecs = TSecs * 1.05  ' Slow growth

                        ' Use learning system to determine the maximum time step
                        If successfulSteps + failedSteps > 0 AndAlso (successfulSteps + failedSteps) Mod learningInterval = 0 Then
                            learningCyclesPerformed += 1
                            Dim newMaxTimeStep As Double = LearnOptimalMaxTimeStep(maxTimeStep, timeStepHistory, attemptedHistory, successfulSteps, failedSteps, stepsAtMaxTimeLimitSinceLastAdjustment, learningCyclesPerformed, initialMaxTimeStep)
                            Dim changeInMax As Double = Math.Abs(newMaxTimeStep - maxTimeStep)
                            maxTimeStep = newMaxTimeStep

                            Dim failedRatio As Double = CDbl(recentFailedSteps) / CDbl(Math.Max(1, successfulSteps + failedSteps))
                            ' Same doubling rule as the multi-phase loop, capped at 3600. This can
                            ' lift the maximum past LearnOptimalMaxTimeStep's limit of 60.
                            If successfulSteps > 800 AndAlso failedRatio < 0.02 AndAlso learningCyclesPerformed >= 3 Then
                                Dim enhance As Double = 2.0
                                maxTimeStep = Math.Min(maxTimeStep * enhance, 3600.0)
                                stepsAtMaxTimeLimitSinceLastAdjustment = 0
                                recentFailedSteps = 0
                            End If

                            ' RESET STEP TRACKING
                            stepsAtMaxTimeLimitSinceLastAdjustment = 0
                            recentFailedSteps = 0

                            ' TRIM HISTORY
                            If timeStepHistory.Count > 500 Then

                                timeStepHistory.RemoveRange(0, timeStepHistory.Count - 500)
                                attemptedHistory.RemoveRange(0, attemptedHistory.Count - 500)

                            End If
                        End If

                        ' EVALUATE CONVERGENCE CONDITIONS
                        If stepsThisTimeStep >= 50 AndAlso currentTime >= EstimateMinSteadyTimeSeconds(MyST.Pwp) Then
                            Dim maxHeadChange As Double = CalculateMaxHeadChange(MyST.Pwp)
                            If maxHeadChange < convergenceTolerance AndAlso movesThisStep = 0 Then
                                consecutiveSteadySteps += 1
                            Else
                                consecutiveSteadySteps = 0
                            End If

                            If consecutiveSteadySteps >= steadyMinStepsAtWT Then
                                Exit While
                            End If
                        End If
                    End If
                End If

            End While


            ' FINAL RESULTS
            Dim endTime As Date = Date.Now
            Dim totalTime As Double = endTime.Subtract(startTime).TotalSeconds

            ' CALCULATE FINAL SUCCESS RATE
            If learningCyclesPerformed > 0 Then
                Dim finalSuccessRate As Double = 100.0 * CDbl(successfulSteps) / Math.Max(1, successfulSteps + failedSteps)
            End If


            ' UPDATE WATER SURFACE
            If zCredit IsNot Nothing Then
                ' Same final lowering by leftover credit as in the multi-phase loop.
                For i As Integer = 1 To MyST.Pwp.GetUpperBound(0) - 1
                    Dim jWT = Ny_A(i)
                    If MyST.Pwp(i, jWT).DefinedHead And MyST.Pwp(i, jWT).FreeToMove Then
                        MyST.Pwp(i, jWT).Y -= zCredit(i)
                        MyST.Pwp(i, jWT).H = MyST.Pwp(i, jWT).Y
                    End If
                Next

                MyST.Water.TransientSurface = SetTransientWaterSurface(MyST.Pwp, Ny_A)
                MyST.Water.TransientSurfaceIsCalculated = True
            End If

        End Sub

        ' Learns the largest maximum time step that still converges reliably; decreases are more aggressive than increases
        Private Shared Function LearnOptimalMaxTimeStep(ByVal currentMaxTimeStep As Double, ByRef timeStepHistory As List(Of Double), ByRef attemptedHistory As List(Of Double), ByVal successfulSteps As Integer, ByVal failedSteps As Integer, ByVal stepsAtMaxLimit As Integer, ByVal learningCycle As Integer, ByVal initialMaxTimeStep As Double) As Double
            ' Learn what timestep sizes actually work
            Dim totalSteps As Integer = successfulSteps + failedSteps
            ' The first cycle raises the maximum by 1.3 or cuts it by 0.6 or 0.8; later cycles
            ' raise it by 1.5 or 1.2 and cut it by 0.5 or 0.8. The result is kept within 0.5..60
            ' and, for the first three cycles, within three times the initial maximum.
            If totalSteps = 0 Then Return currentMaxTimeStep

            Dim successRate As Double = CDbl(successfulSteps) / CDbl(totalSteps)
            ' Check average of successful time steps
            Dim avgSuccessfulTimeStep As Double
            If timeStepHistory.Count > 0 Then
                avgSuccessfulTimeStep = timeStepHistory.Average()
            Else
                avgSuccessfulTimeStep = currentMaxTimeStep * 0.5
            End If

            ' How often we're hitting the current maximum time step
            Dim maxLimitUsageRate As Double = CDbl(stepsAtMaxLimit) / CDbl(Math.Max(1, successfulSteps)) * 100.0

            Dim newMaxTimeStep As Double = currentMaxTimeStep

            ' Example: a maximum of 5 in cycle 2 with 97% success and 65% of steps at the limit
            ' becomes 7.5, which is under the early cap of 15.
            If learningCycle = 1 Then
                ' First learning cycle
                If successRate >= 0.9 AndAlso maxLimitUsageRate > 50 Then
                    newMaxTimeStep = currentMaxTimeStep * 1.3
                ElseIf successRate < 0.7 Then
                    newMaxTimeStep = currentMaxTimeStep * 0.6
                ElseIf successRate < 0.85 Then
                    newMaxTimeStep = currentMaxTimeStep * 0.8
                End If

            Else
                ' Later cycles
                If successRate >= 0.95 AndAlso maxLimitUsageRate > 60 Then
                    newMaxTimeStep = currentMaxTimeStep * 1.5
                ElseIf successRate >= 0.9 AndAlso maxLimitUsageRate > 40 Then
                    newMaxTimeStep = currentMaxTimeStep * 1.2
                ElseIf successRate < 0.6 Then
                    newMaxTimeStep = currentMaxTimeStep * 0.5
                ElseIf successRate < 0.8 Then
                    newMaxTimeStep = currentMaxTimeStep * 0.8
                End If
            End If

            ' Apply Limits
            ' Don't go below 0.5 seconds
            newMaxTimeStep = Math.Max(0.5, newMaxTimeStep)
            ' Don't go above 60 seconds max
            newMaxTimeStep = Math.Min(60.0, newMaxTimeStep)
            ' Example: an initial maximum of 5 caps cycles 1 to 3 at 15.
            If learningCycle <= 3 Then
                ' In early cycles, don't increase beyond 3x initial
                Dim earlyMax As Double = initialMaxTimeStep * 3.0
                newMaxTimeStep = Math.Min(newMaxTimeStep, earlyMax)
            End If

            Return newMaxTimeStep
        End Function

        ''' <summary>
        ''' Stepping with a fixed 5-second ceiling that no learning cycle changes. It uses the
        ''' in-place Gauss-Seidel solver, which leaves water-table boundaries alone between
        ''' iterations, and stops after five quiet steps.
        ''' </summary>
        Private Shared Sub PerformTransientTimeSteppingLoop_FixedTimeStep_NoLearning(ByRef MyST As MOD_StageClass.Stage, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' simpler alternative to PerformTransientTimeSteppingLoop_MultiPhase, without learning of the maximum time step
            ' Initialize time tracking
            Dim currentTime As Double = 0.0R
            Dim targetTime As Double = MyST.Water.TransientDuration * 86400.0R

            ' INITIALIZE TIME STEP PARAMETERS
            Dim TSecs As Double = 0.1
            Dim minTimeStepFixed As Double = 0.025
            Dim maxTimeStep As Double = 5.0
            Dim itersAllowed As Integer = 100000
            Dim stepsThisTimeStep As Integer = 0


            ' CONVERGENCE PARAMETERS
            Dim consecutiveSteadySteps As Integer = 0
            Dim convergenceTolerance As Double = MyST.Water.ConvergenceTolerance
            Dim prevNy_A(Ny_A.GetUpperBound(0)) As Integer
            Dim Previous_NyA() As Integer = DirectCast(Ny_A.Clone(), Integer())

            EnsureCredit(MyST.Pwp.GetUpperBound(0) + 1)

            EstimateMinSteadyTimeSeconds(MyST.Pwp)

            ' CONSECUTIVE FAILURES COUNTER
            Dim consecutiveFailures As Integer = 0
            Dim iterAllowed As Integer = 20 ' maximum number of consecutive failed time steps
            Dim startTime As Date = Date.Now
            ' MAIN TIME STEPPING LOOP
            While currentTime < targetTime AndAlso stepsThisTimeStep < itersAllowed

                stepsThisTimeStep += 1

                ' STORE TIME-STEP BEGINNING CONDITIONS (by saving these up front we can simply return to them is we need to revert due to failure)
                Dim previousCreditBeforeTimeStep As Double() = DirectCast(zCredit.Clone(), Double())

                Array.Copy(Ny_A, prevNy_A, Ny_A.Length)

                ' AVOID OVERSHOOTING TARGET TIME
                If currentTime + TSecs > targetTime Then
                    TSecs = targetTime - currentTime
                End If

                ' STORE PREVIOUS STATE FOR TIME STEPPING
                StoreCurrentStateAsPrevious(MyST.Pwp)

                ' APPLY FRONT STORAGE BOOST

                ApplyFrontStorageBoost(MyST.Pwp, Ny_A)

                ' SOLVE TIME STEP

                Dim stepSuccess As Boolean = SolveTransientTimeStepInitialCode_EulerImplicit(MyST.Pwp, TSecs, MyST.Water, Ny_A, nxW, nyW, MyN, DS, P3)

                ' Same revert as the other loops; more than 20 failed solves in a row ends the
                ' run.
                If Not stepSuccess Then
                    ' REDUCE DT by repeated time step cutting
                    TSecs = Math.Max(minTimeStepFixed, TSecs / 1.5)

                    consecutiveNoWTMove = 0
                    consecutiveFailures += 1

                    ' Reset credit and revert GW head to the previous time step
                    zCredit = previousCreditBeforeTimeStep

                    ' revert head to previous converged values
                    RestoreHeadsFromPrev(MyST.Pwp)

                    ' revert Ny_A  to previous converged values
                    Array.Copy(prevNy_A, Ny_A, Ny_A.Length)

                    ' Make Any column that did not move set defined and freetomove
                    PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)
                    If consecutiveFailures > iterAllowed Then
                        Return
                    End If

                Else
                    consecutiveFailures = 0


                    ' A rejection here reverts without counting toward the failure limit.
                    If Not UpdateTimeStepPolicy(prevNy_A, Ny_A, TSecs, minTimeStepFixed, maxTimeStep) Then
                        ' Step rejected - revert everything
                        zCredit = previousCreditBeforeTimeStep
                        RestoreHeadsFromPrev(MyST.Pwp)
                        Array.Copy(prevNy_A, Ny_A, Ny_A.Length)
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)
                    Else
                        ' Seepage face promotion (if any) has moved Ny_A to correct value based on where those seepage faces are.
                        PromoteSeepageFace_PostSolve_NyA(MyST.Pwp, Ny_A)

                        ' Ensure persistent Credit is initialized
                        EnsurePersistentZCredit(MyST.Pwp)

                        ' Stick - slip WT movement
                        Dim movesThisStep As Integer = UpdateWaterTableStickSlip(MyST.Pwp, Ny_A, TSecs, False)

                        ' Any above-WT Pw cells that stopped moving get set a return to defined head
                        PostStepWTNodeHygiene(MyST.Pwp, Ny_A, Previous_NyA)

                        ' UPDATE TIME AND STEP-SIZE
                        currentTime += TSecs
                        TSecs = TSecs * 1.05  ' Slow growth

                        If stepsThisTimeStep >= 50 AndAlso currentTime >= EstimateMinSteadyTimeSeconds(MyST.Pwp) Then
                            Dim maxHeadChange As Double = CalculateMaxHeadChange(MyST.Pwp)
                            If maxHeadChange < convergenceTolerance AndAlso movesThisStep = 0 Then
                                consecutiveSteadySteps += 1
                            Else
                                consecutiveSteadySteps = 0
                            End If

                            ' Five steady steps in a row end the run; this loop makes no
                            ' permeability adjustment.
                            If consecutiveSteadySteps >= 5 Then
                                Exit While
                            End If
                        End If
                    End If
                End If
            End While


            ' FINAL RESULTS
            Dim endTime As Date = Date.Now
            Dim totalTime As Double = endTime.Subtract(startTime).TotalSeconds


            ' UPDATE WATER SURFACE
            If zCredit IsNot Nothing Then
                For i As Integer = 1 To MyST.Pwp.GetUpperBound(0) - 1
                    Dim jWT = Ny_A(i)
                    ' Only Y is lowered here. H stays as solved, and this loop builds no
                    ' TransientSurface.
                    If MyST.Pwp(i, jWT).DefinedHead And MyST.Pwp(i, jWT).FreeToMove Then
                        MyST.Pwp(i, jWT).Y -= zCredit(i)
                    End If
                Next
            End If

        End Sub


        ' PHASE MANAGEMENT FUNCTIONS
        Private Shared Function UpdateTimeStepPolicyForHighPermeabilityContrast(ByRef Pw(,) As MODwater.GroundWaterPoint,
                                                    ByRef prevNy_A() As Integer,
                                                    ByRef currNy_A() As Integer,
                                                    ByRef timeStep As Double,
                                                    ByVal minTimeStep As Double,
                                                    ByVal maxTimeStep As Double,
                                                    ByVal permeabilityRatio As Double,
                                                    ByVal currentPhase As Integer) As Boolean

            'Enhanced time step policy for multi-layer systems with high permeability contrasts
            ' Uses different strategies for Phase 1 (surface deepening) vs Phase 2 (seepage deepening)


            If currentPhase = 1 Then
                ' PHASE 1: Surface WT deepening 
                Return UpdateTimeStepPolicy(prevNy_A, currNy_A, timeStep, minTimeStep, maxTimeStep)
            Else
                ' PHASE 2: Deep seepage faces - more conservative approach
                Return UpdateTimeStepPolicyPhase2(Pw, prevNy_A, currNy_A, timeStep, minTimeStep, maxTimeStep, permeabilityRatio)
            End If
        End Function

        ' Phase 2 specific time step policy
        Private Shared Function UpdateTimeStepPolicyPhase2(ByRef Pw(,) As MODwater.GroundWaterPoint,
                                                   ByRef prevNy_A() As Integer,
                                                   ByRef currNy_A() As Integer,
                                                   ByRef timeStep As Double,
                                                   ByVal minTimeStep As Double,
                                                   ByVal maxTimeStep As Double,
                                                   ByVal permeabilityRatio As Double) As Boolean

            'More conservative time stepping for Phase 2 seepage deepening
            'considers pressure gradients and flow stability

            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)

            ' Calculate maximum movement
            Dim maxMovement As Integer = 0
            Dim anyMovement As Boolean = False
            ' Movement is the largest row change of any column between the step's start and its
            ' end.
            For i As Integer = 0 To Math.Min(nx, prevNy_A.Length - 1)
                If i < currNy_A.Length Then
                    Dim movement As Integer = Math.Abs(currNy_A(i) - prevNy_A(i))
                    maxMovement = Math.Max(maxMovement, movement)
                    If movement > 0 Then anyMovement = True
                End If
            Next

            ' Conservative movement limits for Phase 2
            If maxMovement > 2 Then
                ' More than 2 rows in one step - reduce
                timeStep = Math.Max(minTimeStep, timeStep * (0.6))
                ' The checks run in order, and only the first failure applies its shrink. Example:
                ' a column moving three rows gives ×0.6.
                Return False
            ElseIf Not CheckPressureGradientStability(Pw) Then
                ' Large pressure gradients suggest instability
                timeStep = Math.Max(minTimeStep, timeStep * 0.7)
                Return False

            ElseIf Not CheckLowPermeabilityZoneFlow(Pw, permeabilityRatio) Then
                ' Flow in low-k zones is too large
                timeStep = Math.Max(minTimeStep, timeStep * 0.8)
                Return False
            ElseIf Not CheckMassBalanceForHighContrast(Pw) Then
                ' Mass balance errors due to permeability contrast
                timeStep = Math.Max(minTimeStep, timeStep * 0.7)
                Return False

            End If

            ' Step is acceptable
            If anyMovement Then
                ' Slow growth when seepage face is active
                timeStep = Math.Min(maxTimeStep, timeStep * 1.02)
                ' With movement the step grows only 2%. Without movement it grows 5% once ten
                ' quiet steps have passed. Both are capped at maxTimeStep.
                consecutiveNoWTMove = 0
            Else
                ' Faster growth when seepage face is stable
                consecutiveNoWTMove += 1
                If consecutiveNoWTMove >= 10 Then
                    timeStep = Math.Min(maxTimeStep, timeStep * 1.05)
                End If
            End If


            Return True

        End Function

        ' Check pressure gradient stability to prevent oscillations in time steps
        Private Shared Function CheckPressureGradientStability(ByRef Pw(,) As MODwater.GroundWaterPoint) As Boolean

            ' Check if head gradients are too steep (potential instability)
            Dim nx As Integer = Pw.GetUpperBound(0)
            ' Samples every third column and every second row, starting from 1. A node can add two
            ' counts, one per direction, when a central gradient magnitude exceeds 2.
            Dim ny As Integer = Pw.GetUpperBound(1)


            Dim maxGradient As Double = 0.0
            Dim instabilityCount As Integer = 0

            ' Sample the flow field for stability (it is unnecessary to look at all nodes)
            For i As Integer = 1 To nx - 1 Step 3
                For j As Integer = 1 To ny - 1 Step 2
                    If Pw(i, j).IsActive Then
                        ' Check horizontal gradients
                        If Pw(i - 1, j).IsActive AndAlso Pw(i + 1, j).IsActive Then

                            Dim spacing As Double = Pw(i + 1, j).X - Pw(i - 1, j).X
                            If spacing > 0 Then
                                Dim grad As Double = Math.Abs(Pw(i + 1, j).H - Pw(i - 1, j).H) / spacing
                                maxGradient = Math.Max(maxGradient, grad)
                                If grad > 2.0 Then  ' severe gradient
                                    instabilityCount += 1
                                End If
                            End If
                        End If

                        ' Check vertical gradients
                        If Pw(i, j - 1).IsActive AndAlso Pw(i, j + 1).IsActive Then
                            Dim spacing As Double = Math.Abs(Pw(i, j + 1).Y - Pw(i, j - 1).Y)
                            If spacing > 0 Then
                                Dim grad As Double = Math.Abs(Pw(i, j + 1).H - Pw(i, j - 1).H) / spacing
                                maxGradient = Math.Max(maxGradient, grad)
                                If grad > 2.0 Then  ' severe  gradient
                                    instabilityCount += 1
                                End If
                            End If
                        End If

                    End If
                Next
            Next

            ' Fail if 10% or more of the sampled nodes show severe gradients
            Dim totalNodes As Integer = ((nx - 1) \ 3) * ((ny - 1) \ 2)
            ' The denominator approximates the sample count: nx 31 and ny 21 give 10·10 = 100
            ' samples, so ten severe gradients fail the check.
            Return CDbl(instabilityCount) / CDbl(Math.Max(totalNodes, 1)) < 0.1
        End Function

        ' Check that flow in low permeability zones stays small
        Private Shared Function CheckLowPermeabilityZoneFlow(ByRef Pw(,) As MODwater.GroundWaterPoint, ByVal permeabilityRatio As Double) As Boolean

            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)

            ' Find the lowest and highest Ky
            Dim minKy As Double = Double.MaxValue
            Dim maxKy As Double = 0.0
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    If Pw(i, j).IsActive AndAlso Pw(i, j).ky > 0 Then
                        minKy = Math.Min(minKy, Pw(i, j).ky)
                        maxKy = Math.Max(maxKy, Pw(i, j).ky)
                    End If
                Next
            Next

            ' When no active node has a positive ky there is no data, and the check passes.
            If minKy = Double.MaxValue OrElse maxKy = 0.0 Then
                Return True  ' No valid data, assume OK
            End If

            ' Define low-k zones as those with permeability up to 10 times the lowest K
            Dim lowKThreshold As Double = minKy * 10

            ' Check flow magnitude in low-k zones
            Dim lowKSignificantFlowCount As Integer = 0
            Dim totalLowKNodes As Integer = 0

            ' Velocities are read from Vx and Vy as last stored on the nodes; this function does
            ' not recompute them.
            For i As Integer = 1 To nx - 1  ' Skip boundaries
                For j As Integer = 1 To ny - 1
                    ' "Not ky > threshold" also counts nodes with zero, negative or NaN ky as
                    ' low-k. Example: a minKy of 1e-8 puts the threshold at 1e-7.
                    If Pw(i, j).IsActive AndAlso Not Pw(i, j).ky > lowKThreshold Then
                        totalLowKNodes += 1
                        ' Calculate flow magnitude for nodes with Ky below threshold
                        Dim Vx_local As Double = Math.Abs(Pw(i, j).Vx)
                        Dim Vy_local As Double = Math.Abs(Pw(i, j).Vy)
                        Dim flowMagnitude As Double = Math.Sqrt(Vx_local * Vx_local + Vy_local * Vy_local)

                        ' A significant velocity in a low-k node is greater than 10 times its own Ky
                        Dim significantFlowThreshold As Double = Pw(i, j).ky * 10

                        If flowMagnitude > significantFlowThreshold Then
                            lowKSignificantFlowCount += 1
                        End If
                    End If
                Next
            Next

            ' Check that no more than 5% of low-k zones have significant flow
            Dim significantFlowRatio As Double = 0.0
            If totalLowKNodes > 0 Then
                significantFlowRatio = CDbl(lowKSignificantFlowCount) / CDbl(totalLowKNodes)
            End If
            Return significantFlowRatio < 0.05  ' Less than 5% of low-k zones should have significant flow

        End Function

        ' Check mass balance considering permeability contrasts
        Private Shared Function CheckMassBalanceForHighContrast(ByRef Pw(,) As MODwater.GroundWaterPoint) As Boolean

            ' Check mass conservation across the grid at permeability interfaces
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)
            Dim unstableNodeCount As Integer = 0
            Dim totalSampledNodes As Integer = 0

            ' Sample for permeability interfaces
            For i As Integer = 2 To nx - 2 Step 5
                For j As Integer = 2 To ny - 2 Step 3
                    If Pw(i, j).IsActive Then
                        ' Check for sharp permeability gradients
                        Dim kCenter As Double = Pw(i, j).ky
                        ' Inactive neighbours take the centre's ky, so they add no contrast.
                        Dim kLeft As Double = If(Pw(i - 1, j).IsActive, Pw(i - 1, j).ky, kCenter)
                        Dim kRight As Double = If(Pw(i + 1, j).IsActive, Pw(i + 1, j).ky, kCenter)

                        ' Only the horizontal contrast between the two neighbours is tested; the
                        ' centre's own ky does not enter it.
                        Dim maxContrast As Double = Math.Max(kLeft, kRight) / Math.Max(Math.Min(kLeft, kRight), 0.000001)

                        If maxContrast >= 10.0 Then  ' Severe k contrast

                            totalSampledNodes += 1

                            ' Check mass balance at this interface
                            Dim massInFlow As Double = 0.0
                            Dim massOutFlow As Double = 0.0

                            ' Flow in from left
                            If Pw(i - 1, j).IsActive Then
                                ' Flows are head differences times the neighbour's ky, without
                                ' grid spacing. Example: H of 10, 9 and 8.9 with kLeft 1e-6 and
                                ' kRight 1e-4 give an inflow of 1e-6 and an outflow of 1e-5. The
                                ' imbalance is 9e-6/1.1e-5 ≈ 0.82, so the node counts as unstable.
                                Dim flowLeft As Double = (Pw(i - 1, j).H - Pw(i, j).H) * kLeft
                                If flowLeft > 0 Then massInFlow += flowLeft Else massOutFlow -= flowLeft
                            End If

                            ' Flow out to the right
                            If Pw(i + 1, j).IsActive Then
                                Dim flowRight As Double = (Pw(i, j).H - Pw(i + 1, j).H) * kRight
                                If flowRight > 0 Then massOutFlow += flowRight Else massInFlow -= flowRight
                            End If


                            ' Check mass balance error
                            Dim totalFlow As Double = massInFlow + massOutFlow
                            Dim massError As Double = Math.Abs(massInFlow - massOutFlow)

                            Dim balanceRatio As Double = massError / Math.Max(totalFlow, 0.000001)
                            If balanceRatio > 0.5 Then  ' More than 50% imbalance
                                unstableNodeCount += 1
                            End If

                        End If
                    End If
                Next
            Next

            ' Pass if
            If totalSampledNodes > 0 Then
                Dim unstableRatio As Double = unstableNodeCount / totalSampledNodes
                ' When no high-contrast node was sampled, the check passes.
                Return unstableRatio < 0.2  ' Less than 20% of sampled high-contrast nodes should be unstable
            End If

            Return True
        End Function

        ''' <summary>
        ''' Ratio of the largest to the smallest ky over active nodes from each column's water-table
        ''' row downward. Zero, negative, NaN and infinite values are skipped, and tiny values are
        ''' lifted to 1e-12. Example: ky of 1e-4 and 1e-7 give 1000; no usable node gives 1.
        ''' </summary>
        Private Shared Function AnalyzePermeabilityRatioBelowWaterTable(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer) As Double

            ' Find the current permeability ratio below the water table (tiny Ky are clamped to 1e-12)
            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)

            Dim minKy As Double = Double.MaxValue
            Dim maxKy As Double = 0.0
            Dim activeCellCount As Integer = 0
            Const kFloor As Double = 1.0E-12   ' clamp tiny Kz for ratio purposes

            For i As Integer = 0 To nx
                If i < Ny_A.Length Then
                    Dim jWT As Integer = Ny_A(i)
                    If jWT >= 0 AndAlso jWT <= ny Then
                        For j As Integer = jWT To ny
                            If Pw(i, j).IsActive Then
                                Dim kTemp = Pw(i, j).ky

                                ' exclude zero/NaN/negative
                                If kTemp <= 0.0 OrElse Double.IsNaN(kTemp) OrElse Double.IsInfinity(kTemp) Then Continue For

                                ' guard tiny  Kz for ratio
                                If kTemp < kFloor Then kTemp = kFloor

                                minKy = Math.Min(minKy, kTemp)
                                maxKy = Math.Max(maxKy, kTemp)
                                activeCellCount += 1
                            End If
                        Next
                    End If
                End If
            Next

            ' set to 1 if no data
            If activeCellCount = 0 Then Return 1.0

            ' Safety, guard divide-by-zero
            If minKy <= kFloor Then minKy = kFloor

            Return maxKy / minKy

        End Function

        ' Adjust steady state detection parameters based on permeability ratio
        Private Shared Sub AdjustSteadyStateDetectionForPermeabilityRatio(ByVal permeabilityRatio As Double,
                                                      ByRef steadyStateRequiredSteps As Integer,
                                                      ByRef steadyStateTolerance As Double,
                                                      ByRef minTimeForSteadyCheck As Double,
                                                      ByVal targetTime As Double)
            ' Scales the steady-step count, the tolerance and the earliest check time by band of
            ' permeability ratio: above 10000, 1000, 100 and 10. The minimum time can only rise.
            ' Ratios of 10 or less keep the step count and tolerance, but a time multiplier of 1
            ' raises the minimum time to the full target.
            Dim originalSteadySteps As Integer = steadyStateRequiredSteps
            Dim originalTolerance As Double = steadyStateTolerance
            Dim originalMinTime As Double = minTimeForSteadyCheck

            ' Adjustment factors
            Dim stepMultiplier As Double = 1.0
            Dim toleranceMultiplier As Double = 1.0
            Dim timeMultiplier As Double = 1.0

            If permeabilityRatio > 10000.0 Then
                ' Very high permeability contrast
                stepMultiplier = 10.0
                toleranceMultiplier = 0.1
                timeMultiplier = 0.5
            ElseIf permeabilityRatio > 1000.0 Then
                ' High permeability contrast
                stepMultiplier = 5.0
                toleranceMultiplier = 0.2
                timeMultiplier = 0.3
            ElseIf permeabilityRatio > 100.0 Then
                ' Moderate permeability contrast
                stepMultiplier = 3.0
                toleranceMultiplier = 0.5
                timeMultiplier = 0.2
            ElseIf permeabilityRatio > 10.0 Then
                ' Low permeability contrast
                stepMultiplier = 2.0
                toleranceMultiplier = 0.7
                timeMultiplier = 0.1
            End If

            ' Apply adjustments
            steadyStateRequiredSteps = CInt(Math.Round(originalSteadySteps * stepMultiplier))
            steadyStateTolerance = originalTolerance * toleranceMultiplier
            ' Example: a target of 1,000,000 s with a ratio of 500 gives at least 200,000 s.
            minTimeForSteadyCheck = Math.Max(originalMinTime, targetTime * timeMultiplier)

        End Sub

        ''' <summary>
        ''' Undo for a failed or rejected step. Restores H, IsActive and DefinedHead from the _prev
        ''' fields written by StoreCurrentStateAsPrevious and clears the per-step iteration fields.
        ''' Y, FreeToMove, IsAboveGWT and SpecificStorage are not restored, and the loops follow
        ''' this call with PostStepWTNodeHygiene.
        ''' </summary>
        Private Shared Sub RestoreHeadsFromPrev(ByRef Pw(,) As MODwater.GroundWaterPoint)

            If Pw Is Nothing Then Exit Sub
            Dim nx = Pw.GetUpperBound(0)
            Dim ny = Pw.GetUpperBound(1)

            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    Pw(i, j).H = Pw(i, j).H_prev
                    Pw(i, j).H_new = Pw(i, j).H_prev
                    Pw(i, j).IsActive = Pw(i, j).IsActive_prev
                    Pw(i, j).DefinedHead = Pw(i, j).DefinedHead_prev
                    Pw(i, j).dHdt = 0.0
                    Pw(i, j).Residual = 0.0
                    Pw(i, j).IterationCount = 0
                    Pw(i, j).ConvergedThisStep = False
                Next
            Next

        End Sub

        ' a small helper to get the local dz for a node 
        Private Shared Function LocalDz(ByRef Pw(,) As MODwater.GroundWaterPoint, ByVal i As Integer, ByVal j As Integer) As Double
            ' Height of the cell below a node, or of the cell above it on the bottom row; 1.0 for
            ' a single-row grid.
            Dim ny As Integer = Pw.GetUpperBound(1)
            If j < ny Then
                Return Math.Abs(Pw(i, j + 1).Y - Pw(i, j).Y)
            ElseIf j > 0 Then
                Return Math.Abs(Pw(i, j).Y - Pw(i, j - 1).Y)
            Else
                Return 1.0
            End If
        End Function

        ''' <summary>
        ''' Adds drainable porosity per unit height to each water-table node's SpecificStorage:
        ''' max(phi - thR, TF.SyMin)/dz. Example: phi 0.3, thR 0.05 and dz 0.5 add 0.5. A tight soil
        ''' still adds at least 0.02/dz.
        ''' </summary>
        Private Shared Sub ApplyFrontStorageBoost(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer)
            For i As Integer = 0 To Pw.GetUpperBound(0)
                Dim jTop = Ny_A(i)
                If jTop >= 0 AndAlso jTop <= Pw.GetUpperBound(1) Then
                    Dim dz = Math.Max(LocalDz(Pw, i, jTop), 0.000001)

                    Dim phi As Double = Math.Max(Pw(i, jTop).Porosity, 0)
                    Dim thR As Double = Math.Max(Pw(i, jTop).WaterContentResidual, 0)

                    Dim SyTh = Math.Max(phi - thR, TF.SyMin)

                    Pw(i, jTop).SpecificStorage = Pw(i, jTop).SpecificStorage + SyTh / dz
                End If

            Next
        End Sub


        ' Helper that determines whether the step is accepted and how the time step should change
        Private Shared Function UpdateTimeStepPolicy(ByRef prevNy_A() As Integer, ByRef currNy_A() As Integer, ByRef dt As Double, ByVal minDt As Double, ByVal maxDt As Double) As Boolean
            ' Compares the water-table rows at the start and end of a step. If any column moved
            ' more than TF.maxRowsPerStep rows, dt is halved (floor minDt), all credit is halved
            ' and the step is rejected. Otherwise the step is accepted, and dt grows by
            ' TF.dtIncreaseFactor (capped at maxDt) only after TF.noWTMoveStepsNeededForIncrease
            ' quiet steps in a row. prevNy_A must be at least as long as currNy_A.
            Dim rows As Integer = currNy_A.Length
            Dim moved As Integer = 0
            Dim anydMove As Boolean = False
            For i As Integer = 0 To rows - 1
                If prevNy_A(i) <> currNy_A(i) Then
                    anydMove = True
                    moved = Math.Max(moved, Math.Abs(currNy_A(i) - prevNy_A(i)))
                End If
            Next

            ' Exceeded 
            If moved > TF.maxRowsPerStep Then
                ' too many rows in one step -> shrink dT and revert
                dt = Math.Max(minDt, dt * TF.dtDecreaseFactor)
                If zCredit IsNot Nothing Then
                    For i As Integer = 0 To zCredit.Length - 1
                        zCredit(i) *= 0.5 ' Reduce credit by half for time step decrease
                    Next
                End If
                consecutiveNoWTMove = 0
                Return False
            End If

            ' Movement within the limit is accepted without changing dt.
            If anydMove Then
                ' movement: restart the count of steps without movement
                consecutiveNoWTMove = 0
                Return True

            Else


                ' No Movement
                consecutiveNoWTMove += 1
                ' enough steps without movement: increase the time step
                If consecutiveNoWTMove >= TF.noWTMoveStepsNeededForIncrease Then

                    ' Example: dt 4 with maxDt 5 becomes min(5, 4.8) = 4.8.
                    dt = Math.Min(maxDt, dt * TF.dtIncreaseFactor)

                End If
                Return True

            End If


        End Function

        ''' <summary>
        ''' Largest |H - H_prev| over active nodes, where H_prev is the value saved at the start of
        ''' the step.
        ''' </summary>
        Private Shared Function CalculateMaxHeadChange(ByRef Pw(,) As MODwater.GroundWaterPoint) As Double
            Dim maxChange As Double = 0.0
            Dim ny As Integer = Pw.GetUpperBound(1)
            Dim nx As Integer = Pw.GetUpperBound(0)

            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    If Pw(i, j).IsActive Then
                        Dim change As Double = Math.Abs(Pw(i, j).H - Pw(i, j).H_prev)
                        If change > maxChange Then maxChange = change
                    End If
                Next
            Next

            Return maxChange
        End Function

        ''' <summary>
        ''' Estimates a diffusion time for the grid. It averages ky, specific storage, drainable
        ''' porosity and vertical cell height over active nodes, and raises storage by the porosity
        ''' spread over one cell height. It returns max(60, 5·L²·Ss/K), capped at 6 hours, 12 hours
        ''' or 3 days depending on the K band.
        ''' </summary>
        Private Shared Function EstimateMinSteadyTimeSeconds(ByRef Pw(,) As MODwater.GroundWaterPoint) As Double
            Const eps = 0.00000001

            ' Robust defaults / floors (only used if sums are unavailable)
            Const minKyDefault As Double = 0.0000001     ' absolute floor for a representative Ky
            Const minSsDefault As Double = 0.00000001     ' absolute floor for representative Ss
            Const minDxDefault As Double = 0.000001     ' absolute floor for element length
            Dim sumKy As Double = 0.0
            ' working sums to compute aggregation
            Dim cntKy As Integer = 0
            Dim sumSs As Double = 0.0
            Dim cntSs As Integer = 0
            Dim sumThetaRange As Double = 0.0   ' phi - thR
            Dim cntThetaRange As Integer = 0
            Dim sumL As Double = 0.0
            Dim cntL As Integer = 0


            ' Single pass collection of Ky, Ss, moisture, and length summary

            Dim nx As Integer = Pw.GetUpperBound(0)
            Dim ny As Integer = Pw.GetUpperBound(1)
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    If Pw(i, j).IsActive Then
                        Dim kyTemp As Double = Pw(i, j).ky
                        ' ky values below 1e-8 are left out of the average.
                        If kyTemp >= eps Then ' if not a pure impermeable layer
                            sumKy += kyTemp : cntKy += 1
                        End If

                        ' specific storage
                        Dim ssNode As Double = Pw(i, j).SpecificStorage
                        If ssNode > 0.0 Then : sumSs += ssNode : cntSs += 1 : End If

                        'Moisture release: (phi - thR)
                        Dim phi As Double = Math.Max(Pw(i, j).Porosity, 0.0)

                        Dim thR As Double = Math.Max(Pw(i, j).WaterContentResidual, 0)

                        Dim dtheta As Double = Math.Max(phi - thR, 0.0)
                        sumThetaRange += dtheta : cntThetaRange += 1


                        ' Neighbor element length
                        Dim dxx As Double
                        ' Uses the same vertical cell height as LocalDz, counted only when
                        ' positive.
                        If j < ny Then
                            dxx = Math.Abs(Pw(i, j + 1).Y - Pw(i, j).Y)
                        ElseIf j > 0 Then
                            dxx = Math.Abs(Pw(i, j).Y - Pw(i, j - 1).Y)
                        Else
                            dxx = 1.0
                        End If
                        If dxx > 0.0 Then : sumL += dxx : cntL += 1 : End If
                    End If
                Next
            Next

            ' Fill defaults or compute averages

            ' Representative hydraulic conductivity
            Dim Kref As Double = If(cntKy > 0, sumKy / cntKy, minKyDefault)
            Kref = Math.Max(Kref, minKyDefault)

            Dim Ss_eff As Double = Math.Max(If(cntSs > 0, sumSs / cntSs, minSsDefault), minSsDefault)

            Dim Theta_eff As Double = If(cntThetaRange > 0, sumThetaRange / cntThetaRange, 0.0)

            Dim L_rep As Double = If(cntL > 0, sumL / cntL, 1.0) ' fallback if no neighbor length available

            L_rep = Math.Max(L_rep, minDxDefault)

            ' Effective storage including the moisture release over one element length
            Dim Ss As Double = Math.Max(Ss_eff, Theta_eff / L_rep)
            ' Storage is capped at one over the cell height.
            Ss = Math.Min(Ss, 1.0 / L_rep)

            'tau = L^2 * Ss / Ky
            Dim tau As Double = L_rep * L_rep * (Ss / Kref)
            ' Example: K 1e-5, Ss 1e-4, porosity range 0.25 and L 0.5 give Ss = min(max(1e-4,
            ' 0.5), 2) = 0.5 and tau = 0.25·0.5/1e-5 = 12500. 5·tau = 62500 s, which is capped to
            ' 21600.
            Dim tauSeconds As Double = Math.Max(60.0, 5 * tau)

            ' Upper limit by permeability regime
            If Kref >= 0.000001 Then
                tauSeconds = Math.Min(tauSeconds, 21600.0) ' 6 hr
            ElseIf Kref >= 0.0000001 Then
                tauSeconds = Math.Min(tauSeconds, 43200.0)  ' 12 hr
            Else
                tauSeconds = Math.Min(tauSeconds, 259200.0) ' 3 days
            End If

            Return tauSeconds

        End Function

        ''' <summary>
        ''' Saves H, IsActive and DefinedHead into the _prev fields. RestoreHeadsFromPrev reads them
        ''' back, and the head-change and storage terms use H_prev as the start-of-step head.
        ''' </summary>
        Private Shared Sub StoreCurrentStateAsPrevious(ByRef Pw(,) As MODwater.GroundWaterPoint)
            Dim nx As Integer = Pw.GetUpperBound(0), ny As Integer = Pw.GetUpperBound(1)

            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    Pw(i, j).H_prev = Pw(i, j).H
                    Pw(i, j).IsActive_prev = Pw(i, j).IsActive
                    Pw(i, j).DefinedHead_prev = Pw(i, j).DefinedHead
                Next
            Next
        End Sub

        ''' <summary>
        ''' Runs PerformTransientIteration_InitialCode up to MaxIterationsPerTimeStep times and
        ''' reports convergence once a sweep changes every head by less than ConvergenceTolerance.
        ''' Between sweeps the relaxation factor adapts: it is cut after repeated worsening or
        ''' stagnation, raised slowly after steady improvement, and halved when the error is still
        ''' over ten times the tolerance late in the budget.
        ''' </summary>
        Private Shared Function SolveTransientTimeStepInitialCode_EulerImplicit(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef dt As Double, ByRef waterData As MODwater.GroundWaterStageData, ByRef Ny_A() As Integer, ByRef nxW() As Integer, ByRef nyW() As Integer, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

            Dim maxIterations As Integer = waterData.MaxIterationsPerTimeStep
            Dim tolerance As Double = waterData.ConvergenceTolerance
            Dim converged As Boolean = False
            ' Adaptive relaxation parameters for GW
            Dim relaxationFactor As Double = 0.05
            ' Starting at MaxValue means the first sweep can never count as worsening.
            Dim Previous_GW_Q_Error As Double = Double.MaxValue
            Dim iter As Integer
            Dim consecutiveImprovementCount As Integer = 0
            Dim consecutiveStagnationCount As Integer = 0
            Dim consecutiveDivergenceCount As Integer = 0
            Dim iterationProgress As New List(Of Double)
            ' Window length for the stagnation test.
            Dim highWorseningCount As Integer = 5

            For iter = 1 To maxIterations
                ' Initial code solver
                Dim iterationError As Double = PerformTransientIteration_InitialCode(Pw, dt, Ny_A, waterData, MyN, DS, P3, relaxationFactor)

                ' Track convergence progress
                iterationProgress.Add(iterationError)
                If iterationProgress.Count > highWorseningCount Then  ' Keep last 5 iterations
                    iterationProgress.RemoveAt(0)
                End If

                ' Check convergence
                If iterationError < tolerance Then
                    converged = True
                    consecutiveImprovementCount += 1
                    Exit For
                End If

                ' Non-linear adaptive relaxation adjustment
                Dim relaxationChanged As Boolean = False

                ' Worsening means an error more than 10% above the previous one. Two such counts
                ' cut the factor by 0.6, never below 0.01.
                If iterationError > Previous_GW_Q_Error * 1.1 Then
                    ' Significant worsening - reduce relaxation aggressively
                    consecutiveDivergenceCount += 1
                    consecutiveStagnationCount = 0
                    If consecutiveDivergenceCount >= 2 Then
                        relaxationFactor = Math.Max(0.01, relaxationFactor * 0.6)
                        relaxationChanged = True
                        consecutiveDivergenceCount = 0
                    End If

                ElseIf iterationProgress.Count >= 3 AndAlso IsConvergenceStagnating(iterationProgress) Then
                    ' Stagnation detection
                    consecutiveStagnationCount += 1
                    consecutiveDivergenceCount = 0

                    ' Reduce relaxation after repeated stagnation
                    If consecutiveStagnationCount >= 3 AndAlso relaxationFactor > 0.02 Then
                        ' Three stagnation counts cut the factor by 0.8, only while it is above
                        ' 0.02.
                        relaxationFactor = Math.Max(0.01, relaxationFactor * 0.8)
                        relaxationChanged = True
                        consecutiveStagnationCount = 0
                    End If

                ElseIf iterationError < Previous_GW_Q_Error * 0.8 AndAlso iter > 5 Then
                    ' Good improvement - consider increasing relaxation if stable
                    consecutiveImprovementCount += 1
                    consecutiveStagnationCount = 0
                    consecutiveDivergenceCount = 0

                    ' Adaptive relaxation increase based on consistent improvement
                    If consecutiveImprovementCount >= 8 AndAlso relaxationFactor < 0.15 Then
                        ' Eight strong improvements (errors under 80% of the previous one, after
                        ' sweep 5) raise the factor by 5%, up to 0.2 and only while it is below
                        ' 0.15.
                        relaxationFactor = Math.Min(0.2, relaxationFactor * 1.05)
                        relaxationChanged = True
                        consecutiveImprovementCount = 0
                    End If

                Else
                    ' Mixed progress - maintain current relaxation
                    consecutiveStagnationCount = Math.Max(0, consecutiveStagnationCount - 1)
                    consecutiveDivergenceCount = Math.Max(0, consecutiveDivergenceCount - 1)
                End If

                ' late in the iterations with a large error, reduce the relaxation
                If iter > maxIterations * 0.7 AndAlso iterationError > tolerance * 10 AndAlso relaxationFactor > 0.02 Then
                    ' Example: with 100 sweeps allowed, from sweep 71 on an error above ten times
                    ' the tolerance halves the factor while it exceeds 0.02.
                    relaxationFactor = Math.Max(0.01, relaxationFactor * 0.5)
                    relaxationChanged = True
                End If

                Previous_GW_Q_Error = iterationError
            Next
            Return converged
        End Function
        Private Shared Function IsConvergenceStagnating(ByRef changeHistory As List(Of Double)) As Boolean

            ' Counts as stagnation when the average relative improvement over the last two sweeps
            ' is below 20%. Example: errors 1.0, 0.9 and 0.85 give 0.10 and about 0.056, averaging
            ' 0.078.
            If changeHistory.Count < 3 Then Return False

            ' Calculate rate of improvement over last few iterations
            Dim lastError = changeHistory(changeHistory.Count - 1)
            Dim prevError = changeHistory(changeHistory.Count - 2)
            Dim prevPrevError = changeHistory(changeHistory.Count - 3)

            ' Check if improvement is less than 20% over last 2 iterations
            Dim improvement1 = Math.Max(0, (prevPrevError - prevError) / Math.Max(prevPrevError, 1.0E-12))
            ' Negative improvements count as zero.
            Dim improvement2 = Math.Max(0, (prevError - lastError) / Math.Max(prevError, 1.0E-12))

            'Stagnation threshold
            Dim avgImprovement = (improvement1 + improvement2) / 2.0
            Return avgImprovement < 0.2

        End Function

        ' One iteration of the transient head solution; returns the largest head change
        Private Shared Function PerformTransientIteration_InitialCode(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef dt As Double, ByRef Ny_A() As Integer, ByRef waterData As MODwater.GroundWaterStageData, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal relaxationFactor As Double) As Double

            ' One Gauss-Seidel sweep over interior active nodes without a defined head. Each
            ' node's head moves by relax·dt/Ss times the net inflow from its four neighbours,
            ' limited to ±5. The new value is written at once, so later nodes in the same sweep
            ' see it. Closed-flow and inactive neighbours contribute nothing. Returns the largest
            ' change. Unlike the Jacobi sweep, this one leaves water-table boundaries alone.
            Dim nx = Pw.GetUpperBound(0)
            Dim ny = Pw.GetUpperBound(1)
            Dim maxChange As Double = 0.0

            ' Fixed at True, so harmonic means are always used.
            Dim averageK As Boolean = True '  Use harmonic mean for heterogeneous/stratified K
            ' Solve in place using the Gauss-Seidel method with relaxation
            For i As Integer = 1 To nx - 1
                For j As Integer = 1 To ny - 1
                    If Pw(i, j).IsActive AndAlso Not Pw(i, j).DefinedHead Then

                        ' Spacings are floored at 0.1 so a collapsed cell cannot blow up a flux.
                        Dim dx_west = Math.Max(Pw(i, j).X - Pw(i - 1, j).X, 0.1)
                        Dim dx_east = Math.Max(Pw(i + 1, j).X - Pw(i, j).X, 0.1)
                        Dim dx_avg = (dx_west + dx_east) / 2.0

                        'vertical grid spacing
                        Dim dy_up = Math.Max(Pw(i, j - 1).Y - Pw(i, j).Y, 0.1)
                        ' Y decreases with j, so both vertical spacings are positive in an ordered
                        ' column.
                        Dim dy_down = Math.Max(Pw(i, j).Y - Pw(i, j + 1).Y, 0.1)
                        Dim dy_avg = (dy_up + dy_down) / 2.0

                        Dim kx As Double = Math.Max(Pw(i, j).kx, 0.000000000001)
                        Dim ky As Double = Math.Max(Pw(i, j).ky, 0.000000000001)
                        ' The floors keep the harmonic means nonzero and dt/Ss finite.
                        Dim Ss As Double = Math.Max(Pw(i, j).SpecificStorage, 1.0E-08)

                        'calculate the fluxes from contiguous points 
                        Dim flux_x As Double = 0.0
                        Dim Flux_y As Double = 0.0

                        ' X-direction flux
                        If i > 0 AndAlso Pw(i - 1, j).IsActive AndAlso Not Pw(i - 1, j).ClosedFlow Then
                            Dim k_interface As Double
                            If averageK Then
                                k_interface = HarmonicMeanConductivity(kx, Pw(i - 1, j).kx)
                            Else
                                k_interface = (kx + Pw(i - 1, j).kx) / 2.0
                            End If
                            ' Flux per unit area is k·(Hn - H)/(spacing to the neighbour · average
                            ' spacing). Example: k 1e-5, Hn 10, H 9.9 and both spacings 1 give
                            ' 1e-6.
                            flux_x += k_interface * (Pw(i - 1, j).H - Pw(i, j).H) / (dx_west * dx_avg)
                        End If

                        If i < nx AndAlso Pw(i + 1, j).IsActive AndAlso Not Pw(i + 1, j).ClosedFlow Then
                            Dim k_interface As Double
                            If averageK Then
                                k_interface = HarmonicMeanConductivity(kx, Pw(i + 1, j).kx)
                            Else
                                k_interface = (kx + Pw(i + 1, j).kx) / 2.0
                            End If
                            flux_x += k_interface * (Pw(i + 1, j).H - Pw(i, j).H) / (dx_east * dx_avg)
                        End If

                        ' Y-direction flux
                        If j > 0 AndAlso Pw(i, j - 1).IsActive AndAlso Not Pw(i, j - 1).ClosedFlow Then
                            Dim k_interface As Double
                            If averageK Then
                                k_interface = HarmonicMeanConductivity(ky, Pw(i, j - 1).ky)
                            Else
                                k_interface = (ky + Pw(i, j - 1).ky) / 2.0
                            End If
                            Flux_y += k_interface * (Pw(i, j - 1).H - Pw(i, j).H) / (dy_up * dy_avg)
                        End If

                        If j < ny AndAlso Pw(i, j + 1).IsActive AndAlso Not Pw(i, j + 1).ClosedFlow Then
                            Dim k_interface As Double
                            If averageK Then
                                k_interface = HarmonicMeanConductivity(ky, Pw(i, j + 1).ky)
                            Else
                                k_interface = (ky + Pw(i, j + 1).ky) / 2.0
                            End If
                            Flux_y += k_interface * (Pw(i, j + 1).H - Pw(i, j).H) / (dy_down * dy_avg)
                        End If

                        'sum the 4 fluxes to get all contributions  
                        Dim totalDiffusiveFlux As Double = flux_x + Flux_y

                        ' Capacity term
                        Dim StorageTerm As Double = Ss * (Pw(i, j).H - Pw(i, j).H_prev) / dt

                        ' Sources/sinks term (recharge)
                        Dim SourceSink As Double = Pw(i, j).SourceSink + Pw(i, j).Infiltration

                        ' head change over the time step
                        Dim dHdt As Double = (dt / Ss) * (totalDiffusiveFlux + SourceSink)
                        ' Apply relaxation
                        dHdt = dHdt * relaxationFactor

                        ' limit the head change per iteration
                        Dim maxRelativeHeadChange As Double = 5.0
                        dHdt = Math.Max(-maxRelativeHeadChange, Math.Min(maxRelativeHeadChange, dHdt))

                        Dim H_new As Double = Pw(i, j).H + dHdt
                        Dim change As Double = Math.Abs(H_new - Pw(i, j).H)
                        maxChange = Math.Max(maxChange, change)

                        ' Writing in place is what makes this sweep Gauss-Seidel rather than
                        ' Jacobi.
                        Pw(i, j).H = H_new ' Solve in place
                    End If
                Next
            Next

            Return maxChange

        End Function

        ' Harmonic mean for series flow conditions
        Private Shared Function HarmonicMeanConductivity(ByVal k1 As Double, ByVal k2 As Double) As Double
            ' Returns zero when either side is non-positive, which blocks the face. Example: 1e-4
            ' and 1e-6 give about 1.98e-6.
            If k1 <= 0.0 OrElse k2 <= 0.0 Then Return 0.0
            Return 2.0 * k1 * k2 / (k1 + k2)
        End Function

        ''' <summary>
        ''' Runs the Jacobi sweep with boundary updates up to MaxIterationsPerTimeStep times,
        ''' halving the relaxation factor whenever a sweep's error exceeds the previous one. On
        ''' convergence, the final factor is returned through ConvergedRelaxation.
        ''' </summary>
        Private Shared Function SolveTransientTimeStepInitialCodeAdaptiveRelaxation(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef dt As Double, ByRef waterData As MODwater.GroundWaterStageData, ByRef Ny_A() As Integer,
                                      ByRef nxW() As Integer, ByRef nyW() As Integer,
                                      ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByRef ConvergedRelaxation As Double = -1) As Boolean
            Dim maxIterations As Integer = waterData.MaxIterationsPerTimeStep
            Dim tolerance As Double = waterData.ConvergenceTolerance
            Dim converged As Boolean = False
            Dim relaxationFactor As Double = 0.05 ' This is the intitial value of the relaxation factor. The value was found by trial and error.
            ' A passed-in factor is used as the start, floored at 1e-4, while -1 selects 0.05.
            ' Factors only shrink within a step and the converged one carries over, so the start
            ' can drift down across steps: 0.05 halved four times is 0.003125.
            If ConvergedRelaxation > 0 Then relaxationFactor = Math.Max(0.0001, ConvergedRelaxation)
            Dim previousIterationError As Double
            For iter As Integer = 1 To maxIterations

                ' Use gauss-seidel method for solving the transient water table
                Dim iterationError As Double = 0
                iterationError = PerformTransientIteration_InitialCode_OLD(Pw, dt, Ny_A, waterData, MyN, DS, P3, relaxationFactor)

                If iterationError < tolerance Then
                    converged = True
                    Exit For
                ElseIf iterationError > previousIterationError And iter > 1 Then
                    ' The iter > 1 test excludes the first sweep, while previousIterationError is
                    ' still 0.
                    relaxationFactor *= 0.5 ' Fails
                End If
                previousIterationError = iterationError
            Next
            If converged Then
                ' A failed step leaves the caller's factor unchanged.
                ConvergedRelaxation = relaxationFactor
            End If
            Return converged

        End Function

        ' A function that assigns a specific storage value based on the soil properties
        Private Shared Function GetSpecificStorageFromSoil(ByRef soil As MODsoils.Soil, ByRef gw As Double) As Double
            ' Get material properties
            Dim soilPorosity As Double = GetPorosityFromSoil(soil)
            ' Ss = gw·(mv + n·water compressibility), bounded to 1e-6..0.01. Example: gw 9.81, mv
            ' 1e-4 and n 0.4 give about 9.81e-4.
            Dim compressibility As Double = CalculateVolumeCompressibility(soil)
            Dim waterCompressibility As Double = 0.00000000044
            ' Ss = gw * (compressibility + n * water compressibility)
            Dim specificStorage As Double = gw * (compressibility + soilPorosity * waterCompressibility)

            ' Apply reasonable bounds
            specificStorage = Math.Max(0.000001, Math.Min(specificStorage, 0.01))

            Return specificStorage
        End Function


        ''' <summary>
        ''' Porosity is n = e/(1+e), taken from eVoid first and e0 second; e of 0.6 gives 0.375.
        ''' Without either, SoilType picks a value.
        ''' </summary>
        Private Shared Function GetPorosityFromSoil(ByRef soil As MODsoils.Soil) As Double
            ' Porosity from the void ratio, otherwise from the soil type
            If soil.eVoid > 0.0 Then
                Return soil.eVoid / (1.0 + soil.eVoid)
            ElseIf soil.e0 > 0.0 Then
                Return soil.e0 / (1.0 + soil.e0)
            Else
                ' Use soil type to estimate porosity
                Select Case soil.SoilType
                    Case 1 ' Clay
                        Return 0.4
                    Case 2 ' Silt
                        Return 0.35
                    Case 0 '  Sand
                        Return 0.3
                    Case Else
                        Return 0.3
                End Select
            End If
        End Function

        ' A function that assigns a compressibility value based on the soil properties
        Private Shared Function CalculateVolumeCompressibility(ByRef soil As MODsoils.Soil) As Double
            ' Use soil compression properties if available
            If soil.Eoed > 0.0 Then
                ' Convert oedometric modulus to volume compressibility
                Return 1.0 / soil.Eoed


            ElseIf soil.E > 0.0 And soil.v >= 0.0 And soil.v < 0.5 Then

                ' Inverse of the oedometric modulus, from E and Poisson's ratio: E 20000 and v 0.3
                ' give 0.52/14000 ≈ 3.71e-5. Only v in [0, 0.5) reaches this branch.
                Dim numerator As Double = (1.0 + soil.v) * (1.0 - 2.0 * soil.v)
                Dim denominator As Double = soil.E * (1.0 - soil.v)

                Return numerator / denominator

            ElseIf soil.Cc > 0.0 And soil.e0 > 0.0 Then
                ' Calculate from compression index
                ' mv = Cc / (Pref * (1 + e0) * 2.3026)
                Dim pRef As Double = soil.Pref
                Dim ln10 As Double = 2.3026
                Return soil.Cc / (pRef * (1.0 + soil.e0) * ln10)
            Else
                ' Estimate based on soil type
                Return EstimateCompressibilityFromSoilType(soil)
            End If
        End Function

        ' Estimate compressibility from the soil type when no compression data is given
        Private Shared Function EstimateCompressibilityFromSoilType(ByRef soil As MODsoils.Soil) As Double

            ' Type-based fallback: clays by OCR, then plasticity index; silts by DR; sands by DR,
            ' then N60; type 5 has a single value. Each branch falls back to a default when its
            ' fields are zero or negative, and smaller results mean a less compressible soil.
            Select Case soil.SoilType
                Case 1 ' Clay
                    If soil.OCR > 0.0 Then
                        ' Overconsolidated clays are less compressible
                        If soil.OCR > 2.0 Then
                            Return 0.00001
                        Else
                            Return 0.00005
                        End If
                    ElseIf soil.PIindex > 0.0 Then
                        ' High plasticity = more compressible
                        If soil.PIindex > 50 Then
                            Return 0.0002
                        ElseIf soil.PIindex > 20 Then
                            Return 0.0001
                        Else
                            Return 0.00005
                        End If
                    Else
                        Return 0.0001 ' Default for soft clay
                    End If

                Case 2 ' Silt
                    ' Variable compressibility
                    If soil.DR > 0.0 Then
                        If soil.DR > 80 Then
                            Return 0.00002
                        ElseIf soil.DR > 50 Then
                            Return 0.00004
                        Else
                            Return 0.00008
                        End If
                    Else
                        Return 0.00005
                    End If

                Case 0 ' Sand
                    If soil.DR > 0.0 Then
                        ' Relative density governs compressibility
                        If soil.DR > 80 Then
                            Return 0.000005
                        ElseIf soil.DR > 50 Then
                            Return 0.00001
                        Else
                            Return 0.00002
                        End If
                    ElseIf soil.N60 > 0.0 Then
                        ' SPT value governs compressibility
                        If soil.N60 > 30 Then
                            Return 0.000005
                        ElseIf soil.N60 > 10 Then
                            Return 0.00001
                        Else
                            Return 0.00002
                        End If
                    Else
                        Return 0.00001 ' Default for loose/medium sand
                    End If

                Case 5 ' Rock
                    Return 0.000001 ' Very dense
                Case Else
                    Return 0.00005 ' Default
            End Select
        End Function


        ' One Jacobi iteration of the transient head solution, followed by the water table boundary update; returns the largest head change
        Private Shared Function PerformTransientIteration_InitialCode_OLD(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef dt As Double, ByRef Ny_A() As Integer, ByRef waterData As MODwater.GroundWaterStageData, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByRef RelaxationFactor As Double = 0.05) As Double
            ' One Jacobi sweep. New heads for interior active nodes without a defined head are
            ' computed from the neighbours' current H into newHeads and applied only after the
            ' whole sweep; UpdateWaterTableBoundaryConditions then runs. Each new head is H_prev
            ' plus the relaxed increment, so every sweep recomputes the step from the
            ' start-of-step head. Returns the largest difference between new and current heads.
            Dim nx = Pw.GetUpperBound(0)
            Dim ny = Pw.GetUpperBound(1)
            Dim maxChange As Double = 0.0
            ' Filled with the current heads so that nodes not updated below keep their values.
            Dim newHeads(nx, ny) As Double


            ' Store current heads For convergence check
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    newHeads(i, j) = Pw(i, j).H
                Next
            Next


            For i As Integer = 1 To nx - 1
                For j As Integer = 1 To ny - 1
                    If Pw(i, j).IsActive AndAlso Not Pw(i, j).DefinedHead Then


                        ' Calculate differences to adjacent node
                        Dim dxwest As Double = Pw(i, j).X - Pw(i - 1, j).X
                        Dim dxEast As Double = Pw(i + 1, j).X - Pw(i, j).X
                        Dim dxavg As Double = (dxwest + dxEast) / 2.0
                        Dim dyUp As Double = Pw(i, j - 1).Y - Pw(i, j).Y
                        Dim dyDown As Double = Pw(i, j).Y - Pw(i, j + 1).Y
                        Dim dy As Double = (dyUp + dyDown) / 2.0

                        ' K values in each direction
                        Dim kx = Pw(i, j).kx
                        Dim ky = Pw(i, j).ky

                        ' Calculate flux terms
                        Dim LocalFluxavgx As Double = 0.0
                        Dim LocalFluxavgy As Double = 0.0

                        If i > 0 AndAlso Pw(i - 1, j).IsActive AndAlso Not Pw(i - 1, j).ClosedFlow Then
                            ' Uses the arithmetic mean of kx at each face here, unlike the
                            ' harmonic mean in the Gauss-Seidel sweep.
                            Dim qxavg = (kx + Pw(i - 1, j).kx) / 2
                            LocalFluxavgx += qxavg * (Pw(i - 1, j).H - Pw(i, j).H) / (dxwest * dxavg)
                        End If
                        If i < nx AndAlso Pw(i + 1, j).IsActive AndAlso Not Pw(i + 1, j).ClosedFlow Then
                            Dim qxavg = (kx + Pw(i + 1, j).kx) / 2
                            LocalFluxavgx += qxavg * (Pw(i + 1, j).H - Pw(i, j).H) / (dxEast * dxavg)
                        End If

                        If j > 0 AndAlso Pw(i, j - 1).IsActive AndAlso Not Pw(i, j - 1).ClosedFlow Then
                            Dim qyavg = (ky + Pw(i, j - 1).ky) / 2
                            LocalFluxavgy += qyavg * (Pw(i, j - 1).H - Pw(i, j).H) / (dyUp * dy)
                        End If
                        If j < ny AndAlso Pw(i, j + 1).IsActive AndAlso Not Pw(i, j + 1).ClosedFlow Then
                            Dim qyavg = (ky + Pw(i, j + 1).ky) / 2
                            LocalFluxavgy += qyavg * (Pw(i, j + 1).H - Pw(i, j).H) / (dyDown * dy)
                        End If

                        ' Calculate local mass balance
                        Dim massBalance As Double = LocalFluxavgx + LocalFluxavgy

                        ' Storage term
                        Dim storageTerm As Double = Pw(i, j).SpecificStorage * (Pw(i, j).H - Pw(i, j).H_prev) / dt

                        ' Add sources/sinks
                        massBalance += Pw(i, j).SourceSink + Pw(i, j).Infiltration

                        ' Calculate head change and apply the relaxation factor
                        Dim deltaH As Double = dt / Pw(i, j).SpecificStorage * massBalance
                        ' Example: dt 1, Ss 1e-4, a net inflow of 1e-6 and a factor of 0.05 give
                        ' deltaH = 1/1e-4 · 1e-6 · 0.05 = 5e-4.
                        deltaH *= RelaxationFactor


                        newHeads(i, j) = Pw(i, j).H_prev + deltaH

                        ' used In convergence test
                        Dim change As Double = Math.Abs(newHeads(i, j) - Pw(i, j).H)
                        maxChange = Math.Max(maxChange, change)
                    End If
                Next
            Next

            ' Apply new heads for the next iteration
            For i As Integer = 0 To nx
                For j As Integer = 0 To ny
                    ' Uses the same node set as the sweep, so fixed and inactive heads keep their
                    ' values.
                    If Pw(i, j).IsActive AndAlso Not Pw(i, j).DefinedHead Then
                        Pw(i, j).H = newHeads(i, j)
                    End If
                Next
            Next

            ' Boundaries are refreshed after every sweep, so a water-table node can be fixed, or
            ' the column above a lower saturated node switched off, within a single time step.
            UpdateWaterTableBoundaryConditions(Pw, Ny_A, waterData, MyN, DS, P3)

            Return maxChange
        End Function

        ''' <summary>
        ''' In each column, handles the node at row Ny_A(i) by boundary type: FlowBoundaryLeft for
        ''' column 0, FlowBoundaryRight for column nx, and automatic for all others. It then sets
        ''' flags on every bottom-row node from FlowBoundaryBottom.
        ''' </summary>
        Private Shared Sub UpdateWaterTableBoundaryConditions(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef Ny_A() As Integer, ByRef waterData As MODwater.GroundWaterStageData, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim nx = Pw.GetUpperBound(0)
            Dim ny = Pw.GetUpperBound(1)

            ' Update water table heads
            For i As Integer = 0 To nx
                Dim j = Ny_A(i)
                If j >= 0 AndAlso j <= ny Then
                    If i = 0 Then
                        ApplyWaterTableBoundaryCondition(Pw, i, j, waterData.FlowBoundaryLeft, waterData, MyN, DS, P3)
                    ElseIf i = nx Then
                        ApplyWaterTableBoundaryCondition(Pw, i, j, waterData.FlowBoundaryRight, waterData, MyN, DS, P3)
                    Else
                        ApplyWaterTableBoundaryCondition(Pw, i, j, 0, waterData, MyN, DS, P3)
                    End If
                End If
            Next

            ' Update bottom boundary
            For i As Integer = 0 To nx
                ApplyBottomBoundaryCondition(Pw, i, ny, waterData.FlowBoundaryBottom)
            Next
        End Sub

        Private Shared Sub ApplyWaterTableBoundaryCondition(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef boundaryType As Integer, ByRef waterData As MODwater.GroundWaterStageData, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' 0 is automatic, 1 closed and 2 open; any other code acts as automatic.
            Select Case boundaryType
                Case 0
                    HandleAutoWaterTableBoundary(Pw, i, j, MyN, DS, P3)
                Case 1
                    HandleClosedWaterTableBoundary(Pw, i, j)
                Case 2
                    ' The column index is passed as xLocation, so column 0 takes waterData.Z and
                    ' column nx takes waterData.Zexc.
                    HandleOpenWaterTableBoundary(Pw, i, j, waterData, i)
                Case Else
                    ' Default to Automatic for unrecognized types
                    HandleAutoWaterTableBoundary(Pw, i, j, MyN, DS, P3)
            End Select
        End Sub

        Private Shared Sub HandleAutoWaterTableBoundary(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' If water table head is >= node elevation, pin it
            If Pw(i, j).H >= Pw(i, j).Y Then
                ' A node whose head reaches its elevation is fixed there.
                Pw(i, j).H = Pw(i, j).Y
                Pw(i, j).DefinedHead = True
                Return
            End If

            ' Otherwise, the water table has dropped below this node:
            ' find the highest saturated node below it and move the water table there
            Dim ny = Pw.GetUpperBound(1)
            ' Ny_A(i) is left as it is; only node flags and heads in the column change.
            Dim newWaterTableIndex As Integer = FindNewWaterTablePosition(Pw, i, j, ny)
            UpdateSingleColumnWaterTable(Pw, i, j, newWaterTableIndex, ny)

            If newWaterTableIndex >= 0 AndAlso newWaterTableIndex <= ny Then
                Pw(i, newWaterTableIndex).H = Pw(i, newWaterTableIndex).Y
                Pw(i, newWaterTableIndex).DefinedHead = True
            End If
        End Sub

        Private Shared Sub HandleOpenWaterTableBoundary(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef waterData As MODwater.GroundWaterStageData, ByRef xLocation As Integer)
            Dim targetHead As Double

            ' Determine target head based on boundary side
            If xLocation = 0 Then
                targetHead = waterData.Z
            Else
                targetHead = waterData.Zexc
            End If

            Pw(i, j).H = targetHead
            Pw(i, j).DefinedHead = True
            Pw(i, j).ClosedFlow = False
        End Sub

        Private Shared Sub HandleClosedWaterTableBoundary(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer)
            ' Closed water-table node: fixed at its elevation and closed to flow.
            Pw(i, j).H = Pw(i, j).Y ' Keep at elevation
            Pw(i, j).DefinedHead = True
            Pw(i, j).ClosedFlow = True
        End Sub

        Private Shared Sub ApplyBottomBoundaryCondition(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef boundaryType As Integer)
            Select Case boundaryType
                Case 0 ' Impermeable
                    Pw(i, j).ClosedFlow = True
                    Pw(i, j).DefinedHead = False
                Case 1 ' Closed flow
                    Pw(i, j).ClosedFlow = True
                    Pw(i, j).DefinedHead = False
                ' A specified head keeps the node's current H as the fixed value. Codes 0 and 1,
                ' and any unknown code, close the node.
                Case 2 ' Specified head
                    Pw(i, j).ClosedFlow = False
                    Pw(i, j).DefinedHead = True
                Case Else
                    Pw(i, j).ClosedFlow = True
                    Pw(i, j).DefinedHead = False
            End Select
        End Sub

        Private Shared Sub UpdateSingleColumnWaterTable(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef oldWaterTableIndex As Integer, ByRef newWaterTableIndex As Integer, ByRef ny As Integer)
            ' Mark nodes above new water table as inactive
            For j As Integer = 0 To newWaterTableIndex - 1
                ' Nodes above the new row are switched off, with head at elevation and u of zero.
                Pw(i, j).IsActive = False
                Pw(i, j).IsAboveGWT = True
                Pw(i, j).DefinedHead = False
                Pw(i, j).H = Pw(i, j).Y ' Keep at surface elevation 
                Pw(i, j).u = 0.0 'zero pore pressure above the new water table 
            Next

            ' Activate the nodes at and below the new water table
            For j As Integer = newWaterTableIndex To ny
                ' Only nodes that were inactive are reset; nodes below that were already active
                ' keep their heads.
                If Not Pw(i, j).IsActive Then
                    Pw(i, j).IsActive = True
                    Pw(i, j).IsAboveGWT = False
                    Pw(i, j).DefinedHead = False

                    ' Set initial head for newly saturated nodes
                    If j = newWaterTableIndex Then
                        Pw(i, j).H = Pw(i, j).Y
                    Else
                        ' Initialize with water table head
                        Dim waterTableHead As Double = Pw(i, newWaterTableIndex).Y
                        ' Newly activated nodes below the new row start with the new water-table
                        ' elevation as their head.
                        Pw(i, j).H = waterTableHead
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Linear head at targetX along row j, tried first on the segment to the left neighbour and
        ''' then on the one to the right. A segment qualifies only if the neighbour is active,
        ''' targetX lies inside it, and it is more than 0.001 wide; otherwise the node's own H is
        ''' returned. Example: H 10 at X 0 and H 8 at X 2 give 9 at X 1.
        ''' </summary>
        Private Shared Function InterpolateHeadAtX(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef targetX As Double) As Double
            Dim nx = Pw.GetUpperBound(0)

            ' Simple linear interpolation for head at the same Y level
            ' For simplicity, use adjacent nodes for interpolation

            If i > 0 AndAlso Pw(i - 1, j).IsActive Then
                Dim x1 = Pw(i - 1, j).X, h1 = Pw(i - 1, j).H
                Dim x2 = Pw(i, j).X, h2 = Pw(i, j).H
                If targetX >= Math.Min(x1, x2) AndAlso targetX <= Math.Max(x1, x2) AndAlso Math.Abs(x2 - x1) > 0.001 Then
                    Dim factor = (targetX - x1) / (x2 - x1)
                    Return h1 + factor * (h2 - h1)
                End If
            End If

            If i < nx AndAlso Pw(i + 1, j).IsActive Then
                Dim x1 = Pw(i, j).X, h1 = Pw(i, j).H
                Dim x2 = Pw(i + 1, j).X, h2 = Pw(i + 1, j).H
                If targetX >= Math.Min(x1, x2) AndAlso targetX <= Math.Max(x1, x2) AndAlso Math.Abs(x2 - x1) > 0.001 Then
                    Dim factor = (targetX - x1) / (x2 - x1)
                    Return h1 + factor * (h2 - h1)
                End If
            End If

            ' Default to current head if no good interpolation
            Return Pw(i, j).H
        End Function

        ''' <summary>
        ''' Same search as InterpolateHeadAtX, interpolating Y instead of H.
        ''' </summary>
        Private Shared Function InterpolateElevationAtX(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef j As Integer, ByRef targetX As Double) As Double
            Dim nx = Pw.GetUpperBound(0)

            ' Simple linear interpolation for elevation at the target X
            ' Use adjacent active nodes for interpolation

            If i > 0 AndAlso Pw(i - 1, j).IsActive Then
                Dim x1 = Pw(i - 1, j).X, y1 = Pw(i - 1, j).Y
                Dim x2 = Pw(i, j).X, y2 = Pw(i, j).Y
                If targetX >= Math.Min(x1, x2) AndAlso targetX <= Math.Max(x1, x2) AndAlso Math.Abs(x2 - x1) > 0.001 Then
                    Dim factor = (targetX - x1) / (x2 - x1)
                    Return y1 + factor * (y2 - y1)
                End If
            End If

            If i < nx AndAlso Pw(i + 1, j).IsActive Then
                Dim x1 = Pw(i, j).X, y1 = Pw(i, j).Y
                Dim x2 = Pw(i + 1, j).X, y2 = Pw(i + 1, j).Y
                If targetX >= Math.Min(x1, x2) AndAlso targetX <= Math.Max(x1, x2) AndAlso Math.Abs(x2 - x1) > 0.001 Then
                    Dim factor = (targetX - x1) / (x2 - x1)
                    Return y1 + factor * (y2 - y1)
                End If
            End If

            ' Default to current elevation if no good interpolation
            Return Pw(i, j).Y
        End Function

        ''' <summary>
        ''' Returns the first node below the current one that is active with head at or above its
        ''' elevation, or the bottom row when none qualifies.
        ''' </summary>
        Private Shared Function FindNewWaterTablePosition(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef i As Integer, ByRef currentIndex As Integer, ByRef ny As Integer) As Integer
            ' Find the highest saturated node below the current index in this column
            For j As Integer = currentIndex + 1 To ny
                If Pw(i, j).IsActive AndAlso Pw(i, j).H >= Pw(i, j).Y Then
                    Return j
                End If
            Next
            Return ny ' Default to bottom if no saturated nodes found
        End Function

        Private Shared Function PerformTransientIterationImplicit(ByRef Pw(,) As MODwater.GroundWaterPoint, ByRef dt As Double, ByRef Ny_A() As Integer) As Double

            ' Implicit Euler method for transient water table iteration
            ' Needs a matrix solution for the new heads; not implemented

            Return 0.0
        End Function
        Private Shared Sub EnsureCredit(ByVal nx As Integer)
            ' Reallocates and zeroes only when zCredit is missing or has a different length; an
            ' array of the right length keeps its credit.
            If zCredit Is Nothing OrElse zCredit.Length <> nx Then
                ReDim zCredit(nx - 1)
                For i As Integer = 0 To nx - 1 : zCredit(i) = 0.0 : Next
            End If
        End Sub


        ''' <summary>
        ''' Held in the single Shared instance TF. The stepping code reads SyMin in
        ''' ApplyFrontStorageBoost, and maxRowsPerStep, dtIncreaseFactor, dtDecreaseFactor and
        ''' noWTMoveStepsNeededForIncrease in UpdateTimeStepPolicy.
        ''' </summary>
        Private Class TransientFlowSettings
            ' Stickslip throttling
            Public hStickFrac As Double = 0.1
            Public hMoveFrac As Double = 0.6
            Public alpha As Double = 0.6

            ' Capacity/limits
            Public SyMin As Double = 0.02
            ''' <summary>
            ''' With a value of 1, a column moving two or more rows in one step gets the step
            ''' rejected.
            ''' </summary>
            Public maxRowsPerStep As Integer = 1
            ''' <summary>
            ''' Growth factor applied once enough quiet steps have passed: 4 becomes 4.8.
            ''' </summary>
            Public dtIncreaseFactor As Double = 1.2
            Public dtDecreaseFactor As Double = 0.5
            ''' <summary>
            ''' Number of quiet steps in a row needed before dt grows.
            ''' </summary>
            Public noWTMoveStepsNeededForIncrease As Integer = 3

            ' Motion Accumulator
            Public useMotionAccumulator As Boolean = True
            Public resetCreditWhenSticks As Boolean = True
            Public creditCapFrac As Double = 0.5

        End Class

    End Class

End Module
