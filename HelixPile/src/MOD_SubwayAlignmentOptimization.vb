'    —— Required namespaces ——
Imports System.Xml

''' <summary>
''' Holds the settings for one station-placement optimization run, saves them to XML and loads them
''' back, and hit-tests candidate stations against a point. SubwayPositionOptimization keeps the
''' weights, geometry limits, cost cap, search zone and three lists of StationPositionCandidate. Its
''' WriteToXML and ReadXML share element names, and each candidate list is handed to
''' StationPositionCandidate.WriteXMLlist and ReadXMLlist, which in turn delegate to the
''' StationTemplate list routines. SubwayOptimizeCalculator finds an alignment in a Project3D_Deep
''' by its tag and scores it with the weighted-cost routine, which branches on OptimizationType.
''' ReturnDetectedStationIndex updates the selection flags of candidate station templates under a
''' point and returns their index pairs.
''' </summary>
Module MOD_SubwayAlignmentOptimization

    '   ——  Class definitions —— 
    'Definition of search zone class: This is the project ares within which expansion search must take place; the default system is the project area imported from Excel project file
    'but a specific extension area can be specified for subway alignment expansion optimization 
    'Subway consists of alignment (x(t),y(t),z(t)) and corresponding plan, profiles, excavation and damage assessement
    Public Class SubwayPositionOptimization

        ''' <summary>
        ''' Tag used by OptimizeTunnelAlignment to look up the matching alignment in P3.SubwayLines
        ''' through SubwayAlignment.ReturnFromTag.
        ''' </summary>
        Public TAG_SUBWAY_ALIGNMENT As String
        ''' <summary>
        ''' Selects the branch taken in ReturnWeightedCost, whose Select Case tests the literal
        ''' values 0, 1 and 2 that the constants below name.
        ''' </summary>
        Public OptimizationType As Integer
        'This is used to evaluate the new subway alignment point in areas with current subway coverage (incl. project area system)
        'We must evaluate the expansion (networked improvement) in relation to the current subway coverage points, so the start network is evaluated as a baseline, and all other alternatives compared
        Public Const TYPE_COST_CONSTRUCTION As Integer = 0
        Public Const TYPE_SERVICE_LEVEL As Integer = 1
        Public Const TYPE_WEIGHTED_TARGET_SCORE As Integer = 2

        ''' <summary>
        ''' These weights have their defaults here and take part in the XML round trip and in Clone.
        ''' </summary>
        Public Factor_Construction_Cost As Double = 1.0
        Public Factor_Service_Level_Improvement As Double = 1.0
        Public Factor_LongTermOperational As Double = 1.0
        Public Factor_DamageCost As Double = 0.0

        ''' <summary>
        ''' Start, option and end candidates are saved under the list IDs Start, Stations and End,
        ''' and the file is written only when at least one of them has entries.
        ''' </summary>
        Public StartStations As New List(Of StationPositionCandidate)        'This should be identical to the existing system's stations but is critical, we need these stations to execute the networked analysis
        Public StationOptions As New List(Of StationPositionCandidate)
        Public EndStations As New List(Of StationPositionCandidate)
        Public SearchZone As New ProjectArea
        '   ——  Basic geometry/network limitations —— 
        Public MinDistanceBetweenStations As Double
        Public MaxDistanceBetweenStations As Double
        ''' <summary>
        ''' These defaults equal the values that SetDefault gives for any unit code other than 1.
        ''' </summary>
        Public StationLength As Double = 65
        Public StationWidth As Double = 21
        '   ——  Optimization limits ——
        Public LimitConstructionCost As Boolean
        Public MaxConstructionCost As Double
        ''' <summary>
        ''' Shared by all instances, so Clone, WriteToXML and ReadXML do not copy it.
        ''' </summary>
        Public Shared ShowStations As Boolean = False
        ''' <summary>
        ''' The clone gets every scalar setting but starts with fresh, empty station lists and a new
        ''' SearchZone from the field initializers. TAG_SUBWAY_ALIGNMENT must be set before cloning,
        ''' because calling Clone on Nothing throws.
        ''' </summary>
        Public Function Clone() As SubwayPositionOptimization
            Dim cloneOut As New SubwayPositionOptimization
            'Copying the search zone, simple
            cloneOut.TAG_SUBWAY_ALIGNMENT = TAG_SUBWAY_ALIGNMENT.Clone
            'Copy all parameters
            cloneOut.OptimizationType = OptimizationType
            cloneOut.Factor_Construction_Cost = Factor_Construction_Cost
            cloneOut.Factor_Service_Level_Improvement = Factor_Service_Level_Improvement
            cloneOut.Factor_LongTermOperational = Factor_LongTermOperational
            cloneOut.Factor_DamageCost = Factor_DamageCost
            cloneOut.MinDistanceBetweenStations = MinDistanceBetweenStations
            cloneOut.MaxDistanceBetweenStations = MaxDistanceBetweenStations
            cloneOut.StationLength = StationLength
            cloneOut.StationWidth = StationWidth
            cloneOut.LimitConstructionCost = LimitConstructionCost
            cloneOut.MaxConstructionCost = MaxConstructionCost
            'Do not clone the zones and the station options for now
            Return cloneOut
        End Function
        ''' <summary>
        ''' If all three station lists are empty, the method does nothing and leaves any file
        ''' already at that path in place.
        ''' </summary>
        Public Sub SaveXMLfileIfNeeded(ByVal MyFile1 As String)
            Dim Save1 As Boolean = False
            If StartStations.Count > 0 Then Save1 = True
            If EndStations.Count > 0 Then Save1 = True
            If StationOptions.Count > 0 Then Save1 = True
            If Save1 Then
                SaveXMLFile(MyFile1)
            End If
        End Sub
        ''' <summary>
        ''' The file holds the full settings plus every station list (WriteOnlyBasic is False) under
        ''' the root StationPositionOptimization, with the ID "Data". This is the root path that
        ''' GetFromXMLfile and GetFromXMLfileOnlyStations query.
        ''' </summary>
        Public Sub SaveXMLFile(ByVal myFile1 As String)

            'Delete the existing file before writing the new one
            Try
                ' A missing file or a failed delete is ignored here. The writer below then creates
                ' or overwrites the file itself.
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception

            End Try


            Dim w As XmlTextWriter = New XmlTextWriter(myFile1, System.Text.Encoding.UTF8)
            ' Passing True writes standalone="yes" into the XML declaration.
            w.WriteStartDocument(True)

            WriteToXML(w, "Data", False, "StationPositionOptimization")
            w.WriteEndDocument()
            w.Close()
        End Sub
        ''' <summary>
        ''' The extension is appended to the base name, so "Proj" becomes "Proj.DEEPSUB". Only the
        ''' station lists are loaded, and the current settings stay as they are.
        ''' </summary>
        Public Sub GetFromXMLBaseFileIfitExists(ByRef BaseFileName As String)
            Dim FileName1 As String = BaseFileName & "." & "DEEPSUB"
            If My.Computer.FileSystem.FileExists(FileName1) Then
                GetFromXMLfileOnlyStations(FileName1)
            End If
        End Sub
        ''' <summary>
        ''' Returns True only if a StationPositionOptimization root node was found and read.
        ''' Otherwise the function keeps its default of False. The IsCalculated flag is cleared
        ''' before reading.
        ''' </summary>
        Public Function GetFromXMLfile(ByRef FileToOpen As String) As Boolean
            IsCalculated = False
            Dim wn1 As XmlNodeList = MOD_XML.ReturnXmlNodeList(FileToOpen, "/StationPositionOptimization")
            For Each xn1 As XmlNode In wn1
                Select Case xn1.LocalName
                    Case "StationPositionOptimization"
                        ReadXML(xn1.ChildNodes)
                        GetFromXMLfile = True
                End Select
            Next
        End Function
        ''' <summary>
        ''' ReadXMLonlyStations does not clear the lists, so loaded candidates are appended. Calling
        ''' this twice on the same file doubles every list.
        ''' </summary>
        Public Function GetFromXMLfileOnlyStations(ByRef FileToOpen As String) As Boolean
            IsCalculated = False
            Dim wn1 As XmlNodeList = MOD_XML.ReturnXmlNodeList(FileToOpen, "/StationPositionOptimization")
            For Each xn1 As XmlNode In wn1
                Select Case xn1.LocalName
                    Case "StationPositionOptimization"
                        ReadXMLonlyStations(xn1.ChildNodes)
                        GetFromXMLfileOnlyStations = True
                End Select
            Next
        End Function
        ''' <summary>
        ''' Numbers and booleans pass through VB's implicit string conversion, which follows the
        ''' current culture. ReadXML parses them back the same way, so the file reads back reliably
        ''' only under matching culture settings. With WriteOnlyBasic set, the three candidate lists
        ''' are skipped, but the search zone is always written.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, ByVal WriteOnlyBasic As Boolean, Optional ByVal GENNAME As String = "StationPositionOptimization")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            'Writing the parameters
            w.WriteElementString("TAG_SUBWAY_ALIGNMENT", TAG_SUBWAY_ALIGNMENT)
            w.WriteElementString("OptimizationType", OptimizationType)
            w.WriteElementString("Factor_Construction_Cost", Factor_Construction_Cost)
            w.WriteElementString("Factor_Service_Level_Improvement", Factor_Service_Level_Improvement)
            w.WriteElementString("Factor_LongTermOperational", Factor_LongTermOperational)
            w.WriteElementString("Factor_DamageCost", Factor_DamageCost)
            w.WriteElementString("MinDistanceBetweenStations", MinDistanceBetweenStations)
            w.WriteElementString("MaxDistanceBetweenStations", MaxDistanceBetweenStations)
            w.WriteElementString("StationLength", StationLength)
            w.WriteElementString("StationWidth", StationWidth)
            w.WriteElementString("LimitConstructionCost", LimitConstructionCost)
            w.WriteElementString("MaxConstructionCost", MaxConstructionCost)
            'Write the start stations, end stations and other stations.
            If Not WriteOnlyBasic Then StationPositionCandidate.WriteXMLlist(w, StartStations, "Start", "StartStations")
            If Not WriteOnlyBasic Then StationPositionCandidate.WriteXMLlist(w, EndStations, "End", "EndStations")
            If Not WriteOnlyBasic Then StationPositionCandidate.WriteXMLlist(w, StationOptions, "Stations", "StationOptions")
            SearchZone.WriteToXML(w, "SearchZone", "Data")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Lists are cleared first, so the file replaces the candidates instead of adding to them.
        ''' Scalars whose elements are absent keep their current values. Element order does not
        ''' matter, and unknown names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            StationOptions.Clear()
            StartStations.Clear()
            EndStations.Clear()
            For Each xn1 As XmlNode In wn
                Select Case xn1.LocalName
                    Case "TAG_SUBWAY_ALIGNMENT" : TAG_SUBWAY_ALIGNMENT = xn1.InnerText
                    ' Each scalar is converted implicitly from its text, so a non-numeric value
                    ' throws an InvalidCastException while reading.
                    Case "OptimizationType" : OptimizationType = xn1.InnerText
                    Case "Factor_Construction_Cost" : Factor_Construction_Cost = xn1.InnerText
                    Case "Factor_Service_Level_Improvement" : Factor_Service_Level_Improvement = xn1.InnerText
                    Case "Factor_LongTermOperational" : Factor_LongTermOperational = xn1.InnerText
                    Case "Factor_DamageCost" : Factor_DamageCost = xn1.InnerText
                    Case "StartStations" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, StartStations)
                    Case "EndStations" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, EndStations)
                    Case "StationOptions" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, StationOptions)
                    Case "SearchZone" : SearchZone.ReadXML(xn1.ChildNodes)
                    Case "MinDistanceBetweenStations" : MinDistanceBetweenStations = xn1.InnerText
                    Case "MaxDistanceBetweenStations" : MaxDistanceBetweenStations = xn1.InnerText
                    Case "StationLength" : StationLength = xn1.InnerText
                    Case "StationWidth" : StationWidth = xn1.InnerText
                    Case "LimitConstructionCost" : LimitConstructionCost = xn1.InnerText
                    Case "MaxConstructionCost" : MaxConstructionCost = xn1.InnerText

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Reads only the three candidate lists and appends them to the existing entries. Every
        ''' other element, including the settings and the search zone, is skipped.
        ''' </summary>
        Public Sub ReadXMLonlyStations(ByRef wn As XmlNodeList)

            For Each xn1 As XmlNode In wn
                Select Case xn1.LocalName
                    Case "StartStations" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, StartStations)
                    Case "EndStations" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, EndStations)
                    Case "StationOptions" : StationPositionCandidate.ReadXMLlist(xn1.ChildNodes, StationOptions)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' MyU = 1 selects 220 by 70, and any other value, including 0, selects 65 by 21.
        ''' </summary>
        Public Sub SetDefault(ByRef MyU As Integer)
            If MyU = 1 Then
                StationLength = 220
                StationWidth = 70
            Else
                StationLength = 65
                StationWidth = 21
            End If
        End Sub
    End Class
    ''' <summary>
    ''' One candidate placement: its station templates in ST, the PT_IN and PT_OUT point lists, and
    ''' a nested list of road reference integers.
    ''' </summary>
    Public Class StationPositionCandidate
        Public ST As New List(Of MOD_SubwayAlignment.StationTemplate)
        Public PT_IN As New List(Of Node3D)
        Public PT_OUT As New List(Of Node3D)
        Public RoadRef As New List(Of List(Of Integer))

        ''' <summary>
        ''' Children are written in the order PT_IN, PT_OUT, Stations, StationRoadRefList. ReadXML
        ''' matches them by name, so their order in the file does not matter.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "StationPositionCandidate")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            'Writing the parameters
            WriteNode3DListToXML(w, PT_IN, "PT_IN", "PT_IN")
            WriteNode3DListToXML(w, PT_OUT, "PT_OUT", "PT_OUT")
            MOD_SubwayAlignment.StationTemplate.WriteXMLlist(w, ST, "Stations")
            MOD_SubwayAlignment.StationTemplate.WriteXmlRoadref(w, RoadRef, "StationRoadRefList")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Adds to the existing lists without clearing them, so it is meant for a freshly
        ''' constructed candidate, as ReadXMLlist uses it.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn1 As XmlNode In wn
                Select Case xn1.LocalName
                    Case "PT_IN" : ReadNode3DListFromXML(xn1, PT_IN)
                    Case "PT_OUT" : ReadNode3DListFromXML(xn1, PT_OUT)
                    Case "Stations" : MOD_SubwayAlignment.StationTemplate.ReadXMLlist(xn1.ChildNodes, ST)
                    Case "StationRoadRefList" : MOD_SubwayAlignment.StationTemplate.ReadXMLlistRoadRef(xn1.ChildNodes, RoadRef)
                End Select
            Next
        End Sub
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Add1 starts at -1 and is incremented before each write, so IDs run 0, 1, 2 in list
        ''' order. The Integer is converted to the String parameter ID. The child element name must
        ''' stay StationPositionCandidate for ReadXMLlist to pick the entries up.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of StationPositionCandidate), ByRef ID As String, Optional ByRef GENNAME As String = "StationPositionCandidateList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim Add1 As Integer = -1
            For Each Q In L
                Add1 += 1
                Q.WriteToXML(w, Add1, "StationPositionCandidate")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Each StationPositionCandidate child becomes a new entry appended to L, and any other
        ''' child is skipped. The caller decides whether L is cleared first.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of StationPositionCandidate))
            For Each xn1 As XmlNode In wn
                Select Case xn1.LocalName
                    Case "StationPositionCandidate"
                        Dim C As New StationPositionCandidate
                        C.ReadXML(xn1.ChildNodes)
                        L.Add(C)
                End Select
            Next
        End Sub
    End Class
    Public Class SubwayOptimizeCalculator

        '   —— Weighted cost calculate ——
        'The weighted cost is calculated from all lines in Existing tunnel list
        Public Shared Sub OptimizeTunnelAlignment(ByRef P3 As Project3D_Deep, ByRef TAG_SUBWAY_ALIGNMENT As String)

            Dim MySubwayAlignment As SubwayAlignment = SubwayAlignment.ReturnFromTag(P3.SubwayLines, TAG_SUBWAY_ALIGNMENT)
            If MySubwayAlignment Is Nothing Then GoTo CONTINUE1

            'Calculate cost based on tunnel alignment and station location
            ReturnWeightedCost(P3.SubwayOptimizer, MySubwayAlignment, P3)
            'Calculate the cross sections
            MySubwayAlignment.Clone(True)
            'Calculate steering results
            MySubwayAlignment.Clone(True)

