' SurfaceLine members here edit and query a polyline held in the PT array, whose points carry a
' horizontal X and a vertical Y (reported as Z by the bounds functions), and turn design-section
' layer data into drawn tables and labels. Point edits such as Split_Line, AddPoint, ResetPoints
' and Move change PT in place, and PathLineIntersections, the bounds functions and GenerateTable
' then read that same array. DrawSoilPropertyTableDeepEX maps each entry of DS.LayerLines through
' ReturnMyIndex to an entry of Soils and fills a row-by-column string grid for DrawTableGR. The
' boring helpers fill empty borings from the first layer line.
Partial Module ModBorings

    Partial Public Class SurfaceLine

        'GROUP A
        Private Sub Split_Line(ByRef X As Double, ByRef nL As Integer)
            Dim i As Integer
            Dim j As Integer
            Dim y As Double
            Dim nLnew As Integer
            ' Inserts a point at X inside the segment that strictly contains it, taking its Y from
            ' Y_Surface, and returns the segment's left index in nL. If X equals an existing
            ' vertex or lies outside the line, no segment matches and the sub returns with PT and
            ' nL unchanged. Example: with X values 0, 10, 20 and X = 15, nL becomes 1 and the new
            ' point is stored at index 2.
            j = PT.GetUpperBound(0)
            ' Only a segment whose X rises from i to i+1 can match, and the first match is used.
            For i = 0 To j - 1
                If X > PT(i).X And X < PT(i + 1).X Then
                    nL = i  'get the index for me, if I am here I betweenP(i) and P(i+1)
                    GoTo OUTSect
                End If
            Next i
            Exit Sub
OUTSect:
            If X = PT(nL + 1).X Or X = PT(nL).X Then Exit Sub  'the point is existing alreay
            nLnew = nL + 1
            'add a new segment at index nL+1
            y = Y_Surface(X)
            j = PT.GetUpperBound(0)
            ReDim Preserve PT(j + 1)
            ' Copies run from the end backward so that no point is overwritten before it has been
            ' moved up; index nL+1 is then free for the new point.
            For i = j To nL + 1 Step -1
                PT(i + 1).X = PT(i).X
                PT(i + 1).Y = PT(i).Y
            Next i
            PT(nLnew).X = X   'add the New Point
            PT(nLnew).Y = y
        End Sub

        Public Sub Move(ByVal DX As Double, ByVal DZ As Double)
            ' Any error, such as PT being Nothing, is swallowed and leaves the line unmoved.
            Try
                Dim j As Integer
                For j = 0 To PT.GetUpperBound(0)
                    PT(j).X = PT(j).X + DX
                    PT(j).Y = PT(j).Y + DZ
                Next j
            Catch ex As Exception
            End Try
        End Sub
        Public Sub MoveCoordinates(ByRef DX As Double, ByRef DZ As Double, ByRef SL As SurfaceLine)
            ' Shifts the points of the line passed in SL rather than Me, with no handler, so a
            ' line whose PT is Nothing raises an error to the caller.
            Dim j As Integer
            For j = 0 To SL.PT.GetUpperBound(0)
                SL.PT(j).X = SL.PT(j).X + DX
                SL.PT(j).Y = SL.PT(j).Y + DZ
            Next j
        End Sub
        Public Sub MoveCoordinates(ByRef DX As Double, ByRef DZ As Double, ByRef SL() As SurfaceLine)
            ' Each line is shifted through the single-line overload; an error ends the loop, so
            ' lines before the failing one stay moved and those after it do not.
            Try
                Dim j As Integer
                For j = 0 To SL.GetUpperBound(0)
                    SL(j).MoveCoordinates(DX, DZ, SL(j))
                Next j
            Catch ex As Exception
            End Try
        End Sub
        Public Sub InsertInArray(ByRef SL As List(Of SurfaceLine), ByRef iIns As Integer, ByRef SLinsert As SurfaceLine)
            ' List.Insert accepts iIns up to SL.Count, which appends; a larger index throws.
            SL.Insert(iIns, SLinsert)
        End Sub

        Public Sub MoveWithinArray(ByRef SL As List(Of SurfaceLine), ByRef i1 As Integer, ByRef i2 As Integer)
            ' The three Copy calls go through a temporary so that the contents of positions i1 and
            ' i2 are exchanged, while the list keeps the same two objects at those positions.
            Dim i As Integer, myTEMP As New SurfaceLine
            myTEMP.Copy(SL(i1), myTEMP)

            SL(i2).Copy(SL(i2), SL(i1))

            myTEMP.Copy(myTEMP, SL(i2))

        End Sub

        Public Sub DeleteFromArray(ByRef SL As List(Of SurfaceLine), ByRef i1 As Integer)
            ' An invalid i1 is ignored and the list is left as it was.
            On Error GoTo FastExit
            SL.RemoveAt(i1)
