' Holds the project-wide state of a 3D deep-excavation model: counters for generating item numbers
' and tags, display flags, and the lists of walls, supports, soils, surfaces, tunnels, loads and
' results. Stage checks first clear matching start/end nodes on 3D perimeters. They then align the
' first final-profile surface to the project's stage count and recheck struts, wale segments and
' anchors against that count. WriteToXML and ReadToXML save and restore only a subset of this
' state: stone columns, geotextiles, load imports, pile fin configurations, Su profiles, the
' ReadCanadianSteelMemberDatabase value and the map reference. Reading replaces those lists and
' puts back a default stone column section when none was loaded.
Imports HelixPile.MOD_SteelConnectionInstance
Imports HelixPile.MOD_Strands
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MODsoils
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_SoilLayer
Imports HelixPile.MOD_EmbankmentTemplate
Imports HelixPile.MOD_ExtrudedStructure
Imports HelixPile.MOD_Struts3D
Imports HelixPile.MOD_Anchors3D
Imports HelixPile.MOD_BracingLine3D
Imports HelixPile.MOD_Slabs3D
Imports HelixPile.MOD_Surfaces3D
Imports HelixPile.MOD_Wales3D
Imports HelixPile.MOD_WallPerimeters
Imports HelixPile.MOD_Perimeters3D
Imports HelixPile.MOD_DCP
Imports HelixPile.MOD_SPT
Imports HelixPile.MOD_SuProfile
Imports ValriLix.Dtm
Imports HelixPile.MODmathematics
Imports HelixPile.MOD_MapReferences
Imports HelixPile.MOD_ProjectAreas
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODiterate
Imports HelixPile.MOD_Opti
Imports HelixPile.MOD_Hydrology
Imports HelixPile.MOD_LoadGroup
Imports HelixPile.MOD_WallResultFEM3D_STR
Imports HelixPile.MODio
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_Wales
Imports HelixPile.MODcsv
Imports HelixPile.MODhtml
Imports HelixPile.MOD_USACE
Imports HelixPile.MOD_Opsis2D
Imports HelixPile.MOD_UtilityLines
Imports HelixPile.MOD_TrainLoads
Imports HelixPile.MOD_SubwayAlignment
Imports HelixPile.MOD_CrossSectionPlan
Imports HelixPile.MOD_SegmentalLining
Imports HelixPile.MOD_PrestressedReinforcement
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_Struts
Imports HelixPile.MOD_RC_Slab
Imports HelixPile.MOD_BuildingDamageCostProfile
Imports HelixPile.MOD_BuildingClassification
Imports HelixPile.MOD_Geogrids
Imports HelixPile.MOD_UtilitySection
Imports HelixPile.MOD_UniformAreaSurcharge
Imports HelixPile.MOD_MicroTunnelHYDcalculator
Imports HelixPile.MOD_TunnelInstallTemplate
Imports HelixPile.MOD_LineResults3d
Imports HelixPile.MOD_LineLoading
Imports DeepEx2.TimeEvents
Imports HelixPile.MOD_LoadCombinationsAndSettings
Imports HelixPile.MOD_SoilZone
Imports HelixPile.MOD_WallLoad3D
Imports HelixPile.MOD_SensorSupportCalculator
Imports HelixPile.MOD_Sensors_To_Supports
Imports HelixPile.MOD_GFRP_Material
Imports HelixPile.MOD_HDPE_MATERIALS
Imports HelixPile.MOD_MagicLags
Imports HelixPile.MOD_BasementWall
Imports HelixPile.MOD_WallSegmentStressCheckResults
Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep
        Public DxLinkWrap As DxLinkWrapperClass = New DxLinkWrapperClass
        ''' <summary>
        ''' Each counter in this block holds the number to hand out for the next item of its kind;
        ''' SetNextWallSectionTag shows the pattern of using the current value and then incrementing
        ''' it, so generated names stay distinct only while a counter is never lowered.
        ''' </summary>
        Public CounterNextWallPerimeter As Integer = 0
        Public CounterNextBracingLine As Integer = 0
        Public CounterNextStrut3D As Integer = 0
        Public CounterNextAnchor3D As Integer = 0
        Public CounterNextWaleSegment As Integer = 0
        Public CounterNextWallSection As Integer = 0
        Public CounterNextStrutLengthPoint As Integer = 0
        Public CounterNextFooting As Integer = 0
        Public CounterNextSlab3D As Integer = 0
        Public CounterNextWallItem As Integer = 0
        ' used for both wall items and geagrid items and other items that share the same name, format, and functionality
        Public CounterNextBearingPlate As Integer = 0
        Public CounterNextBuildingDamageCostProfile As Integer = 0
        Public CounterNextGeoSection As Integer = 0
        Public CounterBoringDBID As Integer = 0
        Public CounterNextEmbankmentTemplate As Integer = 0
        Public CounterNextSubwayLine As Integer = 0
        Public CounterNextUtilityQuick As Integer = 0
        Public CounterNextBasementWall As Integer = 0
        Public CounterNextNode As Integer = 0
        Public CounterNextNodeVAR As Integer = 0
        Public CounterNextSupportElement3D As Integer = 0
        ''' <summary>
        ''' Starts at -1, unlike every other counter in this block, which starts at 0.
        ''' </summary>
        Public CounterNextTunnelBolt As Integer = -1
        Public fl_SaveBesideProjects As Boolean = False
        Public fl_ExportFullDTM As Boolean = True
        Public fl_ExportBuildingsAsWallSegments As Boolean = False
        Public LowestStageLevels As New List(Of Double) ' some are underwater...
        Public ViewingHeight As Double = 5
        Public RegenViewLimitsNow As Boolean = False
        Public StageNumber As Integer = -1
        Public MapRef As New MapReference
        Public ProjectRegion As New ProjectArea
        Public ExtrudedStructures As New List(Of ExtrudedStructure)
        Public Struts3D As New List(Of Strut3DD)
        Public Struts3Dvisible As New List(Of Integer)
        Public Anchors3D As New List(Of Anchor3D)
        Public WallPerimeters As New List(Of WallPerimeter)
        Public Perimeters3D As New List(Of Perimeter3D)
        Public Slabs3D As New List(Of Slab3D)
        ''' <summary>
        ''' Order matters here: InitialSurface treats element 0 as the starting ground surface, so
        ''' inserting a surface at the front changes what it returns.
        ''' </summary>
        Public Surfaces3D As New List(Of Surface3D)
        ''' <summary>
        ''' Holds the same Surface3D type as Surfaces3D but is a separate list, so InitialSurface
        ''' and the stage check never look at it.
        ''' </summary>
        Public Water3D As New List(Of Surface3D)
        Public WaleSegments As New List(Of WaleSegment)
        Public WaleSegmentsVisible As New List(Of Integer)
        Public ExtrudedStructuresVisible As New List(Of Integer)
        Public Anchors3DVisible As New List(Of Integer)
        Public WallPerimetersVisible As New List(Of Integer)
        Public WallResultsFEM3D_STR As New List(Of WallPerimeterResults)
        Public CandidateStationsVisible As New List(Of Integer)
        Public NODES As New List(Of NODE)
        Public NODES_VAR As New List(Of NODE_VAR)
        Public Struts As New List(Of Strut)
        Public WaleSections As New List(Of WaleSection)
        Public SteelConnections As New List(Of SteelConnectionInstance)
        Public SteelConnectionsVisible As New List(Of Integer)
        Public UtilityNetworks As New List(Of UtilityNetwork)
        Public UtilityNetworksVisible As New List(Of TripleDetectionList)
        Public ShowTunnelCalcItems As Boolean = True
        Public Buildings As New List(Of Building)
        Public Footings As New List(Of Footing)
        Public Soils As New List(Of Soil)
        Public Borings As New List(Of Boring)
        Public CPTlogs As New List(Of CPTlog)
        Public SPT_Records As New List(Of SPT_Record)
        Public DCP_Records As New List(Of DCP_Record)
        Public SuProfiles As New List(Of SuProfile)
        Public RT_WallSections As New List(Of RT_Wall)
        Public Linings As New List(Of LiningSection)
        Public TunnelSections As New List(Of TunnelSection)
        Public TunnelInstallTemplates As New List(Of TunnelInstallTemplate)
        Public TrainSections As New List(Of TrainSection)
        Public TimeHistoryMultipliers As New List(Of TimeHistoryMultiplier)
        Public UniformAreaSurcharges As New List(Of UniformAreaSurcharge)
        Public BearingPlates As New List(Of BearingPlate)
        Public HydraulicStruts As New List(Of HydraulicStrut)
        Public HydraulicWalers As New List(Of HydraulicWale)
        Public TimberStrutSections As New List(Of TimberSection)
        Public TimberWalerSections As New List(Of TimberSection)
        Public PileFinConfigs As New List(Of PileFinConfiguration)
        Public NonHelicalSections As New List(Of Object)
        Public GeneralInfo As New ProjectInformation
        ''' <summary>
        ''' Declared with upper bound 0, so it starts as a one-element array that has only index 0.
        ''' </summary>
        Public DEEP_COST(0) As MOD_COST.COST
        Public SensorSupportConnectors As New List(Of SensorToSupportConnector)
        Public SensorSupportResults As New List(Of SensorSupportResult)
        Public BuildingDamageClassProfiles As New List(Of BuildingDamageClassProfile)
        Public BuildingScoreDisplacementLimitProfiles As New List(Of BuildingScoreDisplacementLimitProfile)
        Public StrainRecommendationMonitoringCategoryLists As New List(Of StrainRecommendationMonitoringCategoryList)
        Public SensorBuildingConnectors As New List(Of SensorToSupportConnector)
        Public ConstructionEvents As New TimeLine
        Public BuildingDamageCostProfiles As New List(Of BuildingDamageCostProfile)
        Public BuildingDamageCostAnalysis As New BuildingDamageCostAnalysisSettings
        Public BuildingDamageSummary As New MOD_BuildingDamage.Building_SettlementDamage
        Public BuildingDamageSummaryStage As New List(Of MOD_BuildingDamage.Building_SettlementDamage)
        Public BuildingDamageMaxForView As New BuildingDamageCost
        Public StoneColumnSections As New List(Of StoneColumn)
        Public LoadImports As New List(Of ExternalLoadImporter)
        Public SupportElementGroups As New List(Of SupportElementGroup)
        Public SupportElementGroupsVisible As New List(Of Integer)
        Public SteelStrips As New List(Of SteelStrip)
        Public GeoGrids As New List(Of GeoGrid)
        Public GeoTextiles As New List(Of Geotextile)
        Public TunnelData As New TunnelSegmentSectionHolder
        Public TopoOptions As New TopoPointSourceOptions
        Public TopoViewOptions As New TopoSurfaceShadeOptions
        Public TopoPointConnectionConnectors As New List(Of TopoPointConnectorContainer)
        Public TopLeftPointLatLong As New Dpoint
        Public BottomRightPointLatLong As New Dpoint
        Public TopLeftPTxy As New Dpoint
        Public BotRightPTxy As New Dpoint
        Public SubwayLines As New List(Of SubwayAlignment)
        Public tempLines As New List(Of LineSegment)
        Public GeoSections As New List(Of CrossSectionPlan)
        Public EmbankmentTemplates As New List(Of EmbankmentTemplate)
        Public EmbankmentLines As New List(Of UtilityNetwork)
        Public UtilityLines As New List(Of SubwayAlignment)
        Public UtilityLinesVisible As New List(Of Integer)
        Public SubwayLinesVisible As New List(Of Integer)
        Public BoringsVisible As New List(Of Integer)
        Public LineDisplacementResults As New List(Of LineResults3d)
        Public TunnelOffsetDX As Double = 10
        Public TunnelOffsetDL As Double = 30
        Public TunnelCostOptions As New TunnelCostEstimator
        Public SteelStrands As New List(Of SteelStrand)
        Public PrestressedReinforcements As New List(Of PrestressedReinforcement)
        Public GFRP_Materials As New List(Of GFRP_Material)
        Public SoilStratigraphy3DFEM As New SoilStratigraphy3DFEM
        Public FEM3d_stageproperties As New List(Of FEM3D_Stage_properties)
        Public FEM3D_modelproperties As New FEM3D_Model_properties
        Public FEM3D_AdjustWalerMomentsForShearDifferences As Boolean = True
        Public SoilZones3D As New List(Of SoilZone3D)
        Public WallAreaLoads3D As New List(Of WallAreaLoad3D)
        Public ExtrudedVolumes As New List(Of SoilZone3D)
        Public HDD_Settings As New MicroTunnelHydraulicFractureCalculator
        Public HDD_FractureResults As New List(Of HYDfractureStageResultHolder)
        Public BasementWalls As New List(Of BasementWall)
        Public SubwayOptimizer As New SubwayPositionOptimization
        Public CadMapperRoads As New CadMapperRoads
        Public SubwayOptionNodes As New List(Of SubwayOptionNodes)
        Public performsubwayoptimazation As Integer = -1
        Public StartingOptimizationpoint As New Node3D
        Public selectedsubwayline As Integer = -1
        Public LinearLoads3D As New List(Of LinearLoad)
        Public PointLoadGroups As New List(Of LoadGroup)
        Public UtilitySections As New List(Of UtilitySection)
        Public HPDE_Materials As New List(Of HDPE_Material)
        Public FEM3D_SAVED As Boolean = False
        Public UsePlasticSectionModulusForSheetPiles As Boolean = False
        ' assumes that the first surface is the initial elevation
        Public Function InitialSurface() As sDtmLite
            ' Returns Nothing for a project with no surfaces, so callers must test the result
            ' before reading the DTM.
            If Surfaces3D.Count > 0 Then
                Return Surfaces3D(0).SurfaceDtm
            Else
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Brings stage counts into line across the model; the surface is adjusted before any
        ''' supports are checked, so the supports see the stage count as it stands after that
        ''' adjustment.
        ''' </summary>
        Public Sub PerformStageConsistencyCheck3DFEM(Optional ByVal OptAskSurfaceChangeB As Boolean = False,
                                                     Optional OptCheckInitialSurface As Boolean = False)
            Dim NmaxFEM3D As Integer
            Dim NmaxStages As Integer
            ' Runs before the stage counts are taken, so the perimeter node cleanup is done first
            ' whichever path called this check.
            Call Perimeter3DclearMatchingStartEndNodes()
            NmaxFEM3D = MaxNumberOfStages()
            For Each surf As Surface3D In Surfaces3D
                ' Only the first surface of the final-profile type is adjusted; Exit For leaves
                ' any later surfaces of that type untouched.
                If surf.Type = Surface3D.enumSurface3Dtype.TProfileFinel Then
                    Call surf.AdjustStagesToNMAX(NmaxFEM3D)
                    Exit For
                End If
            Next
            ' Recomputed after the surface adjustment rather than reusing NmaxFEM3D, so struts,
            ' wales and anchors are checked against the count after that step.
            NmaxStages = MaxNumberOfStages()
            For Each strt As Strut3DD In Struts3D
                Call strt.RecheckStages(NmaxStages)
            Next
            For Each wseg As WaleSegment In WaleSegments
                Call wseg.RecheckStages(NmaxStages)
            Next
            For Each anch As Anchor3D In Anchors3D
                Call anch.RecheckStages(NmaxStages)
            Next
        End Sub


        ''' <summary>
        ''' Returns the tag built from the current counter and then advances it, e.g. with the
        ''' counter at 4 the result is "WALL_SECTION_4" and the counter becomes 5; each call
        ''' therefore consumes a number even if the tag is discarded.
        ''' </summary>
        Public Function SetNextWallSectionTag() As String
            SetNextWallSectionTag = "WALL_SECTION_" & CounterNextWallSection
            CounterNextWallSection += 1
        End Function
        ''' <summary>
        ''' Searches every bracing line of every segment of every wall perimeter and returns the
        ''' first whose tag matches, ignoring letter case; on a match it also reports the perimeter
        ''' and segment positions through the ByRef indexes.
        ''' </summary>
        Public Function GetBracingLineByTag(ByRef TAG As String, Optional ByRef WP_Index As Integer = -1, Optional ByRef WSEG_Indx As Integer = -1) As BracingLine3D
            If WallPerimeters Is Nothing Then
                Return Nothing
            Else
                ' Search order is perimeter, then segment, then bracing line, so when two lines
                ' share a tag the one in the lowest perimeter and segment wins.
                For I = 0 To WallPerimeters.Count - 1
                    For J = 0 To WallPerimeters(I).SEGS.Count - 1
                        If WallPerimeters(I).SEGS(J).BracingLines.Count > 0 Then
                            For II = 0 To WallPerimeters(I).SEGS(J).BracingLines.Count - 1
                                ' Both sides are upper-cased, so "bl_1" finds a line tagged
                                ' "BL_1".
                                If WallPerimeters(I).SEGS(J).BracingLines(II).Tag.ToUpper = TAG.ToUpper Then
                                    ' The indexes are written only when a match is found; on a
                                    ' miss they keep whatever the caller passed, which is -1 when
                                    ' the caller omits them.
                                    WP_Index = I
                                    WSEG_Indx = J
                                    Return WallPerimeters(I).SEGS(J).BracingLines(II)
                                End If
                            Next
                        End If
                    Next
                Next
                ' Reached when no tag matches, including when there are no perimeters, segments or
                ' bracing lines.
                Return Nothing
            End If
        End Function
        ''' <summary>
        ''' Creates one starting stone column section only when the list is empty, so calling it
        ''' again never adds a duplicate; ReadToXML relies on this after loading a file without
        ''' stone columns.
        ''' </summary>
        Public Sub SetDefaultStoneColSections()
            If StoneColumnSections.Count <= 0 Then
                Dim stcol As New StoneColumn
                stcol.Name = "Encased stone column"
                stcol.D = 2.0
                stcol.J = 200.0
                ' Unit systems numbered above 1 replace both the diameter and J values set just
                ' above, e.g. system 2 gives D = 0.6 and J = 1600 instead of 2.0 and 200.
                If GeneralInfo.UnitSystem > 1 Then
                    stcol.D = 0.6 : stcol.J = 1600.0
                End If
                ' The section's zone gets a single stage entry for stage 0 with OCR 1 and soil
                ' index 1, so that soil index must refer to an existing soil.
                Dim stprop As New SoilZoneStageProperties
                stprop.MyStage = 0
                stprop.OCR = 1
                stprop.SoilIndex = 1
                stcol.MyZone.StageProperties.Add(stprop)
                StoneColumnSections.Add(stcol)
            End If
        End Sub
        ''' <summary>
        ''' Writes one element named by GENNAME, defaulting to "Project3D", with the given ID
        ''' attribute and a child entry for each saved collection; the child element names must
        ''' match the names ReadToXML looks for.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "Project3D")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            '---------------------- stone column sections
            StoneColumn.WriteXMLlist(w, StoneColumnSections, "List", "StoneColumnSections")
            '-----------end stone column
            '---------------------- write geotextiles in XML to xml object
            Geotextile.WriteXMLlist(w, GeoTextiles, "List", "GeoTextiles")
            '----------------------END geotextiles in XML to xml object

            ExternalLoadImporter.WriteXMLlist(w, "List", LoadImports, "LoadImports")
            ' Each list writer is given its own wrapper element name, and these names are what
            ' ReadToXML branches on when loading.
            PileFinConfiguration.WriteListXML(w, PileFinConfigs, "Fins", "PileFinConfigs")

            SuProfile.WriteXMLlist(w, SuProfiles, "SuProfiles")
            ' Written as the element's text, and on reading it is restored from the InnerText of
            ' the element with this same name.
            w.WriteElementString("ReadCanadianSteelMemberDatabase", ReadCanadianSteelMemberDatabase)
            ' The map reference is skipped when Nothing; on reading, a missing entry leaves the
            ' fresh default MapReference that ReadToXML creates.
            If MapRef IsNot Nothing Then
                MapRef.WriteToXML(w, "MapRef")
            End If
            ' Closes the element opened with GENNAME, so every write between here and the start
            ' element ends up as its child.
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of the element that WriteToXML produced, not that element
        ''' itself, and matches the children by name, so their order in the file does not matter.
        ''' </summary>
        Public Sub ReadToXML(ByRef wn As System.Xml.XmlNodeList)
            ' Each list is replaced with a new instance rather than cleared, so code still holding
            ' the previous list objects will not see the loaded data.
            StoneColumnSections = New List(Of StoneColumn)
            GeoTextiles = New List(Of Geotextile)
            LoadImports = New List(Of ExternalLoadImporter)
            PileFinConfigs = New List(Of PileFinConfiguration)
            SuProfiles = New List(Of SuProfile)
            MapRef = New MapReference
            ' Child elements with names not handled below are ignored, and a collection missing
            ' from the file stays empty except for stone columns.
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "StoneColumnSections"
                        Call StoneColumn.ReadXMLlist(n.ChildNodes, StoneColumnSections)
                    Case "GeoTextiles"
                        Call Geotextile.ReadXMLlist(n.ChildNodes, GeoTextiles)
                    Case "LoadImports"
                        Call ExternalLoadImporter.ReadXMLlist(n.ChildNodes, LoadImports)
                    Case "PileFinConfigs"
                        Call PileFinConfiguration.ReadListXML(n.ChildNodes, PileFinConfigs)
                    Case "SuProfiles"
                        Call SuProfile.ReadXMLlist(n.ChildNodes, SuProfiles)
                    Case "MapRef"
                        ' Reads into the new MapReference created above, so nothing from the map
                        ' reference held before loading is kept.
                        Call MapRef.ReadXML(n)
                    Case "ReadCanadianSteelMemberDatabase"
                        ReadCanadianSteelMemberDatabase = n.InnerText
                End Select
            Next
            ' Files without stone column sections still end up with the one default section,
            ' because SetDefaultStoneColSections only adds it when the list is empty.
            If StoneColumnSections.Count = 0 Then
                Call SetDefaultStoneColSections()
            End If
        End Sub
    End Class
End Module
