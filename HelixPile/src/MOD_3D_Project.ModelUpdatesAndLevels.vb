' Copies this project's 3D items into the model held by DxLinkWrap.internalProject: nodes, wall
' perimeters and segments, surfaces, bearing plate types, supports and wales, footings and
' buildings. Most update methods reset one collection in that model and then re-export it through
' DeepExToHololensConverter, and UpdateAllInModel runs them in a fixed order with nodes first. The
' remaining methods work on the project's own lists: they find wall items by tag, shift
' design-section indexes after a deletion, name wales and struts after the level they sit at, and
' switch struts, wales and anchors at one elevation on or off for a stage. Examine3D_Items prunes
' perimeters and surfaces flagged by examination and keeps the index arrays passed in by the
' caller in step with those deletions.
Imports HelixPile.MOD_3D_Project_Interface
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports DeepEx2.AutoSpace
Imports DeepEx2.Bem2dTools
Imports Newtonsoft.Json
Imports HelixPile.MOD_AutomaticDesignData
Imports DeepEx2
Imports System.Drawing.Drawing2D
Imports Clipper2Lib
Imports DxLib.Utils
Imports DxLib.Operations
Imports MitaRen

Imports DeepEx2.StochasticTypes
Imports HelixPile.MOD_WallSections
Imports MathNet.Numerics.LinearAlgebra.Double
Imports DeepEx2.Settings
Imports HelixPile.MOD_WallPerimeters
Imports DeepEx2.GeoBem.DirectProblemSolve
Imports DeepEx2.GeoBem
Imports DeepEx2.GeoBem.DirectProblemBEM
Imports HelixPile.ModMaterials
Imports DeepEx2.FEM
Imports System.Linq
Imports HelixPile.ModProjectTransitions

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep


#Region "LevelManagement"

#Region "stageManagement"

#End Region

