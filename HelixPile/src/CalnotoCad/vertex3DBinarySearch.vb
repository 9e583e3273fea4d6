' Finds vertices of a vertexProvider by coordinate, either at a point within a tolerance or inside
' an axis-aligned box. generateSortedLists snapshots the provider's vertex indices into three
' lists ordered by x, y and z. findFirstMatchingIndex bisects one list for the lowest position
' matching a value, and findAllMatchingIndexRange scans forward from there to an upper bound.
' findPointID and findPointsInRange intersect the x, y and optionally z results by passing each
' result as the filter for the next axis. Searches find nothing until generateSortedLists has run,
' and it must run again after vertices are added or moved, because positions are read live while
' the order is not.
Namespace calnotoCad
''' <summary>
''' Used for fast spatial searching of vertices
''' </summary>
''' <remarks>Generates NS sorted Lists and utilizes BinarySearch to narrow initial feed set.</remarks>
Class vertex3DBinarySearch
    Dim pointRef As vertexProvider
    ''' <summary>
    ''' Each list holds provider indices rather than positions, so all three have the same length
    ''' and sortedX.Count serves as the length for every axis.
    ''' </summary>
    Friend sortedX As New List(Of Integer)
    Friend sortedY As New List(Of Integer)
    Friend sortedZ As New List(Of Integer)
    ''' <summary>
    ''' Set by generateSortedLists; the searches here do not check it.
    ''' </summary>
    Friend flagInitialized As Boolean = False

    Public Sub New(ByRef vertexProviderReference As vertexProvider)
        Me.pointRef = vertexProviderReference
    End Sub

    ''' <summary>
    ''' Copies each vertex with its index into an indexedVertex, so one list can be re-sorted per
    ''' axis. List.Sort is not stable, so vertices with equal coordinates come in no set order. The
    ''' lists are replaced whole rather than edited, and the function returns Nothing.
    ''' </summary>
    Friend Function generateSortedLists()
        Dim tempList As New List(Of indexedVertex)
        Dim calnotoIndexList = Me.pointRef.getPointIndicesList
        For Each calnotoIndex In calnotoIndexList
            Dim newVi As New indexedVertex(Me.pointRef.getPointByIndex(calnotoIndex), calnotoIndex)
            tempList.Add(newVi)

        Next
        Dim sortedXlist As New List(Of Integer)
        Dim sortedYlist As New List(Of Integer)
        Dim sortedZlist As New List(Of Integer)
        tempList.Sort(Function(p1 As indexedVertex, p2 As indexedVertex) p1.x.CompareTo(p2.x))
        For Each vt In tempList
            sortedXlist.Add(vt.id)
        Next
        tempList.Sort(Function(p1 As indexedVertex, p2 As indexedVertex) p1.y.CompareTo(p2.y))
        For Each vt In tempList
            sortedYlist.Add(vt.id)
        Next
        tempList.Sort(Function(p1 As indexedVertex, p2 As indexedVertex) p1.z.CompareTo(p2.z))
        For Each vt In tempList
            sortedZlist.Add(vt.id)
        Next
        Me.sortedX = sortedXlist
        Me.sortedY = sortedYlist
        Me.sortedZ = sortedZlist
        Me.flagInitialized = True
        Return Nothing
    End Function
    ''' <summary>
    ''' coordindex 0, 1 and 2 select x, y and z. The sorted position is mapped to a provider index,
    ''' and that vertex's current position is read.
    ''' </summary>
    Public Function getXYZsortedVal(index As Integer, coordindex As Integer) As Double
        Select Case coordindex
            Case 0
                Return Me.pointRef.getPointByIndex(Me.sortedX(index)).getPosition.x
            Case 1
                Return Me.pointRef.getPointByIndex(Me.sortedY(index)).getPosition.y
            Case 2
                Return Me.pointRef.getPointByIndex(Me.sortedZ(index)).getPosition.z
        End Select
    End Function
    ''' <summary>
    ''' Same mapping as getXYZsortedVal, but returns the provider index instead of the coordinate.
    ''' </summary>
    Friend Function getXYZsortedIndex(index As Integer, coordindex As Integer) As Integer
        Select Case coordindex
            Case 0
                Return Me.sortedX(index)
            Case 1
                Return Me.sortedY(index)
            Case 2
                Return Me.sortedZ(index)
        End Select
    End Function
    ''' <summary>
    ''' Returns the lowest sorted position whose value is within tolerance of target, or -1. The
    ''' midpoint uses "/" and rounds to an Integer with ties to even, which still stays between
    ''' leftIndex and rightIndex.
    ''' </summary>
    Public Function findFirstMatchingIndex(target As Double, coordindex As Integer, _
                                           Optional tolerance As Double = 0.0001) As Integer
        Dim retVal As Integer = -1
        Dim leftIndex As Integer = 0
        Dim rightIndex As Integer = Me.sortedX.Count - 1
        Dim x As Integer
        While leftIndex <= rightIndex
            x = (leftIndex + rightIndex) / 2
            Dim val = Me.getXYZsortedVal(x, coordindex)
            ' Any match ends the bisection, but the match may lie inside a run of equal values.
            If Math.Abs(target - val) < tolerance Then
                retVal = x
                Exit While
            End If
            If target < val Then
                rightIndex = x - 1
            Else
                leftIndex = x + 1
            End If
        End While

        ' Steps left while neighbours still match. With values 1.0, 2.0, 2.0, 2.0 and target 2.0,
        ' bisection lands on position 2 and the scan moves to position 1. A hit at position 0
        ' needs no scan.
        If retVal > 0 Then
            For index = x - 1 To 0 Step -1
                Dim val = Me.getXYZsortedVal(index, coordindex)
                If Math.Abs(target - val) < tolerance Then
                    retVal = index
                Else
                    Exit For
                End If
            Next
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' returns List of indexes of sortedIndex  of val between Target and EndTarget, matching hitlist
    ''' </summary>
    ''' <returns>collection of CalnotoCadIndexes matching search</returns>
    Friend Function findAllMatchingIndexRange(startTarget As Double, endTarget As Double, coordindex As Integer, ByRef hitList As List(Of Integer), _
                                              Optional tolerance As Double = 0.0001) As List(Of Integer)
        ' A Nothing hitList means no filter, while an empty hitList lets nothing through. Results
        ' come in ascending order along coordindex, and each hitList.Contains is a linear scan.
        Dim result As New List(Of Integer)
        Dim firstIndex As Integer = Me.findFirstMatchingIndex(startTarget, coordindex, tolerance)
        If firstIndex = -1 Then
            ' No entry lies at the lower bound, so the range starts at the first entry above it,
            ' found by bisection, if that entry is within the range.
            Dim lo As Integer = 0
            Dim hi As Integer = Me.sortedX.Count
            While lo < hi
                Dim mid As Integer = (lo + hi) \ 2
                If Me.getXYZsortedVal(mid, coordindex) > startTarget - tolerance Then hi = mid Else lo = mid + 1
            End While
            ' If endTarget lies below the first value above startTarget, or no value lies above
            ' it, firstIndex stays -1 and the result is empty.
            If lo < Me.sortedX.Count AndAlso Me.getXYZsortedVal(lo, coordindex) <= endTarget + tolerance Then firstIndex = lo
        End If
        If firstIndex > -1 Then
            If hitList IsNot Nothing Then
                If hitList.Contains(Me.getXYZsortedIndex(firstIndex, coordindex)) Then
                    result.Add(Me.getXYZsortedIndex(firstIndex, coordindex))
                End If
            Else
                result.Add(Me.getXYZsortedIndex(firstIndex, coordindex))
            End If
            ' The scan stops at the first value above endTarget + tolerance; because the list is
            ' ascending, no later value can fall back into the range.
            For tindex = firstIndex + 1 To Me.sortedX.Count - 1
                If Me.getXYZsortedVal(tindex, coordindex) <= endTarget + tolerance Then
                    Dim realIndex = Me.getXYZsortedIndex(tindex, coordindex)
                    If hitList IsNot Nothing Then
                        If hitList.Contains(realIndex) Then
                            result.Add(realIndex)
                        End If
                    Else
                        result.Add(realIndex)
                    End If
                Else
                    Exit For
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Each axis search is filtered by the previous one, so only vertices matching every searched
    ''' axis remain. With several matches, the one first in the last axis's order is returned; with
    ''' none, -1 is returned. With flag3Dsearch False, Z is ignored.
    ''' </summary>
    Friend Function findPointID(X As Double, Y As Double, Z As Double, flag3Dsearch As Boolean, _
                                Optional tolerance As Double = 0.0001) As Integer
        Dim retVal As Integer
        Dim potIDs = Me.findAllMatchingIndexRange(X, X, 0, Nothing, tolerance)
        Dim potIDs_y = Me.findAllMatchingIndexRange(Y, Y, 1, potIDs, tolerance)
        Dim pointIDs As List(Of Integer)
        If flag3Dsearch Then
            pointIDs = Me.findAllMatchingIndexRange(Z, Z, 2, potIDs_y, tolerance)
        Else
            pointIDs = potIDs_y
        End If
        If pointIDs.Count > 0 Then
            retVal = pointIDs(0)
        Else
            retVal = -1
        End If
        Return retVal
    End Function


    ''' <summary>
    ''' p1 and p2 may be any two opposite corners, since the per-axis minimum and maximum form the
    ''' box. The x and y bounds are widened by 0.01, and z by 0.0001.
    ''' </summary>
    Friend Function findPointsInRange(ByRef p1 As sVertexType, p2 As sVertexType, flag3Dsearch As Boolean) As List(Of Integer)
        Dim x1 = Math.Min(p1.x, p2.x)
        Dim x2 = Math.Max(p1.x, p2.x)
        Dim y1 = Math.Min(p1.y, p2.y)
        Dim y2 = Math.Max(p1.y, p2.y)
        Dim z1 = Math.Min(p1.z, p2.z)
        Dim z2 = Math.Max(p1.z, p2.z)
        Dim potIDs = Me.findAllMatchingIndexRange(x1, x2, 0, Nothing, 0.01)
        Dim potIDs_y = Me.findAllMatchingIndexRange(y1, y2, 1, potIDs, 0.01)
        Dim retVal As List(Of Integer)
        If flag3Dsearch Then
            retVal = Me.findAllMatchingIndexRange(z1, z2, 2, potIDs_y, 0.0001)
        Else
            retVal = potIDs_y
        End If
        Return retVal


    End Function

    ''' <summary>
    ''' A copy of a vertex's coordinates tagged with its provider index, used only for sorting.
    ''' </summary>
    Class indexedVertex
        Inherits sVertexType
        Property id As Integer
        Public Sub New(ByRef ver As sVertexType, index As Integer)
            Me.X = ver.X
            Me.Y = ver.Y
            Me.Z = ver.Z
            Me.id = index
        End Sub

    End Class
End Class
End Namespace
