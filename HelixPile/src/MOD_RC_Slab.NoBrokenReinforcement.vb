' Builds bar records for a slab spanning Lx by Ly and appends them to the shared Slab_Reinf array,
' with one routine per direction and bar family. Each routine reads spacings, bars and depths from
' Sections and the conversion factor from ProjectInformation. It then derives a bar count, grows
' Slab_Reinf, and fills each new entry's endpoints, lengths, spacing and Group code. The ByRef
' counters nFull and nFull_prev act as a cursor: every block is written from nFull_prev+1 to
' nFull, and each routine leaves them around the last block it added, so chained calls must pass
' the same variables. The NoBrokenReinforcement routines also read X_Edges or Y_Edges to choose
' whether straight bars alternate with bent split bars and whether short extra bars are added at
' either end.
Partial Module MOD_RC_Slab

    Partial Public Class Slab_RC

        ''' <summary>
        ''' Appends one layer of straight secondary bars that run the full Lx span and are stacked
        ''' along Y at the Sections(0).S_y(0) pitch. Each bar is tagged Group 0, not main and not
        ''' extra.
        ''' </summary>
        Public Sub Pass_secondary_SlabReinf_Xdir(ByRef nFull As Double, ByRef nFull_prev As Double, ByRef S_EdgeY As Double, ByRef MyI As ProjectInformation)
            Dim j As Integer
            Dim n1, n2, n3 As Integer
            ' UnitSystem 1 switches to the larger cover value. The cover only offsets the first
            ' bar from the Y edge.
            Dim cover As Double = 0.05
            If MyI.UnitSystem = 1 Then cover = 0.16667

            ' When the spacing is zero or negative the division is skipped, n1 keeps its default
            ' of 0, and the block still gets exactly one bar.
            If Sections(0).S_y(0) > 0 Then

                ' Worked example with Ly = 6, S_y = 0.25 and ConvDX = 1: n1 = Int(24) = 24, so 25
                ' bars are added.
                n1 = Int(Ly / (Sections(0).S_y(0) * MyI.ConvDX)) - 0
            End If
''''''''''''''''define length of reinforcement table
            nFull_prev = nFull
            ' The block holds n1 + 1 bars because both the first and the last gap end get a bar.
            nFull = nFull + n1 + 1

            ' Preserve keeps every bar written by earlier calls; only the new tail from
            ' nFull_prev+1 is created here.
            ReDim Preserve Slab_Reinf(nFull)
            For j = nFull_prev + 1 To nFull
                Slab_Reinf(j) = New Slab_Reinforcement
                Slab_Reinf(j).Is_X_direction = True
                Slab_Reinf(j).Is_Extra = False
                Slab_Reinf(j).Is_main = False
                Slab_Reinf(j).R = Sections(0).Rx(0)
            Next
            ' The edge offset is reset to zero, so the first bar sits exactly at cover. The ByRef
            ' value handed back to the caller is zero.
            S_EdgeY = 0
            For j = nFull_prev + 1 To nFull
                ReDim Slab_Reinf(j).Points(1)
                Slab_Reinf(j).Points(0) = New Node3D
                Slab_Reinf(j).Points(1) = New Node3D

                Slab_Reinf(j).L3 = Lx
                Slab_Reinf(j).L = Slab_Reinf(j).L3
                Slab_Reinf(j).Is_Inclined = False

                Slab_Reinf(j).Points(0).X = 0
                Slab_Reinf(j).Points(1).X = Lx

                ' Every bar in this layer lies on one plane at depth h - Dx measured from the
                ' bottom face.
                Slab_Reinf(j).Points(0).Z = Sections(0).h - Sections(0).Dx
                Slab_Reinf(j).Points(1).Z = Sections(0).h - Sections(0).Dx

                ' The first bar of the block is anchored at the edge. Each later bar is placed one
                ' converted pitch beyond the bar before it, so with the example above Y runs
                ' cover, cover+0.25, … up to cover+6.0.
                If j = nFull_prev + 1 Then
                    Slab_Reinf(j).Points(0).Y = S_EdgeY + cover
                    Slab_Reinf(j).Points(1).Y = S_EdgeY + cover
                Else
                    Slab_Reinf(j).Points(0).Y = Slab_Reinf(j - 1).Points(0).Y + Sections(0).S_y(0) * MyI.ConvDX
                    Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y
                End If
                ' Distanse stores the spacing in section units, before ConvDX is applied.
                Slab_Reinf(j).Distanse = Sections(0).S_y(0)
                Slab_Reinf(j).Group = 0
            Next
        End Sub
        ''' <summary>
        ''' This is the Y-direction twin of the routine above. It places full-length Ly bars stacked
        ''' along X at the S_x(0) pitch with bar Ry(0), at depth h - Dy, tagged Group 2.
        ''' </summary>
        Public Sub Pass_secondary_SlabReinf_Ydir(ByRef nFull As Double, ByRef nFull_prev As Double, ByRef S_Edgex As Double, ByRef MyI As ProjectInformation)
            Dim j As Integer
            Dim n1, n2, n3 As Integer
            Dim cover As Double = 0.05
            If MyI.UnitSystem = 1 Then cover = 0.16667
            ' As in the X routine, a zero or negative S_x(0) leaves n1 at 0, so a single bar is
            ' emitted.
            If Sections(0).S_x(0) > 0 Then

                n1 = Int(Lx / (Sections(0).S_x(0) * MyI.ConvDX)) - 0
            End If
