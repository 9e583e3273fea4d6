' Turns a design section's state into plain-text lines and a nested dictionary that summarise its
' geometry, walls, supports and analysis warnings. GenerateDescription is the main builder. It
' first describes the initial and final ground surfaces through GenerateCoordinateDescriptions,
' then picks a layout by wall count. For two walls it tests IsTieredExcavation, IsDeadManWall and
' IsBinType in that order, and adds depths, coordinates, support methods from
' GetSupportMethodDescription and wall data from GetWallString. These methods read the shared
' Staging array, Supports list, ShapeType and ProjectInfo. GetNumberOfWalls serves as the last
' zero-based wall index (0 means one wall), and GetNumberOfStages as the final stage index.
Imports HelixPile.MOD_3D_Project.Analysis.Results
Imports HelixPile.MOD_3D_Project.Materials
Imports HelixPile.MOD_3D_Project.Analysis
Imports HelixPile.MOD_3D_Project.Environment
Imports HelixPile.MODfenceClass
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODreportParameters
Imports HelixPile.MOD_DrawingSmallObjects
Imports HelixPile.MOD_DeepSmallClasses

Imports Microsoft.Office.Interop.Word
Imports System.Xml.Serialization
Imports GMap.NET
Imports DeepEx
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Reflection
Imports DeepEx.InternalSoilEntry
Imports rm = HelixPile.My.Resources.Resources.FrmMain
Imports HelixPile.MOD_3D_Project
Imports HelixPile.Lang
Imports HelixPile.MOD_DeepSmallClasses.PolygonR
Imports HelixPile.MOD_StageHolders
Imports HelixPile.MOD_WallTypeClass
Imports HelixPile.MOD_DeepCalculator
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_SoilRegions
Imports HelixPile.MOD_ULS_Group
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_Warnings
Imports HelixPile.MOD_TrainLoads
Imports HelixPile.MOD_Tunnels
Imports HelixPile.MOD_StageClass
Imports Triangle.Topology.DoubleEdge

