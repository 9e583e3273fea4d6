' Looks up wall segments, wall items, wale segments and perimeter points by tag or name, and keeps
' each point's node index (N1) and node tag (NodeTAG) in step with the NODES or NODES_VAR lists.
' The index-from-tag routines treat the tag as authoritative and rebuild N1; the tag-from-index
' routines do the reverse. A point's IsVAR flag chooses which node list it refers to. The class
' also hands out sequential indexes from its Counter fields, sets up and saves the linked
' DxLinkWrap project, and flags structures for damage analysis by their distance from wall
' tunnels.
Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep



        ''' <summary>
        ''' Rebuilds N1 from NodeTAG for both ends of every segment in the perimeter, exactly as
        ''' SetWallPerimeter3DInfoIndexes does.
        ''' </summary>
        Public Sub ResetWallPerimeterSegmentStartEndNodeIndexes(ByRef w As WallPerimeter)
            For Each SN As WallSegment In w.SEGS
                SetPerimeterPointInfoIndexFromTag(SN.StartPT)
                SetPerimeterPointInfoIndexFromTag(SN.EndPT)
            Next
        End Sub
        ''' <summary>
        ''' Removes wale segments that point at segment iSEG of perimeter iWP, and shifts the
        ''' WS_Index of that perimeter's later segments down by one, as if segment iSEG had been
        ''' taken out of the list. For example, with iSEG = 2, a wale at WS_Index 2 is deleted, one
        ''' at 3 becomes 2, and one at 1 is unchanged. Wales on other perimeters are not touched.
        ''' </summary>
        Public Sub DeleteWaleSegmentsAttachedToWallSegment(ByRef iWP As Integer, ByRef iSEG As Integer)

            ' The loop runs backwards so that RemoveAt does not shift an unvisited element into
            ' the slot just checked, which would make a forward loop skip it.
            For i As Integer = WaleSegments.Count - 1 To 0 Step -1
                If WaleSegments(i).WP_Index = iWP Then
                    If WaleSegments(i).WS_Index = iSEG Then
                        WaleSegments.RemoveAt(i)
                    ElseIf WaleSegments(i).WS_Index > iSEG Then
                        WaleSegments(i).WS_Index -= 1
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the first segment, in perimeter then segment order, whose Tag equals tag, and
        ''' sets iWP to its perimeter index. If nothing matches, iWP keeps the value the caller
        ''' passed in.
        ''' </summary>
        Public Function GetWallSegmentByTag(ByRef tag As String, Optional ByRef iWP As Integer = -1) As WallSegment
            If WallPerimeters.Count = 0 Then
                GetWallSegmentByTag = Nothing
            Else
                For iW = 0 To WallPerimeters.Count - 1
                    For iseg = 0 To WallPerimeters(iW).SEGS.Count - 1
                        If WallPerimeters(iW).SEGS(iseg).Tag = tag Then
                            iWP = iW
                            Return WallPerimeters(iW).SEGS(iseg)
                        End If
                    Next
                Next
                GetWallSegmentByTag = Nothing
            End If
        End Function
        ''' <summary>
        ''' Hands the lookup to the current model of the linked DeepEx project, so the result
        ''' reflects that model and not the WallPerimeters list.
        ''' </summary>
        Public Function GetSegmentDxByTag(ByVal tag As String) As MitaRen.WallSegmentDx
            Return Me.DxLinkWrap.internalProject.CurrentModel.FindSegmentByTag(tag)
        End Function

        ''' <summary>
        ''' Searches only the segment at WP(WPindex).SEGS(iSEG), comparing tags without regard to
        ''' case, and returns the first matching item. An empty list or a WPindex past the last
        ''' perimeter gives Nothing.
        ''' </summary>
        Public Function GetWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer, ByRef P3 As Project3D_Deep) As MitaRen.WallItemDx
            If WP.Count = 0 Then
                Return Nothing
            ElseIf WPindex > WP.Count - 1 Then
                Return Nothing
            Else
                Dim ItemList As New List(Of MitaRen.WallItemDx)
                ItemList = WP(WPindex).SEGS(iSEG).GetItemList(P3)
                If ItemList.Count > 0 Then
                    For i = 0 To ItemList.Count - 1
                        If valTAG.ToUpper = ItemList(i).Tag.ToUpper Then
                            Return ItemList(i)
                        End If
                    Next
                End If
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Compares tags without regard to case and returns the first matching item of the given
        ''' segment. On a match, iITEM gets its position in the item list; otherwise iITEM is left
        ''' as passed.
        ''' </summary>
        Public Function GetWallItemDXByTag(ByRef valTAG As String, ByRef WSEG As WallSegment, ByRef P3 As Project3D_Deep, Optional ByRef iITEM As Integer = -1) As MitaRen.WallItemDx
            If WSEG Is Nothing Then
                Return Nothing
            Else
                Dim ItemList As New List(Of MitaRen.WallItemDx)
                ItemList = WSEG.GetItemList(P3)
                If ItemList.Count > 0 Then
                    For i = 0 To ItemList.Count - 1
                        If valTAG.ToUpper = ItemList(i).Tag.ToUpper Then
                            iITEM = i
                            Return ItemList(i)
                        End If
                    Next
                End If
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Scans every item of every segment of every perimeter, comparing tags without regard to
        ''' case. On a hit it reports the perimeter and segment indexes. On a miss both are set to
        ''' -1, but if WP is empty they are left untouched.
        ''' </summary>
        Public Function FindWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer) As MitaRen.WallItemDx
            If WP.Count = 0 Then
                Return Nothing
            Else
                For iWP = 0 To WP.Count - 1
                    For iseg = 0 To WP(iWP).SEGS.Count - 1
                        Dim ItemList As New List(Of MitaRen.WallItemDx)
                        ItemList = WP(iWP).SEGS(iseg).GetItemList(Me)
                        If ItemList.Count > 0 Then
                            For i = 0 To ItemList.Count - 1
                                If valTAG.ToUpper = ItemList(i).Tag.ToUpper Then
                                    WPindex = iWP
                                    iSEG = iseg
                                    Return ItemList(i)
                                End If
                            Next
                        End If
                    Next
                Next
                WPindex = -1
                iSEG = -1
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Works the same way as FindWallItemDXByTag but compares the item Name, also without
        ''' regard to case, with the same -1 result on a miss.
        ''' </summary>
        Public Function FindWallItemDXByName(ByRef valNAME As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer) As MitaRen.WallItemDx
            If WP.Count = 0 Then
                Return Nothing
            Else
                For iWP = 0 To WP.Count - 1
                    For iseg = 0 To WP(iWP).SEGS.Count - 1
                        Dim ItemList As New List(Of MitaRen.WallItemDx)
                        ItemList = WP(iWP).SEGS(iseg).GetItemList(Me)
                        If ItemList.Count > 0 Then
                            For i = 0 To ItemList.Count - 1
                                If valNAME.ToUpper = ItemList(i).Name.ToUpper Then
                                    WPindex = iWP
                                    iSEG = iseg
                                    Return ItemList(i)
                                End If
                            Next
                        End If
                    Next
                Next
                WPindex = -1
                iSEG = -1
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the segment that holds an item with the given tag, matched without regard to
        ''' case, and sets WPindex to its perimeter. On a miss WPindex is not changed and the result
        ''' is Nothing.
        ''' </summary>
        Public Function GetWallSegmentWithWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer) As WallSegment
            If WP.Count > 0 Then
                For iWP = 0 To WP.Count - 1
                    If WP(iWP).SEGS.Count > 0 Then
                        For iseg = 0 To WP(iWP).SEGS.Count - 1

                            Dim ItemList As New List(Of MitaRen.WallItemDx)
                            ItemList = WP(iWP).SEGS(iseg).GetItemList(Me)
                            If ItemList.Count > 0 Then
                                For i = 0 To ItemList.Count - 1
                                    If valTAG.ToUpper = ItemList(i).Tag.ToUpper Then
                                        WPindex = iWP
                                        Return WP(iWP).SEGS(iseg)
                                    End If
                                Next
                            End If

                        Next
                    End If
                Next
            End If
            Return Nothing
        End Function
 

        ''' <summary>
        ''' Returns the counter's current value and then increments it. A counter at 5 returns 5 and
        ''' is left at 6, so each call hands out a new index. The footing, bearing plate and
        ''' geo-section counters below follow the same pattern.
        ''' </summary>
        Public Function GetNextAvailablePerimeterIndex() As Integer
            GetNextAvailablePerimeterIndex = CounterNextWallPerimeter : CounterNextWallPerimeter += 1
        End Function
        Public Function GetNextAvailableFootingIndex() As Integer
            GetNextAvailableFootingIndex = CounterNextFooting : CounterNextFooting += 1
        End Function
        Public Function GetNextAvailableBearingPlateIndex() As Integer
            GetNextAvailableBearingPlateIndex = CounterNextBearingPlate : CounterNextBearingPlate += 1
        End Function

        Public Function GetNextAvailableGeoSectionIndex() As Integer
            GetNextAvailableGeoSectionIndex = CounterNextGeoSection : CounterNextGeoSection += 1
        End Function
        ''' <summary>
        ''' Takes up one geo-section index: if the counter is at 3, this returns "GEOS_3" and leaves
        ''' the counter at 4.
        ''' </summary>
        Public Function GetNextGeoSectionTag() As String
            Dim sTAG As String = "GEOS_" & GetNextAvailableGeoSectionIndex()
            Return sTAG
        End Function

        ''' <summary>
        ''' Gives each boring with a non-positive DataBaseID a negative ID drawn from
        ''' CounterBoringDBID. With the counter at 0, the first such boring gets -1 and the next
        ''' gets -2. IDs that are already negative also count as non-positive, so they are
        ''' renumbered on every call. Index 0 of Borings is skipped.
        ''' </summary>
        Public Sub SetBoringCounters()
            For i = 1 To Borings.Count - 1
                If Borings(i).DataBaseID <= 0 Then
                    CounterBoringDBID += 1
                    Borings(i).DataBaseID = -CounterBoringDBID
                End If
            Next
        End Sub
        ''' <summary>
        ''' Sets any SPT index on a boring, or CPT index on a design section, that points past the
        ''' end of its record list back to -1. Only the upper bound is checked, and the borings loop
        ''' starts at index 1.
        ''' </summary>
        Public Sub ExamineSPTCPTrecordIndexes()
            Dim MaxINDEX As Integer = SPT_Records.Count - 1
            For iB = 1 To Borings.Count - 1
                If Borings(iB).SPTindex > MaxINDEX Then
                    Borings(iB).SPTindex = -1
                End If
            Next

            MaxINDEX = CPTlogs.Count - 1
            For Each dsec In DesignSections
                If dsec.CPTindex > MaxINDEX Then
                    dsec.CPTindex = -1
                End If

            Next
        End Sub

        ''' <summary>
        ''' Replaces the linked DeepEx project with an empty one and clears both update flags, so
        ''' later steps see that neither perimeters nor templates have been loaded yet.
        ''' </summary>
        Public Sub InitializeAsNew()
            DxLinkWrap.internalProject = New MitaRen.DeepExProject
            DxLinkWrap.wallPerimetersUpdated = False
            Me.DxLinkWrap.wallTemplatesUpdated = False
        End Sub
        ''' <summary>
        ''' Fills the linked project from this in-memory project, then from its wall templates.
        ''' </summary>
        Public Sub InitializeFromProject()
            DxLinkWrap.UpdateFromProject(Me)
            DxLinkWrap.updateWallTemplates(Me)
        End Sub
        ''' <summary>
        ''' Loading from the save file is tried first, and P3 is used only if that fails. Templates
        ''' are rebuilt from Me only when neither load set wallTemplatesUpdated. InitializeAsNew
        ''' runs first so that the flags start out False.
        ''' </summary>
        Public Sub InitializeFromFile(ByRef P3 As Project3D_Deep)
            InitializeAsNew()
            If Not DxLinkWrap.UpdateFromSaveFile() Then
                DxLinkWrap.UpdateFromProject(P3)
            End If
            If Not DxLinkWrap.wallTemplatesUpdated Then
                DxLinkWrap.updateWallTemplates(Me)
            End If
        End Sub

        ''' <summary>
        ''' Exports to XML only when saving beside projects is on and the wall perimeters have been
        ''' updated, returning the export result. Every other path falls off the end of the
        ''' function, which in Visual Basic returns the default False.
        ''' </summary>
        Public Function SaveNextToProject() As Boolean

            If fl_SaveBesideProjects Then
                If DxLinkWrap.wallPerimetersUpdated Then
                    If DxLinkWrap.ExportProjectToXML Then
                        Console.WriteLine("Project Saved")
                        Return True
                    Else
                        Console.WriteLine("Project save failed")
                        Return False
                    End If
                End If
            Else
                Console.WriteLine("External save disabled.")
            End If
        End Function
        ''' <summary>
        ''' Refreshes the point tags of every wall perimeter. With OptOnlyMissing set, only tags
        ''' that are empty or do not resolve to the point's N1 are rewritten.
        ''' </summary>
        Public Sub SetWallPerimeter3DInfoTags(ByVal OptOnlyMissing As Boolean)
            For Each w In WallPerimeters
                SetWallPerimeter3DPointInfoTags(w, OptOnlyMissing)
            Next
        End Sub
        ''' <summary>
        ''' In OptOnlyMissing mode, a point is left alone only when its tag is non-empty and already
        ''' resolves back to its N1. Otherwise the tag is rebuilt from N1, so in this direction the
        ''' index is the authority.
        ''' </summary>
        Public Sub SetWallPerimeter3DPointInfoTags(ByRef p As WallPerimeter, ByVal OptOnlyMissing As Boolean)
            If OptOnlyMissing Then
                For Each pt In p.SEGS
                    If pt.StartPT.NodeTAG = "" Then
                        SetPerimeterPointInfoTagFromIndex(pt.StartPT)
                    ElseIf Not PerimeterPointInfoTagMatchesIndex(pt.StartPT) Then
                        SetPerimeterPointInfoTagFromIndex(pt.StartPT)
                    End If


                    If pt.EndPT.NodeTAG = "" Then
                        SetPerimeterPointInfoTagFromIndex(pt.EndPT)
                    ElseIf Not PerimeterPointInfoTagMatchesIndex(pt.EndPT) Then
                        SetPerimeterPointInfoTagFromIndex(pt.EndPT)
                    End If
                Next
            Else
                For Each pt In p.SEGS
                    SetPerimeterPointInfoTagFromIndex(pt.StartPT)
                    SetPerimeterPointInfoTagFromIndex(pt.EndPT)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs the same tag refresh over the start and end points of every wale segment.
        ''' </summary>
        Public Sub SetWaleSegments3DPointInfoTags(ByVal OptOnlyMissing As Boolean)
            For Each s In WaleSegments
                SetWaleSegment3DPointInfoTags(s, OptOnlyMissing)
            Next
        End Sub
        Public Sub SetWaleSegment3DPointInfoTags(ByRef s As WaleSegment, ByVal OptOnlyMissing As Boolean)
            If OptOnlyMissing Then
                If s.StartPT.NodeTAG = "" Then
                    SetPerimeterPointInfoTagFromIndex(s.StartPT)
                ElseIf Not PerimeterPointInfoTagMatchesIndex(s.StartPT) Then
                    SetPerimeterPointInfoTagFromIndex(s.StartPT)
                End If

                If s.EndPT.NodeTAG = "" Then
                    SetPerimeterPointInfoTagFromIndex(s.EndPT)
                ElseIf Not PerimeterPointInfoTagMatchesIndex(s.EndPT) Then
                    SetPerimeterPointInfoTagFromIndex(s.EndPT)
                End If
            Else
                SetPerimeterPointInfoTagFromIndex(s.StartPT)
                SetPerimeterPointInfoTagFromIndex(s.EndPT)
            End If
        End Sub
        ''' <summary>
        ''' Runs the same tag refresh over every point of every Perimeters3D entry.
        ''' </summary>
        Public Sub SetPerimeter3DInfoTags(ByVal OptOnlyMissing As Boolean)
            For Each p In Perimeters3D
                SetPerimeter3DPointInfoTags(p, OptOnlyMissing)
            Next
        End Sub

        Public Sub SetPerimeter3DPointInfoTags(ByRef p As Perimeter3D, ByVal OptOnlyMissing As Boolean)
            If OptOnlyMissing Then
                For Each pt In p.PTS
                    If pt.NodeTAG = "" Then
                        SetPerimeterPointInfoTagFromIndex(pt)
                    ElseIf Not PerimeterPointInfoTagMatchesIndex(pt) Then
                        SetPerimeterPointInfoTagFromIndex(pt)
                    End If
                Next
            Else
                For Each pt In p.PTS
                    SetPerimeterPointInfoTagFromIndex(pt)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Writes NodeTAG from N1, using NODES_VAR when IsVAR is set and NODES otherwise. Every
        ''' tag-refresh routine in this class goes through this method.
        ''' </summary>
        Public Sub SetPerimeterPointInfoTagFromIndex(ByRef p As PerimeterPointInfo)
            If p.IsVAR Then
                p.NodeTAG = NODE_VAR.ReturnNodeTagFromIndex(NODES_VAR, p.N1)
            Else
                p.NodeTAG = NODE.ReturnNodeTagFromIndex(NODES, p.N1)
            End If
        End Sub
        ''' <summary>
        ''' Does the inverse of SetPerimeterPointInfoTagFromIndex: N1 is replaced by whatever index
        ''' the tag lookup returns. This is used after the node lists change order, so that the
        ''' indexes follow the tags.
        ''' </summary>
        Public Sub SetPerimeterPointInfoIndexFromTag(ByRef p As PerimeterPointInfo)


            If p.IsVAR Then
                p.N1 = NODE_VAR.ReturnNodeIndexFromTag(NODES_VAR, p.NodeTAG)
            Else
                p.N1 = NODE.ReturnNodeIndexFromTag(NODES, p.NodeTAG)
            End If
        End Sub
        Public Sub SetPerimeter3DPointInfoNodeIndexes(ByRef p As Perimeter3D)
            For Each pt In p.PTS
                SetPerimeterPointInfoIndexFromTag(pt)
            Next
        End Sub
        ''' <summary>
        ''' Resolves the tag to an index in the list chosen by IsVAR and reports whether it equals
        ''' the stored N1. This decides which tags the OptOnlyMissing routines rewrite.
        ''' </summary>
        Public Function PerimeterPointInfoTagMatchesIndex(ByRef p As PerimeterPointInfo) As Boolean
            Dim iNd As Integer
            If p.IsVAR Then
                iNd = NODE_VAR.ReturnNodeIndexFromTag(NODES_VAR, p.NodeTAG)
            Else
                iNd = NODE.ReturnNodeIndexFromTag(NODES, p.NodeTAG)
            End If
            If p.N1 <> iNd Then
                Return False
            Else
                Return True
            End If
        End Function
        ''' <summary>
        ''' Rebuilds node indexes from tags for plain perimeters, wall perimeters and wale segments,
        ''' in that order. Each group only reads the node lists, so none depends on another.
        ''' </summary>
        Public Sub SetPointInfoIndexesFromTags()
            SetPerimeter3DInfoIndexes()
            SetWallPerimeters3DInfoIndexes()
            SetWaleSegments3DInfoIndexes()
        End Sub
        Public Sub SetPerimeter3DInfoIndexes()
            For Each p In Perimeters3D
                SetPerimeter3DPointInfoNodeIndexes(p)
            Next
        End Sub
        ''' <summary>
        ''' Looks the node up by tag rather than by N1, and returns Nothing when the lookup gives a
        ''' negative index. The result's Name holds that node index. For a variable node, X and Y
        ''' are copied and Z takes the first element of the node's Z array.
        ''' </summary>
        Public Function ReturnNode3DfromPerimeterPointInfo(ByRef p As PerimeterPointInfo, Optional ByRef MyN As Integer = 0) As Node3D
            If p.IsVAR Then
                Dim iNd As Integer = NODE_VAR.ReturnNodeIndexFromTag(NODES_VAR, p.NodeTAG)
                If iNd < 0 Then
                    Return Nothing
                Else
                    Dim ND As New Node3D With {
                        .X = NODES_VAR(iNd).X,
                        .Y = NODES_VAR(iNd).Y
                    }
                    Dim IZZ As Integer = Math.Min(NODES_VAR(iNd).Z.GetUpperBound(0), MyN)
                    ND.Z = NODES_VAR(iNd).Z(0)
                    ND.Name = iNd
                    Return ND
                End If
            Else

                Dim iNd As Integer = NODE.ReturnNodeIndexFromTag(NODES, p.NodeTAG)
                If iNd < 0 Then
                    Return Nothing
                Else
                    Return New Node3D With {
                        .Name = iNd,
                        .X = NODES(iNd).X,
                        .Y = NODES(iNd).Y,
                        .Z = NODES(iNd).Z
                    }
                End If
            End If
        End Function

        ''' <summary>
        ''' Rebuilds N1 from the tag at both ends of every segment of every wall perimeter.
        ''' </summary>
        Public Sub SetWallPerimeters3DInfoIndexes()
            For Each w In WallPerimeters
                SetWallPerimeter3DInfoIndexes(w)
            Next
        End Sub

        Public Sub SetWallPerimeter3DInfoIndexes(ByRef w As WallPerimeter)
            For Each sN As WallSegment In w.SEGS
                SetPerimeterPointInfoIndexFromTag(sN.StartPT)
                SetPerimeterPointInfoIndexFromTag(sN.EndPT)
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds N1 from the tag at the start and end of every wale segment.
        ''' </summary>
        Public Sub SetWaleSegments3DInfoIndexes()
            For Each w In WaleSegments
                SetWaleSegment3DInfoIndexes(w)
            Next
        End Sub

        Public Sub SetWaleSegment3DInfoIndexes(ByRef w As WaleSegment)
            SetPerimeterPointInfoIndexFromTag(w.StartPT)
            SetPerimeterPointInfoIndexFromTag(w.EndPT)

        End Sub
        ''' <summary>
        ''' Works out the tag for the point's current N1 without changing the point, picking the
        ''' node list by IsVAR.
        ''' </summary>
        Public Function ReturnPointInfoTag(ByRef p As PerimeterPointInfo) As String
            If Not p.IsVAR Then
                Return NODE.ReturnNodeTagFromIndex(NODES, p.N1)
            Else
                Return NODE_VAR.ReturnNodeTagFromIndex(NODES_VAR, p.N1)
            End If
        End Function
        ''' <summary>
        ''' Works out the index for the point's current tag without changing N1, picking the node
        ''' list by IsVAR.
        ''' </summary>
        Public Function ReturnPointIndexFromTag(ByRef p As PerimeterPointInfo) As Integer
            If Not p.IsVAR Then
                Return NODE.ReturnNodeIndexFromTag(NODES, p.NodeTAG)
            Else
                Return NODE_VAR.ReturnNodeIndexFromTag(NODES_VAR, p.NodeTAG)
            End If
        End Function

        ''' <summary>
        ''' The match takes an Object, so the comparison with w.Tag is late-bound. The first
        ''' matching perimeter is returned, and Nothing if WallPerimeters itself is Nothing.
        ''' </summary>
        Public Function ReturnWallPerimeterByTag(ByRef TagToMatch As Object) As WallPerimeter
            If WallPerimeters Is Nothing Then
                Return Nothing
            End If
            For Each w In WallPerimeters
                If TagToMatch = w.Tag Then
                    Return w
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Works like ReturnWallPerimeterByTag but compares against each perimeter's Name.
        ''' </summary>
        Public Function ReturnWallPerimeterByName(ByRef NameToMatch As Object) As WallPerimeter
            If WallPerimeters Is Nothing Then
                Return Nothing
            End If
            For Each w In WallPerimeters
                If NameToMatch = w.Name Then
                    Return w
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns True as soon as any building or extruded structure has DamageAnalysisMode 3 or
        ''' higher, or any utility line has a damage profile tag or ExamineDisplacements equal to 1.
        ''' With none of these it returns False.
        ''' </summary>
        Public Function HasStructureForDamageAssesmentFEM3D() As Boolean
            Dim Bantype As Integer
            For Each B In Buildings
                Bantype = B.DamageAnalysisMode
                If Bantype >= 3 Then
                    Return True
                End If

            Next

            For Each X In ExtrudedStructures
                Bantype = X.DamageAnalysisMode
                If Bantype >= 3 Then
                    Return True
                End If
            Next

            For Each TX In UtilityLines
                If TX.DamageProfileTag <> "" Or TX.ExamineDisplacements = 1 Then
                    Return True
                End If
            Next

            Return False
        End Function
        ''' <summary>
        ''' Hands the building damage-cost counter to the profile type, which builds the tag.
        ''' </summary>
        Public Function SetNextTagBuildingDamageCostProfile() As String
            Return BuildingDamageCostProfile.SetNextTagBuildingDamageCostProfile(CounterNextBuildingDamageCostProfile)
        End Function
        ''' <summary>
        ''' Returns the first profile whose TAG equals the given tag exactly, or Nothing if none
        ''' does.
        ''' </summary>
        Public Function GetBuildingDamageCostProfileByTag(ByRef TagToMatch As String) As BuildingDamageCostProfile
            For Each D In BuildingDamageCostProfiles
                If D.TAG = TagToMatch Then
                    Return D
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Sets DamageAnalysisMode to AnalysisMode for each extruded structure within LSEARCH of
        ''' the wall tunnels and returns how many were set. Every mode is reset to 0 first, so
        ''' structures out of range end up at 0 rather than keeping an earlier setting.
        ''' </summary>
        Public Function SetExtrudedStructuresWithinSearchDistance(ByRef LSEARCH As Double, ByVal AnalysisMode As Integer) As Integer
            For Each S In ExtrudedStructures
                S.DamageAnalysisMode = 0
            Next
            Dim NSET As Integer = 0
            For Each S In ExtrudedStructures
                ' The structure's average location is tested first. Only if it is out of range is
                ' each wall foot checked, as a NODE built from the foot's x and y.
                If PointIsWithinDistanceFromWallTunnels(S.AveLocation, LSEARCH) Then
                    S.DamageAnalysisMode = AnalysisMode
                    NSET += 1
                Else
                    For Each WALL In S.Walls
                        Dim NOD As New NODE(False) With {.X = WALL.Foot.x, .Y = WALL.Foot.y}
                        If PointIsWithinDistanceFromWallTunnels(NOD, LSEARCH) Then
                            S.DamageAnalysisMode = AnalysisMode
                            NSET += 1
                            ' Leaving the wall loop at the first wall in range means each
                            ' structure is counted at most once in NSET.
                            GoTo EndTry
                        End If
                    Next
                End If
EndTry:
            Next
            Return NSET
        End Function
    End Class
End Module