''''''''''''''''define length of reinforcement table
            nFull_prev = nFull
            ' Indices nFull_prev+1 to nFull become this routine's block; nFull_prev is left at the
            ' old end of the array for the caller.
            nFull = nFull + n1 + 1

            ReDim Preserve Slab_Reinf(nFull)
            For j = nFull_prev + 1 To nFull
                Slab_Reinf(j) = New Slab_Reinforcement
                Slab_Reinf(j).Is_X_direction = False
                Slab_Reinf(j).Is_main = False
                Slab_Reinf(j).Is_Extra = False
                Slab_Reinf(j).R = Sections(0).Ry(0)
            Next
            ' The first bar therefore starts at X = cover.
            S_Edgex = 0
            For j = nFull_prev + 1 To nFull
                ReDim Slab_Reinf(j).Points(1)
                Slab_Reinf(j).Points(0) = New Node3D
                Slab_Reinf(j).Points(1) = New Node3D

                Slab_Reinf(j).Is_Inclined = False
                Slab_Reinf(j).L3 = Ly
                Slab_Reinf(j).L = Slab_Reinf(j).L3

                Slab_Reinf(j).Points(0).Y = 0
                Slab_Reinf(j).Points(1).Y = Ly

                Slab_Reinf(j).Points(0).Z = Sections(0).h - Sections(0).Dy
                Slab_Reinf(j).Points(1).Z = Sections(0).h - Sections(0).Dy

                ' Each later X is the previous X plus S_x(0) × ConvDX, which gives a uniform grid
                ' from the first bar.
                If j = nFull_prev + 1 Then
                    Slab_Reinf(j).Points(0).X = S_Edgex + cover
                    Slab_Reinf(j).Points(1).X = S_Edgex + cover
                Else
                    Slab_Reinf(j).Points(0).X = Slab_Reinf(j - 1).Points(0).X + Sections(0).S_x(0) * MyI.ConvDX
                    Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X
                End If
                Slab_Reinf(j).Distanse = Sections(0).S_x(0)
                ' Group 2 marks Y-direction distribution bars, the same code the Y
                ' NoBrokenReinforcement routine gives its straight bars.
                Slab_Reinf(j).Group = 2
            Next
        End Sub

        ''' <summary>
        ''' Appends the X-direction bars: straight full-length bars, optionally alternating with
        ''' bent split bars, then optional extra end bars (add_split at X = 0, add_bot at X = Lx).
        ''' n1, n2 and n3 return the gap counts of the main, add_split and add_bot blocks, and
        ''' S_edgeY returns half the leftover width.
        ''' </summary>
        Public Sub Pass_to_slabReinf_X_dir_NoBrokenReinforcement(ByRef n1 As Integer, ByRef n2 As Integer, ByRef n3 As Integer, ByRef nFull As Integer, ByRef nFull_prev As Integer, ByRef S_edgeY As Double, ByRef MyI As ProjectInformation)
            Dim spacing As Double
            ' cover trims the width used for counting and spacing. cover2 is the Y offset of the
            ' first bar. Both take larger values when UnitSystem is 1.
            Dim cover As Double = 0.06
            ''''''steel cover for small splitting reinforcement
            Dim cover2 As Double = 0.03
            If MyI.UnitSystem = 1 Then cover = 0.16667
            If MyI.UnitSystem = 1 Then cover2 = 0.08333


            Dim split As Boolean
            Dim add_split As Boolean
            Dim add_bot As Boolean
            ' X_Edges 0 enables all three families, 1 enables split plus the X = 0 extras, 2
            ' enables split plus the X = Lx extras, and 3 enables none of them. Any other value
            ' leaves all three flags False.
            Select Case X_Edges
                Case 0
                    split = True
                    add_split = True
                    add_bot = True
                Case 3
                    split = False
                Case 1
                    split = True
                    add_split = True
                Case 2
                    split = True
                    add_bot = True
            End Select

            ' With splitting, straight bars occupy every second slot at twice the pitch, and the
            ' slots between them are filled by bent bars.
            Dim s_reduction As Double = 2.0#
            Dim min_split_reduction As Integer = 2
            If split Then
                ' Splitting is dropped when the pitch exceeds half of S_MaxPermitted, because
                ' doubling it would pass that limit. For example, S_y = 0.25 needs S_MaxPermitted
                ' of at least 0.5.
                If Sections(0).S_y(0) > 0.5 * Sections(0).S_MaxPermitted Then split = False
                ''''''''''split reinforcement equals to double of main reinforcement
            End If
            ' Without splitting, the straight bars fill every slot at the plain pitch.
            If split = False Then
                s_reduction = 1.0#
                min_split_reduction = 1
            End If

            If Sections(0).S_y(0) > 0 Then


                ' Worked example with Ly = 5.06, cover = 0.06, S_y = 0.25 and ConvDX = 1: n1 =
                ' Int(5/0.25) = 20, and spacing = 5/20 = 0.25. Spacing is never smaller than the
                ' converted pitch because Int rounds the count down.
                n1 = Int((Ly - cover) / (Sections(0).S_y(0) * MyI.ConvDX))
                spacing = ((Ly - cover)) / n1
            End If
            ' The loops that follow fill indices nFull_prev+1 to nFull as this call leaves them.
            Define_Slab_reinforcement_table_length(n1, nFull, nFull_prev)

            For j = nFull_prev + 1 To nFull
                Slab_Reinf(j) = New Slab_Reinforcement
                Slab_Reinf(j).Is_X_direction = True
                Slab_Reinf(j).Is_Extra = False
                Slab_Reinf(j).R = Sections(0).Rx(0)
            Next

            ' This is half the width that the whole pitches leave unused; in the example it is
            ' (5.06 - 20×0.25)/2 = 0.03. Only the extra-bar blocks below start from this offset.
            S_edgeY = (Ly - (n1) * (Sections(0).S_y(0) * MyI.ConvDX)) / 2
            ' With min_split_reduction = 2, only the odd slots of the block are written here. The
            ' even slots keep an object with no Points until the split loop fills them.
            For j = nFull_prev + 1 To nFull Step min_split_reduction

                ReDim Slab_Reinf(j).Points(1)

                Slab_Reinf(j).Points(0) = New Node3D
                Slab_Reinf(j).Points(1) = New Node3D

                Slab_Reinf(j).L3 = Lx
                Slab_Reinf(j).L = Slab_Reinf(j).L3
                Slab_Reinf(j).Is_Inclined = False

                Slab_Reinf(j).Points(0).X = 0
                Slab_Reinf(j).Points(1).X = Lx


                ' Straight bars sit at depth h - Dx, scaled by the conversion factor.
                Slab_Reinf(j).Points(0).Z = (Sections(0).h - Sections(0).Dx) * GeneralInfo().ConvDX
                Slab_Reinf(j).Points(1).Z = (Sections(0).h - Sections(0).Dx) * GeneralInfo().ConvDX


                ' The first straight bar starts at cover2 from the Y = 0 edge, regardless of
                ' S_edgeY.
                If j = nFull_prev + 1 Then
                    Slab_Reinf(j).Points(0).Y = cover2
                    Slab_Reinf(j).Points(1).Y = cover2
                Else
                    ' Each bar steps back to the previous straight bar (j - 2 when splitting) and
                    ' adds min_split_reduction pitches. In the example the bars fall at 0.03,
                    ' 0.53, 1.03 and so on.
                    Slab_Reinf(j).Points(0).Y = Slab_Reinf(j - min_split_reduction).Points(0).Y + min_split_reduction * Sections(0).S_y(0) * GeneralInfo().ConvDX
                    Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y
                End If
                ' The recorded spacing of a straight bar is doubled when splitting, because its
                ' neighbours of the same kind are two slots away.
                Slab_Reinf(j).Distanse = s_reduction * Sections(0).S_y(0)
                Slab_Reinf(j).Group = 0
            Next

            If split Then
                ' The even slots get the bent split bars, each laid midway between its straight
                ' neighbours.
                For j = nFull_prev + 2 To nFull Step 2

                    ReDim Slab_Reinf(j).Points(1)

                    Slab_Reinf(j).Points(0) = New Node3D
                    Slab_Reinf(j).Points(1) = New Node3D
                    Slab_Reinf(j).Is_X_direction = True
                    Slab_Reinf(j).Is_Inclined = False
                    ' The two flat ends each take one fifth of the span.
                    Slab_Reinf(j).L1 = 0.2 * Lx
                    Slab_Reinf(j).L5 = 0.2 * Lx
                    ' L2 = (2·Dx - h)·ConvDX is the vertical rise of each bent leg. With h = 0.2
                    ' and Dx = 0.17 it is 0.14.
                    Slab_Reinf(j).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dx)) * MyI.ConvDX
                    Slab_Reinf(j).L4 = Slab_Reinf(j).L2
                    ' The middle flat run is whatever remains after both ends and both legs. With
                    ' Lx = 5 it is 5 - 2.0 - 0.28 = 2.72.
                    Slab_Reinf(j).L3 = (Lx - 2 * Slab_Reinf(j).L1 - 2 * (Slab_Reinf(j).L2))
                    ' Each leg rises L2 at 45°, so its bar length is L2/cos45° ≈ 1.414·L2. The
                    ' example gives 1.0 + 2.72 + 1.0 + 2×0.198 ≈ 5.116.
                    Slab_Reinf(j).L = Slab_Reinf(j).L1 + Slab_Reinf(j).L3 + Slab_Reinf(j).L5 + Slab_Reinf(j).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(j).L4 / Math.Cos(Math.PI / 4)


                    ' The stored endpoints span only the start of the first leg to the end of the
                    ' middle run, from 1.0 to 3.86 in the example.
                    Slab_Reinf(j).Points(0).X = Slab_Reinf(j).L1
                    Slab_Reinf(j).Points(1).X = Slab_Reinf(j).L1 + Slab_Reinf(j).L2 + Slab_Reinf(j).L3

                    Slab_Reinf(j).Points(0).Z = (Sections(0).h - Sections(0).Dx) * MyI.ConvDX
                    Slab_Reinf(j).Points(1).Z = (Sections(0).h - Sections(0).Dx) * MyI.ConvDX

                    ' The bar is placed one spacing above the straight bar in the slot before it,
                    ' at 0.28, 0.78 and so on in the example.
                    Slab_Reinf(j).Points(0).Y = Slab_Reinf(j - 1).Points(0).Y + spacing
                    Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y

                    ' A split bar also records twice the pitch, since split bars occupy every
                    ' second slot.
                    Slab_Reinf(j).Distanse = 2 * Sections(0).S_y(0)
                    Slab_Reinf(j).Group = 8
                Next
            End If

            ' The add_split extras are short bent bars along the X = 0 edge, spaced by
            ' Sections(3).S_add(0) and tagged as extra.
            If add_split Then
                If Sections(3).S_add(0) > 0 Then

                    ' The count is taken over the same trimmed width Ly - cover. A zero or
                    ' negative S_add(0) skips the whole block.
                    n2 = Int((Ly - cover) / (Sections(3).S_add(0) * MyI.ConvDX))
                    spacing = ((Ly - cover)) / n2

                    ' The cursor moves on, so nFull_prev now marks the start of this extra block
                    ' rather than the main block.
                    nFull_prev = nFull
                    nFull = nFull + n2 + 1
                    '''define length of reinforcement table
                    ReDim Preserve Slab_Reinf(nFull)
                    For j = nFull_prev + 1 To nFull
                        Slab_Reinf(j) = New Slab_Reinforcement
                        Slab_Reinf(j).Is_X_direction = True
                        Slab_Reinf(j).Is_Extra = True

                        Slab_Reinf(j).R = Sections(0).Rx(0)
                    Next

                    ' The straight tail is 40 bar diameters, converted and rounded to one decimal;
                    ' for D = 0.012 and ConvDX = 1 that is 0.48, rounded to 0.5.
                    Dim L_Extra_y As Double = Math.Round(Sections(3).Rx(0).D * 40 * MyI.ConvDX, 1)
                    For j = nFull_prev + 1 To nFull
                        ReDim Slab_Reinf(j).Points(1)

                        Slab_Reinf(j).Points(0) = New Node3D
                        Slab_Reinf(j).Points(1) = New Node3D

                        Slab_Reinf(j).Is_Inclined = False
                        ' The flat part near the edge and the 45° leg use the same proportions as
                        ' the split bars.
                        Slab_Reinf(j).L1 = 0.2 * Lx
                        Slab_Reinf(j).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dx)) * MyI.ConvDX
                        Slab_Reinf(j).L3 = 0.25
                        ' The length uses a fixed L3 of 0.25, while the drawn endpoint below uses
                        ' L_Extra_y, so the two need not match.
                        Slab_Reinf(j).L = Slab_Reinf(j).L1 + Slab_Reinf(j).L3 + Slab_Reinf(j).L2 / Math.Cos(Math.PI / 4)

                        Slab_Reinf(j).Points(0).X = 0
                        ' The bar runs from the X = 0 edge to the end of the flat part, leg and
                        ' tail.
                        Slab_Reinf(j).Points(1).X = Slab_Reinf(j).L1 + Slab_Reinf(j).L2 + L_Extra_y

                        ' The extras sit at depth Dx from the bottom face.
                        Slab_Reinf(j).Points(0).Z = Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(j).Points(1).Z = Slab_Reinf(j).Points(0).Z

                        If j = nFull_prev + 1 Then
                            ' The first extra starts at S_edgeY + cover2, and each later one adds
                            ' the spacing derived from n2.
                            Slab_Reinf(j).Points(0).Y = S_edgeY + cover2
                            Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y
                        Else
                            Slab_Reinf(j).Points(0).Y = Slab_Reinf(j - 1).Points(0).Y + spacing
                            Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y
                        End If
                        Slab_Reinf(j).Distanse = Sections(3).S_add(0)
                        Slab_Reinf(j).Group = 6
                    Next
                End If
            End If
            ' The add_bot extras mirror the add_split extras at the X = Lx edge, using Sections(4)
            ' data and Group 7.
            If add_bot Then
                If Sections(4).S_add(0) > 0 Then

                    n3 = Int((Ly - cover) / (Sections(4).S_add(0) * MyI.ConvDX))
                    spacing = ((Ly - cover)) / n3

                    nFull_prev = nFull
                    nFull = nFull + n3 + 1
                    '''define length of reinforcement table
                    ReDim Preserve Slab_Reinf(nFull)
                    For j = nFull_prev + 1 To nFull
                        Slab_Reinf(j) = New Slab_Reinforcement
                        Slab_Reinf(j).Is_X_direction = True
                        Slab_Reinf(j).Is_Extra = True

                        Slab_Reinf(j).R = Sections(0).Rx(0)
                    Next

                    ' This tail length follows the 40-diameter rule of the X = 0 extras, using the
                    ' Sections(4) bar.
                    Dim L_Extra_y As Double = Math.Round(Sections(4).Rx(0).D * 40 * MyI.ConvDX, 1)

                    For j = nFull_prev + 1 To nFull
                        ReDim Slab_Reinf(j).Points(1)

                        Slab_Reinf(j).Points(0) = New Node3D
                        Slab_Reinf(j).Points(1) = New Node3D

                        Slab_Reinf(j).Is_Inclined = False

                        Slab_Reinf(j).L5 = 0.2 * Lx
                        Slab_Reinf(j).L4 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dx)) * MyI.ConvDX
                        Slab_Reinf(j).L3 = 0.25
                        ' The length is the mirror of the add_split formula: fixed 0.25, plus the
                        ' 45° leg, plus the flat end L5.
                        Slab_Reinf(j).L = Slab_Reinf(j).L3 + Slab_Reinf(j).L4 / Math.Cos(Math.PI / 4) + Slab_Reinf(j).L5

                        ' The bar starts far enough inside the span to hold the flat part, leg and
                        ' tail, and it ends at the X = Lx edge.
                        Slab_Reinf(j).Points(0).X = Lx - Slab_Reinf(j).L5 - Slab_Reinf(j).L4 - L_Extra_y
                        Slab_Reinf(j).Points(1).X = Lx

                        Slab_Reinf(j).Points(0).Z = Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(j).Points(1).Z = Slab_Reinf(j).Points(0).Z

                        If j = nFull_prev + 1 Then
                            Slab_Reinf(j).Points(0).Y = S_edgeY + cover2
                            Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y
                        Else
                            Slab_Reinf(j).Points(0).Y = Slab_Reinf(j - 1).Points(0).Y + spacing
                            Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).Points(0).Y

                        End If
                        Slab_Reinf(j).Distanse = Sections(4).S_add(0)
                        Slab_Reinf(j).Group = 7
                    Next
                End If
            End If

        End Sub
        ''' <summary>
        ''' Y-direction counterpart of the X routine. It lays straight Ly bars stacked along X,
        ''' optional bent split bars (Group 9), extras at Y = 0 from Sections(2), and extras at Y =
        ''' Ly from Sections(1). The trim 0.06 and the first offset 0.03 are fixed here, not
        ''' switched by UnitSystem.
        ''' </summary>
        Public Sub Pass_to_slabReinf_Y_dir_NoBrokenReinforcement(ByRef n4 As Integer, ByRef n5 As Integer, ByRef n6 As Integer, ByRef nFull As Integer, ByRef nFull_prev As Integer, ByRef S_edgeX As Double, ByRef MyI As ProjectInformation)
            Dim split As Boolean
            Dim add_y As Boolean
            Dim add_top As Boolean
            ' Y_Edges 4 enables all three families, 5 enables split plus the Y = Ly extras, 6
            ' enables split plus the Y = 0 extras, and 7 or any other value enables none.
            Select Case Y_Edges

                Case 4
                    split = True
                    add_y = True
                    add_top = True

                Case 5
                    add_top = True
                    split = True

                Case 6
                    split = True
                    add_y = True

                Case 7
            End Select
            ' n1 here holds the even spacing (a Double), not a count. It is recomputed for each
            ' extra block.
            Dim n1 As Double
            If Sections(0).S_x(0) > 0 Then

                ' Worked example with Lx = 4.06, S_x = 0.2 and ConvDX = 1: n4 = Int(4/0.2), and n1
                ' = 4.0/n4.
                n4 = Int((Lx - 0.06) / (Sections(0).S_x(0) * MyI.ConvDX))
                n1 = ((Lx - 0.06)) / n4
            End If
            Define_Slab_reinforcement_table_length(n4, nFull, nFull_prev)

            For j = nFull_prev + 1 To nFull
                Slab_Reinf(j) = New Slab_Reinforcement
                Slab_Reinf(j).Is_X_direction = False
                Slab_Reinf(j).Is_Extra = False
                Slab_Reinf(j).R = Sections(0).Ry(0)
            Next

            ' With the edge offset at zero, every family's first bar sits at X = 0.03.
            S_edgeX = 0
            Dim s_reduction As Double = 2.0#
            Dim min_split_reduction As Integer = 2
            ' The same half-of-S_MaxPermitted limit as in the X routine decides whether splitting
            ' survives.
            If split Then
                If Sections(0).S_x(0) > 0.5 * Sections(0).S_MaxPermitted Then split = False
                ''''''''''split reinforcement equals to double of main reinforcement
            End If
            If split = False Then
                s_reduction = 1.0#
            End If
            If split = False Then
                min_split_reduction = 1
            End If
            ' When splitting, the odd slots get straight bars and the even slots wait for the
            ' split loop.
            For j = nFull_prev + 1 To nFull Step min_split_reduction

                ReDim Slab_Reinf(j).Points(1)

                Slab_Reinf(j).Points(0) = New Node3D
                Slab_Reinf(j).Points(1) = New Node3D

                Slab_Reinf(j).Is_Inclined = False
                Slab_Reinf(j).L3 = Ly
                Slab_Reinf(j).L = Slab_Reinf(j).L3

                Slab_Reinf(j).Points(0).Y = 0
                Slab_Reinf(j).Points(1).Y = Ly

                Slab_Reinf(j).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                Slab_Reinf(j).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX

                If j = nFull_prev + 1 Then
                    ' The first straight bar starts at 0.03; it is offset from the edge only by
                    ' this constant.
                    Slab_Reinf(j).Points(0).X = S_edgeX + 0.03
                    Slab_Reinf(j).Points(1).X = S_edgeX + 0.03
                Else
                    ' Each later bar steps back over the skipped slot and adds s_reduction
                    ' pitches, so it lands at twice the pitch when splitting.
                    Slab_Reinf(j).Points(0).X = Slab_Reinf(j - min_split_reduction).Points(0).X + s_reduction * Sections(0).S_x(0) * MyI.ConvDX
                    Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X
                End If
                Slab_Reinf(j).Distanse = s_reduction * Sections(0).S_x(0)
                Slab_Reinf(j).Group = 2
            Next

            ' The even slots receive bent bars whose geometry mirrors the X-direction split bars,
            ' using Ly and Dy.
            If split Then
                For j = nFull_prev + 2 To nFull Step 2

                    ReDim Slab_Reinf(j).Points(1)

                    Slab_Reinf(j).Points(0) = New Node3D
                    Slab_Reinf(j).Points(1) = New Node3D
                    Slab_Reinf(j).Is_X_direction = False
                    Slab_Reinf(j).Is_Inclined = False
                    Slab_Reinf(j).L1 = 0.2 * Ly
                    Slab_Reinf(j).L5 = 0.2 * Ly
                    ' L2 = (2·Dy - h)·ConvDX is the rise of each 45° leg.
                    Slab_Reinf(j).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                    Slab_Reinf(j).L4 = Slab_Reinf(j).L2
                    Slab_Reinf(j).L3 = (Ly - 2 * Slab_Reinf(j).L1 - 2 * (Slab_Reinf(j).L2))
                    Slab_Reinf(j).L = Slab_Reinf(j).L1 + Slab_Reinf(j).L3 + Slab_Reinf(j).L5 + Slab_Reinf(j).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(j).L4 / Math.Cos(Math.PI / 4)

                    ' Unlike the X split bar, the stored Y endpoints run from the end of the first
                    ' leg to the end of the second leg.
                    Slab_Reinf(j).Points(0).Y = Slab_Reinf(j).L1 + Slab_Reinf(j).L2
                    Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).L1 + Slab_Reinf(j).L2 + Slab_Reinf(j).L3 + Slab_Reinf(j).L4

                    Slab_Reinf(j).Points(0).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX
                    Slab_Reinf(j).Points(1).Z = (Sections(0).h - Sections(0).Dy) * MyI.ConvDX

                    ' The bar is placed one even spacing n1 beyond the straight bar in the
                    ' preceding slot.
                    Slab_Reinf(j).Points(0).X = Slab_Reinf(j - 1).Points(0).X + n1
                    Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X
                    Slab_Reinf(j).Distanse = 2 * Sections(0).S_x(0)
                    Slab_Reinf(j).Group = 9
                Next
            End If

            ' The add_y extras lie along the Y = 0 edge, spaced by Sections(2).S_add(0); a zero or
            ' negative spacing skips the block.
            If add_y Then
                If Sections(2).S_add(0) > 0 Then

                    ' n5 gives the count, and n1 is overwritten with this block's even spacing,
                    ' which the positions below do not use.
                    n5 = Int((Lx - 0.06) / (Sections(2).S_add(0) * MyI.ConvDX))
                    n1 = ((Lx - 0.06)) / n5

                    nFull_prev = nFull
                    nFull = nFull + n5 + 1
                    '''define length of reinforcement table
                    ReDim Preserve Slab_Reinf(nFull)
                    For j = nFull_prev + 1 To nFull
                        Slab_Reinf(j) = New Slab_Reinforcement
                        Slab_Reinf(j).Is_X_direction = False
                        Slab_Reinf(j).Is_Extra = True

                        Slab_Reinf(j).R = Sections(0).Ry(0)
                    Next

                    ' Is_X_direction is already False from the creation loop; it is set again
                    ' here.
                    For j = nFull_prev + 1 To nFull
                        ReDim Slab_Reinf(j).Points(1)
                        Slab_Reinf(j).Is_X_direction = False

                        Slab_Reinf(j).Points(0) = New Node3D
                        Slab_Reinf(j).Points(1) = New Node3D

                        Slab_Reinf(j).Is_Inclined = False
                        Slab_Reinf(j).L1 = 0.2 * Ly
                        Slab_Reinf(j).L2 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                        ' This extra has no 40-diameter tail; its run ends after a fixed L3 of
                        ' 0.25.
                        Slab_Reinf(j).L3 = 0.25
                        Slab_Reinf(j).L = Slab_Reinf(j).L1 + Slab_Reinf(j).L2 / Math.Cos(Math.PI / 4) + Slab_Reinf(j).L3

                        Slab_Reinf(j).Points(0).Y = 0
                        ' The bar reaches from the Y = 0 edge through the flat part, the leg and
                        ' the fixed run.
                        Slab_Reinf(j).Points(1).Y = Slab_Reinf(j).L1 + Slab_Reinf(j).L2 + Slab_Reinf(j).L3

                        Slab_Reinf(j).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(j).Points(1).Z = Slab_Reinf(j).Points(0).Z

                        If j = nFull_prev + 1 Then
                            Slab_Reinf(j).Points(0).X = S_edgeX + 0.03
                            Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X
                        Else
                            ' The extras are stepped by the converted S_add(0) pitch, not by the
                            ' even spacing.
                            Slab_Reinf(j).Points(0).X = Slab_Reinf(j - 1).Points(0).X + Sections(2).S_add(0) * MyI.ConvDX
                            Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X

                        End If
                        Slab_Reinf(j).Distanse = Sections(2).S_add(0)
                        Slab_Reinf(j).Group = 5
                    Next
                End If
            End If
            ' The add_top extras mirror the add_y extras at the Y = Ly edge, using Sections(1)
            ' data and Group 4.
            If add_top Then
                If Sections(1).S_add(0) > 0 Then

                    n6 = Int((Lx - 0.06) / (Sections(1).S_add(0) * MyI.ConvDX))
                    n1 = ((Lx - 0.06)) / n6

                    nFull_prev = nFull
                    nFull = nFull + n6 + 1
                    '''define length of reinforcement table
                    ReDim Preserve Slab_Reinf(nFull)
                    For j = nFull_prev + 1 To nFull
                        Slab_Reinf(j) = New Slab_Reinforcement
                        Slab_Reinf(j).Is_X_direction = False
                        Slab_Reinf(j).Is_Extra = True

                        Slab_Reinf(j).R = Sections(0).Ry(0)
                    Next


                    For j = nFull_prev + 1 To nFull
                        ReDim Slab_Reinf(j).Points(1)
                        Slab_Reinf(j).Is_X_direction = False

                        Slab_Reinf(j).Points(0) = New Node3D
                        Slab_Reinf(j).Points(1) = New Node3D

                        ' Only this family is flagged Is_Inclined.
                        Slab_Reinf(j).Is_Inclined = True

                        Slab_Reinf(j).L5 = 0.2 * Ly
                        Slab_Reinf(j).L4 = (Sections(0).h - 2 * (Sections(0).h - Sections(0).Dy)) * MyI.ConvDX
                        Slab_Reinf(j).L3 = 0.25
                        Slab_Reinf(j).L = Slab_Reinf(j).L3 + Slab_Reinf(j).L4 / Math.Cos(Math.PI / 4) + Slab_Reinf(j).L5

                        Slab_Reinf(j).Points(0).Y = Ly
                        ' The endpoints run from the Y = Ly edge back toward the interior by the
                        ' combined length of the flat part, leg and run.
                        Slab_Reinf(j).Points(1).Y = Ly - Slab_Reinf(j).L5 - Slab_Reinf(j).L4 - Slab_Reinf(j).L3

                        Slab_Reinf(j).Points(0).Z = Sections(0).Dy * MyI.ConvDX
                        Slab_Reinf(j).Points(1).Z = Slab_Reinf(j).Points(0).Z

                        ' Positions along X follow the same scheme as add_y: the first bar at
                        ' 0.03, then steps of S_add(0) × ConvDX.
                        If j = nFull_prev + 1 Then
                            Slab_Reinf(j).Points(0).X = S_edgeX + 0.03
                            Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X
                        Else
                            Slab_Reinf(j).Points(0).X = Slab_Reinf(j - 1).Points(0).X + Sections(1).S_add(0) * MyI.ConvDX
                            Slab_Reinf(j).Points(1).X = Slab_Reinf(j).Points(0).X

                        End If
                        ' Distanse keeps the unconverted extra spacing, as the other families do.
                        Slab_Reinf(j).Distanse = Sections(1).S_add(0)
                        Slab_Reinf(j).Group = 4
                    Next
                End If
            End If

        End Sub

    End Class

    Partial Public Class Slab_Reinforcement

    End Class

End Module
