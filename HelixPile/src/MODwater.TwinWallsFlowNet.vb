Imports Clipper2Lib


Partial Module MODwater

    ''' <summary>
    ''' Sets grid boundary conditions. Wall face columns below the top row become closed-flow nodes,
    ''' and columns 0 and Nx become fixed-head nodes at the left and right water levels. The bottom
    ''' row between them is closed flow, and H and Ho get the same value at every node set here.
    ''' </summary>
    Sub Set_DefaultFlowBoundaries_2WALLS(ByVal MyN As Integer, ByRef MyST As MOD_StageClass.Stage, ByRef MySTR As MOD_StageClass.Stage, ByRef Pw(,) As GroundWaterPoint,
                                         ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData, ByVal nxW1 As Integer, ByVal nxW2 As Integer, ByVal nyW As Integer,
                                         ByVal nxW1R As Integer, ByVal nxW2R As Integer, ByVal nyWR As Integer, ByRef DS As DesignSection)

        Dim Nx As Integer = Pw.GetUpperBound(0)
        Dim Ny As Integer = Pw.GetUpperBound(1)

        Dim i As Integer

        Dim Zup As Double = GWT.Z 'fissata dalla struttura sulla sinistra

        Dim Zexc As Double = GWT.Zexc
        Dim ZupR As Double = GWTR.Zexc 'fissata dalla water RES sulla destra
        Dim W As Double = DS.Staging.Item(0).MyWall.X

        ' Rows 1 to nyW-1 of both face columns of the first wall are impermeable, and row 0 is
        ' left untouched. The outer face starts at Zup and the inner face at Zexc.
        If MyST.AnyWallIsActive = True Then

            'FLOW BOUNDARY SULLE ESTREMITA' DEL WATER RESERVOIR
            For i = 1 To nyW - 1 Step +1
                'sinistra walL 1
                Pw(nxW1, i).ClosedFlow = True
                Pw(nxW1, i).DefinedHead = False
                Pw(nxW1, i).H = Zup
                Pw(nxW1, i).Ho = Zup
                Set_StandardGWTboundary(Pw, nxW1, i, 4)
                'destra di water reservoir
                Pw(nxW2, i).ClosedFlow = True
                Pw(nxW2, i).DefinedHead = False
                Pw(nxW2, i).H = Zexc
                Pw(nxW2, i).Ho = Zexc
                Set_StandardGWTboundary(Pw, nxW2, i, 2)
            Next i 'i
            'bordo inferiore di wall reservoir
            Pw(nxW1, nyW).ClosedFlow = True
            Pw(nxW1, nyW).DefinedHead = False
            Pw(nxW1, nyW).H = Zup
            Pw(nxW1, nyW).Ho = Zup
            ' After the loop, i equals nyW when nyW is at least 1, so these calls act on the wall
            ' toe row.
            Set_StandardGWTboundary(Pw, nxW1, i, 7)
            'destra di water reservoir
            Pw(nxW2, i).ClosedFlow = True
            Pw(nxW2, i).DefinedHead = False
            Pw(nxW2, i).H = Zexc
            Pw(nxW2, i).Ho = Zexc
            Set_StandardGWTboundary(Pw, nxW2, i, 8)
        End If
        If MySTR.AnyWallIsActive = True Then
            For i = 1 To nyWR - 1 Step +1
                'sinistra walL 1
                Pw(nxW1R, i).ClosedFlow = True
                Pw(nxW1R, i).DefinedHead = False
                Pw(nxW1R, i).H = Zexc
                Pw(nxW1R, i).Ho = Zexc
                Set_StandardGWTboundary(Pw, nxW1R, i, 4)
                'destra di water reservoir
                Pw(nxW2R, i).ClosedFlow = True
                Pw(nxW2R, i).DefinedHead = False
                Pw(nxW2R, i).H = ZupR
                Pw(nxW2R, i).Ho = ZupR
                Set_StandardGWTboundary(Pw, nxW2R, i, 2)
            Next i
            'bordo inferiore di wall reservoir
            Pw(nxW1R, nyWR).ClosedFlow = True
            Pw(nxW1R, nyWR).DefinedHead = False
            Pw(nxW1R, nyWR).H = Zexc
            Pw(nxW1R, nyWR).Ho = Zexc
            ' Same as for the first wall: i equals nyWR here when nyWR is at least 1.
            Set_StandardGWTboundary(Pw, nxW1R, i, 7)
            'destra di water reservoir
            Pw(nxW2R, i).ClosedFlow = True
            Pw(nxW2R, i).DefinedHead = False
            Pw(nxW2R, i).H = ZupR
            Pw(nxW2R, i).Ho = ZupR
            Set_StandardGWTboundary(Pw, nxW2R, i, 8)
        End If

        'estremità sinistra del dominio di flow
        For i = 0 To Ny Step +1
            Pw(0, i).DefinedHead = True
            Pw(0, i).ClosedFlow = False
            Pw(0, i).Ho = Zup
            Pw(0, i).H = Zup
        Next i
        'estremità destra  ed inderiore del dominio di flow
        For i = 1 To Ny - 1 Step +1
            Pw(Nx, i).ClosedFlow = False
            Pw(Nx, i).DefinedHead = True
            Pw(Nx, i).Ho = ZupR
            Pw(Nx, i).H = ZupR
            Set_StandardGWTboundary(Pw, Nx, i, 4)
        Next i
        Pw(Nx, Ny).ClosedFlow = False
        Pw(Nx, Ny).DefinedHead = True
        Pw(Nx, Ny).Ho = ZupR
        Pw(Nx, Ny).H = ZupR
        Set_StandardGWTboundary(Pw, Nx, Ny, 6)
        'tutto il resto
        For i = 1 To Nx - 1 Step +1
            Pw(i, Ny).ClosedFlow = True
            Pw(i, Ny).DefinedHead = False
            If Pw(i, Ny).X > DS.Staging(0).MyWall.X And Pw(i, Ny).X < DS.Staging(1).MyWall.X Then
                Pw(i, Ny).Ho = Zexc
                Pw(i, Ny).H = Zexc
            ElseIf Pw(i, Ny).X <= DS.Staging(0).MyWall.X Then
                Pw(i, Ny).Ho = Zup
                Pw(i, Ny).H = Zup
            ElseIf Pw(i, Ny).X >= DS.Staging(1).MyWall.X Then
                Pw(i, Ny).Ho = ZupR
                Pw(i, Ny).H = ZupR
            End If
            Set_StandardGWTboundary(Pw, i, Ny, 1)
        Next i

    End Sub

    ''' <summary>
    ''' Seeds initial heads for interior nodes in rows Max(Ny_A(i),1) to ny-1, so the top and bottom
    ''' rows are never touched here. Ny_A needs an entry for every column index used.
    ''' </summary>
    Sub Set_FullFlowNodes_2WALLS(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint,
                                         ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData, ByRef Ny_A() As Integer,
                                         ByVal nxW1 As Integer, ByVal nxW2 As Integer, ByVal nyW As Integer,
                                         ByVal nxW1R As Integer, ByVal nxW2R As Integer, ByVal nyWR As Integer, ByVal leftWallIsActiveB As Boolean,
                                         ByVal RightWallIsActiveB As Boolean)

        ' IMPOSTAZIONE PER WALL ATTIVO A SINISTRA 
        ' verifico da dove partire a popolare il flow domain
        ' nella porzione a SX del dominio, quella a comune, tutti i nodi hanno quota= e a quella della quota dell'acqua di sinistra
        Dim Igrad As Double
        Dim QupB As Double
        Dim QupP As Double
        Dim QrightSide As Double
        Dim QupR As Double
        Dim i As Integer
        Dim j As Integer
        Dim nx As Integer
        Dim ny As Integer
        Dim XleftWallN As Integer
        QupB = GWT.Z
        QupP = GWT.Zexc
        QupR = GWTR.Zexc
        nx = Pw.GetUpperBound(0)
        ny = Pw.GetUpperBound(1)

        XleftWallN = nxW1 - 1
        ' Without the first wall, the uniform left head extends across the wall span and no linear
        ' block is built under it.
        If leftWallIsActiveB = False Then XleftWallN = nxW2
        For i = 1 To XleftWallN Step +1
            For j = Math.Max(Ny_A(i), 1) To ny - 1 Step +1 ' Se c'è wall il placid "vede" solo dopo l'inizio del wall nodi liberi con falda differente 
                Pw(i, j).H = QupB
                Pw(i, j).Ho = QupB
                Set_StandardGWTboundary(Pw, i, j, 0)
            Next j 'j
        Next i 'i

        If leftWallIsActiveB = True Then ' caso in cui io definisco il "rettangolo" di demand fra la quota dell'acqua esterna e quella dentro il wall +  uno sotto i piedi (warning)
            'I ##############################################################################################################################
            Igrad = (QupP - QupB) / (Pw(nxW2, nyW).X - Pw(nxW1, nyW).X)
            For i = nxW1 To nxW2 Step +1 ' flow verticale parallelo a wall interno 
                For j = nyW + 1 To ny - 1 Step +1
                    Pw(i, j).H = QupB + Igrad * (Pw(i, j).X - Pw(nxW1, nyW).X)
                    Pw(i, j).Ho = Pw(i, j).H
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j 'j
            Next i 'i
        End If

        XleftWallN = nxW1R
        If RightWallIsActiveB = False Then XleftWallN = nxW2R
        ' Starts after the first wall's inner face; without the second wall it extends through
        ' nxW2R.
        For i = nxW2 + 1 To XleftWallN Step +1 ' spazio comune fra sx e dx 
            For j = Math.Max(Ny_A(i), 1) To ny - 1 Step +1
                Pw(i, j).H = QupP
                Pw(i, j).Ho = QupP
                Set_StandardGWTboundary(Pw, i, j, 0)
            Next j 'j
        Next i 'i

        'II ##############################################################################################################################

        If RightWallIsActiveB = True Then ' BLU'
            ' Same linear rule for the second wall, from QupP to QupR.
            Igrad = (QupR - QupP) / (Pw(nxW2R, nyWR).X - Pw(nxW1R, nyWR).X)
            For i = nxW1R To nxW2R Step +1 ' flow verticale parallelo a wall interno 
                For j = nyWR + 1 To ny - 1 Step +1
                    Pw(i, j).H = QupP + Igrad * (Pw(i, j).X - Pw(nxW1R, nyWR).X)
                    Pw(i, j).Ho = Pw(i, j).H
                    Set_StandardGWTboundary(Pw, i, j, 0)
                Next j 'j
            Next i 'i
        End If

        'FLOW che termina alla parete destra
        For i = nxW2R + 1 To nx - 1 Step +1 ' spazio comune fra sx e dx  ' magenta puro
            For j = Math.Max(Ny_A(i), 1) To ny - 1 Step +1
                Pw(i, j).H = QupR
                Pw(i, j).Ho = QupR
                Set_StandardGWTboundary(Pw, i, j, 0)
            Next j 'j
        Next i 'i
    End Sub

    ''' <summary>
    ''' Pore pressure at (Xi, Yi). Within the grid span it interpolates node u. Above the grid top
    ''' it is hydrostatic below WaterLevel, and below the grid bottom it is hydrostatic from the
    ''' bottom-row head H. Outside the span, column 0 or column Nx is used.
    ''' </summary>
    Function U_FlowNetXYZ_2WALLS(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData,
                                 ByRef GWTR As GroundWater,
                                 ByRef Xi As Double, ByRef Yi As Double, ByRef MyU As Integer,
                                 ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As Double

        Dim u As Double = 0
        Dim Nx As Integer
        Dim ny As Integer
        Dim i As Integer
        Dim j As Integer
        Dim WaterLevel As Double
        Dim uL, uR, YtopL, YtopR, YbotL, YbotR As Double
        Dim gw As Double = 1000
        ' MyU of 1 gives 1000, 2 or more gives 1/ConvG, and any other value keeps the default
        ' 1000. Pressure is (level - Y) * g / gw; e.g. level 5, Y 2, g 10000 and gw 1000 give 30.
        Select Case MyU
            Case 1
                gw = 1000
            Case Is >= 2
                gw = 1 / MyI.ConvG
        End Select
        Nx = Pw.GetUpperBound(0)
        ny = Pw.GetUpperBound(1)
        'trova il pelo libero che è condizione al contorno del flow domain

        WaterLevel = Water_EL(MyN, Xi, DS, 0, DS.Staging(0).S(MyN))
        ' Open interval, so a point exactly on the first or last column X goes to the edge-column
        ' branch below.
        If Xi > Pw(0, 0).X And Xi < Pw(Nx, 0).X Then
            'trova tra che nodi si trova
            For i = 0 To Nx - 1 Step +1
                If Xi >= Pw(i, 0).X And Xi <= Pw(i + 1, 0).X Then
                    YtopL = Find_VALinBetweenX(Xi, Pw(i, 0).X, Pw(i, 0).Y, Pw(i + 1, 0).X, Pw(i + 1, 0).Y)
                    ' The point lies within the grid depth at this column pair. Find the row pair
                    ' whose interpolated Y brackets Yi, then interpolate u along Y.
                    If Yi <= YtopL And Yi >= Pw(i, ny).Y Then
                        For j = 0 To ny - 1 Step +1
                            YtopR = Find_VALinBetweenX(Xi, Pw(i, j).X, Pw(i, j).Y, Pw(i + 1, j).X, Pw(i + 1, j).Y)
                            YbotR = Find_VALinBetweenX(Xi, Pw(i, j + 1).X, Pw(i, j + 1).Y, Pw(i + 1, j + 1).X, Pw(i + 1, j + 1).Y)
                            If Yi <= YtopR And Yi >= YbotR Then
                                uL = Find_VALinBetweenX(Xi, Pw(i, j).X, Pw(i, j).u, Pw(i + 1, j).X, Pw(i + 1, j).u)
                                uR = Find_VALinBetweenX(Xi, Pw(i, j + 1).X, Pw(i, j + 1).u, Pw(i + 1, j + 1).X, Pw(i + 1, j + 1).u)
                                ' Above the free surface u stays 0.
                                If Yi > WaterLevel Then GoTo linea5532
                                Try
                                    u = Find_VALinBetweenX(Yi, YtopR, uL, YbotR, uR)

                                Catch ex As Exception
                                    ' Any exception from the interpolation gives zero pressure.
                                    u = 0
                                End Try
                                GoTo linea5532
                            End If
                        Next j
                    ElseIf Yi > YtopL Then 'pressione positiva
                        If Yi < WaterLevel Then
                            u = (WaterLevel - Yi) * DS.Staging(0).Water.g / gw
                        End If

                    ElseIf Yi < Pw(i, ny).Y Then
                        ' Below the grid, the bottom-row head H acts as a water level, so u grows
                        ' hydrostatically with depth. Example: H 4, Yi -6, g 10000 and gw 1000
                        ' give 100.
                        uL = Find_VALinBetweenX(Xi, Pw(i, ny).X, Pw(i, ny).H, Pw(i + 1, ny).X, Pw(i + 1, ny).H)
                        u = (uL - Yi) * DS.Staging(0).Water.g / gw
                        Exit For
                    End If
                End If 'Xi>=Pw(i).x
            Next i 'i
        Else 'X esterno a quella del wall corrente 
            If Xi <= Pw(0, 0).X Then
                If Yi <= Pw(0, 0).Y And Yi >= Pw(0, ny).Y Then
                    For j = 0 To ny - 1 Step +1
                        If Yi <= Pw(0, j).Y And Yi > Pw(0, j + 1).Y Then
                            'determina pressione come intepolazione lineare dei punti 0,j e 0,j+1
                            If Pw(0, j).IsActive = True And Pw(0, j + 1).IsActive = True Then
                                u = Find_VALinBetweenX(Yi, Pw(0, j).Y, Pw(0, j).u, Pw(0, j + 1).Y, Pw(0, j + 1).u)
                            Else
                                u = 0
                            End If

                            Exit For
                        End If
                    Next j 'j
                ElseIf Yi > Pw(0, 0).Y Then 'pressione positiva
                    If Yi < WaterLevel Then
                        u = (WaterLevel - Yi) * DS.Staging(0).Water.g / gw
                    Else
                        u = 0
                    End If
                ElseIf Yi < Pw(0, ny).Y Then
                    uL = Pw(0, ny).H
                    u = (uL - Yi) * DS.Staging(0).Water.g / gw
                End If
            ElseIf Xi >= Pw(Nx, 0).X Then
                If Yi <= Pw(Nx, 0).Y And Yi >= Pw(Nx, ny).Y Then
                    For j = 0 To ny - 1 Step +1
                        If Yi <= Pw(Nx, j).Y And Yi > Pw(Nx, j + 1).Y Then
                            'determina pressione come intepolazione lineare dei punti Nx,j e Nx,j+1
                            If Pw(Nx, j).IsActive = True And Pw(Nx, j + 1).IsActive = True Then
                                u = Find_VALinBetweenX(Yi, Pw(Nx, j).Y, Pw(Nx, j).u, Pw(Nx, j + 1).Y, Pw(Nx, j + 1).u)
                            Else
                                u = 0
                            End If
                            Exit For
                        End If
                    Next j 'j
                ElseIf Yi > Pw(Nx, 0).Y Then 'pressione positiva
                    If Yi < WaterLevel Then
                        u = (WaterLevel - Yi) * DS.Staging(0).Water.g / gw
                    Else
                        u = 0
                    End If
                ElseIf Yi < Pw(Nx, ny).Y Then
                    uL = Pw(Nx, ny).H
                    u = (uL - Yi) * DS.Staging(0).Water.g / gw
                End If
            End If
        End If 'Xi>=Pw(0).x

linea5532:
        Return u
    End Function

    ''' <summary>
    ''' Copies flow-net pore pressures from the grid columns at each wall face onto the wall nodes,
    ''' WpresL and WpresR at stage column MyN. It then applies hydrostatic overrides above ground
    ''' and lining zeros. The first wall uses Staging(0) and the second Staging(1).
    ''' </summary>
    Sub U_Wall_FlowNet_2WALLS(ByVal MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByRef GWTR As GroundWaterStageData,
                              ByRef ST As MOD_StageClass.Stage, ByRef STR As MOD_StageClass.Stage, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection)
        Dim Ax As Double
        Dim Bx As Double
        Dim i As Integer
        Dim j As Integer
        Dim Mx As Integer
        Dim Nx As Integer
        Dim Ny As Integer
        Dim MaxX As Integer
        Dim MinX As Integer
        Dim II_start As Integer
        Dim MaxX_r As Integer
        Dim MinX_r As Integer
        Dim m As Double
        Dim q As Double
        Dim YtopL As Double
        Dim YbotL As Double
        Dim u As Double
        Dim gw As Double = 1000
        Dim GWL As Double
        Dim PressureEL_LVL As Double
        Select Case MyU
            Case 1
                gw = 1000
            Case Is >= 2
                gw = 1 / MyI.ConvG
        End Select

        Nx = Pw.GetUpperBound(0)
        Ny = Pw.GetUpperBound(1)

        Dim nyWres As Integer
        Dim SurfacePressureEL_LVL As Double
        If ST.AnyWallIsActive = True Then
            'estremi shifted
            Dim nxW1s As Double
            Dim nxW2s As Double
            Dim maxY As Double = ST.WallTopActive
            GWL = ST.WallBottomActive

            'LEFT WALL
            'individua colonna dove risiede il WaterPressure database relativo al Wres dello stage corrente
            'ricercha fra i nodi destra e sinistra il bordo destro WRES
            For i = 0 To Nx Step +1
                ' The exact match is at 4 decimals here and at 2 decimals for the second wall.
                ' When several columns round to the face X, the last one wins.
                If System.Math.Round(Pw(i, 0).X, 4) = System.Math.Round(DS.Staging(0).Wres.RES.x, 4) Then
                    MinX = i
                End If
                If System.Math.Round(Pw(i, 0).X, 4) = System.Math.Round(DS.Staging(0).Wres.RES.x + DS.Staging(0).MyWall.W, 4) Then
                    MaxX = i
                End If
            Next i
            ' Zero doubles as "not found", so a face lying on grid column 0 is searched again with
            ' the 0.25 window. That search takes the first column whose X is within 0.25 of the
            ' face.
            If MinX = 0 Then
                For i = 0 To Nx Step +1
                    If Pw(i, 0).X >= DS.Staging(0).Wres.RES.x - 0.25 And Pw(i, 0).X <= DS.Staging(0).Wres.RES.x + 0.25 Then
                        MinX = i
                        Exit For
                    End If
                Next i
            End If
            If MaxX = 0 Then
                For i = 0 To Nx Step +1
                    If Pw(i, 0).X >= DS.Staging(0).Wres.RES.x + DS.Staging(0).MyWall.W - 0.25 And Pw(i, 0).X <= DS.Staging(0).Wres.RES.x + DS.Staging(0).MyWall.W + 0.25 Then
                        MaxX = i
                        Exit For
                    End If
                Next i
            End If
linea1:
            ' Row whose Y equals WallBottomActive at 2 decimals; it bounds how many row pairs are
            ' transferred onto the wall.
            For j = 0 To Ny Step +1
                If System.Math.Round(Pw(MinX, j).Y, 2) = System.Math.Round(GWL, 2) Then
                    MinX_r = j
                End If
            Next j
            If MinX_r = 0 Then
                For j = 0 To Ny Step +1
                    If Pw(MinX, j).Y >= GWL - 0.25 And Pw(MinX, j).Y <= GWL + 0.25 Then
                        MinX_r = j
                        GoTo linea1
                    End If
                Next j
            End If
            'PW in colonna array
            For j = 0 To MinX_r - 1 Step +1
                If Pw(MinX, j).IsActive = True And Pw(MinX, j + 1).IsActive = True Then
                    YtopL = Pw(MinX, j).Y
                    YbotL = Pw(MinX, j + 1).Y
                    ' Slope of u per unit of Y between rows j and j+1, so a wall node gets u = q +
                    ' m*(EL - YtopL). Example: u 0 at Y 0 and u 20 at Y -2 give m = -10, so a node
                    ' at EL -0.5 gets 5.
                    m = (Pw(MinX, j + 1).u - Pw(MinX, j).u) / (YbotL - YtopL)
                    q = Pw(MinX, j).u
                    ' Wall nodes must be ordered by decreasing EL. The scan leaves at the first
                    ' node below YbotL and the next row pair restarts one node earlier, so a node
                    ' lying on a row boundary is seen by both segments.
                    For i = II_start To DS.Staging(0).Wres.Nd()
                        If DS.Staging(0).Wres.RES.EL(i) <= YtopL And DS.Staging(0).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(0).Wres.WpresL(i, MyN) = q + m * (DS.Staging(0).Wres.RES.EL(i) - YtopL)
                        End If
                        If DS.Staging(0).Wres.RES.EL(i) < YbotL Then
                            II_start = Math.Max(0, i - 1)
                            Exit For
                        End If
                    Next i
                    If j + 1 = MinX_r Then
                        ' Once the segment reaching the wall-bottom row is done, the last wall
                        ' node takes the grid node's u directly, so the toe value does not depend
                        ' on EL matching the row Y.
                        DS.Staging(0).Wres.WpresL(DS.Staging(0).Wres.Nd(), MyN) = Pw(MinX, j + 1).u
                    End If
                Else
                    ' Where either grid node is inactive, wall nodes in that span get zero
                    ' pressure instead of an interpolated value.
                    For i = II_start To DS.Staging(0).Wres.Nd()
                        If DS.Staging(0).Wres.RES.EL(i) <= YtopL And DS.Staging(0).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(0).Wres.WpresL(i, MyN) = 0
                        End If
                        If DS.Staging(0).Wres.RES.EL(i) < YbotL Then
                            Exit For
                        End If
                    Next i
                End If
            Next j
            'nodi esterni a quelli del wres sinistra
            SurfacePressureEL_LVL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            ' Where the left water level stands above the ground next to the wall, wall nodes
            ' above that ground are overwritten with hydrostatic pressure from the level,
            ' replacing the grid values.
            If GWT.Z > SurfacePressureEL_LVL Then 'flow nodes positivi
                PressureEL_LVL = GWT.Z
                'RILIEVI che pressione positiva per ogni nodo del Wres dello stage corrente??? andiamo per rough calcs
                For i = 0 To DS.Staging(0).Wres.Nd() Step +1
                    If DS.Staging(0).Wres.RES.EL(i) < SurfacePressureEL_LVL Then Exit For
                    ' With MyU of 2 or more, gw is 1/ConvG, so ConvG*g*(dz) equals the g*(dz)/gw
                    ' form used below. Negative results are clipped to 0, and the loop stops at
                    ' the first wall node below the ground.
                    DS.Staging(0).Wres.WpresL(i, MyN) = Math.Max(MyI.ConvG * DS.Staging(0).Water.g * (PressureEL_LVL - DS.Staging(0).Wres.RES.EL(i)), 0)
                Next i
            End If

            'RIGHT WALL
        End If
        ' Restarts the scan for the right face of the first wall. MinX_r is only set inside the
        ' block above, so when that wall is inactive it is 0 and the loop below does nothing.
        II_start = 0
        For j = 0 To MinX_r - 1 Step +1
            YtopL = Pw(MaxX, j).Y
            YbotL = Pw(MaxX, j + 1).Y
            If Pw(MaxX, j).IsActive = True And Pw(MaxX, j + 1).IsActive = True Then
                m = (Pw(MaxX, j + 1).u - Pw(MaxX, j).u) / (YbotL - YtopL)
                q = Pw(MaxX, j).u
                For i = II_start To DS.Staging(0).Wres.Nd()
                    If DS.Staging(0).Wres.RES.EL(i) <= YtopL And DS.Staging(0).Wres.RES.EL(i) >= YbotL Then
                        DS.Staging(0).Wres.WpresR(i, MyN) = q + m * (DS.Staging(0).Wres.RES.EL(i) - YtopL)

                    End If
                    If DS.Staging(0).Wres.RES.EL(i) < YbotL Then
                        Exit For
                    End If
                Next i

                If j + 1 = MinX_r Then
                    DS.Staging(0).Wres.WpresR(DS.Staging(0).Wres.Nd(), MyN) = Pw(MaxX, j + 1).u
                End If
            Else
                For i = II_start To DS.Staging(0).Wres.Nd()
                    If DS.Staging(0).Wres.RES.EL(i) <= YtopL And DS.Staging(0).Wres.RES.EL(i) >= YbotL Then
                        DS.Staging(0).Wres.WpresR(i, MyN) = 0
                    End If
                    If DS.Staging(0).Wres.RES.EL(i) < YbotL And II_start = 0 Then
                        II_start = Math.Max(0, i - 1)
                        Exit For
                    End If
                Next i
            End If
        Next j
        'calcolo pressioni per nodi wres sx esterni a wres corrente

        If GWT.Zexc > ST.SurfaceR(0).Y Then 'flow nodes positivi
            PressureEL_LVL = GWT.Zexc
            'RILIEVI che pressione positiva per ogni nodo del Wres dello stage corrente??? andiamo per rough calcs
            For i = 0 To DS.Staging(0).Wres.Nd() Step +1
                If DS.Staging(0).Wres.RES.EL(i) < ST.SurfaceR(0).Y Then Exit For
                DS.Staging(0).Wres.WpresR(i, MyN) = Math.Max(DS.Staging(0).Water.g * (PressureEL_LVL - DS.Staging(0).Wres.RES.EL(i)) / gw, 0)
            Next i
        End If
        'quelli di destra
        If STR.AnyWallIsActive = True Then
            '##################################################################################################
            'nodi WALL RIGHT WALL ACTIVE
            'estremi shifted
            GWL = STR.WallBottomActive

            ' Reset because the first wall's search left its columns here, and 0 is the "not
            ' found" marker tested below.
            MinX = 0
            MaxX = 0
            II_start = 0

            'LEFT WALL
            'individua colonna dove risiede il WaterPressure database relativo al Wres dello stage corrente per FLOW PRECENTAGE
            'ricerca coordinata di sinsitra e destra del wall corrente
            For i = 0 To Nx Step +1
                If System.Math.Round(Pw(i, 0).X, 2) = System.Math.Round(DS.Staging(1).Wres.RES.x, 2) Then
                    MinX = i
                End If
                If System.Math.Round(Pw(i, 0).X, 2) = System.Math.Round(DS.Staging(1).Wres.RES.x + DS.Staging(1).MyWall.W, 2) Then
                    MaxX = i
                End If
            Next i

            If MinX = 0 Then
                For i = 0 To Nx Step +1
                    If Pw(i, 0).X >= DS.Staging(1).Wres.RES.x - 0.25 And Pw(i, 0).X <= DS.Staging(1).Wres.RES.x + 0.25 Then
                        MinX = i
                        Exit For
                    End If
                Next i
            End If
            If MaxX = 0 Then
                For i = 0 To Nx Step +1
                    If Pw(i, 0).X >= DS.Staging(1).Wres.RES.x + DS.Staging(1).MyWall.W - 0.25 And Pw(i, 0).X <= DS.Staging(1).Wres.RES.x + DS.Staging(1).MyWall.W + 0.25 Then
                        MaxX = i
                        Exit For
                    End If
                Next i
            End If
            MinX_r = 0
linea2:
            'ricerca fra definizione sinistra e definizione destra il nodo con Y piu vicina a quella  
            For j = 0 To Ny Step +1
                If System.Math.Round(Pw(MinX, j).Y, 2) = System.Math.Round(GWL, 2) Then
                    MinX_r = j
                End If
            Next j
            If MinX_r = 0 Then
                For j = 0 To Ny Step +1
                    If Pw(MinX, j).Y >= GWL - 0.25 And Pw(MinX, j).Y <= GWL + 0.25 Then
                        MinX_r = j
                        GoTo linea2
                    End If
                Next j
            End If

            For j = 0 To MinX_r - 1 Step +1
                YtopL = Pw(MinX, j).Y
                YbotL = Pw(MinX, j + 1).Y
                If Pw(MinX, j).IsActive = True And Pw(MinX, j + 1).IsActive = True Then
                    'qui determino l'inclinazione tra gli u  dei nodi verticali j e j+1
                    m = (Pw(MinX, j + 1).u - Pw(MinX, j).u) / (YbotL - YtopL)
                    q = Pw(MinX, j).u
                    For i = II_start To DS.Staging(1).Wres.Nd()
                        If DS.Staging(1).Wres.RES.EL(i) <= YtopL And DS.Staging(1).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(1).Wres.WpresL(i, MyN) = q + m * (DS.Staging(1).Wres.RES.EL(i) - YtopL)

                        End If
                        If DS.Staging(1).Wres.RES.EL(i) < YbotL Then

                            II_start = Math.Max(0, i - 1)
                            Exit For
                        End If
                    Next i
                    If j + 1 = MinX_r Then
                        DS.Staging(1).Wres.WpresL(DS.Staging(1).Wres.Nd(), MyN) = Pw(MinX, j + 1).u
                    End If
                Else
                    For i = II_start To DS.Staging(1).Wres.Nd()
                        If DS.Staging(1).Wres.RES.EL(i) <= YtopL And DS.Staging(1).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(1).Wres.WpresL(i, MyN) = 0
                        End If
                        If DS.Staging(1).Wres.RES.EL(i) < YbotL Then
                            Exit For
                        End If
                    Next i
                End If
            Next j

            'calcolo pressioni per nodi wres dx esterni a wres corrente
            SurfacePressureEL_LVL = STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y
            If GWTR.Z > SurfacePressureEL_LVL Then 'flow nodes positivi
                PressureEL_LVL = GWTR.Z
                'RILIEVI che pressione positiva per ogni nodo del Wres dello stage corrente??? andiamo per rough calcs
                For i = 0 To DS.Staging(1).Wres.Nd() Step +1
                    If DS.Staging(1).Wres.RES.EL(i) < SurfacePressureEL_LVL Then Exit For
                    DS.Staging(1).Wres.WpresL(i, MyN) = Math.Max(DS.Staging(0).Water.g * (PressureEL_LVL - DS.Staging(1).Wres.RES.EL(i)) / gw, 0)
                Next i
            End If
            'RIGHT WALL
            'individua colonna dove risiede il WaterPressure database relativo al Wres dello stage corrente W+W+.25 BACK WALL
            II_start = 0
            For j = 0 To MinX_r - 1 Step +1
                'determina pressione come intepolazione lineare dei punti 0,j e 0,j+1
                YtopL = Pw(MaxX, j).Y
                YbotL = Pw(MaxX, j + 1).Y
                If Pw(MaxX, j).IsActive = True And Pw(MaxX, j + 1).IsActive = True Then

                    m = (Pw(MaxX, j + 1).u - Pw(MaxX, j).u) / (YbotL - YtopL)
                    q = Pw(MaxX, j).u
                    For i = II_start To DS.Staging(1).Wres.Nd()
                        If DS.Staging(1).Wres.RES.EL(i) <= YtopL And DS.Staging(1).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(1).Wres.WpresR(i, MyN) = q + m * (DS.Staging(1).Wres.RES.EL(i) - YtopL)
                        End If
                        If DS.Staging(1).Wres.RES.EL(i) < YbotL Then
                            Exit For
                        End If
                    Next i
                    If j + 1 = MinX_r Then
                        DS.Staging(1).Wres.WpresR(DS.Staging(1).Wres.Nd(), MyN) = Pw(MaxX, j + 1).u
                    End If
                Else
                    For i = II_start To DS.Staging(1).Wres.Nd()
                        If DS.Staging(1).Wres.RES.EL(i) <= YtopL And DS.Staging(1).Wres.RES.EL(i) >= YbotL Then
                            DS.Staging(1).Wres.WpresR(i, MyN) = 0

                        End If
                        If DS.Staging(1).Wres.RES.EL(i) < YbotL And II_start = 0 Then
                            II_start = Math.Max(0, i - 1)
                            Exit For
                        End If
                    Next i
                End If
            Next j

            'calcolo pressioni per nodi wres sx esterni a wres corrente
            If GWTR.Zexc > STR.SurfaceR(0).Y Then 'flow nodes positivi
                PressureEL_LVL = GWTR.Zexc
                'RILIEVI che pressione positiva per ogni nodo del Wres dello stage corrente??? andiamo per rough calcs
                For i = 0 To DS.Staging(1).Wres.Nd() Step +1
                    If DS.Staging(1).Wres.RES.EL(i) < STR.SurfaceR(0).Y Then Exit For
                    DS.Staging(1).Wres.WpresR(i, MyN) = Math.Max(DS.Staging(0).Water.g * (PressureEL_LVL - DS.Staging(1).Wres.RES.EL(i)) / gw, 0)
                Next i
            End If
        End If

        ' Runs after every transfer above, so the zeros written here take precedence over flow-net
        ' and hydrostatic values.
        If GWT.UseLining = True Then
            'zref livello dell'acqua zref_exc = livello dell'acqua esterna wall sx
            Dim ZrefL As Double
            Dim ZrefR As Double
            Dim ZL As Double
            Dim ZR As Double
            Dim Ax_L As Double
            'definisco x surface Custom o meno
            ZL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            ZR = ST.SurfaceR(0).Y
            ZrefL = GWT.Z
            ZrefR = GWT.Zexc
            Ax_L = DS.Staging(0).Wres.RES.x
            Ax = ST.SurfaceR(0).X

            If GWT.UseCustomSurface = True Then
                GWT.CustomSurface.Y_Surface(DS.Staging(0).Wres.RES.x)
                GWT.CustomSurface.Y_Surface(Ax)
            End If
            ' When water is plugged on a side, wall nodes above the ground on that side carry no
            ' pressure. ZL is the last point of SurfaceL and ZR the first of SurfaceR, the ground
            ' points next to the wall.
            If ST.WaterIsPluggedLeft = True Then '
                'devo assegnare il pelo libero in presenza del lining ai nodi più bassi del muro fino ad arrivare alla quota della superficie libera
                'che risulta pari al piede destro del ponte interno alla stage a sx ovvero in corrispondenza della quota dell'acqua a destra del muro
                For i = 0 To DS.Staging(0).Wres.Nd()
                    If DS.Staging(0).Wres.RES.EL(i) > ZL Then
                        DS.Staging(0).Wres.WpresL(i, MyN) = 0
                    End If
                Next i
            End If
            If ST.WaterIsPluggedRight = True Then
                For i = 0 To DS.Staging(0).Wres.Nd()
                    If DS.Staging(0).Wres.RES.EL(i) > ZR Then
                        DS.Staging(0).Wres.WpresR(i, MyN) = 0
                    End If
                Next i
            End If

            ZrefL = GWTR.Z
            ZrefR = GWTR.Zexc
            Ax_L = DS.Staging(1).Wres.RES.x
            Ax = STR.SurfaceR(0).X
            If GWT.UseCustomSurface = True Then
                GWT.CustomSurface.Y_Surface(DS.Staging(1).Wres.RES.x)
                GWT.CustomSurface.Y_Surface(Ax)
            End If

            ZL = STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y 'superfici del muro di fondo
            ZR = STR.SurfaceR(0).Y

            If STR.WaterIsPluggedLeft = True Then '

                'devo assegnare il pelo libero in presenza del lining ai nodi più bassi del muro fino ad arrivare alla quota della superficie libera
                'che risulta pari al piede destro del ponte interno alla stage a sx ovvero in corrispondenza della quota dell'acqua a destra del muro
                For i = 0 To DS.Staging(1).Wres.Nd()
                    If DS.Staging(1).Wres.RES.EL(i) > ZL Then
                        DS.Staging(1).Wres.WpresL(i, MyN) = 0
                    End If
                Next i
            End If
            If STR.WaterIsPluggedRight = True Then
                For i = 0 To DS.Staging(1).Wres.Nd()
                    If DS.Staging(1).Wres.RES.EL(i) > ZR Then
                        DS.Staging(1).Wres.WpresR(i, MyN) = 0
                    End If
                Next i
            End If
        End If

    End Sub

End Module
