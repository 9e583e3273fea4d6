' Shared helpers for symbol strings, integer parity, removing or copying array elements, and
' simple statistics over one- and two-dimensional arrays. Arrays are passed ByRef so the remove
' and copy routines can replace the caller's array with a resized or new one, or set it to Nothing
' once it is emptied. Most routines wrap their work in Try blocks with empty Catch parts, so a
' Nothing or unreadable input ends quietly with a default result or an unchanged array.
' Array_ReverseOrder relies on Array_Copy, and each multi-index Array_RemoveItems relies on the
' single-index Array_RemoveItem of the same element type.
Partial Module Mod_Math
    ''' <summary>
    ''' Public fields rather than constants, so any code in the program can reassign one and every
    ''' later reader of the field sees the new text.
    ''' </summary>
    Public GREEK_Lamda As String = "λ"
    Public GREEK_PHI As String = "Φ"
    Public GREEK_PSI As String = "ψ"
    Public GREEK_Sigma As String = "σ"
    Public GREEK_Sigma_CAP As String = "Σ"
    Public GREEK_PI As String = "π"
    Public GREEK_ALPHA As String = "α"
    Public GREEK_BETA As String = "β"
    Public GREEK_GAMMA As String = "γ"
    Public GREEK_DELTA As String = "δ"

    Public GREEK_DELTA_CAP As String = "Δ"
    Public GREEK_Epsilon As String = "ε"
    Public GREEK_THETA As String = "θ"
    Public GREEK_Xi As String = "ξ"
    Public GREEK_M As String = "μ"
    Public GREEK_R As String = "ρ"
    Public GREEK_TAU As String = "τ"
    Public GREEK_omega As String = "ω"
    'Ρ Σ
    Public DAGGER_SYMBOL As String = "†"
    ''' <summary>
    ''' ChrW takes a Unicode code point, so this character does not depend on system
    ''' settings, like the literal strings above.
    ''' </summary>
    Public PLUS_MINUS As String = ChrW(177)
    ''' <summary>
    ''' Looks for the dagger from position n onward and only when none is found looks for a question
    ''' mark followed by a carriage return and line feed, so a dagger later in the text wins over an
    ''' earlier question-mark pair. Returns -1 when neither occurs. There is no Try, so an n outside
    ''' 0 to the text length makes IndexOf throw to the caller.
    ''' </summary>
    Function IndexOfGetDaggerSymbol(ByRef InputText As String, ByRef n As Integer) As Integer
        Dim i As Integer = InputText.IndexOf(DAGGER_SYMBOL, n)
        If i >= 0 Then
            Return i
        End If

        i = InputText.IndexOf("?" & vbCrLf, n)
        If i >= 0 Then
            Return i
        End If

        Return -1
    End Function
    ''' <summary>
    ''' CInt rounds VAL / 2 to the nearest integer, so the product equals VAL only for even values:
    ''' 6 gives 3 * 2 = 6 and True, while 5 gives 2.5, which rounds to 2, and 2 * 2 = 4, so False.
    ''' </summary>
    Function IsEven(ByRef VAL As Integer) As Boolean


        If CInt(VAL / 2) * 2 = VAL Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same rounding test as IsEven with the results swapped: 7 gives 3.5, which rounds to 4, and 4
    ''' * 2 = 8 differs from 7, so True.
    ''' </summary>
    Function IsOdd(ByRef VAL As Integer) As Boolean


        If CInt(VAL / 2) * 2 = VAL Then
            Return False
        Else
            Return True
        End If
    End Function

    'removes nRemove from AA
    Public Sub Array_RemoveItem(ByRef AA() As Double, ByRef nRemove As Integer)
        ' Removes element nRemove and shrinks the caller's array by one. With AA = {10, 20, 30}
        ' and nRemove = 1, m is 2, the loop copies 30 into slot 1, and ReDim Preserve keeps {10,
        ' 30}. An index below 0 or above m matches no branch and leaves AA unchanged; a Nothing AA
        ' makes GetUpperBound throw and the empty Catch leaves it Nothing.
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            ' Removing the last slot needs no shifting; removing the only element sets AA to
            ' Nothing rather than leaving a zero-length array, so callers must check for Nothing
            ' afterwards.
            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                ' Every later element moves down one place before trimming, since ReDim Preserve
                ' only drops the final slot.
                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Same steps as the Double overload, applied to a Boolean array.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As Boolean, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the Double overload, applied to an Integer array.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As Integer, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the Double overload, applied to a String array.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As String, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same steps as the Double overload; whole Dpoint elements are moved down.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As MODgraphs.Dpoint, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the indices into DD so the caller's nRemove array is not reordered, sorts them
    ''' ascending, then removes from the highest index down. Going high to low keeps the lower
    ''' indices valid: removing {0, 2} from {a, b, c, d} takes out c first, giving {a, b, d}, then
    ''' a, giving {b, d}. A repeated index also removes the element that slid into that slot, and an
    ''' out-of-range index is skipped by Array_RemoveItem.
    ''' </summary>
    Public Sub Array_RemoveItems(ByRef AA() As Double, ByRef nRemove() As Integer)
        Try
            Dim mm As Integer = nRemove.GetUpperBound(0)
            Dim DD(mm) As Integer
            Dim i As Integer
            For i = 0 To mm
                DD(i) = nRemove(i)
            Next
            Array.Sort(DD) 'sort from low

            ' Once an earlier removal empties AA to Nothing, each further call fails inside
            ' Array_RemoveItem and changes nothing.
            For i = mm To 0 Step -1
                Array_RemoveItem(AA, DD(i))
            Next
            Exit Sub

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same descending removal as the Double overload, for Boolean arrays.
    ''' </summary>
    Public Sub Array_RemoveItems(ByRef AA() As Boolean, ByRef nRemove() As Integer)
        Try
            Dim mm As Integer = nRemove.GetUpperBound(0)
            Dim DD(mm) As Integer
            Dim i As Integer
            For i = 0 To mm
                DD(i) = nRemove(i)
            Next
            Array.Sort(DD) 'sort from low

            For i = mm To 0 Step -1
                Array_RemoveItem(AA, DD(i))
            Next
            Exit Sub

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same descending removal as the Double overload, for Integer arrays.
    ''' </summary>
    Public Sub Array_RemoveItems(ByRef AA() As Integer, ByRef nRemove() As Integer)
        Try
            Dim mm As Integer = nRemove.GetUpperBound(0)
            Dim DD(mm) As Integer
            Dim i As Integer
            For i = 0 To mm
                DD(i) = nRemove(i)
            Next
            Array.Sort(DD) 'sort from low

            For i = mm To 0 Step -1
                Array_RemoveItem(AA, DD(i))
            Next
            Exit Sub

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps as the Double overload, applied to an array of Point values.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As Point, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Same steps as the Double overload, applied to an array of colors.
    ''' </summary>
    Public Sub Array_RemoveItem(ByRef AA() As System.Drawing.Color, ByRef nRemove As Integer)
        Try
            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If m = nRemove Then
                If m = 0 Then
                    AA = Nothing
                    Exit Sub
                ElseIf m >= 1 Then
                    ReDim Preserve AA(m - 1)
                    Exit Sub
                End If
            ElseIf nRemove >= 0 And nRemove < m And m >= 0 Then

                For i = nRemove To m - 1
                    AA(i) = AA(i + 1)
                Next
                ReDim Preserve AA(m - 1)
                Exit Sub
            End If
        Catch ex As Exception

        End Try


    End Sub
    'removes 0 to nEraseStart from the array

    Public Sub Array_RemoveItems(ByRef AA() As Double, ByRef nEraseStart As Integer)

        'nEraseStart = 2
        'line              1  still exists !!!!!
        '                  2
        '     new line     3
        Dim i As Integer
        ' Keeps elements nEraseStart + 1 through m, moved to the front. With five elements (m = 4)
        ' and nEraseStart = 1, the loop runs i = 0 to 2, copying slots 2, 3 and 4 into 0, 1 and 2,
        ' and the ReDim keeps bounds 0 to 2. There is no Try, so a Nothing AA throws here; a value
        ' of -1 copies each slot onto itself and leaves the array as it was.
        Dim m As Integer = AA.GetUpperBound(0)
        ' Erasing up to or past the last index leaves nothing, so the array becomes Nothing
        ' instead of a zero-length array.
        If nEraseStart >= m Then
            AA = Nothing
            Exit Sub
        End If
        Dim j As Integer
        For i = 0 To m - nEraseStart - 1
            j = i + nEraseStart + 1
            AA(i) = AA(j)
        Next

        j = m - nEraseStart - 1
        ReDim Preserve AA(j)  'this will remove the last item...

    End Sub

    'reverses the order of values in array
    Public Sub Array_ReverseOrder(ByRef AA() As Integer)
        ' Takes a full copy first, because filling AA from its own far end in place would
        ' overwrite values before they are read. Array_Copy with -1 means no cap and replaces the
        ' array allocated on the line before. For {1, 2, 3}, n is 2, so AA(0) gets the copy's slot
        ' 2, which is 3, and AA(2) gets slot 0, which is 1, giving {3, 2, 1}.
        If AA Is Nothing Then Exit Sub
        Dim n As Integer = AA.GetUpperBound(0)
        Dim AA_original(n) As Integer
        Array_Copy(AA, AA_original, -1)
        Dim k As Integer = n
        Dim i As Integer
        For i = 0 To n
            k = n - i
            AA(i) = AA_original(k)
        Next
    End Sub
    'reverses the order of values in array
    Public Sub Array_ReverseOrder(ByRef AA() As Double)
        ' Same copy-then-refill reversal as the Integer overload, for Double arrays.
        If AA Is Nothing Then Exit Sub
        Dim n As Integer = AA.GetUpperBound(0)
        Dim AA_original(n) As Double
        Array_Copy(AA, AA_original, -1)
        Dim k As Integer = n
        Dim i As Integer
        For i = 0 To n
            k = n - i
            AA(i) = AA_original(k)
        Next
    End Sub
    'reverses the order of values in array
    Public Sub Array_ReverseOrder(ByRef AA() As Boolean)
        ' Same copy-then-refill reversal as the Integer overload, for Boolean arrays.
        If AA Is Nothing Then Exit Sub
        Dim n As Integer = AA.GetUpperBound(0)
        Dim AA_original(n) As Boolean
        Array_Copy(AA, AA_original, -1)
        Dim k As Integer = n
        Dim i As Integer
        For i = 0 To n
            k = n - i
            AA(i) = AA_original(k)
        Next
    End Sub

    ''' <summary>
    ''' BB is always replaced by a new array. Only the second dimension is capped. If AA is Nothing,
    ''' BB becomes Nothing.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA(,) As Double, ByRef BB(,) As Double, ByVal nJmax As Double)

        ' A positive nJmax caps the upper bound of the second dimension, not the count: AA(3, 9)
        ' with nJmax = 4 gives BB(3, 4) with five columns. Zero or a negative value keeps all
        ' columns, and a cap above the real bound has no effect through Math.Min. CInt rounds a
        ' fractional cap to the nearest integer, with ties going to the even one.
        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If

            Dim i As Integer
            Dim j As Integer
            Dim m As Integer = AA.GetUpperBound(0)
            Dim n As Integer = AA.GetUpperBound(1)
            If nJmax > 0 Then
                n = CInt(Math.Min(n, nJmax))
            End If
            BB = New Double(m, n) {}
            For i = 0 To m
                For j = 0 To n
                    BB(i, j) = AA(i, j)
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other Array_Copy overloads there is no Nothing check; a Nothing AA makes
    ''' GetUpperBound throw, and BB keeps its old value. The cap applies to the upper bound as in
    ''' the Double overloads, and System.Array.Copy copies the n + 1 leading values.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As Boolean, ByRef BB() As Boolean, ByVal nJmax As Double)


        Try
            Dim n As Integer = AA.GetUpperBound(0)
            If nJmax > 0 Then
                n = CInt(Math.Min(n, nJmax))
            End If

            Try

                BB = New Boolean(n) {}


                System.Array.Copy(AA, BB, n + 1)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' BB gets a new array with the same bounds as AA, so writing to BB afterwards does not change
    ''' AA.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA(,) As Double, ByRef BB(,) As Double)


        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If

            Dim i As Integer
            Dim j As Integer
            Dim m As Integer = AA.GetUpperBound(0)
            Dim n As Integer = AA.GetUpperBound(1)


            BB = New Double(m, n) {}
            For i = 0 To m
                For j = 0 To n
                    BB(i, j) = AA(i, j)
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The length n + 1 covers the whole array; for a zero-length AA, n is -1, nothing is copied,
    ''' and BB still becomes a new zero-length array.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As Double, ByRef BB() As Double)

        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If


            Dim n As Integer = AA.GetUpperBound(0)

            BB = New Double(n) {}

            System.Array.Copy(AA, BB, n + 1)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same whole-array copy as the Double overload, for Integer arrays.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As Integer, ByRef BB() As Integer)

        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If


            Dim n As Integer = AA.GetUpperBound(0)

            BB = New Integer(n) {}

            System.Array.Copy(AA, BB, n + 1)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies elements 0 through the capped upper bound: nJmax = 3 on a ten-element array gives BB
    ''' with four elements. Array_ReverseOrder passes -1, which skips the cap.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As Double, ByRef BB() As Double, ByVal nJmax As Double)

        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If

            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If nJmax > 0 Then
                m = CInt(Math.Min(m, nJmax))
            End If

            BB = New Double(m) {}

            For i = 0 To m
                BB(i) = AA(i)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Math.Min returns an Integer here, so the cap needs no CInt; the -1 passed by
    ''' Array_ReverseOrder means copy everything.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As Integer, ByRef BB() As Integer, ByVal nJmax As Integer)

        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If

            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)

            If nJmax > 0 Then
                m = Math.Min(m, nJmax)
            End If

            BB = New Integer(m) {}

            For i = 0 To m
                BB(i) = AA(i)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same second-dimension cap as the two-dimensional Double overload, applied to Integers.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA(,) As Integer, ByRef BB(,) As Integer, ByVal nJmax As Double)
        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If

            Dim i As Integer
            Dim j As Integer
            Dim m As Integer = AA.GetUpperBound(0)
            Dim n As Integer = AA.GetUpperBound(1)
            If nJmax > 0 Then
                n = CInt(Math.Min(n, nJmax))
            End If
            BB = New Integer(m, n) {}
            For i = 0 To m
                For j = 0 To n
                    BB(i, j) = AA(i, j)
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a new array and copies the X and Y fields of each element, up to the capped upper
    ''' bound.
    ''' </summary>
    Public Sub Array_Copy(ByRef AA() As MODgraphs.Dpoint, ByRef BB() As MODgraphs.Dpoint, ByVal nJmax As Double)

        Try
            If AA Is Nothing Then
                BB = Nothing
                Exit Sub
            End If


            Dim i As Integer
            Dim m As Integer = AA.GetUpperBound(0)
            If nJmax > 0 Then
                m = CInt(Math.Min(m, nJmax))
            End If

            BB = New MODgraphs.Dpoint(m) {}
            For i = 0 To m
                BB(i).X = AA(i).X
                BB(i).Y = AA(i).Y
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Scales in place; a Nothing AA throws at GetUpperBound and the Catch returns with nothing
    ''' changed.
    ''' </summary>
    Public Sub Array_Multiply(ByRef AA() As Double, ByVal m As Double)
        Try
            'multiplies all elements in array by a specified number
            Dim i As Integer
            Dim n As Integer = AA.GetUpperBound(0)
            For i = 0 To n
                AA(i) *= m
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the row index of the largest value in column j. The strict &gt; keeps the first row
    ''' of a tie, so column {3, 7, 7, 2} gives 1. RV stays -1 when AA is Nothing or j is outside the
    ''' second dimension, because AA(0, j) throws before RV is set to 0.
    ''' </summary>
    Function DoubleArray_FindMaxPoint(ByRef AA(,) As Double, ByRef j As Integer) As Integer
        Dim ff As Double
        Dim i As Integer
        Dim RV As Integer = -1
        Try
            ff = AA(0, j)
            RV = 0
            For i = 0 To AA.GetUpperBound(0)
                If AA(i, j) > ff Then
                    RV = i
                    ff = AA(i, j)
                End If
            Next
        Catch ex As Exception

        End Try

        Return RV
    End Function
    ''' <summary>
    ''' Mirror of DoubleArray_FindMaxPoint using &lt;, so the first row holding the smallest value
    ''' of column j wins, and -1 signals that AA(0, j) could not be read.
    ''' </summary>
    Function DoubleArray_FindMinPoint(ByRef AA(,) As Double, ByRef j As Integer) As Integer
        Dim ff As Double
        Dim i As Integer
        Dim RV As Integer = -1
        Try
            ff = AA(0, j)
            RV = 0
            For i = 0 To AA.GetUpperBound(0)
                If AA(i, j) < ff Then
                    RV = i
                    ff = AA(i, j)
                End If
            Next
        Catch ex As Exception

        End Try

        Return RV
    End Function

    ''' <summary>
    ''' Sums every element and multiplies by the reciprocal of the count: {2, 4, 9} gives 15 * (1 /
    ''' 3) = 5. A Nothing AA returns 0; a zero-length array divides 1 by 0, and infinity times the
    ''' zero sum returns NaN.
    ''' </summary>
    Public Function Array_FindAverage(ByRef AA() As Double) As Double
        Dim RV As Double
        Try

            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV += AA(i)
            Next
            RV *= (1 / (AA.GetUpperBound(0) + 1))
        Catch ex As Exception

        End Try
        Return RV
    End Function
    ''' <summary>
    ''' Averages only the first j + 1 elements, or all of them when j is negative or past the end:
    ''' {2, 4, 6, 8} with j = 1 gives (2 + 4) / 2 = 3. A zero-length array returns 0 because the
    ''' bound check skips the work; there is no Try, so a Nothing AA throws.
    ''' </summary>
    Public Function Array_FindAverage(ByRef AA() As Double, ByRef j As Integer) As Double
        Dim RV As Double
        If AA.GetUpperBound(0) >= 0 Then
            Dim UU As Integer = AA.GetUpperBound(0)
            If j >= 0 Then UU = Math.Min(UU, j)
            Dim i As Integer
            For i = 0 To UU
                RV += AA(i)
            Next
            RV /= (UU + 1)
        End If


        Return RV
    End Function
    ''' <summary>
    ''' Multiplies all elements and takes the count-th root: {2, 8} gives 16 ^ (1 / 2) = 4. An empty
    ''' or Nothing array fails at AA(0) and returns 0, and a negative product with an even count
    ''' yields NaN from the fractional power.
    ''' </summary>
    Public Function Array_FindGeometricAverage(ByRef AA() As Double) As Double
        Dim RV As Double
        Try

            RV = AA(0)
            Dim i As Integer
            Dim n As Integer = AA.GetUpperBound(0)
            For i = 1 To n
                RV *= AA(i)
            Next
            RV = RV ^ (1 / (n + 1))
        Catch ex As Exception

        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Multiplies every cell in place, working one column at a time.
    ''' </summary>
    Public Sub ArrayDouble_Multiply(ByRef AA(,) As Double, ByRef m As Double)
        Try
            Dim i As Integer
            Dim n As Integer = AA.GetUpperBound(0)
            Dim j As Integer
            For j = 0 To AA.GetUpperBound(1)
                For i = 0 To n
                    AA(i, j) *= m
                Next

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shifts each element by m in place; a Nothing array leaves through the Catch unchanged.
    ''' </summary>
    Public Sub Array_AddVal(ByRef AA() As Double, ByVal m As Double)
        Try
            'adds a number to all elements in array
            Dim i As Integer
            Dim n As Integer = AA.GetUpperBound(0)
            For i = 0 To n
                AA(i) += m
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Integer version of the same in-place shift.
    ''' </summary>
    Public Sub Array_AddVal(ByRef AA() As Integer, ByVal m As Integer)
        Try
            'adds a number to all elements in array
            Dim i As Integer
            Dim n As Integer = AA.GetUpperBound(0)
            For i = 0 To n
                AA(i) += m
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Seeding RV with AA(0) means the loop needs no sentinel; an empty or Nothing array throws
    ''' there and the function returns 0, which callers cannot tell apart from a real minimum of 0.
    ''' </summary>
    Function Array_FindMin(ByRef AA() As Double) As Double
        Dim RV As Double

        Try


            RV = AA(0)
            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV = Math.Min(RV, AA(i))
            Next
        Catch ex As Exception

        End Try

        Return RV
    End Function
    'finds min after i1
    Function Array_FindMin(ByRef AA() As Double, ByRef i1 As Integer) As Double
        ' Finds the minimum from index i1 to the end. i1 is ByRef and clamped to the last index,
        ' so the caller's variable can change: {5, 1, 3, 2} with i1 = 10 sets i1 to 3 and returns
        ' 2, while i1 = 2 returns Min(3, 2) = 2. A negative i1 fails at AA(i1) and returns 0.
        Dim RV As Double

        Try
            i1 = Math.Min(i1, AA.GetUpperBound(0))

            RV = AA(i1)
            Dim i As Integer
            For i = Math.Max(0, i1) To AA.GetUpperBound(0)
                RV = Math.Min(RV, AA(i))
            Next
        Catch ex As Exception

        End Try

        Return RV
    End Function
    ''' <summary>
    ''' Minimum over all rows of column MyN; returns 0 when AA or that column cannot be read.
    ''' </summary>
    Function Array_FindMin(ByRef AA(,) As Double, ByRef MyN As Integer) As Double

        Dim RV As Double
        Try

            RV = AA(0, MyN)
            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV = Math.Min(RV, AA(i, MyN))
            Next
        Catch ex As Exception

        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Largest element; returns 0 for an empty or Nothing array.
    ''' </summary>
    Function Array_FindMax(ByRef AA() As Double) As Double
        Dim RV As Double
        Try
            RV = AA(0)
            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV = Math.Max(RV, AA(i))
            Next
        Catch ex As Exception

        End Try
        Return RV
    End Function
    ''' <summary>
    ''' Largest value in column j across all rows, or 0 when AA(0, j) cannot be read.
    ''' </summary>
    Function Array_FindMax(ByRef AA(,) As Double, ByRef j As Integer) As Double
        Dim RV As Double
        Try
            RV = AA(0, j)
            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV = Math.Max(RV, AA(i, j))
            Next
        Catch ex As Exception

        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Seeded with AA(0) rather than its absolute value, but the first pass compares AA(0) with
    ''' Abs(AA(0)), so the result is the largest magnitude: {-5, 3} gives 5.
    ''' </summary>
    Function Array_FindMaxABS(ByRef AA() As Double) As Double
        Dim RV As Double
        Try
            RV = AA(0)
            Dim i As Integer
            For i = 0 To AA.GetUpperBound(0)
                RV = Math.Max(RV, Math.Abs(AA(i)))
            Next
        Catch ex As Exception

        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Index of the first largest element, by the same strict &gt; rule as
    ''' DoubleArray_FindMaxPoint: {1, 9, 9} gives 1. A result of -1 means AA was Nothing or empty.
    ''' </summary>
    Function Array_FindMaxPoint(ByRef AA() As Double) As Integer
        Dim ff As Double
        Dim i As Integer
        Dim RV As Integer = -1
        Try
            ff = AA(0)
            RV = 0
            For i = 0 To AA.GetUpperBound(0)
                If AA(i) > ff Then
                    RV = i
                    ff = AA(i)
                End If
            Next
        Catch ex As Exception

        End Try

        Return RV
    End Function

End Module
