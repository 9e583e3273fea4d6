''' <summary>
''' Holds one basement wall as two plan endpoints, a base and top elevation, a thickness,
''' construction stages and connectors, and derives its footprint corners, volume and four FEM
''' corner nodes from them. In wall-segment mode, SetDrawingNodes and GetFEMnodes both overwrite N1
''' and N2 from the project's wall segment, so PT and GetVolume reflect whichever of those ran last.
''' WriteToXML and ReadXML store the fields by element name, and the shared list helpers clone,
''' serialize, search and hit-test whole collections of walls.
''' </summary>
Module MOD_BasementWall

    ''' <summary>
    ''' Shared helpers take the wall list as an argument, while instance methods compare against or
    ''' rebuild this wall.
    ''' </summary>
    Public Class BasementWall

        Public NAME As String
        Public TAG As String

        'NODES Defining Dimensions
        Public N1 As New NODE(False)
        Public N2 As New NODE(False) 'two nodes defining basement wall location in PLAN in case of vertical walls, or dive dimensions/attachement for walls created by dragging a slab

        ''' <summary>
        ''' Default mode re-derives N1 and N2 from the wall segment named by WallSegmentTag, so user
        ''' edits to the nodes are lost on the next refresh in this mode.
        ''' </summary>
        Public NodeDefinitionMode As Integer = Nodes_ConnectedToWallSegment
        Public Const Nodes_User As Integer = 0 '⏩ NODES 1, 2 are user really the nodes
        Public Const Nodes_ConnectedToWallSegment As Integer = 1 '⏩ connected to a wall Segment 

        Public WallSegmentTag As String

        'Dimension Of Vertical Walls
        Public ZBASE As Double
        Public ZTOP As Double
        ''' <summary>
        ''' Thickness is offset to the right of the N1 to N2 direction, because the footprint uses
        ''' negative local Y.
        ''' </summary>
        Public THICK As Double = 3.0

        'Four corners coordinates of wall
        Public PT As New List(Of NODE)

        'Concret
        Public ConcMatIndex As Integer = 0

        'Staging Info 
        Public StageActivate As Integer = 1
        ''' <summary>
        ''' A negative value means the wall is never removed; see IsActive.
        ''' </summary>
        Public StageRemove As Integer = -1

        'Functional
        Public MyDetect As New MOD_NewDrawingFunctions.DetectionPath

        'Connection Settings
        Public ConnectionTypeGeneral As Integer = 0

        'Connected Items
        Public ConnectionStart As New Item3D_Connector
        Public ConnectionEnd As New Item3D_Connector
        Public ConnectionBot As New Item3D_Connector
        Public ConnectionTop As New Item3D_Connector 'connected for top and bottom slab
        ''' <summary>
        ''' Only ListOfBasementwallsConnectedToSlab reads this list.
        ''' </summary>
        Public ConnectionSlabs As New List(Of Item3D_Connector)
        ''' <summary>
        ''' Rebuilds PT as the four plan corners at ZBASE, after first refreshing N1 and N2 from the
        ''' wall segment when in wall-segment mode. If the tag matches no segment, the existing
        ''' nodes are kept.
        ''' </summary>
        Public Sub SetDrawingNodes(ByRef P3 As Project3D_Deep)

            Select Case NodeDefinitionMode
                Case BasementWall.Nodes_User
                Case BasementWall.Nodes_ConnectedToWallSegment
                    Dim indx As Integer = -1
                    Dim tWS As WallSegment = P3.GetWallSegmentByTag(WallSegmentTag, indx)
                    If tWS IsNot Nothing Then
                        N1 = tWS.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                        N2 = tWS.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                    End If
            End Select

            ' The local rectangle runs (0,0), (L,0), (L,-THICK), (0,-THICK). For L = 10 and THICK
            ' = 3, the corners are (0,0), (10,0), (10,-3), (0,-3) before rotation by A and the
            ' shift to N1.
            PT.Clear()
            Dim X(3) As Double
            Dim Y(3) As Double
            ' L is the plan length only; Z does not enter the footprint.
            Dim L As Double = Node_DistancePlan(N1, N2)
            Dim A As Double = FindAnglefromX(N1, N2)
            X(1) = L
            X(2) = L
            Y(2) = -THICK
            Y(3) = Y(2)
            'Rotate
            If (A <> 0.0) Then Rotate_CoordinatesMult(X, Y, 0.0, 0.0, A)
            'Move
            Move_Coordinates(X, Y, N1.X, N1.Y)
            'Add
            Dim i As Integer
            ' Corners are added in the order N1, N2, N2 side offset, N1 side offset, so PT always
            ' ends with exactly four nodes.
            For i = 0 To 3
                Dim Nk As New NODE(False)
                Nk.X = X(i)
                Nk.Y = Y(i)
                Nk.Z = ZBASE
                PT.Add(Nk)
            Next

        End Sub
        ''' <summary>
        ''' Clones each wall with CopyTag left True, so tags are preserved in the copy.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of BasementWall)) As List(Of BasementWall)
            Dim LT As New List(Of BasementWall)
            For Each Item In L
                LT.Add(Item.Clone)
            Next
            Return LT
        End Function

        ''' <summary>
        ''' Builds a new wall field by field, so only the fields assigned here carry over and the
        ''' rest keep their constructor defaults. Connectors, nodes and PT are cloned rather than
        ''' shared.
        ''' </summary>
        Public Function Clone(Optional CopyTag As Boolean = True) As BasementWall
            Dim T As New BasementWall
            If (CopyTag = True) Then T.TAG = TAG 'this one is only diabled for "Duplicate Insertion", because then we want to copy barcheck order
            T.NAME = NAME
            T.ConnectionBot = ConnectionBot.Clone
            T.ConnectionEnd = ConnectionEnd.Clone
            T.ConnectionStart = ConnectionStart.Clone
            T.ConnectionTop = ConnectionTop.Clone
            T.N1 = N1.Clone
            T.N2 = N2.Clone
            T.NAME = NAME
            T.NodeDefinitionMode = NodeDefinitionMode
            T.PT = NODE.CloneList(PT)
            T.ZBASE = ZBASE
            T.ZTOP = ZTOP
            T.THICK = THICK
            T.ConnectionTypeGeneral = ConnectionTypeGeneral
            T.WallSegmentTag = WallSegmentTag
            T.StageActivate = StageActivate
            T.StageRemove = StageRemove
            Return T
        End Function
        ''' <summary>
        ''' Each wall is written with its zero-based list position as the ID attribute. The Integer
        ''' counter is converted to the String ID parameter.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of BasementWall), Optional ByVal GENNAME As String = "BasementWallList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim x As Integer = -1
            For Each itm In L
                x = x + 1
                itm.WriteToXML(w, x, "BasementWall")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Child elements not named BasementWall are ignored, so the result can be shorter than the
        ''' node list.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of BasementWall))

            ' The target list is emptied first, so reading replaces the contents instead of
            ' appending.
            L.Clear()

            For Each itm In wn
                'Recognize Each Element and read accordingly
                Dim w2 As System.Xml.XmlNode = CType(itm, System.Xml.XmlNode)
                Select Case w2.LocalName
                    Case "BasementWall"
                        Dim LAY As New BasementWall
                        LAY.ReadXML(w2.ChildNodes)
                        L.Add(LAY)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Numbers are written with CStr, which follows the current culture, and ReadXML parses
        ''' them with CDbl and CInt, which do the same. Reading therefore expects the same culture
        ''' settings. N1, N2 and PT are saved as they currently stand, not recomputed.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "BasementWall")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("NodeDefinitionMode", CStr(NodeDefinitionMode))
            w.WriteElementString("WallSegmentTag", WallSegmentTag)
            w.WriteElementString("ZBASE", CStr(ZBASE))
            w.WriteElementString("ZTOP", CStr(ZTOP))
            w.WriteElementString("THICK", CStr(THICK))
            w.WriteElementString("StageActivate", CStr(StageActivate))
            w.WriteElementString("StageRemove", CStr(StageRemove))
            w.WriteElementString("ConnectionTypeGeneral", CStr(ConnectionTypeGeneral))

            WriteNode3ToXML(w, N1, "N1", "1")
            WriteNode3ToXML(w, N2, "N2", "1")
            WriteNode3toXMLlist(w, PT, "PT", "List")
            ConnectionStart.WriteToXML(w, "Start", "ConnectionStart")
            ConnectionEnd.WriteToXML(w, "End", "ConnectionEnd")
            ConnectionTop.WriteToXML(w, "Top", "ConnectionTop")
            ConnectionBot.WriteToXML(w, "Bot", "ConnectionBot")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements are matched by name in any order. A missing element leaves its field at the
        ''' current value, and non-numeric text in a numeric element makes CInt or CDbl throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)

            For Each itm In wn
                'Recognize Each Element and read accordingly
                Dim w2 As System.Xml.XmlNode = CType(itm, System.Xml.XmlNode)
                Select Case w2.LocalName
                    Case "NAME" : NAME = w2.InnerText
                    Case "TAG" : TAG = w2.InnerText
                    Case "NodeDefinitionMode" : NodeDefinitionMode = CInt(w2.InnerText)
                    Case "WallSegmentTag" : WallSegmentTag = w2.InnerText
                    Case "ZBASE" : ZBASE = CDbl(w2.InnerText)
                    Case "ZTOP" : ZTOP = CDbl(w2.InnerText)
                    Case "THICK" : THICK = CDbl(w2.InnerText)
                    Case "StageActivate" : StageActivate = CInt(w2.InnerText)
                    Case "StageRemove" : StageRemove = CInt(w2.InnerText)
                    Case "ConnectionTypeGeneral" : ConnectionTypeGeneral = CInt(w2.InnerText)

                    Case "N1" : ReadNodeFromXML(w2, N1)
                    Case "N2" : ReadNodeFromXML(w2, N2)
                    Case "PT" : ReadNode3toXMLlist(w2.ChildNodes, PT)
                    Case "ConnectionStart" : ConnectionStart.ReadXML(w2.ChildNodes)
                    Case "ConnectionEnd" : ConnectionEnd.ReadXML(w2.ChildNodes)
                    Case "ConnectionTop" : ConnectionTop.ReadXML(w2.ChildNodes)
                    Case "ConnectionBot" : ConnectionBot.ReadXML(w2.ChildNodes)
                End Select
            Next

            ' In VB a Nothing string equals "", so a wall with no NAME element also takes its TAG
            ' as its name.
            If (NAME = "") Then NAME = TAG

        End Sub
        ''' <summary>
        ''' Active when MyN &gt;= StageActivate and, if StageRemove is non-negative, MyN &lt;
        ''' StageRemove. With StageActivate = 1 and StageRemove = 3, stages 1 and 2 are active while
        ''' 0 and 3 are not. With StageRemove = -1, every stage from 1 up is active.
        ''' </summary>
        Public Function IsActive(ByRef MyN As Integer) As Boolean
            If (MyN >= Me.StageActivate) Then
                If (Me.StageRemove >= 0) Then
                    If (MyN >= Me.StageRemove) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function 

        ''' <summary>
        ''' Returns -1 for user-defined nodes or an empty tag. Otherwise it returns whatever index
        ''' GetWallSegmentByTag writes back through its ByRef argument.
        ''' </summary>
        Public Function ConnectedWallPerimeterIndex(ByRef P3 As Project3D_Deep) As Integer
            If (NodeDefinitionMode = Nodes_User) Then Return -1
            If (WallSegmentTag = "") Then Return -1
            Dim q As Integer = -1
            P3.GetWallSegmentByTag(WallSegmentTag, q)
            Return q
        End Function
        ''' <summary>
        ''' Plan length times thickness times absolute height, using N1 and N2 as last stored. For
        ''' length 10, THICK 3, ZTOP 0 and ZBASE -12, the volume is 10 * 3 * 12 = 360.
        ''' </summary>
        Public Function GetVolume() As Double
            Return Node_DistancePlan(N1, N2) * THICK * Math.Abs(ZTOP - ZBASE)
        End Function
        ''' <summary>
        ''' Updates every wall's selection flag from the hit test at (MyX, MyY) and returns the
        ''' indices of the hits. ChangeHasOccured is only ever set to True here, so the caller must
        ''' reset it beforehand.
        ''' </summary>
        Public Shared Function ListOfDetectedItems(ByRef MyX As Integer, ByRef MyY As Integer, ByRef L As List(Of BasementWall), ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            ' Returns Nothing rather than an empty list for a null or empty input, so callers must
            ' check for Nothing.
            If (L Is Nothing) Then Return Nothing
            If (L.Count = 0) Then Return Nothing
            Dim S As New List(Of Integer)
            For i As Integer = 0 To L.Count - 1
                If (L(i).MyDetect.IsDetected(MyX, MyY)) Then
                    If Not (L(i).MyDetect.IsSelected) Then ChangeHasOccured = True
                    L(i).MyDetect.IsSelected = True
                    S.Add(i)
                Else
                    If (L(i).MyDetect.IsSelected) Then ChangeHasOccured = True
                    L(i).MyDetect.IsSelected = False
                End If
            Next
            ListOfDetectedItems = S
        End Function
        ''' <summary>
        ''' Labels list top elevation first, then base, each rounded to three decimals. Every index
        ''' in iSEL must be valid for L.
        ''' </summary>
        Public Shared Function ReturnListOfItems(ByRef L As List(Of BasementWall), ByRef iSEL As List(Of Integer)) As List(Of String)
            Dim CL As New List(Of String)
            For Each Q In iSEL
                CL.Add(L(Q).NAME & ": From EL: " & CStr(Math.Round(L(Q).ZTOP, 3)) & " to " & CStr(Math.Round(L(Q).ZBASE, 3)))
            Next
            Return CL
        End Function
        ''' <summary>
        ''' Returns the first wall whose TAG matches, or Nothing if none does.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of BasementWall), ByRef ValTag As String) As BasementWall
            For Each S In ST3
                If (S.TAG = ValTag) Then Return S
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Uses exact Double equality, so elevations that differ only by rounding do not match. If
        ''' this wall is in L with the same segment tag, it is included in the result.
        ''' </summary>
        Public Function ReturnMatchingWallTagEndElevations(ByRef L As List(Of BasementWall), ByRef WALLSEG_TAG_TO_MATCH As String) As List(Of BasementWall)
            Dim LS As New List(Of BasementWall)
            For Each itm In L
                If (itm.WallSegmentTag = WALLSEG_TAG_TO_MATCH) AndAlso ((itm.ZBASE = Me.ZBASE) And (itm.ZTOP = Me.ZTOP)) Then LS.Add(itm)
            Next
            Return LS
        End Function
        ''' <summary>
        ''' Finds walls on the same segment stacked directly above, meaning their base equals this
        ''' wall's top.
        ''' </summary>
        Public Function ReturnMatchingWallTagAtTop(ByRef L As List(Of BasementWall), ByRef WALLSEG_TAG_TO_MATCH As String) As List(Of BasementWall)
            Dim LS As New List(Of BasementWall)
            For Each itm In L
                If (itm.WallSegmentTag = WALLSEG_TAG_TO_MATCH) AndAlso (itm.ZBASE = Me.ZTOP) Then LS.Add(itm)
            Next
            Return LS
        End Function
        ''' <summary>
        ''' Finds walls on the same segment stacked directly below, meaning their top equals this
        ''' wall's base.
        ''' </summary>
        Public Function ReturnMatchingWallTagAtBot(ByRef L As List(Of BasementWall), ByRef WALLSEG_TAG_TO_MATCH As String) As List(Of BasementWall)
            Dim LS As New List(Of BasementWall)
            For Each itm In L
                If (itm.WallSegmentTag = WALLSEG_TAG_TO_MATCH) AndAlso (itm.ZTOP = Me.ZBASE) Then LS.Add(itm)
            Next
            Return LS
        End Function
        ''' <summary>
        ''' Returns each wall that has any slab connector with the given tag.
        ''' </summary>
        Public Shared Function ListOfBasementwallsConnectedToSlab(ByRef L As List(Of BasementWall), ByRef SLAB_TAG As String) As List(Of BasementWall)
            Dim LS As New List(Of BasementWall)
            For Each Bs In L
                For Each ItmConn In Bs.ConnectionSlabs
                    If (ItmConn.ConnectionItemTag = SLAB_TAG) Then
                        LS.Add(Bs)
                        ' Leaves the inner loop after the first match, so a wall is added at most
                        ' once even if several connectors match.
                        Exit For
                    End If
                Next
            Next
            Return LS
        End Function
        ''' <summary>
        ''' Returns corners ordered bottom at N1, top at N1, top at N2, bottom at N2. A
        ''' ConnectionTypeGeneral other than 0 or 1 gives an empty list.
        ''' </summary>
        Public Function GetFEMnodes(ByRef P3 As Project3D_Deep) As List(Of Node3D)
            Dim A As New List(Of Node3D)
            Select Case NodeDefinitionMode
                Case Nodes_User
                    Select Case ConnectionTypeGeneral
                        Case 0
                            A.Add(New Node3D With {.X = N1.X, .Y = N1.Y, .Z = ZBASE})
                            A.Add(New Node3D With {.X = N1.X, .Y = N1.Y, .Z = ZTOP})
                            A.Add(New Node3D With {.X = N2.X, .Y = N2.Y, .Z = ZTOP})
                            A.Add(New Node3D With {.X = N2.X, .Y = N2.Y, .Z = ZBASE})
                        ' Type 1 replaces the base and top elevations with a slab's center
                        ' elevation, but only when the connector type code is 35 and a slab with
                        ' that tag exists. Otherwise ZBASE or ZTOP is kept.
                        Case 1
                            Dim Zbot As Double = ZBASE
                            Dim ZtopNode As Double = ZTOP
                            If (ConnectionBot.ConnectionItemType = 35) Then
                                Dim sBot As Slab3D = Slab3D.ReturnFromTag(P3.Slabs3D, ConnectionBot.ConnectionItemTag)
                                If (sBot IsNot Nothing) Then Zbot = sBot.GetCenterElevation(P3.Surfaces3D, P3)
                            End If
                            If (ConnectionTop.ConnectionItemType = 35) Then
                                Dim [sTop] As Slab3D = Slab3D.ReturnFromTag(P3.Slabs3D, ConnectionTop.ConnectionItemTag)
                                If ([sTop] IsNot Nothing) Then ZtopNode = [sTop].GetCenterElevation(P3.Surfaces3D, P3)
                            End If
                            A.Add(New Node3D With {.X = N1.X, .Y = N1.Y, .Z = Zbot})
                            A.Add(New Node3D With {.X = N1.X, .Y = N1.Y, .Z = ZtopNode})
                            A.Add(New Node3D With {.X = N2.X, .Y = N2.Y, .Z = ZtopNode})
                            A.Add(New Node3D With {.X = N2.X, .Y = N2.Y, .Z = Zbot})
                    End Select
                ' Refreshes N1 and N2 from the wall segment in the same way as SetDrawingNodes, so
                ' this call also changes the stored nodes.
                Case Nodes_ConnectedToWallSegment

                    Dim IWs As Integer = -1
                    Dim tWS As WallSegment = P3.GetWallSegmentByTag(WallSegmentTag, IWs)
                    ' If no segment is found, the previously stored N1 and N2 are used unchanged.
                    If (tWS IsNot Nothing) Then
                        N1 = tWS.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                        N2 = tWS.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                    End If
                    Dim X1 As Double = N1.X
                    Dim X2 As Double = N2.X

                    Select Case ConnectionTypeGeneral
                        Case 0
                            A.Add(New Node3D With {.X = X1, .Y = N1.Y, .Z = ZBASE})
                            A.Add(New Node3D With {.X = X1, .Y = N1.Y, .Z = ZTOP})
                            A.Add(New Node3D With {.X = X2, .Y = N2.Y, .Z = ZTOP})
                            A.Add(New Node3D With {.X = X2, .Y = N2.Y, .Z = ZBASE})
                        Case 1
                            Dim Zbot As Double = ZBASE
                            Dim ZtopNode As Double = ZTOP
                            If (ConnectionBot.ConnectionItemType = 35) Then
                                Dim sBot As Slab3D = Slab3D.ReturnFromTag(P3.Slabs3D, ConnectionBot.ConnectionItemTag)
                                If (sBot IsNot Nothing) Then Zbot = sBot.GetCenterElevation(P3.Surfaces3D, P3)
                            End If
                            If (ConnectionTop.ConnectionItemType = 35) Then
                                Dim [sTop] As Slab3D = Slab3D.ReturnFromTag(P3.Slabs3D, ConnectionTop.ConnectionItemTag)
                                If ([sTop] IsNot Nothing) Then ZtopNode = [sTop].GetCenterElevation(P3.Surfaces3D, P3)
                            End If
                            A.Add(New Node3D With {.X = X1, .Y = N1.Y, .Z = Zbot})
                            A.Add(New Node3D With {.X = X1, .Y = N1.Y, .Z = ZtopNode})
                            A.Add(New Node3D With {.X = X2, .Y = N2.Y, .Z = ZtopNode})
                            A.Add(New Node3D With {.X = X2, .Y = N2.Y, .Z = Zbot})
                    End Select

            End Select
            ' The list is returned empty when NodeDefinitionMode is neither known mode.
            Return A
        End Function

    End Class

End Module
