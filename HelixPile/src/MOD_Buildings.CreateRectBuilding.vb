' Builds a building model on a rectangular grid of column lines and stores it in the building's
' own arrays. It creates footings, stacked columns, floor panels, optional grade and floor beams,
' and basement, exterior and interior walls. The sections run in a fixed order because each one
' reads what the previous one made: panel corners give beam end points, each beam registers itself
' on the panel edges it carries, and wall heights then look up those beams on the level above.
' Every element gets stage arrays sized 0 to nST and starts active in each stage. When THETA is
' nonzero, the finished axis-aligned grid is passed to Rotate_BuildingItems.
Partial Module MOD_Buildings

#Region "Classes"

    Partial Public Class Building

        ''' <summary>
        ''' Replaces Foot, Columns, Floors, Beams and Walls using the grid sizes, elevations,
        ''' sections and loads held on the building. nST is the last stage index, so each per-stage
        ''' array has nST + 1 entries. The HasExteriorWalls and HasInteriorWalls arguments only
        ''' change the second value passed to each beam's Redim_ForStages. Whether walls are made is
        ''' read from the building's HasBasementWalls, Me.HasExteriorWalls and Me.HasInteriorWalls.
        ''' An error inside a beam or wall section is shown in a message box, and the method then
        ''' goes on to the next section.
        ''' </summary>
        Public Sub Create_RectBuilding(ByVal HasBeams As Boolean,
                                       ByVal HasGradeBeams As Boolean,
                                       ByVal HasExteriorWalls As Boolean,
                                       ByVal HasInteriorWalls As Boolean,
                                       ByRef nST As Integer,
                                       ByRef MyI As MODprojectInfo.ProjectInformation)
            ' DebugOn is set True just below, and every wall-height branch that subtracts a beam
            ' depth is gated by it.
            Dim DebugOn As Boolean

            ' i, j and K are reused as grid and level counters in every section, and some wall
            ' sections reassign i or j inside a loop over the other one, so read each use locally.
            Dim i, j, K, n As Integer
            Dim SC, m As Integer
            ' nXcol and nYcol count column lines, so nXc and nYc are both the last column index
            ' and the number of bays in each direction; nXcol 4 gives columns 0..3 and three
            ' panels per row.
            Dim nXc As Integer = nXcol - 1
            Dim nYc As Integer = nYcol - 1
            Dim nXYC As Integer = nXc * nYc
            ' The four elevations below fix the vertical layout: the footing underside, the top of
            ' the lowest floor, the top of the basement columns (grade), and the story heights DZ
            ' and DZnb that split the basement and the superstructure evenly.
            Dim ZFootBottom As Double
            Dim Ztcm As Double
            Dim Ztbm As Double
            Dim DZ As Double
            Dim DZnb As Double
            ' Wco, Wcm, _z and _th are per-level tables indexed 0 to nFloors + nBasement, filled
            ' in section 2 and then copied into every panel of that level.
            Dim Wco() As Double
            Dim Wcm() As Double
            Dim _z() As Double
            Dim _th() As Double
            ' ID is True only while level 0 is processed, and marks which panels rest directly on
            ' footings.
            Dim ID As Boolean
            ' q and r first hold half footing sizes for grade beam ends; the floor-beam loop later
            ' reuses them for column section sizes.
            Dim q, r As Double
            ' N_Start ends up as the last beam index of a single level, i.e. beams per level minus
            ' one, and it sizes the Beams array.
            Dim N_Start As Integer
            ' nExtWall and nIntWall stay 0 unless the matching argument is True, in which case
            ' they become 1.
            Dim nExtWall, nIntWall As Integer

            DebugOn = True

            'Z coordinate of the bottom of the footings
            ZFootBottom = GradeEL - Hb - FootT
            'Z coordinate of top of Floor Beams
            Ztbm = GradeEL - Hb + FloorTBase
            ' The cap keeps the lowest floor top at or below grade: Hb 3 with FloorTBase 0.5 gives
            ' -2.5, while FloorTBase 4 would give 1, which is cut back to 0.
            Ztbm = Math.Min(Ztbm, GradeEL)
            'Z coordinate of top of the Basement Columns
            Ztcm = GradeEL

            'Vertical dimension between column levels (in the basement)
            If nBasement > 0 Then
                ' The height from the lowest floor top up to grade is split evenly; Ztbm -2.5 with
                ' two basement levels gives DZ 1.25, so the basement floors sit at -2.5 and -1.25.
                DZ = (Ztcm - Ztbm) / nBasement
            Else
                ' With no basement, the footing top ends FloorTBase below grade, the underside of
                ' a grade-level slab of that thickness; e.g. FootT 1 and FloorTBase 0.5 give -1.5.
                ' The Ztbm computed above is later replaced as the level 0 elevation.
                ZFootBottom = Ztcm - FootT - FloorTBase
            End If
            'Vertical dimension between column levels (in the super)
            If nFloors > 0 Then
                ' DZnb stays 0 when nFloors is 0. The superstructure column loop is then skipped,
                ' and the floor-elevation loop runs only for i = 0.
                DZnb = H / nFloors
            End If

            ' The building's own stage flags are resized to the stage count, and every entry is
            ' then set True, so no earlier stage state survives.
            ReDim Preserve IsActive(0 To nST)
            For i = 0 To nST
                IsActive(i) = True
            Next

            'NEW FOUNDATION CODE
            'Creates columns spacing at X0,X1,X2,...XN
            ReDim Foot(0 To nXc, 0 To nYc)

            Dim Dx As Double
            Dim Dy As Double
            ' Bays are equal: Xwidth 30 over nXc 3 gives Dx 10, and Ywidth 16 over nYc 2 gives Dy
            ' 8.
            Dx = Xwidth / nXc
            Dy = Ywidth / nYc

            n = -1
            ' One footing is made per column-line crossing, (nXc + 1)(nYc + 1) in all. x decreases
            ' with i from X0 while y increases with j from Y0, so with Dx 10 the footings for i
            ' 0..3 lie at X0, X0-10, X0-20 and X0-30. Columns, panels, beams and walls below use
            ' the same sign convention.
            For i = 0 To nXc
                For j = 0 To nYc
                    Foot(i, j) = New Footing(True)
                    ' RedimStages sizes the footing's stage arrays to nST before the IsActive loop
                    ' below writes them.
                    Foot(i, j).RedimStages(nST, True)
                    Foot(i, j).IsSurface = False 'Not a surface
                    Foot(i, j).Shape = ShapeEnum.Rectangular
                    Foot(i, j).Name = "Foot i= " & i & ", j=" & j
                    Foot(i, j).x = X0 - Dx * i
                    Foot(i, j).y = Y0 + Dy * j
                    Foot(i, j).Bx = FootBx
                    Foot(i, j).By = FootBy
                    Foot(i, j).T = FootT
                    ' These footing Dx and Dy are a tenth of the footing plan size (FootBx 2 gives
                    ' 0.2) and are unrelated to the local bay spacings Dx and Dy.
                    Foot(i, j).Dx = FootBx / 10
                    Foot(i, j).Dy = FootBy / 10
                    Foot(i, j).Dyw = 1
                    Foot(i, j).nMin = 2
                    ' Footing top is ZFootBottom + FootT = GradeEL - Hb, which is the underside of the
                    ' level-0 slab when Ztbm is not capped. Without a basement it is GradeEL -
                    ' FloorTBase, again the slab underside.
                    Foot(i, j).z = ZFootBottom
                    ' Each footing is active in all stages from 0 to nST.
                    For SC = 0 To nST
                        Foot(i, j).IsActive(SC) = True
                    Next
                Next
            Next

            'INITIALIZE COLUMNS SECTION
            ReDim Columns(0 To nXc, 0 To nYc, 0 To nFloors + nBasement - 1)
            '****************************************************************************************
            '1. COLUMNS ARE DIVIDED INTO BELOW GROUND (BASEMENT) AND ABOVE GROUND
            n = -1
            '1A. Create Columns in Basement
            If nBasement > 0 Then
                ' One Columns array holds both parts: levels 0..nBasement-1 are basement and
                ' nBasement..nBasement+nFloors-1 are above grade. With nBasement 2 and nFloors 3,
                ' K 0 and 1 are basement and K 2, 3 and 4 are superstructure.
                For K = 0 To nBasement - 1
                    For i = 0 To nXc
                        For j = 0 To nYc
                            n = n + 1
                            ' Every column gets the shared ColSec section and ColDENS density, and
                            ' its stage arrays are sized to nST before any flags are set.
                            Columns(i, j, K) = New BuildingColumn()
                            Columns(i, j, K).Redim_ForStages(nST)
                            Columns(i, j, K).SEC = ColSec
                            Columns(i, j, K).Name = "COL Bas: i= " & i & ", j= " & j & " Lev= " & K
                            ' Columns are vertical: bottom and top share the footing's plan
                            ' position at (i, j).
                            Columns(i, j, K).Xb = X0 - i * Dx
                            Columns(i, j, K).Yb = Y0 + j * Dy
                            ' Trace with Ztbm -2.5 and DZ 1.25: level 0 spans -2.5 to -1.25 and
                            ' level 1 spans -1.25 to 0. Each column top equals the elevation of
                            ' floor level K + 1.
                            Columns(i, j, K).Zb = Ztbm + K * DZ 'bottom of column
                            Columns(i, j, K).Xt = X0 - i * Dx
                            Columns(i, j, K).Yt = Y0 + j * Dy
                            Columns(i, j, K).Zt = Ztbm + (K + 1) * DZ 'top of column
                            Columns(i, j, K).MAT.g = ColDENS
                        Next
                    Next
                Next
            End If

            '1B. Create Columns Above Ground
            If nFloors > 0 Then
                ' The range starts at nBasement, so superstructure columns follow the basement
                ' ones in the same level index.
                For K = 0 + nBasement To nFloors + nBasement - 1
                    For i = 0 To nXc
                        For j = 0 To nYc
                            n = n + 1
                            Columns(i, j, K) = New BuildingColumn()
                            Columns(i, j, K).Redim_ForStages(nST)
                            Columns(i, j, K).SEC = ColSec
                            Columns(i, j, K).Name = "COL Sup: i= " & i & ", j= " & j & " Lev= " & K
                            Columns(i, j, K).Xb = X0 - i * Dx
                            Columns(i, j, K).Yb = Y0 + j * Dy
                            ' K - nBasement restarts the count at grade: with nBasement 2 and DZnb
                            ' 3.5, level 2 spans 0 to 3.5 and level 3 spans 3.5 to 7.
                            Columns(i, j, K).Zb = Ztcm + (K - nBasement) * DZnb 'bottom of column
                            Columns(i, j, K).Xt = X0 - i * Dx
                            Columns(i, j, K).Yt = Y0 + j * Dy
                            Columns(i, j, K).Zt = Ztcm + (K + 1 - nBasement) * DZnb 'top of column
                            Columns(i, j, K).MAT.g = ColDENS
                        Next
                    Next
                Next
            End If
            '1C. SET COLUMN TO COLUMN CONNECTION INDICES (INCLUDES BOTH BASEMENT AND SUPERSTRUCTURE)
            If Columns.GetUpperBound(0) * Columns.GetUpperBound(1) * Columns.GetUpperBound(2) < 0 Then Exit Sub
            n = -1
            For i = 0 To nXc
                For j = 0 To nYc
                    ' Level 0 columns rest on the footing at the same (i, j); a bottom level index
                    ' of -1 means footing, not column.
                    Columns(i, j, 0).Bot_ColIndexI = i
                    Columns(i, j, 0).Bot_ColIndexJ = j
                    Columns(i, j, 0).Bot_ColIndexK = -1 'Column on footing

                    Columns(i, j, 0).Top_ColIndexI = i
                    Columns(i, j, 0).Top_ColIndexJ = j
                    ' A one-level building has no column above level 0, so its top index is -1 and
                    ' IsSupportingCol is False in every stage.
                    If nFloors + nBasement > 1 Then 'HAS A LEVEL ABOVE
                        Columns(i, j, 0).Top_ColIndexK = 1
                    Else 'HAS NO LEVEL ABOVE
                        Columns(i, j, 0).Top_ColIndexK = -1
                    End If
                    For SC = 0 To nST
                        Columns(i, j, 0).IsSupportedOnFooting(SC) = True
                        If nFloors + nBasement > 1 Then
                            Columns(i, j, 0).IsSupportingCol(SC) = True
                        Else
                            Columns(i, j, 0).IsSupportingCol(SC) = False
                        End If
                        ' A failure while setting this flag is reported for that stage, and the
                        ' loop goes on to set IsActive and the remaining stages.
                        Try
                            Columns(i, j, 0).IsSupportedOnCol(SC) = False
                        Catch ex As Exception
                            MsgBox(ex.ToString, vbOKOnly, MyProgName & ": ERROR Creating Building On Supported Columns")
                        End Try
                        Columns(i, j, 0).IsActive(SC) = True
                    Next
                Next
            Next
            '1D. SET CONNECTION BETWEEN UPPER COLUMNS AND LOWER COLUMNS (VERTICAL COLUMN TO COLUMN CONNECTION)
            If nFloors + nBasement > 1 Then
                ' Each upper column points to the same (i, j) one level down and, except on the
                ' top level, one level up. With five levels, K 1..3 get top index K + 1 and K 4
                ' gets -1.
                For K = 1 To nFloors + nBasement - 1
                    For i = 0 To nXc
                        For j = 0 To nYc
                            n = n + 1
                            Columns(i, j, K).Top_ColIndexI = i
                            Columns(i, j, K).Bot_ColIndexI = i
                            Columns(i, j, K).Top_ColIndexJ = j
                            Columns(i, j, K).Bot_ColIndexJ = j
                            'Top connects to those above
                            If K < nFloors + nBasement - 1 Then
                                Columns(i, j, K).Top_ColIndexK = K + 1
                            Else
                                Columns(i, j, K).Top_ColIndexK = -1
                            End If
                            Columns(i, j, K).Bot_ColIndexK = K - 1
                            For SC = 0 To nST
                                ' Upper columns never rest on footings; they stand on the column
                                ' below in every stage.
                                Columns(i, j, K).IsSupportedOnFooting(SC) = False
                                Columns(i, j, K).IsSupportedOnCol(SC) = True
                                Columns(i, j, K).IsSupportingCol(SC) = True
                                ' Overrides the True set on the line above for the top level only,
                                ' since no column rests on it.
                                If K = nBasement + nFloors - 1 Then Columns(i, j, K).IsSupportingCol(SC) = False
                                Columns(i, j, K).IsActive(SC) = True
                            Next
                        Next
                    Next
                Next
            End If


            '****************************************************************************************
            '2. FLOORS POPULATED
            K = nFloors + nBasement
            i = nXc - 1 'number of Floors is LOWER by 1 in both directions
            j = nYc
            n = nXc * nYc * K - 1

            ' Panels are one fewer than column lines in each direction. There are nFloors +
            ' nBasement + 1 levels: the base slab at 0 plus one floor at the top of each column
            ' level, so floor K sits on columns K-1. nXc 3, nYc 2 and five column levels give a 3
            ' x 2 x 6 panel array.
            ReDim Floors(0 To nXc - 1, 0 To nYc - 1, 0 To K)
            ReDim Wco(0 To K) 'live load
            ReDim Wcm(0 To K) 'dead load
            ReDim _z(0 To K)  'elevation
            ReDim _th(0 To K) 'floor thicknesses
            'SET FLOOR ELEVATIONS AND WEIGHT FOR BASEMENT FLOORS

            If nBasement > 0 Then
                '_z(i) is the elevation of the floor
                'lowest basement level
                _z(0) = Ztbm
                ' n tracks the level being filled across both loops, so superstructure entries
                ' follow straight after the basement ones.
                n = -1
                If nBasement > 0 Then
                    For i = 0 To nBasement - 1
                        n = n + 1
                        ' With nBasement 2, Ztbm -2.5 and DZ 1.25, this gives _z(0) = -2.5 and
                        ' _z(1) = -1.25, both with basement thickness and basement loads.
                        _z(i) = _z(0) + (i) * DZ
                        _th(i) = FloorTB 'Floor thickness Top
                        Wco(n) = LLB   'Floor live load
                        Wcm(n) = DLB   'Floor dead load
                    Next
                End If
                'floors of superstructure
                If nFloors >= 0 Then
                    ' Runs nFloors + 1 times. The first entry is the grade-level floor at Ztcm and
                    ' the last is the roof at Ztcm + nFloors * DZnb. With nBasement 2, nFloors 3
                    ' and DZnb 3.5, levels 2..5 sit at 0, 3.5, 7 and 10.5. nFloors 0 still makes
                    ' the grade floor.
                    For i = 0 To nFloors
                        n = n + 1
                        _z(n) = Ztcm + (i) * DZnb
                        _th(n) = FloorT
                        Wco(n) = LL
                        Wcm(n) = DL
                    Next
                End If
                ' Runs after both loops, so level 0 always takes the base slab thickness
                ' FloorTBase, whichever loop filled it.
                _th(0) = (FloorTBase) 'Floor thickness bottom
            Else
                ' The first pass of the loop below overwrites this, so without a basement level 0
                ' sits at grade, Ztcm.
                _z(0) = Ztbm
                n = -1
                If nFloors >= 0 Then
                    For i = 0 To nFloors
                        n = n + 1
                        _z(n) = Ztcm + (i) * DZnb
                        _th(n) = FloorT
                        Wco(n) = LL
                        Wcm(n) = DL
                    Next

                End If
                ' As in the basement branch, the base slab thickness replaces FloorT on level 0.
                _th(0) = (FloorTBase) 'Floor thickness bottom
            End If

            n = -1
            ' Panel (i, j) spans column lines i to i+1 and j to j+1. Corner 0 is at (i, j), 1 at
            ' (i+1, j), 2 at (i+1, j+1) and 3 at (i, j+1). Edge 0 runs along line j, edge 1 along
            ' line i+1, edge 2 along line j+1 and edge 3 along line i; beam SupIndex and wall
            ' Load_Index values rely on this numbering.
            For K = 0 To nFloors + nBasement
                For i = 0 To nXc - 1
                    For j = 0 To nYc - 1
                        Floors(i, j, K) = New Floor
                        ' Redim_ForStages takes 3 as its second argument, and the ReDim Preserve
                        ' lines below fix the corner and support arrays at 0 to 3 regardless.
                        Floors(i, j, K).Redim_ForStages(nST, 3)
                        ReDim Preserve Floors(i, j, K).X(0 To 3)
                        ReDim Preserve Floors(i, j, K).Y(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexI(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexJ(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexK(0 To 3)
                        Floors(i, j, K).name = "Floor Lev= " & K & ", i= " & i & " j= " & j
                        ' Worked example with Dx 10 and Dy 8 for panel (1, 0): X(0) = X0-10, X(1)
                        ' = X0-20, Y(0) = Y0 and Y(2) = Y0+8.
                        Floors(i, j, K).X(0) = X0 - i * Dx
                        Floors(i, j, K).X(1) = X0 - (i + 1) * Dx
                        Floors(i, j, K).X(2) = Floors(i, j, K).X(1)
                        Floors(i, j, K).X(3) = Floors(i, j, K).X(0)
                        Floors(i, j, K).Y(0) = Y0 + j * Dy
                        Floors(i, j, K).Y(1) = Floors(i, j, K).Y(0)
                        Floors(i, j, K).Y(2) = Y0 + ((j + 1) * Dy)
                        Floors(i, j, K).Y(3) = Floors(i, j, K).Y(2)
                        ' Each panel takes its level's elevation, thickness and loads from the
                        ' per-level tables, and the loads are copied into every stage.
                        Floors(i, j, K).Z = _z(K)
                        Floors(i, j, K).T = _th(K)
                        For SC = 0 To nST
                            Floors(i, j, K).IsActive(SC) = True
                            Floors(i, j, K).LL(SC) = Wco(K)
                            Floors(i, j, K).DL(SC) = Wcm(K)
                        Next
                    Next
                Next
            Next


            'Sets floor column connections indices (for beams as loads NOT walls)
            n = -1
            ' Corners rest on columns (i, j), (i+1, j), (i+1, j+1) and (i, j+1) of level K-1. For
            ' K 0 that level index is -1, and ID marks the base slab as resting on footings
            ' instead.
            For K = 0 To nBasement + nFloors
                For i = 0 To nXc - 1
                    For j = 0 To nYc - 1
                        n = n + 1
                        If K = 0 Then
                            ID = True
                        Else
                            ID = False
                        End If

                        ' Repeats the 0 to 3 sizing so these arrays match the four corners before
                        ' they are written.
                        ReDim Preserve Floors(i, j, K).IsSupportedOnFooting(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexI(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexJ(0 To 3)
                        ReDim Preserve Floors(i, j, K).Sup_ColIndexK(0 To 3)
                        Floors(i, j, K).IsSupportedOnFooting(0) = ID
                        Floors(i, j, K).IsSupportedOnFooting(1) = ID
                        Floors(i, j, K).IsSupportedOnFooting(2) = ID
                        Floors(i, j, K).IsSupportedOnFooting(3) = ID

                        Floors(i, j, K).Sup_ColIndexI(0) = i
                        Floors(i, j, K).Sup_ColIndexI(1) = i + 1
                        Floors(i, j, K).Sup_ColIndexI(2) = i + 1
                        Floors(i, j, K).Sup_ColIndexI(3) = i

                        Floors(i, j, K).Sup_ColIndexJ(0) = j
                        Floors(i, j, K).Sup_ColIndexJ(1) = j
                        Floors(i, j, K).Sup_ColIndexJ(2) = j + 1
                        Floors(i, j, K).Sup_ColIndexJ(3) = j + 1

                        Floors(i, j, K).Sup_ColIndexK(0) = K - 1
                        Floors(i, j, K).Sup_ColIndexK(1) = K - 1
                        Floors(i, j, K).Sup_ColIndexK(2) = K - 1
                        Floors(i, j, K).Sup_ColIndexK(3) = K - 1

                        ' Level_N counts from the grade floor: with nBasement 2, the levels are -2
                        ' and -1 in the basement, 0 at grade, and up to nFloors for the roof.
                        Floors(i, j, K).Level_N = -nBasement + K
                        ' Column and wall support flags are True in every stage on level 0 and
                        ' False on every other level.
                        For SC = 0 To nST
                            Floors(i, j, K).IsSupportedOnCol(0, SC) = ID
                            Floors(i, j, K).IsSupportedOnCol(1, SC) = ID
                            Floors(i, j, K).IsSupportedOnCol(2, SC) = ID
                            Floors(i, j, K).IsSupportedOnCol(3, SC) = ID
                            Floors(i, j, K).IsSupportedOnWall(0, SC) = ID
                            Floors(i, j, K).IsSupportedOnWall(1, SC) = ID
                            Floors(i, j, K).IsSupportedOnWall(2, SC) = ID
                            Floors(i, j, K).IsSupportedOnWall(3, SC) = ID
                        Next
                    Next
                Next
            Next


            'COUNT THE BEAMS OF ONE LEVEL
            n = -1
            ' Counts X-direction beams (nXc spans on each of nYc + 1 lines), then Y-direction
            ' beams (nYc spans on each of nXc + 1 lines). nXc 3 and nYc 2 give 9 + 8 = 17 beams
            ' per level, leaving n at 16.
            For i = 0 To nXc - 1
                For j = 0 To nYc
                    n = n + 1
                Next
            Next
            '
            For i = 0 To nXc
                For j = 0 To nYc - 1
                    n = n + 1
                Next
            Next

            '*********************************************************
            '5. SET BEAM INDICES

            N_Start = n

            ' The flags only affect the second argument of each beam's Redim_ForStages below.
            If HasExteriorWalls Then
                nExtWall = 1
            End If
            If HasInteriorWalls Then
                nIntWall = 1
            End If

            ' Half footing sizes are used to pull grade beam ends back to the footing faces.
            q = FootBx / 2
            r = FootBy / 2

            'GRADE BEAMS ***********************************************************************
            '******************************************************************************

            If HasGradeBeams = True Then
                ' Grade beams take indices 0..N_Start, one per beam position of the level counted
                ' above.
                ReDim Preserve Beams(0 To N_Start)

                Try
                    n = -1

                    'Beams in the X direction
                    For i = 0 To nXc - 1
                        For j = 0 To nYc
                            n = n + 1

                            ' Perimeter beams border one panel and fill only support slot 0.
                            ' Interior beams border two panels and fill slots 0 and 1, and they
                            ' pass 1 + nIntWall instead of nExtWall.
                            If j = 0 Or j = nYc Then
                                Beams(n) = New BuildingBeam()
                                Beams(n).Redim_ForStages(nST, 0 + nExtWall)
                            Else
                                Beams(n) = New BuildingBeam()
                                Beams(n).Redim_ForStages(nST, 1 + nIntWall)
                            End If


                            ' Below the last line, the beam lies on edge 0 of panel (i, j). Line
                            ' nYc has no panel beyond it, so edge 2 of panel (i, nYc-1) supplies
                            ' the coordinates.
                            If j < nYc Then

                                ' X falls as i grows, so subtracting q from X(0) and adding q to
                                ' X(1) shortens both ends. Dx 10 and FootBx 2 give q 1 and a beam
                                ' from X0-1 to X0-9, length 8.
                                Beams(n).X1 = Floors(i, j, 0).X(0) - q
                                Beams(n).X2 = Floors(i, j, 0).X(1) + q
                                Beams(n).Y1 = Floors(i, j, 0).Y(0)
                                Beams(n).Y2 = Floors(i, j, 0).Y(1)
                                ' The grade beam sits at the underside of the level 0 slab.
                                Beams(n).Z1 = Floors(i, j, 0).Z - Floors(i, j, 0).T
                            Else

                                Beams(n).X1 = Floors(i, nYc - 1, 0).X(3) - q
                                Beams(n).X2 = Floors(i, nYc - 1, 0).X(2) + q
                                Beams(n).Y1 = Floors(i, nYc - 1, 0).Y(3)
                                Beams(n).Y2 = Floors(i, nYc - 1, 0).Y(2)
                                Beams(n).Z1 = Floors(i, nYc - 1, 0).Z - Floors(i, nYc - 1, 0).T
                            End If
                            Beams(n).SEC = GradeBeam
                            ' The density depends only on the unit system; any other UnitSystem
                            ' value leaves MAT.g as the new beam had it.
                            Select Case MyI.UnitSystem
                                Case UnitsTypeEnum.MetricUnits
                                    Beams(n).MAT.g = 0.15 'To be modified later by the user
                                Case UnitsTypeEnum.EnglishUnits
                                    Beams(n).MAT.g = 25 'To be modified later by the user
                            End Select

                            ' Both ends refer to footings (level index -1) under column lines (i,
                            ' j) and (i+1, j).
                            Beams(n).IsSupportedOnFooting = True
                            Beams(n).Sup_ColIndex1I = i
                            Beams(n).Sup_ColIndex1J = j
                            Beams(n).Sup_ColIndex1K = -1 'Not any column

                            Beams(n).Sup_ColIndex2I = i + 1
                            Beams(n).Sup_ColIndex2J = j
                            Beams(n).Sup_ColIndex2K = -1 'Not any column

                            If j = 0 Then

                                For SC = 0 To nST

                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i
                                    Beams(n).SupFL_J(0, SC) = j
                                    Beams(n).SupFL_K(0, SC) = 0

                                    Beams(n).SupIndex(0, SC) = 0

                                    m = 0

                                    ' m names the slot just written, so the panel lookup reuses
                                    ' exactly the indices stored on the beam.
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                Next

                            ElseIf j = nYc Then
                                For SC = 0 To nST
                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i
                                    Beams(n).SupFL_J(0, SC) = j - 1
                                    Beams(n).SupFL_K(0, SC) = 0

                                    ' Line nYc is the far side of the last row, so it is edge 2 of
                                    ' panel (i, nYc-1).
                                    Beams(n).SupIndex(0, SC) = 2

                                    m = 0

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                Next

                            Else

                                For SC = 0 To nST
                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i
                                    Beams(n).SupFL_J(0, SC) = j - 1
                                    Beams(n).SupFL_K(0, SC) = 0

                                    Beams(n).SupIndex(0, SC) = 2

                                    m = 0

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                    ' Slot 1 links the same beam to the panel on the other side of
                                    ' the line, at its edge 0.
                                    Beams(n).SupType(1) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(1, SC) = i
                                    Beams(n).SupFL_J(1, SC) = j
                                    Beams(n).SupFL_K(1, SC) = 0

                                    Beams(n).SupIndex(1, SC) = 0

                                    m = 1

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                Next

                            End If
                        Next
                    Next
                    'BEAMS IN X DIRECTION HAVE BEEN COMPLETED

                    'Beams in the Y direction
                    For i = 0 To nXc
                        For j = 0 To nYc - 1

                            n = n + 1

                            If i = 0 Or i = nXc Then
                                Beams(n) = New BuildingBeam()
                                Beams(n).Redim_ForStages(nST, 0 + nExtWall)
                            Else
                                Beams(n) = New BuildingBeam()
                                Beams(n).Redim_ForStages(nST, 1 + nIntWall)
                            End If

                            ' Line nXc has no panel at index nXc, so panel (nXc-1, j) and its edge
                            ' 1 corners give the position.
                            If i < nXc Then

                                Beams(n).X1 = Floors(i, j, 0).X(0)
                                Beams(n).X2 = Floors(i, j, 0).X(3)
                                ' Y grows with j, so adding r to Y(0) and subtracting it from Y(3)
                                ' pulls both ends inward by half a footing length; Dy 8 and FootBy
                                ' 2 give length 6.
                                Beams(n).Y1 = Floors(i, j, 0).Y(0) + r
                                Beams(n).Y2 = Floors(i, j, 0).Y(3) - r
                                Beams(n).Z1 = Floors(i, j, 0).Z - Floors(i, j, 0).T

                            Else

                                Beams(n).X1 = Floors(nXc - 1, j, 0).X(1)
                                Beams(n).X2 = Floors(nXc - 1, j, 0).X(2)
                                Beams(n).Y1 = Floors(nXc - 1, j, 0).Y(1) + r
                                Beams(n).Y2 = Floors(nXc - 1, j, 0).Y(2) - r
                                Beams(n).Z1 = Floors(nXc - 1, j, 0).Z - Floors(nXc - 1, j, 0).T
                            End If

                            Beams(n).SEC = GradeBeam


                            ' Both ends refer to footings under column lines (i, j) and (i, j+1).
                            Beams(n).IsSupportedOnFooting = True

                            Beams(n).Sup_ColIndex1I = i
                            Beams(n).Sup_ColIndex1J = j
                            Beams(n).Sup_ColIndex1K = -1 'Not any column

                            Beams(n).Sup_ColIndex2I = i
                            Beams(n).Sup_ColIndex2J = j + 1
                            Beams(n).Sup_ColIndex2K = -1 'Not any column

                            If i = 0 Then
                                For SC = 0 To nST
                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i
                                    Beams(n).SupFL_J(0, SC) = j
                                    Beams(n).SupFL_K(0, SC) = 0

                                    Beams(n).SupIndex(0, SC) = 3

                                    m = 0

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                Next


                            ElseIf i = nXc Then

                                For SC = 0 To nST
                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i - 1
                                    Beams(n).SupFL_J(0, SC) = j
                                    Beams(n).SupFL_K(0, SC) = 0

                                    Beams(n).SupIndex(0, SC) = 1

                                    m = 0

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                Next

                            Else
                                For SC = 0 To nST
                                    Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(0, SC) = i - 1
                                    Beams(n).SupFL_J(0, SC) = j
                                    Beams(n).SupFL_K(0, SC) = 0

                                    Beams(n).SupIndex(0, SC) = 1

                                    m = 0

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                    Beams(n).SupType(1) = FloorSupportTypeEnum.BuildingColumn

                                    Beams(n).SupFL_I(1, SC) = i
                                    Beams(n).SupFL_J(1, SC) = j
                                    Beams(n).SupFL_K(1, SC) = 0

                                    Beams(n).SupIndex(1, SC) = 3

                                    m = 1

                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                    Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                Next

                            End If
                        Next
                    Next
                Catch ex As Exception
                    ' An exception stops the remaining grade beams. After the message, the
                    ' activation loop and the floor beams still run.
                    MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error Creating Grade Beams")
                End Try
                ' Every entry up to the array's upper bound is switched on for each stage.
                n = Beams.GetUpperBound(0)
                For i = 0 To n
                    For SC = 0 To nST
                        Beams(i).IsActive(SC) = True
                    Next
                Next
            End If
            '***********************************************************************************
            'FLOOR BEAMS
            If HasBeams = True Then

                ' With grade beams, n still equals N_Start from the activation loop, so floor
                ' beams follow them and the array holds (N_Start+1)(levels+1) entries. Otherwise n
                ' restarts at -1 and the array holds (N_Start+1)·levels. With 17 beams per level
                ' and five column levels, that is 102 or 85 entries.
                If HasGradeBeams = False Then
                    n = -1
                    ReDim Preserve Beams(0 To N_Start + (N_Start + 1) * (nFloors + nBasement - 1))
                Else
                    ReDim Preserve Beams(0 To N_Start + (N_Start + 1) * (nFloors + nBasement))
                End If

                Try

                    ' Floor beams start at level 1 because level 0 is the base slab. Beams under
                    ' floor K rest on the level K-1 columns, whose tops are at that floor's
                    ' elevation.
                    For K = 1 To nFloors + nBasement
                        For i = 0 To nXc - 1
                            For j = 0 To nYc
                                n = n + 1

                                ' q and r now hold the section sizes bx and by of column (i, j,
                                ' K-1), so each end is pulled back by a full column dimension. bx
                                ' 0.4 with Dx 10 gives a beam of length 9.2.
                                q = Columns(i, j, K - 1).SEC.bx
                                r = Columns(i, j, K - 1).SEC.by

                                ' Each beam has its own Try, so a failure is reported and the loop
                                ' continues with the next beam index.
                                Try
                                    If j = 0 Or j = nYc Then
                                        Beams(n) = New BuildingBeam()
                                        Beams(n).Redim_ForStages(nST, 0 + nExtWall)
                                    Else
                                        Beams(n) = New BuildingBeam()
                                        Beams(n).Redim_ForStages(nST, 1 + nIntWall)
                                    End If

                                    ' Position follows the grade-beam rule, but on level K: edge 0
                                    ' of (i, j), or edge 2 of (i, nYc-1) for the last line.
                                    If j < nYc Then
                                        Beams(n).X1 = Floors(i, j, K).X(0) - q
                                        Beams(n).X2 = Floors(i, j, K).X(1) + q
                                        Beams(n).Y1 = Floors(i, j, K).Y(0)
                                        Beams(n).Y2 = Floors(i, j, K).Y(1)
                                        ' The beam is horizontal, hanging just under the slab:
                                        ' both ends are at floor Z minus its thickness.
                                        Beams(n).Z1 = Floors(i, j, K).Z - Floors(i, j, K).T
                                        Beams(n).Z2 = Beams(n).Z1
                                    Else
                                        Beams(n).X1 = Floors(i, nYc - 1, K).X(3) - q
                                        Beams(n).X2 = Floors(i, nYc - 1, K).X(2) + q
                                        Beams(n).Y1 = Floors(i, nYc - 1, K).Y(3)
                                        Beams(n).Y2 = Floors(i, nYc - 1, K).Y(2)
                                        Beams(n).Z1 = Floors(i, nYc - 1, K).Z - Floors(i, nYc - 1, K).T
                                        Beams(n).Z2 = Beams(n).Z1
                                    End If
                                    Beams(n).SEC = BeamSec

                                    Beams(n).MAT.g = BeamDENS
                                    ' Ends refer to the level K-1 columns at (i, j) and (i+1, j)
                                    ' rather than to footings.
                                    Beams(n).IsSupportedOnFooting = False
                                    Beams(n).Sup_ColIndex1I = i
                                    Beams(n).Sup_ColIndex1J = j
                                    Beams(n).Sup_ColIndex1K = K - 1

                                    Beams(n).Sup_ColIndex2I = i + 1
                                    Beams(n).Sup_ColIndex2J = j
                                    Beams(n).Sup_ColIndex2K = K - 1

                                    ' Same slot and edge pattern as the grade beams, with level K
                                    ' in place of 0.
                                    If j = 0 Then
                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i
                                            Beams(n).SupFL_J(0, SC) = j
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 0

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                        Next

                                    ElseIf j = nYc Then
                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i
                                            Beams(n).SupFL_J(0, SC) = j - 1
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 2

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                        Next

                                    Else
                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i
                                            Beams(n).SupFL_J(0, SC) = j - 1
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 2

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                            Beams(n).SupType(1) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(1, SC) = i
                                            Beams(n).SupFL_J(1, SC) = j
                                            Beams(n).SupFL_K(1, SC) = K

                                            Beams(n).SupIndex(1, SC) = 0

                                            m = 1

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                        Next

                                    End If
                                Catch ex As Exception
                                    MsgBox(ex.ToString, vbOKOnly, MyProgName & ": ERROR GENERATING FLOOR BEAMS IN X DIRECTION")
                                End Try
                            Next
                        Next
                        'BEAMS IN X DIRECTION HAVE BEEN COMPLETED

                        'Beams in the Y direction
                        For i = 0 To nXc
                            For j = 0 To nYc - 1


                                n = n + 1

                                ' Both values come from column (i, j, K-1), but only r adjusts the
                                ' Y-direction beam ends.
                                q = Columns(i, j, K - 1).SEC.bx
                                r = Columns(i, j, K - 1).SEC.by

                                Try
                                    If i = 0 Or i = nXc Then
                                        Beams(n) = New BuildingBeam()
                                        Beams(n).Redim_ForStages(nST, 0 + nExtWall)
                                    Else
                                        Beams(n) = New BuildingBeam()
                                        Beams(n).Redim_ForStages(nST, 1 + nIntWall)
                                    End If

                                    ' Line nXc takes its position from edge 1 of panel (nXc-1, j)
                                    ' on this level.
                                    If i < nXc Then

                                        Beams(n).X1 = Floors(i, j, K).X(0)
                                        Beams(n).X2 = Floors(i, j, K).X(3)
                                        Beams(n).Y1 = Floors(i, j, K).Y(0) + r
                                        Beams(n).Y2 = Floors(i, j, K).Y(3) - r
                                        Beams(n).Z1 = Floors(i, j, K).Z - Floors(i, j, K).T
                                        Beams(n).Z2 = Beams(n).Z1
                                    Else
                                        Beams(n).X1 = Floors(nXc - 1, j, K).X(1)
                                        Beams(n).X2 = Floors(nXc - 1, j, K).X(2)
                                        Beams(n).Y1 = Floors(nXc - 1, j, K).Y(1) + r
                                        Beams(n).Y2 = Floors(nXc - 1, j, K).Y(2) - r
                                        Beams(n).Z1 = Floors(nXc - 1, j, K).Z - Floors(nXc - 1, j, K).T
                                        Beams(n).Z2 = Beams(n).Z1
                                    End If
                                    Beams(n).SEC = BeamSec

                                    Beams(n).MAT.g = BeamDENS
                                    Beams(n).IsSupportedOnFooting = False

                                    Beams(n).Sup_ColIndex1I = i
                                    Beams(n).Sup_ColIndex1J = j
                                    Beams(n).Sup_ColIndex1K = K - 1

                                    Beams(n).Sup_ColIndex2I = i
                                    Beams(n).Sup_ColIndex2J = j + 1
                                    Beams(n).Sup_ColIndex2K = K - 1

                                    If i = 0 Then

                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i
                                            Beams(n).SupFL_J(0, SC) = j
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 3

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                        Next

                                    ElseIf i = nXc Then
                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i - 1
                                            Beams(n).SupFL_J(0, SC) = j
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 1

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                        Next

                                    Else
                                        For SC = 0 To nST
                                            Beams(n).SupType(0) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(0, SC) = i - 1
                                            Beams(n).SupFL_J(0, SC) = j
                                            Beams(n).SupFL_K(0, SC) = K

                                            Beams(n).SupIndex(0, SC) = 1

                                            m = 0

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n

                                            Beams(n).SupType(1) = FloorSupportTypeEnum.BuildingColumn

                                            Beams(n).SupFL_I(1, SC) = i
                                            Beams(n).SupFL_J(1, SC) = j
                                            Beams(n).SupFL_K(1, SC) = K

                                            Beams(n).SupIndex(1, SC) = 3

                                            m = 1

                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).HasBeam(Beams(n).SupIndex(m, SC), SC) = True
                                            Floors(Beams(n).SupFL_I(m, SC), Beams(n).SupFL_J(m, SC), Beams(n).SupFL_K(m, SC)).BeamIndex(Beams(n).SupIndex(m, SC)) = n
                                        Next
                                    End If
                                Catch ex As Exception
                                    MsgBox(ex.ToString, vbOKOnly, MyProgName & ": ERROR GENERATING FLOOR BEAMS IN Y DIRECTION")
                                End Try

                            Next
                        Next

                    Next
                Catch ex As Exception
                    ' An exception outside the per-beam Trys ends all remaining floor beams.
                    ' Activation below still runs.
                    MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error Creating Floor Beams")
                End Try

                ' Switches on every Beams entry, grade beams included, for each stage.
                n = Beams.GetUpperBound(0)
                For i = 0 To n
                    For SC = 0 To nST
                        Beams(i).IsActive(SC) = True
                    Next

                Next
            End If 'Floor beams are HasBeams=True

            '*****************************************************************************************
            '6. SET WALL INDICES (Wall to floor)
            n = -1

            ' Erase leaves Walls as Nothing. Each wall section then grows the array one entry at a
            ' time with ReDim Preserve, and n is always the index of the wall just added.
            Erase Walls

            'BASEMENT WALLS
            Try
                ' Basement walls ring each basement level. Along X, edge 0 of the j = 0 panel and
                ' edge 2 of the j = nYc-1 panel get walls; along Y, edge 3 of the i = 0 panel and
                ' edge 1 of the i = nXc-1 panel do. That is 2(nXc + nYc) walls per level, e.g. 10
                ' for nXc 3 and nYc 2.
                If HasBasementWalls = True Then
                    If nBasement > 0 Then
                        For K = 0 To nBasement - 1

                            For i = 0 To nXc - 1
                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)
                                'Under the assumption that the squares are continuous

                                j = 0

                                Walls(n).xb1 = Floors(i, j, K).X(0)
                                Walls(n).xb2 = Floors(i, j, K).X(1)
                                Walls(n).yb1 = Floors(i, j, K).Y(0)
                                Walls(n).yb2 = Floors(i, j, K).Y(1)
                                ' The wall base sits on the top of floor K and rises toward floor
                                ' K + 1.
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 2
                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 0 'TOP OF THE FLOOR
                                Walls(n).LoadsType = 0 'Not assigned to column or beam

                                Walls(n).LoadBearingType = _
                                    LoadBearingTypeEnum.LoadBearingWall


                                ' The panel edge records this wall's index, and HasWall is set for
                                ' every stage just below.
                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                ' The height depends on whether the panel above has a beam on the
                                ' same edge in the last stage, nST. With a beam, the wall stops at
                                ' the beam underside; otherwise it stops at the slab underside.
                                ' Floor above at Z 3.5 with T 0.2 and beam by 0.5, over this floor
                                ' at Z 0, gives 2.8 with the beam or 3.3 without.
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        ' DebugOn is True from the start of the method, so this
                                        ' branch sets H.
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                ' Hands the finished wall to the BasementWall template's
                                ' CopyBuildingWallParameters after its geometry, type and height
                                ' are set.
                                BasementWall.CopyBuildingWallParameters(Walls(n), True)

                                For SC = 0 To nST

                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True

                                Next

                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                ' The second wall of each bay goes on the opposite perimeter, edge
                                ' 2 of the last row.
                                j = nYc - 1

                                Walls(n).xb1 = Floors(i, j, K).X(3)
                                Walls(n).xb2 = Floors(i, j, K).X(2)
                                Walls(n).yb1 = Floors(i, j, K).Y(3)
                                Walls(n).yb2 = Floors(i, j, K).Y(2)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 2
                                Walls(n).Load_I = i

                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 2 'BOTTOM OF THE FLOOR
                                Walls(n).LoadsType = 0 'NOT assigned to column or beam

                                Walls(n).LoadBearingType = _
                                    LoadBearingTypeEnum.LoadBearingWall

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                '
                                BasementWall.CopyBuildingWallParameters(Walls(n), True)

                                For SC = 0 To nST
                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next
                            Next


                            ' Along Y, j is the loop variable, and i is set in the body to the
                            ' first and then the last column of panels.
                            For j = 0 To nYc - 1

                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                i = 0

                                ' Edge 3 runs from corner 0 to corner 3 along column line i = 0.
                                Walls(n).xb1 = Floors(i, j, K).X(0)
                                Walls(n).xb2 = Floors(i, j, K).X(3)
                                Walls(n).yb1 = Floors(i, j, K).Y(0)
                                Walls(n).yb2 = Floors(i, j, K).Y(3)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 2
                                Walls(n).LoadBearingType = LoadBearingTypeEnum.LoadBearingWall
                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 3 'LEFT OF THE FLOOR
                                Walls(n).LoadsType = 0 'Not assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                BasementWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST
                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next

                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                ' Edge 1 of the last panel column lies on column line nXc.
                                i = nXc - 1

                                Walls(n).xb1 = Floors(i, j, K).X(1)
                                Walls(n).xb2 = Floors(i, j, K).X(2)
                                Walls(n).yb1 = Floors(i, j, K).Y(1)
                                Walls(n).yb2 = Floors(i, j, K).Y(2)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 2
                                Walls(n).LoadBearingType = LoadBearingTypeEnum.LoadBearingWall
                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 1 'RIGHT OF THE FLOOR
                                Walls(n).LoadsType = 0 'NOT assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                BasementWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST
                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next
                            Next
                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error Generating Basement Walls")
            End Try


            'EXTERIOR WALLS
            Try
                ' Walls is still Nothing when no basement walls were made. GetUpperBound then
                ' throws and n starts at -1, so the exterior walls take indices from 0; otherwise
                ' they follow the last basement wall.
                Try
                    n = Walls.GetUpperBound(0)
                Catch ex As Exception
                    n = -1
                End Try
                ' Me. selects the building member, which the parameter of the same name shadows
                ' inside this method.
                If Me.HasExteriorWalls = True Then
                    If nFloors > 0 Then
                        ' Exterior walls cover the superstructure stories only, levels nBasement
                        ' to nBasement + nFloors - 1, each rising from floor K toward floor K + 1.
                        ' They follow the same perimeter pattern and count as the basement walls.
                        For K = nBasement To nBasement + nFloors - 1

                            For i = 0 To nXc - 1
                                n = n + 1
                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)
                                'Is attached to the top of the floor
                                j = 0

                                Walls(n).xb1 = Floors(i, j, K).X(0)
                                Walls(n).xb2 = Floors(i, j, K).X(1)
                                Walls(n).yb1 = Floors(i, j, K).Y(0)
                                Walls(n).yb2 = Floors(i, j, K).Y(1)
                                Walls(n).zb = Floors(i, j, K).Z
                                ' Exterior walls use location type 1 and take LoadBearingType from
                                ' the ExteriorWall template, while basement walls use type 2 and
                                ' are always load-bearing.
                                Walls(n).IsLocationType = 1

                                Walls(n).LoadBearingType = ExteriorWall.LoadBearingType

                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 0 'TOP OF THE FLOOR
                                Walls(n).LoadsType = 0 'Not assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                ' The same beam-aware height rule as for basement walls, checked
                                ' on floor K + 1 at the last stage.
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                ExteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST
                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next

                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                j = nYc - 1

                                Walls(n).xb1 = Floors(i, j, K).X(3)
                                Walls(n).xb2 = Floors(i, j, K).X(2)
                                Walls(n).yb1 = Floors(i, j, K).Y(3)
                                Walls(n).yb2 = Floors(i, j, K).Y(2)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 1
                                Walls(n).LoadBearingType = ExteriorWall.LoadBearingType
                                Walls(n).Load_I = i

                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 2 'BOTTOM OF THE FLOOR
                                Walls(n).LoadsType = 0 'NOT assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                '
                                ExteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST

                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next
                            Next

                            For j = 0 To nYc - 1

                                n = n + 1
                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                i = 0

                                Walls(n).xb1 = Floors(i, j, K).X(0)
                                Walls(n).xb2 = Floors(i, j, K).X(3)
                                Walls(n).yb1 = Floors(i, j, K).Y(0)
                                Walls(n).yb2 = Floors(i, j, K).Y(3)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 1
                                Walls(n).LoadBearingType = ExteriorWall.LoadBearingType
                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 3 'LEFT OF THE FLOOR
                                Walls(n).LoadsType = 0 'Not assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                ExteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST

                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next

                                n = n + 1

                                ReDim Preserve Walls(0 To n)
                                Walls(n) = New BuildingWall(nST)

                                i = nXc - 1
                                Walls(n).xb1 = Floors(i, j, K).X(1)
                                Walls(n).xb2 = Floors(i, j, K).X(2)
                                Walls(n).yb1 = Floors(i, j, K).Y(1)
                                Walls(n).yb2 = Floors(i, j, K).Y(2)
                                Walls(n).zb = Floors(i, j, K).Z
                                Walls(n).IsLocationType = 1
                                Walls(n).LoadBearingType = ExteriorWall.LoadBearingType
                                Walls(n).Load_I = i
                                Walls(n).Load_J = j
                                Walls(n).Load_K = K
                                Walls(n).Load_Index = 1 'RIGHT OF THE FLOOR
                                Walls(n).LoadsType = 0 'NOT assigned to column or beam

                                Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                    Case True
                                        If DebugOn Then
                                            'This method insures that ALL STAGES on the level above will always support the walls
                                            Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                        End If

                                    Case False
                                        Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                End Select
                                ExteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                For SC = 0 To nST
                                    Walls(n).IsActive(SC) = True
                                    Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True
                                Next
                            Next


                        Next
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error Generating Exterior Walls")
            End Try

            'INTERIOR WALLS

            Try
                ' As before, n falls back to -1 when Walls is still Nothing, so interior walls
                ' either start the array or append to it.
                Try
                    n = Walls.GetUpperBound(0)
                Catch ex As Exception
                    n = -1
                End Try
                ' Interior walls cover every story, basement included, from K 0 to levels minus 1.
                ' Along X, each panel with j of 1 or more gets a wall on edge 0, the line it
                ' shares with panel j-1. Along Y, each panel with i of 1 or more gets one on edge
                ' 3. nXc 3 and nYc 2 give 3 + 4 = 7 walls per story.
                If Me.HasInteriorWalls = True Then
                    If (nFloors + nBasement > 0) Then
                        For K = 0 To nBasement + nFloors - 1

                            For i = 0 To nXc - 1

                                ' With a single bay in Y there is no interior grid line in that
                                ' direction, so no wall is made.
                                If nYc > 1 Then
                                    For j = 1 To nYc - 1

                                        n = n + 1
                                        ReDim Preserve Walls(0 To n)
                                        Walls(n) = New BuildingWall(nST)
                                        Walls(n).xb1 = Floors(i, j, K).X(0)
                                        Walls(n).xb2 = Floors(i, j, K).X(1)
                                        Walls(n).yb1 = Floors(i, j, K).Y(0)
                                        Walls(n).yb2 = Floors(i, j, K).Y(1)
                                        Walls(n).zb = Floors(i, j, K).Z
                                        ' LoadBearingType is set directly to non-load-bearing
                                        ' here, rather than read from a template as for exterior
                                        ' walls.
                                        Walls(n).IsLocationType = 0 'IS ATTACHED TO BOTH TOP OF FLOOR AND BOTTOM OF FLOOR ABOVE
                                        Walls(n).LoadBearingType = LoadBearingTypeEnum.NonLoadBearingWall

                                        Walls(n).Load_I = i
                                        Walls(n).Load_J = j
                                        Walls(n).Load_K = K
                                        Walls(n).Load_Index = 0 'SOUTH INTERIOR WALL
                                        Walls(n).LoadsType = 0 'Not assigned to column or beam

                                        Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                        ' The height uses the beam under floor K + 1 on the same
                                        ' edge when there is one, as in the perimeter sections.
                                        Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                            Case True
                                                If DebugOn Then
                                                    'This method insures that ALL STAGES on the level above will always support the walls
                                                    Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                                End If

                                            Case False
                                                Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                        End Select

                                        InteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                        For SC = 0 To nST

                                            Walls(n).IsActive(SC) = True
                                            Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True

                                        Next

                                    Next

                                End If


                            Next

                            For j = 0 To nYc - 1

                                If nXc > 1 Then

                                    For i = 1 To nXc - 1


                                        n = n + 1
                                        ReDim Preserve Walls(0 To n)
                                        Walls(n) = New BuildingWall(nST)

                                        ' Edge 3 lies on column line i, the line the panel shares
                                        ' with panel i-1.
                                        Walls(n).xb1 = Floors(i, j, K).X(0)
                                        Walls(n).xb2 = Floors(i, j, K).X(3)
                                        Walls(n).yb1 = Floors(i, j, K).Y(0)
                                        Walls(n).yb2 = Floors(i, j, K).Y(3)
                                        Walls(n).zb = Floors(i, j, K).Z
                                        Walls(n).IsLocationType = 0
                                        Walls(n).LoadBearingType = LoadBearingTypeEnum.NonLoadBearingWall

                                        Walls(n).Load_I = i
                                        Walls(n).Load_J = j
                                        Walls(n).Load_K = K
                                        Walls(n).Load_Index = 3 'EAST set of INTERIOR WALLS
                                        Walls(n).LoadsType = 0 'Not assigned to column or beam

                                        Floors(i, j, K).WallIndex(Walls(n).Load_Index) = n
                                        Select Case Floors(i, j, K + 1).HasBeam(Walls(n).Load_Index, nST)
                                            Case True
                                                If DebugOn Then
                                                    'This method insures that ALL STAGES on the level above will always support the walls
                                                    Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T - Beams(Floors(i, j, K + 1).BeamIndex(Walls(n).Load_Index)).SEC.by) - Floors(i, j, K).Z
                                                End If

                                            Case False
                                                Walls(n).H = (Floors(i, j, K + 1).Z - Floors(i, j, K + 1).T) - Floors(i, j, K).Z

                                        End Select

                                        InteriorWall.CopyBuildingWallParameters(Walls(n), True)
                                        For SC = 0 To nST

                                            Walls(n).IsActive(SC) = True
                                            Floors(i, j, K).HasWall(Walls(n).Load_Index, SC) = True

                                        Next

                                    Next

                                End If

                            Next
                        Next

                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, vbOKOnly, MyProgName & ": Error Generating Interior Walls")
            End Try


            ShortVersion = True

            ' All coordinates above are built axis-aligned from X0 and Y0. When THETA is nonzero,
            ' they are passed with X0, Y0 and THETA to Rotate_BuildingItems, which runs only after
            ' every item exists.
            If THETA <> 0 Then

                Rotate_BuildingItems(X0, Y0, THETA)
            End If

        End Sub


    End Class

#End Region


End Module
