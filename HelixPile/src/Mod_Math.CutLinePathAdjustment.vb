Imports System.Globalization

Partial Module Mod_Math

    Public Function SetPathRect(ByRef Bx As Double, ByRef By As Double, ByRef x As Double, ByRef y As Double, ByVal ROTrad As Double, ByRef ClosePath As Boolean) As List(Of Node3D)

        ' nota in senso orario!

        Dim RES As New List(Of Node3D)
        ' Corners run (-,-), (+,-), (+,+), (-,+) about the origin. Rotation comes before the
        ' shift, so the rectangle turns about its own centre (x, y). Bx = 2, By = 1 at (10,5)
        ' gives (9,4.5), (11,4.5), (11,5.5), (9,5.5).
        RES.Add(New Node3D With {.X = -Bx / 2, .Y = -By / 2})
        RES.Add(New Node3D With {.X = Bx / 2, .Y = -By / 2})
        RES.Add(New Node3D With {.X = Bx / 2, .Y = By / 2})
        RES.Add(New Node3D With {.X = -Bx / 2, .Y = By / 2})
        If ClosePath Then RES.Add(New Node3D With {.X = -Bx / 2, .Y = -By / 2})

        If ROTrad <> 0 Then
            Rotate_CoordinatesMult(RES, 0, 0, ROTrad)
        End If

        For Each cNode In RES

            cNode.X += x
            cNode.Y += y

        Next

        Return RES

    End Function

    Function tanh(ByRef x) As Double
        Return (Math.E ^ x - Math.E ^ (-x)) / (Math.E ^ x + Math.E ^ (-x))
    End Function

    Function cot(ByRef x As Double) As Double
        ' At x = 0, Sin is exactly 0 and the result is infinity.
        Return Math.Cos(x) / Math.Sin(x)
    End Function

    Function coth(ByRef x As Double) As Double
        ' When e^x overflows (|x| above about 709), both terms are infinite and the ratio is NaN;
        ' 1 is the limit for large positive x. At x = 0 the denominator is 0 and the result is
        ' infinity, not NaN.
        Dim result As Double = (Math.Pow(Math.E, x) + Math.Pow(Math.E, -x)) / (Math.Pow(Math.E, x) - Math.Pow(Math.E, -x))
        If Double.IsNaN(result) Then result = 1
        Return (result)
    End Function

    Function sinh(ByRef x As Double) As Double
        Return (Math.Pow(Math.E, x) - Math.Pow(Math.E, -x)) / 2
    End Function

    Public Function ThinPipeSectorIxx(ByRef THETA1 As Double, THETA2 As Double, ByRef r As Double, ByRef t As Double) As Double


        ' y = r·sinθ, so Ixx = t·r³·∫sin²θ dθ, with θ/2 - sin2θ/4 as the antiderivative. Abs makes
        ' the order of the two angles irrelevant: 0 to 2π gives π·r³·t, the full thin ring.
        Dim FF1 As Double = THETA1 / 2 - Math.Sin(2 * THETA1) / 4
        Dim FF2 As Double = THETA2 / 2 - Math.Sin(2 * THETA2) / 4

        Return t * Math.Pow(r, 3) * Math.Abs(FF2 - FF1)

    End Function

    Public Function ThinPipeSymmetricalSectorIxx(ByRef THETAfromY As Double, ByRef r As Double, ByRef t As Double) As Double

        ' The sector is centred on the +Y direction (π/2), and the factor 2 adds its mirror image.
        ' THETAfromY = π gives 0..π, then π/2 × 2 = π, so π·r³·t, the full ring.
        Dim FF1 As Double = Math.PI / 2 - THETAfromY / 2
        Dim FF2 As Double = Math.PI / 2 + THETAfromY / 2
        Return ThinPipeSectorIxx(FF1, FF2, r, t) * 2

    End Function

    Public Function ThinPipeSymmetricalSectorIyy(ByRef THETAfromY As Double, ByRef r As Double, ByRef t As Double) As Double

        ' Turning the sector by 90° to centre it on the X axis turns its Iyy into an Ixx, so the
        ' same sin² integral applies over ±θ/2.
        Return ThinPipeSectorIxx(-THETAfromY / 2, THETAfromY / 2, r, t) * 2

    End Function

    Public Function RoundNumberUpToInterval(ByRef x As Double, ByRef DX As Double) As Double

        ' Int floors toward minus infinity. With x = 7.2 and DX = 2.5 this gives 5, then 7.5; x =
        ' 5 stays 5; x = -3 gives -5, then -2.5.
        RoundNumberUpToInterval = Int(x / DX) * DX
        If RoundNumberUpToInterval < x Then RoundNumberUpToInterval = RoundNumberUpToInterval + DX

    End Function

    Function PolyThirdOrderValue(ByRef x As Double, ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double)
        ' Ax^3+Bx^2+Cx +D
        Return a * x ^ 3 + b * x ^ 2 + c * x + d
    End Function

    ' Function to calculate the derivative of y = a*x^2 + b*x + c at a given x
    Public Function CalculateQuadraticDerivative(x1 As Double, y1 As Double, x As Double, y As Double, x2 As Double, y2 As Double) As Double

        ' These rows fit y = a·x² + b·x + c through the three points, so x1, x and x2 must be
        ' distinct or the system is singular. (0,0),(1,1),(2,4) gives a = 1, b = 0, so the slope
        ' at 1 is 2.
        Dim A As Double(,) = New Double(,) {{x1 ^ 2, x1, 1}, {x ^ 2, x, 1}, {x2 ^ 2, x2, 1}}
        Dim B As Double() = {y1, y, y2}

        ' Solve for coefficients using linear algebra
        Dim coefficients As Double() = SolveLinearSystem(A, B)

        Return 2 * coefficients(0) * x + coefficients(1)

    End Function

    ' Function to solve a system of linear equations Ax = b using Math.NET Numerics
    Function SolveLinearSystem(A As Double(,), B As Double()) As Double()

        ' Coefficient matrix and right-hand side vector
        Dim NROWS As Integer = A.GetLength(0)
        Dim NCOLUMNS As Integer = A.GetLength(1)
        Dim Aarray(NROWS * NCOLUMNS - 1) As Double

        For k As Integer = 0 To NCOLUMNS - 1

            For J As Integer = 0 To NROWS - 1

                ' OfColumnMajor expects columns laid end to end: {{a,b},{c,d}} becomes [a,c,b,d].
                Aarray(k * NROWS + J) = A(J, k)

            Next

        Next

        Dim f = MathNet.Numerics.LinearAlgebra.Double.DenseMatrix.OfColumnMajor(NROWS, NCOLUMNS, Aarray)
        Dim rhs As MathNet.Numerics.LinearAlgebra.Vector(Of Double) = MathNet.Numerics.LinearAlgebra.Double.DenseVector.OfArray(B)

        Return (f.Solve(rhs).ToArray())

    End Function

    Public Function GetDivSize(ByRef nD As Integer, ByRef MyU As Integer, ByRef L As Double) As Integer

        Dim DIVSIZE As Double = 2.5
        If MyU > 1 Then DIVSIZE = 3 / 4
        ' With nD = 100, MyU = 1 and L = 50 this is 2.5·100/50 = 5. CInt rounds halves to even,
        ' and the minimum is 2. With L = 0 the quotient is infinite and CInt throws
        ' OverflowException.
        Return Math.Max(CInt(DIVSIZE * nD / L), 2)

    End Function

    Public Sub SmoothFunctionAverage(ByRef x() As Double, ByRef y() As Double, ByRef DivSize As Integer)

        ' The window is at most DivSize and at least 2. With 101 samples and DivSize 5: 100/5 =
        ' 20, min gives 5, so halfWindow is 2 and each average spans 5 samples. An even size such
        ' as 4 still spans 2·2 + 1 = 5.
        Dim WINDOW_SIZE As Integer = Math.Max(Math.Min(x.GetUpperBound(0) / DivSize, DivSize), 2)

        ' Averages read from y and write to a separate buffer, so already-smoothed values never
        ' feed later averages.
        Dim SMOOTHED(y.Length - 1) As Double

        ' Copia gli estremi invariati
        Array.Copy(y, SMOOTHED, y.Length)

        ' Applica la media mobile
        Dim halfWindow As Integer = WINDOW_SIZE \ 2

        For i As Integer = 0 To y.Length - 1

            Dim sum As Double = 0
            Dim count As Integer = 0

            ' Considera la finestra locale intorno a y(i)
            Dim startIdx As Integer = Math.Max(0, i - halfWindow)
            ' Near the ends the window is truncated: with halfWindow 2, index 0 averages only y(0)
            ' to y(2).
            Dim endIdx As Integer = Math.Min(y.Length - 1, i + halfWindow)

            For j As Integer = startIdx To endIdx
                sum += y(j)
                count += 1
            Next

            ' Evita divisioni per zero
            If count > 0 Then
                SMOOTHED(i) = sum / count
            End If

        Next

        Array.Copy(SMOOTHED, y, y.Length)

    End Sub

    Public Sub RemoveNoise(ByRef x() As Double, ByRef y() As Double, Optional ByVal windowSize As Integer = 3)

        ' windowSize deve essere dispari per simmetria attorno al punto centrale
        If windowSize Mod 2 = 0 Then windowSize += 1

        Dim SMOOTHED(y.Length - 1) As Double

        ' With the default size 3, each point averages y(i-1) to y(i+1). A size of 0 becomes 1 and
        ' leaves y unchanged.
        Dim halfWindow As Integer = windowSize \ 2

        For i As Integer = 0 To y.Length - 1

            Dim sum As Double = 0
            Dim count As Integer = 0

            ' Considera la finestra locale intorno a y(i)
            Dim startIdx As Integer = Math.Max(0, i - halfWindow)
            Dim endIdx As Integer = Math.Min(y.Length - 1, i + halfWindow)

            For j As Integer = startIdx To endIdx
                sum += y(j)
                count += 1
            Next

            SMOOTHED(i) = sum / count

        Next

        Array.Copy(SMOOTHED, y, y.Length)

    End Sub

    Public Function ConvertToDateUSFormat(DateVal As String) As String

        Dim ItaCulture As CultureInfo = CultureInfo.CurrentCulture
        Dim pattern As String = ItaCulture.DateTimeFormat.ShortDatePattern
        Dim parsedDate As Date

        ' Input must match the current culture's short date pattern exactly. InvariantCulture
        ' makes "/" a literal slash in the output.
        If DateTime.TryParseExact(DateVal, pattern, ItaCulture, DateTimeStyles.None, parsedDate) Then
            ConvertToDateUSFormat = parsedDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        Else
            ' Failure returns this text instead of throwing, so callers must compare against it.
            ConvertToDateUSFormat = "Invalid date format."
        End If

    End Function

    Public Function ConvertToDateUS(DateVal As String) As Date

        Dim ItaCulture As CultureInfo = CultureInfo.CurrentCulture
        Dim pattern As String = ItaCulture.DateTimeFormat.ShortDatePattern
        Dim parsedDate As Date
        If DateTime.TryParseExact(DateVal, pattern, ItaCulture, DateTimeStyles.None, parsedDate) Then
            Return parsedDate
        Else
            ' Nothing for a Date is Date.MinValue, not a null.
            Return Nothing ' "Invalid date format."
        End If


    End Function

    ''' <summary>
    ''' The plane satisfies n·p + D = 0. Dividing by |n|² means the normal need not be unit length.
    ''' Plane z = 5 (normal (0,0,1), D = -5) maps (1,2,8) to t = -3, giving (1,2,5).
    ''' </summary>
    Public Function ProjectPointOntoPlane(point As Node3D, plane As Plane3D) As Node3D
        Dim normal As Node3D = plane.Normal
        Dim d As Double = plane.D

        ' Calculate the projection parameter t
        Dim t As Double = -(normal.X * point.X + normal.Y * point.Y + normal.Z * point.Z + d) /
                          (normal.X * normal.X + normal.Y * normal.Y + normal.Z * normal.Z)

        ' Calculate the projection of the point onto the plane
        Dim projectedX As Double = point.X + t * normal.X
        Dim projectedY As Double = point.Y + t * normal.Y
        Dim projectedZ As Double = point.Z + t * normal.Z

        Return New Node3D(projectedX, projectedY, projectedZ)
    End Function

    Public Function LinePlaneIntersection(startPoint As Node3D, endPoint As Node3D, plane As Plane3D) As Node3D
        ' Calculate the line direction
        Dim direction As New Node3D(endPoint.X - startPoint.X, endPoint.Y - startPoint.Y, endPoint.Z - startPoint.Z)

        ' Check if the line is parallel to the plane
        Dim planeNormal As Node3D = plane.Normal.Clone
        Dim cD As Double = -(planeNormal.X * startPoint.X +
                             planeNormal.Y * startPoint.Y +
                             planeNormal.Z * startPoint.Z + plane.D)
        Dim denom As Double = planeNormal.X * direction.X +
                              planeNormal.Y * direction.Y +
                              planeNormal.Z * direction.Z

        ' Only an exactly zero denominator returns Nothing; nearly parallel lines give very
        ' distant points.
        If denom = 0 Then
            ' Parallel or coincident
            Return Nothing
        End If

        ' t is not limited to [0, 1], so the result lies on the infinite line through the two
        ' points. Start (0,0,0), end (0,0,10) and plane z = 5 give t = 0.5, so (0,0,5).
        Dim t As Double = cD / denom

        Dim intersectionX As Double = startPoint.X + t * direction.X
        Dim intersectionY As Double = startPoint.Y + t * direction.Y
        Dim intersectionZ As Double = startPoint.Z + t * direction.Z

        Return New Node3D(intersectionX, intersectionY, intersectionZ)
    End Function

    Public Function SplitStringIntoArray(ByVal FullText As String, splitstring As String) As String()
        If String.IsNullOrEmpty(splitstring) Then
            Return New String() {FullText} ' Return the original string in a single-element array
        End If

        ' Empty entries are kept: "a,,b" split on "," gives three elements.
        Return FullText.Split(New String() {splitstring}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' cutting the path if inside the lines otherwise LEAVE IT
    ''' </summary>
    ''' <param name="dpBOT"></param>
    ''' <param name="cutLine"></param>
    ''' <param name="cutOnLeft"></param>
    ''' <returns></returns>
    Public Function AdjustPointPathForCutLine(dpBOT As List(Of MODgraphs.Dpoint), cutLine As List(Of MODgraphs.Dpoint), cutOnLeft As Boolean) As List(Of MODgraphs.Dpoint)

        If dpBOT Is Nothing OrElse dpBOT.Count = 0 OrElse cutLine Is Nothing OrElse cutLine.Count < 2 Then
            Return dpBOT
        End If

        Dim result As New List(Of MODgraphs.Dpoint)
        Dim lastKeptIndex As Integer = -1

        ' --- 1. Pre-calcolo "keep" flags ---
        Dim keepFlags(dpBOT.Count - 1) As Boolean
        For ii As Integer = 0 To dpBOT.Count - 1
            ' Flags are computed once up front because the later passes look both backwards and
            ' forwards across them.
            keepFlags(ii) = ShouldKeepPointFromCutLine(dpBOT(ii), cutLine, cutOnLeft)
        Next

        Dim D_INT As New List(Of MODgraphs.Dpoint)
        Dim boolh As Boolean = Path_Segment_Intersect_List_Dpoints(dpBOT, cutLine(0), cutLine(1), D_INT)

        ' --- 2. Scorri i punti originali ---
        For i As Integer = 0 To dpBOT.Count - 1

            If keepFlags(i) Then
                If lastKeptIndex >= 0 Then
                    ' Verifica che tra lastKeptIndex e i ci fosse una transizione attiva
                    Dim transitionDetected As Boolean = False
                    For tt As Integer = lastKeptIndex + 1 To i - 1
                        If Not keepFlags(tt) Then
                            transitionDetected = True
                            Exit For
                        End If
                    Next

                    If transitionDetected Then
                        Dim ptCut As MODgraphs.Dpoint = FindSegmentCutIntersection_V2(dpBOT, lastKeptIndex, i, cutLine, keepFlags)
                        If IsValidPoint(ptCut) Then
                            result.Add(ptCut)
                        End If
                    End If

                Else
                    ' SE siamo all'inizio del vettore: cerchiamo all'indietro l'ultimo tratto in taglio
                    If i > 0 Then
                        For bb As Integer = i - 1 To 0 Step -1
                            If Not keepFlags(bb) Then
                                ' The test segment runs straight from dropped point bb to point i,
                                ' not along the path, so for bb < i - 1 it is a chord.
                                Dim ptInterSegment As MODgraphs.Dpoint = FindIntersectionWithAnyCutSegment(dpBOT(bb), dpBOT(i), cutLine)
                                If IsValidPoint(ptInterSegment) Then
                                    result.Add(ptInterSegment)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
                ' Aggiungi il punto mantenuto
                result.Add(dpBOT(i))
                lastKeptIndex = i
            End If
        Next

        ' --- 3. Gestione ultima transizione ---
        If lastKeptIndex >= 0 AndAlso lastKeptIndex < dpBOT.Count - 1 Then

            ' Cerca l'intersezione coerente tra lastKeptIndex e tutti i punti fino alla fine
            For tt As Integer = lastKeptIndex + 1 To dpBOT.Count - 1
                If Not keepFlags(tt) Then
                    ' As above, this segment is a chord from the last kept point to each later
                    ' dropped point. The first one that crosses the cut line closes the path.
                    Dim ptIntSegment As MODgraphs.Dpoint = FindIntersectionWithAnyCutSegment(dpBOT(lastKeptIndex), dpBOT(tt), cutLine)

                    If IsValidPoint(ptIntSegment) Then
                        result.Add(ptIntSegment)
                        Exit For
                    End If
                End If
            Next

        End If

        'pulizia punto ripetuto in chiusura
        If result.Count > 2 AndAlso NodesMatchPlan(result(result.Count - 1), result(result.Count - 2), True) Then
            ' This removes the closing crossing when it coincides in plan with the last kept
            ' point. Count > 2 leaves at least two points.
            result.RemoveAt(result.Count - 1)
        End If

        Return result

    End Function

    '''<summary>
    '''Determina se un punto deve essere mantenuto in base al taglio.
    '''</summary>
    Private Function ShouldKeepPointFromCutLine(pt As MODgraphs.Dpoint, cutLine As List(Of MODgraphs.Dpoint), cutOnLeft As Boolean) As Boolean
        If cutOnLeft Then
            ' A point is kept only if it lies left of, or within tolerance of, every segment of
            ' the cut line taken in list order. The tolerance applies to the cross product, which
            ' is scaled by segment length: on a segment 10 long, -0.001 allows a point only 0.0001
            ' to the right.
            For jj As Integer = 0 To cutLine.Count - 2
                Dim pCut1 As MODgraphs.Dpoint = cutLine(jj)
                Dim pCut2 As MODgraphs.Dpoint = cutLine(jj + 1)
                Dim dirX As Double = pCut2.X - pCut1.X
                Dim dirY As Double = pCut2.Y - pCut1.Y
                Dim relX As Double = pt.X - pCut1.X
                Dim relY As Double = pt.Y - pCut1.Y
                Dim crossVal As Double = dirX * relY - dirY * relX

                Dim tolerance As Double = 1 / 1000
                If crossVal < -tolerance Then
                    Return False
                End If
            Next
        Else
            For jj As Integer = 0 To cutLine.Count - 2
                Dim pCut1 As MODgraphs.Dpoint = cutLine(jj)
                Dim pCut2 As MODgraphs.Dpoint = cutLine(jj + 1)
                Dim dirX As Double = pCut2.X - pCut1.X
                Dim dirY As Double = pCut2.Y - pCut1.Y
                Dim relX As Double = pt.X - pCut1.X
                Dim relY As Double = pt.Y - pCut1.Y
                Dim crossVal As Double = dirX * relY - dirY * relX
                Dim tolerance As Double = 1 / 1000
                If crossVal < -tolerance Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function

    '''<summary>
    '''SEGUI LA TRATTA STANDARD
    '''</summary>
    Private Function FindSegmentCutIntersection_V2(dpBOT As List(Of MODgraphs.Dpoint),
                                                  lastKeptIndex As Integer,
                                                  currentIndex As Integer,
                                                  cutLine As List(Of MODgraphs.Dpoint),
                                                  keepFlags As Boolean()) As MODgraphs.Dpoint

        ' A transition is a pair of neighbours whose keep flags differ, in either direction. The
        ' first such segment that actually crosses the cut line wins, so only one crossing is
        ' inserted between two kept points, even when the dropped run both leaves and re-enters
        ' the kept side.
        For jj As Integer = lastKeptIndex To currentIndex - 1

            If (jj + 1 <= currentIndex) AndAlso
           ((keepFlags(jj) And Not keepFlags(jj + 1)) Or
            (Not keepFlags(jj) And keepFlags(jj + 1))) Then

                Dim ptInt = FindIntersectionWithAnyCutSegment(dpBOT(jj), dpBOT(jj + 1), cutLine)

                If IsValidPoint(ptInt) Then
                    Return ptInt
                End If

            End If
        Next

        ' Nessuna intersezione coerente trovata
        Return New MODgraphs.Dpoint With {.X = Double.NaN, .Y = Double.NaN}

    End Function

    '''<summary>
    '''Restituisce l'intersezione con una qualunque tratta della cutLine.
    '''Se nessuna è trovata, restituisce un punto con coordinate NaN.
    '''</summary>
    Private Function FindIntersectionWithAnyCutSegment(p1 As MODgraphs.Dpoint, p2 As MODgraphs.Dpoint, cutLine As List(Of MODgraphs.Dpoint)) As MODgraphs.Dpoint
        For k As Integer = 0 To cutLine.Count - 2
            Dim ptInt As MODgraphs.Dpoint = FindLineSegmentIntersection(p1, p2, cutLine(k), cutLine(k + 1))
            If IsValidPoint(ptInt) Then Return ptInt
        Next
        Return New MODgraphs.Dpoint With {.X = Double.NaN, .Y = Double.NaN}
    End Function

    '''<summary>
    '''Trova l'intersezione tra due segmenti AB e CD.
    '''</summary>
    Private Function FindLineSegmentIntersection(p1 As MODgraphs.Dpoint, p2 As MODgraphs.Dpoint, p3 As MODgraphs.Dpoint, p4 As MODgraphs.Dpoint) As MODgraphs.Dpoint
        Dim x1 As Double = p1.X, y1 As Double = p1.Y
        Dim x2 As Double = p2.X, y2 As Double = p2.Y
        Dim x3 As Double = p3.X, y3 As Double = p3.Y
        Dim x4 As Double = p4.X, y4 As Double = p4.Y

        Dim denom As Double = (x1 - x2) * (y3 - y4) - (y1 - y2) * (x3 - x4)
        ' This threshold is absolute on the cross product of the two direction vectors, so short
        ' segments can count as parallel. Two segments each 0.01 long give a cross product of at
        ' most 0.0001.
        If Math.Abs(denom) < 0.0001 Then
            ' Segmenti quasi paralleli o sovrapposti
            Return New MODgraphs.Dpoint With {.X = Double.NaN, .Y = Double.NaN}
        End If

        ' t runs along p1-p2 and u along p3-p4, and both must lie in [0, 1], so touching at an
        ' endpoint counts. For example, (0,0)-(2,0) against (1,-1)-(1,1) gives denom 4, t = 0.5
        ' and u = 0.5, so the result is (1,0).
        Dim tVal1 As Double = ((x1 - x3) * (y3 - y4) - (y1 - y3) * (x3 - x4)) / denom
        Dim uVal1 As Double = -((x1 - x2) * (y1 - y3) - (y1 - y2) * (x1 - x3)) / denom

        If (tVal1 >= 0 AndAlso tVal1 <= 1) AndAlso (uVal1 >= 0 AndAlso uVal1 <= 1) Then
            Dim ix As Double = x1 + tVal1 * (x2 - x1)
            Dim iy As Double = y1 + tVal1 * (y2 - y1)
            Return New MODgraphs.Dpoint With {.X = ix, .Y = iy}
        End If

        Return New MODgraphs.Dpoint With {.X = Double.NaN, .Y = Double.NaN}
    End Function

    ''' <summary>
    ''' Dpoint is a structure (fields are set on a Nothing-initialised variable), so a NaN
    ''' coordinate marks "no point" instead of Nothing.
    ''' </summary>
    Private Function IsValidPoint(pt As MODgraphs.Dpoint) As Boolean
        Return Not (Double.IsNaN(pt.X) OrElse Double.IsNaN(pt.Y))
    End Function

    ''' <summary>
    ''' cutting the path based on intersection points
    ''' LOGICA DI INTERSEZIONE MULTIPLA
    ''' </summary>
    ''' <param name="dpBOT"></param>
    ''' <param name="cutLine"></param>
    ''' <param name="cutOnLeft"></param>
    ''' <returns></returns>
    Public Function AdjustPathWithIntersections(ByVal dpBOT As List(Of MODgraphs.Dpoint), ByVal cutLine As List(Of MODgraphs.Dpoint), ByVal cutOnLeft As Boolean) As List(Of MODgraphs.Dpoint)

        If dpBOT Is Nothing OrElse dpBOT.Count = 0 OrElse cutLine Is Nothing OrElse cutLine.Count < 2 Then
            Return dpBOT
        End If

        ' 1. Trova TUTTE le intersezioni
        Dim allIntersections As New List(Of IntersectionInfo)

        For j As Integer = 0 To cutLine.Count - 2

            ' Converte esplicitamente se necessario
            Dim pA As MODgraphs.Dpoint = Nothing
            pA.X = cutLine(j).X
            pA.Y = cutLine(j).Y
            Dim pB As MODgraphs.Dpoint = Nothing
            pB.X = cutLine(j + 1).X
            pB.Y = cutLine(j + 1).Y

            Dim intersections As New List(Of MODgraphs.Dpoint)

            If Path_Segment_Intersect_List_Dpoints(dpBOT, pA, pB, intersections) Then
                If intersections.Count > 0 Then
                    Dim intersection As MODgraphs.Dpoint
                    For Each intersection In intersections

                        Dim pathPos As Double = FindPositionAlongPath(dpBOT, intersection)

                        ' Crossings that no path segment contains within tolerance get -1 and are
                        ' dropped.
                        If pathPos >= 0 Then

                            allIntersections.Add(New IntersectionInfo With {
                            .Point = intersection,
                            .PathPosition = pathPos,
                            .CutSegmentIndex = j
                        })

                        End If

                    Next intersection
                End If
            End If
        Next

        ' 2. Se non ci sono intersezioni, mantieni tutto o scarta tutto
        If allIntersections.Count = 0 Then
            ' With no crossings, the whole path lies on one side, and one test point decides keep
            ' or discard.
            Return DetermineKeepEntirePath(dpBOT, cutLine, cutOnLeft)
        End If

        ' 3. Ordina le intersezioni
        allIntersections.Sort(Function(a, b) a.PathPosition.CompareTo(b.PathPosition))

        ' 4. Scegli l'intersezione di taglio in base al parametro cutOnLeft
        ' Invece di hardcodare sinistra/destra, utilizziamo una logica che 
        ' dipende da cutOnLeft e dalla forma del percorso
        Dim cuttingIntersection As IntersectionInfo

        ' Se vogliamo mantenere il lato "sinistro" del taglio:
        ' - Se cutOnLeft è true, prendiamo la PRIMA intersezione (più a sinistra)
        ' - Se cutOnLeft è false, prendiamo l'ULTIMA intersezione (più a destra)
        If cutOnLeft Then
            ' Crossings are sorted by path position, so cutOnLeft keeps the part after the first
            ' crossing and otherwise the part before the last one. List.Sort is unstable, so
            ' crossings at equal positions may come in either order.
            cuttingIntersection = allIntersections(0)
        Else
            cuttingIntersection = allIntersections(allIntersections.Count - 1)
        End If

        ' 5. Costruisci il nuovo percorso basato sull'ultima/prima intersezione come punto di taglio
        Return BuildCutPath(dpBOT, cuttingIntersection, cutOnLeft)

    End Function

    ''' <summary>The function calculates a position along a path based on 
    ''' how far a point is from the starting point of each segment, with 
    ''' the final position being a fraction of the way along the segment 
    ''' where the target point is located.</summary>
    Private Function FindPositionAlongPath(path As List(Of MODgraphs.Dpoint), targetPoint As MODgraphs.Dpoint) As Double
        Dim tolerance As Double = 1 / 1000 ' tolleranza in coordinate
        Dim accumDist As Double = 0
        Dim totalPathLength As Double = 0

        For i As Integer = 0 To path.Count - 2
            Dim segLen As Double = DistanceBetweenPoints(path(i), path(i + 1))
            totalPathLength += segLen
        Next

        ' A path of zero total length, including a single point, returns -1 for every target.
        If totalPathLength = 0 Then Return -1 ' Evita divisioni per zero

        accumDist = 0.0
        For i As Integer = 0 To path.Count - 2
            Dim p1 As MODgraphs.Dpoint = path(i)
            Dim p2 As MODgraphs.Dpoint = path(i + 1)
            Dim segLen As Double = DistanceBetweenPoints(p1, p2)

            If IsPointOnSegment(targetPoint, p1, p2, tolerance) Then
                Dim distP1ToInt As Double = DistanceBetweenPoints(p1, targetPoint)
                Dim fractionInSeg As Double = If(segLen > 0, distP1ToInt / segLen, 0)
                ' The result is a segment index plus a fraction, not a distance. For path
                ' (0,0),(10,0),(10,10) and target (10,4) it is 1.4. A point on a shared vertex
                ' matches the earlier segment, for example (10,0) gives 1.0.
                Return i + fractionInSeg
            End If
            accumDist += segLen
        Next

        Return -1
    End Function

    ''' <summary>
    ''' TOLLERANZA SULL'ESSERE SU UN LATO
    ''' </summary>
    ''' <param name="point"></param>
    ''' <param name="segStart"></param>
    ''' <param name="segEnd"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    Public Function IsPointOnSegment(point As MODgraphs.Dpoint, segStart As MODgraphs.Dpoint, segEnd As MODgraphs.Dpoint, tolerance As Double) As Boolean
        Dim d1 As Double = DistanceBetweenPoints(segStart, point)
        Dim d2 As Double = DistanceBetweenPoints(point, segEnd)
        Dim ds As Double = DistanceBetweenPoints(segStart, segEnd)

        ' The check compares the detour length d1 + d2 - ds with the tolerance, not the distance
        ' from the line. A point offset h from the middle of a segment of length L adds about
        ' 2h²/L. With L = 10 and tolerance 0.001, offsets up to about 0.07 are accepted.
        Return Math.Abs(d1 + d2 - ds) <= tolerance
    End Function

    ''' <summary>
    ''' DISTANZA TRA 2 PUNTI
    ''' </summary>
    ''' <param name="p1"></param>
    ''' <param name="p2"></param>
    ''' <returns></returns>
    Public Function DistanceBetweenPoints(p1 As MODgraphs.Dpoint, p2 As MODgraphs.Dpoint) As Double
        Return Math.Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)
    End Function


    ' Metodo per verificare se il vettore deve essere mantenuto completamente
    Public Function DetermineKeepEntirePath(dpBOT As List(Of MODgraphs.Dpoint), cutLine As List(Of MODgraphs.Dpoint), cutOnLeft As Boolean) As List(Of MODgraphs.Dpoint)
        ' Testa un punto rappresentativo (es: il centro del vettore)
        Dim middleIndex As Integer = dpBOT.Count \ 2
        ' This uses the middle point: for 5 points it is index 2. An empty list would throw here,
        ' so callers must pass at least one point.
        Dim testPoint As MODgraphs.Dpoint = dpBOT(middleIndex)

        ' Determina la tratta principale della linea di taglio
        Dim mainSegmentIndex As Integer = FindMainCutSegment(cutLine)
        Dim pCut1 As MODgraphs.Dpoint = cutLine(mainSegmentIndex)
        Dim pCut2 As MODgraphs.Dpoint = cutLine(mainSegmentIndex + 1)

        Dim dirX As Double = pCut2.X - pCut1.X
        Dim dirY As Double = pCut2.Y - pCut1.Y
        Dim relX As Double = testPoint.X - pCut1.X
        Dim relY As Double = testPoint.Y - pCut1.Y

        ' Calcolo del prodotto vettoriale (cross product)
        Dim crossVal As Double = (dirX * relY) - (dirY * relX)

        Dim keepEntirePath As Boolean

        If cutOnLeft Then
            ' Points on the main segment (cross = 0) count as kept.
            keepEntirePath = (crossVal >= 0)
        Else
            keepEntirePath = (crossVal >= 0)
        End If

        If keepEntirePath Then
            Return dpBOT
        Else
            Return New List(Of MODgraphs.Dpoint)
        End If
    End Function

    ' Trova la tratta principale della linea di taglio (quella più importante)
    Public Function FindMainCutSegment(cutLine As List(Of MODgraphs.Dpoint)) As Integer
        Dim maxDeltaY As Double = 0
        Dim maxSegmentIndex As Integer = 0

        ' The longest nearly horizontal segment (|dy| < 0.001) wins. A non-horizontal segment is
        ' taken only while nothing has been chosen, and later horizontal segments must be longer
        ' than it. For lengths diagonal 5, horizontal 3, horizontal 8, index 2 is returned. The
        ' result is 0 when every segment has zero length.
        For i As Integer = 0 To cutLine.Count - 2
            Dim segLen As Double = DistanceBetweenPoints(cutLine(i), cutLine(i + 1))

            ' Se il segmento è quasi orizzontale ed è il più lungo finora,
            ' lo consideriamo come tratto principale
            If Math.Abs(cutLine(i + 1).Y - cutLine(i).Y) < 1 / 1000 Then
                If segLen > maxDeltaY Then
                    maxDeltaY = segLen
                    maxSegmentIndex = i
                End If
            ElseIf maxDeltaY = 0 AndAlso segLen > maxDeltaY Then
                ' Fallback: se non troviamo segmenti orizzontali significativi
                maxDeltaY = segLen
                maxSegmentIndex = i
            End If
        Next

        Return maxSegmentIndex
    End Function

    ''' <summary>
    ''' Costruisce un nuovo percorso di taglio basato sull'intersezione scelta.
    ''' L'ordine dei punti è fondamentale e dipende da cutOnLeft.
    ''' </summary>
    Public Function BuildCutPath(originalPath As List(Of MODgraphs.Dpoint),
                             cuttingIntersection As IntersectionInfo,
                             cutOnLeft As Boolean) As List(Of MODgraphs.Dpoint)

        ' List of results
        Dim result As New List(Of MODgraphs.Dpoint)

        ' Get the position parameter of the cut intersection
        Dim cutPos As Double = cuttingIntersection.PathPosition
        Dim cuttingPoint As MODgraphs.Dpoint = cuttingIntersection.Point

        ' Type of "cut" that determines whether we want to cut from the left (outside) or from the right (inside)
        If cutOnLeft Then
            ' Mode: Cut on left (outside)
            ' -----------------------------
            ' The new path will be: [cutting point] -> [original points after intersection]

            ' First add the cutting point
            result.Add(cuttingPoint)

            ' Then add all points after the intersection
            ' Using Math.Floor and adding 1 to ensure we're using the next point after the intersection
            Dim nextPoint As Integer = CInt(Math.Floor(cutPos) + 1)
            ' cutPos 1.4 keeps the cut point and then vertices 2 onward. When cutPos is a whole
            ' number such as 1.0, vertex 1 is represented only by the cut point.
            For i As Integer = nextPoint To originalPath.Count - 1
                result.Add(originalPath(i))
            Next

        Else
            ' Mode: Cut on right (inside)
            ' -----------------------------
            ' The new path will be: [original points up to intersection] -> [cutting point]

            ' First add all points before the intersection
            ' Using Math.Floor to include all complete segments up to the intersection
            Dim segmentIndex As Integer = CInt(Math.Floor(cutPos))
            ' cutPos 1.4 keeps vertices 0 and 1 and then the cut point. When cutPos is 1.0, vertex
            ' 1 and the cut point are the same location.
            For i As Integer = 0 To segmentIndex
                result.Add(originalPath(i))
            Next

            ' aggiunge l'intersezione
            result.Add(cuttingPoint)

        End If

        Return result
    End Function

    Public Function AdjustPathPointsToBaseline(ByVal dpPath As List(Of MODgraphs.Dpoint), ByVal BaseLine As List(Of MODgraphs.Dpoint)) As List(Of MODgraphs.Dpoint)

        If dpPath Is Nothing OrElse dpPath.Count = 0 OrElse BaseLine Is Nothing OrElse BaseLine.Count < 2 Then
            Return dpPath
        End If

        Dim outPoints As New List(Of MODgraphs.Dpoint)
        Dim lastSeg As Integer = 0

        For jj As Integer = 0 To dpPath.Count - 1
            Dim pInt As MODgraphs.Dpoint = dpPath(jj)
            Dim bOut As Double = 0

            If Find_VALatX(BaseLine, pInt.X, bOut, lastSeg) Then

                ' Only points below the baseline are raised to it, at the same X. Points where no
                ' baseline value is found at their X pass through unchanged.
                If pInt.Y < bOut Then
                    Dim P_ADJ As MODgraphs.Dpoint = Nothing
                    P_ADJ.X = pInt.X
                    P_ADJ.Y = bOut
                    outPoints.Add(P_ADJ)

                Else
                    outPoints.Add(pInt)
                End If
            Else
                outPoints.Add(pInt)
            End If
        Next

        Return outPoints

    End Function

    Public Sub RoundCoordinatesDpoint(ByRef L() As MODgraphs.Dpoint, ByVal iR As Integer)

        If L Is Nothing OrElse L.GetUpperBound(0) < 0 Then Exit Sub

        For i As Integer = 0 To L.GetUpperBound(0)
            Dim newnode As MODgraphs.Dpoint = Nothing
            ' A new value is built because Dpoint is a structure. Math.Round rounds halves to
            ' even: 0.125 with iR = 2 becomes 0.12.
            newnode.X = Math.Round(L(i).X, iR)
            newnode.Y = Math.Round(L(i).Y, iR)
            L(i) = newnode
        Next

    End Sub

    Public Sub RoundCoordinatesDpoint(ByRef L As List(Of MODgraphs.Dpoint), ByVal iR As Integer)

        If L Is Nothing OrElse L.Count = 0 Then Exit Sub

        For i As Integer = 0 To L.Count - 1
            Dim newnode As MODgraphs.Dpoint = Nothing
            ' A list element cannot be modified in place, so the whole structure is replaced.
            newnode.X = Math.Round(L(i).X, iR)
            newnode.Y = Math.Round(L(i).Y, iR)
            L(i) = newnode
        Next

    End Sub

    ''' <summary>
    ''' Calcola il poligono risultante dal taglio del poligono originale (composto da xp, yp)
    ''' attraverso la linea che passa per (x1, y1) e (x2, y2).
    ''' </summary>
    ''' <param name="xp">Array delle coordinate X dei vertici del poligono.</param>
    ''' <param name="yp">Array delle coordinate Y dei vertici del poligono.</param>
    ''' <param name="x1">Coordinata X del primo punto della linea di taglio.</param>
    ''' <param name="y1">Coordinata Y del primo punto della linea di taglio.</param>
    ''' <param name="x2">Coordinata X del secondo punto della linea di taglio.</param>
    ''' <param name="y2">Coordinata Y del secondo punto della linea di taglio.</param>
    ''' <returns>
    ''' Una lista di due array di double: il primo contiene le coordinate X dei vertici del poligono
    ''' costruito dopo il taglio, il secondo le coordinate Y.
    ''' Se il taglio non è possibile, restituisce Nothing.
    ''' </returns>
    Public Function calcCroppedPolygon(ByRef xp As Double(), ByRef yp As Double(), x1 As Double, y1 As Double, x2 As Double, y2 As Double) As List(Of Double())

        ' Creazione del poligono con i nodi specificati
        Dim polygon As New HelixPile.CalnotoCad.sPolylineType()
        ' Aggiunta dei vertici al poligono
        For index As Int32 = 0 To Math.Min(xp.Length - 1, yp.Length - 1)
            ' Only as many vertices as the shorter array holds are used.
            polygon.addVertex(New HelixPile.CalnotoCad.sVertexType(xp(index), yp(index), 0))
        Next
        polygon.closed = True

        ' Creazione della linea di taglio
        Dim cutLine As New HelixPile.CalnotoCad.slineType()
        cutLine.setFromPoints(New HelixPile.CalnotoCad.sVertexType(x1, y1, 0), New HelixPile.CalnotoCad.sVertexType(x2, y2, 0))

        ' Tagliamo il poligono usando la funzione sPolylineType.splitByLine
        Dim polylinedivided As New List(Of HelixPile.CalnotoCad.sPolylineType)
        polylinedivided = polygon.splitByLine(cutLine) ' Usa direttamente il metodo splitByLine del poligono

        ' Iteriamo attraverso i poligoni restituiti da splitByLine
        For Each newPoly As CalnotoCad.sPolylineType In polylinedivided

            Dim avgpt As HelixPile.CalnotoCad.sVertexType = newPoly.calcVertexAverage

            ' The first piece whose vertex average lies strictly left of the direction (x1,y1) to
            ' (x2,y2) is returned. Nothing is returned when no piece does.
            If WhichSide(avgpt.x, avgpt.y, x1, y1, x2, y2) = -1 Then

                Dim nnode As Integer = newPoly.vertex.Count
                Dim xP_sub(nnode - 1) As Double
                Dim yP_sub(nnode - 1) As Double

                ' Aggiungiamo le coordinate del poligono risultante
                For k As Integer = 0 To nnode - 1
                    xP_sub(k) = newPoly.vertex(k).x
                    yP_sub(k) = newPoly.vertex(k).y
                Next

                ' Ritorniamo il primo poligono che contiene i punti che vogliamo (sopra la linea)
                Return New List(Of Double()) From {xP_sub, yP_sub}

            End If
        Next

        ' Se non c'è taglio, ritorna Nothing
        Return Nothing

    End Function

    ''' <summary>
    ''' Verifica se un punto (x, y) è all'interno di un poligono definito dalle coordinate xp() e yp().
    ''' </summary>
    ''' <param name="xp">Array delle coordinate X dei vertici del poligono.</param>
    ''' <param name="yp">Array delle coordinate Y dei vertici del poligono.</param>
    ''' <param name="x">Coordinata X del punto da verificare.</param>
    ''' <param name="y">Coordinata Y del punto da verificare.</param>
    ''' <returns>True se il punto è all'interno del poligono, False altrimenti.</returns>
    Public Function checkPointInPolygon(ByRef xp As Double(), ByRef yp As Double(), x As Double, y As Double) As Boolean

        'Creazione del poligono con i nodi specificati
        Dim polygon As New HelixPile.CalnotoCad.sPolylineType()
        For index As Int32 = 0 To Math.Min(xp.Length - 1, yp.Length - 1)
            polygon.addVertex(New HelixPile.CalnotoCad.sVertexType(xp(index), yp(index), 0))
        Next
        polygon.closed = True

        Return polygon.containsVertex(New HelixPile.CalnotoCad.sVertexType(x, y, 0))

    End Function

    ''' <summary>
    ''' Determina su quale lato della linea passante per (x1, y1) e (x2, y2) si trova il punto (xp, yp).
    ''' </summary>
    ''' <param name="xp">Coordinata X del punto da verificare.</param>
    ''' <param name="yp">Coordinata Y del punto da verificare.</param>
    ''' <param name="x1">Coordinata X del primo punto della linea.</param>
    ''' <param name="y1">Coordinata Y del primo punto della linea.</param>
    ''' <param name="x2">Coordinata X del secondo punto della linea.</param>
    ''' <param name="y2">Coordinata Y del secondo punto della linea.</param>
    ''' <returns>Un valore intero che indica il lato della linea:
    ''' -1 se il punto è "sopra" la linea, 0 se il punto è sulla linea, +1 se il punto è "sotto" la linea.
    ''' </returns>
    Friend Function WhichSide(ByVal xp As Double, ByVal yp As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As Integer
        ' This is the cross product of the line direction with the point offset. For line
        ' (0,0)-(1,0), point (0,1) gives 1, so the result is -1. The comparison with zero has no
        ' tolerance.
        Dim cross As Double = (yp - y1) * (x2 - x1) - (y2 - y1) * (xp - x1) ' Calcola il risultato del determinante

        ' Otteniamo il segno del risultato (positivo o negativo)
        If cross > 0.0 Then
            Return -1
        ElseIf cross = 0.0 Then
            Return 0
        Else
            Return 1
        End If
    End Function

End Module
