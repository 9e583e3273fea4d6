' Adds to Project3D_Deep the work that ties site data to the model: plan-distance checks of a node
' against wall segments and utility polylines, culling of extruded structures against the view
' rectangle, and flags for whether CPT or SPT side friction is in use. It also turns CPT logs into
' borings and soils, seeds and rounds the topography elevation range of the first 3D surface, and
' deep-copies the project. ImportCPTautomaticIntoProject runs ProcessProperties on every log
' before handing them to one of the two export routines. The grid DTM routine triangulates the
' points before it sets the elevation range. Borings, Soils, DesignSections, Surfaces3D(0) and
' TopoViewOptions are the shared state these members read and change.
Imports System.Numerics

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep



        ''' <summary>
        ''' returns true if point is within look-up distance of borofers fo walls and tunnels
        ''' </summary>
        ''' <param name="P"></param>
        ''' <param name="LSEARCH"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function PointIsWithinDistanceFromWallTunnels(ByRef P As MOD_NodeClass.NODE, ByRef LSEARCH As Double) As Boolean

            ' Walls are checked before utility lines, and the first hit returns True. Each segment
            ' is tested three ways: its start vertex, its end vertex, and then the projection
            ' distance to the segment.
            For Each wlel As MOD_WallPerimeters.WallPerimeter In WallPerimeters
                For Each Seg As MOD_WallPerimeters.WallSegment In wlel.SEGS

                    ' Segment vertices are not stored on the segment. They are looked up through
                    ' NODES and NODES_VAR each time.
                    Dim N1 As MOD_NodeClass.NODE = Seg.GetStartVertexDX(NODES, NODES_VAR)
                    Dim N2 As MOD_NodeClass.NODE = Seg.GetEndVertexDX(NODES, NODES_VAR)

                    If Mod_Math.Node_DistancePlan(N1, P) <= LSEARCH Then
                        Return True
                    End If
                    If Mod_Math.Node_DistancePlan(N2, P) <= LSEARCH Then
                        Return True
                    End If
                    ' The endpoint checks come first, so a point lying beyond a segment's end but
                    ' near a vertex still counts. A negative projection result is never accepted
                    ' as a hit.
                    Dim DistanceFirst As Double = MOD_Math.PointIntersectionWithinLineDistanceProjection(N1, N2, P)
                    If DistanceFirst >= 0 AndAlso DistanceFirst <= LSEARCH Then
                        Return True
                    End If

                Next
            Next

            For Each ut As MOD_UtilityLines.UtilityNetwork In UtilityNetworks
                For Each Item As MOD_UtilityLines.ItemLineSegment In ut.Items

                    ' A line item with fewer than two points forms no segment and is skipped.
                    If Item.Items.Count > 1 Then

                        For I As Integer = 0 To Item.Items.Count - 2
                            ' Each segment joins the N1 points of consecutive items, so k items
                            ' give k-1 segments. Only X and Y are copied, which keeps the test in
                            ' plan.
                            Dim N1 As New MOD_NodeClass.NODE(False) With {.X = Item.Items.Item(I).N1.x, .Y = Item.Items.Item(I).N1.y}
                            Dim N2 As New MOD_NodeClass.NODE(False) With {.X = Item.Items.Item(I + 1).N1.x, .Y = Item.Items.Item(I + 1).N1.y}


                            If Mod_Math.Node_DistancePlan(N1, P) <= LSEARCH Then
                                Return True
                            End If
                            If Mod_Math.Node_DistancePlan(N2, P) <= LSEARCH Then
                                Return True
                            End If
                            Dim DistanceFirst As Double = MOD_Math.PointIntersectionWithinLineDistanceProjection(N1, N2, P)
                            If DistanceFirst >= 0 AndAlso DistanceFirst <= LSEARCH Then
                                Return True
                            End If

                        Next

                    End If

                Next
            Next


            ' Reached when no segment of either kind lies within LSEARCH, and also when both
            ' collections are empty.
            Return False

        End Function


        ''' <summary>
        ''' The view rectangle is replaced by the circle around it, centred at the rectangle's
        ''' middle with half the diagonal as radius. A structure is kept when the distance between
        ''' the centres is less than the sum of the radii. For example, a 60 by 80 view from the
        ''' origin gives Radius 50 and centre (30,40), so a structure at (100,40) with Radius 25 is
        ''' kept because 70 &lt; 75. Structures outside the rectangle but near its corners can pass.
        ''' </summary>
        Public Function GenerateListOfExtrudedStructuresWithinViewLimits(ByRef MyG As GraphSetting) As List(Of Integer)

            Dim MyList As New List(Of Integer)

            Dim Xmin As Double = MyG.Xmin
            Dim Xmax As Double = MyG.Xmax
            Dim Ymin As Double = MyG.Ymin
            Dim Ymax As Double = MyG.Ymax

            Dim Radius As Double = 0.5 * Math.Sqrt((Xmax - Xmin) ^ 2 + (Ymax - Ymin) ^ 2)
            Dim ViewCenter As Dpoint
            ViewCenter = New Dpoint With {
                .X = (Xmin + Xmax) * 0.5,
                .Y = (Ymin + Ymax) * 0.5
            }
            For I As Integer = 0 To Me.ExtrudedStructures.Count - 1
                Dim El As MOD_ExtrudedStructure.ExtrudedStructure = Me.ExtrudedStructures(I)

                Dim DX As Double = El.AveLocation.X - ViewCenter.X
                Dim DY As Double = El.AveLocation.Y - ViewCenter.Y

                If Math.Sqrt(DX * DX + DY * DY) < Radius + El.Radius Then
                    MyList.Add(I)
                End If

            Next

            ' The index list is also stored in ExtrudedStructuresVisible for later use.
            Me.ExtrudedStructuresVisible = MyList

            Return MyList

        End Function

        ''' <summary>
        ''' Uses the same circle-overlap test, but returns the structure objects and leaves
        ''' ExtrudedStructuresVisible unchanged.
        ''' </summary>
        Public Function GenerateListOfExtrudedStructuresWithinViewLimitsOBJ(ByRef MyG As GraphSetting) As List(Of MOD_ExtrudedStructure.ExtrudedStructure)

            Dim MyList As New List(Of MOD_ExtrudedStructure.ExtrudedStructure)

            Dim Xmin As Double = MyG.Xmin
            Dim Xmax As Double = MyG.Xmax
            Dim Ymin As Double = MyG.Ymin
            Dim Ymax As Double = MyG.Ymax

            Dim Radius As Double = 0.5 * Math.Sqrt((Xmax - Xmin) ^ 2 + (Ymax - Ymin) ^ 2)
            Dim ViewCenter As Dpoint
            ViewCenter = New Dpoint With {
                .X = (Xmin + Xmax) * 0.5,
                .Y = (Ymin + Ymax) * 0.5
            }
            For I As Integer = 0 To Me.ExtrudedStructures.Count - 1
                Dim El As MOD_ExtrudedStructure.ExtrudedStructure = Me.ExtrudedStructures(I)

                Dim DX As Double = El.AveLocation.X - ViewCenter.X
                Dim DY As Double = El.AveLocation.Y - ViewCenter.Y

                If Math.Sqrt(DX * DX + DY * DY) < Radius + El.Radius Then
                    MyList.Add(El)
                End If

            Next

            Return MyList

        End Function

        ''' <summary>
        ''' Names come back in DesignSections order, and duplicates are kept.
        ''' </summary>
        Public Function ReturnListOfDesignSectionNames() As List(Of String)

            Dim Names As New List(Of String)

            For Each DSec As MOD_DesignSection.DesignSection In DesignSections
                Names.Add(DSec.Name)
            Next

            Return Names

        End Function


        ''' <summary>
        ''' Returns True only when some design section refers to an existing CPT log and one of its
        ''' stages has CPT_fsSideMethod above zero.
        ''' </summary>
        Public Function HasCPTanalysis() As Boolean

            If Me.CPTlogs Is Nothing Then Return False
            If Me.CPTlogs.Count = 0 Then Return False

            Dim IUb As Integer = CPTlogs.Count - 1

            For Each ds As MOD_DesignSection.DesignSection In Me.DesignSections
                ' The bounds check skips sections with a negative CPT index and sections whose
                ' index points past the end of CPTlogs.
                If ds.CPTindex >= 0 And ds.CPTindex <= IUb Then
                    For Each St As MOD_StageClass.Stage In ds.Stages
                        If St.HelicalSettings.CPT_fsSideMethod > 0 Then
                            Return True
                        End If
                    Next
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Mirrors HasCPTanalysis, using SPT_Records, SPTindex and SoilFrictionFromSPT.
        ''' </summary>
        Public Function HasSPTanalysis() As Boolean

            If Me.SPT_Records Is Nothing Then Return False
            If Me.SPT_Records.Count = 0 Then Return False

            Dim IUb As Integer = SPT_Records.Count - 1

            For Each ds As MOD_DesignSection.DesignSection In Me.DesignSections
                If ds.SPTindex >= 0 And ds.SPTindex <= IUb Then
                    For Each St As MOD_StageClass.Stage In ds.Stages
                        If St.HelicalSettings.SoilFrictionFromSPT > 0 Then
                            Return True
                        End If
                    Next
                End If
            Next

            Return False

        End Function


        Public Sub ImportCPTautomaticIntoProject(ByRef nDES As Integer)

            If Me.CPTlogs Is Nothing Then Exit Sub
            If Me.CPTlogs.Count = 0 Then Exit Sub

            Dim myCPT As MOD_ImportCPT.CPTlog

            ' Water.g of the first design section is used for every log, whatever nDES is.
            Dim gw As Double = DesignSections(0).Water.g

            'process cordinates and other generic properties of all
            For Each myCPT In CPTlogs
                ' A failure in one log's ProcessProperties is swallowed, so the remaining logs are
                ' still processed. The failed log is still passed on to export.
                Try
                    myCPT.ProcessProperties(GeneralInfo, gw)
                Catch ex As Exception
                End Try
            Next

            If CPTlogs.Count = 1 Then
                ' The arguments are RangePercent 50, AskMessages False, ResetSoils True,
                ' ImportWithElevReference True with EL_Ref 0, and CreateNewBoring False. With no
                ' prompt, the current section's boring is overwritten instead of a new one being
                ' appended.
                ExportSingleCPTlog(CPTlogs(0), 50, 0, False, True, False, True, True, True, 0, False)
            Else
                ' MergeAll is True, so all logs go through the merged multi-CPT profiler.
                ExportAllCPTlistToBoringsAndSoils(nDES, CPTlogs, 50, 1, True, False, True)
            End If

        End Sub

        ''' <summary>
        ''' Without merging, each log is profiled into a copy of a template boring, and the copy is
        ''' appended as a new boring. With merging, the whole list is passed to
        ''' SetSoilsAndBoringsMultCPTS with fixed numeric settings.
        ''' </summary>
        Public Sub ExportAllCPTlistToBoringsAndSoils(ByRef nDES As Integer,
                                                      ByRef MyCPT As List(Of MOD_ImportCPT.CPTlog),
                                                      Optional ByRef RangePercent As Double = 50,
                                                      Optional ByVal MinusStdDevVal As Double = 1,
                                                      Optional ByVal MergeAll As Boolean = False,
                                                      Optional ByVal UseSoilsMinusStandardDev As Boolean = False,
                                                      Optional ByVal UseRoundedVals As Boolean = True
                                                      )


            Dim MinusPresent As Boolean = False
            Try
                If UseSoilsMinusStandardDev = True Then
                    MinusPresent = True
                End If
            Catch ex As Exception
            End Try

            ' The template starts as the boring of design section nDES.
            Dim iBoringIndex As Integer = DesignSections(nDES).BoringIndex
            Dim gw As Double = DesignSections(0).Water.g

            If MergeAll = False Then
                For Each cpt As MOD_ImportCPT.CPTlog In MyCPT
                    Dim NewSetter As New MOD_CPTprofiler.CPTprofiler

                    NewSetter.RANGE_PERCENT = RangePercent
                    Dim B_new As New MOD_BoringClass.Boring(False, False)
                    Borings(iBoringIndex).CopyTo(B_new, False, True)

                    ' The log's own z is passed as the elevation reference for its profile.
                    NewSetter.SetSoilTypesAndBoring(cpt.z, Soils, cpt, B_new, gw, GeneralInfo, False, MinusPresent)

                    Borings.Add(B_new)

                    ' After each log, the template index moves to the boring just added, so every
                    ' later log starts from the previous log's result. With three borings already
                    ' present, the first new one is named "B-4".
                    iBoringIndex = Borings.Count - 1
                    Borings.Item(iBoringIndex).Name = "B-" & Borings.Count

                Next
            Else
                ' This path does not use RangePercent or MinusPresent.
                Dim NewSetter As New MOD_CPTprofiler.CPTprofiler
                NewSetter.SetSoilsAndBoringsMultCPTS(MyCPT, Soils, Borings, 0.1, 1.0, 0.05, DesignSections, Project3D)
            End If

        End Sub

        ''' <summary>
        ''' Optionally asks for confirmation, then profiles the log into a copy of the current
        ''' section's boring. The result is either appended as a new boring or copied back over the
        ''' existing one.
        ''' </summary>
        Public Sub ExportSingleCPTlog(ByRef MyCPT As MOD_ImportCPT.CPTlog,
                           Optional ByRef RangePercent As Double = 50,
                           Optional ByVal MinusStdDevVal As Double = 1,
                           Optional ByVal AskMessages As Boolean = True,
                           Optional ByVal MergeAll As Boolean = False,
                           Optional ByVal UseSoilsMinusStandardDev As Boolean = False,
                           Optional ByVal UseRoundedVals As Boolean = True,
                           Optional ByVal ResetSoils As Boolean = False,
                           Optional ByVal ImportWithElevReference As Boolean = False,
                           Optional ByVal EL_Ref As Double = 0,
                           Optional ByVal CreateNewBoring As Boolean = True
            )

            Dim MinusPresent As Boolean = False
            Try
                If UseSoilsMinusStandardDev = True Then
                    MinusPresent = True
                End If
            Catch ex As Exception
            End Try
            ' Any exception ends the import without a message.
            Try
                Dim MyCPTImport As New MOD_ImportCPT.ImportCPT

                Dim msg As String = " This will import Soils and Borings into the model database." & vbCrLf & "Do you want to continue?"
                Dim dlgrslt As MsgBoxResult

                Dim gw As Double = DesignSections(0).Water.g

                ' When AskMessages is False, the import goes ahead without asking.
                Dim CONTINUE_MSG As Boolean = False
                If AskMessages Then
                    dlgrslt = MsgBox(msg, MsgBoxStyle.YesNo, "Warning")
                    If dlgrslt = MsgBoxResult.Yes Then
                        CONTINUE_MSG = True
                    End If
                Else
                    CONTINUE_MSG = True
                End If

                If CONTINUE_MSG = False Then Exit Sub

                Dim EL_REFERENCE As Double
                If ImportWithElevReference = True Then
                    EL_REFERENCE = EL_Ref
                Else
                    EL_REFERENCE = 0
                End If

                ' The boring is chosen through the class field nDesignSection, not through a
                ' parameter.
                Dim iBoringIndex As Integer = DesignSections(nDesignSection).BoringIndex

                Dim NewSetter As New MOD_CPTprofiler.CPTprofiler
                NewSetter.RANGE_PERCENT = RangePercent
                msg = "Would you like to add a new borehole for the imported properties? Otherwise, the current boring will be reset."

                Dim MyBoring As New MOD_BoringClass.Boring(False, False)

                ' When the section's boring index is past the end of Borings, a default boring
                ' named B1 is appended first, with OCR 1 and Ko 0.5 on layer item 1.
                If iBoringIndex > Borings.Count - 1 Then
                    Dim B As New MOD_BoringClass.Boring(False, False)
                    B.Name = "B1"
                    B.MyLayers.Item(1).OCR = 1
                    B.MyLayers.Item(1).Ko = 0.5
                    Borings.Add(B)
                End If

                ' Profiling works on a copy, so the stored boring stays untouched until the final
                ' step.
                Borings(iBoringIndex).CopyTo(MyBoring, False, True)

                NewSetter.SetSoilTypesAndBoring(EL_REFERENCE, Soils, MyCPT, MyBoring, gw, GeneralInfo, ResetSoils, MinusPresent)

                Dim CREATE_BOR As Boolean = CreateNewBoring

                ' Answering No keeps the value passed in CreateNewBoring. It does not force an
                ' overwrite.
                If AskMessages Then
                    dlgrslt = MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Create new borehole?")

                    If dlgrslt = MsgBoxResult.Yes Then
                        CREATE_BOR = True
                    End If
                End If

                If CREATE_BOR = True Then
                    Borings.Add(MyBoring)
                    iBoringIndex = Borings.Count - 1
                    Borings.Item(iBoringIndex).Name = "B-" & Borings.Count
                Else
                    ' The profiled result is copied back into the existing boring in place.
                    MyBoring.CopyTo(Borings(iBoringIndex), False, True)

                End If

                If AskMessages Then MsgBox("Borings imported", MsgBoxStyle.OkOnly, MyProgName & ": CPT interpretation complete")

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Seeds the elevation range from the first topo point of the first surface and passes it
        ''' to SetMaxTopoPointEL and SetMinTopoPointEL. It then snaps the range to multiples of DV.
        ''' If there are no points, the existing TopoViewOptions values are used instead.
        ''' </summary>
        Public Sub GenerateInitialSurfaceDTM()

            If Me.Surfaces3D.Count >= 1 Then
                If Not Me.Surfaces3D(0).TopoPoints Is Nothing Then
                    If Not Me.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                        If Me.Surfaces3D(0).TopoPoints.Points.Count > 0 Then

                            Me.TopoViewOptions.MaxEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), ValriLix.sVector3).z
                            Me.TopoViewOptions.MinEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), ValriLix.sVector3).z

                        End If
                    End If
                End If

                Me.Surfaces3D(0).SetMaxTopoPointEL(Me.TopoViewOptions.MaxEL)
                Me.Surfaces3D(0).SetMinTopoPointEL(Me.TopoViewOptions.MinEL)


                ' Int floors, so MinEL rounds down. With DV 5, 12.3 becomes 10 and -3.2 becomes
                ' -5.
                Me.TopoViewOptions.MinEL = Int(Me.TopoViewOptions.MinEL / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
                ' MaxEL always moves up to the next multiple, even when it is already on one. With
                ' DV 5, 47.2 becomes 50 and 45 also becomes 50.
                Me.TopoViewOptions.MaxEL = Int((Me.TopoViewOptions.MaxEL + Me.TopoViewOptions.DV) / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV

                ' A flat range is widened by 5 so the range never has zero span.
                If Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL Then
                    Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL + 5
                End If
            End If

        End Sub

        ''' <summary>
        ''' Does the same as GenerateInitialSurfaceDTM, but first triangulates the first surface's
        ''' points as a grid with gridRowPoints points per row. It also returns quietly when
        ''' Surfaces3D is Nothing.
        ''' </summary>
        Public Sub GenerateInitialSurfaceDTMGrid(ByRef gridRowPoints As Integer)

            If Not (Me.Surfaces3D Is Nothing) Then
                If Me.Surfaces3D.Count >= 1 AndAlso Not (Me.Surfaces3D(0).TopoPoints Is Nothing) Then

                    ' The DTM is built before the elevation range is set, so the triangulation
                    ' does not depend on the range.
                    Me.Surfaces3D(0).SurfaceDtm = ValriLix.Dtm.sExternalTriangulators.TriangulatePointGrid(Me.Surfaces3D(0).TopoPoints.Points, gridRowPoints) 'for grids for now

                    If Not Me.Surfaces3D(0).TopoPoints Is Nothing Then
                        If Not Me.Surfaces3D(0).TopoPoints.Points Is Nothing Then
                            If Me.Surfaces3D(0).TopoPoints.Points.Count > 0 Then

                                Me.TopoViewOptions.MaxEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), ValriLix.sVector3).z
                                Me.TopoViewOptions.MinEL = CType(Me.Surfaces3D(0).TopoPoints.Points(0), ValriLix.sVector3).z

                            End If
                        End If
                    End If

                    Me.Surfaces3D(0).SetMaxTopoPointEL(Me.TopoViewOptions.MaxEL)
                    Me.Surfaces3D(0).SetMinTopoPointEL(Me.TopoViewOptions.MinEL)


                    Me.TopoViewOptions.MinEL = Int(Me.TopoViewOptions.MinEL / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV
                    Me.TopoViewOptions.MaxEL = Int((Me.TopoViewOptions.MaxEL + Me.TopoViewOptions.DV) / Me.TopoViewOptions.DV) * Me.TopoViewOptions.DV

                    If Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL Then
                        Me.TopoViewOptions.MaxEL = Me.TopoViewOptions.MinEL + 5
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds a new project and fills each collection through its own copy routine: location
        ''' info, soils, borings, test records, design sections, fin configurations, anchors,
        ''' non-helical sections and materials.
        ''' </summary>
        Public Function Clone() As Project3D_Deep

            Dim p_3D_CLONE As New Project3D_Deep

            MODprojectInfo.CopyProjectInfoLocationData(Me.GeneralInfo, p_3D_CLONE.GeneralInfo)

            Dim bPredAnalysis As Boolean = True
            ' bPredAnalysis is passed to Boring.CopyList as True.
            MODsoils.Soil.CopyArray(Me.Soils, p_3D_CLONE.Soils, True, True)

            Call MOD_BoringClass.Boring.CopyList(Me.Borings, p_3D_CLONE.Borings, bPredAnalysis)

            ' A new record object is created for each SPT record and filled by CopyTo. The SPT
            ' loop is skipped when the list is Nothing.
            If Not Me.SPT_Records Is Nothing Then
                For Each srec As MOD_SPT.SPT_Record In Me.SPT_Records
                    Dim e As New MOD_SPT.SPT_Record
                    Call srec.CopyTo(e)
                    p_3D_CLONE.SPT_Records.Add(e)
                Next
            End If

            If Not Me.CPTlogs Is Nothing Then
                For Each ELcpt As MOD_ImportCPT.CPTlog In Me.CPTlogs
                    ' Each new CPT log is constructed with this project's unit system before the
                    ' source is copied into it.
                    Dim e As New MOD_ImportCPT.CPTlog(Me.GeneralInfo.UnitSystem)
                    Call ELcpt.Copy(ELcpt, e)
                    p_3D_CLONE.CPTlogs.Add(e)
                Next
            End If

            For Each rec As MOD_DCP.DCP_Record In Me.DCP_Records
                Dim e As New MOD_DCP.DCP_Record
                Call rec.CopyTo(e)
                p_3D_CLONE.DCP_Records.Add(e)
            Next

            ' The clone's array is resized to the same upper bound. Every element is then created
            ' new and filled with all copy flags set to True.
            Dim IUb As Integer = Me.DesignSections.GetUpperBound(0)
            ReDim p_3D_CLONE.DesignSections(IUb)
            For I As Integer = 0 To IUb
                p_3D_CLONE.DesignSections(I) = New MOD_DesignSection.DesignSection
                Call MOD_DesignSection.Copy_DesignSection(Me.DesignSections(I), p_3D_CLONE.DesignSections(I), True, True, True, True, True, True, True, True, True, True)
            Next

            For Each pf As MOD_PileFins.PileFinConfiguration In Me.PileFinConfigs
                p_3D_CLONE.PileFinConfigs.Add(pf.Clone(True))
            Next


            MOD_Helical.Helical_Anchor.Copy(Me.HelicalAnchors, p_3D_CLONE.HelicalAnchors)

            For Each iCol In Me.NonHelicalSections
                p_3D_CLONE.NonHelicalSections.Add(iCol.CloneMe)
            Next

            p_3D_CLONE.Concrete = MOD_Materials.CopyMaterialArray(Me.Concrete)
            p_3D_CLONE.Steel = MOD_Materials.CopyMaterialArray(Me.Steel)
            p_3D_CLONE.Timber = MOD_Materials.CopyMaterialArray(Me.Timber)
            p_3D_CLONE.UserMat = MOD_Materials.CopyMaterialArray(Me.UserMat)

            Call MOD_GFRP_Material.GFRP_Material.CopyList(Me.GFRP_Materials, p_3D_CLONE.GFRP_Materials)

            Return p_3D_CLONE

        End Function

    End Class

End Module