#End Region
#Region "declarations"


        ''' <summary>
        ''' Runs the model updates in sequence: nodes, then wall perimeters, then surfaces (skipped
        ''' when UpdateSurfaceB is False), bearing plate types, supports with wales, footings, and
        ''' finally the draw nodes of struts, anchors and walers are reset.
        ''' </summary>
        Public Function UpdateAllInModel(Optional UpdateSurfaceB As Boolean = True)

            UpdateNodesInModel()
            UpdateWallPerimetersInModel()
            If UpdateSurfaceB Then UpdateSurfacesInModel()
            UpdateBearingPlateTypesInModel()
            UpdateSupportsInModel()
            UpdateFootingsInModel()
            ResetStrutAnchorWalerDrawNodes()
        End Function
        Public Function UpdateNodesInModel() As Boolean

            ' Nodes in the global project database are reset before they are exported from this
            ' project again, so each call rebuilds the node set instead of adding to it.
            DxLinkWrap.internalProject.GlobalProjectDB.ResetNodes()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportNodesToProject(DxLinkWrap.internalProject, Me)
        End Function

        Public Function UpdateWallSectionsInModel() As Boolean
            ' Wall templates are pushed before beam sections.
            Call DxLinkWrap.updateWallTemplates(Me)
            Call DxLinkWrap.UpdateBeamSections(Me)

        End Function
        Public Function UpdateBuildingsInModel() As Boolean
            ' Buildings follow the same pattern as the other collections: the current model's
            ' buildings are reset, then exported again from this project.
            DxLinkWrap.internalProject.CurrentModel().ResetBuildings()

            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportBuildingsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)

        End Function
        Public Function ClearWallPerimetersInModel() As Boolean

            ' Clearing perimeters also resets the global nodes, so nodes must be exported again
            ' before anything that refers to them is rebuilt.
            DxLinkWrap.internalProject.GlobalProjectDB.ResetNodes()
            DxLinkWrap.internalProject.CurrentModel().ResetWallPerimeters()

        End Function
        ''' <summary>
        ''' Perimeters are matched to the model by Tag. A perimeter the model lacks is created with
        ''' the same Tag and Name and added. The segments of each perimeter are converted first, and
        ''' their own tags are then handed to RemoveSegmentsByList before each converted segment
        ''' goes through UpdateSegment. Segments held by the model perimeter whose tags are not in
        ''' the converted list are not named in that removal list.
        ''' </summary>
        Public Function UpdateWallPerimetersInModel() As Boolean
            For Each WPP As WallPerimeter In WallPerimeters
                Dim WP As WallPerimeterDx = DxLinkWrap.internalProject.CurrentModel().GetWallPerimeter(WPP.Tag)

                If WP Is Nothing Then
                    WP = New WallPerimeterDx With {.Tag = WPP.Tag, .Name = WPP.Name}
                    DxLinkWrap.internalProject.CurrentModel().AddWallPerimeter(WP)
                End If
                Dim listOfAllSmgs As List(Of WallSegmentDx) = DxLinkWrapperClass.ConvertersToDxLink.WallsegmentsAsListFromPerimeterToDx(WPP, Me)
                Dim SegsTobedeletedTags As List(Of String) =
                        ListManager.GetListOfTags(Of WallSegmentDx)(listOfAllSmgs)
                Call WP.RemoveSegmentsByList(SegsTobedeletedTags, False)

                For Each sgm As WallSegmentDx In listOfAllSmgs

                    Call WP.UpdateSegment(sgm, True)
                Next
            Next WPP
        End Function

        ''' <summary>
        ''' Nodes and every perimeter are refreshed first. After that, each changed segment is
        ''' removed by tag from the current model and added back, converted from the given
        ''' perimeter, through AddSegment. When the model has no perimeter with that tag, the
        ''' removals still happen but nothing is added back. Conversions that return Nothing are
        ''' skipped. Supports are exported last, because anchors can be attached to wall items.
        ''' </summary>
        Public Function UpdateWallSegmentsInModel(ByRef segmentsChanged As List(
                Of WallSegment), ByRef perimeter As WallPerimeter, ByRef P3 As Project3D_Deep) As Boolean
            UpdateNodesInModel()
            UpdateWallPerimetersInModel()
            For Each sgm In segmentsChanged
                DxLinkWrap.internalProject.CurrentModel.RemoveSegmentByTag(sgm.Tag)
            Next
            Dim wp As WallPerimeterDx =
                    DxLinkWrap.internalProject.CurrentModel().GetWallPerimeter(perimeter.Tag)
            If wp IsNot Nothing Then
                For Each item In segmentsChanged
                    Dim sgm As WallSegmentDx = DxLinkWrapperClass.ConvertersToDxLink.WallSegmentToDx(item, perimeter, P3)
                    If sgm IsNot Nothing Then
                        wp.AddSegment(sgm)
                    End If

                Next
            End If
            UpdateSupportsInModel()
        End Function

        ''' <summary>
        ''' Anchors attached to wall items are repositioned before their elevations are reset and
        ''' before supports and wales are exported, so the export picks up the moved positions. Pass
        ''' SkipAnchors = True to keep anchor positions as they are and only reset elevations and
        ''' re-export.
        ''' </summary>
        Public Function UpdateSupportsInModel(Optional SkipAnchors As Boolean = False) As Boolean
            If SkipAnchors = False Then
                Call Project3D_Utilities.GroundAnchor.RepositionAnchorsAttachedToWallItems(Me.Anchors3D, Me.WallPerimeters, Me)
            End If
            Call Project3D_Utilities.GroundAnchor.ResetAllElevations(Me.Anchors3D, Me)

            DxLinkWrap.internalProject.CurrentModel().ResetSupports()
            DxLinkWrap.internalProject.CurrentModel().ResetWales()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSupportsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportWalesToModel(DxLinkWrap.internalProject, Me)
        End Function
        Public Function UpdateStrutSectionsInModel() As Boolean


        End Function
        Public Function UpdateTiebackSectionsInModel() As Boolean

        End Function
        Public Function UpdateSlabSectionsInModel() As Boolean


        End Function

        Public Function UpdateWaleSectionsInModel() As Boolean


        End Function
        ''' <summary>
        ''' Wales are exported together with supports, so this delegates to UpdateSupportsInModel
        ''' with anchors repositioned.
        ''' </summary>
        Public Function UpdateWaleSegmentsInModel() As Boolean
            UpdateSupportsInModel()
        End Function
        Public Function UpdateStagesInModel() As Boolean


        End Function
        Public Function UpdateSurfacesInModel() As Boolean

            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSimple3dSurfacesToModel(DxLinkWrap.internalProject, Me)
        End Function


        Public Function UpdateFootingsInModel() As Boolean


            DxLinkWrap.internalProject.CurrentModel().ResetFootings()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportFootingsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)

        End Function

        Public Function UpdateBearingPlateTypesInModel() As Boolean


            DxLinkWrap.internalProject.CurrentModel().ResetBearingPlateTypes()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportBearingPlateTypesToModel(DxLinkWrap.internalProject.CurrentModel(), Me)

        End Function

        ''' <summary>
        ''' The order matters here: topo points are sent first, then the DTM of the first surface is
        ''' set without a grid and surfaces are pushed, and only then is the initial DTM generated
        ''' and the surfaces exported to the model. Surfaces3D must hold at least one surface, or
        ''' indexing it fails.
        ''' </summary>
        Public Sub UpdateInitialSurfaceDTMsAndNodes()

            DxLinkWrap.UpdateTopoPoints(Me)

            Me.Surfaces3D(0).SetSurfaceDTMwithoutGrid()
            DxLinkWrap.UpdateSurfaces(Me)

            Me.GenerateInitialSurfaceDTM()


            UpdateSurfacesInModel()
        End Sub
#End Region


        ''' <summary>
        ''' Every segment of every perimeter is searched, so a tag found in several segments gives
        ''' several entries. The list is empty when nothing matches.
        ''' </summary>
        Public Function GetWallItemsByTag(tag As String) As List(Of WallItemDx)
            Dim LDX As New List(Of WallItemDx)
            For iwp = 0 To WallPerimeters.Count - 1
                For iSEG As Integer = 0 To WallPerimeters(iwp).SEGS.Count - 1
                    Dim item As WallItemDx = GetWallItemDxByTag(tag, Me.WallPerimeters, iwp, iSEG, Me)
                    If item IsNot Nothing Then LDX.Add(item)
                Next
            Next
            Return LDX
        End Function
        ''' <summary>
        ''' For every match this also appends a PairItemSelection to L, which is not cleared first.
        ''' Index1 is the perimeter, Index2 the segment, and Index3 the position of the item with
        ''' that tag in the Dx segment's ItemList. For example, a match at perimeter 1, segment 2,
        ''' item 0 gives (1, 2, 0). If no ItemList entry carries the tag, Index3 keeps its default.
        ''' </summary>
        Public Function GetWallItemsByTag(tag As String, ByRef L As List(Of PairItemSelection)) As List(Of WallItemDx)
            Dim LDX As New List(Of WallItemDx)
            For iwp = 0 To WallPerimeters.Count - 1
                For iSEG As Integer = 0 To WallPerimeters(iwp).SEGS.Count - 1
                    Dim item As WallItemDx = GetWallItemDxByTag(tag, Me.WallPerimeters, iwp, iSEG, Me)
                    If item IsNot Nothing Then
                        Dim pair As New PairItemSelection
                        pair.Index1 = iwp
                        pair.Index2 = iSEG
                        Dim sgm As WallSegmentDx = GetSegmentDxByTag(WallPerimeters(iwp).SEGS(iSEG).Tag)
                        For i As Integer = 0 To sgm.ItemList.Count - 1
                            If sgm.ItemList(i).Tag = tag Then
                                pair.Index3 = i
                                Exit For
                            End If
                        Next
                        L.Add(pair)
                        LDX.Add(item)
                    End If
                Next
            Next
            Return LDX
        End Function

        ''' <summary>
        ''' returns the Wallitem with this the Tag 
        ''' </summary>
        ''' <param name="tag"></param>
        ''' <returns></returns>
        Public Function GetWallItemByTag(tag As String, ByRef iWP As Integer, ByRef iSEG As Integer) As WallItemDx

            Return GetWallItemDxByTag(tag, Me.WallPerimeters, iWP, iSEG, Me)
        End Function

        ''' <summary>
        ''' Builds the tag from the caller's counter and advances the counter, so repeated calls
        ''' give distinct tags. For example, NextTag 7 sets the tag "SLAB3DD_7" and leaves NextTag
        ''' at 8.
        ''' </summary>
        Public Sub SetNextSlab3DTag(ByRef S3 As Slab3D, ByRef NextTag As Integer)

            S3.Tag = "SLAB3DD_" & CStr(NextTag)
            NextTag = NextTag + 1

        End Sub
        ''' <summary>
        ''' After the design section at DSindx is removed, every perimeter and segment index at or
        ''' above DSindx moves down by one and is clamped at 0. With DSindx 2, an index of 3 becomes
        ''' 2, an index of 2 becomes 1, and an index of 0 stays 0. With DSindx 0, index 0 stays at
        ''' 0. Each block swallows its own errors, so slabs are still processed if the perimeter
        ''' pass fails.
        ''' </summary>
        Public Shared Sub DeleteDesignSection(ByRef DSindx As Integer, ByRef WP As List(Of
                WallPerimeter), ByRef P3 As Project3D_Deep)

            Try
                Dim ii As Integer
                If WP.Count > 0 Then
                    For ii = 0 To WP.Count - 1
                        If WP(ii).DS_Index >= DSindx Then
                            WP(ii).DS_Index -= 1
                            WP(ii).DS_Index = Math.Max(WP(ii).DS_Index, 0)
                        End If
                        For Each sg In WP(ii).SEGS
                            If sg.DSindex >= DSindx Then
                                sg.DSindex -= 1
                                sg.DSindex = Math.Max(sg.DSindex, 0)
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception

            End Try

            Try
                ' Slabs keep their own design-section references, and these are adjusted
                ' separately against the updated DesignSections.
                Slab3D.RemoveOrMatchDSitemsForDeletedDS(DSindx, P3.Slabs3D, P3.DesignSections)
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Each level i in D3 gets a letter from ChrW(i + CountryCode_ECU), upper-cased. Wales
        ''' whose Z is within 0.5 of that level are renamed letter, underscore, count, and struts at
        ''' that elevation are renamed letter plus count with no underscore. The count restarts at 1
        ''' for each level, so the third matching wale at level letter L becomes "L_3". An item
        ''' within 0.5 of two levels is renamed twice and keeps the later name. Anchors are not
        ''' renamed.
        ''' </summary>
        Public Sub RenameWalersAndSupportsForLevels(ByRef D3() As Double,
                             ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment))
            If D3 Is Nothing Then Exit Sub

            For i = 0 To D3.GetUpperBound(0)
                Dim LETTER As Char = ChrW(i + CountryCode_ECU)
                Dim Lt As String = LETTER.ToString.ToUpper & "_"
                Dim cnt As Integer = 0
                For Each item As WaleSegment In W3
                    If VAL_IsWithinTolerance(item.Z, D3(i), 0.5) Then
                        cnt += 1
                        item.Name = Lt & cnt

                    End If
                Next
            Next

            For i = 0 To D3.GetUpperBound(0)
                Dim LETTER As Char = ChrW(i + CountryCode_ECU)
                Dim Lt As String = LETTER.ToString.ToUpper
                Dim cnt As Integer = 0
                For Each item In S3
                    Dim El As Double = item.ReturnMyElevation(Me.NODES, W3, S3)
                    If VAL_IsWithinTolerance(El, D3(i), 0.5) Then
                        cnt += 1
                        item.Name = Lt & CStr(cnt)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' The current StageNumber is the source stage. The elevation is the level at
        ''' D3_CurrentLevel, or, when that index is negative, the value from Return_3D_LowestLevel,
        ''' which also receives D3_CurrentLevel by reference. Tolerance is fixed at 0.5. Nothing
        ''' happens without levels or with a negative stage.
        ''' </summary>
        Public Sub ActivateDeactivateCurrentLevel(ByRef IsActive As Boolean, ByVal MyNtoChange As Integer,
                Optional ByVal ConsiderIsActive As Boolean = True)

            Dim EL As Double = 0
            Dim N As Integer = StageNumber
            If D3_Levels Is Nothing Then Exit Sub
            If N < 0 Then Exit Sub
            Dim TOL As Double = 0.5

            If D3_CurrentLevel < 0 Then
                EL = Me.Return_3D_LowestLevel(N, Me.WaleSegments, Me.D3_CurrentLevel, Me)
            Else
                EL = Me.D3_Levels(Me.D3_CurrentLevel)
            End If

            ActivateDeactivateCurrentLevel(IsActive, N, MyNtoChange, EL, TOL, ConsiderIsActive)

        End Sub
        ''' <summary>
        ''' Sets the active flag for stage MyNtochange on every strut, wale and anchor whose
        ''' elevation is within TOL of EL. Struts use ReturnMyElevation, wales their Z, and anchors
        ''' the Z of their start point. With ConsiderIsActive, only items active in stage MyN are
        ''' touched. For example, with EL -3.0 and TOL 0.5, a wale at Z -3.4 is changed. A negative
        ''' MyNtochange returns at once.
        ''' </summary>
        Public Sub ActivateDeactivateCurrentLevel(ByRef IsActive As Boolean, ByRef MyN As Integer,
                ByRef MyNtochange As Integer, ByRef EL As Double, ByRef TOL As Double,
                Optional ByVal ConsiderIsActive As Boolean = True)

            If MyNtochange < 0 Then Exit Sub
            If ConsiderIsActive Then
                For Each ruker As Strut3DD In Me.Struts3D
                    If ruker.IsActive(MyN) Then
                        Dim currentElevation As Double = ruker.ReturnMyElevation(Me.NODES,
                                Me.WaleSegments, Me.Struts3D)
                        If VAL_IsWithinTolerance(currentElevation, EL, TOL) Then

                            Dim uboundTo As Integer = ruker.IsActive.GetUpperBound(0)
                            If MyNtochange > uboundTo Then


                                ' When the target stage lies past the end of the flag array, the
                                ' array grows with ReDim Preserve. Existing stages keep their
                                ' flags, and any new stages between the old end and the target
                                ' default to False.
                                ReDim Preserve ruker.IsActive(MyNtochange)
                            End If

                            ruker.IsActive(MyNtochange) = IsActive


                        End If
                    End If
                Next ruker
                For Each WS As WaleSegment In Me.WaleSegments
                    If WS.IsActive(MyN) Then


                        If VAL_IsWithinTolerance(WS.Z, EL, TOL) Then

                            Dim uboundTo As Integer = WS.IsActive.GetUpperBound(0)
                            If MyNtochange > uboundTo Then
                                ReDim Preserve WS.IsActive(MyNtochange)
                            End If

                            WS.IsActive(MyNtochange) = IsActive
                        End If
                    End If

                Next

                For Each ruker As Anchor3D In Me.Anchors3D
                    If ruker.IsActive(MyN) Then

                        If VAL_IsWithinTolerance(ruker.X_START.Z, EL, TOL) Then

                            Dim uboundTo As Integer = ruker.IsActive.GetUpperBound(0)
                            If MyNtochange > uboundTo Then
                                ReDim Preserve ruker.IsActive(MyNtochange)
                            End If

                            ruker.IsActive(MyNtochange) = IsActive
                        End If
                    End If
                Next ruker
            Else
                For Each ruker As Strut3DD In Me.Struts3D
                    Dim currentElevation As Double = ruker.ReturnMyElevation(Me.NODES, Me.WaleSegments, Me.Struts3D)
                    If VAL_IsWithinTolerance(currentElevation, EL, TOL) Then

                        Dim uboundTo As Integer = ruker.IsActive.GetUpperBound(0)
                        If MyNtochange > uboundTo Then
                            ReDim Preserve ruker.IsActive(MyNtochange)
                        End If

                        ruker.IsActive(MyNtochange) = IsActive
                    End If
                Next ruker
                For Each WS As WaleSegment In Me.WaleSegments

                    If VAL_IsWithinTolerance(WS.Z, EL, TOL) Then

                        Dim uboundTo As Integer = WS.IsActive.GetUpperBound(0)
                        If MyNtochange > uboundTo Then
                            ReDim Preserve WS.IsActive(MyNtochange)
                        End If

                        WS.IsActive(MyNtochange) = IsActive
                    End If
                Next

                For Each ruker As Anchor3D In Me.Anchors3D
                    If VAL_IsWithinTolerance(ruker.X_START.Z, EL, TOL) Then

                        Dim uboundTo As Integer = ruker.IsActive.GetUpperBound(0)
                        If MyNtochange > uboundTo Then
                            ReDim Preserve ruker.IsActive(MyNtochange)
                        End If

                        ruker.IsActive(MyNtochange) = IsActive
                    End If

                Next ruker
            End If
        End Sub


        ''' <summary>
        ''' Every design section's calculated results are reset, and the 3D frame is marked as not
        ''' calculated.
        ''' </summary>
        Public Sub ResetALLDesignSections()
            For i = 0 To Me.DesignSections.GetUpperBound(0)
                MOD_DesignSection.ResetCalculatedDesignSection(Me.DesignSections(i), False)
            Next
            Me.Frame3DisCalculated = False
        End Sub
        ''' <summary>
        ''' The section nSection and all of its children have their slope results reset. Each child
        ''' then receives a copy of the parent's first slope search, the parent's per-stage
        ''' AnalyzeSlopeStability and UseSlopeAutoSearchStartSurface flags, and the per-wall staging
        ''' flags. Stages run from 0 through GetNumberOfStages inclusive, and walls are indexed from
        ''' 1. The copy and the flag transfer sit in separate Try blocks, so a failed search copy
        ''' does not stop the flags from being copied.
        ''' </summary>
        Public Sub ExamineAllLinksSlope(ByRef nSection As Integer)

            Dim iChildIndex() As Integer
            Dim MyItem As Integer = nSection

            Call FindAllChildrenIndexes(iChildIndex, MyItem, Me)
            Dim iParent As Integer = MOD_DesignSection.GetMyDSparent(Me.DesignSections, nSection)

            MOD_DesignSection.ResetCalculatedDesignSectionSlope(Me.DesignSections(nSection))

            Dim i As Integer
            Dim Itm As Integer
            Dim jj As Integer
            If iChildIndex Is Nothing = False Then
                For i = 0 To iChildIndex.GetUpperBound(0)
                    Try
                        Itm = iChildIndex(i)
                        MOD_DesignSection.ResetCalculatedDesignSectionSlope(Me.DesignSections(Itm))

                        MOD_SlopeStabl.CopySlopeSearch(
                               Me.DesignSections(iParent).SlopeSR(0),
                             Me.DesignSections(Itm).SlopeSR(0), False)
                    Catch ex As Exception

                    End Try
                    Try
                        For jj = 0 To Me.DesignSections(iParent).GetNumberOfStages
                            Me.DesignSections(Itm).Stages(jj).AnalyzeSlopeStability =
                                    Me.DesignSections(iParent).Stages(jj).AnalyzeSlopeStability
                            Me.DesignSections(Itm).Stages(jj).UseSlopeAutoSearchStartSurface =
                                    Me.DesignSections(iParent).Stages(jj).UseSlopeAutoSearchStartSurface
                        Next
                        If Me.DesignSections(iParent).GetNumberOfWalls > 0 Then
                            For iw As Integer = 1 To Me.DesignSections(iParent).GetNumberOfWalls
                                For jj = 0 To Me.DesignSections(iParent).GetNumberOfStages
                                    Me.DesignSections(Itm).Staging(iw).S(jj).AnalyzeSlopeStability =
                                    Me.DesignSections(iParent).Staging(iw).S(jj).AnalyzeSlopeStability
                                Next
                            Next
                        End If

                    Catch ex As Exception

                    End Try

                Next

            End If

        End Sub
        ''' <summary>
        ''' Perimeters, then surfaces, are examined against the node lists. Each one the examination
        ''' flags is deleted, and the entries equal to the deleted indexes are removed from
        ''' iPerOriginal and iSurOriginal respectively. IgnorePerimeters and IgnoreSurfaces skip a
        ''' pass.
        ''' </summary>
        Public Sub Examine3D_Items(ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByVal iOriginal() As Integer,
    ByVal iOriginalV() As Integer,
    ByRef iPerOriginal() As Integer, ByRef iWallOriginal() As Integer, ByRef iSurOriginal() As Integer,
    ByRef iWaleOriginal() As Integer, ByRef PER As List(Of Perimeter3D), ByRef SUR3D As List(Of Surface3D),
    ByRef STR3D As List(Of Strut3DD), ByRef WP As List(Of WallPerimeter),
    ByRef WLS As List(Of WaleSegment), Optional ByVal IgnorePerimeters As Boolean = False,
    Optional ByVal IgnoreSurfaces As Boolean = False)

            Dim iiToDelete() As Integer
            Dim ii As Integer
            Dim jj As Integer
            Dim nn0 As Integer
            Try
                nn0 = NN.Count - 1
            Catch ex As Exception
            End Try

            Dim iCnt As Integer
            Dim perEx As Exception = Nothing



            iCnt = -1

            Try
                Call SetPerimeter3DInfoIndexes()

                If IgnorePerimeters = False Then
                    For ii = 0 To PER.Count - 1
                        If Examine_Perimeter3D(NN, NV, PER(ii), iOriginal, iOriginalV) Then
                            iCnt = iCnt + 1

                            ' ReDim Preserve sizes the array to exactly iCnt + 1 entries on every
                            ' step. That is why the same array can be reused for surfaces: once
                            ' iCnt restarts at -1, the first ReDim cuts away the leftover
                            ' perimeter indexes.
                            ReDim Preserve iiToDelete(iCnt)
                            iiToDelete(iCnt) = ii
                        End If

                    Next ii
                    If iCnt >= 0 Then
                        Array.Sort(iiToDelete)
                        ' Indexes are sorted and deleted from highest to lowest, so earlier
                        ' removals do not shift positions still to be deleted. With flags at 1 and
                        ' 4, perimeter 4 goes first and then perimeter 1.
                        For ii = iiToDelete.GetUpperBound(0) To 0 Step -1
                            Call Perimeter3D.Delete_Perimeter(PER, iiToDelete(ii))
                        Next ii
                        For ii = iiToDelete.GetUpperBound(0) To 0 Step -1
                            ' Only the first entry equal to each deleted index is removed. The
                            ' values of the remaining entries are not renumbered.
                            For jj = 0 To iPerOriginal.GetUpperBound(0)
                                If iPerOriginal(jj) = iiToDelete(ii) Then
                                    Call Array_RemoveItem(iPerOriginal, jj)
                                    Exit For
                                End If
                            Next jj
                        Next ii
                    End If
                End If
            Catch ex As Exception
                perEx = ex
            End Try
            ' Perimeter positions may have shifted, also when the pass above threw part-way, so
            ' items re-resolve their perimeter index from tags.
            If IgnorePerimeters = False AndAlso iCnt >= 0 Then Call SetItemPerimeterIndexesFromTags()

            ' Surfaces are examined after perimeters, against the already pruned iPerOriginal.
            ' This block still runs if the perimeter pass threw; that error is rethrown after it.
            If IgnoreSurfaces = False Then
                iCnt = -1
                For ii = 0 To SUR3D.Count - 1
                    If SUR3D(ii).Examine_Surface3D(NN, NV, iOriginal, iOriginalV, iPerOriginal) Then
                        iCnt = iCnt + 1

                        ReDim Preserve iiToDelete(iCnt)
                        iiToDelete(iCnt) = ii
                    End If

                Next ii
                If iCnt >= 0 Then
                    Array.Sort(iiToDelete)
                    For ii = iiToDelete.GetUpperBound(0) To 0 Step -1
                        ' Surfaces are removed highest index first, for the same reason as the
                        ' perimeters above.
                        SUR3D.RemoveAt(iiToDelete(ii))
                    Next ii

                    For ii = iiToDelete.GetUpperBound(0) To 0 Step -1
                        For jj = 0 To iSurOriginal.GetUpperBound(0)
                            If iSurOriginal(jj) = iiToDelete(ii) Then
                                Call Array_RemoveItem(iSurOriginal, jj)
                                Exit For
                            End If
                        Next jj
                    Next ii

                End If
            End If

            ' The perimeter error is rethrown with its original stack trace, and only after the
            ' surface pass has finished.
            If perEx IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(perEx).Throw()

        End Sub


    End Class

        End Module
