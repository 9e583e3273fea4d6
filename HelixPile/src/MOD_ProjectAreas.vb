''' <summary>
''' Hit-tests, draws and saves project areas, each an outer PointPerimeter plus a list of internal
''' hole perimeters. A perimeter stores points twice: PT in local project coordinates and PT_GLOBAL
''' as longitude (x) and latitude (y). Type decides which list is drawn and edited. Drawing rebuilds
''' each perimeter's DetectPath geometry, which the Detect functions read to set IsSelected and
''' report whether the selection changed. Areas round-trip through XML: ProjectArea writes its
''' perimeters as child elements, and its ReadXML rebuilds them.
''' </summary>
Module MOD_ProjectAreas
    ''' <summary>
    ''' Returns the indices of every area whose outer perimeter is under (MyX, MyY), and marks
    ''' exactly those as selected. It returns Nothing when STR is Nothing or nothing is hit.
    ''' ChangeHasOccured is only ever set to True, never cleared, so the caller must reset it.
    ''' Example: three areas, only area 1 selected before, cursor over areas 1 and 2: the result is
    ''' {1, 2}, and area 2's state changed, so the flag becomes True.
    ''' </summary>
    Public Function DetectAreas3D(ByRef STR As List(Of ProjectArea), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Array
        Dim I As Integer
        Dim Detected() As Integer
        If STR IsNot Nothing Then
            Dim N As Integer = STR.Count - 1
            Dim StatusBefore(N) As Boolean
            Dim K As Integer = -1
            ' First pass remembers each area's old selection and clears it, so only areas hit in
            ' this call end up selected.
            For I = 0 To N
                StatusBefore(I) = STR(I).Perimeter.DetectPath.IsSelected
                STR(I).Perimeter.DetectPath.IsSelected = False
            Next
            For I = 0 To N
                ' An exception from one area's hit test is caught, so that area stays unselected
                ' and the loop goes on to the rest.
                Try
                    If STR(I).Perimeter.DetectPath.IsDetected(MyX, MyY) Then
                        K += 1
                        ' The array grows by one slot per hit, keeping the indices in ascending
                        ' list order.
                        ReDim Preserve Detected(K)
                        Detected(K) = I
                        STR(I).Perimeter.DetectPath.IsSelected = True
                    End If
                Catch ex As Exception

                End Try
            Next
            ' Any single difference from the remembered state is enough, so the scan stops at the
            ' first one.
            For I = 0 To N
                If StatusBefore(I) <> STR(I).Perimeter.DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If
            Next
        End If
        Return Detected
    End Function

    ''' <summary>
    ''' A named area. Type says whether the outline is in longitude/latitude (TYPE_LONG_LAT) or
    ''' project coordinates (TYPE_PROJ).
    ''' </summary>
    Public Class ProjectArea
        Public Name As String
        Public Perimeter As New PointPerimeter
        Public Type As Integer 'Define the type of the perimeter (0 global coordinates, 1 project coordinates)
        Public Const TYPE_LONG_LAT = 0
        Public Const TYPE_PROJ = 1
        Public IntHoles As New List(Of PointPerimeter)

        ''' <summary>
        ''' Writes one element (default name "ProjectArea") holding Name, Type, the outer perimeter
        ''' as "Perimeter" and each hole as "InternalPerimeter". ReadXML reads these same child
        ''' names back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "ProjectArea")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("Type", Me.Type)
            Me.Perimeter.WriteToXML(w, "Outside", "Perimeter")
            For Each itm In IntHoles
                itm.WriteToXML(w, "Internal", "InternalPerimeter")
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes the child nodes of an element written by WriteToXML. The perimeter and holes are
        ''' replaced first, so reading twice does not pile up holes. Type is converted implicitly
        ''' from the element text.
        ''' </summary>
        Public Sub ReadXML(ByRef x2 As System.Xml.XmlNodeList)


            Perimeter = New PointPerimeter
            IntHoles.Clear()
            For Each x1 As System.Xml.XmlNode In x2
                Select Case x1.LocalName
                    Case "Type"
                        Type = x1.InnerText
                    Case "Name"
                        Name = x1.InnerText
                    Case "Perimeter"
                        Perimeter.ReadXML(x1.ChildNodes)
                    Case "InternalPerimeter"
                        Dim MyPerimeter As New PointPerimeter
                        MyPerimeter.ReadXML(x1.ChildNodes)
                        IntHoles.Add(MyPerimeter)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' a2 is ByRef and is reassigned to a fresh ProjectArea, so the caller's variable ends up
        ''' pointing at a deep copy. Perimeters and holes are cloned, not shared.
        ''' </summary>
        Sub Copy(ByRef a2 As ProjectArea)
            a2 = New ProjectArea
            a2.Name = Name
            a2.Type = Type
            a2.Perimeter = Perimeter.Clone
            a2.IntHoles.Clear()
            For Each itm In IntHoles
                a2.IntHoles.Add(itm.Clone)
            Next
        End Sub

        ''' <summary>
        ''' With a map control, the area's Type is copied onto its perimeter and the perimeter picks
        ''' its own drawing path. Without a map, only project-coordinate areas are drawn, because
        ''' longitude/latitude points need the map to be placed.
        ''' </summary>
        Public Overloads Sub DrawPlan(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef MyPen As Pen, ByRef g As Graphics,
                                      ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                                      Optional ByRef MyB As System.Drawing.Brush = Nothing)
            If gmp IsNot Nothing Then
                Me.Perimeter.Type = Me.Type
                Me.Perimeter.DrawOnGMAP(gmp, MyPen, g, MyG, Xo, Yo, MyB)

            Else
                If Type = TYPE_PROJ Then
                    Me.Perimeter.DrawOnPlan(g, MyG, MyPen, Xo, Yo)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Single-area version of DetectAreas3D. It clears the selection, re-selects the area if
        ''' the cursor hits it, and sets ChangeHasOccured only when the selection flips. It returns
        ''' False for Nothing, for a miss, or when the hit test throws.
        ''' </summary>
        Public Shared Function DetectProjectArea(ByRef STR As ProjectArea, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            '''DHMIOURGEI ALAGES STO STATUS EPILOGHS AN VRESEI TI O CURSOR EPIKALYPTEI
            Dim StatusBefore As Boolean
            Dim Tmp As Boolean
            If STR Is Nothing Then Return False
            StatusBefore = STR.Perimeter.DetectPath.IsSelected
            STR.Perimeter.DetectPath.IsSelected = False
            Try

                If STR.Perimeter.DetectPath.IsDetected(MyX, MyY) Then
                    STR.Perimeter.DetectPath.IsSelected = True
                    Tmp = True
                Else
                    Tmp = False
                End If

            Catch ex As Exception

            End Try
            If StatusBefore <> STR.Perimeter.DetectPath.IsSelected Then
                ChangeHasOccured = True
            End If
            Return Tmp
        End Function

        ''' <summary>
        ''' Serialises one area inside a "ProjectRegion" root with ID "PLAN", writing the area with
        ''' ID "Main". A Nothing area gives an empty root, and any exception gives "". The output is
        ''' the format that readXMLString parses.
        ''' </summary>
        Public Shared Function writeToXMLString(ByRef M As ProjectArea) As String
            Dim MyStringBuilder As New System.Text.StringBuilder
            Try
                'WRITES A STRING IN XML FORM
                Dim settings As System.Xml.XmlWriterSettings = New System.Xml.XmlWriterSettings
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New System.Text.UTF8Encoding()
                ' The writer writes into MyStringBuilder, so Flush and Close must run before
                ' ToString to get the complete text.
                Dim w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(MyStringBuilder, settings)
                w.WriteStartElement("ProjectRegion")
                w.WriteAttributeString("ID", "PLAN")
                If M IsNot Nothing Then M.WriteToXML(w, "Main", "ProjectArea")
                w.WriteEndElement()
                w.Flush()
                w.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return MyStringBuilder.ToString
        End Function

        ''' <summary>
        ''' Parses text written by writeToXMLString. A new ProjectArea is made for each
        ''' "ProjectArea" child of the root, so the last one wins. If there is none, M is left
        ''' unchanged and True is still returned. On any parse error M is set to Nothing and False
        ''' is returned.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef M As ProjectArea) As Boolean
            Try
                Dim reader As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim doc As New Xml.XmlDocument
                doc.Load(reader)
                Dim xn As System.Xml.XmlNodeList = doc.SelectNodes("/ProjectRegion")
                For Each no As System.Xml.XmlNode In xn
                    Select Case no.LocalName
                        Case "ProjectRegion"
                            For Each n As System.Xml.XmlNode In no.ChildNodes
                                Select Case n.LocalName
                                    Case "ProjectArea"
                                        M = New ProjectArea
                                        M.ReadXML(n.ChildNodes)
                                End Select
                            Next
                    End Select
                Next
                reader.Close()
            Catch ex As Exception
                M = Nothing
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Loads the outer perimeter's global points from a text file with one "latitude,longitude"
        ''' pair per line. The first field goes to y and the second to x, matching the x=longitude,
        ''' y=latitude layout used when drawing on the map.
        ''' </summary>
        Public Sub ReadFromTextFile(ByRef fname As String)
            Dim FileNo As Integer
            FileNo = FreeFile()
            FileOpen(FileNo, fname, OpenMode.Input)
            Me.Perimeter.PT_GLOBAL.Clear()
            Try
                ' A line that fails to split or convert ends the loop. The points read up to that
                ' line are kept, and the file is still closed below.
                Do While Not EOF(FileNo)
                    Dim strs As String() = LineInput(FileNo).Split(","c)
                    Dim A As New sNodeCl
                    A.y = strs(0)
                    A.x = strs(1)
                    Me.Perimeter.PT_GLOBAL.Add(A)
                Loop
            Catch ex As Exception
                FileNo = FileNo

            End Try


            FileClose(FileNo)
        End Sub

    End Class

    ''' <summary>
    ''' A polyline or polygon of sNodeCl points in local (PT) and global (PT_GLOBAL) coordinates. It
    ''' also holds the DetectPath that drawing fills and detection reads.
    ''' </summary>
    Public Class PointPerimeter
        Public Name As String
        Public Type As Integer
        Public Const TYPE_LONG_LAT = 0
        Public Const TYPE_PROJ = 1

        Public IsOpen As Boolean
        Public PT As New List(Of sNodeCl)  'The points of the perimeter (Local Coordinates)
        Public PT_GLOBAL As New List(Of sNodeCl)  'The points of the perimeter GlobalCoordinates
        '''DETECTION PATH - Make Active - In Selected
        Public DetectPath As New MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' Deep copy: every point is cloned, so edits to the copy do not touch this perimeter.
        ''' DetectPath is not copied, so the clone starts with a fresh one.
        ''' </summary>
        Public Function Clone() As PointPerimeter
            Dim MyPR As New PointPerimeter
            MyPR.Name = Name
            MyPR.Type = Type
            MyPR.IsOpen = IsOpen
            For Each itm In Me.PT
                Dim t As New sNodeCl
                t = itm.clone
                MyPR.PT.Add(t)
            Next
            For Each itm In Me.PT_GLOBAL
                Dim t As New sNodeCl
                t = itm.clone
                MyPR.PT_GLOBAL.Add(t)
            Next
            Return MyPR
        End Function

        Sub New()

        End Sub

        Sub New(ByVal SetOpen As Boolean)
            IsOpen = SetOpen

        End Sub

        ''' <summary>
        ''' Copies an edited grid cell back into a point. The row index is the point index, column 0
        ''' is x and column 1 is y. Global points are edited for TYPE_LONG_LAT and local points for
        ''' TYPE_PROJ. Negative rows, such as the header, are ignored.
        ''' </summary>
        Sub GetDGV(ByRef d As DataGridView, e As System.Windows.Forms.DataGridViewCellEventArgs)
            Dim mySelRow As Integer
            mySelRow = e.RowIndex
            If mySelRow < 0 Then Exit Sub
            Select Case Me.Type
                Case PointPerimeter.TYPE_LONG_LAT
                    Select Case e.ColumnIndex
                        Case 0
                            Me.PT_GLOBAL(mySelRow).x = d.Item(0, mySelRow).Value
                        Case 1
                            Me.PT_GLOBAL(mySelRow).y = d.Item(1, mySelRow).Value

                    End Select
                Case PointPerimeter.TYPE_PROJ
                    Select Case e.ColumnIndex
                        Case 0
                            Me.PT(mySelRow).x = d.Item(0, mySelRow).Value
                        Case 1
                            Me.PT(mySelRow).y = d.Item(1, mySelRow).Value

                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' Writes Type, IsOpen, then each local point as "Node" and each global point as
        ''' "Node_GLB", each with x, y and z children. ReadXML uses these names to split the points
        ''' back into the two lists.
        ''' </summary>
        Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String,
                       ByVal OverWriteElementName As String)
            'WRITES THE PERIMETER TO XML FORM ON ELEMENT OverWriteElementName (or "PointPerimeter") and ID=ID
            If OverWriteElementName = "" Then
                w.WriteStartElement("PointPerimeter")
            Else
                w.WriteStartElement(OverWriteElementName)
            End If
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Type", Type)
            w.WriteElementString("IsOpen", IsOpen)
            Dim i As Integer = -1
            For Each nd In Me.PT
                w.WriteStartElement("Node")
                w.WriteAttributeString("ID", i)
                w.WriteElementString("x", nd.x)
                w.WriteElementString("y", nd.y)
                w.WriteElementString("z", nd.z)
                w.WriteEndElement()
            Next
            For Each nd In Me.PT_GLOBAL
                w.WriteStartElement("Node_GLB")
                w.WriteAttributeString("ID", i)
                w.WriteElementString("x", nd.x)
                w.WriteElementString("y", nd.y)
                w.WriteElementString("z", nd.z)
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Both point lists are cleared first, so the result holds exactly the nodes in x2. A node
        ''' without an x, y or z child keeps that sNodeCl field at whatever a new sNodeCl holds.
        ''' </summary>
        Sub ReadXML(ByRef x2 As System.Xml.XmlNodeList)
            PT.Clear()
            PT_GLOBAL.Clear()
            For Each x1 As System.Xml.XmlNode In x2
                Select Case x1.LocalName
                    Case "Name"
                        Name = x1.InnerText
                    Case "Type"
                        Type = x1.InnerText
                    Case "IsOpen"
                        IsOpen = x1.InnerText
                    Case "Node"
                        Dim nd As New sNodeCl
                        For Each x As System.Xml.XmlNode In x1.ChildNodes
                            Select Case x.LocalName
                                Case "x"
                                    nd.x = x.InnerText
                                Case "y"
                                    nd.y = x.InnerText
                                Case "z"
                                    nd.z = x.InnerText
                            End Select
                        Next
                        PT.Add(nd)
                    Case "Node_GLB"
                        Dim nd As New sNodeCl
                        For Each x As System.Xml.XmlNode In x1.ChildNodes
                            Select Case x.LocalName
                                Case "x"
                                    nd.x = x.InnerText
                                Case "y"
                                    nd.y = x.InnerText
                                Case "z"
                                    nd.z = x.InnerText
                            End Select
                        Next
                        PT_GLOBAL.Add(nd)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Maps local points to screen pixels and flips y so larger y is drawn higher. Example:
        ''' Xmin=0, ScaleX=2, xo=10, x=5 gives X=20; Ymax=100, y=40, ScaleY=2, yo=0 gives Y=120.
        ''' Fewer than two points draws nothing and leaves DetectPath as it was.
        ''' </summary>
        Public Sub DrawOnPlan(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyPen As Pen, ByRef xo As Integer, ByRef yo As Integer)
            Dim A As Drawing2D.GraphicsPath
            Dim p() As PointF
            If Me.PT.Count > 1 Then
                A = New Drawing2D.GraphicsPath
                ReDim p(Me.PT.Count - 1)

                For I = 0 To Me.PT.Count - 1
                    p(I).X = xo + (PT(I).x - MyG.Xmin) * MyG.ScaleX
                    p(I).Y = yo + (MyG.Ymax - PT(I).y) * MyG.ScaleY
                Next
                A.AddLines(p)

                ' Closed perimeters get a segment from the last point back to the first, both on
                ' screen and in the detection geometry.
                If Not IsOpen Then A.CloseFigure() 'EAN EINAI KLEISTH KAMPYLH TOTE CLOSE FIGURE

                '''KANOYME DETECTION PATHS
                GenerateDetectionPaths(Me.DetectPath, A, MyPen)
                g.DrawPath(MyPen, A)
                ' DetectPath keeps its own copy of this path (see GenerateDetectionPaths), so
                ' disposing A here does not affect later detection.
                A.Dispose()


            End If
        End Sub

        ''' <summary>
        ''' Same as DrawOnPlan, but the global points are placed through the map control's
        ''' projection. PointLatLng takes latitude first, hence y before x. The optional brush fills
        ''' the shape before the outline is drawn over it.
        ''' </summary>
        Public Sub DrawOnPlanLatitude(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef MyPen As Pen, ByRef g As Graphics,
                                      Optional ByRef FillBrush As System.Drawing.Brush = Nothing)
            Dim A As Drawing2D.GraphicsPath
            Dim p() As PointF
            If Me.PT_GLOBAL.Count > 1 Then
                A = New Drawing2D.GraphicsPath
                ReDim p(Me.PT_GLOBAL.Count - 1)

                For I = 0 To Me.PT_GLOBAL.Count - 1
                    Dim LG As GMap.NET.GPoint = gmp.FromLatLngToLocal(New GMap.NET.PointLatLng(PT_GLOBAL(I).y, PT_GLOBAL(I).x))
                    p(I).X = LG.X
                    p(I).Y = LG.Y
                Next
                A.AddLines(p)

                If Not IsOpen Then A.CloseFigure() 'EAN EINAI KLEISTH KAMPYLH TOTE CLOSE FIGURE

                '''KANOYME DETECTION PATHS
                GenerateDetectionPaths(Me.DetectPath, A, MyPen)
                '''Αν υπάρχει γράφω με το ΜyBRUSH (αυτή η πινέλα καθορίζει και αν θα γίνει γέμισμα ή όχι)
                If FillBrush IsNot Nothing Then
                    g.FillPath(FillBrush, A)
                End If
                g.DrawPath(MyPen, A)
                A.Dispose()

            End If
        End Sub

        ''' <summary>
        ''' Chooses the drawing path by the perimeter's own Type. Any other Type value draws
        ''' nothing.
        ''' </summary>
        Public Sub DrawOnGMAP(ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef MyPen As Pen, ByRef g As Graphics,
                              ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer,
                              Optional ByRef FillBrush As System.Drawing.Brush = Nothing)
            Select Case Me.Type
                Case PointPerimeter.TYPE_LONG_LAT
                    DrawOnPlanLatitude(gmp, MyPen, g, FillBrush)
                Case PointPerimeter.TYPE_PROJ
                    DrawOnPlan(g, MyG, MyPen, Xo, Yo)
            End Select
        End Sub

        ''' <summary>
        ''' Replaces DP.GRP with a copy of the drawn path, widened by a 3-pixel pen, in the same
        ''' screen coordinates as the drawing. The previous path is disposed first. The handle is
        ''' placed at the first local point when there is one.
        ''' </summary>
        Sub GenerateDetectionPaths(ByRef DP As MOD_NewDrawingFunctions.DetectionPath,
                                   ByRef GRP As Drawing2D.GraphicsPath, ByRef MyPen As Pen)
            Dim CSELECTPEN As New Pen(Color.Black, 3)

            If Me.PT.Count > 0 Then
                DP.Handle.X = PT(0).x
                DP.Handle.Y = PT(0).y
            End If
            If DP.GRP IsNot Nothing Then DP.GRP.Dispose()
            DP.GRP = New Drawing2D.GraphicsPath
            DP.GRP.AddPath(GRP, False)
            DP.GRP.Widen(CSELECTPEN)
            CSELECTPEN.Dispose()
        End Sub

        ''' <summary>
        ''' Total length of the polyline through the local points, in the units of PT. Example:
        ''' points (0,0), (3,4), (3,10) give 5 + 6 = 11. The closing segment of a closed perimeter
        ''' is not included.
        ''' </summary>
        Public Function GetLength() As Double

            If PT.Count <= 1 Then
                GetLength = 0
                Exit Function
            End If
            Dim sum As Double
            For I = 0 To Me.PT.Count - 2
                sum += Math.Sqrt((PT(I + 1).x - PT(I).x) ^ 2 + (PT(I + 1).y - PT(I).y) ^ 2)
            Next
            GetLength = sum
        End Function

        ''' <summary>
        ''' Sums segments 0 through iPT, i.e. the length from the first point to point iPT+1, so iPT
        ''' must be at most PT.Count-2. With the example above, GetLength(0) is 5.
        ''' </summary>
        Public Function GetLength(ByVal iPT As Integer) As Double
            If PT.Count <= 1 Then
                GetLength = 0
                Exit Function
            End If
            Dim sum As Double
            For I = 0 To iPT
                sum += Math.Sqrt((PT(I + 1).x - PT(I).x) ^ 2 + (PT(I + 1).y - PT(I).y) ^ 2)
            Next
            GetLength = sum
        End Function

        ''' <summary>
        ''' Rebuilds PT from PT_GLOBAL. Each point's offset in longitude and latitude from
        ''' Project3D.MapRef's reference is converted to a length. Longitude also receives the
        ''' point's latitude. Any existing local points are discarded.
        ''' </summary>
        Public Sub SetLocalCoordinatesFromGlobal(ByRef MyI As ProjectInformation)
            PT.Clear()

            For Each Ptg In PT_GLOBAL
                Dim iTM As New sNodeCl
                iTM.x = MOD_MapReferences.MapReference.LongitudeToLength((Ptg.x - Project3D.MapRef.RefLongitude), MyI, Ptg.y)
                iTM.y = MOD_MapReferences.MapReference.LatitudeToLength((Ptg.y - Project3D.MapRef.RefLatitude), MyI)
                PT.Add(iTM.clone)
            Next

        End Sub
    End Class

End Module
