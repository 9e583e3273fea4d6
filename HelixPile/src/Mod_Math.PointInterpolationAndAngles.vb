Imports HelixPile.MODgraphs
Imports HelixPile.MOD_NodeClass
Imports HelixPile.MOD_RC_Slab

Partial Module Mod_Math


    ''' <summary>
    ''' Scans the polyline segments from StartI upward and returns True with VAL at Xi1 for the
    ''' first segment whose X range contains Xi1. Descending segments also match through Min/Max. If
    ''' nothing matches, VAL is 0 and the result is False. Any exception ends the scan silently.
    ''' </summary>
    Public Function Find_VALatX(ByRef L() As Dpoint, ByRef Xi1 As Double, ByRef VAL As Double, ByRef StartI As Integer) As Boolean
        Find_VALatX = False  'Defines if the value X is within the X range of the function
        Dim I, n As Integer
        Dim Valout As Double
        Valout = 0
        n = L.GetUpperBound(0)
        Try
            For I = StartI To n - 1
                If L(I).X <> L(I + 1).X Then
                    If Xi1 >= Math.Min(L(I).X, L(I + 1).X) And Xi1 <= Math.Max(L(I).X, L(I + 1).X) Then
                        Valout = Find_VALinBetweenX(Xi1, L(I).X, L(I).Y, L(I + 1).X, L(I + 1).Y)
                        Find_VALatX = True  'Defines if the value X could be found
                        ' StartI is moved to the matching segment so the next call with a larger
                        ' Xi1 can resume here instead of rescanning from the start.
                        StartI = I
                        Exit For
                    End If
                Else  'Vertical Segment
                    ' On a vertical segment at exactly Xi1, the Y with the larger magnitude wins.
                    ' For a jump from 5 to −8, VAL is −8.
                    If Xi1 = L(I).X Then
                        If Math.Abs(L(I).Y) >= Math.Abs(L(I + 1).Y) Then
                            Valout = L(I).Y
                            Find_VALatX = True  'Defines if the value X could be found
                            StartI = I
                            Exit For
                        Else
                            StartI = I
                            Valout = L(I + 1).Y
                            Find_VALatX = True  'Defines if the value X could be found
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        VAL = Valout
    End Function
    ''' <summary>
    ''' Same search as Find_VALatX on separate X and Y arrays, scanning downward. It starts from
    ''' StartI1 when that is 0 or more, otherwise from the last point, and stops at the segment
    ''' starting at endI.
    ''' </summary>
    Public Function Find_VALatX_Reverse(ByRef X() As Double, ByRef Y() As Double, ByRef Xi1 As Double, ByRef VAL As Double, ByRef StartI1 As Integer, ByRef endI As Integer) As Boolean
        Find_VALatX_Reverse = False  'Defines if the value X is within the X range of the function
        Dim I, StartI As Integer
        Dim Valout As Double
        'EXAMINES SEQUENTIALLY STARTING FROM THE LAST POINT

        StartI = X.GetUpperBound(0)
        If StartI1 >= 0 Then StartI = StartI1

        Dim n As Integer = X.GetUpperBound(0)
        Valout = 0
        Try
            For I = StartI - 1 To endI Step -1
                If X(I) <> X(I + 1) Then
                    If Xi1 >= Math.Min(X(I), X(I + 1)) And Xi1 <= Math.Max(X(I), X(I + 1)) Then
                        Valout = Find_VALinBetweenX(Xi1, X(I), Y(I), X(I + 1), Y(I + 1))
                        Find_VALatX_Reverse = True  'Defines if the value X could be found
                        StartI = I
                        Exit For
                    End If
                Else  'Vertical Segment
                    If Xi1 = X(I) Then
                        If Math.Abs(Y(I)) >= Math.Abs(Y(I + 1)) Then
                            Valout = Y(I)
                            Find_VALatX_Reverse = True  'Defines if the value X could be found
                            StartI = I
                            Exit For
                        Else
                            StartI = I
                            Valout = Y(I + 1)
                            Find_VALatX_Reverse = True  'Defines if the value X could be found
                            Exit For
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        VAL = Valout
    End Function

    ''' <summary>
    ''' Moves the fraction L/LMAX along all three axes. L = 2 with LMAX = 4 gives the midpoint. With
    ''' ExamineLimits False, L outside 0..LMAX extrapolates beyond either node. Coincident nodes
    ''' give LMAX = 0 and non-finite coordinates.
    ''' </summary>
    Public Function Find_NodeBetweenNodes(ByRef N1 As NODE, ByRef N2 As NODE, ByRef L As Double, ByRef Nval As NODE, Optional ExamineLimits As Boolean = True) As Boolean
        'Finds the Coordinates of a Node between 2 given nodes ion a given distance L from N1
        'Participation factor = L/(L2-L1)
        'xi=x1+L/(L2-L1)*(x2-x1)
        'yi=y1+L/(L2-L1)*(y2-y1)
        Find_NodeBetweenNodes = False  'Defines if a node is within the nodes
        Dim LMAX As Double = Node_DistancePlan(N1, N2)
        If ExamineLimits = True Then
            If L < 0 Or L > LMAX Then Exit Function
        End If
        Nval.X = N1.X + L / LMAX * (N2.X - N1.X)
        Nval.Y = N1.Y + L / LMAX * (N2.Y - N1.Y)
        Nval.Z = N1.Z + L / LMAX * (N2.Z - N1.Z)
        Find_NodeBetweenNodes = True  'Defines if a node is within the nodes
    End Function

    Public Function Find_NodeBetweenNodes3D(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef L As Double, ByRef Nval As Node3D, Optional ExamineLimits As Boolean = True) As Boolean
        'Finds the Coordinates of a Node between 2 given nodes ion a given distance L from N1
        'Participation factor = L/(L2-L1)
        'xi=x1+L/(L2-L1)*(x2-x1)
        'yi=y1+L/(L2-L1)*(y2-y1)
        Find_NodeBetweenNodes3D = False  'Defines if a node is within the nodes
        Dim LMAX As Double = Node_DistancePlan(N1, N2)
        If ExamineLimits = True Then
            If L < 0 Or L > LMAX Then Exit Function
        End If
        Nval.X = N1.X + L / LMAX * (N2.X - N1.X)
        Nval.Y = N1.Y + L / LMAX * (N2.Y - N1.Y)
        Nval.Z = N1.Z + L / LMAX * (N2.Z - N1.Z)
        Find_NodeBetweenNodes3D = True  'Defines if a node is within the nodes
    End Function

    Public Function Find_NodeBetweenNodes3D_FULL(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl, ByRef L As Double, ByRef Nval As Node3D, Optional ExamineLimits As Boolean = True) As Boolean
        'Finds the Coordinates of a Node between 2 given nodes ion a given distance L from N1
        'Participation factor = L/(L2-L1)
        'xi=x1+L/(L2-L1)*(x2-x1)
        'yi=y1+L/(L2-L1)*(y2-y1)
        Find_NodeBetweenNodes3D_FULL = False  'Defines if a node is within the nodes
        ' Uses Node_Distance, not Node_DistancePlan as Find_NodeBetweenNodes3D does, so L here is
        ' measured along that distance.
        Dim LMAX As Double = Node_Distance(N1, N2)
        If ExamineLimits = True Then
            If L < 0 Or L > LMAX Then Exit Function
        End If
        Nval.X = N1.x + L / LMAX * (N2.x - N1.x)
        Nval.Y = N1.y + L / LMAX * (N2.y - N1.y)
        Nval.Z = N1.z + L / LMAX * (N2.z - N1.z)
        Find_NodeBetweenNodes3D_FULL = True  'Defines if a node is within the nodes
    End Function


    Public Function Find_NodeBetweenNodes3DFull(ByRef N1 As Node3D, ByRef N2 As Node3D, ByRef L As Double, ByRef Nval As Node3D, Optional ExamineLimits As Boolean = True) As Boolean
        'Finds the Coordinates of a Node between 2 given nodes ion a given distance L from N1
        'Participation factor = L/(L2-L1)
        'xi=x1+L/(L2-L1)*(x2-x1)
        'yi=y1+L/(L2-L1)*(y2-y1)
        Find_NodeBetweenNodes3DFull = False  'Defines if a node is within the nodes
        Dim LMAX As Double = Node_Distance(N1, N2)
        If ExamineLimits = True Then
            If L < 0 Or L > LMAX Then Exit Function
        End If
        Nval.X = N1.X + L / LMAX * (N2.X - N1.X)
        Nval.Y = N1.Y + L / LMAX * (N2.Y - N1.Y)
        Nval.Z = N1.Z + L / LMAX * (N2.Z - N1.Z)
        Find_NodeBetweenNodes3DFull = True  'Defines if a node is within the nodes
    End Function
    'Finds a point along the XY(Z) line section from the given axis offset
    Public Function Find_PointSegmentFromOffset(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef Z2 As Double, ByRef Soff As Double, ByRef Xi As Double, ByRef Yi As Double, ByRef Zi As Double) As Boolean
        Find_PointSegmentFromOffset = False
        Dim LMAX, participation As Double
        Try
            LMAX = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2 + (Z2 - Z1) ^ 2)
            participation = Soff / LMAX
            ' Copying the start value and interpolating only along axes that change keeps those
            ' coordinates exact. For a zero-length segment, where participation is not finite,
            ' this returns the first point unchanged. Soff is not clipped, so values beyond LMAX
            ' extrapolate past the second point.
            Xi = X1
            If X1 <> X2 Then
                Xi = X1 + participation * (X2 - X1)
            End If
            Yi = Y1
            If Y1 <> Y2 Then
                Yi = Y1 + participation * (Y2 - Y1)
            End If
            Zi = Z1
            If Z1 <> Z2 Then
                Zi = Z1 + participation * (Z2 - Z1)
            End If
            Find_PointSegmentFromOffset = True
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Root of the straight line through the two points. It is not limited to the segment. For
    ''' (0,−2) and (4,2), MM = 1 and Xzero = 2. Equal non-zero Y values on equal X return False and
    ''' leave Xzero unchanged.
    ''' </summary>
    Public Function Find_ZeroValFromPoints(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef Xzero As Double) As Boolean
        'This function finds the Zero X coordinate of a given segment
        Dim b, MM As Double
        Find_ZeroValFromPoints = False
        If X1 = X2 Then
            If Y1 = Y2 And Y1 = 0 Then   'A vertical line
                Xzero = X1
                Find_ZeroValFromPoints = True
            ElseIf Y1 <> Y2 Then
                Xzero = X1
                Find_ZeroValFromPoints = True
            End If
        Else
            If Y1 = Y2 And Y1 <> 0 Then Exit Function
            MM = (Y2 - Y1) / (X2 - X1)
            Xzero = X1 - Y1 / MM    'Relative to X1
            Find_ZeroValFromPoints = True
        End If
    End Function

    ''' <summary>
    ''' The two values are treated as ordinates along x and along y separately. NZERO is replaced
    ''' only when both zeros are found.
    ''' </summary>
    Public Function Find_ZeroValFromNodes(ByRef S1 As sNodeCl, ByRef S2 As sNodeCl, ByRef VAL1 As Double, ByRef VAL2 As Double, ByRef NZERO As sNodeCl) As Boolean
        'This function finds the Zero X coordinate of a given segment
        Dim LL As New sNodeCl 'minimum and maximum limits of search
        Dim CC1, CC2 As Boolean
        Find_ZeroValFromNodes = False
        CC1 = Find_ZeroValFromPoints(S1.x, VAL1, S2.x, VAL2, LL.x)
        CC2 = Find_ZeroValFromPoints(S1.y, VAL1, S2.y, VAL2, LL.y)
        If CC1 = True And CC2 = True Then
            Find_ZeroValFromNodes = True
            NZERO = LL
        End If
    End Function
    'Calculates the distance of the Centroid from the Orthogonal plane
    Public Function TrapezoidRight_Center(ByRef h As Double, ByRef a As Double, ByRef b As Double) As Double
        If a = 0 And b = 0 Then
            TrapezoidRight_Center = h / 2
        Else
            Try
                TrapezoidRight_Center = (a + 2 * b) * h / (3 * (a + b))
            Catch ex As Exception
                TrapezoidRight_Center = h / 2
            End Try
        End If
    End Function

    ''' <summary>
    ''' Clips the range l1..l2 to x1..x2 and returns the area under the segment over the overlap
    ''' only. No overlap, or l1 = l2, returns 0. Parameters are ByVal, so the swaps do not reach the
    ''' caller.
    ''' </summary>
    Public Function TrapezoidAreaBetweenPoints(l1 As Double, l2 As Double, x1 As Double, VAL1 As Double, x2 As Double, VAL2 As Double) As Double
        'Defines the area of a trapezoid of axiw x1-x2 with ends VAL1 and VAL2 between also unknown point1 and poinnt 2
        'For a triangle make one of the vals =0
        Dim xlim1, xlim2, vv1, vv2, m1, m2 As Double
        'Swap if necessary
        If l1 = l2 Then Return 0

        If x1 > x2 Then
            SwapValues(x1, x2)
            SwapValues(VAL1, VAL2)
        End If
        If l1 > l2 Then
            SwapValues(l1, l2)
        End If
        If l1 <= x1 And l2 <= x1 Then
            Return 0
        ElseIf l1 >= x2 And l2 >= x2 Then
            Return 0
        End If
        xlim1 = Math.Max(x1, l1)
        xlim2 = Math.Min(x2, l2)
        vv1 = Find_VALinBetweenX(xlim1, x1, VAL1, x2, VAL2)
        vv2 = Find_VALinBetweenX(xlim2, x1, VAL1, x2, VAL2)
        Return TrapezoidArea(xlim1, xlim2, vv1, vv2)
    End Function

    ''' <summary>
    ''' Signed area. For xlim 1→3 with v1 = 2 and v2 = 6 the result is 2·8/2 = 8. Reversed limits or
    ''' negative values give a negative result.
    ''' </summary>
    Public Function TrapezoidArea(ByRef xlim1 As Double, ByRef xlim2 As Double, ByRef v1 As Double, ByRef v2 As Double) As Double
        'SPECIFIC
        'defines the area of the trapezoid with given limits
        TrapezoidArea = (xlim2 - xlim1) * (v1 + v2) / 2
    End Function

    ''' <summary>
    ''' Bounds are inclusive and l1 must not exceed l2; a reversed range never matches.
    ''' </summary>
    Public Function PointIsWithinLengths(ByRef l1 As Double, ByRef l2 As Double, ByRef o As List(Of Double)) As Boolean
        For Each oc In o
            If oc >= l1 And oc <= l2 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Lists of fewer than three points are left as they are, even if they contain duplicates. Runs
    ''' of matching points collapse to their first point.
    ''' </summary>
    Public Sub RemoveDuplicateConsecutiveDPoints(ByRef PT As List(Of Dpoint))
        '----------------------------------------------------------------------------------------------------
        ' REMOVE DUPLICATE CONSECUTIVE POINTS
        '----------------------------------------------------------------------------------------------------
        If PT Is Nothing OrElse PT.Count < 3 Then Exit Sub
        ' Iterate backwards so indexing remains stable when removing items
        For i As Integer = PT.Count - 1 To 1 Step -1
            If PointsMatch(PT(i), PT(i - 1), 6) Then PT.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Only X and Y are exchanged; any other members of Dpoint stay in place.
    ''' </summary>
    Public Sub SwapDpoints(ByRef VAL1 As Dpoint, ByRef VAL2 As Dpoint)
        'Swaps the values VAL1 and VAL2
        Dim tempX, tempY As Double
        tempX = VAL2.X
        tempY = VAL2.Y
        VAL2.X = VAL1.X
        VAL2.Y = VAL1.Y

        VAL1.X = tempX
        VAL1.Y = tempY
    End Sub

    ''' <summary>
    ''' Besides coordinates, this overload also exchanges IsSurface, Index, TAG and Name. The Node3D
    ''' overload swaps coordinates only.
    ''' </summary>
    Public Sub SwapNodes(ByRef VAL1 As NODE, ByRef VAL2 As NODE)
        'Swaps the values VAL1 and VAL2
        Dim tempX, tempY, tempZ As Double
        tempX = VAL2.X
        tempY = VAL2.Y
        tempZ = VAL2.Z
        VAL2.X = VAL1.X
        VAL2.Y = VAL1.Y
        VAL2.Z = VAL1.Z

        VAL1.X = tempX
        VAL1.Y = tempY
        VAL1.Z = tempZ
        SwapValues(VAL2.IsSurface, VAL1.IsSurface)
        SwapValues(VAL2.Index, VAL1.Index)
        SwapValues(VAL2.TAG, VAL1.TAG)
        SwapValues(VAL2.Name, VAL1.Name)

    End Sub
    Public Sub SwapNodes(ByRef VAL1 As Node3D, ByRef VAL2 As Node3D)
        'Swaps the values VAL1 and VAL2
        Dim tempX, tempY, tempZ As Double
        tempX = VAL2.X
        tempY = VAL2.Y
        tempZ = VAL2.Z
        VAL2.X = VAL1.X
        VAL2.Y = VAL1.Y
        VAL2.Z = VAL1.Z

        VAL1.X = tempX
        VAL1.Y = tempY
        VAL1.Z = tempZ
    End Sub


    Public Sub SwapValues(ByRef VAL1 As Double, ByRef VAL2 As Double)
        'Swaps the values VAL1 and VAL2
        Dim tempVAL As Double
        tempVAL = VAL1
        VAL1 = VAL2
        VAL2 = tempVAL
    End Sub

    Public Sub SwapValues(ByRef VAL1 As Integer, ByRef VAL2 As Integer)
        'Swaps the values VAL1 and VAL2
        Dim tempVAL As Integer
        tempVAL = VAL1
        VAL1 = VAL2
        VAL2 = tempVAL
    End Sub

    Public Sub SwapValues(ByRef VAL1 As String, ByRef VAL2 As String)
        'Swaps the values VAL1 and VAL2
        Dim tempVAL As String
        tempVAL = VAL1
        VAL1 = VAL2
        VAL2 = tempVAL
    End Sub
    Public Sub SwapValues(ByRef VAL1 As Boolean, ByRef VAL2 As Boolean)
        'Swaps the values VAL1 and VAL2
        Dim tempVAL As Boolean
        tempVAL = VAL1
        VAL1 = VAL2
        VAL2 = tempVAL
    End Sub

    ''' <summary>
    ''' Both ends of the band are inclusive. Outside the band the function falls through and returns
    ''' False.
    ''' </summary>
    Public Function VAL_IsWithinTolerance(ByRef VAL As Double, ByRef VALave As Double, ByRef TOL As Double) As Boolean
        'Checks if a value is within a tolerance range from the average value
        If VAL >= VALave - TOL And VAL <= VALave + TOL Then Return True
    End Function

    ''' <summary>
    ''' Returns the first segment's share when each following segment is f times the previous. For
    ''' nP = 3 and f = 2 the sum is 1 + 2 + 4 = 7, giving 1/7, and the segments are 1/7, 2/7 and
    ''' 4/7. nP of 1 or less returns 1.
    ''' </summary>
    Public Function ExponentialSegmentFactorLength(ByRef nP As Integer, ByRef f As Double) As Double
        'GIVEN THE TOTAL NUMBER OF POINTS AND A PROGRESSIVE INCREASE FACTOR
        'DEFINES THE STARTING PERCENTAGE LENGTH OF EACH SEGMENT
        Dim sum As Double = 1
        For i As Integer = 2 To nP
            sum = sum + f ^ (i - 1)
        Next
        Return 1 / sum
    End Function

    ''' <summary>
    ''' Angles are in radians. BETA = 0 always returns 1, whatever TH is.
    ''' </summary>
    Public Function TriangleAreaRatioWithBhorizontal(ByRef TH As Double, ByRef BETA As Double) As Double
        'Find Area of the trianfle beetwen Sliding surface and Slope by geometrical 
        'ratios with the rectangle of the horizontal projected surfaces

        Dim d2, RATIO As Double
        Try
            d2 = Math.PI / 2 - TH
            RATIO = Math.Tan(TH) / (Math.Tan(d2) - Math.Tan(BETA))
        Catch ex As Exception
            RATIO = 1
        End Try
        If BETA = 0 Then
            RATIO = 1
        End If
        Return RATIO
    End Function

    ''' <summary>
    ''' AA must hold at least one element, because AA(0) seeds both results.
    ''' </summary>
    Public Sub FindMaxMinOfArray(ByRef AA() As Double, ByRef MyMax As Double, ByRef MyMin As Double)
        'Find Maximum and Minimum of an array
        Dim n As Integer
        Dim I As Integer
        n = AA.GetUpperBound(0)
        MyMax = AA(0)
        MyMin = AA(0)
        For I = 0 To n
            MyMax = Math.Max(AA(I), MyMax)
            MyMin = Math.Min(AA(I), MyMin)
        Next
    End Sub
    Public Sub FindMaxMinOfArray(ByRef AA() As Integer, ByRef MyMax As Integer, ByRef MyMin As Integer)
        'Find Maximum and Minimum of an array
        Dim n As Integer
        Dim I As Integer
        n = AA.GetUpperBound(0)
        MyMax = AA(0)
        MyMin = AA(0)
        For I = 0 To n
            MyMax = Math.Max(AA(I), MyMax)
            MyMin = Math.Min(AA(I), MyMin)
        Next

    End Sub
    Public Sub FindCircleCenterWithRadius(N1 As PointF, N2 As PointF, N3 As PointF, radius As Double, ByRef center As PointF)
        Dim v1 As New PointF(N2.X - N1.X, N2.Y - N1.Y)
        Dim v2 As New PointF(N3.X - N2.X, N3.Y - N2.Y)
        Dim d1 As Double = Math.Sqrt(v1.X * v1.X + v1.Y * v1.Y)
        Dim d2 As Double = Math.Sqrt(v2.X * v2.X + v2.Y * v2.Y)
        Dim b1 As New PointF(v1.X / CSng(d1), v1.Y / CSng(d1))
        Dim b2 As New PointF(v2.X / CSng(d2), v2.Y / CSng(d2))
        Dim angle As Double = Math.Acos(b1.X * b2.X + b1.Y * b2.Y)

        Dim th1, th2 As Double
        Dim v1uni As New PointF
        Dim v2uni As New PointF

        ' Adding π/2 to each leg's direction gives its left-hand unit normal.
        th1 = FindAnglefromX(b1.X, b1.Y, 0, 0) + Math.PI / 2
        th2 = FindAnglefromX(b2.X, b2.Y, 0, 0) + Math.PI / 2

        v1uni = New PointF(Math.Cos(th1), Math.Sin(th1))
        v2uni = New PointF(Math.Cos(th2), Math.Sin(th2))

        'HORIZONTAL CORRECTION
        If b2.Y = 0 Then
            v2uni.X = 0
            v2uni.Y = Math.Sign(b2.X)
        End If
        If b1.Y = 0 Then
            v1uni.X = 0
            v1uni.Y = Math.Sign(b1.X)
        End If

        Dim centerV1, centerV2 As PointF

        ' Positive cross product means a counterclockwise turn, so the centre lies on the left
        ' normals. Otherwise both normals are flipped to the right side.
        If b1.X * b2.Y - b1.Y * b2.X > 0 Then
            'trigonometric order
            centerV1 = v1uni
            centerV2 = v2uni
        Else
            centerV1 = New PointF(-v1uni.X, -v1uni.Y)
            centerV2 = New PointF(-v2uni.X, -v2uni.Y)
        End If

        ' The centre is N2 moved by radius times the average of the two normals. This needs both
        ' legs to have non-zero length, because d1 or d2 of zero makes b1 or b2 NaN.
        center = New PointF(N2.X + radius * (centerV1.X + centerV2.X) / 2, N2.Y + radius * (centerV1.Y + centerV2.Y) / 2)
    End Sub

    Public Sub FindCircleCenterWithRadiusDK(N1 As PointF, N2 As PointF, N3 As PointF, radius As Double, ByRef center As PointF)
        Dim v1 As New PointF(N2.X - N1.X, N2.Y - N1.Y)
        Dim v2 As New PointF(N3.X - N2.X, N3.Y - N2.Y)
        Dim d1 As Double = Math.Sqrt(v1.X * v1.X + v1.Y * v1.Y)
        Dim d2 As Double = Math.Sqrt(v2.X * v2.X + v2.Y * v2.Y)
        Dim b1 As New PointF(v1.X / CSng(d1), v1.Y / CSng(d1))
        Dim b2 As New PointF(v2.X / CSng(d2), v2.Y / CSng(d2))
        Dim angle As Double = Math.Acos(b1.X * b2.X + b1.Y * b2.Y)

        Dim th1, th2 As Double
        Dim v1uni As New PointF
        Dim v2uni As New PointF

        th1 = FindAnglefromX(b1.X, b1.Y, 0, 0) + Math.PI / 2
        th2 = FindAnglefromX(b2.X, b2.Y, 0, 0) + Math.PI / 2

        v1uni = New PointF(Math.Cos(th1), Math.Sin(th1))
        v2uni = New PointF(Math.Cos(th2), Math.Sin(th2))

        'HORIZONTAL CORRECTION
        If b2.Y = 0 Then
            v2uni.X = 0
            v2uni.Y = 1
        End If
        If b1.Y = 0 Then
            v1uni.X = 0
            v1uni.Y = 1
        End If

        ' The sign of the 2D cross product of the unit directions picks the turn. A positive value
        ' is a counterclockwise (left) turn. Zero, meaning collinear legs, falls to the right-turn
        ' branch. The value is computed from Single components.
        Dim cross As Double = b1.X * b2.Y - b1.Y * b2.X
        If cross > 0 Then
            ' Left turn / corner: deflection angle between (N2->N3) and (N2->N1)
            Dim inner = FindAngle_From3Points(N2, N3, N1)       ' angle at N2 interior
            ' inner is the counterclockwise sweep from ray N2→N3 to ray N2→N1, so BA bisects that
            ' sweep and delta is inner/2, possibly shifted by 2π.
            Dim BA = FindAnglefromX(N2, N3) + inner / 2      ' bisector direction of deflection angle
            Dim delta = FindAnglefromX(N2, N1) - BA                        ' offset from bisector
            ' DIST is the tangent length r / tan(inner/2) from the corner to where the fillet
            ' touches each leg. For a right-angle corner (inner = π/2) DIST equals the radius. tan
            ' has period π, so a 2π offset in delta does not change DIST.
            Dim DIST = radius / Math.Tan(delta)                            ' project radius -> tangent distance

            Dim TP As New PointF
            Dim angBN1 As Double = FindAnglefromX(N2, N1)
            TP.X = N2.X + Math.Cos(angBN1) * DIST
            TP.Y = N2.Y + Math.Sin(angBN1) * DIST

            ' The centre sits one radius from the tangent point on the N2→N1 leg, along th1, the
            ' incoming direction turned +90°. The right-turn branch below uses the same tangent
            ' point and subtracts this offset instead.
            center.X = TP.X + radius * Math.Cos(th1)
            center.Y = TP.Y + radius * Math.Sin(th1)
        Else
            ' Right turn / corner: same tangent distance, centre on the opposite side
            Dim inner As Double = FindAngle_From3Points(N2, N1, N3)       ' angle at N2 interior
            Dim BA As Double = FindAnglefromX(N2, N1) + inner / 2      ' bisector direction of deflection angle
            Dim delta As Double = FindAnglefromX(N2, N3) - BA                        ' offset from bisector
            Dim DIST As Double = radius / Math.Tan(delta)                            ' project radius -> tangent distance

            Dim TP As New PointF
            Dim angBN1 As Double = FindAnglefromX(N2, N1)
            TP.X = N2.X + Math.Cos(angBN1) * DIST
            TP.Y = N2.Y + Math.Sin(angBN1) * DIST

            center.X = TP.X - radius * Math.Cos(th1)
            center.Y = TP.Y - radius * Math.Sin(th1)
        End If

    End Sub
    ''' <summary>
    ''' Returns True with a single point (xi, yi) and its angle from the centre. When two points
    ''' qualify, the last one tested replaces the earlier one, except on a vertical segment,
    ''' where the crossing below the centre is kept.
    ''' </summary>
    Public Function Circle_InterLine(ByRef x1 As Double, y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef xc As Double, ByRef yc As Double, ByRef rc As Double, ByRef xi As Double, ByRef yi As Double, ByRef ang As Double) As Boolean
        'Finds the intersection of a line with a given circle
        'Also return the angle of this point as viewd from the circle's center
        Circle_InterLine = False
        Dim M, C0, C1, C2 As Double
        Dim xc1, xc2 As Double

        Dim y0, x0 As Double

        If x2 = x1 Then  'verdcal segment
            x0 = xc - rc
            If x0 = x1 Then
                'Cheks the case when the circle tangents the line
                If y1 < y2 Then
                    If y1 <= yc And yc <= y2 Then
                        yi = yc
                        xi = x1
                        ang = Math.PI
                        Circle_InterLine = True
                    End If
                Else
                    If y2 <= yc And yc <= y1 Then
                        yi = yc
                        xi = x1
                        ang = Math.PI
                        Circle_InterLine = True
                    End If
                End If
            End If
            If x0 < x1 Then
                ' If the line misses the circle, the square root of a negative number is NaN and
                ' both range comparisons fail, so no hit is reported. Only the lower crossing, yc
                ' − √, is tested.
                y0 = yc - Math.Sqrt(rc ^ 2 - (x1 - xc) ^ 2)
                If y0 <= Math.Max(y1, y2) And y0 >= Math.Min(y1, y2) Then
                    yi = y0
                    xi = x1
                    ang = FindAnglefromX(xi, yi, xc, yc)
                    Circle_InterLine = True
                End If
            End If

            'OTHERSIDE
            x0 = xc + rc
            If x0 = x1 Then
                'Cheks the case when the circle tangents the line
                If y1 < y2 Then
                    If y1 <= yc And yc <= y2 Then
                        yi = yc
                        xi = x1
                        ang = 0
                        Circle_InterLine = True
                    End If
                Else
                    If y2 <= yc And yc <= y1 Then
                        yi = yc
                        xi = x1
                        ang = 0
                        Circle_InterLine = True
                    End If
                End If
            End If
            If x0 > x1 And Circle_InterLine = False Then
                y0 = yc + Math.Sqrt(rc ^ 2 - (x1 - xc) ^ 2)
                If y0 <= Math.Max(y1, y2) And y0 >= Math.Min(y1, y2) Then
                    yi = y0
                    xi = x1
                    ang = FindAnglefromX(xi, yi, xc, yc)
                    Circle_InterLine = True
                End If
            End If
            Exit Function
        End If


        Try
            M = (y2 - y1) / (x2 - x1)    'Slope
        Catch ex As Exception
        End Try

        ' A horizontal line through the centre hits at xc ± rc. This case is answered directly
        ' with exact angles of π and 0. If both ends lie in range, xc + rc with angle 0 is the one
        ' kept.
        If M = 0 And y1 = yc Then
            'Cheks the case when the circle tangents or cross the line
            If x1 < x2 Then
                x0 = xc - rc
                If x1 <= x0 And x0 <= x2 Then
                    xi = x0
                    yi = yc
                    Circle_InterLine = True
                    ang = Math.PI
                End If

                x0 = xc + rc
                If x1 <= x0 And x0 <= x2 Then
                    xi = x0
                    yi = yc
                    Circle_InterLine = True
                    ang = 0
                End If
            Else
                x0 = xc - rc
                If x2 <= x0 And x0 <= x1 Then
                    xi = x0
                    yi = yc
                    Circle_InterLine = True
                    ang = Math.PI
                End If

                x0 = xc + rc
                If x2 <= x0 And x0 <= x1 Then
                    xi = x0
                    yi = yc
                    Circle_InterLine = True
                    ang = 0
                End If
            End If
        End If

        If Circle_InterLine = False Then
            'SOLVES BY THE CIRCLE CENTER
            C2 = 1 + M ^ 2
            C0 = (y1 - M * x1 - yc)
            C1 = C0 ^ 2 + xc ^ 2 - rc ^ 2
            C0 = 2 * M * C0 - 2 * xc
            If Solve_Quadratic(xc1, xc2, C2, C0, C1) = True Then
                ' When both roots lie on the segment, xc2 is tested last and overwrites xi, so
                ' only one intersection is ever returned.
                If x1 <= x2 Then
                    If x1 <= xc1 And xc1 <= x2 Then
                        xi = xc1
                        Circle_InterLine = True
                    End If
                    If x1 <= xc2 And xc2 <= x2 Then
                        xi = xc2
                        Circle_InterLine = True
                    End If

                Else
                    If x2 <= xc1 And xc1 <= x1 Then
                        xi = xc1
                        Circle_InterLine = True
                    End If
                    If x2 <= xc2 And xc2 <= x1 Then
                        xi = xc2
                        Circle_InterLine = True
                    End If
                End If
                If Circle_InterLine = True Then
                    yi = M * (xi - x1) + y1
                    ang = FindAnglefromX(xi, yi, xc, yc)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the direction of (x1, y1) seen from (x0, y0), counterclockwise from +X, in the range
    ''' [0, 2π). For example, (−1, −1) from the origin gives π/4 + π = 5π/4. Coincident points give
    ''' 3π/2.
    ''' </summary>
    Public Function FindAnglefromX(ByRef x1 As Double, ByRef y1 As Double, ByRef x0 As Double, ByRef y0 As Double) As Double
        'Defines the angle from the x axis of the segment passing from the center point
        Dim ang As Double = 0
        If y1 = y0 Then
            If x1 < x0 Then
                ang = Math.PI
                Return ang
            ElseIf x1 > x0 Then
                ang = 0
                Return ang
            End If
        End If

        If x1 = x0 Then
            'Vertical Line
            If y1 > y0 Then
                ang = Math.PI / 2
            Else
                ang = Math.PI * 3 / 2
            End If
        Else
            ang = Math.Atan(Math.Abs(y1 - y0) / Math.Abs(x1 - x0))
            If x1 < x0 And y1 < y0 Then
                ang = Math.PI + ang
            ElseIf x1 > x0 And y1 < y0 Then
                ang = Math.PI + Math.PI - ang
            ElseIf x1 > x0 And y1 > y0 Then
            ElseIf x1 < x0 And y1 > y0 Then
                ang = Math.PI - ang
            End If
        End If
        Return ang
    End Function
    ''' <summary>
    ''' Argument order is reversed here: the result is the direction from N1 towards N2.
    ''' </summary>
    Public Function FindAnglefromX(ByRef N1 As PointF, ByRef N2 As PointF) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As Node3D, ByRef N2 As Node3D) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As Node3D, ByRef N2 As NODE) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As NODE, ByRef N2 As NODE) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As Dpoint, ByRef N2 As Dpoint) As Double
        Return FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return FindAnglefromX(N2.x, N2.y, N1.x, N1.y)
    End Function
    Public Function FindAngleFromXZ(ByRef N1 As Node3D, ByRef N2 As Node3D) As Double
        Return FindAnglefromX(N2.X, N2.Z, N1.X, N1.Z)
    End Function
    ''' <summary>
    ''' Returns the counterclockwise sweep from ray C→1 to ray C→2, in the range [0, 2π). With C at
    ''' the origin, 1 at (1,0) and 2 at (0,−1), the result is 3π/2. Identical directions give 0.
    ''' </summary>
    Public Function FindAngle_From3Points(ByRef xC As Double, ByRef yC As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double) As Double
        'to find the angle 123:
        'xC,yC are the coordinates of Node 1, X1,Y1 of Node 2 and X2,Y2 of node 3
        'The angle spectacled is counterclockwise
        Dim angle1, angle2 As Double
        Try
            angle1 = FindAnglefromX(X1, Y1, xC, yC)
            angle2 = FindAnglefromX(X2, Y2, xC, yC)
            If angle2 < angle1 Then
                angle2 += Math.PI * 2
            End If
        Catch ex As Exception
            angle2 = 0
            angle1 = 0
        End Try
        Return angle2 - angle1
    End Function
    Public Function FindAngle_From3Points(ByRef nC As NODE, ByRef N1 As NODE, ByRef N2 As NODE) As Double
        Return FindAngle_From3Points(nC.X, nC.Y, N1.X, N1.Y, N2.X, N2.Y)
    End Function
    Public Function FindAngle_From3Points(ByRef nC As Node3D, ByRef N1 As Node3D, ByRef N2 As Node3D) As Double
        Return FindAngle_From3Points(nC.X, nC.Y, N1.X, N1.Y, N2.X, N2.Y)
    End Function
    Public Function FindAngle_From3Points(ByRef nC As PointF, ByRef N1 As PointF, ByRef N2 As PointF) As Double
        Return FindAngle_From3Points(nC.X, nC.Y, N1.X, N1.Y, N2.X, N2.Y)
    End Function
    Public Function FindAngle_From3Points(ByRef nC As Dpoint, ByRef N1 As Dpoint, ByRef N2 As Dpoint) As Double
        Return FindAngle_From3Points(nC.X, nC.Y, N1.X, N1.Y, N2.X, N2.Y)
    End Function


End Module
