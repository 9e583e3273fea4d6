' Sets boundary conditions on a two-dimensional grid of groundwater points around an RT_Wall, then
' turns that grid into pore pressures along the wall's RL lines. Set_DefaultFlowBoundaries_RT_Wall
' gives wall and edge points their closed-flow or fixed-head status, with heads taken from the
' retained level GWT.Z or the excavation level GWT.Zexc. RT_Wall_DrainBackFace,
' Third_Round_Refine_GW_RT_Wal and Fourth_Round_CheckCF_ATline1 then move, activate and re-link
' grid points in place through the ByRef Pw array. U_Wall_FlowNet_RT reads u values already stored
' on the grid points, samples them at each RL point through U_Point_FlowNet_RT_Wall, and fills
' gaps with Refine_RT_U_wall. Finally it copies the results into the wall's left or right pressure
' arrays for stage MyN.
Imports DeepEx

Partial Module MODwater


    ''' <summary>
    ''' Only when GWT.Z is above GWT.Zexc, points whose OnWallIndex is 7 or 12 become fixed heads if
    ''' they lie above R.y(1) and at or below GWT.Z. Their head is their own elevation unless Zexc
    ''' is higher. For example, with Y = 5 and Zexc = 3, H = Ho = 5.
    ''' </summary>
    Public Sub RT_Wall_DrainBackFace(ByRef MyN As Integer, ByRef PW(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByVal Xwall As Double, ByRef R As RT_Wall)
        Dim NX As Integer = PW.GetUpperBound(0)
        Dim NY As Integer = PW.GetUpperBound(1)
        Dim MyX As Integer
        Dim MyY As Integer
        Dim MyYTOP As Double
        For MyX = 0 To NX
            For MyY = 0 To NY
                ' The test does not depend on the loop, so when GWT.Z <= Zexc the whole scan
                ' leaves every point untouched.
                If GWT.Z > GWT.Zexc Then
                    MyYTOP = R.y(1)
                    If PW(MyX, MyY).OnWallIndex = 7 Or PW(MyX, MyY).OnWallIndex = 12 Then
                        ' The strict comparison leaves a point lying exactly at R.y(1) unchanged.
                        If PW(MyX, MyY).Y <= GWT.Z And PW(MyX, MyY).Y > MyYTOP Then
                            PW(MyX, MyY).DefinedHead = True
                            PW(MyX, MyY).ClosedFlow = False
                            PW(MyX, MyY).H = Math.Max(PW(MyX, MyY).Y, GWT.Zexc)
                            PW(MyX, MyY).Ho = PW(MyX, MyY).H
                        End If
                    End If
                End If
            Next MyY
        Next MyX

    End Sub

    ''' <summary>
    ''' Pulls one grid row per column onto the water elevation, then pins a point of the water-level
    ''' row onto the wall limit X1. When R's points 1 and 2 form a level segment reaching past
    ''' MyW.X, it also lifts inactive points just below that segment onto it as closed-flow points.
    ''' </summary>
    Public Sub Third_Round_Refine_GW_RT_Wal(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Pw(,) As GroundWaterPoint, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef Ny_A() As Integer, ByRef P3 As Project3D_Deep)
        'ROUTINE THAT BRING THE WATER IN DIRECT CONTACT WITH WALL
        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        Dim MyX As Integer
        Dim MyY As Integer

        Dim MyYP As Double 'UPPER HORIZONTAL FLOW LINE AT X
        Dim MyYA As Double 'LOWER HORIZONTAL FLOW LINE AT X+dX

        Dim X1 As Double
        Dim X2 As Double

        'FOR EACH X FIND IF THERE IS A CLOSED FLOW THAT INTERSECT THE WALL
        Dim MyYW As Double
        Dim dY1 As Double
        Dim dY2 As Double
        For MyX = 0 To NX

            For MyY = 0 To NY - 1
                MyYP = Pw(MyX, MyY).Y
                MyYA = Pw(MyX, MyY + 1).Y
                ' The water elevation at this X is capped by the ground surface, so a row is never
                ' moved above the ground.
                MyYW = Y_water(MyN, MyST.Water, Pw(MyX, MyY).X, MyST.SurfaceR(0).X)
                MyYW = Math.Min(MyYW, Y_Surface(MyN, Pw(MyX, MyY).X, MyST, MyW, P3, False))
                ' Rows are taken as ordered top to bottom (MyYP upper, MyYA lower). Only the first
                ' pair that brackets MyYW in each column is used, because of the Exit For below.
                If MyYP >= MyYW And MyYW >= MyYA Then
                    dY1 = MyYP - MyYW
                    dY2 = MyYW - MyYA
                    ' The nearer row is snapped. For example, with MyYP = 10, MyYA = 9 and MyYW =
                    ' 9.7, dY1 = 0.3 < dY2 = 0.7, so the upper row moves to 9.7. On a tie the
                    ' lower row moves. Ny_A keeps the snapped row index for each column.
                    If dY1 < dY2 Then
                        Pw(MyX, MyY).Y = MyYW
                        Pw(MyX, MyY).DefinedHead = True
                        Pw(MyX, MyY).Ho = MyYW
                        Pw(MyX, MyY).H = MyYW
                        Ny_A(MyX) = MyY
                        Exit For
                    Else
                        Pw(MyX, MyY + 1).Y = MyYW
                        Pw(MyX, MyY + 1).DefinedHead = True
                        Pw(MyX, MyY + 1).Ho = MyYW
                        Pw(MyX, MyY + 1).H = MyYW
                        Ny_A(MyX) = MyY + 1
                        Exit For

                    End If

                End If
            Next MyY
        Next MyX

        'IF NOT A GW BOUNDARY BUT THE WATER IS IN CONTACT WITH A VERTICAL BOUNDARY
        'FIND THAT BOUNDARY
        MyYP = MyST.Water.Z
        MyYA = MyST.Water.Zexc
        ' X1 and X2 are the wall limits at the stage water elevation Water.Z. Only X1 is used
        ' here.
        Find_RT_Xlimits_AtEL(R, MyYP, X1, X2)
        For MyY = 0 To NY
            ' Only a row whose first point sits exactly at Water.Z, such as one snapped above, is
            ' searched.
            If Pw(0, MyY).Y = MyYP Then
                For MyX = 0 To NX - 1
                    ' The first point in that row that crosses X1 is moved onto X1 with a fixed
                    ' head of Water.Z. The GoTo leaves both loops, so at most one point is moved.
                    If Pw(MyX, MyY).X < X1 And Pw(MyX + 1, MyY).X > X1 Then
                        Pw(MyX + 1, MyY).X = X1
                        Pw(MyX + 1, MyY).Y = MyYP
                        Pw(MyX + 1, MyY).DefinedHead = True
                        Pw(MyX + 1, MyY).Ho = MyYP
                        Pw(MyX + 1, MyY).H = MyYP
                        Pw(MyX + 1, MyY).IsActive = True
                        GoTo LimitFound
                    End If
                Next MyX
            End If
        Next MyY
