' Defines geometry helpers: NODE_VAR, a named X/Y point with a Z array; Plane, a point and
' direction vector; IntersectionInfo, a path crossing record; and Plane3D, built from three 3D
' points. NODE_VAR tags come from one shared counter, and its shared methods search lists by tag,
' find extents, clone lists and drop one Z entry from every node. Plane can shift its point along
' its direction or become a vertical plane through two nodes. Plane3D turns its three points into
' a normal and constant term.
Partial Module Mod_Math



    Public Class NODE_VAR ' Punto memorizzato con nomi e variabili

        Public Name As String
        Public TAG As String

        Public X As Double
        Public Y As Double
        ''' <summary>
        ''' Per-node value array; DeleteStage removes a single entry by index from it.
        ''' </summary>
        Public Z() As Double

        ''' <summary>
        ''' Shared by all instances, so tags continue numbering across every node, e.g. NV_1, NV_2,
        ''' NV_3.
        ''' </summary>
        Public Shared CounterNextTag As Integer

        ''' <summary>
        ''' impostare TRUE se necessita aggiungere automaticamente un TAG
        ''' </summary>
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag Then TAG = SetNextTag()
        End Sub


        Public Function Clone(ByVal OptCopyTag As Boolean) As NODE_VAR
            ' Made with False so no counter tag is consumed; the tag is copied only when
            ' OptCopyTag is True, otherwise it stays unset.
            Dim R As New NODE_VAR(False)
            R.Name = Name
            R.X = X
            R.Y = Y
            Array_Copy(Z, R.Z)
            If OptCopyTag Then
                R.TAG = TAG
            End If
            Return R
        End Function


        Public Shared Function SetNextTag() As String
            CounterNextTag += 1
            Return "NV_" & CounterNextTag
        End Function


        ''' <summary>
        ''' restituisce il nodo sulla cui proprietà TAG corrisponde a TAG_TO_MATCH
        ''' </summary>
        Public Shared Function ReturnNodeIndexFromTag(ByRef NN As List(Of NODE_VAR), ByRef TAG_TO_MATCH As String) As Integer
            If NN Is Nothing Then Return -1
            If NN.Count = 0 Then Return -1
            For k As Integer = 0 To NN.Count - 1
                If NN(k).TAG = TAG_TO_MATCH Then
                    Return k
                End If
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Returns an empty string instead of failing for a Nothing or empty list, or an index
        ''' outside 0..Count-1.
        ''' </summary>
        Public Shared Function ReturnNodeTagFromIndex(ByRef NN As List(Of NODE_VAR), ByRef i As Integer) As String
            If NN Is Nothing Then Return ""
            If NN.Count = 0 Then Return ""
            If i < 0 Then Return ""
            If i > NN.Count - 1 Then Return ""
            Return NN.Item(i).TAG
        End Function


        ''' <summary>
        ''' Restituisce gli estremi rettangolari di una serie di nodi
        ''' </summary>
        ''' <param name="L">lista dei nodi contenenti le coordinate</param>  
        ''' <param name="OptResetVals">Impostare TRUE se iniziare con il primo nodo come riferimento ed ignorare gli eventuali estremi minimi e massimi già immessi</param>      
        Public Shared Sub FindMaxMinXY(ByRef L As List(Of NODE_VAR), ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zMIN As Double, ByRef Zmax As Double, Optional OptResetVals As Boolean = True)
            ' An empty list leaves all outputs untouched.
            If L.Count = 0 Then Exit Sub
            ' With False the caller's values seed the search, so extents can accumulate over
            ' several lists.
            If OptResetVals Then
                xmin = L(0).X
                xmax = xmin
                ymin = L(0).Y
                ymax = ymin

                If L(0).Z IsNot Nothing Then
                    zMIN = Array_FindMin(L(0).Z)
                    Zmax = zMIN
                End If
            End If
            ' Example with reset: nodes (1,5) and (3,2) give xmin 1, xmax 3, ymin 2, ymax 5.
            For i As Integer = 0 To L.Count - 1
                xmin = Math.Min(L(i).X, xmin)
                xmax = Math.Max(xmax, L(i).X)
                ymin = Math.Min(L(i).Y, ymin)
                ymax = Math.Max(L(i).Y, ymax)
                ' Z extents are tracked only when the first node has a Z array; every node's Z is
                ' then read.
                If L(0).Z IsNot Nothing Then
                    zMIN = Math.Min(Array_FindMin(L(i).Z), zMIN)
                    Zmax = Math.Max(Array_FindMax(L(i).Z), Zmax)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Clones keep their tags, so tag lookups on the copy find the same nodes.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of NODE_VAR)) As List(Of NODE_VAR)
            Dim out As New List(Of NODE_VAR)
            For Each item As NODE_VAR In L
                out.Add(item.Clone(True))
            Next
            Return out
        End Function


        ''' <summary>
        ''' Same search as ReturnNodeIndexFromTag, but returns the node itself or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef NN As List(Of NODE_VAR), ByRef TAG_TO_MATCH As String) As NODE_VAR
            If NN Is Nothing Then Return Nothing
            If NN.Count = 0 Then Return Nothing
            For k As Integer = 0 To NN.Count - 1
                If NN(k).TAG = TAG_TO_MATCH Then
                    Return NN(k)
                End If
            Next
            Return Nothing
        End Function


        ''' <summary>
        ''' Calls the instance DeleteStage on each node, so all Z arrays lose the same index.
        ''' </summary>
        Public Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of NODE_VAR))
            For Each t As NODE_VAR In L
                t.DeleteStage(MyN)
            Next
        End Sub


        Public Sub DeleteStage(ByRef MyN As Integer)
            Array_RemoveItem(Z, MyN)
        End Sub


    End Class


    Public Class Plane


        Public Name As String

        Public x As Double
        Public y As Double
        Public z As Double

        Public i As Double
        Public j As Double
        Public k As Double


        ''' <summary>
        ''' Moves the point by OFF times (i,j,k); the shift equals OFF only when the direction has
        ''' unit length.
        ''' </summary>
        Public Sub ParallelOffset(ByVal OFF As Object)
            x += i * OFF
            y += j * OFF
            z += k * OFF
        End Sub


        Public Sub SetVerticalFromTwoPoints(ByVal N1 As MOD_NodeClass.NODE, ByVal N2 As MOD_NodeClass.NODE)
            x = N1.X
            y = N1.Y
            z = N1.Z ' del piano
            ' A zero k keeps the direction horizontal, so the plane through N1 is vertical.
            k = 0.0
            Try
                Dim AngleNode As Double = Mod_Math.FindAnglefromX(N2.X, N2.Y, N1.X, N1.Y)
                ' A quarter turn gives a direction perpendicular to the line between the nodes; if
                ' the angle is 0 the direction becomes (0,-1,0).
                AngleNode += -Math.PI / 2 ' ortogonale
                i = Math.Cos(AngleNode)
                j = Math.Sin(AngleNode)
            Catch ex As Exception

            End Try
        End Sub


    End Class

    ''' <summary>
    ''' Result of one crossing between a cut and a path.
    ''' </summary>
    Public Structure IntersectionInfo
        ''' <summary>
        ''' Punto di incrocio
        ''' </summary>
        Public Point As MODgraphs.Dpoint
        ''' <summary>
        ''' Distanza curvilinea del punto dall'inizio del percorso
        ''' </summary>
        Public PathPosition As Double
        ''' <summary>
        ''' Numero progressivo del segmento del percorso su cui insiste il punto
        ''' </summary>
        Public CutSegmentIndex As Integer
    End Structure

    Public Class Plane3D
        Public Property N1 As MOD_RC_Slab.Node3D
        Public Property N2 As MOD_RC_Slab.Node3D
        Public Property N3 As MOD_RC_Slab.Node3D
        Public Property Normal As MOD_RC_Slab.Node3D
        Public Property D As Double
        Public Sub New(n1 As MOD_RC_Slab.Node3D, n2 As MOD_RC_Slab.Node3D, n3 As MOD_RC_Slab.Node3D)
            Me.N1 = n1.Clone
            Me.N2 = n2.Clone
            Me.N3 = n3.Clone
            Dim v1 As New MOD_RC_Slab.Node3D(n2.X - n1.X, n2.Y - n1.Y, n2.Z - n1.Z)
            Dim v2 As New MOD_RC_Slab.Node3D(n3.X - n1.X, n3.Y - n1.Y, n3.Z - n1.Z)

            ' Calcolo prodotto vettoriale (x -> y -> z)
            Me.Normal = New MOD_RC_Slab.Node3D(v1.Y * v2.Z - v1.Z * v2.Y,
                                    v1.Z * v2.X - v1.X * v2.Z,
                                    v1.X * v2.Y - v1.Y * v2.X)

            ' Calcolo termine noto D
            Me.D = -(Me.Normal.X * n1.X + Me.Normal.Y * n1.Y + Me.Normal.Z * n1.Z)
        End Sub
    End Class

End Module
