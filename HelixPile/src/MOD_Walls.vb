' Builds the list of node elevations along each retaining wall and sizes the result arrays that
' later soil and structural calculations index by node. RedimALLParameters drives the process for
' every wall. For each wall it calls SetUpWallElevationsNew, which lays out a uniform grid of
' elevations. The grid is then snapped onto ground surfaces, passive-cutoff depths, supports,
' layer boundaries and wall-element and batter points. Next it calls RedimensionWallParameters,
' which sizes the results to the updated node count, and finally the groundwater and spring setup.
' The Find_ functions search that descending EL array to turn an elevation, excavation grade or
' surface into a node index.
Partial Module MOD_Walls
    Public RunInSilentMode As Boolean = False

    ''' <summary>
    ''' Wraps the main routine and discards any exception, so the caller continues even when
    ''' elevations are left partly built. DS and Windex are passed in the order the overload below
    ''' expects.
    ''' </summary>
    Public Sub SetUpWallElevationsNew(ByRef SP As List(Of Support), ByRef ST As StageHolder, ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, ByVal OptIncludeWallElements As Boolean, ByRef P3 As Project3D_Deep)
        Try
            SetUpWallElevations(SP, ST, MyB, Windex, DS, OptIncludeWallElements, P3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that takes the results and wall instance from the stage holder itself.
    ''' </summary>
    Public Sub SetUpWallElevations(ByRef MySP As List(Of Support), ByRef MyST As StageHolder, ByRef MyB As Boring, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef OptionIncludeWallElementsB As Boolean, ByRef P3 As Project3D_Deep)
        SetUpWallElevations(MySP, MyST, MyB, Windex, DS, OptionIncludeWallElementsB, MyST.Wres, MyST.MyWall, P3)
    End Sub

    ''' <summary>
    ''' Order matters: first the upper (tp) and lower (bt) limits are fixed and Nd+1 evenly spaced
    ''' nodes are laid out, then features are snapped onto nearby nodes. Snapping moves existing
    ''' nodes, so the count stays Nd+1 until wall-element or batter points are inserted, after which
    ''' Nd is refreshed from the array. Nodes stay in descending order; the Find_iAtEL searches rely
    ''' on this.
    ''' </summary>
    Public Sub SetUpWallElevations(ByRef MySP As List(Of Support), ByRef MyST As StageHolder, ByRef MyB As Boring, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef OptionIncludeWallElementsB As Boolean, ByRef MyWres As WallResults, ByRef MyWall As WallInstance, ByRef P3 As Project3D_Deep)
        Dim i As Integer, true_tp As Double, true_bt As Double
        Dim j As Integer, mySP_index As Integer, myWall_index As Integer, Nsp As Integer
        Dim tp As Double, bt As Double, dif1 As Double, dif2 As Double
        Dim tempb3 As Boolean, TempPassive As Double
        Dim max_N_STAGES As Integer = DS.GetNumberOfStages()
        '| Get the References Topand Bottomm of Wall
        true_tp = MyWall.Top
        ' Upper interpolation limit: starts at a large negative value and is overwritten by the
        ' RT-wall or wall-element branches, or set to the wall top when wall elements are
        ' requested but not available.
        Dim WallBottomEL As Double = -1000000000.0
        true_bt = MyWall.Top - MyWall.L
        If MyWall.UseRT_Wall Then
            If P3.RT_WallSections(MyWall.MyRT_WallIndex).Type <> MOD_RT_WALL.RT_WallType.Insitu_H_Bt_Pile Then
                '| For non-insitu Pile walls the Exc can be different from the pile depth
                true_bt = MyWall.Top - P3.RT_WallSections(MyWall.MyRT_WallIndex).H
                MyWall.L = P3.RT_WallSections(MyWall.MyRT_WallIndex).H
                If P3.RT_WallSections(MyWall.MyRT_WallIndex).UseKey Then
                    ' A key below the section deepens both the bottom and the length by Yk.
                    true_bt += -P3.RT_WallSections(MyWall.MyRT_WallIndex).Yk
                    MyWall.L += P3.RT_WallSections(MyWall.MyRT_WallIndex).Yk
                End If
                If MyWall.WallIsInclined Then
                    WallBottomEL = Mod_Math.Array_FindMax(DS.Staging(Windex).RT_Wal.y)
                    ' Inclined sections take the highest and lowest RT wall vertex elevations as
                    ' the grid limits.
                    true_bt = Mod_Math.Array_FindMin(DS.Staging(Windex).RT_Wal.y)
                End If
            Else
                '| For Insitu Pile, We take the lowest point as pile bottom and pile top 
                '| as the user specifies:
                WallBottomEL = Mod_Math.Array_FindMax(DS.Staging(Windex).RT_Wal.y)
                If Not P3.RT_WallSections(MyWall.MyRT_WallIndex).UserHasKey Then
                    true_bt = Mod_Math.Array_FindMin(DS.Staging(Windex).RT_Wal.y)
                Else
                    ' With a user key, the first vertex, not the lowest one, is the pile bottom.
                    true_bt = DS.Staging(Windex).RT_Wal.y(0)
                End If
                ' L is recomputed so that MyWall.Top - MyWall.L checks later in this routine use
                ' the in-situ geometry.
                MyWall.L = WallBottomEL - true_bt
            End If
        ElseIf MyWall.WallIsInclined Then
            ' Plain inclined wall: vertical drop is L·cos(beta). E.g. L=10, BetaWall=10 gives
            ' cos≈0.985, so bottom = Top - 9.85.
            true_bt = MyWall.Top - MyWall.L * Math.Cos(MyWall.BetaWall * Math.PI / 180)
        End If
        tempb3 = False
        If OptionIncludeWallElementsB Then
            Try
                If DS.WallElements IsNot Nothing Then
                    myWall_index = DS.WallElements.Count - 1
                    ' Wall elements widen the grid: the top becomes the higher of the wall top and
                    ' the elements' top, and the bottom comes from the elements.
                    WallBottomEL = DS.WallElements(0).WallElementsTopEL(MyWall, DS.WallElements, Windex)
                    WallBottomEL = Math.Max(true_tp, WallBottomEL)
                    ' Remembers that element top points must be inserted further down.
                    tempb3 = True
                    true_bt = DS.WallElements(0).WallElementsBotEL(MyWall, DS.WallElements, Windex)
                Else
                    WallBottomEL = true_tp
                    tempb3 = False
                End If
            Catch ex As Exception
                WallBottomEL = true_tp
                tempb3 = False
            End Try
        End If
        tp = WallBottomEL 'tp and bt = interpolating limits
        bt = true_bt

        ' Set up the EL
        dif2 = tp - bt
        ReDim Preserve MyWres.RES.EL(MyWall.Nd)
        For i = 0 To MyWall.Nd
            ' Linear spacing from tp down to bt. E.g. tp=0, bt=-10, Nd=20 gives EL = 0, -0.5, …,
            ' -10.
            MyWres.RES.EL(i) = tp - dif2 * i / MyWall.Nd
        Next

        ' For cantilever piles, records the node nearest the top of the stem so stem results can
        ' be picked out later.
        If MyWall.UseRT_Wall AndAlso P3.RT_WallSections(MyWall.MyRT_WallIndex).Type = MOD_RT_WALL.RT_WallType.Cantilever_Pile Then
            Dim temp3 As Double
            '| Set pile Stem Index
            temp3 = DS.Staging(Windex).RT_Wal.y(0) + Math.Min(DS.Staging(Windex).RT_Wal.Th, DS.Staging(Windex).RT_Wal.Tt)
            If DS.Staging(Windex).RT_Wal.Type = MOD_RT_WALL.RT_WallType.Insitu_H Then
                ' In-situ sections use a fixed offset of 0.1 above the first vertex instead of the
                ' thinner of Th and Tt.
                temp3 = DS.Staging(Windex).RT_Wal.y(0) + 0.1
            End If
            MyWres.RT_Istem = Find_iAtEL(MyWres, temp3)
        End If


        ' Add surface points
        For i = 0 To MyST.S.Count - 1
            ' Snaps each stage's left ground surface (its last point) onto the nearest node
            ' strictly inside a bracketing interval. Node 0 is never moved, a tie moves the lower
            ' node, and the loop stops once a node equals the surface. E.g. with 0.5 spacing, -2.2
            ' lies between -2.0 and -2.5 and is 0.2 from -2.0, so that node becomes -2.2.
            myWall_index = MyST.S(i).SurfaceL.GetUpperBound(0)
            tp = MyST.S(i).SurfaceL(myWall_index).Y
            For j = 1 To MyWall.Nd
                If tp < MyWres.RES.EL(j - 1) And tp > MyWres.RES.EL(j) Then
                    dif1 = Math.Abs(MyWres.RES.EL(j - 1) - tp)
                    dif2 = Math.Abs(tp - MyWres.RES.EL(j))
                    If dif1 < dif2 And j - 1 > 0 Then
                        If j - 1 > 0 Then MyWres.RES.EL(j - 1) = tp
                    End If
                    If dif1 >= dif2 Then MyWres.RES.EL(j) = tp
                End If
                If MyWres.RES.EL(j) = tp Then
                    Exit For
                End If
            Next j
        Next i

        For i = 0 To DS.GetNumberOfStages()
            myWall_index = MyST.S(i).SurfaceL.GetUpperBound(0)
            ' Same snapping for each stage's right ground surface, taken at its first point.
            tp = MyST.S(i).SurfaceR(0).Y
            For j = 1 To MyWall.Nd
                If tp < MyWres.RES.EL(j - 1) And tp > MyWres.RES.EL(j) Then
                    dif1 = Math.Abs(MyWres.RES.EL(j - 1) - tp)
                    dif2 = Math.Abs(tp - MyWres.RES.EL(j))
                    If dif1 < dif2 And j - 1 > 0 Then
                        If j - 1 > 0 Then MyWres.RES.EL(j - 1) = tp
                    End If
                    If dif1 >= dif2 Then MyWres.RES.EL(j) = tp
                End If
                If MyWres.RES.EL(j) = tp Then
                    Exit For
                End If
            Next j
        Next i

        ' Check to make sure the H exce is not too far
        For i = 0 To MyST.S.Count - 1
            ' Passive-slope method 5 with a start depth: the node nearest (lower grade −
            ' DepthToStart) is moved onto that elevation so passive resistance starts exactly at a
            ' node.
            If MyST.S(i).Resist_PressureMethod = 5 Then
                If MyST.S(i).RES_PassiveSlopeSettings.DepthToStart > 0.0 Then
                    tp = Math.Min(MyST.S(i).SurfaceL(MyST.S(i).SurfaceL.GetUpperBound(0)).Y, MyST.S(i).SurfaceR(0).Y)
                    tp -= MyST.S(i).RES_PassiveSlopeSettings.DepthToStart
                    AdjustWallElevationsForPoint(MyWres, tp)
                End If
            End If
        Next

        For i = 0 To MyST.S.Count - 1
            ' Likewise for other methods, at the depth below grade where passive resistance is
            ' ignored for embedment.
            If MyST.S(i).Resist_PressureMethod <> 5 And MyST.S(i).Resist_IgnorePassiveForEmbedmentDepth = True Then
                If MyST.S(i).Resist_IgnorePasssiveDepth > 0.0 Then
                    tp = Math.Min(MyST.S(i).SurfaceL(MyST.S(i).SurfaceL.GetUpperBound(0)).Y, MyST.S(i).SurfaceR(0).Y)
                    tp -= MyST.S(i).Resist_IgnorePasssiveDepth
                    AdjustWallElevationsForPoint(MyWres, tp)
                End If
            End If
        Next


        ' The support count is converted to Boolean, so this block runs for any non-empty support
        ' list.
        If MySP.Count Then
            Nsp = MySP.Count - 1
            ' Marks each support once snapped, so one support cannot claim two nodes.
            Dim sp_used(Nsp) As Boolean

            ' Add support points
            For j = 0 To MyWall.Nd - 1
                Try
                    For mySP_index = 0 To Nsp
                        If MySP(mySP_index).WallIndex = Windex Or MySP(mySP_index).WallIndexEnd = Windex Then
                            ' Considers supports on this wall at either end whose Z lies within
                            ' the interval [EL(j+1), EL(j)]. At most one support is snapped per
                            ' interval because of Exit For.
                            If MySP(mySP_index).Z <= MyWres.RES.EL(j) And MySP(mySP_index).Z >= MyWres.RES.EL(j + 1) And Not sp_used(mySP_index) Then
                                dif1 = Math.Abs(MyWres.RES.EL(j) - MySP(mySP_index).Z)
                                dif2 = Math.Abs(MySP(mySP_index).Z - MyWres.RES.EL(j + 1))
                                ' The nearer node moves to Z, and a tie favours the upper node.
                                ' The top node is never moved: in the first interval a support
                                ' closer to the top instead moves node 1, unless Z equals the top.
                                If dif1 <= dif2 Then
                                    If j > 0 Then
                                        MyWres.RES.EL(j) = MySP(mySP_index).Z
                                    End If
                                    If j = 0 Then
                                        If MySP(mySP_index).Z < MyWres.RES.EL(j) Then MyWres.RES.EL(j + 1) = MySP(mySP_index).Z
                                    End If
                                    sp_used(mySP_index) = True
                                    Exit For
                                ElseIf dif1 > dif2 Then
                                    MyWres.RES.EL(j + 1) = MySP(mySP_index).Z
                                    sp_used(mySP_index) = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try
            Next j
        End If

        ' Add layer boundaries
        i = 1
        ' Layer boundaries are taken in order starting with MyLayers(2); i advances only after a
        ' boundary is snapped, so boundaries must lie in descending order. j+1 < Nd keeps the
        ' bottom node fixed.
        For j = 0 To MyWall.Nd - 1
            If MyB.Nlayers() > 1 And i < MyB.Nlayers() And j + 1 < MyWall.Nd Then
                If MyB.MyLayers(i + 1).EL <= MyWres.RES.EL(j) And MyB.MyLayers(i + 1).EL > MyWres.RES.EL(j + 1) Then
                    dif1 = Math.Abs(MyWres.RES.EL(j) - MyB.MyLayers(i + 1).EL)
                    dif2 = Math.Abs(MyB.MyLayers(i + 1).EL - MyWres.RES.EL(j + 1))
                    If dif1 <= dif2 Then MyWres.RES.EL(j) = MyB.MyLayers(i + 1).EL
                    ' Nearer node takes the boundary elevation; ties go to the upper node. Node 0
                    ' may move here but is reset to the grid top at the end.
                    If dif1 > dif2 Then MyWres.RES.EL(j + 1) = MyB.MyLayers(i + 1).EL
                    i = i + 1
                    If i > MyB.Nlayers() Then i = MyB.Nlayers()
                End If
            End If
        Next j

        ' Insert top wall element point into the wall
        Try
            If tempb3 Then
                ' Inserting element top points can lengthen the array, so Nd is re-read from its
                ' bound.
                DS.WallElements(0).InsertWallElementTopPointsToWall(DS.WallElements, MyWres.RES.EL, Windex, MyWall.Top)
                MyWall.Nd = MyWres.RES.EL.GetUpperBound(0)
            End If
        Catch ex As Exception

        End Try

        ' Insert points in inclined walls so that changes in batter are accounted for
        Dim temp As RT_Wall, iPoint As Integer
        Try
            ' For battered RT walls or in-situ sections, every RT wall vertex becomes a node, so
            ' each change in batter starts at a node.
            If MyWall.UseRT_Wall AndAlso (MyWall.WallIsInclined And MyWall.BetaWall <> 0 Or DS.Staging(Windex).RT_Wal.Type = MOD_RT_WALL.RT_WallType.Insitu_H) Then
                temp = DS.Staging(Windex).RT_Wal

                For i = 0 To temp.y.GetUpperBound(0)
                    myWall_index = MyWres.RES.EL.GetUpperBound(0)
                    ' A result of -1 means the vertex lies outside the grid and is skipped.
                    ' Otherwise a point is inserted next to the nearest node unless that node
                    ' already equals the vertex.
                    iPoint = Find_iAtEL(MyWres.RES.EL, temp.y(i))

                    If iPoint >= 0 Then
                        If MyWres.RES.EL(iPoint) <> temp.y(i) Then
                            Array_InsertPoint(MyWres.RES.EL, temp.y(i), iPoint)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        ' Check to make sure the bottom of wall is being re translated properly
        Try
            ' If the grid extends below Top − L, the node just above Top − L is moved onto it,
            ' scanning upward from the bottom. The scan stops early once the node below is at or
            ' above that elevation.
            If MyWres.RES.EL(MyWres.RES.EL.GetUpperBound(0)) < MyWall.Top - MyWall.L Then
                tp = MyWall.Top - MyWall.L
                For j = MyWall.Nd - 1 To 0 Step -1
                    If tp <= MyWres.RES.EL(j) And tp > MyWres.RES.EL(j + 1) Then
                        MyWres.RES.EL(j) = tp
                        Exit For
                    ElseIf MyWres.RES.EL(j + 1) >= tp Then
                        Exit For
                    End If
                Next j
            End If
            ' Refreshes Nd to the real node count after any insertions above.
            MyWall.Nd = MyWres.RES.EL.GetUpperBound(0)
        Catch ex As Exception

        End Try
        ' Restores the top node to the upper limit, undoing any move made by layer snapping in the
        ' first interval.
        MyWres.RES.EL(0) = WallBottomEL
        ' Slab indices are sized from the final EL array, so this must run last.
        AssignSlabIndexToWall(MyST, DS.GetWallSection(Windex, P3))
    End Sub

    ''' <summary>
    ''' Moves the node nearest temp1 onto temp1 when it lies strictly between two nodes, and leaves
    ''' node 0 fixed. When the point is equally far from both nodes, the lower node moves. Stops at
    ''' the first node equal to temp1. The node count never changes, and temp1 is not modified.
    ''' </summary>
    Public Sub AdjustWallElevationsForPoint(ByRef MyWL As WallResults, ByRef temp1 As Double)
        Dim i As Integer
        Dim dif1 As Double, dif2 As Double
        ' Add restraint points --> adds points as close to each support point as possible
        For i = 1 To MyWL.RES.EL.GetUpperBound(0)
            If temp1 < MyWL.RES.EL(i - 1) And temp1 > MyWL.RES.EL(i) Then
                dif1 = Math.Abs(MyWL.RES.EL(i - 1) - temp1)
                dif2 = Math.Abs(temp1 - MyWL.RES.EL(i))
                If dif1 < dif2 And i - 1 > 0 Then
                    If i - 1 > 0 Then MyWL.RES.EL(i - 1) = temp1
                End If
                If dif1 >= dif2 Then MyWL.RES.EL(i) = temp1
            End If
            If MyWL.RES.EL(i) = temp1 Then
                Exit For
            End If
        Next
    End Sub

