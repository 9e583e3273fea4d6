' Keeps wall perimeters and their wall segments persistent and aware of construction stages. A
' WallPerimeter owns a list SEGS of WallSegment objects and a per-stage Boolean array IsActive. It
' writes and reads itself as XML. It keeps IsActive and each segment's StageManager in step when
' stages are added, inserted or deleted. It also derives geometry (centroid, minimum X, elevation
' range) from segment end nodes looked up in a Project3D_Deep. A WallSegment holds geometry,
' arching, connection and FEM options, and ties itself by Tag to a MitaRen.WallSegmentDx held by
' the project, caching an XML string while that object is not yet available. The shared stage
' methods apply one call to each perimeter in a list, so all of them are resized with the same
' nSTMAX.
Imports Clipper2Lib
Imports GeoLib
Imports HelixVariables
Imports System.Reflection

Partial Module MOD_WallPerimeters
    Partial Public Class WallPerimeter


        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute. Numeric and Boolean fields go
        ''' through implicit string conversion, so Booleans are written as "True"/"False", which
        ''' CBool in ReadXML turns back. Segments are handed to WallSegment.WriteXMLlist under
        ''' "SEGS" and the stage flags to MOD_XML under "IsActive".
        ''' </summary>
        Public Overloads Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P3 As Project3D_Deep)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Tag", Tag)
            WallSegment.WriteXMLlist(wn, "SEGS", "segments", SEGS, P3)
            wn.WriteElementString("DS_Index", DS_Index)
            wn.WriteElementString("W_Index", W_Index)
            wn.WriteElementString("UserActive", UserActive)
            MOD_XML.WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            wn.WriteElementString("UsePerimeterOnly", UsePerimeterOnly)
            wn.WriteElementString("PER_Index", PER_Index)
            wn.WriteElementString("CounterNextSegmentIndex", CounterNextSegmentIndex)
            wn.WriteElementString("PerimeterTag", PerimeterTag)
            wn.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Dispatches on each child's LocalName, so element order does not matter, unknown elements
        ''' are skipped and absent ones leave the current field values untouched. CInt and CBool
        ''' throw on text they cannot convert, so one malformed number aborts the whole read.
        ''' </summary>
        Public Overloads Sub ReadXML(ByRef wn As System.Xml.XmlNodeList, ByRef P3 As Project3D_Deep)
            Dim nd2 As Xml.XmlNode
            Dim NM2 As String
            For Each nd2 In wn
                NM2 = nd2.LocalName
                Select Case NM2
                    Case "Name" : Name = nd2.InnerText
                    Case "Tag" : Tag = nd2.InnerText
                    Case "SEGS" : WallSegment.ReadXMLlist(nd2.ChildNodes, SEGS, P3)
                    Case "DS_Index" : DS_Index = CInt(nd2.InnerText)
                    Case "W_Index" : W_Index = CInt(nd2.InnerText)
                    Case "UserActive" : UserActive = CBool(nd2.InnerText)
                    Case "IsActive" : MOD_XML.ReadBooleanArrayFromXML(nd2, IsActive)
                    Case "UsePerimeterOnly" : UsePerimeterOnly = CBool(nd2.InnerText)
                    Case "PER_Index" : PER_Index = CInt(nd2.InnerText)
                    Case "PerimeterTag" : PerimeterTag = nd2.InnerText
                    Case "CounterNextSegmentIndex" : CounterNextSegmentIndex = CInt(nd2.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the list position of the first segment whose start and end nodes both fall in
        ''' the pair {n1, n2}, ignoring direction: with n1 = 3 and n2 = 7, a segment running from 7
        ''' to 3 matches. k is advanced before the test, so it equals the zero-based index of S; -1
        ''' means no match.
        ''' </summary>
        Public Function ReturnWallSegIndexMatchingNodes(ByRef n1 As Integer, ByRef n2 As Integer) As Integer
            Dim k As Integer = -1
            For Each S As WallSegment In SEGS
                k += 1
                If S.N1() = n1 Or S.N1() = n2 Then
                    If S.N2() = n1 Or S.N2() = n2 Then Return k
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Linear scan that returns the first perimeter whose Tag equals TAG_TO_MATCH; a Nothing
        ''' list, an empty list or no match all give Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef NN As List(Of WallPerimeter), ByRef TAG_TO_MATCH As String) As WallPerimeter
            If NN Is Nothing Then Return Nothing
            If NN.Count = 0 Then Return Nothing
            For I As Integer = 0 To NN.Count - 1
                If NN(I).Tag = TAG_TO_MATCH Then Return NN(I)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Passes the same nSTMAX to every perimeter, so each IsActive array ends with the same
        ''' upper bound.
        ''' </summary>
        Public Shared Sub AddStage(ByRef nSTMAX As Integer, ByRef L As List(Of WallPerimeter))
            For Each E As WallPerimeter In L
                E.AddStage(nSTMAX)
            Next
        End Sub

        Public Sub AddStage(ByRef nSTMAX As Integer)

            ' Always grows by one first, copying the last stage's flag, then pads or trims to
            ' nSTMAX. Example: with upper bound 2 and nSTMAX 5, new entry 3 copies entry 2, then
            ' entries 4 and 5 copy entry 3; with nSTMAX 2 the extra entry is trimmed again. The
            ' array needs at least one element, otherwise IsActive(MAXCURRENT) reads index -1.
            Dim MAXCURRENT As Integer = IsActive.GetUpperBound(0)
            ReDim Preserve IsActive(MAXCURRENT + 1)
            IsActive(MAXCURRENT + 1) = IsActive(MAXCURRENT)
            MAXCURRENT = IsActive.GetUpperBound(0)
            Dim I As Integer
            If nSTMAX > MAXCURRENT Then
                ReDim Preserve IsActive(nSTMAX)
                For I = MAXCURRENT + 1 To nSTMAX
                    IsActive(I) = IsActive(MAXCURRENT)
                Next
            ElseIf nSTMAX < MAXCURRENT Then
                ReDim Preserve IsActive(nSTMAX)
            End If
        End Sub

        ''' <summary>
        ''' Forwards the deletion of stage MyN to every perimeter in L.
        ''' </summary>
        Public Shared Sub Deletetage(ByRef MyN As Integer, ByRef L As List(Of WallPerimeter))
            For Each E As WallPerimeter In L
                E.DeleteStage(MyN)

            Next
        End Sub

        ''' <summary>
        ''' Forwards the insertion at MyN and the resize to nSTMAX to every perimeter in L.
        ''' </summary>
        Public Shared Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer, ByRef L As List(Of WallPerimeter))
            For Each E As WallPerimeter In L
                E.InsertStage(MyN, nSTMAX)
            Next
        End Sub


        Public Sub DeleteStage(ByRef MyN As Integer)
            ' Only an index inside the array is removed here, but the segments' stage managers
            ' below are told about the deletion in every case.
            If MyN <= IsActive.GetUpperBound(0) Then
                Array_RemoveItem(IsActive, MyN)
            End If
            For Each E As WallSegment In SEGS
                If E.StageManager IsNot Nothing Then E.StageManager.DeleteStage(MyN)
            Next
        End Sub


        Public Sub InsertStage(ByRef MyN As Integer, ByRef nSTMAX As Integer)
            Dim MAXCURRENT As Integer = IsActive.GetUpperBound(0)

            ' The state currently at MyN is passed to Array_InsertPoint at position MyN. When MyN
            ' is past the end, nothing is inserted here, and the padding below extends the array
            ' instead.
            If MyN <= MAXCURRENT Then
                Array_InsertPoint(IsActive, IsActive(MyN), MyN)
            End If

            MAXCURRENT = IsActive.GetUpperBound(0)

            Dim I As Integer
            ' Same pad-or-trim as AddStage: new trailing stages inherit the last flag and surplus
            ' ones are dropped.
            If nSTMAX > MAXCURRENT Then
                ReDim Preserve IsActive(nSTMAX)
                For I = MAXCURRENT + 1 To nSTMAX
                    IsActive(I) = IsActive(MAXCURRENT)
                Next
            ElseIf nSTMAX < MAXCURRENT Then
                ReDim Preserve IsActive(nSTMAX)
            End If


            ' Each segment's own stage list gets the same insertion point, so its stages stay
            ' aligned with IsActive.
            For Each E As WallSegment In SEGS
                If E.StageManager IsNot Nothing Then E.StageManager.InsertStage(MyN)
            Next

        End Sub


        ''' <summary>
        ''' Collects the start vertex of each segment, in SEGS order, from the project's node and
        ''' variable-node lists, and passes them to Region_Area_Centroid as one polygon. Only X and
        ''' Y of the returned NODE are set.
        ''' </summary>
        Public Function ReturnCenterNode(ByRef P3 As Project3D_Deep) As NODE
            Dim NODEDX As New List(Of NODE)
            For Each E As WallSegment In SEGS
                NODEDX.Add(E.GetStartVertexDX(P3.NODES, P3.NODES_VAR))
            Next
            Dim XC, YC As Double
            Region_Area_Centroid(NODEDX, XC, YC)
            Return New NODE(False) With {.X = XC, .Y = YC}
        End Function
        ''' <summary>
        ''' Uses the same start vertices as ReturnCenterNode; of the bounds filled by
        ''' NODE.FindMaxMinXY, only MinX is kept.
        ''' </summary>
        Public Function FindMinX(ByRef P3 As Project3D_Deep) As Double
            Dim NODEDX As New List(Of NODE)
            For Each E As WallSegment In SEGS
                NODEDX.Add(E.GetStartVertexDX(P3.NODES, P3.NODES_VAR))
            Next
            Dim MinX, MaxX, MinY, MaxY, mP, bP As Double
            NODE.FindMaxMinXY(NODEDX, MinX, MaxX, MinY, MaxY, mP, bP, True)
            Return MinX
        End Function


        ''' <summary>
        ''' Scans the Z of both end nodes of every segment and returns {min, max}. For end heights
        ''' of 2 and -5 the result is {-5, 2}. With no segments the seed values come back unchanged,
        ''' {1000000, -1000000}. Despite the variable names, the values are elevations (Z), not Y.
        ''' </summary>
        Public Function ReturnMinMaxElevations(ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim minY, maxY As Double
            minY = 1000000.0
            maxY = -minY
            For Each SEG In SEGS
                Dim y2 As Double = SEG.GetEndVertexNode3D(P3.NODES, P3.NODES_VAR).Z
                Dim y1 As Double = SEG.GetStartVertexNode3D(P3.NODES, P3.NODES_VAR).Z
                minY = Math.Min(Math.Min(y2, minY), y1)
                maxY = Math.Max(Math.Max(y2, maxY), y1)
            Next

            Return New List(Of Double) From {minY, maxY}
        End Function
        ''' <summary>
        ''' Also fills in blank names as a side effect. A perimeter at position 2 with an empty or
        ''' Nothing Name becomes "WP2", since VB compares Nothing as equal to "". The new name is
        ''' stored on the object before it is listed.
        ''' </summary>
        Public Shared Function ReturnNamesList(ByRef L As List(Of WallPerimeter)) As List(Of String)
            ReturnNamesList = New List(Of String)
            Dim K As Integer = -1
            For Each ELEM In L
                K += 1
                If ELEM.Name = "" Then ELEM.Name = "WP" & K
                ReturnNamesList.Add(ELEM.Name)
            Next
        End Function

    End Class

    Partial Public Class WallSegment
        Public Name As String
        Public Tag As String = " "
        Public StartPT As New PerimeterPointInfo
        Public EndPT As New PerimeterPointInfo

        Public L1 As Double 'DISTANCE DI TOE (DI PIU' BASSA QUOTA)
        Public L2 As Double

        Public ToeType As Integer
        Public UseCustomDS As Boolean
        Public DSindex As Integer
        Public WallIndex As Integer

        Public MyDetect As DetectionPath

        Public UseIndividualElements As Boolean

        Public Items As New MitaRen.WallSegmentDx
        ''' <summary>
        ''' Both endpoint accessors read the N1 field of their own PerimeterPointInfo, so N2 here is
        ''' EndPT.N1.
        ''' </summary>
        Public Function N1() As Integer
            Return StartPT.N1
        End Function

        Public Function N2() As Integer
            Return EndPT.N1
        End Function
        Public Function IsVar1() As Boolean
            Return StartPT.IsVAR
        End Function

        Public Function IsVar2() As Boolean
            Return EndPT.IsVAR
        End Function
        Public BracingLines As New List(Of BracingLine3D)

        ''' <summary>
        ''' Takes one of the ArchMode_ constants below; the default ignores arching.
        ''' </summary>
        Public ArchMode As Integer = ArchMode_Ignore 'Applicazione dell'effetto arco ARCHING
        Public Const ArchMode_Ignore As Integer = 0
        Public Const ArchMode_EAB_FlexibleCorners As Integer = 1
        Public Const ArchMode_EAB_RigidCorners As Integer = 2
        Public Const ArchMode_User_ReduceCorners As Integer = 3
        Public Const ArchMode_User_ReduceCenter As Integer = 4

        Public ConsiderArchOnStart As Boolean
        Public ConsiderArchOnEnd As Boolean
        Public ArchPercentAtCorner As Double = 50
        Public ArchPercentAtCenter As Double = 100
        Public ArchUser_aByH As Double = 0.35

        Public LinkedDSpassWorstLoad As Boolean = True
        Public DoNotLinkToDesignSection As Boolean

        Public WallSectionTag As String = ""
        Public WallSectionIndex As Integer = 0

        ' Modalita' con cui ho costruito il muro (la misura della linea obliqua tiene conto delle quote degli estremi o delle intersezioni )
        Public AllignWithNodes As Integer = Allign_Standard

        ''' <summary>
        ''' Allowed values of AllignWithNodes.
        ''' </summary>
        Public Const Allign_Standard As Integer = 0
        Public Const Allign_Center As Integer = 1
        Public Const Allign_Within As Integer = 2


        ''' <summary>
        ''' Per-stage activity of this segment. IsActive and the stage queries below read it, and
        ''' WallPerimeter inserts and deletes stages in it.
        ''' </summary>
        Public StageManager As New ItemActiveStateManager

        Public UseCustomElevationStart As Boolean
        Public StartElevation As Double
        Public EndElevation As Double
        Public OverrideInterface As Boolean = False
        Public UserInterface As Double = 0.5


        Public Const ConnectionFixity_AUTO As Integer = 0
        Public Const ConnectionFixity_FIXED As Integer = 1
        Public Const ConnectionFixity_FREE As Integer = 2
        Public Const ConnectionFixity_User As Integer = 3

        Public FEMConnectStart As New FEM3D_WallConnection
        Public FEMConnectEND As New FEM3D_WallConnection

        'PARTE 2
        Public SEGS As List(Of WallElement3D) = New List(Of WallElement3D)
        Public MyAreaLoads As List(Of WallAreaLoad3D) = New List(Of WallAreaLoad3D)
        Public Cuts As List(Of SectionForExtraction) = New List(Of SectionForExtraction)
        Public FEM_MODEL_APPROACH As Integer = FEM_MODEL_APPROACH_CONTINUOUS_PLATE
        Public Const FEM_MODEL_APPROACH_CONTINUOUS_PLATE As Integer = 0
        Public Const FEM_MODEL_APPROACH_INDIVIDUAL_ELEMENTS_LAGGING As Integer = 1
        Public IgnoreLagging As Boolean = False

        ''' <summary>
        ''' The tag set here is the key GetSegmentDx uses to find the matching MitaRen.WallSegmentDx
        ''' in the project, so it has to equal the tag stored there.
        ''' </summary>
        Public Sub New(ByVal segmentTag As String)
            Name = "New wall segment"
            Tag = segmentTag
        End Sub

        Public Function GetSegmentDx(ByRef P3 As Project3D_Deep) As MitaRen.WallSegmentDx
            Return P3.GetSegmentDxByTag(Tag)
        End Function

        Public Function GetItemList(ByRef P3 As Project3D_Deep) As List(Of MitaRen.WallItemDx)
            Dim seg As MitaRen.WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Return seg.GetItemList
            Else
                Return New List(Of MitaRen.WallItemDx)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when the project has no WallSegmentDx for this Tag, because the function
        ''' then ends without a Return.
        ''' </summary>
        Public Function GetSegmentDxAsXMLstring(ByRef P3 As Project3D_Deep) As String
            Dim seg As MitaRen.WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Return MitaRen.Utilities.XML.ExportToSingleLineXmlString(seg)
            End If
        End Function

        ''' <summary>
        ''' Holds saved XML that arrived before the project had a WallSegmentDx for this segment;
        ''' UpdateSegmentFromCachedString applies it later.
        ''' </summary>
        Private cachedSaveString As String

        ''' <summary>
        ''' Returns True only when the segment exists and the string parses. If the segment is
        ''' missing, the string is cached and False is returned. If parsing yields Nothing, False is
        ''' returned and nothing is cached.
        ''' </summary>
        Public Function UpdateSegmentDxFromXMLstring(savedString As String, OptKeepBraceLines As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            Dim seg As MitaRen.WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Dim seg2 As MitaRen.WallSegmentDx = MitaRen.Utilities.XML.ImportFromXMLString(Of MitaRen.WallSegmentDx)(savedString)
                If seg2 IsNot Nothing Then
                    seg.UpdatePropertiesFrom(seg2, True, False, OptKeepBraceLines)
                    Return True
                End If
            Else
                cachedSaveString = savedString
            End If
            Return False
        End Function

        ''' <summary>
        ''' Applies the cached XML to a segment supplied by the caller, and clears the cache only on
        ''' success, so a failed parse leaves the string for another attempt.
        ''' </summary>
        Public Function UpdateSegmentFromCachedString(seg As MitaRen.WallSegmentDx, OptKeepBraceLines As Boolean) As Boolean
            If String.IsNullOrEmpty(cachedSaveString) Then Return False
            Dim seg2 As MitaRen.WallSegmentDx = MitaRen.Utilities.XML.ImportFromXMLString(Of MitaRen.WallSegmentDx)(cachedSaveString)
            If seg2 IsNot Nothing Then
                seg.UpdatePropertiesFrom(seg2, True, False, OptKeepBraceLines)
                cachedSaveString = Nothing
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Discards any pending cached string without applying it.
        ''' </summary>
        Public Sub ResetCashedSaveString()
            cachedSaveString = Nothing
        End Sub

        Public Function GetSegmentItemListAsXMLstring(ByRef P3 As Project3D_Deep) As String
            Dim seg As MitaRen.WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Return MitaRen.Utilities.XML.ExportToSingleLineXmlString(seg.GetItemList)
            End If
        End Function

        Public Function ConnectionStartFixityType() As Integer
            Return FEMConnectStart.TYPE
        End Function

        Public Function ConnectionEndFixityType() As Integer
            Return FEMConnectEND.TYPE
        End Function

        Public Function GetActiveState(ByRef MyN As Integer) As Boolean
            Return IsActive(MyN)
        End Function
        ''' <summary>
        ''' Returns the first stage from 0 to nMAX that is active, or -1 if there is none.
        ''' </summary>
        Public Function GetFirstActiveStage(ByRef nMAX As Integer) As Integer
            For I As Integer = 0 To nMAX
                If GetActiveState(I) Then Return I
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Searches from the first active stage for the first inactive one. Example: states F, T,
        ''' T, F with nMAX 3 give first active stage 1 and return 3. A segment that is never active,
        ''' or stays active through nMAX, returns -1.
        ''' </summary>
        Public Function GetFirstDeactivatedStage(ByRef nMAX As Integer) As Integer
            Dim n0 As Integer = GetFirstActiveStage(nMAX)
            If n0 < 0 Then Return -1
            For I As Integer = n0 To nMAX
                If GetActiveState(I) = False Then Return I
            Next
            Return -1
        End Function

        Public Function IsActive(ByRef MyN As Integer) As Boolean
            Return StageManager.IsActive(MyN)
        End Function

        ''' <summary>
        ''' Builds a DIVS-separated text record in the implicit return variable. Each block is
        ''' appended only when MyVER reaches its threshold, so older formats stop early.
        ''' </summary>
        Public Function ToString(ByVal DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep) As String
            Dim I As Integer
            Dim n As Integer
            ToString += Name + DIVS
            ToString += L1 & DIVS & L2 & DIVS
            ToString += N1() & DIVS & N2() & DIVS & ToeType & vbCrLf
            If MyVER >= 11.004 Then ToString += UseCustomDS & DIVS & WallIndex & DIVS & DSindex & vbCrLf
            If MyVER >= 17.08 Then ToString += Tag & vbCrLf
            If MyVER >= 17.11 Then 'aggiungo le linee di intervento
                ' The count is written as Count - 1, so an empty list writes -1 and a parser must
                ' add one back.
                n = BracingLines.Count - 1
                ToString += n & vbCrLf
                If n >= 0 Then
                    For I = 0 To n
                        ToString += BracingLines(I).ToString(DIVS, MyVER)
                    Next
                End If
            End If
            ' This block is written before the WALLSEGDX block even though its threshold is
            ' higher, so a parser has to follow the write order, not the threshold order.
            If MyVER >= 19.07 Then 'aggiungo le proprieita per Auto-ARCH
                ToString += ArchMode & DIVS & ConsiderArchOnStart & DIVS & ArchPercentAtCenter & DIVS & ArchPercentAtCorner & DIVS & ArchUser_aByH & DIVS & ConsiderArchOnEnd & vbCrLf
            End If
            ' The marker lines frame the single-line XML of the linked WallSegmentDx; when none is
            ' found, the markers are written with nothing between them.
            If MyVER >= 17.17 Then
                ToString += "#WALLSEGDX" & vbCrLf
                ToString += GetSegmentDxAsXMLstring(P3)
                ToString += "#ENDWALLSEGDX" & vbCrLf
            End If

        End Function

    End Class

End Module