CONTINUE1:
        End Sub

        'This routine will return the cost of the newly proposed tunnel
        'with the existing tunnel map
        Public Shared Function ReturnWeightedCost(ByRef o As SubwayPositionOptimization, ByRef u As MOD_SubwayAlignment.SubwayAlignment, ByRef P3 As Project3D_Deep,
                                                  Optional OptRegenMapRoutes As Boolean = True, Optional ByVal OptRegenStationTransportPoints As Boolean = True) As Double

            Dim TravelTimeCost As Double = 0
            Dim WeightedCost As Double
            Dim WeightedTimeCosts As Double

            '---------------------------
            'Calculate the overall costs of each single construction
            Select Case o.OptimizationType
                Case 0
                    ' Side effect on the shared project: an AnalysisType of 0 is promoted to 1.
                    ' Other values are left as they are.
                    If P3.TunnelCostOptions.AnalysisType = 0 Then P3.TunnelCostOptions.AnalysisType = 1
                    TravelTimeCost = 0
                    'The change in time is calculated as the difference
                    WeightedCost = -TravelTimeCost
                Case 1
                    WeightedCost = 0

                Case 2
                    'Summarize all contributing tunnels

                    'Loop to find all contributing tunnels
                    '====================================================
                    Dim MyNet As New List(Of SubwayAlignment)

                    MyNet.Add(u)

                    'Add the existing tunnels as contributing construction
                    For Each TestTunnel In P3.SubwayLines
                        If TestTunnel.IsExisting Then
                            MyNet.Add(TestTunnel)
                        End If
                    Next

                    '====================================================
                    If P3.TunnelCostOptions.AnalysisType = 0 Then P3.TunnelCostOptions.AnalysisType = 1

                    WeightedCost = WeightedTimeCosts
                    GoTo EndFunctionCostDirectRun

            End Select
