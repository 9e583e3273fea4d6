' Builds the x-direction reinforcement bars of a rectangular slab as 3D polylines in the shared
' Slab_Reinf array, with the layout chosen by how the slab's edges are oriented. The method first
' fits a bar count and pitch across Ly from the section spacing. It then calls
' Define_Slab_reinforcement_table_length to set the index window nFull_prev+1..nFull, creates each
' bar, and fills in its segment lengths, points, spacing and group number. Optional extra bottom
' and upper groups are appended afterwards by growing the array with ReDim Preserve, so bars
' written earlier keep their indices. Counts, window bounds and the edge margin go back to the
' caller through ByRef parameters.
Partial Module MOD_RC_Slab

    Partial Class Slab_RC


        ''' <summary>
        ''' Every ByRef argument can be rewritten. n1, n2 and n3 receive the bar counts of the main,
        ''' extra bottom and extra upper groups. nFull_prev and nFull end up bounding the last block
        ''' written, and S_edgeY receives the edge margin used to place extra groups. n1 is
        ''' recomputed only when S_y(0) is positive; otherwise the incoming n1 is reused and Sx
        ''' stays 0, which puts every main bar on the same Y line. If X_Edges matches none of the
        ''' four cases, neither Slab_Reinf nor any argument changes.
        ''' </summary>
        Sub Pass_to_slabReinf_X_dir(ByRef n1 As Integer, ByRef n2 As Integer, ByRef n3 As Integer, ByRef nFull As Integer, ByRef nFull_prev As Integer, ByRef S_edgeY As Double, ByRef MyI As ProjectInformation)
            'Pass to reinf bars x-direction
            Dim i As Integer
            ' Sx is the actual Y pitch between neighbouring bars. Each group overwrites it, so an
            ' extra group steps by its own pitch rather than the main one.
            Dim Sx As Double
            ' d_ein is the width taken off Ly before bars are fitted, and d_ain is the Y offset of
            ' the first bar. In both unit settings d_ain is half of d_ein.
            Dim d_ein, d_ain As Double
            d_ein = 0.06
            d_ain = 0.03
            ' When UnitSystem equals 1, both offsets are replaced, keeping the same 2:1 ratio.
            ' Every other setting keeps the first pair.
            If MyI.UnitSystem = 1 Then
                d_ein = 0.16667
                d_ain = 0.08333
            End If
            ' Four layouts are handled. Three of them (Edge1_x_Edge2_x, Edge1_y_Edge2_y,
            ' Not_specified) alternate straight bottom bars with cranked upper bars and differ in
            ' where the upper bars are cranked. Edge1_x_Edge2_y lays only straight bars.
            Select Case Me.X_Edges 'Kind of edges. parallel or perpendiculal to x axis. Reinforcement bars in  x axsis.
                ' Upper bars here are cranked at both ends, and both the extra bottom and the
                ' extra upper group may follow.
                Case of_conditions.Edge1_x_Edge2_x 'Edge1_x_Edge2_x) 'edges in parallel x direction, reinforcement lay in x direction
                    'Bottom reinforcement
                    If Me.Sections(0).S_y(0) > 0 Then
                        ' Int floors the quotient, so the spacings never need more than the
                        ' available width. For Ly = 5, d_ein = 0.06, S_y(0) = 0.2 and ConvDX = 1,
                        ' 4.94 / 0.2 = 24.7 gives n1 = 24. A width shorter than one spacing gives
                        ' n1 = 0.
                        n1 = Int((Me.Ly - d_ein) / (Me.Sections(0).S_y(0) * MyI.ConvDX))
                        ' Spreading the same width over the floored count makes the pitch slightly
                        ' larger than requested: 4.94 / 24 = 0.20583. With n1 = 0 this Double
                        ' division yields infinity instead of raising an error.
                        Sx = (Me.Ly - d_ein) / n1
                    End If
                    ' The loops below index from nFull_prev + 1 to nFull, so they depend on the
                    ' values this call leaves in those two variables.
                    Define_Slab_reinforcement_table_length(n1, nFull, nFull_prev)
                    'Define reinforcement x- dir
                    For i = nFull_prev + 1 To nFull
                        ' Every entry in the window is created here first, because the two shape
                        ' loops below each step by 2 and touch only every second index.
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = True
                        Slab_Reinf(i).Is_Extra = False
                        ' Every group in this method, extra ones included, takes its R from
                        ' Sections(0).Rx(0).
                        Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                    Next i
                    'Egde y of reinforcement near x edges
                    S_edgeY = (Me.Ly - n1 * (Me.Sections(0).S_y(0) * MyI.ConvDX)) / 2
                    'Index-global
                    For i = nFull_prev + 1 To nFull Step 2
                        ' Odd offsets in the window (nFull_prev+1, +3, ...) become straight
                        ' two-point bars. The even offsets are left for the upper loop, so bottom
                        ' and upper bars alternate across Y.
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        ' L3 alone carries the straight length and L equals it, so a straight bar
                        ' spans the full Lx.
                        Slab_Reinf(i).L3 = Me.Lx
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).Points(0).X = 0
                        Slab_Reinf(i).Points(1).X = Me.Lx
                        Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * GeneralInfo.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * GeneralInfo.ConvDX
                        ' The first bar sits d_ain in from Y = 0. Each later straight bar is two
                        ' pitches beyond the bar two indices back, because the index in between
                        ' belongs to an upper bar.
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).Y = d_ain
                            Slab_Reinf(i).Points(1).Y = d_ain
                        Else
                            Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 2).Points(0).Y + 2 * Sx
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        End If
                        ' Distanse is twice the section spacing because bars of the same kind
                        ' repeat only at every second position.
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)
                        Slab_Reinf(i).Group = 0
                    Next i
                    'Upper reinforcement
                    For i = nFull_prev + 2 To nFull Step 2
                        ' Even offsets become cranked upper bars with six points: a flat end, a 45
                        ' degree leg, a long flat middle, a second leg and another flat end.
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D
                        Slab_Reinf(i).Is_Inclined = True
                        ' Each flat end takes a fifth of the span, so with Lx = 4 both L1 and L5
                        ' are 0.8.
                        Slab_Reinf(i).L1 = 0.2 * Me.Lx
                        Slab_Reinf(i).L5 = 0.2 * Me.Lx
                        ' L2 equals the Z of point 1 minus the Z of point 2, that is (2*Dx -
                        ' h)*ConvDX. Each leg's horizontal run therefore matches its change in
                        ' height, which makes the leg 45 degrees. With h = 0.2, Dx = 0.17 and
                        ' ConvDX = 1 this gives 0.14.
                        Slab_Reinf(i).L2 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                        Slab_Reinf(i).L4 = Slab_Reinf(i).L2
                        ' The middle takes whatever the two ends and two legs leave: 4 - 1.6 -
                        ' 0.28 = 2.12 with the example values.
                        Slab_Reinf(i).L3 = Me.Lx - 2 * Slab_Reinf(i).L1 - 2 * Slab_Reinf(i).L2
                        ' Each leg's true length is its run divided by cos(pi/4): 0.14 / 0.7071 =
                        ' 0.198. So L = 0.8 + 2.12 + 0.8 + 2 * 0.198 = 4.116, slightly longer than
                        ' Lx.
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(1 / 4 * Math.PI) + Slab_Reinf(i).L4 / Math.Cos(1 / 4 * Math.PI)
                        'Inclined bars on 2
                        Slab_Reinf(i).Points(0).X = 0
                        ' Points are running sums of the segment lengths, giving X = 0, 0.8, 0.94,
                        ' 3.06, 3.2, 4.0 in the example, so the last point lands exactly on Lx.
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        ' The end points (0, 1, 4, 5) lie at Dx, and the middle points (2, 3) lie
                        ' at h - Dx, the same level as the straight bars.
                        Slab_Reinf(i).Points(0).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(4).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = Me.Sections(0).Dx * MyI.ConvDX
                        ' Each upper bar sits one pitch beyond the straight bar just before it,
                        ' filling the gap the straight loop left. Index i - 1 is always a straight
                        ' bar here because i starts at nFull_prev+2 and steps by 2.
                        Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).Points(0).Y
                        ' As with the straight bars, two upper bars are two section spacings
                        ' apart.
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)


                        Slab_Reinf(i).Group = 1

                    Next i
                    ''Extra bottom added Reinforcement
                    If Me.Sections(3).S_add(0) > 0 Then
                        ' The extra bottom count is fitted to the same reduced width as the main
                        ' group, with Sections(3).S_y(0) as the spacing.
                        n2 = Int((Me.Ly - d_ein) / (Me.Sections(3).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n2
                        ' The new block starts right after the previous one. It gets n2 + 1
                        ' entries, one more than the number of spacings, so n2 = 24 adds 25 bars.
                        ' ReDim Preserve keeps the bars already built at their indices.
                        nFull_prev = nFull
                        nFull = nFull + n2 + 1
                        'Save extra reinforcement from acpa
                        ReDim Preserve Slab_Reinf(nFull)
                        'Define reinforcement
                        For i = nFull_prev + 1 To nFull
                            ' Bars in this block are flagged Is_Extra, which is how they are told
                            ' apart from the main group.
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = True
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                        Next i
                        'Index-global

                        For i = nFull_prev + 1 To nFull
                            ' Extra bottom bars have four points: a flat start at Dx, a 45 degree
                            ' leg to h - Dx, then a fixed flat run of 0.25. They cover only the
                            ' start of the span, not the whole Lx.
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L1 = 0.2 * Me.Lx
                            Slab_Reinf(i).L2 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                            Slab_Reinf(i).L3 = 0.25
                            ' With a single leg, L is L1 + L3 plus that leg's true length: 0.8 +
                            ' 0.25 + 0.198 = 1.248 in the example.
                            Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L2 / Math.Cos(1 / 4 * Math.PI)
                            ' X values are 0, 0.8, 0.94 and 1.19 in the example.
                            Slab_Reinf(i).Points(0).X = 0
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).L1
                            Slab_Reinf(i).Points(2).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                            Slab_Reinf(i).Points(3).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                ' S_edgeY was set after the main bars as (Ly -
                                ' n1*S_y(0)*ConvDX)/2, half the width left over by the requested
                                ' spacing. In the example that is (5 - 24*0.2)/2 = 0.1, so the
                                ' first extra bar sits at 0.1 + d_ain.
                                Slab_Reinf(i).Points(0).Y = S_edgeY + d_ain
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            Else
                                ' Later extra bars step by this group's own Sx, recomputed from
                                ' Sections(3), not by the main pitch.
                                Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            End If
                            ' Extra bars repeat at the plain Sections(3) spacing, with no
                            ' doubling, because they do not alternate with another kind.
                            Slab_Reinf(i).Distanse = Me.Sections(3).S_y(0)
                            Slab_Reinf(i).Group = 6
                        Next i
                    End If

                    ''Extra upper added Reinforcement
                    If Me.Sections(4).S_add(0) > 0 Then
                        ' The extra upper group mirrors the extra bottom one at the X = Lx end,
                        ' and its count comes from the Sections(4) spacing.
                        n3 = Int((Me.Ly - d_ein) / (Me.Sections(4).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n3
                        nFull_prev = nFull
                        ' As before, n3 + 1 bars are appended after the current end of the array.
                        nFull = nFull + n3 + 1
                        'Save extra reinforcement from acpa

                        ReDim Preserve Slab_Reinf(nFull)

                        'Define reinforcement
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = True
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                        Next i
                        'Index-global

                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            ' These bars run from the start of the middle stretch to X = Lx: a
                            ' flat part at h - Dx, a 45 degree leg, then a flat end of 0.2*Lx at
                            ' Dx.
                            Slab_Reinf(i).L5 = 0.2 * Me.Lx
                            Slab_Reinf(i).L4 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                            ' L3 is sized as for the six-point upper bar (Lx minus two legs and
                            ' two ends) even though this bar has one of each. As a result it
                            ' begins at the same X where the upper bar's first leg ends.
                            Slab_Reinf(i).L3 = Me.Lx - 2 * Slab_Reinf(i).L4 - 2 * Slab_Reinf(i).L5
                            ' In the example, L = 2.12 + 0.198 + 0.8 = 3.118.
                            Slab_Reinf(i).L = Slab_Reinf(i).L3 + Slab_Reinf(i).L4 / Math.Cos(1 / 4 * Math.PI) + Slab_Reinf(i).L5
                            ' X is counted back from Lx, giving 0.94, 3.06, 3.2 and 4.0 in the
                            ' example.
                            Slab_Reinf(i).Points(0).X = Me.Lx - Slab_Reinf(i).L5 - Slab_Reinf(i).L4 - Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(1).X = Me.Lx - Slab_Reinf(i).L5 - Slab_Reinf(i).L4
                            Slab_Reinf(i).Points(2).X = Me.Lx - Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(3).X = Me.Lx
                            Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = Me.Sections(0).Dx * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                ' The first extra upper bar uses the same starting Y as the first
                                ' extra bottom bar, S_edgeY + d_ain.
                                Slab_Reinf(i).Points(0).Y = S_edgeY + d_ain
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            Else
                                Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            End If
                            ' Spacing comes from Sections(4), and group 7 marks these bars apart
                            ' from the extra bottom group 6.
                            Slab_Reinf(i).Distanse = Me.Sections(4).S_y(0)
                            Slab_Reinf(i).Group = 7
                        Next i

                    End If


                ' This layout has no upper or extra groups: every index in the window gets a
                ' straight bar, and n2 and n3 are left unchanged.
                Case of_conditions.Edge1_x_Edge2_y 'Edge1_x_Edge2_y) 'edges in perpendiculal in x direction y axis, reinforcement lay in x direction
                    If Me.Sections(0).S_y(0) > 0 Then
                        ' The count and pitch are fitted exactly as in the first case.
                        n1 = Int((Me.Ly - d_ein) / (Me.Sections(0).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n1
                    End If
                    Define_Slab_reinforcement_table_length(n1, nFull, nFull_prev)
                    'Define reinforcement x-dir
                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = True
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                    Next i

                    'Egde y of reinforcement near x edges
                    S_edgeY = 0
                    'Index-global
                    For i = nFull_prev + 1 To nFull
                        ' Unlike the alternating layouts, this loop steps by 1. S_edgeY is 0 here,
                        ' so the first bar is at d_ain and each next bar is Sx further.
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).L3 = Me.Lx
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).Points(0).X = 0
                        Slab_Reinf(i).Points(1).X = Me.Lx
                        Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).Y = S_edgeY + d_ain
                            Slab_Reinf(i).Points(1).Y = S_edgeY + d_ain
                        Else
                            Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        End If
                        ' Distanse is the plain section spacing because neighbouring bars are all
                        ' of the same kind.
                        Slab_Reinf(i).Distanse = Me.Sections(0).S_y(0)
                        Slab_Reinf(i).Group = 0
                    Next i
                ' This is the same alternating layout as Edge1_x_Edge2_x, except that S_edgeY is
                ' fixed at 0, upper bars are cranked only at X = 0, and only the extra bottom
                ' group can be added.
                Case of_conditions.Edge1_y_Edge2_y 'Edge1_y_Edge2_y) 'edges in perpendiculal in x direction y axis, reinforcement lay in x direction
                    'Bottom reinforcement
                    If Me.Sections(0).S_y(0) > 0 Then
                        n1 = Int((Me.Ly - d_ein) / (Me.Sections(0).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n1
                    End If
                    Define_Slab_reinforcement_table_length(n1, nFull, nFull_prev)
                    'Define reinforcement x Dir
                    For i = nFull_prev + 1 To nFull
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = True
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                    Next i
                    'Egde y of reinforcement near x edges
                    S_edgeY = 0
                    'Index-global
                    For i = nFull_prev + 1 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).L3 = Me.Lx
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).Points(0).X = 0
                        Slab_Reinf(i).Points(1).X = Me.Lx
                        Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        ' With S_edgeY at 0, the first straight bar starts at d_ain, as in the
                        ' first layout.
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).Y = S_edgeY + d_ain
                            Slab_Reinf(i).Points(1).Y = S_edgeY + d_ain
                        Else
                            Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 2).Points(0).Y + 2 * Sx
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        End If
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)
                        Slab_Reinf(i).Group = 0
                    Next i

                    'Upper reinforcement
                    For i = nFull_prev + 2 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D

                        Slab_Reinf(i).Is_Inclined = True
                        Slab_Reinf(i).L1 = 0.2 * Me.Lx
                        ' L4 and L5 are zero, so the bar has one flat end and one leg, and its
                        ' middle runs on to Lx: L3 = 4 - 0.8 - 0.14 = 3.06 in the example.
                        Slab_Reinf(i).L5 = 0
                        Slab_Reinf(i).L2 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                        Slab_Reinf(i).L4 = 0
                        Slab_Reinf(i).L3 = Me.Lx - Slab_Reinf(i).L1 - Slab_Reinf(i).L2
                        ' The zero L4 and L5 drop out, leaving L = 0.8 + 3.06 + 0.198 = 4.058 in
                        ' the example.
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(1 / 4 * Math.PI) + Slab_Reinf(i).L4 / Math.Cos(1 / 4 * Math.PI)
                        'Inclined bars on 2
                        Slab_Reinf(i).Points(0).X = 0
                        ' Points 3, 4 and 5 all land on X = Lx (0, 0.8, 0.94, 4, 4, 4), so the
                        ' six-point layout is kept with two zero-length end segments.
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        Slab_Reinf(i).Points(0).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        ' Points 4 and 5 stay at h - Dx, so the far end has no crank.
                        Slab_Reinf(i).Points(4).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        ' Each upper bar is one pitch after the preceding straight bar, as in the
                        ' first layout.
                        Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)
                        Slab_Reinf(i).Group = 1
                    Next i
                    ''Extra bottom added Reinforcement
                    If Me.Sections(3).S_add(0) > 0 Then
                        n2 = Int((Me.Ly - d_ein) / (Me.Sections(3).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n2
                        nFull_prev = nFull
                        ' n2 + 1 extra bottom bars are appended after the main group, and
                        ' nFull_prev marks where they begin.
                        nFull = nFull + n2 + 1
                        'Save extra reinforcement from acpa
                        ReDim Preserve Slab_Reinf(nFull)
                        'Define reinforcement
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = True
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                        Next i
                        'Index-global

                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L1 = 0.2 * Me.Lx
                            Slab_Reinf(i).L2 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                            Slab_Reinf(i).L3 = 0.25
                            Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L2 / Math.Cos(1 / 4 * Math.PI)
                            Slab_Reinf(i).Points(0).X = 0
                            Slab_Reinf(i).Points(1).X = Slab_Reinf(i).L1
                            Slab_Reinf(i).Points(2).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                            Slab_Reinf(i).Points(3).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(0).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                ' The first extra bar is placed a fixed 0.05 from S_edgeY, which
                                ' is 0 here, rather than at d_ain. This value does not change with
                                ' UnitSystem.
                                Slab_Reinf(i).Points(0).Y = S_edgeY + 0.05
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            Else
                                ' Later extra bars step by the Sx just recomputed from
                                ' Sections(3).
                                Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            End If
                            Slab_Reinf(i).Distanse = Me.Sections(3).S_y(0)
                            Slab_Reinf(i).Group = 6
                        Next i
                    End If

                ' This alternating layout is mirrored: upper bars are cranked only at the X = Lx
                ' end, and only the extra upper group can be added.
                Case of_conditions.Not_specified 'Not_specified) 'edges none zero, reinforcement lay in x direction
                    'Bottom reinforcement
                    If Me.Sections(0).S_y(0) > 0 Then
                        n1 = Int((Me.Ly - d_ein) / (Me.Sections(0).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n1
                    End If
                    ' The shape loops below again work over the nFull_prev + 1 to nFull window,
                    ' starting with S_edgeY = 0.
                    Define_Slab_reinforcement_table_length(n1, nFull, nFull_prev)
                    'Define reinforcement x dir
                    For i = 0 To n1
                        Slab_Reinf(i) = New Slab_Reinforcement
                        Slab_Reinf(i).Is_X_direction = True
                        Slab_Reinf(i).Is_Extra = False
                        Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                    Next i

                    'Egde y of reinforcement near x edges
                    S_edgeY = 0
                    'Index-global
                    For i = nFull_prev + 1 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(1)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).L3 = Me.Lx
                        Slab_Reinf(i).L = Slab_Reinf(i).L3
                        Slab_Reinf(i).Is_Inclined = False
                        Slab_Reinf(i).Points(0).X = 0
                        Slab_Reinf(i).Points(1).X = Me.Lx
                        Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        ' The first straight bar is at d_ain, and each later one is two pitches
                        ' beyond the bar two indices back.
                        If i = nFull_prev + 1 Then
                            Slab_Reinf(i).Points(0).Y = S_edgeY + d_ain
                            Slab_Reinf(i).Points(1).Y = S_edgeY + d_ain
                        Else
                            Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 2).Points(0).Y + 2 * Sx
                            Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        End If
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)
                        Slab_Reinf(i).Group = 0
                    Next i

                    'Upper reinforcement
                    For i = nFull_prev + 2 To nFull Step 2
                        ReDim Slab_Reinf(i).Points(5)
                        Slab_Reinf(i).Points(0) = New Node3D
                        Slab_Reinf(i).Points(1) = New Node3D
                        Slab_Reinf(i).Points(2) = New Node3D
                        Slab_Reinf(i).Points(3) = New Node3D
                        Slab_Reinf(i).Points(4) = New Node3D
                        Slab_Reinf(i).Points(5) = New Node3D

                        Slab_Reinf(i).Is_Inclined = True
                        ' L1 and L2 are zero, so the bar starts flat at X = 0 at height h - Dx. It
                        ' runs L3 = Lx - L4 - L5 = 3.06 in the example, then goes through one 45
                        ' degree leg to a flat end of 0.2*Lx at Dx.
                        Slab_Reinf(i).L1 = 0
                        Slab_Reinf(i).L5 = 0.2 * Me.Lx
                        Slab_Reinf(i).L2 = 0
                        Slab_Reinf(i).L4 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                        Slab_Reinf(i).L3 = Me.Lx - Slab_Reinf(i).L4 - Slab_Reinf(i).L5
                        ' The zero L1 and L2 drop out, leaving L = 3.06 + 0.8 + 0.198 = 4.058 in
                        ' the example.
                        Slab_Reinf(i).L = Slab_Reinf(i).L1 + Slab_Reinf(i).L3 + Slab_Reinf(i).L5 + Slab_Reinf(i).L2 / Math.Cos(1 / 4 * Math.PI) + Slab_Reinf(i).L4 / Math.Cos(1 / 4 * Math.PI)
                        'Inclined bars on 2
                        Slab_Reinf(i).Points(0).X = 0
                        ' X values are 0, 0, 0, 3.06, 3.2 and 4.0 in the example, so points 0 to 2
                        ' coincide at the start.
                        Slab_Reinf(i).Points(1).X = Slab_Reinf(i).L1
                        Slab_Reinf(i).Points(2).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2
                        Slab_Reinf(i).Points(3).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3
                        Slab_Reinf(i).Points(4).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4
                        Slab_Reinf(i).Points(5).X = Slab_Reinf(i).L1 + Slab_Reinf(i).L2 + Slab_Reinf(i).L3 + Slab_Reinf(i).L4 + Slab_Reinf(i).L5
                        Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(2).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(3).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                        Slab_Reinf(i).Points(4).Z = Me.Sections(0).Dx * MyI.ConvDX
                        Slab_Reinf(i).Points(5).Z = Me.Sections(0).Dx * MyI.ConvDX
                        ' Each upper bar sits one pitch after the straight bar just before it, as
                        ' in the other alternating layouts.
                        Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                        Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(4).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Points(5).Y = Slab_Reinf(i).Points(0).Y
                        Slab_Reinf(i).Distanse = 2 * Me.Sections(0).S_y(0)
                        ' Group 1 holds the upper bars, and group 0 holds the straight ones.
                        Slab_Reinf(i).Group = 1
                    Next i

                    ''Extra upper added Reinforcement
                    If Me.Sections(4).S_add(0) > 0 Then
                        ' The extra upper group follows the same rules as in Edge1_x_Edge2_x, with
                        ' its count fitted from the Sections(4) spacing.
                        n3 = Int((Me.Ly - d_ein) / (Me.Sections(4).S_y(0) * MyI.ConvDX))
                        Sx = (Me.Ly - d_ein) / n3
                        nFull_prev = nFull
                        'Save extra reinforcement from acpa
                        nFull = nFull + n3 + 1
                        ' Growing to nFull with ReDim Preserve keeps every bar already built and
                        ' adds n3 + 1 empty slots.
                        ReDim Preserve Slab_Reinf(nFull)
                        'Define reinforcement
                        For i = nFull_prev + 1 To nFull
                            Slab_Reinf(i) = New Slab_Reinforcement
                            Slab_Reinf(i).Is_X_direction = True
                            Slab_Reinf(i).Is_Extra = True
                            Slab_Reinf(i).R = Me.Sections(0).Rx(0)
                        Next i
                        'Index-global

                        For i = nFull_prev + 1 To nFull
                            ReDim Slab_Reinf(i).Points(3)
                            Slab_Reinf(i).Points(0) = New Node3D
                            Slab_Reinf(i).Points(1) = New Node3D
                            Slab_Reinf(i).Points(2) = New Node3D
                            Slab_Reinf(i).Points(3) = New Node3D
                            Slab_Reinf(i).Is_Inclined = True
                            Slab_Reinf(i).L5 = 0.2 * Me.Lx
                            Slab_Reinf(i).L4 = (Me.Sections(0).h - 2 * (Me.Sections(0).h - Me.Sections(0).Dx)) * MyI.ConvDX
                            ' As in the first layout, L3 subtracts two legs and two ends, so the
                            ' bar starts at X = 0.94 in the example and ends at Lx.
                            Slab_Reinf(i).L3 = Me.Lx - 2 * Slab_Reinf(i).L4 - 2 * Slab_Reinf(i).L5
                            Slab_Reinf(i).L = Slab_Reinf(i).L3 + Slab_Reinf(i).L4 / Math.Cos(1 / 4 * Math.PI) + Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(0).X = Me.Lx - Slab_Reinf(i).L5 - Slab_Reinf(i).L4 - Slab_Reinf(i).L3
                            Slab_Reinf(i).Points(1).X = Me.Lx - Slab_Reinf(i).L5 - Slab_Reinf(i).L4
                            Slab_Reinf(i).Points(2).X = Me.Lx - Slab_Reinf(i).L5
                            Slab_Reinf(i).Points(3).X = Me.Lx
                            Slab_Reinf(i).Points(0).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(1).Z = (Me.Sections(0).h - Me.Sections(0).Dx) * MyI.ConvDX
                            Slab_Reinf(i).Points(2).Z = Me.Sections(0).Dx * MyI.ConvDX
                            Slab_Reinf(i).Points(3).Z = Me.Sections(0).Dx * MyI.ConvDX
                            If i = nFull_prev + 1 Then
                                ' The first extra upper bar sits at 0 + 0.05 = 0.05, and the later
                                ' bars follow at the Sections(4) pitch.
                                Slab_Reinf(i).Points(0).Y = S_edgeY + 0.05
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            Else
                                Slab_Reinf(i).Points(0).Y = Slab_Reinf(i - 1).Points(0).Y + Sx
                                Slab_Reinf(i).Points(1).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(2).Y = Slab_Reinf(i).Points(0).Y
                                Slab_Reinf(i).Points(3).Y = Slab_Reinf(i).Points(0).Y
                            End If
                            Slab_Reinf(i).Distanse = Me.Sections(4).S_y(0)
                            ' Spacing comes from Sections(4), and group 7 marks the extra upper
                            ' bars.
                            Slab_Reinf(i).Group = 7
                        Next i
                    End If

            End Select

        End Sub


    End Class

End Module
