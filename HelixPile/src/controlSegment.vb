Class controlSegment
    Public actualsegment As MeshPolySegment 'the main mesh segment
    Public linings As List(Of segmentLining) 'list of linings
    Public AreasBelonging As List(Of Integer) 'list of integer for areas belonging to this segment
    Sub New()
        actualsegment = New MeshPolySegment
        linings = New List(Of segmentLining)
        AreasBelonging = New List(Of Integer)
    End Sub
    ''' <summary>
    ''' Builds a new controlSegment from copies of the main segment and of each lining, made with
    ''' their own copyme; AreasBelonging is not carried over, so the copy starts with an empty list.
    ''' </summary>
    Public Function copyme()
        Dim newk = New controlSegment()
        newk.actualsegment = actualsegment.copyme()

        For v = 0 To linings.Count - 1
            newk.linings.Add(linings.Item(v).copyme())
        Next
        Return newk
    End Function
    ''' <summary>
    ''' Passes the stage count to every lining; the main segment is not resized here.
    ''' </summary>
    Public Sub redimStg(nstages As Integer)
        For v = 0 To linings.Count - 1
            linings.Item(v).redimStg(nstages)
        Next
    End Sub
    ''' <summary>
    ''' Writes one element named by the caller with an ID attribute, then nests the main segment and
    ''' each lining inside it, passing the same ID down to each.
    ''' </summary>
    Public Sub WriteToXML(ByRef name As String, ByRef v As Xml.XmlWriter, ByRef ID As String)
        v.WriteStartElement(name)
        v.WriteAttributeString("ID", ID)
        actualsegment.WriteToXML(v, ID)
        For i = 0 To linings.Count - 1
            linings(i).WriteToXML(v, ID)
        Next
        v.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Linings are cleared first so that reading again replaces them rather than adding duplicates;
    ''' the main segment is read into the existing instance, and child nodes with any other name are
    ''' skipped.
    ''' </summary>
    Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
        linings.Clear()
        For Each node As Xml.XmlNode In xl
            Select Case node.LocalName
                Case "MeshPolySegment"
                    actualsegment.ReadFromXML(node.ChildNodes)
                Case "segmentLining"
                    Dim actsegm = New segmentLining()
                    actsegm.ReadFromXML(node.ChildNodes)
                    linings.Add(actsegm)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Each node of the main segment becomes one point in the same order, shifted by Xoff and Yoff.
    ''' </summary>
    Public Function GetPerimeterLine(ByRef Xoff As Double, ByRef Yoff As Double) As MOD_Tunnels.PerimeterLine
        Dim act = New MOD_Tunnels.PerimeterLine()
        For u = 0 To actualsegment.n.Count - 1
            act.pt.Add(New MODgraphs.Dpoint() With {.X = actualsegment.n(u).x + Xoff, .Y = actualsegment.n(u).y + Yoff})
        Next
        Return act
    End Function
    ''' <summary>
    ''' Builds a closed outline of a band of the given thickness along the segment's nodes and
    ''' appends it to xf and yf; at least two nodes are needed, because the first node also reads
    ''' the second.
    ''' </summary>
    Public Sub GetPolygon(ByRef thickness As Double, ByRef xf As List(Of Double), ByRef yf As List(Of Double), Optional ByRef offset As Double = 0.0#)
        Dim Xp(actualsegment.n.Count - 1) As Double
        Dim Yp(actualsegment.n.Count - 1) As Double
        For k = 0 To actualsegment.n.Count - 1
            Xp(k) = actualsegment.n(k).x
            Yp(k) = actualsegment.n(k).y
        Next
        Dim xin(Xp.GetUpperBound(0)) As Double
        Dim yin(Xp.GetUpperBound(0)) As Double
        Dim xout(Xp.GetUpperBound(0)) As Double
        Dim yout(Xp.GetUpperBound(0)) As Double
        Dim xp1((Xp.GetUpperBound(0) + 1) * 2 - 1) As Double
        Dim yp1((Xp.GetUpperBound(0) + 1) * 2 - 1) As Double
        ' The two end nodes are projected onto the parallel lines of their single adjacent edge,
        ' while each inner node is the intersection of the parallel lines of the edges before and
        ' after it, giving a mitred corner.
        For k = 0 To Xp.GetUpperBound(0)
            If k = 0 Then
                Dim in1 = New lineFirstdegree(Xp(k), Xp(k + 1), Yp(k), Yp(k + 1))
                Dim lin1 As lineFirstdegree, lin2 As lineFirstdegree
                in1.getParallelLines(thickness, lin1, lin2, offset)
                lin1.pointInLineVertical(Xp(k), Yp(k), xin(k), yin(k))
                lin2.pointInLineVertical(Xp(k), Yp(k), xout(k), yout(k))
            ElseIf k = Xp.GetUpperBound(0) Then
                Dim in1 = New lineFirstdegree(Xp(k - 1), Xp(k), Yp(k - 1), Yp(k))
                Dim lin1 As lineFirstdegree, lin2 As lineFirstdegree
                in1.getParallelLines(thickness, lin1, lin2, offset)
                lin1.pointInLineVertical(Xp(k), Yp(k), xin(k), yin(k))
                lin2.pointInLineVertical(Xp(k), Yp(k), xout(k), yout(k))
            Else
                Dim in1As = New lineFirstdegree(Xp(k - 1), Xp(k), Yp(k - 1), Yp(k))
                Dim lin1 As lineFirstdegree, lin2 As lineFirstdegree
                in1As.getParallelLines(thickness, lin1, lin2, offset)

                Dim in2 As New lineFirstdegree(Xp(k), Xp(k + 1), Yp(k), Yp(k + 1))
                Dim lin3 As lineFirstdegree, lin4 As lineFirstdegree
                in2.getParallelLines(thickness, lin3, lin4, offset)
                lin1.getIntersection(lin3, xin(k), yin(k))
                lin2.getIntersection(lin4, xout(k), yout(k))
            End If
        Next
        ' Inner points fill the first half in order and outer points fill the second half in
        ' reverse, so the array traces one ring; with 3 nodes the 6 slots hold in0, in1, in2,
        ' out2, out1, out0.
        For k = 0 To Xp.GetUpperBound(0)
            xp1(k) = xin(k)
            yp1(k) = yin(k)
            xp1((Xp.GetUpperBound(0) + 1) * 2 - 1 - k) = xout(k)
            yp1((Xp.GetUpperBound(0) + 1) * 2 - 1 - k) = yout(k)
        Next
        ' Points are appended, so anything already in the caller's lists is kept in front of the
        ' outline.
        For k = 0 To xp1.GetUpperBound(0)
            xf.Add(xp1(k))
            yf.Add(yp1(k))
        Next
    End Sub
End Class
