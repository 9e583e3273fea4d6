' Solves one excavation stage's waler beam as a finite-element frame with supports and internal
' pin joints, then writes the element results back into MyWaler.RES(MyN) and passes the support
' reactions on. Joint positions and support positions are gathered, the supports are sorted and
' merged where they land on the same waler station, and a node list with midpoints is built for
' element and load assembly before FEManalysis.solve runs. Support records live in four parallel
' arrays (position, load type, right flag, assigned code), and every sort, resize and merge moves
' them together. Reactions are read back in support order, so the node list, the sorted supports
' and the reaction rows must stay aligned.
Imports DevExpress.XtraReports.UI
Imports DeepExCloud
Imports Clipper2Lib


Partial Module MOD_Wales3D


    Partial Class WaleSegment

#Region "FEM"

        ''' <summary>
        ''' Uses WalerSectionType, MC_L, MyWaler, StartWalerIndex, EndWalerIndex and WL_Index from
        ''' the enclosing segment. MyN selects both the stage's loads and the result slot that gets
        ''' overwritten. LoffsetNode0 and Iend2 are only read when OptConsiderWalerExt is True.
        ''' </summary>
        Private Sub FEM_SolutionWithPinJoints(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer, ByRef NN As List(Of NODE), ByRef NV As List(Of NODE_VAR), ByRef wp As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExt As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer, ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer)
            'Variáveis locais diversas
            Dim i As Integer, j As Integer, k As Integer
            Dim nt As Integer
            Dim zzi As Integer

            Dim X_Joint As New List(Of Double)
            If WalerSectionType = 1 Then
                X_Joint = HYDpinJointLocations()
            Else
                ' X_Joint is a copy of MC_L, so the hinge positions and offsets added below stay
                ' out of the waler's own joint list.
                X_Joint = New List(Of Double)(MC_L)
            End If


            Dim X_joint2 As New List(Of Double)
            ' When JointCapMout_ALL is 0, extra joint positions from HYDpinJointLocationsnl are
            ' merged into X_Joint. X_joint2 keeps its own copy so that elements starting there can
            ' be flagged and the analysis switched to isplastic later.
            If P3.HydraulicWalers(WL_Index).JointCapMout_ALL = 0 Then
                X_joint2 = HYDpinJointLocationsnl(X_Joint, NN, NV, wp, P3.WaleSegments, OptConsiderWalerExt)
                For zi = 0 To X_joint2.Count - 1
                    X_Joint.Add(X_joint2(zi))
                Next
                ' Sorting matters because the node builder below appends joints in list order, and
                ' LnA only stays ascending if X_Joint is ascending.
                X_Joint.Sort()
                X_joint2.Sort()
            End If

            'Variáveis acertadas para consideração do Extt
            If OptConsiderWalerExt = True Then
                ' Both joint lists go through ListAddVal with LoffsetNode0, the same value used
                ' below as the start-support position of an extended waler.
                ListAddVal(X_Joint, LoffsetNode0)
                ListAddVal(X_joint2, LoffsetNode0)
            End If


            Dim NL As Integer
            Dim Vdim1 As Integer
            Dim V_CodAssh() As Integer
            Dim V_iLeft() As Integer
            Dim V_iRight() As Integer
            Dim V_iLoadType() As Integer
            Dim V_Q As Double()
            Dim V_iAllowedSupports() As Integer
            Dim V_Auxq(,) As Double
            Dim V_AuxiLoadType(,) As Integer
            Dim V_AuxiRight(,) As Integer

            ' NL later holds the upper bound of the four parallel support arrays.
            NL = -1
            If OptRecordXML = True Then
                'Corre análise de peças alongadas para cada fase de escavação 
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If

            'Chega a array de entrada de suportes e vigas 
            If OptConsiderWalerExt = False Then
                ' Without extensions, a start support exists only when StartWalerIndex is
                ' non-negative. It is a single type-2 entry at position 0, the default value of
                ' V_Q(0).
                If StartWalerIndex >= 0 Then
                    ReDim V_Q(0)
                    ReDim V_iLoadType(0)
                    ReDim V_iRight(0)
                    ReDim V_CodAssh(0)

                    V_iLoadType(0) = 2
                Else
                    zzi = zzi
                End If
            Else
                ' With extensions and a distinct start extension segment, entry 0 is a type-3
                ' record carrying WalerExtStartIndex at position 0. If the start segment itself
                ' has extensions, a type-2 support at LoffsetNode0 becomes entry 1.
                If Not (WalerExtStartIndex = StartWalerIndex) And WalerExtStartIndex >= 0 Then
                    ReDim V_Q(0)
                    ReDim V_iLoadType(0)
                    ReDim V_iRight(0)
                    ReDim V_CodAssh(0)

                    V_iLoadType(0) = 3
                    V_CodAssh(0) = WalerExtStartIndex

                    If StartWalerIndex >= 0 Then
                        If P3.WaleSegments(StartWalerIndex).HasExtensions(P3.WaleSegments) = True Then
                            ReDim V_Q(1)
                            ReDim V_iLoadType(1)
                            ReDim V_iRight(1)
                            ReDim V_CodAssh(1)

                            V_Q(1) = LoffsetNode0
                            V_iLoadType(1) = 2
                        End If
                    End If
                Else
                    ReDim V_Q(0)
                    ReDim V_iLoadType(0)
                    ReDim V_iRight(0)
                    ReDim V_CodAssh(0)

                    V_iLoadType(0) = 2
                End If
            End If


            'Positions the struts/anchors arrays
            Dim Lmax = MyWaler.l(MyWaler.l.GetUpperBound(0))
            ' Strut and anchor positions for stage MyN are placed into the same four arrays here.
            ' The end supports below are appended after whatever this call leaves, and the sort
            ' afterwards restores position order.
            Call PositionAllAStrutAnchorWalerExtendedArrays(P3, MyN, V_Q, V_iLoadType, V_iRight, MyIndex, V_CodAssh, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExt, Lmax)

            If OptConsiderWalerExt = False Then
                If EndWalerIndex >= 0 Then
                    NL = V_Q.GetUpperBound(0) + 1

                    ReDim Preserve V_Q(NL)
                    ReDim Preserve V_iLoadType(NL)
                    ReDim Preserve V_iRight(NL)
                    ReDim Preserve V_CodAssh(NL)

                    V_Q(NL) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    V_iLoadType(NL) = 2
                Else
                    NL = V_Q.GetUpperBound(0)
                End If
            Else
                ' With a distinct end extension, a support at station Iend2 is added when the end
                ' segment has extensions. A type-2 support at the last waler station is appended
                ' in every branch of the extended case.
                If Not (WalerExtEndIndex = EndWalerIndex) And EndWalerIndex >= 0 Then
                    If P3.WaleSegments(EndWalerIndex).HasExtensions(P3.WaleSegments) = True Then
                        NL = V_Q.GetUpperBound(0) + 1

                        ReDim Preserve V_Q(NL)
                        ReDim Preserve V_iLoadType(NL)
                        ReDim Preserve V_iRight(NL)
                        ReDim Preserve V_CodAssh(NL)

                        V_Q(NL) = MyWaler.l(Iend2)
                        V_iLoadType(NL) = 2
                    End If
                    NL = V_Q.GetUpperBound(0) + 1

                    ReDim Preserve V_Q(NL)
                    ReDim Preserve V_iLoadType(NL)
                    ReDim Preserve V_iRight(NL)
                    ReDim Preserve V_CodAssh(NL)

                    V_Q(NL) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    V_iLoadType(NL) = 2
                Else
                    NL = V_Q.GetUpperBound(0) + 1

                    ReDim Preserve V_Q(NL)
                    ReDim Preserve V_iLoadType(NL)
                    ReDim Preserve V_iRight(NL)
                    ReDim Preserve V_CodAssh(NL)

                    V_Q(NL) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    V_iLoadType(NL) = 2
                End If
            End If

            'Ordena as cargas por ordem crescente 
            Dim V_aux(NL) As Integer
            ' Exchange sort on V_Q that carries the other three arrays along. Because it uses <=,
            ' equal positions are swapped too, so ties do not keep their insertion order. Example:
            ' V_Q = [0, 6, 3, 10] becomes [0, 3, 6, 10].
            For j = 0 To V_Q.GetUpperBound(0) - 1
                For k = j + 1 To V_Q.GetUpperBound(0)
                    If V_Q(k) <= V_Q(j) Then
                        SwapValues(V_Q(k), V_Q(j))
                        SwapValues(V_iLoadType(k), V_iLoadType(j))
                        SwapValues(V_iRight(k), V_iRight(j))   '2019-03-11
                        SwapValues(V_CodAssh(k), V_CodAssh(j))
                    End If
                Next
            Next j

            For zzi = 0 To NL
                ' Each support position is mapped to a waler station index, so supports closer
                ' together than the station spacing can share one index.
                V_aux(zzi) = Find_iAtX(V_Q(zzi))
            Next
            zzi = NL
            V_aux(zzi) = Find_iAtX(V_Q(zzi))

            Dim V_aux2(NL) As Integer
            For zzi = 0 To NL
                V_aux2(zzi) = V_aux(zzi)
            Next
2:
            ' Removes repeated station indices from the copy. Since V_Q is sorted, repeats are
            ' neighbours; each removal shifts the tail left, shrinks the array by one and restarts
            ' the scan through label 2. Example: [0, 4, 4, 9] becomes [0, 4, 9].
            Dim NNaux As Integer = V_aux2.GetUpperBound(0)
            For j = 0 To NNaux - 1
                For k = j + 1 To NNaux
                    If V_aux2(j) = V_aux2(k) Then
                        For i = k To NNaux - 1
                            V_aux2(i) = V_aux2(i + 1)
                        Next
                        ReDim Preserve V_aux2(NNaux - 1)
                        GoTo 2
                    End If
                Next
            Next j

            Vdim1 = V_aux2.GetUpperBound(0)
            ' V_iAllowedSupports(j) starts at -1 and gains one per support found at station j. A
            ' lone support therefore gives 0, and two supports at one station give 1. When no
            ' station is shared, the values stay -1 and the grouping tables are never allocated.
            ReDim V_iAllowedSupports(Vdim1)
            For zzi = 0 To Vdim1
                V_iAllowedSupports(zzi) = -1
            Next

            'Ajusta as cargas 
            If Vdim1 < NL Then
                For j = 0 To Vdim1
                    For k = 0 To NL
                        If V_aux2(j) = V_aux(k) Then
                            V_iAllowedSupports(j) += 1
                        End If
                    Next
                Next
                Dim mxim As Integer
                Dim W_mxim As Integer

                mxim = 0
                For j = 0 To Vdim1
                    If V_iAllowedSupports(j) > mxim Then mxim = V_iAllowedSupports(j)
                Next

                ' These tables are sized (distinct stations, most extras). For each station they
                ' keep every merged support's code, load type and right flag in sorted order.
                ' Column 0 holds the first support, which also becomes the station's entry in the
                ' collapsed arrays.
                ReDim V_Auxq(Vdim1, mxim)
                ReDim V_AuxiLoadType(Vdim1, mxim)
                ReDim V_AuxiRight(Vdim1, mxim)    '2019-03-11

                For j = 0 To Vdim1
                    W_mxim = 0
                    For k = 0 To NL
                        If V_aux2(j) = V_aux(k) Then
                            V_Auxq(j, W_mxim) = V_CodAssh(k)
                            V_AuxiLoadType(j, W_mxim) = V_iLoadType(k)
                            V_AuxiRight(j, W_mxim) = V_iRight(k)     '2019-03-11

                            W_mxim += 1
                        End If
                    Next
                Next

                ' Collapses the code, load type, right flag and station arrays to one entry per
                ' distinct station. V_Q itself keeps its full length.
                ReDim V_aux(Vdim1)
                ReDim V_CodAssh(Vdim1)
                ReDim V_iLoadType(Vdim1)
                ReDim V_iRight(Vdim1)         '2019-03-11
                For j = 0 To Vdim1
                    V_aux(j) = V_aux2(j)
                    V_CodAssh(j) = CInt(V_Auxq(j, 0))
                    V_iLoadType(j) = V_AuxiLoadType(j, 0)
                    V_iRight(j) = V_AuxiRight(j, 0)    '2019-03-11
                Next
                NL = Vdim1
            End If

            'Faz aqui a resolução do problema genado por elementos finitos
            Dim Cdim As Integer = MyWaler.x.GetUpperBound(0)
            Dim VI(), VJ(), Wi(), Wj(), MI(), MJ(), x(), up(), sp(), TEMP() As Double
            ReDim VI(Cdim)
            ReDim VJ(Cdim)
            ReDim Wi(Cdim)
            ReDim Wj(Cdim)
            ReDim MI(Cdim)
            ReDim MJ(Cdim)
            ReDim x(Cdim)
            ReDim up(Cdim)
            ReDim sp(Cdim)
            ReDim TEMP(Cdim)
            For zzi = 0 To Cdim
                Wi(zzi) = MyWaler.RES(MyN).wi(zzi)
                Wj(zzi) = MyWaler.RES(MyN).wj(zzi)
            Next
            'Codigo existente para a solução da viga assumindo reações de apoio em x
            Dim NNr As Integer = NL

            ' LnA lists beam nodes in order: support positions (ionA True) and joints lying
            ' strictly between two consecutive supports (ionA False, ibeamA True). Position 0 is
            ' always the first supported node and stands for V_Q(0).
            Dim LnA As New List(Of Double)
            Dim ionA As New List(Of Boolean)
            Dim ibeamA As New List(Of Boolean)
            LnA.Add(0)
            ionA.Add(True)
            ibeamA.Add(False)

            For ifa = 1 To V_Q.Length - 1
                Dim bloadpoint As Boolean = False
                For i = 1 To X_Joint.Count
                    If X_Joint(i - 1) < V_Q(ifa) And X_Joint(i - 1) > V_Q(ifa - 1) Then
                        LnA.Add(X_Joint(i - 1))
                        ionA.Add(False)
                        ibeamA.Add(True)
                    ElseIf X_Joint(i - 1) = V_Q(ifa) Then
                        bloadpoint = True
                    End If
                Next
                ' A joint that coincides exactly with a support adds no node. It only sets ibeamA
                ' on that support node.
                If bloadpoint = True Then
                    LnA.Add(V_Q(ifa))
                    ionA.Add(True)
                    ibeamA.Add(True)
                Else
                    LnA.Add(V_Q(ifa))
                    ionA.Add(True)
                    ibeamA.Add(False)
                End If
            Next

            Dim n2 As Integer
            Dim LnB As New List(Of Double)
            Dim ionB As New List(Of Boolean)
            Dim ibeamB As New List(Of Boolean)
            ' Inserts a free midpoint between each pair of consecutive LnA nodes. Example: LnA =
            ' [0, 2.5, 5] gives LnB = [0, 1.25, 2.5, 3.75, 5]. Element n2 joins nodes n2 and n2 +
            ' 1, so elementlist(n2 - 1) spans LnB(n2 - 1) to LnB(n2).
            For n2 = 1 To LnA.Count - 1
                LnB.Add(LnA(n2 - 1))
                ionB.Add(ionA(n2 - 1))
                ibeamB.Add(ibeamA(n2 - 1))
                LnB.Add((LnA(n2 - 1) + LnA(n2)) / 2)
                ionB.Add(False)
                ibeamB.Add(False)
            Next
            LnB.Add(LnA(LnA.Count - 1))
            ionB.Add(ionA(LnA.Count - 1))
            ibeamB.Add(ibeamA(LnA.Count - 1))

            Dim FEManalysis1 As New FEManalysis
            ' Any joint taken from HYDpinJointLocationsnl switches the whole analysis to
            ' isplastic.
            If X_joint2.Count > 0 Then FEManalysis1.isplastic = True
            For n2 = 1 To LnB.Count
                FEManalysis1.AddNewNode(LnB(n2 - 1), 0, n2)
                ' Node numbers are 1-based. Supported nodes fix the first two flags and leave the
                ' third False, matching the pin reactions stated in the report text.
                If ionB(n2 - 1) = True Then FEManalysis1.FixNode(n2, True, True, False)
            Next

            For n2 = 1 To LnB.Count - 1
                'Ao apresentar pin joint of internal zone we proposed the condition MJT = 1
                If ibeamB(n2 - 1) = True Then
                    Dim iMJoint2 As Boolean = True
                    For jk = 0 To X_joint2.Count - 1
                        ' Positions are rounded to 7 decimals so that tiny floating-point
                        ' differences between the two lists still count as a match.
                        If System.Math.Round(LnB(n2 - 1), 7) = System.Math.Round(X_joint2(jk), 7) Then iMJoint2 = False
                    Next

                    If iMJoint2 = True Then
                        ' Only an element leaving a joint-flagged node gets the first boolean
                        ' True. Midpoint nodes are never flagged. The last boolean is True only
                        ' when that node is one of the X_joint2 positions.
                        FEManalysis1.AddNewElements(n2, n2, n2 + 1, 1, Return_E(P3), Return_I(P3), True, False, False)
                    Else
                        FEManalysis1.AddNewElements(n2, n2, n2 + 1, 1, Return_E(P3), Return_I(P3), True, False, True)
                    End If
                Else
                    FEManalysis1.AddNewElements(n2, n2, n2 + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
                End If
            Next

            'Insert distributed loads exactly as the stress loads on the surface perimeter 
            For zi = 0 To MyWaler.l.GetUpperBound(0) - 1
                ' Each station segment l(zi)..l(zi+1) is applied as a linear load in the local
                ' coordinates of the element holding it, with the stored intensities negated. A
                ' segment crossing the element end LnB(n2) is split there. Example: with l = 1 to
                ' 3, wi = 10, wj = 20 and LnB(n2) = 2, wx = 10 + 10 * (2 - 1) / (3 - 1) = 15. That
                ' gives 10-to-15 on one element and 15-to-20 on the next.
                For n2 = 1 To LnB.Count - 1
                    If MyWaler.l(zi) >= LnB(n2 - 1) And MyWaler.l(zi + 1) <= LnB(n2) Then
                        FEManalysis1.elementlist(n2 - 1).inputDistributedLoad(MyWaler.l(zi) - LnB(n2 - 1), MyWaler.l(zi + 1) - LnB(n2 - 1), -MyWaler.RES(MyN).wi(zi), -MyWaler.RES(MyN).wj(zi + 1))
                        Exit For
                    ElseIf MyWaler.l(zi) >= LnB(n2 - 1) And MyWaler.l(zi) * 1.0001 < LnB(n2) And MyWaler.l(zi + 1) > LnB(n2) Then
                        Dim wx As Double = MyWaler.RES(MyN).wi(zi) + (MyWaler.RES(MyN).wj(zi + 1) - MyWaler.RES(MyN).wi(zi)) * (LnB(n2) - MyWaler.l(zi)) / (MyWaler.l(zi + 1) - MyWaler.l(zi))
                        FEManalysis1.elementlist(n2 - 1).inputDistributedLoad(MyWaler.l(zi) - LnB(n2 - 1), LnB(n2) - LnB(n2 - 1), -MyWaler.RES(MyN).wi(zi), -wx)
                        FEManalysis1.elementlist(n2).inputDistributedLoad(0.0001, MyWaler.l(zi + 1) - LnB(n2), -wx, -MyWaler.RES(MyN).wj(zi + 1))
                        Exit For
                    End If
                Next n2
            Next

            'Insert Point Loads
            For zi = 0 To MyWaler.l.GetUpperBound(0)
                ' The test is inclusive at both ends and elements are scanned in order. A point
                ' load exactly on a node therefore goes to the earlier element, applied at its
                ' end. Zero loads are skipped.
                For n2 = 1 To LnB.Count - 1
                    If MyWaler.l(zi) >= LnB(n2 - 1) And MyWaler.l(zi) <= LnB(n2) Then
                        If MyWaler.RES(MyN).QL(zi) = 0.0 Then Exit For
                        FEManalysis1.elementlist(n2 - 1).inputPointLoad(MyWaler.l(zi) - LnB(n2 - 1), -MyWaler.RES(MyN).QL(zi))
                        Exit For
                    End If
                Next n2
            Next

            If FEManalysis1.solve() Then
                Dim vi_i As Single = P3.GeneralInfo.ConvDX
                For nt = 0 To x.GetUpperBound(0)
                    For n2 = 1 To LnB.Count - 1
                        If MyWaler.l(nt) > LnB(n2 - 1) And MyWaler.l(nt) < LnB(n2) Then
                            Dim dummy2 As Single(,) = FEManalysis1.elementlist(n2 - 1).GetNQMi(MyWaler.l(nt) - LnB(n2 - 1))
                            MyWaler.RES(MyN).VI(nt) = dummy2(2, 1)
                            Dim dummy3 As Single(,) = FEManalysis1.elementlist(n2 - 1).GetNQM(MyWaler.l(nt) - LnB(n2 - 1))
                            MyWaler.RES(MyN).VJ(nt) = dummy3(2, 1)
                            MyWaler.RES(MyN).MI(nt) = dummy2(3, 1)
                            MyWaler.RES(MyN).MJ(nt) = dummy2(3, 1)
                            MyWaler.RES(MyN).DYI(nt) = (FEManalysis1.elementlist(n2 - 1).GetU(MyWaler.l(nt) - LnB(n2 - 1)) / vi_i)
                            MyWaler.RES(MyN).DYJ(nt) = MyWaler.RES(MyN).DYI(nt)
                        Else
                            If MyWaler.l(nt) = LnB(n2 - 1) Then
                                Dim dummy2 As Single(,) = FEManalysis1.elementlist(n2 - 1).GetNQM(0.0001)
                                MyWaler.RES(MyN).VJ(nt) = dummy2(2, 1)
                                MyWaler.RES(MyN).MJ(nt) = dummy2(3, 1)
                                MyWaler.RES(MyN).DYJ(nt) = (FEManalysis1.elementlist(n2 - 1).GetU(0.0001) / vi_i)
                            End If
                            If MyWaler.l(nt) = LnB(n2) Then
                                Dim dummy2 As Single(,) = FEManalysis1.elementlist(n2 - 1).GetNQM(0.999 * (MyWaler.l(nt) - LnB(n2 - 1)))
                                MyWaler.RES(MyN).VI(nt) = dummy2(2, 1)
                                MyWaler.RES(MyN).MI(nt) = dummy2(3, 1)
                                MyWaler.RES(MyN).DYI(nt) = (FEManalysis1.elementlist(n2 - 1).GetU(MyWaler.l(nt) - LnB(n2 - 1)) / vi_i)
                            End If
                        End If
                    Next
                Next
                ' R0 holds one value per collapsed support index 0..NNr, read from row 2 * nt + 2
                ' of ReturnReactions (rows 2, 4, 6, and so on) in support order.
                Dim R0(0 To NNr) As Double
                Dim R_ele As Single(,) = FEManalysis1.ReturnReactions()
                For nt = 0 To NNr
                    R0(nt) = R_ele(2 * nt + 2, 1)
                Next
                AdjustReactionsToHorizontal(R0, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)
                ' The grouping tables travel with the collapsed arrays, so supports merged at one
                ' station stay reachable. V_iAllowedSupports values of -1 mean no station was
                ' shared.
                PassLoadToSupports(MyN, V_CodAssh, V_iLoadType, V_iRight, V_iAllowedSupports, V_Auxq, V_AuxiLoadType, V_AuxiRight, P3.Struts3D, R0, P3.Anchors3D, P3, False)
            Else
                ' On failure, MyWaler.RES(MyN) is left as it was and no reactions are passed to
                ' supports.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical)
            End If

        End Sub
#End Region

    End Class

End Module
