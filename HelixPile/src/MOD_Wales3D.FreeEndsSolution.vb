' Solves one wale segment, for one stage, as a 2D beam carrying the horizontal loads stored in
' RES_MyN, and hands the support reactions back to the struts and anchors. FEM_SolutionFreeEnds
' first gathers support positions along the waler and sorts them. It merges supports that map to
' the same waler station and builds a node list with an extra midpoint node in each span. It then
' loads and solves a FEManalysis model and writes shears, moments and displacements back into
' RES_MyN at every waler station. Finally it converts the node reactions with
' AdjustReactionsToHorizontal and spreads them over the grouped supports with PassLoadToSupports.
Imports MathNet.Numerics
Imports netDxf
Imports netDxf.Tables
Imports System.Math
Imports HelixPile.MOD_3D_Project
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        ''' <summary>
        ''' startindex and endindex choose the end conditions: 0 or more adds a fixed end support
        ''' (direction 2), -4 adds a fictitious end support (direction -1), and any other negative
        ''' value leaves that end to the support search and the node rules below. Results are
        ''' written into RES_MyN, and loads are pushed to P3's struts and anchors.
        ''' </summary>
        Private Sub FEM_SolutionFreeEnds(ByVal MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyIndex As Integer, ByRef startindex As Integer, ByRef endindex As Integer, ByRef RES_MyN As WalerBeamStageResults, ByRef P3 As Project3D_Deep, ByVal OptConsiderWalerExtensions As Boolean, ByRef WalerExtStartIndex As Integer, ByRef WalerExtEndIndex As Integer, ByRef LoffsetNode0 As Double, ByVal Istart1 As Integer, ByVal Iend2 As Integer, Optional AddToExistingLoads As Boolean = False)

            Dim i, j As Integer
            Dim ExtensionEnd As Integer = -1
            If Me.Name = "B_4" Then
                i = i
            End If
            'performs a 2D solution to set the given spring as horizontally supported
            'FEM MODEL OF 2D WALER

            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If


            Dim STRUTORANCHORindex() As Integer
            Dim STRUTORANCHORXpositions() As Double
            Dim STRUTORANCHORdirection() As Integer
            Dim STRUTORANCHORID() As Integer

            ' Seeds the four parallel support arrays with one start entry at x = 0; its index and
            ' ID stay 0.
            If startindex >= 0 Then
                ReDim STRUTORANCHORXpositions(0)
                ReDim STRUTORANCHORdirection(0)
                ReDim STRUTORANCHORindex(0)
                ReDim STRUTORANCHORID(0)
                STRUTORANCHORdirection(0) = 2 'START SUPPORT IS FIXED
            Else
                i = i
            End If

            If startindex = -4 Then '-4 means that the start end does not have horizontal support but has fictitious free support
                ReDim STRUTORANCHORXpositions(0)
                ReDim STRUTORANCHORdirection(0)
                ReDim STRUTORANCHORindex(0)
                ReDim STRUTORANCHORID(0)
                STRUTORANCHORdirection(0) = -1 'START SUPPORT IS FICTITIOUS
            End If

            ' The last entry of MyWaler.l is the station at the far end of the waler, so it is
            ' taken as the waler length.
            Dim WalerLength As Double = MyWaler.l(MyWaler.l.GetUpperBound(0))

            ' Fills the parallel arrays with the position, direction, index and ID of every strut
            ' or anchor on this waler, extended if OptConsiderWalerExtensions is set.
            PositionAllAStrutAnchorWalerExtendedArrays(P3, MyN, STRUTORANCHORXpositions, STRUTORANCHORdirection, STRUTORANCHORindex, MyIndex, STRUTORANCHORID, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSegments, OptConsiderWalerExtensions, WalerLength)

            ' A fictitious end support is appended before the end check below, so it counts toward
            ' UnrestrainedEnd.
            If endindex = -4 Then
                ExtensionEnd = STRUTORANCHORXpositions.GetUpperBound(0) + 1

                ReDim Preserve STRUTORANCHORXpositions(ExtensionEnd)
                ReDim Preserve STRUTORANCHORdirection(ExtensionEnd)
                ReDim Preserve STRUTORANCHORindex(ExtensionEnd)
                ReDim Preserve STRUTORANCHORID(ExtensionEnd)

                STRUTORANCHORXpositions(ExtensionEnd) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                STRUTORANCHORdirection(ExtensionEnd) = -1
            End If

            'checks if unrestrained ends is needed
            Dim UnrestrainedStart As Boolean = False
            Dim UnrestrainedEnd As Boolean = False
            ' Despite their names, the flags become True when some support sits at x = 0 or at the
            ' waler length, compared to 6 decimals. Later they decide whether the added end node
            ' is fixed.
            For i = 0 To STRUTORANCHORXpositions.GetUpperBound(0)
                If Round(STRUTORANCHORXpositions(i), 6) = 0 Then UnrestrainedStart = True
                If Round(STRUTORANCHORXpositions(i), 6) = Round(WalerLength, 6) Then UnrestrainedEnd = True
            Next
            If startindex = -4 Then UnrestrainedStart = True
            If endindex = -4 Then UnrestrainedEnd = True

            ' A fixed end support is appended after the check above, so it never sets
            ' UnrestrainedEnd.
            If endindex >= 0 Then
                ExtensionEnd = STRUTORANCHORXpositions.GetUpperBound(0) + 1

                ReDim Preserve STRUTORANCHORXpositions(ExtensionEnd)
                ReDim Preserve STRUTORANCHORdirection(ExtensionEnd)
                ReDim Preserve STRUTORANCHORindex(ExtensionEnd)
                ReDim Preserve STRUTORANCHORID(ExtensionEnd)

                STRUTORANCHORXpositions(ExtensionEnd) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                STRUTORANCHORdirection(ExtensionEnd) = 2
            Else
                ExtensionEnd = STRUTORANCHORXpositions.GetUpperBound(0)
            End If


            'ORDERS
            Dim DistinctSupportsX(ExtensionEnd) As Integer
            ' Exchange sort ascending by x, swapping all four arrays together so each support
            ' keeps its direction, index and ID. Because of <=, equal positions are swapped too,
            ' which can reorder ties.
            For i = 0 To STRUTORANCHORXpositions.GetUpperBound(0) - 1
                For j = i + 1 To STRUTORANCHORXpositions.GetUpperBound(0)
                    If STRUTORANCHORXpositions(j) <= STRUTORANCHORXpositions(i) Then
                        SwapValues(STRUTORANCHORXpositions(j), STRUTORANCHORXpositions(i))
                        SwapValues(STRUTORANCHORdirection(j), STRUTORANCHORdirection(i))
                        SwapValues(STRUTORANCHORindex(j), STRUTORANCHORindex(i))
                        SwapValues(STRUTORANCHORID(j), STRUTORANCHORID(i))
                    End If
                Next j
            Next i


            'Consolidate X
            For i = 0 To ExtensionEnd
                ' Maps every sorted support to the waler station index returned by Find_iAtX. Two
                ' supports close enough to share a station get the same value here.
                DistinctSupportsX(i) = Find_iAtX(STRUTORANCHORXpositions(i))
            Next
            i = ExtensionEnd
            DistinctSupportsX(i) = Find_iAtX(STRUTORANCHORXpositions(i))

            Dim DistinctSupportsXpostions() As Integer
            ReDim DistinctSupportsXpostions(ExtensionEnd)
            For i = 0 To ExtensionEnd
                DistinctSupportsXpostions(i) = DistinctSupportsX(i)
            Next
            '
