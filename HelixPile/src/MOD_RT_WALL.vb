' Builds and maintains an RT_Wall: its default dimensions, its closed outline polygon of base,
' stem, heel, toe and key vertices, and its result arrays indexed 0 to n. Set_Default_RTwall fills
' the dimensions and then calls Set_RT_WallPath, which picks the user-point, block or base outline
' builder and, when GeneralType is 2, repositions the piles. Set_RT_WallPath_BASE writes the
' vertices in a fixed order. It then inserts cap vertices, drops repeated neighbours, rotates
' inclined walls, and only after that derives the lines and the shrinkage reinforcement from the
' polygon's edges. Redim_RT_Wall_Param and Redim_RT_Line allocate fresh result storage, and
' Copy_RT_Wall copies one wall's inputs and component lists into another.
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Gives the wall fixed starting dimensions, key, slopes and a "#3" shrinkage bar at spacing 6,
    ''' then builds the outline from them, so the vertices already match these values when the
    ''' method returns.
    ''' </summary>
    Public Sub Set_Default_RTwall(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As ProjectInformation, ByRef p3 As Project3D_Deep)
        R.H = 75
        R.B = 75
        R.UseBackSlope = True
        R.UseFrontSlope = True
        R.Xs = 35
        R.Ys = 15
        R.Ts = 5
        R.UseKey = True
        R.Xk = 19
        R.Yk = 9
        R.Tk = 9
        R.Xh = 15
        R.Th = 15
        R.Tt = 15
        R.Xt = 5
        R.REB_Shrink = MOD_Concrete.RebarFrom(MOD_3D_Project.Rebars(), "#3")
        R.REB_ShrinkS = 6
        R.REB_ShrinkAS = 0
        ' The outline is built before GeneralType, WidthH, SpaceH, Sact and Spass are assigned, so
        ' the pile step inside Set_RT_WallPath sees whatever GeneralType R held before this call.
        Set_RT_WallPath(R, W, MyI, p3)
        R.GeneralType = 0
        R.WidthH = 1
        R.SpaceH = 1
        R.Sact = 1
        R.Spass = 1
    End Sub

    ''' <summary>
    ''' n is an upper index, so every array here gets n+1 entries. ReDim without Preserve discards
    ''' all earlier results and leaves zeros.
    ''' </summary>
    Public Sub Redim_RT_Wall_Param(ByRef R As RT_Wall, ByRef n As Integer, OptionResetRLlines As Boolean)
        Dim i As Integer
        ' Only when asked are the RL lines resized. Redim_RT_Line is called without OptResetBasic,
        ' so each line's point geometry survives and only its stage-dependent and per-point
        ' property arrays are replaced.
        If OptionResetRLlines Then
            For i = 0 To R.RL.GetUpperBound(0)
                Redim_RT_Line(R.RL(i), n)
            Next i
        End If
        ReDim R.Vheel(n)
        ReDim R.Vtoe(n)
        ReDim R.Mheel(n)
        ReDim R.Mtoe(n)
        ReDim R.MheelFactored(n)
        ReDim R.VheelFactored(n)
        ReDim R.MheelNoBase(n)
        ReDim R.VheelNoBase(n)
        ReDim R.MheelFactoredNoBase(n)
        ReDim R.VheelFactoredNoBase(n)
        ReDim R.FXdr(n)
        ReDim R.FXres(n)
        ReDim R.FXres_SUP(n)
        ReDim R.FXres_Key(n)
        ReDim R.FXres_Piles(n)
        ReDim R.Mdr(n)
        ReDim R.Mres(n)
        ReDim R.Nres(n)
        ReDim R.tBase(n)
        ReDim R.BaseShear(n)
        ReDim R.McapHeel(n)
        ReDim R.MCapToe(n)
        ReDim R.VcapHeel(n)
        ReDim R.VcapToe(n)
        ReDim R.Qmax(n)
        'reduccion capacidad portante
        ReDim R.Nc(n)
        ReDim R.Nq(n)
        ReDim R.Ng(n)
        ReDim R.Fcs(n)
        ReDim R.Fqs(n)
        ReDim R.Fgs(n)
        ReDim R.Fcd(n)
        ReDim R.Fqd(n)
        ReDim R.Fgd(n)
        ReDim R.Fci(n)
        ReDim R.Fqi(n)
        ReDim R.Fgi(n)
        '-----------------------
        ReDim R.Qmax_FU(n)
        ReDim R.Mres_FU(n)
        ReDim R.Nrbase(n)
        ReDim R.Nrbase_FU(n)
        ReDim R.QbaseMax(n)
        ReDim R.QbaseMin(n)
        ReDim R.Wsoil(n)
        ReDim R.MyResults.Wwall(n)
        ReDim R.MyResults.Nres_Soil(n)
        ReDim R.MyResults.Nres_SUP(n)
        ReDim R.MyResults.Nres_water(n)
        ReDim R.MyResults.Fuplift_water(n)
        ReDim R.MyResults.Nres_Loads(n)
        ReDim R.MyResults.Ndr_Loads(n)
        ReDim R.MyResults.FZdown_LL(n)
        ReDim R.MyResults.FZup_LL(n)
        ReDim R.MyResults.FZdown_LP(n)
        ReDim R.MyResults.FZup_LP(n)
        ReDim R.MyResults.FY_EQwall(n)
        ReDim R.MyResults.FY_EQsoil(n)
        ReDim R.MyResults.FZdown_FL(n)
        ReDim R.MyResults.FZup_FL(n)
        ReDim R.MyResults.FY_SoilXY(n)
        ReDim R.MyResults.FZdfr_Edge(n)
        ReDim R.MyResults.Nbase(n)
        ReDim R.MyResults.FZdown_LL_U(n)
        ReDim R.MyResults.FZup_LL_U(n)
        ReDim R.MyResults.FZdown_LP_U(n)
        ReDim R.MyResults.FZup_LP_U(n)
        ReDim R.MyResults.FZdown_FL_U(n)
        ReDim R.MyResults.FZup_FL_U(n)
        ReDim R.MyResults.FXres_SoilX(n)
        ReDim R.MyResults.FXres_Sup(n)
        ReDim R.MyResults.FXres_LP(n)
        ReDim R.MyResults.FXres_LL(n)
        ReDim R.MyResults.FXres_LP_U(n)
        ReDim R.MyResults.FXres_LL_U(n)
        ReDim R.MyResults.FXresKey(n)
        ReDim R.MyResults.FXres(n)
        ReDim R.MyResults.FXdr_SoilX(n)
        ReDim R.MyResults.FDR_Edge(n)
        ReDim R.MyResults.FXdr_Water(n)
        ReDim R.MyResults.FXres_Water(n)
        ReDim R.MyResults.FXdr_EQwall(n)
        ReDim R.MyResults.FXdr_EQbackface(n)
        ReDim R.MyResults.FxDR_FL(n)
        ReDim R.MyResults.FxDR_LP(n)
        ReDim R.MyResults.FxDR_LL(n)
        ReDim R.MyResults.FxDR_FL_U(n)
        ReDim R.MyResults.FxDR_LP_U(n)
        ReDim R.MyResults.FxDR_LL_U(n)
        ReDim R.MyResults.FXdr_SUP(n)
        ReDim R.MyResults.FxDR(n)
        ReDim R.MyResults.MresW(n)
        ReDim R.MyResults.Mres_SoilY(n)
        ReDim R.MyResults.Mres_SoilXY(n)
        ReDim R.MyResults.Mres_LoadsX(n)
        ReDim R.MyResults.Mres_LoadsY(n)
        ReDim R.MyResults.Mres_FL(n)
        ReDim R.MyResults.Mres_LL(n)
        ReDim R.MyResults.Mres_LP(n)
        ReDim R.MyResults.Mres_FL_U(n)
        ReDim R.MyResults.Mres_LL_U(n)
        ReDim R.MyResults.Mres_LP_U(n)
        ReDim R.MyResults.MRes_Zfriction(n)
        ReDim R.MyResults.MresTotal(n)
        ReDim R.MyResults.Mdr_SoilX(n)
        ReDim R.MyResults.Mdrive_WaterX(n)
        ReDim R.MyResults.Mdrive_WaterY(n)
        ReDim R.MyResults.Mres_WaterX(n)
        ReDim R.MyResults.Mres_WaterY(n)
        ReDim R.MyResults.M_EQsoil(n)
        ReDim R.MyResults.M_EQwall(n)
        ReDim R.MyResults.M_EQbackface(n)
        ReDim R.MyResults.Mdr_FL(n)
        ReDim R.MyResults.Mdr_LL(n)
        ReDim R.MyResults.Mdr_LP(n)
        ReDim R.MyResults.Mdr_FL_U(n)
        ReDim R.MyResults.Mdr_LL_U(n)
        ReDim R.MyResults.Mdr_LP_U(n)
        ReDim R.MyResults.Mdrive_LoadsX(n)
        ReDim R.MyResults.Mdrive_LoadsY(n)
        ReDim R.MyResults.MDR_Edge(n)
        ReDim R.MyResults.Mdr(n)
        ReDim R.MyResults.Mnet(n)
        ReDim R.MyResults.qMax(n)
        ReDim R.MyResults.qMin(n)
        ReDim R.MyResults.FSrot(n)
        ReDim R.MyResults.FSpas(n)
        ReDim R.MyResults.Nbase_BC(n)
        ReDim R.MyResults.MresTotal_BC(n)
        ReDim R.MyResults.Mdr_BC(n)
        ReDim R.MyResults.B_BC(n)
        ReDim R.MyResults.eXX_BC(n)
        ReDim R.MyResults.qMax_BC(n)
        ReDim R.MyResults.Qu_BC(n)
        ReDim R.MyResults.FSbear_BC(n)
        ReDim R.MyResults.Qu(n)
        ReDim R.MyResults.FSbear(n)
        'assign memory for results
        ReDim R.MyResults.BackRT(n)
        ' Block results are cleared first, so they stay Nothing unless the wall is Segmental and
        ' has at least one block. In that case there is one BlockStageGroupResults per block, each
        ' sized to the same n.
        R.MyBlockResults = Nothing
        If R.Type = RTwallType.Segmental Then
            Dim nb As Integer = R.Blocks.Count - 1
            If nb >= 0 Then
                ReDim R.MyBlockResults(nb)
                For i = 0 To nb
                    R.MyBlockResults(i) = New BlockStageGroupResults
                    R.MyBlockResults(i).Resize(n)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sizes a line's arrays from its own point upper index np and the index n. Two-dimensional
    ''' arrays are indexed (point, n). For example, np = 4 and n = 2 give 5 × 3 entries.
    ''' </summary>
    Public Sub Redim_RT_Line(ByRef R As RT_Line, ByRef n As Integer, Optional OptResetBasic As Boolean = False)
        Dim np As Integer = R.np
        'no redimenciono los valores base -xp, yp, etc- en principio si el numero de fases cambia¿?
        If OptResetBasic Then
            ReDim R.xp(np)
            ReDim R.yp(np)
            ReDim R.an(np)
            ReDim R.xDir(np)
            ReDim R.yDir(np)
            ReDim R.xDir(np)
            ReDim R.yDir(np)
            ReDim R.IsAtBot(np)
            ReDim R.IsKey(np)
        End If
        ' ecc depends on n alone. The arrays after it pair each point with each index 0..n.
        ReDim R.ecc(n)
        ReDim R.sy(np, n)
        ReDim R.sxi(np, n)
        ReDim R.sxj(np, n)
        ReDim R.sve(np, n)
        ReDim R.sveb(np, n)
        ReDim R.svt(np, n)
        ReDim R.st(np, n)
        ReDim R.up(np, n)
        ReDim R.uWave(np, n)
        ReDim R.uFlow(np, n)
        ReDim R.EQx(np, n)
        ReDim R.EQy(np, n)
        ReDim R.QLx(np, n)
        ReDim R.QLy(np, n)
        ReDim R.qx(np, n)
        ReDim R.qy(np, n)
        ' The per-point soil and strength arrays are reallocated on every call without Preserve,
        ' so their values must be filled again afterwards.
        ReDim R.cj(np)
        ReDim R.ci(np)
        ReDim R.fri(np)
        ReDim R.frj(np)
        ReDim R.EurI(np)
        ReDim R.EurJ(np)
        ReDim R.SoilType(np)
        ReDim R.gd(np)
        ReDim R.gt(np)
        ReDim R.Kx(np)
        ReDim R.v(np)
    End Sub


    ''' <summary>
    ''' Copies the wall inputs from RT1 into RT2. If RT2 is Nothing, a new RT_Wall is created, and
    ''' because RT2 is ByRef the caller receives it. Result arrays and RL lines are not copied here.
    ''' </summary>
    Public Sub Copy_RT_Wall(ByRef RT1 As RT_Wall, ByRef RT2 As RT_Wall)
        If (RT2 Is Nothing) Then RT2 = New RT_Wall
        RT2.Type = RT1.Type
        RT2.B = RT1.B
        RT2.H = RT1.H
        RT2.IboTR = RT1.IboTR
        RT2.iKey1 = RT1.iKey1
        RT2.iKey2 = RT1.iKey2
        RT2.iTopL = RT1.iTopL
        RT2.iTopR = RT1.iTopR
        RT2.Th = RT1.Th
        RT2.Tk = RT1.Tk
        RT2.Ts = RT1.Ts
        RT2.TstemExtend = RT1.TstemExtend
        RT2.Tt = RT1.Tt
        RT2.UseBackSlope = RT1.UseBackSlope
        RT2.UseFrontSlope = RT1.UseFrontSlope
        RT2.UseKey = RT1.UseKey
        RT2.Xh = RT1.Xh
        RT2.Xk = RT1.Xk
        RT2.Xs = RT1.Xs
        RT2.Xt = RT1.Xt
        RT2.Yk = RT1.Yk
        RT2.Ys = RT1.Ys
        RT2.REB_Shrink = RT1.REB_Shrink
        RT2.REB_ShrinkS = RT1.REB_ShrinkS
        RT2.REB_ShrinkAS = RT1.REB_ShrinkAS
        RT2.GeneralType = RT1.GeneralType
        RT2.Sact = RT1.Sact
        RT2.SpaceH = RT1.SpaceH
        RT2.Spass = RT1.Spass
        RT2.WidthH = RT1.WidthH
        RT2.AbutmentWidth = RT1.AbutmentWidth
        RT2.UseCap = RT1.UseCap
        RT2.h1_cap = RT1.h1_cap
        RT2.h2_cap = RT1.h2_cap
        RT2.L1_cap = RT1.L1_cap
        RT2.L2_cap = RT1.L2_cap
        RT2.CopeTop = RT1.CopeTop
        RT2.Hcope = RT1.Hcope
        RT2.AngleCope = RT1.AngleCope
        RT2.UserHasKey = RT1.UserHasKey
        RT2.Name = RT1.Name
        ' An exception here, for instance RT1.x being Nothing, is swallowed. RT2.x and RT2.y are
        ' then left as they were, or filled only up to the failing point.
        Try
            Dim nd As Integer = RT1.x.GetUpperBound(0)
            ReDim RT2.x(nd)
            ReDim RT2.y(nd)
            For i = 0 To nd
                RT2.x(i) = RT1.x(i)
                RT2.y(i) = RT1.y(i)
            Next
        Catch ex As Exception

        End Try
        Try
            ' The count is read before the new list is made, so if reading it fails, RT2 keeps its
            ' previous RebarSets. Otherwise each set is cloned, so the two walls do not share
            ' sets.
            Dim nr As Integer = RT1.RebarSets.Count - 1
            RT2.RebarSets = New List(Of ReinforcementSet)
            For i = 0 To nr
                RT2.RebarSets.Add(RT1.RebarSets(i).clone)
            Next
        Catch ex As Exception
        End Try
        RT2.UseStem = RT1.UseStem
        RT2.UseToe = RT1.UseToe
        RT2.DrainBackFace = RT1.DrainBackFace
        RT2.UseHeel = RT1.UseHeel
        RT2.UseDriveAtBackEdge = RT1.UseDriveAtBackEdge
        RT2.ConcSteelIndex = RT1.ConcSteelIndex
        RT2.ConcMatIndex = RT1.ConcMatIndex
        RT2.useUserPTS = RT1.useUserPTS
        ' New Dpoint objects are created for each user point, so later edits to one wall's points
        ' do not move the other's.
        RT2.UserPT.Clear()
        Dim np As Integer = RT1.UserPT.Count
        If np > 0 Then
            For i = 0 To np - 1
                Dim dp As New Dpoint
                dp.X = RT1.UserPT(i).X
                dp.Y = RT1.UserPT(i).Y
                RT2.UserPT.Add(dp)
            Next
        End If
        'Piles
        RT2.Piles.Clear()
        RT2.GeneralType = RT1.GeneralType
        RT2.PilesAreFixed = RT1.PilesAreFixed
        ' Each pile is copied into a fresh FootingPile through its own Copy method instead of
        ' being shared by reference.
        For i = 0 To RT1.Piles.Count - 1
            Dim pp As New MOD_Footings.FootingPile
            RT1.Piles(i).Copy(pp)
            RT2.Piles.Add(pp)
        Next
        'quaywall
        RT2.Quay_Nx = RT1.Quay_Nx
        RT2.Quay_Ny = RT1.Quay_Ny
        RT2.Quay_TwallExternal = RT1.Quay_TwallExternal
        RT2.Quay_TwallInternal = RT1.Quay_TwallInternal
        RT2.Quay_Tceiling = RT1.Quay_Tceiling
        RT2.Quay_Tfloor = RT1.Quay_Tfloor
        RT2.InfillZones.Clear()
        ' Infill zones, blocks and galleries are each cloned into lists that are cleared first, so
        ' RT2 ends with exactly RT1's items.
        For Each Z In RT1.InfillZones
            RT2.InfillZones.Add(Z.Clone)
        Next

        RT2.Blocks.Clear()
        For Each B In RT1.Blocks
            RT2.Blocks.Add(B.Clone)
        Next

        RT2.Galleries.Clear()
        For Each G In RT1.Galleries
            RT2.Galleries.Add(G.Clone)
        Next
    End Sub

    ''' <summary>
    ''' User points take precedence over the wall type. Segmental walls take their outline from
    ''' blocks and then build lines here, while the base builder builds its lines itself.
    ''' </summary>
    Public Sub Set_RT_WallPath(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
        If R.useUserPTS Then
            Set_RT_WallPath_USER(R, W, MyI)
        ElseIf R.Type = RTwallType.Segmental Then
            Set_RT_WallPath_Blocks(R, W, MyI)
            Set_RT_Wall_Lines(R, W)
        Else
            Set_RT_WallPath_BASE(R, W, MyI)
        End If

        ' Piles are placed from the wall's plan position at the base elevation W.Top − R.H.
        If R.GeneralType = 2 Then R.ResetPileXYZ(W.X, W.Y, W.Top - R.H, P3, 0.0)
    End Sub

    ''' <summary>
    ''' Writes the outline as a closed polygon with x(0) = W.X − Xs at the base bottom, runs up the
    ''' back, across the top and down the front, then back along the bottom through the optional
    ''' key. Each optional part either adds a vertex or shrinks the arrays by one, so the final size
    ''' matches the vertices written.
    ''' </summary>
    Public Sub Set_RT_WallPath_BASE(ByRef R As RT_Wall, ByRef W As WallInstance, ByRef MyI As ProjectInformation)
        Dim n, n1, nd As Integer
        Dim i, nv As Integer
        ' Nine base vertices (0..8) are counted, plus one for a back slope with stem, one for a
        ' front slope and four for the key. With UseBackSlope, UseFrontSlope, UseStem, UseKey,
        ' UseHeel and UseToe all set, nd is 14.
        nd = 8
        If R.UseBackSlope And R.UseStem Then nd += 1
        If R.UseFrontSlope Then nd += 1
        If R.UseKey Then nd += 4
        ReDim R.x(nd)
        ReDim R.y(nd)
        '-----------------------
        i = 0
        ' Traced with the defaults, W.X = 0, W.Top = 75 and TstemExtend = 0: vertex 0 is (−35, 0)
        ' and vertex 1 is (−35, 15).
        R.x(i) = W.X - R.Xs
        R.y(i) = W.Top - R.H
        'vertice 1
        i = 1
        R.x(i) = R.x(i - 1)
        R.y(i) = R.y(i - 1) + R.Th
        i += 1
        'vertice 2 (+xh)
        If Not R.UseBackSlope Then
            R.x(i) = R.x(i - 1) + R.Xs
            R.y(i) = R.y(i - 1)
            i += 1
        ElseIf R.UseStem Then
            If R.UseHeel Then
                R.x(i) = R.x(i - 1) + R.Xh
                R.y(i) = R.y(i - 1)
                i += 1
            Else
                ' Without a heel the heel vertex is skipped, so the slot counted for it is
                ' removed. The closing vertex still lands in the last slot.
                nv = R.x.GetUpperBound(0)
                ReDim Preserve R.x(nv - 1)
                ReDim Preserve R.y(nv - 1)
            End If
            R.x(i) = R.x(0) + R.Xs
            R.y(i) = W.Top - R.Ys
            i += 1
        ElseIf R.UseHeel Then
            R.x(i) = R.x(i - 1) + R.Xh
            R.y(i) = R.y(i - 1)
            i += 1
            nd += 1
            ReDim Preserve R.x(nd)
            ReDim Preserve R.y(nd)
        End If
        'vertice 3 = (+Xs, +Ys)
        If (Not R.UseStem) And R.UseBackSlope Then
            If Not R.UseHeel Then
                R.x(i) = R.x(i - 1) + R.Xs
                R.y(i) = W.Top
                i += 1
                'remove vertice x-xh
                ReDim Preserve R.x(nd - 1)
                ReDim Preserve R.y(nd - 1)
            Else
                R.x(i) = R.x(0) + R.Xs
                R.y(i) = W.Top
                i += 1
                'remove vertice x-xh
                ReDim Preserve R.x(nd - 1)
                ReDim Preserve R.y(nd - 1)
            End If
        Else
            ' The top vertex keeps the previous x, and the lower one moves back by TstemExtend, so
            ' a positive value inclines the stem's back face.
            R.x(i) = R.x(i - 1)
            R.x(i - 1) += -R.TstemExtend
            R.y(i) = W.Top
            i += 1
        End If
        'vertice 4 = (Ts,0)
        R.x(i) = R.x(i - 1) + R.Ts
        R.y(i) = W.Top
        i += 1
        'vertice 5 =  (-Xs, -Ys)
        If Not R.UseFrontSlope Then
            R.x(i) = R.x(i - 1)
            R.y(i) = W.Top - R.H + R.Tt
            i += 1
        ElseIf R.UseStem Then
            R.x(i) = R.x(i - 1) + R.TstemExtend
            R.y(i) = W.Top - R.Ys
            i += 1
            If R.UseToe Then
                R.x(i) = R.x(0) + R.B - R.Xt
                R.y(i) = W.Top - R.H + R.Tt
                i += 1
            Else
                nv = R.x.GetUpperBound(0)
                ReDim Preserve R.x(nv - 1)
                ReDim Preserve R.y(nv - 1)
            End If
        Else
            If R.UseToe Then
                R.x(i) = R.x(0) + R.B - R.Xt
                R.y(i) = W.Top - R.H + R.Tt
                i += 1
            Else
                nv = R.x.GetUpperBound(0)
                ReDim Preserve R.x(nv - 1)
                ReDim Preserve R.y(nv - 1)
            End If
            nv = R.x.GetUpperBound(0)
            ReDim Preserve R.x(nv - 1)
            ReDim Preserve R.y(nv - 1)
        End If
        'final vertice
        R.x(i) = R.x(0) + R.B
        R.y(i) = R.y(0) + R.Tt
        i += 1
        R.x(i) = R.x(i - 1)
        R.y(i) = R.y(0)

        i += 1
        ' The key hangs Yk below the base between x(0) + Xk and x(0) + Xk + Tk. In the trace that
        ' is (−7, 0), (−7, −9), (−16, −9), (−16, 0).
        If R.UseKey Then
            R.x(i) = R.x(0) + R.Xk + R.Tk
            R.y(i) = R.y(0)
            i += 1
            R.x(i) = R.x(i - 1)
            R.y(i) = R.y(0) - R.Yk
            i += 1
            R.x(i) = R.x(0) + R.Xk
            R.y(i) = R.y(0) - R.Yk
            i += 1
            R.x(i) = R.x(i - 1)
            R.y(i) = R.y(0)
            i += 1
        End If
        'final vertice
        R.x(i) = R.x(0)
        R.y(i) = R.y(0)
        '2.02 se agregan los vertices de los cap en caso de haber cap
        If R.UseCap Then InsertCapToPath(R)
        'remove equal points 
        For i = R.x.GetUpperBound(0) To 1 Step -1
            If R.x(i) = R.x(i - 1) AndAlso R.y(i) = R.y(i - 1) Then
                Array_RemoveItem(R.x, i)
                Array_RemoveItem(R.y, i)
            End If
        Next

        ' The rotation is about the wall's top point (W.X, W.Top), and BetaWall is converted to
        ' radians by RAD. It happens before Set_RT_Wall_Lines, so the lines and the rebar edges
        ' use the rotated coordinates.
        If W.WallIsInclined Then
            Rotate_CoordinatesMult(R.x, R.y, W.X, W.Top, RAD(W.BetaWall))
        End If
        ' lines, rebarsets and rebarlocationbkactag
        '-------------------------
        Set_RT_Wall_Lines(R, W)

        '------------------------
        n = MyI.UnitSystem
        ' Any exception ends the rebar step silently, for instance an index past the vertex arrays
        ' when there are more sets than edges. Entries already written stay in place.
        Try
            If R.RebarSets Is Nothing Then Exit Sub
            If R.RebarSets.Count = 0 Then Exit Sub
            ' Preserve keeps earlier shrinkage positions when the number of sets is unchanged or
            ' grows.
            ReDim Preserve R.REB_ShrX(R.RebarSets.Count - 1)
            For nv = 0 To R.REB_ShrX.GetUpperBound(0)
                n1 = nv + 1
                Dim rebi As Rebar = R.REB(nv)
                ' Set nv is laid along polygon edge nv, from vertex nv to nv+1, with cover
                ' REB_C(nv) passed three times with the signs shown. The X and Y positions are
                ' written into REB_ShrX(nv) for the unit system n.
                SetNormalLine_Reinforcement(rebi, R.REB_Shrink, R.REB_ShrinkS, R.REB_ShrX(nv).X, R.REB_ShrX(nv).Y, R.x(nv), R.x(n1), R.y(nv), R.y(n1), R.REB_C(nv), -R.REB_C(nv),
                                  -R.REB_C(nv), n, MyI)
            Next nv

        Catch ex As Exception
        End Try
    End Sub

End Module
