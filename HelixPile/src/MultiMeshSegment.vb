''' <summary>
''' Keeps four lists of mesh segments (top, bottom, right, left) and splits an active segment in
''' them wherever an endpoint of a given segment lands strictly inside it. EliminateDegeneracies
''' asks SegmentsIntersecting to classify each pair, and SegmentsIntersecting builds its vectors
''' from x/y differences and measures them with dotProduct and cross2D. A split segment stays in its
''' list marked inactive until ClearDeactiveSegments removes it, and that method clears only the
''' left list.
''' </summary>
Public Class MultiMeshSegment


    Public Topsegments As New List(Of MeshSegment)
    Public Bottomsegments As New List(Of MeshSegment)
    Public rightsegments As New List(Of MeshSegment)
    Public leftsegments As New List(Of MeshSegment)

    ''' <summary>
    ''' The argument is untyped and cast on entry, so anything that is not a MeshSegment fails here
    ''' rather than later.
    ''' </summary>
    Sub AddTopSegment(segment)
        Topsegments.Add(CType(segment, MeshSegment))
    End Sub
    Sub AddleftSegment(segment)
        leftsegments.Add(CType(segment, MeshSegment))
    End Sub
    Sub AddrightSegment(segment)
        rightsegments.Add(CType(segment, MeshSegment))
    End Sub
    Sub AddbottomSegment(segment)
        Bottomsegments.Add(CType(segment, MeshSegment))
    End Sub

    Sub EliminateDegeneracies(seg As MeshSegment)

        For Each segments In {Topsegments, leftsegments, rightsegments, Bottomsegments}
            ' Walking backward means the two segments inserted at i only shift entries already
            ' visited, so the next index i-1 is unaffected and the new pieces are not tested
            ' again.
            For i = segments.Count - 1 To 0 Step -1
                If segments(i).Active = True Then
                    Dim intersection = SegmentsIntersecting(seg, segments(i))

                    ' AndAlso matters here because results other than code 2 may have only one
                    ' element, and reading index 1 would fail.
                    If intersection(0) = 2 AndAlso intersection(1) = 2 Then
                        If intersection(2) = 1 Then
                            segments(i).Active = False
                            ' The inner segments(i) is read before the insert, so it is still the
                            ' original. After this line the original sits at i+1, which is why the
                            ' next line reads i+1. The list ends up as (orig.n1, seg.n1), (seg.n1,
                            ' orig.n2), then the inactive original.
                            segments.Insert(i, New MeshSegment(seg.n1, segments(i).n2))
                            segments.Insert(i, New MeshSegment(segments(i + 1).n1, seg.n1))
                        ElseIf intersection(2) = 2 Then
                            segments(i).Active = False
                            segments.Insert(i, New MeshSegment(seg.n2, segments(i).n2))
                            segments.Insert(i, New MeshSegment(segments(i + 1).n1, seg.n2))
                        End If

                    End If
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns a code in element 0: 0 for no usable hit, identical segments, or
    ''' endpoint-to-endpoint contact. 1 means collinear overlap, and 2 means an endpoint lies
    ''' strictly inside the other segment. Element 1 is 2 when the endpoint belongs to seg1 and 1
    ''' when it belongs to seg2, and element 2 says whether it is n1 or n2. Code 3 means a proper
    ''' crossing, followed by x and y.
    ''' </summary>
    Function SegmentsIntersecting(seg1 As MeshSegment, seg2 As MeshSegment)

        Dim u0 = seg1.n1
        Dim u1 = seg1.n2
        Dim v0 = seg2.n1
        Dim v1 = seg2.n2

        Dim u = New MeshNode(0, u1.x - u0.x, u1.y - u0.y, 0)
        Dim v = New MeshNode(0, v1.x - v0.x, v1.y - v0.y, 0)
        Dim w = New MeshNode(0, v0.x - u0.x, v0.y - u0.y, 0)
        ' From u0 + s·u = v0 + t·v, crossing both sides with v gives s = N2/D, and crossing with u
        ' gives t = N1/D.
        Dim D As Double = cross2D(u, v)
        Dim N1 As Double = cross2D(w, u)
        Dim N2 As Double = cross2D(w, v)

        ' test if they are parallel (includes either being a point)

        If (u0.x = v1.x) And (u0.y = v1.y) And (u1.x = v0.x) And (u1.y = v0.y) Then
            ' New Integer(0) {} is a one-element array holding 0, so callers can still read index
            ' 0.
            Return New Integer(0) {}
        ElseIf (u0.x = v0.x) And (u0.y = v0.y) And (u1.x = v1.x) And (u1.y = v1.y) Then
            Return New Integer(0) {}
        End If

        If D = 0 And N1 = 0 Then                  ' they are collinear or degenerate
            ' check if they are degenerate  points
            If ((0 <= dotProduct(w, u)) And (dotProduct(w, u) <= dotProduct(u, u))) Or
               ((0 <= -dotProduct(w, v)) And (-dotProduct(w, v) <= dotProduct(v, v))) Then
                ' Reached when v0 projects onto seg1's span or u0 projects onto seg2's span.
                Return {1}                   ' they are collinear segments

            End If
            Return New Integer(0) {}                       ' they are degenerate points and don't intersect

        ElseIf D = 0 And (Not N1 = 0) Then                    ' they are parallel
            Return New Integer(0) {}                        '  no intersection is possible

        End If

        ' they are not parallel
        ' compute intersect param
        Dim sI = N2 / D
        Dim tI = N1 / D

        ' These are exact floating-point comparisons, so an endpoint hit counts only when the
        ' division lands exactly on 0 or 1.
        If ((sI = 1) Or (sI = 0)) And ((tI = 1) Or (tI = 0)) Then
            Return New Integer(0) {} 'the segments intersect only at the vertex
        ElseIf sI = 1 And (tI > 0 And tI < 1) Then
            Return {2, 2, 2}
        ElseIf sI = 0 And (tI > 0 And tI < 1) Then
            ' Example: seg1 (1,0)-(1,1) and seg2 (0,0)-(2,0) give D=-2, N1=-1, N2=0, so sI=0 and
            ' tI=0.5. seg1.n1 lies inside seg2, and seg2 would be split at (1,0).
            Return {2, 2, 1}
        ElseIf tI = 1 And (sI > 0 And sI < 1) Then
            Return {2, 1, 2}
        ElseIf tI = 0 And (sI > 0 And sI < 1) Then
            Return {2, 1, 1}
        ElseIf (Not (D = 0)) And (0 <= sI And sI <= 1) And (0 <= tI And tI <= 1) Then
            ' Example: (0,0)-(2,0) against (1,-1)-(1,1) gives D=4 and sI=tI=0.5, returning {3, 1,
            ' 0}.
            Return {3, u0.x + sI * u.x, u0.y + sI * u.y} 'the segments intersect at X
        End If

        Return New Integer(0) {}

    End Function

    ''' <summary>
    ''' Parameters are late-bound, so any objects with x and y members work.
    ''' </summary>
    Function dotProduct(u, v)
        Return (u.x * v.x + u.y * v.y)
    End Function
    Function cross2D(u, v)
        Return (u.x * v.y - u.y * v.x)
    End Function
    '--------------------------------------------------------------------------------
    Sub ClearDeactiveSegments()

        ' After each removal the scan restarts from index 0, because removing inside the For would
        ' shift later indices. The loop ends when the list is empty or a full pass finds no
        ' inactive segment.
        Dim reboot = False
        While reboot = False
            If leftsegments.Count = 0 Then
                reboot = True
            End If
            For i = 0 To leftsegments.Count - 1
                If leftsegments(i).Active = False Then
                    leftsegments.RemoveAt(i)
                    Exit For
                ElseIf i = leftsegments.Count - 1 Then
                    reboot = True
                End If

            Next
        End While
    End Sub

End Class
