''' <summary>
''' A node stores an id, x, y, z coordinates and four extra values (L, Rx, Ry, Rz), and can write
''' itself as an OpenSees node command. The module works on lists of nodes. It computes distances,
''' appends a point only when no listed node matches it to 7 decimals, and reorders a list by
''' distance from a point.
''' </summary>
Public Class NodeLORNETIA
    Public x As Double
    Public y As Double
    Public z As Double
    Public L As Double
    Public Rx As Double
    Public Ry As Double
    Public Rz As Double
    Public id As Integer

    ''' <summary>
    ''' Parameters are untyped and converted on assignment. The optional values come in the order L,
    ''' Rz, Rx, Ry, so a fifth positional argument sets Rz, not Rx.
    ''' </summary>
    Sub New(id, x, y, z, Optional ByVal L = 0, Optional ByVal Rz = 0, Optional ByVal Rx = 0, Optional ByVal Ry = 0)
        Me.id = id
        Me.x = x
        Me.y = y
        Me.z = z
        Me.L = L
        Me.Rx = Rx
        Me.Ry = Ry
        Me.Rz = Rz
    End Sub

    Sub record()
        ' Writes a Tcl node command to file number 1, which must already be open. Doubles are
        ' converted with the invariant culture's number format.
        PrintLine(1, "node" & " " & id & " " & x.ToString("R", Globalization.CultureInfo.InvariantCulture) & " " & y.ToString("R", Globalization.CultureInfo.InvariantCulture) & " " & z.ToString("R", Globalization.CultureInfo.InvariantCulture))
    End Sub

End Class

Module BRAISnodeFunctions
    Function BRAISnodeDistance(ByRef nodei As NodeLORNETIA, ByRef nodej As NodeLORNETIA) As Double
        Return Math.Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2 + (nodei.z - nodej.z) ^ 2)
    End Function

    ''' <summary>
    ''' Scans the whole list each call. Points that round to different 7-decimal values are kept as
    ''' distinct even if they are very close: 0.12345674 and 0.12345676 become 0.1234567 and
    ''' 0.1234568. A new node gets id 0.
    ''' </summary>
    Public Sub AddNodeNonDiplicate(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef vertexlist As List(Of NodeLORNETIA))

        For i = 0 To vertexlist.Count - 1
            If Math.Round(vertexlist(i).x, 7) = Math.Round(xo, 7) Then
                If Math.Round(vertexlist(i).y, 7) = Math.Round(yo, 7) Then
                    If Math.Round(vertexlist(i).z, 7) = Math.Round(zo, 7) Then
                        Exit Sub
                    End If
                End If
            End If
        Next
        vertexlist.Add(New NodeLORNETIA(0, xo, yo, zo))
    End Sub


    'Função de ordenação por distancia
    Public Sub SortBydistanceWithId(ByRef xo As Double, ByRef yo As Double, ByRef zo As Double, ByRef vertexlist As List(Of NodeLORNETIA))
        Dim tmpnodeid As Integer
        Dim tmpnodex, tmpNodey, tmpNodez As Double
        Dim k As Double
        Dim j As Integer

        ' This is an insertion sort. The condition -dj <= -k means dj >= k, so shifting stops at
        ' the first earlier node that is at least as far. The list ends farthest-first, and ties
        ' keep their order. For distances [1, 3], the 3 moves ahead, giving [3, 1].
        For i As Integer = 1 To vertexlist.Count - 1
            k = Math.Sqrt((vertexlist(i).y - yo) ^ 2 + (vertexlist(i).x - xo) ^ 2 + (vertexlist(i).z - zo) ^ 2)
            tmpnodeid = vertexlist(i).id
            tmpnodex = vertexlist(i).x
            tmpNodey = vertexlist(i).y
            tmpNodez = vertexlist(i).z
            For j = i - 1 To 0 Step -1
                If -(Math.Sqrt((vertexlist(j).y - yo) ^ 2 + (vertexlist(j).x - xo) ^ 2 + (vertexlist(j).z - zo) ^ 2)) <= -k Then
                    Exit For
                Else
                    ' Only id and coordinates are moved between slots. L, Rx, Ry and Rz stay with
                    ' the slot, not with the point.
                    vertexlist(j + 1).y = vertexlist(j).y
                    vertexlist(j + 1).id = vertexlist(j).id
                    vertexlist(j + 1).x = vertexlist(j).x
                    vertexlist(j + 1).z = vertexlist(j).z
                End If
            Next
            ' If the inner loop finishes without exiting, j is -1, so the saved node goes into
            ' slot 0.
            vertexlist(j + 1).y = tmpNodey
            vertexlist(j + 1).x = tmpnodex
            vertexlist(j + 1).z = tmpNodez
            vertexlist(j + 1).id = tmpnodeid
        Next
    End Sub
End Module
