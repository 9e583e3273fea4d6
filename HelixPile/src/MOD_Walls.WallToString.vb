' Appends a wall and its per-instance settings to the text buffer `e`, with fields joined by
' `DIVS` and records ended by `vbCrLf`. `MyVER` chooses the layout, so each block appears only for
' file versions that carry it, and any reader must consume the fields in this same order. Slabs,
' sheet piles, beams, user beams, the combined sheet, tolerances, lagging and box sheets are
' written by their own ToString helpers. Because every argument is `ByRef`, the defaults filled in
' here (blank names, new sub-objects, resized arrays) stay on the caller's wall.
Partial Module MOD_Walls
    Public Sub WallToString(ByRef e As String, ByRef W As Wall, ByRef DIVS As String, ByRef MyVER As Double, ByRef Wi As WallInstance, ByRef ST As List(Of Stage))
        ' A Nothing name becomes a single space so the first line written is never empty, and the
        ' caller's wall keeps that space.
        If W.Name Is Nothing Then W.Name = " "
        Dim L As Integer
        ' Only the pre-10.004 conversion below swaps this for the combined sheet; otherwise the
        ' plain sheet pile goes in the slot written by `SheetPileToString` further down.
        Dim mySheet = W.Sheet
        ' Files older than 10.004 store wall type 8 as type 1 with class index 7, with the
        ' combined sheet written in the sheet-pile slot. myWalltype and myWallTypeIndex are
        ' taken after this conversion.
        If W.WallType = 8 And MyVER < 10.004 Then
            W.WallType = 1
            W.WallTypeClassIndex = 7
            mySheet = W.CombinedSheet
        End If
        Dim myWalltype = W.WallType
        Dim myWallTypeIndex = W.WallTypeClassIndex
        e = e + W.Name + vbCrLf
        ' `Wi` and `W` values are interleaved in a fixed order across several lines, so moving any
        ' one field breaks reading for every field after it.
        e = e & Wi.X & DIVS & Wi.Top & DIVS & W.Econc & DIVS & W.Esteel & DIVS
        e = e & W.Fc & DIVS & W.FyRebar & DIVS & W.FySteel & DIVS
        e = e & Wi.ELpass & DIVS & Wi.Nd & DIVS & Wi.L & DIVS & W.Lb & DIVS
        e = e & W.S & DIVS & W.Sact & DIVS & W.Spass & DIVS
        ' The type written is `myWalltype`, which can already be the converted 1 rather than
        ' `W.WallType`'s original 8.
        e = e & Wi.UseElPass & DIVS & myWalltype & DIVS & W.W & vbCrLf

        e = e & Wi.DFrictionType & DIVS & Wi.DFR & DIVS & Wi.DFRP & vbCrLf
        e = e & Wi.Y & vbCrLf
        e = e & W.UseReinforcement & vbCrLf
        Dim U As Integer
        Dim B As Integer
        Dim ii As Integer

        ' Versions up to 8.136 hold a single slab section. ReDim Preserve keeps the first
        ' section and drops the rest, and that one section's length is set to 10.
        If MyVER <= 8.136 Then
            Try
                ReDim Preserve W.Diaphragm(0)
                ReDim W.Lslabsection(0)
                W.Lslabsection(0) = 10
                If W.Diaphragm(0).Name = "" Then W.Diaphragm(0).Name = " "
                SlabToString(e, W.Diaphragm(0), DIVS, MyVER)
            Catch ex As Exception
                ReDim Preserve W.Diaphragm(0)
                W.Diaphragm(0).Name = " "
                W.Diaphragm(0).E = W.Econc
                W.Diaphragm(0).Fy = W.FyRebar
                W.Diaphragm(0).Fc = W.Fc
                SlabToString(e, W.Diaphragm(0), DIVS, MyVER)
            End Try
            e = e & W.Diaphragm(0).IsSpiral & DIVS & W.Diaphragm(0).Rv.Name & DIVS & W.Diaphragm(0).Rv.Ast & DIVS & W.Diaphragm(0).Rv.D _
                & DIVS & W.Diaphragm(0).Sh & DIVS & W.Diaphragm(0).Sv & vbCrLf
        Else
            ' The upper bound is written, not the count: three slabs give B = 2. Resizing
            ' `Lslabsection` to B keeps one length per slab, dropping extra lengths or adding
            ' default-valued ones.
            B = W.Diaphragm.GetUpperBound(0)
            ReDim Preserve W.Lslabsection(B)
            e = e & B & DIVS & W.UseMultipleSlabs & vbCrLf

            For L = 0 To B
                e = e & W.Lslabsection(L) & vbCrLf
                ' If writing this slab throws, its name and materials are reset from the wall's
                ' `Econc`, `FyRebar` and `Fc`, and it is written again.
                Try
                    If W.Diaphragm(L).Name = "" Then W.Diaphragm(L).Name = " "
                    SlabToString(e, W.Diaphragm(L), DIVS, MyVER)
                Catch ex As Exception
                    ReDim Preserve W.Diaphragm(B)
                    W.Diaphragm(L).Name = " "
                    W.Diaphragm(L).E = W.Econc
                    W.Diaphragm(L).Fy = W.FyRebar
                    W.Diaphragm(L).Fc = W.Fc
                    SlabToString(e, W.Diaphragm(L), DIVS, MyVER)
                End Try
                ' Each slab record ends with its spiral flag, vertical bar name, area and
                ' diameter, and two spacings.
                e = e & W.Diaphragm(L).IsSpiral & DIVS & W.Diaphragm(L).Rv.Name & DIVS & W.Diaphragm(L).Rv.Ast & DIVS & W.Diaphragm(L).Rv.D _
                         & DIVS & W.Diaphragm(L).Sh & DIVS & W.Diaphragm(L).Sv & vbCrLf
            Next

        End If
        SheetPileToString(e, mySheet, DIVS)
        ' EAB--------------------------------
        SteelBeamToString(e, W.Beam, DIVS, MyVER)

        ' A Nothing `UserBeams` array makes `GetUpperBound` throw; `ReDim Preserve` then creates a
        ' one-element array, so one default user beam is written.
        Try
            U = W.UserBeams.GetUpperBound(0)
        Catch ex As Exception
            ReDim Preserve W.UserBeams(0)
            U = 0
        End Try
        ' This is also an upper bound, so an empty array writes -1 and the loop is skipped.
        e = e & U & vbCrLf
        If U >= 0 Then
            For ii = 0 To U
                UserBeamToString(e, W.UserBeams(ii), DIVS, MyVER)
            Next ii
        End If


        e = e & W.SP_ClaysIgnore & DIVS & W.SP_ClaysM & vbCrLf
        ' A fixed value is written here whatever the wall holds.
        e = e + "0.25" & vbCrLf
        e = e & W.gConc & DIVS & W.gSteel & vbCrLf
        e = e & Wi.adhesionPer & vbCrLf
        e = e & W.FcTP & DIVS & W.UsePlainConcrete & vbCrLf
        e = e & W.FillWConcrete & vbCrLf
        e = e & W.UsePipeThread & DIVS & W.ThreadReduce & vbCrLf
        e = e & W.SteelMatIndex & DIVS & W.ConcMatIndex & DIVS & W.ConcSteelIndex & vbCrLf
        e = e & Wi.FIX_ROT_bot & DIVS & Wi.FIX_ROT_top & DIVS & Wi.FIX_TR_bot & DIVS & Wi.FIX_TR_top & vbCrLf
        e = e & W.LagType & DIVS & W.LagPosition & DIVS & W.LagIndex_Conc & DIVS & W.LagIndex_Timber & DIVS & W.LagPositionUser & vbCrLf
        e = e & W.ConcreteEffectI & vbCrLf
        e = e & W.LxUnbraced_Subgrade & vbCrLf
        ' From here each block is added only at or above its version threshold, with thresholds
        ' rising so older targets get a shorter tail.
        If MyVER >= 8.144 Then
            e = e & W.UsePileOffset & DIVS & W.PileOffset & DIVS & W.PileOffsetRigidBehavior & DIVS & W.PileOffsetStiffnessFactor & vbCrLf
        End If
        If MyVER >= 8.145 Then
            e = e & Wi.adhesionPerSu & vbCrLf
        End If
        If MyVER >= 8.147 Then
            e = e & W.UseCover & vbCrLf
        End If
        If MyVER >= 8.161 Then
            ' A Nothing stage list makes `Count` throw, giving -1 and no stage lines; three stages
            ' write 2 followed by three active flags.
            Try
                L = ST.Count - 1
            Catch ex As Exception
                L = -1
            End Try
            e = e & L & vbCrLf
            If L >= 0 Then
                For i = 0 To L
                    e = e & ST(i).BaseWallIsActive & vbCrLf
                Next i
            End If
        End If
        If MyVER >= 8.165 Then
            e = e & W.UseDoubleChannel & DIVS & W.ChannelOffset & vbCrLf
        End If
        If MyVER >= 8.183 Then
            e = e & Wi.IsSlave & vbCrLf
        End If
        ' This changes only the value written, not `W`: for `MyVER` 11.5, index 30 is written as
        ' 20. It must precede the 9.046 write.
        If MyVER < 12.01 Then
            If myWallTypeIndex = 29 Or myWallTypeIndex = 30 Then
                myWallTypeIndex = 20
            End If
        End If
        If MyVER >= 9.046 Then
            e = e & myWallTypeIndex & DIVS & W.PipeIsCustom & DIVS & W.PileType & vbCrLf
        End If
        If MyVER >= 9.047 Then
            e = e & W.Swater & vbCrLf
        End If
        If MyVER >= 9.057 Then
            e = e & W.PipesIncludeConcreteCap & vbCrLf
        End If
        ' At 10.004 and later the combined sheet has its own block, while older files carried it
        ' in the sheet slot written earlier.
        If MyVER >= 10.004 Then
            SheetPileToString(e, W.CombinedSheet, DIVS)
            e = e + CombinedSheetPileAdditionalData_ToString(W.CombinedSheetData, MyVER, DIVS)
        End If


        ' This threshold is strictly greater than 10.013, unlike the other checks.
        If MyVER > 10.013 Then
            e = e + ToleranceLimitsToString(Wi.CIRC_TOL, DIVS, MyVER)
        End If

        ' The settings object is created even when the version is too old for it to be written.
        If W.Lag_Settings Is Nothing Then W.Lag_Settings = New LaggingAnalysisSettings()
        If MyVER >= 10.1 Then
            e = e + W.Lag_Settings.ToString(DIVS)
        End If
        If MyVER >= 11.007 Then
            e = e & W.Secant_EmptyPile_Different & DIVS & W.Secant_EmptyPile_Size & vbCrLf
        End If
        If MyVER >= 11.07 Then
            e = e & W.UnreinforcedConcMatIndex & vbCrLf
        End If
        If MyVER >= 12.04 Then
            e = e & W.Secant_MultipleEmptyPiles & DIVS & W.Secant_NemptyPiles & vbCrLf
        End If
        If MyVER >= 12.06 Then
            e = e & Wi.OptUseDifferentActiveDelta & DIVS & Wi.DFR_A & DIVS & Wi.DFR_AP & vbCrLf
        End If
        If MyVER >= 12.3 Then
            e = e & W.CutWallFace & vbCrLf
        End If
        If MyVER >= 12.58 Then
            If MyVER >= 12.58 Then
                e = e & W.Lag_SteelFy & DIVS & W.Lag_SteelT & vbCrLf
            End If
        End If
        If MyVER >= 12.73 Then
            If W.MyBoxSheet Is Nothing Then W.MyBoxSheet = New BoxSheetPile
            e = e + W.MyBoxSheet.ToString(DIVS, MyVER)
        End If
        If MyVER >= 12.74 Then
            e = e & W.TimberMatIndex & vbCrLf
        End If
        If MyVER >= 12.88 Then
            e = e & W.ID & vbCrLf
        End If
        If MyVER >= 17.01 Then
            e = e & W.HasReinforcedSecondaryPile & vbCrLf
            ' A missing secondary pile is created as a new section, and an empty name is given a
            ' default so the slab writer gets a name.
            If W.SecondaryPile Is Nothing Then W.SecondaryPile = New ConcreteSection(0)
            If W.SecondaryPile.Name = "" Then W.SecondaryPile.Name = "Secondary pile"
            SlabToString(e, W.SecondaryPile, DIVS, MyVER)
        End If
        If MyVER >= 17.02 Then
            e = e & Wi.BaseDeltaPercent & vbCrLf
        End If
        If MyVER >= 17.09 Then
            e = e & Wi.WallIsInclined & DIVS
            e = e & Wi.BetaWall & vbCrLf
        End If

        If MyVER >= 17.16 Then
            ' In VB, Nothing compares equal to "", so both become a space and the tag line is
            ' never blank.
            If W.Tag = "" Then W.Tag = " "
            e = e + W.Tag + vbCrLf
        End If
        If MyVER >= 20.04 Then
            e = e & W.UseGFRP & DIVS & W.GFRPmatIndex & vbCrLf
        End If

    End Sub




End Module
