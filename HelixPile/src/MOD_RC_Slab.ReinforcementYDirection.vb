' Builds the Y-direction reinforcement bars of a reinforced-concrete slab as 3D polylines and
' appends them to the shared Slab_Reinf array, choosing the bar layout by the value of Y_Edges (4,
' 5, 6 or 7). For every handled layout the main bars are spread across the slab width Lx at a step
' derived from Sections(0), and their Z levels come from the section depth h and the offset Dy.
' Layouts 4, 5 and 6 alternate straight bars with bent bars, and may then append short extra bars
' sized from Sections(2) and/or Sections(1). The array grows block by block: nFull_prev and nFull
' are passed by reference and always bracket the block being filled. Each bar's X is taken from an
' earlier bar, so the loops have to run in the order written.
Partial Module MOD_RC_Slab
    Partial Public Class Slab_RC
        ''' <summary>
        ''' The counts n4, n5 and n6 are written back to the caller. nFull_prev and nFull are ByRef
        ''' and end up bracketing the last block added. S_edgeX is reset to 0 in every handled case
        ''' and serves as the left edge for the first bar of each block. Lx and Ly are used as
        ''' given, while section values (h, Dy, S_x) are multiplied by MyI.ConvDX, so the two are
        ''' expected to end up in the same length unit.
        ''' </summary>
        Public Sub Pass_to_slabReinf_Y_dir(ByRef n4 As Integer, ByRef n5 As Integer, ByRef n6 As Integer, ByRef nFull As Integer, ByRef nFull_prev As Integer, ByRef S_edgeX As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim i As Integer
            Dim b As Double

            ' d0 is the width taken off Lx before it is divided into spacings, and cover is the X
            ' offset of the first bar of every block from S_edgeX. Both default to 0.06 and 0.03.
            Dim d0 As Double = 6.0 / 100.0
            Dim cover As Double = 3.0 / 100.0
            ' When UnitSystem is 1 both constants are replaced by the literal values below. No
            ' other unit system changes them.
            If MyI.UnitSystem = 1 Then
                d0 = 0.16667
                cover = 0.08333
            End If

            ' Only the values 4, 7, 5 and 6 are handled. For any other value no bars are created
            ' and all ByRef outputs keep the values they came in with.
            Select Case Y_Edges
                Case 4
                    'Grupo 1------------------------------------------------------------------------
                    If Sections(0).S_x(0) > 0 Then
                        ' Int floors the quotient, giving the number of spacings that fit.
                        ' Example: Lx = 6.0, d0 = 0.06, S_x = 0.2, ConvDX = 1 gives 5.94 / 0.2 =
                        ' 29.7, so n4 = 29.
                        n4 = Int((Lx - d0) / (Sections(0).S_x(0) * MyI.ConvDX))
                        ' b is the actual step, stretched so that n4 steps exactly fill Lx − d0.
                        ' In the example above, b = 5.94 / 29 ≈ 0.2048. If S_x(0) is not positive
                        ' this block is skipped: b stays 0 and n4 keeps the caller's value.
                        b = (Lx - d0) / n4
                    End If
                    'число арматуреных слоев в плите в виде таблицы
                    Call Define_Slab_reinforcement_table_length(n4, nFull, nFull_prev) 'number of reinforcement layers in slab

                    ' Every bar in the block gets its direction flag, main (not extra) status and
                    ' the diameter Sections(0).Ry(0) before any geometry is assigned. The geometry
                    ' loops therefore only add points and lengths.
                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                    Next
                    ' Main bars start from X = 0 plus cover. Extra-bar blocks later reuse this
                    ' same S_edgeX, so they also start at the left edge.
                    S_edgeX = 0
                    ' Bars at odd offsets (nFull_prev + 1, +3, …) are straight two-point bars
                    ' running the full Ly. When the block has an odd count, the last bar is one of
                    ' these.
                    For i = nFull_prev + 1 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).L3 = Ly
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Ly
                        ' Both ends sit at the upper level (h − Dy)·ConvDX, the same level used
                        ' for the top runs of the bent bars below.
                        Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        ' Only the first bar of the block is placed from the edge. Every later
                        ' straight bar is placed relative to the straight bar two entries earlier,
                        ' which this same loop has already set.
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).X = S_edgeX + cover
                            Slab_Reinf(i).Points(1).X = S_edgeX + cover
                        Else
                            ' Straight and bent bars alternate at step b, so consecutive straight
                            ' bars are 2·b apart. Example: with b = 0.2048 and cover 0.03, X runs
                            ' 0.03, 0.4396, 0.8492, …
                            Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 2).Points(0).X + 2 * b
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        End If
                        ' Distanse records the spacing between bars of the same kind, which is
                        ' twice the section spacing because the two kinds alternate.
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 2 'doubled y-reinforcement
                    Next

                    ' Bars at even offsets are six-point bent bars. This loop reads Slab_Reinf(i −
                    ' 1).Points(0).X, so it must run after the straight-bar loop has set those
                    ' positions.
                    For i = nFull_prev + 2 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D
                        Slab_Reinf(i).Is_Inclined = True
                        ' The two flat bottom runs at each end each take a fifth of Ly. Example:
                        ' Ly = 5 gives L1 = L5 = 1.
                        Slab_Reinf(i).L1 = 0.2 * Ly
                        Slab_Reinf(i).L5 = 0.2 * Ly
                        ' L2 and L4 are the horizontal runs of the two sloped legs, both computed
                        ' as (h − 2·(h − Dy))·ConvDX. Example: h = 0.3, Dy = 0.25, ConvDX = 1
                        ' gives 0.2.
                        Slab_Reinf(i).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                        Slab_Reinf(i).L4 = Slab_Reinf(i).L2
                        ' L3 takes up whatever span remains, so that L1 + L2 + L3 + L4 + L5 always
                        ' equals Ly. Example: 5 − 2·1 − 2·0.2 = 2.6.
                        Slab_Reinf(i).L3 = Ly - 2 * Slab_Reinf(i).L1 - 2 * Slab_Reinf(i).L2
                        ' Dividing by cos(π/4) turns each horizontal leg run into the length of a
                        ' 45° slope, i.e. run·√2. Example: 1 + 2.6 + 1 + 2·0.2·1.4142 ≈ 5.166.
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L4 / Math.Cos(Math.PI / 4)
                        ' The Y stations are cumulative sums of the segment runs. In the example
                        ' they are 0, 1, 1.2, 3.8, 4.0 and 5.0, so the last point lands exactly on
                        ' Ly.
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        ' The profile runs low (Dy·ConvDX) over the end runs and high ((h −
                        ' Dy)·ConvDX) over the middle run, rising and falling across the two
                        ' sloped legs.
                        Slab_Reinf(i).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(4).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = Sections(0).Dy * MyI.ConvDX
                        ' Each bent bar sits b to the right of the straight bar just before it,
                        ' which interleaves the two kinds at a uniform step b.
                        Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).Points(0).X
                        ' Same doubled spacing as the straight bars, since bent bars also
                        ' alternate with straight ones.
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 3 'doubled y-reinforcement
                    Next
                    'Grupo 2------------------------------------------------------------------------
                    If Sections(2).S_add(0) > 0 Then
                        ' The spacing count is computed the same way as n4, but with the
                        ' Sections(2) spacing.
                        n5 = Int((Lx - d0) / (Sections(2).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n5
                        nFull_prev = nFull
                        ' n5 spacings hold n5 + 1 bars, one at each end of the span. Example:
                        ' nFull = 40 and n5 = 29 make this block indices 41 to 70.
                        nFull = nFull + n5 + 1
                        'число арматуреных слоев в плите в виде таблицы
                        ReDim Preserve Slab_Reinf(nFull)
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                            ' Marked as extra so these bars can be told apart from the main bars.
                            ' The diameter still comes from Sections(0).
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                        Next

                        ' Each extra bar is a four-point hooked bar: a low run from Y = 0, a 45°
                        ' rise, then a short high run.
                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L1 = 0.2 * Ly
                            Slab_Reinf(i).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                            ' The top run is the fixed literal 0.25. It is not scaled by ConvDX or
                            ' by Ly.
                            Slab_Reinf(i).L3 = 0.25
                            ' Example with Ly = 5, L2 = 0.2: L = 1 + 0.2·1.4142 + 0.25 ≈ 1.533,
                            ' and the Y stations are 0, 1, 1.2 and 1.45.
                            Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Y = 0
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).L1
                            Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                            Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            ' The first extra bar restarts at the left edge plus cover. Each later
                            ' one is b to the right of the bar before it in this block.
                            If i = nFull_prev + 1 Then
                                Slab_Reinf(i).Points(0).X = S_edgeX + cover
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            Else
                                Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            End If
                            ' Extra bars do not alternate with anything, so Distanse is the single
                            ' Sections(2) spacing.
                            Slab_Reinf(i).Distanse = Sections(2).S_x(0)
                            ' Group 5 marks the hooked extra bars anchored at the Y = 0 end.
                            Slab_Reinf(i).Group = 5
                        Next
                    End If

                    'Grupo 3------------------------------------------------------------------------
                    If Sections(1).S_add(0) > 0 Then
                        n6 = Int((Lx - d0) / (Sections(1).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n6
                        nFull_prev = nFull
                        ' The array again grows by n6 + 1 bars past the previous nFull. After
                        ' this, nFull_prev marks the start of this block.
                        nFull = nFull + n6 + 1
                        'число арматуреных слоев в плите в виде таблицы
                        ReDim Preserve Slab_Reinf(nFull)
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                        Next

                        ' These bars mirror the Group 2 ones toward the Y = Ly end. They are
                        ' described by the L3, L4 and L5 runs, and L1 and L2 are left unset.
                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L5 = 0.2 * Ly
                            Slab_Reinf(i).L4 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                            ' L3 here is not a fixed hook. It is Ly − 2·L4 − 2·L5. Example: Ly =
                            ' 5, L4 = 0.2, L5 = 1 gives 2.6.
                            Slab_Reinf(i).L3 = Ly - 2 * Slab_Reinf(i).L4 - 2 * Slab_Reinf(i).L5
                            ' Example: L = 2.6 + 0.2·1.4142 + 1 ≈ 3.883.
                            Slab_Reinf(i).L = Slab_Reinf(i).L3 + Slab_Reinf(i).L4 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L5
                            ' The stations are measured back from Ly. In the example they are 1.2,
                            ' 3.8, 4.0 and 5.0, so the bar covers Y 1.2 to 5 and ends exactly at
                            ' Ly.
                            Slab_Reinf(i).Points(0).Y = Ly - Slab_Reinf(i).L5 - Slab_Reinf(i).L4 - Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(1).Y = Ly - Slab_Reinf(i).L5 - Slab_Reinf(i).L4
                            Slab_Reinf(i).Points(2).Y = Ly - Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(3).Y = Ly
                            ' Z runs high over L3 and drops across the sloped leg to the low level
                            ' for the final L5 run, the reverse of Group 2.
                            Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = Sections(0).Dy * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                ' X placement follows the same rule as Group 2: the edge plus
                                ' cover, then step b.
                                Slab_Reinf(i).Points(0).X = S_edgeX + cover
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            Else
                                Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            End If
                            Slab_Reinf(i).Distanse = Sections(1).S_x(0)
                            ' Group 4 marks the extra bars anchored at the Y = Ly end.
                            Slab_Reinf(i).Group = 4
                        Next
                    End If
                ' Layout 7 uses straight main bars only, with no bent bars and no extra blocks.
                Case 7
                    'Grupo 1------------------------------------------------------------------------
                    If Sections(0).S_x(0) > 0 Then
                        n4 = Int((Lx - d0) / (Sections(0).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n4
                    End If
                    'число арматуреных слоев в плите в виде таблицы
                    Call Define_Slab_reinforcement_table_length(n4, nFull, nFull_prev) 'number of reinforcement layers in slab

                    ' Same initialisation as the other layouts: direction, main status and the
                    ' Sections(0) diameter for each new entry.
                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                    Next
                    S_edgeX = 0
                    ' Every entry in the block is a straight two-point bar (no Step 2), so no
                    ' entry is left without points.
                    For i = nFull_prev + 1 To nFull
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).L3 = Ly
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Ly
                        Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).X = S_edgeX + cover
                            Slab_Reinf(i).Points(1).X = S_edgeX + cover
                        Else
                            ' Consecutive bars are one step b apart, relying on the previous
                            ' iteration having placed bar i − 1.
                            Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        End If
                        ' Because no bar kinds alternate here, Distanse is the plain Sections(0)
                        ' spacing, not twice it.
                        Slab_Reinf(i).Distanse = Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 2
                    Next
                ' Layout 5 alternates straight and bent main bars, and only the Sections(1) extra
                ' block can follow.
                Case 5
                    'Grupo 1------------------------------------------------------------------------
                    If Sections(0).S_x(0) > 0 Then
                        n4 = Int((Lx - d0) / (Sections(0).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n4
                    End If
                    'число арматуреных слоев в плите в виде таблицы
                    Call Define_Slab_reinforcement_table_length(n4, nFull, nFull_prev) 'number of reinforcement layers in slab

                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                    Next
                    S_edgeX = 0
                    ' The straight bars are identical to layout 4: odd offsets, upper level, 2·b
                    ' apart.
                    For i = nFull_prev + 1 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).L3 = Ly
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Ly
                        Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).X = S_edgeX + cover
                            Slab_Reinf(i).Points(1).X = S_edgeX + cover
                        Else
                            Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 2).Points(0).X + 2 * b
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        End If
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 2 'doubled y-reinforcement
                    Next

                    ' Bent bars here have a single sloped leg, near the Y = Ly end.
                    For i = nFull_prev + 2 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D
                        Slab_Reinf(i).Is_Inclined = True
                        ' With L1 and L2 both 0, Points 0, 1 and 2 coincide at Y = 0, and the
                        ' six-point layout is kept anyway.
                        Slab_Reinf(i).L1 = 0
                        Slab_Reinf(i).L5 = 0.2 * Ly
                        Slab_Reinf(i).L2 = 0
                        Slab_Reinf(i).L4 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                        ' L3 absorbs the span minus the one leg and the end run. Example: Ly = 5,
                        ' L4 = 0.2, L5 = 1 gives L3 = 3.8 and Y stations 0, 0, 0, 3.8, 4.0, 5.0.
                        Slab_Reinf(i).L3 = Ly - Slab_Reinf(i).L4 - Slab_Reinf(i).L5
                        ' The general length formula still applies. The zero L1 and L2 terms drop
                        ' out, leaving 3.8 + 1 + 0.2·1.4142 ≈ 5.083.
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L4 / Math.Cos(Math.PI / 4)
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        ' The bar stays at the upper level from Y = 0 through Points 0 to 3, then
                        ' drops to the lower level for the last run.
                        Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(4).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = Sections(0).Dy * MyI.ConvDX
                        ' As in layout 4, each bent bar is b to the right of the preceding
                        ' straight bar.
                        Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 3 'doubled y-reinforcement
                    Next

                    'Grupo 3------------------------------------------------------------------------
                    If Sections(1).S_add(0) > 0 Then
                        n6 = Int((Lx - d0) / (Sections(1).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n6
                        nFull_prev = nFull
                        nFull = nFull + n6 + 1
                        'число арматуреных слоев в плите в виде таблицы
                        ReDim Preserve Slab_Reinf(nFull)
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                        Next

                        ' The geometry repeats the layout 4 Group 3 bars: a high run, then a 45°
                        ' drop, then a low run ending at Ly.
                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L5 = 0.2 * Ly
                            Slab_Reinf(i).L4 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                            Slab_Reinf(i).L3 = Ly - 2 * Slab_Reinf(i).L4 - 2 * Slab_Reinf(i).L5
                            Slab_Reinf(i).L = Slab_Reinf(i).L3 + Slab_Reinf(i).L4 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(0).Y = Ly - Slab_Reinf(i).L5 - Slab_Reinf(i).L4 - Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(1).Y = Ly - Slab_Reinf(i).L5 - Slab_Reinf(i).L4
                            Slab_Reinf(i).Points(2).Y = Ly - Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(3).Y = Ly
                            Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = Sections(0).Dy * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                Slab_Reinf(i).Points(0).X = S_edgeX + cover
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            Else
                                Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            End If
                            Slab_Reinf(i).Distanse = Sections(1).S_x(0)
                            ' Group 4 again marks extra bars anchored at the Y = Ly end.
                            Slab_Reinf(i).Group = 4
                        Next
                    End If

                ' Layout 6 is the mirror of layout 5. Its bent bars have their sloped leg near Y =
                ' 0, and only the Sections(2) extra block can follow.
                Case 6
                    'Grupo 1------------------------------------------------------------------------
                    If Sections(0).S_x(0) > 0 Then
                        n4 = Int((Lx - d0) / (Sections(0).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n4
                    End If
                    'число арматуреных слоев в плите в виде таблицы
                    Call Define_Slab_reinforcement_table_length(n4, nFull, nFull_prev) 'number of reinforcement layers in slab

                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                    Next
                    S_edgeX = 0
                    ' Straight bars repeat layouts 4 and 5: odd offsets, full Ly, 2·b apart.
                    For i = nFull_prev + 1 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).L3 = Ly
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Ly
                        Slab_Reinf(i).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).X = S_edgeX + cover
                            Slab_Reinf(i).Points(1).X = S_edgeX + cover
                        Else
                            Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 2).Points(0).X + 2 * b
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        End If
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 2 'doubled y-reinforcement
                    Next

                    ' Even offsets again hold the bent bars, placed after the straight-bar loop
                    ' because of the i − 1 reference.
                    For i = nFull_prev + 2 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D
                        Slab_Reinf(i).Is_Inclined = True
                        ' Only the Y = 0 end has a low run and a slope. L4 and L5 are 0, so Points
                        ' 3, 4 and 5 coincide at Ly.
                        Slab_Reinf(i).L1 = 0.2 * Ly
                        Slab_Reinf(i).L5 = 0
                        Slab_Reinf(i).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                        Slab_Reinf(i).L4 = 0
                        ' Example: Ly = 5, L1 = 1, L2 = 0.2 gives L3 = 3.8, with Y stations 0, 1,
                        ' 1.2, 5, 5, 5 and L = 1 + 3.8 + 0.2·1.4142 ≈ 5.083.
                        Slab_Reinf(i).L3 = Ly - Slab_Reinf(i).L1 - Slab_Reinf(i).L2
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L4 / Math.Cos(Math.PI / 4)
                        Slab_Reinf(i).Points(0).Y = 0
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        ' The bar starts low over L1, rises across the slope, and stays at the
                        ' upper level for the rest of the span.
                        Slab_Reinf(i).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(4).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                        Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).Points(0).X
                        Slab_Reinf(i).Distanse = 2 * Sections(0).S_x(0)
                        Slab_Reinf(i).Group = 3 'doubled y-reinforcement
                    Next
                    'Grupo 2------------------------------------------------------------------------
                    If Sections(2).S_add(0) > 0 Then
                        n5 = Int((Lx - d0) / (Sections(2).S_x(0) * MyI.ConvDX))
                        b = (Lx - d0) / n5
                        nFull_prev = nFull
                        nFull = nFull + n5 + 1
                        'число арматуреных слоев в плите в виде таблицы
                        ReDim Preserve Slab_Reinf(nFull)
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = False 'Direction of Y-reinforcement
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Sections(0).Ry(0) 'reinforcement diameter
                        Next

                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L1 = 0.2 * Ly
                            Slab_Reinf(i).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                            ' Same fixed 0.25 top run as in layout 4, independent of Ly and
                            ' ConvDX.
                            Slab_Reinf(i).L3 = 0.25
                            Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Y = 0
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).L1
                            Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                            Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = Sections(0).Dy * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                            ' As elsewhere, the first extra bar restarts at S_edgeX + cover, and
                            ' each later bar is b further along.
                            If i = nFull_prev + 1 Then
                                Slab_Reinf(i).Points(0).X = S_edgeX + cover
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            Else
                                Slab_Reinf(i).Points(0).X = Slab_Reinf(i - 1).Points(0).X + b
                                Slab_Reinf(i).Points(1).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(2).X = Slab_Reinf(i).Points(0).X
                                Slab_Reinf(i).Points(3).X = Slab_Reinf(i).Points(0).X
                            End If
                            Slab_Reinf(i).Distanse = Sections(2).S_x(0)
                            ' Group 5 marks the hooked extra bars at the Y = 0 end. After this
                            ' block, nFull is the index of the last bar built.
                            Slab_Reinf(i).Group = 5
                        Next
                    End If
            End Select

        End Sub

    End Class

End Module