FastExit:
        End Sub

        Public Sub AddPoint(ByRef myx As Double, ByRef myy As Double)
            ' Starting at -1 makes an empty line grow to a single point at index 0.
            Dim np As Integer = -1
            If PT IsNot Nothing Then
                np = PT.GetUpperBound(0)
            End If
            np = np + 1
            Call ResetPoints(np, True)
            PT(np).X = myx : PT(np).Y = myy
        End Sub

        Public Sub ResetPoints(ByRef nP As Integer, Preserve As Boolean)
            ' nP is an upper bound, so the array ends up with nP+1 points; a negative value clears
            ' PT. Without Preserve every point is reset to zero.
            If nP < 0 Then
                PT = Nothing
            Else
                If Preserve = True Then
                    ReDim Preserve PT(nP)
                Else
                    ReDim PT(nP)
                End If
            End If
        End Sub

        Public Function PointIsCloseToStart(ByRef xCUR As Double, ByRef yCUR As Double, ByRef TOL As Double) As Boolean
            If PT Is Nothing Then
                PointIsCloseToStart = False
            Else
                ' True only when both coordinates of the first point are within TOL; an empty line
                ' is never close.
                If VAL_IsWithinTolerance(xCUR, PT(0).X, TOL) = True And VAL_IsWithinTolerance(yCUR, PT(0).Y, TOL) = True Then
                    PointIsCloseToStart = True
                Else
                    PointIsCloseToStart = False
                End If
            End If
        End Function
        Public Function ReturnMaxX() As Double
            ' Seeds the result with the first point and scans all points; when PT is Nothing or
            ' empty the error is swallowed and the function returns 0.
            Try
                Dim i As Integer
                Dim j As Integer = PT.GetUpperBound(0)
                ReturnMaxX = PT(0).X
                For i = 0 To j
                    ReturnMaxX = Math.Max(PT(i).X, ReturnMaxX)
                Next i
            Catch ex As Exception : End Try
        End Function
        Public Function ReturnMinX() As Double
            Try
                Dim i As Integer
                Dim j As Integer = PT.GetUpperBound(0)
                ReturnMinX = PT(0).X
                For i = 0 To j
                    ReturnMinX = Math.Min(PT(i).X, ReturnMinX)
                Next i
            Catch ex As Exception : End Try
        End Function
        ''' <summary>
        ''' The vertical bounds read the Y field, which holds the elevation.
        ''' </summary>
        Public Function ReturnMaxZ() As Double
            Try
                Dim i As Integer
                Dim j As Integer = PT.GetUpperBound(0)
                ReturnMaxZ = PT(0).Y
                For i = 0 To j
                    ReturnMaxZ = Math.Max(PT(i).Y, ReturnMaxZ)
                Next i
            Catch ex As Exception : End Try
        End Function
        Public Function ReturnMinZ() As Double
            Try
                Dim i As Integer
                Dim j As Integer = PT.GetUpperBound(0)
                ReturnMinZ = PT(0).Y
                For i = 0 To j
                    ReturnMinZ = Math.Min(PT(i).Y, ReturnMinZ)
                Next i
            Catch ex As Exception : End Try
        End Function


        ''' <summary>
        ''' Builds a string grid indexed (row, column): column 0 holds row labels, column 1 units,
        ''' and each layer line i fills column i+2. Rows 0 to 5 are always filled, and optional
        ''' blocks (rock, springs, FE, nails) are stacked below them in that order, each starting at
        ''' nOFFSET. Brushes are created per column, passed to DrawTableGR and disposed at the end.
        ''' </summary>
        Public Sub DrawSoilPropertyTableDeepEX(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, MyXo As Integer, MyZo As Integer, ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef MyFont As Font, ByRef MyFcolor As Color, ByRef Soils As List(Of Soil), Optional SetTransparent As Boolean = False, Optional TranLev As Integer = 100)
            Dim S(,) As String
            Dim nCount, nRows, i, n, j As Integer
            Dim TXT, UcString, CuString, FRstring, CCstring, CRstring As String
            Dim nOFFSET As Integer
            Dim Inudi_SU, Inudi_GSI, Inudi_QU As Boolean
            Dim FONTopt As New Font(MyFont.FontFamily, 6, FontStyle.Regular)
            Dim UND_USED As Boolean
            Dim ROCK_USED As Boolean
            Dim USE_SPRINGS As Boolean = DS.UseSprings
            Dim DIG_ROUND As Integer = 2

            ' nRows is an upper bound, so 5 gives six base rows; each optional block below must
            ' add as many rows as it later writes, or the writes would run past the ReDim.
            nRows = 5
            For i = 0 To DS.LayerLines.Count - 1
                ' Six rock rows are reserved once if any layer is type 5 with a rock strength
                ' model above 0.
                If Soils(DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)).SoilType = 5 Then
                    If Soils(DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)).RockStrengthModel > 0 Then
                        nRows += 6
                        ROCK_USED = True
                        Exit For
                    End If
                End If
            Next i
            If DS.UseSprings = True Then nRows += 3
            If DS.UseFE() Then
                nRows += 1
            End If
            If DS.SoilNails.Count <> 0 Then
                If DS.Stages(MyN).AnalyzeSlopeStability = True Then
                    nRows = nRows + 6
                    Inudi_SU = True
                End If
            End If
            ' nCount is the last column index: two header columns plus one per layer line.
            nCount = DS.LayerLines.Count - 1 + 2

            'DESIGN
            ReDim S(nRows, nCount)
            Dim myBrushes(nCount) As Brush
            myBrushes(0) = New SolidBrush(MyFcolor)
            i = 0
            S(0, i) = "Soil"
            S(1, i) = "γt"
            S(2, i) = "c'"
            S(3, i) = "Su"
            S(4, i) = "ɸ'"
            S(5, i) = "OCR"

            i = 1
            myBrushes(1) = New SolidBrush(MyFcolor)
            S(0, i) = "Name"
            S(1, i) = "(" & DS.ProjectInfo.UnitDS & ")"
            S(2, i) = "(" & DS.ProjectInfo.UnitC & ")"
            S(3, i) = "(" & DS.ProjectInfo.UnitC & ")"
            S(4, i) = "(deg)"
            S(5, i) = " "

            For i = 0 To DS.LayerLines.Count - 1
                j = i + 2
                n = DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)
                ' With SetTransparent, the soil color is drawn with alpha TranLev.
                If SetTransparent = True Then
                    myBrushes(j) = New SolidBrush(Color.FromArgb(TranLev, Soils(n).Color))
                Else
                    myBrushes(j) = New SolidBrush(Soils(n).Color)
                End If

                'get input strings
                CuString = Math.Round(Soils(n).c, 2)
                CRstring = Math.Round(Soils(n).Su, 2)

                FRstring = Math.Round(Soils(n).FR, 1)

                ' For rock layers with a strength model, c and friction cells show model labels
                ' instead of numbers; Su keeps its value.
                If Soils(n).SoilType = 5 Then
                    Select Case Soils(n).RockStrengthModel
                        Case 1
                            FRstring = "HB"
                            CuString = "mb, s"
                        Case 2, 3
                            CuString = "GSI"
                            FRstring = "HB"
                    End Select
                End If
                'Undrained Parms.
                Dim ForceSUString, ForceFR As Boolean
                ForceSUString = False
                ForceFR = False
                ' For type 1 soils the stage's UndrainedAnalysis decides the displayed parameters:
                ' 0 shows drained values with Su as "-", 1 forces undrained (friction 0, c "-"),
                ' and 2 uses each soil's IsUndrained flag. In the drained branch of mode 2, Su
                ' keeps its numeric value. Other soil types show no suffix and Su as " - ".
                If Soils(n).SoilType = 1 Then
                    Select Case DS.Stages(MyN).UndrainedAnalysis
                        Case 0 'Drained always
                            UcString = " (DR.)"
                            FRstring = Math.Round(Soils(n).FR, 1)
                            CRstring = "-"

                        Case 1 'always undrained
                            UcString = " (UND.)"
                            FRstring = 0
                            CuString = "-"
                            ForceSUString = True
                            ForceFR = True

                        Case 2 'do Mixed
                            If Soils(n).IsUndrained = True Then
                                FRstring = 0
                                UcString = " (UND.)"
                                CuString = "-"
                                ForceSUString = True
                                ForceFR = True
                            Else
                                UcString = " (DR.)"

                            End If

                    End Select
                Else
                    UcString = " "
                    CRstring = " - "
                End If
                ' With springs and no slope stability, c and friction of type 1 soils are blanked.
                If DS.UseSprings = True And DS.Stages(MyN).AnalyzeSlopeStability = False And Soils(n).SoilType = 1 Then
                    CuString = " - "
                    FRstring = " - "
                End If
                ' For forced-undrained clays with a slope model, Su becomes start value plus slope
                ' times GREEK_Sigma'vo, capped by Su; e.g. SuStart 10, slope 0.25, Su 50 gives
                ' "10+0.25" & GREEK_Sigma & "'vo <50".
                If USE_SPRINGS = False Then
                    If Soils(n).SoilType = 1 And ForceFR = True Then
                        If Soils(n).UseClaySVEslope = True Then
                            CRstring = Math.Round(Soils(n).SuStart, DIG_ROUND) & "+" & Math.Round(Soils(n).fClaySVEslope, 3) & GREEK_Sigma & "'vo <" & Math.Round(Soils(n).Su, DIG_ROUND)
                        End If
                    End If
                End If
                ' The drainage suffix is appended to the soil name in row 0.
                S(0, j) = Soils(n).Name & UcString
                S(1, j) = Math.Round(Soils(n).gt, 2)
                S(2, j) = CuString
                S(3, j) = CRstring
                S(4, j) = FRstring
                S(5, j) = Math.Round(DS.LayerLines(i).OCR, 3)
                'IN ROCK ROWS ARE ADDED
            Next i

            ' Rock rows occupy 6 to 11 when present; non-rock layers get blank cells, and mb and s
            ' are filled only for strength model 1. Afterward the next block starts at row 12.
            nOFFSET = 6
            If ROCK_USED = True Then
                i = 0
                S(nOFFSET, i) = "Qu"
                S(nOFFSET + 1, i) = "GSI"
                S(nOFFSET + 2, i) = GREEK_Sigma & ".ci"
                S(nOFFSET + 3, i) = "mi"
                S(nOFFSET + 4, i) = "mb"
                S(nOFFSET + 5, i) = "s"

                i = 1
                S(nOFFSET, i) = "(" & DS.ProjectInfo.UnitS & ")"
                S(nOFFSET + 1, i) = "-"
                S(nOFFSET + 2, i) = "(" & DS.ProjectInfo.UnitS & ")"
                S(nOFFSET + 3, i) = "-"
                S(nOFFSET + 4, i) = "-"
                S(nOFFSET + 5, i) = "-"
                For i = 0 To DS.LayerLines.Count - 1
                    j = i + 2
                    n = DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)
                    If Soils(n).SoilType = 5 Then
                        S(nOFFSET, j) = Soils(n).RockQu
                        S(nOFFSET + 1, j) = Soils(n).GSI
                        S(nOFFSET + 2, j) = Soils(n).sci
                        S(nOFFSET + 3, j) = Soils(n).mi
                        Select Case Soils(n).RockStrengthModel
                            Case 1
                                S(nOFFSET + 4, j) = Soils(n).m_HB
                                S(nOFFSET + 5, j) = Soils(n).s_HB
                            Case Else
                                S(nOFFSET + 4, j) = " "
                                S(nOFFSET + 5, j) = " "
                        End Select
                    Else
                        S(nOFFSET, j) = " "
                        S(nOFFSET + 1, j) = " "
                        S(nOFFSET + 2, j) = " "
                        S(nOFFSET + 3, j) = " "
                        S(nOFFSET + 4, j) = " "
                        S(nOFFSET + 5, j) = " "
                    End If
                Next i
                nOFFSET = 12
            End If

            'PLASTIC BONDS ETC
            Dim nOFFSET_TEMP As Integer = nOFFSET
            ' The spring block takes three rows starting at the current offset: friction at
            ' constant volume and at peak for type 1 soils, then one elastic summary whose wording
            ' depends on Soils(n).Model.
            If DS.UseSprings = True Then
                i = 0
                S(nOFFSET, i) = "ɸCV"
                S(nOFFSET + 1, i) = "ɸPK"
                S(nOFFSET + 2, i) = "Elastic param."
                i = 1
                S(nOFFSET, i) = "(deg)"
                S(nOFFSET + 1, i) = "(deg)"
                S(nOFFSET + 2, i) = "E= " & DS.ProjectInfo.UnitS & ", Kvc= " & DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3"
                For i = 0 To DS.LayerLines.Count - 1
                    nOFFSET = nOFFSET_TEMP
                    j = i + 2
                    n = DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)
                    If Soils(n).SoilType = 1 Then
                        S(nOFFSET, j) = Math.Round(Soils(n).FRcv, 1)
                        S(nOFFSET + 1, j) = Math.Round(Soils(n).FRpeak, 1)
                    Else
                        S(nOFFSET, j) = "-"
                        S(nOFFSET + 1, j) = "-"
                    End If
                    TXT = " "
                    Select Case Soils(n).Model
                        Case 0
                            TXT = "E= " & Math.Round(Soils(n).E, 0) & ", rEur= " & Math.Round(Soils(n).rEur, 1)
                        Case 1
                            TXT = "E= " & Math.Round(Soils(n).E, 0) & ", rEur=" & Math.Round(Soils(n).rEur, 1) & " e= " & Math.Round(Soils(n).m, 3)
                        Case 2
                            TXT = "kvc= " & Math.Round(Soils(n).f, 0) & ", rkur= " & Math.Round(Soils(n).rkur, 1)
                        Case 3
                            TXT = "Eu= " & Math.Round(Soils(n).Eu, 0) & " " & DS.ProjectInfo.UnitS
                    End Select
                    S(nOFFSET + 2, j) = TXT
                Next i
                nRows = 5 + 1 + 3
                ' The offset moves past the three spring rows so the next block starts below them.
                nOFFSET_TEMP = nOFFSET_TEMP + 3
                nOFFSET = nOFFSET_TEMP
            End If
            ' The FE block adds one elastic-parameter row at the current offset.
            If DS.UseFE() Then
                i = 0
                S(nOFFSET, i) = "Elastic param."
                i = 1
                S(nOFFSET, i) = "E= " & DS.ProjectInfo.UnitS

                For i = 0 To DS.LayerLines.Count - 1
                    nOFFSET = nOFFSET_TEMP
                    j = i + 2
                    n = DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)
                    TXT = " "
                    Select Case Soils(n).Model
                        Case 0, 2, 4
                            TXT = "E= " & Math.Round(Soils(n).E, 0)
                        Case 1
                            TXT = "E= " & Math.Round(Soils(n).E, 0) & ", rEur=" & Math.Round(Soils(n).rEur, 1) & " e= " & Math.Round(Soils(n).m, 3)
                        Case 3
                            TXT = "Eu= " & Math.Round(Soils(n).Eu, 0) & " " & DS.ProjectInfo.UnitS
                    End Select
                    S(nOFFSET, j) = TXT
                Next i
                nRows = 5 + 1 + 1
                nOFFSET_TEMP = nOFFSET_TEMP + 1
                nOFFSET = nOFFSET_TEMP
            End If


            Dim nOFFSET_NAILS As Integer
            ' The nail block writes three rows at the current offset and runs only when the table
            ' was sized for it, that is when there are soil nails and the stage analyzes slope
            ' stability.
            If Inudi_SU = True Then
                'PLASTIC BONDS ETC
                i = 0
                S(nOFFSET, i) = "Pl"
                S(nOFFSET + 1, i) = "kS.Nails"
                S(nOFFSET + 2, i) = "qS.Nails"
                i = 1
                S(nOFFSET, i) = "(" & DS.ProjectInfo.UnitE & ")"
                S(nOFFSET + 1, i) = "(" & DS.ProjectInfo.UnitS & ")"
                S(nOFFSET + 2, i) = "(" & DS.ProjectInfo.UnitQ & ")"
                For i = 0 To DS.LayerLines.Count - 1
                    nOFFSET = nOFFSET_TEMP
                    j = i + 2
                    n = DS.LayerLines(i).ReturnMyIndex(DS.LayerLines(i), MyN)
                    S(nOFFSET, j) = Math.Round(Soils(n).PL, 1)
                    S(nOFFSET + 1, j) = Math.Round(Soils(n).Ks_Nails, 1)
                    S(nOFFSET + 2, j) = Math.Round(Soils(n).BondNails, DS.ProjectInfo.RoundF)
                Next i

            End If
            ' DrawTableGR receives the filled grid together with the column brushes, the fonts and
            ' DS.CustomSoilLineTablePosition.
            DrawTableGR(g,
                        True, 0, 0, 1, MyXo, MyZo,
                        S, False, "Soil properties", 6, 300, MyFont, FONTopt, True,
                        myBrushes, MyFcolor, DS.CustomSoilLineTablePosition)
            ' The small font and every column brush are disposed after drawing; the Nothing check
            ' skips unset slots.
            FONTopt.Dispose()
            For i = 0 To nCount
                If myBrushes(i) IsNot Nothing Then myBrushes(i).Dispose()
            Next i


        End Sub

        Public Sub DrawSoilChanges(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, MyXo As Integer, MyZo As Integer, ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef MyFont As Font, ByRef MyFcolor As Color, ByRef Soils As List(Of Soil))
            ' With no layer lines there is nothing to label.
            If DS.LayerLines.Count = 0 Then Exit Sub
            Dim B As New SolidBrush(Color.Black)
            Dim TXT As String
            Dim X, Z As Integer
            Dim BL As Boolean
            Dim B2 As New SolidBrush(System.Drawing.Color.Black)

            'WRITE LAYER CHANGES HERE ALSO
            X = MyXo + (DS.ProjectInfo.Left - MyG.Xmin) * MyG.ScaleX
            ' X is the screen position of the project's left edge; assigning the Double result to
            ' the Integer X rounds it to the nearest integer, with halves going to the even
            ' neighbor.
            Try
                For i = 0 To DS.LayerLines.Count - 1
                    TXT = RETURN_SoilChangeString(DS.Soil_Changes, DS.LayerLines(i).Index, MyN, MyI.UnitSystem, Soils, i, DS.LayerLines, DS.ProjectInfo)
                    If TXT <> "" Then
                        'SOIL CHANGE INDEX NOT = TO DS.boring1(0).layer INDEX...
                        'soil change is simulated by a second boringslayer
                        Z = MyZo + MyG.ScaleY * (MyG.Ymax - DS.LayerLines(i).PT(0).Y)
                        ' Screen Y grows downward, so Z measures down from Ymax; e.g. MyZo 20,
                        ' ScaleY 5, Ymax 10 and a layer starting at Y 4 give Z = 50, and the text
                        ' is drawn 2 pixels below that. Any error ends labeling, and labels
                        ' already drawn stay.
                        g.DrawString(TXT, MyFont, B2, X, Z + 2)
                    End If
                Next i
            Catch ex As Exception

            End Try
            B.Dispose()
            B2.Dispose()
        End Sub

        Public Function PathLineIntersections(ByRef PT1 As Dpoint, ByRef PT2 As Dpoint, ByRef Pint() As Dpoint, OptRemoveDuplicates As Boolean) As Boolean
            Dim i As Integer
            ' New intersections are appended after any points Pint already holds.
            Dim np As Integer = -1
            If Pint IsNot Nothing Then
                np = Pint.GetUpperBound(0)
            End If
            Dim XX, yy As Double
            ' Each segment of this line is tested against the segment PT1 to PT2, so one call can
            ' yield several points.
            For i = 0 To Me.PT.GetUpperBound(0) - 1
                If LineSegmentsIntesect(Me.PT(i), Me.PT(i + 1), PT1, PT2, XX, yy) = True Then
                    np = np + 1
                    ReDim Preserve Pint(np)
                    Pint(np).X = XX
                    Pint(np).Y = yy
                End If
            Next i
            ' Duplicate removal runs only when Pint holds at least three points, preexisting ones
            ' included.
            If np > 1 Then
                If OptRemoveDuplicates = True Then Array_removeDuplicates(Pint)
            End If
            ' The result is True whenever Pint is non-empty afterwards, even if no new
            ' intersection was found; otherwise it stays at the default False.
            If np >= 0 Then PathLineIntersections = True

        End Function


        Public Function CheckBoringWhenCustomLayerIsDeselected(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef Soils As List(Of Soil))
            Dim BIndex As Integer
            Dim flagLAYERS As Boolean = False
            ' With Resume Next, any failing statement is skipped and execution continues with the
            ' next one.
            On Error Resume Next
            ' The boring of the design section is rebuilt when it is missing or has no layers,
            ' being created first if it is Nothing.
            If P3.Borings(DS.BoringIndex) Is Nothing OrElse P3.Borings(DS.BoringIndex).MyLayers.Count = 0 Then flagLAYERS = True

            If flagLAYERS = True Then
                BIndex = DS.BoringIndex
                If P3.Borings(DS.BoringIndex) Is Nothing Then P3.Borings(DS.BoringIndex) = New Boring(False, False)
                If (DS.LayerLines IsNot Nothing) Then
                    ResetBoringFromLine(P3.Borings(BIndex), DS.LayerLines(0), Soils)
                Else
                    P3.Borings(BIndex).SetNewBoring()
                    P3.Borings(BIndex).MyLayers(1).EL = P3.Borings(DS.BoringIndex).z
                End If
            End If
            If (DS.LayerLines IsNot Nothing) Then
                ' The loop starts at index 1, so boring 0 is handled only through DS.BoringIndex;
                ' every other boring without layers is filled from the first layer line.
                For BIndex = 1 To P3.Borings.Count - 1
                    If P3.Borings(BIndex).MyLayers.Count = 0 Then
                        If (DS.LayerLines IsNot Nothing) Then
                            ResetBoringFromLine(P3.Borings(BIndex), DS.LayerLines(0), Soils)

                        Else
                            P3.Borings(BIndex).SetNewBoring()
                            P3.Borings(BIndex).MyLayers(1).EL = P3.Borings(DS.BoringIndex).z

                        End If
                    End If
                Next
            End If
        End Function

        Public Sub ResetBoringFromLine(ByRef B As Boring, ByRef L As ModBorings.SurfaceLine, ByRef Soils As List(Of Soil))
            On Error Resume Next
            ' Only a boring with no layers is changed. The layers are rebuilt from the soil at
            ' L.Index, the top elevations and the boring z are taken from the line's first point,
            ' and layer 1 receives the line's OCR and that soil's KoNC.
            If B.MyLayers.Count = 0 Then
                B.ResetBoringLayersToSoilType1(Soils, L.Index)

                B.MyLayers(1).EL = L.PT(0).Y
                B.z = L.PT(0).Y
                B.MyLayers(0).EL = L.PT(0).Y
                B.MyLayers(1).OCR = L.OCR
                B.MyLayers(1).Ko = Soils(L.Index).KoNC
            End If
        End Sub


        Public Sub GenerateTable(ByRef S As String(,), ByRef MyI As ProjectInformation)
            Dim nCount As Integer
            Dim NrC As Integer
            Dim n, i As Integer
            'Array
            n = PT.GetUpperBound(0) + 1
            ReDim S(2, n)
            S(0, 0) = "#"
            S(1, 0) = "x (" & MyI.UnitL & ")"
            S(2, 0) = "El. (" & MyI.UnitL & ")"
            For i = 0 To PT.GetUpperBound(0)
                NrC = i + 1
                S(0, NrC) = i
                S(1, NrC) = Math.Round(PT(i).X, 3)
                S(2, NrC) = Math.Round(PT(i).Y, 3)
            Next i
        End Sub

    End Class

End Module
