' Holds shared helpers for arrays and lists of numbers and points: in-place insertion, removal,
' trimming, sorting, deduplication, filling, summing and searching, plus small curve fits, root
' finders, path orientation tests and a line/segment intersection. Array routines that resize take
' the array ByRef, because ReDim hands the caller a new array object. Many routines swallow errors
' with an empty Catch or On Error, so failing input leaves the array as far as the work got and
' the result at its default. InsertXpointInArray builds on Array_InsertPoint, and
' Array_removeDuplicate builds on Array_removeDuplicates; the sorts and the orientation tests pass
' their work to SwapValues and AreaUnderLineSegment.
Imports DeepEx


Partial Module Mod_Math

    Function Array_FindMinPoint(ByRef AA() As Double) As Integer
        ' -1 stays as the result when AA is Nothing or empty, because AA(0) throws and the Catch
        ' leaves it. The strict < keeps the first of equal minima, so {4,2,2} gives 1.
        Array_FindMinPoint = -1
        Try
            Dim vMIN As Double
            Dim i As Integer
            vMIN = AA(0)
            Array_FindMinPoint = 0
            For i = 0 To AA.GetUpperBound(0)
                If AA(i) < vMIN Then
                    Array_FindMinPoint = i
                    vMIN = AA(i)
                End If
            Next
        Catch ex As Exception

        End Try
    End Function

    Function Array_InsertPoint(ByRef VAL() As Double, ByRef VALins As Double, ByRef iIns As Integer)
        Try
            Dim nX, i As Integer
            nX = VAL.GetUpperBound(0)

            ' A negative index leaves the array untouched. Otherwise the array grows by one and
            ' elements from iIns upward shift right: {10,20,30} with 15 at 1 gives {10,15,20,30}.
            If iIns >= 0 Then
                nX = nX + 1
                ReDim Preserve VAL(nX)
                ' The walk runs from the top down, so each slot is read before the shift
                ' overwrites it.
                For i = nX To iIns + 1 Step -1
                    VAL(i) = VAL(i - 1)
                Next
                VAL(iIns) = VALins
            End If
        Catch ex As Exception

        End Try
    End Function

    Function Array_InsertPoint(ByRef VAL() As Integer, ByRef VALins As Integer, ByRef iIns As Integer)
        Try
            Dim nX, i As Integer
            nX = VAL.GetUpperBound(0)

            If iIns >= 0 Then
                nX = nX + 1
                ReDim Preserve VAL(nX)
                For i = nX To iIns + 1 Step -1
                    VAL(i) = VAL(i - 1)
                Next
                VAL(iIns) = VALins
            End If
        Catch ex As Exception

        End Try
    End Function

    Function Array_InsertPoint(ByRef VAL() As String, ByRef VALins As String, ByRef iIns As Integer)
        Try
            Dim nX, i As Integer
            nX = VAL.GetUpperBound(0)

            If iIns >= 0 Then
                nX = nX + 1
                ReDim Preserve VAL(nX)
                For i = nX To iIns + 1 Step -1
                    VAL(i) = VAL(i - 1)
                Next
                VAL(iIns) = VALins
            End If
        Catch ex As Exception

        End Try
    End Function

    Function Array_InsertPoint(ByRef VAL() As Boolean, ByRef VALins As Boolean, ByRef iIns As Integer)
        Try
            Dim nX, i As Integer
            nX = VAL.GetUpperBound(0)

            If iIns >= 0 Then
                nX = nX + 1
                ReDim Preserve VAL(nX)
                For i = nX To iIns + 1 Step -1
                    VAL(i) = VAL(i - 1)
                Next
                VAL(iIns) = VALins
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Scales every element in place; an empty list or Nothing is left as is.
    ''' </summary>
    Sub ListMultiplyByVal(ByRef L As List(Of Double), ByRef m As Double)
        If L Is Nothing OrElse L.Count = 0 Then Exit Sub
        For i = 0 To L.Count - 1
            L(i) *= m
        Next
    End Sub

    Sub ListAddVal(ByRef L As List(Of Double), ByRef ValToAdd As Double)
        If L Is Nothing OrElse L.Count = 0 Then Exit Sub
        For i = 0 To L.Count - 1
            L(i) += ValToAdd
        Next
    End Sub

    ''' <summary>
    ''' Nothing gives 0, and so does an empty list.
    ''' </summary>
    Function ListSumABS(ByRef L As List(Of Double)) As Double
        If L Is Nothing Then Return 0
        ListSumABS = 0
        For i = 0 To L.Count - 1
            ListSumABS += Math.Abs(L(i))
        Next
    End Function

    ''' <summary>
    ''' Writes A1(i) into A2(i, nRow), so it varies the first dimension while the second index stays
    ''' at nRow. A2 must already be allocated that large.
    ''' </summary>
    Function Array_TransferSingleRowToDoubleArray(ByRef A1() As Object, ByRef A2(,) As Object, ByVal nRow As Integer)
        Try
            Dim i As Integer
            For i = 0 To A1.GetUpperBound(0)
                A2(i, nRow) = A1(i)
            Next
        Catch ex As Exception

        End Try
    End Function

    Sub Array_TransferSingleRowToDoubleArray(ByRef A1() As Double, ByRef A2(,) As Double, ByVal nRow As Integer)
        Try
            Dim i As Integer
            For i = 0 To A1.GetUpperBound(0)
                A2(i, nRow) = A1(i)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Sub Array_TransferDoubleRowToSingle(ByRef A2(,) As Double, ByRef A1() As Double, ByVal nX As Integer)
        Try
            Dim nY, i As Integer
            nY = A2.GetUpperBound(0)
            ' A1 is reallocated to the length of A2's first dimension, so any earlier contents are
            ' dropped.
            ReDim A1(nY)

            For i = 0 To nY
                A1(i) = A2(i, nX)
            Next

        Catch ex As Exception
        End Try
    End Sub

    Sub Array_TransferBoolean2RowToSingle(ByRef A2(,) As Boolean, ByRef A1() As Boolean, ByVal nX As Integer)
        Try
            Dim nY, i As Integer
            nY = A2.GetUpperBound(0)
            ReDim A1(nY)

            For i = 0 To nY
                A1(i) = A2(i, nX)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shifts every column after nJdelete one step left along the second dimension, then drops the
    ''' last column. ReDim Preserve may only resize the last dimension, which is why only the second
    ''' index can be removed this way. With nY=3 and nJdelete=1, columns 2 and 3 move to 1 and 2 and
    ''' the bound becomes 2.
    ''' </summary>
    Sub Array2by2_RemoveJitem(ByRef AA(,) As Boolean, ByVal nJdelete As Integer)
        Try
            Dim nX, nY As Integer
            Dim i, j As Integer

            nX = AA.GetUpperBound(0)
            nY = AA.GetUpperBound(1)

            For i = 0 To nX
                For j = nJdelete To nY - 1
                    AA(i, j) = AA(i, j + 1)
                Next
            Next

            ReDim Preserve AA(nX, nY - 1)

        Catch ex As Exception
        End Try
    End Sub

    Sub Array2by2_RemoveJitem(ByRef AA(,) As Double, ByVal nJdelete As Integer)
        Try
            Dim nX, nY As Integer
            Dim i, j As Integer

            nX = AA.GetUpperBound(0)
            nY = AA.GetUpperBound(1)

            For i = 0 To nX
                For j = nJdelete To nY - 1
                    AA(i, j) = AA(i, j + 1)
                Next
            Next

            ReDim Preserve AA(nX, nY - 1)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Exchange sort, O(n²): each position i is compared with every later j, and the pair goes to
    ''' SwapValues when out of order. A single element returns at once; an empty array has bound -1,
    ''' so the loops never run.
    ''' </summary>
    Sub Array_Sort(ByRef VAL() As Double, ByVal DescendingB As Boolean)
        Dim nX, i, j As Integer
        nX = VAL.GetUpperBound(0)
        If nX = 0 Then Exit Sub
        If DescendingB = True Then
            For i = 0 To nX - 1
                For j = i + 1 To nX
                    If VAL(i) < VAL(j) Then SwapValues(VAL(i), VAL(j))
                Next
            Next
        Else
            For i = 0 To nX - 1
                For j = i + 1 To nX
                    If VAL(i) > VAL(j) Then SwapValues(VAL(i), VAL(j))
                Next
            Next
        End If
    End Sub

    Sub Array_removeDuplicate(ByRef arr() As Double)
        If arr Is Nothing Then Exit Sub
        Dim tmp As Integer
        Dim nR = arr.GetUpperBound(0)

        ' The array object is shared, so Array_removeDuplicates compacts it in place and the count
        ' it returns tells how much of the tail to cut off.
        tmp = Array_removeDuplicates(arr)

        ' tmp > 0 means that array contains duplicated array elements.
        ' Create the new bounds for the array
        If tmp > 0 Then
            ReDim Preserve arr(nR - tmp)
        End If
    End Sub

    ''' <summary>
    ''' Unique items slide left over the gaps left by earlier duplicates, and each vacated slot gets
    ''' a fixed filler value. {3,1,3,2}: the duplicate 3 sets j=1, then 2 moves into slot 2 and slot
    ''' 3 gets the filler, and 1 is returned. Duplicates are found by Hashtable key equality on the
    ''' boxed items.
    ''' </summary>
    Function Array_removeDuplicates(ByVal arr As Array) As Integer
        ' Removes duplicate elements from an array list.
        Dim h As New Hashtable(arr.Length * 2)
        Dim j As Integer
        Dim item As Object
        Dim i As Integer

        For i = 0 To arr.Length - 1
            item = arr.GetValue(i)
            If h.Contains(item) Then
                arr.SetValue(-1000011, i)
                j += 1
            Else
                h.Add(item, -1000011)
                If j > 0 Then
                    arr.SetValue(item, i - j)
                    arr.SetValue(-1000011, i)
                End If
            End If
        Next
        Return j
    End Function

    Sub ArrayList_RemoveDuplicates(ByRef arr As ArrayList)
        ' Sorting makes equal items adjacent, and ArrayList.Sort needs items that can be compared
        ' with each other. Neighbours are compared through ToString, so items that print the same
        ' count as duplicates.
        arr.Sort()
        Dim i As Integer = arr.Count - 1
        ' The walk goes backwards, so RemoveAt never moves an item that has not yet been checked.
        While i >= 1
            If arr.Item(i).ToString() = arr.Item(i - 1).ToString() Then
                arr.RemoveAt(i)
            End If
            i = i - 1
        End While
    End Sub

    ''' <summary>
    ''' Drops the first iTrim elements in place: {a,b,c,d} with iTrim 2 gives {c,d}. A non-positive
    ''' iTrim, or one above the upper bound, returns unchanged, so at least one element always
    ''' remains. Any runtime error jumps to L0.
    ''' </summary>
    Sub Array_TrimStart(ByRef A() As Double, ByRef iTrim As Integer)
        On Error GoTo L0
        If iTrim <= 0 Then Exit Sub
        If iTrim > A.GetUpperBound(0) Then Exit Sub

        For ix = iTrim To A.GetUpperBound(0)
            A(ix - iTrim) = A(ix)
        Next
        ReDim Preserve A(A.GetUpperBound(0) - iTrim)