Start:
            ' Removes repeated station indices by shifting later entries left and shrinking the
            ' array, then restarts the scan from the top. Example: stations [3, 3, 7] become [3,
            ' 7].
            Dim iii, ii As Integer
            j = DistinctSupportsXpostions.GetUpperBound(0)
            For i = 0 To j - 1
                For iii = i + 1 To j
                    If DistinctSupportsXpostions(i) = DistinctSupportsXpostions(iii) Then
                        For ii = iii To j - 1
                            DistinctSupportsXpostions(ii) = DistinctSupportsXpostions(ii + 1)
                        Next
                        ReDim Preserve DistinctSupportsXpostions(j - 1)
                        GoTo Start
                    End If
                Next iii
            Next i


            'Verify over supports
            j = DistinctSupportsXpostions.GetUpperBound(0)
            ' N(i) starts at -1, so after counting it holds the number of extra supports sharing
            ' distinct station i. In the [3, 3, 7] example N = [1, 0] and NMax = 1.
            Dim N(j) As Integer
            For i = 0 To j
                N(i) = -1
            Next
            Dim NMax As Integer
            Dim DDy(,) As Double
            Dim direction(,) As Integer
            Dim ID(,) As Integer
            ' Grouping runs only when merging removed entries. Otherwise N stays at -1 and DDy,
            ' direction and ID are never dimensioned before being passed on.
            If j < ExtensionEnd Then
                For i = 0 To j
                    For ii = 0 To ExtensionEnd
                        If DistinctSupportsXpostions(i) = DistinctSupportsX(ii) Then
                            N(i) += 1
                        End If
                    Next ii
                Next i

                NMax = 0
                For i = 0 To j
                    If N(i) > NMax Then NMax = N(i)
                Next

                ' One row per distinct station and one column per coincident support. DDy stores
                ' support IDs, direction stores support directions, and ID stores support indices,
                ' so PassLoadToSupports can split each merged reaction.
                ReDim DDy(j, NMax)
                ReDim direction(j, NMax)
                ReDim ID(j, NMax)
                Dim FirstXpos(j) As Double

                For i = 0 To j
                    ii = 0
                    For iii = 0 To ExtensionEnd
                        If DistinctSupportsXpostions(i) = DistinctSupportsX(iii) Then
                            If ii = 0 Then FirstXpos(i) = STRUTORANCHORXpositions(iii)
                            DDy(i, ii) = STRUTORANCHORID(iii)
                            direction(i, ii) = STRUTORANCHORdirection(iii)
                            ID(i, ii) = STRUTORANCHORindex(iii)
                            ii += 1
                        End If
                    Next iii
                Next i

                'Reduce arrays
                ReDim DistinctSupportsX(j)
                ReDim STRUTORANCHORID(j)
                ReDim STRUTORANCHORdirection(j)
                ReDim STRUTORANCHORindex(j)
                ReDim STRUTORANCHORXpositions(j)
                For i = 0 To j
                    DistinctSupportsX(i) = DistinctSupportsXpostions(i)
                    STRUTORANCHORXpositions(i) = FirstXpos(i)
                    STRUTORANCHORID(i) = CInt(DDy(i, 0))
                    STRUTORANCHORdirection(i) = direction(i, 0)
                    STRUTORANCHORindex(i) = ID(i, 0)
                Next
                ExtensionEnd = j
            End If

            'End verify

            Dim WDisp(MyWaler.x.GetUpperBound(0)), WRot(MyWaler.x.GetUpperBound(0)) As Double
            Dim wi(MyWaler.x.GetUpperBound(0)), wj(MyWaler.x.GetUpperBound(0)) As Double
            Dim MIleft(MyWaler.x.GetUpperBound(0)), MJleft(MyWaler.x.GetUpperBound(0)), DystruLeft(MyWaler.x.GetUpperBound(0)) As Double
            Dim DYstru(MyWaler.x.GetUpperBound(0)), VIstru(MyWaler.x.GetUpperBound(0)), VJstru(MyWaler.x.GetUpperBound(0)) As Double
            For i = 0 To MyWaler.x.GetUpperBound(0)
                wi(i) = RES_MyN.wi(i) 'Vertical load at step MyN
                wj(i) = RES_MyN.wj(i) 'Vertical load at step MyN
            Next
            ' nx is the last index of the merged support arrays and sizes the reaction vector
            ' later.
            Dim nx As Integer = ExtensionEnd

            Dim xs As New List(Of Double) 'ARRAY CONTAINING THE POSITION OF NODES
            Dim xfat As New List(Of Double)
            Dim fix As New List(Of Boolean) 'INICATE WHETER THE NODE IS RESTRAINED OR NOT
            Dim fix0 As New List(Of Boolean) 'INICATE WHETER THE NODE IS RESTRAINED BY A FICTITIOS SPRING OR NOT
            Dim fixfat As New List(Of Boolean)
            Dim Istruttok As New List(Of Boolean)
            Dim AddedEnds As Integer

            If EndConnectionIsLoadedFromPreviousWaler Then
                i = i
            End If

            ' The beam always starts with a node at x = 0. When startindex is negative, that node
            ' is fixed only if a support lies at the start, and AddedEnds counts it as an added
            ' end.
            xs.Add(0)
            If startindex < 0 Then
                fix.Add(UnrestrainedStart)
                AddedEnds += 1
            Else
                fix.Add(True)
            End If

            Dim FirstElementIndex As Integer = 0
            ' An exact zero test, with no rounding. It stops a support at the start from creating
            ' a second node at x = 0.
            If STRUTORANCHORXpositions(0) = 0 Then FirstElementIndex = 1
            fix0.Add(False)

            For i = FirstElementIndex To STRUTORANCHORXpositions.Length - 1
                xs.Add(STRUTORANCHORXpositions(i)) 'TAKE NODE POSITION FROM STRUTANCHORSPOS() ARRAY
                fix.Add(True) 'CONSIDER THE RIGHT NODE AS SUPPORT
                fix0.Add(False) 'CONSIDER NO FICTITIUS SUPPORTS
            Next

            ' When no support reaches the far end, a free node is added at the waler length so the
            ' cantilever tail is modelled. Since UnrestrainedEnd is False here, the node is
            ' unrestrained.
            If endindex < 0 AndAlso UnrestrainedEnd = False Then
                xs.Add(MyWaler.l(MyWaler.l.GetUpperBound(0)))
                AddedEnds += 1
                fix.Add(UnrestrainedEnd)
                fix0.Add(False)
            End If
            'FINE Nei puntelli
            'CALCOLO DELLE DISTANZE TRA I NODI
            For i = 1 To xs.Count - 1
                xfat.Add(xs(i - 1))
                fixfat.Add(fix(i - 1))
                Istruttok.Add(fix0(i - 1))
                xfat.Add((xs(i - 1) + xs(i)) / 2)
                fixfat.Add(False)
                Istruttok.Add(False)
            Next
            xfat.Add(xs(xs.Count - 1))
            fixfat.Add(fix(xs.Count - 1))
            Istruttok.Add(fix0(xs.Count - 1))

            'CREAZIONE DI UN ARRAY DI NODI ELEMENTI E VINCOLI PER ANALIZZARE LA TRAVEIN AZIONE DI FORZE ORIZZONTALI
            Dim FEManalysisHOW As New FEManalysis
            ' Node IDs are 1-based. Fixed nodes restrain the first two degrees of freedom and
            ' leave the third free, which matches the pin reactions described in the XML log.
            For i = 1 To xfat.Count
                FEManalysisHOW.AddNewNode(xfat(i - 1), 0, i)
                If fixfat(i - 1) = True Then FEManalysisHOW.FixNode(i, True, True, False)
            Next
            For i = 1 To xfat.Count - 1
                ' Istruttok is filled only from fix0 and the midpoint entries, and both are given
                ' False in this method.
                If Istruttok(i - 1) = True Then
                    FEManalysisHOW.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), True, False, False)
                Else
                    FEManalysisHOW.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
                End If
            Next

            ' Places each waler load segment on the first element that contains it, with
            ' coordinates local to that element and the sign reversed. Positions are rounded to 5
            ' decimals so float noise does not miss a match.
            For i = 0 To MyWaler.l.GetUpperBound(0) - 1
                For ii = 1 To xfat.Count - 1
                    If Round(MyWaler.l(i), 5) >= Round(xfat(ii - 1), 5) And Round(MyWaler.l(i + 1), 5) <= Round(xfat(ii), 5) Then
                        FEManalysisHOW.elementlist(ii - 1).inputDistributedLoad(MyWaler.l(i) - xfat(ii - 1), MyWaler.l(i + 1) - xfat(ii - 1), -RES_MyN.wi(i), -RES_MyN.wj(i + 1))
                        Exit For
                    ElseIf Round(MyWaler.l(i), 5) >= Round(xfat(ii - 1), 5) And Round(MyWaler.l(i), 5) < Round(xfat(ii), 5) And
                            Round(MyWaler.l(i + 1), 5) > Round(xfat(ii), 5) Then
                        ' Interpolates the load where the segment crosses element end xfat(ii).
                        ' Example: segment 1.5 to 3 with loads 10 and 16 and a boundary at 2 gives
                        ' 10 + 6 × 0.5 / 1.5 = 12.
                        Dim wiTemp As Double = RES_MyN.wi(i) + (RES_MyN.wj(i + 1) - RES_MyN.wi(i)) * (xfat(ii) - MyWaler.l(i)) /
                                (MyWaler.l(i + 1) - MyWaler.l(i))
                        FEManalysisHOW.elementlist(ii - 1).inputDistributedLoad(MyWaler.l(i) - xfat(ii - 1), xfat(ii) - xfat(ii - 1), -RES_MyN.wi(i), -wiTemp)
                        Try
                            ' The remainder goes on the next element from its start. If ii is the
                            ' last element, the exception is caught and that part of the load is
                            ' not applied.
                            FEManalysisHOW.elementlist(ii).inputDistributedLoad(0, MyWaler.l(i + 1) - xfat(ii), -wiTemp, -RES_MyN.wj(i + 1))
                        Catch ex As Exception
                            i = i
                        End Try
                        Exit For
                    End If
                Next
            Next

            ' Each station point load goes to the first element whose closed range holds it. A
            ' load on a shared node is therefore applied at the end of the element to its left;
            ' zero loads are skipped.
            For i = 0 To MyWaler.l.GetUpperBound(0)
                For ii = 1 To xfat.Count - 1

                    If MyWaler.l(i) >= xfat(ii - 1) And MyWaler.l(i) <= xfat(ii) Then
                        If RES_MyN.QL(i) = 0 Then Exit For
                        FEManalysisHOW.elementlist(ii - 1).inputPointLoad(MyWaler.l(i) - xfat(ii - 1), -RES_MyN.QL(i))
                        Exit For
                    End If
                Next
            Next

            ' SOLVING TIE AND CALCULATING FORCES FOR EACH VERTICAL STAGE
            Dim SOLVED As Boolean

            ' A False result skips every result write and the reaction transfer, and only shows
            ' the message box.
            SOLVED = FEManalysisHOW.solve

            If SOLVED Then
                ' FOLLWOING FORCES AND DEFORMATIONS TRANSFORMED IN CM (FROM M)
                Dim CONVDX As Single = P3.GeneralInfo.ConvDX
                Dim nFix As Integer
                For i = 0 To VIstru.GetUpperBound(0)
                    For ii = 1 To xfat.Count - 1
                        If MyWaler.l(i) > xfat(ii - 1) And MyWaler.l(i) < xfat(ii) Then
                            Dim NQMcorrector As Single(,) = FEManalysisHOW.elementlist(ii - 1).GetNQMi(MyWaler.l(i) - xfat(ii - 1))
                            RES_MyN.VI(i) = NQMcorrector(2, 1)
                            Dim NQMcorrector2 As Single(,) = FEManalysisHOW.elementlist(ii - 1).GetNQM(MyWaler.l(i) - xfat(ii - 1))
                            RES_MyN.VJ(i) = NQMcorrector2(2, 1)
                            RES_MyN.MI(i) = NQMcorrector(3, 1)
                            RES_MyN.MJ(i) = NQMcorrector(3, 1)
                            RES_MyN.DYI(i) = FEManalysisHOW.elementlist(ii - 1).GetU(MyWaler.l(i) - xfat(ii - 1)) / CONVDX
                            RES_MyN.DYJ(i) = RES_MyN.DYI(i)
                        Else
                            If MyWaler.l(i) = xfat(ii - 1) Then
                                Dim qWNQM As Single(,) = FEManalysisHOW.elementlist(ii - 1).GetNQM(0.0001)
                                RES_MyN.VJ(i) = qWNQM(2, 1)
                                RES_MyN.MJ(i) = qWNQM(3, 1)
                                RES_MyN.DYJ(i) = FEManalysisHOW.elementlist(ii - 1).GetU(0.0001) / CONVDX
                            End If
                            If MyWaler.l(i) = xfat(ii) Then
                                Dim qWNQM As Single(,) = FEManalysisHOW.elementlist(ii - 1).GetNQM(0.9999 * (MyWaler.l(i) - xfat(ii - 1)))
                                RES_MyN.VI(i) = qWNQM(2, 1)
                                RES_MyN.MI(i) = qWNQM(3, 1)
                                RES_MyN.DYI(i) = FEManalysisHOW.elementlist(ii - 1).GetU(MyWaler.l(i) - xfat(ii - 1)) / CONVDX
                            End If
                        End If
                    Next
                Next

                If Me.Name = "B_4" Then
                    i = i
                End If
                Dim ReactionsVERT(nx) As Double
                Dim Reactions(,) As Single = FEManalysisHOW.ReturnReactions

                If startindex < 0 Then
                    ReactionsVERT(nFix) = 0
                    nFix += 1
                End If
                nFix = 0
                ' AddedEnds is cleared whenever endindex is negative. It stays 1 only when the
                ' start was added and the end is a fixed support, which shortens the reaction loop
                ' by one.
                If startindex < 0 And endindex < 0 Then AddedEnds = 0
                If startindex >= 0 And endindex < 0 Then AddedEnds = 0
                For i = 0 To nx - AddedEnds
                    ' The row index steps by 2 for each support, the same step as the support
                    ' nodes in xfat, where one midpoint node sits between each pair.
                    ReactionsVERT(nFix) = Reactions(2 * i + 2, 1)
                    nFix += 1
                Next
                AdjustReactionsToHorizontal(ReactionsVERT, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)
                ' Passes both the merged per-station arrays and the grouped matrices, so
                ' coincident supports each receive their share.
                PassLoadToSupports(MyN, STRUTORANCHORID, STRUTORANCHORdirection, STRUTORANCHORindex, N, DDy, direction, ID, P3.Struts3D, ReactionsVERT, P3.Anchors3D, P3, AddToExistingLoads)
            Else
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical)
            End If
        End Sub

    End Class
End Module
