' Models utility and tunnel lines as networks of polyline segments whose vertices carry positions,
' directions, scale factors, extraction sections and per-stage properties.
' UtilityNetworkReadSaveUtil writes a list of networks to one XML string and reads it back, saving
' the shared UtilityNetworkTagManager counters first so that tags created after a reload continue
' from the saved values. Segments are built from surface lines, wizard points or node lists, and
' SetFromTunnelSection then orients every vertex and builds its sections from a tunnel.
' GenerateCalcItems subdivides spans into calculation points carrying stage data and, in sequence
' mode 1, template rock bolts.
Imports System.Drawing
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Xml

Module MOD_UtilityLines

    ''' <summary>
    ''' Stateless helpers that turn a whole list of networks into one XML document and back. The
    ''' document root is UtilityFullData, holding the tag counters followed by one UtilityNetwork
    ''' element per network.
    ''' </summary>
    Class UtilityNetworkReadSaveUtil
        ''' <summary>
        ''' Builds the whole document in memory. Any exception while writing is caught and reported
        ''' only through the returned empty string. Callers must therefore treat that return as a
        ''' failure. An empty network list still yields a root element that holds the tag counters.
        ''' </summary>
        Public Shared Function writeSectionsToXMLString(ByRef UL As List(Of UtilityNetwork)) As String
            ''-------------------------------------------
            ' This function writes the XML file in an instance of a string builder (SB) through an XMLwriter (W)
            '---------------------------------------------
            Dim SB As New StringBuilder
            '------------------------------------------
            Try


                '----------------------------------------instance that holds the sections
                Dim w As XmlWriter
                '----------------------------------instance that holds the settings of the xml writer
                Dim xs As New XmlWriterSettings()
                ' Tab indentation keeps the nested network, segment and point elements readable
                ' when the string is saved to disk.
                xs.Indent = True
                xs.IndentChars = ControlChars.Tab
                xs.Encoding = New System.Text.UTF8Encoding()
                w = System.Xml.XmlWriter.Create(SB, xs)
                '------------------------------------
                WriteToXML(w, "ALL", UL)
                '-------------------------------------
                w.Flush()
                w.Close()

            Catch ex As Exception
                Return ""
            End Try
            Return SB.ToString
        End Function
        '-------------------------------------------------------------
        Public Shared Function readXMLString(ByRef xml As String, ByRef UL As List(Of UtilityNetwork)) As Boolean


            ''--------------------------------------------------
            ' This function reads the XML fields from the instance of the XML string into the utility network objects
            '---------------------------------------------------------------------------------------------------------------

            Try
                '----------------------------------------instance that holds the properties in the XML and its loading to the doc
                Dim r As XmlReader
                ' Parses the whole string into an XmlDocument. Only a root element named
                ' UtilityFullData is processed. For any other root the loop body never runs, so UL
                ' is left untouched and the function still returns True.
                r = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim Doc As New XmlDocument
                Doc.Load(r)
                Dim wallsNLS As XmlNodeList = Doc.SelectNodes("/UtilityFullData") '----------------------select the parent node
                '---------------------------------------------
                '----------------------------------------------------------------------------------
                For Each node As XmlNode In wallsNLS
                    Select Case node.LocalName
                        Case "UtilityFullData"
                            ReadXML(node.ChildNodes, UL)
                    End Select
                Next
                r.Close()

            Catch ex As Exception
                ' Any parse or conversion exception ends here with False. ReadXML clears UL before
                ' reading, so after a failure the list may hold only the networks read before the
                ' bad element.
                Return False
            End Try

            Return True
        End Function
        '----------------------------------------------
        Public Shared Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, ByRef UL As List(Of UtilityNetwork), Optional ByVal GENNAME As String = "UtilityFullData")

            ' Writes the root element with its ID attribute, then the tag counters, then every
            ' network with its zero-based position as its ID. The readers match child elements by
            ' name only, so these ID attributes are not used when loading.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            '-------------------------------
            UtilityNetworkTagManager.WriteToXML(w)
            Dim counter As Int32 = -1
            For Each itm As UtilityNetwork In UL
                counter += 1
                itm.WriteToXML(w, counter)
            Next
            w.WriteEndElement()

        End Sub
        '------------------------------------
        Public Shared Sub ReadXML(ByRef wl As XmlNodeList, ByRef UL As List(Of UtilityNetwork))
            ' UL is emptied first, so a read replaces the list rather than appending to it. The
            ' counters element restores the shared tag counters. Each UtilityNetwork element
            ' becomes a network constructed without a fresh tag, because its TAG is read from the
            ' file.
            UL.Clear()
            '---------------------------------
            For Each node As XmlNode In wl
                Select Case node.LocalName
                    Case "UtilityNetworkTagManager"
                        UtilityNetworkTagManager.ReadXML(node.ChildNodes)
                    Case "UtilityNetwork"
                        Dim itm As New UtilityNetwork(False)
                        itm.ReadXML(node.ChildNodes)
                        UL.Add(itm)
                End Select
            Next
        End Sub

    End Class

    '----------------------------------------------------
    Class UtilityNetworkTagManager
        ''' <summary>
        ''' Shared counters for the three tag families. They are process-wide, so every network,
        ''' segment and point created with SetTag=True draws from the same sequence. They are saved
        ''' and restored with the document so that new tags keep counting past the loaded ones.
        ''' </summary>
        Public Shared UtilityNetworkCounter As Int32 = 0
        Public Shared LineSegmentCounter As Integer = 0
        Public Shared LinePointCounter As Integer = 0

        ''' <summary>
        ''' Zeroes all three counters, so the next tags start again at 1. Running this while tagged
        ''' objects from the earlier sequence still exist can therefore produce repeated tags.
        ''' </summary>
        Public Shared Sub Reset()
            UtilityNetworkCounter = 0
            LineSegmentCounter = 0
            LinePointCounter = 0
        End Sub
        ''' <summary>
        ''' Increments before building the text, so the first tag after Reset is UTILNET_1 and the
        ''' next is UTILNET_2. The segment and point generators below follow the same pattern with
        ''' their own prefixes and counters.
        ''' </summary>
        Public Shared Function GetNextUtilityNetworkTag() As String
            UtilityNetworkCounter += 1
            Return "UTILNET_" & UtilityNetworkCounter
        End Function
        Public Shared Function GetNextItemLineSegmentTag() As String
            LineSegmentCounter += 1
            Return "ULINESEG_" & LineSegmentCounter
        End Function
        Public Shared Function GetNextItemLinePointTag() As String
            LinePointCounter += 1
            Return "ULINEPT_" & LinePointCounter
        End Function
        '--------------------------------
        Public Shared Sub WriteToXML(ByRef w As XmlWriter)
            ' Counter values are written through implicit conversion to string and read back in
            ' ReadXML by implicit conversion from text. Both sides therefore rely on compatible
            ' number formatting.
            w.WriteStartElement("UtilityNetworkTagManager")
            w.WriteAttributeString("ID", "TAGS")
            '--------------------------------------
            w.WriteElementString("UtilityNetworkCounter", UtilityNetworkCounter)
            w.WriteElementString("LineSegmentCounter", LineSegmentCounter)
            w.WriteElementString("LinePointCounter", LinePointCounter)
            '-----------------------------------------
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unknown child elements are ignored. A counter whose element is absent keeps its current
        ''' value instead of being reset.
        ''' </summary>
        Public Shared Sub ReadXML(ByRef wl As XmlNodeList)
            For Each node As XmlNode In wl
                Select Case node.LocalName
                    Case "UtilityNetworkCounter" : UtilityNetworkCounter = node.InnerText
                    Case "LineSegmentCounter" : LineSegmentCounter = node.InnerText
                    Case "LinePointCounter" : LinePointCounter = node.InnerText
                End Select
            Next
        End Sub

    End Class
    '------------------------------------------------------------------------------------------------------------------------------------
    Class UtilityNetwork
        Public NAME As String '-----------------------------the utility name
        ''' <summary>
        ''' Free list of category strings, written and read as one string list element named
        ''' CATEGORY.
        ''' </summary>
        Public CATEGORY As New List(Of String)
        Public Items As New List(Of ItemLineSegment)  '-----------------------the list of individual utility line segments
        ''' <summary>
        ''' Identifier drawn from UtilityNetworkTagManager. It is set only when the network is
        ''' constructed with SetTag=True, copied by Clone(True), or read from XML.
        ''' </summary>
        Public TAG As String '----------------------NOT EXPOSED
        Public PurposeType As Int32 = -1
        Public ConstructionType As Int32 = 0
        Public IncludeInCostEstimation As Boolean
        ''' <summary>
        ''' Allowed values for FEM_MODEL_APPROACH. A new network starts with FEM_MODEL_USE_INITIAL.
        ''' </summary>
        Public Const FEM_MODEL_USE_INITIAL As Integer = 0
        Public Const FEM_MODEL_DIVIDE As Integer = 1

        Public FEM_MODEL_APPROACH As Integer = FEM_MODEL_USE_INITIAL
        ''' <summary>
        ''' A value of zero is treated as unset. After reading, ReadXML replaces a zero with the
        ''' unit-dependent default from SetInitialDFFEM.
        ''' </summary>
        Public DLFEM As Double = 0  '----------------------the smear factor for finite element modeling
        '--------------------------------------------------------------

        Public Sub New(ByVal SetTag As Boolean)
            '---------------------------set the name tag
            If SetTag Then
                ' Networks loaded from XML or created by Clone pass False, so they do not consume
                ' a counter value.
                TAG = UtilityNetworkTagManager.GetNextUtilityNetworkTag
            End If
        End Sub
        ''' <summary>
        ''' Highest stage number referenced by any segment, found by taking a running maximum. With
        ''' no segments the result is 0.
        ''' </summary>
        Public Function ReturnMaxNumberOfStages() As Integer
            Dim nMx As Integer = 0
            For Each itm As ItemLineSegment In Items
                nMx = Max(nMx, itm.ReturnMaxNumberOfStages)
            Next
            Return nMx
        End Function
        ''' <summary>
        ''' Uses the implicit function return variable, which starts at 0, as the running maximum.
        ''' An empty list therefore returns 0.
        ''' </summary>
        Public Shared Function ReturnMaxNumberOfStages(ByRef L As List(Of UtilityNetwork)) As Integer
            For Each itm As UtilityNetwork In L
                ReturnMaxNumberOfStages = Max(ReturnMaxNumberOfStages, itm.ReturnMaxNumberOfStages)
            Next
        End Function
        '-----------------------------------------------------
        Function Clone(ByVal CopyTag As Boolean) As UtilityNetwork
            ' The copy is created untagged and takes this network's tag only when CopyTag is True.
            ' Every segment, however, is cloned with Clone(True), so segment and point tags are
            ' kept whatever CopyTag says. The category list is copied as new list entries.
            Dim v As New UtilityNetwork(False)
            '------------------------------------
            v.NAME = NAME
            If CATEGORY IsNot Nothing Then
                v.CATEGORY.AddRange(CATEGORY)
            End If
            If CopyTag Then
                v.TAG = TAG
            End If
            v.PurposeType = PurposeType
            v.ConstructionType = ConstructionType
            v.IncludeInCostEstimation = IncludeInCostEstimation
            v.FEM_MODEL_APPROACH = FEM_MODEL_APPROACH
            v.DLFEM = DLFEM
            '----------------------------------------
            For Each itm As ItemLineSegment In Items
                v.Items.Add(itm.Clone(True))
            Next
            '-----------------------------------------
            Return v
        End Function
        ''' <summary>
        ''' ID is the caller's running counter. The order of the written fields does not matter to
        ''' ReadXML, which dispatches on element names.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)


            w.WriteStartElement("UtilityNetwork")
            w.WriteAttributeString("ID", ID)
            '-----------------------------------
            WriteStringListToXML(w, "CATEGORY", CATEGORY, "ALL")
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("PurposeType", PurposeType)
            w.WriteElementString("ConstructionType", ConstructionType)
            w.WriteElementString("IncludeInCostEstimation", IncludeInCostEstimation)
            w.WriteElementString("FEM_MODEL_APPROACH", FEM_MODEL_APPROACH)
            w.WriteElementString("DLFEM", DLFEM)
            '--------------------------------------------
            Dim counter As Int32 = -1
            For Each itm As ItemLineSegment In Items
                counter += 1
                itm.WriteToXML(w, counter, "ItemLineSegment")
            Next
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wl As XmlNodeList)
            ' The category and segment lists are cleared first, so reading into an existing
            ' network replaces them. Scalar fields absent from the XML keep whatever values they
            ' already had.
            CATEGORY.Clear()
            '-------------------------------
            Items.Clear()
            '----------------------------------
            For Each node As XmlNode In wl
                Select Case node.LocalName
                    Case "NAME" : NAME = node.InnerText.ToString()
                    Case "TAG" : TAG = node.InnerText.ToString
                    Case "CATEGORY" : ReadStringListFromXML(node, CATEGORY)
                    Case "ItemLineSegment"
                        ' Segments are built untagged and take their identifier from their own TAG
                        ' element, so no counter value is consumed while loading.
                        Dim itm As New ItemLineSegment(False)
                        itm.ReadXML(node.ChildNodes)
                        Items.Add(itm)
                    Case "PurposeType" : PurposeType = node.InnerText
                    Case "ConstructionType" : ConstructionType = node.InnerText
                    ' Booleans and numbers are converted implicitly from element text, mirroring
                    ' the implicit ToString used in WriteToXML.
                    Case "IncludeInCostEstimation" : IncludeInCostEstimation = node.InnerText
                    Case "FEM_MODEL_APPROACH" : FEM_MODEL_APPROACH = node.InnerText
                    Case "DLFEM" : DLFEM = node.InnerText
                End Select
            Next
            '-----------------------------check the value for the FEM smear
            If DLFEM = 0 Then
                ' A missing or zero DLFEM element leaves the factor at 0, so it is replaced with
                ' the default for the current project unit system. This reads global project
                ' state, so the project information must be set before networks are loaded.
                SetInitialDFFEM(MOD_3D_Project.Project3D.GeneralInfo.UnitSystem)
            End If
            '--------------------------------------------------------------------------------
        End Sub
        Public Sub AddFromSurfaceLine(ByRef s As ModBorings.SurfaceLine, ByRef ELEV As Double, ByRef T As MOD_Tunnels.TunnelSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Linings As List(Of LiningSection))
            If s.PT IsNot Nothing Then
                ' An upper bound of 0 means exactly one point, which cannot form a span. It is
                ' rejected before any segment tag is consumed.
                If s.PT.GetUpperBound(0) = 0 Then Exit Sub '-------------nothing to add as a single point collection
                '---------------------------------------------------------------
                Dim MyItem As New ItemLineSegment(True)
                '-----------------------------------------------
                Dim counter As Int32 = Items.Count + 1
                For J As Integer = 0 To s.PT.GetUpperBound(0)
                    Dim itmPoint As New ItemLinePoint(True)
                    itmPoint.Name = "P" & J
                    ' Each point also records the tunnel tag, which GetSectionTagAtItemPoint uses
                    ' when UseSameSection is False.
                    itmPoint.SECTION_TAG = T.Tag
                    With itmPoint.N1
                        .x = s.PT(J).X
                        .y = s.PT(J).Y
                        .z = ELEV
                    End With
                    '----------------------
                    MyItem.Items.Add(itmPoint)
                Next
                MyItem.NAME = "Line " & counter
                ' Must run after all points are added. It needs at least two points to compute
                ' vertex directions, and it builds every point's sections from the tunnel.
                MyItem.SetFromTunnelSection(T, MyI, Linings)
                Items.Add(MyItem)
            End If
        End Sub
        '--------------------------------------------------------
        Public Sub AddFromWizard(ByRef PT() As point3d, ByRef T As MOD_Tunnels.TunnelSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Linings As List(Of LiningSection))
            ' Same as AddFromSurfaceLine, except that each point keeps its own Z from the wizard
            ' points instead of a common elevation.
            If PT IsNot Nothing Then
                If PT.GetUpperBound(0) = 0 Then Exit Sub '-------------nothing to add as a single point collection
                '---------------------------------------------------------------
                Dim MyItem As New ItemLineSegment(True)
                '-----------------------------------------------
                Dim counter As Int32 = Items.Count + 1
                For J As Integer = 0 To PT.GetUpperBound(0)
                    Dim itmPoint As New ItemLinePoint(True)
                    itmPoint.Name = "P" & J
                    itmPoint.SECTION_TAG = T.Tag
                    With itmPoint.N1
                        .x = PT(J).X
                        .y = PT(J).Y
                        .z = PT(J).Z
                    End With
                    '----------------------
                    MyItem.Items.Add(itmPoint)
                Next
                MyItem.NAME = "Line " & counter
                MyItem.SetFromTunnelSection(T, MyI, Linings)
                Items.Add(MyItem)
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds the directions and sections of every segment from the current tunnel list. The
        ''' tunnel is looked up by each segment's SECTION_TAG. Segments whose tag matches no tunnel
        ''' keep their existing geometry.
        ''' </summary>
        Public Sub Regenerate(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Linings As List(Of LiningSection), ByRef TunnelSections As List(Of MOD_Tunnels.TunnelSection))
            '---------------------------------------------------------------------------------------------
            '--run thru all items and regenerate based on the existing items
            '---------------------------------------------------------------------------------------------
            For Each itmSEG As ItemLineSegment In Items
                Dim MyTN As MOD_Tunnels.TunnelSection = MOD_Tunnels.TunnelSection.ReturnBasedOnTag(itmSEG.SECTION_TAG, TunnelSections)
                If MyTN IsNot Nothing Then
                    itmSEG.SetFromTunnelSection(MyTN, MyI, Linings)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Shared form of the instance Regenerate, applied to the segments of network o.
        ''' </summary>
        Public Shared Sub Regenerate(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Linings As List(Of LiningSection), ByRef TunnelSections As List(Of MOD_Tunnels.TunnelSection), ByRef o As UtilityNetwork)
            For Each itmSEG As ItemLineSegment In o.Items
                Dim MyTN As MOD_Tunnels.TunnelSection = MOD_Tunnels.TunnelSection.ReturnBasedOnTag(itmSEG.SECTION_TAG, TunnelSections)
                If MyTN IsNot Nothing Then
                    itmSEG.SetFromTunnelSection(MyTN, MyI, Linings)
                End If
            Next
        End Sub
        Public Shared Sub Regenerate(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef EMB As List(Of MOD_EmbankmentTemplate.EmbankmentTemplate), ByRef o As UtilityNetwork)

        End Sub
        '---------------------------------------------------
        Function IsDetected(ByRef MyX As Int32, ByRef MyY As Int32, ByRef ChangeHasOccured As Boolean) As Boolean
            ' Hit-tests segments in order against the screen point and keeps their selection flags
            ' in step. Selected segments before the first hit are deselected. The first hit is
            ' selected and the loop stops there, so segments after it keep their previous state.
            ' ChangeHasOccured is only ever set to True, so the caller must reset it beforehand.
            For Each itm As ItemLineSegment In Items
                Dim PrevState As Boolean = itm.MyDP.IsSelected
                '-------------------------------------------
                If itm.MyDP.IsDetected(MyX, MyY) = True Then
                    If PrevState = False Then
                        ChangeHasOccured = True
                        itm.MyDP.IsSelected = True
                    End If
                    Return True
                Else
                    If PrevState = True Then
                        itm.MyDP.IsSelected = False
                        ChangeHasOccured = True
                    End If
                End If
            Next
            Return False
        End Function
        '-----------------------------------------------------
        Shared Function DetectListAtPointFromVisibleItems(ByRef U As List(Of UtilityNetwork), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef L As List(Of MOD_3D_Project.TripleDetectionList)) As List(Of Integer)
            '-------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------
            If U.Count = 0 Then Return Nothing
            ' Returns Nothing rather than an empty list when either the networks or the detection
            ' list is empty.
            If L.Count = 0 Then Return Nothing
            '-----------------------
            Dim ITMLIST As New List(Of Integer)
            ' Each TripleDetectionList names a network by IndexBase and lists candidate segment
            ' indices in Items. The network index is added at the first segment hit within the
            ' entry, so a network appears once per entry. Each tested segment's selection flag is
            ' updated as a side effect.
            For Each itm As MOD_3D_Project.TripleDetectionList In L
                Dim wall As UtilityNetwork = U(itm.IndexBase)
                For Each ITM2 As MOD_3D_Project.ItemDetectList In itm.Items
                    If wall.Items(ITM2.IndexBase).IsDetected(MyX, MyY, ChangeHasOccured) = True Then
                        ITMLIST.Add(itm.IndexBase)
                        Exit For
                    End If
                Next
            Next
            '-----------------------------------
            '--create list
            '------------------------------------
            Return ITMLIST
        End Function

        ''' <summary>
        ''' Runs IsDetected on every network and collects the indices of those with a hit, in
        ''' ascending order. Returns Nothing for an empty input list and an empty list when nothing
        ''' is hit. Selection flags are updated along the way.
        ''' </summary>
        Public Shared Function DetectedListAtPoint(ByRef U As List(Of UtilityNetwork), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As List(Of Integer)
            '----------------------------------------------------
            If U.Count = 0 Then Return Nothing
            Dim AL As New List(Of Integer)
            For I As Integer = 0 To U.Count - 1
                If U(I).IsDetected(MyX, MyY, ChangeHasOccured) Then
                    AL.Add(I)
                End If
            Next
            Return AL
        End Function
        '-----------------------------------------------
        Function DetectedItemLineList(ByRef MyX As Int32, ByRef MyY As Int32) As List(Of Integer)
            '------------------------------------
            Dim result As New List(Of Integer)
            ' Returns the positions of all segments whose detection path contains the point.
            ' Unlike IsDetected, it leaves every selection flag unchanged.
            Dim Counter As Int32 = -1
            For Each itm As ItemLineSegment In Items
                Counter += 1
                Dim PrevState As Boolean = itm.MyDP.IsSelected
                If itm.MyDP.IsDetected(MyX, MyY) Then result.Add(Counter)
            Next
            Return result
        End Function
        '---------------------------------------------------------------------------------------------------------
        Shared Function DetectListOfBoltsFromVisibleItems(ByRef U As List(Of UtilityNetwork), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef L As List(Of MOD_3D_Project.TripleDetectionList), ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of MOD_PairItemSelection.PairItemSelection)
            '-------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------
            If U.Count = 0 Then Return Nothing
            If L.Count = 0 Then Return Nothing
            '-----------------------
            Dim P1List As New List(Of MOD_PairItemSelection.PairItemSelection)
            For Each itm As MOD_3D_Project.TripleDetectionList In L
                Dim wall As UtilityNetwork = U(itm.IndexBase)
                For Each ITM2 As MOD_3D_Project.ItemDetectList In itm.Items
                    If wall.Items(ITM2.IndexBase).Bolts.Count > 0 Then
                        Dim BoltIndex As List(Of Integer)
                        If BoltIndex IsNot Nothing AndAlso BoltIndex.Count > 0 Then
                            P1List.Add(New MOD_PairItemSelection.PairItemSelection With {.Index1 = itm.IndexBase, .Index2 = ITM2.IndexBase, .Index3 = BoltIndex(0)})
                            '-----------------------------------
                            '--create list
                            '------------------------------------
                            Return P1List
                        End If
                    End If
                Next
            Next
            '-----------------------------------
            Return Nothing
        End Function
        '---------------------------------------------------
        Sub ActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            ' Removes the stages MyN1 through MyN2, both inclusive, from the inactive list of
            ' every segment. When MyN1 > MyN2 the range is empty and nothing changes.
            For Each itm As ItemLineSegment In Items
                itm.ActivateFromStage(MyN1, MyN2)
            Next
        End Sub
        ''' <summary>
        ''' Adds the stages MyN1 through MyN2 to the inactive list of every segment. Stages already
        ''' listed are skipped, so no duplicates are created.
        ''' </summary>
        Sub DeactivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For Each itm As ItemLineSegment In Items
                itm.DeactivateFromStage(MyN1, MyN2)
            Next
        End Sub
        '------------------------------------------------
        Function ListOfIntersectionPointsWithLine(ByRef N1 As NODE, ByRef N2 As NODE) As List(Of NODE)
            ' Concatenates, in segment order, the plan crossing points of the line N1-N2 with
            ' every segment. The result does not record which segment each point came from.
            Dim L As New List(Of NODE)
            For Each itmLine As ItemLineSegment In Items
                Dim nL As New List(Of NODE)
                nL = itmLine.ListOfIntersectionPointsWithLine(N1, N2)
                '----------------------------------------------------------------------
                If nL.Count > 0 Then
                    L.AddRange(nL)
                End If
            Next
            Return L
        End Function
        '---------------------------------------------------------------
        Function ListOfIntersectionPointsWithLineWithItmlList(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByRef MyIndx As Integer) As List(Of UtilityIntersectionTemp)
            ' Overload for Node3D end points; it converts them to NODE and delegates.
            Dim nn1 As NODE = N1.ToSimpleNode
            Dim nn2 As NODE = N2.ToSimpleNode
            Return ListOfIntersectionPointsWithLineWithItmlList(nn1, nn2, MyIndx)
        End Function
        '-------------------------------------
        Function ListOfIntersectionPointsWithLineWithItmlList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef MyIndx As Integer) As List(Of UtilityIntersectionTemp)
            ' For each segment crossed by the line N1-N2, adds one UtilityIntersectionTemp. Its
            ' ItemIndex is the caller-supplied MyIndx. Its single UtilityItemSegInter holds the
            ' segment's position, the crossing nodes with interpolated Z, and for each node the
            ' index of the span start vertex it lies on.
            Dim L As New List(Of UtilityIntersectionTemp)
            Dim itmCounter As Int32 = -1
            For Each itmLine As ItemLineSegment In Items
                itmCounter += 1
                Dim nL As New List(Of NODE)
                Dim itmL As New List(Of Integer)
                nL = itmLine.ListOfIntersectionPointsWithLineWithItemList(N1, N2, itmL)
                '----------------------------------------------------------------------
                If nL.Count > 0 Then
                    Dim A As New UtilityIntersectionTemp
                    A.ItemIndex = MyIndx
                    ' The tag is copied only when the segment has a non-empty GeoSectionTag.
                    ' Otherwise the result's field keeps its default.
                    If itmLine.GeoSectionTag <> "" Then
                        A.GeoSectionTag = itmLine.GeoSectionTag
                    End If
                    Dim B As New UtilityItemSegInter
                    B.ItemIndex = itmCounter
                    B.N.AddRange(nL)
                    B.Itms.AddRange(itmL)
                    '-----------------------------------------------------------------------------
                    A.Itms.Add(B)
                    L.Add(A)
                End If
            Next
            Return L
        End Function
        '-----------------------------------------------------------------------------------------------
        Shared Function LineIntersectsItems(ByRef L As List(Of UtilityNetwork), ByRef N1 As NODE, ByRef N2 As NODE) As Boolean
            ' Stops at the first network that has any plan crossing with the line.
            For Each itm As UtilityNetwork In L
                Dim V As New List(Of NODE)
                V = itm.ListOfIntersectionPointsWithLine(N1, N2)
                If V.Count > 0 Then Return True
            Next
            '--------------------------------------------------------------------------------
            Return False
        End Function
        ''' <summary>
        ''' Overload for Node3D end points; it converts them to NODE and delegates.
        ''' </summary>
        Function ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByRef MyIndx As Integer, ByRef THETAradLimit As Double) As List(Of UtilityIntersectionTemp)
            Dim nn1 As NODE = N1.ToSimpleNode
            Dim nn2 As NODE = N2.ToSimpleNode
            Return ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(nn1, nn2, MyIndx, THETAradLimit)
        End Function

        ''' <summary>
        ''' Groups results the same way as ListOfIntersectionPointsWithLineWithItmlList. Crossings
        ''' rejected by the segment's angle test (see
        ''' ListOfIntersectionPointsWithLineWithItemListWithThetaLimit) are left out.
        ''' </summary>
        Function ListOfIntersectionPointsWithLineWithItmlListWithIntersectionLimit(ByRef N1 As NODE, ByRef N2 As NODE, ByRef MyIndx As Integer, ByRef THETAradLimit As Double) As List(Of UtilityIntersectionTemp)
            Dim L As New List(Of UtilityIntersectionTemp)
            Dim itmCounter As Int32 = -1
            For Each itmLine As ItemLineSegment In Items
                itmCounter += 1
                Dim nL As New List(Of NODE)
                Dim itmL As New List(Of Integer)
                nL = itmLine.ListOfIntersectionPointsWithLineWithItemListWithThetaLimit(N1, N2, itmL, THETAradLimit)
                '----------------------------------------------------------------------
                If nL.Count > 0 Then
                    Dim A As New UtilityIntersectionTemp
                    A.ItemIndex = MyIndx
                    If itmLine.GeoSectionTag <> "" Then
                        A.GeoSectionTag = itmLine.GeoSectionTag
                    End If
                    Dim B As New UtilityItemSegInter
                    B.ItemIndex = itmCounter
                    B.N.AddRange(nL)
                    B.Itms.AddRange(itmL)
                    '-----------------------------------------------------------------------------
                    A.Itms.Add(B)
                    L.Add(A)
                End If
            Next
            Return L
        End Function
        '-------------------------------------------------------
        Sub SetInitialDFFEM(ByRef MyU As Integer)
            ' Unit system code 1 gives a smear factor of 5.0. Any other code gives 1.5.
            If MyU = 1 Then
                DLFEM = 5.0
            Else
                DLFEM = 1.5
            End If
        End Sub
        ''' <summary>
        ''' Like AddFromSurfaceLine, but for an embankment template. SECTION_TAG is set directly on
        ''' the segment and on each point, and the colour is SandyBrown. No directions or sections
        ''' are generated here.
        ''' </summary>
        Public Sub AddFromSurfaceLineForEmbankment(ByRef s As ModBorings.SurfaceLine, ByRef ELEV As Double, ByRef T As MOD_EmbankmentTemplate.EmbankmentTemplate, ByRef MyI As MODprojectInfo.ProjectInformation)
            If s.PT IsNot Nothing Then
                If s.PT.GetUpperBound(0) = 0 Then Exit Sub '-------------nothing to add as a single point collection
                '---------------------------------------------------------------
                Dim MyItem As New ItemLineSegment(True)
                MyItem.SECTION_TAG = T.TAG
                '-----------------------------------------------
                Dim counter As Int32 = Items.Count + 1
                For J As Integer = 0 To s.PT.GetUpperBound(0)
                    Dim itmPoint As New ItemLinePoint(True)
                    itmPoint.Name = "P" & J
                    itmPoint.SECTION_TAG = T.TAG
                    With itmPoint.N1
                        .x = s.PT(J).X
                        .y = s.PT(J).Y
                        .z = ELEV
                    End With
                    '----------------------
                    MyItem.Items.Add(itmPoint)
                Next
                MyItem.MyColor = System.Drawing.Color.SandyBrown
                MyItem.NAME = "Line " & counter
                Items.Add(MyItem)
            End If
        End Sub
        '-------------------------------------------------
        Function GetListOfSegmentsAlongItemLine(ByRef iP1 As Int32, ByRef TOL As Double) As List(Of ItemLineSegment)
            ' Chains segments that continue the direction of segment iP1, starting the result with
            ' that segment. A network with a single segment returns just that one.
            Dim L As New List(Of ItemLineSegment)
            L.Add(Items(iP1))
            If Items.Count = 1 Then Return L
            '------------------------------------ GENERATE A LINE SEGMENT AND CHECK ANGLE WITH DIRECTIONS OF OTHER ITEMS
            Dim iLast As Int32 = 0
            ' iGlobNN and iGlobNP1 are the last two point indices of the chained segment. ang1 is
            ' the direction of its final span, so the segment needs at least two points.
            Dim iGlobNN As Int32 = L(0).Items.Count - 2
            Dim iGlobNP1 As Int32 = iGlobNN + 1
            Dim ang1 As Double = FindAnglefromX(L(0).Items(iGlobNN).N1, L(0).Items(iGlobNP1).N1)
            '------------------------------------
            Dim ang2 As Double
            For i As Int32 = 0 To Items.Count - 1
                If i <> iP1 Then
                    ' Angle from the end of the last chained segment to the first point of
                    ' candidate i. The candidate is chained when this angle matches the current
                    ' end direction within TOL. Candidates are visited once, in list order, so a
                    ' segment listed before the segment it continues is never picked up.
                    ang2 = FindAnglefromX(L(iLast).Items(iGlobNP1).N1, Items(i).Items(0).N1)
                    If VAL_IsWithinTolerance(ang2, ang1, TOL) Then
                        '--------------------------------extend
                        L.Add(Items(i))
                        iLast = L.Count - 1
                        iGlobNN = L(iLast).Items.Count - 2
                        iGlobNP1 = iGlobNN + 1
                        ' Once a segment is chained, the reference direction becomes the final
                        ' span of that newly added segment.
                        ang1 = FindAnglefromX(L(iLast).Items(iGlobNN).N1, L(iLast).Items(iGlobNP1).N1)
                    End If
                End If
            Next
            '-------------------------------------------------
            Return L
        End Function
        ''' <summary>
        ''' Flattens the matching segments of all networks into one list. For each network with at
        ''' least one match, its index is appended to iNET. iNET is not cleared and holds one entry
        ''' per network, not per segment, so its positions do not line up with the returned list.
        ''' </summary>
        Shared Function GetListOfSegmentsWithMatchingGeoSectionTag(ByRef L As List(Of UtilityNetwork), ByRef GeoSectionTagToMatch As String, ByRef iNET As List(Of Integer)) As List(Of ItemLineSegment)
            Dim iCounter As Int32 = -1
            Dim M As New List(Of ItemLineSegment)
            For Each net As UtilityNetwork In L
                iCounter += 1
                Dim itmL As List(Of ItemLineSegment) = net.GetListOfSegmentsWithMatchingGeoSectionTagBase(GeoSectionTagToMatch)
                If itmL.Count > 0 Then
                    '----------------------------------A MATCH IS FOUND SO JUST ADD THE MATCHING ONES STORE THE NETWORK INDEX
                    iNET.Add(iCounter)
                    M.AddRange(itmL)
                End If
            Next
            '---------------------------------
            Return M
        End Function

        ''' <summary>
        ''' Uses exact, case-sensitive string equality on GeoSectionTag.
        ''' </summary>
        Function GetListOfSegmentsWithMatchingGeoSectionTagBase(ByRef GeoSectionTagToMatch As String) As List(Of ItemLineSegment)
            Dim M As New List(Of ItemLineSegment)
            For Each seG As ItemLineSegment In Items
                If seG.GeoSectionTag = GeoSectionTagToMatch Then
                    M.Add(seG)
                End If
            Next
            '----------------------
            Return M
        End Function
        '------------------------------------
        Sub MoveDXDY(ByRef dx As Double, ByRef dz As Double, ByRef dy As Double)
            ' Shifts every vertex in plan, by dx along x and by dy along y. Point Z values, GLOB
            ' coordinates, sections and calculation points are not moved.
            For Each itmSEG As ItemLineSegment In Items
                For Each itmLP As ItemLinePoint In itmSEG.Items
                    itmLP.N1.x += dx
                    itmLP.N1.y += dy
                Next
            Next
        End Sub
        '-----------------------------------
        Shared Sub AddStage(ByRef nST As Integer, ByRef L As List(Of UtilityNetwork))
            ' Forwards to every network and from there to every segment. At segment level only the
            ' bolts receive the new stage.
            For Each itm As UtilityNetwork In L
                itm.AddStage(nST)
            Next
        End Sub
        Sub AddStage(ByRef nST As Integer)
            For Each itm As ItemLineSegment In Items
                itm.AddStage(nST)
            Next
        End Sub
        '-----------------------------------
        Shared Sub DeleteStage(ByRef MyN As Integer, ByRef L As List(Of UtilityNetwork))
            ' Forwards the deletion of stage MyN to every network and from there to each segment's
            ' bolts.
            For Each itm As UtilityNetwork In L
                itm.DeleteStage(MyN)
            Next
        End Sub
        Sub DeleteStage(ByRef MyN As Integer)
            For Each itm As ItemLineSegment In Items
                itm.DeleteStage(MyN)
            Next
        End Sub
        '-----------------------------------
        Shared Sub InsertStage(ByRef MyN As Integer, ByRef nST As Integer, ByRef L As List(Of UtilityNetwork))
            ' Forwards the insertion to every network and from there to each segment's bolts.
            For Each itm As UtilityNetwork In L
                itm.InsertStage(MyN, nST)
            Next
        End Sub
        Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            For Each itm As ItemLineSegment In Items
                itm.InsertStage(MyN, nSTMAX)
            Next
        End Sub
        '-----------------------------------
        Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            ' Converts every segment. Each segment in turn converts its bolts, its defining points
            ' and its calculation points.
            For Each itm As ItemLineSegment In Items
                itm.ModifyUnits(u, DoRound)
            Next
        End Sub
        '-----------------------------------
        Sub GenerateCalcItemsWiz_Simple(ByRef Ltbm As Double, ByRef Lr As Double, ByRef stgInit As Int32, ByRef Nstp As Int32, ByRef Pface As Double, ByRef GammaFase As Double, ByRef totalsoilloss As Double)
            '-----------------------------ONLY FOR TESTING-------------------------------------
            '----------------------------------------------------------------------------
            If Items.Count <> 1 Then Exit Sub
            '------------------------------------------
            Items(0).CalcItems.Clear()
            '---------------------------------------------
            '----------------------------------------------
            '-----------------------------------------dev tools
            Dim Ltt As Double = Sqrt((Items(0).Items(1).N1.x - Items(0).Items(0).N1.x) ^ 2 + (Items(0).Items(1).N1.y - Items(0).Items(0).N1.y) ^ 2 + (Items(0).Items(1).N1.z - Items(0).Items(0).N1.z) ^ 2)
            ' Unit 3D direction of the first span, using its 3D length Ltt. For example, a span
            ' from (0,0,0) to (3,4,0) gives Ltt = 5 and VEC = (0.6, 0.8, 0). The method requires
            ' exactly one segment with at least two points.
            Dim VEC() As Double = {(Items(0).Items(1).N1.x - Items(0).Items(0).N1.x) / Ltt,
                                   (Items(0).Items(1).N1.y - Items(0).Items(0).N1.y) / Ltt,
                                    (Items(0).Items(1).N1.z - Items(0).Items(0).N1.z) / Ltt}
            '-------------------------------------------
            Dim Lo As Double = Items(0).GetPlanLength - Ltbm - Lr * Nstp
            Dim PT1 As New MOD_UtilityLines.ItemLinePoint(False)
            ' PT1 is a copy of the first vertex with a fresh point tag and its own section copies.
            ' Stage edits made on it later do not reach the defining point.
            PT1 = Items(0).Items(0).Clone(False)
            PT1.TAG = MOD_UtilityLines.UtilityNetworkTagManager.GetNextItemLinePointTag
            PT1.Sections = MOD_Tunnels.SectionForExtraction.CloneList(Items(0).Items(0).Sections)
            PT1.Name = "StartingPoint"
            Items(0).CalcItems.Add(PT1)
            Dim PT2 As New MOD_UtilityLines.ItemLinePoint(False)
            PT2 = Items(0).Items(0).Clone(False)
            PT2.TAG = MOD_UtilityLines.UtilityNetworkTagManager.GetNextItemLinePointTag
            PT2.Sections = MOD_Tunnels.SectionForExtraction.CloneList(Items(0).Items(0).Sections)
            PT2.Name = "end of installed length Lo"
            ' PT2 lies Lo along VEC from PT1. Its sections are translated by the same vector, so
            ' they stay positioned around it.
            PT2.N1 = New sNodeCl With {.x = PT1.N1.x + Lo * VEC(0), .y = PT1.N1.y + Lo * VEC(1), .z = PT1.N1.z + Lo * VEC(2)}
            For Each SEC As SectionForExtraction In PT2.Sections
                SEC.Move(Lo * VEC(0), Lo * VEC(1), Lo * VEC(2))
            Next
            Items(0).CalcItems.Add(PT2)
            '-----------------------------------
            Dim PT4 As MOD_UtilityLines.ItemLinePoint = Items(0).CalcItems(0)
            '------------------------------------------------------------------------------volume loss settings
            PT4.Sections(0).Cuts(0).StageProperties.Add(New ItemStageProperties)
            ' Stage settings go on CalcItems(0), which is PT1. The first cut of its first section
            ' gets volume loss totalsoilloss from stage stgInit, and its outer perimeter becomes
            ' active one stage later. The first section must have at least one cut.
            PT4.Sections(0).Cuts(0).StageProperties(0).MyN = stgInit
            PT4.Sections(0).Cuts(0).StageProperties(0).StageActiveState = 1
            PT4.Sections(0).Cuts(0).StageProperties(0).VolumeLossPercent = totalsoilloss
            PT4.Sections(0).Cuts(0).StageProperties(0).VolumeLossPercent_start = totalsoilloss
            PT4.Sections(0).Cuts(0).StageProperties(0).UseVolumeLoss = True

            PT4.Sections(0).outer.StageProperties.Add(New ItemStageProperties)
            PT4.Sections(0).outer.StageProperties(0).MyN = stgInit + 1
            PT4.Sections(0).outer.StageProperties(0).StageActiveState = 1
        End Sub

    End Class
    '-------------------------------------------------------------------------------------------
    Class ItemLineSegment
        Public NAME As String '-----------------------------the utility name
        ''' <summary>
        ''' Defining vertices of the line, as entered or generated. CalcItems holds the subdivided
        ''' copies produced by GenerateCalcItems.
        ''' </summary>
        Public Items As New List(Of ItemLinePoint) ''----------------------the  utility line points
        Public CalcItems As New List(Of ItemLinePoint) ''----------------------the  utility line points for calculations and sections
        Public TAG As String '----------------------------------------not exposed it is used for keeping references
        Public SECTION_TAG As String '-----------------------------the line corresponds to the certain section
        ''' <summary>
        ''' When True, the segment's SECTION_TAG applies to every vertex. When False, each vertex's
        ''' own SECTION_TAG is used (see GetSectionTagAtItemPoint).
        ''' </summary>
        Public UseSameSection As Boolean = True

        Public UseLongitudeLatitude As Boolean

        ''' <summary>
        ''' Screen detection paths. They are neither saved to XML nor copied by Clone.
        ''' </summary>
        Public MyDP As New MOD_NewDrawingFunctions.DetectionPath '------------------------not exposed will not be saved - only used for screen detection
        Public MyDPsection As New MOD_NewDrawingFunctions.DetectionPath '------------------------not exposed will not be saved - only used for screen detection
        ''' <summary>
        ''' Stage numbers at which the segment is forced inactive. In IsActive this list takes
        ''' precedence over StageProperties.
        ''' </summary>
        Public ListOfInactiveStages As New List(Of Integer)
        '--------------------------------------------------------------------------------------------------------------
        Public MyColor As System.Drawing.Color = System.Drawing.Color.LightGray
        '-------------------------------------------effective date for multi stage analysis
        Public HasInstallDate As Boolean
        ''' <summary>
        ''' Install and remove dates are stored in XML as OLE Automation doubles, whether or not the
        ''' matching Has flag is set.
        ''' </summary>
        Public DateInstalled As Date
        Public HasRemoveDate As Boolean
        Public DateRemoved As Date
        '-------------------------------------------------------STAGE PROPERTIES
        Public StageProperties As New List(Of ItemStageProperties)
        '-----------------------------------------------------
        Public GeoSectionTag As String ''-----------------------------CAN BE LEFT BLANK - THIS IS IF IT USES A GEOREFERENCED SECTION
        '-------------------------------------------additional properties
        Public SettlementAnalysisType As Integer = SettlementType_FromStageProp
        ''' <summary>
        ''' Allowed values for SettlementAnalysisType. A new segment starts with
        ''' SettlementType_FromStageProp.
        ''' </summary>
        Public Const SettlementType_FromStageProp As Integer = 0
        Public Const SettlementType_From2DDesignSections As Integer = 1
        Public Const SettlementType_Ignored As Integer = 2
        Public RailLinesNumber As Integer = 0
        ''' <summary>
        ''' Rock bolts generated for this segment. When read from XML they are given
        ''' ConnectedAtStartType 4, matching the bolts created in
        ''' GenerateRockBoltsBetweenNodesWithDirection.
        ''' </summary>
        Public Bolts As New List(Of MOD_Anchors3D.Anchor3D)
        Public TunnelInstallTemplateTag As String = ""
        '-----------------------------------------------------
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag Then
                TAG = UtilityNetworkTagManager.GetNextItemLineSegmentTag
            End If
        End Sub
        '----------------------------------------------------
        Public Function IsDetected(ByRef MyX As Int32, ByRef MyY As Int32, ByRef ChangeHasOccured As Boolean) As Boolean
            ' Single-segment form of the network hit test. It returns whether the point hits and
            ' updates the selection flag. ChangeHasOccured is set to True only when that flag
            ' actually flips.
            Dim PrevState As Boolean = MyDP.IsSelected
            If MyDP.IsDetected(MyX, MyY) Then
                If PrevState = False Then
                    ChangeHasOccured = True
                    MyDP.IsSelected = True
                End If
                Return True
            Else
                If PrevState = True Then
                    MyDP.IsSelected = False
                    ChangeHasOccured = True
                End If
                Return False
            End If
        End Function
        '-------------------------------------------
        Sub SetFromListOfProjectNodes(ByRef N As List(Of NODE), ByRef SEC_TAG As String)
            ' Replaces the defining vertices with one freshly tagged point per node, copied into
            ' N1. UseSameSection is set to True, so SEC_TAG governs the whole segment. Calculation
            ' points are not touched.
            Dim L As New List(Of ItemLinePoint)
            Items.Clear()
            UseSameSection = True
            SECTION_TAG = SEC_TAG
            For Each ND As NODE In N
                Dim ptNEW As New MOD_UtilityLines.ItemLinePoint(True)
                ptNEW.N1.x = ND.X
                ptNEW.N1.y = ND.Y
                ptNEW.N1.z = ND.Z
                ptNEW.SECTION_TAG = SEC_TAG
                '-------------------------------------------
                Items.Add(ptNEW)
            Next
        End Sub
        ''' <summary>
        ''' Same as SetFromListOfProjectNodes, but the coordinates go into GLOB and N1 is not set
        ''' here.
        ''' </summary>
        Sub SetFromListOfLatLongNodes(ByRef N As List(Of NODE), ByRef SEC_TAG As String)
            Dim L As New List(Of ItemLinePoint)
            Items.Clear()
            UseSameSection = True
            SECTION_TAG = SEC_TAG
            For Each ND As NODE In N
                Dim ptNEW As New MOD_UtilityLines.ItemLinePoint(True)
                ptNEW.GLOB.x = ND.X
                ptNEW.GLOB.y = ND.Y
                ptNEW.GLOB.z = ND.Z
                ptNEW.SECTION_TAG = SEC_TAG
                '-------------------------------------------
                Items.Add(ptNEW)
            Next
        End Sub
        '-----------------------------------------------
        Function Clone(ByVal CopyTag As Boolean) As Object
            ' Points and calculation points are cloned with the same CopyTag choice as the
            ' segment. The inactive stages and stage properties are copied into new lists. Each
            ' bolt is copied through CopyTo into a new Anchor3D.
            Dim v As New ItemLineSegment(False)
            v.NAME = NAME
            If CopyTag Then
                v.TAG = TAG
            End If
            v.UseSameSection = UseSameSection
            v.SECTION_TAG = SECTION_TAG
            '-------------------------------
            For Each itm As ItemLinePoint In Items
                v.Items.Add(itm.Clone(CopyTag))
            Next
            If ListOfInactiveStages IsNot Nothing Then
                v.ListOfInactiveStages.AddRange(ListOfInactiveStages)
            End If
            v.MyColor = MyColor
            '------------------------------------------
            v.HasInstallDate = HasInstallDate
            v.HasRemoveDate = HasRemoveDate
            v.DateInstalled = DateInstalled
            v.DateRemoved = DateRemoved
            v.StageProperties = MOD_ItemStageProperties.ItemStageProperties.CloneList(StageProperties)
            '-----------------------------------------------------
            v.SettlementAnalysisType = SettlementAnalysisType
            v.RailLinesNumber = RailLinesNumber
            v.TunnelInstallTemplateTag = TunnelInstallTemplateTag

            For Each itm As ItemLinePoint In CalcItems
                v.CalcItems.Add(itm.Clone(CopyTag))
            Next

            For Each ITM1 As MOD_Anchors3D.Anchor3D In Bolts
                Dim ITM2 As New MOD_Anchors3D.Anchor3D
                ITM1.CopyTo(ITM2, True)
                v.Bolts.Add(ITM2)
            Next

            Return (v)
        End Function
        '------------------------------------------------
        Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "ItemLineSegment")
            ' Calculation points are written as CALCITEMS elements and bolts as a BOLTS list, so
            ' that ReadXML can tell them apart from the defining ItemLinePoint elements.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            '----------------------------------------
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("SECTION_TAG", SECTION_TAG)
            w.WriteElementString("UseSameSection", UseSameSection)
            w.WriteElementString("UseLongitudeLatitude", UseLongitudeLatitude)
            '-------------------------------
            Dim counter As Int32 = -1
            For Each itm As ItemLinePoint In Items
                counter += 1
                itm.WriteToXML(w, counter, "ItemLinePoint")
            Next
            ' The colour is stored as its signed 32-bit ARGB value, and ReadXML rebuilds it with
            ' Color.FromArgb.
            w.WriteElementString("MyColor", MyColor.ToArgb)
            '---------------------------------------------
            WriteIntegerListToXML(w, "InactiveStages", ListOfInactiveStages, "ALL")
            '------------------------------------active date
            w.WriteElementString("HasInstallDate", HasInstallDate)
            w.WriteElementString("HasRemoveDate", HasRemoveDate)
            w.WriteElementString("DateInstalled", DateInstalled.ToOADate)
            w.WriteElementString("DateRemoved", DateRemoved.ToOADate)
            '------------------------------------------
            w.WriteElementString("GeoSectionTag", GeoSectionTag)
            '---------------------------------------------------
            w.WriteElementString("SettlementAnalysisType", SettlementAnalysisType)


            ItemStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")

            '--------------------------------------------
            w.WriteElementString("RailLinesNumber", RailLinesNumber)
            w.WriteElementString("TunnelInstallTemplateTag", TunnelInstallTemplateTag)
            counter = -1
            For Each itm As ItemLinePoint In CalcItems
                counter += 1
                itm.WriteToXML(w, counter, "CALCITEMS")
            Next
            '------------------------------------------------------------------supports
            Anchor3D.WriteXMLlist(w, "BOLTS", "list", Bolts)
            '--------------------------------------------
            w.WriteEndElement()
        End Sub
        Sub ReadXML(ByRef wl As XmlNodeList)
            ' The point, calculation point, bolt and inactive stage lists are cleared, so a read
            ' replaces them. Scalar fields missing from the XML keep their current values.
            Items.Clear()
            CalcItems.Clear()
            Bolts.Clear()
            ListOfInactiveStages.Clear()
            '----------------------------------
            For Each node As XmlNode In wl
                Select Case node.LocalName
                    Case "NAME" : NAME = node.InnerText.ToString()
                    Case "TAG" : TAG = node.InnerText.ToString
                    Case "SECTION_TAG" : SECTION_TAG = node.InnerText.ToString
                    Case "UseSameSection" : UseSameSection = CBool(node.InnerText)
                    Case "UseLongitudeLatitude" : UseLongitudeLatitude = CBool(node.InnerText)
                    Case "MyColor"
                        Dim MyColorCode As Int32 = CInt(node.InnerText)
                        MyColor = System.Drawing.Color.FromArgb(MyColorCode)
                    Case "ItemLinePoint"
                        Dim itm As New ItemLinePoint(False)
                        itm.ReadFromXML(node.ChildNodes)
                        Items.Add(itm)
                    Case "InactiveStages"
                        ReadIntegerListFromXML(node, ListOfInactiveStages)
                    '-------------------------effective date
                    Case "HasInstallDate" : HasInstallDate = CBool(node.InnerText)
                    Case "HasRemoveDate" : HasRemoveDate = CBool(node.InnerText)
                    Case "DateInstalled"
                        Dim ODAvalue As Double = CDbl(node.InnerText)
                        DateInstalled = Date.FromOADate(ODAvalue)
                    Case "DateRemoved"
                        Dim ODAvalue As Double = CDbl(node.InnerText)
                        DateRemoved = Date.FromOADate(ODAvalue)
                    Case "SettlementAnalysisType" : SettlementAnalysisType = CInt(node.InnerText)
                    Case "StageProperties"

                        ItemStageProperties.ReadXMLlist(node.ChildNodes, StageProperties)
                    Case "GeoSectionTag" : GeoSectionTag = node.InnerText
                    Case "RailLinesNumber" : RailLinesNumber = CInt(node.InnerText)
                    Case "TunnelInstallTemplateTag" : TunnelInstallTemplateTag = node.InnerText
                    Case "CALCITEMS"
                        Dim itm As New ItemLinePoint(False)
                        itm.ReadFromXML(node.ChildNodes)
                        CalcItems.Add(itm)

                    Case "BOLTS"
                        ' Every bolt read from the file is given ConnectedAtStartType 4, the same
                        ' value assigned when bolts are generated along a line.
                        Anchor3D.ReadXMLlist(node.ChildNodes, Bolts)
                        For Each t As MOD_Anchors3D.Anchor3D In Bolts
                            t.ConnectedAtStartType = 4
                        Next
                End Select
            Next

        End Sub
        '------------------------------------------------
        Sub SetFromTunnelSection(ByRef T As MOD_Tunnels.TunnelSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Linings As List(Of LiningSection))
            ' Records the tunnel tag. For a segment with two or more points it then builds a
            ' TunnelInstance from the tunnel, gives every vertex a horizontal direction and a
            ' mitre scale, and regenerates the vertex sections. With fewer than two points only
            ' SECTION_TAG changes.
            SECTION_TAG = T.Tag
            '------------------------------- compute a tunnel instance for convention
            If Items.Count > 1 Then
                Dim TI As New MOD_Tunnels.TunnelInstance
                TI.GenerateRegions(T, MyI, Linings)
                Dim ANGLIST As New List(Of Double)
                Dim ANGLE As Double
                For iP1 As Integer = 0 To Items.Count - 2
                    ' Angle that FindAnglefromX returns for each span, shifted into [0, 2π) when
                    ' negative.
                    ANGLE = FindAnglefromX(Items(iP1 + 1).N1.x, Items(iP1 + 1).N1.y, Items(iP1).N1.x, Items(iP1).N1.y)
                    If ANGLE < 0 Then ANGLE += 2 * PI '-----------------------------------fix it with a shift angle
                    ANGLIST.Add(ANGLE)
                Next
                ' The last span's angle is added a second time, so the list holds one angle per
                ' vertex.
                ANGLIST.Add(ANGLE)
                '-------------------------------------------------------------------------------- compute the SCX AND DIR
                Dim WORK1 As New List(Of Double)
                Dim ALIST As New List(Of Double)
                '----------------------------------------------------compute the original angle
                Dim BETA0 As Double = -PI / 2
                ' Each angle is turned by −π/2 and wrapped back into [0, 2π), giving a direction
                ' perpendicular to its span.
                For I As Integer = 0 To ANGLIST.Count - 1
                    ANGLE = ANGLIST(I) + BETA0
                    If ANGLE < 0 Then ANGLE = 2 * PI + ANGLE
                    ALIST.Add(ANGLE)
                Next
                '----------------------------------------------------------
                WORK1.Add(ALIST(0))
                Dim ALPHA As Double
                ' Interior vertices take a bisecting direction: the previous span's direction plus
                ' half of the angle that GetAngleFromVectors returns for the two directions. The
                ' first and last vertices keep the direction of their own span.
                For I As Integer = 1 To ALIST.Count - 2
                    Dim iANGA As Int32 = I - 1
                    Dim V1 As Double
                    V1 = ALIST(iANGA)
                    Dim V2 As Double
                    V2 = ALIST(I)
                    ANGLE = GetAngleFromVectors(V1, V2)
                    ALIST(I) = V2
                    ALIST(iANGA) = V1
                    ALPHA = ANGLE
                    Dim BETA As Double = 0.5 * ALPHA
                    ' Mitre scale is 1/|cos(α/2)|. For example, α = 90° gives 1/cos 45° ≈ 1.414,
                    ' while α = 150° would give about 3.86 and is capped at 2. End vertices keep
                    ' their existing SCLX.
                    Items(I).SCLX = 1 / Abs(Cos(BETA))
                    If Items(I).SCLX > 2 Then Items(I).SCLX = 2
                    Dim BETANEW As Double
                    ' Wraps the bisector back into [0, 2π].
                    BETANEW = ALIST(iANGA) + BETA
                    If BETANEW < 0 Then BETANEW = 2 * PI + BETANEW
                    If BETANEW > 2 * PI Then
                        BETANEW -= 2 * PI
                    End If
                    WORK1.Add(BETANEW)
                Next
                Dim iLast As Int32 = ALIST.Count - 1
                WORK1.Add(ALIST(iLast))
                '----------------------------------------
                Dim NCODES As New List(Of Integer)
                ' For circular tunnels, the region types equal to these two reference-point codes
                ' are excluded from the generated sections. For other shapes the list stays empty,
                ' so every region is kept.
                If T.SHAPE_TYPE = Enumerations.CLV_TunnelShapeType.Circular Then
                    NCODES.Add(Enumerations.CLV_UtilityLineReferencePoint.ByBottomMiddlePoint)
                    NCODES.Add(Enumerations.CLV_UtilityLineReferencePoint.ByBottomLeft)
                End If

                Dim C As Integer = -1
                For C = 0 To Items.Count - 1
                    With Items(C)
                        ' Direction stored as the unit vector of the chosen angle in plan, with no
                        ' vertical component.
                        .DIR.x = Math.Cos(WORK1(C))
                        .DIR.y = Math.Sin(WORK1(C))
                        .DIR.z = 0
                        ' A vertex linked to a wall perimeter that can no longer be found loses
                        ' the link. In every branch, sections are regenerated from the same tunnel
                        ' instance.
                        If .ConnectedWallPerimeterTag = "" Then
                            .SetSectionFromTunnelInstance(TI, NCODES)
                        Else
                            Dim PER As MOD_WallPerimeters.WallPerimeter = Project3D.ReturnWallPerimeterByTag(.ConnectedWallPerimeterTag)
                            If PER Is Nothing Then
                                .ConnectedWallPerimeterTag = ""
                                .SetSectionFromTunnelInstance(TI, NCODES)
                            Else
                                '------------------------------------------------------TRY TO ADAPT WITH WALL PERIMETER CHANGE
                                .SetSectionFromTunnelInstance(TI, NCODES)
                                Dim IDX As Integer = C - 1
                                Dim ITMLIST As New List(Of Integer)

                            End If
                        End If
                    End With
                Next
            End If
            '-------------------------------------------------------------------------------------
        End Sub
        ''' <summary>
        ''' Explicit inactive stages win. Otherwise the governing property from
        ''' ReturnItemFromStageAndBeyondWithDefinedActiveState decides, with a StageActiveState
        ''' above 0 meaning active. When no property is found, the segment counts as active.
        ''' </summary>
        Function IsActive(ByRef MyN As Integer) As Boolean
            If ListOfInactiveStages.Contains(MyN) Then
                Return False
            Else
                '-------------check the ststage properties
                Dim bSPX As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(StageProperties, MyN)
                If bSPX Is Nothing Then
                    Return True
                Else
                    If bSPX.StageActiveState > 0 Then
                        Return True
                    Else
                        Return False
                    End If

                End If
            End If
        End Function
        '--------------------------------------------------
        Function IsActive_Lining(ByRef MyN As Integer) As Boolean
            ' Same lookup for the lining state, but with no matching property the default is
            ' inactive. A lining therefore has to be switched on by an explicit stage property.
            If ListOfInactiveStages.Contains(MyN) Then
                Return False
            Else
                '-------------check the ststage properties
                Dim bSPX As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState_lining(StageProperties, MyN)
                If bSPX Is Nothing Then
                    Return False
                Else
                    If bSPX.StageActiveState_Lining > 0 Then
                        Return True
                    Else
                        Return False
                    End If

                End If
            End If
        End Function

        ''' <summary>
        ''' A span between t1 and t2 is active only when the segment and both of its end points are
        ''' active at stage MyN.
        ''' </summary>
        Function IsActiveGeneral(ByRef MyN As Integer, ByRef t1 As ItemLinePoint, ByRef t2 As ItemLinePoint) As Boolean
            If IsActive(MyN) = False Then Return False
            Dim T1Stage As Boolean = t1.IsActive(MyN)
            Dim T2Stage As Boolean = t2.IsActive(MyN)
            If T1Stage = False Or T2Stage = False Then Return False
            '-----------------------------------------------------------
            Return True
        End Function
        ''' <summary>
        ''' Inclusive range. Removing stages that are not in the list changes nothing.
        ''' </summary>
        Sub ActivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For I As Integer = MyN1 To MyN2
                If ListOfInactiveStages.Contains(I) Then
                    ListOfInactiveStages.Remove(I)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Inclusive range. Stages already in the list are not added again.
        ''' </summary>
        Sub DeactivateFromStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For I As Integer = MyN1 To MyN2
                If Not ListOfInactiveStages.Contains(I) Then
                    ListOfInactiveStages.Add(I)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Point-level stage properties take priority, and the segment's own list is the fallback.
        ''' Nothing means neither list has a matching entry.
        ''' </summary>
        Function ReturnItemLinePointStageProperties(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            '-------------------first check if the item has the given stage
            Dim SP_X As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyond(itm.StageProperties, MyN)
            If SP_X IsNot Nothing Then
                Return SP_X
            Else
                SP_X = ItemStageProperties.ReturnItemFromStageAndBeyond(StageProperties, MyN)
                If SP_X IsNot Nothing Then
                    Return SP_X
                Else
                    Return Nothing
                End If
            End If
        End Function
        '-----------------------------------------------------------------------------------------------
        Function ReturnItemLinePointStagePropertiesWithSpecifiedVolumeLoss(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            '-------------------first check if the item has the given stage
            Dim SP_X As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithVolumeLoss(itm.StageProperties, MyN)
            ' Same two-level lookup, limited to properties that specify volume loss.
            If SP_X IsNot Nothing Then
                Return SP_X
            Else
                SP_X = ItemStageProperties.ReturnItemFromStageAndBeyondWithVolumeLoss(StageProperties, MyN)
                If SP_X IsNot Nothing Then
                    Return SP_X
                Else
                    Return Nothing
                End If
            End If
        End Function
        '----------------------------------------------------------------------
        Function ReturnItemLinePointStagePropertiesWithSpecifiedConsolidationTime(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            '-------------------first check if the item has the given stage
            Dim SP_X As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithConsolidationTime(itm.StageProperties, MyN)
            ' Same two-level lookup, limited to properties that specify a consolidation time.
            If SP_X IsNot Nothing Then
                Return SP_X
            Else
                SP_X = ItemStageProperties.ReturnItemFromStageAndBeyondWithConsolidationTime(StageProperties, MyN)
                If SP_X IsNot Nothing Then
                    Return SP_X
                Else
                    Return Nothing
                End If
            End If
        End Function
        '----------------------------------------------------------------------------------
        Function ReturnItemLinePointStagePropertiesWithSpecifiedDrawDownConditions(ByRef MyN As Integer, ByRef itm As ItemLinePoint) As ItemStageProperties
            '-------------------first check if the item has the given stage
            Dim SP_X As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithDrawDown(itm.StageProperties, MyN)
            ' Same two-level lookup, limited to properties that specify drawdown conditions.
            If SP_X IsNot Nothing Then
                Return SP_X
            Else
                SP_X = ItemStageProperties.ReturnItemFromStageAndBeyondWithDrawDown(StageProperties, MyN)
                If SP_X IsNot Nothing Then
                    Return SP_X
                Else
                    Return Nothing
                End If
            End If
        End Function
        ''' <summary>
        ''' Tests the line N1-N2 against each span between consecutive vertices using
        ''' LineSegmentsIntesect. Crossing nodes are collected in span order. With fewer than two
        ''' vertices the result is empty.
        ''' </summary>
        Function ListOfIntersectionPointsWithLine(ByRef N1 As NODE, ByRef N2 As NODE) As List(Of NODE)
            Dim L As New List(Of NODE)
            '----------------test line against all the line if the segment if it is within the boundary then it is accepted
            '---------------------------------------PLAN INTERSECTION SHOULD BE RESERVED
            If Items.Count <= 1 Then Return L
            Dim ND As NODE
            For I As Integer = 1 To Items.Count - 1
                ND = New NODE(False)
                If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Items(I - 1).N1), scNodeCLtoNode(Items(I).N1), ND) Then
                    L.Add(ND)
                End If
            Next
            Return L
        End Function

        Function ListOfIntersectionPointsWithLineWithItemList(ByRef N1 As NODE, ByRef N2 As NODE, ByRef ItmList As List(Of Int32)) As List(Of NODE)
            Dim L As New List(Of NODE)
            '----------------test line against all the line if the segment if it is within the boundary then it is accepted
            '---------------------------------------PLAN INTERSECTION SHOULD BE RESERVED
            If Items.Count <= 1 Then Return L
            Dim ND As NODE
            For I As Integer = 1 To Items.Count - 1
                ND = New NODE(False)
                If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Items(I - 1).N1), scNodeCLtoNode(Items(I).N1), ND) Then
                    ' The crossing's Z is interpolated along the span by plan distance. For a span
                    ' rising from z = 2 to z = 6 over 10 plan units, a crossing 2.5 units from its
                    ' start gets z = 3.
                    ND.Z = Items(I - 1).N1.z + (Items(I).N1.z - Items(I - 1).N1.z) * DistanceNodeToScNodePlan(ND, Items(I - 1).N1) / DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                    L.Add(ND)

                    ' ItmList receives the index of the span's start vertex, one entry per node
                    ' added to L and in the same order. It is appended to, never cleared.
                    ItmList.Add(I - 1)
                End If
            Next
            Return L
        End Function
        Function ListOfIntersectionPointsWithLineWithItemListWithThetaLimit(ByRef N1 As NODE, ByRef N2 As NODE, ByRef ItmList As List(Of Int32), ByRef THETARADlimit As Double) As List(Of NODE)
            Dim L As New List(Of NODE)
            '----------------test line against all the line if the segment if it is within the boundary then it is accepted
            '---------------------------------------PLAN INTERSECTION SHOULD BE RESERVED
            If Items.Count <= 1 Then Return L
            Dim ND As NODE
            For I As Integer = 1 To Items.Count - 1
                ND = New NODE(False)
                If LineSegmentsIntesect(N1, N2, scNodeCLtoNode(Items(I - 1).N1), scNodeCLtoNode(Items(I).N1), ND) Then
                    '-------------------------------------------check intersection limit
                    If Abs(Sin(FindAngle_From3Points(N1, ND, scNodeCLtoNode(Items(I - 1).N1)))) > Abs(Sin(THETARADlimit)) Then
                        ND.Z = Items(I - 1).N1.z + (Items(I).N1.z - Items(I - 1).N1.z) * DistanceNodeToScNodePlan(ND, Items(I - 1).N1) / DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                        L.Add(ND)
                        ItmList.Add(I - 1)
                    End If
                End If
            Next
            Return L
        End Function

        '----------------------------------------------------
        Private Function DistanceNodeToScNodePlan(ByRef nD As NODE, ByRef sN As sNodeCl) As Double
            ' Horizontal distance only; Z is ignored. Stations and interpolation fractions along
            ' segments are all measured in plan.
            Return Sqrt((nD.X - sN.x) ^ 2 + (nD.Y - sN.y) ^ 2)
        End Function
        Private Function DistanceNodeToScNodePlan(ByRef nD As sNodeCl, ByRef sN As sNodeCl) As Double
            Return Sqrt((nD.x - sN.x) ^ 2 + (nD.y - sN.y) ^ 2)
        End Function
        ''' <summary>
        ''' Builds a new NODE from the coordinates, so later changes to the result do not affect the
        ''' point.
        ''' </summary>
        Function scNodeCLtoNode(ByRef n As sNodeCl) As NODE
            Return New NODE(False) With {.X = n.x,
                                          .Y = n.y,
                                           .Z = n.z}
        End Function
        ''' <summary>
        ''' Out-of-range indices return "" only in the per-point mode. With UseSameSection set, the
        ''' index is not checked at all.
        ''' </summary>
        Function GetSectionTagAtItemPoint(ByRef iP As Int32) As String
            If UseSameSection = True Then
                Return SECTION_TAG
            Else
                If iP < 0 Or iP > Items.Count - 1 Then Return ""
                Return Items(iP).SECTION_TAG
            End If
        End Function
        '-------------------------------------------------------------
        Function GetPlanLength() As Double
            ' Sum of the plan span lengths. Points (0,0), (3,4) and (3,10) give 5 + 6 = 11. With
            ' fewer than two points the result is 0.
            If Items.Count <= 1 Then Return 0
            Dim L As Double
            For I As Integer = 1 To Items.Count - 1
                L += DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
            Next
            Return L
        End Function
        ''' <summary>
        ''' Plan length from the first vertex to vertex iPT. For the points above, iPT = 1 gives 5
        ''' and iPT = 0 gives 0.
        ''' </summary>
        Function GetPlanLengthAtPointIndex(ByRef iPT As Integer) As Double
            If Items.Count <= 1 Then Return 0
            Dim L As Double
            For I As Integer = 1 To iPT
                L += DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
            Next
            Return L
        End Function
        ''' <summary>
        ''' Returns the interpolated position at plan station LPOS and sets iPOS to the start vertex
        ''' of the span containing it. For points (0,0), (3,4) and (3,10), LPOS = 8 falls in the
        ''' second span 3 units past its start, giving (3,7) with iPOS = 1. Stations beyond the
        ''' total length return Nothing.
        ''' </summary>
        Function GetNodeAtStation(ByRef LPOS As Double, ByRef iPOS As Int32) As sNodeCl
            If Items.Count <= 1 Then Return Nothing
            Dim LAST As Double
            Dim CURR As Double
            For I As Integer = 1 To Items.Count - 1
                LAST += DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                If LPOS <= LAST Then
                    '------------------------------------------------------------------------------------we have found the interval generate node
                    Dim dx As Double = LPOS - CURR
                    Dim totdx As Double = DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                    '---------------------------------------------------------------------------------------
                    Dim w As New sNodeCl
                    w.x = Items(I - 1).N1.x + (Items(I).N1.x - Items(I - 1).N1.x) * dx / totdx
                    w.y = Items(I - 1).N1.y + (Items(I).N1.y - Items(I - 1).N1.y) * dx / totdx
                    w.z = Items(I - 1).N1.z + (Items(I).N1.z - Items(I - 1).N1.z) * dx / totdx
                    iPOS = I - 1
                    Return w
                End If
                CURR = LAST
            Next
            '--------------------------------------------------
            Return Nothing
        End Function
        ''' <summary>
        ''' Same span search as GetNodeAtStation. It returns an untagged point whose position, SCLX,
        ''' SCLY and DIR are all interpolated linearly with the same fraction. DIR is not
        ''' re-normalised, and no sections or stage properties are set.
        ''' </summary>
        Function GetItemLinePointBasicDimensionsAtStation(ByRef LPOS As Double, ByRef iPOS As Int32) As ItemLinePoint
            If Items.Count <= 1 Then Return Nothing
            Dim LAST As Double
            Dim CURR As Double
            For I As Integer = 1 To Items.Count - 1
                LAST += DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                If LPOS <= LAST Then
                    '------------------------------------------------------------------------------------we have found the interval generate node
                    Dim dx As Double = LPOS - CURR
                    Dim totdx As Double = DistanceNodeToScNodePlan(Items(I).N1, Items(I - 1).N1)
                    '---------------------------------------------------------------------------------------
                    Dim w As New sNodeCl
                    w.x = Items(I - 1).N1.x + (Items(I).N1.x - Items(I - 1).N1.x) * dx / totdx
                    w.y = Items(I - 1).N1.y + (Items(I).N1.y - Items(I - 1).N1.y) * dx / totdx
                    w.z = Items(I - 1).N1.z + (Items(I).N1.z - Items(I - 1).N1.z) * dx / totdx
                    iPOS = I - 1
                    Dim u As New ItemLinePoint(False) With {.N1 = w.clone,
                                                            .SCLX = Items(I - 1).SCLX + (Items(I).SCLX - Items(I - 1).SCLX) * dx / totdx,
                                                            .SCLY = Items(I - 1).SCLY + (Items(I).SCLY - Items(I - 1).SCLY) * dx / totdx}
                    u.DIR.x = Items(I - 1).DIR.x + (Items(I).DIR.x - Items(I - 1).DIR.x) * dx / totdx
                    u.DIR.y = Items(I - 1).DIR.y + (Items(I).DIR.y - Items(I - 1).DIR.y) * dx / totdx
                    u.DIR.z = Items(I - 1).DIR.z + (Items(I).DIR.z - Items(I - 1).DIR.z) * dx / totdx
                    Return u
                End If
                CURR = LAST
            Next
            '--------------------------------------------------
            Return Nothing
        End Function


        '------------------------------------------------------------------------------
        Function ReturnMaxNumberOfStages() As Integer
            ' Maximum stage over the defining points, the calculation points and the segment's own
            ' stage properties.
            Dim nMx As Integer = 0
            For Each itm As ItemLinePoint In Items
                nMx = Max(nMx, itm.ReturnMaxNumberOfStages)
            Next
            For Each itm As ItemLinePoint In CalcItems
                nMx = Max(nMx, itm.ReturnMaxNumberOfStages)
            Next
            For Each itm As ItemStageProperties In StageProperties
                nMx = Max(nMx, itm.MyN)
            Next
            Return nMx
        End Function
        '--------------------------------------------------------
        Function ReturnNodeList() As List(Of MOD_RC_Slab.Node3D)
            ' Plain coordinate copies of the defining vertices, in order.
            Dim NL As New List(Of MOD_RC_Slab.Node3D)
            For Each itmLP As ItemLinePoint In Items
                NL.Add(New MOD_RC_Slab.Node3D With {.X = itmLP.N1.x,
                                                    .Y = itmLP.N1.y,
                                                    .Z = itmLP.N1.z})
            Next
            Return NL
        End Function
        '-----------------------------------------------------------------------
        Function GetStationXposAtnode(ByRef nInter As MOD_RC_Slab.Node3D, ByRef v As List(Of MOD_RC_Slab.Node3D)) As Double
            ' Delegates to the shared alignment routine that projects nInter onto the polyline v.
            Return SubwayAlignment.GetNodeStationAtProjectionGeneral(nInter, v)
        End Function

        '--------------------------------------------------------------------------
        Sub GenerateCalcItems(ByRef DX As Double, ByRef nSTART As Integer, ByVal SequenceMode As Int32, ByVal UseInternal As Boolean, ByVal InternalPressure As Double, ByRef UseVolLoss As Double, ByRef VolLoss As Double, ByRef TunnelTag As String, ByRef IgnoreStaging As Boolean)
            ' Replaces CalcItems by cutting every span into pieces of roughly DX. Each span adds a
            ' copy of its start vertex and nUnits − 1 interior points, and a copy of the last
            ' vertex closes the list. Unless IgnoreStaging is set, each point gets a stage
            ' sequence. New bolts are appended to Bolts, which is not cleared here.
            CalcItems.Clear()
            Dim itmCounter As Int32 = 0
            Dim bolttemplate As TunnelInstallTemplate = Nothing
            If SequenceMode = 1 Then
                ' Sequence mode 1 uses the install template named by TunnelInstallTemplateTag. If
                ' no template matches, bolttemplate stays Nothing and no bolts are generated.
                bolttemplate = TunnelInstallTemplate.ReturnBasedOnTag(TunnelInstallTemplateTag, Project3D.TunnelInstallTemplates)
            End If

            For I As Integer = 0 To Items.Count - 2
                Dim Ltt As Double = Node_Distance(Items(I).N1, Items(I + 1).N1)   '-----------total distantce of the displayed to the next item
                ' The span is split into nUnits equal parts. CInt rounds to the nearest value with
                ' ties going to even, so Ltt = 10 with DX = 3 gives 3 parts of 3.333, and DX = 4
                ' gives CInt(2.5) = 2 parts of 5.
                Dim nUnits As Int32 = CInt(Ltt / DX)  '------------------------------------------number of units fixed for this one
                Dim DXLocal As Double = Ltt / nUnits    '-------------------------------------------------------------checked and will do the job
                Dim itmC As ItemLinePoint = New ItemLinePoint(False)
                itmC = Items(I).Clone(False)
                itmC.TAG = UtilityNetworkTagManager.GetNextItemLinePointTag
                itmC.Sections = MOD_Tunnels.SectionForExtraction.CloneList(Items(I).Sections)
                If IgnoreStaging = False Then
                    ' nSTART is ByRef in SetStageSequence and can be advanced there, so later
                    ' points in this loop start from the updated stage.
                    itmC.SetStageSequence(nSTART, SequenceMode, UseInternal, InternalPressure, UseVolLoss, VolLoss, bolttemplate)
                End If
                itmCounter += 1
                itmC.Name = "P" & I & "-" & I + 1 & "-seg 0"
                CalcItems.Add(itmC)
                '----------------------------
                '--------------------------generate points------------------------------------
                Dim ANG As Double = FindAnglefromX(Items(I).N1, Items(I + 1).N1) - PI / 2
                If ANG < 0 Then ANG += 2 * PI
                '---------------------------------------------------------Section direction measured from the x axis
                '---------------------------------------------------------requires reduction because of angle between direction and line
                Dim PTMID As New ItemLinePoint(False)
                PTMID = Items(I).Clone(False)
                Dim xx As Double = 0
                Dim yy As Double = 0
                FindAnglefromX(xx, yy, PTMID.DIR.x, PTMID.DIR.y)
                ' R is |cos| of the difference between the start vertex's section direction and
                ' ANG. When they are not already aligned (R rounded to five decimals is below 1),
                ' PTMID's sections are rotated to ANG and scaled by R. A 30° difference, for
                ' example, gives R ≈ 0.866.
                Dim R As Double = Abs(Cos(PTMID.ReturnSectionDirectionRAD - ANG))
                If Round(R, 5) < 1 Then
                    PTMID.RotateAndScaleToDirection(ANG, R)
                End If
                '------------------------------------------------------------------------
                For J As Integer = 1 To nUnits - 1
                    Dim PTN As New MOD_RC_Slab.Node3D
                    ' Interior point J lies J × DXLocal along the span in 3D. It is a clone of
                    ' PTMID with a fresh tag, so it inherits the rotated sections and the stage
                    ' properties.
                    If Find_NodeBetweenNodes3D_FULL(Items(I).N1, Items(I + 1).N1, J * DXLocal, PTN, True) Then
                        Dim itmP As New ItemLinePoint(False)
                        itmP = PTMID.Clone(False)
                        itmP.TAG = UtilityNetworkTagManager.GetNextItemLinePointTag
                        itmP.N1 = New sNodeCl With {.x = PTN.X, .y = PTN.Y, .z = PTN.Z}
                        itmP.Name = "P" & I & "-" & I + 1 & "-seg " & J
                        '-------------------------------------------------------------------------------------------------------
                        PTN.X += -Items(I).N1.x
                        PTN.Y += -Items(I).N1.y
                        PTN.Z += -Items(I).N1.z
                        '--------------------------move the sectios to the first point
                        For Each section As MOD_Tunnels.SectionForExtraction In itmP.Sections
                            section.Move(PTN.X, PTN.Y, PTN.Z)
                        Next
                        '-----------------------------------------------------------------------------------
                        Dim iST1 As Int32 = nSTART

                        If IgnoreStaging = False Then
                            itmP.SetStageSequence(nSTART, SequenceMode, UseInternal, InternalPressure, UseVolLoss, VolLoss, bolttemplate)
                        End If
                        CalcItems.Add(itmP)
                        ' In mode 1, template bolts are generated between the two most recently
                        ' added calculation points, that is, for each pair ending at an interior
                        ' point. They use section types 0 and 1 and run from stage nSTART up to
                        ' nSTART plus the template's stage count. itm1 restarts at 0 for every
                        ' pair, so bolt numbering in the names restarts too.
                        If SequenceMode = 1 Then
                            If bolttemplate IsNot Nothing Then
                                If bolttemplate.Bolts.Count > 0 Then
                                    Dim Lst As New List(Of Integer)
                                    Lst.Add(0)
                                    Lst.Add(1)
                                    Dim itm1 As Int32 = 0
                                    Dim pt11 As Int32 = CalcItems.Count - 2
                                    Dim pt22 As Int32 = CalcItems.Count - 1
                                    Dim LST2 As List(Of MOD_Anchors3D.Anchor3D) = GenerateRockBoltsBetweenTunnelItemsUsingTunnelTemplate(CalcItems(pt11), CalcItems(pt22), iST1, Lst, itm1, TunnelTag, bolttemplate, nSTART + bolttemplate.Nstages)
                                    If LST2 IsNot Nothing Then
                                        Bolts.AddRange(LST2)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            '--------------------------nowadd the last point------------------------------
            Dim itmL As New ItemLinePoint(False)
            ' The final vertex is copied last, so the list ends exactly at the segment end. It is
            ' named "P<n> last item".
            Dim I1 As Int32 = Items.Count - 1
            itmL = Items(I1).Clone(False)
            itmL.TAG = UtilityNetworkTagManager.GetNextItemLinePointTag
            itmL.Sections = MOD_Tunnels.SectionForExtraction.CloneList(Items(I1).Sections)
            If IgnoreStaging = False Then
                itmL.SetStageSequence(nSTART, SequenceMode, UseInternal, InternalPressure, UseVolLoss, VolLoss, bolttemplate)
            End If
            itmL.Name = "P" & I1 & " last item"
            CalcItems.Add(itmL)
        End Sub
        '-------------------------------------------------------------------------
        Function FindClosestCalcItemIndex(ByRef iITEM As Int32) As Integer
            ' Returns the first calculation point whose plan position matches defining vertex
            ' iITEM according to NodesMatchPlan. Returns −1 when there are no calculation points
            ' or none matches.
            If CalcItems.Count = 0 Then Return -1
            For I As Integer = 0 To CalcItems.Count - 1
                If NodesMatchPlan(Items(iITEM).N1, CalcItems(I).N1, True) Then
                    Return I
                End If
            Next
            Return -1
        End Function
        '-------------------------------------
        Function FindClosestItemPointIndex(ByRef NPT As sNodeCl) As Integer
            ' Nearest defining vertex in plan. On equal distances the lower index is kept. Returns
            ' −1 for no points and 0 for a single point.
            If Items.Count = 0 Then Return -1
            If Items.Count = 1 Then Return 0
            Dim Ipt As Integer = 0
            Dim minDist As Double = Node_DistancePlan(Items(0).N1, NPT)
            Dim MID As Double = 0
            For I As Integer = 1 To Items.Count - 1
                MID = Node_DistancePlan(Items(I).N1, NPT)
                If MID < minDist Then
                    minDist = MID
                    Ipt = I
                End If
            Next
            '-----------------------
            Return Ipt
        End Function
        '----------------------------------------------------------------
        Function GenerateRockBoltsBetweenTunnelItems(ByRef L As List(Of MOD_UtilityLines.ItemLinePoint), ByRef Spacing As Double, IncludedSectionTypes As List(Of Integer), ByRef iB1 As Int32, ByRef TUNNTAG As String, ByRef TBindx As Int32, ByRef Lfree As Double, ByRef Lfix As Double, ByRef nST As Integer) As List(Of MOD_Anchors3D.Anchor3D)
            ' Generates bolts along a list of calculation points, pair by pair. The first point's
            ' tunnel section sets the angular step, and each pair's bolts are tagged with that
            ' pair's index. Fewer than two points give an empty list.
            Dim ANCL As New List(Of MOD_Anchors3D.Anchor3D)
            If L.Count <= 1 Then Return ANCL
            Dim t1 As MOD_Tunnels.TunnelSection = MOD_Tunnels.TunnelSection.ReturnBasedOnTag(L(0).SECTION_TAG, Project3D.TunnelSections)
            '------------------------------------------ESTIMATE SUPPORT ANGLE
            Dim AngL2 As List(Of Double)
            If t1 IsNot Nothing Then
                Dim t3 As New MOD_Tunnels.TunnelInstance
                t3.GenerateRegions(t1, Project3D.GeneralInfo, Project3D.Linings)
                Dim maxX As Double = t3.GetMaxX  ''------------------------------if not it will return 0 
                Dim minX As Double = t3.GetMinX
                Dim maxY As Double = t3.GetMaxY
                Dim minY As Double = t3.GetMinY
                ' Size estimate from the bounding box of the tunnel regions. The π factors cancel,
                ' so R2 = √(width + height). A 6 by 6 box gives R2 ≈ 3.46.
                Dim R2 As Double = Sqrt(PI * ((maxX - minX) + (maxY - minY)) / PI)
                '------------------------------------------------
                Dim nBOLT As Int32 = CInt(2 * PI * R2 / Spacing)
                Dim dALPHA As Double = 2 * PI / nBOLT
                '----------------------------------------------
                AngL2 = New List(Of Double)
                '----------------------------------------------
                For BT As Double = PI / 2 To 0 Step -dALPHA
                    AngL2.Add(BT)
                Next
                For BT As Double = PI / 2 + dALPHA To PI Step dALPHA
                    AngL2.Add(BT)
                Next
            End If

            '-------------------------------run thru all segments
            '--------------------------------------------------
            For I As Integer = 0 To L.Count - 2
                Dim ITM As New List(Of MOD_Anchors3D.Anchor3D)
                ' If the tunnel section was not found, AngL2 is still Nothing and the pair method
                ' falls back to its own 18° step.
                ITM = GenerateRockBoltsBetweenTunnelItems(L(I), L(I + 1), Spacing, IncludedSectionTypes, iB1, TUNNTAG, TBindx, Lfree, Lfix, nST, AngL2)
                If ITM.Count > 0 Then
                    MOD_Anchors3D.Anchor3D.SetTunnelCalcItemIndexToList(ITM, I)
                    ANCL.AddRange(ITM)
                End If
            Next
            '----------------------------------------------------------------
            Return ANCL
        End Function
        '---------------------------------------------------------------------
        '------------------------------------------------------------------------------------
        Function GenerateRockBoltsBetweenTunnelItems(ByRef t1 As MOD_UtilityLines.ItemLinePoint, ByRef t2 As MOD_UtilityLines.ItemLinePoint, ByRef Spacing As Double, IncludedSectionTypes As List(Of Integer), ByRef iB1 As Int32, ByRef TUNNTAG As String, ByRef TBindx As Int32, ByRef Lfree As Double, ByRef Lfix As Double, ByRef nST As Integer, Optional ByVal AngL2 As List(Of Double) = Nothing) As List(Of MOD_Anchors3D.Anchor3D)
            ' This function generates rock bolts between two items
            Dim ANCL As New List(Of MOD_Anchors3D.Anchor3D)
            ' Fallback angular step used only when no angle list is passed in.
            Dim Spacing2 As Double = PI / 10 '----------------------18 degrees, assumed to be a nominal setting
            '------------------------------------------------
            Dim AngL As New List(Of Double)
            If AngL2 Is Nothing = False Then
                AngL.AddRange(AngL2)
            Else
                ' With the π/10 step this gives π/2, 2π/5 and so on down to about 0, then 3π/5 up
                ' to about π, around eleven directions.
                For BT As Double = PI / 2 To 0 Step -Spacing2
                    AngL.Add(BT)
                Next
                For BT As Double = PI / 2 + Spacing2 To PI Step Spacing2
                    AngL.Add(BT)
                Next
            End If
            For Each item As Double In AngL
                Dim Vi As New MOD_RC_Slab.Node3D
                Dim p1 As Int32 = -1
                Dim p2 As Int32 = -1
                ' Casts a ray from each point's centre at the same angle, and both points must hit
                ' a section of the included types. The farthest hit is used, with its outward
                ' normal in Vi and its section's first outer stage in p1, or −1 when that section
                ' has none.
                Dim V1 As MOD_RC_Slab.Node3D = t1.LocateOutsideNodeAtDirectionalAngle(IncludedSectionTypes, item, Vi, p1)
                If V1 IsNot Nothing Then
                    Dim Vi2 As New MOD_RC_Slab.Node3D
                    Dim V2 As MOD_RC_Slab.Node3D = t2.LocateOutsideNodeAtDirectionalAngle(IncludedSectionTypes, item, Vi2, p2)
                    '-------------------------------------------------
                    If Vi2 IsNot Nothing And V2 IsNot Nothing Then
                        '----------------------------------generate intermediate supports
                        Dim Angle As Double = Math.Round(DEG(item), 3)
                        ' The stage found at the first point decides when the bolts become active.
                        ' iB1 is advanced once per bolt and used in the bolt names.
                        Dim newL As List(Of MOD_Anchors3D.Anchor3D) = GenerateRockBoltsBetweenNodesWithDirection(V1, V2, Vi, Vi2, Spacing, iB1, Lfree, Lfix, TBindx, p1, nST, Angle)
                        ANCL.AddRange(newL)
                    End If
                End If
            Next
            ' Every bolt records the segment tag, the first point's tag and the tunnel tag, so it
            ' can be traced back to its source.
            MOD_Anchors3D.Anchor3D.SetTunnelLineSegTagsToList(ANCL, TAG)
            MOD_Anchors3D.Anchor3D.SetTunnelCaclItemTagsToList(ANCL, t1.TAG)
            MOD_Anchors3D.Anchor3D.SetTunnelTagsToList(ANCL, TUNNTAG)
            Return ANCL
        End Function
        '----------------------------------------------------------------------
        Function GenerateRockBoltsBetweenNodesWithDirection(ByRef n1 As MOD_RC_Slab.Node3D, ByRef n2 As MOD_RC_Slab.Node3D, ByRef nV1 As MOD_RC_Slab.Node3D, ByRef nV2 As MOD_RC_Slab.Node3D, ByRef Spacing As Double, ByRef iST1 As Int32, ByRef Lfree As Double, ByRef Lfix As Double, ByRef TBindx As Int32, ByRef MyN As Int32, ByRef nST1 As Int32, ByRef angZdeg As Double) As List(Of MOD_Anchors3D.Anchor3D)
            Dim ANCL As New List(Of MOD_Anchors3D.Anchor3D)
            ' Returns an empty list when either end node is missing.
            If n1 Is Nothing Or n2 Is Nothing Then Return ANCL
            Dim L1 As Double = Node_Distance(n1, n2)
            '------------------------------------------------
            Dim nACT As Int32 = Max(MyN, 0)

            ' Bolts start half a spacing in and repeat every Spacing, stopping short of the last
            ' quarter spacing. For L1 = 10 and Spacing = 2 the stations are 1, 3, 5, 7 and 9,
            ' since 9 ≤ 9.5.
            For Lx As Double = Spacing / 2 To L1 - Spacing / 4 Step Spacing
                Dim PT1 As New MOD_RC_Slab.Node3D
                If Find_NodeBetweenNodes3D(n1, n2, Lx, PT1, True) Then
                    '--------------------------INVERSE PERIMETER LINE CONDITIONS
                    Dim ITM As New MOD_Anchors3D.Anchor3D With {.ConnectedAtStartType = 4}
                    ITM.Tag = Project3D.GetNextTunnelBoltTag
                    '------------------------------------------PLAN LENGTH
                    ITM.Xoff1 = Lx
                    iST1 += 1
                    ITM.ConnectedAtEndType = 0
                    ITM.Name = "B" & iST1 & ", " & Round(ITM.Xoff1, 3)
                    ITM.X_START = New NODE(False) With {.X = PT1.X, .Y = PT1.Y, .Z = PT1.Z}
                    ITM.TB_Index = TBindx
                    ITM.Lfix = Lfix
                    ITM.Lfree = Lfree
                    '-----------------------------------------generate the direction vector
                    Dim TR As Double = Lx / L1
                    ' Direction interpolated linearly between the two end normals as nV1·(1 − TR)
                    ' + nV2·TR. Halfway along it is their average, which is not re-normalised.
                    ITM.DIR = nV1 + ((nV2 * TR) - (nV1 * TR))
                    ' A direction with negative Z is reversed when the bolt angle has a
                    ' non-negative sine, so these bolts end with a Z component of zero or more.
                    If ITM.DIR.Z < 0 And Sin(Math.Round(RAD(angZdeg), 3)) >= 0 Then
                        ITM.DIR *= -1
                    End If
                    ITM.X_END = ITM.GetEndNodeFromDirectionVector(-1)
                    '-------------------------------------------------------generate the draw nodes
                    ITM.DrawNodes = New MOD_RC_Slab.Node3D(2) {}
                    ITM.DrawNodes(0) = New MOD_RC_Slab.Node3D(ITM.X_START.X, ITM.X_START.Y, ITM.X_START.Z)
                    ' The bolt's stage list is sized with nST1 before SetActive is called with
                    ' nACT and nST1.
                    ITM.AddStage(nST1)
                    ITM.SetActive(nACT, nST1)
                    '----------------------------------------------
                    ITM.angleZ = angZdeg
                    Dim PT As NODE = ITM.GetEndNodeFromDirectionVector(Lfree)
                    ITM.DrawNodes(1) = New MOD_RC_Slab.Node3D(PT.X, PT.Y, PT.Z)
                    ITM.DrawNodes(2) = New MOD_RC_Slab.Node3D(ITM.X_END.X, ITM.X_END.Y, ITM.X_END.Z)


                    '-------------------------------
                    ANCL.Add(ITM)
                End If
            Next
            Return ANCL
        End Function
        ''' <summary>
        ''' Each template bolt yields a row of bolts between t1 and t2 at the template angle plus
        ''' 180°. The row uses that bolt's spacing, free and fixed lengths and support index.
        ''' Section types come from IncludedSectionTypes.
        ''' </summary>
        Function GenerateRockBoltsBetweenTunnelItemsUsingTunnelTemplate(ByRef t1 As MOD_UtilityLines.ItemLinePoint, ByRef t2 As MOD_UtilityLines.ItemLinePoint, ByRef nSTART As Integer, ByVal IncludedSectionTypes As List(Of Integer), ByRef iB1 As Integer, ByRef TUNNTAG As String, ByVal TunTemplate As TunnelInstallTemplate, ByRef nST As Integer) As List(Of MOD_Anchors3D.Anchor3D)
            '------------------------------------------------------------------------------------------
            '-----------------generate bolts according to the predfined bolt template
            '------------------------------------------------------------------------------------------
            Dim anc As New List(Of MOD_Anchors3D.Anchor3D)
            For Each BOLT As MOD_SupportElement.SupportElement In TunTemplate.Bolts

                Dim Angle As Double = BOLT.Angle + 180
                Dim angleRAD As Double = RAD(Angle)
                Dim Vi As New MOD_RC_Slab.Node3D
                Dim p1 As Int32 = -1
                Dim p2 As Int32 = -1
                Dim V1 As MOD_RC_Slab.Node3D = t1.LocateOutsideNodeAtDirectionalAngle(IncludedSectionTypes, angleRAD, Vi, p1)
                If V1 IsNot Nothing Then
                    Dim Vi2 As New MOD_RC_Slab.Node3D
                    Dim V2 As MOD_RC_Slab.Node3D = t2.LocateOutsideNodeAtDirectionalAngle(IncludedSectionTypes, angleRAD, Vi2, p2)
                    '------------------------------------------------------------
                    If Vi2 IsNot Nothing And V2 IsNot Nothing Then
                        Dim newL As List(Of MOD_Anchors3D.Anchor3D) = GenerateRockBoltsBetweenNodesWithDirection(V1, V2, Vi, Vi2, BOLT.S, iB1, BOLT.Lfree, BOLT.Lfix, BOLT.MySupport.Index, p1, nST, Math.Round(DEG(angleRAD), 3))
                        '------------------------------------------bolt activation state
                        Dim LAST As Int32 = BOLT.MySupport.IsActive.GetUpperBound(0)
                        Dim LASTACT As Boolean = BOLT.MySupport.IsActive(LAST)
                        For I As Integer = 0 To BOLT.MySupport.IsActive.GetUpperBound(0)
                            Dim ACTX As Boolean = BOLT.MySupport.IsActive(I)
                            '----------------------------------------------------------apply to all bolts
                            Dim STG As Int32 = Min(nSTART + I, nST)
                            For J As Integer = 0 To newL.Count - 1
                                If ACTX = True Then
                                    newL(J).SetActive(STG, STG)
                                Else
                                    newL(J).SetInActive(STG, STG)
                                End If
                            Next
                        Next
                        '----------------------------------------------------------------------------------finish this one every thing
                        ' Fills the stages after the template, up to nST, with the last
                        ' template state.
                        For STG As Int32 = nSTART + LAST + 1 To nST
                            For J As Integer = 0 To newL.Count - 1
                                If LASTACT Then
                                    newL(J).SetActive(STG, STG)
                                Else
                                    newL(J).SetInActive(STG, STG)
                                End If
                            Next
                        Next
                        ANC.AddRange(newL)



                    End If
                End If
            Next
            ' Every bolt records the segment tag, the first point's tag and the tunnel tag.
            MOD_Anchors3D.Anchor3D.SetTunnelLineSegTagsToList(ANC, TAG)
            MOD_Anchors3D.Anchor3D.SetTunnelCaclItemTagsToList(ANC, t1.TAG)
            MOD_Anchors3D.Anchor3D.SetTunnelTagsToList(ANC, TUNNTAG)
            Return ANC
        End Function
        '------------------------------------------------------------------------------------

        Sub AddStage(ByRef nST As Integer)



            ' Only the bolts carry stage arrays that need resizing, so defining points and
            ' calculation points are not touched.
            For Each itm As MOD_Anchors3D.Anchor3D In Bolts
                itm.AddStage(nST)
            Next
        End Sub
        '---------------------------------------------------
        Sub DeleteStage(ByRef MyN As Integer)


            ' Removes stage MyN from every bolt's stage data.
            For Each itm As MOD_Anchors3D.Anchor3D In Bolts
                itm.DeleteStage(MyN)
            Next
        End Sub
        Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)

            ' Inserts a stage at MyN in every bolt, with nSTMAX passed on as the total stage
            ' count.
            For Each itm As MOD_Anchors3D.Anchor3D In Bolts
                itm.InsertStage(MyN, nSTMAX)
            Next
        End Sub
        ''' <summary>
        ''' Converts the bolts first, then the defining points, then the calculation points.
        ''' </summary>
        Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            For Each B As MOD_Anchors3D.Anchor3D In Bolts
                B.ModifyUnits(u, DoRound)
            Next
            '-----------------------
            For Each itm As ItemLinePoint In Items
                itm.ModifyUnits(u, DoRound)
            Next
            For Each itm As ItemLinePoint In CalcItems
                itm.ModifyUnits(u, DoRound)
            Next

        End Sub
    End Class
    '------------------------------------------------------------------------------------
    Class ItemLinePoint
        Public Name As String
        Public TAG As String '--------------is not exposed
        ''' <summary>
        ''' Working coordinates used for geometry, stations and sections. GLOB holds the separate
        ''' global coordinates filled by SetFromListOfLatLongNodes.
        ''' </summary>
        Public N1 As New sNodeCl '---------------- DEPENDS ON THE PROJECT INFO SETUIP THIS IS COORDINATES RELATIVE TO EXCAVATION
        Public GLOB As New sNodeCl '---------------- DEPENDS ON THE PROJECT INFO SETUIP THIS IS THE GLOBAL X,Y,Z COORDINATES
        Public SECTION_TAG As String
        ''' <summary>
        ''' Treated as a length: ModifyUnits scales it with the coordinates.
        ''' </summary>
        Public R As Double
        ''' <summary>
        ''' Scale factors passed to section positioning. SetFromTunnelSection sets SCLX as the mitre
        ''' scale at interior vertices.
        ''' </summary>
        Public SCLX As Double = 1
        Public SCLY As Double = 1
        ''' <summary>
        ''' Default direction is (1, 1), which is not a unit vector. SetFromTunnelSection and
        ''' RotateAndScaleToDirection overwrite it with unit values.
        ''' </summary>
        Public DIR As New sNodeCl With {.x = 1, .y = 1}
        Public Sections As New List(Of MOD_Tunnels.SectionForExtraction)
        '-----------------------------------------------
        '----------------------------------------------------STAGE PROPERTIES
        Public StageProperties As New List(Of ItemStageProperties)

        ''' <summary>
        ''' Tag of a wall perimeter this vertex follows. SetFromTunnelSection clears it when the
        ''' perimeter can no longer be found.
        ''' </summary>
        Public ConnectedWallPerimeterTag As String = ""
        Public Sub New(ByVal SetTag As Boolean)
            If SetTag Then
                TAG = UtilityNetworkTagManager.GetNextItemLinePointTag
            End If
        End Sub
        ''' <summary>
        ''' Copies scalars, coordinates, direction and stage properties into an existing point. The
        ''' target's Sections are left as they are.
        ''' </summary>
        Sub CopyTo(ByVal CopyTag As Boolean, ByRef v As MOD_UtilityLines.ItemLinePoint)
            If CopyTag Then
                v.TAG = TAG
            End If
            v.Name = Name
            v.N1 = N1.clone
            v.GLOB = GLOB.clone
            v.SECTION_TAG = SECTION_TAG
            v.R = R
            v.SCLX = SCLX
            v.SCLY = SCLY
            v.DIR = DIR.clone
            v.StageProperties = ItemStageProperties.CloneList(StageProperties)
            v.ConnectedWallPerimeterTag = ConnectedWallPerimeterTag
        End Sub
        '--------------------------------------------------
        Function Clone(ByVal CopyTag As Boolean) As ItemLinePoint
            ' Copies all fields, including each section through sec.Clone. The tag is copied only
            ' when CopyTag is True.
            Dim v As New ItemLinePoint(False)
            If CopyTag Then
                v.TAG = TAG
            End If
            v.Name = Name
            v.N1 = N1.clone
            v.GLOB = GLOB.clone
            v.SECTION_TAG = SECTION_TAG
            v.R = R
            v.SCLX = SCLX
            v.SCLY = SCLY
            v.DIR = DIR.clone
            v.ConnectedWallPerimeterTag = ConnectedWallPerimeterTag
            v.StageProperties = ItemStageProperties.CloneList(StageProperties)
            For Each sec As MOD_Tunnels.SectionForExtraction In Sections
                v.Sections.Add(sec.Clone)
            Next
            '-----------------------------
            Return (v)
        End Function
        Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "ItemLinePoint")
            ' Sections are written as "Section" elements, one per entry, with their position as
            ' the ID.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            '----------------------------------------
            w.WriteElementString("NAME", Name)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("SECTION_TAG", SECTION_TAG)
            w.WriteElementString("R", R)
            w.WriteElementString("SCLX", SCLX)
            w.WriteElementString("SCLY", SCLY)
            WriteNodeCLtoXML(w, "N1", N1)
            WriteNodeCLtoXML(w, "GLOB", GLOB)
            WriteNodeCLtoXML(w, "DIR", DIR)
            Dim counter As Int32 = -1
            For Each itm As MOD_Tunnels.SectionForExtraction In Sections
                counter += 1
                itm.WriteToXML(w, counter, "Section")
            Next
            w.WriteElementString("ConnectedWallPerimeterTag", ConnectedWallPerimeterTag)
            '--------------------------------------------
            ItemStageProperties.WriteXMLlist(w, StageProperties, "StageProperties")
            '--------------------------------------------
            w.WriteEndElement()
        End Sub
        '-------------------------------------------
        Sub ReadFromXML(ByRef xl As XmlNodeList)
            ' Sections are cleared before reading. Fields missing from the XML keep their current
            ' values.
            Sections.Clear()
            '------------------------------
            For Each node As XmlNode In xl
                Select Case node.LocalName
                    Case "NAME" : Name = node.InnerText.ToString()
                    Case "TAG" : TAG = node.InnerText.ToString
                    Case "SECTION_TAG" : SECTION_TAG = node.InnerText.ToString
                    Case "R" : R = node.InnerText
                    Case "SCLX" : SCLX = node.InnerText
                    Case "SCLY" : SCLY = node.InnerText
                    Case "N1" : ReadNodeCLFromXml(node.ChildNodes, N1)
                    Case "GLOB" : ReadNodeCLFromXml(node.ChildNodes, GLOB)
                    Case "DIR" : ReadNodeCLFromXml(node.ChildNodes, DIR)
                    Case "ConnectedWallPerimeterTag" : ConnectedWallPerimeterTag = node.InnerText
                    Case "Section"
                        Dim itm As New MOD_Tunnels.SectionForExtraction
                        itm.ReadXML(node.ChildNodes)
                        Sections.Add(itm)
                    Case "StageProperties"
                        ItemStageProperties.ReadXMLlist(node.ChildNodes, StageProperties)
                End Select
            Next
        End Sub
        '----------------------------------------
        Sub WriteNodeCLtoXML(ByRef w As XmlWriter, ByRef GEN_NAME As String, ByRef nv As sNodeCl)
            ' The ID attribute is the node's name when it has one, otherwise "PT". The reader
            ' ignores this attribute.
            w.WriteStartElement(GEN_NAME)
            Dim ID As String = "PT"
            If nv.name <> "" Then ID = nv.name
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("x", nv.x)
            w.WriteElementString("y", nv.y)
            w.WriteElementString("z", nv.z)
            '-----------------------------------------------
            w.WriteEndElement()
        End Sub
        Sub ReadNodeCLFromXml(ByRef xl As XmlNodeList, ByRef nv As sNodeCl)
            ' Coordinates are converted implicitly from text. A missing x, y or z element leaves
            ' that coordinate unchanged.
            For Each node As XmlNode In xl
                Select Case node.LocalName

                    Case "x" : nv.x = node.InnerText
                    Case "y" : nv.y = node.InnerText
                    Case "z" : nv.z = node.InnerText

                End Select
            Next

        End Sub
        ''' <summary>
        ''' Rebuilds Sections from the tunnel instance's regions. Each region's outer perimeter,
        ''' lining centre line (when it has points) and cut lines are positioned at N1 using DIR,
        ''' SCLX and SCLY. A Nothing list keeps every region. Otherwise regions whose Type is in the
        ''' list are skipped, and only this branch records LiningSectionIndex.
        ''' </summary>
        Sub SetSectionFromTunnelInstance(ByRef T As MOD_Tunnels.TunnelInstance, ByVal ExcludeTypeList As List(Of Int32))
            Sections.Clear()
            If ExcludeTypeList Is Nothing Then
                For Each reg As MOD_Tunnels.TunnelModelRegion In T.Models
                    Dim S As New MOD_Tunnels.SectionForExtraction
                    S.Type = reg.Type
                    S.MatIndex = reg.MatIndex
                    S.outer.PER.GenerateAndPosition(reg.outer, N1.y, DIR, N1, SCLX, SCLY)
                    If reg.CenterLine IsNot Nothing Then
                        If reg.CenterLine.pt.Count > 0 Then
                            S.LiningCenterLine = New MOD_Tunnels.PerimeterLine3D
                            S.LiningCenterLine.GenerateAndPosition(reg.CenterLine, N1.y, DIR, N1, SCLX, SCLY)
                        End If
                    End If
                    '-------------------------now run thru the perimeter
                    For Each CUTLINE As MOD_Tunnels.PerimeterLine In reg.Cuts
                        Dim PER As New MOD_Tunnels.ExtractionPerimeter
                        PER.PER.GenerateAndPosition(CUTLINE, N1.y, DIR, N1, SCLX, SCLY)
                        S.Cuts.Add(PER)
                    Next
                    Sections.Add(S)
                Next
            Else
                '-------------------------------------------------ignore certain region types
                For Each reg As MOD_Tunnels.TunnelModelRegion In T.Models
                    If Not ExcludeTypeList.Contains(reg.Type) Then
                        Dim S As New MOD_Tunnels.SectionForExtraction
                        S.Type = reg.Type
                        S.MatIndex = reg.MatIndex
                        S.outer.PER.GenerateAndPosition(reg.outer, N1.y, DIR, N1, SCLX, SCLY)
                        If reg.CenterLine IsNot Nothing Then
                            If reg.CenterLine.pt.Count > 0 Then
                                S.LiningCenterLine = New MOD_Tunnels.PerimeterLine3D
                                S.LiningCenterLine.GenerateAndPosition(reg.CenterLine, N1.y, DIR, N1, SCLX, SCLY)
                                S.LiningSectionIndex = reg.LiningSectionIndex
                            End If
                        End If
                        '-------------------------now run thru the perimeter
                        For Each CUTLINE As MOD_Tunnels.PerimeterLine In reg.Cuts
                            Dim PER As New MOD_Tunnels.ExtractionPerimeter
                            PER.PER.GenerateAndPosition(CUTLINE, N1.y, DIR, N1, SCLX, SCLY)
                            S.Cuts.Add(PER)
                        Next
                        Sections.Add(S)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Picks the section whose outer perimeter is longest and returns that stored perimeter
        ''' object itself, so changes to it affect the section. Returns Nothing when there are no
        ''' sections or every length is zero or less.
        ''' </summary>
        Function ReturnOuterCutSectionClone() As MOD_Tunnels.PerimeterLine3D
            Dim L As New List(Of Double)
            For Each section As MOD_Tunnels.SectionForExtraction In Sections
                L.Add(section.outer.PER.ReturnPerimeterLength(True))
            Next
            Dim iSec As Int32 = -1
            Dim LMAX As Double
            For I As Integer = 0 To L.Count - 1
                If L(I) > LMAX Then
                    iSec = I
                    LMAX = L(I)
                End If
            Next
            '------------------------
            If iSec >= 0 Then
                Return Sections(iSec).outer.PER
            Else
                Return Nothing
            End If
        End Function


        '-------------------------------------------------------------------
        Function IsActive(ByRef MyN As Integer) As Boolean
            '-------------check the ststage properties
            Dim bSPX As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState(StageProperties, MyN)
            ' With no governing stage property the point counts as active. Otherwise a
            ' StageActiveState above 0 means active.
            If bSPX Is Nothing Then
                Return True
            Else
                If bSPX.StageActiveState > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If
        End Function

        Function IsActive_lining(ByRef MyN As Integer) As Boolean

            '-------------check the ststage properties
            Dim bSPX As ItemStageProperties = ItemStageProperties.ReturnItemFromStageAndBeyondWithDefinedActiveState_lining(StageProperties, MyN)
            ' For the lining, the default with no governing property is inactive.
            If bSPX Is Nothing Then
                Return False
            Else
                If bSPX.StageActiveState_Lining > 0 Then
                    Return True
                Else
                    Return False
                End If

            End If
        End Function

        ''' <summary>
        ''' Maximum over the point's own stage properties and those of its sections. With no own
        ''' properties, only the sections count.
        ''' </summary>
        Function ReturnMaxNumberOfStages() As Integer
            Dim nMx As Integer = 0
            If StageProperties.Count = 0 Then
                nMx = MOD_Tunnels.SectionForExtraction.ReturnMaxNumberOfStages(Sections)
                Return nMx

            Else
                For Each itm As ItemStageProperties In StageProperties
                    nMx = Max(itm.MyN, nMx)
                Next
                '-----------------------------
                nMx = Max(nMx, MOD_Tunnels.SectionForExtraction.ReturnMaxNumberOfStages(Sections))
                Return nMx
            End If
        End Function
        '-------------------------------------------------------------------------------
        Sub SetSectionFromEmbankmentTemplate(ByRef T As MOD_EmbankmentTemplate.EmbankmentTemplate, ByRef H As Double)
            ' Replaces the sections with one closed trapezoid hanging below N1. With TOP_WIDTH =
            ' 10, H = 4 and slope H:V = 2:1, DT = 5 and DB = 5 + 8 = 13, giving (−13,−4), (−5,0),
            ' (5,0), (13,−4) and back to (−13,−4).
            Sections.Clear()
            Dim Perline As New MOD_Tunnels.PerimeterLine
            Dim DT As Double = T.TOP_WIDTH / 2
            Dim DB As Double = DT + H * T.SLOPE_LEFT_H / T.SLOPE_LEFT_V
            Perline.pt.Add(New Dpoint With {.X = -DB, .Y = -H})
            Perline.pt.Add(New Dpoint With {.X = -DT, .Y = 0})
            Perline.pt.Add(New Dpoint With {.X = DT, .Y = 0})
            Perline.pt.Add(New Dpoint With {.X = DB, .Y = -H})
            Perline.pt.Add(New Dpoint With {.X = -DB, .Y = -H})
            '-----------------------------the 3d version of the perimeter
            Dim PER3D As New MOD_Tunnels.PerimeterLine3D
            PER3D.GenerateAndPosition(Perline, N1.y, DIR, N1, SCLX, SCLY)
            Dim SEC1 As New MOD_Tunnels.SectionForExtraction
            '---------------------------------------------make the outer perimeter
            SEC1.outer.PER.GenerateAndPosition(Perline, N1.y, DIR, N1, SCLX, SCLY)
            Sections.Add(SEC1)
            '---------------------------------------------------------------------------------------
        End Sub
        ''' <summary>
        ''' Resizes every section about this point's N1.
        ''' </summary>
        Sub Resize(ByRef mx As Double, ByRef mz As Double)
            Dim NODE3 As New MOD_RC_Slab.Node3D With {.X = N1.x,
                                                       .Y = N1.y,
                                                       .Z = N1.z}
            For Each itmSection As MOD_Tunnels.SectionForExtraction In Sections
                itmSection.Resize(mx, mz, NODE3)
            Next
        End Sub
        ''' <summary>
        ''' Assigns staged excavation data to the sections. A single section follows the generic
        ''' sequence. With several sections, crown sections (type 3) and the other sections (types 0
        ''' and 1) are staged separately according to SEQUENCEMODE. nSTART is ByRef and can advance.
        ''' </summary>
        Sub SetStageSequence(ByRef nSTART As Integer, ByVal SEQUENCEMODE As Int32, ByRef UseInternalPress As Boolean, ByRef InternalPressure As Double, ByRef UseVolLoss As Boolean, ByRef VolLossPercent As Double, Optional TunInstallTemp As MOD_TunnelInstallTemplate.TunnelInstallTemplate = Nothing)
            If Sections.Count = 1 Then
                Dim STGINT As Int32 = 1
                If TunInstallTemp IsNot Nothing Then
                    ' A template's stage count replaces the default interval of 1 that is passed
                    ' to the section.
                    STGINT = TunInstallTemp.Nstages
                End If
                For I As Int32 = 0 To Sections.Count - 1
                    Sections(I).SetStageSequence(nSTART, SEQUENCEMODE, UseInternalPress, InternalPressure, UseVolLoss, VolLossPercent, STGINT, TunInstallTemp)
                Next
                If UseInternalPress Or UseVolLoss Then
                    ' The excavation-state property goes one stage before nSTART. It is added only
                    ' when internal pressure or volume loss is requested.
                    AddExcavationStage(nSTART - 1, UseInternalPress, InternalPressure, UseVolLoss, VolLossPercent)
                End If
            Else
                '---------------------------------------------------------have crown stage and excavation based stage or stages
                Dim ITM1 As New List(Of Integer)
                ITM1.Add(3) ''--------------------the crown type section for two stage excavation
                Dim CR As List(Of MOD_Tunnels.SectionForExtraction) = MOD_Tunnels.SectionForExtraction.ReturnListOfMatchingType(Sections, ITM1, True)
                ITM1.Clear()
                ITM1.Add(0)
                ITM1.Add(1)
                Dim OTHER As List(Of MOD_Tunnels.SectionForExtraction) = MOD_Tunnels.SectionForExtraction.ReturnListOfMatchingType(Sections, ITM1, True)
                '-----------------------------------------------------------first check the excavation levels
                Dim nSTPT As Int32 = nSTART
                Select Case SEQUENCEMODE
                    Case 0
                        For Each itm As MOD_Tunnels.SectionForExtraction In CR
                            ' Mode 0: each crown section is excavated at its own stage. Lining
                            ' activations are added one stage later for the other sections,
                            ' depending on their height.
                            itm.AddExcavationStage(nSTPT, itm.outer, False, False, 0, False, 0)
                            Dim maxcelev As Double = itm.Return_OuterRegionCentroidElevation
                            Dim MaxS As Double = itm.outer.FindMaxElevation
                            Dim MinS As Double = itm.outer.FindMinElevation
                            nSTPT += 1
                            '--------------------------------------------------------------------------------------------------------------
                            For Each itm2 As MOD_Tunnels.SectionForExtraction In OTHER
                                Dim celev2 As Double = itm2.Return_OuterRegionCentroidElevation
                                ' The lining is activated for sections whose centroid lies above
                                ' the crown's minimum plus 10% of its height. With MinS = 2 and
                                ' MaxS = 8 the threshold is 2.6. Sections that already have outer
                                ' stage properties are left alone.
                                If celev2 > MinS + 0.1 * (MaxS - MinS) Then
                                    '----------------------------------------------add a lining
                                    If itm2.outer.StageProperties.Count = 0 Then
                                        itm2.AddOuterLiningActivation(nSTPT, itm2.outer, False)
                                    End If
                                ElseIf Round(celev2, 2) = Round(MinS, 2) Then
                                    '----------------------------------------------add a lining
                                    If itm2.outer.StageProperties.Count = 0 Then
                                        ' A section whose centroid, rounded to two decimals,
                                        ' equals the crown's minimum gets its lining activated and
                                        ' then made inactive at the following stage.
                                        itm2.AddOuterLiningActivation(nSTPT, itm2.outer, False)
                                        itm2.AddOuterLiningInactive(nSTPT + 1, itm2.outer, False)
                                    End If
                                End If
                            Next
                            nSTPT += 1
                        Next
                        If CR.Count > 0 Then
                            ' nSTART advances by one when at least one crown section exists,
                            ' however many there are.
                            nSTART += 1
                        End If
                        '------------------------------------------------------add at least one stage
                    Case 1
                        Dim NS As Int32 = nSTART
                        If TunInstallTemp IsNot Nothing Then
                            ' Mode 1 pairs section iSec with template model iSec by position, so
                            ' the template needs at least as many models as there are sections.
                            For iSec As Int32 = 0 To Sections.Count - 1
                                Sections(iSec).AddStagesFromTunnelInstallTemplate(nSTART, TunInstallTemp, 1, TunInstallTemp.T.Models(iSec))
                            Next
                        End If
                        '----------------------------------needs to be defined from a tunnel start 0
                        nSTART = NS + 1
                End Select



            End If

        End Sub

        Sub AddExcavationStage(ByRef nSTART As Integer, ByVal OptAddInternalPressure As Boolean, ByVal InternalPressure As Double, ByRef UseVolLoss As Boolean, ByRef VolLoss As Double)
            ' Marks the point as excavated (StageActiveState 0) at stage nSTART. Internal pressure
            ' and volume loss are set only when requested.
            Dim NEW_SP As New ItemStageProperties
            NEW_SP.StageActiveState = 0
            NEW_SP.MyN = nSTART
            If OptAddInternalPressure Then
                NEW_SP.UseInternalPressure = True
                NEW_SP.InternalPressure = InternalPressure
            End If
            If UseVolLoss Then
                NEW_SP.UseVolumeLoss = True
                NEW_SP.VolumeLossPercent = VolLoss
            End If
            '------------------------------------
            StageProperties.Add(NEW_SP)
        End Sub
        Sub ProjectToDirectionAngle(ByVal AngleRAD As Double)
            ' Projects every section to the given direction about N1.
            For Each itm As MOD_Tunnels.SectionForExtraction In Sections
                '-------------------------------------------------------make it stupid for now
                itm.ProjectToDirectionAngle(AngleRAD, New MOD_RC_Slab.Node3D With {.X = N1.x, .Y = N1.y, .Z = N1.z})
            Next
        End Sub
        Function ReturnSectionDirectionRAD() As Double
            '----------------------------------------return it by the outer section

            For Each itmSec As MOD_Tunnels.SectionForExtraction In Sections
                ' Uses the outer perimeter angle of the first section that has points. Without any
                ' such section, it falls back to the angle of DIR.
                If itmSec.outer.PER.PT.Count > 0 Then
                    Return itmSec.outer.PER.ReturnAngleXY
                End If
            Next
            Return FindAnglefromX(DIR.x, DIR.y, 0, 0)
        End Function
        '----------------------------------------------------
        Sub RotateAndScaleToDirection(ByVal AngleRAD As Double, ByRef mSCALE As Double)
            ' DIR becomes the unit vector at AngleRAD. Sections are rotated and scaled about N1.
            Dim Node3 As New MOD_RC_Slab.Node3D With {.X = N1.x, .Y = N1.y, .Z = N1.z}
            DIR.x = Cos(AngleRAD)
            DIR.y = Sin(AngleRAD)
            For Each itm As MOD_Tunnels.SectionForExtraction In Sections
                '-------------------------------------------------------make it stupid for now
                itm.RotateAndScaleToDirection(AngleRAD, mSCALE, Node3)
            Next
        End Sub

        '-----------------------------------------------------------------------------------------------------
        Function LocateOutsideNodeAtDirectionalAngle(ByVal IncludeSectionTypes As List(Of Int32), ByRef AngleLocalRad As Double, ByRef NormalVector As MOD_RC_Slab.Node3D, ByRef ActivationStage As Integer) As MOD_RC_Slab.Node3D
            '------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------generates the outside node at the prescrided case as well as the normal direction for stress transfer
            '-------------------------------------------------------------------------------------
            Dim SecList As List(Of MOD_Tunnels.SectionForExtraction) = MOD_Tunnels.SectionForExtraction.ReturnListOfMatchingType(Sections, IncludeSectionTypes, True)
            '------------------------------------For now locate only the outers
            If SecList.Count = 0 Then Return Nothing
            Dim VX As New MOD_RC_Slab.Node3D
            Dim OG As New MOD_RC_Slab.Node3D(N1.x, N1.y, N1.z)
            Dim L As Double = 0
            Dim nVI As New List(Of MOD_RC_Slab.Node3D)
            Dim OK As Boolean = False
            ' Stays −1 unless the chosen section has an outer stage property.
            ActivationStage = -1
            For Each SECTION As MOD_Tunnels.SectionForExtraction In SecList
                Dim VNI As New MOD_RC_Slab.Node3D
                ' Among all hits, the one farthest from N1 wins, and its normal and activation
                ' stage are the ones returned.
                Dim V As MOD_RC_Slab.Node3D = SECTION.outer.PER.FindIntersectionTraditional(OG, AngleLocalRad, VNI)
                If V IsNot Nothing Then
                    Dim LX As Double = Node_Distance(OG, V)
                    If LX > L Then
                        L = LX
                        NormalVector = VNI.Clone
                        VX = V.Clone
                        OK = True
                        If SECTION.outer.StageProperties.Count > 0 Then
                            ActivationStage = SECTION.outer.StageProperties(0).MyN
                        End If

                    End If
                End If
            Next
            If OK Then
                Return VX
            Else
                Return Nothing
            End If
        End Function
        '-------------------------------------

        Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            ' Scales R and both coordinate sets by the length factor, then rounds them to u.rL
            ' decimals when DoRound is set. DIR and the scale factors are ratios, so they are not
            ' converted.
            R *= u.L
            N1.x *= u.L
            N1.y *= u.L
            N1.z *= u.L
            GLOB.x *= u.L
            GLOB.y *= u.L
            GLOB.z *= u.L
            If DoRound Then
                N1.x = Round(N1.x, u.rL)
                N1.y = Round(N1.y, u.rL)
                N1.z = Round(N1.z, u.rL)
                '-------------
                GLOB.x = Round(GLOB.x, u.rL)
                GLOB.y = Round(GLOB.y, u.rL)
                GLOB.z = Round(GLOB.z, u.rL)
            End If
            For Each SEC As MOD_Tunnels.SectionForExtraction In Sections
                SEC.ModifyUnits(u, DoRound)
            Next
        End Sub
    End Class
    '-----------------------------------------------------------------------------------------------------------------------------------------------------------
    Class UtilityIntersectionTemp
        ''' <summary>
        ''' ItemIndex is the index supplied by the caller of the intersection search. Itms holds one
        ''' entry per crossed segment; the search methods here add exactly one.
        ''' </summary>
        Public ItemIndex As Int32
        Public Itms As New List(Of UtilityItemSegInter)
        Public GeoSectionTag As String
        ''' <summary>
        ''' True when any entry has the given outer ItemIndex and contains a segment entry with the
        ''' given inner ItemIndex. A Nothing or empty list gives False.
        ''' </summary>
        Public Shared Function ContainsMatch(ByRef ItemIndexToMatch As Int32, ByRef IsegInterToMatch As Int32, ByRef L As List(Of UtilityIntersectionTemp)) As Boolean
            If L Is Nothing Then Return False
            If L.Count = 0 Then Return False
            For Each U As UtilityIntersectionTemp In L
                If U.ItemIndex = ItemIndexToMatch Then
                    '----------check in local items
                    For Each LCL As UtilityItemSegInter In U.Itms
                        If LCL.ItemIndex = IsegInterToMatch Then
                            Return True
                        End If
                    Next

                End If
            Next
            Return False
        End Function
    End Class
    Class UtilityItemSegInter
        ''' <summary>
        ''' ItemIndex is the segment's position within its network. N holds the crossing nodes, and
        ''' Itms holds, in the same order, the start vertex index of the span each node lies on.
        ''' </summary>
        Public ItemIndex As Int32
        Public N As New List(Of NODE)
        Public Itms As New List(Of Integer)
    End Class


End Module
