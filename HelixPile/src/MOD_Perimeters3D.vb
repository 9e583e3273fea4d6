' Closed or open outlines are kept as ordered lists of references into two node lists, the fixed
' NODE list and the variable NODE_VAR list. Each reference holds an index, a node tag and a flag
' saying which list it points into. Every geometric query (length, area, orientation, containment,
' drawing, extents) resolves these references against the lists passed in at call time, so a
' perimeter holds no coordinates of its own. XML writers and readers persist perimeters together
' with a shared tag counter. Further methods keep references consistent after nodes are deleted or
' renumbered, and join two open perimeters that share end positions into one closed outline.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports HelixPile.MODgraphs
Imports HelixPile.MODprojectInfo

Module MOD_Perimeters3D
    ''' <summary>
    ''' Two plan nodes with two integer and two double companions; only the nodes take part in the
    ''' intersection test below.
    ''' </summary>
    Public Class LineSegment
        Public N1 As NODE = New NODE(False)
        Public N2 As NODE = New NODE(False)
        Public Waler1 As Integer
        Public Waler2 As Integer
        Public Offset1 As Double
        Public Offset2 As Double
        ''' <summary>
        ''' Tests this segment against each segment of L in order and stops at the first crossing
        ''' found by LineSegmentsIntesect; the intersection point written into NINT is discarded. A
        ''' Nothing list gives False.
        ''' </summary>
        Public Function IntersectsOtherLines(ByRef L As List(Of LineSegment)) As Boolean
            If L Is Nothing Then Return False
            For Each L2 As LineSegment In L
                Dim NINT As New NODE(False)
                If LineSegmentsIntesect(N1, N2, L2.N1, L2.N2, NINT) = True Then Return True
            Next
            Return False
        End Function
    End Class

    ''' <summary>
    ''' One vertex of a perimeter: N1 is the index into either the fixed or the variable node list,
    ''' as chosen by IsVAR; NodeTAG names the same node in a form that survives reordering of that
    ''' list; OFF is a per-point double carried along through cloning and XML.
    ''' </summary>
    Public Class PerimeterPointInfo
        Public N1 As Integer
        Public NodeTAG As String
        Public OFF As Double
        Public IsVAR As Boolean
        ''' <summary>
        ''' Field-by-field copy; every field is a value type or a string, so the copy shares no
        ''' mutable state with the source.
        ''' </summary>
        Public Function clone() As PerimeterPointInfo
            Dim p As New PerimeterPointInfo
            p.N1 = N1
            p.NodeTAG = NodeTAG
            p.OFF = OFF
            p.IsVAR = IsVAR
            Return p
        End Function

        ''' <summary>
        ''' Builds a new list of cloned points, so edits to the result never reach the points of L.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of PerimeterPointInfo)) As List(Of PerimeterPointInfo)
            CloneList = New List(Of PerimeterPointInfo)
            For Each p1 As PerimeterPointInfo In L
                CloneList.Add(p1.clone)
            Next
        End Function

        ''' <summary>
        ''' Writes one point as an element named GENNAME with an ID attribute and one child element
        ''' per field; the numeric and Boolean fields become text through Visual Basic's implicit
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "PerimeterPointInfo")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("N1", N1)
            wn.WriteElementString("NodeTAG", NodeTAG)
            wn.WriteElementString("OFF", OFF)
            wn.WriteElementString("IsVAR", IsVAR)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Counterpart of WriteToXML: takes the child nodes of one point element and converts each
        ''' known child's text back to the field's type; unknown children are ignored and missing
        ''' ones leave the field unchanged.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "N1" : N1 = xN.InnerText
                    Case "NodeTAG" : NodeTAG = xN.InnerText
                    Case "OFF" : OFF = xN.InnerText
                    Case "IsVAR" : IsVAR = xN.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Wraps the list in an element named GENNAME, but each item is always written as
        ''' "PerimeterPointInfo", which is the only child name ReadXMLlist accepts. Items get IDs
        ''' "0", "1", "2" and so on in list order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of PerimeterPointInfo), Optional ByRef GENNAME As String = "PerimeterPointInfoList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim nn As Integer = -1
            For Each p As PerimeterPointInfo In L
                nn += 1
                Dim ID As String = nn
                p.WriteToXML(w, ID, "PerimeterPointInfo")
            Next
            w.WriteEndElement()
        End Sub



        ''' <summary>
        ''' Empties L first, then appends one point per "PerimeterPointInfo" child in document
        ''' order, so the list order matches the written order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of PerimeterPointInfo))
            L.Clear()
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "PerimeterPointInfo"
                        Dim p As New PerimeterPointInfo
                        p.ReadXML(xN.ChildNodes)
                        L.Add(p)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Looks up the referenced node in the list chosen by IsVAR and copies its coordinates into
        ''' a new Node3D; a variable node contributes the first entry of its Z array. An index past
        ''' the end of the chosen list yields Nothing, which callers such as FindMatchingNodeIndex
        ''' treat as no match.
        ''' </summary>
        Public Function ReturnNode3D(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Node3D
            Select Case IsVAR
                Case False
                    If N1 <= NN.Count - 1 Then
                        Return New Node3D With {.X = NN(N1).X, .Y = NN(N1).Y, .Z = NN(N1).Z}
                    Else
                        Return Nothing
                    End If
                Case True
                    If N1 <= NV.Count - 1 Then
                        Return New Node3D With {.X = NV(N1).X, .Y = NV(N1).Y, .Z = NV(N1).Z(0)}
                    Else
                        Return Nothing
                    End If
                Case Else
                    Return Nothing
            End Select
        End Function
        ''' <summary>
        ''' Identity comparison on index, tag and list kind; OFF is deliberately not compared, so
        ''' two references to the same node with different offsets count as the same point.
        ''' </summary>
        Public Function Matches(ByRef P2 As PerimeterPointInfo) As Boolean
            If P2.N1 <> N1 Then Return False
            If P2.NodeTAG <> NodeTAG Then Return False
            If P2.IsVAR <> IsVAR Then Return False
            Return True
        End Function
    End Class
    ''' <summary>
    ''' An ordered outline of node references. IsOpen decides whether the last point joins back to
    ''' the first in length, drawing and orientation work. TAG is the perimeter's stable identifier,
    ''' used by ReturnFromTag and ReturnIndexFromTag.
    ''' </summary>
    Public Class Perimeter3D
        Public Name As String
        Public PTS As New List(Of PerimeterPointInfo)
        Public IsOpen As Boolean
        Public DetectPath As New DetectionPath
        Public TAG As String = ""
        ''' <summary>
        ''' Shared by every perimeter, so tags are unique across the whole program run; starting at
        ''' -1 makes the first tag "PER3DD_0". Its value is saved and restored with the perimeter
        ''' list so tags issued after loading continue past the saved ones.
        ''' </summary>
        Public Shared CounterNextItem As Integer = -1
        ''' <summary>
        ''' Pass False when the tag will be overwritten anyway (cloning, XML loading) so the shared
        ''' counter is not advanced needlessly.
        ''' </summary>
        Sub New(OptSetTag As Boolean)
            If OptSetTag = True Then
                TAG = GetNextTag()
            End If
        End Sub
        Public Shared Function GetNextTag() As String
            CounterNextItem += 1
            Return "PER3DD_" & CounterNextItem
        End Function
        ''' <summary>
        ''' n is the desired highest index, in the manner of ReDim Preserve, not a count. With 3
        ''' points (N0 = 2), n = 4 appends two blank points, while n = 0 removes indexes 2 and 1,
        ''' working from the end so earlier indexes stay valid. A negative n clears the list.
        ''' </summary>
        Public Sub RedimPreservePointList(ByRef n As Integer)
            If n < 0 Then
                PTS.Clear()
                Return
            End If
            Dim N0 As Integer
            N0 = PTS.Count - 1
            If N0 = n Then Return
            If n > N0 Then
                For i = N0 + 1 To n
                    PTS.Add(New PerimeterPointInfo)
                Next
            Else
                For i = N0 To n + 1 Step -1
                    PTS.RemoveAt(i)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Bounds-checked indexer: a Nothing list or an index outside 0 to Count-1 gives Nothing
        ''' instead of an exception.
        ''' </summary>
        Public Shared Function ReturnFromIndex(ByRef P3 As List(Of Perimeter3D), ByRef iPER As Integer) As Perimeter3D
            If P3 Is Nothing Then Return Nothing
            If iPER < 0 Then Return Nothing
            If iPER > P3.Count - 1 Then Return Nothing
            Return P3(iPER)
        End Function
        ''' <summary>
        ''' Copy takes its argument ByRef and replaces it with a fresh perimeter, so the object
        ''' created here is swapped for the one Copy builds. Name, IsOpen, TAG and a deep copy of
        ''' the points are carried over, and the clone keeps the original TAG.
        ''' </summary>
        Public Function Clone() As Perimeter3D
            Clone = New Perimeter3D(False)
            Copy(Clone)
        End Function
        Public Shared Function CloneList(ByRef L As List(Of Perimeter3D)) As List(Of Perimeter3D)
            CloneList = New List(Of Perimeter3D)
            For Each P3 As Perimeter3D In L
                CloneList.Add(P3.Clone)
            Next
        End Function

        ''' <summary>
        ''' Appends a reference with OFF left at zero.
        ''' </summary>
        Public Sub AddNode(ByRef NodeIndx As Integer, ByRef NODETAG As String, ByRef IsVAR1 As Boolean)
            Dim N1 As New PerimeterPointInfo
            N1.N1 = NodeIndx
            N1.NodeTAG = NODETAG
            N1.IsVAR = IsVAR1
            PTS.Add(N1)
        End Sub

        ''' <summary>
        ''' Assigns a new object to PER2 rather than filling the one passed in, so any caller
        ''' holding the old object keeps it unchanged.
        ''' </summary>
        Public Sub Copy(ByRef PER2 As Perimeter3D)
            Try
                PER2 = New Perimeter3D(False)
                PER2.Name = Name
                PER2.IsOpen = IsOpen
                PER2.TAG = TAG
                PER2.PTS = PerimeterPointInfo.CloneList(PTS)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Returns -1 only for an empty list; any other index out of range raises from the list.
        ''' </summary>
        Public Function N1(ByRef i As Integer) As Integer
            If PTS.Count = 0 Then Return -1
            Return PTS(i).N1
        End Function
        Public Function OFF(ByRef i As Integer) As Double
            Return PTS(i).OFF
        End Function
        Public Function IsVAR(ByRef i As Integer) As Boolean
            Return PTS(i).IsVAR
        End Function
        ''' <summary>
        ''' The "number" element holds the last index (Count - 1), not the count, so an empty list
        ''' writes -1. When P is Nothing, only the empty wrapper element is written, without the
        ''' counter.
        ''' </summary>
        Public Shared Sub WritePerimeters3Dtoxml(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P As List(Of Perimeter3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim nP As Integer = -1
            If P IsNot Nothing Then
                nP = P.Count - 1
                wn.WriteElementString("number", nP)
                wn.WriteElementString("CounterNextItem", CounterNextItem)
                If nP >= 0 Then
                    For i = 0 To nP
                        WritePerimeter3Dtoxml(wn, "Perimeter3d", i, P(i))
                    Next
                End If
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Always starts from a new list. Each "Perimeter3d" child becomes one perimeter in
        ''' document order; the saved "number" value is read but not used, so the count comes from
        ''' the children actually present.
        ''' </summary>
        Public Shared Sub ReadPerimeters3Dxml(ByRef wn As XmlNodeList, ByRef P As List(Of Perimeter3D))
            Dim nP As Integer = -1
            P = New List(Of Perimeter3D)
            P.Clear()
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "number" : Dim nCount As Integer = xN.InnerText
                    ' Restoring the shared counter here, before the perimeter elements that follow
                    ' it in the written layout, lets any tag generated below continue after the
                    ' saved ones.
                    Case "CounterNextItem" : CounterNextItem = xN.InnerText
                    Case "Perimeter3d"
                        P.Add(New Perimeter3D(False))
                        nP += 1
                        ReadPerimeter3Dxml(xN.ChildNodes, P(nP))
                        ' Perimeters saved without a tag receive a fresh one, so every loaded
                        ' perimeter can be found by tag.
                        If P(nP).TAG = "" Then P(nP).TAG = GetNextTag()
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes one perimeter; the point list goes under a "PTS" wrapper, which is the element
        ''' name the reader dispatches on.
        ''' </summary>
        Public Shared Sub WritePerimeter3Dtoxml(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P As Perimeter3D)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", P.Name)
            wn.WriteElementString("IsOpen", P.IsOpen)
            wn.WriteElementString("TAG", P.TAG)
            If P.PTS IsNot Nothing Then
                PerimeterPointInfo.WriteXMLlist(wn, P.PTS, "PTS")
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads either layout of point data: a "PTS" element of full point records, or three
        ''' parallel arrays "N1", "OFF" and "IsVAR" read by the array helpers. Array points are
        ''' appended after the loop and carry no NodeTAG.
        ''' </summary>
        Public Shared Sub ReadPerimeter3Dxml(ByRef wn As XmlNodeList, ByRef P As Perimeter3D)
            Dim arrN1() As Integer
            Dim arrOFF() As Double
            Dim ARRisVAR() As Boolean
            P.PTS = New List(Of PerimeterPointInfo)
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "Name" : P.Name = xN.InnerText
                    Case "TAG" : P.TAG = xN.InnerText
                    Case "PTS" : PerimeterPointInfo.ReadXMLlist(xN.ChildNodes, P.PTS)
                    Case "N1" : ReadIntegerArrayFromXML(xN, arrN1)
                    Case "OFF" : ReadDoubleArrayFromXML(xN, arrOFF)
                    Case "IsVAR" : ReadBooleanArrayFromXML(xN, ARRisVAR)
                    Case "IsOpen" : P.IsOpen = xN.InnerText


                End Select
            Next
            ' Array points are combined position by position, driven by the length of N1. If OFF
            ' or IsVAR is shorter or missing, the indexing raises, the catch ends the loop, and
            ' the points added so far are kept.
            If arrN1 IsNot Nothing Then
                If arrN1.GetUpperBound(0) >= 0 Then
                    Try
                        For i = 0 To arrN1.GetUpperBound(0)
                            Dim p1 As New PerimeterPointInfo
                            p1.N1 = arrN1(i)
                            p1.IsVAR = ARRisVAR(i)
                            p1.OFF = arrOFF(i)
                            P.PTS.Add(p1)
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Sub
        ''' <summary>
        ''' Removes the perimeter at index n; an out-of-range index is absorbed by the catch and
        ''' leaves the list unchanged.
        ''' </summary>
        Public Shared Sub Delete_Perimeter(ByRef PER As List(Of Perimeter3D), ByRef n As Integer)
            Try
                PER.RemoveAt(n)
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Applies the single-perimeter overload below to every perimeter in the list.
        ''' </summary>
        Public Shared Sub CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER As List(Of Perimeter3D))
            If PER Is Nothing Then Return
            For i = 0 To PER.Count - 1
                CheckForDeletedNode(NodeDELindx, IsVAR, PER(i))
            Next
            Return
        End Sub
        ''' <summary>
        ''' Collects the positions of every point that refers to the deleted node in the given list
        ''' kind, then removes them from the highest position down, so each removal leaves the
        ''' remaining collected positions valid. References to other nodes keep their old index
        ''' numbers here.
        ''' </summary>
        Public Shared Sub CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER As Perimeter3D)
            'checks starting off with the highest number nodes and working down the list
            If PER.PTS.Count = 0 Then Return
            Dim i As Integer
            Dim AL As New ArrayList
            For i = 0 To PER.PTS.Count - 1
                If PER.IsVAR(i) = IsVAR Then
                    If PER.N1(i) = NodeDELindx Then AL.Add(i)
                End If
            Next

            If AL.Count > 0 Then
                AL.Sort()
                For i = AL.Count - 1 To 0 Step -1
                    Dim ii As Integer = AL(i)
                    PER.PTS.RemoveAt(ii)
                Next
            End If
            Return
        End Sub

        ''' <summary>
        ''' Removes every fixed-node reference whose tag matches; the backward loop keeps unvisited
        ''' indexes valid after each RemoveAt. Variable-node references with the same tag are left
        ''' alone.
        ''' </summary>
        Public Sub RemoveNode(ByRef TagToRemove As String)
            For i = PTS.Count - 1 To 0 Step -1
                If PTS(i).IsVAR = False Then
                    If PTS(i).NodeTAG = TagToRemove Then PTS.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirror of RemoveNode for variable-node references.
        ''' </summary>
        Public Sub RemoveVariableNode(ByRef TagToRemove As String)
            For i = PTS.Count - 1 To 0 Step -1
                If PTS(i).IsVAR = True Then
                    If PTS(i).NodeTAG = TagToRemove Then PTS.RemoveAt(i)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Plan length of the outline: it sums the 2D distance between consecutive points and adds
        ''' the closing edge when the perimeter is closed. For a 10 by 10 square the result is 40
        ''' closed and 30 open. If a lookup raises, the catch leaves the function value at whatever
        ''' had been summed by then, zero if the failure came while gathering coordinates.
        ''' </summary>
        Public Function ReturnLength(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyOffset As Double) As Double
            Dim i As Integer
            Dim nn1 As Integer = PTS.Count - 1
            Dim x(nn1) As Double
            Dim y(nn1) As Double
            Try
                Dim N1(nn1) As Integer
                Dim N2(nn1) As Integer

                For i = 0 To nn1
                    If Me.IsVAR(i) = False Then
                        x(i) = NN(Me.N1(i)).X
                        y(i) = NN(Me.N1(i)).Y
                    Else
                        x(i) = NV(Me.N1(i)).X
                        y(i) = NV(Me.N1(i)).Y
                    End If
                Next
                ' The same arrays are passed to Offset_Path as both input and output, so the
                ' lengths below are measured on whatever it leaves in x and y.
                If MyOffset <> 0 Then
                    Offset_Path(x, y, x, y, MyOffset, IsOpen)
                End If

                For i = 1 To nn1
                    ReturnLength += Math.Sqrt((x(i) - x(i - 1)) ^ 2 + (y(i) - y(i - 1)) ^ 2)
                Next
                If IsOpen = False Then
                    i = nn1
                    ReturnLength += Math.Sqrt((x(i) - x(0)) ^ 2 + (y(i) - y(0)) ^ 2)
                End If
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Walks every edge, including the closing edge from the last point back to the first, and
        ''' sums AreaUnderLineSegment for each one; a total of zero or more reports True. A single
        ''' point reports True without any node lookup.
        ''' </summary>
        Public Function IsClockWise(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As Boolean
            Dim Area As Double
            Dim DefaultReturnValue As Boolean = False

            Dim i As Integer
            Dim N1 As Integer = PTS.Count - 1
            Dim x0, y0, x1, y1 As Double
            If N1 = 0 Then
                Return (True)
            Else
                i = 0
                If IsVAR(i) = False Then
                    x0 = NN(Me.N1(i)).X
                    y0 = NN(Me.N1(i)).Y
                Else
                    x0 = NV(Me.N1(i)).X
                    y0 = NV(Me.N1(i)).Y
                End If

                For i = 1 To N1
                    If IsVAR(i) = False Then
                        x1 = NN(Me.N1(i)).X
                        y1 = NN(Me.N1(i)).Y
                    Else
                        x1 = NV(Me.N1(i)).X
                        y1 = NV(Me.N1(i)).Y
                    End If
                    Area += AreaUnderLineSegment(x0, y0, x1, y1)
                    x0 = x1
                    y0 = y1
                Next
                i = 0
                If IsVAR(i) = False Then
                    x1 = NN(Me.N1(i)).X
                    y1 = NN(Me.N1(i)).Y
                Else
                    x1 = NV(Me.N1(i)).X
                    y1 = NV(Me.N1(i)).Y
                End If
                Area += AreaUnderLineSegment(x0, y0, x1, y1)
                If Area >= 0 Then
                    DefaultReturnValue = True
                End If
            End If
            Return (DefaultReturnValue)
        End Function


        ''' <summary>
        ''' With AskB the user is asked first, and a No answer leaves the order untouched. Reversing
        ''' the point list flips the direction in which the outline is traversed.
        ''' </summary>
        Sub ReverseOrder(Optional ByVal AskB As Boolean = False, Optional ByVal AddDescribe As String = "")
            If AskB = True Then
                Dim MyMsg As String = "Would you like to reverse the order of perimeter nodes?"
                If AddDescribe <> "" Then MyMsg = AddDescribe & vbCrLf & MyMsg
                If MsgBox(MyMsg, MsgBoxStyle.YesNo, ModMain.MyProgName & ":  Reverse node order?") = MsgBoxResult.No Then Exit Sub
            End If
            PTS.Reverse()
        End Sub
        ''' <summary>
        ''' Builds a screen-space path for the outline. World X maps to Xo + (x - Xmin) * SCLP, and
        ''' Y is flipped as Yo + (Ymax - y) * SCLP so that larger Y values appear higher on screen.
        ''' For example, with Xmin = 0, Ymax = 100, SCLP = 2, Xo = 10 and Yo = 20, the point (5, 30)
        ''' lands at pixel (20, 160). GRP is always replaced by a new path, which the caller must
        ''' dispose.
        ''' </summary>
        Public Sub GenerateGraphicsPath(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef GRP As GraphicsPath, ByRef MyOffset As Double)
            Dim i As Integer
            Dim nn1 As Integer = PTS.Count - 1
            Dim x(nn1) As Double
            Dim y(nn1) As Double
            GRP = New GraphicsPath
            Try
                Dim xP(nn1) As Integer
                Dim YP(nn1) As Integer


                For i = 0 To nn1
                    If Me.IsVAR(i) = False Then
                        x(i) = NN(Me.N1(i)).X
                        y(i) = NN(Me.N1(i)).Y
                    Else
                        x(i) = NV(Me.N1(i)).X
                        y(i) = NV(Me.N1(i)).Y
                    End If
                Next
                If MyOffset <> 0 Then
                    Offset_Path(x, y, x, y, MyOffset, IsOpen)
                End If
                ' The first point is projected before the loop because each loop step draws the
                ' line from the previous projected point to the current one.
                i = 0
                xP(i) = Xo + (x(i) - MyG.Xmin) * SCLP
                YP(i) = Yo + (MyG.Ymax - y(i)) * SCLP


                For i = 1 To nn1
                    xP(i) = Xo + (x(i) - MyG.Xmin) * SCLP
                    YP(i) = Yo + (MyG.Ymax - y(i)) * SCLP
                    GRP.AddLine(xP(i - 1), YP(i - 1), xP(i), YP(i))

                Next
                ' The closing line is only added for closed perimeters, so an open one yields a
                ' polyline.
                If IsOpen = False Then
                    GRP.AddLine(xP(nn1), YP(nn1), xP(0), YP(0))
                End If

            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Outlines the path in black, then fills it with MyColor. Both the brush and the path are
        ''' disposed in Finally, so failures inside the drawing calls do not leak GDI handles.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)
            Dim i As Integer
            Dim np As Integer = PTS.Count - 1
            Dim GRP As GraphicsPath = Nothing
            Dim SB As New SolidBrush(MyColor)
            Try
                GenerateGraphicsPath(NN, NV, MyG, MyI, Xo, Yo, SCLP, GRP, MyOffset)
                g.DrawPath(System.Drawing.Pens.Black, GRP)
                g.FillPath(SB, GRP)
            Catch ex As Exception

            Finally
                If GRP IsNot Nothing Then GRP.Dispose()
                SB.Dispose()
            End Try
        End Sub
        ''' <summary>
        ''' Resolves every point into a plan polygon and appends the first point again so the
        ''' polygon is explicitly closed before PointInPolygon. A perimeter with no point list or
        ''' fewer than three points reports every location as inside.
        ''' </summary>
        Public Function PointIsWithinPerimeter(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef x As Double, ByRef y As Double) As Boolean
            If PTS Is Nothing Then Return True
            Dim nPTS As Integer = PTS.Count - 1
            If nPTS < 2 Then Return True
            Dim i As Integer
            Dim p0 As Dpoint
            Dim p As Dpoint
            Dim Path As New List(Of Dpoint)
            For i = 0 To nPTS
                If IsVAR(i) = False Then
                    p.X = NN(N1(i)).X
                    p.Y = NN(N1(i)).Y
                Else
                    p.X = NV(N1(i)).X
                    p.Y = NV(N1(i)).Y
                End If
                Path.Add(p)
            Next
            i = 0
            If IsVAR(i) = False Then
                p0.X = NN(N1(i)).X
                p0.Y = NN(N1(i)).Y
            Else
                p0.X = NV(N1(i)).X
                p0.Y = NV(N1(i)).Y
            End If
            Path.Add(p0)
            PointIsWithinPerimeter = PointInPolygon(Path, x, y)
        End Function
        ''' <summary>
        ''' Resolves plan coordinates, applies the optional offset in place, and returns the value
        ''' from Region_Area; a failure during lookup falls into the catch and returns zero.
        ''' </summary>
        Public Function ReturnArea(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef MyOffset As Double) As Double
            Dim i As Integer
            Dim nn1 As Integer = PTS.Count - 1
            Dim x(nn1) As Double
            Dim y(nn1) As Double
            Try
                Dim N1(nn1) As Integer
                Dim N2(nn1) As Integer

                For i = 0 To nn1
                    If Me.IsVAR(i) = False Then
                        x(i) = NN(Me.N1(i)).X
                        y(i) = NN(Me.N1(i)).Y
                    Else
                        x(i) = NV(Me.N1(i)).X
                        y(i) = NV(Me.N1(i)).Y
                    End If
                Next
                If MyOffset <> 0 Then
                    Offset_Path(x, y, x, y, MyOffset, IsOpen)
                End If
                Dim GetClockWise As Boolean = True
                Return (Region_Area(x, y, GetClockWise))

            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Results come back through the ByRef arrays x1 and y1, which are resized to one entry per
        ''' point; the function's own return value is always Nothing. A lookup failure leaves the
        ''' remaining entries at zero.
        ''' </summary>
        Public Function GetPerimeterPlanCoordinates(ByRef MyOffset As Double, ByRef x1() As Double, ByRef y1() As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR))
            Dim i As Integer
            Dim nn1 As Integer = PTS.Count - 1

            ReDim x1(nn1)
            ReDim y1(nn1)
            Try
                Dim N1(nn1) As Integer
                Dim N2(nn1) As Integer
                For i = 0 To nn1
                    If Me.IsVAR(i) = False Then
                        x1(i) = NN(Me.N1(i)).X
                        y1(i) = NN(Me.N1(i)).Y
                    Else
                        x1(i) = NV(Me.N1(i)).X
                        y1(i) = NV(Me.N1(i)).Y
                    End If
                Next
                If MyOffset <> 0 Then
                    Offset_Path(x1, y1, x1, y1, MyOffset, IsOpen)
                End If
            Catch ex As Exception

            End Try

            Return (Nothing)
        End Function
        ''' <summary>
        ''' Like GetPerimeterPlanCoordinates but returns new NODE objects that also carry elevation.
        ''' The offset moves only X and Y, and Z comes from each node, using the first Z entry for
        ''' variable nodes. The list always has one node per point, even when a lookup failure left
        ''' later coordinates at zero.
        ''' </summary>
        Public Function GetPerimeterPlanNodes(ByRef MyOffset As Double, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR)) As List(Of NODE)
            Dim nn1 As Integer = PTS.Count - 1
            Dim x(nn1) As Double
            Dim y(nn1) As Double
            Dim z(nn1) As Double
            Try
                Dim N1(nn1) As Integer
                Dim N2(nn1) As Integer
                For i = 0 To nn1
                    If Me.IsVAR(i) = False Then
                        x(i) = NN(Me.N1(i)).X
                        y(i) = NN(Me.N1(i)).Y
                        z(i) = NN(Me.N1(i)).Z
                    Else
                        x(i) = NV(Me.N1(i)).X
                        y(i) = NV(Me.N1(i)).Y
                        z(i) = NV(Me.N1(i)).Z(0)
                    End If
                Next
                If MyOffset <> 0 Then
                    Offset_Path(x, y, x, y, MyOffset, IsOpen)
                End If
            Catch ex As Exception

            End Try
            GetPerimeterPlanNodes = New List(Of NODE)
            For i = 0 To nn1
                GetPerimeterPlanNodes.Add(New NODE(False) With {.X = x(i), .Y = y(i), .Z = z(i)})
            Next
            Return (GetPerimeterPlanNodes)
        End Function

        ''' <summary>
        ''' Elevation of the i-th point taken from the project's node lists; a variable node reports
        ''' the first entry of its Z array.
        ''' </summary>
        Public Function ReturnElevationAtNode(ByRef i As Integer, ByRef P3 As Project3D_Deep) As Double
            If IsVAR(i) = False Then
                ReturnElevationAtNode = P3.NODES(Me.N1(i)).Z
            Else
                ReturnElevationAtNode = P3.NODES_VAR(Me.N1(i)).Z(0)
            End If
        End Function

        ''' <summary>
        ''' Recomputes each stored index from the stored tag, so the references stay correct after
        ''' the node lists have been reordered or shortened. Run it before index-based queries
        ''' whenever the lists may have changed.
        ''' </summary>
        Public Sub PassIndexesToPoints(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR))
            For Each p In PTS
                If p.IsVAR = True Then
                    p.N1 = NODE_VAR.ReturnNodeIndexFromTag(NV, p.NodeTAG)
                Else
                    p.N1 = NODE.ReturnNodeIndexFromTag(NN, p.NodeTAG)
                End If
            Next
        End Sub

        ''' <summary>
        ''' True only when N3 has exactly one node per point and each pair, taken in order, matches
        ''' in plan position; the comparison passes False for the rounding option of NodesMatchPlan.
        ''' </summary>
        Public Function PathMatchesToNodeList(ByRef N3 As List(Of Node3D), ByRef P3 As Project3D_Deep) As Boolean
            If N3 Is Nothing Then Return False
            If N3.Count = 0 Then Return False
            If N3.Count <> PTS.Count Then Return False
            Dim N3B As Node3D
            For i = 0 To PTS.Count - 1
                N3B = P3.ReturnNode3DfromPerimeterPointInfo(PTS(i), 0)
                If NodesMatchPlan(N3B, N3(i), False) = False Then Return False
            Next
            Return True
        End Function


        ''' <summary>
        ''' With OptResetVals False, the incoming extents are widened rather than restarted, so a
        ''' caller can accumulate the bounds of several perimeters by resetting only on the first
        ''' call.
        ''' </summary>
        Public Sub FindMaxMinXY(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef xmin As Double, ByRef xmax As Double, ByRef ymin As Double, ByRef ymax As Double, ByRef zMIN As Double, ByRef Zmax As Double, Optional OptResetVals As Boolean = True)
            If PTS.Count = 0 Then Return
            Dim n3 As Node3D
            If OptResetVals = True Then
                n3 = PTS(0).ReturnNode3D(NN, NV)
                xmin = n3.X
                xmax = xmin
                ymin = n3.Y
                ymax = ymin
                zMIN = n3.Z
                Zmax = zMIN
            End If
            For i = 0 To PTS.Count - 1
                n3 = PTS(i).ReturnNode3D(NN, NV)
                xmin = Math.Min(n3.X, xmin)
                xmax = Math.Max(xmax, n3.X)
                ymin = Math.Min(n3.Y, ymin)
                ymax = Math.Max(n3.Y, ymax)
                zMIN = Math.Min(n3.Z, zMIN)
                Zmax = Math.Max(n3.Z, Zmax)
            Next
        End Sub

        ''' <summary>
        ''' A vertex that matches an existing plan node reuses that node; otherwise a copy of the
        ''' vertex becomes a new fixed node. AddAllNodes forces a new node for every vertex.
        ''' </summary>
        Public Sub GenerateFromSpolyline(ByRef s As CalnotoCad.sPolylineType, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByVal AddAllNodes As Boolean)
            'this sub will convert an sPolyline to a Perimeter3D
            'it will try to associate with existing NODES.  If no point is found to be associated with, then 
            'the point will be added to NN as a new node
            PTS.Clear()
            For Each P As CalnotoCad.sPolylineVertexType In s.vertex
                Dim n As New NODE(False)
                n.X = P.x
                n.Y = P.y
                n.Z = P.z
                Dim i As Integer = n.FindMatchingPlanNodeIndex(NN)
                If AddAllNodes = True Then i = -1
                If i >= 0 Then
                    PTS.Add(New PerimeterPointInfo With {.IsVAR = False, .N1 = i, .NodeTAG = NN(i).TAG})
                Else
                    ' A new node gets the next node tag and a name built from the list size, so
                    ' with 4 existing nodes it is named "DXF_5" and stored at index 4. The index
                    ' is read back after the add, so the point refers to the stored clone.
                    n.TAG = NODE.SetNextTag
                    i = NN.Count
                    n.Name = "DXF_" & i + 1
                    NN.Add(n.Clone(True))
                    i = NN.Count - 1
                    PTS.Add(New PerimeterPointInfo With {.IsVAR = False, .N1 = i, .NodeTAG = NN(i).TAG})
                End If
            Next
        End Sub


        ''' <summary>
        ''' Fixed nodes get Z assigned directly, while for variable nodes the whole Z array is
        ''' handed to ArraySetVal with the elevation. This changes the shared project nodes, so
        ''' other perimeters using the same nodes change too.
        ''' </summary>
        Public Sub SetElevationForAllNodes(ByRef MyEL As Double, ByRef P3 As Project3D_Deep)
            For Each P As PerimeterPointInfo In PTS
                If P.IsVAR = True Then
                    ArraySetVal(P3.NODES_VAR(P.N1).Z, MyEL)
                Else
                    P3.NODES(P.N1).Z = MyEL
                End If
            Next
        End Sub
        ''' <summary>
        ''' Builds a new closed perimeter with a fresh tag. It starts from copies of this
        ''' perimeter's points, then appends the points of P2 that lie strictly between the
        ''' positions matching this perimeter's first (iP1) and last (iP2) points, walking from the
        ''' last-point match back toward the first-point match so the path continues from where this
        ''' one ends.
        ''' </summary>
        Public Function CreateClosedMergePerimeter(ByRef P2 As Perimeter3D, ByRef P3 As Project3D_Deep) As Perimeter3D
            'merge this perimeter with the next, if possible
            Dim PX As New Perimeter3D(True)
            PX.Name = Name & " merge " & P2.Name
            For Each p As PerimeterPointInfo In PTS
                PX.PTS.Add(p.clone)
            Next
            If P2.PTS.Count > 1 And PTS.Count > 1 Then
                Dim iP1 As Integer = P2.FindMatchingNodeIndex(PTS(0), P3)
                Dim iP2 As Integer = P2.FindMatchingNodeIndex(PTS(PTS.Count - 1), P3)
                If iP1 >= 0 And iP2 >= 0 And iP1 <> iP2 Then
                    ' Example: with iP1 = 1 and iP2 = 5, P2 indexes 4, 3 and 2 are appended. With
                    ' iP1 = 5 and iP2 = 1, the next branch appends 2, 3 and 4. Either way only the
                    ' points between the two matches are used, and the closing edge returns to
                    ' this perimeter's first point.
                    If iP2 > iP1 Then
                        For j = iP2 - 1 To iP1 + 1 Step -1
                            PX.PTS.Add(P2.PTS(j).clone)
                        Next
                    Else
                        For j = iP2 + 1 To iP1 - 1
                            PX.PTS.Add(P2.PTS(j).clone)
                        Next
                    End If
                End If
            End If
            PX.IsOpen = False
            Return PX
        End Function

        ''' <summary>
        ''' Variant that takes P2's points first and then this perimeter's points in reverse order,
        ''' with the result closed and given a fresh tag. If no two distinct matching end positions
        ''' are found, the result is just the reversed copy of this perimeter.
        ''' </summary>
        Public Function CreateClosedMergePerimeterReverse(ByRef P2 As Perimeter3D, ByRef P3 As Project3D_Deep) As Perimeter3D
            'merge this perimeter with the next, if possible
            Dim PX As New Perimeter3D(True)
            PX.Name = Name & " merge " & P2.Name
            Dim iP1 As Integer = P2.FindMatchingNodeIndex(PTS(0), P3)
            Dim iP2 As Integer = P2.FindMatchingNodeIndex(PTS(PTS.Count - 1), P3)
            If iP1 >= 0 And iP2 >= 0 And iP1 <> iP2 Then
                Dim N1 As Node3D = PTS(0).ReturnNode3D(P3.NODES, P3.NODES_VAR)
                Dim N2 As Node3D = PTS(PTS.Count - 1).ReturnNode3D(P3.NODES, P3.NODES_VAR)
                Dim i2 As Integer = P2.PTS.Count - 1
                ' When the first-point match lies after the last-point match, the walk wraps past
                ' the end of P2. Example: with 8 points in P2, iP1 = 5 and iP2 = 2, the indexes
                ' taken are 6, 7, 0 and 1, which lead from the first point's match around to the
                ' last point's match before this perimeter's own points are appended from last to
                ' first.
                If iP1 > iP2 Then
                    If iP1 < i2 Then
                        For j = iP1 + 1 To i2
                            PX.PTS.Add(P2.PTS(j).clone)
                        Next
                    End If
                    For j = 0 To iP2 - 1
                        PX.PTS.Add(P2.PTS(j).clone)
                    Next
                Else
                    For j = iP1 + 1 To iP2 - 1
                        PX.PTS.Add(P2.PTS(j).clone)
                    Next
                End If
            End If
            For j = PTS.Count - 1 To 0 Step -1
                PX.PTS.Add(PTS(j).clone)
            Next
            PX.IsOpen = False
            Return PX
        End Function

        ''' <summary>
        ''' Precondition test for merging: both perimeters need more than one point, and this
        ''' perimeter's two ends must each match a different point of P2 in plan.
        ''' </summary>
        Public Function PerimetersHaveMatchingNodes(ByRef P2 As Perimeter3D, ByRef P3 As Project3D_Deep) As Boolean
            If PTS.Count = 0 Then Return False
            If P2.PTS.Count > 1 And PTS.Count > 1 Then
                Dim iP1 As Integer = P2.FindMatchingNodeIndex(PTS(0), P3)
                Dim iP2 As Integer = P2.FindMatchingNodeIndex(PTS(PTS.Count - 1), P3)
                If iP1 >= 0 And iP2 >= 0 And iP1 <> iP2 Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Collects the indexes of perimeters in L that can merge with this one, skipping position
        ''' iP1 so the caller can exclude this perimeter's own entry.
        ''' </summary>
        Public Function ListOfPerimetersWithMatchingNodes(ByRef iP1 As Integer, ByRef L As List(Of Perimeter3D), ByRef P3 As Project3D_Deep) As List(Of Integer)
            Dim L1 As New List(Of Integer)
            For i = 0 To L.Count - 1
                If i <> iP1 Then
                    If PerimetersHaveMatchingNodes(L(i), P3) = True Then
                        L1.Add(i)
                    End If
                End If
            Next
            Return L1
        End Function
        ''' <summary>
        ''' Compares by plan position rather than by node identity, so two different nodes at the
        ''' same X and Y count as a match. The first matching position in point order wins, and a
        ''' reference that cannot be resolved gives -1.
        ''' </summary>
        Public Function FindMatchingNodeIndex(ByRef p As PerimeterPointInfo, ByRef P3 As Project3D_Deep, Optional DoRound As Boolean = True) As Integer
            'returns -1 if no node is found
            Dim NCIRC As Node3D = p.ReturnNode3D(P3.NODES, P3.NODES_VAR)
            If NCIRC Is Nothing Then Return -1
            If PTS Is Nothing Then Return -1
            If PTS.Count = 0 Then Return -1
            Dim NREG As Node3D
            For i = 0 To PTS.Count - 1
                NREG = PTS(i).ReturnNode3D(P3.NODES, P3.NODES_VAR)
                If NodesMatchPlan(NCIRC, NREG, DoRound) = True Then
                    Return i
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Points every fixed-node reference at iNODE over to iNODENEW and takes the new tag from
        ''' L, returning False at once if no point referred to iNODE. Because merging two nodes can
        ''' make neighbouring points identical, runs of repeated references are then collapsed.
        ''' </summary>
        Public Function rematchNodes(ByRef iNODE As Integer, ByRef iNODENEW As Integer, ByRef L As List(Of NODE)) As Boolean
            Dim bool As Boolean = False
            For Each pt As PerimeterPointInfo In PTS
                If pt.IsVAR = False Then
                    If pt.N1 = iNODE Then
                        pt.N1 = iNODENEW
                        pt.NodeTAG = L(iNODENEW).TAG
                        bool = True
                    End If
                End If
            Next
            If bool = False Then Return False
            If PTS.Count <= 2 Then
                'do nothing
            Else
                ' Walks backward, comparing each point with its predecessor by list kind and
                ' index. For example, indexes 3, 7, 7, 9, 3 become 3, 7, 9, 3, and the check below
                ' then drops the trailing 3 and marks the perimeter closed.
                For i = PTS.Count - 1 To 1 Step -1
                    If PTS(i).IsVAR = PTS(i - 1).IsVAR And PTS(i).N1 = PTS(i - 1).N1 Then
                        PTS.RemoveAt(i)
                    End If
                Next
                ' Repeating the first point at the end is treated as an explicit closure: the
                ' duplicate is removed and IsOpen is cleared, so closing edges are not counted
                ' twice.
                If PTS.Count > 2 Then
                    Dim nn As Integer = PTS.Count - 1
                    If PTS(0).IsVAR = PTS(nn).IsVAR And PTS(0).N1 = PTS(nn).N1 Then
                        PTS.RemoveAt(nn)
                        IsOpen = False
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Linear search returning the first perimeter with the given tag, or Nothing when none has
        ''' it.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Perimeter3D), ByRef ValTag As String) As Perimeter3D
            For Each p In ST3
                If p.TAG = ValTag Then Return p
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same search as ReturnFromTag but returns the list position, or -1 when no perimeter
        ''' carries the tag.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Perimeter3D), ByRef ValTag As String) As Integer
            Dim i As Integer = -1
            For Each p In ST3
                i += 1
                If p.TAG = ValTag Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Same closure rule as at the end of rematchNodes, but using Matches (index, tag and list
        ''' kind). For example, A, B, C, A becomes the closed outline A, B, C and returns True.
        ''' Two-point perimeters are never collapsed.
        ''' </summary>
        Public Function ReadjustForMatchingNodesEND() As Boolean
            If PTS Is Nothing Then Return False
            If PTS.Count <= 2 Then Return False
            If PTS(0).Matches(PTS(PTS.Count - 1)) = True Then
                IsOpen = False
                PTS.RemoveAt(PTS.Count - 1)
                Return True
            Else
                Return False
            End If
        End Function

    End Class

End Module
