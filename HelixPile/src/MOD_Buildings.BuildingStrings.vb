' Reads and writes a Building as delimited text. Building_ToString appends the building to a
' string, and String_ToBuilding parses it back through a shared cursor n that each reader moves
' past every value and its delimiter. Values within a line are split by DIVS and each line ends
' with vbCrLf; the file version MyVER decides which later fields exist, so reader and writer must
' test the same thresholds in the same order. A full record stores footings, floors, columns,
' walls and beams as counted grids, while a short record stores only the general parameters and
' active-floor flags, from which the reader rebuilds geometry and loads. Each component section
' sits in its own Try block, so a failed section shows a message or nothing, and reading goes on
' from wherever the cursor stopped.
Imports HelixPile.ModMain
Imports ZedGraph

Partial Module MOD_Buildings


    '*********************************************************************************************************************************************
    '                                                               BUILDING
    '*********************************************************************************************************************************************
    Partial Public Class Building

#Region "VARIABLES"

        'building floors

        'building columns (slab supported by columns with beams)

        'beams (connect edges of each slab) to grade beams, to columns or walls)

        'grade beam (same for all grade beams)

        'building walls

        'Les components

        'the following variables are to coordinate the selection of the building damage state for NonLinear Analysis and Fragility
#End Region

#Region "FILES"
        '--------------------------------------------------------------------------
        '                           TEXT FILES
        '--------------------------------------------------------------------------
        Public Sub String_ToBuilding(ByRef e As String, ByRef n As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyVER As Double, ByRef DIVS As String)

            'DESCRIPTION:
            Dim x As Integer = e.IndexOf(vbCrLf, n)
            ' Every field is read the same way: find the next delimiter from n, take the text
            ' between, then move n past the text plus the delimiter (2 characters for vbCrLf). If
            ' the delimiter is missing, IndexOf gives -1 and Substring throws.
            Dim p As String = e.Substring(n, x - n)
            Me.Name = p
            n = n + p.Length + 2

            x = e.IndexOf(vbCrLf, n)
            p = e.Substring(n, x - n)
            ' The text "True" or "False" written by Building_ToString converts implicitly to
            ' Boolean. IsShort later decides whether the component grids are read from the text or
            ' regenerated.
            Dim IsShort As Boolean = p
            Me.ShortVersion = IsShort
            n = n + p.Length + 2

            'READ GENERAL PARAMETERS OF THE BUILDING
            Me.String_ToGeneralBuildingParameters(e, n, DIVS, MyVER)

            'read active floors data
            Dim i, j, k, nfX, nfY, nfb As Integer
            ' ActiveTemp keeps a second copy of the flags because the short branch calls
            ' Create_RectBuilding and then copies these values back into IsActive.
            Dim ActiveTemp() As Boolean
            ' Errors in this block are swallowed without a message, leaving n wherever the failing
            ' read stopped.
            Try

                x = e.IndexOf(vbCrLf, n)
                p = e.Substring(n, x - n)
                ' A value of 2 means three flag lines follow, for indices 0 to 2; -1 means none
                ' follow.
                nfX = p    'nFloors - 1

                n = n + p.Length + 2

                If nfX >= 0 Then
                    ReDim Preserve Me.IsActive(nfX)
                    ReDim Preserve ActiveTemp(nfX)
                    For j = 0 To nfX
                        x = e.IndexOf(vbCrLf, n)
                        p = e.Substring(n, x - n)
                        Me.IsActive(j) = p
                        ActiveTemp(j) = p
                        n = n + p.Length + 2
                    Next j
                Else
                    ' A negative count leaves the building with no active-floor array.
                    Me.IsActive = Nothing
                End If

            Catch ex As Exception

            End Try

            ' Only files at version 18.02 or later carry the base-slab flag, on its own line; for
            ' older files UseBaseSlab keeps its current value.
            If MyVER >= 18.02 Then
                Me.UseBaseSlab = GetTextToCharNew(e, n, vbCrLf)
            End If

            ' A full record holds the five component sections in fixed order: footings, floors,
            ' columns, walls, beams.
            If IsShort = False Then

                'READ FOOTINGS OF THE BUILDING
                Try

                    ' The footing header holds two upper bounds on one line; a header of 1 and 2
                    ' gives a 2 by 3 grid of six footings.
                    x = e.IndexOf(DIVS, n)
                    p = e.Substring(n, x - n)
                    nfX = p
                    ' Adding 1 skips DIVS, so DIVS must be a single character for the cursor to
                    ' stay aligned.
                    n = n + p.Length + 1

                    x = e.IndexOf(vbCrLf, n)
                    p = e.Substring(n, x - n)
                    nfY = p
                    n = n + p.Length + 2

                    ' Building_ToString writes -1 for an absent grid. The throw then jumps to the
                    ' Catch, whose check on the counts shows no message, and because the header
                    ' line is already consumed the next section still starts in the right place.
                    If nfX >= 0 And nfY >= 0 Then
                        ReDim Foot(nfX, nfY)
                    Else
                        Throw New Exception
                    End If

                    For j = 0 To nfX
                        For i = 0 To nfY
                            ' Unlike the other components, StringToFooting returns the new cursor
                            ' position instead of moving n by reference.
                            Me.Foot(j, i) = New MOD_Footings.Footing(True)
                            n = Me.Foot(j, i).StringToFooting(e, n, MyVER, DIVS)
                        Next i
                    Next j

                Catch ex As Exception
                    ' nfb has not been read yet and is still 0 here, so whether a message appears
                    ' depends only on the two footing counts.
                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error Reading footings for building")
                    End If
                End Try

                Try

                    x = e.IndexOf(DIVS, n)
                    p = e.Substring(n, x - n)
                    nfX = p
                    n = n + p.Length + 1

                    x = e.IndexOf(DIVS, n)
                    p = e.Substring(n, x - n)
                    nfY = p
                    n = n + p.Length + 1

                    x = e.IndexOf(vbCrLf, n)
                    p = e.Substring(n, x - n)
                    nfb = p
                    n = n + p.Length + 2

                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        ' ReDim replaces any floors the building already held.
                        ReDim Floors(nfX, nfY, nfb)
                    Else
                        Throw New Exception
                    End If

                    ' The third index is outermost, then the first, then the second.
                    ' Building_ToString writes in this same order, and it must match because
                    ' records are positional.
                    For k = 0 To nfb
                        For j = 0 To nfX
                            For i = 0 To nfY
                                Me.Floors(j, i, k) = New Floor
                                Floors(j, i, k).String_ToBuildingFLoor(e, n, DIVS)
                            Next i
                        Next j
                    Next k

                Catch ex As Exception
                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error Reading floors for building")
                    End If
                End Try

                Try

                    x = e.IndexOf(DIVS, n)
                    p = e.Substring(n, x - n)
                    nfX = p
                    n = n + p.Length + 1

                    x = e.IndexOf(DIVS, n)
                    p = e.Substring(n, x - n)
                    nfY = p
                    n = n + p.Length + 1

                    x = e.IndexOf(vbCrLf, n)
                    p = e.Substring(n, x - n)
                    nfb = p
                    n = n + p.Length + 2

                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        ' Columns use the same three-count header and loop order as floors.
                        ReDim Columns(nfX, nfY, nfb)
                    Else
                        Throw New Exception
                    End If

                    For k = 0 To nfb
                        For j = 0 To nfX
                            For i = 0 To nfY
                                Me.Columns(j, i, k) = New BuildingColumn
                                Columns(j, i, k).String_ToBuildingColumn(e, n, DIVS, MyVER)
                            Next i
                        Next j
                    Next k

                Catch exB3 As Exception
                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        MsgBox(exB3.ToString, , MyProgName & ": Error reading columns for building")
                    End If
                End Try

                Try

                    x = e.IndexOf(vbCrLf, n)
                    p = e.Substring(n, x - n)
                    nfX = p
                    n = n + p.Length + 2

                    ' The wall count is one upper bound. ReDim Walls(-1) gives an empty array, so
                    ' a -1 count reads no walls.
                    ReDim Walls(nfX)

                    For j = 0 To nfX
                        Me.Walls(j) = New BuildingWall
                        Walls(j).String_ToBuildingWall(e, n, DIVS, MyVER)
                    Next j
                Catch exW As Exception
                    ' The check reuses nfY and nfb left by the columns section; the message names
                    ' the wall index j that failed.
                    If nfX >= 0 And nfY >= 0 And nfb >= 0 Then
                        MsgBox(exW.ToString, , MyProgName & ": Error reading building wall " & j)
                    End If
                End Try

                Try

                    x = e.IndexOf(vbCrLf, n)
                    p = e.Substring(n, x - n)
                    nfX = p
                    n = n + p.Length + 2

                    ReDim Beams(nfX)

                    For j = 0 To nfX
                        Me.Beams(j) = New BuildingBeam
                        Beams(j).String_ToBuildingBeam(e, n, DIVS, MyVER)
                    Next j
                Catch exB As Exception
                    ' The message appears only when the beam count read was non-negative, so an
                    ' empty beam section is silent.
                    If nfX >= 0 Then
                        MsgBox(exB.ToString, , MyProgName & ": Error reading building beam " & j)
                    End If
                End Try


            Else

                ' Short records hold no component grids, so the building is regenerated from the
                ' flags read in the general parameters and the number of active-floor entries.
                Dim HasGB As Boolean = Me.HasGradeBeams
                ' n_floors is an upper bound, matching the index range of the flags that were
                ' read.
                Dim n_floors As Integer = Me.IsActive.GetUpperBound(0)
                Dim HasBeam As Boolean = Me.HasBeams
                Dim HasEW As Boolean = Me.HasExteriorWalls
                Dim HasIW As Boolean = Me.HasInteriorWalls
                Me.Create_RectBuilding(HasBeam, HasGB, HasEW, HasIW, n_floors, MyI)
                ' Each flag read from the text replaces whatever Create_RectBuilding left in
                ' IsActive at that index.
                For j = 0 To n_floors
                    'GET ACTIVE
                    Me.IsActive(j) = ActiveTemp(j)
                    Try
                        Dim resLevels As Boolean
                        ' resLevels is True only for the first floor, j = 0; loads for every floor
                        ' are computed in ascending order.
                        If j = 0 Then
                            resLevels = True
                        Else
                            resLevels = False
                        End If

                        ' A failure on one floor shows a message, and the loop goes on to the next
                        ' floor.
                        Me.CALC_BuildingLoads(j, resLevels, MyI, MOD_3D_Project.Project3D)

                    Catch exx As Exception
                        MsgBox(exx.ToString, , MyProgName & ": ERROR GENERATING BUILDING LOADS AT OPEN FILE")
                    End Try
                Next
                ' Materials are generated once, after loads exist for all floors.
                Me.GenerateBuildingMat(True, MOD_3D_Project.Project3D)

            End If

        End Sub
        ''' <summary>
        ''' Reads the general parameter block: one line of 28 DIVS-separated values ending with
        ''' IncludeReliefLoad, then version-dependent extras, the three wall templates and three
        ''' sections. Nothing is caught here, so a malformed value throws out of String_ToBuilding
        ''' as well, since that call sits outside any Try.
        ''' </summary>
        Public Sub String_ToGeneralBuildingParameters(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)

            Dim x As Integer = e.IndexOf(DIVS, n)
            Dim p As String = e.Substring(n, x - n)
            ' The implicit conversion from text to Double follows Visual Basic's string conversion
            ' rules, which read numbers in the current culture's format.
            Dim d As Double = p
            Me.BeamDENS = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.ColDENS = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.DL = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.DLB = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.FloorT = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.FloorTB = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.FloorTBase = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.FootBx = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.FootBy = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)            'NOTE THAT THIS WORKS FOR FOOTING THICKNESS AND ALSO GRADE SLAB THICKENSS
            p = e.Substring(n, x - n)
            d = p
            Me.FootT = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.GradeEL = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.H = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.Hb = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            ' Flags arrive as the text "True" or "False" and convert implicitly to Boolean.
            Dim t As Boolean = p
            Me.HasBasementWalls = t
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            t = p
            Me.HasExteriorWalls = t
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            t = p
            Me.HasInteriorWalls = t
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.LL = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.LLB = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)            'PRESCRIBED NUMBER OF BASEMENTS
            p = e.Substring(n, x - n)
            Dim ix As Integer = p
            Me.nBasement = ix
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)            'PRESCRIBED NUMBER OF ABOVE GRADE FLOORS
            p = e.Substring(n, x - n)
            ix = p
            Me.nFloors = ix
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            ix = p
            Me.nXcol = ix
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            ix = p
            Me.nYcol = ix
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            Dim SHNAME As Boolean = p
            Me.ShowName = SHNAME
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.X0 = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.Y0 = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.Xwidth = d
            n = n + p.Length + 1

            x = e.IndexOf(DIVS, n)
            p = e.Substring(n, x - n)
            d = p
            Me.Ywidth = d
            n = n + p.Length + 1

            ' IncludeReliefLoad is the last value on the line, so its delimiter is vbCrLf and the
            ' cursor moves by 2.
            x = e.IndexOf(vbCrLf, n)
            p = e.Substring(n, x - n)
            t = p
            Me.IncludeReliefLoad = t
            n = n + p.Length + 2

            ' The THETA line exists only at version 8.0743 or later; for older files THETA keeps
            ' its current value.
            If MyVER >= 8.0743 Then
                x = e.IndexOf(vbCrLf, n)
                p = e.Substring(n, x - n)
                d = p
                Me.THETA = d
                n = n + p.Length + 2
            End If

            ' The three wall templates are read back to back on the shared cursor, in the order
            ' basement, exterior, interior.
            Me.BasementWall.String_ToBuildingWall(e, n, DIVS, MyVER)
            Me.ExteriorWall.String_ToBuildingWall(e, n, DIVS, MyVER)
            Me.InteriorWall.String_ToBuildingWall(e, n, DIVS, MyVER)

            ' Beam, grade beam and column sections follow in this fixed order, each continuing
            ' from n.
            String_ToBuildingSection(Me.BeamSec, e, n, DIVS)
            String_ToBuildingSection(Me.GradeBeam, e, n, DIVS)
            String_ToBuildingSection(Me.ColSec, e, n, DIVS)
            ' Four continuity flags share one line: the first three end at DIVS, the last at
            ' vbCrLf.
            If MyVER >= 12.79 Then
                Me.ExteriorWallBottom_Continuous = GetTextToCharNew(e, n, DIVS)
                Me.ExteriorWallLeft_Continuous = GetTextToCharNew(e, n, DIVS)
                Me.ExteriorWallRight_Continuous = GetTextToCharNew(e, n, DIVS)
                Me.ExteriorWallTop_Continuous = GetTextToCharNew(e, n, vbCrLf)

            End If
            ' Because 12.79 is below 12.8, a file at version 12.79 carries the continuity flags
            ' but not the damage fields.
            If MyVER >= 12.8 Then
                Me.DamageAnalysisMode = GetTextToCharNew(e, n, DIVS)
                Me.DSindex = GetTextToCharNew(e, n, vbCrLf)
            End If

        End Sub
        ''' <summary>
        ''' Appends the building to e in the layout String_ToBuilding reads. The ShortVersion
        ''' argument, not the field, decides whether the component grids are written, and it is
        ''' written first so the reader knows which layout follows.
        ''' </summary>
        Public Sub Building_ToString(ByRef e As String, ByRef ShortVersion As Boolean, ByRef DIVS As String, ByRef MyVER As Double)

            Dim i, j, k As Integer

            'DESCRIPTION:
            Dim p As String = Me.Name
            ' An empty name is written as a single space, so the reader gets " " back rather than
            ' an empty string.
            If p = "" Then p = " "
            e = e + p + vbCrLf

            ' Boolean concatenation writes "True" or "False", which the reader converts back
            ' implicitly.
            e = e & ShortVersion & vbCrLf

            'SAVE GENERAL PROPERTIES OF THE BUILDING
            Me.BldgGeneralParamTostring(e, DIVS, MyVER)

            'saving active floors
            Dim nfX As Integer
            Try
                ' The upper bound is written as the count, with -1 for a missing array, matching
                ' the reader's check on a negative value.
                If Me.IsActive Is Nothing Then nfX = -1 Else nfX = Me.IsActive.GetUpperBound(0)
                e = e & nfX & vbCrLf
                If nfX >= 0 Then
                    For i = 0 To nfX
                        e = e & Me.IsActive(i) & vbCrLf
                    Next i
                End If
            Catch ex As Exception

            End Try
            ' This threshold must match the one in String_ToBuilding, or every later field would
            ' be read one line off.
            If MyVER >= 18.02 Then e = e & Me.UseBaseSlab & vbCrLf

            If ShortVersion = False Then

                Dim nfY1 As Integer
                Dim nfb1 As Integer

                'FOOTINGS
                Try
                    ' A missing grid is written as -1 bounds, which the reader treats as an empty
                    ' section.
                    If Me.Foot Is Nothing Then
                        nfX = -1
                        nfY1 = -1
                    Else
                        nfX = Me.Foot.GetUpperBound(0)
                        nfY1 = Me.Foot.GetUpperBound(1)
                    End If
                    If nfX >= 0 And nfY1 >= 0 Then
                        e = e & nfX & DIVS & nfY1 & vbCrLf
                    Else
                        ' The header is written in the empty case as well so the reader consumes
                        ' it; the throw only skips the loop, and the Catch shows no message
                        ' because the counts are negative.
                        e = e & nfX & DIVS & nfY1 & vbCrLf
                        Throw New Exception
                    End If
                    For j = 0 To nfX
                        For i = 0 To nfY1
                            Me.Foot(j, i).FootingToString(e, DIVS, MyVER)
                        Next i
                    Next j

                Catch ex As Exception
                    If nfX >= 0 And nfY1 >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error saving footings for building")
                    End If
                End Try

                'FLOORS
                Try
                    If Me.Floors Is Nothing Then
                        nfX = -1
                        nfY1 = -1
                        nfb1 = -1
                    Else
                        nfX = Me.Floors.GetUpperBound(0)
                        nfY1 = Me.Floors.GetUpperBound(1)
                        nfb1 = Me.Floors.GetUpperBound(2)
                    End If

                    If nfX >= 0 And nfY1 >= 0 And nfb1 >= 0 Then
                        e = e & nfX & DIVS & nfY1 & DIVS & nfb1 & vbCrLf
                    Else
                        e = e & nfX & DIVS & nfY1 & DIVS & nfb1 & vbCrLf
                        Throw New Exception
                    End If
                    ' The loop order must match String_ToBuilding's, since floors are read back by
                    ' position.
                    For k = 0 To nfb1
                        For j = 0 To nfX
                            For i = 0 To nfY1
                                Me.Floors(j, i, k).ToString(e, DIVS)
                            Next i
                        Next j
                    Next k

                Catch ex As Exception
                    If nfX >= 0 And nfY1 >= 0 And nfb1 >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error saving floors for building")
                    End If
                End Try

                'COLUMNS
                Try
                    If Me.Columns Is Nothing Then
                        nfX = -1
                        nfY1 = -1
                        nfb1 = -1
                    Else
                        nfX = Me.Columns.GetUpperBound(0)
                        nfY1 = Me.Columns.GetUpperBound(1)
                        nfb1 = Me.Columns.GetUpperBound(2)
                    End If

                    If nfX >= 0 And nfY1 >= 0 And nfb1 >= 0 Then
                        e = e & nfX & DIVS & nfY1 & DIVS & nfb1 & vbCrLf
                    Else
                        e = e & nfX & DIVS & nfY1 & DIVS & nfb1 & vbCrLf
                        Throw New Exception
                    End If
                    For k = 0 To nfb1
                        For j = 0 To nfX
                            For i = 0 To nfY1
                                Me.Columns(j, i, k).ToString(e, DIVS, MyVER)
                            Next i
                        Next j
                    Next k

                Catch ex As Exception
                    If nfX >= 0 And nfY1 >= 0 And nfb1 >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error saving columns for building")
                    End If
                End Try

                'WALLS
                Try
                    ' GetUpperBound on a missing array throws; the inner Catch turns that into a
                    ' count of -1.
                    Try
                        nfX = Me.Walls.GetUpperBound(0)
                    Catch ex As Exception
                        nfX = -1
                    End Try

                    e = e & nfX & vbCrLf
                    If nfX >= 0 Then
                        For i = 0 To nfX
                            Me.Walls(i).ToString(e, DIVS, MyVER)
                        Next i
                    Else
                        ' With -1 already written, this throw only skips to the Catch. Its message
                        ' check uses nfX together with nfY1 and nfb1 left by the columns section.
                        Throw New Exception("")
                    End If
                Catch ex As Exception
                    If nfX >= 0 And nfY1 >= 0 And nfb1 >= 0 Then
                        MsgBox(ex.ToString, , MyProgName & ": Error saving building wall " & i)
                    End If
                End Try

                'BEAMS
                Try
                    Try
                        nfX = Me.Beams.GetUpperBound(0)
                    Catch ex As Exception
                        nfX = -1
                    End Try

                    e = e & nfX & vbCrLf
                    If nfX >= 0 Then
                        For i = 0 To nfX
                            Me.Beams(i).ToString(e, DIVS, MyVER)
                        Next i
                    Else
                        Throw New Exception("")
                    End If
                    i = i
                Catch ex As Exception
                    ' A message appears only when the failure happened at a beam index inside the
                    ' written range; an empty beam section leaves nfX at -1 and stays silent.
                    If nfX >= 0 And i <= nfX Then
                        MsgBox(ex.ToString, , MyProgName & ": Error saving building beam " & i)
                    End If
                End Try

            End If

        End Sub

#End Region

    End Class


End Module