LimitFound:

        ' This applies only when R's points 1 and 2 share an elevation but differ in x, and that
        ' level segment reaches right of the wall x MyW.X.
        If R.x(1) <> R.x(2) And R.y(1) = R.y(2) Then
            If R.x(2) > MyW.X Then
                For MyX = 0 To NX
                    ' The scan runs bottom-up, so MyY - 1 is the point above. A point qualifies
                    ' when it lies strictly between R.x(1) and R.x(2) and the segment elevation
                    ' falls between it and the point above.
                    For MyY = NY To 1 Step -1
                        If Pw(MyX, MyY).X > R.x(1) And Pw(MyX, MyY).X < R.x(2) Then
                            If Pw(MyX, MyY).Y < R.y(1) And Pw(MyX, MyY - 1).Y > R.y(1) Then
                                ' Points that are already active keep their settings. A lifted
                                ' point becomes a closed-flow point with head GWT.Z.
                                If Not Pw(MyX, MyY).IsActive Then
                                    Pw(MyX, MyY).IsActive = True
                                    Pw(MyX, MyY).Y = R.y(1)
                                    Pw(MyX, MyY).ClosedFlow = True
                                    Pw(MyX, MyY).DefinedHead = False
                                    Pw(MyX, MyY).Ho = GWT.Z
                                    Pw(MyX, MyY).H = GWT.Z
                                    ' The neighbour lists are resized to three entries: right
                                    ' (MyX+1, MyY), above (MyX, MyY-1) and left (MyX-1, MyY).
                                    ReDim Preserve Pw(MyX, MyY).I(2)
                                    ReDim Preserve Pw(MyX, MyY).J(2)
                                    Pw(MyX, MyY).I(0) = MyX + 1
                                    Pw(MyX, MyY).I(1) = MyX
                                    Pw(MyX, MyY).I(2) = MyX - 1
                                    Pw(MyX, MyY).J(0) = MyY
                                    Pw(MyX, MyY).J(1) = MyY - 1
                                    Pw(MyX, MyY).J(2) = MyY
                                    Pw(MyX, MyY).IsAboveGWT = False

                                End If

                            End If
                        End If
                    Next MyY
                Next MyX


            End If
        End If

    End Sub

    ''' <summary>
    ''' Reworks points on and around R's level segment, but only when the wall result x lies left of
    ''' R.x(2). A first pass fixes each point from its position relative to the segment and to the
    ''' wall limits X1/X2 at its elevation. A second bottom-up pass repairs closed-flow points that
    ''' were left inactive under active ones.
    ''' </summary>
    Public Sub Fourth_Round_CheckCF_ATline1(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef Pw(,) As GroundWaterPoint, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData)

        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        Dim MyX As Integer
        Dim MyY As Integer
        Dim Exist As Boolean
        Dim MyCase As Integer
        Dim iX As Integer
        Dim iY As Integer
        Dim jX As Integer
        Dim jY As Integer
        Dim X1 As Double
        Dim X2 As Double
        If R.x(1) <> R.x(2) And R.y(1) = R.y(2) Then
            If MyW.RES.x < R.x(2) Then
                For MyX = 0 To NX
                    For MyY = 0 To NY
                        ' Closed-flow points already on the segment interior are reactivated with
                        ' standard boundary code 1. They get Ho and Hp equal to GWT.Z.
                        If Pw(MyX, MyY).ClosedFlow And Pw(MyX, MyY).Y = R.y(1) And Pw(MyX, MyY).X > R.x(1) And Pw(MyX, MyY).X < R.x(2) Then
                            Pw(MyX, MyY).IsActive = True
                            Set_StandardGWTboundary_RT_Wall(R, Pw, MyX, MyY, 1)
                            ' If the neighbour stored in slot 2 is not an active closed-flow
                            ' point, slot 2 is pointed at the point directly above instead.
                            iY = Pw(MyX, MyY).I(2)
                            jY = Pw(MyX, MyY).J(2)
                            If Not Pw(iY, jY).ClosedFlow Or Not Pw(iY, jY).IsActive Then
                                Pw(MyX, MyY).I(2) = MyX
                                Pw(MyX, MyY).J(2) = MyY - 1
                            End If
                            Pw(MyX, MyY).Ho = GWT.Z
                            Pw(MyX, MyY).Hp = GWT.Z
                        ElseIf Math.Round(Pw(MyX, MyY).X, 6) = Math.Round(R.x(2), 6) And Math.Round(Pw(MyX, MyY).Y, 6) = Math.Round(R.y(2), 6) Then
                            Pw(MyX, MyY).ClosedFlow = True
                            Pw(MyX, MyY).IsActive = True
                            Pw(MyX, MyY).Ho = GWT.Z
                            Pw(MyX, MyY).H = GWT.Z
                            ReDim Preserve Pw(MyX, MyY).I(1)
                            ReDim Preserve Pw(MyX, MyY).J(2)
                            Pw(MyX, MyY).I(0) = MyX
                            Pw(MyX, MyY).I(1) = MyX + 1
                            Pw(MyX, MyY).J(0) = MyY - 1
                            Pw(MyX, MyY).J(1) = MyY
                            Set_StandardGWTboundary_RT_Wall(R, Pw, MyX, MyY, 12)

                        End If
                        ' Any point above both GWT.Z and Zexc is deactivated, even if the branch
                        ' just above activated it.
                        If Pw(MyX, MyY).Y > Math.Max(GWT.Z, GWT.Zexc) Then
                            Pw(MyX, MyY).IsActive = False
                        End If
                        ' The rest of the pass runs only where the wall has limits at this point's
                        ' elevation. MyCase comes from Detect_RT_Wall_POS, and only its values 0
                        ' and below 0 are acted on.
                        Exist = Find_RT_Xlimits_AtEL(R, Pw(MyX, MyY).Y, X1, X2)
                        If Exist Then
                            MyCase = Detect_RT_Wall_POS(R, Pw(MyX, MyY).X, Pw(MyX, MyY).Y)
                            If MyX > 0 Then
                                ' When MyCase is 0, the column to the left lies left of X1 and the
                                ' point is above R.y(2), the point is moved onto X1 as an active
                                ' closed-flow point with code 7.
                                If MyCase = 0 And Pw(MyX - 1, MyY).X < X1 And MyY >= 1 Then
                                    If Pw(MyX, MyY).Y > R.y(2) Then
                                        Pw(MyX, MyY).X = X1
                                        Set_StandardGWTboundary_RT_Wall(R, Pw, MyX, MyY, 7)
                                        Pw(MyX, MyY).ClosedFlow = True
                                        Pw(MyX, MyY).IsActive = True
                                    End If
                                End If
                            End If
                            ' Points at or left of X1 lying exactly at GWT.Z become fixed heads at
                            ' GWT.Z. Points with a negative case below GWT.Z that have no fixed
                            ' head are activated.
                            If Pw(MyX, MyY).X <= X1 Then
                                If Pw(MyX, MyY).Y = GWT.Z Then
                                    Pw(MyX, MyY).Y = GWT.Z
                                    Pw(MyX, MyY).Ho = GWT.Z
                                    Pw(MyX, MyY).H = GWT.Z
                                    Pw(MyX, MyY).DefinedHead = True
                                    Pw(MyX, MyY).ClosedFlow = False
                                End If  'level excav line
                                If MyCase < 0 And Not Pw(MyX, MyY).DefinedHead Then
                                    If Pw(MyX, MyY).Y < GWT.Z Then
                                        Pw(MyX, MyY).IsActive = True
                                        Try
                                            Dim ST As Integer = Pw(MyX, MyY).I.GetUpperBound(0)
                                        Catch ex As Exception
                                            Set_StandardGWTboundary(Pw, MyX, MyY, 0)
                                        End Try

                                    End If
                                End If
                            End If
                            ' Every point at or right of X2 is moved to the excavation level and
                            ' fixed at head Zexc, whatever its former elevation.
                            If Pw(MyX, MyY).X >= X2 Then
                                Pw(MyX, MyY).Y = GWT.Zexc
                                Pw(MyX, MyY).Ho = GWT.Zexc
                                Pw(MyX, MyY).H = GWT.Zexc
                                Pw(MyX, MyY).DefinedHead = True
                                Pw(MyX, MyY).ClosedFlow = False
                            End If
                        End If
                        'Find limit
                        Exist = Find_RT_Xlimits_AtEL(R, Pw(MyX, MyY).Y, X1, X2)


                        If Pw(MyX, MyY).Y > R.y(2) And Exist Then
                            ' Closed-flow points above R.y(2), away from the first and last
                            ' columns, whose slot 2 still holds 0 get the diagonal neighbour
                            ' (MyX+1, MyY+1).
                            If Pw(MyX, MyY).ClosedFlow And MyX < Pw.GetUpperBound(0) And MyX > 0 Then
                                If Pw(MyX, MyY).I(2) = 0 Then
                                    Pw(MyX, MyY).I(2) = MyX + 1
                                    Pw(MyX, MyY).J(2) = MyY + 1
                                End If
                            Else
                                ' Otherwise, inactive points left of X1 and below GWT.Z, away from
                                ' the first row and column, are activated with code 0.
                                If Pw(MyX, MyY).X < X1 And Not Pw(MyX, MyY).IsActive Then
                                    If Pw(MyX, MyY).Y < GWT.Z Then
                                        If MyX > 0 Then
                                            If MyY > 0 Then
                                                Pw(MyX, MyY).IsActive = True
                                                Set_StandardGWTboundary(Pw, MyX, MyY, 0)
                                            End If
                                        End If

                                    End If

                                End If
                            End If
                        End If
                    Next MyY
                Next MyX

                For MyX = 0 To NX
                    ' The scan runs upward from row NY-1 to row 2, so MyY + 1 always exists. It
                    ' looks for an inactive closed-flow point lying under an active point, at or
                    ' above that point's elevation and left of R.x(2).
                    For MyY = NY - 1 To 2 Step -1
                        If Not Pw(MyX, MyY).IsActive Then
                            If Pw(MyX, MyY - 1).IsActive Then
                                If Pw(MyX, MyY).ClosedFlow Then
                                    If Pw(MyX, MyY).Y >= Pw(MyX, MyY - 1).Y And Pw(MyX, MyY).X < R.x(2) Then
                                        ' The point is moved to the midpoint of its upper and
                                        ' lower neighbours. For example, with Y = 6 above and Y =
                                        ' 4 below it gets Y = 5. It becomes an active ordinary
                                        ' point, and the point below takes over the closed-flow
                                        ' role with code 1.
                                        Pw(MyX, MyY).Y = (Pw(MyX, MyY - 1).Y + Pw(MyX, MyY + 1).Y) / 2
                                        Pw(MyX, MyY).X = (Pw(MyX, MyY - 1).X + Pw(MyX, MyY + 1).X) / 2
                                        Set_StandardGWTboundary(Pw, MyX, MyY, 0)
                                        Pw(MyX, MyY).ClosedFlow = False
                                        Pw(MyX, MyY).IsActive = True
                                        If Pw(MyX, MyY).X < R.x(2) Then
                                            Pw(MyX, MyY).IsAboveGWT = False
                                            Pw(MyX, MyY).Ho = GWT.Z
                                            Pw(MyX, MyY).H = GWT.Z
                                        End If



                                        Set_StandardGWTboundary(Pw, MyX, MyY + 1, 1)
                                        iY = Pw(MyX, MyY).I(0)
                                        jY = Pw(MyX, MyY).J(0)
                                        ' If the slot 0 neighbour is not an active closed-flow
                                        ' point, slot 0 is shifted one column right and one row
                                        ' up.
                                        If Not Pw(iY, jY).ClosedFlow Or Not Pw(iY, jY).IsActive Then
                                            Pw(MyX, MyY).I(0) = iY + 1
                                            Pw(MyX, MyY).J(0) = jY - 1
                                        End If
                                        Pw(MyX, MyY + 1).ClosedFlow = True
                                        Pw(MyX, MyY + 1).IsActive = True
                                        If Pw(MyX, MyY).X < R.x(2) Then
                                            Pw(MyX, MyY + 1).IsAboveGWT = False
                                            Pw(MyX, MyY + 1).Ho = GWT.Z
                                            Pw(MyX, MyY + 1).H = GWT.Z
                                        End If

                                    End If
                                End If
                            End If
                        End If
                    Next MyY
                Next MyX
            End If
        End If

    End Sub


    ''' <summary>
    ''' MyX1 is the wall x, extended to R.x(2) when R's points 1 and 2 are level. Interior points
    ''' with an OnWallIndex become closed-flow wall points. Their head is the larger of their own
    ''' elevation and the side's level: GWT.Z at or left of MyX1 or for index 7, otherwise Zexc. For
    ''' example, with X &lt;= MyX1, GWT.Z = 8 and Y = 10, H = Ho = 10.
    ''' </summary>
    Public Sub Set_DefaultFlowBoundaries_RT_Wall(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint, ByRef GWT As GroundWaterStageData, ByVal nxW1 As Integer, ByVal nxW2 As Integer, ByVal nyW As Integer)

        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        Dim MyY As Integer
        Dim MyX As Integer
        Dim MyH As Double
        Dim MyFH As Double
        Dim MyWH As Double
        Dim MyX1 As Double
        MyWH = GWT.Z
        MyFH = GWT.Zexc
        MyX1 = MyW.RES.x
        MyX1 = MyW.RES.x
        If R.y(1) = R.y(2) Then
            MyX1 = Math.Max(MyX1, R.x(2))
        End If

        Dim RefY As Double = R.y(0)
        For MyX = 1 To NX - 1
            For MyY = 1 To NY - 1
                If Pw(MyX, MyY).OnWallIndex >= 1 Then
                    Set_StandardGWTboundary_RT_Wall(R, Pw, MyX, MyY, Pw(MyX, MyY).OnWallIndex)
                    Pw(MyX, MyY).ClosedFlow = True
                    If Pw(MyX, MyY).X <= MyX1 Or Pw(MyX, MyY).OnWallIndex = 7 Then
                        MyH = GWT.Z
                    ElseIf Pw(MyX, MyY).X > MyX1 Or Pw(MyX, MyY).OnWallIndex = 3 Then
                        MyH = GWT.Zexc
                    End If
                    Pw(MyX, MyY).H = Math.Max(MyH, Pw(MyX, MyY).Y)
                    Pw(MyX, MyY).Ho = Pw(MyX, MyY).H
                    '###############################################
                    'CFZ search in this point if has a max head
                    If R.Galleries.Count > 0 Then
                        ' Gallery matching is done only for wall points at R.y(0), to four
                        ' decimals. A point whose X equals a gallery xBase offset plus MyX1, to
                        ' five decimals, gets MaxHead = gallery y + RefY - r. For example, RefY =
                        ' -12, y = 1.5 and r = 0.5 give -11.
                        If Math.Round(Pw(MyX, MyY).Y, 4) = Math.Round(RefY, 4) Then
                            For Each MyDG As DrainageGallery In R.Galleries
                                For Each MyXW As Double In MyDG.xBase
                                    If Math.Round(MyXW + MyX1, 5) = Math.Round(Pw(MyX, MyY).X, 5) Then
                                        Pw(MyX, MyY).HasMaxHead = True
                                        Pw(MyX, MyY).MaxHead = MyDG.y + RefY - MyDG.r
                                        ' This Exit For leaves only the xBase loop, so a later
                                        ' gallery can still overwrite MaxHead.
                                        Exit For
                                    End If
                                Next MyXW
                            Next MyDG
                        End If
                    End If
                    'end cfz set
                End If
            Next MyY
        Next MyX


        ' When the retained level is at or above the excavation level, the left edge column is a
        ' fixed head at GWT.Z. The right edge is closed flow at Zexc, with code 4 and code 6 at
        ' its bottom corner. Otherwise the roles are mirrored: the left edge is closed, with code
        ' 2 and code 5 at the corner, and the right edge is fixed at Zexc.
        If MyWH >= MyFH Then
            For MyY = 0 To NY
                Pw(0, MyY).DefinedHead = True
                Pw(0, MyY).ClosedFlow = False
                Pw(0, MyY).Ho = MyWH
                Pw(0, MyY).H = MyWH
            Next MyY
            For MyY = 1 To NY - 1
                Pw(NX, MyY).ClosedFlow = True
                Pw(NX, MyY).DefinedHead = False
                Pw(NX, MyY).Ho = MyFH
                Pw(NX, MyY).H = MyFH
                Set_StandardGWTboundary(Pw, NX, MyY, 4)
            Next MyY
            Pw(NX, NY).ClosedFlow = True
            Pw(NX, NY).DefinedHead = False
            Pw(NX, NY).Ho = MyFH
            Pw(NX, NY).H = MyFH
            Set_StandardGWTboundary(Pw, NX, NY, 6)
            For MyX = 1 To NX - 1
                Pw(MyX, NY).ClosedFlow = True
                Pw(MyX, NY).DefinedHead = False
                ' Bottom-row heads are chosen by MyW.RES.x, not by the extended MyX1.
                If Pw(MyX, NY).X > MyW.RES.x Then
                    Pw(MyX, NY).Ho = MyFH
                    Pw(MyX, NY).H = MyFH
                Else
                    Pw(MyX, NY).Ho = MyWH
                    Pw(MyX, NY).H = MyWH
                End If
                Set_StandardGWTboundary(Pw, MyX, NY, 1)
            Next MyX

        Else

            For MyY = 1 To NY - 1
                Pw(0, MyY).DefinedHead = False
                Pw(0, MyY).ClosedFlow = True
                Pw(0, MyY).Ho = MyWH
                Pw(0, MyY).H = MyWH
                Set_StandardGWTboundary(Pw, 0, MyY, 2)
            Next MyY
            Pw(0, NY).ClosedFlow = True
            Pw(0, NY).DefinedHead = False
            Pw(0, NY).Ho = MyWH
            Pw(0, NY).H = MyWH
            Set_StandardGWTboundary(Pw, 0, NY, 5)
            For MyY = 0 To NY
                Pw(NX, MyY).ClosedFlow = False
                Pw(NX, MyY).DefinedHead = True
                Pw(NX, MyY).Ho = MyFH
                Pw(NX, MyY).H = MyFH
            Next MyY
            For MyX = 1 To NX - 1
                Pw(MyX, NY).ClosedFlow = True
                Pw(MyX, NY).DefinedHead = False
                If Pw(MyX, NY).X > MyW.RES.x Then
                    Pw(MyX, NY).Ho = MyFH
                    Pw(MyX, NY).H = MyFH
                Else
                    Pw(MyX, NY).Ho = MyWH
                    Pw(MyX, NY).H = MyWH
                End If
                Set_StandardGWTboundary(Pw, MyX, NY, 1)
            Next MyX


        End If

    End Sub

    ''' <summary>
    ''' Samples a pressure for every RL point from the stage grid ST.Pwp. A failed sample stores 0,
    ''' and Refine_RT_U_wall then fills zeros below the water level. Afterwards, each RL line whose
    ''' ends differ in elevation passes its nonzero pressures lying between wall top and bottom into
    ''' WpresL or WpresR for stage MyN.
    ''' </summary>
    Public Sub U_Wall_FlowNet_RT(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyUS As Integer, ByRef MyI As ProjectInformation, ByRef GW As GroundWater, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim NX As Integer = R.RL.GetUpperBound(0)
        Dim NP As Integer
        Dim MyX As Integer
        Dim MyY As Integer
        Dim Mypp As Double

        Dim MyXW As Double = MyW.RES.x
        If R.y(1) = R.y(2) Then
            MyXW = Math.Max(MyXW, R.x(2))
        End If

        Dim MyYT As Double = MyW.RES.Top
        ' The wall bottom is its top minus its length. For example, Top = 0 and L = 15 give -15.
        Dim MyYB As Double = MyW.RES.Top - MyW.RES.L
        Dim X1 As Double
        Dim X2 As Double
        Dim Xm As Double
        Dim Flat As Integer
        Dim Mypw As Double
        Dim MyYZ As Double


        For MyX = 0 To NX
            If R.RL(MyX).xp IsNot Nothing Then
                NP = R.RL(MyX).xp.GetUpperBound(0)
                For MyY = 0 To NP
                    Try
                        Mypp = U_Point_FlowNet_RT_Wall(MyN, R, MyWinst, ST, MyXW, ST.Pwp, R.RL(MyX).xp(MyY), R.RL(MyX).yp(MyY), GWT, MyUS, MyI, GW, P3)
                        R.RL(MyX).up(MyY, MyN) = Mypp
                    Catch ex As Exception
                        Mypp = 0
                        R.RL(MyX).up(MyY, MyN) = 0
                    End Try

                Next MyY

            End If

        Next MyX

        Dim MyY1 As Double
        Dim MyY2 As Double
        Refine_RT_U_wall(MyN, R, GWT, MyXW)
        For MyX = 0 To NX
            If R.RL(MyX).yp IsNot Nothing Then
                NP = R.RL(MyX).yp.GetUpperBound(0)
                If R.RL(MyX).yp(0) <> R.RL(MyX).yp(NP) Then ''ONLY VERTICAL LIMIT
                    MyY1 = R.RL(MyX).yp(0)
                    MyY2 = R.RL(MyX).yp(NP)
                    If MyY1 > MyY2 Then
                        SwapValues(MyY2, MyY1)
                    End If
                    For MyY = 0 To NP
                        Try
                            If R.RL(MyX).up(MyY, MyN) <> 0 Then
                                If R.RL(MyX).yp(MyY) <= MyYT And R.RL(MyX).yp(MyY) >= MyYB Then
                                    MyYZ = R.RL(MyX).yp(MyY)
                                    ' After the swap MyY1 <= MyY2. End elevations are nudged 0.01
                                    ' inward, so the wall limits are looked up just inside the
                                    ' line's span.
                                    If MyYZ = MyY1 Then MyYZ = MyYZ + 0.01
                                    If MyYZ = MyY2 Then MyYZ = MyYZ - 0.01
                                    If Find_RT_Xlimits_AtEL(R, MyYZ, X1, X2) Then
                                        Xm = 0.5 * (X1 + X2)
                                        ' The station index is found from the original, un-nudged
                                        ' elevation. A negative index means there is no station
                                        ' there, so the point is skipped.
                                        Flat = Find_iAtEL(MyW, R.RL(MyX).yp(MyY))
                                        If Flat < 0 Then Continue For
                                        ' The side is chosen by the midpoint of the wall limits.
                                        ' For example, X1 = 2 and X2 = 4 give Xm = 3, and a point
                                        ' with xp = 3 or less goes to WpresL.
                                        If R.RL(MyX).xp(MyY) <= Xm Then
                                            MyW.WpresL(Flat, MyN) = R.RL(MyX).up(MyY, MyN)
                                        Else
                                            MyW.WpresR(Flat, MyN) = R.RL(MyX).up(MyY, MyN)
                                        End If
                                    End If

                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next MyY


                End If

            End If

        Next MyX

    End Sub


    ''' <summary>
    ''' Returns the pore pressure at (xP, yP). The local water level MyYF is GWT.Z at or left of
    ''' xWall and Zexc to the right. Between the ground surface and MyYF the result is hydrostatic.
    ''' Above MyYF it is 0. Below the surface it is taken from the u values of closed-flow grid
    ''' points in columns 1 to NX-1 and rows 0 to NY-1.
    ''' </summary>
    Public Function U_Point_FlowNet_RT_Wall(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef xWall As Double, ByRef Pw(,) As GroundWaterPoint, ByVal xP As Double, ByVal yP As Double, ByRef GWT As GroundWaterStageData, ByVal MyUS As Integer, ByRef MyI As ProjectInformation, ByVal GW As GroundWater, ByRef P3 As Project3D_Deep) As Double

        U_Point_FlowNet_RT_Wall = 0.0#

        Dim NX As Integer = Pw.GetUpperBound(0)
        Dim NY As Integer = Pw.GetUpperBound(1)
        Dim MyX As Integer
        Dim MyY As Integer
        Dim Mycf As Integer = -1
        Dim CfL() As Integer
        Dim CfR() As Integer
        Dim xfL() As Double
        Dim yfL() As Double
        Dim Ufl() As Double
        Dim dLp() As Double
        Dim dLp_A() As Integer '4 closest point sort
        Dim Dl_Temp() As Double

        Dim MyYW As Double
        MyYW = Y_Surface(MyN, xP, ST, MyW, P3, False)

        Dim MyYF As Double
        If xP <= xWall Then
            MyYF = GWT.Z
        Else
            MyYF = GWT.Zexc
        End If

        If yP <= MyYF And yP >= MyYW Then
            ' For example, MyYF = 5, yP = 2, g = 10 and ConvG = 1 give 3 * 10 * 1 = 30.
            U_Point_FlowNet_RT_Wall = (MyYF - yP) * GW.g * MyI.ConvG
        ElseIf yP >= MyYF Then
            U_Point_FlowNet_RT_Wall = 0.0#
        Else
            'PRESSURE being calculated
            For MyX = 1 To NX - 1
                For MyY = 0 To NY - 1
                    If Pw(MyX, MyY).ClosedFlow Then
                        Mycf = Mycf + 1
                        ReDim Preserve CfL(Mycf), CfR(Mycf), xfL(Mycf), yfL(Mycf), Ufl(Mycf), dLp(Mycf)
                        CfL(Mycf) = MyX
                        CfR(Mycf) = MyY
                        xfL(Mycf) = Pw(MyX, MyY).X
                        yfL(Mycf) = Pw(MyX, MyY).Y
                        Ufl(Mycf) = Pw(MyX, MyY).u
                        dLp(Mycf) = Math.Sqrt((xP - xfL(Mycf)) ^ 2 + (yP - yfL(Mycf)) ^ 2)
                    End If
                Next MyY
            Next MyX
            'IF IS ONE OF THE CF POINT TOP IF SO
            For MyX = 0 To Mycf
                ' A point that coincides exactly with a closed-flow point returns that point's u
                ' directly.
                If xfL(MyX) = xP And yfL(MyX) = yP Then
                    U_Point_FlowNet_RT_Wall = Ufl(MyX)
                    Exit Function
                End If
            Next MyX
            'NOW SORT 4 closest point
            ReDim dLp_A(3), Dl_Temp(3)
            ' Four passes each pick the nearest index not yet chosen, starting from a 1e6
            ' sentinel. With fewer than four closed-flow points the unfilled slots keep index 0.
            ' With none, xfL stays Nothing, the lookups below raise, and U_Wall_FlowNet_RT's
            ' handler stores 0.
            Dl_Temp(0) = 1000000.0#
            For MyX = 0 To Mycf
                If dLp(MyX) < Dl_Temp(0) Then
                    dLp_A(0) = MyX
                    Dl_Temp(0) = dLp(MyX)
                End If
            Next MyX
            Dl_Temp(1) = 1000000.0#
            For MyX = 0 To Mycf
                If dLp(MyX) < Dl_Temp(1) And MyX <> dLp_A(0) Then
                    dLp_A(1) = MyX
                    Dl_Temp(1) = dLp(MyX)
                End If
            Next MyX
            Dl_Temp(2) = 1000000.0#
            For MyX = 0 To Mycf
                If dLp(MyX) < Dl_Temp(2) And MyX <> dLp_A(0) And MyX <> dLp_A(1) Then
                    dLp_A(2) = MyX
                    Dl_Temp(2) = dLp(MyX)
                End If
            Next MyX
            Dl_Temp(3) = 1000000.0#
            For MyX = 0 To Mycf
                If dLp(MyX) < Dl_Temp(3) And MyX <> dLp_A(0) And MyX <> dLp_A(1) And MyX <> dLp_A(2) Then
                    dLp_A(3) = MyX
                    Dl_Temp(3) = dLp(MyX)
                End If
            Next MyX
            'FIND IF SIMILAR CF or ON CF LINE
            Dim MyP1 As Integer
            Dim MyP2 As Integer
            Dim MyS1 As Double
            Dim MyS2 As Double
            For MyX = 0 To 3
                For MyY = MyX + 1 To dLp_A.GetUpperBound(0)
                    ' For pairs at different x, the pair slope and the slope from the point to the
                    ' pair's second member are compared after rounding to 0.1. For example, a pair
                    ' at (0,0) and (2,2) with P at (1,1) gives 1 and 1. If they match and yP lies
                    ' within the pair's y range, the value comes from Find_VALinBetweenX along x.
                    If xfL(dLp_A(MyX)) <> xfL(dLp_A(MyY)) Then     'IF THE TWO CF HAVE SAME SLOPE E ON A LINE SUB
                        MyS1 = (yfL(dLp_A(MyY)) - yfL(dLp_A(MyX))) / (xfL(dLp_A(MyY)) - xfL(dLp_A(MyX)))
                        MyS1 = Math.Round(MyS1, 1)
                        MyS2 = (yfL(dLp_A(MyY)) - yP) / (xfL(dLp_A(MyY)) - xP)
                        MyS2 = Math.Round(MyS2, 1)
                        If yP <= Math.Max(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) And yP >= Math.Min(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) Then
                            If MyS1 = MyS2 Then
                                U_Point_FlowNet_RT_Wall = Find_VALinBetweenX(xP, xfL(dLp_A(MyX)), Ufl(dLp_A(MyX)), xfL(dLp_A(MyY)), Ufl(dLp_A(MyY)))
                                Exit Function
                            End If
                        End If
                    ElseIf xfL(dLp_A(MyX)) = xP Then
                        If yP <= Math.Max(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) And yP >= Math.Min(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) Then
                            U_Point_FlowNet_RT_Wall = Find_VALinBetweenX(yP, yfL(dLp_A(MyX)), Ufl(dLp_A(MyX)), yfL(dLp_A(MyY)), Ufl(dLp_A(MyY)))
                            Exit Function
                        End If
                    End If
                Next MyY

            Next MyX
            'NOW IN THE MIDDLE OF TWO CF
            For MyX = 0 To 3
                For MyY = MyX + 1 To dLp_A.GetUpperBound(0)
                    ' The fallback uses the first pair whose bounding box contains the point. It
                    ' works along y unless the pair is level, in which case it works along x.
                    If xP <= Math.Max(xfL(dLp_A(MyX)), xfL(dLp_A(MyY))) And xP >= Math.Min(xfL(dLp_A(MyX)), xfL(dLp_A(MyY))) Then
                        If yP <= Math.Max(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) And yP >= Math.Min(yfL(dLp_A(MyX)), yfL(dLp_A(MyY))) Then
                            If yfL(dLp_A(MyX)) <> yfL(dLp_A(MyY)) Then
                                U_Point_FlowNet_RT_Wall = Find_VALinBetweenX(yP, yfL(dLp_A(MyX)), Ufl(dLp_A(MyX)), yfL(dLp_A(MyY)), Ufl(dLp_A(MyY)))
                                Exit Function
                            Else
                                U_Point_FlowNet_RT_Wall = Find_VALinBetweenX(xP, xfL(dLp_A(MyX)), Ufl(dLp_A(MyX)), xfL(dLp_A(MyY)), Ufl(dLp_A(MyY)))
                                Exit Function
                            End If
                        End If
                    End If
                Next MyY
            Next MyX

            'NEAREST TWO VERTICAL CF BOUND A POINTS
            For MyX = 0 To Pw.GetUpperBound(0)
                For MyY = 0 To Pw.GetUpperBound(1) - 1
                    If Pw(MyX, MyY).ClosedFlow And Pw(MyX, MyY + 1).ClosedFlow Then
                        If yP <= Pw(MyX, MyY).Y And yP >= Pw(MyX, MyY + 1).Y Then
                            If Pw(MyX, MyY).X = Pw(MyX, MyY + 1).X Then
                                If Math.Round(xP, 3) = Math.Round(Pw(MyX, MyY).X, 3) Then
                                    U_Point_FlowNet_RT_Wall = Find_VALinBetweenX(yP, Pw(MyX, MyY).Y, Pw(MyX, MyY).u, Pw(MyX, MyY + 1).Y, Pw(MyX, MyY + 1).u)
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                Next MyY

            Next MyX

        End If  'NO CF NET DEFINE

    End Function


    ''' <summary>
    ''' Fills zero pressures at RL points below the local water level, using GWT.Z at or left of
    ''' xWall and Zexc to the right. The nearest positive value below that level is found on each
    ''' side along the line's index order. The gap is then filled with Find_VALinBetweenX along y,
    ''' or along x when both found points share an elevation. Otherwise the point is left at 0.
    ''' </summary>
    Public Function Refine_RT_U_wall(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef GWT As GroundWaterStageData, ByRef xWall As Double) As Double

        Dim MyN1 As Integer
        Dim MyN2 As Integer
        Dim NX As Integer
        Dim NY As Integer
        Dim MyX As Integer
        Dim MyY As Integer
        Dim MyJ As Integer
        Dim MyX2 As Integer
        Dim MyY2 As Integer
        Dim Myz As Double
        Dim Myh As Double
        Dim Myhx As Double
        Dim Myhy As Double
        Dim Myu As Double
        Dim Mypwe As Double
        Dim Prof As Double

        NX = R.RL.GetUpperBound(0)
        For MyX = 0 To NX
            If R.RL(MyX).xp IsNot Nothing Then
                NY = R.RL(MyX).xp.GetUpperBound(0)
                For MyY = 0 To NY
                    If R.RL(MyX).xp(MyY) <= xWall Then
                        Prof = GWT.Z
                    Else
                        Prof = GWT.Zexc
                    End If
                    If R.RL(MyX).yp(MyY) < Prof Then   'ONLY a point below foind GWt
                        If R.RL(MyX).up(MyY, MyN) = 0 Then    'NO UP DEFINE
                            'Find First Defined U up!
                            MyN1 = -1
                            ' Both searches start at MyY itself, but its value is 0, so it is
                            ' skipped. Points are filled in increasing index order, so a value
                            ' filled just before can serve as the backward neighbour of the next
                            ' zero point.
                            For MyJ = MyY To 0 Step -1
                                If R.RL(MyX).up(MyJ, MyN) > 0 And R.RL(MyX).yp(MyJ) <= Prof Then
                                    'I have a Point for interpolation
                                    Myh = R.RL(MyX).yp(MyJ)
                                    Myhx = R.RL(MyX).xp(MyJ)
                                    Myu = R.RL(MyX).up(MyJ, MyN)
                                    MyN1 = MyJ
                                    Exit For
                                End If
                            Next MyJ
                            'Find first down
                            MyN2 = -1
                            For MyJ = MyY To NY
                                If R.RL(MyX).up(MyJ, MyN) > 0 And R.RL(MyX).yp(MyJ) <= Prof Then
                                    'I have a Point for interpolation
                                    Myz = R.RL(MyX).yp(MyJ)
                                    Myhy = R.RL(MyX).xp(MyJ)
                                    Mypwe = R.RL(MyX).up(MyJ, MyN)
                                    MyN2 = MyJ
                                    Exit For
                                End If
                            Next MyJ
                            'ASSIGN
                            'INTERPOLATE
                            If MyN1 >= 0 And MyN2 >= 0 And Myh <> Myz Then
                                R.RL(MyX).up(MyY, MyN) = Find_VALinBetweenX(R.RL(MyX).yp(MyY), Myh, Myu, Myz, Mypwe)
                            ElseIf MyN1 >= 0 And MyN2 >= 0 And Myhx <> Myhy Then   ' INTEPOLATE ON X
                                R.RL(MyX).up(MyY, MyN) = Find_VALinBetweenX(R.RL(MyX).xp(MyY), Myhx, Myu, Myhy, Mypwe)
                            End If
                        End If

                    End If

                Next MyY

            End If
        Next MyX


    End Function

End Module
