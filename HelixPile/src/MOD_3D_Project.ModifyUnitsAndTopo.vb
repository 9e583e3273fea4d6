' Converts a whole project from one unit system to another, and fits 3D perimeter and wall
' geometry either to a topographic surface or to a fixed top elevation. ModifyUnitsNew builds one
' converter from the source and target unit table entries and passes it through every data
' collection. For each design section it then clears the calculated flags, resets the unit labels,
' grid spacing and plot bounds, and finally offers to change the water density. The topography
' methods build a triangulated terrain model from the first 3D surface, interpolate ground
' elevations at node or wall item positions, and write them back. Wall segments are pushed into
' the model one at a time unless custom start/end handling is requested.
Imports ValriLix
Imports MitaRen

Partial Module MOD_3D_Project

    ' MODIFIES THE UNITS (FORCES, AREAS LENGTH
    Partial Public Class Project3D_Deep




        ''' <summary>
        ''' MyU1 and MyU2 are zero-based indices into UC, while the stored UnitSystem is the index
        ''' plus one. Most collections are converted inside their own Try with an empty Catch. An
        ''' exception there stops only the rest of that loop, and the method carries on with the
        ''' next collection. The caller gets no sign that a conversion was partial.
        ''' </summary>
        Public Sub ModifyUnitsNew(ByVal MyU1 As Integer, MyU2 As Integer, ByRef UC() As UnitConversion, DoRound As Boolean, Optional ByVal AskWaterConvert As Boolean = True)
            Dim i As Integer
            ' The converter is derived once from the source and target entries and reused for
            ' every object, so all data are scaled by the same factors.
            Dim ConV As UnitConversion = DetermineUnitConvertor(UC(MyU1), UC(MyU2))
            Dim w As MsgBoxResult, s As String
            Dim AllDone As Boolean = False
            Try


                For i = 0 To Tiebacks.GetUpperBound(0)
                    ModifyUnits_Tieback(Tiebacks(i), ConV, DoRound)
                Next
            Catch ex As Exception

            End Try
            Try

                For i = 0 To Soils.Count - 1
                    ModifyUnits_Soil(Soils(i), ConV, DoRound)
                Next
            Catch ex As Exception

            End Try
            Try


                For i = 0 To Borings.Count - 1
                    ' This is a per-boring Try, so one failing boring does not skip the remaining
                    ' borings, unlike the single Try around the other loops.
                    Try
                        ModifyUnits_Layers(Borings(i), ConV, DoRound)

                    Catch ex As Exception

                    End Try


                Next

            Catch ex As Exception

            End Try
            Try
                For i = 0 To HelicalAnchors.GetUpperBound(0)
                    HelicalAnchors(i).ModifyUnits(ConV, DoRound)
                Next
            Catch ex As Exception

            End Try
            Try


                For Each Pfin In PileFinConfigs
                    ' Fin configurations receive only the D factor and rD rather than the whole
                    ' converter.
                    Pfin.ModifyUnits(ConV.D, DoRound, ConV.rD)
                Next
            Catch ex As Exception

            End Try
            ' Adjust the non helical sections
            Try

                Dim CT As Integer = NonHelicalSections.Count
                For K = 1 To CT
                    NonHelicalSections(K - 1).ModifyUnits(ConV, DoRound)
                Next

            Catch ex As Exception

            End Try

            Try

                For i = 0 To PrestressedReinforcements.Count - 1
                    PrestressedReinforcements(i).ModifyUnits(ConV, DoRound)
                Next
            Catch ex As Exception

            End Try
            ' Modify designsections accordingly
            For J As Integer = 0 To DesignSections.GetUpperBound(0)
                Dim Nstages As List(Of Stage) = DesignSections(J).Stages()
                ' Stage conversion is not wrapped in a Try, so an exception here leaves the method
                ' with the collections above already converted.
                ModifyUnits_Stage(Nstages, ConV, DoRound)
                Try

                    For Each Fc In DesignSections(J).Footings
                        Fc.modifyunits(ConV, DoRound, DesignSections(J))
                    Next
                Catch ex As Exception

                End Try
                Try
                    For Each FS In DesignSections(J).PileSupports
                        Call FS.ModifyUnits(ConV, DoRound, DesignSections(J))
                    Next
                Catch ex As Exception

                End Try

                Try
                    For Each FS In DesignSections(J).PileSupports
                        ' Plate positions are regenerated from the converted pile supports using
                        ' the anchor list on Project3D, and then the section refreshes all its
                        ' plate positions. Both calls run once per pile support.
                        Call FS.MyPile.GeneratePlatePositions(True, Project3D.HelicalAnchors)
                        Call DesignSections(J).UpdateAllPlatePositions(True)
                    Next
                Catch ex As Exception

                End Try
                Try


                    For i = 0 To DesignSections(J).Surcharges.Count - 1
                        DesignSections(J).Surcharges(i).ModifyUnits(ConV, DoRound)
                    Next
                Catch ex As Exception

                End Try

                Try

                    For i = 0 To DesignSections(J).LineLoads.Count - 1
                        ModifyUnits_LineLoads(DesignSections(J).LineLoads(i), ConV, DoRound, DesignSections(J))
                    Next
                Catch ex As Exception

                End Try

                Try
                    ModifyUnits_GroundWater(DesignSections(J).Water, ConV, DoRound, DesignSections(J))
                Catch ex As Exception

                End Try

                Try
                    If DesignSections(J).PorePressureLines IsNot Nothing Then
                        For L = 0 To DesignSections(J).PorePressureLines.Count - 1
                            DesignSections(J).PorePressureLines(L).ModifyUnits(ConV, DoRound)
                        Next
                    End If
                Catch ex As Exception

                End Try

                ' Recalculate flow net
                For I = 0 To DesignSections(J).Stages.Count - 1

                    ' Pore pressures are converted only for stages whose flow net and analysis are
                    ' both flagged as calculated; all other stages are skipped here.
                    If DesignSections(J).Stages(I).FlowNetIsCalculated And DesignSections(J).Stages(I).IsCalculated Then

                        Try
                            ModifyUnits_FlowNet(DesignSections(J).Stages(I).Pwp, ConV, DoRound)
                        Catch ex As Exception

                        End Try
                    End If
                Next
                ' The section and each of its stages are marked uncalculated, so results are not
                ' reused across unit systems.
                DesignSections(J).IsCalculated = False
                For I = 0 To DesignSections(J).Stages.Count - 1
                    DesignSections(J).Stages(I).IsCalculated = False
                Next

                ' UnitSystem is one-based, so MyU2 = 0 stores 1.
                DesignSections(J).MyInfo.UnitSystem = MyU2 + 1
                DesignSections(J).ProjectInfo.UnitSystem = MyU2 + 1
                ' For example, MyU2 = 0 gives UnitSystem 1 and a 10/5 grid, while MyU2 = 1 gives
                ' UnitSystem 2 and a 2/1 grid.
                If DesignSections(J).MyInfo.UnitSystem >= 2 Then
                    DesignSections(J).GlobalXY.MajorGridY = 2
                    DesignSections(J).GlobalXY.MinorGridY = 1

                    DesignSections(J).GlobalXY.MajorGridX = 2
                    DesignSections(J).GlobalXY.MinorGridX = 1

                Else
                    DesignSections(J).GlobalXY.MajorGridY = 10
                    DesignSections(J).GlobalXY.MinorGridY = 5

                    DesignSections(J).GlobalXY.MajorGridX = 10
                    DesignSections(J).GlobalXY.MinorGridX = 5

                End If
                DesignSections(J).MyInfo.UnitSystem = MyU2 + 1
                ' Both info records are converted and then reset to the new unit system before
                ' MyInfo is replaced by ProjectInfo.
                ModifyUnits_ProjectInfo(DesignSections(J).MyInfo, ConV, DoRound)
                ModifyUnits_ProjectInfo(DesignSections(J).ProjectInfo, ConV, DoRound)
                ResetProjectInfo(DesignSections(J).MyInfo, DesignSections(J).MyInfo.UnitSystem)
                ResetProjectInfo(DesignSections(J).ProjectInfo, DesignSections(J).MyInfo.UnitSystem)
                DesignSections(J).MyInfo = DesignSections(J).ProjectInfo

                ' Plot bounds come from the converted ProjectInfo, and the axis titles carry the
                ' current length unit label.
                DesignSections(J).GlobalXY.Xmin = DesignSections(J).ProjectInfo.Left
                DesignSections(J).GlobalXY.Xmax = DesignSections(J).ProjectInfo.Right
                DesignSections(J).GlobalXY.Ymax = DesignSections(J).ProjectInfo.Top
                DesignSections(J).GlobalXY.Ymin = DesignSections(J).ProjectInfo.Bottom
                DesignSections(J).GlobalXY.Xtitle = "X" & " (" & DesignSections(J).MyInfo.UnitL & ")"
                DesignSections(J).GlobalXY.Ytitle = "Z" & " (" & DesignSections(J).MyInfo.UnitL & ")"

                Nstages = DesignSections(J).Stages()

                Recheck_StagesDaldaDex(Nstages, DesignSections(J).ProjectInfo, DesignSections(J), Me)
                ' Every section J receives its defaults from the first section's MyInfo.
                SetDefaultGlobal(DesignSections(J).GlobalXY, DesignSections(0).MyInfo)
                Try


                    If DesignSections(J).LayerLines IsNot Nothing Then
                        For L = 0 To DesignSections(J).LayerLines.Count - 1
                            DesignSections(J).LayerLines(L).ModifyUnits(ConV, DoRound)
                        Next
                    End If
                Catch ex As Exception

                End Try

            Next


            ' Materials are converted outside any Try, so an exception here propagates to the
            ' caller.
            ModifyUnits_Materials(Concrete, ConV, DoRound)
            ModifyUnits_Materials(Steel, ConV, DoRound)
            ModifyUnits_Materials(RebarSteel, ConV, DoRound)
            ModifyUnits_Materials(UserMat, ConV, DoRound)
            ModifyUnits_Materials(Timber, ConV, DoRound)

            ' GeneralInfo is taken from the first design section, so DesignSections must hold at
            ' least one entry at this point.
            GeneralInfo = DesignSections(0).ProjectInfo
            ResetProjectInfo(GeneralInfo, MyU2 + 1)


            Try

                ' SPT settings receive only the converter, with no rounding flag.
                SPT_Analysis_Settings.ModifyUnits(ConV)
            Catch ex As Exception

            End Try

            Try

                If SPT_Records IsNot Nothing Then
                    For i = 0 To SPT_Records.Count - 1
                        SPT_Records(i).ConvertUnits(ConV, DoRound)
                    Next
                End If

            Catch ex As Exception

            End Try

            Try

                If LoadTestRecords IsNot Nothing Then
                    For i = 0 To LoadTestRecords.GetUpperBound(0)
                        LoadTestRecords(i).ModifyUnits(ConV, DoRound)
                    Next
                End If
            Catch ex As Exception

            End Try
            Try

                If LoadTestRecordsLat IsNot Nothing Then
                    For i = 0 To LoadTestRecordsLat.GetUpperBound(0)
                        LoadTestRecordsLat(i).ModifyUnits(ConV, DoRound)
                    Next
                End If


            Catch ex As Exception

            End Try
            Try
                If TorqueInstallationProfiles IsNot Nothing Then
                    For i = 0 To TorqueInstallationProfiles.GetUpperBound(0)
                        TorqueInstallationProfiles(i).ModifyUnits(ConV, DoRound)
                    Next
                End If
            Catch ex As Exception

            End Try

            AllDone = False
            ' Converting to system 0 offers 62.4 pcf. When AskWaterConvert is False, no prompt is
            ' shown, AllDone stays False and densities are left as converted.
            If MyU2 = 0 Then
                s = "Would you like to change the water density to 62.4 pcf?"
                If AskWaterConvert = True Then
                    w = MsgBox(s, MsgBoxStyle.YesNo, "Recommendation: Water density")
                    If w = vbYes Then
                        AllDone = True
                    Else
                        AllDone = False
                    End If
                End If

                If AllDone Then
                    For i = 0 To Me.DesignSections.GetUpperBound(0)
                        ' K runs from 0 through GetNumberOfWalls inclusive, indexing the Staging
                        ' entries of each section.
                        For K = 0 To Me.DesignSections(i).GetNumberOfWalls
                            Me.DesignSections(i).Staging(K).Water.g = 62.4

                        Next
                    Next
                End If
            ElseIf MyU1 = 0 And MyU2 >= 1 Then
                ' This offer is made only when converting from system 0 to any other system.
                s = "Would you like to change the water density to 10 kN/m3?"
                If AskWaterConvert = True Then
                    w = MsgBox(s, MsgBoxStyle.YesNo, "Recommendation: Water density")
                    If w = vbYes Then
                        AllDone = True
                    Else
                        AllDone = False
                    End If
                End If

                If AllDone Then
                    For i = 0 To Me.DesignSections.GetUpperBound(0)
                        For K = 0 To Me.DesignSections(i).GetNumberOfWalls
                            ' The value 10 is scaled by the ratio of the g factors of tables 1 and
                            ' MyU2. With MyU2 = 1 the ratio is 1 and the density is exactly 10.
                            Me.DesignSections(i).Staging(K).Water.g = 10 * UnitConvert(1).g / UnitConvert(MyU2).g

                        Next
                    Next
                End If
            End If

            ' geotextiles & geomembranes
            For Each geotex In Me.GeoTextiles
                ' Geotextiles and stone column sections are converted without a Try, so an
                ' exception here propagates.
                geotex.ModifyUnits_Geotextile(ConV, DoRound)
            Next
            ' stone column sections
            For Each SC In Me.StoneColumnSections
                SC.ModifyUnits(ConV, DoRound)
            Next
            ' rebars
            SetUpUSrebars(Rebars, GeneralInfo.UnitSystem)
            ' The rebar tables are rebuilt for the new unit system, with the US setup called first
            ' and then the metric one, both given GeneralInfo.UnitSystem.
            SetUpMETRICrebars(Rebars, GeneralInfo.UnitSystem)

        End Sub

        ''' <summary>
        ''' Sets the Z of every node referenced by the perimeter to the ground elevation of the
        ''' first 3D surface. If that surface, its topo points or their point list is Nothing,
        ''' nothing changes. A node whose XY lies in no terrain triangle keeps its existing Z.
        ''' </summary>
        Public Shared Sub AdjustPerimeterElevationsForTopo(ByRef P As MOD_Perimeters3D.Perimeter3D, ByRef P3 As Project3D_Deep)
            Dim i As Integer, N As Integer
            If P3.Surfaces3D IsNot Nothing Then
                If P3.Surfaces3D(0).TopoPoints IsNot Nothing Then
                    If P3.Surfaces3D(0).TopoPoints.Points IsNot Nothing Then


                        Dim topoDtm As New Dtm.sDtm
                        ' The freshly created model is replaced by the one returned from GetDtm.
                        topoDtm = P3.Surfaces3D(0).GetDtm


                        For i = 0 To P.PTS.Count - 1
                            ' N1 maps the perimeter point to a node index, and IsVAR selects
                            ' whether that index refers to NODES or NODES_VAR.
                            N = P.N1(i)
                            If P.IsVAR(i) = False Then

                                Dim vertex As New Dtm.sDtmVertexL With {.x = P3.NODES(N).X, .y = P3.NODES(N).Y}

                                ' Only the first triangle found within VertexSearchRange is used
                                ' for the interpolation.
                                Dim triangles = topoDtm.FindTriangleContainingPointInRange(vertex, True, topoDtm.VertexSearchRange)
                                If triangles IsNot Nothing AndAlso triangles.Count > 0 Then
                                    P3.NODES(N).Z = topoDtm.InterpolatePointElevationInTriangle(vertex.x, vertex.y, triangles(0).id)
                                End If

                            Else
                                Dim vertex As New Dtm.sDtmVertexL With {.x = P3.NODES_VAR(N).X, .y = P3.NODES_VAR(N).Y}

                                Dim triangles = topoDtm.FindTriangleContainingPointInRange(vertex, True, topoDtm.VertexSearchRange)
                                If triangles IsNot Nothing AndAlso triangles.Count > 0 Then
                                    ' Only the first entry of the variable node's Z is updated.
                                    P3.NODES_VAR(N).Z(0) = topoDtm.InterpolatePointElevationInTriangle(vertex.x, vertex.y, triangles(0).id)
                                End If

                            End If
                        Next
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fits each wall segment of the perimeter to the first 3D surface. Segment start and end
        ''' elevations come from the terrain at the end nodes. Item heights become offsets from the
        ''' segment base elevation. With ExamineWallsAboveMinElevationOnly, items and custom
        ''' start/end changes below MinElevation are skipped.
        ''' </summary>
        Public Shared Sub AdjustWallPerimeterElevationsForTopo(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As Project3D_Deep, Optional ExamineCustomStartEND As Boolean = False, Optional ExamineWallsAboveMinElevationOnly As Boolean = False, Optional MinElevation As Double = 0)
            Dim ELEV As Double
            Dim topoDtm As Dtm.sDtm

            If P3.Surfaces3D IsNot Nothing Then
                If P3.Surfaces3D(0).TopoPoints IsNot Nothing Then
                    If P3.Surfaces3D(0).TopoPoints.Points IsNot Nothing Then

                        topoDtm = New Dtm.sDtm
                        topoDtm = P3.Surfaces3D(0).GetDtm
                        For Each SEG In WP.SEGS
                            ' Individual elements are forced so that per-item elevations are
                            ' honoured.
                            SEG.UseIndividualElements = True
                            Dim Seg3D = SEG.GetSegmentDx(P3)
                            If Seg3D IsNot Nothing Then

                                ' Adjust the segment
                                ' evaluate if the node has a 3D node
                                Dim sNODE As NODE = SEG.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                                ' Setting the segment base z here matters because it becomes the
                                ' reference that the item offsets below are measured from.
                                If sNODE IsNot Nothing AndAlso FindElevationAtNTDM(ELEV, sNODE.X, sNODE.Y, topoDtm) = True Then
                                    Seg3D.Transform.Position.z = ELEV
                                    SEG.UseCustomElevationStart = True
                                    SEG.StartElevation = ELEV
                                End If
                                Dim eNODE As NODE = SEG.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                                If eNODE IsNot Nothing AndAlso FindElevationAtNTDM(ELEV, eNODE.X, eNODE.Y, topoDtm) = True Then
                                    ' The end node updates only EndElevation, not the segment
                                    ' transform.
                                    SEG.EndElevation = ELEV
                                End If

                                ' Adjust the segment items
                                For Each Item As WallItemDx In Seg3D.ItemList
                                    ' This is read after the start node update, so offsets are
                                    ' taken relative to the adjusted base.
                                    Dim OldElevation As Double = Seg3D.Transform.Position.z
                                    Dim vL = Seg3D.TransformLocalCoordsToWorld(New Vertex With {.x = Item.Transform.Position.x, .y = Item.Transform.Position.y})

                                    Dim vertex As New Dtm.sDtmVertexL With {.x = vL.x, .y = vL.y}
                                    ' Items whose world base z is below MinElevation are left
                                    ' untouched when the filter is on.
                                    If ExamineWallsAboveMinElevationOnly = False OrElse Not (vL.z < MinElevation) Then
                                        Dim triangles = topoDtm.FindTriangleContainingPointInRange(vertex, True, topoDtm.VertexSearchRange)
                                        If triangles IsNot Nothing AndAlso triangles.Count > 0 Then
                                            Item.useAbsoluteElevation = False
                                            ' The item becomes relative. For example, a ground
                                            ' elevation of 105.2347 on a base of 100 gives 5.2347,
                                            ' rounded to 5.235.
                                            Item.Transform.Position.z = topoDtm.InterpolatePointElevationInTriangle(vertex.x, vertex.y, triangles(0).id) - OldElevation

                                            Item.Transform.Position.z = Math.Round(Item.Transform.Position.z, 3)

                                        End If

                                    End If


                                Next
                                ' A serialized clone is stored so that the segment and its 3D view
                                ' do not share item objects.
                                SEG.Items.ItemList = Utilities.XML.CloneThroughSerialization(Seg3D.ItemList)

                                If ExamineCustomStartEND = True AndAlso topoDtm IsNot Nothing AndAlso Seg3D.useSingleSection Then
                                    ' Each end node that exists must lie at or above MinElevation;
                                    ' a missing node does not block the change.
                                    If ExamineWallsAboveMinElevationOnly = False OrElse ((sNODE Is Nothing OrElse Not (sNODE.Z < MinElevation)) AndAlso (eNODE Is Nothing OrElse Not (eNODE.Z < MinElevation))) Then

                                        If sNODE IsNot Nothing Then
                                            SEG.UseCustomElevationStart = True
                                            ' The end defaults to the start elevation, so when
                                            ' eNODE is Nothing the segment is level.
                                            SEG.StartElevation = P3.Surfaces3D(0).GetElevationAtXY(sNODE.X, sNODE.Y, 0)
                                            SEG.EndElevation = SEG.StartElevation
                                        End If
                                        If eNODE IsNot Nothing Then

                                            SEG.EndElevation = P3.Surfaces3D(0).GetElevationAtXY(eNODE.X, eNODE.Y, 0)
                                        End If

                                    End If
                                End If
                                ' The segment is written into the model only when custom start/end
                                ' handling is off; otherwise only SEG itself is changed.
                                If ExamineCustomStartEND = False Then
                                    Dim Seglist As New List(Of WallSegment)
                                    Seglist.Add(SEG)
                                    P3.UpdateWallSegmentsInModel(Seglist, WP, P3)
                                End If

                            End If


                        Next
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets every item of every wall segment to the same absolute top elevation ELTOPwall,
        ''' stored as an offset from each segment's base. With ExamineCustomStartEND on and a
        ''' single-section segment, the start and end elevations are also set to ELTOPwall.
        ''' ELTOPwall is only read.
        ''' </summary>
        Public Shared Sub AdjustWallPerimeterElevationsToSpecifiedEL(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As Project3D_Deep, ByRef ELTOPwall As Double, Optional ExamineCustomStartEND As Boolean = False)


            For Each SEG In WP.SEGS
                SEG.UseIndividualElements = True ' if you update walls 3D lets for now "force" the individual elements
                Dim Seg3D = SEG.GetSegmentDx(P3)
                If Seg3D IsNot Nothing Then

                    ' Adjust the segment items
                    For Each Item As WallItemDx In Seg3D.ItemList
                        Dim OldElevation As Double = Seg3D.Transform.Position.z

                        Item.useAbsoluteElevation = False
                        ' For example, with ELTOPwall = 12.5 and a segment base of 10, the offset
                        ' becomes 2.5.
                        Item.Transform.Position.z = ELTOPwall - OldElevation
                        Item.Transform.Position.z = Math.Round(Item.Transform.Position.z, 3)


                    Next
                    ' The cloned list keeps the segment's items independent of the 3D segment's
                    ' items.
                    SEG.Items.ItemList = Utilities.XML.CloneThroughSerialization(Seg3D.ItemList)

                    If ExamineCustomStartEND = True AndAlso Seg3D.useSingleSection Then
                        Dim sNODE = SEG.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                        Dim eNODE = SEG.GetEndVertexDX(P3.NODES, P3.NODES_VAR)

                        If sNODE IsNot Nothing Then
                            SEG.UseCustomElevationStart = True
                            ' The end is set here as well, so a segment with no end node still
                            ' ends at ELTOPwall.
                            SEG.StartElevation = ELTOPwall
                            SEG.EndElevation = ELTOPwall
                        End If
                        If eNODE IsNot Nothing Then
                            SEG.EndElevation = ELTOPwall
                        End If
                    End If
                    ' As in the topography variant, the model is updated per segment only when
                    ' custom start/end handling is off.
                    If ExamineCustomStartEND = False Then
                        Dim Seglist As New List(Of WallSegment)
                        Seglist.Add(SEG)
                        P3.UpdateWallSegmentsInModel(Seglist, WP, P3)
                    End If

                End If
            Next

        End Sub
    End Class
End Module
