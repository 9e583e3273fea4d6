' Copies wall data between objects and between analysis stages. CopyWall copies analysis arrays
' from one WallResults to another, with each group chosen by a flag. CopyWallSection copies
' section, material and lagging properties between Wall objects, and creates missing sub-objects
' on either side first. CopyStage_Wall duplicates one stage of a single WallResults into another
' stage in place. All per-node arrays share one layout: the first index is the node (0 to Nd) and
' the second is the stage (0 to the upper bound of RES.iExc).
Partial Module MOD_Walls

    '************************************************************
    '7 - ************** COPÍA RESULTADOS DE MUROS ****************
    '************************************************************

    Public Sub CopyWall(ByRef W1 As WallResults, ByRef W2 As WallResults, ByRef MyNST As Integer, ByRef DoCopyName As Boolean,
                    ByRef DoCopyResults As Boolean, ByRef DoCopyCoordinates As Boolean, ByRef DoCopyPressures As Boolean,
                    ByRef DoCopySprings As Boolean, ByRef DS As DesignSection, ByRef CopyRTwall As Boolean, ByRef RTwindex As Integer,
                    ByRef DoCopySettings As Boolean, ByRef DoCopyFriction As Boolean, ByRef CopyRestrains As Boolean,
                    ByRef Windex As Integer, ByRef CopyActive As Boolean, Optional CopyID As Boolean = False, Optional CopyTag As Boolean = False)

        ' These five values are copied on every call, whatever the flags say, so W2 always takes
        ' W1's S, Spass, Sact and BMSTL_Check.
        W2.RES.x = W1.RES.x
        W2.S = W1.S
        W2.Spass = W1.Spass
        W2.Sact = W1.Sact
        W2.BMSTL_Check = W1.BMSTL_Check

        Dim i As Integer
        Dim k As Integer
        Dim N As Integer
        Dim Ne As Integer
        Dim L As Integer

        ' Geometry and iPass move only when coordinates are requested; otherwise W2 keeps its own.
        If DoCopyCoordinates = True Then

            W2.RES.Top = W1.RES.Top
            W2.RES.x = W1.RES.x
            W2.RES.y = W1.RES.y
            W2.RES.L = W1.RES.L

            W2.iPass = W1.iPass

        End If

        'COPIAR LOS RESULTADOS*****************
        If DoCopyResults = True Then
            Try
                ' Sizes come from W1: N is the last node index and Ne the last stage index.
                ' RedimWallResults is called with these before any write because the loops below
                ' index W2 with W1's bounds. For example, Nd = 20 and an iExc upper bound of 3
                ' give 21 × 4 = 84 cells per matrix.
                N = W1.Nd
                Ne = W1.RES.iExc.GetUpperBound(0)
                W2.Swater = W1.Swater
                W2.RedimWallResults(Ne, N)

                'VECTORES
                For i = 0 To N
                    W2.RES.EL(i) = W1.RES.EL(i)
                Next

                'MATRICES
                For k = 0 To Ne 'Etapas
                    ' These arrays are indexed by stage only, so they are copied once per stage
                    ' and not per node.
                    W2.RES.iExc(k) = W1.RES.iExc(k)
                    W2.RES.iSUR(k) = W1.RES.iSUR(k)
                Next

                ' Outer loop over nodes, inner loop over stages. This order matches the (node,
                ' stage) index layout of every matrix below.
                For i = 0 To N  'Pasos

                    W2.RES.MenvP(i) = W1.RES.MenvP(i) 'Envolvente
                    W2.RES.MenvN(i) = W1.RES.MenvN(i) 'Envolvente
                    W2.RES.Mcrack(i) = W1.RES.Mcrack(i) 'Envolvente

                    For k = 0 To Ne 'Etapas

                        W2.RES.DoNotUseBaseWall(i, k) = W1.RES.DoNotUseBaseWall(i, k)
                        W2.RES.P(i, k) = W1.RES.P(i, k)
                        W2.RES.M(i, k) = W1.RES.M(i, k)
                        W2.RES.VI(i, k) = W1.RES.VI(i, k)
                        W2.RES.VJ(i, k) = W1.RES.VJ(i, k)
                        W2.dx(i, k) = W1.dx(i, k)
                        W2.dz(i, k) = W1.dz(i, k)
                        W2.an(i, k) = W1.an(i, k)
                        W2.EI(i, k) = W1.EI(i, k)
                        W2.WIL(i, k) = W1.WIL(i, k)
                        W2.WJL(i, k) = W1.WJL(i, k)
                        W2.WI(i, k) = W1.WI(i, k)
                        W2.WJ(i, k) = W1.WJ(i, k)
                        W2.RES.MultL(i, k) = W1.RES.MultL(i, k)
                        W2.RES.MultR(i, k) = W1.RES.MultR(i, k)
                        W2.RES.VultL(i, k) = W1.RES.VultL(i, k)
                        W2.RES.VultR(i, k) = W1.RES.VultR(i, k)
                        W2.EIeff(i, k) = W1.EIeff(i, k)

                    Next

                Next

                ' Scalar summary values are copied after the arrays. If an exception was raised
                ' above, these lines are skipped and W2 keeps its old maxima.
                W2.RES.MmaxP = W1.RES.MmaxP
                W2.RES.MmaxN = W1.RES.MmaxN
                W2.RES.iMaxP = W1.RES.iMaxP
                W2.RES.iMaxN = W1.RES.iMaxN

            Catch ex As Exception

                ' A failure shows the full exception text and abandons the rest of the results
                ' block. Cells already written stay in W2, and the pressure, spring and BL/BR
                ' blocks below still run.
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "ERROR COPYING WALL RESULTS")

            End Try

        End If

        'COPIAR PRESIONES
        If DoCopyPressures = True Then

            ' This block does not resize W2. W2's pressure arrays must already span W1's node and
            ' stage bounds; otherwise the loop stops part way and the error goes to the message
            ' box below.
            Ne = W1.RES.iExc.GetUpperBound(0)

            Try

                For i = 0 To W1.Nd

                    'VECTORES
                    W2.nPoissonI(i) = W1.nPoissonI(i)
                    W2.nPoissonJ(i) = W1.nPoissonJ(i)

                    'MATRICES
                    For k = 0 To Ne

                        W2.TpresI(i, k) = W1.TpresI(i, k)
                        W2.TpresJ(i, k) = W1.TpresJ(i, k)
                        W2.ArchPressI(i, k) = W1.ArchPressI(i, k)
                        W2.ArchPressJ(i, k) = W1.ArchPressJ(i, k)
                        W2.QpresI(i, k) = W1.QpresI(i, k)
                        W2.QpresJ(i, k) = W1.QpresJ(i, k)
                        W2.WpresL(i, k) = W1.WpresL(i, k)
                        W2.WpresR(i, k) = W1.WpresR(i, k)
                        W2.HTL(i, k) = W1.HTL(i, k)
                        W2.HTR(i, k) = W1.HTR(i, k)
                        W2.SvTL(i, k) = W1.SvTL(i, k)
                        W2.SvTR(i, k) = W1.SvTR(i, k)
                        W2.SvL(i, k) = W1.SvL(i, k)
                        W2.SvR(i, k) = W1.SvR(i, k)
                        W2.Wnet(i, k) = W1.Wnet(i, k)
                        W2.EQI(i, k) = W1.EQI(i, k)
                        W2.EQJ(i, k) = W1.EQJ(i, k)

                    Next

                Next

            Catch ex As Exception

                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "ERROR COPYING WALL PRESSURES")

            End Try

        End If

        'COPIAR MUELLES
        If DoCopySprings = True Then

            'REDIMENSIONAR
            ReDim Preserve W2.SpLI(W1.Nd)
            ' ReDim Preserve sets all four spring arrays to W1's node count. Entries W2 already
            ' had keep their data.
            ReDim Preserve W2.SpLJ(W1.Nd)
            ReDim Preserve W2.SpRI(W1.Nd)
            ReDim Preserve W2.SpRJ(W1.Nd)

            Ne = W1.RES.iExc.GetUpperBound(0)

            'Muelles
            For i = 0 To W1.Nd
                ' Each spring's per-stage arrays are sized to Ne before R and Sp are written. This
                ' block has no Try, so an indexing error here reaches the caller.
                Redim_SoilSpringStages(W2.SpLI(i), Ne)
                Redim_SoilSpringStages(W2.SpLJ(i), Ne)
                Redim_SoilSpringStages(W2.SpRI(i), Ne)
                Redim_SoilSpringStages(W2.SpRJ(i), Ne)

                For k = 0 To Ne

                    ' Only R and Sp are copied per stage; W2's other spring fields are left as
                    ' they were. CopyStage_Wall, by contrast, copies the full set.
                    W2.SpLI(i).R(k) = W1.SpLI(i).R(k)
                    W2.SpLJ(i).R(k) = W1.SpLJ(i).R(k)
                    W2.SpRI(i).R(k) = W1.SpRI(i).R(k)
                    W2.SpRJ(i).R(k) = W1.SpRJ(i).R(k)

                    W2.SpLI(i).Sp(k) = W1.SpLI(i).Sp(k)
                    W2.SpLJ(i).Sp(k) = W1.SpLJ(i).Sp(k)
                    W2.SpRI(i).Sp(k) = W1.SpRI(i).Sp(k)
                    W2.SpRJ(i).Sp(k) = W1.SpRJ(i).Sp(k)

                Next
            Next

        End If

        ' This block runs regardless of the flags, and only when W1.BL exists. BR is read without
        ' its own check. Any exception in here is discarded without notice, so W2 may end up with
        ' BL copied and BR unchanged.
        Try

            If W1.BL IsNot Nothing Then
                L = W1.BL.GetUpperBound(0)
                Ne = W1.RES.iExc.GetUpperBound(0)

                ' ReDim without Preserve replaces W2.BL with a fresh array of W1's length. The
                ' element loop then fills it.
                ReDim W2.BL(0 To L)

                For i = 0 To L
                    W2.BL(i) = W1.BL(i)
                Next

                L = W1.BR.GetUpperBound(0)
                ReDim W2.BR(0 To L)

                For i = 0 To L
                    W2.BR(i) = W1.BR(i)
                Next

                W2.RT_Istem = W1.RT_Istem

            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Copies section properties of W1 into W2. W1 can also be changed, because missing sub-objects
    ''' (Tag, Lag_Settings, MyBoxSheet, UserBeams, SecondaryPile) are filled in on it before
    ''' copying.
    ''' </summary>
    Public Sub CopyWallSection(ByRef W1 As Wall, ByRef W2 As Wall, ByRef DoCopyName As Boolean,
                               Optional CopyID As Boolean = False, Optional CopyTag As Boolean = False)

        ' W2 is ByRef, so a Wall created here replaces the caller's Nothing.
        If W2 Is Nothing Then W2 = New Wall

        If CopyID = True Then W2.ID = W1.ID

        If CopyTag = True Then

            ' An empty tag becomes a single space on W1 before it is copied.
            If W1.Tag = "" Then W1.Tag = " "
            W2.Tag = W1.Tag

        End If

        ' W2's tag is also forced off the empty string when CopyTag is False.
        If W2.Tag = "" Then W2.Tag = " "

        If W1.Lag_Settings Is Nothing Then W1.Lag_Settings = New LaggingAnalysisSettings
        ' W1 gets default lagging settings first so that CopyTo has a source to read from.
        W1.Lag_Settings.CopyTo(W2.Lag_Settings)

        If DoCopyName = True Then W2.Name = W1.Name
        W2.WallType = W1.WallType

        W2.PileType = W1.PileType
        W2.WallTypeClassIndex = W1.WallTypeClassIndex

        W2.PipeIsCustom = W1.PipeIsCustom
        W2.PipesIncludeConcreteCap = W1.PipesIncludeConcreteCap
        W2.PlainConcreteCodeMode = W1.PlainConcreteCodeMode

        W2.Lb = W1.Lb
        W2.W = W1.W
        W2.S = W1.S
        W2.Swater = W1.Swater
        W2.Fc = W1.Fc
        W2.Econc = W1.Econc
        W2.FyRebar = W1.FyRebar
        W2.Esteel = W1.Esteel
        W2.FySteel = W1.FySteel
        W2.vP = W1.vP
        W2.Spass = W1.Spass
        W2.Sact = W1.Sact

        W2.PileOffset = W1.PileOffset
        W2.PileOffsetRigidBehavior = W1.PileOffsetRigidBehavior
        W2.PileOffsetStiffnessFactor = W1.PileOffsetStiffnessFactor
        W2.UsePileOffset = W1.UsePileOffset

        W2.gSteel = W1.gSteel
        W2.gConc = W1.gConc

        W2.UseReinforcement = W1.UseReinforcement
        W2.UsePlainConcrete = W1.UsePlainConcrete

        W2.FcTP = W1.FcTP
        W2.FillWConcrete = W1.FillWConcrete
        W2.UseCover = W1.UseCover
        W2.UsePipeThread = W1.UsePipeThread
        W2.ThreadReduce = W1.ThreadReduce
        W2.ConcreteEffectI = W1.ConcreteEffectI

        W2.LxUnbraced_Subgrade = W1.LxUnbraced_Subgrade
        W2.ConcMatIndex = W1.ConcMatIndex
        W2.ConcSteelIndex = W1.ConcSteelIndex
        W2.SteelMatIndex = W1.SteelMatIndex
        W2.UnreinforcedConcMatIndex = W1.UnreinforcedConcMatIndex
        W2.TimberMatIndex = W1.TimberMatIndex
        W2.UseGFRP = W1.UseGFRP
        W2.GFRPmatIndex = W1.GFRPmatIndex

        W2.Sheet = W1.Sheet
        W2.Beam = W1.Beam
        W2.CombinedSheet = W1.CombinedSheet
        W2.CombinedSheetData = W1.CombinedSheetData

        ' Both box sheets are created if missing. Copy is called on W1's object with W2's as the
        ' target, so the copy runs from W1 to W2.
        If W1.MyBoxSheet Is Nothing Then W1.MyBoxSheet = New BoxSheetPile

        If W2.MyBoxSheet Is Nothing Then W2.MyBoxSheet = New BoxSheetPile

        W1.MyBoxSheet.Copy(W2.MyBoxSheet)

        W2.UseDoubleChannel = W1.UseDoubleChannel
        W2.ChannelOffset = W1.ChannelOffset

        W2.SP_ClaysIgnore = W1.SP_ClaysIgnore
        W2.SP_ClaysM = W1.SP_ClaysM

        W2.Secant_EmptyPile_Different = W1.Secant_EmptyPile_Different
        W2.Secant_EmptyPile_Size = W1.Secant_EmptyPile_Size
        W2.Secant_MultipleEmptyPiles = W1.Secant_MultipleEmptyPiles
        W2.Secant_NemptyPiles = W1.Secant_NemptyPiles
        ' W2 keeps at least one empty pile. A value of 0 in W1 becomes 1 in W2, while 3 stays 3.
        W2.Secant_NemptyPiles = Math.Max(W2.Secant_NemptyPiles, 1)
        W2.UseMultipleSlabs = W1.UseMultipleSlabs
        W2.SoldierPileIsDrilled = W1.SoldierPileIsDrilled
        Dim i As Integer
        ' Diaphragm and Lslabsection in W2 are both sized from W1.Diaphragm's bound. That bound is
        ' read without a Try, so W1.Diaphragm must exist.
        Dim L As Integer = W1.Diaphragm.GetUpperBound(0)
        ReDim W2.Diaphragm(0 To L)
        ReDim W2.Lslabsection(0 To L)

        For i = 0 To L
            ' Each slot gets its own new section, which Copy then fills. This way W2 does not hold
            ' W1's section objects.
            W2.Diaphragm(i) = New ConcreteSection(0)
            Try
                ' If W1.Lslabsection is missing or shorter than Diaphragm, this slot falls back to
                ' 1.
                W2.Lslabsection(i) = W1.Lslabsection(i)
            Catch ex As Exception
                W2.Lslabsection(i) = 1
            End Try
            Try
                W1.Diaphragm(i).Copy(W2.Diaphragm(i))
            Catch ex As Exception
                ' If the copy fails, for example for an empty W1 entry, W1 keeps all its sections
                ' and W2 gets a blank section in this slot; the later slots are still copied.
                W2.Diaphragm(i) = New ConcreteSection(0)
            End Try
        Next

        ' When W1 has no user beams, it is given a one-element array. W2 then receives a single
        ' slot copied from it.
        If W1.UserBeams Is Nothing Then
            L = 0
            ReDim W1.UserBeams(0)
        Else
            L = W1.UserBeams.GetUpperBound(0)
        End If

        ReDim W2.UserBeams(0 To L)
        For i = 0 To L : W2.UserBeams(i) = W1.UserBeams(i) : Next

        W2.LagIndex_Conc = W1.LagIndex_Conc
        W2.LagIndex_Timber = W1.LagIndex_Timber

        W2.LagPosition = W1.LagPosition 'Posición del forrado (0 trasdós, 0.5 medio, 1 intradós)
        W2.LagType = W1.LagType
        W2.Lag_SteelFy = W1.Lag_SteelFy
        W2.Lag_SteelT = W1.Lag_SteelT
        W2.HasReinforcedSecondaryPile = W1.HasReinforcedSecondaryPile
        ' The source secondary pile is created if missing, and W2 always gets a new section that
        ' Copy fills.
        If W1.SecondaryPile Is Nothing Then W1.SecondaryPile = New ConcreteSection(0)
        W2.SecondaryPile = New ConcreteSection(0)
        W1.SecondaryPile.Copy(W2.SecondaryPile)
        ' These three members are cloned with no Nothing check on W1, unlike the sub-objects
        ' above.
        W2.MyVinylSheet = W1.MyVinylSheet.Clone
        W2.CorrugatedSheet = W1.CorrugatedSheet.Clone

        W2.Permeability = W1.Permeability
        W2.FEM3DMODE = W1.FEM3DMODE

        W2.USERPLATE = W1.USERPLATE.Clone

        W2.IncludeReinforcementEI = W1.IncludeReinforcementEI
        W2.FEM3D_RATIOA13 = W1.FEM3D_RATIOA13
        W2.FEM3D_RATIOA23 = W1.FEM3D_RATIOA23
        W2.FEM3D_RATIOI2 = W1.FEM3D_RATIOI2
        W2.FEM3D_RATIOI12 = W1.FEM3D_RATIOI12

        W2.HasFillerPile = W1.HasFillerPile

    End Sub

    ''' <summary>
    ''' Copies stage MyN1 into stage MyN2 for every node of MyW, in place. No arrays are resized, so
    ''' both stage indices must already lie inside every array's bounds.
    ''' </summary>
    Public Sub CopyStage_Wall(ByRef MyW As WallResults, MyN1 As Integer, MyN2 As Integer)

        Dim j As Integer
        Dim i As Integer
        Dim Ne As Integer
        Dim k As Integer
        ' Ne here holds MyW.Nd, the last node index, and it bounds both node loops. The stage
        ' indices stay fixed at j and k.
        Ne = MyW.Nd

        'FASE
        k = MyN2
        ' j is the source stage and k the destination. For example, MyN1 = 2 and MyN2 = 3
        ' overwrite stage 3 with stage 2's values at every node.
        j = MyN1
        ' Each group has its own silent Try. A failure, such as k beyond an array's bound, skips
        ' only the remaining lines of that group for that node, and the other groups still run.
        Try


            MyW.RES.iExc(k) = MyW.RES.iExc(j)
            MyW.RES.iSUR(k) = MyW.RES.iSUR(j)

        Catch ex As Exception

        End Try


        For i = 0 To Ne 'Pasos

            Try
                ' EI is copied in its own Try, so a failure in the pressure arrays cannot prevent
                ' it.
                MyW.EI(i, k) = MyW.EI(i, j)
            Catch ex As Exception

            End Try

            ' Earth, water and surcharge pressures, vertical stresses and ultimate capacities. If
            ' one of these arrays is too small, the arrays after it in this group are left
            ' unchanged for that node.
            Try
                MyW.TpresI(i, k) = MyW.TpresI(i, j)
                MyW.TpresJ(i, k) = MyW.TpresJ(i, j)
                MyW.WpresL(i, k) = MyW.WpresL(i, j)
                MyW.WpresR(i, k) = MyW.WpresR(i, j)
                MyW.QpresI(i, k) = MyW.QpresI(i, j)
                MyW.QpresJ(i, k) = MyW.QpresJ(i, j)
                MyW.SvL(i, k) = MyW.SvL(i, j)
                MyW.SvR(i, k) = MyW.SvR(i, j)
                MyW.SvTL(i, k) = MyW.SvTL(i, j)
                MyW.SvTR(i, k) = MyW.SvTR(i, j)
                MyW.HTL(i, k) = MyW.HTL(i, j)
                MyW.HTR(i, k) = MyW.HTR(i, j)

                MyW.RES.MultL(i, k) = MyW.RES.MultL(i, j)
                MyW.RES.MultR(i, k) = MyW.RES.MultR(i, j)
                MyW.RES.VultL(i, k) = MyW.RES.VultL(i, j)
                MyW.RES.VultR(i, k) = MyW.RES.VultR(i, j)

            Catch ex As Exception

            End Try

            Try

                ' Internal forces and displacements form a separate group from the pressures.
                MyW.RES.P(i, k) = MyW.RES.P(i, j)
                MyW.RES.VI(i, k) = MyW.RES.VI(i, j)
                MyW.RES.VJ(i, k) = MyW.RES.VJ(i, j)
                MyW.RES.M(i, k) = MyW.RES.M(i, j)
                MyW.dx(i, k) = MyW.dx(i, j)
                MyW.dz(i, k) = MyW.dz(i, j)
                MyW.an(i, k) = MyW.an(i, j)

            Catch ex As Exception

            End Try

        Next

        'Muelles

        For i = 0 To Ne

            ' All four springs share one Try. If SpLJ(i) fails, SpRI(i) and SpRJ(i) are skipped
            ' for that node, but the next node is still attempted.
            Try

                ' Every per-stage spring field is copied here, including the active and submerged
                ' flags, limits, displacements and OCR.
                MyW.SpLI(i).b(k) = MyW.SpLI(i).b(j)
                MyW.SpLI(i).bA(k) = MyW.SpLI(i).bA(j)
                MyW.SpLI(i).bP(k) = MyW.SpLI(i).bP(j)
                MyW.SpLI(i).IsActive(k) = MyW.SpLI(i).IsActive(j)
                MyW.SpLI(i).IsSubmerged(k) = MyW.SpLI(i).IsSubmerged(j)
                MyW.SpLI(i).R(k) = MyW.SpLI(i).R(j)
                MyW.SpLI(i).Rmin(k) = MyW.SpLI(i).Rmin(j)
                MyW.SpLI(i).R0(k) = MyW.SpLI(i).R0(j)
                MyW.SpLI(i).Rmax(k) = MyW.SpLI(i).Rmax(j)
                MyW.SpLI(i).Sa(k) = MyW.SpLI(i).Sa(j)
                MyW.SpLI(i).So(k) = MyW.SpLI(i).So(j)
                MyW.SpLI(i).Sp(k) = MyW.SpLI(i).Sp(j)
                MyW.SpLI(i).Sv(k) = MyW.SpLI(i).Sv(j)
                MyW.SpLI(i).x(k) = MyW.SpLI(i).x(j)
                MyW.SpLI(i).x0(k) = MyW.SpLI(i).x0(j)
                MyW.SpLI(i).xMin(k) = MyW.SpLI(i).xMin(j)
                MyW.SpLI(i).xMax(k) = MyW.SpLI(i).xMax(j)
                MyW.SpLI(i).OCR(k) = MyW.SpLI(i).OCR(j)

                MyW.SpLJ(i).b(k) = MyW.SpLJ(i).b(j)
                MyW.SpLJ(i).bA(k) = MyW.SpLJ(i).bA(j)
                MyW.SpLJ(i).bP(k) = MyW.SpLJ(i).bP(j)
                MyW.SpLJ(i).IsActive(k) = MyW.SpLJ(i).IsActive(j)
                MyW.SpLJ(i).IsSubmerged(k) = MyW.SpLJ(i).IsSubmerged(j)
                MyW.SpLJ(i).R(k) = MyW.SpLJ(i).R(j)
                MyW.SpLJ(i).Rmin(k) = MyW.SpLJ(i).Rmin(j)
                MyW.SpLJ(i).R0(k) = MyW.SpLJ(i).R0(j)
                MyW.SpLJ(i).Rmax(k) = MyW.SpLJ(i).Rmax(j)
                MyW.SpLJ(i).Sa(k) = MyW.SpLJ(i).Sa(j)
                MyW.SpLJ(i).So(k) = MyW.SpLJ(i).So(j)
                MyW.SpLJ(i).Sp(k) = MyW.SpLJ(i).Sp(j)
                MyW.SpLJ(i).Sv(k) = MyW.SpLJ(i).Sv(j)
                MyW.SpLJ(i).x(k) = MyW.SpLJ(i).x(j)
                MyW.SpLJ(i).x0(k) = MyW.SpLJ(i).x0(j)
                MyW.SpLJ(i).xMin(k) = MyW.SpLJ(i).xMin(j)
                MyW.SpLJ(i).xMax(k) = MyW.SpLJ(i).xMax(j)
                MyW.SpLJ(i).OCR(k) = MyW.SpLJ(i).OCR(j)

                MyW.SpRI(i).b(k) = MyW.SpRI(i).b(j)
                MyW.SpRI(i).bA(k) = MyW.SpRI(i).bA(j)
                MyW.SpRI(i).bP(k) = MyW.SpRI(i).bP(j)
                MyW.SpRI(i).IsActive(k) = MyW.SpRI(i).IsActive(j)
                MyW.SpRI(i).IsSubmerged(k) = MyW.SpRI(i).IsSubmerged(j)
                MyW.SpRI(i).R(k) = MyW.SpRI(i).R(j)
                MyW.SpRI(i).Rmin(k) = MyW.SpRI(i).Rmin(j)
                MyW.SpRI(i).R0(k) = MyW.SpRI(i).R0(j)
                MyW.SpRI(i).Rmax(k) = MyW.SpRI(i).Rmax(j)
                MyW.SpRI(i).Sa(k) = MyW.SpRI(i).Sa(j)
                MyW.SpRI(i).So(k) = MyW.SpRI(i).So(j)
                MyW.SpRI(i).Sp(k) = MyW.SpRI(i).Sp(j)
                MyW.SpRI(i).Sv(k) = MyW.SpRI(i).Sv(j)
                MyW.SpRI(i).x(k) = MyW.SpRI(i).x(j)
                MyW.SpRI(i).x0(k) = MyW.SpRI(i).x0(j)
                MyW.SpRI(i).xMin(k) = MyW.SpRI(i).xMin(j)
                MyW.SpRI(i).xMax(k) = MyW.SpRI(i).xMax(j)
                MyW.SpRI(i).OCR(k) = MyW.SpRI(i).OCR(j)


                MyW.SpRJ(i).b(k) = MyW.SpRJ(i).b(j)
                MyW.SpRJ(i).bA(k) = MyW.SpRJ(i).bA(j)
                MyW.SpRJ(i).bP(k) = MyW.SpRJ(i).bP(j)
                MyW.SpRJ(i).IsActive(k) = MyW.SpRJ(i).IsActive(j)
                MyW.SpRJ(i).IsSubmerged(k) = MyW.SpRJ(i).IsSubmerged(j)
                MyW.SpRJ(i).R(k) = MyW.SpRJ(i).R(j)
                MyW.SpRJ(i).Rmin(k) = MyW.SpRJ(i).Rmin(j)
                MyW.SpRJ(i).R0(k) = MyW.SpRJ(i).R0(j)
                MyW.SpRJ(i).Rmax(k) = MyW.SpRJ(i).Rmax(j)
                MyW.SpRJ(i).Sa(k) = MyW.SpRJ(i).Sa(j)
                MyW.SpRJ(i).So(k) = MyW.SpRJ(i).So(j)
                MyW.SpRJ(i).Sp(k) = MyW.SpRJ(i).Sp(j)
                MyW.SpRJ(i).Sv(k) = MyW.SpRJ(i).Sv(j)
                MyW.SpRJ(i).x(k) = MyW.SpRJ(i).x(j)
                MyW.SpRJ(i).x0(k) = MyW.SpRJ(i).x0(j)
                MyW.SpRJ(i).xMin(k) = MyW.SpRJ(i).xMin(j)
                MyW.SpRJ(i).xMax(k) = MyW.SpRJ(i).xMax(j)
                MyW.SpRJ(i).OCR(k) = MyW.SpRJ(i).OCR(j)


            Catch ex As Exception

            End Try

        Next

    End Sub

End Module
