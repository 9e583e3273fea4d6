' Analyses one stage's wale beam as a plane frame that is pinned at each horizontal support and
' may be hinged at intermediate joints. It loads the frame with distributed and point loads taken
' from the stage's stored waler results, then writes shears, moments and displacements back into
' those results. Node positions come from support locations and joint locations, with a midpoint
' node inserted between each pair. After solving, one reaction per support segment is read,
' adjusted with the design, perimeter and wale section data, and passed on to the struts and
' anchors.
Partial Module MOD_Wales3D


    Partial Class WaleSegment

#Region "Wales"

        ''' <summary>
        ''' Works for stage MyN and reads and writes MyWaler.RES(MyN). If the solver reports failure
        ''' it shows a message and returns before any result or support load is written.
        ''' </summary>
        Private Sub FEM_SolutionWithPinJointsNewTest(MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer,
                                                     ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR),
                                                     ByRef wp As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, OptConsiderWalerExt As Boolean,
                                                     ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer, ByRef LoffsetNode0 As Double,
                                                     Istart1 As Integer, Iend2 As Integer)

            Dim MyWaleSupportSegments2 As List(Of WalerFixityHelper) = New List(Of WalerFixityHelper)
            Dim nPinJoint As Integer
            Dim ls As List(Of Double) = New List(Of Double) 'list of all pin joint locations
            ' Section type 1 takes joint locations from HYDpinJointLocations. Any other type
            ' starts from a copy of MC_L, so the later additions and sorts do not change MC_L
            ' itself.
            If WalerSectionType = 1 Then
                ls = HYDpinJointLocations()
            Else
                ls = New List(Of Double)(MC_L)
            End If

            Dim ls_add As List(Of Double) = New List(Of Double)

            Dim lswaler As List(Of Double)

            'Modified for horizontal strut
            If P3.HydraulicWalers(WL_Index).JointCapMout_ALL = 0 Then
                ' Extra locations are kept separately in ls_add as well as merged into ls.
                ' Elements that start at one of these locations get a different last flag, and a
                ' non-empty ls_add turns on isplastic.
                ls_add = HYDpinJointLocationsnl(ls, NN, NV, wp, P3.WaleSegments, OptConsiderWalerExt)
                Dim i As Integer
                For i = 0 To ls_add.Count - 1
                    ls.Add(ls_add(i))
                Next
                ls.Sort()
                ls_add.Sort()
            End If

            ' ls and ls_add both get LoffsetNode0 through ListAddVal, so they stay comparable when
            ' joint positions are later matched by rounding.
            If OptConsiderWalerExt = True Then
                ListAddVal(ls, LoffsetNode0)
                ListAddVal(ls_add, LoffsetNode0)
            End If

            '---------------

            Dim i1 As Integer
            Dim i3 As Integer = -1
            Dim lsfull As List(Of Double) 'List with Waler beam fixity locations and displacement nodes
            Dim FoundL0 As Boolean
            Dim OptLSfullComplex As Boolean
            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If


            ' Each returned entry gives a support position in LS3. The number of entries fixes how
            ' many supported nodes the frame has and how many reactions are read after solving.
            MyWaleSupportSegments2 = SetWalerBeamFixitySets(MyN, MyIndex, P3, OptConsiderWalerExt, WalerExtStartIndex, WalerExtEndIndex, LoffsetNode0, Istart1, Iend2)


            Dim nX As Integer = MyWaler.x.GetUpperBound(0)

            Dim MyWaler_Pi(nX) As Double
            Dim MyWaler_Pj(nX) As Double

            Dim MyWaler_wi(nX) As Double
            Dim MyWaler_wj(nX) As Double

            Dim MyWaler_wi1(nX) As Double
            Dim MyWaler_wj1(nX) As Double

            Dim MyWaler_Pi1(nX) As Double
            Dim MyWaler_Pj1(nX) As Double

            Dim Pi_op As Double
            Dim Pj_op As Double

            Dim MyWaler_wi2(nX) As Double
            Dim MyWaler_wj2(nX) As Double


            Dim III As Integer

            For III = 0 To nX

                MyWaler_wi(III) = MyWaler.RES(MyN).wi(III)
                MyWaler_wj(III) = MyWaler.RES(MyN).wj(III)

            Next


            ' Horizontal struts at support

            'Add horizontal segments to the list

            lswaler = New List(Of Double)
            lsfull = New List(Of Double)

            Dim OptLSfull2 As List(Of Boolean) = New List(Of Boolean)
            Dim OptLSfull3 As List(Of Boolean) = New List(Of Boolean)
            Dim OptLSfull As List(Of Boolean) = New List(Of Boolean)
            Dim OptLSfull3_MC_WL As List(Of Boolean) = New List(Of Boolean)

            Dim iFEM As Integer
            Dim jFEM As Integer

            ' Position 0 is always the first node, and it is always fixed and never hinged.
            ' Segment 0's LS3 is not added itself, so reaction 0 belongs to this node.
            lswaler.Add(0)

            OptLSfull2.Add(True)
            OptLSfull3.Add(False)

            ' Each pass adds the joints lying strictly between the previous and the current
            ' support, flagged free and hinged, and then the current support, flagged fixed. A
            ' joint exactly at a support is not added twice. It only marks that support node as
            ' hinged. Example: supports at 0, 4 and 10 with joints at 2 and 10 give lswaler 0, 2,
            ' 4, 10 with hinge flags F, T, F, T.
            For III = 1 To MyWaleSupportSegments2.Count - 1
                OptLSfullComplex = False
                nPinJoint = ls.Count
                For i1 = 1 To nPinJoint
                    If ls(i1 - 1) < MyWaleSupportSegments2(III).LS3 And ls(i1 - 1) > MyWaleSupportSegments2(III - 1).LS3 Then
                        lswaler.Add(ls(i1 - 1))
                        OptLSfull2.Add(False)
                        OptLSfull3.Add(True)
                    ElseIf ls(i1 - 1) = MyWaleSupportSegments2(III).LS3 Then
                        OptLSfullComplex = True
                    End If
                Next
                If OptLSfullComplex = True Then
                    lswaler.Add(MyWaleSupportSegments2(III).LS3)
                    OptLSfull2.Add(True)
                    OptLSfull3.Add(True)
                Else
                    lswaler.Add(MyWaleSupportSegments2(III).LS3)
                    OptLSfull2.Add(True)
                    OptLSfull3.Add(False)

                End If
            Next

            ' Inserts a free, unhinged midpoint node between each pair of neighbours. For example,
            ' lswaler 0, 2, 5 becomes lsfull 0, 1, 2, 3.5, 5, which doubles the element count.
            For iFEM = 1 To lswaler.Count - 1
                lsfull.Add(lswaler(iFEM - 1))
                OptLSfull.Add(OptLSfull2(iFEM - 1))
                OptLSfull3_MC_WL.Add(OptLSfull3(iFEM - 1))
                lsfull.Add((lswaler(iFEM - 1) + lswaler(iFEM)) / 2)
                OptLSfull.Add(False)
                OptLSfull3_MC_WL.Add(False)
            Next

            ' The interleaving loop stops before the last lswaler entry, so it is appended here
            ' with its own flags.
            lsfull.Add(lswaler(lswaler.Count - 1))
            OptLSfull.Add(OptLSfull2(lswaler.Count - 1))
            OptLSfull3_MC_WL.Add(OptLSfull3(lswaler.Count - 1))

            Dim myCN As FEManalysis
            myCN = New FEManalysis
            If ls_add.Count > 0 Then myCN.isplastic = True

            'Add waler nodes
            For iFEM = 1 To lsfull.Count
                ' Node IDs are 1-based, matching the lsfull index plus one, and element iFEM joins
                ' nodes iFEM and iFEM+1.
                myCN.AddNewNode(lsfull(iFEM - 1), 0, iFEM)
                If OptLSfull(iFEM - 1) = True Then
                    myCN.FixNode(iFEM, True, True, False)
                End If
            Next
            'Add waler elements
            Dim iSTART As Integer

            For iFEM = 1 To lsfull.Count - 1

                ' The hinge flag of an element's start node decides its hinge argument. The
                ' position is then compared with ls_add to 7 decimals, so that floating error
                ' after sorting and offsetting does not cause a mismatch.
                If OptLSfull3_MC_WL(iFEM - 1) = True Then
                    Dim OptUseHinge As Boolean = True
                    Dim iX As Integer
                    For iX = 0 To ls_add.Count - 1
                        If Math.Round(lsfull(iFEM - 1), 7) = Math.Round(ls_add(iX), 7) Then
                            OptUseHinge = False
                        End If
                    Next
                    If OptUseHinge = True Then
                        myCN.AddNewElements(iFEM, iFEM, iFEM + 1, 1, Return_E(P3), Return_I(P3), True, False, False)
                    Else
                        myCN.AddNewElements(iFEM, iFEM, iFEM + 1, 1, Return_E(P3), Return_I(P3), True, False, True)
                    End If
                Else
                    myCN.AddNewElements(iFEM, iFEM, iFEM + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
                End If
            Next

            'Add element loading
            'first add the distributed loads
            'then add the point loads
            Dim jjFEM As Integer

            ' Each waler interval l(i) to l(i+1) carries a linear load from wi(i) to wj(i+1). It
            ' is placed on the first element that contains it, using element-local offsets and
            ' negated intensities.
            For iFEM = 0 To MyWaler.l.GetUpperBound(0) - 1

                For jjFEM = 1 To lsfull.Count - 1
                    If MyWaler.l(iFEM) >= lsfull(jjFEM - 1) And MyWaler.l(iFEM + 1) <= lsfull(jjFEM) Then
                        myCN.elementlist(jjFEM - 1).inputDistributedLoad(MyWaler.l(iFEM) - lsfull(jjFEM - 1), MyWaler.l(iFEM + 1) - lsfull(jjFEM - 1), -MyWaler.RES(MyN).wi(iFEM), -MyWaler.RES(MyN).wj(iFEM + 1))
                        Exit For
                    ElseIf MyWaler.l(iFEM) >= lsfull(jjFEM - 1) And MyWaler.l(iFEM) * 1.0001 < lsfull(jjFEM) And MyWaler.l(iFEM + 1) > lsfull(jjFEM) Then
                        ' The load is interpolated linearly at the element end. Example: wi 10, wj
                        ' 20, interval 0 to 4, element end at 1 gives 10 + 10 × 1/4 = 12.5.
                        Dim wi_op As Double = MyWaler.RES(MyN).wi(iFEM) + (MyWaler.RES(MyN).wj(iFEM + 1) - MyWaler.RES(MyN).wi(iFEM)) * (lsfull(jjFEM) - MyWaler.l(iFEM)) / (MyWaler.l(iFEM + 1) - MyWaler.l(iFEM))
                        myCN.elementlist(jjFEM - 1).inputDistributedLoad(MyWaler.l(iFEM) - lsfull(jjFEM - 1), lsfull(jjFEM) - lsfull(jjFEM - 1), -MyWaler.RES(MyN).wi(iFEM), -wi_op)
                        ' The remainder goes on the next element, starting 0.0001 in from its
                        ' start node. The split covers only two elements.
                        myCN.elementlist(jjFEM).inputDistributedLoad(0.0001, MyWaler.l(iFEM + 1) - lsfull(jjFEM), -wi_op, -MyWaler.RES(MyN).wj(iFEM + 1))
                        Exit For
                    End If
                Next

            Next

            ' A station on a shared node matches the earlier element first, so its point load sits
            ' at that element's end. A zero QL adds nothing.
            For iFEM = 0 To MyWaler.l.GetUpperBound(0)

                For jjFEM = 1 To lsfull.Count - 1
                    If MyWaler.l(iFEM) >= lsfull(jjFEM - 1) And MyWaler.l(iFEM) <= lsfull(jjFEM) Then
                        If MyWaler.RES(MyN).QL(iFEM) <> 0 Then
                            myCN.elementlist(jjFEM - 1).inputPointLoad(MyWaler.l(iFEM) - lsfull(jjFEM - 1), -MyWaler.RES(MyN).QL(iFEM))
                        End If
                        Exit For
                    End If
                Next

            Next

            Dim myFEM_results As Single(,)
            Dim microadj As Single

            Dim wall_displacement_approximation As Single

            Dim myfinalresult2 As String
            Dim myfinalresult3 As String

            Dim myfinalresult4 As String


            Dim myr() As Double
            Dim Qtotal As Double
            Dim ST_L As Double
            Dim myF() As Double
            Dim jFEM_indeterminate_frame_check As Integer

            Dim jFEM_notconverged_check As Integer


            If Not CBool(myCN.solve()) Then
                MsgBox("Frame analysis not converged: the system is statically indeterminate.", MsgBoxStyle.Critical)
                Exit Sub
            End If

            ' Element displacements are divided by ConvDX before they are stored in DYI and DYJ.
            microadj = P3.GeneralInfo.ConvDX

            'Step 5. Return Nodal Results


            Dim Mj, Qi, Qj As Double
            Dim MyResults_BeforeLoadingAfterSolve_Qi_Mi As Single(,)
            Dim MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final As Single(,)


            ' Row 2 of the returned matrix is stored as shear and row 3 as moment. Strictly inside
            ' an element, VI comes from GetNQMi and VJ from GetNQM, while MI, MJ, DYI and DYJ each
            ' take a single value.
            For jFEM = 0 To MyWaler_Pi1.GetUpperBound(0)

                For iFEM = 1 To lsfull.Count - 1
                    If MyWaler.l(jFEM) > lsfull(iFEM - 1) And MyWaler.l(jFEM) < lsfull(iFEM) Then
                        MyResults_BeforeLoadingAfterSolve_Qi_Mi = myCN.elementlist(iFEM - 1).GetNQMi(MyWaler.l(jFEM) - lsfull(iFEM - 1))

                        MyWaler.RES(MyN).VI(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi(2, 1)

                        MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final = myCN.elementlist(iFEM - 1).GetNQM(MyWaler.l(jFEM) - lsfull(iFEM - 1))
                        MyWaler.RES(MyN).VJ(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final(2, 1)

                        MyWaler.RES(MyN).MI(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi(3, 1)
                        MyWaler.RES(MyN).MJ(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi(3, 1)

                        MyWaler.RES(MyN).DYI(jFEM) = myCN.elementlist(iFEM - 1).GetU(MyWaler.l(jFEM) - lsfull(iFEM - 1)) / microadj
                        MyWaler.RES(MyN).DYJ(jFEM) = MyWaler.RES(MyN).DYI(jFEM)

                    Else
                        ' A station at an element's start takes its J-side values 0.0001 into the
                        ' element to the right.
                        If MyWaler.l(jFEM) = lsfull(iFEM - 1) Then
                            MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final = myCN.elementlist(iFEM - 1).GetNQM(0.0001)
                            MyWaler.RES(MyN).VJ(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final(2, 1)
                            MyWaler.RES(MyN).MJ(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final(3, 1)
                            MyWaler.RES(MyN).DYJ(jFEM) = myCN.elementlist(iFEM - 1).GetU(0.0001) / microadj

                        End If
                        If MyWaler.l(jFEM) = lsfull(iFEM) Then
                            MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final = myCN.elementlist(iFEM - 1).GetNQM(0.999 * (MyWaler.l(jFEM) - lsfull(iFEM - 1)))
                            MyWaler.RES(MyN).VI(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final(2, 1)
                            MyWaler.RES(MyN).MI(jFEM) = MyResults_BeforeLoadingAfterSolve_Qi_Mi_Final(3, 1)
                            MyWaler.RES(MyN).DYI(jFEM) = myCN.elementlist(iFEM - 1).GetU(MyWaler.l(jFEM) - lsfull(iFEM - 1)) / microadj
                        End If
                    End If
                Next

            Next

            Dim MyWaler_PI_J As Double()

            ReDim MyWaler_PI_J(MyWaleSupportSegments2.Count - 1)

            myFEM_results = myCN.ReturnReactions()

            For iFEM = 0 To MyWaleSupportSegments2.Count - 1
                ' Row 2×(k+1) of column 1 is read for support k, giving rows 2, 4, 6 and so on.
                ' The count matches the fixed nodes: node 0 plus one per later segment.
                MyWaler_PI_J(iFEM) = myFEM_results(2 * (iFEM + 1), 1)
            Next

            ' Reactions are changed in place before they are handed on, so PassLoadToSupportsNew
            ' receives the adjusted values.
            AdjustReactionsToHorizontal(MyWaler_PI_J, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)

            'Return load to support
            PassLoadToSupportsNew(MyN, MyWaleSupportSegments2, P3.Struts3D, MyWaler_PI_J, P3.Anchors3D, P3, False)

        End Sub

#End Region

    End Class

End Module
