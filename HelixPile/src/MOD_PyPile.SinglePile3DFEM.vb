' Runs a lateral analysis of one pile, helical or not, as a 3D finite-element beam model with soil
' ignored and the model set to dry, then copies the results back into the caller's objects.
' Run3DFEMSinglePileAnalysis first builds beam segments from the pile's sections and gives them
' fiber or elastic properties. It optionally fixes head rotation with a stiff spring, then
' attaches a load, an imposed displacement or a dynamic setup according to
' lateralinfo.AnalysisType, and meshes, builds, records and runs the model. When the final
' increment is calculated, pile properties and spring reactions go into the StressPoint, and a
' displacement, force and moment curve goes into PY. NodeIndexAtDepth turns a depth into an index
' of the shared PileNodes list, and ParsePYspringPropertiesToStressPoint matches stress points to
' spring connections using the same index for stress points, PileNodes and result arrays.
Imports DeepEx
Imports DeepEx.MOD_Integration
Imports DeepEx.MOD_Sforzi
Imports DeepEx.MODdeepFEM
Imports DeepEx.MODsoilProperties
Imports DeepEx.MODspecialSection
Imports DeepEx.UC_SoilStratigraphy

Partial Module MOD_PyPile

    Partial Public Class PyPile

        ''' <summary>
        ''' Returns 0 when the last increment is calculated, and -3 when it is not or when the
        ''' pushover depth or its segment cannot be found. It has no declared return type, so it
        ''' returns Object.
        ''' </summary>
        Public Function Run3DFEMSinglePileAnalysis(ByRef mypile As Helical_Pile, ByRef MyI As ProjectInformation, ByRef stress As StressPoint, ByRef PY() As LateralPilePushOverResult, ByRef pushoverDOF As Integer)

            'pushoverdof:  0 --> direzione x
            '              1 --> direzione y

            Dim dxfdigits As Integer = 2
            ' nInc is the index of the last load increment. For types 1 and 4 it is the upper
            ' bound of DX; types 2 and 3 leave it at 0. Example: DX = {1, 3, 6} gives nInc = 2, so
            ' there are three increments.
            Dim nInc As Integer
            Select Case lateralinfo.AnalysisType
                Case 0
                    nInc = 0
                Case 1
                    nInc = lateralinfo.DX.GetUpperBound(0)
                Case 2
                Case 3
                Case 4
                    nInc = lateralinfo.DX.GetUpperBound(0)
            End Select

            ' One True flag per increment, 0 to nInc, shared by the segments, the pile and the
            ' imposed displacements; the Repeat array replaces the ReDim one with the same length.
            Dim applydispAtNodes1() As Boolean
            ReDim applydispAtNodes1(nInc)
            applydispAtNodes1 = Enumerable.Repeat(True, nInc + 1).ToArray   'inizializzo applydispAtNodes a True

            'creo un nuovo systemtic model
            Dim deepmodel As New systematicFEMmodel3D(MOD_3D_Project.Project3D.DesignSections(0).Staging(0).Water.g * MOD_3D_Project.Project3D.GeneralInfo.ConvG, nInc)
            deepmodel.DSindex = "singleP-Y"
            deepmodel.IgnoreSoil = True
            deepmodel.project = MOD_3D_Project.Project3D
            deepmodel.DryAnalysis = True
            deepmodel.IgnoreGF_localProperties = True
            ' Unit elastic material with ID 1, where force equals displacement between -1 and +1;
            ' the head-fixity spring uses it for its unrestrained directions.
            deepmodel.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(1, {-1, 0, +1}, {-1, 0, 1}))
            ' Every stage uses the line-search algorithm with a 1% substep relative tolerance.
            For i As Integer = 0 To deepmodel.Stage_Properties.Count - 1
                deepmodel.Stage_Properties(i).Algorithm = deepmodel.Stage_Properties(i).algorithm_linesearch
                deepmodel.Stage_Properties(i).FE_SubStepRelativeTolerance = 0.01
            Next


            'creo il pile elements
            Dim pileElements1 As New List(Of FEgenericBeam3D)
            Dim secListPile As New List(Of FEfibersection)
            Dim graphicpile As New List(Of Graphics3DbeamSection)
            Dim myEleBeams As List(Of FEbeamEuler3D)
            Dim Li As List(Of Lsection)
            'pile elements
            If mypile.IsHelical Then
                ' Helical piles take their elements, section graphics and section lengths Li from
                ' the helical anchor with the same index; Li(i) must line up with myEleBeams(i) in
                ' both branches.
                myEleBeams = deepmodel.ListOfPileElementsHelical(MOD_3D_Project.HelicalAnchors(mypile.Index), graphicpile, mypile, Li)
            Else
                Li = mypile.Li
                myEleBeams = deepmodel.ListOfPileElements(mypile)
                For i As Integer = 0 To myEleBeams.Count - 1
                    graphicpile.Add(deepmodel.getPileGraphicOjbject(MOD_3D_Project.Project3D.NonHelicalSections.Item(mypile.Li(i).NonHelicalIndex), Color.IndianRed))
                Next
            End If

            'geometria non lineare
            Dim matindex As New Dictionary(Of Integer, Integer)
            Dim id As Integer = 0
            ' Pile materials are appended after those already present, so matindex maps each
            ' material id to its 1-based position, and MatID is set to the same value. Example:
            ' with two materials present, the next one added maps to 3.
            If lateralinfo.NonLinearPile And Not mypile.IsHelical Then
                For i As Integer = 0 To materials.Count - 1
                    matindex(materials(i).id) = deepmodel.UniaxialMaterials.Count + 1
                    deepmodel.UniaxialMaterials.Add(materials(i).MatDEEPFEM)
                    deepmodel.UniaxialMaterials.Last.MatID = deepmodel.UniaxialMaterials.Count()
                Next
                secListPile = Me.ListOfPileNonLinearSections(mypile, matindex)
            End If

            'geometria lineare

            For i As Integer = 0 To myEleBeams.Count - 1
                ' Segment ends are taken at lengths Li and Lf along the pile and rounded to
                ' dxfdigits decimals; later point searches round to the same precision so points
                ' fall on segment lines.
                Dim nodeI As FEnode3D = mypile.getNodeAtL(Li(i).Li)
                Dim nodeF As FEnode3D = mypile.getNodeAtL(Li(i).Lf)
                Dim label As String = "MyPilesec" & i
                Dim Myzone = 0

                Dim pileElementTemp As New FEgenericBeam3D(label, Myzone, Math.Round(nodeI.x, dxfdigits), Math.Round(nodeI.y, dxfdigits), Math.Round(nodeI.z, dxfdigits), Math.Round(nodeF.x, dxfdigits), Math.Round(nodeF.y, dxfdigits), Math.Round(nodeF.z, dxfdigits), applydispAtNodes1, graphicpile(i), False)

                If lateralinfo.NonLinearPile And Not mypile.IsHelical Then
                    deepmodel.FiberSections.Add(secListPile(i))
                    ' The section reference is the 1-based position of the fiber section just
                    ' added, so sections and segments must be added in step.
                    pileElementTemp.ModifyProperties(deepmodel.FiberSections.Count(), Math.PI / 2, 0)
                Else
                    ' Elastic segments copy stiffness and section constants from the matching
                    ' element built above.
                    pileElementTemp.ModifyProperties(myEleBeams(i).E, myEleBeams(i).G, myEleBeams(i).A, myEleBeams(i).Iy, myEleBeams(i).Iz, myEleBeams(i).J, 0, 0)
                End If
                pileElements1.Add(pileElementTemp)
            Next

            Dim newpileBeam1 As New FEpile3D("MyPile", applydispAtNodes1, pileElements1)
            ' Segments are joined into one pile before the head spring is attached to
            ' pileSegments(0).
            newpileBeam1.ConnectSegment()

            If lateralinfo.HeadIsFixedForRotation Then
                ' A stiffer material, ±1e7 at ±1, is used on the fourth and fifth of the six
                ' spring directions at the start of the first segment, and unit material 1 on the
                ' other four; both IDs equal the material count after the Add.
                deepmodel.UniaxialMaterials.Add(New FEUniaxialMultiLinearElastic(deepmodel.UniaxialMaterials.Count + 1, {-1, 0, +1}, {-1 * 10 ^ 7, 0, 1 * 10 ^ 7}))
                newpileBeam1.addbeamtospringConnection(newpileBeam1.pileSegments(0).xs, newpileBeam1.pileSegments(0).ys, newpileBeam1.pileSegments(0).zs, newpileBeam1.isActive, {1, 1, 1, deepmodel.UniaxialMaterials.Count(), deepmodel.UniaxialMaterials.Count, 1})
            End If

            deepmodel.piles.Add(newpileBeam1)
            ' The pile is added first, so it is the last entry of deepmodel.piles when passed
            ' here.
            recordUniaxialMatsDeepFEM(deepmodel, deepmodel.piles(deepmodel.piles.Count - 1), mypile, dxfdigits, 0)

            Select Case lateralinfo.AnalysisType
                Case 0 'applica il carico con una forza concentrata alla distanza dalla testa pali
                    ' The load point lies at the pile length minus the first PileNodes z, measured
                    ' along the pile, and carries that first node's forces and moments as a
                    ' single-step load.
                    Dim LoadNode As FEnode3D = mypile.getNodeAtL(mypile.Z - PileNodes(0).z)
                    deepmodel.piles(0).addpointload(New FEpointload3D(Math.Round(LoadNode.x, dxfdigits), Math.Round(LoadNode.y, dxfdigits), Math.Round(LoadNode.z, dxfdigits), {PileNodes(0).Px}, {PileNodes(0).Py}, {PileNodes(0).Pz}, {PileNodes(0).Mx}, {PileNodes(0).Myy}, {0.0}, {True}))
                Case 1 'applica il cedimento a testa palo
                    Dim LoadNode As FEnode3D = mypile.getNodeAtL(0)
                    ' Cumulative DX targets become per-increment differences scaled by ConvDX.
                    ' Example: DX = {1, 3, 6} with ConvDX = 0.01 gives {0.01, 0.02, 0.03}.
                    ' pushoverDOF 0 or 1 becomes model DOF 1 or 2.
                    Dim dxeq(nInc) As Double
                    dxeq(0) = lateralinfo.DX(0) * MyI.ConvDX
                    For id1 As Integer = 1 To lateralinfo.DX.Count - 1
                        dxeq(id1) = (lateralinfo.DX(id1) - lateralinfo.DX(id1 - 1)) * MyI.ConvDX
                    Next
                    deepmodel.piles(0).addImposedDisp(New FEpointImposedDisp3D(Math.Round(LoadNode.x, dxfdigits), Math.Round(LoadNode.y, dxfdigits), Math.Round(LoadNode.z, dxfdigits), applydispAtNodes1, dxeq, pushoverDOF + 1))

                Case 2 'carichi ciclici a testa palo
                    ' Stage 0 becomes dynamic with step DYN_dt and DYN_N steps; the load is placed
                    ' as in type 0.
                    deepmodel.Stage_Properties(0).AnalysisType = 3 ' analisi dinamica
                    deepmodel.Stage_Properties(0).dynaDt = lateralinfo.DYN_dt
                    deepmodel.Stage_Properties(0).dynaN = lateralinfo.DYN_N
                    Dim LoadNode As FEnode3D = mypile.getNodeAtL(mypile.Z - PileNodes(0).z)
                    deepmodel.piles(0).addpointload(New FEpointload3D(Math.Round(LoadNode.x, dxfdigits), Math.Round(LoadNode.y, dxfdigits), Math.Round(LoadNode.z, dxfdigits), {PileNodes(0).Px}, {PileNodes(0).Py}, {PileNodes(0).Pz}, {PileNodes(0).Mx}, {PileNodes(0).Myy}, {0.0}, {True}))

                Case 3 'analisi dinamica

                Case 4 'applica il cedimento ad una certa profondità
                    ' A negative index means the depth lies beyond the node list, so the run stops
                    ' before the model is built. Here the displacement goes on DOF 1 whatever
                    ' pushoverDOF is.
                    Dim nNode As Integer = NodeIndexAtDepth(DepthPushOver)
                    If nNode < 0 Then Return -3
                    Dim dxeq(nInc) As Double
                    dxeq(0) = lateralinfo.DX(0) * MyI.ConvDX
                    For id1 As Integer = 1 To lateralinfo.DX.Count - 1
                        dxeq(id1) = (lateralinfo.DX(id1) - lateralinfo.DX(id1 - 1)) * MyI.ConvDX
                    Next
                    deepmodel.piles(0).addImposedDisp(New FEpointImposedDisp3D(Math.Round(PileNodes(nNode).x, dxfdigits), Math.Round(PileNodes(nNode).y, dxfdigits), Math.Round(PileNodes(nNode).z, dxfdigits), applydispAtNodes1, dxeq, 1))
            End Select

            ' Meshing, construction, recording and the run follow once all segments, springs and
            ' loads are attached.
            deepmodel.GenerateMesh()
            deepmodel.ConstructModel()
            deepmodel.RecordModel()
            deepmodel.RunAnalysis(False, False, False)

            ' Results are read only if the last increment was calculated. The final state is read
            ' first for the pile properties and spring reactions.
            If deepmodel.IsCalculated(nInc) Then
                deepmodel.readResults(nInc)

                ParsePilePropertiesToStressPoint(stress, deepmodel.piles(0), MyI) ' leggo le proprietà del palo
                ParsePYspringPropertiesToStressPoint(stress, stress.PYpileRES, deepmodel.piles(0), MyI) ' leggo le reazioni dei pyspring

                Select Case lateralinfo.AnalysisType

                    Case 1
                        ' Each increment is reread to build the pushover curve from three values:
                        ' head displacement and shear at the start of the first segment, and the
                        ' largest absolute moment over all segments. Each PY(id).M is compared
                        ' with its existing value, so it starts from whatever the caller put
                        ' there.
                        If pushoverDOF = 0 Then
                            For id = 0 To nInc
                                deepmodel.readResults(id)
                                PY(id).DX = deepmodel.piles(0).pileSegments(0).GetDX(0) 'spostamento a Li=0
                                PY(id).Fx = deepmodel.piles(0).pileSegments(0).GetQ2(0)
                                For Each seg As FEgenericBeam3D In deepmodel.piles(0).pileSegments
                                    PY(id).M = Math.Max(PY(id).M, Math.Max(Math.Abs(seg.GetM1min), seg.GetM1max))
                                Next
                            Next
                        ElseIf pushoverDOF = 1 Then
                            ' The y direction uses DY, Q1 and the M2 moments instead.
                            For id = 0 To nInc
                                deepmodel.readResults(id)
                                PY(id).DX = deepmodel.piles(0).pileSegments(0).GetDY(0) 'spostamento Li=0
                                PY(id).Fx = deepmodel.piles(0).pileSegments(0).GetQ1(0)
                                For Each seg As FEgenericBeam3D In deepmodel.piles(0).pileSegments
                                    PY(id).M = Math.Max(PY(id).M, Math.Max(Math.Abs(seg.GetM2min), seg.GetM2max))
                                Next
                            Next
                        Else

                        End If

                    Case 2
                        ' One result array per time step is created, each sized like PYpileRES,
                        ' and each is filled from step id of the final increment.
                        stress.PYpileRESDyn = New List(Of PYpileResult())
                        For iL = 0 To lateralinfo.DYN_N - 1
                            Dim resTemp(stress.PYpileRES.GetUpperBound(0)) As PYpileResult
                            stress.PYpileRESDyn.Add(resTemp)
                        Next
                        For id = 0 To lateralinfo.DYN_N - 1
                            deepmodel.readResultsDyna(nInc, id)
                            ParsePilePropertiesToStressPointDyna(stress, stress.PYpileRESDyn.Item(id), deepmodel.piles(0), MyI)  ' leggo le proprietà del palo dinamico
                            ParsePYspringPropertiesToStressPoint(stress, stress.PYpileRESDyn.Item(id), deepmodel.piles(0), MyI) ' leggo le reazioni dei pyspring
                        Next
                    Case 3
                    Case 4

                        ' The segment holding the pushover node is found with the same rounding
                        ' used when the displacement was placed; l1 is the node's distance from
                        ' that segment's start.
                        Dim nNode As Integer = NodeIndexAtDepth(DepthPushOver)
                        Dim seg1 As FEgenericBeam3D
                        Dim l1 As Double
                        For Each seg As FEgenericBeam3D In deepmodel.piles(0).pileSegments

                            If seg.Line.isInLineSegment(Math.Round(PileNodes(nNode).x, dxfdigits), Math.Round(PileNodes(nNode).y, dxfdigits), Math.Round(PileNodes(nNode).z, dxfdigits)) Then
                                seg1 = seg
                                l1 = Math.Sqrt((Math.Round(PileNodes(nNode).x, dxfdigits) - seg.xs) ^ 2 + (Math.Round(PileNodes(nNode).y, dxfdigits) - seg.ys) ^ 2 + (Math.Round(PileNodes(nNode).z, dxfdigits) - seg.zs) ^ 2)
                                Exit For
                            End If
                        Next
                        ' A missing segment gives the same -3 as a failed run.
                        If IsNothing(seg1) Then Return -3

                        For id = 0 To nInc
                            deepmodel.readResults(id)
                            PY(id).DX = seg1.GetDX(l1)
                            ' Fx is the jump in Q2 across the node, read 10^-dxfdigits (0.01) on
                            ' either side, which gives the concentrated force there. Example: Q2 =
                            ' 5 before l1 and -3 after gives -8.
                            PY(id).Fx = seg1.GetQ2(l1 + 10 ^ -dxfdigits) - seg1.GetQ2(l1 - 10 ^ -dxfdigits)
                        Next
                End Select

                Run3DFEMSinglePileAnalysis = 0
            Else
                Run3DFEMSinglePileAnalysis = -3
            End If

        End Function


        ''' <summary>
        ''' Walks PileNodes from the second node, measuring straight-line distance from the first.
        ''' It returns the index before the first node at distance d1 or more, or -1 if there is
        ''' none. Example: with distances 0, 1, 2, 3, both d1 = 1.5 and d1 = 2 return 1, and d1 = 0
        ''' returns 0.
        ''' </summary>
        Public Function NodeIndexAtDepth(ByRef d1 As Double) As Integer
            For i As Integer = 1 To PileNodes.Count - 1
                Dim dist As Double = Math.Sqrt((PileNodes.Item(0).z - PileNodes.Item(i).z) ^ 2 + (PileNodes.Item(0).x - PileNodes.Item(i).x) ^ 2 + (PileNodes.Item(0).y - PileNodes.Item(i).y) ^ 2)
                If dist >= d1 Then
                    Return i - 1
                End If
            Next
            Return -1
        End Function

        Public Sub ParsePYspringPropertiesToStressPoint(ByRef stress As StressPoint, ByVal Ress As PYpileResult(), ByRef pile As FEpile3D, ByRef MyI As ProjectInformation)

            ' A spring connection matches a stress point when it lies within searchR (0.01) of the
            ' point rounded to two decimals, the same precision as the model nodes.
            Dim searchR As Double = 0.01
            '' leggo la forza di reazione del py spring
            For i As Integer = 0 To stress.X.Count - 1
                For Each seg As FEgenericBeam3D In pile.pileSegments
                    Dim distFromEndLine = Math.Sqrt((stress.X(i) - seg.xs) ^ 2 + (stress.Y(i) - seg.ys) ^ 2 + (stress.Z(i) - seg.zs) ^ 2)
                    ' Only the first segment whose line contains the point is searched. If none of
                    ' its connections is close enough, the point keeps its previous reaction
                    ' values.
                    If seg.Line.isInLineSegment(Math.Round(stress.X(i), 2), Math.Round(stress.Y(i), 2), Math.Round(stress.Z(i), 2)) Then
                        For Each C As ConnectionBeamToFixedSpring In seg.beamToSpringConnections
                            If Math.Sqrt((Math.Round(stress.X(i), 2) - C.xc) ^ 2 + (Math.Round(stress.Y(i), 2) - C.yc) ^ 2 + (Math.Round(stress.Z(i), 2) - C.zc) ^ 2) <= searchR Then
                                ' The reaction force is the negated first spring force, and
                                ' dividing it by the node's ProjectionLength gives a reaction per
                                ' unit length. Writes to Ress(i) reach the caller because an array
                                ' passed ByVal still refers to the same array.
                                Ress(i).HReaction_XX = -C.spring.Fres(0) / PileNodes(i).ProjectionLength
                                Ress(i).FReaction_XX = -C.spring.Fres(0)
                                Exit For
                            End If
                        Next
                        Exit For
                    End If
                Next
            Next

        End Sub


    End Class

End Module
