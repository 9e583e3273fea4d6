' Computes what a uniformly loaded rectangular footing contributes at a point (X, Y, Z), and reads
' and writes a footing as delimited text with its piles embedded as XML.
' qX_Footing_Rect_AtXYZ_FLIPBxBy turns the footing corners into x and y edge values. It splits the
' plan into four rectangles that share a corner at the query location and sums signed calls to
' qX_Rectangular_Surface_AtCorner. FootingToString and StringToFooting are a matched pair: the
' reader takes fields in the same order and with the same version gates the writer uses, moving a
' character index forward by each field's length plus its separator. The pile list travels as an
' XML block built by writeFootingPilesXMLString and parsed by readXMLString, with a dagger line
' marking where the block ends.
Partial Module MOD_Footings

    Partial Public Class Footing





        ''' <summary>
        ''' Spreads load P(MyN) as uniform pressure and adds up four signed corner-rectangle terms.
        ''' The result is 0 when Z lies above Me.z.
        ''' </summary>
        Public Function qX_Footing_Rect_AtXYZ_FLIPBxBy(MyN As Integer, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, THETAdeg As Double) As Double
            Dim qx As Double = 0
            Dim q As Double
            Dim i1 As Double
            Dim yMax As Double
            Dim x0 As Double
            Dim x1 As Double
            Dim x2 As Double


            ' Corners run counterclockwise from (+Bx/2, -By/2) about the footing centre, so before
            ' rotation Bx spans x and By spans y.
            Dim xarr(3) As Double
            Dim yarr(3) As Double
            xarr(0) = Me.x + Bx / 2.0#
            xarr(1) = Me.x - Bx / 2.0#
            xarr(2) = xarr(1)
            xarr(3) = xarr(0)
            yarr(0) = Me.y - By / 2.0#
            yarr(1) = yarr(0)
            yarr(2) = Me.y + By / 2.0#
            yarr(3) = yarr(2)
            ' A nonzero THETA rotates all four corners about the footing centre by that angle,
            ' converted with RAD.
            If Me.THETA <> 0 Then
                Rotate_CoordinatesMult(xarr, yarr, Me.x, Me.y, RAD(THETA))
            End If
            ' The corners go to TransformCoordinatesXref with the query point and THETAdeg. The
            ' case tests below work on the values it leaves in xarr and yarr.
            TransformCoordinatesXref(xarr, yarr, X, Y, THETAdeg, False)

            Dim n As Integer = 3
            Dim MULT(n) As Double
            Dim LArr(n) As Double
            Dim BArr(n) As Double
            Dim zarr(n) As Double

            ' Example: P = 100 on a 2 by 2.5 footing gives q = 20.
            q = P(MyN) / (Bx * By)
            ' x0 is the y reference for every B width, so y distances are measured from 0 and not
            ' from Y.
            x0 = 0
            ' i1 and yMax are the lowest and highest corner y; x2 and x1 are the lowest and
            ' highest corner x.
            i1 = Array_FindMin(yarr)
            yMax = Array_FindMax(yarr)
            x2 = Array_FindMin(xarr)
            x1 = Array_FindMax(xarr)
            '9....|                     \---- FOOTING
            '6....|_______\_______\_______\
            '3....|        \        \        \
            '0....0________\________\________\
            '.....|        |        | 
            '.....|        |        |
            '.....|   MUL. | = 1    |
            '.....|        |        |
            '...0_|        |________| ...3
            '.....|        |...| = x0
            '.....|        |
            '!---\| = z >=0 \---- LOAD CAN NOT BE LOCATED IN NEGATIVE AREA ON -Z...HERE.

            If X >= x1 And x0 <= i1 Then
                ' Point at or past the high x edge and the reference at or below i1: take the big
                ' rectangle, subtract two strips and add back their overlap. Example: x2 = 0, x1 =
                ' 4, i1 = 1, yMax = 3, X = 6 gives 6*3 - 6*1 - 2*3 + 2*1 = 8, the 4 by 2 footing
                ' area.
                LArr(0) = Math.Abs(X - x2)
                BArr(0) = Math.Abs(yMax - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1
                LArr(1) = Math.Abs(X - x2)
                BArr(1) = Math.Abs(i1 - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1
                LArr(2) = Math.Abs(X - x1)
                BArr(2) = Math.Abs(yMax - x0)
                zarr(2) = Me.z - Z
                MULT(2) = -1
                LArr(3) = Math.Abs(X - x1)
                BArr(3) = Math.Abs(i1 - x0)
                zarr(3) = Me.z - Z
                MULT(3) = 1
            ElseIf X >= x1 And x0 >= yMax Then
                ' Mirror of the previous case with the reference at or above yMax, so the widths
                ' to i1 are the larger and take the plus signs.
                LArr(0) = Math.Abs(X - x2)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1
                LArr(1) = Math.Abs(X - x2)
                BArr(1) = Math.Abs(yMax - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1
                LArr(2) = Math.Abs(X - x1)
                BArr(2) = Math.Abs(i1 - x0)
                zarr(2) = Me.z - Z
                MULT(2) = -1
                LArr(3) = Math.Abs(X - x1)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = 1
            ElseIf X >= x1 And x0 > i1 And x0 < yMax Then
                ' Reference strictly between the y edges: the part above 0 and the part below 0
                ' are each a far rectangle minus a near one. Example: x2 = 0, x1 = 4, i1 = -1,
                ' yMax = 3, X = 6 gives 6*1 - 2*1 + 6*3 - 2*3 = 16.
                LArr(0) = Math.Abs(X - x2)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1

                LArr(1) = Math.Abs(X - x1)
                BArr(1) = Math.Abs(i1 - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1

                LArr(2) = Math.Abs(X - x2)
                BArr(2) = Math.Abs(yMax - x0)
                zarr(2) = Me.z - Z
                MULT(2) = 1

                LArr(3) = Math.Abs(X - x1)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = -1


            ElseIf X >= x2 And X < x1 And x0 < i1 Then
                ' X inside the x span and the reference below i1: the rectangles lie on both sides
                ' of X, and each is the strip to yMax minus the strip to i1.
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(yMax - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1

                LArr(1) = Math.Abs(X - x1)
                BArr(1) = Math.Abs(i1 - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1

                LArr(2) = Math.Abs(X - x2)
                BArr(2) = Math.Abs(yMax - x0)
                zarr(2) = Me.z - Z
                MULT(2) = 1

                LArr(3) = Math.Abs(X - x2)
                BArr(3) = Math.Abs(i1 - x0)
                zarr(3) = Me.z - Z
                MULT(3) = -1


            ElseIf X >= x2 And X < x1 And x0 > yMax Then
                ' Same as the previous case with the reference above yMax, so the strips to i1 are
                ' the wider ones.
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1

                LArr(1) = Math.Abs(X - x1)
                BArr(1) = Math.Abs(yMax - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1

                LArr(2) = Math.Abs(X - x2)
                BArr(2) = Math.Abs(i1 - x0)
                zarr(2) = Me.z - Z
                MULT(2) = 1

                LArr(3) = Math.Abs(X - x2)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = -1
            ElseIf X < x2 And x0 < i1 Then
                ' Point below the low x edge: these cases mirror the X >= x1 ones, with x1 as the
                ' far edge and x2 as the near edge.
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(yMax - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1
                LArr(1) = Math.Abs(X - x2)
                BArr(1) = Math.Abs(yMax - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1

                LArr(2) = Math.Abs(X - x1)
                BArr(2) = Math.Abs(i1 - x0)
                zarr(2) = Me.z - Z
                MULT(2) = -1

                LArr(3) = Math.Abs(X - x2)
                BArr(3) = Math.Abs(i1 - x0)
                zarr(3) = Me.z - Z
                MULT(3) = 1


            ElseIf X < x2 And x0 > i1 And x0 < yMax Then
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1


                LArr(1) = Math.Abs(X - x2)
                BArr(1) = Math.Abs(i1 - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1

                LArr(2) = Math.Abs(X - x1)
                BArr(2) = Math.Abs(yMax - x0)
                zarr(2) = Me.z - Z
                MULT(2) = 1

                LArr(3) = Math.Abs(X - x2)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = -1

            ElseIf X < x2 And x0 > yMax Then
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1

                LArr(1) = Math.Abs(X - x1)
                BArr(1) = Math.Abs(yMax - x0)
                zarr(1) = Me.z - Z
                MULT(1) = -1
                LArr(2) = Math.Abs(X - x2)
                BArr(2) = Math.Abs(i1 - x0)
                zarr(2) = Me.z - Z
                MULT(2) = -1
                LArr(3) = Math.Abs(X - x2)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = 1

            ElseIf X >= x2 And X <= x1 And x0 >= i1 And x0 <= yMax Then


                ' Point inside the footing in both directions: the four rectangles tile the
                ' footing, so every sign is +1. Example: x2 = 0, x1 = 4, i1 = -1, yMax = 3, X = 1
                ' gives areas 3, 1, 3 and 9, which sum to 16.
                LArr(0) = Math.Abs(X - x1)
                BArr(0) = Math.Abs(i1 - x0)
                zarr(0) = Me.z - Z
                MULT(0) = 1

                LArr(1) = Math.Abs(X - x2)
                BArr(1) = Math.Abs(i1 - x0)
                zarr(1) = Me.z - Z
                MULT(1) = 1

                LArr(2) = Math.Abs(X - x2)
                BArr(2) = Math.Abs(yMax - x0)
                zarr(2) = Me.z - Z
                MULT(2) = 1

                LArr(3) = Math.Abs(X - x1)
                BArr(3) = Math.Abs(yMax - x0)
                zarr(3) = Me.z - Z
                MULT(3) = 1
            End If

            ' Every zarr entry holds the same Me.z - Z, so the depth test gives one answer for all
            ' four terms.
            For i As Integer = 0 To n
                Try
                    If zarr(n) >= 0 Then

                        ' A zero-width rectangle, as when X sits exactly on an edge, adds nothing,
                        ' because the corner routine returns 0 when L*b is 0.
                        qx = qx + (MULT(i) * qX_Rectangular_Surface_AtCorner(BArr(i), LArr(i), q, zarr(i)))
                    End If
                Catch ex As Exception
                    ' A term that throws is skipped and the running sum is kept.
                    qx = qx
                End Try

            Next
            Return qx
        End Function
        ''' <summary>
        ''' Gives the value under one corner of a uniformly loaded L by b rectangle at depth z, as a
        ''' fraction of q. Example: L = b = z = 1 gives r ≈ 1.732 and R2² = 2; Atan(0.577) ≈ 0.5236,
        ''' minus 0.2887, divided by 2π gives about 0.0374 q.
        ''' </summary>
        Public Function qX_Rectangular_Surface_AtCorner(ByRef b As Double, ByRef L As Double, ByRef q As Double, ByRef z As Double) As Double

            Dim r As Double
            Dim R1 As Double
            Dim R2 As Double
            ' R2 pairs the L side with the depth, and r is the distance from the corner to the far
            ' corner at depth z.
            R2 = Math.Sqrt((L ^ 2.0#) + (z ^ 2.0#))
            R1 = Math.Sqrt((b ^ 2.0#) + (z ^ 2.0#))
            r = Math.Sqrt((L ^ 2.0#) + (b ^ 2.0#) + (z ^ 2.0#))
            Try
                ' At z = 0 with b and L above zero, the division gives +Infinity. Atan then gives
                ' π/2 and the second term is 0, so the result is q/4. A rectangle with a zero side
                ' gives 0.
                If L * b = 0.0# Then Return 0.0#
                ' The result is not symmetric in b and L, since only L enters R2. Callers must
                ' therefore pass the x distance as L and the y distance as b.
                qX_Rectangular_Surface_AtCorner = q * ((Math.Atan((L * b) / (z * r))) - (L * b * z / (r * (R2 ^ 2.0)))) / (2.0# * Math.PI)
            Catch ex As Exception
                ' Any exception gives 0, so one bad corner cannot stop the caller's sum.
                qX_Rectangular_Surface_AtCorner = 0.0#
            End Try
        End Function
        ''' <summary>
        ''' Appends this footing to ret as lines of DIVS-separated fields. Fields added in later
        ''' versions are written only when MyVER reaches their threshold, and StringToFooting must
        ''' read them in this same order.
        ''' </summary>
        Public Sub FootingToString(ByRef ret As String, ByRef DIVS As String, ByRef MyVER As Double)
            ' The stage count comes from IsActive, and each per-stage array below is indexed up to
            ' the same bound.
            Dim MaxStage As Integer = Me.IsActive.GetUpperBound(0)
            Dim i As Integer
            ' An empty name becomes a single space so the name line is never blank.
            If Me.Name = "" Then Me.Name = " "
            ret = ret & Me.Name & vbNewLine
            ' The constants False and True fill two slots that the reader reads into obsoleteFlag
            ' and then ignores.
            ret = ret & MaxStage & DIVS & Me.IsSurface & DIVS & False & DIVS & True & DIVS & Me.x & DIVS & Me.y & vbNewLine
            ret = ret & Me.Bx & DIVS & Me.By & DIVS & Me.Dx & DIVS & Me.Dy & DIVS & Me.Dyw & DIVS & Me.nMin & DIVS & Me.L & DIVS & Me.T & vbNewLine
            ' THETA is written whatever MyVER is, but the reader takes it only for versions from
            ' 5.14.
            ret = ret & Me.THETA & vbNewLine
            If MyVER >= 6.01 Then
                ret = ret & Me.WallIndex & vbNewLine
            End If
            For i = 0 To MaxStage
                ' z is one value but is repeated on every stage line, and the reader keeps the
                ' last copy.
                ret = ret & Me.AverageLoad(i) & DIVS & Me.IsActive(i) & DIVS & Me.TreatAsPointLoad(i)
                ret = ret & DIVS & Me.z & DIVS & Me.P(i) & DIVS & Me.Vx(i) & DIVS & Me.Vy(i) & DIVS & Me.Mx(i) & DIVS & Me.Myy(i) & vbNewLine
            Next i
            If MyVER >= 12.23 Then
                ret = ret & Me.ElasticityEquation & vbNewLine
            End If
            If MyVER >= 18.05 Then
                ret = ret & Me.PilesAreFixed & vbNewLine
            End If
            If MyVER >= 18.06 Then
                ret = ret & Me.PileCapLatLoadSharePercent & vbNewLine
            End If
            ' Pile count minus one is written, so -1 means no piles and no XML block. This block
            ' follows the 18.05 and 18.06 fields, as in the reader.
            If MyVER >= 18.03 Then
                ret = ret & Me.Piles.Count - 1 & vbNewLine
                ' The dagger line marks the end of the XML, which may span many lines.
                ' StringToFooting searches for this same character.
                DAGGER_SYMBOL = ChrW(&H2020)
                If Me.Piles.Count > 0 Then
                    ' The lone space and line break are the 3 characters the reader skips before
                    ' the XML.
                    ret = ret & " " & vbNewLine
                    ret = ret & Me.writeFootingPilesXMLString & vbNewLine
                    ret = ret & DAGGER_SYMBOL & vbNewLine

                End If
            End If

        End Sub

        ''' <summary>
        ''' Parses one footing from ret starting at index n11 and returns the index just past it, so
        ''' footings can be read one after another. Each field ends at DIVS and advances the index
        ''' by its length plus 1, or by its length plus 2 at a vbCrLf. Example: name "F1" at n11 = 0
        ''' leaves n11 = 4.
        ''' </summary>
        Public Function StringToFooting(ByRef ret As String, n11 As Integer, MyVER As Double, ByRef DIVS As String) As Integer
            Dim MaxStage As Integer
            Dim str0 As String
            Dim n2 As Integer = ret.Length - 1
            Dim i As Integer
            Dim obsoleteFlag As Boolean

            Me.Name = GetTextToChar(ret, n11, n2, vbCrLf, True)
            str0 = Me.Name.ToString
            n11 = n11 + str0.Length + 2
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            ' Strings become numbers and Booleans through implicit conversion, so a malformed
            ' field throws out of this function.
            MaxStage = str0
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Me.IsSurface = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            ' Two flags are read only to keep the index in step; their values are not used.
            obsoleteFlag = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            obsoleteFlag = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            x = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, vbCrLf, True)
            y = str0.ToString
            n11 = n11 + str0.Length + 2
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Bx = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            By = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Dx = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Dy = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Dyw = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            nMin = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, DIVS, True)
            Me.L = str0.ToString
            n11 = n11 + str0.Length + 1
            str0 = GetTextToChar(ret, n11, n2, vbCrLf, True)
            Me.T = str0.ToString
            n11 = n11 + str0.Length + 2
            ' Files older than 5.14 have no THETA line and keep the current THETA. Files older
            ' than 6.01 have no WallIndex line.
            If MyVER >= 5.14 Then
                str0 = GetTextToChar(ret, n11, n2, vbCrLf, True)
                THETA = str0.ToString
                n11 = n11 + str0.Length + 2
            End If
            If MyVER >= 6.01 Then
                str0 = GetTextToChar(ret, n11, n2, vbCrLf, True)
                Me.WallIndex = CType(str0.ToString, Integer)
                n11 = n11 + str0.Length + 2
            End If
            ' ReDim without Preserve sizes each array to MaxStage + 1 empty entries before the
            ' stage loop fills them.
            ReDim IsActive(MaxStage)
            ReDim Mx(MaxStage)
            ReDim Myy(MaxStage)
            ReDim P(MaxStage)
            ReDim Vx(MaxStage)
            ReDim Vy(MaxStage)
            ReDim TreatAsPointLoad(MaxStage)
            ReDim AverageLoad(MaxStage)
            RedimStages(MaxStage, False)
            For i = 0 To MaxStage
                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Me.AverageLoad(i) = str0.ToString
                n11 = n11 + str0.Length + 1
                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Me.IsActive(i) = str0.ToString
                n11 = n11 + str0.Length + 1

                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Me.TreatAsPointLoad(i) = str0.ToString
                n11 = n11 + str0.Length + 1
                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                ' z is overwritten on each stage line, so the last stage's value stays.
                z = str0.ToString
                n11 = n11 + str0.Length + 1

                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                P(i) = str0.ToString
                n11 = n11 + str0.Length + 1

                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Vx(i) = str0.ToString
                n11 = n11 + str0.Length + 1
                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Vy(i) = str0.ToString
                n11 = n11 + str0.Length + 1
                str0 = GetTextToChar(ret, n11, n2, DIVS, True)
                Mx(i) = str0.ToString
                n11 = n11 + str0.Length + 1
                str0 = GetTextToChar(ret, n11, n2, vbCrLf, True)
                Me.Myy(i) = str0.ToString
                n11 = n11 + str0.Length + 2
            Next i
            If MyVER >= 12.23 Then
                ' From here on, lines are read through GetTextToCharNew with n11, and no explicit
                ' index step follows each read.
                Me.ElasticityEquation = GetTextToCharNew(ret, n11, vbCrLf)
            Else
                ' Older files default ElasticityEquation to 0 and PileCapLatLoadSharePercent to
                ' 33, while PilesAreFixed keeps its existing value.
                Me.ElasticityEquation = 0
            End If
            If MyVER >= 18.05 Then
                Me.PilesAreFixed = GetTextToCharNew(ret, n11, vbCrLf)
            End If
            If MyVER >= 18.06 Then
                Me.PileCapLatLoadSharePercent = GetTextToCharNew(ret, n11, vbCrLf)
            Else
                Me.PileCapLatLoadSharePercent = 33
            End If

            ' Piles is cleared first, so files older than 18.03 or with a count of -1 end with no
            ' piles.
            Me.Piles.Clear()
            If MyVER >= 18.03 Then
                Dim cnt As Integer = GetTextToCharNew(ret, n11, vbCrLf)
                If cnt >= 0 Then
                    Dim i0 As Integer = n11
                    ' Skips the space and line break that FootingToString writes before the XML.
                    i0 = i0 + 3

                    ' The XML ends at the next dagger, so DAGGER_SYMBOL must already hold the same
                    ' character the writer used.
                    Dim i2 As Integer = ret.IndexOf(DAGGER_SYMBOL, i0)
                    Dim i1 As Integer = i2 - 1
                    ' The substring stops two characters before the dagger. That leaves only a
                    ' trailing carriage return, which XML allows as whitespace after the root
                    ' element.
                    str0 = ret.Substring(i0, i1 - i0)
                    readXMLString(str0)
                    ' Moves past the dagger and its line break, three characters in all.
                    n11 = i2 + 3
                End If
            End If
            Return n11
        End Function
 

        ''' <summary>
        ''' Writes every pile under a FootingPiles root whose Version attribute is MyVersion, with
        ''' tab indentation. Any exception returns an empty string.
        ''' </summary>
        Public Function writeFootingPilesXMLString() As String
            Dim sb As New Text.StringBuilder()
            Try
                Dim settings As New System.Xml.XmlWriterSettings
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New System.Text.UTF8Encoding
                Dim writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(sb, settings)
                writer.WriteStartElement("FootingPiles")
                writer.WriteAttributeString("Version", CStr(MyVersion))
                For i0 As Integer = 0 To Piles.Count - 1
                    Piles(i0).WriteToXML(writer)
                Next
                writer.WriteEndElement()
                ' Flush and Close push buffered output into sb before it is read.
                writer.Flush()
                writer.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Rebuilds Piles from XML in the shape writeFootingPilesXMLString produces. Only
        ''' FootingPile children of a FootingPiles root become piles, and other elements are
        ''' ignored. Returns False on any exception, by which time Piles may already be cleared or
        ''' partly filled.
        ''' </summary>
        Public Function readXMLString(ByRef xml As String) As Boolean
            Try
                Dim strm As System.IO.StringReader
                Dim reader As System.Xml.XmlReader
                strm = New System.IO.StringReader(xml)

                reader = System.Xml.XmlReader.Create(strm)
                Dim doc As New Xml.XmlDocument
                doc.Load(reader)
                ' The absolute path matches only the root element, so the outer loop runs at most
                ' once.
                Dim Nodes As System.Xml.XmlNodeList = doc.SelectNodes("/FootingPiles")
                Me.Piles.Clear()
                For Each nd As System.Xml.XmlNode In Nodes
                    Select Case nd.LocalName

                        Case "FootingPiles"
                            For Each snd As System.Xml.XmlNode In nd.ChildNodes
                                Select Case snd.LocalName
                                    Case "FootingPile"
                                        Dim MyFP As New FootingPile
                                        MyFP.ReadFromXML(snd)
                                        Me.Piles.Add(MyFP)
                                End Select
                            Next snd

                    End Select
                Next nd

                reader.Close()
            Catch
                Return False
            End Try
            Return True
        End Function
    End Class



End Module
