' Reads one RT_Wall record from a delimited text stream into an existing RT_Wall. It starts at a
' given index and returns the index just past everything it consumed, so the caller can go on to
' the next record. Fields come in a fixed order, split by DIVS within a line and ended by vbCrLf
' at line ends. The version number MyVER decides which later sections exist in the stream; for
' older versions, defaults are filled in instead. After the outline points are read, the wall
' geometry and reinforcement lines are rebuilt from them, and embedded XML blocks are handed to
' their own readers.
Imports HelixPile.MOD_Walls

Partial Module MOD_RT_WALL



#Region "OLD"


    ''' <summary>
    ''' Fills R in place and returns the index after the record. Every advance adds the field length
    ''' plus 1 for DIVS, so DIVS must be exactly one character. MyVER must match the version the
    ''' stream was written with, because a mismatch shifts every later field. W, MyI and Wsec are
    ''' only read to rebuild geometry, units and fallback rebar.
    ''' </summary>
    Public Function StringToRT_wall(ByRef R As RT_Wall,
                                    nST As Integer,
                                    ByRef e As String,
                                    ByRef W As MOD_WallResults.WallInstance,
                                    ByRef DIVS As String, MyVER As Double, ByRef MyI As MODprojectInfo.ProjectInformation,
                                    ByRef Wsec As Wall) As Integer

        Dim StIn As String
        Dim iDv As Integer

        ' The function's own name serves as the read cursor throughout, so its final value is what
        ' the caller receives.
        StringToRT_wall = nST

        iDv = nST
        ' This needs at least 50 characters from nST onward; otherwise Substring throws
        ' ArgumentOutOfRangeException before any field is read.
        StIn = e.Substring(nST, 50)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        ' Take e = "12;5;..." with DIVS ";" and nST 0: iDv is 2, StIn is "12", and the cursor
        ' moves to 3, the start of "5". Every later field repeats this step.
        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.B = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.H = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Th = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Tk = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Ts = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Tt = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Xh = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Xk = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Xs = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Xt = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)


        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Yk = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        ' Ys is the last field on its line, so its end is searched at vbCrLf rather than DIVS.
        iDv = e.IndexOf(vbCrLf, StringToRT_wall)


        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.Ys = StIn
        ' This adds 2 instead of 1 because the line break vbCrLf is two characters.
        StringToRT_wall = StringToRT_wall + (StIn.Length + 2)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.UseBackSlope = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.UseFrontSlope = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)
        iDv = e.IndexOf(vbCrLf, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.UseKey = StIn
        StringToRT_wall = StringToRT_wall + (StIn.Length + 2)
        iDv = e.IndexOf(DIVS, StringToRT_wall)

        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)

        ' These five fields go through CInt, which rounds a decimal text such as "2.5" to 2 and
        ' throws on non-numeric text. Such a failure reaches the caller directly.
        R.IboTR = CInt(StIn)
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

        iDv = e.IndexOf(DIVS, StringToRT_wall)
        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.iKey1 = CInt(StIn)
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

        iDv = e.IndexOf(DIVS, StringToRT_wall)
        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.iKey2 = CInt(StIn)
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

        iDv = e.IndexOf(DIVS, StringToRT_wall)
        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
        R.iTopL = CInt(StIn)
        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

        iDv = e.IndexOf(vbCrLf, StringToRT_wall)
        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)

        R.iTopR = CInt(StIn)
        StringToRT_wall = StringToRT_wall + (StIn.Length + 2)


        ' From here on, any parse error is passed on to the caller once caught below. Fields not
        ' yet read keep their earlier values or defaults. Before this point, a
        ' missing separator makes Substring throw to the caller.
        Try

            ' IEnd is the upper bound of the outline point arrays, so IEnd 3 means four point
            ' lines follow.
            iDv = e.IndexOf(vbCrLf, StringToRT_wall)
            StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
            Dim IEnd As Integer
            IEnd = CInt(StIn)
            StringToRT_wall = StringToRT_wall + (StIn.Length + 2)

            Dim i As Integer
            Dim iNext As Integer


            ' A negative IEnd leaves R.x and R.y as they were and consumes no point lines.
            If IEnd >= 0 Then
                ' ReDim Preserve keeps values already at indices up to IEnd and drops any above
                ' it.
                ReDim Preserve R.x(IEnd)
                ReDim Preserve R.y(IEnd)

                ' Each point line holds x, then DIVS, then y, then vbCrLf.
                For i = 0 To IEnd
                    iDv = e.IndexOf(DIVS, StringToRT_wall)
                    StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)

                    R.x(i) = CDbl(StIn)
                    StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                    iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                    StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)

                    R.y(i) = CDbl(StIn)
                    StringToRT_wall = StringToRT_wall + (StIn.Length + 2)
                Next
            End If


            ' Streams from 8.061 or earlier have no line for these flags, so fixed values are set
            ' and nothing is consumed.
            If MyVER <= 8.061 Then
                R.UseStem = True
                R.UseToe = True
                R.UseHeel = True
                R.DrainBackFace = False
                R.UseDriveAtBackEdge = False
            ElseIf MyVER >= 8.062 Then

                ' Five flags follow on one line, in the stream order stem, toe, heel,
                ' drive-at-back-edge, drain. CBool accepts "True"/"False" or numeric text, where 0
                ' gives False.
                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.UseStem = CBool(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)


                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.UseToe = CBool(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.UseHeel = CBool(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.UseDriveAtBackEdge = CBool(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.DrainBackFace = CBool(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 2)
            End If

            ' From 8.069, one line carries the shrink bar name, D, Ast, ShrinkS and the count
            ' nRshrink.
            If MyVER >= 8.069 Then
                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.REB_Shrink.Name = StIn
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.REB_Shrink.D = StIn
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.REB_Shrink.Ast = StIn
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.REB_ShrinkS = StIn
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.nRshrink = CInt(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 2)
            Else
                ' Older streams get one shrink bar with these values and a spacing of 12.
                R.REB_Shrink.Ast = 1 'cm2/m
                R.REB_Shrink.D = 1
                R.REB_Shrink.Name = "N"
                R.REB_ShrinkS = 12
                R.nRshrink = 1
            End If

            Try
                ' Any exception from rebuilding the path and lines is discarded, so a geometry
                ' failure does not stop the rest of the record being read.
                Set_RT_WallPath(R, W, MyI, MOD_3D_Project.Project3D)

                Set_RT_Wall_Lines(R, W)
            Catch ex As Exception
            End Try

            Dim IE As Integer

            If MyVER <= 8.061 Then
                ' Old streams carry no rebar set list, so the set count comes from the upper bound
                ' of R.RL, raised to at least 0. If R.RL is Nothing, GetUpperBound throws, and the
                ' outer handler passes that to the caller.
                IE = R.RL.GetUpperBound(0)
                If IE <= 0 Then
                    IE = 0
                End If
                R.ResizeReinforcementSet(IE, True)

                For i = 0 To IE
                    R.RebarSets(i).Use = True
                    R.RebarSets(i).N = 1
                    ' Ast is the bar count times the single-bar area. For example, REB_N(i) = 4
                    ' and REB(i).Ast = 1.13 give 4.52.
                    R.RebarSets(i).Ast = R.REB_N(i) * R.REB(i).Ast
                Next

            ElseIf MyVER >= 8.062 Then
                ' A line holding the upper bound of the stored rebar sets comes first. A value of
                ' -1 means none are stored, and the sets are derived below instead.
                iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                IE = CInt(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 2)

                If IE >= 0 Then

                    R.ResizeReinforcementSet(IE, True)


                    For i = 0 To IE

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).Use = CBool(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).R.Name = StIn
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).R.D = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).Ast = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        ' The fifth field is also written to Ast, replacing the fourth. Both must
                        ' still be consumed to keep the cursor aligned with the eight fields per
                        ' line.
                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).Ast = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).C = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(DIVS, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).N = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                        iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                        StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                        R.RebarSets(i).Space = CDbl(StIn)
                        StringToRT_wall = StringToRT_wall + (StIn.Length + 2)

                        ' The name assigned here comes from R.REB(i) and replaces the one just
                        ' read. Replace swaps every occurrence of the letter, not only the leading
                        ' one, with GREEK_PHI.
                        If R.REB(i).Name.StartsWith("D") Then
                            R.RebarSets(i).R.Name = R.REB(i).Name.Replace("D", GREEK_PHI)
                        End If
                        If R.REB(i).Name.StartsWith("F") Then
                            R.RebarSets(i).R.Name = R.REB(i).Name.Replace("F", GREEK_PHI)
                        End If

                    Next

                Else


                    Try
                        ' If R.RL cannot give an upper bound, one set at index 0 is made.
                        IE = R.RL.GetUpperBound(0)
                    Catch ex As Exception
                        IE = 0
                    End Try


                    R.ResizeReinforcementSet(IE, True)


                    For i = 0 To IE
                        R.RebarSets(i).Use = True
                        R.RebarSets(i).R = Wsec.Diaphragm(0).RSbot(0).R
                        R.RebarSets(i).C = Wsec.Diaphragm(0).RSbot(0).C
                        R.RebarSets(i).N = 1
                        If Wsec.Diaphragm(0).RSbot(0).N >= 1 Then
                            ' Spacing is the diaphragm's Bf shared among its bottom bars, rounded
                            ' to two decimals. For example, Bf 100 with N 8 gives 12.5, while N
                            ' below 1 falls back to 12.
                            R.RebarSets(i).Space = Math.Round(Wsec.Diaphragm(0).Bf / Wsec.Diaphragm(0).RSbot(0).N, 2)
                        Else
                            R.RebarSets(i).Space = 12
                        End If
                        R.RebarSets(i).Ast = R.REB_N(i) * R.REB(i).Ast
                    Next
                End If


            End If
            ' From 8.08, one line holds the concrete material index and the steel index; older
            ' streams get 0 for both.
            If MyVER >= 8.08 Then

                iDv = e.IndexOf(DIVS, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.ConcMatIndex = CInt(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 1)

                iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.ConcSteelIndex = CInt(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 2)

            Else

                R.ConcMatIndex = 0
                R.ConcSteelIndex = 0

            End If

            ' From 9.051, Type has a line of its own; older streams get 0.
            If MyVER >= 9.051 Then

                iDv = e.IndexOf(vbCrLf, StringToRT_wall)
                StIn = e.Substring(StringToRT_wall, iDv - StringToRT_wall)
                R.Type = CInt(StIn)
                StringToRT_wall = StringToRT_wall + (StIn.Length + 2)

            Else

                R.Type = 0

            End If

            Dim GT As Boolean

            If MyVER >= 12.73 Then

                ' Five fields are read here, with the fifth ended by vbCrLf. The first decides GT,
                ' which sets GeneralType below.
                GT = GetTextToCharNew(e, StringToRT_wall, DIVS)
                R.WidthH = GetTextToCharNew(e, StringToRT_wall, DIVS)
                R.SpaceH = GetTextToCharNew(e, StringToRT_wall, DIVS)
                R.Sact = GetTextToCharNew(e, StringToRT_wall, DIVS)
                R.Spass = GetTextToCharNew(e, StringToRT_wall, vbCrLf)
            Else
                GT = False
                R.WidthH = 1
                R.SpaceH = 1
                R.Sact = 1
                R.Spass = 1
            End If


            ' GeneralType is 1 when GT is set and 0 otherwise. A stream of 18.14 or later
            ' overwrites it further down with a stored value.
            R.GeneralType = 0
            If GT Then
                R.GeneralType = 1
            End If

            ' These are reset first, so records older than 17.27 end up with no user points rather
            ' than points left from before.
            R.UserPT.Clear()
            R.useUserPTS = False

            If MyVER >= 17.27 Then

                R.Name = GetTextToCharNew(e, StringToRT_wall)
                R.useUserPTS = GetTextToCharNew(e, StringToRT_wall)

                Dim IPN As Integer
                ' IPN is a count, not an upper bound, so 0 or less reads no point entries.
                IPN = GetTextToCharNew(e, StringToRT_wall)
                If IPN >= 1 Then
                    Dim iP As Integer

                    For iP = 0 To IPN - 1

                        Dim DP As New Dpoint
                        DP.X = GetTextToCharNew(e, StringToRT_wall, DIVS)
                        DP.Y = GetTextToCharNew(e, StringToRT_wall)
                        R.UserPT.Add(DP)
                    Next

                End If


            End If

            Dim CUNIT As Integer
            CUNIT = MyI.UnitSystem

            Try
                ' There is one shrink position per rebar set. With zero sets, ReDim to -1 gives an
                ' empty array and the loop does not run.
                ReDim Preserve R.REB_ShrX(R.RebarSets.Count - 1)
                IE = R.REB_ShrX.GetUpperBound(0)
                Dim iB As Integer
                For i = 0 To IE
                    iB = i + 1
                    ' Set i uses the outline segment from point i to point i+1, with cover
                    ' REB_C(i) passed once positive and twice negated. If the outline has too few
                    ' points, the index exception ends the loop, the handler swallows it, and the
                    ' remaining sets stay as they were.
                    SetNormalLine_Reinforcement(R.REB(i), R.REB_Shrink, R.REB_ShrinkS, R.REB_ShrX(i).X, R.REB_ShrX(i).Y, R.x(i), R.x(iB), R.y(i), R.y(iB), R.REB_C(i), -R.REB_C(i), -R.REB_C(i), CUNIT, MyI)
                Next
            Catch ex As Exception

            End Try

            ' Names from R.REB that start with "D", and a shrink name starting with "D", get
            ' GREEK_PHI in place of each "D".
            If R.RebarSets IsNot Nothing Then
                For i = 0 To R.RebarSets.Count - 1
                    If R.REB(i).Name.StartsWith("D") Then
                        R.RebarSets(i).R.Name = R.REB(i).Name.Replace("D", GREEK_PHI)

                    End If
                Next
                If R.REB_Shrink.Name.StartsWith("D") Then
                    R.REB_Shrink.Name = R.REB_Shrink.Name.Replace("D", GREEK_PHI)

                End If

            End If

            ' The "F" prefix check on the shrink name runs even when RebarSets is Nothing.
            If R.REB_Shrink.Name.StartsWith("F") Then
                R.REB_Shrink.Name = R.REB_Shrink.Name.Replace("F", GREEK_PHI)
            End If

            ' Sections are laid out in the stream in the order they appear in this code, not in
            ' version order. The cap fields (20.09) and cope fields (20.11) come before the 18.14
            ' section.
            If MyVER >= 20.09 Then
                R.UseCap = GetTextToCharNew(e, StringToRT_wall)
                R.h1_cap = GetTextToCharNew(e, StringToRT_wall)
                R.h2_cap = GetTextToCharNew(e, StringToRT_wall)
                R.L1_cap = GetTextToCharNew(e, StringToRT_wall)
                R.L2_cap = GetTextToCharNew(e, StringToRT_wall)
            Else
                ' Only unit systems above 1 get these cap defaults. For example, B = 10 gives
                ' L1_cap 7. Other unit systems keep what R already held.
                If MyI.UnitSystem > 1 Then
                    R.h1_cap = 2.5
                    R.h2_cap = 2.5
                    R.L1_cap = R.B - 3
                    R.L2_cap = 4.0
                End If
            End If

            If MyVER >= 20.11 Then
                R.CopeTop = GetTextToCharNew(e, StringToRT_wall)
                R.AngleCope = GetTextToCharNew(e, StringToRT_wall)
                R.Hcope = GetTextToCharNew(e, StringToRT_wall)
            Else
                R.CopeTop = False
            End If

            If MyVER >= 18.14 Then

                R.GeneralType = GetTextToCharNew(e, StringToRT_wall)
                R.PilesAreFixed = GetTextToCharNew(e, StringToRT_wall)
                R.AbutmentWidth = GetTextToCharNew(e, StringToRT_wall)

                ' A value of 0 or more means an embedded FootingPiles XML block follows.
                If GetTextToCharNew(e, StringToRT_wall) >= 0 Then
                    Dim jz, [wEnd], wd As Integer

                    jz = StringToRT_wall
                    ' The block text starts three characters past the cursor.
                    jz = jz + 3
                    ' The end of the block is the next marker found by IndexOfGetDaggerSymbol.
                    ' When there is none, the end is just after the closing "</FootingPiles>" tag.
                    ' If that tag is also missing, wd becomes -1 + 15 = 14, and Substring throws.
                    wd = IndexOfGetDaggerSymbol(e, jz)
                    If wd < 0 Then
                        wd = e.IndexOf("</FootingPiles>", StringToRT_wall)
                        wd = wd + ("</FootingPiles>").Length
                        [wEnd] = wd
                    Else
                        [wEnd] = wd - 1
                    End If

                    ' With a marker at 600, the text runs from jz to index 598, dropping the
                    ' character before the marker. In the tag case it runs through the end of the
                    ' tag.
                    StIn = e.Substring(jz, [wEnd] - jz)


                    R.readXMLString(StIn)

                    ' The cursor moves two characters past wd, skipping the marker or the
                    ' characters after the tag.
                    StringToRT_wall = wd + 2


                End If

            End If

            If MyVER >= 20.08 Then

                R.Quay_Nx = GetTextToCharNew(e, StringToRT_wall)
                R.Quay_Ny = GetTextToCharNew(e, StringToRT_wall)
                R.Quay_TwallExternal = GetTextToCharNew(e, StringToRT_wall)
                R.Quay_TwallInternal = GetTextToCharNew(e, StringToRT_wall)
                R.Quay_Tceiling = GetTextToCharNew(e, StringToRT_wall)
                R.Quay_Tfloor = GetTextToCharNew(e, StringToRT_wall)

            Else

                ' Only unit systems above 1 get these wall thickness defaults; the other Quay
                ' fields keep their values.
                If MyI.UnitSystem > 1 Then
                    R.Quay_TwallExternal = 1.2
                    R.Quay_TwallInternal = 1.0
                End If

            End If
            ' This is cleared on every call, so streams older than 20.07 load with no infill
            ' zones.
            R.InfillZones.Clear()
            If MyVER >= 20.07 Then
                Dim ISI As Integer
                ISI = GetTextToCharNew(e, StringToRT_wall)
                If ISI >= 0 Then
                    Dim jz, [wEnd], wd As Integer

                    jz = StringToRT_wall
                    ' The same block-locating scheme as FootingPiles is used, this time with the
                    ' "</InfillZones>" closing tag.
                    jz = jz + 3
                    wd = IndexOfGetDaggerSymbol(e, jz)
                    If wd < 0 Then
                        wd = e.IndexOf("</InfillZones>", StringToRT_wall)
                        wd = wd + ("</InfillZones>").Length
                        [wEnd] = wd
                    Else
                        [wEnd] = wd - 1
                    End If

                    StIn = e.Substring(jz, [wEnd] - jz)


                    R.readXMLStringInfillZones(StIn)

                    StringToRT_wall = wd + 2


                End If


            End If

            ' Blocks is cleared on every call. From 20.16, the segment block XML is located the
            ' same way and read straight into R.Blocks.
            R.Blocks.Clear()
            If MyVER >= 20.16 Then
                Dim ISI As Integer
                ISI = GetTextToCharNew(e, StringToRT_wall)
                If ISI >= 0 Then
                    Dim jz, [wEnd], wd As Integer

                    jz = StringToRT_wall
                    jz = jz + 3
                    wd = IndexOfGetDaggerSymbol(e, jz)
                    If wd < 0 Then
                        wd = e.IndexOf("</SegmentBlocks>", StringToRT_wall)
                        wd = wd + ("</SegmentBlocks>").Length
                        [wEnd] = wd
                    Else
                        [wEnd] = wd - 1
                    End If

                    StIn = e.Substring(jz, [wEnd] - jz)


                    SegmentalBlock.readXMLStringSegmentBlocks(StIn, R.Blocks)

                    StringToRT_wall = wd + 2


                End If


            End If
            iDv = iDv
        Catch ex As Exception
            ' A bare Throw passes the original exception on with its stack trace intact.
            Throw

        End Try


    End Function

#End Region


End Module
