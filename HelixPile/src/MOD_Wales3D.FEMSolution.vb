' Solves the wale beam of one WaleSegment for stage MyN as a continuous beam on pinned supports,
' and writes shear, moment and displacement back into MyWaler.RES(MyN). Support distances come
' from the segment ends, optional extension points and PositionAllAStrutAnchorWalerExtendedArrays.
' They are sorted and merged where several fall on the same waler element via Find_iAtX. Each span
' is split at its midpoint, optional corner pins are inserted, and the node list drives a
' FEManalysis model loaded with the waler's distributed and point loads. After solving, per-node
' results are sampled on either side of each node, and reactions go through
' AdjustReactionsToHorizontal before PassLoadToSupports hands them to struts and anchors.
Imports HelixPile.MOD_2D_Section_Verification
Imports DeepEx
Imports DeepEx.AbstractFEManalysis

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' MyN selects the stage in MyWaler.RES. LoffsetNode0 is the distance of a second start
        ''' support and Iend2 the waler node index of an extra end support; both are read only when
        ''' OptConsiderWalerExt is set.
        ''' </summary>
        Private Sub FEM_Solution(MyN As Integer, ByRef OptRecordXML As Boolean,
                                 ByRef MyXML As MyXML_Result, ByRef MyIndex As Int32,
                                 ByRef p3 As Project3D_Deep,
                                 ByRef OptConsiderWalerExt As Boolean,
                                 ByRef WalerExtStartIndex As Int32, ByRef WalerExtEndIndex As Int32,
                                 ByRef LoffsetNode0 As Double, Istart1 As Integer, Iend2 As Integer)

            'loads are taken care of being applied to an arrayed set of waler indexes

            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If

            ' Lmax_ ends up as the upper bound of the support arrays; it stays -1 only until the
            ' end-support block below sets it.
            Dim Lmax_ As Integer = -1
            ' The four parallel arrays describe one support each: distance along the wale, type
            ' code, waler index and start index. Every resize and swap below touches all four, so
            ' an entry keeps its fields together.
            Dim Varstart_NaAnchAstrut() As Int32
            Dim vardist_NaAnchAstrut() As Double
            Dim vartipo_NaAnchAstrut() As Int32
            Dim varstart_walerIndex() As Int32

            ' Without extensions the wale start gets one type-2 support at distance 0, the default
            ' of a freshly sized Double array, when a start segment exists.
            If OptConsiderWalerExt = False Then
                If Me.StartWalerIndex >= 0 Then
                    ReDim vardist_NaAnchAstrut(0)
                    ReDim vartipo_NaAnchAstrut(0)
                    ReDim varstart_walerIndex(0)
                    ReDim Varstart_NaAnchAstrut(0)
                    vartipo_NaAnchAstrut(0) = 2
                End If
            Else
                ' When the start joins an extension segment, entry 0 is a type-3 support at
                ' distance 0 carrying WalerExtStartIndex. A further type-2 support at LoffsetNode0
                ' is added if the neighbouring start segment itself has extensions.
                If WalerExtStartIndex <> StartWalerIndex And WalerExtStartIndex >= 0 Then
                    ReDim vardist_NaAnchAstrut(0)
                    ReDim vartipo_NaAnchAstrut(0)
                    ReDim varstart_walerIndex(0)
                    ReDim Varstart_NaAnchAstrut(0)
                    vartipo_NaAnchAstrut(0) = 3
                    Varstart_NaAnchAstrut(0) = WalerExtStartIndex
                    If StartWalerIndex >= 0 Then
                        If p3.WaleSegments(StartWalerIndex).HasExtensions(p3.WaleSegments) Then
                            ReDim Preserve vardist_NaAnchAstrut(1)
                            ReDim Preserve vartipo_NaAnchAstrut(1)
                            ReDim Preserve varstart_walerIndex(1)
                            ReDim Preserve Varstart_NaAnchAstrut(1)
                            vardist_NaAnchAstrut(1) = LoffsetNode0
                            vartipo_NaAnchAstrut(1) = 2
                        End If
                    End If
                Else
                    ReDim vardist_NaAnchAstrut(0)
                    ReDim vartipo_NaAnchAstrut(0)
                    ReDim varstart_walerIndex(0)
                    ReDim Varstart_NaAnchAstrut(0)
                    vartipo_NaAnchAstrut(0) = 2
                End If
            End If

            ' Len is the wale length, taken from the last cumulative abscissa in MyWaler.l, and is
            ' handed to the call that positions strut and anchor supports into the same arrays.
            Dim Len As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))
            PositionAllAStrutAnchorWalerExtendedArrays(p3, MyN, vardist_NaAnchAstrut, vartipo_NaAnchAstrut, varstart_walerIndex, MyIndex, Varstart_NaAnchAstrut,
                                   p3.NODES, p3.NODES_VAR, p3.WallPerimeters, p3.WaleSegments, OptConsiderWalerExt, Len)

            ' Without extensions a type-2 end support at the wale length is appended only if an
            ' end segment exists; otherwise Lmax_ just takes the current upper bound and no end
            ' support is added.
            If OptConsiderWalerExt = False Then
                If Me.EndWalerIndex >= 0 Then
                    Lmax_ = vardist_NaAnchAstrut.GetUpperBound(0) + 1
                    ReDim Preserve vardist_NaAnchAstrut(Lmax_)
                    ReDim Preserve vartipo_NaAnchAstrut(Lmax_)
                    ReDim Preserve varstart_walerIndex(Lmax_)
                    ReDim Preserve Varstart_NaAnchAstrut(Lmax_)
                    vardist_NaAnchAstrut(Lmax_) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    vartipo_NaAnchAstrut(Lmax_) = 2
                Else
                    Lmax_ = vardist_NaAnchAstrut.GetUpperBound(0)
                End If
            Else
                ' With an end extension, a type-2 support at MyWaler.l(Iend2) is appended first
                ' when the end segment has extensions, then the type-2 support at the full wale
                ' length is always appended; the sort below orders them either way.
                If WalerExtEndIndex <> EndWalerIndex And EndWalerIndex >= 0 Then
                    If p3.WaleSegments(EndWalerIndex).HasExtensions(p3.WaleSegments) Then
                        Lmax_ = vardist_NaAnchAstrut.GetUpperBound(0) + 1
                        ReDim Preserve vardist_NaAnchAstrut(Lmax_)
                        ReDim Preserve vartipo_NaAnchAstrut(Lmax_)
                        ReDim Preserve varstart_walerIndex(Lmax_)
                        ReDim Preserve Varstart_NaAnchAstrut(Lmax_)
                        vardist_NaAnchAstrut(Lmax_) = MyWaler.l(Iend2)
                        vartipo_NaAnchAstrut(Lmax_) = 2
                    End If
                    Lmax_ = vardist_NaAnchAstrut.GetUpperBound(0) + 1
                    ReDim Preserve vardist_NaAnchAstrut(Lmax_)
                    ReDim Preserve vartipo_NaAnchAstrut(Lmax_)
                    ReDim Preserve varstart_walerIndex(Lmax_)
                    ReDim Preserve Varstart_NaAnchAstrut(Lmax_)
                    vardist_NaAnchAstrut(Lmax_) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    vartipo_NaAnchAstrut(Lmax_) = 2
                Else
                    Lmax_ = vardist_NaAnchAstrut.GetUpperBound(0) + 1
                    ReDim Preserve vardist_NaAnchAstrut(Lmax_)
                    ReDim Preserve vartipo_NaAnchAstrut(Lmax_)
                    ReDim Preserve varstart_walerIndex(Lmax_)
                    ReDim Preserve Varstart_NaAnchAstrut(Lmax_)
                    vardist_NaAnchAstrut(Lmax_) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                    vartipo_NaAnchAstrut(Lmax_) = 2
                End If
            End If

            Dim Proj(Lmax_) As Integer 'array that contains for each waler node the shortest element

            Dim i, j, n, ns, nj As Int32

            '-----------------SORT THE ARRAYS---------------------------------------

            For i = 0 To vardist_NaAnchAstrut.GetUpperBound(0) - 1
                ' Exchange sort by distance over all four arrays at once. Because the test is <=,
                ' equal distances are swapped too, so coincident supports may change relative
                ' order. Example: distances 5, 0, 5 become 0, 5, 5.
                For j = i + 1 To vardist_NaAnchAstrut.GetUpperBound(0)
                    If vardist_NaAnchAstrut(j) <= vardist_NaAnchAstrut(i) Then
                        Call SwapValues(vardist_NaAnchAstrut(j), vardist_NaAnchAstrut(i))
                        Call SwapValues(vartipo_NaAnchAstrut(j), vartipo_NaAnchAstrut(i))
                        Call SwapValues(varstart_walerIndex(j), varstart_walerIndex(i))
                        Call SwapValues(Varstart_NaAnchAstrut(j), Varstart_NaAnchAstrut(i))
                    End If
                Next j
            Next i

            '------------------------------------------------------------------------

            'per ognuno dei punti individua l'elemento (ovvero il nodo) più vicino

            For i = 0 To Lmax_
                ' Proj(i) holds the element index Find_iAtX returns for support i; supports that
                ' return the same index are treated as one support below.
                Proj(i) = Find_iAtX(vardist_NaAnchAstrut(i))
            Next i

            i = Lmax_
            Proj(i) = Find_iAtX(vardist_NaAnchAstrut(i))

            'per ognuno degli elementi future assumerà gli sforzi specificati

            Dim ProjR(Lmax_) As Integer
            For i = 0 To Lmax_
                ProjR(i) = Proj(i)
            Next i

L0:
            ' Removes duplicate indices from the ProjR copy: on each hit the later entry is
            ' shifted out, the array shrinks by one and the scan restarts at L0. Example: Proj =
            ' 0, 3, 3, 7 gives ProjR = 0, 3, 7 and n = 2, while Proj keeps all four entries for
            ' the lookups that follow.
            n = ProjR.GetUpperBound(0)

            For i = 0 To n - 1
                For j = i + 1 To n
                    If ProjR(i) = ProjR(j) Then
                        For nj = j To n - 1
                            ProjR(nj) = ProjR(nj + 1)
                        Next nj
                        ReDim Preserve ProjR(n - 1)
                        GoTo L0
                    End If
                Next j
            Next i

            n = ProjR.GetUpperBound(0)

            'pre-conta degli elementi ripetuti NON coppia (n. colonne matrice) PERCHE' ad es. se ci sono due valori che cadono nello stesso elemento
            'conta 1 solo se non e' un duplicato
            Dim ncolonne() As Int32
            ' ncolonne(i) counts the extra supports sharing ProjR(i): a lone support ends at 0,
            ' two merged ones at 1. When nothing merges every entry stays -1.
            ReDim ncolonne(n)
            For i = 0 To n
                ncolonne(i) = -1 ' find_iatx mi restituisce il limite superiore. es gli elementi sono 0, che e' un limite inferiore e quindi lo iniziamo dal -1
            Next i

            Dim ProjX(,) As Double
            Dim vartipo_NaAnchAstrut2(,) As Int32
            Dim varstart_walerIndex2(,) As Int32

            ' n < Lmax_ means at least one duplicate was removed. Only then are the 2D arrays
            ' built, so ProjX, vartipo_NaAnchAstrut2 and varstart_walerIndex2 stay Nothing when
            ' every support has its own element.
            If n < Lmax_ Then

                For i = 0 To n
                    For j = 0 To Lmax_
                        If ProjR(i) = Proj(j) Then
                            ncolonne(i) += 1
                        End If
                    Next j
                Next i

                ' ns is the largest extra count, so each row gets ns+1 columns, enough for the
                ' biggest group. With Proj = 0, 3, 3, 7: ncolonne = 0, 1, 0 and ns = 1.
                ns = 0
                For i = 0 To n
                    If ncolonne(i) > ns Then ns = ncolonne(i)
                Next i

                '0+1 e' perché il numero di colonne è già maggiorato del limite d'indice inferiore che è zero
                ReDim ProjX(n, ns)
                ReDim vartipo_NaAnchAstrut2(n, ns)
                ReDim varstart_walerIndex2(n, ns)

                Dim k As Int32
                Dim ProjDist(n) As Double
                ' Row i collects every original support mapped to ProjR(i), in sorted order,
                ' column k counting from 0. ProjDist(i) is overwritten on each match, so it keeps
                ' the largest distance of the group.
                For i = 0 To n
                    k = 0
                    For j = 0 To Lmax_
                        If ProjR(i) = Proj(j) Then
                            ProjDist(i) = vardist_NaAnchAstrut(j)
                            ProjX(i, k) = Varstart_NaAnchAstrut(j)
                            vartipo_NaAnchAstrut2(i, k) = vartipo_NaAnchAstrut(j)
                            varstart_walerIndex2(i, k) = varstart_walerIndex(j)
                            k += 1
                        End If
                    Next j
                Next i

                ' The 1D arrays are rebuilt with one entry per group, keeping the first member's
                ' start index, type and waler index. The other members stay reachable through the
                ' 2D arrays and ncolonne, which all go to PassLoadToSupports.
                ReDim Proj(n)
                ReDim Varstart_NaAnchAstrut(n)
                ReDim vartipo_NaAnchAstrut(n)
                ReDim varstart_walerIndex(n)
                ReDim vardist_NaAnchAstrut(n)

                For i = 0 To n
                    Proj(i) = ProjR(i)
                    vardist_NaAnchAstrut(i) = ProjDist(i)
                    Varstart_NaAnchAstrut(i) = CInt(ProjX(i, 0))
                    vartipo_NaAnchAstrut(i) = vartipo_NaAnchAstrut2(i, 0)
                    varstart_walerIndex(i) = varstart_walerIndex2(i, 0)
                Next i


                ' From here on, Lmax_ and vardist_NaAnchAstrut count merged supports. Each element
                ' keeps its farthest distance, so the wale end stays last.
                Lmax_ = n
            End If

            '-------------------------------------------------------------------------

            Dim sig_inf_sup(MyWaler.x.GetUpperBound(0)) As Double
            Dim siginf(MyWaler.x.GetUpperBound(0)) As Double
            Dim taui(MyWaler.x.GetUpperBound(0)) As Double
            Dim tauj(MyWaler.x.GetUpperBound(0)) As Double
            Dim sigsup(MyWaler.x.GetUpperBound(0)) As Double
            Dim VARtau(MyWaler.x.GetUpperBound(0)) As Double
            Dim Vsigi_inf(MyWaler.x.GetUpperBound(0)) As Double
            Dim Vsigi_sup(MyWaler.x.GetUpperBound(0)) As Double
            Dim Vsigj_inf(MyWaler.x.GetUpperBound(0)) As Double
            Dim Vsigj_sup(MyWaler.x.GetUpperBound(0)) As Double
            '-------------------------------------------------------------------------
            For i = 0 To MyWaler.x.GetUpperBound(0)
                ' taui and tauj copy the stage's distributed load intensities at the start and end
                ' of each waler piece.
                taui(i) = MyWaler.RES(MyN).wi(i)
                tauj(i) = MyWaler.RES(MyN).wj(i)
            Next i
            '------------------------------------------------------------------------

            Dim Lmaxold As Int32 = Lmax_

            ' listadist holds beam support abscissas: the first support is placed at 0 whatever
            ' its stored distance, then interior supports, then the last. The V flag pins a node;
            ' the W flag picks the first option passed to AddNewElements.
            Dim listadist As New List(Of Double)
            Dim listadistmodificata As New List(Of Double)
            Dim varFlagVcolldisp As New List(Of Boolean)
            Dim varFlagWcolldisp As New List(Of Boolean)
            Dim varFlagVcolldispModificata As New List(Of Boolean)
            Dim varFlagWcolldispmodificata As New List(Of Boolean)
            listadist.Add(0)
            varFlagVcolldisp.Add(True) 'the reaction on this node is vertical collinear displacement
            varFlagWcolldisp.Add(False) 'this node is not an h-collinear displ node

            For j = 1 To vardist_NaAnchAstrut.Length - 2
                listadist.Add(vardist_NaAnchAstrut(j))
                varFlagVcolldisp.Add(True)  'the reaction on this node is vertical collinear displacement
                varFlagWcolldisp.Add(False) 'this node is not an h-collinear displ node
            Next j

            ' The last sorted distance closes the list, whether or not supports were merged.
            listadist.Add(vardist_NaAnchAstrut(vardist_NaAnchAstrut.GetUpperBound(0)))
            varFlagVcolldisp.Add(True)  'the reaction on this node is vertical collinear displacement
            varFlagWcolldisp.Add(False) 'this node is not an h-collinear displ node

            ' Each span is split at its midpoint by an unrestrained node, giving 2m+1 nodes for
            ' m+1 supports. Example: supports 0, 4, 10 give nodes 0, 2, 4, 7, 10 with V flags
            ' True, False, True, False, True.
            For j = 1 To listadist.Count - 1
                listadistmodificata.Add(listadist(j - 1))
                varFlagVcolldispModificata.Add(varFlagVcolldisp(j - 1))
                varFlagWcolldispmodificata.Add(varFlagWcolldisp(j - 1))
                listadistmodificata.Add((listadist(j - 1) + listadist(j)) / 2)
                varFlagVcolldispModificata.Add(False)
                varFlagWcolldispmodificata.Add(False)
            Next j
            ' The loop stops one short, so the final support and its flags are appended here.
            listadistmodificata.Add(listadist(listadist.Count - 1))
            varFlagVcolldispModificata.Add(varFlagVcolldisp(listadist.Count - 1))
            varFlagWcolldispmodificata.Add(varFlagWcolldisp(listadist.Count - 1))

            'aggiungi qui i fixed points
            If Me.StartFixPointType > 0 And StartWalerIndex >= 0 Then
                ' A start corner pin becomes the second node and the node at 0 is released, so the
                ' pin carries the reaction and the stretch before it acts as an overhang. The
                ' insert position assumes plocal lies between 0 and the following node.
                Dim plocal As Double = p3.WaleSegments(StartWalerIndex).ReturnCornerPointPinDistanceFromStart(StartFixPointType, p3)
                listadistmodificata.Insert(1, plocal)
                varFlagVcolldispModificata(0) = False
                varFlagWcolldispmodificata(0) = False
                varFlagVcolldispModificata.Insert(1, True)
                varFlagWcolldispmodificata.Insert(1, False)
            End If
            If Me.EndFixPointType > 0 And EndWalerIndex >= 0 Then
                ' The end pin goes in just before the last node, which is then released; Count is
                ' re-read after the insert so n points at the true last node.
                Dim plocal As Double = p3.WaleSegments(EndWalerIndex).ReturnCornerPointPinDistanceEndFromStart(EndFixPointType, Me, p3, OptConsiderWalerExt)
                n = listadistmodificata.Count - 1
                listadistmodificata.Insert(n, plocal)
                varFlagVcolldispModificata.Insert(n, True)
                varFlagWcolldispmodificata.Insert(n, False)
                n = listadistmodificata.Count - 1
                varFlagVcolldispModificata(n) = False
                varFlagWcolldispmodificata(n) = False
            End If


            Dim FEanalisi As New FEManalysis

            For j = 1 To listadistmodificata.Count
                ' Node numbers start at 1, so node j sits at listadistmodificata(j - 1).
                FEanalisi.AddNewNode(listadistmodificata(j - 1), 0, j)
                If varFlagVcolldispModificata(j - 1) = True Then
                    FEanalisi.FixNode(j, True, True, False) 'vertically collinear displ and horizontal colinear displ
                End If
            Next

            ' Element j joins nodes j and j+1 with the section's E and I, so elementlist(j - 1)
            ' spans listadistmodificata(j - 1) to listadistmodificata(j).
            For j = 1 To listadistmodificata.Count - 1
                If varFlagWcolldispmodificata(j - 1) = True Then
                    FEanalisi.AddNewElements(j, j, j + 1, 1, Return_E(p3), Return_I(p3), True, False, False)
                Else
                    FEanalisi.AddNewElements(j, j, j + 1, 1, Return_E(p3), Return_I(p3), False, False, False)
                End If
            Next j

            'load assignment re-done on a new set of distributed loads
            For i = 0 To MyWaler.l.GetUpperBound(0) - 1
                ' Each waler piece from l(i) to l(i+1), with intensity wi(i) at its start and
                ' wj(i+1) at its end, goes to the first element that contains or starts it, with a
                ' negative sign. Positions are rounded to 5 decimals so tiny float differences at
                ' shared nodes do not drop a piece.
                For j = 1 To listadistmodificata.Count - 1
                    If Math.Round(MyWaler.l(i), 5) >= Math.Round(listadistmodificata(j - 1), 5) And Math.Round(MyWaler.l(i + 1), 5) <= Math.Round(listadistmodificata(j), 5) Then
                        FEanalisi.elementlist(j - 1).inputDistributedLoad(MyWaler.l(i) - listadistmodificata(j - 1), MyWaler.l(i + 1) - listadistmodificata(j - 1), -MyWaler.RES(MyN).wi(i), -MyWaler.RES(MyN).wj(i + 1))
                        Exit For
                    ElseIf Math.Round(MyWaler.l(i), 5) >= Math.Round(listadistmodificata(j - 1), 5) And Math.Round(MyWaler.l(i), 5) < Math.Round(listadistmodificata(j), 5) And Math.Round(MyWaler.l(i + 1), 5) > Math.Round(listadistmodificata(j), 5) Then
                        ' The piece crosses the element's end node, so intensity is interpolated
                        ' there and the load split. Example: piece 3 to 5, wi 10, wj 20, node at 4
                        ' gives wtemp 15; element j-1 gets 10 to 15 up to the node, element j gets
                        ' 15 to 20 over its first unit. This assumes the piece ends inside element
                        ' j.
                        Dim wtemp As Double = MyWaler.RES(MyN).wi(i) + (MyWaler.RES(MyN).wj(i + 1) - MyWaler.RES(MyN).wi(i)) * (listadistmodificata(j) - MyWaler.l(i)) / (MyWaler.l(i + 1) - MyWaler.l(i))
                        FEanalisi.elementlist(j - 1).inputDistributedLoad(MyWaler.l(i) - listadistmodificata(j - 1), listadistmodificata(j) - listadistmodificata(j - 1), -MyWaler.RES(MyN).wi(i), -wtemp)
                        ' When j - 1 is the last element there is no elementlist(j); the exception
                        ' is swallowed and that remaining part is not applied.
                        Try
                            FEanalisi.elementlist(j).inputDistributedLoad(0, MyWaler.l(i + 1) - listadistmodificata(j), -wtemp, -MyWaler.RES(MyN).wj(i + 1))
                        Catch ex As Exception
                        End Try
                        Exit For
                    End If
                Next j
            Next i

            ' Point loads QL at each waler node go to the first element whose closed range holds
            ' the node, so a load on an internal node lands at the end of the earlier element;
            ' zero loads are skipped.
            For i = 0 To MyWaler.l.GetUpperBound(0)
                For j = 1 To listadistmodificata.Count - 1
                    If MyWaler.l(i) >= listadistmodificata(j - 1) And MyWaler.l(i) <= listadistmodificata(j) Then
                        If MyWaler.RES(MyN).QL(i) = 0 Then Exit For
                        FEanalisi.elementlist(j - 1).inputPointLoad(MyWaler.l(i) - listadistmodificata(j - 1), -MyWaler.RES(MyN).QL(i))
                        Exit For
                    End If
                Next j
            Next i

            If FEanalisi.solve Then
                ' Displacements from GetU are divided by ConvDX before storage.
                Dim unityvalue As Single = p3.GeneralInfo.ConvDX

                For i = 0 To Vsigi_inf.GetUpperBound(0)

                    For j = 1 To listadistmodificata.Count - 1
                        If MyWaler.l(i) > listadistmodificata(j - 1) And MyWaler.l(i) < listadistmodificata(j) Then

                            Dim Q1v2d(,) As Single = FEanalisi.elementlist(j - 1).GetNQMi(MyWaler.l(i) - listadistmodificata(j - 1))
                            MyWaler.RES(MyN).VI(i) = Q1v2d(2, 1)

                            Dim Q1v2dJ(,) As Single = FEanalisi.elementlist(j - 1).GetNQM(MyWaler.l(i) - listadistmodificata(j - 1))
                            MyWaler.RES(MyN).VJ(i) = Q1v2dJ(2, 1)

                            MyWaler.RES(MyN).MI(i) = Q1v2d(3, 1)
                            MyWaler.RES(MyN).MJ(i) = Q1v2d(3, 1)

                            MyWaler.RES(MyN).DYI(i) = FEanalisi.elementlist(j - 1).GetU(MyWaler.l(i) - listadistmodificata(j - 1)) / unityvalue
                            MyWaler.RES(MyN).DYJ(i) = MyWaler.RES(MyN).DYI(i)

                        ElseIf MyWaler.l(i) = listadistmodificata(j - 1) Then

                            ' A waler node on an element's start node takes its J values 0.0001
                            ' length units into that element, so a support's shear jump is read on
                            ' its right side.
                            Dim Q1v2dJ(,) As Single = FEanalisi.elementlist(j - 1).GetNQM(0.0001)
                            MyWaler.RES(MyN).VJ(i) = Q1v2dJ(2, 1)

                            MyWaler.RES(MyN).MJ(i) = Q1v2dJ(3, 1)

                            MyWaler.RES(MyN).DYJ(i) = FEanalisi.elementlist(j - 1).GetU(0.0001) / unityvalue
                        End If

                        If MyWaler.l(i) = listadistmodificata(j) Then

                            Dim Q1v2d(,) As Single = FEanalisi.elementlist(j - 1).GetNQM(0.9999 * (MyWaler.l(i) - listadistmodificata(j - 1)))
                            MyWaler.RES(MyN).VI(i) = Q1v2d(2, 1)

                            MyWaler.RES(MyN).MI(i) = Q1v2d(3, 1)

                            MyWaler.RES(MyN).DYI(i) = FEanalisi.elementlist(j - 1).GetU(MyWaler.l(i) - listadistmodificata(j - 1)) / unityvalue

                        End If

                    Next j

                Next i

                ' One reaction per merged support, Lmaxold + 1 in ascending distance order, so
                ' Ra2(i) lines up with entry i of the arrays passed to PassLoadToSupports; row 2 *
                ' i + 2 of the reaction matrix is read for support i.
                Dim Ra2(Lmaxold) As Double
                Dim ForcesOutList(,) As Single
                ForcesOutList = FEanalisi.ReturnReactions
                For i = 0 To Lmaxold
                    Ra2(i) = ForcesOutList(2 * i + 2, 1)
                Next

                'Convert the Ra2's from wale deformations to horizontal deformations
                AdjustReactionsToHorizontal(Ra2, p3.DesignSections, p3.WallPerimeters, p3.WaleSections)

                'passaggio dei carichi maggiori ai puntoni/tiranti
                PassLoadToSupports(MyN, Varstart_NaAnchAstrut, vartipo_NaAnchAstrut, varstart_walerIndex, ncolonne, ProjX, vartipo_NaAnchAstrut2, varstart_walerIndex2, p3.Struts3D, Ra2, p3.Anchors3D, p3, False)

            Else
                ' On failure this stage's RES values keep what they held before, and no reactions
                ' reach the supports.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical, )
                Exit Sub
            End If


        End Sub
    End Class

End Module
