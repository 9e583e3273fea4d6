' Holds a road network read from DXF polylines or mesh data, finds where the road polylines cross,
' stores those crossings as intersections, and saves both to and loads both from a ".DEEPROADS"
' XML file. ImportRoadsFromDxf fills Roads, reprojects every road through convert_vertices and
' then runs FindCrossSections, which fills RoadInterSectionList. Each intersection refers to roads
' by their position in Roads through RoadsIndicator, so the order of Roads must not change once
' intersections exist. The route searches walk from intersection to intersection over roads they
' share. CadMapperStationCalculation uses those searches to link candidate station positions and
' adds the resulting chains to p3.SubwayLines as subway alignments.
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports HelixPile.CalnotoCad


Module MOD_CadMapperRoads
    ''' <summary>
    ''' Keeps the roads, the intersections found between them, and the joined roads built from them,
    ''' together with the name, id, base elevation and draw flag that go into the XML file.
    ''' </summary>
    Public Class CadMapperRoads

        Public Name As String
        Public GoogleID As String
        ''' <summary>
        ''' Shared, so one value serves every instance; ReadXML writes to it, so loading a file
        ''' changes it for every CadMapperRoads, and SaveToXML writes this shared value.
        ''' </summary>
        Public Shared Draw As Boolean = True
        ''' <summary>
        ''' Written to and read back from the XML file.
        ''' </summary>
        Public BaseEL As Double = 0
        ''' <summary>
        ''' Positions in this list are stored as integers in RoadInterSection.RoadsIndicator and in
        ''' the records built by getallroadsaslines, so removing or reordering roads after
        ''' intersections are found makes those integers point at other roads.
        ''' </summary>
        Public Roads As New List(Of Road)
        Public RoadInterSectionList As New List(Of RoadInterSection)
        ''' <summary>
        ''' Moved and scaled together with Roads and RoadInterSectionList in Move and Scale.
        ''' </summary>
        Public alignment As New List(Of Road)
        ''' <summary>
        ''' Filled by getallroadsaslines; each call appends to it without clearing it first.
        ''' </summary>
        Public CompleteRoads As New List(Of Road)

        ''' <summary>
        ''' For every ordered pair of roads, looks for an endpoint of the first road within 2 units
        ''' of an endpoint of the second where AngleCalc accepts the joint, keeping at most one
        ''' joint at each end of the first road. Each joint is stored as a four-item record [first
        ''' road, second road, side, 0], with side 0 for the start and 1 for the end of the first
        ''' road. Roads with no joint are copied to CompleteRoads unchanged, and roads joined at
        ''' exactly one end are extended through getroadfromlists. Roads joined at both ends are not
        ''' added.
        ''' </summary>
        Sub getallroadsaslines()
            Dim RoadsAsLines As New List(Of Road)
            Dim startindexes As New List(Of Integer)
            Dim endindexes As New List(Of Integer)
            Dim connectiontype As New List(Of List(Of Integer))

            ' One start flag and one end flag are added per outer pass, so the last item of each
            ' list always belongs to road index0.
            For index0 = 0 To Roads.Count - 1
                startindexes.Add(0)
                endindexes.Add(0)
                For index1 = 0 To Roads.Count - 1
                    If index0 <> index1 Then


                        ' Only the third item tells which end of index0 meets; which end of index1
                        ' meets is not recorded, and the fourth item is always 0.
                        Dim conn As New List(Of Integer)
                        'start start
                        If Node_Distance(Roads(index0).RoadPoints(0), Roads(index1).RoadPoints(0)) < 2 Then
                            ' AngleCalc gets the second point and the endpoint of road index0 and
                            ' the endpoint and its neighbour on road index1, so both segments
                            ' touching the joint are compared. Every road must have at least two
                            ' points here, or the index 1 lookup throws.
                            If AngleCalc(Roads(index0).RoadPoints(0 + 1), Roads(index0).RoadPoints(0), Roads(index1).RoadPoints(0), Roads(index1).RoadPoints(0 + 1)) Then
                                ' Because the flag is set by the first accepted joint, a road
                                ' whose start touches several roads records only the earliest one
                                ' in Roads order.
                                If startindexes(startindexes.Count - 1) = 0 Then
                                    conn.Add(index0)
                                    conn.Add(index1)
                                    conn.Add(0)
                                    conn.Add(0)
                                    connectiontype.Add(conn)
                                    startindexes(startindexes.Count - 1) = 1
                                End If
                            End If
                            'start end
                        ElseIf Node_Distance(Roads(index0).RoadPoints(0), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 1)) < 2 Then
                            ' The four endpoint cases are an ElseIf chain, so for a road pair only
                            ' the first case whose distance is under 2 is tried; if its angle test
                            ' fails, the later cases are not checked for that pair.
                            If AngleCalc(Roads(index0).RoadPoints(0 + 1), Roads(index0).RoadPoints(0), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 1), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 2)) Then
                                If startindexes(startindexes.Count - 1) = 0 Then
                                    conn.Add(index0)
                                    conn.Add(index1)
                                    conn.Add(0)
                                    conn.Add(0)
                                    connectiontype.Add(conn)
                                    startindexes(startindexes.Count - 1) = 1
                                End If
                            End If
                            'end start
                        ElseIf Node_Distance(Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1), Roads(index1).RoadPoints(0)) < 2 Then
                            ' The second point from the end is taken with Count - 1 - 1, giving
                            ' the direction of road index0 as it arrives at its last point.
                            If AngleCalc(Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1 - 1), Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1), Roads(index1).RoadPoints(0), Roads(index1).RoadPoints(1)) Then
                                If endindexes(endindexes.Count - 1) = 0 Then
                                    conn.Add(index0)
                                    conn.Add(index1)
                                    conn.Add(1)
                                    conn.Add(0)
                                    connectiontype.Add(conn)
                                    endindexes(endindexes.Count - 1) = 1
                                End If
                            End If
                            'end end
                        ElseIf Node_Distance(Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 1)) < 2 Then
                            If AngleCalc(Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1 - 1), Roads(index0).RoadPoints(Roads(index0).RoadPoints.Count - 1), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 1), Roads(index1).RoadPoints(Roads(index1).RoadPoints.Count - 1 - 1)) Then
                                If endindexes(endindexes.Count - 1) = 0 Then
                                    conn.Add(index0)
                                    conn.Add(index1)
                                    conn.Add(1)
                                    conn.Add(0)
                                    connectiontype.Add(conn)
                                    endindexes(endindexes.Count - 1) = 1
                                End If
                            End If
                        End If

                    End If
                Next
            Next

            ' Roads with neither flag set have no accepted joint and go into CompleteRoads as the
            ' same Road objects, not copies.
            For i0 = 0 To endindexes.Count - 1
                If endindexes(i0) = 0 And startindexes(i0) = 0 Then
                    CompleteRoads.Add(Roads(i0))
                End If
            Next

            ' Both branches pass the same arguments: the road, its index, -1 as the road it came
            ' from, all joint records, and the direction from its first point to its last as the
            ' starting angle.
            For j0 = 0 To startindexes.Count - 1
                If startindexes(j0) > 0 And endindexes(j0) = 0 Then
                    CompleteRoads.Add(getroadfromlists(Roads(j0), j0, -1, connectiontype, FindAnglefromX(Roads(j0).RoadPoints(0), Roads(j0).RoadPoints(Roads(j0).RoadPoints.Count - 1))))
                ElseIf endindexes(j0) > 0 And startindexes(j0) = 0 Then
                    CompleteRoads.Add(getroadfromlists(Roads(j0), j0, -1, connectiontype, FindAnglefromX(Roads(j0).RoadPoints(0), Roads(j0).RoadPoints(Roads(j0).RoadPoints.Count - 1))))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Recursively joins Inputroad with the roads it meets. For each record whose first item is
        ''' Index and whose second item is not pastindex, it copies Inputroad's points with one end
        ''' left out, checks the copy's direction against startingangle, and if still within
        ''' tolerance appends the points produced by recursing into the neighbour. Returns the new
        ''' joined road when any record matched, otherwise Inputroad itself. The result has no
        ''' declared type, so callers get an Object and must cast it.
        ''' </summary>
        Public Function getroadfromlists(ByRef Inputroad As Road, ByRef Index As Integer, ByRef pastindex As Integer, ByRef b As List(Of List(Of Integer)), ByRef startingangle As Double)
            Dim RoadAlingment As New Road
            Dim Flag As Boolean = False
            For Each line In b
                ' startingangle is passed ByRef through every level, so when any nested call sets
                ' it to -500 the caller's value changes too and all remaining records at every
                ' level are skipped.
                If line.Item(0) = Index And line.Item(1) <> pastindex And startingangle <> -500 Then
                    Flag = True
                    ' The same four fields are copied in both branches; only the order of the
                    ' copied points differs.
                    If line.Item(2) = 0 Then
                        RoadAlingment.BaseEL = Inputroad.BaseEL
                        RoadAlingment.Draw = Inputroad.Draw
                        RoadAlingment.RoadType = Inputroad.RoadType
                        RoadAlingment.Width = Inputroad.Width
                        'start
                        For j0 = 1 To Inputroad.RoadPoints.Count - 1
                            ' j0 from 1 to Count - 1 reads indices Count - 2 down to 0, so points
                            ' P0..P3 become P2, P1, P0: reversed, ending at the start point where
                            ' the joint is, with the far end point left out.
                            RoadAlingment.RoadPoints.Add(Inputroad.RoadPoints(Inputroad.RoadPoints.Count - 1 - j0))
                        Next
                    Else
                        RoadAlingment.BaseEL = Inputroad.BaseEL
                        RoadAlingment.Draw = Inputroad.Draw
                        RoadAlingment.RoadType = Inputroad.RoadType
                        RoadAlingment.Width = Inputroad.Width

                        For j0 = 1 To Inputroad.RoadPoints.Count - 1
                            ' Reads P1 onward in order, leaving out P0, so the copy ends at the
                            ' joined end point.
                            RoadAlingment.RoadPoints.Add(Inputroad.RoadPoints(j0))
                        Next

                    End If
                    Dim alingmentangle As Double
                    If RoadAlingment.RoadPoints.Count > 0 Then
                        alingmentangle = FindAnglefromX(RoadAlingment.RoadPoints(0), RoadAlingment.RoadPoints(RoadAlingment.RoadPoints.Count - 1))
                        ' The tolerance is 2 * 1 / 180 * PI, about 0.0349 radians (2 degrees), and
                        ' only the upward side is tested. Example: starting angle 0.50 and copy
                        ' angle 0.52 keeps going (0.52 is not above 0.5349); 0.60 sets the -500
                        ' stop value.
                        If Math.Abs(alingmentangle) Mod Math.PI > Math.Abs(startingangle) Mod Math.PI + (2 * 1 / 180 * Math.PI) Then
                            startingangle = -500
                        End If
                    End If
                    If startingangle <> -500 Then
                        ' The neighbour becomes the new Index and the current road becomes
                        ' pastindex, so the recursion does not step straight back along the same
                        ' joint; points from several matching records are all appended to the same
                        ' copy.
                        RoadAlingment.RoadPoints.AddRange(CType(getroadfromlists(Roads(line(1)), line(1), line(0), b, startingangle), Road).RoadPoints)
                    End If
                End If
            Next

            If Flag Then
                Return RoadAlingment
            Else
                Return Inputroad
            End If
        End Function

        ''' <summary>
        ''' Returns True when the direction of A1 to A2 and the direction of B1 to B2 agree within 2
        ''' degrees under compareangles, or when the angle FindAngle_From3Points gives at A2 matches
        ''' the one it gives at B1.
        ''' </summary>
        Public Shared Function AngleCalc(ByRef nodeA1 As NODE, ByRef nodeA2 As NODE, ByRef nodeB1 As NODE, ByRef nodeB2 As NODE) As Boolean

            Dim angle1 As Double = FindAngle_From3Points(nodeA1, nodeA2, nodeB1)

            Dim angle2 As Double = FindAngle_From3Points(nodeA2, nodeB1, nodeB2)

            Dim angle3 As Double = FindAnglefromX(nodeA1, nodeA2)

            Dim angle4 As Double = FindAnglefromX(nodeB1, nodeB2)

            If compareangles(angle3, angle4, 2) Or compareangles(angle1, angle2, 2) Then
                Return True
            Else
                Return False
            End If


        End Function

        ''' <summary>
        ''' Reduces both angles with Mod PI and accepts a difference up to tolerance degrees,
        ''' converted to radians (2 gives about 0.0349). VB Mod keeps the sign of the dividend, so
        ''' 0.5 and 0.5 + PI both reduce to 0.5 and match, while -0.1 and PI - 0.1 stay about 3.04
        ''' apart and do not match.
        ''' </summary>
        Public Shared Function compareangles(ByRef angle1 As Double, ByRef angle2 As Double, Optional ByVal tolerance As Double = 2) As Boolean
            Dim z1 As Double = angle1 Mod Math.PI
            Dim z2 As Double = angle2 Mod Math.PI
            Dim diferrence As Double = Math.Abs(z1 - z2)
            If diferrence <= (tolerance * Math.PI / 180) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Multiplies the X and Y of every road point and every intersection center by U.L,
        ''' replacing each with a new NODE, and when DoRound is set rounds them to U.rL decimals.
        ''' Intersection centers lose Z the same way road points do. InterSectionPoints are not
        ''' converted, only the centers.
        ''' </summary>
        Public Sub ModifyUnitsCadMapper(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            For b8 = 0 To Roads.Count - 1
                For j2 = 0 To Roads(b8).RoadPoints.Count - 1
                    Dim NewNode As New NODE(False)
                    ' A new node is built, so only X and Y are carried over and Z is not copied.
                    ' For example, 100 with U.L = 0.3048 becomes 30.48.
                    NewNode.X = Roads(b8).RoadPoints(j2).X * U.L
                    NewNode.Y = Roads(b8).RoadPoints(j2).Y * U.L

                    ' The point is replaced rather than edited, so other code holding the old NODE
                    ' keeps the unconverted coordinates.
                    Roads(b8).RoadPoints(j2) = NewNode

                    ' Rounding is applied to the converted value. Example: 30.4812 rounded with
                    ' U.rL = 2 gives 30.48.
                    If DoRound Then
                        Dim RoundedNode As New NODE(False)
                        RoundedNode.X = Math.Round(NewNode.X, U.rL)
                        RoundedNode.Y = Math.Round(NewNode.Y, U.rL)
                        Roads(b8).RoadPoints(j2) = RoundedNode
                    End If
                Next


            Next

            For b8 = 0 To RoadInterSectionList.Count - 1

                Dim NewNode As New NODE(False)
                NewNode.X = RoadInterSectionList(b8).center.X * U.L
                NewNode.Y = RoadInterSectionList(b8).center.Y * U.L

                ' The center is replaced here, so intersection centers and road points still go
                ' through the same scale and rounding steps.
                RoadInterSectionList(b8).center = NewNode

                If DoRound Then
                    Dim RoundedNode As New NODE(False)
                    RoundedNode.X = Math.Round(NewNode.X, U.rL)
                    RoundedNode.Y = Math.Round(NewNode.Y, U.rL)
                    RoadInterSectionList(b8).center = RoundedNode
                End If
            Next
        End Sub

        ''' <summary>
        ''' Picks a length factor from MyI.UnitSystem: 1 gives 0.3048 and 2 gives 3.28084. Any other
        ''' value leaves the data unchanged. When a factor is picked, ModifyUnitsCadMapper is called
        ''' with rounding turned on.
        ''' </summary>
        Public Sub ModifyUnitsCadMapperRead(ByRef MyI As ProjectInformation, ByRef DoRound As Boolean)
            Dim U As New UnitConversion
            Dim LChanged As Boolean = False
            Select Case MyI.UnitSystem
                Case 1
                    U.L = 0.3048
                    LChanged = True
                Case 2
                    U.L = 3.28084
                    LChanged = True
            End Select
            If LChanged Then
                ModifyUnitsCadMapper(U, True)
            End If
        End Sub

        ''' <summary>
        ''' Writes the file only when at least one intersection exists; roads with no intersections
        ''' are not saved. With asktosave False no dialog is shown and the answer counts as Yes;
        ''' DefaultButton2 makes No the default button in the dialog.
        ''' </summary>
        Public Sub StartSaveToXML(ByRef filedirectory As String, Optional ByVal asktosave As Boolean = False)
            If RoadInterSectionList.Count > 0 Then
                Dim msg As Integer
                If asktosave Then
                    msg = MsgBox("There are data stored for road and intersections. Would you like to save those data?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Save Road Data")
                Else
                    msg = vbYes
                End If
                If msg = vbYes Then
                    Try
                        ' Any existing file is removed first; errors such as a missing file are
                        ' caught and ignored, so the write still goes ahead.
                        My.Computer.FileSystem.DeleteFile(filedirectory + ".DEEPROADS")
                    Catch ex As Exception

                    End Try
                    ' The writer opened here is closed inside SaveToXML, so it must not be used
                    ' again after that call.
                    Dim wn As New Xml.XmlTextWriter(filedirectory + ".DEEPROADS", System.Text.Encoding.UTF8)
                    SaveToXML(wn)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes a standalone XML declaration, a CadMapperRoads root with Name, GoogleID, BaseEL
        ''' and the shared Draw, then one Road element per road and one RoadInterSection element per
        ''' intersection. The Double and Boolean values become text by implicit conversion, and
        ''' ReadXML turns them back the same way. The writer is closed at the end.
        ''' </summary>
        Public Sub SaveToXML(ByRef wn As Xml.XmlTextWriter)


            wn.WriteStartDocument(True)
            wn.WriteStartElement("CadMapperRoads")

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("GoogleID", GoogleID)
            wn.WriteElementString("BaseEL", BaseEL)
            wn.WriteElementString("Draw", Draw)

            ' Roads are written in list order, so ReadXML rebuilds them in the same order and the
            ' stored RoadsIndicator positions still point at the right roads.
            For Each roadItem In Roads
                roadItem.SaveToXML(wn)
            Next

            For Each interSectionItem In RoadInterSectionList
                interSectionItem.SaveToXML(wn)
            Next

            wn.WriteEndElement()
            wn.Close()

        End Sub

        ''' <summary>
        ''' Takes everything before the last "\" or "/" as the folder, lists its files, and loads
        ''' filedirectory + ".DEEPROADS" when that exact string appears among them. Example:
        ''' "C:\p\proj" lists the folder "C:\p" and looks for "C:\p\proj.DEEPROADS". If the file is
        ''' absent or the user answers No, a new empty CadMapperRoads is returned.
        ''' </summary>
        Public Function StartReadXML(ByRef filedirectory As String, Optional ByVal asktoread As Boolean = False)
            Dim supercluster As New CadMapperRoads
            Dim index As Integer = 0
            For j = 0 To filedirectory.Length - 1
                If filedirectory(j) = "\" Or filedirectory(j) = "/" Then
                    index = j
                End If
            Next

            ' The folder must exist, or GetFiles throws.
            Dim files() As String = System.IO.Directory.GetFiles(filedirectory.Substring(0, index))


            For Each file1 As String In files

                ' A plain string comparison, so it only matches when the path is written exactly
                ' as GetFiles returns it, letter case included.
                If file1 = filedirectory + ".DEEPROADS" Then
                    Dim msg As Integer
                    If asktoread = True Then
                        msg = MsgBox("There are data available for road and intersections. Would you like to load data?", MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "Load Road Data")
                    Else
                        msg = vbYes
                    End If

                    If msg = vbYes Then
                        supercluster = ReadXML(filedirectory + ".DEEPROADS")
                    End If
                End If

            Next
            Return supercluster
        End Function

        ''' <summary>
        ''' Builds a new CadMapperRoads from the nodes under the root, adding roads and
        ''' intersections in file order; unknown element names are skipped. Name, GoogleID, BaseEL,
        ''' Roads and intersections go to the new instance, but Draw goes to the shared field.
        ''' </summary>
        Public Function ReadXML(ByRef filedirectory As String)
            Dim supercluster As New CadMapperRoads

            Dim XMLNODES As Xml.XmlNodeList = ReturnXmlNodeList(filedirectory, "/CadMapperRoads")

            ' The LocalName check keeps only root elements named CadMapperRoads, whatever
            ' ReturnXmlNodeList hands back.
            For Each NODE0 As Xml.XmlNode In XMLNODES
                If NODE0.LocalName = "CadMapperRoads" Then

                    For Each Node_Property As Xml.XmlNode In NODE0
                        Select Case Node_Property.LocalName
                            Case "Name"
                                supercluster.Name = Node_Property.InnerText
                            Case "GoogleID"
                                supercluster.GoogleID = Node_Property.InnerText
                            Case "BaseEL"
                                supercluster.BaseEL = Node_Property.InnerText
                            Case "Draw"
                                Draw = Node_Property.InnerText
                            Case "Road"
                                Dim Road0 As New Road

                                Road0.ReadXML(Node_Property.ChildNodes)
                                supercluster.Roads.Add(Road0)
                            Case "RoadInterSection"
                                Dim Road0 As New RoadInterSection

                                Road0.ReadXML(Node_Property.ChildNodes)
                                supercluster.RoadInterSectionList.Add(Road0)
                        End Select
                    Next
                End If
            Next
            Return supercluster
        End Function


        ''' <summary>
        ''' Searches from both ends at once for a chain of intersections linking the roads at
        ''' CenterA to the roads at CenterB. Each side keeps a set of chains; each round looks for
        ''' any intersection that appears on both sides and, failing that, extends every chain by
        ''' the intersections next to its last one. It runs whileEndIteration + 1 rounds (7 with the
        ''' default of 6) and returns the joined chain of intersection indices, or Nothing when none
        ''' is found.
        ''' </summary>
        Public Function getroutesfromstationtostatiojn(ByRef RoadIndexA As List(Of Integer), ByRef RoadIndexB As List(Of Integer), ByRef CenterA As Node3D, ByRef CenterB As Node3D, Optional ByVal whileEndIteration As Integer = 6)

            Dim allreadyfound As Integer = 0
            Dim ReturnRoads As New List(Of Integer)


            Dim flagcheckedA As Boolean = False
            Dim flagcheckedB As Boolean = False


            Dim Listofallposibleconnections As New List(Of List(Of Integer))

            Dim NextConnectionsfound As New List(Of Integer)

            Dim Listofallposibleconnections2 As New List(Of List(Of Integer))

            Dim NextConnectionsfound2 As New List(Of Integer)
            Dim dd As New List(Of Integer)

            Dim cccc As New List(Of Integer)

            ' Each road gives its intersection at CenterA; duplicates are kept once. When no
            ' intersection matches, GetIntersectionFromROad gives -1, which is not stored.
            For ee = 0 To RoadIndexA.Count - 1
                Dim connectionA As Integer = GetIntersectionFromROad(RoadIndexA(ee), CenterA)
                Dim flagyy As Boolean = True

                If cccc.Count > 0 Then
                    For iu = 0 To cccc.Count - 1
                        If cccc(iu) = connectionA Then
                            flagyy = False
                        End If
                    Next
                End If

                If flagyy And connectionA > -1 Then
                    cccc.Add(connectionA)
                End If

            Next

            For jj = 0 To RoadIndexB.Count - 1
                Dim connectionACC As Integer = GetIntersectionFromROad(RoadIndexB(jj), CenterB)
                Dim flagyy As Boolean = True

                If dd.Count > 0 Then
                    For ii = 0 To dd.Count - 1
                        If dd(ii) = connectionACC Then
                            flagyy = False
                        End If
                    Next
                End If

                If flagyy And connectionACC > -1 Then
                    dd.Add(connectionACC)
                End If

            Next


            ' If either side has no intersection at its center, no search is made and Nothing is
            ' returned.
            If cccc.Count > 0 And dd.Count > 0 Then


                ' All start intersections on a side go into one starting chain rather than one
                ' chain each, so a match can bring earlier start intersections into the result.
                Listofallposibleconnections.Add(cccc)
                Listofallposibleconnections2.Add(dd)


                While allreadyfound <= whileEndIteration
                    For i1 = 0 To Listofallposibleconnections.Count - 1
                        For i2 = 0 To Listofallposibleconnections2.Count - 1

                            For j1 = 0 To Listofallposibleconnections(i1).Count - 1
                                For j2 = 0 To Listofallposibleconnections2(i2).Count - 1
                                    ' Any equal pair counts, not only the last items. Example: A
                                    ' chain [3, 7, 9] and B chain [5, 9] meet at j1 = 2 and j2 =
                                    ' 1; the result is 3, 7, 9 and then B items before j2 in
                                    ' reverse, 5, giving [3, 7, 9, 5].
                                    If Listofallposibleconnections(i1)(j1) = Listofallposibleconnections2(i2)(j2) Then
                                        For J00 = 0 To j1
                                            ReturnRoads.Add(Listofallposibleconnections(i1)(J00))
                                        Next
                                        Dim i2a As Integer = j2
                                        For J00 = 1 To j2
                                            ReturnRoads.Add(Listofallposibleconnections2(i2)(i2a - J00))
                                        Next

                                        ' Jumps past both loops and the extension code straight to
                                        ' the return.
                                        GoTo ee
                                    End If
                                Next
                            Next

                        Next
                    Next

                    ' The extension keeps a copy of the chain for each neighbour that is not yet
                    ' in the chain, with that neighbour appended. Neighbours already in the chain
                    ' leave the unextended chain in their slot. Example: chain [4, 2] whose last
                    ' item has neighbours 4 and 8 becomes [[4, 2], [4, 2, 8]].
                    If Not flagcheckedA Then
                        Dim templist0 As New List(Of List(Of Integer))

                        For k0 = 0 To Listofallposibleconnections.Count - 1
                            Dim jj1 As List(Of Integer) = Listofallposibleconnections(k0)
                            If jj1.Count > 0 Then
                                Dim counter As Integer = 0

                                Dim itemslist As New List(Of List(Of Integer))
                                Dim items_checked As New List(Of Boolean)
                                ' GetNextIntersection lists the other intersections that share a
                                ' road with the chain's last intersection.
                                NextConnectionsfound = GetNextIntersection(jj1(jj1.Count - 1))
                                ' A chain whose last intersection has no neighbours adds nothing
                                ' to templist0, so dead ends drop out of the search.
                                If NextConnectionsfound.Count > 0 Then
                                    Dim tempconnectionlist As New List(Of Integer)
                                    For l0 = 0 To NextConnectionsfound.Count - 1
                                        itemslist.Add(jj1)
                                        items_checked.Add(True)
                                    Next
                                    For k1 = 0 To NextConnectionsfound.Count - 1
                                        For k2 = 0 To jj1.Count - 1
                                            If jj1(k2) = NextConnectionsfound(k1) Then
                                                items_checked(k1) = False
                                                counter = counter + 1
                                            End If
                                        Next
                                    Next



                                    For k1 = 0 To NextConnectionsfound.Count - 1
                                        If items_checked(k1) Then
                                            Dim templist21 As New List(Of Integer)
                                            For Each item In itemslist(k1)
                                                templist21.Add(item)
                                            Next
                                            templist21.Add(NextConnectionsfound(k1))
                                            itemslist(k1) = templist21
                                        End If
                                    Next

                                    ' When every neighbour was already in the chain, the
                                    ' unextended chain is added once more.
                                    If itemslist.Count = 0 Or counter = items_checked.Count Then
                                        itemslist.Add(jj1)
                                    End If

                                    For Each Connection As List(Of Integer) In itemslist
                                        templist0.Add(Connection)
                                    Next


                                End If
                            End If
                        Next

                        ' The new set replaces the old one only if it is not smaller, so a round
                        ' that loses chains at dead ends keeps the previous set.
                        If templist0.Count >= Listofallposibleconnections.Count Then
                            Listofallposibleconnections = templist0
                        Else
                            flagcheckedA = False
                        End If
                    End If
                    If Not flagcheckedB Then
                        Dim templist0 As New List(Of List(Of Integer))

                        For k0 = 0 To Listofallposibleconnections2.Count - 1

                            Dim jj1 As List(Of Integer) = Listofallposibleconnections2(k0)

                            If jj1.Count > 0 Then
                                Dim counter As Integer = 0

                                Dim itemslist As New List(Of List(Of Integer))
                                Dim items_checked As New List(Of Boolean)
                                ' Same extension as for the A side, applied to the chains grown
                                ' from CenterB.
                                NextConnectionsfound2 = GetNextIntersection(jj1(jj1.Count - 1))
                                If NextConnectionsfound2.Count > 0 Then
                                    Dim tempconnectionlist As New List(Of Integer)
                                    For l0 = 0 To NextConnectionsfound2.Count - 1
                                        itemslist.Add(jj1)
                                        items_checked.Add(True)
                                    Next
                                    For k1 = 0 To NextConnectionsfound2.Count - 1
                                        For k2 = 0 To jj1.Count - 1
                                            If jj1(k2) = NextConnectionsfound2(k1) Then
                                                items_checked(k1) = False
                                                counter = counter + 1
                                            End If
                                        Next
                                    Next

                                    For k1 = 0 To NextConnectionsfound2.Count - 1
                                        If items_checked(k1) Then
                                            Dim templist21 As New List(Of Integer)
                                            For Each item In itemslist(k1)
                                                templist21.Add(item)
                                            Next
                                            templist21.Add(NextConnectionsfound2(k1))
                                            itemslist(k1) = templist21
                                        End If
                                    Next

                                    If itemslist.Count = 0 Or counter = items_checked.Count Then
                                        itemslist.Add(jj1)
                                    End If

                                    For Each Connection As List(Of Integer) In itemslist
                                        templist0.Add(Connection)
                                    Next


                                End If
                            End If
                        Next

                        If templist0.Count >= Listofallposibleconnections2.Count Then
                            Listofallposibleconnections2 = templist0
                        Else
                            flagcheckedB = False
                        End If

                    End If

                    ' Counts finished rounds; the loop ends once this passes whileEndIteration.
                    allreadyfound = allreadyfound + 1
                End While

            End If
ee:
            If ReturnRoads.Count > 0 Then
                Return ReturnRoads

            Else
                Return Nothing

            End If


        End Function


        ''' <summary>
        ''' Single-road overload of the same search with different rules: chains meet only when
        ''' their last items are equal, a side grows only into intersections not yet on any chain of
        ''' that side, and the result is the A chain followed by the B chain reversed. Unlike the
        ''' list overload, a -1 from GetIntersectionFromROad is kept as the starting item.
        ''' </summary>
        Public Function getroutesfromstationtostatiojn(ByRef RoadIndexA As Integer, ByRef RoadIndexB As Integer, ByRef CenterA As Node3D, ByRef CenterB As Node3D, Optional ByVal whileEndIteration As Integer = 5)

            Dim allreadyfound As Integer = 0
            Dim ReturnRoads As New List(Of Integer)
            Dim ListofallposibleconnectionsA As New List(Of List(Of Integer))
            Dim NextConnectionsfoundA As New List(Of Integer)
            Dim ListofallposibleconnectionsB As New List(Of List(Of Integer))

            Dim NextConnectionsfoundB As New List(Of Integer)

            Dim ConnectionAStart As New List(Of Integer)
            Dim connectionbStart As New List(Of Integer)

            ' The intersection at CenterA goes into connectionbStart and the one at CenterB into
            ' ConnectionAStart; the A and B search lists are then seeded from these two in that
            ' order.
            Dim connectionA As Integer = GetIntersectionFromROad(RoadIndexA, CenterA)
            Dim flag21y As Boolean = True
            If connectionbStart.Count > 0 Then

                For l00 = 0 To connectionbStart.Count - 1
                    If connectionbStart(l00) = connectionA Then
                        flag21y = False
                    End If
                Next
            End If

            If flag21y Then
                connectionbStart.Add(connectionA)
            End If


            Dim connectionACC As Integer = GetIntersectionFromROad(RoadIndexB, CenterB)
            Dim flag21yyy As Boolean = True
            If ConnectionAStart.Count > 0 Then
                For l00 = 0 To ConnectionAStart.Count - 1
                    If ConnectionAStart(l00) = connectionACC Then
                        flag21yyy = False
                    End If
                Next
            End If

            If flag21yyy Then
                ConnectionAStart.Add(connectionACC)
            End If


            ListofallposibleconnectionsA.Add(connectionbStart)
            ListofallposibleconnectionsB.Add(ConnectionAStart)




            ' Runs whileEndIteration + 1 rounds (6 with the default of 5), each one a meeting
            ' check followed by one growth step per side.
            While allreadyfound <= whileEndIteration


                If ListofallposibleconnectionsA.Count > 0 And ListofallposibleconnectionsB.Count > 0 Then


                    For i1 = 0 To ListofallposibleconnectionsA.Count - 1

                        For i2 = 0 To ListofallposibleconnectionsB.Count - 1
                            ' Example: A chain [3, 7] and B chain [5, 7] meet on 7; the result is
                            ' [3, 7, 7, 5], so the meeting intersection appears twice.
                            If ListofallposibleconnectionsA(i1)(ListofallposibleconnectionsA(i1).Count - 1) = ListofallposibleconnectionsB(i2)(ListofallposibleconnectionsB(i2).Count - 1) Then
                                For j00 = 0 To ListofallposibleconnectionsA(i1).Count - 1
                                    ReturnRoads.Add(ListofallposibleconnectionsA(i1)(j00))
                                Next
                                Dim j01 As Integer = ListofallposibleconnectionsB(i2).Count - 1
                                For j00 = 0 To ListofallposibleconnectionsB(i2).Count - 1
                                    ReturnRoads.Add(ListofallposibleconnectionsB(i2)(j01 - j00))
                                Next

                                ' Leaves all loops and goes straight to the return.
                                GoTo endd
                            End If
                        Next
                    Next
                End If

                Dim templist0 As New List(Of List(Of Integer))

                For k0 = 0 To ListofallposibleconnectionsA.Count - 1
                    Dim jj1 As List(Of Integer) = ListofallposibleconnectionsA(k0)

                    If jj1.Count > 0 Then
                        NextConnectionsfoundA = GetNextIntersection(jj1(jj1.Count - 1))
                        If NextConnectionsfoundA.Count > 0 Then


                            ' All extensions of one chain go into a single list. Example: chain
                            ' [3] with new neighbours 7 and 8 gives [3, 7, 3, 8], and the next
                            ' round carries on from its last item, 8.
                            Dim itemslist As New List(Of Integer)
                            Dim items_checked As Boolean = True

                            For l0 = 0 To NextConnectionsfoundA.Count - 1
                                items_checked = True


                                ' Every chain on this side is checked, so an intersection already
                                ' reached by any chain on the A side is never added again.
                                For k01 = 0 To ListofallposibleconnectionsA.Count - 1
                                    For k02 = 0 To ListofallposibleconnectionsA(k01).Count - 1
                                        If NextConnectionsfoundA(l0) = ListofallposibleconnectionsA(k01)(k02) Then
                                            items_checked = False
                                        End If
                                    Next
                                Next

                                If items_checked Then


                                    For j000 = 0 To jj1.Count - 1
                                        itemslist.Add(jj1(j000))
                                    Next
                                    itemslist.Add(NextConnectionsfoundA(l0))

                                End If
                            Next
                            ' A chain with neighbours but none new still adds an empty list here;
                            ' empty lists are skipped when growing in the next round.
                            templist0.Add(itemslist)
                        End If

                    End If
                Next

                ' The old A chains are dropped; only the grown lists built this round are kept.
                ListofallposibleconnectionsA = templist0

                Dim templist1 As New List(Of List(Of Integer))

                For k0 = 0 To ListofallposibleconnectionsB.Count - 1
                    Dim jj1 As List(Of Integer) = ListofallposibleconnectionsB(k0)

                    If jj1.Count > 0 Then
                        ' Same growth step for the B side, with its own visited check.
                        NextConnectionsfoundB = GetNextIntersection(jj1(jj1.Count - 1))
                        If NextConnectionsfoundB.Count > 0 Then
                            Dim itemslist As New List(Of Integer)

                            Dim items_checkednn As Boolean = True

                            For l0 = 0 To NextConnectionsfoundB.Count - 1
                                items_checkednn = True
                                For k01 = 0 To ListofallposibleconnectionsB.Count - 1
                                    For k02 = 0 To ListofallposibleconnectionsB(k01).Count - 1
                                        If NextConnectionsfoundB(l0) = ListofallposibleconnectionsB(k01)(k02) Then
                                            items_checkednn = False
                                        End If
                                    Next
                                Next

                                If items_checkednn Then

                                    For j000 = 0 To jj1.Count - 1
                                        itemslist.Add(jj1(j000))
                                    Next
                                    itemslist.Add(NextConnectionsfoundB(l0))


                                End If
                            Next
                            templist1.Add(itemslist)

                        End If

                    End If
                Next

                ListofallposibleconnectionsB = templist1

                allreadyfound = allreadyfound + 1
            End While
endd:
            If ReturnRoads.Count > 0 Then

                Return ReturnRoads
            Else
                Return Nothing

            End If

        End Function


        ''' <summary>
        ''' Returns the indices of every other intersection that shares at least one road index with
        ''' IntersectionIndex, each listed once, in ascending index order. An index outside
        ''' RoadInterSectionList throws.
        ''' </summary>
        Public Function GetNextIntersection(ByRef IntersectionIndex As Integer)

            Dim templistIntersectionRoads As New List(Of List(Of Integer))
            Dim Aaaaaaaa As New List(Of Integer)
            Dim NextIntersectionList As New List(Of Integer)

            Dim connectedroads As List(Of Integer) = RoadInterSectionList(IntersectionIndex).RoadsIndicator

            'Get the next intersection the road with A index ends
            For intersectionindex0 = 0 To RoadInterSectionList.Count - 1
                If intersectionindex0 <> IntersectionIndex Then


                    For roadindex0 = 0 To RoadInterSectionList(intersectionindex0).RoadsIndicator.Count - 1
                        For roadindex1 = 0 To RoadInterSectionList(IntersectionIndex).RoadsIndicator.Count - 1
                            ' Any single shared road is enough; the position of the road along the
                            ' polyline plays no part, so far intersections on a long road count as
                            ' neighbours too.
                            If RoadInterSectionList(IntersectionIndex).RoadsIndicator(roadindex1) = RoadInterSectionList(intersectionindex0).RoadsIndicator(roadindex0) Then
                                If NextIntersectionList.Count > 0 Then
                                    Dim flag As Boolean = True
                                    For Each itemm In NextIntersectionList
                                        If itemm = intersectionindex0 Then
                                            flag = False
                                        End If
                                    Next
                                    If flag Then
                                        NextIntersectionList.Add(intersectionindex0)
                                    End If
                                Else
                                    NextIntersectionList.Add(intersectionindex0)
                                End If
                            End If
                        Next
                    Next
                End If
            Next
            Return NextIntersectionList
        End Function


        ''' <summary>
        ''' Returns the index of the first intersection that lists the road and whose center has
        ''' exactly CenterA's X and Y, or -1. The comparison is exact, so a center that was moved,
        ''' scaled or rounded separately will not match.
        ''' </summary>
        Public Function GetIntersectionFromROad(ByRef RoadIndexA As Integer, ByRef CenterA As Node3D)
            Dim templistIntersectionRoads As New List(Of List(Of Integer))
            Dim Aaaaaaaa As New List(Of Integer)
            Dim NextIntersectionList As New List(Of Integer)
            Dim connectiontype As New List(Of Integer)

            For i99 = 0 To RoadInterSectionList.Count - 1
                Dim inter0 As RoadInterSection = RoadInterSectionList(i99)

                For j99 = 0 To inter0.RoadsIndicator.Count - 1
                    If inter0.RoadsIndicator(j99) = RoadIndexA And RoadInterSectionList(i99).center.X = CenterA.X And RoadInterSectionList(i99).center.Y = CenterA.Y Then
                        Return i99
                    End If
                Next
            Next

            Return -1
        End Function

        ''' <summary>
        ''' For each consecutive pair of intersection indices, takes the road points between the two
        ''' centers and copies their X and Y into new Node3D objects. Pairs with no shared road add
        ''' nothing. Returns Nothing for an empty list or when no points were gathered. Neighbouring
        ''' legs both contain the intersection they share, so that point appears twice.
        ''' </summary>
        Public Function createnodesfromlist(ByRef Connection As List(Of Integer))
            If Connection.Count > 0 Then
                Dim nodelines As New List(Of Node3D)

                For i = 1 To Connection.Count - 1
                    Dim nodes As List(Of NODE) = getNodesFromIntersections(Connection(i - 1), Connection(i))
                    If Not nodes Is Nothing Then
                        For j = 0 To nodes.Count - 1
                            Dim node3d As New Node3D
                            node3d.X = nodes(j).X
                            node3d.Y = nodes(j).Y
                            nodelines.Add(node3d)
                        Next
                    End If
                Next

                If nodelines.Count > 0 Then

                    Return nodelines

                End If

            End If
            Return Nothing

        End Function


        ''' <summary>
        ''' Uses the first road, in IntersectionA's RoadsIndicator order, that is also listed by
        ''' IntersectionB, and returns that road's points between the two centers within
        ''' GetIntermidiatepointsfromroads's default offset of 2. Returns Nothing when the two share
        ''' no road, and an empty list when the centers cannot be placed on the shared road.
        ''' </summary>
        Public Function getNodesFromIntersections(ByRef IntersectionAIndex As Integer, ByRef IntersectionBIndex As Integer)

            For i0 = 0 To RoadInterSectionList(IntersectionAIndex).RoadsIndicator.Count - 1
                For j0 = 0 To RoadInterSectionList(IntersectionBIndex).RoadsIndicator.Count - 1
                    If RoadInterSectionList(IntersectionAIndex).RoadsIndicator(i0) = RoadInterSectionList(IntersectionBIndex).RoadsIndicator(j0) Then
                        Dim RoadPoints As New List(Of NODE)
                        Return GetIntermidiatepointsfromroads(RoadInterSectionList(IntersectionAIndex).center, RoadInterSectionList(IntersectionBIndex).center, Roads(RoadInterSectionList(IntersectionAIndex).RoadsIndicator(i0)))
                    End If
                Next
            Next
            Return Nothing

        End Function

        ''' <summary>
        ''' Turns a chain of intersection indices into their center points in chain order and thins
        ''' them with CreateLineFromNodes; returns Nothing for an empty chain.
        ''' </summary>
        Public Function getNodesFromIntersections2(ByRef intersectionindex As List(Of Integer))

            Dim nodelines As New List(Of Node3D)

            If intersectionindex.Count > 0 Then
                For j0 = 0 To intersectionindex.Count - 1

                    Dim node3D As New Node3D()
                    node3D.X = RoadInterSectionList(intersectionindex(j0)).center.X
                    node3D.Y = RoadInterSectionList(intersectionindex(j0)).center.Y


                    nodelines.Add(node3D)
                Next


            End If

            If nodelines.Count > 0 Then
                Dim nodes2d As List(Of Node3D) = CreateLineFromNodes(nodelines, 50)
                If Not nodes2d Is Nothing Then


                    Return nodes2d
                End If
            End If
            Return Nothing

        End Function


        ''' <summary>
        ''' Keeps the first and last nodes and, of the nodes between, keeps only those nearer to the
        ''' last node than the node kept just before, so the line steps toward its end without
        ''' doubling back. Example: last node at (0,0) and last kept node at (100,0): (120,0) at 120
        ''' is dropped and (50,0) at 50 is kept. An empty list throws; a single node comes back
        ''' twice.
        ''' </summary>
        Public Function CreateLineFromNodes(ByRef returnnodes As List(Of Node3D), Optional ByVal distanceFromAligment As Double = 50)
            Dim ReturnnodesCreated As New List(Of Node3D)
            Dim other1 As New List(Of Node3D)
            ReturnnodesCreated.Add(returnnodes(0))
            Dim listofDistances As New List(Of Double)

            For j = 1 To returnnodes.Count - 2
                Dim distancef As Double = Node_Distance(returnnodes(j), returnnodes(returnnodes.Count - 1))
                Dim distanceanother As Double = Node_Distance(ReturnnodesCreated(ReturnnodesCreated.Count - 1), returnnodes(returnnodes.Count - 1))
                If distancef < distanceanother Then

                    ReturnnodesCreated.Add(returnnodes(j))

                End If
            Next
            ReturnnodesCreated.Add(returnnodes(returnnodes.Count - 1))
            If ReturnnodesCreated.Count > 0 Then
                Return ReturnnodesCreated
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a path from centera to centerB over the roads listed for each station, trying
        ''' three ways in turn: one road shared by both stations, then a road of A that crosses a
        ''' road of B, then a two-step link through GetIfRoadsIntersectionPoint2. The path is then
        ''' framed by EndNodeA and StartNodeB, with points inside either station's box left out.
        ''' Returns Nothing when no way gives points.
        ''' </summary>
        Public Function checkAndReturnSubwayRoutesInside(ByRef RoadIndexA As List(Of Integer), ByRef RoadIndexB As List(Of Integer), ByRef StartNodeA As NODE, ByRef EndNodeA As NODE, ByRef StartNodeB As NODE, ByRef EndNodeB As NODE, ByRef centera As Node3D, ByRef centerB As Node3D)
            Dim LinesReturnInside As New List(Of RoadInterSection)
            Dim IntersectionConnected As New List(Of RoadInterSection)
            Dim linesreturn As New List(Of NODE)
            Dim linesreturn2 As New List(Of NODE)
            Dim linesreturn3 As New List(Of NODE)
            Dim road1 As New Road
            road1.RoadType = 1
            For t As Integer = 0 To RoadIndexA.Count - 1
                Dim deikterA As Integer = RoadIndexA(t)
                For t2 As Integer = 0 To RoadIndexB.Count - 1
                    Dim deikterB As Integer = RoadIndexB(t2)
                    If deikterA = deikterB Then
                        ' Both centers must lie within 2 units of points on the shared road, or
                        ' the slice is empty and the next road pair is tried.
                        linesreturn2 = GetIntermidiatepointsfromroads(centera.ToNode, centerB.ToNode, Roads(deikterA))
                        If Not linesreturn2 Is Nothing Then
                            If linesreturn2.Count > 0 Then
                                road1.RoadPoints = linesreturn2
                                linesreturn = linesreturn2

                                ' The first shared road that gives points ends the search.
                                GoTo foundline
                            End If
                        End If
                    End If
                Next
            Next
            For t As Integer = 0 To RoadIndexA.Count - 1

                For t1 As Integer = 0 To RoadIndexB.Count - 1

                    ' Lists the centers of intersections that name both roads; only the first one
                    ' is used.
                    Dim intersectiona_1 As List(Of NODE) = GetIfRoadsIntersectionPoint(RoadIndexA(t), RoadIndexB(t1))
                    Dim linesreturn_1 As New List(Of NODE)
                    If Not intersectiona_1 Is Nothing Then
                        If intersectiona_1.Count > 0 Then
                            linesreturn = GetIntermidiatepointsfromroads(centera.ToNode, intersectiona_1(0), Roads(RoadIndexA(t)))
                            linesreturn_1 = GetIntermidiatepointsfromroads(intersectiona_1(0), centerB.ToNode, Roads(RoadIndexB(t1)))
                            ' The second leg starts at the crossing point, which already ends the
                            ' first leg, so its first point is left out.
                            For t2 = 1 To linesreturn_1.Count - 1
                                linesreturn.Add(linesreturn_1(t2))
                            Next

                            If linesreturn.Count > 0 Then
                                road1.RoadPoints = linesreturn
                            End If

                            ' The jump happens as soon as a crossing is found, even when both legs
                            ' came back empty; the later check on the point count then gives
                            ' Nothing.
                            GoTo foundline
                        End If
                    End If
                Next
            Next

            For t As Integer = 0 To RoadIndexA.Count - 1
                For t1 As Integer = 0 To RoadIndexB.Count - 1
                    ' Tried only when no shared road and no direct crossing was found.
                    Dim linesreturn_1 As List(Of NODE) = GetIfRoadsIntersectionPoint2(RoadIndexA(t), RoadIndexB(t1), centera.ToNode, centerB.ToNode)
                    If Not linesreturn_1 Is Nothing Then
                        If linesreturn_1.Count > 0 Then


                            linesreturn = linesreturn_1
                            GoTo foundline
                        End If
                    End If
                Next
            Next
foundline:

            ' The result always starts with EndNodeA and ends with StartNodeB, whatever route was
            ' found.
            If linesreturn.Count > 0 Then
                Dim line4 As New List(Of NODE)
                line4.Add(EndNodeA)


                For i0 = 0 To linesreturn.Count - 1
                    ' A route point is dropped when it lies strictly inside the box spanned by
                    ' either station's start and end nodes.
                    If CheckIsInsideLine(StartNodeA, EndNodeA, linesreturn(i0)) = False And CheckIsInsideLine(StartNodeB, EndNodeB, linesreturn(i0)) = False Then
                        line4.Add(linesreturn(i0))
                    End If
                Next

                line4.Add(StartNodeB)
                linesreturn3.Add(line4(0))
                For i0 = 1 To line4.Count - 1
                    If getdistance(line4(i0), line4(i0 - 1), 100) Then

                        linesreturn3.Add(line4(i0))
                    End If
                Next
                Return line4
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Returns True when the straight distance is at most minimumdistance. Example: (0,0) and
        ''' (60,80) are exactly 100 apart, which is not above 100, so the result is True.
        ''' </summary>
        Public Function getdistance(ByRef node1 As NODE, ByRef node2 As NODE, ByRef minimumdistance As Double)
            Dim flag As Boolean = True
            If Math.Sqrt((node1.X - node2.X) ^ 2 + (node1.Y - node2.Y) ^ 2) > minimumdistance Then
                flag = False
            End If

            Return flag
        End Function


        ''' <summary>
        ''' Treats the two line points as opposite corners of an axis-aligned box and returns True
        ''' only when the check point lies strictly inside it on both axes. Example: with A (0,0)
        ''' and B (10,10), (5,5) is inside and (5,0) is not.
        ''' </summary>
        Public Function CheckIsInsideLine(ByRef Line_Point_A As NODE, ByRef Line_Point_B As NODE, ByRef Line_Point_Check As NODE)

            Dim FlagGive As Boolean = False

            If (Line_Point_B.X < Line_Point_Check.X And Line_Point_A.X > Line_Point_Check.X) Or ((Line_Point_B.X > Line_Point_Check.X And Line_Point_A.X < Line_Point_Check.X)) Then
                If (Line_Point_B.Y < Line_Point_Check.Y And Line_Point_A.Y > Line_Point_Check.Y) Or ((Line_Point_B.Y > Line_Point_Check.Y And Line_Point_A.Y < Line_Point_Check.Y)) Then
                    FlagGive = True

                End If
            End If

            Return (FlagGive)
        End Function


        ''' <summary>
        ''' Collects every intersection whose center has exactly centera's X and Y, so duplicates at
        ''' one center all come back.
        ''' </summary>
        Public Function FindIntersectionFromCenter(ByRef centera As Node3D)
            Dim templist As New List(Of RoadInterSection)
            For Each RoadCenter In RoadInterSectionList
                If RoadCenter.center.X = centera.X And RoadCenter.center.Y = centera.Y Then
                    templist.Add(RoadCenter)
                End If
            Next
            Return templist
        End Function

        ''' <summary>
        ''' Looks only at the first two entries of each RoadsIndicator, so roads merged into an
        ''' intersection later are not matched. Every intersection must list at least two roads, or
        ''' the index lookup throws.
        ''' </summary>
        Public Function GetIfIntersectionRoad(ByRef RoadIndexA As Integer)
            Dim templist As New List(Of RoadInterSection)
            For Each interSectionItem In RoadInterSectionList
                If interSectionItem.RoadsIndicator(0) = RoadIndexA Or interSectionItem.RoadsIndicator(1) = RoadIndexA Then
                    templist.Add(interSectionItem)
                End If
            Next
            Return templist
        End Function

        ''' <summary>
        ''' Collects the center of every intersection that lists both roads, adding it once for each
        ''' matching position pair; passing the same road twice matches every intersection naming
        ''' it. Returns an empty list, never Nothing.
        ''' </summary>
        Public Function GetIfRoadsIntersectionPoint(ByRef RoadIndexA As Integer, ByRef RoadIndexB As Integer)
            Dim templist As New List(Of NODE)
            Dim byy As New List(Of Integer)
            For Each interSectionItem In RoadInterSectionList
                For ii = 0 To interSectionItem.RoadsIndicator.Count - 1
                    For jj = 0 To interSectionItem.RoadsIndicator.Count - 1
                        If interSectionItem.RoadsIndicator(ii) = RoadIndexA And interSectionItem.RoadsIndicator(jj) = RoadIndexB Then
                            templist.Add(interSectionItem.center)
                        End If
                    Next
                Next
            Next


            Return templist
        End Function

        ''' <summary>
        ''' Finds a two-step link from road A to road B: a road next to A that crosses a road next
        ''' to B. It first collects, for every intersection on A, each other road there with its
        ''' center and index, and does the same for B in parallel lists. For the first pair of
        ''' neighbours that cross, it joins three pieces: A from centera to its crossing with the
        ''' neighbour and then along the neighbour, the neighbour to the crossing and on along B's
        ''' neighbour, and that road back to B and on to centerb. Returns an empty list when no pair
        ''' crosses.
        ''' </summary>
        Public Function GetIfRoadsIntersectionPoint2(ByRef RoadIndexA As Integer, ByRef RoadIndexB As Integer, ByRef centera As NODE, ByRef centerb As NODE)

            Dim templist As New List(Of NODE)
            Dim byy As New List(Of Integer)

            Dim ConnectedRoadsA As New List(Of Integer)
            Dim InstersectionCenterA As New List(Of NODE)

            Dim InterSectionIndexListA As New List(Of Integer)

            Dim ConnectedRoadsB As New List(Of Integer)
            Dim InstersectionCenterB As New List(Of NODE)
            Dim InterSectionIndexListB As New List(Of Integer)


            For i0 = 0 To RoadInterSectionList.Count - 1
                Dim InterSection As RoadInterSection = RoadInterSectionList(i0)

                ' One intersection can add several entries when it joins more than two roads; the
                ' three A lists grow together and stay the same length.
                For ere = 0 To InterSection.RoadsIndicator.Count - 1
                    If InterSection.RoadsIndicator(ere) = RoadIndexA Then

                        For title = 0 To InterSection.RoadsIndicator.Count - 1
                            If RoadIndexA <> InterSection.RoadsIndicator(title) Then
                                ConnectedRoadsA.Add(InterSection.RoadsIndicator(title))
                                InstersectionCenterA.Add(InterSection.center)
                                InterSectionIndexListA.Add(i0)
                            End If
                        Next


                    End If
                Next


                For ere = 0 To InterSection.RoadsIndicator.Count - 1
                    If InterSection.RoadsIndicator(ere) = RoadIndexB Then

                        For title = 0 To InterSection.RoadsIndicator.Count - 1
                            If RoadIndexB <> InterSection.RoadsIndicator(title) Then
                                ConnectedRoadsB.Add(InterSection.RoadsIndicator(title))
                                InstersectionCenterB.Add(InterSection.center)
                                InterSectionIndexListB.Add(i0)
                            End If
                        Next

                    End If
                Next


            Next

            ' The loop counts come from the index lists, which match the lengths of the road and
            ' center lists filled beside them.
            For i0 = 0 To InterSectionIndexListB.Count - 1
                For i1 = 0 To InterSectionIndexListA.Count - 1

                    Dim PointConnectionOF_A_to_all_ As New List(Of NODE)
                    Dim pintconnectionF_A_to_All_ As New List(Of NODE)


                    Dim tempintersectionpointA As List(Of NODE) = GetIfRoadsIntersectionPoint(ConnectedRoadsA(i1), ConnectedRoadsB(i0))

                    If tempintersectionpointA.Count > 0 Then

                        ' Only the first crossing of A and the neighbour is used, even when the
                        ' two meet more than once.
                        Dim irersectiontoA As List(Of NODE) = GetIfRoadsIntersectionPoint(RoadIndexA, ConnectedRoadsA(i1))
                        Dim pointstoIrerssectionOnRoadA As New List(Of NODE)
                        Dim lenghtsfromCenterToIrerssectionOnRoadA As New List(Of NODE)

                        ' Each piece is a slice of one road between two points found within the
                        ' default offset of 2; a piece whose ends cannot be placed comes back
                        ' empty and adds nothing.
                        pointstoIrerssectionOnRoadA = GetIntermidiatepointsfromroads(centera, irersectiontoA(0), Roads(RoadIndexA))
                        lenghtsfromCenterToIrerssectionOnRoadA = GetIntermidiatepointsfromroads(irersectiontoA(0), InstersectionCenterA(i1), Roads(ConnectedRoadsA(i1)))

                        ' The second part of a piece starts at the point that ends the first part,
                        ' so its first point is left out.
                        For j1 = 1 To lenghtsfromCenterToIrerssectionOnRoadA.Count - 1
                            pointstoIrerssectionOnRoadA.Add(lenghtsfromCenterToIrerssectionOnRoadA(j1))
                        Next

                        PointConnectionOF_A_to_all_ = GetIntermidiatepointsfromroads(InstersectionCenterA(i1), tempintersectionpointA(0), Roads(ConnectedRoadsA(i1)))
                        pintconnectionF_A_to_All_ = GetIntermidiatepointsfromroads(tempintersectionpointA(0), InstersectionCenterB(i0), Roads(ConnectedRoadsB(i0)))

                        For j1 = 1 To pintconnectionF_A_to_All_.Count - 1
                            PointConnectionOF_A_to_all_.Add(pintconnectionF_A_to_All_(j1))
                        Next

                        Dim IrerssectionA As List(Of NODE) = GetIfRoadsIntersectionPoint(RoadIndexB, ConnectedRoadsB(i0))

                        Dim PointConnectionOF_B_to_all_ As New List(Of NODE)
                        Dim pintconnectionF_B_to_All_ As New List(Of NODE)

                        PointConnectionOF_B_to_all_ = GetIntermidiatepointsfromroads(InstersectionCenterB(i0), IrerssectionA(0), Roads(ConnectedRoadsB(i0)))
                        pintconnectionF_B_to_All_ = GetIntermidiatepointsfromroads(IrerssectionA(0), centerb, Roads(RoadIndexB))

                        For j1 = 1 To pintconnectionF_B_to_All_.Count - 1
                            PointConnectionOF_B_to_all_.Add(pintconnectionF_B_to_All_(j1))
                        Next


                        ' The three pieces are added one after another without removing the points
                        ' where they meet.
                        For Each punctB As NODE In pointstoIrerssectionOnRoadA
                            templist.Add(punctB)
                        Next

                        For Each punctB As NODE In PointConnectionOF_A_to_all_
                            templist.Add(punctB)
                        Next
                        For Each punctB As NODE In PointConnectionOF_B_to_all_
                            templist.Add(punctB)
                        Next

                        ' The first crossing pair found wins; no shorter pair is looked for.
                        GoTo fff

                    End If
                Next
            Next
fff:
            Return templist
        End Function

        ''' <summary>
        ''' Same joining steps as GetIfRoadsIntersectionPoint2, but the collected road is
        ''' RoadsIndicator(ere), which the test before it makes equal to RoadIndexA, or RoadIndexB
        ''' on the B side. With the duplicate check, each side's list holds at most one entry: the
        ''' road itself and the center of the first intersection that names it.
        ''' </summary>
        Public Function GetIfRoadsIntersectionPoint3(ByRef RoadIndexA As Integer, ByRef RoadIndexB As Integer, ByRef centera As NODE, ByRef centerb As NODE)

            Dim templist As New List(Of NODE)
            Dim byy As New List(Of Integer)

            Dim ConnectedRoadsA As New List(Of Integer)
            Dim InstersectionCenterA As New List(Of NODE)

            Dim InterSectionIndexListA As New List(Of Integer)

            Dim ConnectedRoadsB As New List(Of Integer)
            Dim InstersectionCenterB As New List(Of NODE)
            Dim InterSectionIndexListB As New List(Of Integer)


            For i0 = 0 To RoadInterSectionList.Count - 1
                Dim InterSection As RoadInterSection = RoadInterSectionList(i0)

                For ere = 0 To InterSection.RoadsIndicator.Count - 1
                    If InterSection.RoadsIndicator(ere) = RoadIndexA Then


                        Dim flag23y As Boolean = True
                        If ConnectedRoadsA.Count > 0 Then
                            For kk = 0 To ConnectedRoadsA.Count - 1
                                If ConnectedRoadsA(kk) = InterSection.RoadsIndicator(ere) Then
                                    flag23y = False
                                End If
                            Next
                        End If
                        If flag23y Then
                            ConnectedRoadsA.Add(InterSection.RoadsIndicator(ere))
                            InstersectionCenterA.Add(InterSection.center)
                            InterSectionIndexListA.Add(i0)
                        End If

                    End If
                Next


                For ere = 0 To InterSection.RoadsIndicator.Count - 1
                    If InterSection.RoadsIndicator(ere) = RoadIndexB Then

                        Dim flag23y As Boolean = True
                        If ConnectedRoadsB.Count > 0 Then
                            For kk = 0 To ConnectedRoadsB.Count - 1
                                If ConnectedRoadsB(kk) = InterSection.RoadsIndicator(ere) Then
                                    flag23y = False
                                End If
                            Next

                        End If
                        If flag23y Then
                            ConnectedRoadsB.Add(InterSection.RoadsIndicator(ere))
                            InstersectionCenterB.Add(InterSection.center)
                            InterSectionIndexListB.Add(i0)
                        End If

                    End If
                Next


            Next

            For i0 = 0 To InterSectionIndexListB.Count - 1
                For i1 = 0 To InterSectionIndexListA.Count - 1
                    Dim templist2 As New List(Of NODE)

                    Dim tempintersectionpointA As List(Of NODE) = GetIfRoadsIntersectionPoint(ConnectedRoadsA(i1), ConnectedRoadsB(i0))

                    If Not tempintersectionpointA Is Nothing Then
                        If tempintersectionpointA.Count > 0 Then

                            Dim irersectiontoA As List(Of NODE) = GetIfRoadsIntersectionPoint(RoadIndexA, ConnectedRoadsA(i1))
                            Dim pointstoIrerssectionOnRoadA As New List(Of NODE)
                            Dim lenghtsfromCenterToIrerssectionOnRoadA As New List(Of NODE)

                            pointstoIrerssectionOnRoadA = GetIntermidiatepointsfromroads(centera, irersectiontoA(0), Roads(RoadIndexA))
                            lenghtsfromCenterToIrerssectionOnRoadA = GetIntermidiatepointsfromroads(irersectiontoA(0), InstersectionCenterA(i1), Roads(ConnectedRoadsA(i1)))

                            For j1 = 1 To lenghtsfromCenterToIrerssectionOnRoadA.Count - 1
                                pointstoIrerssectionOnRoadA.Add(lenghtsfromCenterToIrerssectionOnRoadA(j1))
                            Next

                            Dim PointConnectionOF_A_to_all_ As New List(Of NODE)
                            Dim pintconnectionF_A_to_All_ As New List(Of NODE)

                            PointConnectionOF_A_to_all_ = GetIntermidiatepointsfromroads(InstersectionCenterA(i1), tempintersectionpointA(0), Roads(ConnectedRoadsA(i1)))
                            pintconnectionF_A_to_All_ = GetIntermidiatepointsfromroads(tempintersectionpointA(0), InstersectionCenterB(i0), Roads(ConnectedRoadsB(i0)))

                            For j1 = 1 To pintconnectionF_A_to_All_.Count - 1
                                PointConnectionOF_A_to_all_.Add(pintconnectionF_A_to_All_(j1))
                            Next

                            ' The B piece here starts from the first crossing of road A with its
                            ' collected road.
                            Dim IrerssectionA As List(Of NODE) = GetIfRoadsIntersectionPoint(RoadIndexA, ConnectedRoadsA(i1))

                            Dim PointConnectionOF_B_to_all_ As New List(Of NODE)
                            Dim pintconnectionF_B_to_All_ As New List(Of NODE)

                            PointConnectionOF_B_to_all_ = GetIntermidiatepointsfromroads(InstersectionCenterB(i0), IrerssectionA(0), Roads(ConnectedRoadsB(i0)))
                            pintconnectionF_B_to_All_ = GetIntermidiatepointsfromroads(IrerssectionA(0), centerb, Roads(RoadIndexB))


                            For j1 = 1 To pintconnectionF_B_to_All_.Count - 1
                                PointConnectionOF_B_to_all_.Add(pintconnectionF_B_to_All_(j1))
                            Next


                            For Each punctB As NODE In pointstoIrerssectionOnRoadA
                                templist.Add(punctB)
                            Next

                            For Each punctB As NODE In PointConnectionOF_A_to_all_
                                templist.Add(punctB)
                            Next
                            For Each punctB As NODE In PointConnectionOF_B_to_all_
                                templist.Add(punctB)
                            Next

                            GoTo fff

                        End If
                    End If
                Next
            Next
fff:
            Return templist
        End Function


        ''' <summary>
        ''' Returns the slice of RoadCheck's points from the one matching CheckPointStart to the one
        ''' matching CheckpointAtEnd, in that direction. A point matches when both X and Y are
        ''' within offset, a square test rather than a circle, and when several points match, the
        ''' last one found is used. Returns an empty list when either end has no match or both ends
        ''' match the same point.
        ''' </summary>
        Public Function GetIntermidiatepointsfromroads(ByRef CheckPointStart As NODE, ByRef CheckpointAtEnd As NODE, ByRef RoadCheck As Road, Optional ByVal offset As Double = 2)
            Dim PointsToAdd As New List(Of NODE)
            Dim PointsToAdd1 As New List(Of NODE)
            Dim start As Integer = -1
            Dim ends As Integer = -1

            For kk = 0 To RoadCheck.RoadPoints.Count - 1
                If Math.Abs(CheckPointStart.X - RoadCheck.RoadPoints(kk).X) <= offset And Math.Abs(CheckPointStart.Y - RoadCheck.RoadPoints(kk).Y) <= offset Then
                    start = kk
                End If
                If Math.Abs(CheckpointAtEnd.X - RoadCheck.RoadPoints(kk).X) <= offset And Math.Abs(CheckpointAtEnd.Y - RoadCheck.RoadPoints(kk).Y) <= offset Then
                    ends = kk
                End If
            Next

            If start >= 0 And ends >= 0 And start <> ends Then

                If start < ends Then
                    For i1 = start To ends
                        PointsToAdd.Add(RoadCheck.RoadPoints(i1))
                    Next
                End If
                ' Example: with start at index 4 and end at index 1, indices 1 to 4 are gathered
                ' and then reversed, giving points 4, 3, 2, 1.
                If start > ends Then
                    For i1 = ends To start
                        PointsToAdd1.Add(RoadCheck.RoadPoints(i1))
                    Next

                    For i1 = 0 To PointsToAdd1.Count - 1
                        PointsToAdd.Add(PointsToAdd1(PointsToAdd1.Count - 1 - i1))
                    Next

                End If

                Return PointsToAdd
            Else
                Return PointsToAdd

            End If

        End Function

        ''' <summary>
        ''' Returns the distance from CheckPoint to the first road segment, in road and point order,
        ''' that lies within offset, which is not necessarily the nearest one. Returns Nothing when
        ''' none is close enough; a caller that converts the result to a number cannot tell that
        ''' apart from a distance of 0.
        ''' </summary>
        Public Function PointIsNearRoads(ByRef CheckPoint As NODE, Optional ByVal offset As Double = 2)
            For iy = 0 To Roads.Count - 1
                For jy = 1 To Roads(iy).RoadPoints.Count - 1
                    Dim distance As Double = DistancePointLineSegment(Roads(iy).RoadPoints(jy), Roads(iy).RoadPoints(jy - 1), CheckPoint)

                    If distance <= offset Then
                        Return distance
                    End If

                Next
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Projects node3 onto the line through node1 and node2 as the fraction u along the
        ''' segment, clamps to an endpoint when u is outside 0 to 1, and returns the distance to
        ''' that closest point. Example: segment (0,0) to (10,0) and point (5,3): u = 0.5, closest
        ''' (5,0), distance 3; point (15,4): u = 1.5, so (10,0) is used and the distance is about
        ''' 6.4.
        ''' </summary>
        Private Function DistancePointLineSegment(ByVal node1 As NODE, ByVal node2 As NODE, ByVal node3 As NODE) As Double
            Dim px As Double = node2.X - node1.X
            Dim py As Double = node2.Y - node1.Y

            Dim temp As Double = (px * px) + (py * py)

            ' When node1 and node2 coincide, temp is 0 and Double division gives NaN instead of
            ' throwing, so the distance is NaN and fails every "<= offset" test.
            Dim u As Double = ((node3.X - node1.X) * px + (node3.Y - node1.Y) * py) / (temp)

            Dim tempClosest As New NODE(False)
            If u < 0 Then
                tempClosest = node1.Clone(True)
            ElseIf u > 1 Then
                tempClosest = node2.Clone(True)
            Else
                tempClosest = New NODE(False)
                tempClosest.X = node1.X + u * px
                tempClosest.Y = node1.Y + u * py
            End If

            Dim dx As Double = node3.X - tempClosest.X
            Dim dy As Double = node3.Y - tempClosest.Y

            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        ''' <summary>
        ''' Makes a road drawable only when its type appears in RoadsTypes; an empty list hides all
        ''' roads.
        ''' </summary>
        Public Sub UpdateDrawForRoads(ByRef RoadsTypes As List(Of Integer))
            For Each roadd As Road In Roads
                roadd.Draw = False
                For Each type1 In RoadsTypes
                    If roadd.RoadType = type1 Then
                        roadd.Draw = True
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Reads the Model space polylines and keeps those on the layers major_roads, minor_roads
        ''' and high_ways, setting the matching road type. Every road then in Roads, including any
        ''' that were there before this call, goes through convert_vertices. FindCrossSections then
        ''' adds intersections for road pairs not yet recorded.
        ''' </summary>
        Public Sub ImportRoadsFromDxf(ByRef P3 As Project3D_Deep, ByRef CoordinatesUtm As FRM_CoordinatesUtm, ByRef doc As netDxf.DxfDocument, ByRef strFileName As String)
            'imports major road 
            Dim importer As New netDXF_IO_DX
            Dim entities As New classEntitiesCollection
            importer.importEntities(entities, doc, "Model")


            For Each pol1 As CalnotoCad.sPolylineType In entities.polylines

                Dim road1 As New Road
                Dim latlongstation As New List(Of NODE)

                For Each vertex1 As CalnotoCad.sPolylineVertexType In pol1.vertex
                    Dim latlongstation1 As New NODE(False)
                    latlongstation1.X = vertex1.x
                    latlongstation1.Y = vertex1.y
                    latlongstation.Add(latlongstation1)
                Next


                road1.RoadPoints = latlongstation
                ' Layer names are compared exactly, so any other layer, or a different letter
                ' case, is skipped.
                If pol1.layer = "major_roads" Then
                    road1.RoadType = road1.RoadTypeMajor
                    Roads.Add(road1)
                ElseIf pol1.layer = "minor_roads" Then
                    road1.RoadType = road1.RoadTypeMinor
                    Roads.Add(road1)
                ElseIf pol1.layer = "high_ways" Then
                    road1.RoadType = road1.RoadTypeHighWay
                    Roads.Add(road1)
                End If

            Next
            ' convert_vertices drops roads left with fewer than two points, which moves later
            ' roads to lower positions in Roads.
            Roads = convert_vertices(CoordinatesUtm.EASTING, CoordinatesUtm.NORTHING, CoordinatesUtm.epsg, P3)
            Dim streetslabel As New List(Of CalnotoCad.sDtmLite)
            Dim buildinglayer As New List(Of CalnotoCad.sDtmLite)
            Dim arealabellayer As New List(Of CalnotoCad.sDtmLite)

            FindCrossSections(Me)
        End Sub

        ''' <summary>
        ''' Returns the Model space polylines as they are, either all of them or only those on
        ''' layerName; nothing is converted or stored on any instance.
        ''' </summary>
        Public Shared Function ImportAlignmentsFromDxf(ByRef doc As netDxf.DxfDocument, ByRef strFileName As String, ByRef FilterByLayerName As Boolean, ByRef layerName As String) As List(Of CalnotoCad.sPolylineType)
            'imports major road 
            Dim importer As New netDXF_IO_DX
            Dim entities As New classEntitiesCollection
            Dim alignments As New List(Of CalnotoCad.sPolylineType)
            importer.importEntities(entities, doc, "Model")

            If Not FilterByLayerName Then
                For Each pol1 As CalnotoCad.sPolylineType In entities.polylines
                    alignments.Add(pol1)
                Next
            Else
                ' When FilterByLayerName is True, polylines are limited to layerName; when it is
                ' False, every polyline is returned.
                For Each pol1 As CalnotoCad.sPolylineType In entities.polylines
                    If pol1.layer = layerName Then
                        alignments.Add(pol1)
                    End If
                Next
            End If
            Return alignments
        End Function


        ''' <summary>
        ''' For each road, adds Easting and Northing to the X and Y of each point, reprojects the
        ''' points from the given EPSG code to 4326 (WGS 84 latitude and longitude), and passes them
        ''' to a new Road through ImportFromDXF. Only roads ending with more than one point are
        ''' returned, each keeping its road type. Roads itself is left unchanged; the caller
        ''' replaces it with the result.
        ''' </summary>
        Public Function convert_vertices(Easting As Double, Northing As Double, epsg As Integer, p3 As Project3D_Deep)
            'first convert each road to the right class Roads and reproject from
            ' ithe current crs(set by user) to the db's crs to convert X Y nodes to Lng Lat
            Dim roadsout As New List(Of Road)

            For Each roadItem In Roads
                Dim vertices_xy As New List(Of ValriLix.Entities.sTopoPoint)
                Dim roadType As Integer = roadItem.RoadType

                Dim latlongcorrconverted As New List(Of NODE)
                Dim latlongcorr As New List(Of NODE)
                'convert to wgs84
                For Each nodepoint In roadItem.RoadPoints
                    Dim correcteedline As New NODE(False)
                    correcteedline.X = nodepoint.X
                    correcteedline.Y = nodepoint.Y

                    latlongcorr.Add(correcteedline)

                    Dim point1 As New ValriLix.Entities.sTopoPoint()
                    point1.x = Easting + nodepoint.X
                    point1.y = Northing + nodepoint.Y

                    vertices_xy.Add(point1)
                Next
                ' The reprojected list is read back by position, so it must keep the same count
                ' and order as the input points.
                vertices_xy = ValriLix.Projections.Reprojection.ReprojectListFromCodes(vertices_xy, epsg, 4326)
                For kk0 = 0 To vertices_xy.Count - 1
                    Dim point1 As ValriLix.Entities.sTopoPoint = vertices_xy(kk0)
                    Dim corrected As New NODE(False)
                    corrected.X = point1.x
                    corrected.Y = point1.y
                    corrected.Z = latlongcorr(kk0).Z
                    latlongcorrconverted.Add(corrected)
                Next

                'Convert from wgs84 to p3.RefLat 

                Dim GmapPoly As New GMapControl()
                Dim converted_back_to_local As New List(Of NODE)

                For j1 = 0 To latlongcorrconverted.Count - 1
                    Dim cornerspoints0 As NODE = latlongcorrconverted(j1)
                    ' Each road creates its own GMapControl for this conversion.
                    Dim point0 As GPoint = GmapPoly.FromLatLngToLocal(New PointLatLng(cornerspoints0.X, cornerspoints0.Y))
                    Dim nodepoint As New NODE(False)
                    nodepoint.X = point0.X
                    nodepoint.Y = point0.Y
                    converted_back_to_local.Add(nodepoint)
                Next

                Dim road1 As New Road
                road1.RoadPoints = converted_back_to_local
                road1.RoadType = roadType
                ' ImportFromDXF replaces the points set just above with GenerateProjectVertices
                ' output, so the final road points come from the reprojected latitude and
                ' longitude values.
                road1.ImportFromDXF(p3.GeneralInfo, p3, latlongcorrconverted, converted_back_to_local)
                If road1.RoadPoints.Count > 1 Then

                    roadsout.Add(road1)
                End If
            Next

            Return roadsout
        End Function

        ''' <summary>
        ''' Builds roads from mesh data: each vertex is offset by Easting and Northing, reprojected
        ''' to 4326 and passed to Road.ImportFromDXF, and each road is appended to Roads without a
        ''' point-count filter and with the default road type 0. The vertex Z gets RefElevation
        ''' added and is divided by Conversi, which is ft_m only when the project unit system is 1.
        ''' Intersections are not searched here.
        ''' </summary>
        Public Sub ConvertCoordinatesRoadsAndImport(ByVal Dxf_major_roads As List(Of ValriLix.Dtm.sDtmLite), Easting As Double, Northing As Double, epsg As Integer, strFileName As String, p3 As Project3D_Deep, Length As Integer, ByVal RefElevation As Double)
            Dim Conversi As Double = 1


            If p3.GeneralInfo.UnitSystem = 1 Then
                Conversi = ft_m 'from feet to meteres
            End If


            For Each road1 As ValriLix.Dtm.sDtmLite In Dxf_major_roads
                Dim vertices_xy As New List(Of ValriLix.Entities.sTopoPoint)
                Dim even As New List(Of NODE)


                Dim triangles As New List(Of MOD_ExtrudedStructure.MeshTriangle)

                Dim latlongcorrconverted As New List(Of NODE)
                Dim latlongcorr As New List(Of NODE)
                'convert to wgs84
                For Each nodepoint In road1.vertexList
                    Dim correcteedline As New NODE(False)
                    correcteedline.X = nodepoint.x
                    correcteedline.Y = nodepoint.y
                    ' Example: z = 10 and RefElevation = 90 with Conversi = 1 give a Z of 100.
                    correcteedline.Z = (nodepoint.z + RefElevation) / Conversi
                    latlongcorr.Add(correcteedline)

                    Dim point1 As New ValriLix.Entities.sTopoPoint()
                    point1.x = Easting + nodepoint.x
                    point1.y = Northing + nodepoint.y
                    point1.z = 0
                    vertices_xy.Add(point1)
                Next


                Dim i4 As Integer = 0
                ' Each mesh triangle's three vertex indices are copied into a MeshTriangle in the
                ' same order.
                For Each nodepoint As ValriLix.Dtm.sDtmTriangleL In road1.triangleList
                    Dim TriangleNew As New MOD_ExtrudedStructure.MeshTriangle
                    TriangleNew.N1 = nodepoint.v0
                    TriangleNew.N2 = nodepoint.v1
                    TriangleNew.N3 = nodepoint.v2
                    i4 += 1
                    triangles.Add(TriangleNew)
                Next

                ' Z is set to 0 for the reprojection; the height kept in latlongcorr is put back
                ' by position afterwards.
                vertices_xy = ValriLix.Projections.Reprojection.ReprojectListFromCodes(vertices_xy, epsg, 4326)
                For kk0 = 0 To vertices_xy.Count - 1
                    Dim point1 As ValriLix.Entities.sTopoPoint = vertices_xy(kk0)
                    Dim corrected As New NODE(False)
                    corrected.X = point1.x
                    corrected.Y = point1.y
                    corrected.Z = latlongcorr(kk0).Z
                    latlongcorrconverted.Add(corrected)
                Next

                'Convert from wgs84 to p3.RefLat 

                Dim GmapPoly As New GMapControl()
                Dim converted_back_to_local As New List(Of NODE)

                For j1 = 0 To latlongcorrconverted.Count - 1
                    Dim cornerspoints0 As NODE = latlongcorrconverted(j1)
                    Dim point0 As GPoint = GmapPoly.FromLatLngToLocal(New PointLatLng(cornerspoints0.X, cornerspoints0.Y))
                    Dim nodepoint As New NODE(False)
                    nodepoint.X = point0.X
                    nodepoint.Y = point0.Y
                    nodepoint.Z = latlongcorr(j1).Z
                    converted_back_to_local.Add(nodepoint)
                Next


                Try
                    Dim road_extruded As New Road

                    road_extruded.ImportFromDXF(p3.GeneralInfo, p3, latlongcorrconverted, converted_back_to_local)

                    Me.Roads.Add(road_extruded)
                Catch ex As Exception
                    ' A failure on one road shows the exception text and the loop goes on with the
                    ' next road.
                    MsgBox(ex.ToString())
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Takes roads and their positions from the CadMapperRoads passed in, but
        ''' FindInduvidualCrossSections records the intersections in this instance's
        ''' RoadInterSectionList, so the two should be the same object.
        ''' </summary>
        Public Sub FindCrossSections(ByRef CadMapperRoads As CadMapperRoads)


            For Q = 0 To CadMapperRoads.Roads.Count - 1
                For R = 0 To CadMapperRoads.Roads.Count - 1
                    If Q <> R Then

                        ' Every ordered pair is tested.
                        FindInduvidualCrossSections(CadMapperRoads.Roads(Q), CadMapperRoads.Roads(R), Q, R)
                    End If
                Next
            Next
        End Sub


        ''' <summary>
        ''' Records where two roads cross as one intersection. The crossing points from
        ''' GetCrossRoads are averaged into a center; if an existing intersection lies within 1 unit
        ''' of that center on both axes, the roads it does not yet list are added to it together
        ''' with their angles, otherwise a new intersection is added. Returns True when crossing
        ''' points were found and False otherwise.
        ''' </summary>
        Public Function FindInduvidualCrossSections(ByRef RoadA As Road, ByRef roadb As Road, ByRef A As Integer, ByRef B As Integer)
            'find most common road type between the 2 roads type
            Dim temprispoint As New RoadInterSection
            Dim newItersection As Boolean = True
            ' Gives -1 for road types outside 0, 1 and 2.
            Dim Intersectiontype As Integer = GetintersectionType(RoadA.RoadType, roadb.RoadType)
            Dim Existing As Boolean = False
            Dim elementoftheintersection As New List(Of Integer)

            elementoftheintersection.Add(A)
            elementoftheintersection.Add(B)


            Dim newIntersectionPoints As New List(Of NODE)

            ' A pair already recorded, in either order, is not scanned again.
            For j0 = 0 To RoadInterSectionList.Count - 1
                If RoadInterSectionList(j0).RoadsIndicator(0) = elementoftheintersection(0) And RoadInterSectionList(j0).RoadsIndicator(1) = elementoftheintersection(1) Then
                    Existing = True
                ElseIf RoadInterSectionList(j0).RoadsIndicator(1) = elementoftheintersection(0) And RoadInterSectionList(j0).RoadsIndicator(0) = elementoftheintersection(1) Then
                    Existing = True
                End If
            Next
            If Existing Then Return False

            'find temporary routepoints and crossection angles
            temprispoint =
                    GetCrossRoads(RoadA, roadb, elementoftheintersection)

            If Not temprispoint Is Nothing Then
                newIntersectionPoints = temprispoint.InterSectionPoints
            Else
                newIntersectionPoints = Nothing
            End If


            If Not newIntersectionPoints Is Nothing Then


                ' All crossing points of the pair are averaged into one center. Example: two roads
                ' crossing at (0,0) and at (100,0) give a single intersection centered at (50,0).
                Dim CenterCrossSection As New NODE(False)
                Dim Centervector As New NODE(False)
                For Each Nodevector1 As NODE In newIntersectionPoints
                    Centervector.X += Nodevector1.X
                    Centervector.Y += Nodevector1.Y
                Next

                CenterCrossSection.X = Centervector.X / newIntersectionPoints.Count
                CenterCrossSection.Y = Centervector.Y / newIntersectionPoints.Count

                For Each RoadinterSection1 In RoadInterSectionList
                    ' Every existing intersection within this 1 unit box is updated, so one road
                    ' pair can be merged into more than one intersection.
                    If Math.Abs(RoadinterSection1.center.X - CenterCrossSection.X) < 1 And Math.Abs(RoadinterSection1.center.Y - CenterCrossSection.Y) < 1 Then
                        newItersection = False


                        Dim flag34 As New List(Of Boolean)
                        For kk = 0 To temprispoint.RoadsAngles.Count - 1
                            flag34.Add(True)
                        Next
                        For iu = 0 To temprispoint.RoadsAngles.Count - 1
                            ' The loop bound comes from RoadsAngles while RoadsIndicator is
                            ' indexed, which relies on both lists having the same length.
                            For kl = 0 To RoadinterSection1.RoadsAngles.Count - 1
                                If RoadinterSection1.RoadsIndicator(kl) = temprispoint.RoadsIndicator(iu) Then
                                    flag34(iu) = False
                                End If
                            Next
                        Next
                        ' RoadsAngles and RoadsIndicator are extended together so they stay the
                        ' same length.
                        For gg = 0 To temprispoint.RoadsAngles.Count - 1
                            If flag34(gg) Then
                                RoadinterSection1.RoadsAngles.Add(temprispoint.RoadsAngles(gg))
                                RoadinterSection1.RoadsIndicator.Add(temprispoint.RoadsIndicator(gg))
                            End If
                        Next
                    End If
                Next


                If newItersection Then


                    ' The constructor works the center out again from the same points, so it
                    ' equals CenterCrossSection.
                    RoadInterSectionList.Add(New RoadInterSection(elementoftheintersection,
                                                                  Intersectiontype,
                                                                  newIntersectionPoints, temprispoint.RoadsAngles))
                End If

                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Tests every segment of RoadA against every segment of RoadB using slope and intercept,
        ''' with separate handling when either segment is vertical. Each crossing adds its point,
        ''' the two segment angles, and both road indices. Returns a new intersection holding the
        ''' crossing points, the angles of the first crossing and the caller's index list itself, or
        ''' Nothing when the roads do not cross.
        ''' </summary>
        Public Function GetCrossRoads(ByRef RoadA As Road, ByRef roadb As Road, ByRef RoadsIterration As List(Of Integer))
            Dim newIntersection As New RoadInterSection
            Dim interPoints As New List(Of NODE)
            Dim offresult As Double = 1
            Dim RoadAIndex As New List(Of Double)
            Dim InterSectionIndex As New List(Of Integer)
            For j0 = 1 To RoadA.RoadPoints.Count - 1
                For k0 = 1 To roadb.RoadPoints.Count - 1

                    Dim IsIntersectionFromList As Boolean = True
                    Dim x1 As Double = RoadA.RoadPoints(j0).X
                    Dim y1 As Double = RoadA.RoadPoints(j0).Y
                    Dim x2 As Double = RoadA.RoadPoints(j0 - 1).X
                    Dim y2 As Double = RoadA.RoadPoints(j0 - 1).Y

                    Dim x3 As Double = roadb.RoadPoints(k0).X
                    Dim y3 As Double = roadb.RoadPoints(k0).Y
                    Dim x4 As Double = roadb.RoadPoints(k0 - 1).X
                    Dim y4 As Double = roadb.RoadPoints(k0 - 1).Y


                    ' Double division does not throw: a vertical segment gives an infinite slope,
                    ' which the vertical branches below then work around. Parallel segments give
                    ' an infinite or NaN X0, and collinear ones give 0/0 = NaN, which fails every
                    ' range test, so no point is added.
                    Dim a1 = (y2 - y1) / (x2 - x1)
                    Dim b1 = y1 - a1 * x1
                    Dim a2 = (y4 - y3) / (x4 - x3)
                    Dim b2 = y3 - a2 * x3
                    Dim X0 As Double = (b2 - b1) / (a1 - a2)
                    Dim y0 As Double = a1 * X0 + b1

                    ' For a vertical A segment, B is rejected when both its ends lie on the same
                    ' side of A's ends in this pairing; otherwise B's line is evaluated at A's X,
                    ' and the point counts only if that Y lies strictly between B's end Y values.
                    If x2 - x1 = 0 Then
                        If y4 < y1 And y3 < y2 Then
                            IsIntersectionFromList = False
                        ElseIf y4 > y1 And y3 > y2 Then
                            IsIntersectionFromList = False
                        Else
                            y0 = a2 * x2 + b2
                            If (y4 < y0 And y0 < y3) Or (y4 > y0 And y0 > y3) Then
                                Dim intrr As New NODE(False)
                                intrr.X = x2
                                intrr.Y = y0
                                interPoints.Add(intrr)


                                RoadAIndex.Add(FindAnglefromX(x1, y1, x2, y2)) 'road A
                                RoadAIndex.Add(FindAnglefromX(x3, y3, x4, y4)) 'road B
                                InterSectionIndex.Add(RoadsIterration(0))
                                InterSectionIndex.Add(RoadsIterration(1))

                                X0 = x2
                            End If
                        End If
                    ElseIf x4 - x3 = 0 Then
                        If (y4 < y1 And y3 < y2) Then
                            IsIntersectionFromList = False
                        ElseIf (y4 > y1 And y3 > y2) Then
                            IsIntersectionFromList = False
                        Else
                            y0 = a1 * x3 + b1
                            If (y2 < y0 And y0 < y1) Or (y2 > y0 And y0 > y1) Then
                                Dim intrr As New NODE(False)
                                intrr.X = x3
                                intrr.Y = y0
                                interPoints.Add(intrr)


                                RoadAIndex.Add(FindAnglefromX(x1, y1, x2, y2)) 'road A
                                RoadAIndex.Add(FindAnglefromX(x3, y3, x4, y4)) 'road B
                                InterSectionIndex.Add(RoadsIterration(0))
                                InterSectionIndex.Add(RoadsIterration(1))
                                X0 = x3
                            End If
                        End If

                    ElseIf ((x1 < X0 + offresult And X0 < x2 + offresult) Or (x1 + offresult > X0 And X0 + offresult > x2)) And ((x3 < X0 + offresult And X0 < x4 + offresult) Or (x3 + offresult > X0 And X0 + offresult > x4)) And IsIntersectionFromList Then

                        If ((y1 < y0 + offresult And y0 < y2 + offresult) Or (y1 + offresult > y0 And y0 + offresult > y2)) And ((y3 < y0 + offresult And y0 < y4 + offresult) Or (y3 + offresult > y0 And y0 + offresult > y4)) Then
                            Dim intrr As New NODE(False)
                            intrr.X = X0
                            intrr.Y = y0
                            interPoints.Add(intrr)

                            RoadAIndex.Add(FindAnglefromX(x1, y1, x2, y2)) 'road A
                            RoadAIndex.Add(FindAnglefromX(x3, y3, x4, y4)) 'road B
                            InterSectionIndex.Add(RoadsIterration(0))
                            InterSectionIndex.Add(RoadsIterration(1))
                        End If
                    Else
                        IsIntersectionFromList = False
                    End If

                Next
            Next

            Dim roadsangle As New List(Of Double)
            'end of the search
            Dim ssac As Boolean = True

            ' With more than one crossing only the first two angles are kept, the pair from the
            ' first crossing, so the angle list matches the two road indices.
            If RoadAIndex.Count > 2 Then


                For ayt = 0 To 1
                    roadsangle.Add(RoadAIndex(ayt))
                Next

            Else
                roadsangle = RoadAIndex
            End If


            If interPoints.Count > 0 And ssac Then

                newIntersection.RoadsAngles = roadsangle
                newIntersection.InterSectionPoints = interPoints
                ' The caller's list object is stored as is, and FindInduvidualCrossSections passes
                ' the same object to the new intersection.
                newIntersection.RoadsIndicator = RoadsIterration
                Return newIntersection

            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Maps a pair of road types (0 minor, 1 major, 2 highway, as in Road's type fields) to the
        ''' intersection type codes in RoadInterSection, in either order. Example: 2 and 1 give 4; a
        ''' type outside 0 to 2 gives -1.
        ''' </summary>
        Public Function GetintersectionType(ByVal RoadAtype As Integer, ByVal RoadBtype As Integer)

            If RoadAtype = 0 And RoadBtype = 0 Then
                Return 0 'return minorminor
            End If
            If (RoadAtype = 0 And RoadBtype = 1) Or (RoadAtype = 1 And RoadBtype = 0) Then
                Return 1 'return majorminor
            End If
            If RoadAtype = 1 And RoadBtype = 1 Then
                Return 2 'return major major
            End If
            If (RoadAtype = 0 And RoadBtype = 2) Or (RoadAtype = 2 And RoadBtype = 0) Then
                Return 3 'return highway minor
            End If
            If (RoadAtype = 1 And RoadBtype = 2) Or (RoadAtype = 2 And RoadBtype = 1) Then
                Return 4 'return highway major
            End If
            If RoadAtype = 2 And RoadBtype = 2 Then
                Return 5 'return highway highway
            End If


            Return -1 ' nothing of the listed case return failed function
        End Function

        ''' <summary>
        ''' Shifts every road, alignment and intersection by the same offset through their own Move
        ''' methods.
        ''' </summary>
        Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)
            For Each cl_road In Roads
                cl_road.Move(DX, DY, DZ)
            Next

            For Each cl_alignment In alignment
                cl_alignment.Move(DX, DY, DZ)
            Next

            For Each cl_roadinter As RoadInterSection In RoadInterSectionList

                cl_roadinter.Move(DX, DY, DZ)
            Next


        End Sub

        ''' <summary>
        ''' Scales X and Y of roads, intersections and alignments by m; Z is kept as it was.
        ''' </summary>
        Public Sub Scale(ByRef m As Double)
            For Each roadItem In Roads
                roadItem.scale(m)
            Next
            For Each crossing In RoadInterSectionList
                crossing.scale(m)
            Next
            For Each alignmentitem In alignment
                alignmentitem.scale(m)
            Next

        End Sub


    End Class


#Region "ROADCLASS"
    ''' <summary>
    ''' One road as a polyline of points with a type code, width, elevation and draw flag; its
    ''' position in CadMapperRoads.Roads is how intersections refer to it.
    ''' </summary>
    Public Class Road
        Public Name As String
        Public GoogleID As String
        Public Draw As Boolean = True
        Public RoadType As Integer = 0
        Public BaseEL As Double

        Public RoadPoints As New List(Of NODE)
        Public Width As Double
        ''' <summary>
        ''' Type codes used by RoadType and matched by GetintersectionType: 0 minor, 1 major, 2
        ''' highway.
        ''' </summary>
        Public RoadTypeMinor As Integer = 0
        Public RoadTypeMajor As Integer = 1
        Public RoadTypeHighWay As Integer = 2

        ''' <summary>
        ''' Writes a Road element holding the scalar fields and one RoadpointToWrite element per
        ''' point, in order. Draw is written as lowercase "true" or "false", which ReadXML tests
        ''' for; the other numbers become text by implicit conversion.
        ''' </summary>
        Sub SaveToXML(ByRef wn As Xml.XmlWriter)
            Dim OpenFlag_road As Boolean = True

            wn.WriteStartElement("Road")

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("GoogleID", GoogleID)
            wn.WriteElementString("BaseEL", BaseEL)
            Select Case Draw
                Case True
                    wn.WriteElementString("Draw", "true")

                Case False
                    wn.WriteElementString("Draw", "false")
            End Select
            wn.WriteElementString("RoadType", RoadType)

            wn.WriteElementString("Width", Width)

            For Each point In RoadPoints
                writeXMLTempPoint(wn, point)
            Next

            wn.WriteEndElement()

        End Sub

        Sub writeXMLTempPoint(ByRef wn As Xml.XmlWriter, ByRef RoadpointToWrite As NODE)
            wn.WriteStartElement("RoadpointToWrite")
            wn.WriteElementString("x", RoadpointToWrite.X)
            wn.WriteElementString("y", RoadpointToWrite.Y)
            wn.WriteElementString("z", RoadpointToWrite.Z)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Fills this road from its child elements; unknown names are skipped. Points are appended,
        ''' so reading into a road that already has points keeps the old ones. Draw is True only for
        ''' the text "true" in any letter case, and False for anything else.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)


            Dim templine As New Road

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName

                    Case "Name"
                        Name = Node_Property.InnerText
                    Case "GoogleID"
                        GoogleID = Node_Property.InnerText
                    Case "BaseEL"
                        BaseEL = Node_Property.InnerText
                    Case "RoadType"
                        RoadType = Node_Property.InnerText
                    Case "Draw"
                        If Node_Property.InnerText.ToLower = "true" Then
                            Draw = True
                        Else
                            Draw = False
                        End If
                    Case "Width"
                        Width = Node_Property.InnerText
                    Case "RoadpointToWrite"
                        Dim templine2 As NODE = ReadXMLTempPoint(Node_Property.ChildNodes)
                        RoadPoints.Add(templine2)
                End Select


            Next

        End Sub
        ''' <summary>
        ''' Builds a point from x, y and z children; a missing child leaves that coordinate at the
        ''' value a new NODE starts with.
        ''' </summary>
        Function ReadXMLTempPoint(ByRef wn As Xml.XmlNodeList)

            Dim RoadpointToWrite As New NODE(False)

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName

                    Case "x"
                        RoadpointToWrite.X = Node_Property.InnerText
                    Case "y"
                        RoadpointToWrite.Y = Node_Property.InnerText
                    Case "z"
                        RoadpointToWrite.Z = Node_Property.InnerText

                End Select


            Next


            Return RoadpointToWrite
        End Function

        ''' <summary>
        ''' Sets RoadPoints from latitude and longitude vectors through GenerateProjectVertices,
        ''' using the reference latitude, longitude and project information of Project3D rather than
        ''' the P3 argument, then sets the default width from MyI and names the road after its type.
        ''' A type other than 0, 1 or 2 keeps its existing name.
        ''' </summary>
        Public Sub ImportFromDXF(ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, ByRef latlongvectors As List(Of NODE), ByRef vectors As List(Of NODE))

            RoadPoints = GenerateProjectVertices(latlongvectors, Project3D.MapRef.RefLatitude, Project3D.MapRef.RefLongitude, Project3D.GeneralInfo)

            ' RoadType is passed as the lane count. Example: type 1 in a unit system above 1 gives
            ' 3.65 + 1 * 3.65 = 7.3; otherwise it gives 12 + 12 = 24.
            SetDefaultLoads(MyI, RoadType)
            Select Case RoadType
                Case 0
                    Name = "Minor Road"
                Case 1
                    Name = "Major Road"
                Case 2
                    Name = "High Way Road"
            End Select
            If latlongvectors Is Nothing Then
                MsgBox("There was no data for Cross Sections please go to the cadmapper site in order to find a solution")
            End If
        End Sub

        ''' <summary>
        ''' Turns each latitude and longitude node into local lengths from the reference: X from the
        ''' longitude difference at the node's own latitude, Y as the node's latitude length minus
        ''' the reference latitude length, and Z copied. Node X is read as longitude and Y as
        ''' latitude.
        ''' </summary>
        Public Shared Function GenerateProjectVertices(ByRef verLL As List(Of NODE), ByRef LatRef As Double, ByRef LongRef As Double, ByRef MyI As ProjectInformation) As List(Of NODE)
            Dim ReturnVectors As New List(Of NODE)
            MapReference.LongitudeToLength(LongRef, MyI, LatRef)
            Dim LCenter As Double = MapReference.LatitudeToLength(LatRef, MyI)
            For Each nodev As NODE In verLL
                Dim newNode As New NODE(False)

                newNode.X = MapReference.LongitudeToLength(nodev.X - LongRef, MyI, nodev.Y)
                newNode.Y = MapReference.LatitudeToLength(nodev.Y, MyI) - LCenter
                newNode.Z = nodev.Z

                ReturnVectors.Add(newNode)
            Next

            Return ReturnVectors
        End Function

        ''' <summary>
        ''' Width is one lane width per lane plus one more; unit systems above 1 use 3.65 per lane,
        ''' others use 12, converted with CInt.
        ''' </summary>
        Public Sub SetDefaultLoads(ByRef MyI As ProjectInformation, ByRef lanes As Integer)
            If MyI.UnitSystem > 1 Then
                Width = CDbl(3.65 + lanes * (3.65))
            Else
                Width = CInt(12 + lanes * (12))
            End If
        End Sub
        ''' <summary>
        ''' Shifts every point in place through MoveNode and MoveNodeZ; an empty road is left as it
        ''' is.
        ''' </summary>
        Sub Move(ByRef dx As Double, ByRef dy As Double, ByRef dz As Double)
            If RoadPoints.Count <> 0 Then
                For i0 = 0 To RoadPoints.Count - 1
                    MoveNode(RoadPoints(i0), dx, dy)
                    MoveNodeZ(RoadPoints(i0), dz)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Replaces each point with a new NODE whose X and Y are multiplied by m and whose Z is
        ''' kept.
        ''' </summary>
        Sub scale(ByRef m As Double)
            If RoadPoints.Count <> 0 Then
                For i0 = 0 To RoadPoints.Count - 1
                    Dim point1 As New NODE(False)
                    point1.X = RoadPoints(i0).X * m
                    point1.Y = RoadPoints(i0).Y * m
                    point1.Z = RoadPoints(i0).Z
                    RoadPoints(i0) = point1
                Next
            End If
        End Sub
    End Class
#End Region
#Region "ROADINTERSECTION CLASS"
    ''' <summary>
    ''' One crossing of roads: its center, the crossing points it was made from, its type code, and
    ''' the roads it joins. RoadsIndicator holds positions in CadMapperRoads.Roads, and RoadsAngles
    ''' holds one angle per entry, in the same order.
    ''' </summary>
    Public Class RoadInterSection
        Public center As New NODE(False)
        Public InterSectionPoints As New List(Of NODE)
        Public InterSectiontype As Integer = 0
        ''' <summary>
        ''' Code values matching GetintersectionType's results, so InterSectiontype can be compared
        ''' against them.
        ''' </summary>
        Public InterSection_Type_Minor_Minor As Integer = 0
        Public InterSection_Type_Major_Minor As Integer = 1
        Public InterSection_Type_Major_Major As Integer = 2
        Public InterSection_Type_HighWay_Minor As Integer = 3
        Public InterSection_Type_HighWay_Major As Integer = 4
        Public InterSection_Type_HighWay_HighWay As Integer = 5
        Public RoadsIndicator As New List(Of Integer)
        Public RoadsAngles As New List(Of Double)


        Sub New()

        End Sub
        ''' <summary>
        ''' Stores the given lists as they are, since VB assigns lists by reference, so later
        ''' changes to them through the caller also show here. The center is the average of the
        ''' crossing points; with no points it keeps the value of its initial NODE.
        ''' </summary>
        Sub New(ByRef NewRoadsIndicator As List(Of Integer), ByRef newCrossectiontype As Integer, ByRef newCrossSectionPoints As List(Of NODE), ByRef roads_angles As List(Of Double))
            InterSectionPoints = newCrossSectionPoints
            InterSectiontype = newCrossectiontype
            RoadsIndicator = NewRoadsIndicator
            RoadsAngles = roads_angles
            If newCrossSectionPoints.Count > 0 Then
                Dim temp0 As New NODE(False)
                For Each Nodevector1 As NODE In newCrossSectionPoints
                    temp0.X += Nodevector1.X
                    temp0.Y += Nodevector1.Y
                Next
                center.X = temp0.X / newCrossSectionPoints.Count
                center.Y = temp0.Y / newCrossSectionPoints.Count
            End If
        End Sub

        ''' <summary>
        ''' Writes the type, the center, each crossing point and the two lists, in the order ReadXML
        ''' looks for them by name.
        ''' </summary>
        Sub SaveToXML(ByRef wn As Xml.XmlWriter)

            wn.WriteStartElement("RoadInterSection")
            wn.WriteElementString("InterSectiontype", InterSectiontype)
            wn.WriteStartElement("center")
            wn.WriteElementString("x", center.X)
            wn.WriteElementString("y", center.Y)
            wn.WriteElementString("z", center.Z)
            wn.WriteEndElement()

            For Each pointt In InterSectionPoints
                wn.WriteStartElement("InterSectionPoint")
                wn.WriteElementString("x", pointt.X)
                wn.WriteElementString("y", pointt.Y)
                wn.WriteElementString("z", pointt.Z)
                wn.WriteEndElement()
            Next
            WriteIntegerListToXML(wn, "RoadsIndicator", RoadsIndicator, "List")
            WriteDoubleListToXML(wn, "RoadsAngles", RoadsAngles, "List")

            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Fills this intersection from its child elements by name; crossing points and list items
        ''' are added to what is already there.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)


            Dim templine As New RoadInterSection

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName
                    Case "center"
                        ReadRoadscenter(Node_Property.ChildNodes)
                    Case "InterSectiontype"
                        InterSectiontype = Node_Property.InnerText
                    Case "InterSectionPoint"
                        Dim templine2 As NODE = ReadRoadsInterSectionPoint(Node_Property.ChildNodes)
                        InterSectionPoints.Add(templine2)
                    Case "RoadsIndicator"
                        ReadIntegerListFromXML(Node_Property, RoadsIndicator)
                    Case "RoadsAngles"
                        ReadDoubleListFromXML(Node_Property, RoadsAngles)
                End Select


            Next

        End Sub

        ''' <summary>
        ''' Adds the text of every "a" and "b" child to RoadsAngles, converted implicitly to Double,
        ''' in file order.
        ''' </summary>
        Sub ReadroadsAngle(ByRef wn As Xml.XmlNodeList)

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName
                    Case "a"
                        RoadsAngles.Add(Node_Property.InnerText)
                    Case "b"
                        RoadsAngles.Add(Node_Property.InnerText)
                End Select


            Next

        End Sub

        Sub ReadRoadsIndicator(ByRef wn As Xml.XmlNodeList)

        End Sub
        ''' <summary>
        ''' Sets center coordinates from x, y and z children; a missing child leaves that coordinate
        ''' unchanged.
        ''' </summary>
        Sub ReadRoadscenter(ByRef wn As Xml.XmlNodeList)

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName

                    Case "x"
                        center.X = Node_Property.InnerText
                    Case "y"
                        center.Y = Node_Property.InnerText
                    Case "z"
                        center.Z = Node_Property.InnerText
                End Select


            Next
        End Sub

        ''' <summary>
        ''' Builds one crossing point from x, y and z children, with the same defaults for missing
        ''' children as the road point reader.
        ''' </summary>
        Function ReadRoadsInterSectionPoint(ByRef wn As Xml.XmlNodeList)
            Dim IntersecionNode As New NODE(False)

            For Each Node_Property As Xml.XmlNode In wn


                Select Case Node_Property.LocalName

                    Case "x"
                        IntersecionNode.X = Node_Property.InnerText
                    Case "y"
                        IntersecionNode.Y = Node_Property.InnerText
                    Case "z"
                        IntersecionNode.Z = Node_Property.InnerText

                End Select


            Next
            Return IntersecionNode
        End Function

        ''' <summary>
        ''' Moves the center and every crossing point in place by the same offset.
        ''' </summary>
        Sub Move(ByRef DX As Double, ByRef DY As Double, ByRef DZ As Double)

            MoveNode(center, DX, DY)
            MoveNodeZ(center, DZ)
            For Each cl_node In InterSectionPoints
                MoveNode(cl_node, DX, DY)
                MoveNodeZ(cl_node, DZ)
            Next
        End Sub

        ''' <summary>
        ''' Replaces the center and each crossing point with scaled copies; X and Y are multiplied
        ''' by m and Z is kept.
        ''' </summary>
        Sub scale(ByRef m As Double)

            center = New NODE(False) With {.X = center.X * m, .Y = center.Y * m, .Z = center.Z}
            If InterSectionPoints.Count > 0 Then
                For j1 = 0 To InterSectionPoints.Count - 1
                    Dim point1 As New NODE(False)
                    point1.X = InterSectionPoints(j1).X * m
                    point1.Y = InterSectionPoints(j1).Y * m
                    point1.Z = InterSectionPoints(j1).Z
                    InterSectionPoints(j1) = point1
                Next
            End If

        End Sub

    End Class
#End Region


#Region "STATIONSCALCULATION"
    ''' <summary>
    ''' Links candidate station positions through the road intersection network and turns the linked
    ''' chains into subway alignments added to the project.
    ''' </summary>
    Public Class CadMapperStationCalculation


        ''' <summary>
        ''' One entry per start station; each holds per-template connections, and each of those
        ''' holds end stations with the intersection chain reaching them. getaligment reads it after
        ''' generateStationConnections has filled it.
        ''' </summary>
        Public indexConnectionsList As New List(Of indexStations)

        ''' <summary>
        ''' Builds station links, takes stations whose first template lies near nodeStart as the A
        ''' side and near nodeEnd as the B side, and grows chains of link entries from each side for
        ''' six rounds. It then looks for an A entry whose station is an end of a link on a B chain,
        ''' joins the intersection chains along both, drops repeats, and adds one SubwayAlignment
        ''' per joined chain to p3.SubwayLines. The smoothing and triangle distance arguments are
        ''' not read in this method.
        ''' </summary>
        Sub getaligment(ByRef p3 As Project3D_Deep, ByRef StationOptionsForCalculation As List(Of StationPositionCandidate), ByRef nodeStart As Node3D, ByRef nodeEnd As Node3D, Optional ByVal minimumStartdistance As Double = 200, Optional ByVal minimumEnddistance As Double = 200, Optional ByVal SmoothingRadius As Double = 200, Optional ByVal minimumTriangleDistanse As Double = 500, Optional ByVal maximumtriagledistance As Double = 1500)

            Dim IndexAStartList As New List(Of Integer)
            Dim IndexAEndList As New List(Of Integer)
            Dim IndexALines As New List(Of List(Of Integer))
            Dim IndexBLines As New List(Of List(Of Integer))
            Dim IndexTotalALines As New List(Of List(Of Integer))


            ' The tolerance 0.3926990816987241 * 2 is PI / 4, 45 degrees, for matching station
            ' directions.
            generateStationConnections(p3, StationOptionsForCalculation, 0.3926990816987241 * 2)


            'Find possible allignment:
            For i0 = 0 To StationOptionsForCalculation.Count - 1
                ' Only the first template's reference point decides whether a station is near the
                ' start or the end.
                If GetDistanceIsLowEnough(StationOptionsForCalculation(i0).ST(0).PointOfRef, nodeStart, minimumStartdistance) Then
                    IndexAStartList.Add(i0)
                End If
                If GetDistanceIsLowEnough(StationOptionsForCalculation(i0).ST(0).PointOfRef, nodeEnd, minimumEnddistance) Then

                    IndexAEndList.Add(i0)
                End If
            Next

            For i0 = 0 To indexConnectionsList.Count - 1
                For j0 = 0 To IndexAStartList.Count - 1
                    If indexConnectionsList(i0).StartStationIndex = IndexAStartList(j0) Then

                        Dim FlagExists As Boolean = False
                        If IndexALines.Count > 0 Then
                            For k0 = 0 To IndexALines.Count - 1
                                ' Each chain starts as a single link entry index; an entry already
                                ' ending a chain is not added twice.
                                If IndexALines(k0)(IndexALines(k0).Count - 1) = i0 Then
                                    FlagExists = True
                                End If
                            Next
                        End If

                        If Not FlagExists Then
                            Dim template As New List(Of Integer)
                            template.Add(i0)
                            IndexALines.Add(template)
                        End If

                    End If
                Next

                For j0 = 0 To IndexAEndList.Count - 1
                    If indexConnectionsList(i0).StartStationIndex = IndexAEndList(j0) Then

                        Dim FlagExists As Boolean = False
                        If IndexBLines.Count > 0 Then
                            For k0 = 0 To IndexBLines.Count - 1
                                If IndexBLines(k0)(IndexBLines(k0).Count - 1) = i0 Then
                                    FlagExists = True
                                End If
                            Next
                        End If

                        If Not FlagExists Then
                            Dim template As New List(Of Integer)
                            template.Add(i0)
                            IndexBLines.Add(template)
                        End If

                    End If
                Next

            Next
            ''couple of iterations to find all possible connections
            Dim i1 As Integer = 0

            ' Runs six growth rounds, i1 from 0 to 5.
            Do Until i1 > 5
                Dim GmaxLines As New List(Of List(Of Integer))
                Dim GmbxLines As New List(Of List(Of Integer))

                ' These are the same list objects, not copies, so growth shows up in IndexALines
                ' and IndexBLines straight away, and the size comparisons after the loop always
                ' hold.
                GmaxLines = IndexALines
                GmbxLines = IndexBLines

                For z1 = 0 To indexConnectionsList.Count - 1
                    For k1 = 0 To IndexALines.Count - 1

                        Dim MaxL As Integer = IndexALines(k1)(IndexALines(k1).Count - 1)
                        If indexConnectionsList(IndexALines(k1)(IndexALines(k1).Count - 1)).indexConnections.Count > 0 Then


                            For v1 = 0 To indexConnectionsList(MaxL).indexConnections.Count - 1

                                Dim connectionEND As Integer = indexConnectionsList(MaxL).indexConnections(v1).endindexes.Count

                                If connectionEND > 0 Then
                                    For c1 = 0 To connectionEND - 1
                                        If indexConnectionsList(MaxL).indexConnections(v1).endindexes(c1).EndStationIndex = indexConnectionsList(z1).StartStationIndex Then
                                            Dim flagedzzz As Boolean = True
                                            If GmaxLines.Count > 0 Then
                                                ' The duplicate check runs only when the chain has
                                                ' more than one item, so a one-item chain can take
                                                ' z1 even when z1 is already its only item.
                                                If GmaxLines(k1).Count - 1 > 0 Then
                                                    For it = 0 To GmaxLines(k1).Count - 1
                                                        If z1 = GmaxLines(k1)(it) Then
                                                            flagedzzz = False
                                                        End If
                                                    Next
                                                End If
                                            End If

                                            If flagedzzz Then
                                                ' On the A side the chain itself is lengthened in
                                                ' place, while the B side adds a lengthened copy as
                                                ' a new chain.
                                                GmaxLines(k1).Add(z1)
                                            End If
                                        End If
                                    Next

                                End If
                            Next

                        End If


                    Next
                    For k1 = 0 To IndexBLines.Count - 1


                        Dim MaxL As Integer = IndexBLines(k1)(IndexBLines(k1).Count - 1)
                        If indexConnectionsList(MaxL).indexConnections.Count > 0 Then


                            For v1 = 0 To indexConnectionsList(MaxL).indexConnections.Count - 1

                                Dim connectionEND As Integer = indexConnectionsList(MaxL).indexConnections(v1).endindexes.Count

                                If connectionEND > 0 Then
                                    For c1 = 0 To connectionEND - 1
                                        If indexConnectionsList(MaxL).indexConnections(v1).endindexes(c1).EndStationIndex = indexConnectionsList(z1).StartStationIndex Then
                                            Dim flagedzzz As Boolean = True

                                            If GmbxLines.Count > 0 Then
                                                For it = 0 To GmbxLines(k1).Count - 1
                                                    If z1 = GmbxLines(k1)(it) Then
                                                        flagedzzz = False
                                                    End If
                                                Next
                                            End If

                                            If flagedzzz Then
                                                ' A copy of IndexBLines(k1), lengthened by z1, is
                                                ' appended to GmbxLines, which is IndexBLines. The
                                                ' For upper bounds were evaluated once on entry, so
                                                ' chains added here are not visited until the next
                                                ' round.
                                                Dim tempA As New List(Of Integer)(IndexBLines(k1))
                                                tempA.Add(z1)
                                                GmbxLines.Add(tempA)

                                            End If
                                        End If
                                    Next

                                End If
                            Next
                        End If

                    Next
                Next

                If GmaxLines.Count >= IndexALines.Count Then
                    IndexALines = GmaxLines
                End If

                If GmbxLines.Count >= IndexBLines.Count Then
                    IndexBLines = GmbxLines


                End If

                i1 += 1
            Loop
            For k1 = 0 To IndexALines.Count - 1

                For k2 = 0 To IndexBLines.Count - 1


                    For k3 = 0 To IndexALines(k1).Count - 1


                        For k4 = 0 To IndexBLines(k2).Count - 1

                            For c1 = 0 To indexConnectionsList(IndexBLines(k2)(k4)).indexConnections.Count - 1

                                For v1 = 0 To indexConnectionsList(IndexBLines(k2)(k4)).indexConnections(c1).endindexes.Count - 1

                                    ' The chains meet where an A entry's start station is an end
                                    ' station of a link leaving a B chain entry.
                                    If indexConnectionsList(IndexALines(k1)(k3)).StartStationIndex = indexConnectionsList(IndexBLines(k2)(k4)).indexConnections(c1).endindexes(v1).EndStationIndex Then

                                        Dim linelst As New List(Of Integer)
                                        ' Gathers, in order, the intersection chains of the links
                                        ' between consecutive A entries up to the meeting entry.
                                        If k3 > 0 Then
                                            For k5 = 0 To k3 - 1

                                                For c12 = 0 To indexConnectionsList(IndexALines(k1)(k5)).indexConnections.Count - 1


                                                    For v12 = 0 To indexConnectionsList(IndexALines(k1)(k5)).indexConnections(c12).endindexes.Count - 1

                                                        If indexConnectionsList(IndexALines(k1)(k5)).indexConnections(c12).endindexes(v12).EndStationIndex = indexConnectionsList(IndexALines(k1)(k5 + 1)).StartStationIndex Then


                                                            For Each item As Integer In indexConnectionsList(IndexALines(k1)(k5)).indexConnections(c12).endindexes(v12).connectionIndexNodes
                                                                linelst.Add(item)
                                                            Next


                                                        End If
                                                    Next
                                                Next
                                            Next

                                        End If

                                        ' Adds the intersection chain of the link that joins the
                                        ' two sides.
                                        For Each item In indexConnectionsList(IndexBLines(k2)(k4)).indexConnections(c1).endindexes(v1).connectionIndexNodes
                                            linelst.Add(item)

                                        Next


                                        ' Adds the B side links in reverse item order so the
                                        ' joined chain runs from the start toward the end.
                                        If k4 > 0 Then
                                            For k5 = 0 To k4 - 1
                                                For c12 = 0 To indexConnectionsList(IndexBLines(k2)(k5)).indexConnections.Count - 1


                                                    For v12 = 0 To indexConnectionsList(IndexBLines(k2)(k5)).indexConnections(c12).endindexes.Count - 1

                                                        If indexConnectionsList(IndexBLines(k2)(k5)).indexConnections(c12).endindexes(v12).EndStationIndex = indexConnectionsList(IndexBLines(k2)(k5 + 1)).StartStationIndex Then

                                                            For k6 = 0 To indexConnectionsList(IndexBLines(k2)(k5)).indexConnections(c12).endindexes(v12).connectionIndexNodes.Count - 1
                                                                Dim item As Integer = indexConnectionsList(IndexBLines(k2)(k5)).indexConnections(c12).endindexes(v12).connectionIndexNodes(indexConnectionsList(IndexBLines(k2)(k5)).indexConnections(c12).endindexes(v12).connectionIndexNodes.Count - 1 - k6)
                                                                linelst.Add(item)
                                                            Next

                                                        End If
                                                    Next
                                                Next
                                            Next
                                        End If

                                        'end of the search
                                        IndexTotalALines.Add(linelst)
                                        'found 
                                        GoTo exits
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next
exits:
            Next
            ' Removes repeated intersection indices from each joined chain, keeping the first time
            ' each one appears, since neighbouring legs share their end intersections.
            Dim templinelist As New List(Of List(Of Integer))
            Dim templinenodes As New List(Of Node3D)
            For q = 0 To IndexTotalALines.Count - 1
                Dim templines As New List(Of Integer)
                For qa = 0 To IndexTotalALines(q).Count - 1
                    Dim flagged As Boolean = True
                    If templines.Count > 0 Then
                        For q1 = 0 To templines.Count - 1
                            If templines(q1) = IndexTotalALines(q)(qa) Then
                                flagged = False
                            End If
                        Next
                    End If
                    If flagged Then
                        templines.Add(IndexTotalALines(q)(qa))
                    End If
                Next
                templinelist.Add(templines)
            Next
            For Each connectionn In templinelist
                'Create nodes from connectionn
                Dim returnnodes As List(Of Node3D) = p3.CadMapperRoads.getNodesFromIntersections2(connectionn)

                ' A chain with no centers gives Nothing and adds no alignment.
                If Not returnnodes Is Nothing Then
                    Dim alignment As New SubwayAlignment()

                    For Each nodesitem As Node3D In returnnodes
                        Dim alignmentnodeitem As New AlignmentNode
                        alignmentnodeitem.Point = nodesitem
                        alignment.Points.Add(alignmentnodeitem)
                    Next
                    p3.SubwayLines.Add(alignment)
                End If
            Next


        End Sub

        ''' <summary>
        ''' Returns True when the plain X/Y distance is strictly below the limit; a point exactly at
        ''' the limit is not near enough.
        ''' </summary>
        Public Function GetDistanceIsLowEnough(ByRef nodeStart As Node3D, ByRef nodeEnd As Node3D, Optional ByVal minimumStartdistance As Double = 200)
            Dim distExp As Double = Math.Sqrt((nodeStart.X - nodeEnd.X) ^ 2 + (nodeStart.Y - nodeEnd.Y) ^ 2)
            If distExp < minimumStartdistance Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' For every ordered pair of different stations and every pair of their templates, compares
        ''' the directions from PT_OUT to PT_IN with the line between the reference points. Each
        ''' positive result goes to addIndex with both stations' road lists, which may also search
        ''' for a route between them.
        ''' </summary>
        Sub generateStationConnections(ByRef p3 As Project3D_Deep, ByRef StationsList As List(Of StationPositionCandidate), Optional ByVal angleDiferrence As Double = 0.3926990816987241)

            Dim indextemplist As New List(Of indexStations)

            For i0 = 0 To StationsList.Count - 1
                Dim station0 As StationPositionCandidate = StationsList(i0)

                For i1 = 0 To StationsList.Count - 1

                    Dim station1 As StationPositionCandidate = StationsList(i1)

                    If i0 <> i1 Then



                        For j0 = 0 To station0.ST.Count - 1
                            Dim stationtemplate0 As StationTemplate = station0.ST(j0)

                            For j1 = 0 To station1.ST.Count - 1

                                Dim stationtemplate1 As StationTemplate = station1.ST(j1)


                                Dim retlineconnection As Integer
                                retlineconnection = AnglesAreCompatibleInsideRoad(FindAnglefromX(station0.PT_OUT(j0), station0.PT_IN(j0)), FindAnglefromX(station1.PT_OUT(j1), station1.PT_IN(j1)), stationtemplate0.PointOfRef, stationtemplate1.PointOfRef, angleDiferrence)


                                ' AnglesAreCompatibleInsideRoad returns 1 or 2 for compatible
                                ' directions and 0 otherwise.
                                If retlineconnection > 0 Then
                                    addIndex(p3.CadMapperRoads, retlineconnection, i0, i1, j0, j1,
                                     stationtemplate0.PointOfRef, stationtemplate1.PointOfRef, station0.RoadRef(j0), station1.RoadRef(j1))
                                End If
                            Next
                        Next

                    End If

                Next
            Next

        End Sub

        ''' <summary>
        ''' Records a link from one station template to another in indexConnectionsList, together
        ''' with the intersection chain found by the route search. Three cases are handled: a link
        ''' of the same kind already stored, a start station with no entry yet, and a start station
        ''' with no entry for this template. The stored distance is the straight line between the
        ''' two centers, not the route length. A failed route search leaves the method at once.
        ''' </summary>
        Sub addIndex(ByRef Cadmapper As CadMapperRoads, ByRef Calc As Integer, ByRef startstationindex As Integer, ByRef EndStationIndex As Integer, ByRef StartStIndex As Integer, ByRef EndStIndex As Integer, ByRef StartCenter As Node3D, ByRef EndCenter As Node3D, ByRef roadsStart As List(Of Integer), ByRef roadsend As List(Of Integer))
            Dim distancevalue As Double = Math.Sqrt((StartCenter.X - EndCenter.X) ^ 2 + (StartCenter.Y - EndCenter.Y) ^ 2)
            'temp index containers
            Dim Index_first As Integer = -1
            Dim Index_second As Integer = -1
            For il1 = 0 To indexConnectionsList.Count - 1
                'if exists station family with the correct starting index then pass
                If indexConnectionsList(il1).StartStationIndex = startstationindex Then
                    Index_first = il1
                    'This is for the first loop to check if this connection has been made from the start staion on the fist list to the statioon on the secodn list
                    For il2 = 0 To indexConnectionsList(il1).indexConnections.Count - 1
                        If indexConnectionsList(il1).indexConnections(il2).StartStIndex = StartStIndex Then
                            For il3 = 0 To indexConnectionsList(il1).indexConnections(il2).endindexes.Count - 1
                                'Index_second contains the linear connection that defines the way between the two stations
                                Index_second = il2
                                If indexConnectionsList(il1).indexConnections(il2).endindexes(il3).LinearConnection = Calc Then
                                    ' Re-runs the route search with 4, that is five rounds, and
                                    ' lets GetValues keep the new end only when it is shorter.
                                    Dim nodesconnexct As List(Of Integer) = Cadmapper.getroutesfromstationtostatiojn(roadsStart, roadsend, StartCenter, EndCenter, 4)

                                    If nodesconnexct Is Nothing Then
                                        ' Leaves the whole method, so none of the later cases runs
                                        ' for this call.
                                        GoTo continuelevel
                                    Else

                                        If nodesconnexct.Count > 0 Then
                                            indexConnectionsList(il1).indexConnections(il2).endindexes(il3).GetValues(Calc, distancevalue, EndStationIndex, EndStIndex, nodesconnexct)
                                        End If

                                    End If
                                End If
                            Next

                        End If

                    Next

                End If

            Next

            ' This branch runs only when no entry exists for the start station. If the station
            ' exists but no entry matches StartStIndex, Index_first holds the station and
            ' Index_second stays -1, so the next branch adds the entry.
            If Index_first = -1 Then
                'the connection betwen the 2 staions known has not been measured
                Dim nodesconnexct As List(Of Integer) = Cadmapper.getroutesfromstationtostatiojn(roadsStart, roadsend, StartCenter, EndCenter, 2)
                If nodesconnexct Is Nothing Then
                    GoTo continuelevel
                Else

                    If nodesconnexct.Count > 0 Then
                        Dim indexStation0 As New indexStations
                        indexStation0.StartStationIndex = startstationindex
                        Dim indexConnection0 As New indexConnections
                        indexConnection0.StartStIndex = StartStIndex
                        Dim endindexes2 As New endindexes(Calc, distancevalue, EndStationIndex, EndStIndex, nodesconnexct)
                        indexConnection0.endindexes.Add(endindexes2)
                        indexStation0.indexConnections.Add(indexConnection0)
                        indexConnectionsList.Add(indexStation0)
                    End If
                End If

            End If

            'Add the connection between the station with startstationindex and startstIndex
            If Index_first > -1 And Index_second = -1 Then
                Dim indexConnection0 As New indexConnections
                indexConnection0.StartStIndex = StartStIndex

                ' A new template entry is still added even when the route search gives an empty
                ' result, in which case it has no ends.
                Dim nodesconnexct As List(Of Integer) = Cadmapper.getroutesfromstationtostatiojn(roadsStart, roadsend, StartCenter, EndCenter, 2)
                If nodesconnexct Is Nothing Then
                    GoTo continuelevel
                Else
                    If nodesconnexct.Count > 0 Then
                        Dim aaa As New endindexes(Calc, distancevalue, EndStationIndex, EndStIndex, nodesconnexct)
                        indexConnection0.endindexes.Add(aaa)

                    End If
                End If
                indexConnectionsList(Index_first).indexConnections.Add(indexConnection0)
                ' Cleared so the final case, which adds another end to an existing template entry,
                ' is skipped for the entry just made.
                Index_second = -1
            End If
            ''add linear connection to conection and staion already exist inside the list with the given staion and conenction indexes 
            If Not Index_second = -1 Then

                Dim endindexes2 As New endindexes
                Dim nodesconnexct As List(Of Integer) = Cadmapper.getroutesfromstationtostatiojn(roadsStart, roadsend, StartCenter, EndCenter, 2)
                If Not nodesconnexct Is Nothing Then
                    If nodesconnexct.Count > 0 Then
                        ' The route search gives Nothing or a non-empty list, so past the Nothing
                        ' check this always builds a filled end.
                        endindexes2 = New endindexes(Calc, distancevalue, EndStationIndex, EndStIndex, nodesconnexct)
                    End If
                    ' An end station already listed under this template is not added a second
                    ' time.
                    Dim flagaa As Boolean = False
                    For il3 = 0 To indexConnectionsList(Index_first).indexConnections(Index_second).endindexes.Count - 1
                        If indexConnectionsList(Index_first).indexConnections(Index_second).endindexes(il3).EndStationIndex = endindexes2.EndStationIndex Then
                            flagaa = True
                        End If
                    Next
                    If Not flagaa Then
                        indexConnectionsList(Index_first).indexConnections(Index_second).endindexes.Add(endindexes2)
                    End If

                End If

            End If

continuelevel:
        End Sub

        ''' <summary>
        ''' Returns 1 when both station directions agree within the tolerance and A's direction
        ''' lines up with the line between the centers, either way along it; returns 2 when the
        ''' directions are opposite, matching B plus PI, with the same line-up test; otherwise 0.
        ''' </summary>
        Function AnglesAreCompatibleInsideRoad(ByRef StationAngleA As Double, ByRef StationAngleB As Double, ByRef centernodeA As Node3D, ByRef centernodeb As Node3D, Optional ByVal angleDiferrence As Double = 0.3926990816987241) As Integer


            'returnint when 0 no connection
            ''return 1 when connection of +- elements return one other when elements + - + + - - direction
            Dim flaginside As Boolean = True
            Dim retlineconnection As Integer = 0
            Dim existence As Double
            Dim angle1 As Double = FindAnglefromX(centernodeA, centernodeb)
            Dim angle2 As Double = FindAnglefromX(centernodeA, centernodeb) + Math.PI
            Dim flagone As Boolean = AnglesWithinSelected(StationAngleA, StationAngleB, angleDiferrence)
            ' VB compares from left to right, so with flaginside True this is just flagone.
            If flagone = flaginside = True Then

                Dim angle21 As Double = -AnglesWithinSelected(StationAngleA, angle1, angleDiferrence)
                If AnglesWithinSelected(StationAngleA, angle1, angleDiferrence) Then
                    retlineconnection = 1

                ElseIf AnglesWithinSelected(StationAngleA, angle2, angleDiferrence) Then
                    retlineconnection = 1

                End If


            Else
                If AnglesWithinSelected(StationAngleA, StationAngleB + Math.PI, angleDiferrence) = flaginside = True Then

                    If AnglesWithinSelected(StationAngleA, angle1, angleDiferrence) Then
                        retlineconnection = 2

                    ElseIf AnglesWithinSelected(StationAngleA, angle2, angleDiferrence) Then

                        retlineconnection = 2
                    End If

                End If
            End If

            Return retlineconnection
        End Function


        ''' <summary>
        ''' Reduces both angles with Mod 2 PI and accepts a difference up to the tolerance. The
        ''' angles are ByRef, so the caller's variables are reduced in place. There is no
        ''' wrap-around: 0.1 and 2 PI - 0.1 stay about 6.08 apart and do not match.
        ''' </summary>
        Function AnglesWithinSelected(ByRef angle1 As Double, ByRef angle2 As Double, Optional ByVal angleDiferrence As Double = 0.3926990816987241) As Boolean
            angle1 = angle1 Mod (2 * Math.PI)
            angle2 = angle2 Mod (2 * Math.PI)

            angleDiferrence = angleDiferrence Mod (2 * Math.PI)
            If Math.Abs(angle1 - angle2) <= angleDiferrence Then
                Return True
            Else
                Return False
            End If
        End Function
    End Class

#End Region
    ''' <summary>
    ''' All links leaving one start station, grouped by the station's template index.
    ''' </summary>
    Public Class indexStations

        Public StartStationIndex As Integer

        Public indexConnections As New List(Of indexConnections)

    End Class
    ''' <summary>
    ''' Links leaving one template of a start station, one entry per end station reached.
    ''' </summary>
    Public Class indexConnections
        Public StartStIndex As Integer
        Public endindexes As New List(Of endindexes)

    End Class
    ''' <summary>
    ''' One reached end: link kind (1 or 2, -1 until set), end station and template, straight-line
    ''' distance from the start (-1 until set), and the chain of intersection indices of the route.
    ''' </summary>
    Public Class endindexes
        Public LinearConnection As Integer = -1
        Public EndStationIndex As Integer
        Public EndStIndex As Integer

        Public ConnectionNodes As New List(Of Node3D)

        Public connectionIndexNodes As New List(Of Integer)

        Public distanseFromnStart As Double = -1


        Public locked As Boolean


        Sub New()

        End Sub

        ''' <summary>
        ''' Keeps the route list by reference, not as a copy.
        ''' </summary>
        Sub New(ByRef Calc As Integer, ByRef distance As Double, ByRef EndStationIndex2 As Integer, ByRef EndStIndex2 As Integer, ByRef retconnectionIndexNodes As List(Of Integer))
            distanseFromnStart = distance
            EndStIndex = EndStIndex2
            EndStationIndex = EndStationIndex2

            connectionIndexNodes = retconnectionIndexNodes

            LinearConnection = Calc

        End Sub


        ''' <summary>
        ''' Replaces the stored end only when the link kind matches and the new distance is strictly
        ''' shorter. Example: stored 500 and new 450 replace it; new 500 does not.
        ''' </summary>
        Public Sub GetValues(ByRef Calc As Integer, ByRef distance As Double, ByRef EndStationIndex2 As Integer, ByRef EndStIndex2 As Integer, ByRef retconnectionIndexNodes As List(Of Integer))
            If LinearConnection = Calc And distance < distanseFromnStart Then

                distanseFromnStart = distance
                EndStIndex = EndStIndex2
                EndStationIndex = EndStationIndex2

                connectionIndexNodes = retconnectionIndexNodes
            End If
        End Sub
    End Class

End Module
