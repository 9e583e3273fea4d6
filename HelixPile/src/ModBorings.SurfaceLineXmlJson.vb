' Gives SurfaceLine, a polyline held in the PT point array with per-stage property arrays, its
' geometry clean-up and its XML, JSON and dictionary forms. The two InternalPointsIntersect
' overloads collect crossings between the line's segments and another polyline, dropping repeats
' and hits at the line's own end points. The ground overload also returns which PT segment each
' hit lies on, and AdjustLineForInternalIntersectionPoints takes those two parallel lists and
' trims PT, DXi and DYi at the first or last hit. WriteListToXML and WriteToXML emit each line as
' a SurfaceLine element that ReadXMLlist and ReadFromXML read back, with array sizes stored as
' upper bounds and -1 meaning none. ToJSON and ToDictionary build the same keyed view, and the
' module also declares the Cluster and Surface structures.
Partial Module ModBorings
    Partial Public Class SurfaceLine


        ''' <summary>
        ''' Tests every segment PT(i)-PT(i+1) against every segment of PT2, so with n and m points
        ''' it makes (n-1)*(m-1) calls, and hits are gathered in PT segment order. A null PT or PT2
        ''' returns an empty list. After ListRemoveDuplicates, only the first hit is dropped when
        ''' its X matches PT(0).X to 4 decimals, and only the last when its X matches the final
        ''' point's X; Y is not compared here, unlike the ground overload.
        ''' </summary>
        Public Function InternalPointsIntersect(ByRef PT2() As MODgraphs.Dpoint) As List(Of MODgraphs.Dpoint)
            Dim RR As New List(Of MODgraphs.Dpoint)
            If PT IsNot Nothing Then
                If PT2 IsNot Nothing Then
                    Dim PInt As MODgraphs.Dpoint
                    Dim JL As Integer = -1
                    JL = PT.GetUpperBound(0)
                    For i = 0 To JL - 1
                        For J = 0 To PT2.GetUpperBound(0) - 1
                            If LineSegmentsIntesect(PT(i), PT(i + 1), PT2(J), PT2(J + 1), PInt.X, PInt.Y) = True Then
                                RR.Add(PInt)
                            End If
                        Next
                    Next
                    If RR.Count > 0 Then
                        ListRemoveDuplicates(RR)
                        ' RR is non-empty here, so RR(0) exists; a hit at the line's start X is
                        ' not reported as an internal crossing.
                        If Math.Round(RR(0).X, 4) = Math.Round(PT(0).X, 4) Then
                            RR.RemoveAt(0)
                        End If
                        ' The first removal can empty a one-item list, hence the second count
                        ' check before reading the last entry.
                        If RR.Count > 0 Then
                            Dim ii As Integer = RR.Count - 1
                            If Math.Round(RR(ii).X, 4) = Math.Round(PT(JL).X, 4) Then
                                RR.RemoveAt(ii)
                            End If
                        End If
                    End If
                End If
            End If
            Return RR
        End Function

        ''' <summary>
        ''' Same search against a ground polyline given as parallel Xground and Yground arrays, so
        ''' Yground must have at least as many entries as Xground. Iint is cleared and then kept
        ''' parallel to the returned list: Iint(k) is the PT segment index i whose segment
        ''' PT(i)-PT(i+1) produced hit k, which is what AdjustLineForInternalIntersectionPoints
        ''' reads. A null PT or Xground gives an empty list and an empty Iint.
        ''' </summary>
        Public Function InternalPointsIntersect(ByRef Xground() As Double, ByRef Yground() As Double, ByRef Iint As List(Of Integer)) As List(Of MODgraphs.Dpoint)
            Dim RR As New List(Of MODgraphs.Dpoint)
            Iint.Clear()
            If PT IsNot Nothing Then
                If Xground IsNot Nothing Then
                    Dim PInt As MODgraphs.Dpoint
                    Dim JL As Integer = -1
                    JL = PT.GetUpperBound(0)
                    For i = 0 To JL - 1
                        For J = 0 To Xground.GetUpperBound(0) - 1
                            ' Ground segment J is rebuilt as two points for each PT segment, since
                            ' LineSegmentsIntesect takes point pairs.
                            Dim pp1 As MODgraphs.Dpoint
                            Dim pp2 As MODgraphs.Dpoint
                            pp1.X = Xground(J)
                            pp1.Y = Yground(J)
                            pp2.X = Xground(J + 1)
                            pp2.Y = Yground(J + 1)
                            If LineSegmentsIntesect(PT(i), PT(i + 1), pp1, pp2, PInt.X, PInt.Y) = True Then
                                RR.Add(PInt)
                                Iint.Add(i)
                            End If
                        Next
                    Next
                    If RR.Count > 0 Then
                        ' Walks backwards and drops any entry whose IndexOf finds an earlier equal
                        ' entry, together with its Iint, so the first occurrence survives; index 0
                        ' is never visited, so at least one hit remains for the checks below.
                        For i = RR.Count - 1 To 1 Step -1
                            If RR.IndexOf(RR(i)) < i Then
                                RR.RemoveAt(i)
                                Iint.RemoveAt(i)
                            End If
                        Next
                        ' Only X is compared for the start point, to 4 decimals.
                        If Math.Round(RR(0).X, 4) = Math.Round(PT(0).X, 4) Then
                            RR.RemoveAt(0)
                            Iint.RemoveAt(0)
                        End If
                        If RR.Count > 0 Then
                            ' Unlike the start check, every hit matching the last point in both X
                            ' and Y is removed, scanning backwards so removals do not shift
                            ' entries still to be checked.
                            For i = RR.Count - 1 To 0 Step -1
                                If Math.Round(RR(i).X, 4) = Math.Round(PT(JL).X, 4) And
                                    Math.Round(RR(i).Y, 4) = Math.Round(PT(JL).Y, 4) Then
                                    RR.RemoveAt(i)
                                    Iint.RemoveAt(i)
                                End If
                            Next
                        End If
                    End If
                End If
            End If
            Return RR
        End Function

        ''' <summary>
        ''' Cuts the line at a crossing found by the ground overload of InternalPointsIntersect,
        ''' whose PTint and Iint must still be parallel; DXi and DYi are resized or trimmed
        ''' alongside PT so they stay the same length. MySIDE = 1 keeps the part up to the first
        ''' crossing; any other value works on the last crossing and trims the part before it. An
        ''' empty Iint leaves everything unchanged.
        ''' </summary>
        Public Sub AdjustLineForInternalIntersectionPoints(ByRef PTint As List(Of MODgraphs.Dpoint), ByRef Iint As List(Of Integer), ByRef MySIDE As Integer, ByRef DXi() As Double, ByRef DYi() As Double)
            If Iint.Count <> 0 Then
                'can we have more than one intersection points with the previous line?
                Dim i1 As Integer = 4 'number of digits on confirming that we are on the same point
                Dim kk As Integer
                If MySIDE = 1 Then
                    ' When the first crossing sits on the start vertex of its segment, the line
                    ' ends at that vertex: PT, DXi and DYi are cut to Iint(0)+1 entries.
                    If Math.Round(PTint(0).X, i1) = Math.Round(PT(Iint(0)).X, i1) And
                        Math.Round(PTint(0).Y, i1) = Math.Round(PT(Iint(0)).Y, i1) Then
                        ReDim Preserve PT(Iint(0))
                        ReDim Preserve DXi(Iint(0))
                        ReDim Preserve DYi(Iint(0))
                    Else
                        ' Otherwise the line is cut one point later and that last point is moved
                        ' onto the crossing. Example: with PT(0..4) and a crossing inside segment
                        ' 1, kk = 2, PT keeps three points and PT(2) becomes the crossing, while
                        ' DXi(2) and DYi(2) keep their old values.
                        If Iint(0) < PT.GetUpperBound(0) Then
                            kk = Iint(0) + 1
                            ReDim Preserve PT(kk)
                            PT(kk).X = PTint(0).X
                            PT(kk).Y = PTint(0).Y
                            ReDim Preserve DXi(kk)
                            ReDim Preserve DYi(kk)
                        End If
                    End If
                Else
                    ' This side uses the last crossing, with kk indexing both PTint and Iint.
                    kk = PTint.Count - 1
                    If Math.Round(PTint(kk).X, i1) = Math.Round(PT(Iint(kk)).X, i1) And
                        Math.Round(PTint(kk).Y, i1) = Math.Round(PT(Iint(kk)).Y, i1) Then
                        ' Indices from Iint(kk)-1 down to 0 go to RemovePoint and Array_RemoveItem
                        ' in descending order, so each removal leaves the lower indices still to
                        ' be visited in place.
                        For i = Iint(kk) - 1 To 0 Step -1
                            RemovePoint(Me, i)
                            Array_RemoveItem(DXi, i)
                            Array_RemoveItem(DYi, i)
                        Next
                    Else
                        If Iint(kk) < PT.GetUpperBound(0) Then
                            ' Math.Max keeps the overwritten index at 0 when the crossing lies on
                            ' the first segment; the crossing is written into PT(iLL), and indices
                            ' iLL-2 down to 0 are then passed to the removal helpers.
                            Dim iLL As Integer = Math.Max(Iint(kk) - 1, 0)
                            PT(iLL).X = PTint(kk).X
                            PT(iLL).Y = PTint(kk).Y
                            If iLL - 2 >= 0 Then
                                For i = iLL - 2 To 0 Step -1
                                    RemovePoint(Me, i)
                                    Array_RemoveItem(DXi, i)
                                    Array_RemoveItem(DYi, i)
                                Next
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes one wrapper element named GENNAME carrying ID, with a SurfaceLine child per list
        ''' entry whose ID is its 0-based position; a null list still produces the empty wrapper,
        ''' which ReadXMLlist reads back as an empty list.
        ''' </summary>
        Public Shared Sub WriteListToXML(ByRef w As Xml.XmlWriter, ByRef SL As List(Of SurfaceLine), ByRef GENNAME As String, ByRef ID As String)
            Dim iST As Integer
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            iST = -1
            If SL IsNot Nothing Then
                For Each SLgen In SL
                    iST += 1
                    SLgen.WriteToXML(w, iST, "SurfaceLine")
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Counts are written as upper bounds, so -1 means the array is Nothing and 0 means one
        ''' entry, and ReadFromXML relies on that. PropertyNames must have at least three entries,
        ''' and Property2 and Property3 at least as many as Property1, or the indexed reads throw.
        ''' </summary>
        Public Sub WriteToXML(ByRef X As Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "SurfaceLine")
            Dim i As Integer
            Dim iST As Integer
            X.WriteStartElement(GENNAME)
            X.WriteAttributeString("ID", ID)
            X.WriteElementString("MyName", MyName)
            X.WriteElementString("UseAllStages", UseAllStages)
            X.WriteElementString("ParametersUsed", ParametersUsed)
            X.WriteElementString("GeneralType", GeneralType)
            X.WriteElementString("OCR", OCR)
            iST = -1
            If Me.PT IsNot Nothing Then
                iST = Me.PT.GetUpperBound(0)
            End If
            ' Points is written before PointData so that ReadFromXML has sized PT before the point
            ' data arrives.
            X.WriteElementString("Points", iST)
            If iST >= 0 Then WriteDpointArrayToXML(X, Me.PT, "PointData", iST)
            X.WriteElementString("Index", Me.Index)
            X.WriteElementString("PropertyNames0", Me.PropertyNames(0))
            X.WriteElementString("PropertyNames1", Me.PropertyNames(1))
            X.WriteElementString("PropertyNames2", Me.PropertyNames(2))

            iST = -1
            If Me.IndexST Is Nothing Then
                X.WriteElementString("Stages", iST)
            Else
                iST = Me.IndexST.GetUpperBound(0)
                X.WriteElementString("Stages", iST)
                X.WriteStartElement("IndexStages")
                ' The ID attribute repeats the upper bound; ReadFromXML sizes IndexST from it
                ' rather than from Stages.
                X.WriteAttributeString("ID", iST)
                For i = 0 To iST
                    X.WriteElementString("IndexST", Me.IndexST(i))
                Next
                X.WriteEndElement()
            End If

            If Me.Property1 Is Nothing Then
                X.WriteElementString("PropertyN", -1)
            Else
                iST = Me.Property1.GetUpperBound(0)
                X.WriteElementString("PropertyN", iST)
                X.WriteStartElement("PropertyValues")
                X.WriteAttributeString("ID", iST)
                For i = 0 To iST
                    X.WriteStartElement("PropertyStage")
                    ' Each stage carries its own index so ReadFromXML can place values by ID
                    ' rather than by order.
                    X.WriteAttributeString("ID", i)
                    X.WriteElementString("Property1", Me.Property1(i))
                    X.WriteElementString("Property2", Me.Property2(i))
                    X.WriteElementString("Property3", Me.Property3(i))
                    X.WriteEndElement()
                Next
                X.WriteEndElement()
            End If
            X.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Clears SL first, then builds one SurfaceLine per node named SurfaceLine and skips other
        ''' names; wn should be the child nodes of the wrapper element written by WriteListToXML.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef SL As List(Of SurfaceLine))
            Dim SLgen As SurfaceLine
            SL.Clear()
            For Each childNode As Xml.XmlNode In wn
                Select Case childNode.LocalName
                    Case "SurfaceLine"
                        SLgen = New SurfaceLine
                        SLgen.ReadFromXML(childNode)
                        SL.Add(SLgen)
                End Select
            Next childNode
        End Sub

        ''' <summary>
        ''' Reads child elements by name, so their order mostly does not matter; fields with no
        ''' element keep their current values, except PT, which is reset to Nothing, and
        ''' PropertyNames, which becomes a fresh three-entry array. Dummy is shared by Points,
        ''' Stages, PropertyN and PropertyValues, so the PointData guard sees whichever of those was
        ''' read last; in the order WriteToXML writes, that is Points.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            Dim iST As Integer
            Dim i As Integer
            Dim j As Integer
            Dim Dummy As Integer = -1
            ReDim PropertyNames(2)
            Me.PT = Nothing
            For Each childNode As Xml.XmlNode In XL.ChildNodes
                Select Case childNode.LocalName
                    Case "MyName"
                        Me.MyName = childNode.InnerText
                    Case "UseAllStages"
                        Me.UseAllStages = CBool(childNode.InnerText)
                    Case "ParametersUsed"
                        Me.ParametersUsed = CInt(childNode.InnerText)
                    Case "GeneralType"
                        Me.GeneralType = CInt(childNode.InnerText)
                    Case "OCR"
                        Me.OCR = CDbl(childNode.InnerText)
                    Case "Points"
                        ' A stored -1 leaves PT as a zero-length array rather than Nothing, since
                        ' ReDim with upper bound -1 creates an empty array.
                        Dummy = childNode.InnerText
                        ReDim Me.PT(Dummy)
                    Case "PointData"
                        If Dummy >= 0 Then
                            ReadDpointArrayFromXML(childNode, Me.PT)
                        End If
                    Case "Index"
                        Me.Index = childNode.InnerText
                    Case "PropertyNames0"
                        Me.PropertyNames(0) = childNode.InnerText
                    Case "PropertyNames1"
                        Me.PropertyNames(1) = childNode.InnerText
                    Case "PropertyNames2"
                        Me.PropertyNames(2) = childNode.InnerText
                    Case "Stages"
                        Dummy = childNode.InnerText
                    Case "IndexStages"
                        ' IndexST is sized from the ID attribute and filled from the children in
                        ' document order, so the element must have at most ID+1 children.
                        iST = childNode.Attributes.Item("ID").InnerText
                        Me.IndexST = Nothing

                        If iST >= 0 Then

                            ReDim Me.IndexST(iST)
                            j = -1
                            For Each CHNODE As Xml.XmlNode In childNode.ChildNodes
                                j += 1
                                Me.IndexST(j) = CHNODE.InnerText
                            Next
                        End If
                    Case "PropertyN"
                        Dummy = childNode.InnerText
                    Case "PropertyValues"
                        ' Arrays are sized from the ID attribute and each PropertyStage writes at
                        ' its own ID, so stages may come in any order, and stages not present keep
                        ' default values.
                        Dummy = childNode.Attributes.Item("ID").InnerText
                        Me.Property1 = Nothing
                        Me.Property2 = Nothing
                        Me.Property3 = Nothing
                        If Dummy >= 0 Then
                            ReDim Me.Property1(Dummy)
                            ReDim Me.Property2(Dummy)
                            ReDim Me.Property3(Dummy)
                            For Each D1 As Xml.XmlNode In childNode.ChildNodes
                                Select Case D1.LocalName
                                    Case "PropertyStage"
                                        i = D1.Attributes.Item("ID").InnerText
                                        For Each D2 As Xml.XmlNode In D1.ChildNodes
                                            Select Case D2.LocalName
                                                Case "Property1"
                                                    Me.Property1(i) = D2.InnerText
                                                Case "Property2"
                                                    Me.Property2(i) = D2.InnerText
                                                Case "Property3"
                                                    Me.Property3(i) = D2.InnerText
                                            End Select
                                        Next
                                End Select
                            Next
                        End If
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Writes a single point as a Dpoint element with an ID attribute and X and Y children.
        ''' </summary>
        Public Sub DpointToXML(ByRef X As Xml.XmlWriter, ByRef D As MODgraphs.Dpoint, ByRef iD As String)
            X.WriteStartElement("Dpoint")
            X.WriteAttributeString("ID", iD)
            X.WriteElementString("X", D.X)
            X.WriteElementString("Y", D.Y)
            X.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Replaces PT with new points copied from P; an empty list leaves PT as Nothing, which
        ''' WriteToXML then stores as Points -1.
        ''' </summary>
        Public Sub ResetFromPointList(ByRef P As List(Of MODgraphs.Dpoint))

            PT = Nothing
            If P.Count <> 0 Then
                Dim IT As Integer = P.Count - 1
                ReDim PT(IT)
                For i = 0 To IT
                    PT(i) = New MODgraphs.Dpoint
                    PT(i).X = P(i).X
                    PT(i).Y = P(i).Y
                Next

            End If
        End Sub
        ''' <summary>
        ''' Compares each point with its predecessor for exact equality, without rounding, scanning
        ''' from the end so a removal at j does not move the points still to be compared. Returns
        ''' how many matches were found: for A, A, A, B the checks at j = 2 and j = 1 match and it
        ''' returns 2. Nothing or a single point returns 0.
        ''' </summary>
        Public Function RemoveConsecutiveIdenticalPoints() As Integer
            If PT Is Nothing Then Return 0
            If PT.GetUpperBound(0) = 0 Then Return 0
            Dim RR As Integer = 0
            For j = PT.GetUpperBound(0) To 1 Step -1
                If PT(j).X = PT(j - 1).X AndAlso PT(j).Y = PT(j - 1).Y Then
                    RemovePoint(Me, j)
                    RR += 1
                End If
            Next
            Return RR
        End Function

        ''' <summary>
        ''' Sums the removal counts over all lines, skipping Nothing entries; a null or empty list
        ''' returns 0.
        ''' </summary>
        Public Shared Function RemoveConsecutiveIdenticalPointsFromArray(ByRef L As List(Of SurfaceLine)) As Integer
            If L Is Nothing Then Return 0
            If L.Count = 0 Then Return 0
            Dim RR As Integer = 0
            For j = 0 To L.Count - 1
                If L(j) IsNot Nothing Then
                    RR += L(j).RemoveConsecutiveIdenticalPoints
                End If

            Next
            Return RR
        End Function


        ''' <summary>
        ''' Serializes, as indented JSON through Newtonsoft, the same keys ToDictionary gives for a
        ''' full view. stageIndices and points are left out when their arrays are Nothing or empty,
        ''' while properties is added whenever PropertyNames exists, even if it ends up empty.
        ''' </summary>
        Function ToJSON() As String
            Dim dict As New Dictionary(Of String, Object)

            ' Add basic properties
            dict.Add("name", Me.MyName)
            dict.Add("index", Me.Index)
            dict.Add("useAllStages", Me.UseAllStages)
            dict.Add("generalType", Me.GeneralType)
            dict.Add("ocr", Me.OCR)

            ' Add Stage Indices if not nothing
            If Me.IndexST IsNot Nothing AndAlso Me.IndexST.Length > 0 Then
                Dim stageIndices As New List(Of Integer)
                For Each idx As Integer In Me.IndexST
                    stageIndices.Add(idx)
                Next
                dict.Add("stageIndices", stageIndices)
            End If

            ' Add Parameters Used
            dict.Add("parametersUsed", Me.ParametersUsed)

            ' Add Property Names and Values if available
            If Me.PropertyNames IsNot Nothing Then
                Dim propertiesDict As New Dictionary(Of String, Object)
                For i As Integer = 0 To Me.PropertyNames.GetUpperBound(0)
                    ' Each non-empty name becomes a key whose value is the matching Property
                    ' array; entries of PropertyNames past index 2 are ignored, and two equal
                    ' names make Dictionary.Add throw.
                    If Not String.IsNullOrEmpty(Me.PropertyNames(i)) Then
                        Select Case i
                            Case 0 : propertiesDict.Add(Me.PropertyNames(i), Me.Property1)
                            Case 1 : propertiesDict.Add(Me.PropertyNames(i), Me.Property2)
                            Case 2 : propertiesDict.Add(Me.PropertyNames(i), Me.Property3)
                        End Select

                    End If
                Next
                dict.Add("properties", propertiesDict)
            End If

            ' Add PT (Points) if not nothing
            If Me.PT IsNot Nothing AndAlso Me.PT.Length > 0 Then
                Dim pointsArray As New List(Of Dictionary(Of String, Double))
                For Each point In Me.PT
                    Dim pointDict As New Dictionary(Of String, Double) From {
                        {"x", point.X},
                        {"y", point.Y}
                    }
                    pointsArray.Add(pointDict)
                Next
                dict.Add("points", pointsArray)
            End If

            ' Convert to JSON string and return
            Return Newtonsoft.Json.JsonConvert.SerializeObject(dict, Newtonsoft.Json.Formatting.Indented)
        End Function
        ''' <summary>
        ''' With OnlyPoints, returns just name and points; otherwise the same keys in the same order
        ''' as ToJSON. The property arrays go into the dictionary as references, so later changes to
        ''' Property1, Property2 or Property3 show through.
        ''' </summary>
        Function ToDictionary(Optional OnlyPoints As Boolean = False) As Dictionary(Of String, Object)
            Dim dict As New Dictionary(Of String, Object)

            ' Add basic properties
            dict.Add("name", Me.MyName)
            If OnlyPoints = True Then
                If Me.PT IsNot Nothing AndAlso Me.PT.Length > 0 Then
                    Dim pointsArray As New List(Of Dictionary(Of String, Double))
                    For Each point In Me.PT
                        Dim pointDict As New Dictionary(Of String, Double) From {
                        {"x", point.X},
                        {"y", point.Y}
                    }
                        pointsArray.Add(pointDict)
                    Next
                    dict.Add("points", pointsArray)
                End If
                Return dict

            Else

                dict.Add("index", Me.Index)
                dict.Add("useAllStages", Me.UseAllStages)
                dict.Add("generalType", Me.GeneralType)
                dict.Add("ocr", Me.OCR)

                ' Add Stage Indices if not nothing
                If Me.IndexST IsNot Nothing AndAlso Me.IndexST.Length > 0 Then
                    Dim stageIndices As New List(Of Integer)
                    For Each idx As Integer In Me.IndexST
                        stageIndices.Add(idx)
                    Next
                    dict.Add("stageIndices", stageIndices)
                End If

                ' Add Parameters Used
                dict.Add("parametersUsed", Me.ParametersUsed)

                ' Add Property Names and Values if available
                If Me.PropertyNames IsNot Nothing Then
                    Dim propertiesDict As New Dictionary(Of String, Object)
                    For i As Integer = 0 To Me.PropertyNames.GetUpperBound(0)
                        If Not String.IsNullOrEmpty(Me.PropertyNames(i)) Then
                            Select Case i
                                Case 0 : propertiesDict.Add(Me.PropertyNames(i), Me.Property1)
                                Case 1 : propertiesDict.Add(Me.PropertyNames(i), Me.Property2)
                                Case 2 : propertiesDict.Add(Me.PropertyNames(i), Me.Property3)
                            End Select

                        End If
                    Next
                    dict.Add("properties", propertiesDict)
                End If

                ' Add PT (Points) if not nothing
                If Me.PT IsNot Nothing AndAlso Me.PT.Length > 0 Then
                    Dim pointsArray As New List(Of Dictionary(Of String, Double))
                    For Each point In Me.PT
                        Dim pointDict As New Dictionary(Of String, Double) From {
                        {"x", point.X},
                        {"y", point.Y}
                    }
                        pointsArray.Add(pointDict)
                    Next
                    dict.Add("points", pointsArray)
                End If

                Return dict
            End If
        End Function

    End Class

    ''' <summary>
    ''' Copying a Cluster copies the references in Px and Pz, so both copies share the same arrays.
    ''' </summary>
    Public Structure Cluster
        Dim IsAuto As Boolean
        Dim TouchesWall As Boolean
        Dim Px() As Double
        Dim Pz() As Double
        Dim SoilN As Integer

    End Structure

    ''' <summary>
    ''' Px and Pz are declared As Object, so their elements can hold any type and reads need a
    ''' conversion.
    ''' </summary>
    Public Structure Surface
        Dim IsAuto As Boolean
        Dim Px() As Object
        Dim Pz() As Object

    End Structure


End Module