EndFunctionCostDirectRun:
            ReturnWeightedCost = WeightedCost
        End Function
        ''' <summary>
        ''' Returns Nothing when there are no station options, and an empty list when there are
        ''' options but no hits, so callers can tell these cases apart. Each hit adds a pair (option
        ''' index, template index). For example, a hit on the third template of option 1 gives
        ''' Index1 = 1 and Index2 = 2. ChangeHasOccured is only ever set to True, never reset, so
        ''' the caller must initialise it.
        ''' </summary>
        Public Shared Function ReturnDetectedStationIndex(ByRef MyX As Integer, ByRef MyY As Integer, ByRef o As MOD_SubwayAlignmentOptimization.SubwayPositionOptimization,
                                                          ByRef ChangeHasOccured As Boolean,
                                                          ByRef OptLimitTo1stSelected As Boolean, ByRef UseLimitView As Boolean, ByRef LVIEW As List(Of Integer)) As List(Of MOD_PairItemSelection.PairItemSelection)
            If o.StationOptions Is Nothing Then Return Nothing
            If o.StationOptions.Count = 0 Then Return Nothing
            Dim OUT1 As New List(Of MOD_PairItemSelection.PairItemSelection)
            ' With UseLimitView set, only the option indices listed in LVIEW are tested. An index
            ' outside StationOptions throws instead of being skipped.
            If UseLimitView Then
                'Loop all integers in the limit view list

                For Each k In LVIEW
                    If o.StationOptions(k).ST.Count > 0 Then

                        For i = 0 To CInt(o.StationOptions(k).ST.Count() - 1)
                            ' A hit selects the template, and a miss deselects it.
                            ' ChangeHasOccured is raised only when a flag actually flips.
                            If o.StationOptions(k).ST(i).MyDetect.IsDetected(MyX, MyY) Then
                                'place all data line stations
                                'NOTEKEEP 20220322: Development of the detection system for more than one alignment occuring within the text 
                                If Not o.StationOptions(k).ST(i).MyDetect.IsSelected Then ChangeHasOccured = True
                                o.StationOptions(k).ST(i).MyDetect.IsSelected = True
                                OUT1.Add(New MOD_PairItemSelection.PairItemSelection With {.Index1 = k, .Index2 = i})
                                ' An early return on the first hit leaves the selection flags of
                                ' templates not yet visited unchanged, so they can remain selected
                                ' from an earlier call.
                                If OptLimitTo1stSelected Then
                                    Return OUT1
                                End If
                            Else
                                If o.StationOptions(k).ST(i).MyDetect.IsSelected Then ChangeHasOccured = True
                                o.StationOptions(k).ST(i).MyDetect.IsSelected = False
                            End If
                        Next
                    End If
                Next
            Else
            'operate the search unit

            For L = 0 To CInt(o.StationOptions.Count() - 1)
                If o.StationOptions(L).ST.Count > 0 Then

                    For i = 0 To CInt(o.StationOptions(L).ST.Count() - 1)
                        If o.StationOptions(L).ST(i).MyDetect.IsDetected(MyX, MyY) Then
                            'place all data line stations
                            'NOTEKEEP 20220322: Development of the detection system for more than one alignment occuring within the text 
                            If Not o.StationOptions(L).ST(i).MyDetect.IsSelected Then ChangeHasOccured = True
                            o.StationOptions(L).ST(i).MyDetect.IsSelected = True
                            OUT1.Add(New MOD_PairItemSelection.PairItemSelection With {.Index1 = L, .Index2 = i})
                            ' The first hit in index order wins. For example, if options 0 and 2
                            ' both contain the point, only option 0's pair is returned.
                            If OptLimitTo1stSelected Then
                                Return OUT1
                            End If
                        Else
                            If o.StationOptions(L).ST(i).MyDetect.IsSelected Then ChangeHasOccured = True
                            o.StationOptions(L).ST(i).MyDetect.IsSelected = False
                        End If
                    Next
                End If
            Next
            End If
            Return OUT1
        End Function

    End Class
End Module
