' Converts the in-memory excavation project into a MitaRen DeepExProject. Global settings, section
' libraries, wall templates and nodes go into the project database, while stages, wall perimeters,
' wales, supports, terrain, footings, buildings, results, borings and tunnels go into the current
' site model. ExtractProject creates the target, binds its GlobalProjectDB to the projectDB field
' and runs the exporters in a fixed order, because later steps read what earlier ones wrote: stage
' counts, node tags, hydraulic sections, wall perimeters and wale tags. The remaining shared
' functions convert single source objects to their Dx counterparts, and a group of helpers
' triangulates terrain and switches triangles on or off by point-in-polygon tests.
Imports System.Diagnostics.Eventing
Imports System.Net.Configuration
Imports MitaRen
Imports ValriLix.Dtm
Imports ValriLix.Utilities
Imports HelixPile.MOD_Groundwater
Imports TopoMarkMapProjections
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_UtilityLines
Imports Clipper2Lib


''' <summary>
''' Wraps the converter class below and adds no members of its own, so every caller goes through the
''' nested class.
''' </summary>
Module MOD_DeepLinkProjectGenerator

    ''' <summary>
    ''' Holds state for one export. The constructor captures wall perimeters, design sections and
    ''' wall sections from the global project, and ExtractProject sets projectDB. The instance
    ''' exporters for global settings, legacy surfaces, wall templates and wale sections write
    ''' through projectDB, so they must only run after ExtractProject has set it. The shared methods
    ''' take the project explicitly as P3 and need no instance.
    ''' </summary>
    Public Class DeepExToHololensConverter
        ''' <summary>
        ''' When True, GenerateHoloProjectFromDeepFrame skips ExportSimple3dSurfacesToModel
        ''' entirely. That method also does the reset of existing surfaces, so no terrain is rebuilt
        ''' or cleared on that export.
        ''' </summary>
        Public Shared flagDebugSkip3DsurfaceExport As Boolean = False
        Dim WPref As System.Collections.Generic.List(Of MOD_WallPerimeters.WallPerimeter)
        ''' <summary>
        ''' Design section 0 in this array drives both the stage names and the legacy surface
        ''' sections, so it must exist before either exporter runs.
        ''' </summary>
        Dim DSref() As MOD_DesignSection.DesignSection
        Dim Wref() As MOD_Walls.Wall

        ''' <summary>
        ''' Shortcut to the global project information. Its ConvDX factor scales raw section
        ''' dimensions throughout this class, so every value multiplied by MyI.ConvDX is in the
        ''' export's length unit.
        ''' </summary>
        Private Shared Function MyI() As MODprojectInfo.ProjectInformation
            Return MOD_3D_Project.Project3D.GeneralInfo
        End Function

        ''' <summary>
        ''' The references are read from the static Project3D when the converter is constructed. A
        ''' converter built before the project's arrays are replaced keeps pointing at the earlier
        ''' arrays.
        ''' </summary>
        Sub New()
            WPref = MOD_3D_Project.Project3D.WallPerimeters
            DSref = MOD_3D_Project.Project3D.DesignSections
            Wref = MOD_3D_Project.Project3D.WallSections
        End Sub

        Dim projectDB As MitaRen.DeepExRefTypeDatabase
        ''' <summary>
        ''' Entry point. It creates an empty project, points projectDB at its GlobalProjectDB before
        ''' any exporter runs, and then fills it. P3 is mostly only read, but the wale, anchor and
        ''' boring converters write clamped indices back into objects that P3 owns.
        ''' </summary>
        Public Function ExtractProject(ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.DeepExProject
            Dim res As New MitaRen.DeepExProject()
            projectDB = res.GlobalProjectDB
            GenerateHoloProjectFromDeepFrame(res, P3)
            Return res
        End Function

        ''' <summary>
        ''' The order matters. Section libraries and nodes come first, because wales look hydraulic
        ''' sections up by tag and surfaces look nodes up by tag. Stages come before anything that
        ''' clips active stages to StagesList.Count. Perimeters come before surfaces and buildings,
        ''' which read wall perimeter 0. Topo points come before surfaces, which test
        ''' PointCollections. Wales come before supports and results, which resolve wale tags.
        ''' </summary>
        Private Sub GenerateHoloProjectFromDeepFrame(ByRef HoloProject As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ExportGlobalSettingsToProject(HoloProject)
            ExportBeamSectionsToProject(HoloProject, P3)
            ExportConcreteSectionsToProject(HoloProject, P3)
            ExportHydraulicSectionsToProject(HoloProject, P3)
            ExportWaleSectionsToProject(HoloProject, P3)
            ExportWallTemplatesToProject(HoloProject)
            ExportNodesToProject(HoloProject, P3)

            Dim prevCVTmodel As MitaRen.SiteModelDx

            ExportStagesToModel(HoloProject.CurrentModel, P3)
            ExportPerimetersToProject(HoloProject, P3)
            ExportWalesToModel(HoloProject, P3)
            ' Only an alias of CurrentModel, so supports land in the same model as the wales
            ' exported just before.
            prevCVTmodel = HoloProject.CurrentModel
            ExportSupportsToModel(prevCVTmodel, P3)
            ExportTopoPointsToModel(HoloProject, P3)
            If Not flagDebugSkip3DsurfaceExport Then ExportSimple3dSurfacesToModel(HoloProject, P3)
            ' The legacy surface sections are always taken from design section 0. They are
            ' independent of the 3D surfaces, so they are still produced when the 3D surface
            ' export is skipped.
            ExportLegacySurfacesToModel(HoloProject.CurrentModel, 0)
            ExportFootingsToModel(HoloProject.CurrentModel, P3)
            ExportBuildingsToModel(HoloProject.CurrentModel, P3)
            ExportResultsToModel(HoloProject, P3)
            ExportBoringsToModel(HoloProject, P3)
            ExportTunnelsToModel(HoloProject, P3)

        End Sub


        ''' <summary>
        ''' Fixed nodes and variable nodes are numbered independently from 0, and GetNodeTag's
        ''' boolean keeps the two tag families apart, so fixed node 3 and variable node 3 get
        ''' different tags. Tags are derived from list position, so the order of P3.NODES and
        ''' P3.NODES_VAR must match the indices that perimeters, supports and surfaces later turn
        ''' back into tags.
        ''' </summary>
        Public Shared Sub ExportNodesToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            If P3.NODES IsNot Nothing Then
                For i = 0 To P3.NODES.Count - 1
                    Dim currentNode As MOD_NodeClass.NODE = P3.NODES(i)
                    Dim hNode As MitaRen.NodeDx = New MitaRen.NodeDx With {
                            .Name = currentNode.Name,
                            .Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(i, False)
                        }
                    hNode.x = currentNode.X
                    hNode.y = currentNode.Y
                    hNode.z = currentNode.Z
                    H.GlobalProjectDB.AddNode(hNode)
                Next
            End If
            If P3.NODES_VAR IsNot Nothing Then
                For i = 0 To P3.NODES_VAR.Count - 1
                    ' The node is cloned before it is read. The elevation written is Z(0), the
                    ' first of the node's elevations, which matches NodeVarToVertexDX.
                    Dim currentNode As MOD_Math.NODE_VAR = P3.NODES_VAR(i).Clone(True)
                    Dim hNode As MitaRen.NodeDx = New MitaRen.NodeDx With {
                            .Name = currentNode.Name,
                            .Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(i, True)
                        }
                    hNode.x = currentNode.X
                    hNode.y = currentNode.Y
                    hNode.z = currentNode.Z(0)
                    H.GlobalProjectDB.AddNode(hNode)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Each segment is first converted by the wrapper and then passed to
        ''' UpdateSegmentFromCachedString. When that call returns True, the segment tag is logged to
        ''' the console. Perimeters keep their source tag and name, and segments keep the order of
        ''' P.SEGS.
        ''' </summary>
        Public Shared Sub ExportPerimetersToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim cnt As Integer = 0
            For Each P As MOD_WallPerimeters.WallPerimeter In P3.WallPerimeters
                Dim hPrm As New MitaRen.WallPerimeterDx With {.Tag = P.Tag, .Name = P.Name}
                For ks = 0 To P.SEGS.Count - 1
                    Dim curSeg As MOD_WallPerimeters.WallSegment = P.SEGS(ks)
                    Dim asd As MitaRen.WallSegmentDx = DxLinkWrapperClass.ConvertersToDxLink.WallSegmentToDx(curSeg, P, P3)
                    If curSeg.UpdateSegmentFromCachedString(asd, True) Then Console.WriteLine("Updated " & curSeg.Tag & " from cached string")
                    ' Set after the cached-string update, so the parent tag ends up as P.Tag
                    ' whatever that update wrote into the segment.
                    asd.ParentPerimeterTag = P.Tag
                    hPrm.AddSegment(asd)
                Next
                H.CurrentModel.AddWallPerimeter(hPrm)
                cnt += 1
            Next
        End Sub

        ''' <summary>
        ''' Creates stages 0 through Math.Min(GetNumberOfStages, MaxNumberOfStages), both bounds
        ''' inclusive, from design section 0's first staging. It then pads with generic names up to
        ''' MaxNumberOfStages. Example: 3 staged and a maximum of 5 give stages 0 to 3 with their
        ''' own names plus "Stage 4" and "Stage 5", six in all. GetNumberOfStages is therefore used
        ''' as the last index, not as a count.
        ''' </summary>
        Private Sub ExportStagesToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim maxNstages As Integer = P3.MaxNumberOfStages
            For i As Integer = 0 To Math.Min(DSref(0).GetNumberOfStages, maxNstages)
                Dim curStage As MOD_StageClass.Stage = DSref(0).Staging(0).S(i)
                Dim stageTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetStageTagByIndex(i)
                currentModel.CreateNewStage(stageTag, curStage.Name)
            Next
            ' Padding happens only when the project allows more stages than the design section
            ' defines. The names use the index itself, so they continue straight on from the
            ' staged ones.
            If maxNstages > DSref(0).GetNumberOfStages Then
                For k As Integer = DSref(0).GetNumberOfStages + 1 To maxNstages
                    Dim stageTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetStageTagByIndex(k)
                    currentModel.CreateNewStage(stageTag, "Stage " & k)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Exports struts, anchors and slabs as supports. Only anchors are wrapped in Try: a
        ''' failing anchor is skipped and reported on the console, while an exception from a
        ''' strut or slab stops the whole export.
        ''' </summary>
        Public Shared Sub ExportSupportsToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim WP As List(Of MOD_WallPerimeters.WallPerimeter) = P3.WallPerimeters
            Dim DS() As MOD_DesignSection.DesignSection = P3.DesignSections
            ' Active-stage lists are clipped to the last stage that exists in the model, so
            ' ExportStagesToModel must have run first.
            Dim maxStageIndex As Integer = currentModel.StagesList.Count - 1

            Dim cnt As Integer

            For Each strut3DD As MOD_Struts3D.Strut3DD In P3.Struts3D
                ' GetSupportDXfromStrut3D returns Nothing when the strut does not resolve to
                ' exactly two end nodes. Such struts are skipped without any message.
                Dim genSup As MitaRen.SupportDx = GetSupportDXfromStrut3D(strut3DD, P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, P3)
                If genSup IsNot Nothing Then
                    currentModel.AddSupport(genSup)
                    currentModel.SetSupportActiveStagesByIndex(genSup, strut3DD.ReturnListOfActiveStages(True, maxStageIndex))
                    cnt += 1
                End If
            Next
            For Each asd As MOD_Anchors3D.Anchor3D In P3.Anchors3D
                Try
                    Dim genSup As MitaRen.SupportDx = GetSupportDXfromAnchor3D(asd, P3.NODES, DS, P3.WaleSegments, WP, P3)
                    If genSup IsNot Nothing Then
                        ' Lfix is copied here rather than in GetSupportDXfromAnchor3D, which uses
                        ' Lfix only for the slope angle.
                        genSup.Lfix = asd.Lfix
                        currentModel.AddSupport(genSup)
                        currentModel.SetSupportActiveStagesByIndex(genSup, asd.ReturnListOfActiveStages(-1, maxStageIndex))
                        cnt += 1
                    End If
                Catch ex As Exception
                    Console.WriteLine("Anchor " & asd.Tag & " not exported: " & ex.Message)
                End Try

            Next
            If P3.Slabs3D IsNot Nothing Then
                For Each slab3dd As MOD_Slabs3D.Slab3D In P3.Slabs3D
                    ' GetSupportDXfromSlab3D always returns a support object, so each slab adds
                    ' exactly one support.
                    Dim genSup As MitaRen.SupportDx = GetSupportDXfromSlab3D(slab3dd, P3)
                    currentModel.AddSupport(genSup)
                    currentModel.SetSupportActiveStagesByIndex(genSup, slab3dd.ReturnListOfActiveStages(-1, maxStageIndex))
                    cnt += 1
                Next
            End If

        End Sub

        ''' <summary>
        ''' Runs in two passes. The first pass converts each wale segment and resolves its
        ''' connections from indices into tags. The second pass sets the horizontal end angles and
        ''' offsets. That pass reads neighbouring wales through the model's connection and angle
        ''' helpers, so every wale must already be added before it starts.
        ''' </summary>
        Public Shared Sub ExportWalesToModel(ByRef currentProject As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim currentModel As MitaRen.SiteModelDx = currentProject.CurrentModel
            Dim WP As List(Of MOD_WallPerimeters.WallPerimeter) = P3.WallPerimeters
            Dim maxStageIndex As Integer = currentModel.StagesList.Count - 1

            For counterSegs = 0 To P3.WaleSegments.Count - 1
                Dim asd As MOD_Wales3D.WaleSegment = P3.WaleSegments(counterSegs)

                Dim genWale As MitaRen.WaleSegmentDx
                Dim maxWidth As Double = 0
                ' WalerSectionType 1 marks a hydraulic wale. Here maxWidth is half of the
                ' hydraulic section's maximum width, and GetWaleSegmentDXfromWale3D uses it as the
                ' y offset of every hydraulic component. The section is fetched from
                ' GlobalProjectDB by tag, which ExportHydraulicSectionsToProject registered
                ' earlier.
                If asd.WalerSectionType = 1 Then
                    Dim hydIndex As Integer = asd.WL_Index
                    Dim srcTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetHydraulicSectionTag(hydIndex, 0)
                    maxWidth = currentProject.GlobalProjectDB.GetHydraulicSectionByTag(srcTag).GetMaxWidth(asd.UseCustomAngle) / 2
                End If
                ' For non-hydraulic wales maxWidth stays 0. A Nothing result (section type 2) adds
                ' no wale.
                genWale = GetWaleSegmentDXfromWale3D(asd, P3.NODES, P3.NODES_VAR, WP, P3.WaleSegments, maxWidth, P3)
                If genWale IsNot Nothing Then
                    genWale.Tag = asd.Tag
                    ' An index of -1 means there is no neighbour or wall on that side. Valid
                    ' indices are turned into the tags of the connected wale or wall segment.
                    If asd.StartWalerIndex > -1 Then genWale.ConnectionTagStart = P3.WaleSegments(asd.StartWalerIndex).Tag
                    If asd.EndWalerIndex > -1 Then genWale.ConnectionTagEnd = P3.WaleSegments(asd.EndWalerIndex).Tag
                    If asd.WP_Index > -1 And asd.WS_Index > -1 Then genWale.ConnectionTagWall = P3.WallPerimeters(asd.WP_Index).SEGS(asd.WS_Index).Tag
                    genWale.ConnectionTypeStart = asd.ConnectionTypeToStartWaler
                    genWale.ConnectionTypeEnd = asd.ConnectionTypeToEndWaler
                    ' Rotation.y receives the segment's azimuth, computed by the source segment
                    ' from wale sections, design sections and wall perimeters.
                    genWale.Transform.Rotation.y = asd.WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters)
                    currentModel.AddWale(genWale)
                    currentModel.SetWaleActiveStagesByIndex(genWale, asd.ReturnListOfActiveStages(-1, maxStageIndex))
                End If
            Next

            ' Angles whose absolute value lies within 15 to 165 degrees are treated as a real
            ' kink; outside that band the end stays at its default. Example: a start angle of 120
            ' gives AngleStartHor 30, while an angle of 10 or 170 leaves it unchanged.
            Dim customAngleThreshold As Double = 15
            For ii As Integer = 0 To currentModel.WalesList.Count - 1
                Dim currentWale As MitaRen.WaleSegmentDx = currentModel.WalesList(ii)
                'set start angle and adjust for angularity
                Select Case currentWale.ConnectionTypeStart
                    ' Connection type 1 turns the end by the angle minus 90. When a wale is
                    ' connected at the start, the start offset becomes that wale's width taken at
                    ' the new angle, through GetAngledWidth.
                    Case = 1
                        Dim checkAngle As Double = currentModel.GetWaleAngleFromPreviousNormalized(currentWale)
                        If Math.Abs(checkAngle) >= customAngleThreshold And Math.Abs(checkAngle) <= 180 - customAngleThreshold Then
                            currentWale.AngleStartHor = checkAngle - 90
                            Dim asd As MitaRen.WaleSegmentDx = currentModel.GetWaleConnectedAtStart(currentWale)
                            If asd IsNot Nothing Then
                                currentWale.OffsetStart = asd.GetAngledWidth(currentWale.AngleStartHor)
                            End If
                        End If
                    Case = 2
                        ' Type 2 splits the turn evenly, with no threshold and no offset. A 60
                        ' degree turn gives a 30 degree cut.
                        Dim checkAngle As Double = currentModel.GetWaleAngleFromPreviousNormalized(currentWale) / 2
                        currentWale.AngleStartHor = checkAngle
                        currentModel.GetWaleConnectedAtStart(currentWale)
                    Case = 3 'Wall direction
                        ' Same threshold and angle rule as type 1, but no offset is set.
                        Dim checkAngle As Double = currentModel.GetWaleAngleFromPreviousNormalized(currentWale)
                        If Math.Abs(checkAngle) >= customAngleThreshold And Math.Abs(checkAngle) <= 180 - customAngleThreshold Then
                            currentWale.AngleStartHor = checkAngle - 90
                        End If
                    Case = 0 'default at zero degrees
                End Select
                'set end angle and adjust for angularity
                Select Case currentWale.ConnectionTypeEnd
                    Case = 1
                        ' The end side mirrors the start side, reading the angle towards the next
                        ' wale and taking the offset from the wale connected at the end.
                        Dim checkAngle As Double = currentModel.GetWaleAngleToNextNormalized(currentWale)
                        If Math.Abs(checkAngle) >= customAngleThreshold And Math.Abs(checkAngle) <= 180 - customAngleThreshold Then
                            currentWale.AngleEndHor = checkAngle - 90
                            Dim asd As MitaRen.WaleSegmentDx = currentModel.GetWaleConnectedAtEnd(currentWale)
                            If asd IsNot Nothing Then
                                currentWale.OffsetEnd = asd.GetAngledWidth(currentWale.AngleEndHor)
                            End If
                        End If
                    Case = 2
                        ' Halves the angle to the next wale, as type 2 does at the start.
                        Dim checkAngle As Double = currentModel.GetWaleAngleToNextNormalized(currentWale) / 2
                        currentWale.AngleEndHor = checkAngle
                    Case = 3 'Wall direction
                        Dim checkAngle As Double = currentModel.GetWaleAngleToNextNormalized(currentWale)
                        If Math.Abs(checkAngle) >= customAngleThreshold And Math.Abs(checkAngle) <= 180 - customAngleThreshold Then
                            currentWale.AngleEndHor = checkAngle - 90
                        End If
                    Case = 0 'default at zero degrees
                End Select
                ' Runs after both offsets are set, because it subtracts them from the hydraulic
                ' end pieces.
                AdjustJointOffsets(currentWale)
            Next
        End Sub


        ''' <summary>
        ''' Walks the hydraulic components in the order GetHydraulicComponents returns them. The
        ''' first component of type 4 is shortened by OffsetStart, and every later type 4 component
        ''' by OffsetEnd. GetWaleSegmentDXfromWale3D adds type 4 dead pieces at both ends, so a
        ''' start pin offset of 0.5 with OffsetStart 0.2 leaves a first piece of 0.3. Wales without
        ''' hydraulic components are unchanged.
        ''' </summary>
        Public Shared Sub AdjustJointOffsets(wale As MitaRen.WaleSegmentDx)
            Dim Hydcomp = wale.Components.GetHydraulicComponents()
            Dim isStart As Boolean = True
            For Each element In Hydcomp
                If element.Type = 4 Then
                    If isStart Then
                        element.Length -= wale.OffsetStart
                    Else
                        element.Length -= wale.OffsetEnd
                    End If

                    isStart = False
                End If
            Next
        End Sub

        Private Sub ExportGlobalSettingsToProject(ByRef H As MitaRen.DeepExProject)
            ' The extents lie in the x–z plane: Left and Right become x, Bottom and Top become z,
            ' and y is fixed at 0. This method depends on projectDB having been set by
            ' ExtractProject.
            projectDB.ProjectExtends.ExtendsMin = New MitaRen.Vertex(MOD_3D_Project.Project3D.GeneralInfo.Left, 0, MOD_3D_Project.Project3D.GeneralInfo.Bottom)
            projectDB.ProjectExtends.ExtendsMax = New MitaRen.Vertex(MOD_3D_Project.Project3D.GeneralInfo.Right, 0, MOD_3D_Project.Project3D.GeneralInfo.Top)
            projectDB.GlobalSettings.UnitSystem = MOD_3D_Project.Project3D.GeneralInfo.UnitSystem
        End Sub

        ''' <summary>
        ''' Builds one surface section per stage from the 2D staging of the given design section.
        ''' Each section is registered in the project database and also on the stage with the same
        ''' index. The left wall's toe comes from staging 0, and when UseRightWall is set the right
        ''' wall's toe comes from staging 1.
        ''' </summary>
        Private Sub ExportLegacySurfacesToModel(ByRef currentModel As MitaRen.SiteModelDx, ByVal fromDSindex As Integer)

            Dim currentDS As MOD_DesignSection.DesignSection = DSref(fromDSindex)

            Dim WSdef = cl_HololensExporterDeep.DeepExLinkUtils.ExtractLegacyWallData(currentDS.Staging(0).MyWall)
            ' The toe elevation is the start point's z minus the wall length. For example, a top
            ' of 100 and a length of 15 give 85.
            Dim ZLeft As Double = WSdef.GetStartPoint().z - WSdef.GetLength()
            Dim ZRight As Double
            If currentDS.UseRightWall Then
                Dim WSdefRight = cl_HololensExporterDeep.DeepExLinkUtils.ExtractLegacyWallData(currentDS.Staging(1).MyWall)
                ZRight = WSdefRight.GetStartPoint().z - WSdefRight.GetLength()
            End If

            ' Runs to GetNumberOfStages inclusive but stops at the model's last stage, so a model
            ' with fewer stages receives fewer sections.
            For iStage As Integer = 0 To currentDS.GetNumberOfStages()
                If iStage > (currentModel.StagesList.Count - 1) Then
                    Exit For
                End If
                Dim currStage As MitaRen.StageDx = currentModel.StagesList(iStage)
                ' The section tag is zero-padded to four digits; stage 7 gives SURF_SECTION_0007.
                Dim currentSectionName As String = "SURF_SECTION_" & iStage.ToString("D4")
                Dim currentSurfaceSection As New MitaRen.SurfaceSectionDx With {.Tag = currentSectionName, .Name = currentSectionName}
                Dim csa = currentDS.Staging(0).S(iStage).SurfaceL
                ' The left surface line is always the first item, with its start capped and
                ' Positioning 0.
                Dim currentPart As New MitaRen.SurfaceSectionDx.SurfaceSectionItemDx() With {.CapStart = True, .CapEnd = False, .Positioning = 0, .SurfaceCategory = 0}
                For Each PP As MODgraphs.Dpoint In csa
                    currentPart.SurfaceLine.AddVertex(New MitaRen.Vertex(PP.X, PP.Y))
                Next
                currentSurfaceSection.SectionItems.Add(currentPart)
                currentSurfaceSection.WallDepthLeft = ZLeft
                ' With a single wall, the right surface line is the last item, with Positioning 2
                ' and its end capped. With two walls, it becomes a middle item with Positioning 1
                ' and no cap, and the right surface of staging 1 is appended as the capped
                ' Positioning 2 item.
                Dim rsPos As Integer = 2
                Dim CapEnd As Boolean = True
                If currentDS.UseRightWall Then
                    rsPos = 1
                    CapEnd = False
                End If
                Dim csa2 = currentDS.Staging(0).S(iStage).SurfaceR
                Dim nextPart As New MitaRen.SurfaceSectionDx.SurfaceSectionItemDx() With {.CapStart = False, .CapEnd = CapEnd, .Positioning = rsPos, .SurfaceCategory = 0}
                For Each PP As MODgraphs.Dpoint In csa2
                    nextPart.SurfaceLine.AddVertex(New MitaRen.Vertex(PP.X, PP.Y))
                Next
                currentSurfaceSection.SectionItems.Add(nextPart)
                If currentDS.UseRightWall Then
                    Dim csa3 = currentDS.Staging(1).S(iStage).SurfaceR
                    Dim lastPart As New MitaRen.SurfaceSectionDx.SurfaceSectionItemDx() With {.CapStart = False, .CapEnd = True, .Positioning = 2, .SurfaceCategory = 0}
                    For Each PP As MODgraphs.Dpoint In csa3
                        lastPart.SurfaceLine.AddVertex(New MitaRen.Vertex(PP.X, PP.Y))
                    Next
                    currentSurfaceSection.SectionItems.Add(lastPart)
                    currentSurfaceSection.WallDepthRight = ZRight
                End If
                ' The same section object is registered in the database and attached to the stage,
                ' so both refer to one instance.
                projectDB.AddSurfaceSection(currentSurfaceSection)
                currStage.AddSurfaceSection(currentSurfaceSection)

            Next
        End Sub

        ''' <summary>
        ''' Copies the wall sections and templates already built by Project3D.DxLinkWrap into the
        ''' database; nothing is derived here.
        ''' </summary>
        Private Sub ExportWallTemplatesToProject(ByRef H As MitaRen.DeepExProject)

            For Each WsecDx In MOD_3D_Project.Project3D.DxLinkWrap.GetSectionsAsList
                projectDB.AddWallSection(WsecDx)
            Next
            For Each WtDx In MOD_3D_Project.Project3D.DxLinkWrap.GetTemplatesAsList
                projectDB.AddWallTemplate(WtDx)
            Next
        End Sub

        ''' <summary>
        ''' Wale hydraulic sections use tag kind 0 and strut hydraulic sections use kind 1, each
        ''' numbered by its own list index. That is how ExportWalesToModel,
        ''' GetWaleSegmentDXfromWale3D and GetSupportDXfromStrut3D find them again. Wale sections
        ''' take four separately defined beams, while strut sections derive all four beams from the
        ''' main strut beam.
        ''' </summary>
        Public Shared Sub ExportHydraulicSectionsToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For iii = 0 To P3.HydraulicWalers.Count - 1
                Dim hydW As MOD_HydraulicWales.HydraulicWale = P3.HydraulicWalers(iii)
                Dim hydTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetHydraulicSectionTag(iii, 0)
                Dim hydSection As New MitaRen.HydraulicSectionDx
                hydSection.Tag = hydTag
                Dim BeamMain = DeepEXBeamToHoloBeamSection(hydW.MainSection)
                Dim BeamInner = DeepEXBeamToHoloBeamSection(hydW.HYDinn)
                Dim BeamOuter = DeepEXBeamToHoloBeamSection(hydW.HYDout)
                Dim BeamTrans = DeepEXBeamToHoloBeamSection(hydW.TRANS)
                ' The component tags MAIN, HYD_INN, HYD_OUT and HYD_TRANS name the four beams
                ' inside one hydraulic section. Strut sections reuse the same four names.
                BeamMain.Tag = "MAIN"
                BeamInner.Tag = "HYD_INN"
                BeamOuter.Tag = "HYD_OUT"
                BeamTrans.Tag = "HYD_TRANS"
                hydSection.BeamMain = BeamMain
                hydSection.BeamInner = BeamInner
                hydSection.BeamOuter = BeamOuter
                hydSection.BeamTransition = BeamTrans
                H.GlobalProjectDB.AddHydraulicSection(hydSection)
            Next
            For iii = 0 To P3.HydraulicStruts.Count - 1
                Dim hydW As MOD_HydraulicStruts.HydraulicStrut = P3.HydraulicStruts(iii)
                Dim hydTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetHydraulicSectionTag(iii, 1)
                Dim hydSection As New MitaRen.HydraulicSectionDx
                hydSection.Tag = hydTag
                Dim BeamMain = DeepEXBeamToHoloBeamSection(hydW.MainStrutSection.BM)
                Dim BeamInner = DeepEXBeamToHoloBeamSection(hydW.MainStrutSection.BM)
                ' The inner and outer beams start as copies of the main beam but get a square
                ' profile from the hydraulic diameters. For example, DhydInner 0.4 with ConvDX 1
                ' gives H = Bf = 0.4. The transition beam stays identical to the main beam.
                BeamInner.H = hydW.DhydInner * MyI.ConvDX
                BeamInner.Bf = BeamInner.H
                Dim BeamOuter = DeepEXBeamToHoloBeamSection(hydW.MainStrutSection.BM)
                BeamOuter.H = hydW.Dhydraulic * MyI.ConvDX
                BeamOuter.Bf = BeamOuter.H
                Dim BeamTrans = DeepEXBeamToHoloBeamSection(hydW.MainStrutSection.BM)
                BeamMain.Tag = "MAIN"
                BeamInner.Tag = "HYD_INN"
                BeamOuter.Tag = "HYD_OUT"
                BeamTrans.Tag = "HYD_TRANS"
                hydSection.BeamMain = BeamMain
                hydSection.BeamInner = BeamInner
                hydSection.BeamOuter = BeamOuter
                hydSection.BeamTransition = BeamTrans

                Dim C As New MitaRen.StrutConnector
                C.B = hydW.StartConnector.B * MyI.ConvDX
                C.D = hydW.StartConnector.D * MyI.ConvDX
                C.Id = hydW.StartConnector.ID
                C.tP = hydW.StartConnector.tP * MyI.ConvDX
                C.Type = hydW.StartConnector.Type
                C.PlateCountStrut = hydW.StartConnector.Npl_Strut
                C.PlateCountWall = hydW.StartConnector.Npl_Start
                ' The D and B read from the source connector are replaced by half of the inner
                ' beam height, so the connector is square and sized by the inner cylinder. An
                ' inner H of 0.4 gives D = B = 0.2. Id, tP, Type and the plate counts still come
                ' from the source connector.
                C.D = BeamInner.H * 0.5
                C.B = C.D

                Dim C2 As New MitaRen.StrutConnector
                C2.B = hydW.EndConnector.B * MyI.ConvDX
                C2.D = hydW.EndConnector.D * MyI.ConvDX
                C2.Id = hydW.EndConnector.ID
                C2.tP = hydW.EndConnector.tP * MyI.ConvDX
                C2.Type = hydW.EndConnector.Type
                C2.PlateCountStrut = hydW.EndConnector.Npl_Strut
                C2.PlateCountWall = hydW.EndConnector.Npl_Start
                ' The end connector is sized the same way, so both connectors of a section always
                ' match.
                C2.D = BeamInner.H * 0.5
                C2.B = C2.D

                hydSection.ConnectorStart = C
                hydSection.ConnectorEnd = C2

                H.GlobalProjectDB.AddHydraulicSection(hydSection)
            Next
        End Sub

        ''' <summary>
        ''' Beam sections carry tag kind 1 for struts and kind 2 for steel wale sections, numbered
        ''' by list index. Kind 3 is used for wall sections, keyed by the wall tag instead of an
        ''' index. GetSupportDXfromStrut3D, ExportWaleSectionsToProject and GetBeamsFromWallSection
        ''' rebuild exactly these tags.
        ''' </summary>
        Public Shared Sub ExportBeamSectionsToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For b = 0 To P3.Struts.Count - 1
                Dim BeamD = P3.Struts(b).BM
                Dim beamTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(b, 1)
                Dim beamSs As MitaRen.BeamSectionDx = DeepEXBeamToHoloBeamSection(BeamD)
                beamSs.Tag = beamTag
                H.GlobalProjectDB.UpdateBeamSection(beamSs)
            Next

            For b = 0 To P3.WaleSections.Count - 1
                ' Only steel wale sections (Type 0) get a beam section. The index b stays the
                ' wale-section index, so the tag matches GetBeamSectionTag(i, 2) in
                ' ExportWaleSectionsToProject, with gaps where other section types sit.
                If P3.WaleSections(b).Type = 0 Then
                    Dim BeamD = P3.WaleSections(b).BM
                    Dim beamTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(b, 2)
                    Dim beamSs As MitaRen.BeamSectionDx = DeepEXBeamToHoloBeamSection(BeamD)
                    beamSs.Tag = beamTag
                    H.GlobalProjectDB.UpdateBeamSection(beamSs)
                End If
            Next

            For b = 0 To MOD_3D_Project.Project3D.WallSections.Length - 1
                ' Only wall sections whose wall type class uses a steel beam get a beam section.
                ' GetBeamsFromWallSection builds the same tag from the wall tag.
                If MOD_WallTypeClass.WallTypeClasses(MOD_3D_Project.Project3D.WallSections(b).WallTypeClassIndex).UsesSteelBeam Then
                    Dim BeamD = MOD_3D_Project.Project3D.WallSections(b).Beam
                    Dim beamTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(MOD_3D_Project.Project3D.WallSections(b).Tag, 3)
                    Dim beamSs As MitaRen.BeamSectionDx = DeepEXBeamToHoloBeamSection(BeamD)
                    beamSs.Tag = beamTag
                    H.GlobalProjectDB.UpdateBeamSection(beamSs)
                End If
            Next

        End Sub
        Private Sub ExportConcreteSectionsToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            For b = 0 To P3.WaleSections.Count - 1
                If P3.WaleSections(b).Type = 1 Then
                    Dim CDDW = P3.WaleSections(b).SL
                    Dim TagExpected As String = cl_HololensExporterDeep.DeepExLinkUtils.GetConcreteSectionTag(b, 2)
                    Dim ConcSec As MitaRen.ConcreteTypeDx = DeepEXConcSectionToHoloConcSection(CDDW)
                    ConcSec.Tag = TagExpected
                End If
            Next
        End Sub

        ''' <summary>
        ''' Creates one wale section per source entry, tagged by index. Type 0 points at the steel
        ''' beam section of the same index with a transverse angle of 90. Type 1 points at the
        ''' concrete section tag and embeds the converted concrete shape as a component. Type 2
        ''' keeps only the common fields. Clearance is scaled by ConvDX, while Beta and the beam
        ''' count are copied as stored.
        ''' </summary>
        Private Sub ExportWaleSectionsToProject(ByRef H As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            For i = 0 To P3.WaleSections.Count - 1
                Dim T = P3.WaleSections(i)
                Dim hDxSection As New MitaRen.WaleSectionDx With {.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetWaleSectionTag(i), .BeamCount = T.nBeams, .Clearance = T.Cclear * MyI.ConvDX, .isCapBeam = T.IsCapBeam, .Name = T.Name, .Type = T.Type, .VerticalRotation = T.Beta}
                Select Case P3.WaleSections(i).Type
                    Case Is = 0
                        hDxSection.BeamSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(i, 2)
                        hDxSection.useMultipleBeams = T.UseMultipleBeams
                        hDxSection.TransverseAngle = 90
                    Case Is = 1

                        hDxSection.ConcreteSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetConcreteSectionTag(i, 2)
                        hDxSection.useMultipleBeams = False
                        Dim cons = DeepEXConcSectionToHoloConcSection(P3.WaleSections(i).SL)
                        hDxSection.Components.AddComponent(cons)
                    Case Is = 2

                End Select
                projectDB.AddWaleSection(hDxSection)
            Next

        End Sub

        ''' <summary>
        ''' Copies the polyline vertices in order into vectors. The closed flag is not carried over,
        ''' so callers close the ring themselves by wrapping the index.
        ''' </summary>
        Public Shared Function GetVectorListFromPolyline(ByRef polygon As HelixPile.CalnotoCad.sPolylineType) As List(Of ValriLix.sVector3)
            Dim vecList As New List(Of ValriLix.sVector3)
            For Each item In polygon.vertex
                Dim dxv As New ValriLix.sVector3(item.x, item.y, item.z)
                vecList.Add(dxv)
            Next
            Return vecList
        End Function

        ''' <summary>
        ''' Only the first 3D surface's topo points are exported. With no surfaces, or no points on
        ''' surface 0, no collection is added at all.
        ''' </summary>
        Public Shared Sub ExportTopoPointsToModel(ByRef prj As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim currentModel As MitaRen.SiteModelDx = prj.CurrentModel
            If P3.Surfaces3D.Count > 0 Then
                If P3.Surfaces3D(0).TopoPoints IsNot Nothing Then
                    Dim topoColl As ValriLix.TopoPointCollection = P3.Surfaces3D(0).TopoPoints
                    currentModel.AddTopoPointCollection(topoColl.Points)
                End If
            End If

        End Sub


        ''' <summary>
        ''' Builds the terrain surfaces: one initial surface for the ground outside the excavation
        ''' and one surface per stage. Existing surfaces are reset first, so a repeated export does
        ''' not duplicate them. Without any 3D surface only the reset is done.
        ''' </summary>
        Public Shared Sub ExportSimple3dSurfacesToModel(ByRef prj As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim currentModel As MitaRen.SiteModelDx = prj.CurrentModel
            prj.GlobalProjectDB.ResetSurfaces()
            prj.CurrentModel.ClearAllSurfaces()
            ' The reset above still happens when there is no 3D surface, so a project without
            ' surfaces ends up with none.
            If P3.Surfaces3D.Count = 0 Then Return

            ' The outer perimeter comes from surface 0, at its first user elevation.
            Dim initialPerimeter As DeepExToHololensConverter.SimpleSurfacePerimeter = Extract3dSurfaceOuterPerimeter(P3.Surfaces3D(0), P3.Perimeters3D)
            Dim innerPerimeters As New List(Of DeepExToHololensConverter.SimpleSurfacePerimeter)
            ' innerPerimeters is filled stage by stage, one entry from the first type 1 surface.
            ' Entry iii belongs to stage iii, which is how the stage loop below reads it.
            If P3.Surfaces3D.Count > 1 Then
                For iii As Integer = 0 To currentModel.StagesList.Count - 1
                    For ii As Integer = 1 To P3.Surfaces3D.Count - 1
                        If P3.Surfaces3D(ii).Type = 1 Then
                            Dim newPerim As DeepExToHololensConverter.SimpleSurfacePerimeter = Extract3dSurfaceInnerPerimeterAtStage(P3.Surfaces3D(ii), P3.Perimeters3D, iii)
                            innerPerimeters.Add(newPerim)
                            Exit For
                        End If
                    Next
                Next
            End If

            Dim surfCounter As Integer = 0
            Dim initialSurface As MitaRen.SurfaceDx = Nothing
            Dim WBprofile As Double = 0
            Try
                ' WBprofile is the negated y dimension of the first segment of the first wall
                ' perimeter in the model. If that lookup throws, for instance because no perimeter
                ' exists, the value stays 0 and all outline offsets below collapse to the outline
                ' itself.
                WBprofile = -currentModel.GetWallPerimeterByIndex(0).GetWallSegmentByIndex(0).Dimension.y
            Catch ex As Exception

            End Try


            ' Holds, for each outline edge, the vertices lying along that edge of the ground
            ' terrain. Entry ii is used by the stage loop to stitch edge ii of each stage floor to
            ' the ground.
            Dim dtmGenTriangleList As New List(Of List(Of ValriLix.Dtm.sDtmVertexL))
            Dim initialPolyline As HelixPile.CalnotoCad.sPolylineType = Nothing
            Dim initialPolylineOffset As HelixPile.CalnotoCad.sPolylineType = Nothing

            Dim baseSurface As HelixPile.CalnotoCad.sPolylineType = Nothing
            If currentModel.GetStageByIndex(0) IsNot Nothing Then
                Dim dtm0 As ValriLix.Dtm.sDtmLite = Nothing
                ' The full DTM path is taken only when the project flag is set and topo points
                ' were exported. Otherwise the generator path below triangulates only the
                ' perimeter nodes.
                If MOD_3D_Project.Project3D.fl_ExportFullDTM And prj.CurrentModel.PointCollections.Count > 0 Then
                    Dim temporaryDtm = P3.Surfaces3D(0).GetDtm
                    Dim listTopos As List(Of ValriLix.Entities.sTopoPoint) = prj.CurrentModel.ActivePoints().Points
                    If innerPerimeters IsNot Nothing Then
                        If innerPerimeters.Count > 0 Then
                            ' Only the stage 0 outline shapes the initial terrain.
                            initialPolyline = GeneratePolylineFromSurfacePerimeter(prj, innerPerimeters(0))
                            initialPolyline.closed = True
                        End If
                    End If
                    If initialPolyline IsNot Nothing Then
                        ' Offsets smaller than 1e-5 in magnitude are treated as zero, and the
                        ' unshifted outline object is reused as is.
                        If Math.Abs(WBprofile) > 0.00001 Then
                            initialPolylineOffset = initialPolyline.calcOffset(WBprofile)
                        Else
                            initialPolylineOffset = initialPolyline
                        End If

                        initialPolylineOffset.closed = True
                    End If

                    Dim dtmBase As ValriLix.Dtm.sDtm
                    ' Without an initial surface, the ground is triangulated from the exported
                    ' topo points. Otherwise surface 0's own DTM is used.
                    If P3.InitialSurface Is Nothing Then
                        dtmBase = New sDtm
                        dtmBase.importFromTopoPoints(listTopos)
                        dtmBase.Triangulate()
                    Else
                        dtmBase = P3.Surfaces3D(0).GetDtm()
                    End If

                    If initialPolylineOffset IsNot Nothing Then
                        Dim vertOffsetPerim As List(Of ValriLix.sVector3) = GetVectorListFromPolyline(initialPolylineOffset)
                        For i = 0 To vertOffsetPerim.Count - 1
                            Dim V0 As New sDtmVertexL With {
                            .x = vertOffsetPerim(i).x,
                            .y = vertOffsetPerim(i).y,
                            .Name = "V" & i
                        }
                            Dim V1 As New sDtmVertexL With {
                            .x = vertOffsetPerim((i + 1) Mod vertOffsetPerim.Count).x,
                            .y = vertOffsetPerim((i + 1) Mod vertOffsetPerim.Count).y,
                            .Name = "V" & i + 1
                        }
                            ' Each edge runs from vertex i to vertex i+1 and wraps to vertex 0 at
                            ' the end, so a 4-vertex outline yields 4 edges. The vertex list
                            ' returned by SplitByLine is stored per edge for the stitching step.
                            dtmGenTriangleList.Add(dtmBase.SplitByLine(V0, V1, True, True, False))
                        Next
                        ' The whole polygon is split as well, so that the outline lies along
                        ' triangle edges before triangles are switched on or off.
                        dtmBase.SplitByPolygon(GetVectorListFromPolyline(initialPolylineOffset), True)
                    End If
                    ' Two lite copies of the same split terrain are made. dtm1 keeps the outside
                    ' active and becomes the initial surface (category 0). dtm0 keeps the inside
                    ' active and later becomes stage 0's surface.
                    Dim dtm1 = dtmBase.generateDTMlite
                    dtm1.normalizeTriangles(True)
                    If initialPolylineOffset IsNot Nothing Then
                        SetTriangleActivationInsidePerimeter(dtm1, initialPolylineOffset, False)
                    End If
                    Dim testSurface As New MitaRen.SurfaceDx
                    testSurface.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetSurfaceTagByIndex(surfCounter)
                    testSurface.SurfaceCategory = 0
                    testSurface.Terrain = dtm1
                    testSurface.Name = testSurface.Tag
                    initialSurface = testSurface
                    ' surfCounter numbers every surface tag in creation order, so the initial
                    ' surface, when one exists, takes index 0.
                    surfCounter += 1
                    prj.GlobalProjectDB.AddSurface(testSurface)

                    dtm0 = dtmBase.generateDTMlite
                    dtm0.normalizeTriangles(True)
                    If initialPolylineOffset IsNot Nothing Then
                        SetTriangleActivationInsidePerimeter(dtm0, initialPolylineOffset, True)
                    End If

                Else
                    ' Generator path. The outer perimeter nodes seed the triangulation and form
                    ' its outer bound. If the stage 0 outline has at least two nodes, its offset
                    ' nodes are added, the terrain is triangulated, the inside is deactivated and
                    ' each outline edge is stored as a two-vertex list. With no inner outline, no
                    ' initial surface is created.
                    Dim triGen As New HelixPile.CalnotoCad.deepSectionGenerator
                    baseSurface = AddNodesToTriangleGenerator(prj, triGen, initialPerimeter)
                    triGen.outerBound = baseSurface
                    If innerPerimeters.Count > 0 Then
                        If innerPerimeters(0).NodeTags.Count > 1 Then
                            initialPolyline = AddNodesWithOffsetToTriangleGenerator(prj, triGen, innerPerimeters(0), WBprofile)
                            initialPolyline.closed = True
                            triGen.generateSimpleDTM = True
                            ' GenerateDTM returns an empty DTM when triangulation fails, so the
                            ' surface below may be empty but is still registered.
                            Dim component1 As ValriLix.Dtm.sDtmLite = GenerateDTM(triGen, surfCounter)
                            component1.normalizeTriangles(True)
                            For ii As Integer = 0 To initialPolyline.vertex.Count - 1
                                Dim V0 As New sDtmVertexL With {
                                    .x = initialPolyline.vertex(ii).x,
                                    .y = initialPolyline.vertex(ii).y
                            }
                                Dim V1 As New sDtmVertexL With {
                                    .x = initialPolyline.vertex((ii + 1) Mod initialPolyline.vertex.Count).x,
                                    .y = initialPolyline.vertex((ii + 1) Mod initialPolyline.vertex.Count).y
                            }
                                ' Here each stored edge holds only its two end vertices, so
                                ' stitching later adds a single triangle per edge from those
                                ' vertices.
                                dtmGenTriangleList.Add(New List(Of ValriLix.Dtm.sDtmVertexL)({V0, V1}))
                            Next
                            SetTriangleActivationInsidePerimeter(component1, initialPolyline, False)
                            Dim testSurface As New MitaRen.SurfaceDx
                            testSurface.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetSurfaceTagByIndex(surfCounter)
                            testSurface.SurfaceCategory = 0
                            testSurface.Terrain = component1
                            testSurface.Name = testSurface.Tag
                            initialSurface = testSurface
                            surfCounter += 1
                            prj.GlobalProjectDB.AddSurface(testSurface)
                        End If
                    End If

                End If

                ' Builds one surface per stage, all in category 2. Stage 0 reuses dtm0 when the
                ' full DTM path ran. Every other case triangulates the stage outline offset by 90%
                ' of WBprofile as a breakline, bounded by a further 10% offset, which together
                ' give about the full WBprofile offset used for the initial surface's hole.
                Dim surfacesToAdd As New List(Of MitaRen.SurfaceDx)
                For iii As Integer = 0 To currentModel.StagesList.Count - 1
                    If currentModel.GetStageByIndex(iii) IsNot Nothing Then
                        Dim currentSurface As MitaRen.SurfaceDx
                        If iii = 0 And dtm0 IsNot Nothing Then
                            currentSurface = New MitaRen.SurfaceDx With {
                                    .Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetSurfaceTagByIndex(surfCounter),
                                    .SurfaceCategory = 2,
                                    .Terrain = dtm0
                                }
                            currentSurface.Name = currentSurface.Tag
                        Else
                            Dim trigen As New HelixPile.CalnotoCad.deepSectionGenerator
                            If innerPerimeters.Count > 0 Then
                                ' innerPerimeters has one entry per stage when it is not empty, so
                                ' index iii is always valid here.
                                initialPolyline = AddNodesWithOffsetToTriangleGenerator(prj, trigen, innerPerimeters(iii), WBprofile * 0.9)
                                If initialPolyline IsNot Nothing Then
                                    trigen.breaklineEntitiesSource.Add(initialPolyline)
                                    trigen.outerBound = initialPolyline.calcOffset(WBprofile * 0.1)
                                    trigen.generateSimpleDTM = True
                                End If

                            End If
                            Dim component1 As ValriLix.Dtm.sDtmLite = GenerateDTM(trigen, surfCounter)

                            ' Stitches the stage floor to the ground. For outline edge ii, two
                            ' vertices are added at the stage altitude, followed by copies of the
                            ' ground vertices stored for that edge. Triangles then fan from
                            ' consecutive ground vertices to the first floor vertex, closed by one
                            ' triangle to the second. Example: floor vertices 10 and 11 and ground
                            ' copies 12, 13 and 14 give (12,13,10), (13,14,10) and (10,14,11).
                            If dtmGenTriangleList.Count > 0 And If(initialPolyline IsNot Nothing, True, False) Then
                                For ii As Integer = 0 To initialPolyline.vertex.Count - 1
                                    Dim nxVert As New sDtmVertexL With {
                                .x = initialPolyline.vertex(ii).x,
                                .y = initialPolyline.vertex(ii).y,
                                .z = innerPerimeters(iii).Altitude
                                }
                                    ' Each new id is set to the current list count, so a vertex's
                                    ' id equals its index, which the triangle indices rely on.
                                    nxVert.id = component1.vertexList.Count
                                    component1.vertexList.Add(nxVert)
                                    Dim modInd As Integer = (ii + 1) Mod initialPolyline.vertex.Count

                                    Dim nxVert2 As New sDtmVertexL With {
                                .x = initialPolyline.vertex(modInd).x,
                                .y = initialPolyline.vertex(modInd).y,
                                .z = innerPerimeters(iii).Altitude
                                }
                                    nxVert2.id = component1.vertexList.Count
                                    component1.vertexList.Add(nxVert2)
                                    Dim lastInd As Integer = component1.vertexList.Count
                                    ' Edges beyond the stored lists get no ground vertices, and
                                    ' only the closing triangle is added for them.
                                    If ii < dtmGenTriangleList.Count Then
                                        For Each item In dtmGenTriangleList(ii)
                                            Dim newVert3 As sDtmVertexL = item.getClone()
                                            newVert3.id = component1.vertexList.Count
                                            component1.vertexList.Add(newVert3)
                                        Next
                                    End If
                                    For jj As Integer = lastInd + 1 To component1.vertexList.Count - 1
                                        Dim T As New sDtmTriangleL() With {.v0 = jj - 1, .v1 = jj, .v2 = nxVert.id, .id = component1.triangleList.Count, .isActive = True}
                                        component1.triangleList.Add(T)
                                    Next
                                    Dim T2 As New sDtmTriangleL() With {.v0 = nxVert.id, .v1 = component1.vertexList.Count - 1, .v2 = nxVert2.id, .id = component1.triangleList.Count, .isActive = True}
                                    component1.triangleList.Add(T2)
                                Next
                            End If
                            ' Triangles whose centroid lies inside the outline offset by a further
                            ' 10% of WBprofile are activated; all others are deactivated.
                            If initialPolyline IsNot Nothing Then
                                Dim offSurf As HelixPile.CalnotoCad.sPolylineType = initialPolyline.calcOffset(WBprofile * 0.1)
                                SetTriangleActivationInsidePerimeter(component1, offSurf, True)
                            End If

                            component1.normalizeTriangles(True)
                            currentSurface = New MitaRen.SurfaceDx With {
                                .Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetSurfaceTagByIndex(surfCounter),
                                .SurfaceCategory = 2,
                                .Terrain = component1
                            }
                            currentSurface.Name = currentSurface.Tag
                        End If
                        ' Every stage surface is added to the database and to surfacesToAdd in the
                        ' same order, and the counter keeps the tags unique.
                        surfacesToAdd.Add(currentSurface)
                        prj.GlobalProjectDB.AddSurface(currentSurface)
                        surfCounter += 1
                    End If
                Next
                ' Each stage receives the shared initial surface plus the stage surface at the
                ' same list position. The same initialSurface object is attached to every stage.
                For iii As Integer = 0 To currentModel.StagesList.Count - 1
                    Dim currentStage As MitaRen.StageDx = currentModel.StagesList(iii)
                    If surfacesToAdd.Count > iii Then
                        If initialSurface IsNot Nothing Then
                            currentStage.AddSurface(initialSurface)
                        End If
                        If surfacesToAdd(iii) IsNot Nothing Then
                            currentStage.AddSurface(surfacesToAdd(iii))
                        End If

                    End If
                Next
            End If
        End Sub

        Public Shared Sub ExportFull3dSurfacesToModel(ByRef prj As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)


        End Sub

        ''' <summary>
        ''' Node positions are looked up in the project database by tag, but z is replaced by the
        ''' perimeter altitude, so the polyline is flat.
        ''' </summary>
        Public Shared Function GeneratePolylineFromSurfacePerimeter(ByRef prj As MitaRen.DeepExProject, ByRef perim As DeepExToHololensConverter.SimpleSurfacePerimeter) As HelixPile.CalnotoCad.sPolylineType
            Dim polylineSurf As New HelixPile.CalnotoCad.sPolylineType
            For i As Integer = 0 To perim.NodeTags.Count - 1
                Dim currentNodeDx As MitaRen.Vertex = prj.GlobalProjectDB.GetNodeByTag(perim.NodeTags(i))
                Dim currentNodeTag As String = perim.NodeTags(i)
                Dim currentNodeDeep As New HelixPile.CalnotoCad.sVertexType(currentNodeDx.x, currentNodeDx.y, perim.Altitude)
                polylineSurf.addVertex(currentNodeDeep)
            Next
            Return polylineSurf
        End Function

        ''' <summary>
        ''' Builds a flat polyline at the perimeter altitude, and each node also becomes a named
        ''' topo point in the generator. Tags not found in the database are skipped for both, so the
        ''' polyline and the point list stay in step.
        ''' </summary>
        Public Shared Function AddNodesToTriangleGenerator(ByRef prj As MitaRen.DeepExProject, ByRef trigen As HelixPile.CalnotoCad.deepSectionGenerator, ByRef perim As DeepExToHololensConverter.SimpleSurfacePerimeter) As HelixPile.CalnotoCad.sPolylineType
            Dim polylineSurf As New HelixPile.CalnotoCad.sPolylineType
            For i As Integer = 0 To perim.NodeTags.Count - 1
                Dim currentNodeDx As MitaRen.Vertex = prj.GlobalProjectDB.GetNodeByTag(perim.NodeTags(i))
                If currentNodeDx Is Nothing Then
                    Continue For
                End If
                Dim currentNodeTag As String = perim.NodeTags(i)
                Dim currentNodeDeep As New HelixPile.CalnotoCad.sVertexType(currentNodeDx.x, currentNodeDx.y, perim.Altitude)
                Dim currentTP As CalnotoCad.sTopoPointType = New CalnotoCad.sTopoPointType With {.name = currentNodeTag, .position = currentNodeDeep}
                polylineSurf.addVertex(currentNodeDeep)
                trigen.pointArray.Add(currentTP)
            Next
            Return polylineSurf
        End Function

        ''' <summary>
        ''' Builds the flat closed outline, offsets it by offs, and adds the offset vertices as topo
        ''' points named after their nodes.
        ''' </summary>
        Public Shared Function AddNodesWithOffsetToTriangleGenerator(ByRef prj As MitaRen.DeepExProject, ByRef trigen As HelixPile.CalnotoCad.deepSectionGenerator, ByRef perim As DeepExToHololensConverter.SimpleSurfacePerimeter, ByVal offs As Double) As HelixPile.CalnotoCad.sPolylineType
            Dim polylineSurf As New HelixPile.CalnotoCad.sPolylineType
            For i As Integer = 0 To perim.NodeTags.Count - 1
                Dim currentNodeDx As MitaRen.Vertex = prj.GlobalProjectDB.GetNodeByTag(perim.NodeTags(i))
                If currentNodeDx Is Nothing Then
                    Continue For
                End If
                Dim currentNodeDeep As New HelixPile.CalnotoCad.sVertexType(currentNodeDx.x, currentNodeDx.y, perim.Altitude)

                polylineSurf.addVertex(currentNodeDeep)
            Next
            polylineSurf.closed = True
            Dim polylineOffset As HelixPile.CalnotoCad.sPolylineType = polylineSurf.calcOffset(offs)
            If polylineOffset Is Nothing Then
                Return Nothing
            End If
            polylineOffset.closed = True
            Dim cntTopos As Integer = -1
            ' The second pass pairs the k-th found node with offset vertex k, so the offset must
            ' return one vertex per input vertex in the same order. Skipped tags do not advance
            ' cntTopos, which keeps the pairing aligned. A Nothing offset has already ended the
            ' method, and callers check for that result.
            For ii As Integer = 0 To perim.NodeTags.Count - 1
                Dim currentNodeTag As String = perim.NodeTags(ii)
                Dim currentNodeDx As MitaRen.Vertex = prj.GlobalProjectDB.GetNodeByTag(perim.NodeTags(ii))
                If currentNodeDx Is Nothing Then
                    Continue For
                End If
                cntTopos += 1
                Dim currentTP As CalnotoCad.sTopoPointType = New CalnotoCad.sTopoPointType With {.name = currentNodeTag, .position = New CalnotoCad.sVertexType(polylineOffset.vertex(cntTopos).x, polylineOffset.vertex(cntTopos).y, perim.Altitude)}
                trigen.pointArray.Add(currentTP)
            Next
            Return polylineOffset
        End Function

        ''' <summary>
        ''' Converts the generator through ConvertTrigenClasses, triangulates it in process and maps
        ''' the result to the ValriLix type. A Nothing result, or any exception, leaves the empty
        ''' sDtmLite created at the start, and an exception only produces a beep. Callers therefore
        ''' always receive an object, never Nothing.
        ''' </summary>
        Public Shared Function GenerateDTM(ByRef trigen As HelixPile.CalnotoCad.deepSectionGenerator, index As Integer) As ValriLix.Dtm.sDtmLite

            Dim resDTM As New ValriLix.Dtm.sDtmLite
            Dim triangulatorConnector = New dxSectionTriangulator.CalnotoCadExtras.TriangulatorConnector()

            ' I do this to avoid casting libraries, hence enable dynamic compatibility
            Dim trigen2 As HelixPile.CalnotoCad.deepSectionGenerator = sectionTriangulatorDeep.ConvertTrigenClasses(trigen)
            Try
                Dim dtm2 As HelixPile.CalnotoCad.sDtmLite = triangulatorConnector.TriangulateUnattended(trigen2)
                If dtm2 IsNot Nothing Then
                    Dim dtm1 As ValriLix.Dtm.sDtmLite = ConvertDtmToDeepExLinkDtm(dtm2)
                    resDTM = dtm1
                End If

            Catch ex As Exception
                Beep()
            End Try
            Return resDTM
        End Function

        ''' <summary>
        ''' Maps between two classes of the same name by XML serialisation. The CalnotoCad DTM is
        ''' written to a memory stream, the position is rewound, and the stream is read back as the
        ''' ValriLix type. By default both roots carry the class name, so this works for every
        ''' member that both classes serialise under the same name; any other member keeps its
        ''' default.
        ''' </summary>
        Public Shared Function ConvertDtmToDeepExLinkDtm(ByRef dtmtri As HelixPile.CalnotoCad.sDtmLite) As ValriLix.Dtm.sDtmLite
            Dim xs1 As New Xml.Serialization.XmlSerializer(GetType(HelixPile.CalnotoCad.sDtmLite))
            Dim thisStream As New System.IO.MemoryStream()
            Dim thisSw As New System.IO.StreamWriter(thisStream)
            xs1.Serialize(thisSw, dtmtri)
            thisStream.Position = 0
            Dim xs2 As New Xml.Serialization.XmlSerializer(GetType(ValriLix.Dtm.sDtmLite))
            Dim thisSr As New System.IO.StreamReader(thisStream)
            Return xs2.Deserialize(thisSr)
        End Function


        Private Function GenerateDTMwithFilesObsolete(ByRef trigen As HelixPile.CalnotoCad.deepSectionGenerator, index As Integer) As ValriLix.Dtm.sDtmLite
            Dim docFolder As String = MOD_ScratchWriter.GetDeepEXDocumentsFolder()
            Dim fullPath As String = docFolder & "\" & ModMain.TemporaryFilesDirectory & "SURF_" & index.ToString("D2") & ".trigen"
            If My.Computer.FileSystem.FileExists(fullPath) Then
                My.Computer.FileSystem.DeleteFile(fullPath)
            End If
            If My.Computer.FileSystem.FileExists(fullPath & ".dtmtri") Then
                My.Computer.FileSystem.DeleteFile(fullPath & ".dtmtri")
            End If
            Dim resultDtm As New ValriLix.Dtm.sDtmLite
            trigen.exportToXML(fullPath)
            Dim currentRunnerPath As String = ModMain.ParentDirectory & "3DEEP\dxSectionTriangulator.exe"
            Try
                Call Shell(currentRunnerPath & " --input """ & fullPath & """ --output """ & fullPath & ".dtmtri""", AppWinStyle.Hide, True)
                resultDtm = ValriLix.Dtm.sDtmLite.importFromXML(fullPath & ".dtmtri")
            Catch ex As Exception
                Beep()
                Return Nothing
            End Try
            Return resultDtm
        End Function

        ''' <summary>
        ''' Every triangle's flag is overwritten. A triangle whose 2D centroid falls inside the
        ''' polygon gets setActive, and every other triangle gets the opposite value. A triangle
        ''' that straddles the boundary is judged by its centroid alone, which is why callers split
        ''' the terrain along the outline first.
        ''' </summary>
        Public Shared Sub SetTriangleActivationInsidePerimeter(ByRef dtm As ValriLix.Dtm.sDtmLite, ByRef perimeter As HelixPile.CalnotoCad.sPolylineType, ByVal setActive As Boolean)
            For Each T As ValriLix.Dtm.sDtmTriangleL In dtm.triangleList
                Dim trCenter3 As ValriLix.Dtm.sDtmVertexL = T.GetCentroid2D(dtm.vertexList)
                Dim trCenter As New HelixPile.CalnotoCad.sVertexType(trCenter3.x, trCenter3.y, 0)
                ' The polygon is copied into coordinate arrays in the format pointInPolygon takes.
                ' An empty perimeter gives empty arrays.
                Dim arrayX(perimeter.vertex.Count - 1) As Double
                Dim arrayY(perimeter.vertex.Count - 1) As Double
                For ii As Integer = 0 To arrayX.Length - 1
                    arrayX(ii) = perimeter.vertex(ii).x
                    arrayY(ii) = perimeter.vertex(ii).y
                Next

                If ValriLix.Dtm.sDtm.pointInPolygon(arrayX, arrayY, trCenter3.x, trCenter3.y) Then
                    T.isActive = setActive
                Else
                    T.isActive = Not setActive
                End If
            Next
        End Sub

        ''' <summary>
        ''' Uses the same centroid test, but only triangles inside the polygon change. Outside flags
        ''' are left as they were, so several perimeters can be applied one after another.
        ''' </summary>
        Public Shared Sub SetTriangleActivationInsidePerimeterAdditive(ByRef dtm As ValriLix.Dtm.sDtmLite, ByRef perimeter As HelixPile.CalnotoCad.sPolylineType, ByVal setActive As Boolean)
            For Each T As ValriLix.Dtm.sDtmTriangleL In dtm.triangleList
                Dim trCenter3 As ValriLix.Dtm.sDtmVertexL = T.GetCentroid2D(dtm.vertexList)
                Dim trCenter As New HelixPile.CalnotoCad.sVertexType(trCenter3.x, trCenter3.y, 0)
                Dim arrayX(perimeter.vertex.Count - 1) As Double
                Dim arrayY(perimeter.vertex.Count - 1) As Double
                For ii As Integer = 0 To arrayX.Length - 1
                    arrayX(ii) = perimeter.vertex(ii).x
                    arrayY(ii) = perimeter.vertex(ii).y
                Next

                If ValriLix.Dtm.sDtm.pointInPolygon(arrayX, arrayY, trCenter3.x, trCenter3.y) Then
                    T.isActive = setActive
                End If
            Next
        End Sub

        ''' <summary>
        ''' An outline stored as node tags in order, plus one elevation that is applied to every
        ''' vertex when a polyline or topo points are built from it.
        ''' </summary>
        Public Class SimpleSurfacePerimeter
            Public NodeTags As New List(Of String)
            Public Altitude As Double
        End Class


        ''' <summary>
        ''' Altitude is Zuser(0). Node tags are added only when the surface uses a perimeter and
        ''' that perimeter is found; otherwise the result has no tags and yields an empty outline.
        ''' </summary>
        Public Shared Function Extract3dSurfaceOuterPerimeter(ByRef S As MOD_Surfaces3D.Surface3D, ByRef P3 As List(Of MOD_Perimeters3D.Perimeter3D)) As SimpleSurfacePerimeter
            Dim res As New SimpleSurfacePerimeter
            res.Altitude = S.Zuser(0)
            If S.UsePerimeter Then
                Dim currentPerimeter As MOD_Perimeters3D.Perimeter3D = MOD_Perimeters3D.Perimeter3D.ReturnFromIndex(P3, S.iPER)
                If currentPerimeter IsNot Nothing Then
                    Dim nodeTagList As List(Of String) = ExtractNodeTagsFromPerimeter3D(currentPerimeter)
                    For Each nodeTag As String In nodeTagList
                        res.NodeTags.Add(nodeTag)
                    Next
                End If
            End If
            Return res
        End Function

        Public Shared Function Extract3dSurfaceInnerPerimeterAtStage(ByRef S As MOD_Surfaces3D.Surface3D, ByRef P3 As List(Of MOD_Perimeters3D.Perimeter3D), ByRef MyStageNumber As Integer) As SimpleSurfacePerimeter
            Dim res As New SimpleSurfacePerimeter
            ' The stage index is clamped first to the bound of IsActive and then to that of Zuser.
            ' For example, stage 7 with IsActive up to 5 and Zuser up to 3 reads Zuser(3). Without
            ' UserZ the altitude stays 0.
            Dim S_Index As Integer = Math.Min(MyStageNumber, S.IsActive.GetUpperBound(0))
            res.Altitude = 0
            If S.UserZ Then
                Dim zIndex As Integer = Math.Min(S_Index, S.Zuser.GetUpperBound(0))
                res.Altitude = S.Zuser(zIndex)

            End If
            If S.UsePerimeter Then
                Dim currentPerimeter As MOD_Perimeters3D.Perimeter3D = MOD_Perimeters3D.Perimeter3D.ReturnFromIndex(P3, S.iPER)
                If currentPerimeter IsNot Nothing Then
                    Dim nodeTagList As List(Of String) = ExtractNodeTagsFromPerimeter3D(currentPerimeter)
                    For Each nodeTag As String In nodeTagList
                        res.NodeTags.Add(nodeTag)
                    Next
                End If
            End If
            Return res
        End Function

        ''' <summary>
        ''' Tag i is built from N1(i) and IsVAR(i) with the same scheme ExportNodesToProject uses,
        ''' so these tags resolve to the exported nodes.
        ''' </summary>
        Public Shared Function ExtractNodeTagsFromPerimeter3D(ByRef P As MOD_Perimeters3D.Perimeter3D) As List(Of String)
            Dim res As New List(Of String)
            For i As Integer = 0 To P.PTS.Count - 1
                Dim nodeTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetNodeTag(P.N1(i), P.IsVAR(i))
                res.Add(nodeTag)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Adds one bearing plate type per source plate, converted by
        ''' GetBearingPlateTypeDXfromBearingPlate. No stage data is set for plates.
        ''' </summary>
        Public Shared Sub ExportBearingPlateTypesToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim footings As List(Of MOD_SlopeStabl.BearingPlate) = P3.BearingPlates
            For Each footE In footings
                Dim FT As MitaRen.BearingPlateDX = GetBearingPlateTypeDXfromBearingPlate(footE)
                currentModel.AddBearingPlate(FT)
            Next
        End Sub

        ''' <summary>
        ''' Exports project footings first, then the footings of buildings that do not use a base
        ''' slab. Footings of buildings with a base slab are not exported. Every converted footing
        ''' gets its active stages clipped to the model's last stage.
        ''' </summary>
        Public Shared Sub ExportFootingsToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim footings As List(Of MOD_Footings.Footing) = P3.Footings
            Dim maxStageIndex As Integer = currentModel.StagesList.Count - 1
            Dim cnt As Integer
            For Each footE In P3.Footings
                Dim FT As MitaRen.FootingsDx = GetFootingDXfromFooting3D(footE, P3)
                If Not FT Is Nothing Then
                    currentModel.AddFooting(FT)
                    currentModel.SetFootingActiveStagesByIndex(FT, footE.ReturnListOfActiveStages(maxStageIndex))
                    cnt += 1
                End If
            Next
            For Each currentBuild As MOD_Buildings.Building In P3.Buildings
                If Not currentBuild.UseBaseSlab Then
                    For Each fE As MOD_Footings.Footing In currentBuild.Foot
                        Dim FT As MitaRen.FootingsDx = GetFootingDXfromFooting3D(fE, P3)
                        If Not FT Is Nothing Then
                            currentModel.AddFooting(FT)
                            currentModel.SetFootingActiveStagesByIndex(FT, fE.ReturnListOfActiveStages(maxStageIndex))
                            cnt += 1
                        End If
                    Next

                End If
            Next
        End Sub

        Public Shared Sub ExportBuildingsToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim maxStageIndex As Integer = currentModel.StagesList.Count - 1
            ' A project flag selects one of two modes. In the first, buildings become wall
            ' segments appended to the first wall perimeter of the model, with the azimuth in
            ' Rotation.x and no stage data. In the second, they become BuildingDx objects with
            ' their own active stages. Both modes tag buildings BUILD_000, BUILD_001 and so on.
            If MOD_3D_Project.Project3D.fl_ExportBuildingsAsWallSegments Then
                ' This mode depends on at least one wall perimeter having been exported, since
                ' segments are docked to perimeter 0.
                Dim dockWP As MitaRen.WallPerimeterDx = currentModel.GetWallPerimeterByIndex(0)
                Dim cntBuilds As Integer = 0
                For Each BLD As MOD_Buildings.Building In P3.Buildings
                    Dim S As New MitaRen.WallSegmentDx With {
                        .Tag = String.Format("BUILD_{0:000}", cntBuilds),
                        .Dimension = New MitaRen.Vertex(BLD.Xwidth, BLD.Ywidth, BLD.GetBuildingHeight),
                        .useSingleSection = True
                    }
                    Dim segDx As MitaRen.WallSegmentDx = S
                    segDx.Transform.Position = BLD.GetBaseNode
                    segDx.Transform.Rotation.x = BLD.GetAzimuth
                    dockWP.AddSegment(segDx)
                    cntBuilds += 1
                Next
            Else


                Dim cntBuilds As Integer = 0
                For Each BLD As MOD_Buildings.Building In P3.Buildings
                    Dim currentBuilding As New MitaRen.BuildingDx With {.BuildingType = BLD.BuildingType, .Name = BLD.Name, .Tag = String.Format("BUILD_{0:000}", cntBuilds), .Dimension = New MitaRen.Vertex(BLD.Xwidth, BLD.Ywidth, BLD.GetBuildingHeight)}
                    With currentBuilding
                        .Transform.Position = BLD.GetBaseNode
                        ' The position is raised by the building height, so z marks the top of the
                        ' building.
                        .Transform.Position.z += BLD.GetBuildingHeight
                        Dim locPerimeter As List(Of MitaRen.Vertex) = BLD.GeneratePerimeterNodes(True)

                        .Transform.Rotation.z = BLD.GetAzimuth
                        ' The plan perimeter is rotated by the negative of the azimuth that is
                        ' stored in Rotation.z.
                        .AddPerimeterByVertexList(RotateVertexList(locPerimeter, -.Transform.Rotation.z))
                        currentModel.AddBuilding(currentBuilding)
                        currentModel.SetBuildingActiveStagesByIndex(currentBuilding, BLD.ReturnListOfActiveStages(maxStageIndex))
                    End With
                    cntBuilds += 1
                Next
            End If


            ' Extruded structures are exported in both modes, after the buildings.
            ExportExtrudedStructuresToModel(currentModel, P3)
        End Sub

        ''' <summary>
        ''' Clears the existing graphs and then, only when the frame is calculated, builds one graph
        ''' per wale and stage. The loop ends at the first wale without results, so later wales get
        ''' no graphs. Axes that take before and after values are given the i and j arrays of each
        ''' stage result.
        ''' </summary>
        Public Shared Sub ExportResultsToModel(ByRef currentProject As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            currentProject.CurrentModel.ResetResultGraphs()
            If P3.Frame3DisCalculated Then
                For ii As Integer = 0 To P3.WaleSegments.Count - 1
                    Dim waleSeg = P3.WaleSegments(ii)
                    Dim res As MOD_Wales3D.WaleSegment.WalerBeamResults = waleSeg.MyWaler
                    If res.RES Is Nothing Then
                        Exit For
                    End If
                    ' The wale must already be in the model under the same tag, because its
                    ' position and rotation are copied onto the graph.
                    Dim dxWale As MitaRen.WaleSegmentDx = currentProject.CurrentModel.GetWaleSegmentByTag(waleSeg.Tag)
                    For jj = 0 To res.RES.Length - 1
                        Dim currRes As MOD_Wales3D.WaleSegment.WalerBeamStageResults = res.RES(jj)
                        Dim currentGraph As New MitaRen.GraphDx() With {.MainAxisIndex = 0}
                        ' Tag example: wale WL1 at stage 2 gives GRAPH_WL1_STAGE_2.
                        currentGraph.Tag = String.Format("GRAPH_{0}_STAGE_{1}", waleSeg.Tag, jj)
                        currentGraph.StageIndex = jj
                        currentGraph.ParentTag = waleSeg.Tag
                        With currentGraph
                            .Transform.Position = dxWale.Transform.Position.Clone
                            .Transform.Rotation = dxWale.Transform.Rotation
                            Dim currentAxis As New MitaRen.GraphAxisDx With {.Name = "Position along Wale", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitL, .Direction = 0, .hasUniqueValues = True, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.L}
                            ' The position axis holds the wale's station values res.l, which are
                            ' shared by all stages; each value axis below uses the stage's own
                            ' arrays.
                            currentAxis.SetValues(res.l)
                            .Axes.Add(currentAxis)
                            Dim currentAxisW As New MitaRen.GraphAxisDx With {.Name = "Line load", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitF & "/" & MOD_3D_Project.Project3D.GeneralInfo.UnitL, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.W}
                            currentAxisW.SetValues(currRes.wi, currRes.wj)
                            .Axes.Add(currentAxisW)
                            Dim currentAxisQL As New MitaRen.GraphAxisDx With {.Name = "Point load", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitF, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.QL}
                            currentAxisQL.SetValues(currRes.QL)
                            .Axes.Add(currentAxisQL)
                            Dim currentAxisM As New MitaRen.GraphAxisDx With {.Name = "Moment", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitM, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.M}
                            currentAxisM.SetValues(currRes.MI, currRes.MJ)
                            .Axes.Add(currentAxisM)
                            Dim currentAxisV As New MitaRen.GraphAxisDx With {.Name = "Shear", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitF, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.V}
                            currentAxisV.SetValues(currRes.VI, currRes.VJ)
                            .Axes.Add(currentAxisV)
                            Dim currentAxisP As New MitaRen.GraphAxisDx With {.Name = "Axial load", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitF, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.P}
                            currentAxisP.SetValues(currRes.PI, currRes.PJ)
                            .Axes.Add(currentAxisP)
                            Dim currentAxisDY As New MitaRen.GraphAxisDx With {.Name = "Deflection", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitD, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.DY}
                            currentAxisDY.SetValues(currRes.DYI, currRes.DYJ)
                            .Axes.Add(currentAxisDY)
                            Dim currentAxisMcap As New MitaRen.GraphAxisDx With {.Name = "Mcap", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitM, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.Mcap}
                            currentAxisMcap.SetValues(currRes.McapL, currRes.McapR)
                            .Axes.Add(currentAxisMcap)
                            Dim currentAxisVcap As New MitaRen.GraphAxisDx With {.Name = "Vcap", .UnitName = MOD_3D_Project.Project3D.GeneralInfo.UnitF, .hasBeforeAfterValues = True, .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.Vcap}
                            currentAxisVcap.SetValues(currRes.VcapL, currRes.VcapR)
                            .Axes.Add(currentAxisVcap)
                            Dim currentAxisStr As New MitaRen.GraphAxisDx With {.Name = "Stress check", .UnitName = " ", .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.StrChk}
                            currentAxisStr.SetValues(currRes.StressCheck)
                            .Axes.Add(currentAxisStr)
                            Dim currentAxisStrM As New MitaRen.GraphAxisDx With {.Name = "Stress check M", .UnitName = " ", .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.StrChkM}
                            currentAxisStrM.SetValues(currRes.StressCheckM)
                            .Axes.Add(currentAxisStrM)

                            Dim currentAxisStrV As New MitaRen.GraphAxisDx With {.Name = "Stress check V", .UnitName = " ", .Direction = 1, .Style = 1, .GraphType = MitaRen.GraphDx.GraphAxisDefinitions.WalesResults.StrChkV}
                            Dim stchList As New List(Of Double())
                            stchList.Add(currRes.StressCheckV)
                            currentAxisStrV.SetValues(currRes.StressCheckV)
                            .Axes.Add(currentAxisStrV)

                            currentProject.CurrentModel.AddResultsGraph(currentGraph)
                        End With
                    Next
                Next
            End If
        End Sub


        ''' <summary>
        ''' Resets the tunnels and then mirrors each utility network: a network holds lines, a line
        ''' holds nodes, and each node holds its extracted sections. SetPositionReference is called
        ''' once, after all lines of a network are in place.
        ''' </summary>
        Public Shared Sub ExportTunnelsToModel(ByRef currentProject As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            currentProject.CurrentModel.ResetTunnels()
            For ii As Integer = 0 To P3.UtilityNetworks.Count - 1
                Dim currentUnet As MOD_UtilityLines.UtilityNetwork = P3.UtilityNetworks(ii)
                Dim currentNetwork As New MitaRen.TunnelNetworkDx With {.Name = currentUnet.NAME, .Tag = currentUnet.TAG}
                For jj As Integer = 0 To currentUnet.Items.Count - 1
                    Dim currentLine As ItemLineSegment = currentUnet.Items(jj)
                    Dim currentTunnelLine As New MitaRen.TunnelLineDx With {.Name = currentLine.NAME, .Tag = currentLine.TAG}
                    For kk As Integer = 0 To currentLine.Items.Count - 1
                        Dim currentSectNode As ItemLinePoint = currentLine.Items(kk)
                        currentTunnelLine.tunnelNodes.Add(ExtractTunnelSections(currentSectNode))
                    Next
                    currentNetwork.TunnelLines.Add(currentTunnelLine)
                Next
                currentNetwork.SetPositionReference()
                currentProject.CurrentModel.AddTunnelNetwork(currentNetwork)
            Next
        End Sub

        ''' <summary>
        ''' The node position comes from N1. Each section gives one outer polyline and one inner
        ''' polyline per cut, with points copied in their stored order.
        ''' </summary>
        Public Shared Function ExtractTunnelSections(currentNode As ItemLinePoint) As MitaRen.TunnelNodeDx
            Dim res As New MitaRen.TunnelNodeDx
            res.Position = NodeClToVertexDX(currentNode.N1)
            For iSec As Integer = 0 To currentNode.Sections.Count - 1
                Dim extrStr = currentNode.Sections(iSec)
                Dim extrSectionDx As New MitaRen.TunnelExtractedSection
                Dim OuterPolyline As New MitaRen.Polyline3D()
                For Each pt As Node3D In extrStr.outer.PER.PT
                    OuterPolyline.AddVertex(Node3DToVertexDX(pt))
                Next
                extrSectionDx.OuterPerimeter = OuterPolyline
                For Each currentCut In extrStr.Cuts
                    Dim currentPolyline As New MitaRen.Polyline3D()
                    For Each pt As Node3D In currentCut.PER.PT
                        currentPolyline.AddVertex(Node3DToVertexDX(pt))
                    Next
                    extrSectionDx.InnerPerimeters.Add(currentPolyline)
                Next
                res.extractedSectionList.Add(extrSectionDx)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Soil types are tagged SOIL_LAYER_i by list index, matching the LayerIndx that boring
        ''' layers reference. Borings are read from index 1, and so are their layers, so entry 0 of
        ''' each list is not exported.
        ''' </summary>
        Public Shared Sub ExportBoringsToModel(ByRef currentProject As MitaRen.DeepExProject, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For i As Integer = 0 To P3.Soils.Count - 1
                Dim currSoil As MODsoils.Soil = P3.Soils(i)
                Dim hl As String = currSoil.Color.ToString
                ' The colour is stored as the HTML colour string produced by
                ' ColorTranslator.ToHtml.
                Dim soilTypeDx As New MitaRen.SoilTypeDx With {.Name = currSoil.Name, .Tag = String.Format("SOIL_LAYER_{0}", i), .Type = currSoil.SoilType, .Color = System.Drawing.ColorTranslator.ToHtml(currSoil.Color)}
                currentProject.CurrentModel.AddSoil(soilTypeDx)
            Next
            currentProject.CurrentModel.ResetBorings()
            For i As Integer = 1 To P3.Borings.Count - 1
                Dim asd As MOD_BoringClass.Boring = P3.Borings(i)
                Dim currentBoringS As New MitaRen.BoringDx() With {.Name = asd.Name, .Tag = String.Format("BORING_{0}", i)}
                With currentBoringS
                    .Transform.Position = New MitaRen.Vertex(asd.X, asd.Y, asd.Z)
                    For j As Integer = 1 To asd.MyLayers.Count - 1
                        Dim sl As MOD_BoringClass.SoilLayer = asd.MyLayers(j)
                        Dim currentLayer As New MitaRen.BoringDx.BoringLayerItemDx() With {.SoilTag = String.Format("SOIL_LAYER_{0}", sl.LayerIndx), .Distance = sl.EL}
                        .Layers.Add(currentLayer)
                    Next
                    ' An SPT index past the end of P3.SPT_Records is written back to the boring as
                    ' -1, which then means no SPT record is attached.
                    If asd.SPTindex > P3.SPT_Records.Count - 1 Then asd.SPTindex = -1
                    If asd.SPTindex > -1 Then
                        Dim sptCurrent As MOD_SPT.SPT_Record = P3.SPT_Records(asd.SPTindex)
                        Dim sptDxItem As New MitaRen.SptRecordDx() With {.Name = sptCurrent.Name, .OperatorName = sptCurrent.MyOperator, .CompanyName = sptCurrent.MyCompany, .WaterElevation = sptCurrent.WaterEL, .Efficiency = sptCurrent.nEfficiency, .TopElevation = sptCurrent.TopEL}
                        For iu As Integer = 0 To sptCurrent.DP.Length - 1
                            Dim sptPoint As MOD_SPT.SPT_Point = sptCurrent.DP(iu)
                            ' CInt rounds half values to the nearest even number, so an SPT value
                            ' of 12.5 becomes 12 and 13.5 becomes 14.
                            Dim sptPointDx As New MitaRen.SptPointDx() With {
                                .Z = sptPoint.Z,
                                .SptN = CInt(sptPoint.SPT),
                                .Spt1 = sptPoint.SPT1,
                                .Spt2 = sptPoint.SPT2,
                                .Spt3 = sptPoint.SPT3,
                                .RQD = sptPoint.RQD
                            }
                            sptDxItem.SptData.Add(sptPointDx)
                        Next
                        .Spt = sptDxItem
                    End If

                    currentProject.CurrentModel.AddBoring(currentBoringS)
                End With


            Next
        End Sub


        ''' <summary>
        ''' Returns new rotated vertices, and the input list is left unchanged.
        ''' </summary>
        Public Shared Function RotateVertexList(ByRef inList As List(Of MitaRen.Vertex), ByVal angleDeg As Double) As List(Of MitaRen.Vertex)
            Dim res As New List(Of MitaRen.Vertex)
            For Each item As MitaRen.Vertex In inList
                Dim gvxs As New CalnotoCad.sVertexType(item.x, item.y, item.z)
                gvxs.rotateDeg(angleDeg)
                Dim dxs As New MitaRen.Vertex(gvxs.x, gvxs.y, gvxs.z)
                res.Add(dxs)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Each extruded structure becomes a BuildingDx tagged EXTSTR_000 onward, sized by radius,
        ''' radius and height. It is placed at its average plan location with z at base plus height,
        ''' with no rotation and an unrotated perimeter.
        ''' </summary>
        Public Shared Sub ExportExtrudedStructuresToModel(ByRef currentModel As MitaRen.SiteModelDx, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim maxStageIndex As Integer = currentModel.StagesList.Count - 1
            Dim cnt As Integer = 0
            For Each P As MOD_ExtrudedStructure.ExtrudedStructure In P3.ExtrudedStructures
                Dim currentBuilding As New MitaRen.BuildingDx With {.BuildingType = P.BuildingType, .Name = P.Name, .Tag = String.Format("EXTSTR_{0:000}", cnt), .Dimension = New MitaRen.Vertex(P.Radius, P.Radius, P.ReturnHeight)}
                With currentBuilding
                    .Transform.Position = New MitaRen.Vertex With {.x = P.AveLocation.X, .y = P.AveLocation.Y, .z = P.BaseEL}
                    .Transform.Position.z += P.ReturnHeight
                    Dim locPerimeter As List(Of MitaRen.Vertex) = P.GeneratePerimeterNodes(True)

                    .Transform.Rotation.z = 0
                    .AddPerimeterByVertexList(locPerimeter)
                    currentModel.AddBuilding(currentBuilding)
                    currentModel.SetBuildingActiveStagesByIndex(currentBuilding, P.ReturnListOfActiveStages(maxStageIndex))
                    cnt += 1
                End With
            Next
        End Sub

        ''' <summary>
        ''' Builds the lagging board in the wall's local frame. Thickness comes from the lagging
        ''' type, length from the pile spacing less clearances that depend on the wall type class
        ''' and the lagging position, and the position centres the board. LagType -1 returns
        ''' Nothing. Beam sizes here go through convDXtoBig, while the clearances below use ConvDX.
        ''' </summary>
        Public Shared Function GetLagging(ByRef W As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.LaggingTypeDx
            Dim B As New CalnotoCad.encapSteelBeam(W.Beam)
            Dim PM As New CalnotoCad.sVertexType()
            Dim d As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(B.thisBeam.D)
            Dim tf As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(B.thisBeam.tf)
            Dim thickPile As Double = W.S
            Dim vertOff As New CalnotoCad.sVertexType()
            ' The default length is the spacing minus three web thicknesses. LagPosition values
            ' from -2 to 2 replace it below.
            Dim lagL As Double = thickPile - cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(B.thisBeam.tw) * 3
            Dim thick As Double
            Select Case W.LagType
                Case = -1 'NO LAG
                    Return Nothing
                Case = 0 'TIMBER
                    thick = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(P3.TimberLaggingSections(W.LagIndex_Timber).Thick)
                Case = 1 'CONCRETE
                    Dim concLag As MOD_Lagging.ConcreteLagging
                    If W.LagIndex_Conc < 0 Then
                        ' A negative concrete lagging index falls back to the first concrete
                        ' lagging section.
                        concLag = P3.ConcreteLaggingSections(0)
                    Else
                        concLag = P3.ConcreteLaggingSections(W.LagIndex_Conc)
                    End If
                    thick = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(concLag.MySlab.H)
                Case = 2 'STEEL PLATE
                    thick = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(W.Lag_SteelT)
            End Select

            Dim yTop1 As Double
            Dim yTop2 As Double
            Dim yTop3 As Double
            yTop1 = thickPile
            yTop2 = thickPile
            yTop3 = thickPile

            ' OFFS is a clearance of three flange thicknesses and is dropped for concrete lagging.
            ' yTop1 is the spacing less that clearance. yTop2 and yTop3 depend on the wall type
            ' class; for example, class 1 takes bf off yTop2 while adding OFFS back, and takes tw
            ' off yTop3.
            Dim OFFS As Double = 3 * W.Beam.tf * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            If W.LagType = 1 Then OFFS = 0

            yTop1 -= OFFS
            Select Case W.WallTypeClassIndex
                Case = 1 'King Soldier Pile 
                    yTop2 += -W.Beam.bf * MOD_3D_Project.Project3D.GeneralInfo.ConvDX + OFFS
                    yTop3 -= W.Beam.tw * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                Case = 4
                    yTop2 += -(W.Beam.bf + W.ChannelOffset) * MOD_3D_Project.Project3D.GeneralInfo.ConvDX + OFFS
                    yTop3 -= W.Beam.tw * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                Case = 2, 3 ' PLAIN PILE, TEXTRA PILE
                    yTop2 -= OFFS
                    yTop3 -= W.Beam.D * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                Case = 33 'SHELL CONVENTIONAL
                    yTop2 -= OFFS
                    yTop3 -= W.W
                Case = 42 'SHELL CONC
                    yTop2 -= OFFS
                    yTop3 -= W.W
                Case = 0 'DIAPHRAGM WALL
                    yTop2 -= OFFS
                    yTop3 -= W.Diaphragm(0).Bf * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                Case = 40 'SHELL SECTION
                    yTop2 -= OFFS
                    yTop3 -= W.W
                Case = 6 'FRONT TIEBACK
                    yTop2 -= OFFS
                    yTop3 -= W.W
            End Select

            ' Positions ±2 use yTop1, ±1 use yTop2 and 0 uses yTop3. Example: a spacing of 2.0 and
            ' tf·ConvDX of 0.05 give OFFS 0.15, so position 2 yields length 1.85 and vertOff.y
            ' (2.0 − 1.85)/2 = 0.075.
            Select Case W.LagPosition
                Case Is = -2
                    lagL = yTop1
                Case Is = -1
                    lagL = yTop2
                Case Is = 0
                    lagL = yTop3
                Case Is = 1
                    lagL = yTop2
                Case Is = 2
                    lagL = yTop1
            End Select
            vertOff.y = PM.y + (thickPile - lagL) / 2

            Dim cc As Boolean
            Dim clipLag As Double

            ' cc is true when the pile diameter exceeds the beam depth. For positions ±2, with
            ' such a wider pile and a class other than 1, 2, 4, 43 or 5, the board sits just
            ' outside the pile face; otherwise it sits outside the beam depth. Positions ±1 sit
            ' inside the flanges and 0 on the axis. PM is at the origin, so every x is measured
            ' from the pile centre.
            cc = (W.W > d)
            Select Case W.LagPosition
                Case = -2
                    If cc And (Not (W.WallTypeClassIndex = 1 Or W.WallTypeClassIndex = 2 Or W.WallTypeClassIndex = 4 Or W.WallTypeClassIndex = 43 Or W.WallTypeClassIndex = 5)) Then
                        vertOff.x = PM.x - W.W / 2 - thick / 2
                        clipLag = PM.x - W.W / 2
                    Else
                        clipLag = PM.x - d / 2 - thick / 2
                        vertOff.x = PM.x - d / 2 - thick / 2
                    End If
                Case = -1
                    clipLag = PM.x - d / 2 + tf + thick
                    vertOff.x = PM.x - d / 2 + tf + thick / 2
                Case = 0
                    clipLag = PM.x
                    vertOff.x = PM.x
                Case = 1
                    clipLag = PM.x + d / 2 - tf - thick
                    vertOff.x = PM.x + d / 2 - tf - thick / 2
                Case = 2
                    If cc And (Not (W.WallTypeClassIndex = 1 Or W.WallTypeClassIndex = 2 Or W.WallTypeClassIndex = 4 Or W.WallTypeClassIndex = 43 Or W.WallTypeClassIndex = 5)) Then
                        vertOff.x = PM.x + W.W / 2 + thick / 2
                        clipLag = PM.x + W.W / 2
                    Else
                        clipLag = PM.x + d / 2 + thick / 2
                        vertOff.x = PM.x + d / 2 + thick / 2
                    End If
            End Select
            ' For a wider pile and any class except 1, positions -1, 0 and 1 move the board in y
            ' to W − sqrt((W/2)² + xOff²). Example: W 1.0 with the board on the axis gives xOff 0,
            ' hyp 0.5 and y 0.5.
            If cc And (Not W.WallTypeClassIndex = 1) Then
                Dim xOff As Double = Math.Abs(clipLag - PM.x)
                Dim hyp As Double = Math.Sqrt((W.W / 2) ^ 2 + (xOff) ^ 2)
                If Math.Abs(W.LagPosition) <> 2 Then

                    vertOff.y = PM.y + W.W - (hyp)
                End If
            End If
            'Now we assign it to DeepEx
            Dim DsTr As New MitaRen.TransformDx() With {
            .Position = New MitaRen.Vertex(vertOff.y, vertOff.x, vertOff.z + 0.05)
            }
            ' DsTr swaps the axes: vertOff.y becomes x and vertOff.x becomes y, and z is raised by
            ' 0.05.
            Dim DSX As New MitaRen.LaggingTypeDx() With {.Type = W.LagType, .Length = lagL, .Thickness = thick, .Transform = DsTr}
            Return DSX
        End Function

        ''' <summary>
        ''' Builds the repeating plan template for a wall according to WallType. Most types give one
        ''' template, while type 2 gives two, the second being the secondary pile. Components are
        ''' shifted by half the diameter, and ReferencePoint marks that point. Dimension.x is the
        ''' repeat length and Dimension.y the wall width.
        ''' </summary>
        Public Shared Function GenerateFullWallTemplate(ByRef W As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of MitaRen.WallTemplateDx)
            Dim res As New List(Of MitaRen.WallTemplateDx)
            Dim WCL As MOD_WallTypeClass.WallTypeClass = GetWallTypeClass(W)
            Dim diam As Double = W.W
            Select Case W.WallType
                Case = 0
                    Dim wallSoldier As New MitaRen.WallTemplateDx
                    ' Concrete infill is left out for timber, and for steel when the pile is no
                    ' wider than the beam depth. For example, a 0.5 pile around a 0.6 beam gets no
                    ' concrete.
                    Dim addConc As Boolean = True
                    If WCL.UsesTimberMAT Then
                        addConc = False
                    End If
                    If WCL.UsesSteelMAT Then
                        If diam <= W.Beam.D * MyI.ConvDX Then
                            addConc = False
                        End If
                    End If
                    If addConc Then
                        Dim concDX = GetConcreteFromCircular(diam)
                        concDX.Tag = "_SP"
                        concDX.Transform.Position = New MitaRen.Vertex(concDX.H / 2, concDX.H / 2, 0)

                        wallSoldier.Components.AddComponent(concDX)
                    End If
                    Dim beamsList = GetBeamsFromWallSection(W, WCL)
                    For Each B In beamsList
                        B.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallSoldier.Components.AddComponent(B)
                    Next
                    For Each RE As MitaRen.RebarCollectionDx In GenerateRebarItemsDXfromWall(W, WCL, P3)
                        RE.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallSoldier.Components.AddComponent(RE)
                    Next

                    Dim LAG = GetLagging(W, P3)
                    If Not LAG Is Nothing Then
                        ' Lagging is shifted in x only, because GetLagging already places it in y,
                        ' and it is marked secondary.
                        LAG.Transform.Position += New MitaRen.Vertex(diam / 2, 0, 0)
                        LAG.IsSecondary = True
                        wallSoldier.Components.AddComponent(LAG)
                    End If
                    wallSoldier.Dimension.x = W.S
                    wallSoldier.Dimension.y = diam
                    wallSoldier.ReferencePoint = New MitaRen.Vertex(diam / 2, diam / 2)
                    res.Add(wallSoldier)
                Case = 1
                    Dim wallSheet As New MitaRen.WallTemplateDx

                    For Each sheetPile As MitaRen.FlexibleComponentDx In AddSheetFromWallSection(W, WCL)
                        wallSheet.Components.AddComponent(sheetPile)
                    Next
                    wallSheet.AlternateIsFlipped = True
                    ' A sheet wall repeats by the converted sheet width, and AlternateIsFlipped
                    ' mirrors every other sheet.
                    wallSheet.Dimension.x = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(W.Sheet.b)
                    wallSheet.Dimension.y = diam
                    res.Add(wallSheet)
                Case = 2
                    Dim wallSecant As New MitaRen.WallTemplateDx
                    Dim concDX = GetConcreteFromCircular(diam)
                    concDX.Tag = "_SE"
                    concDX.Transform.Position = New MitaRen.Vertex(concDX.H / 2, concDX.H / 2, 0)
                    wallSecant.Components.AddComponent(concDX)
                    Dim beamsList = GetBeamsFromWallSection(W, WCL)
                    For Each B In beamsList
                        B.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallSecant.Components.AddComponent(B)
                    Next
                    For Each RE As MitaRen.RebarCollectionDx In GenerateRebarItemsDXfromWall(W, WCL, P3)
                        RE.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallSecant.Components.AddComponent(RE)
                    Next
                    wallSecant.Dimension.x = diam
                    wallSecant.Dimension.y = diam
                    wallSecant.ReferencePoint = New MitaRen.Vertex(diam / 2, diam / 2)
                    res.Add(wallSecant)
                    Dim wallSecantL As New MitaRen.WallTemplateDx
                    Dim concDX2 As MitaRen.ConcreteTypeDx
                    ' The secondary pile uses its own diameter when Secant_EmptyPile_Different is
                    ' set, and the primary diameter otherwise. Its template is square to that
                    ' diameter and holds only the secondary concrete.
                    If W.Secant_EmptyPile_Different Then
                        concDX2 = GetConcreteFromCircular(W.Secant_EmptyPile_Size)
                    Else
                        concDX2 = GetConcreteFromCircular(diam)
                    End If
                    Dim deflectionStage As Double = W.S
                    concDX2.Tag = "_SE2"
                    concDX2.Transform.Position = New MitaRen.Vertex(concDX2.H / 2, concDX2.H / 2, 0)
                    concDX2.IsSecondary = True
                    wallSecantL.Dimension.x = concDX2.H
                    wallSecantL.Dimension.y = concDX2.H
                    wallSecantL.Components.AddComponent(concDX2)
                    wallSecantL.ReferencePoint = New MitaRen.Vertex(concDX2.H / 2, concDX2.H / 2)
                    res.Add(wallSecantL)

                Case = 3
                    Dim wallTangent As New MitaRen.WallTemplateDx
                    Dim concDX As MitaRen.ConcreteTypeDx = GetConcreteFromCircular(W.W)

                    concDX.Tag = "_TP"
                    concDX.Transform.Position = New MitaRen.Vertex(concDX.H / 2, concDX.H / 2, 0)
                    wallTangent.Components.AddComponent(concDX)

                    ' With UsePileOffset, every alternate tangent pile is shifted by PileOffset.
                    If W.UsePileOffset Then
                        wallTangent.AlternateUsesOffset = True
                        wallTangent.AlternateOffset = W.PileOffset
                    End If
                    For Each RE As MitaRen.RebarCollectionDx In GenerateRebarItemsDXfromWall(W, WCL, P3)
                        RE.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallTangent.Components.AddComponent(RE)
                    Next
                    Dim beamsList = GetBeamsFromWallSection(W, WCL)
                    For Each B In beamsList
                        B.Transform.Position += New MitaRen.Vertex(diam / 2, diam / 2, 0)
                        wallTangent.Components.AddComponent(B)
                    Next
                    wallTangent.Dimension.x = W.S
                    wallTangent.Dimension.y = diam
                    wallTangent.ReferencePoint = New MitaRen.Vertex(diam / 2, diam / 2)
                    res.Add(wallTangent)
                Case = 4
                    Dim strDia As New MitaRen.WallTemplateDx
                    Dim concDX2 As MitaRen.ConcreteTypeDx = DeepEXConcSectionToHoloConcSection(W.Diaphragm(0))
                    concDX2.Tag = "_DW"
                    strDia.Components.AddComponent(concDX2)
                    For Each RE As MitaRen.RebarCollectionDx In GenerateRebarItemsDXfromWall(W, WCL, P3)
                        RE.Transform.Position += New MitaRen.Vertex(W.S / 2, diam / 2, 0)
                        strDia.Components.AddComponent(RE)
                    Next
                    strDia.Dimension.x = W.S
                    strDia.Dimension.y = diam
                    res.Add(strDia)
                Case = 5
                    Dim rCond As New MitaRen.WallTemplateDx
                    ' Type 5 concrete is a W by S rectangle and is marked secondary, like its
                    ' rebar, while the beams stay primary.
                    Dim concDX2 As MitaRen.ConcreteTypeDx = AddConcreteFromRect(W.W, W.S)
                    concDX2.Tag = "_TC"
                    concDX2.IsSecondary = True
                    rCond.Components.AddComponent(concDX2)
                    For Each RE As MitaRen.RebarCollectionDx In GenerateRebarItemsDXfromWall(W, WCL, P3)
                        RE.Transform.Position += New MitaRen.Vertex(W.S / 2, diam / 2, 0)
                        RE.IsSecondary = True
                        rCond.Components.AddComponent(RE)
                    Next
                    Dim beamsList = GetBeamsFromWallSection(W, WCL)
                    For Each B In beamsList
                        B.Transform.Position += New MitaRen.Vertex(0, diam / 2, 0)
                        rCond.Components.AddComponent(B)
                    Next
                    rCond.Dimension.x = W.S
                    rCond.Dimension.y = diam
                    res.Add(rCond)

                Case = 8
                    Dim shellMix As New MitaRen.WallTemplateDx
                    Dim beamsList = GetBeamsFromWallSection(W, WCL)
                    Dim beamWidth As Double
                    For Each B As MitaRen.FlexibleComponentDx In beamsList
                        B.Transform.Position += New MitaRen.Vertex(0, diam / 2, 0)
                        ' beamWidth keeps the Bf of the last beam in the list, or 0 when there is
                        ' none.
                        beamWidth = DirectCast(B, MitaRen.BeamTypeDx).GetSection.Bf
                        shellMix.Components.AddComponent(B)
                    Next
                    ' deflectStage starts as the clear gap S − diam and loses the width of each
                    ' sheet in the first pass. Both passes place sheets a quarter of that
                    ' remainder past half the beam width, the second one sheet width further on.
                    ' Example: S 3, diam 1 and one sheet of b 0.6 give 1.4, so the sheets sit at
                    ' beamWidth/2 + 0.35 and beamWidth/2 + 0.95.
                    Dim deflectStage As Double = W.S - diam
                    For Each sheetPile As MitaRen.FlexibleComponentDx In AddSheetFromWallSection(W, WCL)
                        Dim ss As MitaRen.SheetTypeDx = DirectCast(sheetPile, MitaRen.SheetTypeDx)
                        deflectStage -= ss.b
                        sheetPile.Transform.Position += New MitaRen.Vertex(beamWidth / 2 + deflectStage / 4, -diam / 2 + ss.h / 2, 0)
                        shellMix.Components.AddComponent(sheetPile)
                    Next
                    For Each sheetPile As MitaRen.FlexibleComponentDx In AddSheetFromWallSection(W, WCL)
                        Dim ss As MitaRen.SheetTypeDx = DirectCast(sheetPile, MitaRen.SheetTypeDx)
                        sheetPile.Transform.Position += New MitaRen.Vertex(beamWidth / 2 + ss.b + deflectStage / 4, -diam / 2 + ss.h / 2, 0)
                        shellMix.Components.AddComponent(sheetPile)
                    Next
                    shellMix.Dimension.x = W.S
                    shellMix.Dimension.y = diam
                    res.Add(shellMix)
                ' Any other wall type gets an empty template that carries only its size.
                Case Else
                    Dim nTemplate As New MitaRen.WallTemplateDx
                    nTemplate.Dimension.x = W.S
                    nTemplate.Dimension.y = diam
                    res.Add(nTemplate)
            End Select
            Return res
        End Function

        Public Shared Function GetWallTypeClass(ByRef W As MOD_Walls.Wall) As MOD_WallTypeClass.WallTypeClass
            Return MOD_WallTypeClass.WallTypeClasses(W.WallTypeClassIndex)

        End Function
        ''' <summary>
        ''' Collects concrete, beams, rebar and sheets into one template, in that order, without the
        ''' per-type offsets of GenerateFullWallTemplate. Circular concrete (Type 4) gets
        ''' DistanceFromStart equal to the beam depth times ConvDX.
        ''' </summary>
        Public Shared Function GenerateMainWallTemplateItemDX(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass, Optional ByVal ItemOrder As Integer = 0) As MitaRen.WallTemplateDx
            Dim res As New MitaRen.WallTemplateDx
            res.Components.ComponentList.Clear()

            For Each con As MitaRen.FlexibleComponentDx In AddConcreteTypesFromWallSection(W, Wclass)
                If TryCast(con, MitaRen.ConcreteTypeDx).Type = 4 Then
                    con.DistanceFromStart = W.Beam.D * MyI.ConvDX
                End If
                res.Components.AddComponent(con)
            Next

            For Each bm As MitaRen.FlexibleComponentDx In GetBeamsFromWallSection(W, Wclass)
                res.Components.AddComponent(bm)
            Next

            For Each reb As MitaRen.FlexibleComponentDx In GenerateRebarItemsDXfromWall(W, Wclass, P3)
                res.Components.AddComponent(reb)
            Next

            For Each sheet As MitaRen.FlexibleComponentDx In AddSheetFromWallSection(W, Wclass)
                res.Components.AddComponent(sheet)
            Next
            Return res
        End Function

        ''' <summary>
        ''' Copies the converted sheet pile properties. For shapes Z and U it also draws a closed
        ''' outline at insertPnt: flanges and web are built as construction lines, trimmed to each
        ''' other with calcExtendtoMeetLines, interlocks are drawn by renderLock at both ends, and
        ''' the pieces are joined into one ring. Shape A and any other shape get no outline.
        ''' </summary>
        Public Shared Function GetSheetPile(ByRef thisSheetPile As MOD_SheetPiles.SheetPile, ByRef insertPnt As CalnotoCad.sVertexType) As MitaRen.SheetTypeDx
            Dim lRes As CalnotoCad.sPolylineType = Nothing
            Dim h As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(thisSheetPile.h)
            Dim b As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(thisSheetPile.b)
            Dim alpha As Double = thisSheetPile.Alpha
            Dim Tf As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(thisSheetPile.Tf)
            Dim tw As Double = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(thisSheetPile.Tw)
            Dim res As New MitaRen.SheetTypeDx With {.Alpha = alpha, .b = b, .Designation = thisSheetPile.Designation, .h = h, .Shape = thisSheetPile.Shape, .Tf = Tf, .Tw = tw, .Interlock = thisSheetPile.Interlock}
            Dim insertPntTop As CalnotoCad.sVertexType
            Dim insertPntbot As CalnotoCad.sVertexType
            Dim unitSystem As Integer = cl_HololensExporterDeep.DeepExLinkUtils.getUnitSystem()
            Dim interlockWid As Double
            Dim lockWid As Double
            ' The interlock constants are chosen by unit system 1 versus any other value. The U
            ' branch replaces them with its own values.
            If unitSystem = 1 Then 'METRIC
                interlockWid = 0.283
                lockWid = 0.083333333333
            Else
                interlockWid = 0.0862584
                lockWid = 0.0254
            End If


            Select Case thisSheetPile.Shape
                Case = "Z"
                    Dim refPoint As CalnotoCad.sVertexType = New CalnotoCad.sVertexType(insertPnt.x, insertPnt.y + b / 2, 0)
                    Dim sign As Double = 1
                    insertPntTop = New CalnotoCad.sVertexType(insertPnt.x + h / 2, insertPnt.y, 0)
                    insertPntbot = New CalnotoCad.sVertexType(insertPnt.x - h / 2, insertPnt.y + b, 0)
                    Dim testLine1 As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntTop.x, insertPntTop.y + b / 2, insertPntTop.x, insertPntTop.y, "0", "ByLayer")
                    Dim topFlange2 As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntbot.x, insertPntbot.y - b / 2, insertPntbot.x, insertPntbot.y, "0", "ByLayer")
                    Dim bottomInterlock As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntTop.x, insertPntTop.y + interlockWid, insertPntbot.x, insertPntTop.y + interlockWid, "0", "ByLayer")
                    Dim topInterlock As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntTop.x, insertPntbot.y - interlockWid, insertPntbot.x, insertPntbot.y - interlockWid, "0", "ByLayer")
                    ' The web line passes through refPoint at minus alpha, in both directions, h
                    ' long on each side. The two web offsets at -1.5 and -0.5 web thicknesses give
                    ' the web's faces.
                    Dim webLine As CalnotoCad.slineType = New CalnotoCad.slineType(refPoint.themA_deg(-alpha, h), refPoint.themA_deg(-180 - alpha, h), "0", "ByLayer")
                    Dim webLineOne As CalnotoCad.slineType = webLine.calcOffset(-1.5 * tw)
                    Dim webLineTwo As CalnotoCad.slineType = webLine.calcOffset(-0.5 * tw)
                    Dim topFlangeOff As CalnotoCad.slineType = topFlange2.calcOffset(Tf)
                    Dim topFlangeOff1 As CalnotoCad.slineType = testLine1.calcOffset(Tf)
                    Dim azTop As CalnotoCad.slineType = topFlange2.calcExtendtoMeetLines(topInterlock, webLineTwo)
                    Dim azBot As CalnotoCad.slineType = testLine1.calcExtendtoMeetLines(webLineOne, bottomInterlock)
                    Dim bouAzTop As CalnotoCad.slineType = topFlangeOff.calcExtendtoMeetLines(topInterlock, webLineOne)
                    Dim bouAzBot As CalnotoCad.slineType = topFlangeOff1.calcExtendtoMeetLines(bottomInterlock, webLineTwo)
                    Dim lockTopLeft As CalnotoCad.sVertexType = azTop.vertex(0)
                    Dim lockTopRight As CalnotoCad.sVertexType = bouAzTop.vertex(0)
                    Dim lockBotLeft As CalnotoCad.sVertexType = azBot.vertex(1)
                    Dim lockBotRight As CalnotoCad.sVertexType = bouAzBot.vertex(0)
                    Dim interlockType As String = thisSheetPile.Interlock

                    ' The ring is assembled as the start lock, two corner points, the end lock's
                    ' vertices and two more corners, so vertex order follows the outline around
                    ' the section.
                    Dim leftLock As CalnotoCad.sPolylineType = CalnotoCad.encapWall.renderLock(interlockType & "_START", insertPntTop, lockBotLeft, lockBotRight, lockWid * sign * -1, lockWid)
                    Dim rightLock As CalnotoCad.sPolylineType = CalnotoCad.encapWall.renderLock(interlockType & "_END", insertPntbot, lockTopLeft, lockTopRight, lockWid * sign, lockWid)
                    leftLock.addVertex(bouAzBot.vertex(1))
                    leftLock.addVertex(azTop.vertex(1))
                    leftLock.addVertexArray(rightLock.vertex)
                    leftLock.addVertex(bouAzTop.vertex(1))
                    leftLock.addVertex(azBot.vertex(0))
                    leftLock.closed = True
                    lRes = leftLock
                Case = "U"
                    Dim refPoint As CalnotoCad.sVertexType = New CalnotoCad.sVertexType(insertPnt.x, insertPnt.y, 0)
                    Dim interlockH As Double
                    If unitSystem = 1 Then 'METRIC
                        interlockH = 0.08
                        lockWid = 0.083333333333
                    Else
                        interlockH = 0.024384
                        lockWid = 0.0254
                    End If

                    ' For U sheets, the interlock width is the web thickness and interlockH sets
                    ' how far the lock reaches.
                    interlockWid = tw
                    Dim flexB As Double = 1
                    insertPntTop = New CalnotoCad.sVertexType(insertPnt.x, insertPnt.y + interlockWid, 0)
                    insertPntbot = New CalnotoCad.sVertexType(insertPnt.x, insertPnt.y + b - interlockWid, 0)
                    Dim testLine As CalnotoCad.slineType = New CalnotoCad.slineType(insertPnt.x, insertPnt.y, insertPnt.x, insertPnt.y + b, "0", "ByLayer")
                    Dim sideLine As CalnotoCad.slineType = New CalnotoCad.slineType(insertPnt.x - h / 2, insertPnt.y, insertPnt.x - h / 2, insertPnt.y + b, "0", "ByLayer")
                    Dim sideOff As CalnotoCad.slineType = New CalnotoCad.slineType(insertPnt.x - interlockH, insertPnt.y, insertPnt.x - interlockH, insertPnt.y + b, "0", "ByLayer")
                    Dim topLine As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntTop, insertPntTop.themA_deg(-alpha, h), "0", "ByLayer")
                    Dim bottomLine As CalnotoCad.slineType = New CalnotoCad.slineType(insertPntbot, insertPntbot.themA_deg(-180 + alpha, h), "0", "ByLayer")
                    Dim lineOff1 As CalnotoCad.slineType = sideLine.calcOffset(tw)

                    Dim int1 As CalnotoCad.slineType = topLine.calcExtendtoMeetLines(sideLine, sideOff)
                    Dim int2 As CalnotoCad.slineType = bottomLine.calcExtendtoMeetLines(sideLine, sideOff)

                    Dim iOff1 As CalnotoCad.slineType = topLine.calcOffset(Tf * flexB)
                    Dim iOff2 As CalnotoCad.slineType = bottomLine.calcOffset(-Tf * flexB)

                    Dim int3 As CalnotoCad.slineType = sideLine.calcExtendtoMeetLines(topLine, bottomLine)
                    Dim int4 As CalnotoCad.slineType = lineOff1.calcExtendtoMeetLines(iOff1, iOff2)

                    Dim azTop As CalnotoCad.slineType = iOff1.calcExtendtoMeetLines(lineOff1, sideOff)
                    Dim bouAzTop As CalnotoCad.slineType = iOff2.calcExtendtoMeetLines(lineOff1, sideOff)

                    Dim lockTopLeft As CalnotoCad.sVertexType = int2.vertex(1)
                    Dim lockBotRight As CalnotoCad.sVertexType = bouAzTop.vertex(1)

                    Dim lockBotLeft As CalnotoCad.sVertexType = azTop.vertex(1)
                    Dim lockTopRight As CalnotoCad.sVertexType = int1.vertex(1)
                    Dim leftLock As CalnotoCad.sPolylineType = CalnotoCad.encapWall.renderLock("DHU_START", refPoint, lockTopRight, lockBotLeft, lockWid * flexB, lockWid)

                    ' The start lock is reversed before the other pieces are appended, so the ring
                    ' keeps a single direction.
                    leftLock.reverse()
                    Dim rightLock As CalnotoCad.sPolylineType = CalnotoCad.encapWall.renderLock("DHU_END", New CalnotoCad.sVertexType(refPoint.x, refPoint.y + b, 0), lockTopLeft, lockBotRight, -lockWid * flexB, lockWid)
                    leftLock.addVertex(int3.vertex(0))
                    leftLock.addVertex(int3.vertex(1))
                    leftLock.addVertexArray(rightLock.vertex)
                    leftLock.addVertex(int4.vertex(1))
                    leftLock.addVertex(int4.vertex(0))
                    leftLock.closed = True

                    lRes = leftLock
                Case = "A"
                    lRes = Nothing
                Case Else
            End Select
            If lRes IsNot Nothing Then
                Dim templineLine As New MitaRen.Polyline3D()
                For Each VT In lRes.vertex
                    ' The bulge is written to z and also set through SetBulge, so arc segments are
                    ' kept in the exported polyline.
                    Dim Vx As MitaRen.PolylineVertexDx = New MitaRen.PolylineVertexDx With {.x = VT.x, .y = VT.y, .z = VT.bulge}
                    Vx.SetBulge(VT.bulge)
                    templineLine.AddVertex(Vx)
                Next
                templineLine.isClosed = True
                res.HasPolyline = True
                res.CustomGeneratorLine = templineLine
            End If
            Return res

        End Function

        ''' <summary>
        ''' Steel beams carry the wall-section beam tag (kind 3, keyed by the wall tag). A double
        ''' channel is split into two beams at ±X_Off, where X_Off is half of bf (or of D for beam
        ''' Type 1), plus ChannelOffset except in wall type 8, times ConvDX. Example: bf 0.3,
        ''' ChannelOffset 0.1 and ConvDX 1 give ±0.2. Walls using rebar material also add every
        ''' embedded steel beam of each diaphragm section.
        ''' </summary>
        Public Shared Function GetBeamsFromWallSection(ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass) As List(Of MitaRen.BeamTypeDx)
            Dim res As New List(Of MitaRen.BeamTypeDx)
            If Wclass.UsesSteelBeam Then
                Dim currTag As String = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(W.Tag, 3)
                If Not Wclass.IsDoubleSteelChannel Then
                    Dim bmDX As MitaRen.BeamTypeDx = DeepEXBeamToHoloBeam(W.Beam)
                    bmDX.SectionTag = currTag
                    res.Add(bmDX)
                Else

                    Dim X_Off As Double = W.Beam.bf
                    If W.Beam.Type = 1 Then X_Off = W.Beam.D
                    If W.WallType <> 8 Then
                        X_Off += W.ChannelOffset
                    End If
                    X_Off *= 0.5 * MyI.ConvDX
                    Dim bmDX1 As MitaRen.BeamTypeDx = DeepEXBeamToHoloBeam(W.Beam)
                    bmDX1.Transform.Position.x = X_Off
                    bmDX1.SectionTag = currTag
                    res.Add(bmDX1)
                    Dim bmDX2 As MitaRen.BeamTypeDx = DeepEXBeamToHoloBeam(W.Beam)
                    bmDX2.Transform.Position.x = -X_Off
                    bmDX2.SectionTag = currTag
                    res.Add(bmDX2)
                End If

            End If
            If Wclass.UsesRebarMAT Then
                For jj = 0 To W.Diaphragm.GetUpperBound(0)
                    Dim beamList As New List(Of MitaRen.BeamTypeDx)
                    beamList = DeepEXconcSectionToHoloBeamDXlist(W.Diaphragm(jj))
                    If beamList.Count > 0 Then
                        res.AddRange(beamList)
                    End If
                Next
            End If
            Return res
        End Function

        ''' <summary>
        ''' Returns concrete shapes per WallType. Type 2 adds a second pile centred in the remaining
        ''' spacing at (S − H)/2 + H; for example, S 1.6 and H 1.0 give 1.3. Type 3 adds the second
        ''' pile one spacing further, at S + H/2, shifted in y by PileOffset when used. Other types
        ''' return an empty list.
        ''' </summary>
        Public Shared Function AddConcreteTypesFromWallSection(ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass) As List(Of MitaRen.ConcreteTypeDx)
            Dim res As New List(Of MitaRen.ConcreteTypeDx)
            Select Case W.WallType
                Case = 0
                    'Add Soldier Element
                    Dim con As MitaRen.ConcreteTypeDx = GetConcreteFromWallSectionSoldierPile(W, Wclass)
                    If Not con Is Nothing Then
                        con.Tag = "_SP"
                        con.Transform.Position = New MitaRen.Vertex(con.H / 2, con.H / 2, 0)
                        res.Add(con)
                    End If
                Case = 2
                    Dim concDX As MitaRen.ConcreteTypeDx = GetConcreteFromCircular(W.W)
                    concDX.Tag = "_SE"
                    concDX.Transform.Position = New MitaRen.Vertex(concDX.H / 2, concDX.H / 2, 0)
                    res.Add(concDX)

                    Dim concDX2 As MitaRen.ConcreteTypeDx
                    If W.Secant_EmptyPile_Different Then
                        concDX2 = GetConcreteFromCircular(W.Secant_EmptyPile_Size)
                    Else
                        concDX2 = GetConcreteFromCircular(W.W)
                    End If
                    concDX2.Tag = "_SE2"
                    concDX2.Transform.Position = New MitaRen.Vertex((W.S - concDX.H) / 2 + concDX.H, concDX.H / 2, 0)
                    res.Add(concDX2)
                Case = 3
                    Dim concDX As MitaRen.ConcreteTypeDx = GetConcreteFromCircular(W.W)
                    concDX.Tag = "_TP"
                    concDX.Transform.Position = New MitaRen.Vertex(concDX.H / 2, concDX.H / 2, 0)
                    res.Add(concDX)

                    Dim concDX2 As MitaRen.ConcreteTypeDx = GetConcreteFromCircular(W.W)
                    concDX2.Tag = "_TP2"
                    Dim pileOffset As Double = 0
                    If W.UsePileOffset Then
                        pileOffset = W.PileOffset
                    End If
                    concDX2.Transform.Position = New MitaRen.Vertex(W.S + concDX.H / 2, concDX.H / 2 + pileOffset, 0)
                    res.Add(concDX2)
                Case Is = 4
                    Dim concDX2 As MitaRen.ConcreteTypeDx = DeepEXConcSectionToHoloConcSection(W.Diaphragm(0))
                    concDX2.Tag = "_DW"
                    res.Add(concDX2)
                Case Is = 5
                    Dim concDX2 As MitaRen.ConcreteTypeDx = AddConcreteFromRect(W.W, W.S)
                    concDX2.Tag = "_TC"
                    res.Add(concDX2)
            End Select
            Return res
        End Function

        ''' <summary>
        ''' Returns Nothing for timber, and for steel when the pile diameter rounded to 3 decimals
        ''' does not exceed the beam depth rounded the same way, so 0.6001 against 0.6004 counts as
        ''' equal. Otherwise it returns circular concrete (Type 4) of the pile diameter.
        ''' </summary>
        Public Shared Function GetConcreteFromWallSectionSoldierPile(ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass) As MitaRen.ConcreteTypeDx
            Dim concDX As New MitaRen.ConcreteTypeDx
            If Wclass.UsesTimberMAT Then
                Return Nothing
            End If
            Dim pileDiam = W.W
            If Wclass.UsesSteelMAT Then
                If Math.Round(W.W, 3) <= Math.Round(W.Beam.D * MyI.ConvDX, 3) Then
                    Return Nothing
                End If
            End If
            concDX.Type = 4
            concDX.H = pileDiam
            Return concDX
        End Function

        ''' <summary>
        ''' Applies only to walls using rebar material, and reads only diaphragm section 0.
        ''' Longitudinal and shear bars go into the same collection, which becomes the single entry
        ''' of the returned list.
        ''' </summary>
        Public Shared Function GenerateRebarItemsDXfromWall(ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of MitaRen.RebarCollectionDx)
            Dim lst_ As New List(Of MitaRen.RebarCollectionDx)
            If Wclass.UsesRebarMAT Then
                Dim tempRCDX As New MitaRen.RebarCollectionDx
                Dim longRebarDX As List(Of MitaRen.RebarPositionedDx) = GenerateRebarItemsDXfromConcreteSection(W.Diaphragm(0), P3)
                If Not longRebarDX Is Nothing Then
                    tempRCDX.RebarItems.AddRange(longRebarDX)
                    lst_.Add(tempRCDX)
                End If
                Dim shearRebarDX As System.Collections.Generic.List(Of MitaRen.RebarShearPositionedDx) = GenerateShearRebarItemsDXfromConcreteSection(W.Diaphragm(0))
                If Not shearRebarDX Is Nothing Then
                    tempRCDX.RebarShearItems.AddRange(shearRebarDX)
                End If
            End If
            Return lst_
        End Function


        Public Shared Function GenerateShearRebarItemsDXfromConcreteSection(ByRef C As MOD_ConcreteSections.ConcreteSection) As List(Of MitaRen.RebarShearPositionedDx)
            Dim lst_ As New List(Of MitaRen.RebarShearPositionedDx)
            Return lst_
        End Function

        ''' <summary>
        ''' Bar positions and diameters come from a detailed section built from C with the project's
        ''' concrete, rebar steel and general info, and are scaled by ConvDX. A section with no bars
        ''' gives an empty list.
        ''' </summary>
        Public Shared Function GenerateRebarItemsDXfromConcreteSection(ByRef C As MOD_ConcreteSections.ConcreteSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of MitaRen.RebarPositionedDx)
            Dim lst_ As New List(Of MitaRen.RebarPositionedDx)
            Dim CC As New MOD_ConcreteDetailSection.ConcreteDetailedSection
            CC.SetFromConcreteSection(C, 0, True, False, False, 0, True, 1, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)
            If Not CC.MyRB Is Nothing AndAlso CC.MyRB.GetUpperBound(0) >= 0 Then
                For jj = 0 To CC.MyRB.GetUpperBound(0)
                    Dim rebDX As New MitaRen.RebarPositionedDx
                    rebDX.Position.x = CC.MyRB(jj).X * MyI.ConvDX
                    rebDX.Position.y = CC.MyRB(jj).Y * MyI.ConvDX
                    rebDX.Diameter = CC.MyRB(jj).RB.D * MyI.ConvDX
                    rebDX.Designation = CC.MyRB(jj).RB.Name
                    lst_.Add(rebDX)
                Next
            End If
            Return lst_
        End Function

        ''' <summary>
        ''' Combined sheet pile walls and plain sheet pile walls both give one sheet at the origin.
        ''' Other classes get an empty list, which is why callers loop instead of indexing.
        ''' </summary>
        Public Shared Function AddSheetFromWallSection(ByRef W As MOD_Walls.Wall, ByRef Wclass As MOD_WallTypeClass.WallTypeClass) As List(Of MitaRen.SheetTypeDx)
            Dim resList As New List(Of MitaRen.SheetTypeDx)
            If Wclass.IsCombinedSheetPileWall Then
                Dim sheetDX As New MitaRen.SheetTypeDx
                sheetDX = GetSheetPile(W.Sheet, New CalnotoCad.sVertexType(0, 0, 0))
                resList.Add(sheetDX)
            ElseIf Wclass.IsSheetPile Then
                Dim sheetDX As New MitaRen.SheetTypeDx
                sheetDX = GetSheetPile(W.Sheet, New CalnotoCad.sVertexType(0, 0, 0))
                resList.Add(sheetDX)
            End If
            Return resList
        End Function

        ''' <summary>
        ''' Only type, name and rotation are copied. The dimensions live in the beam section that
        ''' SectionTag points to.
        ''' </summary>
        Public Shared Function DeepEXBeamToHoloBeam(ByRef S As MOD_SteelBeams.SteelBeam) As MitaRen.BeamTypeDx
            Dim res As New MitaRen.BeamTypeDx With {.Type = S.Type, .Name = S.Name}
            res.Transform.Rotation.z = S.Rotation
            Return res
        End Function
        ''' <summary>
        ''' Every dimension is scaled by ConvDX, and the beam depth D becomes H.
        ''' </summary>
        Public Shared Function DeepEXBeamToHoloBeamSection(ByRef S As MOD_SteelBeams.SteelBeam) As MitaRen.BeamSectionDx
            Dim res As New MitaRen.BeamSectionDx With {.H = S.D * MyI.ConvDX, .Bf = S.bf * MyI.ConvDX, .Tf = S.tf * MyI.ConvDX, .Tp = S.tP * MyI.ConvDX, .Tw = S.tw * MyI.ConvDX, .Type = S.Type}
            Return res
        End Function

        ''' <summary>
        ''' Positions x and y are copied from the embedded beam entries as stored, without ConvDX.
        ''' </summary>
        Public Shared Function DeepEXconcSectionToHoloBeamDXlist(ByRef C As MOD_ConcreteSections.ConcreteSection) As List(Of MitaRen.BeamTypeDx)
            Dim resList As New List(Of MitaRen.BeamTypeDx)
            If Not C.HasSteelBeams Then
                Return resList
            End If
            If C.SteelBMS.Count > 0 Then
                For [iS] As Integer = 0 To C.SteelBMS.Count - 1
                    Dim bmDX As MitaRen.BeamTypeDx = DeepEXBeamToHoloBeam(C.SteelBMS([iS]).BM)
                    bmDX.Transform.Position.x = C.SteelBMS([iS]).x
                    bmDX.Transform.Position.y = C.SteelBMS([iS]).y
                    bmDX.Transform.Rotation.z = C.SteelBMS([iS]).BM.Rotation
                    resList.Add(bmDX)
                Next
            End If
            Return resList
        End Function

        ''' <summary>
        ''' Type 4 with H as the diameter. The value is stored as passed, so callers pass it already
        ''' in export units.
        ''' </summary>
        Public Shared Function GetConcreteFromCircular(ByRef DIAM As Double) As MitaRen.ConcreteTypeDx
            Dim C As New MitaRen.ConcreteTypeDx With {.Type = 4, .H = DIAM}
            Return C
        End Function

        ''' <summary>
        ''' Type 0 with H as the depth and Bf as the width.
        ''' </summary>
        Public Shared Function AddConcreteFromRect(ByRef H As Double, ByRef Width As Double) As MitaRen.ConcreteTypeDx
            Dim conc As New MitaRen.ConcreteTypeDx With {.Type = 0, .H = H, .Bf = Width}
            Return conc
        End Function

        ''' <summary>
        ''' Every dimension passes through convDXtoBig, and the type is copied unchanged.
        ''' </summary>
        Public Shared Function DeepEXConcSectionToHoloConcSection(ByRef C As MOD_ConcreteSections.ConcreteSection) As MitaRen.ConcreteTypeDx
            Dim cDX As New MitaRen.ConcreteTypeDx With {.Type = C.Type, .Tf = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(C.Tf), .Bf = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(C.Bf), .H = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(C.H), .Dinside = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(C.Dinside), .Tw = cl_HololensExporterDeep.DeepExLinkUtils.convDXtoBig(C.Tw)}
            Return cDX
        End Function

        ''' <summary>
        ''' Returns Nothing unless the strut resolves to exactly two nodes. An end on a wale takes
        ''' the wale's elevation and an angle correction from the strut and wale directions:
        ''' calcAngle = NI − NW, the correction is calcAngle − 90, or 90 − calcAngle above 180.
        ''' Example: NI 120 and NW 0 give 30. The end side is corrected only for GENERALTYPE 0, with
        ''' its sign flipped.
        ''' </summary>
        Public Shared Function GetSupportDXfromStrut3D(ByRef S As MOD_Struts3D.Strut3DD, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.SupportDx
            Dim res As New MitaRen.SupportDx
            Dim sV1 As New MitaRen.Vertex
            Dim sV2 As New MitaRen.Vertex
            ' Default cross-section sizes passed to SetupSupportByNodesAndAzimuth; the real
            ' profile comes from the section tag set below.
            Dim U_W As Double = 1
            Dim L_W As Double = 0.5
            Dim PRF As New List(Of MOD_NodeClass.NODE)
            Dim NodeL As List(Of MOD_NodeClass.NODE) = S.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLS, False, P3, False, False)
            If NodeL.Count = 2 Then
                sV1 = NodeToVertexDX(NodeL(0))
                sV2 = NodeToVertexDX(NodeL(1))

                If S.UseWaleN1 Then
                    sV1.z = WLS(S.WL1_Index).Z
                    Dim angI As Double = Mod_Math.FindAnglefromX(NodeL(0), NodeL(1))
                    Dim angIDeg As Double = cl_HololensExporterDeep.DeepExLinkUtils.Rad2Deg(angI)
                    Dim angWdeg As Double = cl_HololensExporterDeep.DeepExLinkUtils.Rad2Deg(WLS(S.WL1_Index).GetHorizontalAngleRAD(NN, NV, WP, False))
                    Dim NI As Double = cl_HololensExporterDeep.DeepExLinkUtils.NormalizeAngle(angIDeg)
                    Dim NW As Double = cl_HololensExporterDeep.DeepExLinkUtils.NormalizeAngle(angWdeg)

                    Dim calcAngle As Double = NI - NW
                    Dim angCorrections As Double = calcAngle - 90
                    If calcAngle > 180 Then
                        angCorrections = 90 - calcAngle
                    End If
                    res.AngleStartHor = angCorrections
                End If
                If S.GENERALTYPE = 0 Then
                    If S.UseWaleN2 Then
                        sV2.z = WLS(S.WL2_Index).Z
                        Dim angI As Double = Mod_Math.FindAnglefromX(NodeL(1), NodeL(0))
                        Dim angIDeg As Double = cl_HololensExporterDeep.DeepExLinkUtils.Rad2Deg(angI)
                        Dim angWdeg As Double = cl_HololensExporterDeep.DeepExLinkUtils.Rad2Deg(WLS(S.WL2_Index).GetHorizontalAngleRAD(NN, NV, WP, False))
                        Dim NI As Double = cl_HololensExporterDeep.DeepExLinkUtils.NormalizeAngle(angIDeg)
                        Dim NW As Double = cl_HololensExporterDeep.DeepExLinkUtils.NormalizeAngle(angWdeg)
                        Dim calcAngle As Double = NI - NW
                        Dim angCorrections As Double = calcAngle - 90
                        If calcAngle > 180 Then
                            angCorrections = 90 - calcAngle
                        End If
                        res.AngleEndHor = -angCorrections

                    End If
                End If

                Dim startV As New CalnotoCad.sVertexType(sV1.x, sV1.y, sV1.z)
                Dim endV As New CalnotoCad.sVertexType(sV2.x, sV2.y, sV2.z)
                ' Azimuth and distance are taken from start to end after any wale elevations have
                ' been applied.
                Dim bPolar As CalnotoCad.sPolar = startV.ThemBproper(endV)
                Dim azDef As Double = bPolar.getAngleDeg
                Dim distDef As Double = bPolar.distance
                res.SetupSupportByNodesAndAzimuth(sV1, azDef, distDef, U_W, L_W)

                res.Name = S.Name
                res.Tag = S.Tag
                res.Type = 1

                res.PlateTypeStartTag = S.AttachedStartPlateTag
                res.PlateTypeEndTag = S.AttachedEndPlateTag
                SetSupportConnections(res, S, P3)


                If S.StrutSectionType = 1 Then 'IsHydraulic
                    res.isHydraulic = True
                    res.BeamSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetHydraulicSectionTag(S.SP_Index, 1)
                    Dim hydrSection As MOD_HydraulicStruts.HydraulicStrut = P3.HydraulicStruts(S.SP_Index)
                    Dim occupancy As Double = 0
                    For Each currentComp In S.HYDcomponents
                        occupancy += currentComp.Length
                    Next

                    ' The hydraulic parts are centred along the strut, and the leftover length is
                    ' split into two dead pieces. Example: a distance of 10 and components
                    ' totalling 8 give dead pieces of 1 each. A type 1 component of length 3 with
                    ' LengthOut 1 becomes an outer piece of 2 at xBase and an inner piece of 1 at
                    ' xBase + 2, and xBase then advances by 3.
                    Dim alloweance As Double = (distDef - occupancy) / 2
                    Dim xBase As Double = 0
                    Dim dead1 As New MitaRen.HydraulicComponentDx() With {.Length = alloweance, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.Dead}
                    dead1.usePosition = True
                    dead1.Transform.Position.x = xBase
                    res.Components.AddComponent(dead1)
                    xBase += dead1.Length
                    For Each currentComp As MOD_Struts3D.HYDstrutComponent In S.HYDcomponents
                        If currentComp.Type = 1 Then
                            Dim outer As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.Length - currentComp.LengthOut, .LengthFull = currentComp.LengthOut, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.out, .isReverse = currentComp.isReverse}
                            outer.usePosition = True
                            outer.Transform.Position.x = xBase
                            res.Components.AddComponent(outer)
                            Dim inner As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.LengthOut, .LengthFull = currentComp.LengthOut, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.inn, .isReverse = currentComp.isReverse}
                            inner.usePosition = True
                            inner.Transform.Position.x = xBase + outer.Length
                            res.Components.AddComponent(inner)
                        Else
                            Dim ccp As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.Length, .LengthFull = currentComp.Length, .Type = currentComp.Type, .isReverse = currentComp.isReverse}
                            ccp.usePosition = True
                            ccp.Transform.Position.x = xBase
                            res.Components.AddComponent(ccp)
                        End If
                        xBase += currentComp.Length
                    Next
                    Dim dead2 As New MitaRen.HydraulicComponentDx() With {.Length = alloweance, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.Dead}
                    dead2.usePosition = True
                    dead2.Transform.Position.x = xBase
                    res.Components.AddComponent(dead2)
                Else
                    ' Other struts get one linear beam anchored at both ends, tagged with the
                    ' strut beam section of the same index.
                    res.BeamSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(S.SP_Index, 1)
                    Dim sbL As New MitaRen.BeamTypeDx() With {.isLinear = True, .isAnchoredAtStart = True, .isAnchoredAtEnd = True}
                    sbL.SectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetBeamSectionTag(S.SP_Index, 1)
                    res.Components.AddComponent(sbL)
                End If

                Return res
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' A wale end connects with type 3 and the wale's tag; any other end connects with type 1
        ''' and a node tag.
        ''' </summary>
        Friend Shared Sub SetSupportConnections(ByRef sup As MitaRen.SupportDx, ByRef strut As MOD_Struts3D.Strut3DD, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If strut.UseWaleN1 Then
                sup.ConnectionTypeStart = 3
                sup.ConnectionTagStart = DxLinkWrapperClass.IndexGetters.GetWaleFromIndex(strut.WL1_Index, P3).Tag
            Else
                sup.ConnectionTypeStart = 1
                sup.ConnectionTagStart = DxLinkWrapperClass.IndexGetters.GetNodeTagFromIndex(strut.N1)
            End If
            If strut.UseWaleN2 Then
                sup.ConnectionTypeEnd = 3
                sup.ConnectionTagEnd = DxLinkWrapperClass.IndexGetters.GetWaleFromIndex(strut.WL2_Index, P3).Tag
            Else
                sup.ConnectionTypeEnd = 1
                sup.ConnectionTagEnd = DxLinkWrapperClass.IndexGetters.GetNodeTagFromIndex(strut.N2)
            End If
        End Sub


        ''' <summary>
        ''' The start connection is chosen by priority: wall item (7), bracing line (6), wale (3),
        ''' then node (1). The end is free, with type 0 and tag FREE, unless UseNode2 is set.
        ''' </summary>
        Friend Shared Sub SetSupportConnections(ByRef sup As MitaRen.SupportDx, ByRef anchor As MOD_Anchors3D.Anchor3D, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If anchor.AttachToWallItemTag <> "" Then
                sup.ConnectionTypeStart = 7
                sup.ConnectionTagStart = anchor.AttachToWallItemTag
            ElseIf anchor.ConnectToBracingLineStart Then
                sup.ConnectionTypeStart = 6
                sup.ConnectionTagStart = anchor.ConnectBracingLineTagStart
            ElseIf anchor.UseWale1 Then
                sup.ConnectionTypeStart = 3
                sup.ConnectionTagStart = DxLinkWrapperClass.IndexGetters.GetWaleFromIndex(anchor.WS_Index1, P3).Tag
            Else
                sup.ConnectionTypeStart = 1
                sup.ConnectionTagStart = DxLinkWrapperClass.IndexGetters.GetNodeTagFromIndex(anchor.N1)
            End If
            If anchor.UseNode2 Then
                If anchor.UseWale2 Then
                    sup.ConnectionTypeEnd = 3
                    sup.ConnectionTagEnd = DxLinkWrapperClass.IndexGetters.GetWaleFromIndex(anchor.WS_Index2, P3).Tag
                Else
                    sup.ConnectionTypeEnd = 1
                    sup.ConnectionTagEnd = DxLinkWrapperClass.IndexGetters.GetNodeTagFromIndex(anchor.N2)
                End If
            Else
                sup.ConnectionTypeEnd = 0
                sup.ConnectionTagEnd = "FREE"
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing for WalerSectionType 2. Height and width come from the steel beam (D,
        ''' bf) or the concrete section (H, Bf), and default to 1 and 0.5 otherwise. A custom angle
        ''' swaps the two and stores the angle in Rotation.z.
        ''' </summary>
        Public Shared Function GetWaleSegmentDXfromWale3D(ByRef W As MOD_Wales3D.WaleSegment, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef NV As List(Of Mod_Math.NODE_VAR), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByVal maxWidth As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.WaleSegmentDx
            Dim res As New MitaRen.WaleSegmentDx
            Dim sV1 As New MitaRen.Vertex
            Dim sV2 As New MitaRen.Vertex
            If W.WalerSectionType = 2 Then Return Nothing
            ' A negative section index is written back to the source wale as 0.
            If W.WL_Index < 0 Then W.WL_Index = Math.Max(W.WL_Index, 0)
            Dim currentWalerSection As MOD_Wales.WaleSection = P3.WaleSections(W.WL_Index)
            Dim H_W As Double = 1
            Dim L_W As Double = 0.5
            If currentWalerSection.Type = 0 Then
                H_W = currentWalerSection.BM.D * MyI.ConvDX
                L_W = currentWalerSection.BM.bf * MyI.ConvDX
            ElseIf currentWalerSection.Type = 1 Then
                H_W = currentWalerSection.SL.H * MyI.ConvDX
                L_W = currentWalerSection.SL.Bf * MyI.ConvDX
            End If
            Dim PRF As New List(Of MOD_NodeClass.NODE)
            Dim NodeL As List(Of MOD_NodeClass.NODE) = W.GetStartEndNodes(NN, NV, WP, WLS, True)
            sV1 = NodeToVertexDX(NodeL(0))
            sV2 = NodeToVertexDX(NodeL(1))
            ' Cap beams are shifted sideways, perpendicular to the wale, by half the wall width
            ' plus half the wale height. Example: a wall width of 0.8 and H_W of 0.6 give 0.7; for
            ' a wale along +x the angle is −π/2, so both ends move 0.7 in −y. If the wall lookup
            ' throws, only the H_W/2 part is applied.
            If W.IsCapBeam Then
                Dim Xdspl As Double = 0
                Try
                    Dim IW_Index As Integer = P3.WallPerimeters(W.WP_Index).SEGS(W.WS_Index).DSindex
                    Dim IStage_Index As Integer = P3.WallPerimeters(W.WP_Index).SEGS(W.WS_Index).WallIndex

                    Xdspl = P3.DesignSections(IW_Index).Staging(IStage_Index).MyWall.W / 2
                Catch ex As Exception

                End Try
                Xdspl += H_W / 2
                Dim angRad = Mod_Math.FindAnglefromX(sV1.x, sV1.y, sV2.x, sV2.y) - Math.PI / 2


                sV1.x += Xdspl * Math.Cos(angRad)
                sV1.y += Xdspl * Math.Sin(angRad)
                sV2.x += Xdspl * Math.Cos(angRad)
                sV2.y += Xdspl * Math.Sin(angRad)
            End If

            Dim startV As New CalnotoCad.sVertexType(sV1.x, sV1.y, sV1.z)
            Dim endV As New CalnotoCad.sVertexType(sV2.x, sV2.y, sV2.z)
            Dim bPolar As CalnotoCad.sPolar = startV.ThemBproper(endV)
            Dim azDef As Double = bPolar.getAngleDeg
            Dim distDef As Double = bPolar.distance
            If W.UseCustomAngle Then
                res.isRotated = True
                res.SetupByNodesAndAzimuth(sV1, azDef, distDef, L_W, H_W)
                res.Transform.Rotation.z = W.CustomAngle
            Else
                res.SetupByNodesAndAzimuth(sV1, azDef, distDef, H_W, L_W)
            End If

            res.Name = W.Name
            ' For hydraulic wales, components are laid along x from 0, with type 4 dead pieces at
            ' both ends sized by the pin offsets. Every piece is shifted by maxWidth in y, and
            ' AdjustJointOffsets later shortens the end pieces.
            If W.WalerSectionType = 1 Then
                res.WaleSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetHydraulicSectionTag(W.WL_Index, 0)
                Dim xPosition As Double = 0
                res.Type = 1
                Dim dead1 As New MitaRen.HydraulicComponentDx() With {.Length = W.LpinOffsetStart, .Type = 4}
                dead1.usePosition = True
                dead1.Transform.Position.x = xPosition
                dead1.Transform.Position.y = maxWidth
                res.Components.AddComponent(dead1)
                xPosition += dead1.Length

                For Each currentComp As MOD_Wales3D.HYDwaleComponent In W.HYDcomponents
                    If currentComp.Type = 1 Then
                        Dim outer As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.Length - currentComp.LengthOut, .LengthFull = currentComp.LengthOut, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.out, .isReverse = currentComp.isReverse}
                        outer.usePosition = True
                        outer.Transform.Position.x = xPosition
                        outer.Transform.Position.y = maxWidth
                        res.Components.AddComponent(outer)
                        Dim inner As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.LengthOut, .LengthFull = currentComp.LengthOut, .Type = MOD_HydraulicComponents.sHydraulicComponentTypes.inn, .isReverse = currentComp.isReverse}
                        inner.usePosition = True
                        inner.Transform.Position.x = xPosition + outer.Length
                        inner.Transform.Position.y = maxWidth
                        res.Components.AddComponent(inner)
                    Else
                        Dim ccp As New MitaRen.HydraulicComponentDx() With {.Length = currentComp.Length, .LengthFull = currentComp.Length, .Type = currentComp.Type, .isReverse = currentComp.isReverse}
                        ccp.usePosition = True
                        ccp.Transform.Position.x = xPosition
                        ccp.Transform.Position.y = maxWidth
                        res.Components.AddComponent(ccp)
                    End If
                    xPosition += currentComp.Length
                Next

                Dim dead2 As New MitaRen.HydraulicComponentDx() With {.Length = W.LpinOffsetEnd, .Type = 4}
                dead2.usePosition = True
                dead2.Transform.Position.x = xPosition
                dead2.Transform.Position.y = maxWidth
                res.Components.AddComponent(dead2)
            Else
                res.Type = 0
                ' Other wales reference their wale section by the same index tag that
                ' ExportWaleSectionsToProject registered.
                res.WaleSectionTag = cl_HololensExporterDeep.DeepExLinkUtils.GetWaleSectionTag(W.WL_Index)
            End If
            res.Name = W.Name
            res.Tag = W.Tag
            Return res
        End Function

        ''' <summary>
        ''' The support sits at the first perimeter vertex, at the slab's top elevation. The
        ''' outline's z values are set to 0, and it becomes the closed generator line of a single
        ''' slab component, Bf·ConvDX wide and H·ConvDX thick, with 1 as its middle dimension.
        ''' </summary>
        Public Shared Function GetSupportDXfromSlab3D(ByRef slab As MOD_Slabs3D.Slab3D, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.SupportDx
            Dim res As New MitaRen.SupportDx
            Dim sV1 As New MitaRen.Vertex
            Dim sV2 As New MitaRen.Vertex
            Dim slabSect = P3.Slabs(slab.SL_Index)
            Dim height As Double = slabSect.H * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            Dim TopEl As Double = slab.GetTopElevation(P3.Surfaces3D, P3.DesignSections, P3)
            Dim currPerimeter As List(Of MitaRen.Vertex) = PerimeterToVertexList(P3.Perimeters3D(slab.PER_Index), P3)
            res.Transform.Position = New MitaRen.Vertex(currPerimeter(0).x, currPerimeter(0).y, TopEl)
            Dim TRC As New MitaRen.Polyline3D()
            For Each item In currPerimeter
                item.z = 0
            Next
            TRC.AddVertexList(currPerimeter)
            TRC.isClosed = True
            Dim slabDx As New MitaRen.SlabTypeDx() With {.Transform = New MitaRen.TransformDx(), .Dimension = New MitaRen.Vertex(slabSect.Bf * MOD_3D_Project.Project3D.GeneralInfo.ConvDX, 1, height)}
            slabDx.Name = slab.Name
            slabDx.CustomGeneratorLine = TRC
            slabDx.Tag = slab.Tag
            slabDx.Type = 3
            res.Components.AddComponent(slabDx)
            res.Type = 3
            Return res
        End Function

        ''' <summary>
        ''' IsVAR(i) chooses the variable or the fixed node list for index N1(i). Variable nodes use
        ''' their first elevation.
        ''' </summary>
        Public Shared Function PerimeterToVertexList(ByRef perimeter As MOD_Perimeters3D.Perimeter3D, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of MitaRen.Vertex)
            Dim res As New List(Of MitaRen.Vertex)
            For i As Integer = 0 To perimeter.PTS.Count - 1
                If perimeter.IsVAR(i) Then
                    res.Add(NodeVarToVertexDX(P3.NODES_VAR(perimeter.N1(i))))
                Else
                    res.Add(NodeToVertexDX(P3.NODES(perimeter.N1(i))))
                End If
            Next
            Return res
        End Function

        ''' <summary>
        ''' Subtracts the offset from each vertex into a new list and leaves the input unchanged.
        ''' </summary>
        Public Shared Function GetTranslatedVertexList(ByRef vertexList As List(Of MitaRen.Vertex), ByRef offset As MitaRen.Vertex) As List(Of MitaRen.Vertex)
            Dim res As New List(Of MitaRen.Vertex)
            For Each item In vertexList
                res.Add(item - offset)
            Next
            Return res
        End Function

        Public Shared Function NodeToVertexDX(ByRef N As MOD_NodeClass.NODE) As MitaRen.Vertex
            Return New MitaRen.Vertex With {.x = N.X, .y = N.Y, .z = N.Z}
        End Function
        ''' <summary>
        ''' Uses the first elevation Z(0), as ExportNodesToProject does.
        ''' </summary>
        Private Shared Function NodeVarToVertexDX(ByRef N As Mod_Math.NODE_VAR) As MitaRen.Vertex
            Return New MitaRen.Vertex With {.x = N.X, .y = N.Y, .z = N.Z(0)}
        End Function
        Private Shared Function Node3DToVertexDX(ByRef N As Node3D) As MitaRen.Vertex
            Return New MitaRen.Vertex With {.x = N.X, .y = N.Y, .z = N.Z}
        End Function

        Private Shared Function NodeClToVertexDX(ByRef N As sNodeCl) As MitaRen.Vertex
            Return New MitaRen.Vertex With {.x = N.x, .y = N.y, .z = N.z}
        End Function

        ''' <summary>
        ''' Returns Nothing unless two nodes are found. The tilt is asin(dz / (Lfix + Lfree)) in
        ''' degrees; for example, dz −5 over 10 gives −30. If |dz| exceeds that length, Math.Asin
        ''' returns NaN. The support length is the start-to-end distance, and its diameter comes
        ''' from the tieback's Dfix.
        ''' </summary>
        Public Shared Function GetSupportDXfromAnchor3D(ByRef S As MOD_Anchors3D.Anchor3D, ByRef NN As List(Of MOD_NodeClass.NODE), ByRef DS() As MOD_DesignSection.DesignSection, ByRef WS As List(Of MOD_Wales3D.WaleSegment), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.SupportDx
            Dim res As New MitaRen.SupportDx
            Dim sV1 As New MitaRen.Vertex
            Dim sV2 As New MitaRen.Vertex
            Dim U_W As Double = 1
            Dim L_W As Double = 0.5
            Dim PRF As New List(Of MOD_NodeClass.NODE)
            Dim NodeL As List(Of MOD_NodeClass.NODE) = S.GetStartEndNodes(DS, NN, 0, WS, WP, False, P3)
            If NodeL.Count = 2 Then
                sV1 = NodeToVertexDX(NodeL(0))
                sV2 = NodeToVertexDX(NodeL(1))
                Dim oVec As CalnotoCad.sVertexType = New CalnotoCad.sVertexType(sV1.x, sV1.y, sV1.z)
                Dim endVec As CalnotoCad.sVertexType = New CalnotoCad.sVertexType(sV2.x, sV2.y, sV2.z)
                Dim pPnt As CalnotoCad.sPolar = oVec.ThemBproper(endVec)
                Dim Alpha As Double = pPnt.getAngleDeg
                Dim lenAxial As Double = pPnt.distance
                Dim dY = sV2.z - sV1.z
                Dim L_axial As Double = S.Lfix + S.Lfree
                Dim slopeAngle = Math.Asin(dY / L_axial) * 180 / Math.PI

                res.SetupSupportByNodesAndAzimuth(sV1, Alpha, lenAxial, U_W, L_W)
                res.Transform.Rotation.z = slopeAngle
                res.Name = S.Name
                res.Tag = S.Tag
                res.Type = 0
                ' The tieback index is clamped to the last tieback and written back to the anchor.
                S.TB_Index = Math.Min(S.TB_Index, P3.Tiebacks.GetUpperBound(0))
                res.Dimension.y = P3.Tiebacks(S.TB_Index).Dfix * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
                res.Dimension.z = res.Dimension.y

                SetSupportConnections(res, S, P3)
                Return res
            End If
            Return Nothing
        End Function

        Public Sub SetDatabaseWallSectionsAndTemplates(ByRef W As MOD_Walls.Wall, ByRef WS As List(Of MitaRen.WallSectionDx), ByRef WT As List(Of MitaRen.WallTemplateDx))
            WS.Clear()
            WT.Clear()
        End Sub

        Sub SetWallTemplateDXmainpile(ByRef W As MOD_Walls.Wall)
        End Sub

        ''' <summary>
        ''' The footing origin is at its top (z + T), and the slab sits at the local origin. A
        ''' positive L adds one column L tall with a 0.2·L square section, so L 5 gives 1 by 1. Each
        ''' pile goes below the footing at local z = −(pile length + T); a length of 10 and T of 1
        ''' give −11. All axial loads in P are copied.
        ''' </summary>
        Public Shared Function GetFootingDXfromFooting3D(ByRef FT As MOD_Footings.Footing, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MitaRen.FootingsDx
            Dim res As New MitaRen.FootingsDx()
            res.Tag = FT.TAG
            res.Name = FT.Name
            res.FootingSlab.Dimension.x = FT.Bx
            res.FootingSlab.Dimension.y = FT.By
            res.FootingSlab.Dimension.z = FT.T
            res.FootingSlab.Transform.Position = New MitaRen.Vertex(0, 0, 0)
            res.Transform.Position = New MitaRen.Vertex(FT.x, FT.y, FT.z + FT.T)
            res.Transform.Rotation.z = FT.THETA
            res.Columns.Clear()
            If FT.L > 0 Then
                Dim colpile As New MitaRen.WallItemDx()
                colpile.Dimension.x = FT.L * 0.2
                colpile.Dimension.y = FT.L * 0.2
                colpile.Dimension.z = FT.L
                colpile.useLocalDef = True
                colpile.Transform.Position = New MitaRen.Vertex(0, 0, 0)
                res.Columns.Add(colpile)
            End If

            If FT.Piles.Count > 0 Then
                For i As Integer = 0 To FT.Piles.Count - 1
                    Dim colpile As New MitaRen.WallItemDx()
                    colpile.Dimension.x = FT.Piles(i).MyPile.MyPile.GetDiameterBasic(0, MOD_3D_Project.Project3D)
                    colpile.Dimension.y = colpile.Dimension.x
                    colpile.Dimension.z = FT.Piles(i).MyPile.GetLength
                    colpile.useLocalDef = True
                    colpile.Transform.Position = New MitaRen.Vertex(FT.Piles(i).localX, FT.Piles(i).localY, -FT.Piles(i).MyPile.GetLength - FT.T)
                    res.Columns.Add(colpile)
                Next
            End If
            For foo As Integer = 0 To FT.P.GetUpperBound(0)
                res.AxialLoad.Add(FT.P(foo))
            Next
            Return res
        End Function

        ''' <summary>
        ''' ShapeType 0 makes the plate square, with b equal to h. Otherwise b comes from Btop. All
        ''' sizes are scaled by ConvDX.
        ''' </summary>
        Public Shared Function GetBearingPlateTypeDXfromBearingPlate(ByRef FT As MOD_SlopeStabl.BearingPlate) As MitaRen.BearingPlateDX
            Dim res As New MitaRen.BearingPlateDX
            res.Tag = FT.TAG
            res.Name = FT.Name
            res.h = FT.B * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            If FT.ShapeType = 0 Then
                res.b = res.h
            Else
                res.b = FT.Btop * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            End If

            res.t = FT.t1 * MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            Return res
        End Function

        ''' <summary>
        ''' Performs the same XML round trip as ConvertDtmToDeepExLinkDtm, done through MitaRen's
        ''' stream helpers instead of a local serializer.
        ''' </summary>
        Public Shared Function ConvertDtmLite1to2(ByVal oldDtm As HelixPile.CalnotoCad.sDtmLite) As ValriLix.Dtm.sDtmLite
            Return MitaRen.Utilities.XML.ImportFromXMLstream(Of ValriLix.Dtm.sDtmLite)(MitaRen.Utilities.XML.ExportToXMLstream(oldDtm))
        End Function
    End Class
End Module