#Region "Redimension Parameters"

    ''' <summary>
    ''' Sizes every per-node result array from W.Nd, so SetUpWallElevations must already have fixed
    ''' the node count. RT wall geometry and angles are rebuilt only when RedimRTB is True.
    ''' </summary>
    Public Sub RedimensionWallParameters(ByRef MyW As WallResults, ByVal MyNST As Integer, ByRef DS As DesignSection, ByRef RedimRTB As Boolean, ByVal RTwindex As Integer, ByRef Windex As Integer, ByRef W As WallInstance, ByRef P3 As Project3D_Deep) 'dim as needed the results
        Dim WindexforRT As Integer = Windex
        Dim i As Integer
        Dim dzc As Double
        Dim Npts As Integer = W.Nd
        '| Redim Walls and angles
        MyW.RedimWallResults(MyNST, Npts)
        MyW.RES.x = W.X
        If W.UseRT_Wall Then 'includes the RT_Wall in the RT_Wall window
            If RedimRTB Then 'redims the RT_Wall (avoids this during stage flips)
                MOD_RT_WALL.Set_RT_Wall_Lines(DS.Staging(RTwindex).RT_Wal, W)
                MOD_RT_WALL.Redim_RT_Wall_Param(DS.Staging(RTwindex).RT_Wal, MyNST, True)
            End If
        End If
        MyW.GRV_BackLine = New List(Of RT_Line)
        If Not W.UseRT_Wall Then
            For i = 0 To Npts 'set basic angles to 90
                ' Asin(1) is π/2 radians, so every node starts with vertical 90° soil angles on
                ' both sides.
                MyW.BL(i) = Math.Asin(1.0)
                MyW.BR(i) = Math.Asin(1.0)
            Next
            If W.WallIsInclined Then
                ' Inclined plain walls then replace the left angles with the batter.
                MOD_RT_WALL.Set_InclinedWallB(MyW, W) 'sets the BL on the wall result for stresses with depth
            End If
        Else 'resets RT Soil angles
            If RedimRTB Then
                MOD_RT_WALL.Set_RT_Wall_Angles(DS.Staging(RTwindex).RT_Wal, MyW, W)
                MOD_RT_WALL.Refine_RT_Wall_EL(DS.Staging(RTwindex).RT_Wal, P3.Borings(1))
            End If
        End If
        ' One back line per stage, 0 through GetNumberOfStages inclusive.
        If DS.Staging(RTwindex).RT_Wal.UseDriveAtBackEdge Then
            For i = 0 To DS.GetNumberOfStages()
                MyW.GRV_BackLine.Add(New RT_Line)
            Next
        End If

        Try
            ' An empty list skips this step. A missing list raises an exception here, which is
            ' caught and ignored.
            If DS.WallElements.Count Then
                For i = 0 To MyNST
                    ' Called for every stage 0..MyNST so base-wall structure above the current
                    ' wall top is turned off in each stage.
                    DS.WallElements(0).DeactivateBaseWallSTRaboveCurrentWallTop(i, MyW, DS.WallElements, Windex)
                Next
            End If
        Catch ex As Exception
        End Try
        MyW.Reset_Wall_XMLresults(Npts, MyNST)

    End Sub

    ''' <summary>
    ''' Rebuilds every wall (0..GetNumberOfWalls inclusive) in a fixed order: elevations, result
    ''' sizes, groundwater, spring strengths, then stage-0 at-rest and reset springs. Each later
    ''' step runs in its own Try, so one failing step does not stop the ones after it. Support
    ''' results are resized once after all walls.
    ''' </summary>
    Public Sub RedimALLParameters(ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef OptResetSuSVE As Boolean, ByVal OptPreserveSupportResults As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim i As Integer, Nsteps As Integer
        Nsteps = DS.GetNumberOfStages()
        For i = 0 To DS.GetNumberOfWalls()
            ' Runs first because RedimensionWallParameters sizes arrays from the Nd this sets.
            SetUpWallElevationsNew(DS.Supports, DS.Staging(i), P3.Borings(DS.BoringIndex), DS, i, True, P3)
            Try
                RedimensionWallParameters(DS.Staging(i).Wres, Nsteps, DS, True, DS.Staging(i).MyWall.MyRT_WallIndex, i, DS.Staging(i).MyWall, P3)
            Catch ex As Exception
                ex.ToString()
            End Try
            Try
                Set_GroundWaterEL(DS.Staging(i).Water, 1, Nsteps, DS, i)
            Catch ex As Exception
                ex.ToString()
            End Try
            Try
                ' Every wall uses the groundwater of stage holder 0.
                SetUp_SoilSpringStrengths(P3.Borings(DS.BoringIndex), DS.Staging(i).Wres, DS.Staging(i).S, DS.Staging(0).Water, P3.Soils, tempUserCode, DS, True, 0, UseCustomLineMode, OptResetSuSVE, DS.Staging(i).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
            Catch ex As Exception
                ex.ToString()

            End Try
            Try
                SetUp_SoilSprings_AtRest(0, DS.Staging(i).Wres) 'sets the 3D springs
            Catch ex As Exception
                ex.ToString()

            End Try
            Try
                Reset_SoilSprings(0, DS.Staging(i).Wres) 'sets the 3D springs
            Catch ex As Exception
                ex.ToString()

            End Try
        Next
        'SUPPORT RESULTS
        REDIM_Support_Results(DS.GetNumberOfStages(), DS.Supports, OptPreserveSupportResults, P3.Slabs, P3.GeneralInfo)
    End Sub
#End Region

    ''' <summary>
    ''' Gives each elevation node the index of the slab section it lies in. Boundaries step down
    ''' from the wall top by Lslabsection. E.g. Top 0, Lslabsection(0)=3 and Nsc=1 give boundaries 0
    ''' and -3: nodes above -3 get 0, and the node at -3 and all below get 1. Without multiple
    ''' slabs, every index stays 0 from the ReDim.
    ''' </summary>
    Public Sub AssignSlabIndexToWall(ByRef ST As StageHolder, ByRef Wsec As Wall)
        Dim i As Integer, Nslab As Integer
        Nslab = ST.Wres.RES.EL.GetUpperBound(0)
        ReDim ST.Wres.RES.SlabIndex(Nslab)

        ' Set slab section index
        If Wsec.UseMultipleSlabs And Wsec.Diaphragm.GetUpperBound(0) > 0 Then
            Dim Nsc As Integer = Wsec.Diaphragm.GetUpperBound(0)
            Dim Elslab(Nsc) As Double
            Dim index1 As Integer, x1 As Integer

            Elslab(0) = ST.MyWall.Top
            For i = 1 To Nsc
                Elslab(i) = Elslab(i - 1) - Wsec.Lslabsection(i - 1)
            Next i

            index1 = 0                  ' index of slab section
            x1 = index1 + 1                 ' index of the next slab section
            For i = 0 To Nslab
                If x1 <= Nsc Then
                    ' A node at or below the next boundary advances the section by exactly one,
                    ' even if several boundaries fall between two nodes.
                    If ST.Wres.RES.EL(i) > Elslab(x1) Then
                        ST.Wres.RES.SlabIndex(i) = index1
                    Else
                        index1 += 1             ' slab index number
                        x1 += 1                 ' next  slab index number
                        ST.Wres.RES.SlabIndex(i) = index1
                    End If
                Else
                    ST.Wres.RES.SlabIndex(i) = Nsc
                End If
            Next i
        End If

        ' set any elements above top of wall to the top
        If ST.MyWall.Top < ST.Wres.RES.EL(0) Then
            For i = 0 To ST.Wres.RES.EL.GetUpperBound(0)
                If ST.Wres.RES.EL(i) > ST.MyWall.Top Then
                    ST.Wres.RES.SlabIndex(i) = 0
                End If
                If ST.Wres.RES.EL(i) <= ST.MyWall.Top Then
                    Exit For
                End If
            Next
        End If
    End Sub

#Region " Find EXC Index "
    ''' <summary>
    ''' Returns the first node at or below the lower of the two grades: the left surface's last
    ''' point and the right surface's first point. Returns Nd if that grade is below the bottom
    ''' node, and 0 if it is above the top node.
    ''' </summary>
    Public Function Find_iExc(ByRef MyW As WallResults, ByRef MyST As Stage) As Integer
        Dim temp As Integer = 0
        Dim i As Integer = 0
        Dim Jwallex, Isurfr, Nwallex As Integer, elwallex As Double
        ' find the wall exc point  & sur
        Nwallex = MyST.SurfaceL.GetUpperBound(0)
        Isurfr = 0
        Jwallex = 0
        If MyST.SurfaceL(Nwallex).Y >= MyST.SurfaceR(Isurfr).Y Then
            If MyST.SurfaceR(Isurfr).Y < MyW.RES.EL(MyW.Nd) Then
                Jwallex = MyW.Nd()
            Else
                For i = 0 To MyW.Nd()
                    If MyW.RES.EL(i) <= MyST.SurfaceR(Isurfr).Y Then
                        Jwallex = i
                        Exit For
                    End If
                Next
            End If
        End If
        If MyST.SurfaceL(Nwallex).Y < MyST.SurfaceR(Isurfr).Y Then
            If MyST.SurfaceL(Nwallex).Y < MyW.RES.EL(MyW.Nd) Then
                Jwallex = MyW.Nd()
            Else
                For i = 0 To MyW.Nd()
                    If MyW.RES.EL(i) <= MyST.SurfaceL(Nwallex).Y Then
                        Jwallex = i
                        Exit For
                    End If
                Next
            End If
        End If
        Find_iExc = Jwallex
    End Function

#End Region

#Region " Find Surfac Index "
    ''' <summary>
    ''' Mirror of Find_iExc using the higher of the two grades, so it gives the node at or just
    ''' below the upper ground surface.
    ''' </summary>
    Public Function Find_iSur(ByRef MyW As WallResults, ByRef MyST As Stage) As Integer
        Dim temp As Integer = 0
        Dim i As Integer = 0
        Dim Jwalll, isurfl, nwallEx As Integer
        nwallEx = MyST.SurfaceL.GetUpperBound(0)
        isurfl = 0
        Jwalll = 0
        If MyST.SurfaceL(nwallEx).Y >= MyST.SurfaceR(isurfl).Y Then
            If MyST.SurfaceL(nwallEx).Y < MyW.RES.EL(MyW.Nd) Then
                Jwalll = MyW.Nd
            Else
                For i = 0 To MyW.Nd
                    If MyW.RES.EL(i) <= MyST.SurfaceL(nwallEx).Y Then
                        Jwalll = i
                        Exit For
                    End If
                Next
            End If
        End If
        If MyST.SurfaceL(nwallEx).Y < MyST.SurfaceR(isurfl).Y Then
            If MyST.SurfaceR(isurfl).Y < MyW.RES.EL(MyW.Nd) Then
                Jwalll = MyW.Nd
            Else
                For i = 0 To MyW.Nd
                    If MyW.RES.EL(i) <= MyST.SurfaceR(isurfl).Y Then
                        Jwalll = i
                        Exit For
                    End If
                Next
            End If
        End If
        Find_iSur = Jwalll
    End Function

#End Region

#Region " Find X AtElevation "
    ''' <summary>
    ''' Finds the first interval bracketing ELtemp in a descending array and returns its nearer end,
    ''' with ties going to the upper index. E.g. EL 0, -0.5, -1 and ELtemp -0.3 gives 0.3 vs 0.2, so
    ''' index 1. Returns the last index only if ELtemp equals the last value to 5 decimals,
    ''' otherwise -1. It also returns -1 when EL is Nothing.
    ''' </summary>
    Public Function Find_iAtEL(ByRef MyW As WallBeamResults, ByVal ELtemp As Double) As Integer
        Dim i As Integer, temp As Integer = -1
        Dim dif1, dif2 As Double
        If MyW.EL IsNot Nothing Then
            For i = 0 To MyW.EL.GetUpperBound(0) - 1
                If ELtemp <= MyW.EL(i) And ELtemp >= MyW.EL(i + 1) Then
                    dif1 = MyW.EL(i) - ELtemp
                    dif2 = ELtemp - MyW.EL(i + 1)
                    If dif1 <= dif2 Then
                        temp = i
                    Else
                        temp = i + 1
                    End If
                    Return temp
                End If
            Next
            If Math.Round(ELtemp, 5) = Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 5) Then
                temp = MyW.EL.GetUpperBound(0)
            End If
        End If
        Find_iAtEL = temp
    End Function

    ''' <summary>
    ''' Same search over the wall results' EL array.
    ''' </summary>
    Public Function Find_iAtEL(ByRef MyW As WallResults, ByVal ELtemp As Double) As Integer
        Dim i As Integer, temp As Integer = -1
        Dim dif1, dif2 As Double
        If MyW.RES.EL IsNot Nothing Then
            For i = 0 To MyW.RES.EL.GetUpperBound(0) - 1
                If ELtemp <= MyW.RES.EL(i) And ELtemp >= MyW.RES.EL(i + 1) Then
                    dif1 = MyW.RES.EL(i) - ELtemp
                    dif2 = ELtemp - MyW.RES.EL(i + 1)
                    If dif1 <= dif2 Then
                        temp = i
                    Else
                        temp = i + 1
                    End If
                    Return temp
                End If
            Next
            If Math.Round(ELtemp, 5) = Math.Round(MyW.RES.EL(MyW.RES.EL.GetUpperBound(0)), 5) Then
                temp = MyW.RES.EL.GetUpperBound(0)
            End If
        End If
        Find_iAtEL = temp
    End Function

    ''' <summary>
    ''' Array form used for inserting points. It has no Nothing check, so EL must exist.
    ''' </summary>
    Public Function Find_iAtEL(ByRef EL() As Double, ByVal ELtemp As Double) As Integer
        Dim i As Integer, temp As Integer = -1, Nx As Integer
        Dim dif1, dif2 As Double
        Nx = EL.GetUpperBound(0)
        For i = 0 To Nx - 1
            If ELtemp <= EL(i) And ELtemp >= EL(i + 1) Then
                dif1 = EL(i) - ELtemp
                dif2 = ELtemp - EL(i + 1)
                If dif1 <= dif2 Then
                    temp = i
                Else
                    temp = i + 1
                End If
                Return temp
            End If
        Next
        If Math.Round(ELtemp, 5) = Math.Round(EL(Nx), 5) Then
            temp = Nx
        End If
        Find_iAtEL = temp
    End Function

#End Region

#Region " Find Hexc of Soil "
    ''' <summary>
    ''' Excavation depth below the wall top at stage MyN, clamped to the last stage. Only walls 0
    ''' and 1 are handled, and wall 0 is used unless UseRightWall is set. The grade is the lower
    ''' surface, but never below the wall bottom Top − L. E.g. Top 0, grade -6, L 4 gives yy = -4
    ''' and depth 4. Any exception returns 0.
    ''' </summary>
    Public Function Find_Hexc(ByRef nW As Integer, ByRef MyN As Integer, ByRef DS As DesignSection) As Double
        Dim n1 As Integer, temp As Double, yy As Double
        Dim windex As Integer = 0
        Try
            n1 = Math.Min(DS.GetNumberOfStages(), MyN)
            If DS.UseRightWall Then windex = nW

            Select Case windex
                Case 0
                    yy = Math.Min(DS.Staging(0).S(n1).SurfaceL(DS.Staging(0).S(n1).SurfaceL.GetUpperBound(0)).Y, DS.Staging(0).S(n1).SurfaceR(0).Y)
                    yy = Math.Max(yy, DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L)
                Case 1
                    yy = Math.Min(DS.Staging(1).S(n1).SurfaceL(DS.Staging(1).S(n1).SurfaceL.GetUpperBound(0)).Y, DS.Staging(1).S(n1).SurfaceR(0).Y)
                    yy = Math.Max(yy, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)
            End Select
            temp = DS.Staging(windex).MyWall.Top - yy

        Catch ex As Exception
        End Try
        Find_Hexc = temp
    End Function

#End Region

End Module