Partial Module MOD_DesignSection
    '---Main class-------------
    Partial Public Class DesignSection

        ''' <summary>
        ''' Builds a dictionary with a warning count and a list of per-warning dictionaries of plain
        ''' values, ready for serialization. Optional keys are omitted rather than written as
        ''' negative numbers: stageNumber, wallIndex, itemIndex and type appear only when the
        ''' matching warning field is zero or more.
        ''' </summary>
        Public Function AddAnalysisWarningsToJSON() As Dictionary(Of String, Object)
            Dim AnalysisWarn As New Dictionary(Of String, Object)

            ' A missing or empty MyWarnings gives the same shape as a filled one, count 0 plus an
            ' empty list, so consumers can read both keys unconditionally.
            If Me.MyWarnings Is Nothing OrElse Me.MyWarnings.Count = 0 Then

                AnalysisWarn.Add("warningCount", 0)

                'Empty warning list
                AnalysisWarn.Add("warnings", New List(Of Object)())
                Return AnalysisWarn

            Else
                AnalysisWarn.Add("warningCount", Me.MyWarnings.Count)

                Dim WarningsList As New List(Of Dictionary(Of String, Object))

                Dim ii As Integer
                For ii = 0 To Me.MyWarnings.Count - 1
                    Dim WarnDic As New Dictionary(Of String, Object)
                    Dim oneWarn As Warning = Me.MyWarnings(ii)

                    ' Numbering is 1-based by list position, so the third warning in MyWarnings
                    ' gets warningNumber 3.
                    WarnDic.Add("warningNumber", ii + 1)
                    WarnDic.Add("isCritical", oneWarn.Vital)
                    WarnDic.Add("criticality", If(oneWarn.Vital, "Critical", "General recommendation"))

                    ' A negative StageNo marks a warning that is not tied to one stage, so only
                    ' the appliesTo text is written.
                    If oneWarn.StageNo >= 0 Then
                        WarnDic.Add("stageNumber", oneWarn.StageNo)
                        WarnDic.Add("appliesTo", "Stage " & oneWarn.StageNo)
                    Else
                        WarnDic.Add("appliesTo", "All stages")
                    End If

                    If oneWarn.WLindex >= 0 Then
                        WarnDic.Add("wallIndex", oneWarn.WLindex)
                        ' Only index 0 is named Left wall; every other non-negative index,
                        ' including 2 or more in a multi-wall model, is labelled Right wall.
                        WarnDic.Add("wall", If(oneWarn.WLindex = 0, "Left wall", "Right wall"))
                    Else
                        WarnDic.Add("wall", "All walls")
                    End If

                    WarnDic.Add("description", oneWarn.Description)
                    WarnDic.Add("currentValue", oneWarn.Value)
                    WarnDic.Add("recommendedValue", oneWarn.ValueRec)
                    WarnDic.Add("suggestedAction", oneWarn.Recommend)

                    If oneWarn.Index >= 0 Then
                        WarnDic.Add("itemIndex", oneWarn.Index)
                    End If
                    If oneWarn.Type >= 0 Then
                        WarnDic.Add("type", oneWarn.Type)
                    End If

                    WarningsList.Add(WarnDic)

                Next

                'add warnings to JSON
                AnalysisWarn.Add("warnings", WarningsList)
                Return AnalysisWarn
            End If


        End Function


        ''' <summary>
        ''' Builds the ordered list of text lines describing the model. The common header (ground
        ''' surfaces, trains, AASHTO) comes first, then a block chosen by wall count, then
        ''' per-support details and a tunnel note. P3 supplies the wall sections and the project's
        ''' design sections.
        ''' </summary>
        Public Function GenerateDescription(ByRef P3 As Project3D_Deep) As List(Of String)
            Dim RecommendationText As New List(Of String)

            Dim NumberOfWalls = GetNumberOfWalls()

            Dim recWallType As New List(Of Integer)
            Dim recWallTypeClassIndex As New List(Of Integer)
            Dim recWallTypeName As New List(Of String)
            Dim iw As Integer

            ' Collects, per wall position, the wall type, wall type class index and class
            ' description, looked up through each staging wall's MyWallIndex, so later blocks can
            ' index these lists by the same position as Staging.
            For iw = 0 To NumberOfWalls
                Dim localWallIndex = Staging(iw).MyWall.MyWallIndex
                recWallType.Add(P3.WallSections(localWallIndex).WallType)
                recWallTypeClassIndex.Add(P3.WallSections(localWallIndex).WallTypeClassIndex)
                recWallTypeName.Add(WallTypeClasses(recWallTypeClassIndex(iw)).Describe)
            Next

            Dim NumberOfStages = GetNumberOfStages()

            ' Stage 0 and the final stage index are passed as text because
            ' GenerateCoordinateDescriptions converts them back with CInt.
            RecommendationText.Add(GenerateCoordinateDescriptions("0", "Initial "))
            RecommendationText.Add(GenerateCoordinateDescriptions(CStr(NumberOfStages), "Final stage "))

            If Me.Trains.Count > 0 Then
                RecommendationText.Add("Train loads present")
            End If

            ' Any design section whose name contains AASHTO in any letter case adds the highway
            ' line; Exit For keeps it to one line even if several sections match.
            For Each item In P3.DesignSections
                If item.Name.ToUpper.Contains("AASHTO") Then
                    RecommendationText.Add("Highway project with AASHTO load combinations in US")
                    Exit For
                End If
            Next

            ' NumberOfWalls is the last wall index: 0 means a single wall, 1 a pair, and larger
            ' values three or more walls.
            Select Case NumberOfWalls
                Case Is = 0
                    Dim excDepth As Double = GetExcavationMax(0)
                    Dim maxL = GetMaxWallL(0)
                    ' Only box and circular shapes produce text here; long 2D and corner shapes
                    ' give an empty string, and an unassigned Nothing also compares equal to an
                    ' empty string in this test, so neither adds a line.
                    Dim ExcavationShapeDescribe = ReturnExcavationShapeDecribe(True)
                    If ExcavationShapeDescribe <> "" Then
                        RecommendationText.Add(ExcavationShapeDescribe)
                    End If
                    ' Depths and coordinates are rounded to 3 decimals and followed by the
                    ' project's length unit, while top elevations are printed unrounded.
                    RecommendationText.Add("Excavation depth: " & CStr(Math.Round(excDepth, 3)) & " " & ProjectInfo.UnitL)
                    RecommendationText.Add("Wall depth: " & CStr(Math.Round(maxL, 3)) & " " & ProjectInfo.UnitL)
                    RecommendationText.Add("Top of wall elevation: " & CStr(Staging(0).MyWall.Top) & " " & ProjectInfo.UnitL)
                    RecommendationText.Add("Wall x coordinate: " & CStr(Math.Round(Staging(0).MyWall.X, 3)) & " " & ProjectInfo.UnitL)
                    ' The lower of the final water level and the excavation-side water level is
                    ' reported, for example Z 4.0 and Zexc 2.5 give 2.5.
                    RecommendationText.Add("Final minimum water elevation: " & CStr(Math.Min(Staging(0).S(NumberOfStages).Water.Z, Staging(0).S(NumberOfStages).Water.Zexc)) & " " & ProjectInfo.UnitL)

                    ' For a long 2D excavation with wall type 1 or 8, excavation-side water
                    ' standing above the first point of the final right surface marks the project
                    ' as a marine bulkhead.
                    If ShapeType = 0 Then
                        Select Case recWallType(0)
                            Case Is = 1, 8
                                If Staging(0).S(NumberOfStages).Water.Zexc > Staging(0).S(NumberOfStages).SurfaceR(0).Y Then
                                    RecommendationText.Add("Description: Bulkhead project in marine environment")
                                End If
                        End Select
                    End If

                    RecommendationText.Add("Recommended wall data: " & GetWallString(0, P3))
                    ' Name and class index are added only for section-based walls; the RT wall
                    ' alternative is described by GetWallString alone.
                    If Not UseRT_Wall(0) Then
                        RecommendationText.Add("Recommended wall: " & recWallTypeName(0))
                        RecommendationText.Add("Recommended wall type class index: " & recWallTypeClassIndex(0))
                    End If

                    Dim SupportMethodDescribe As List(Of String) = GetSupportMethodDescription()
                    RecommendationText.AddRange(SupportMethodDescribe)

                Case Is = 1
                    ' The two-wall variants are tested in priority order, so a model that also
                    ' meets the deadman or bin test is still described as tiered.
                    If IsTieredExcavation() Then
                        RecommendationText.Add("Tiered excavation with " & CStr(NumberOfWalls + 1) & " wall tiers")

                        Dim e1 = GetExcavationMax(1)
                        ' Total depth stacks the lower tier's excavation on the upper one, for
                        ' example 4 under wall 1 plus 3 under wall 0 gives 7.
                        Dim e2 = e1 + GetExcavationMax(0)
                        RecommendationText.Add("Excavation depth: " & CStr(Math.Round(e2, 3)) & " " & ProjectInfo.UnitL)
                        GetMaxWallL(1)
                        RecommendationText.Add("Upper wall length: " & CStr(Math.Round(GetMaxWallL(0), 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Upper wall x coordinate: " & CStr(Math.Round(Staging(0).MyWall.X, 3)) & " " & ProjectInfo.UnitL)

                        RecommendationText.Add("Lower wall length: " & CStr(Math.Round(GetMaxWallL(1), 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Lower wall x coordinate: " & CStr(Math.Round(Staging(1).MyWall.X, 3)) & " " & ProjectInfo.UnitL)

                    ElseIf IsDeadManWall() Then
                        ' Here wall index 1 is the front wall at the excavation and wall index 0
                        ' the deadman behind it.
                        RecommendationText.Add("deadman wall project (back wall and excavation/dredging on right wall)")
                        RecommendationText.Add("Excavation depth: " & CStr(Math.Round(GetExcavationMax(1), 3)) & " " & ProjectInfo.UnitL)
                        Dim maxL1 = GetMaxWallL(1)
                        RecommendationText.Add("Front wall length: " & CStr(Math.Round(maxL1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Front wall x coordinate: " & CStr(Math.Round(Staging(1).MyWall.X, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Deadman wall length: " & CStr(Math.Round(GetMaxWallL(0), 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Deadman wall x coordinate: " & CStr(Math.Round(Staging(0).MyWall.X, 3)) & " " & ProjectInfo.UnitL)

                    ElseIf IsBinType() Then
                        RecommendationText.Add("bin type wall project (center level higher, walls connected with tierods)")
                        Dim e1 = GetExcavationMax(0)
                        Dim maxL1 = GetMaxWallL(0)
                        RecommendationText.Add("Excavation depth on left wall: " & CStr(Math.Round(e1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Left wall depth: " & CStr(Math.Round(maxL1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Top of left wall elevation: " & CStr(Staging(0).MyWall.Top) & " " & ProjectInfo.UnitL)

                        e1 = GetExcavationMax(1)
                        maxL1 = GetMaxWallL(1)
                        RecommendationText.Add("Excavation depth on right wall: " & CStr(Math.Round(e1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Right wall depth: " & CStr(Math.Round(maxL1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Top of right wall elevation: " & CStr(Staging(1).MyWall.Top) & " " & ProjectInfo.UnitL)

                    Else
                        ' Fallback for two walls that match none of the special layouts, reported
                        ' with left and right wall positions and the excavation width.
                        Dim SupportMethodDescribe As List(Of String) = GetSupportMethodDescription()
                        RecommendationText.AddRange(SupportMethodDescribe)
                        Dim e1 = GetExcavationMax(0)
                        Dim maxL1 = GetMaxWallL(0)
                        RecommendationText.Add("Excavation depth: " & CStr(Math.Round(e1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Wall depth: " & CStr(Math.Round(maxL1, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Top of wall elevation: " & CStr(Staging(0).MyWall.Top) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Left wall x coordinate: " & CStr(Math.Round(Staging(0).MyWall.X, 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Right wall x coordinate: " & CStr(Math.Round(Staging(1).MyWall.X, 3)) & " " & ProjectInfo.UnitL)
                        ' Width runs from the right wall to the first point of the left wall's
                        ' final right-side surface, for example right wall at 20.0 and surface
                        ' start at 2.0 give 18.0.
                        RecommendationText.Add("Excavation width: " & CStr(Math.Round(Staging(1).MyWall.X - Staging(0).S(NumberOfStages).SurfaceR(0).X, 3)) & " " & ProjectInfo.UnitL)
                    End If


                    ' From here on the lines are shared by all two-wall variants.
                    RecommendationText.Add("Number of walls in excavation: " & CStr(NumberOfWalls + 1))
                    RecommendationText.Add("Initial water elevation: " & CStr(Staging(0).S(0).Water.Z) & " " & ProjectInfo.UnitL)
                    For i = 0 To NumberOfWalls
                        RecommendationText.Add("Top of wall elevation for wall for wall number " & CStr(i + 1) & ": " & CStr(Staging(i).MyWall.Top) & " " & ProjectInfo.UnitL)
                    Next
                    ' Water is read from wall index 1 because it is the right-hand wall of the
                    ' pair.
                    RecommendationText.Add("Final water elevation on right wall: " & CStr(Math.Min(Staging(1).S(NumberOfStages).Water.Z, Staging(1).S(NumberOfStages).Water.Zexc)) & " " & ProjectInfo.UnitL)
                    For i = 0 To NumberOfWalls
                        RecommendationText.Add("Wall recommendations for wall number: " & CStr(i + 1))
                        RecommendationText.Add("Recommended wall data: " & GetWallString(i, P3))
                        If Not UseRT_Wall(i) Then
                            RecommendationText.Add("Recommended wall: " & recWallTypeName(i))
                            RecommendationText.Add("Recommended wall type class index: " & recWallTypeClassIndex(i))
                            RecommendationText.Add("Recommended wall type DeepEX: " & MOD_WallTypeClass.WallTypeClass.GetTypeDescription(recWallTypeClassIndex(i)))
                        End If
                    Next
                ' Three or more walls: only the tiered label is checked, since the deadman and bin
                ' tests return False unless there are exactly two walls.
                Case Else

                    If IsTieredExcavation() Then
                        RecommendationText.Add("Tiered excavation with " & CStr(NumberOfWalls + 1) & " wall tiers")
                    End If

                    Dim SupportMethodDescribe As List(Of String) = GetSupportMethodDescription()
                    RecommendationText.AddRange(SupportMethodDescribe)
                    For ii = 0 To NumberOfWalls
                        RecommendationText.Add("Top of wall elevation for wall for wall number " & CStr(ii + 1) & ": " & CStr(Staging(ii).MyWall.Top) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Wall length for wall number " & CStr(ii + 1) & ": " & CStr(Math.Round(GetMaxWallL(ii), 3)) & " " & ProjectInfo.UnitL)
                        RecommendationText.Add("Wall x coordinate: " & CStr(Math.Round(Staging(ii).MyWall.X, 3)) & " " & ProjectInfo.UnitL)
                    Next
                    For i = 0 To NumberOfWalls
                        RecommendationText.Add("Wall recommendations for wall number: " & CStr(i + 1))
                        RecommendationText.Add("Recommended wall data: " & GetWallString(i, P3))
                        If Not UseRT_Wall(i) Then
                            RecommendationText.Add("Recommended wall: " & recWallTypeName(i))
                            RecommendationText.Add("Recommended wall type class index: " & recWallTypeClassIndex(i))
                            RecommendationText.Add("Recommended wall type DeepEX: " & MOD_WallTypeClass.WallTypeClass.GetTypeDescription(recWallTypeClassIndex(i)))
                        End If
                    Next
            End Select

            ' Supports are numbered by their position in Supports, counting those that never
            ' become active, so numbers stay aligned with the list even though never-active
            ' supports (first active stage below 0) add no lines.
            If Supports.Count > 0 Then
                Dim CorrelativeSupportIndex As Integer = 0
                RecommendationText.Add("* The following section provides detailed information for each support such tiebacks, struts, slabs, etc:")
                For Each sup In Supports
                    CorrelativeSupportIndex += 1
                    Dim FistStage = sup.ReturnFirstActiveStage
                    Dim StringText As String = ""
                    If FistStage >= 0 Then
                        ' The deactivation text is appended directly after the install stage
                        ' number to complete the sentence.
                        Dim lastStage = sup.ReturnDeactivatedAfterInteger(FistStage)
                        StringText = "Support " & CorrelativeSupportIndex & ": installed on stage " & CStr(FistStage) & lastStage
                        RecommendationText.Add(StringText)

                        StringText = "Support " & CorrelativeSupportIndex & " detailed info: " & sup.GetDetailedDescription(P3, True)
                        RecommendationText.Add(StringText)
                    End If

                Next
                RecommendationText.Add("* End of detailed information for each support such tiebacks, struts, slabs, etc:")
            End If
            If Me.TunnelInstances.Count > 0 Then
                RecommendationText.Add("Existing or new tunnels are present in the model.")
            End If
            Return RecommendationText
        End Function

        ''' <summary>
        ''' If OptOnlyBoxCircular is true, then only Box or circular excavation is identified.
        ''' </summary>
        Public Function ReturnExcavationShapeDecribe(ByVal OptOnlyBoxCircular As Boolean) As String
            ' ShapeType 0 is a long 2D excavation, 1 a box, 2 circular and 3 a corner, as the
            ' labels in the second branch show. In the restricted mode types 0 and 3 give an empty
            ' string. Any other ShapeType leaves the variable unassigned, so Nothing is returned.
            Dim RecommendationText As String

            If OptOnlyBoxCircular Then
                Select Case ShapeType
                    Case Is = 0
                        RecommendationText = ""
                    Case Is = 1
                        ' Box plan size is ExcavationLength by the distance from the first point
                        ' of the left wall's initial right surface to the model's right edge, for
                        ' example Right 30 and start x 10 give 20.
                        RecommendationText = "box excavation " & CStr(Me.ExcavationLength) & ProjectInfo.UnitL & " x " & CStr(Math.Round(Me.ProjectInfo.Right - Me.Staging(0).S(0).SurfaceR(0).X, 2)) & ProjectInfo.UnitL
                    Case Is = 2
                        ' Diameter doubles the distance from the model's left edge to the wall,
                        ' for example wall x 15 and Left 5 give 20.
                        RecommendationText = "circular excavation diameter " & CStr(Math.Round(2 * (Me.Staging(0).MyWall.X - Me.ProjectInfo.Left), 2)) & " " & ProjectInfo.UnitL
                    Case 3
                        RecommendationText = ""
                End Select
            Else
                Select Case ShapeType
                    Case Is = 0
                        RecommendationText = "Long 2D excavation"
                    Case Is = 1
                        RecommendationText = "box excavation " & CStr(Me.ExcavationLength) & ProjectInfo.UnitL & " x " & CStr(Math.Round(Me.ProjectInfo.Right - Me.Staging(0).S(0).SurfaceR(0).X, 2)) & ProjectInfo.UnitL
                    Case Is = 2
                        RecommendationText = "circular excavation diameter " & CStr(Math.Round(2 * (Me.Staging(0).MyWall.X - Me.ProjectInfo.Left), 2)) & " " & ProjectInfo.UnitL
                    Case Is = 3
                        RecommendationText = "Corner excavation"

                End Select
            End If

            Return RecommendationText
        End Function

        ''' <summary>
        ''' Detects stepped tiers. There must be at least two walls, and the first wall must be
        ''' excavated below its top in the final stage. Some later wall must also reach a lower
        ''' final excavation level than the first, compared at 3 decimals so rounding noise does not
        ''' count. Example: top 10, level 6 at wall 0, level 3 at wall 2 gives True.
        ''' </summary>
        Public Function IsTieredExcavation() As Boolean

            Dim NumberOfWalls = Me.GetNumberOfWalls
            If NumberOfWalls = 0 Then Return False
            Dim TopWall0 = Me.Staging(0).MyWall.Top

            Dim NumberOfStages = Me.GetNumberOfStages()
            Dim ExcWall0 As Double = Me.GetExcavationLevel(0, NumberOfStages)
            If ExcWall0 >= TopWall0 Then Return False
            For i = 1 To NumberOfWalls
                ' A wall whose excavation level throws is skipped, so the remaining walls can
                ' still decide the result.
                Try
                    Dim ExcWalli As Double = Me.GetExcavationLevel(i, NumberOfStages)
                    If Math.Round(ExcWalli, 3) < Math.Round(ExcWall0, 3) Then Return True
                Catch ex As Exception

                End Try
            Next
            Return False
        End Function
        ''' <summary>
        ''' Recognises an anchored pair: exactly two walls, with the back wall (index 0) having a
        ''' final right surface not lower than the front wall's right surface and its top at or
        ''' below that surface. A support of type 0, 1 or 3 must run from wall 0 to wall 1. Any
        ''' runtime error jumps to the final Return False.
        ''' </summary>
        Public Function IsDeadManWall() As Boolean
0001:       On Error GoTo 0005
            Dim NumberOfWalls = Me.GetNumberOfWalls
            If NumberOfWalls = 0 Then Return False
            If NumberOfWalls > 1 Then Return False

            Dim TopWall0 = Me.Staging(0).MyWall.Top

            Dim NumberOfStages = Me.GetNumberOfStages()
            Dim ExcWall0 As Double = Me.Staging(0).S(NumberOfStages).GetSurfaceELright
            Dim ExcWall1 As Double = Me.Staging(1).S(NumberOfStages).GetSurfaceELright

            '03. deadman wall
            If ExcWall0 < ExcWall1 Then Return False

            ' The back wall may not stick out above the ground on its right, for example top 5.0
            ' with surface 5.5 passes while top 6.0 fails.
            If TopWall0 > ExcWall0 Then Return False


            If Supports.Count = 0 Then Return False

            For i = 0 To Supports.Count - 1
                If Supports(i).Type = 0 Or Supports(i).Type = 1 Or Supports(i).Type = 3 Then
                    If Supports(i).WallIndex = 0 And Supports(i).WallIndexEnd = 1 Then
                        Return True
                    End If
                End If
            Next

            Return False

0005:       Return False

        End Function

        ''' <summary>
        ''' Recognises two walls with raised ground between them. The left wall's left surface may
        ''' not be above its right surface, and the right wall's right surface may not be above its
        ''' left surface. A type 0 or 1 support must connect wall 0 to wall 1. Runtime errors return
        ''' False through the error handler.
        ''' </summary>
        Public Function IsBinType() As Boolean
0001:       On Error GoTo 0005
            Dim NumberOfWalls = Me.GetNumberOfWalls
            ' Checked first because a connecting support is required for this layout.
            If Supports.Count = 0 Then Return False
            If NumberOfWalls = 0 Then Return False
            If NumberOfWalls > 1 Then Return False

            Dim TopWall0 = Me.Staging(0).MyWall.Top
            Dim TopWall1 = Me.Staging(1).MyWall.Top

            Dim NumberOfStages = Me.GetNumberOfStages()
            Dim ExcWall0left As Double = Me.Staging(0).S(NumberOfStages).GetSurfaceELleft
            Dim ExcWall1right As Double = Me.Staging(1).S(NumberOfStages).GetSurfaceELright

            Dim ExcWall0right As Double = Me.Staging(0).S(NumberOfStages).GetSurfaceELright
            Dim ExcWall1left As Double = Me.Staging(1).S(NumberOfStages).GetSurfaceELleft

            If ExcWall0left > ExcWall0right Then Return False
            If ExcWall1right > ExcWall1left Then Return False

            Dim HasActiveTieRodBetween As Boolean = False

            For Each sup In Me.Supports
                If sup.Type = 0 Or sup.Type = 1 Then
                    'possibly tierod

                    If sup.WallIndex = 0 And sup.WallIndexEnd = 1 Then
                        HasActiveTieRodBetween = True
                    End If
                End If
            Next

            Return HasActiveTieRodBetween
0005:       Return False

        End Function
        ''' <summary>
        ''' With no supports the only line is the cantilever label. Otherwise each support's short
        ''' description becomes one Bracing method line, and identical lines are kept once in order
        ''' of first appearance, so five equal tiebacks give one line. The s suffix is always
        ''' appended, since the empty case has already returned.
        ''' </summary>
        Public Function GetSupportMethodDescription() As List(Of String)
            Dim RecommendationText As New List(Of String)
            If Supports.Count = 0 Then
                RecommendationText.Add("cantilever excavation")
                Return RecommendationText
            End If
            Dim StagesString As String = ""

            If Supports.Count > 0 Then StagesString = "s"

            For Each sup In Supports
                Dim OneStr = "Bracing method: " & sup.GetDescription(False) & StagesString
                If Not RecommendationText.Contains(OneStr) Then RecommendationText.Add(OneStr)
            Next

            Return RecommendationText
        End Function

        ''' <summary>
        ''' Returns a one-line description for wall position iw. RT walls are described by
        ''' GeneralType 0 to 4 and height H, and other GeneralType values fall through to the empty
        ''' string at the end. Section walls are formatted by RETURN_WallString from the wall
        ''' section that MyWall(iw) points to in p3.
        ''' </summary>
        Public Function GetWallString(ByRef iw As Integer, ByRef p3 As Project3D_Deep) As String
            'Returns "" if wall is not defined.

            If Staging(iw).MyWall.UseRT_Wall Then
                Dim W = Staging(iw).RT_Wal
                Select Case W.GeneralType
                    Case Is = 0
                        Return "Gravity wall with height= " & CStr(W.H)
                    Case Is = 1
                        Return "Pier type gravity wall with height= " & CStr(W.H)
                    Case Is = 2
                        Return "Pile supported abutment with height= " & CStr(W.H)
                    Case Is = 3
                        Return "Quay wall with open cells with height= " & CStr(W.H)
                    Case Is = 4
                        Return "Segmental block wall with height= " & CStr(W.H)
                    Case Else
                End Select
            Else
                Return MOD_DesignSection.RETURN_WallString(p3.WallSections(MyWall(iw).MyWallIndex), " ", ProjectInfo.UnitSystem, ProjectInfo, False, Me, 0, iw, False, p3, Nothing)
            End If

            Return ""
        End Function

        ''' <summary>
        ''' Lists every ground point of stage MyN from left to right: each wall's left surface in
        ''' turn, numbered continuously and followed by a wall marker line, then the last wall's
        ''' right surface. Example: two walls with 3 left points each and 4 right points give points
        ''' 1 to 3, marker, 4 to 6, marker, 7 to 10. Point y is reported as z, rounded to 3
        ''' decimals.
        ''' </summary>
        Public Function GenerateCoordinateConditionsAllPoints(ByRef MyN As Integer) As String
            Dim CoordinateDescriptions As String = ""
            Dim NumberOfPoints As Integer = 0
            Dim NumberOfWalls = Me.GetNumberOfWalls

            Dim ICoord As Integer
            For i = 0 To NumberOfWalls
                ICoord = Staging(i).S(MyN).SurfaceL.GetUpperBound(0)
                For j = 0 To ICoord
                    NumberOfPoints += 1
                    CoordinateDescriptions = CoordinateDescriptions & "Point " & CStr(NumberOfPoints) & ": x= " & CStr(Math.Round(Staging(i).S(MyN).SurfaceL(j).X, 3)) & ", z= " & CStr(Math.Round(Staging(i).S(MyN).SurfaceL(j).Y, 3)) & vbNewLine
                Next
                CoordinateDescriptions = CoordinateDescriptions & "Wall " & CStr(i + 1) & " starts at last x coordinate" & vbNewLine
            Next
            ICoord = Staging(NumberOfWalls).S(MyN).SurfaceR.GetUpperBound(0)
            For j = 0 To ICoord
                NumberOfPoints += 1
                CoordinateDescriptions = CoordinateDescriptions & "Point " & CStr(NumberOfPoints) & ": x= " & CStr(Math.Round(Staging(NumberOfWalls).S(MyN).SurfaceR(j).X, 3)) & ", z= " & CStr(Math.Round(Staging(NumberOfWalls).S(MyN).SurfaceR(j).Y, 3)) & vbNewLine
            Next

            Return CoordinateDescriptions
        End Function

        ''' <summary>
        ''' Classifies a stage's ground as horizontal, uniformly sloped or irregular. MyN is stage
        ''' text converted with CInt, so it must be numeric. SingleStageSurfaceAlpha is called for
        ''' the left surface of every wall and then for the right surface of the last wall. Its
        ''' Boolean result is kept per side, and the angle left in SurfaceAlpha is summed as an
        ''' absolute value.
        ''' </summary>
        Public Function GenerateCoordinateDescriptions(ByRef MyN As String, addDescribe As String) As String
            '***0015 multistage wall   SurfaceL(i),SurfaceR(i)
            'obtains numberw =number of first index of SurfaceL(i)
            Dim NumberOfWalls = Me.GetNumberOfWalls
            Dim CanAlphaL As New List(Of Boolean)
            Dim ALphaL As New List(Of Double)
            Dim SurfaceAlpha As Double
            Dim sumOfSurfaceSlope As Double
            For i = 0 To NumberOfWalls
                ' SurfaceAlpha is reused on each call, so its value is copied into the list and
                ' the sum immediately after every call.
                CanAlphaL.Add(SingleStageSurfaceAlpha(SurfaceAlpha, Staging(i).S(CInt(MyN)), True))
                ALphaL.Add(SurfaceAlpha)
                sumOfSurfaceSlope += Math.Abs(SurfaceAlpha)
            Next

            CanAlphaL.Add(SingleStageSurfaceAlpha(SurfaceAlpha, Staging(NumberOfWalls).S(CInt(MyN)), False))
            ALphaL.Add(SurfaceAlpha)
            sumOfSurfaceSlope += Math.Abs(SurfaceAlpha)

            ' Absolute values are summed, so opposite slopes do not cancel: angles of +0.1 and
            ' -0.1 give 0.2 and the ground is not called horizontal. Only a total below 0.0005
            ' rounds to zero.
            If Math.Round(sumOfSurfaceSlope, 3) = 0 Then
                Return addDescribe & " ground surface is horizontal"
            Else
                ' Any side without a single slope angle makes the ground irregular; both
                ' non-horizontal cases append the full point list from
                ' GenerateCoordinateConditionsAllPoints.
                Dim irregular = CanAlphaL.Contains(False)

                If irregular Then Return addDescribe & " ground surface is irregular:" & vbNewLine & GenerateCoordinateConditionsAllPoints(MyN)
                Return addDescribe & " ground surface with uniform slope angles:" & vbNewLine & GenerateCoordinateConditionsAllPoints(MyN)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing rather than an empty list when there are no supports, so callers must
        ''' check for Nothing. Otherwise each support that becomes active in some stage gives one
        ''' line with its full description, first active stage and deactivation text. Never-active
        ''' supports are left out, so the list can be shorter than Supports.
        ''' </summary>
        Function GenerateSupportDetailedStagingDescription() As List(Of String)
1:          If Me.Supports.Count = 0 Then Return Nothing

            Dim LResults As New List(Of String)

2:          For Each SU In Me.Supports
                Dim FirstStage = SU.ReturnFirstActiveStage
0014:           If FirstStage >= 0 Then
                    Dim StagingText As String = SU.GetDescription(True) & " active from stage " & CStr(FirstStage) & SU.ReturnDeactivatedAfterInteger(FirstStage)
                    LResults.Add(StagingText)
                End If

            Next
3:          Return LResults
        End Function


    End Class 'end class
End Module
