' Runs a plane frame analysis of one wale beam for a construction stage, with a horizontal pin at
' each support and ends that may be left free. Support positions from
' SetWalerBeamFixitySetsFreeEnds become restraint nodes, and a midspan node is added between each
' pair. The stage's distributed and point loads from RES_MyN are mapped onto these elements before
' solving. After solving, shear, moment and displacement are written back into RES_MyN at every
' waler station. The support reactions are then passed on through AdjustReactionsToHorizontal and
' PassLoadToSupportsNew.
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

''' <summary>
''' Results are written into RES_MyN in place. A negative startindex or endindex marks a free end,
''' and the value -4 marks an end that is treated as already supported.
''' </summary>
Private Sub FEM_SolutionFreeEndsNewTest(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer, ByRef startindex As Integer, ByRef endindex As Integer, ByRef RES_MyN As WalerBeamStageResults, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExtensions As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer, ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer, Optional ByVal AddToExistingLoads As Boolean = False)
            Dim MyWaleFixitySets As New List(Of WalerFixityHelper), i As Integer, j As Integer, ReactionIndex As Integer
            Dim LastElementIndex As Integer, MidSpanLength As Double
            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If

            MyWaleFixitySets = SetWalerBeamFixitySetsFreeEnds(MyN, False, MyXML, MyIndex, startindex, endindex, P3, OptConsiderWalerExtensions, WalerExtStartIndex, WalerExtEndIndex, LoffsetNode0, Istart1, Iend2, AddToExistingLoads)

            ' The last cumulative station along the waler is its full length, which is where a
            ' free right end would sit.
            MidSpanLength = MyWaler.l(MyWaler.l.GetUpperBound(0))
            Dim startIsAdded As Boolean = False, endIsAdded As Boolean = False
            For i = 0 To MyWaleFixitySets.Count - 1
                ' Rounding to 6 decimals lets a support that lies on an end within floating noise
                ' count as that end's restraint.
                If Math.Round(MyWaleFixitySets(i).LS3, 6) = 0 Then startIsAdded = True
                If Math.Round(MyWaleFixitySets(i).LS3, 6) = Math.Round(MidSpanLength, 6) Then endIsAdded = True
            Next
            If startindex = -4 Then startIsAdded = True
            If endindex = -4 Then endIsAdded = True

            Dim w_i_temp(MyWaler.x.GetUpperBound(0)) As Double, w_j_temp(MyWaler.x.GetUpperBound(0)) As Double, LoadsAtNodes(MyWaler.x.GetUpperBound(0)) As Double
            For i = 0 To MyWaler.x.GetUpperBound(0)
                w_i_temp(i) = RES_MyN.wi(i)
                w_j_temp(i) = RES_MyN.wj(i)
            Next

            Dim RestrainsNodes As New List(Of Double), WaleNodes As New List(Of Double), isNodeFixedInZ As New List(Of Boolean)
            Dim isElementLoaded As New List(Of Boolean), isElementHinged As New List(Of Boolean), isNodeHinged As New List(Of Boolean), isElementHingedEnd As New List(Of Boolean)
            RestrainsNodes.Add(0)
            ' At a free start, node 0 is fixed only if a support already sits at 0 or the -4 flag
            ' is set. Otherwise the beam hangs free as a cantilever.
            If startindex < 0 Then
                isNodeFixedInZ.Add(startIsAdded)
                LastElementIndex += 1
            Else
                isNodeFixedInZ.Add(True)
            End If
            Dim setFirst As Integer = 0
            ' A support at position 0 is already covered by node 0, so it is skipped to avoid a
            ' duplicate zero-length element. This reads index 0, so the fixity list must not be
            ' empty.
            If MyWaleFixitySets(0).LS3 = 0 Then setFirst = 1
            isNodeHinged.Add(False)
            For i = setFirst To MyWaleFixitySets.Count - 1
                RestrainsNodes.Add(MyWaleFixitySets(i).LS3)
                isNodeFixedInZ.Add(True)
                isNodeHinged.Add(False)
            Next
            ' A free end adds an unrestrained node at the full length, unless a support already
            ' sits there.
            If endindex < 0 Then
                If endIsAdded = False Then
                    RestrainsNodes.Add(MyWaler.l(MyWaler.l.GetUpperBound(0)))
                    LastElementIndex += 1
                    isNodeFixedInZ.Add(endIsAdded)
                    isNodeHinged.Add(False)
                End If
            End If

            ' Midpoints are interleaved between restraints, so the restraints 0, 6 and 10 give the
            ' nodes 0, 3, 6, 8 and 10. Only the restraint nodes can carry fixity, and the
            ' midpoints are always free.
            For i = 1 To RestrainsNodes.Count - 1
                WaleNodes.Add(RestrainsNodes(i - 1))
                isElementLoaded.Add(isNodeFixedInZ(i - 1))
                isElementHinged.Add(isNodeHinged(i - 1))
                WaleNodes.Add((RestrainsNodes(i - 1) + RestrainsNodes(i)) / 2)
                isElementLoaded.Add(False)
                isElementHinged.Add(False)
            Next
            WaleNodes.Add(RestrainsNodes(RestrainsNodes.Count - 1))
            isElementLoaded.Add(isNodeFixedInZ(RestrainsNodes.Count - 1))
            isElementHinged.Add(isNodeHinged(RestrainsNodes.Count - 1))

            Dim testFEsolve As New FEManalysis
            For i = 1 To WaleNodes.Count
                testFEsolve.AddNewNode(WaleNodes(i - 1), 0, i)
                ' Fixes two of the three degrees of freedom and leaves the rotation free, so each
                ' support acts as a pin.
                If isElementLoaded(i - 1) = True Then testFEsolve.FixNode(i, True, True, False)
            Next
            For i = 1 To WaleNodes.Count - 1
                If isElementHinged(i - 1) = True Then testFEsolve.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), True, False, False) Else testFEsolve.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
            Next
            For i = 0 To MyWaler.l.GetUpperBound(0) - 1
                'some elements loads can be added between 
                For j = 1 To WaleNodes.Count - 1
                    ' The first test is a load segment lying wholly inside one element. Rounding
                    ' to 5 decimals absorbs position mismatches. Loads are negated for the
                    ' solver's sign convention.
                    If Math.Round(MyWaler.l(i), 5) >= Math.Round(WaleNodes(j - 1), 5) And Math.Round(MyWaler.l(i + 1), 5) <= Math.Round(WaleNodes(j), 5) Then
                        testFEsolve.elementlist(j - 1).inputDistributedLoad(MyWaler.l(i) - WaleNodes(j - 1), MyWaler.l(i + 1) - WaleNodes(j - 1), -RES_MyN.wi(i), -RES_MyN.wj(i + 1))
                        Exit For
                    End If
                    ' A segment that starts inside an element but runs past its end node is split
                    ' at that node.
                    If Math.Round(MyWaler.l(i), 5) >= Math.Round(WaleNodes(j - 1), 5) And Math.Round(MyWaler.l(i), 5) < Math.Round(WaleNodes(j), 5) And Math.Round(MyWaler.l(i + 1), 5) > Math.Round(WaleNodes(j), 5) Then
                        'element must be split
                        Dim PonIntermediate As Double
                        ' Linear interpolation of the load at the node. For example, with wi=10,
                        ' wj=20 over stations 0 to 4 and a node at 1, this gives 10 + 10*1/4 =
                        ' 12.5.
                        PonIntermediate = RES_MyN.wi(i) + (RES_MyN.wj(i + 1) - RES_MyN.wi(i)) * (WaleNodes(j) - MyWaler.l(i)) / (MyWaler.l(i + 1) - MyWaler.l(i))
                        testFEsolve.elementlist(j - 1).inputDistributedLoad(MyWaler.l(i) - WaleNodes(j - 1), WaleNodes(j) - WaleNodes(j - 1), -RES_MyN.wi(i), -PonIntermediate)
                        ' When the split node is the last node, there is no following element. The
                        ' exception from that call is discarded, so only the first part of the
                        ' load is applied.
                        Try
                            testFEsolve.elementlist(j).inputDistributedLoad(0, MyWaler.l(i + 1) - WaleNodes(j), -PonIntermediate, -RES_MyN.wj(i + 1))
                        Catch ex As Exception
                        End Try

                        Exit For
                    End If
                Next j
            Next
            For i = 0 To MyWaler.l.GetUpperBound(0)
                'is added only point load 
                For j = 1 To WaleNodes.Count - 1
                    ' A point load at a node is given to the element on its left, except at
                    ' position 0, because the first matching element wins.
                    If MyWaler.l(i) >= WaleNodes(j - 1) And MyWaler.l(i) <= WaleNodes(j) Then
                        If RES_MyN.QL(i) <> 0 Then testFEsolve.elementlist(j - 1).inputPointLoad(MyWaler.l(i) - WaleNodes(j - 1), -RES_MyN.QL(i))
                        Exit For
                    End If
                Next j
            Next

            If testFEsolve.solve() Then
                ' ConvDX converts the solver's displacement units back to the result units.
                Dim scale As Single = P3.GeneralInfo.ConvDX
                For i = 0 To LoadsAtNodes.GetUpperBound(0)
                    For j = 1 To WaleNodes.Count - 1
                        If MyWaler.l(i) > WaleNodes(j - 1) And MyWaler.l(i) < WaleNodes(j) Then
                            Dim temp(,) As Single, tempJ(,) As Single
                            temp = testFEsolve.elementlist(j - 1).GetNQMi(MyWaler.l(i) - WaleNodes(j - 1))
                            RES_MyN.VI(i) = temp(2, 1)
                            tempJ = testFEsolve.elementlist(j - 1).GetNQM(MyWaler.l(i) - WaleNodes(j - 1))
                            RES_MyN.VJ(i) = tempJ(2, 1)
                            RES_MyN.MI(i) = temp(3, 1)
                            RES_MyN.MJ(i) = temp(3, 1)
                            RES_MyN.DYI(i) = testFEsolve.elementlist(j - 1).GetU(MyWaler.l(i) - WaleNodes(j - 1)) / scale
                            RES_MyN.DYJ(i) = RES_MyN.DYI(i)
                        Else
                            ' At an element's start node, the J side (right of the node) is
                            ' sampled just inside this element, 0.0001 from its start.
                            If MyWaler.l(i) = WaleNodes(j - 1) Then
                                Dim TempLeft(,) As Single
                                TempLeft = testFEsolve.elementlist(j - 1).GetNQM(0.0001)
                                RES_MyN.VJ(i) = TempLeft(2, 1)
                                RES_MyN.MJ(i) = TempLeft(3, 1)
                                RES_MyN.DYJ(i) = testFEsolve.elementlist(j - 1).GetU(0.0001) / scale
                            End If
                            If MyWaler.l(i) = WaleNodes(j) Then
                                Dim TempRight(,) As Single
                                TempRight = testFEsolve.elementlist(j - 1).GetNQM(0.9999 * (MyWaler.l(i) - WaleNodes(j - 1)))
                                RES_MyN.VI(i) = TempRight(2, 1)
                                RES_MyN.MI(i) = TempRight(3, 1)
                                RES_MyN.DYI(i) = testFEsolve.elementlist(j - 1).GetU(MyWaler.l(i) - WaleNodes(j - 1)) / scale
                            End If
                        End If
                    Next j

                Next i

                Dim Rea_temp(MyWaleFixitySets.Count - 1) As Double, NodeR As Single(,)
                NodeR = testFEsolve.ReturnReactions()

                If startindex < 0 Then
                    Rea_temp(ReactionIndex) = 0
                    ReactionIndex += 1
                End If
                ReactionIndex = 0
                ' With a free end, LastElementIndex is reset, so every fixity set reads a
                ' reaction. It stays 1 only when the start is free and the end is supported, which
                ' reads one fewer.
                If startindex < 0 And endindex < 0 Then LastElementIndex = 0
                If startindex >= 0 And endindex < 0 Then LastElementIndex = 0
                For i = 0 To MyWaleFixitySets.Count - 1 - LastElementIndex
                    ' The stride of 2 follows the interleaved midpoint nodes, which carry no
                    ' reaction.
                    Rea_temp(ReactionIndex) = NodeR(2 * i + 2, 1)
                    ReactionIndex += 1
                Next

                ' The reactions are first adjusted to horizontal and then distributed to the
                ' struts and anchors at each support for this stage.
                AdjustReactionsToHorizontal(Rea_temp, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)
                PassLoadToSupportsNew(MyN, MyWaleFixitySets, P3.Struts3D, Rea_temp, P3.Anchors3D, P3, AddToExistingLoads)

            Else
                ' solve() returning False is reported as an underdetermined system. No results or
                ' reactions are written.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", vbCritical)
            End If


        End Sub


    End Class


End Module