L0:
    End Sub

    ''' <summary>
    ''' Same exchange sort as Array_Sort, but every swap is mirrored in VAL2, so VAL2 keeps the
    ''' values (for example original indexes) paired with VAL. VAL2 must be at least as long as VAL.
    ''' </summary>
    Sub Array_Sort_With2ndArray(ByRef VAL() As Double, ByRef VAL2() As Integer, ByVal DescendingB As Boolean)
        Dim nX, i, j As Integer
        nX = VAL.GetUpperBound(0)

        If nX = 0 Then Exit Sub

        If DescendingB = True Then
            For i = 0 To nX - 1
                For j = i + 1 To nX
                    If VAL(i) < VAL(j) Then
                        SwapValues(VAL(i), VAL(j))
                        SwapValues(VAL2(i), VAL2(j))
                    End If
                Next
            Next
        Else
            For i = 0 To nX - 1
                For j = i + 1 To nX
                    If VAL(i) > VAL(j) Then
                        SwapValues(VAL(i), VAL(j))
                        SwapValues(VAL2(i), VAL2(j))
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts Xins only strictly between two neighbours of a monotonic array; values at or beyond
    ''' either end, a one-element array, or equal first and last values leave X unchanged. X={0,1,2}
    ''' with 1.5 gives {0,1,1.5,2}.
    ''' </summary>
    Sub InsertXpointInArray(ByRef X() As Double, ByRef Xins As Double)
        If X Is Nothing Then Exit Sub
        Dim nX, i As Integer
        nX = X.GetUpperBound(0)
        If nX = 0 Then Exit Sub

        If X(0) < X(nX) Then
            'X likanabari didejanti tvarka
            If Xins <= X(0) Then Exit Sub
            If Xins >= X(nX) Then Exit Sub

            For i = 0 To nX - 1
                ' After an insertion X(i+1) equals Xins, so the next pass fails the strict test.
                ' The loop therefore inserts at most once, even though nX was read before the
                ' array grew.
                If Xins > X(i) And Xins < X(i + 1) Then
                    Array_InsertPoint(X, Xins, i + 1)
                End If
            Next

        ElseIf X(0) > X(nX) Then
            'Xmazejanti tvarka
            If Xins >= X(0) Then Exit Sub
            If Xins <= X(nX) Then Exit Sub

            For i = 0 To nX - 1
                If Xins < X(i) And Xins > X(i + 1) Then
                    Array_InsertPoint(X, Xins, i + 1)
                End If
            Next
        Else
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The array goes through a List so Insert can place the copy of PT at index i, and is then
    ''' rebuilt. When L is Nothing or empty, i is ignored and the result holds just PT. List.Insert
    ''' throws when i exceeds the count.
    ''' </summary>
    Sub InsertDpointInArray(ByVal PT As Dpoint, ByRef L() As Dpoint, ByRef i As Integer)
        Dim lst As New List(Of Dpoint)
        Dim nX As Integer = -1
        If Not L Is Nothing Then nX = L.GetUpperBound(0)
        If nX >= 0 Then
            DpointArrayCopyToList(L, lst)
            lst.Insert(i, New Dpoint With {.X = PT.X, .Y = PT.Y})
        Else
            lst.Add(New Dpoint With {.X = PT.X, .Y = PT.Y})
        End If
        DpointListCopyToArray(lst, L)
    End Sub

    ''' <summary>
    ''' Returns a new list with the points from index 0 up to the first point of largest X; later
    ''' points are dropped. X values 0,2,5,3,5 keep the first three points. An empty list gives an
    ''' empty result, and ptList must not be Nothing.
    ''' </summary>
    Function RemoveXReversalsFromPath(ByRef ptList As List(Of Dpoint)) As List(Of Dpoint)
        Dim lst As New List(Of Dpoint)
        If ptList.Count > 0 Then
            lst.Add(New Dpoint With {.X = ptList(0).X, .Y = ptList(0).Y})
        End If

        Dim LN As Double = Double.MinValue
        Dim iMax As Integer = -1
        For i = 0 To ptList.Count - 1
            If ptList(i).X > LN Then
                LN = ptList(i).X
                iMax = i
            End If
        Next

        For i = 1 To iMax
            lst.Add(New Dpoint With {.X = ptList(i).X, .Y = ptList(i).Y})
        Next

        Return lst

    End Function

    ''' <summary>
    ''' val is Double, so each Integer element gets the value after VB's implicit conversion, which
    ''' rounds halves to even (2.5 becomes 2).
    ''' </summary>
    Sub ArraySetVal(ByRef v() As Integer, ByVal val As Double)
        If v Is Nothing Then Exit Sub
        For i = 0 To v.GetUpperBound(0)
            v(i) = val
        Next
    End Sub

    Sub ArraySetVal(ByRef v() As Double, ByVal val As Double)
        If v Is Nothing Then Exit Sub
        For i = 0 To v.GetUpperBound(0)
            v(i) = val
        Next
    End Sub

    ''' <summary>
    ''' The implicit Double-to-Boolean conversion makes any nonzero val True and 0 False.
    ''' </summary>
    Sub ArraySetVal(ByRef v() As Boolean, ByVal val As Double)
        If v Is Nothing Then Exit Sub
        For i = 0 To v.GetUpperBound(0)
            v(i) = val
        Next
    End Sub

    ''' <summary>
    ''' Nothing gives 0.
    ''' </summary>
    Function ArraySum(ByRef x() As Double) As Double
        If x Is Nothing Then Return 0
        ArraySum = 0
        For i = 0 To x.GetUpperBound(0)
            ArraySum += x(i)
        Next
    End Function

    Sub DoubleArraySetVal(ByRef v(,) As Double, ByVal val As Double)
        If v Is Nothing Then Exit Sub
        For i = 0 To v.GetUpperBound(0)
            For j = 0 To v.GetUpperBound(1)
                v(i, j) = val
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sorting first makes equal values adjacent; the backward walk then removes later copies
    ''' without skipping any index.
    ''' </summary>
    Sub ListRemoveDuplicates(ByRef Source As List(Of Double))

        Source.Sort()
        For i = Source.Count - 1 To 1 Step -1
            If Source(i) = Source(i - 1) Then
                Source.RemoveAt(i)
            End If
        Next
    End Sub

    Sub ListRemoveDuplicates(ByRef Source As List(Of Integer))
        Source.Sort()
        For i = Source.Count - 1 To 1 Step -1
            If Source(i) = Source(i - 1) Then
                Source.RemoveAt(i)
            End If
        Next
    End Sub

    Sub ListRemoveDuplicates(ByRef Source As List(Of String))
        Source.Sort()
        For i = Source.Count - 1 To 1 Step -1
            If Source(i) = Source(i - 1) Then
                Source.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes only neighbours with equal X and Y, so duplicates that are not adjacent survive.
    ''' </summary>
    Sub ListRemoveDuplicates(ByRef Source As List(Of Dpoint))
        '!!! L Should be sorted before that !!!
        For i = Source.Count - 1 To 1 Step -1
            If Source(i).X = Source(i - 1).X And Source(i).Y = Source(i - 1).Y Then
                Source.RemoveAt(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Like the Dpoint version, only adjacent copies are removed, and no sort is done here.
    ''' </summary>
    Sub ListRemoveDuplicates(ByRef Source As List(Of MitaRen.Vertex))
        For i = Source.Count - 1 To 1 Step -1
            If Source(i).x = Source(i - 1).x And Source(i).y = Source(i - 1).y Then
                Source.RemoveAt(i)
            End If
        Next
    End Sub

    '----------------------------------- LIST ------------------------------------------------

    Function List_FindAverage(ByRef AA As List(Of Double)) As Double
        Dim iMax As Integer
        Dim i As Integer
        ' An empty list exits with the default result 0.
        If AA.Count < 1 Then Exit Function
        iMax = AA.Count - 1
        For i = 0 To iMax
            List_FindAverage += AA(i)
        Next
        List_FindAverage /= iMax + 1
    End Function

    ''' <summary>
    ''' Averages the inclusive index range i1..i2; both must lie inside the list. If i2 &lt; i1 no
    ''' item is added, and 0/0 gives NaN.
    ''' </summary>
    Function List_FindAverage(ByRef AA As List(Of Double), ByVal i1 As Integer, ByVal i2 As Integer) As Double
        Dim nItems As Integer
        Dim i As Integer
        If AA.Count < 1 Then Exit Function
        For i = i1 To i2
            List_FindAverage += AA(i)
            nItems += 1
        Next
        List_FindAverage /= nItems
    End Function

    Function List_FindMAX(ByRef AA As List(Of Double)) As Double
        Dim i As Integer
        ' An empty list returns 0, which can't be told apart from a real maximum of 0.
        If AA.Count < 1 Then Exit Function
        List_FindMAX = AA(0)
        For i = 0 To AA.Count - 1
            List_FindMAX = Math.Max(List_FindMAX, AA(i))
        Next
    End Function

    Function List_FindMAX(ByRef AA As List(Of Integer)) As Integer
        Dim i As Integer
        If AA.Count < 1 Then Exit Function
        List_FindMAX = AA(0)
        For i = 0 To AA.Count - 1
            List_FindMAX = Math.Max(List_FindMAX, AA(i))
        Next
    End Function

    Function List_FindMIN(ByRef AA As List(Of Double)) As Double
        Dim i As Integer
        If AA.Count < 1 Then Exit Function
        List_FindMIN = AA(0)
        For i = 0 To AA.Count - 1
            List_FindMIN = Math.Min(List_FindMIN, AA(i))
        Next

    End Function


    ''' <summary>
    ''' With iR negative, indexes are matched by exact equality. Otherwise both sides are rounded to
    ''' iR decimals with Math.Round, which rounds halves to even. For {1.234, 1.236}, val 1.24 and
    ''' iR 2, only index 1 matches.
    ''' </summary>
    Function ListSameValueIndexes(ByRef source As List(Of Double), ByRef val As Double, Optional ByVal iR As Integer = -1) As List(Of Integer)
        ListSameValueIndexes = New List(Of Integer)
        If source.Count = 0 Then Exit Function
        If iR < 0 Then
            For i = 0 To source.Count - 1
                If source(i) = val Then
                    ListSameValueIndexes.Add(i)
                End If
            Next
        Else
            For i = 0 To source.Count - 1
                If Math.Round(source(i), iR) = Math.Round(val, iR) Then
                    ListSameValueIndexes.Add(i)
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first True, or -1 for Nothing, an empty array or no True.
    ''' </summary>
    Function BooleanArrayReturnFirstTrue(ByRef L() As Boolean) As Integer
        If L Is Nothing Then Return -1
        If L.GetUpperBound(0) < 0 Then Return -1
        Dim i As Integer
        For i = 0 To L.GetUpperBound(0)
            If L(i) = True Then
                Return i
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' L must not be Nothing; -1 means no element is strictly positive.
    ''' </summary>
    Function ArrayFind1stPositiveIndex(ByRef L() As Double) As Integer
        Dim i As Integer
        For i = 0 To L.GetUpperBound(0)
            If L(i) > 0 Then Return i
        Next
        Return -1
    End Function

    '----------------------------- FIT --------------------------
    Sub QUADRATIC_Fit(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal x3 As Double, ByVal y3 As Double, ByRef a As Double, ByRef b As Double, ByRef c As Double)
        ' The parabola y=ax²+bx+c goes through three points; subtracting point 2 from the others
        ' removes c, and a linear pair gives a. The points (0,1),(1,2),(2,5) give a=1, b=0, c=1.
        ' The x values must be distinct, or Double division yields NaN or infinity.
        a = ((y1 - y2) * (x3 - x2) - (y3 - y2) * (x1 - x2)) / ((x1 ^ 2 - x2 ^ 2) * (x3 - x2) - (x3 ^ 2 - x2 ^ 2) * (x1 - x2))
        b = (y1 - y2 - a * (x1 ^ 2 - x2 ^ 2)) / (x1 - x2)
        c = y1 - a * x1 ^ 2 - b * x1
    End Sub

    ''' <summary>
    ''' Steps from xL in increments of DX and evaluates the cubic at both ends of each step. The
    ''' first exact zero, or sign change, ends the scan; a sign change gives a linear interpolation
    ''' inside that step. For y=x-0.5, xL=0 and DX=0.3, the step 0.3..0.6 yields 0.5. With no hit, 0
    ''' is returned and HasSOL stays False.
    ''' </summary>
    Function CUBIC_Bisect(ByVal xL As Double, ByVal xR As Double, ByVal DX As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByRef HasSOL As Boolean) As Double
        Dim Xfound As Double = 0
        HasSOL = False
        Dim i As Double
        Dim X1, X2, Y1, Y2 As Double
        Dim dy As Double

        For i = xL To xR Step DX
            X1 = i
            ' The last step may end past xR, because X2 is always i+DX.
            X2 = i + DX
            Y1 = a * X1 ^ 3 + b * X1 ^ 2 + c * X1 + d
            Y2 = a * X2 ^ 3 + b * X2 ^ 2 + c * X2 + d

            If Y1 = 0 Then
                Xfound = X1
                HasSOL = True
                Exit For
            End If

            If Y2 = 0 Then
                Xfound = X2
                HasSOL = True
                Exit For
            End If

            'inverse sign condition
            If Y1 < 0 And Y2 > 0 Then
                dy = (Y2 - Y1) / DX
                Xfound = X1 - Y1 / dy
                HasSOL = True
                Exit For
            End If

            If Y2 < 0 And Y1 > 0 Then
                dy = (Y2 - Y1) / DX
                Xfound = X1 - Y1 / dy
                HasSOL = True
                Exit For
            End If

        Next

        Return Xfound

    End Function

    Function Solve_Quadratic(ByRef X1 As Double, ByRef X2 As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double) As Boolean
        Dim HasSOL As Boolean = False
        Dim D As Double = b ^ 2 - 4 * a * c
        ' Exit Function returns the default False; X1 and X2 keep their previous values.
        If D < 0 Then
            HasSOL = False
            Exit Function
        Else
            HasSOL = True
            ' X1 takes the + root: a=1, b=-3, c=2 gives X1=2 and X2=1.
            X1 = (-b + Math.Sqrt(D)) / (2 * a)
            X2 = (-b - Math.Sqrt(D)) / (2 * a)
        End If
        Solve_Quadratic = HasSOL
    End Function

    Function LN1_FIT(ByRef y1 As Double, ByRef x1 As Double, ByRef y2 As Double, ByRef x2 As Double, ByRef a As Double, ByRef c As Double, ByRef b As Double) As Boolean
        '    ' y=aln(b+x)+c
        '    ' x=e^((y-c)/a)-b     
        LN1_FIT = False
        Try
            ' b is an input despite its position; only a and c are solved. b=0 with points (1,0)
            ' and (e,2) gives a=2 and c=0. Math.Log and Double division do not throw, so b+x at or
            ' below zero, or equal logs, come back as NaN or infinities with True.
            Dim a1 As Double = (y2 - y1) / (Math.Log(b + x2) - Math.Log(b + x1))
            Dim c1 As Double = y1 - a1 * Math.Log(b + x1)
            a = a1
            c = c1
            LN1_FIT = True
        Catch ex As Exception
        End Try
    End Function

    Function LN1_X_AT_Y(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef X As Double, ByRef Y As Double) As Boolean
        ' y=aln(b+x)+c
        ' x=e^((y-c)/a)-b      
        LN1_X_AT_Y = False
        Try
            ' Inverse of the fitted curve: a=2, b=0, c=0 and Y=2 give X=e.
            X = Math.Exp((Y - c) / a) - b
            LN1_X_AT_Y = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Adds AreaUnderLineSegment for each edge, closing the path from the last point back to the
    ''' first, and treats a non-negative total as clockwise. Fewer than two points return True.
    ''' </summary>
    Function Path_IsClockWise(ByRef p As List(Of Dpoint)) As Boolean
        Path_IsClockWise = True
        Dim iMax As Integer = p.Count - 1
        If iMax <= 0 Then
            Path_IsClockWise = True
            Exit Function
        End If

        Dim A As Double
        Dim C As Double
        Dim B As Double
        Dim D As Double

        Dim i As Integer = 0
        A = p(i).X
        C = p(i).Y

        Dim AreaSum As Double

        For i = 1 To iMax
            B = p(i).X
            D = p(i).Y
            AreaSum += AreaUnderLineSegment(A, C, B, D)
            A = B
            C = D
        Next
        AreaSum += AreaUnderLineSegment(A, C, p(0).X, p(0).Y)

        Path_IsClockWise = (AreaSum >= 0)
    End Function

    Function Path_IsClockWise(ByRef x() As Double, ByRef y() As Double) As Boolean
        Path_IsClockWise = True
        ' Only x sets the count, so y must be at least as long.
        Dim iMax As Integer = x.GetUpperBound(0)
        If iMax <= 0 Then
            Path_IsClockWise = True
            Exit Function
        End If

        Dim A As Double
        Dim C As Double
        Dim B As Double
        Dim D As Double

        Dim i As Integer = 0
        A = x(i)
        C = y(i)

        Dim AreaSum As Double

        For i = 1 To iMax
            B = x(i)
            D = y(i)
            AreaSum += AreaUnderLineSegment(A, C, B, D)
            A = B
            C = D
        Next
        AreaSum += AreaUnderLineSegment(A, C, x(0), y(0))

        Path_IsClockWise = (AreaSum >= 0)
    End Function

    Function Path_IsClockWise(ByRef p As List(Of MitaRen.Vertex)) As Boolean
        Path_IsClockWise = True
        Dim iMax As Integer = p.Count - 1
        If iMax <= 0 Then
            Path_IsClockWise = True
            Exit Function
        End If

        Dim A As Double
        Dim C As Double
        Dim B As Double
        Dim D As Double

        Dim i As Integer = 0
        A = p(i).x
        C = p(i).y

        Dim AreaSum As Double

        For i = 1 To iMax
            B = p(i).x
            D = p(i).y
            AreaSum += AreaUnderLineSegment(A, C, B, D)
            A = B
            C = D
        Next
        AreaSum += AreaUnderLineSegment(A, C, p(0).x, p(0).y)

        Path_IsClockWise = (AreaSum >= 0)
    End Function

    Function LineLength(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double) As Double
        ' Euclidean distance between the two points.
        Return Math.Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
    End Function

    ''' <summary>
    ''' Intersects the line through (X0,Y0) with slope m and the segment from (x1,y1) to (x2,y2).
    ''' Equating both line equations gives Xc. Line (0,0) with m=1 and segment (0,2)-(2,0) meet at
    ''' (1,1), so the result is True.
    ''' </summary>
    Function LinesIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal m As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByRef Xc As Double, ByRef Yc As Double) As Boolean
        Dim hasSol As Boolean = False
        If x1 <> x2 Then
            Dim m2 As Double = (y2 - y1) / (x2 - x1)
            Xc = (Y0 - y1 - m * X0 + m2 * x1) / (m2 - m)
            Yc = y1 + m2 * (Xc - x1)
            Dim xL As Double = Math.Min(x1, x2)
            Dim xR As Double = Math.Max(x1, x2)

            ' Only the x range is checked, which is enough because the hit lies on the segment's
            ' own line. A parallel slope divides by zero, giving NaN or infinity, and this test
            ' then fails.
            If Xc >= xL And Xc <= xR Then hasSol = True
        Else
            ' A vertical segment has no slope, so the line is evaluated at x1 and checked against
            ' the segment's y range.
            Xc = x1
            Yc = Y0 + m * (Xc - X0)
            Dim yL As Double = Math.Min(y1, y2)
            Dim yR As Double = Math.Max(y1, y2)

            If Yc >= yL And Yc <= yR Then hasSol = True

        End If
        LinesIntersect = hasSol
    End Function

End Module
