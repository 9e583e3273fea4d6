' Builds result holders for the piles or wall items along each segment of each wall perimeter,
' computes their moment and shear capacities stage by stage, and condenses them into envelope
' values and string summary tables. GenerateFromProject3D returns a list of WallPerimeterResults;
' each holds WallSegmentResults, and each of those holds a RES list of WallBeamResults with
' position, top, length, tributary width and section index. CalculateCapacitieisForAllWallSegs3D
' works on the lists held in P3.WallResultsFEM3D_STR, optionally running one task per segment, and
' finishes by computing envelopes through SetMaxMinResults. The Get reducers and the summary
' tables read the values that this sequence fills in.
Imports MitaRen

Module MOD_WallSegmentStressCheckResults

    ''' <summary>
    ''' Results for one wall segment, with one WallBeamResults entry per pile or wall item.
    ''' WallSegmentIndex is the segment's position in the perimeter's SEGS list and is used to look
    ''' the segment up again later.
    ''' </summary>
    Public Class WallSegmentResults
        Public WallSegmentTAG As String
        Public WallSegmentIndex As Integer
        Public RES As New List(Of WallBeamResults)

        ''' <summary>
        ''' Builds a tag from the perimeter number, this segment's index and a pile number. For
        ''' example, perimeter 2, segment 3 and pile 5 give "WP_2_SEG_3_PILE_5".
        ''' </summary>
        Public Function GetFEMtag(ByRef iWALLPERIMETER As Integer, ByRef iPILE As Integer) As String
            GetFEMtag = "WP_" & iWALLPERIMETER & "_SEG_" & WallSegmentIndex & "_PILE_" & iPILE
        End Function



        ''' <summary>
        ''' Asks every item in RES to compute its envelopes over stages 0 to nST. The Get reducers
        ''' below read MmaxP, VmaxP, Pmax and similar fields, so this call must run before them.
        ''' </summary>
        Public Sub SetMaxMinResults(ByRef nST As Integer,
                                    ByRef MyI As ProjectInformation)

            For Each x In RES
                x.Calculate_Envelopes(nST, False, False, MyI, Nothing)
            Next
        End Sub


        ''' <summary>
        ''' Largest positive M11 over all items. The accumulator starts at 0, so the result is never
        ''' negative, and an empty RES gives 0.
        ''' </summary>
        Public Function GetMaxM11() As Double
            GetMaxM11 = 0
            For Each x In RES
                GetMaxM11 = Math.Max(GetMaxM11, x.MmaxP)
            Next
        End Function

        ''' <summary>
        ''' Most negative M11 over all items. It starts at 0 and takes Math.Min, so the result is
        ''' never positive. For example, MmaxN values of -4 and 2 give -4.
        ''' </summary>
        Public Function GetMinM11() As Double
            GetMinM11 = 0
            For Each x In RES
                GetMinM11 = Math.Min(GetMinM11, x.MmaxN)
            Next
        End Function


        ''' <summary>
        ''' Largest shear magnitude over all items, taken from both the positive and the negative
        ''' envelope. For example, VmaxP = 3 and VmaxN = -7 give 7.
        ''' </summary>
        Public Function GetVmax11() As Double
            GetVmax11 = 0
            For Each x In RES
                GetVmax11 = Math.Max(GetVmax11, Math.Abs(x.VmaxP))
                GetVmax11 = Math.Max(GetVmax11, Math.Abs(x.VmaxN))
            Next
        End Function

        ''' <summary>
        ''' Largest magnitude of the axial envelope Pmax over all items. An empty RES gives 0.
        ''' </summary>
        Public Function GetPmax() As Double
            GetPmax = 0
            For Each x In RES
                GetPmax = Math.Max(GetPmax, Math.Abs(x.Pmax))
            Next
        End Function

        ''' <summary>
        ''' Largest stress ratio magnitude over all items. An item whose STRmax is NaN counts as
        ''' 100, so a single NaN item forces the result to at least 100.
        ''' </summary>
        Public Function GetSTRmax() As Double
            GetSTRmax = 0
            For Each x In RES
                If (Not Double.IsNaN(x.STRmax)) Then
                    GetSTRmax = Math.Max(GetSTRmax, Math.Abs(x.STRmax))
                Else
                    ' A NaN ratio is replaced by 100 rather than skipped. Math.Max with NaN would
                    ' return NaN and spoil every later comparison.
                    GetSTRmax = Math.Max(GetSTRmax, 100)
                End If
            Next
        End Function

        ''' <summary>
        ''' Largest positive M22 over all items, never below the starting value of 0.
        ''' </summary>
        Public Function GetMaxM22() As Double
            GetMaxM22 = 0
            For Each x In RES
                GetMaxM22 = Math.Max(GetMaxM22, x.MmaxP22)
            Next
        End Function

        ''' <summary>
        ''' Most negative M22 over all items, never above the starting value of 0.
        ''' </summary>
        Public Function GetMinM22() As Double
            GetMinM22 = 0
            For Each x In RES
                GetMinM22 = Math.Min(GetMinM22, x.MmaxN22)
            Next
        End Function

    End Class

    ''' <summary>
    ''' Results for one wall perimeter, holding one WallSegmentResults per segment that was
    ''' generated successfully. WallPerimeterIndex points back into P3.WallPerimeters.
    ''' </summary>
    Public Class WallPerimeterResults
        Public WallPerimeterTag As String
        Public WallPerimeterIndex As Integer
        Public RES As New List(Of WallSegmentResults)

        Public Sub SetMaxMinResults(ByRef nST As Integer, ByRef MyI As ProjectInformation)
            For Each x In RES
                x.SetMaxMinResults(nST, MyI)
            Next
        End Sub

        ''' <summary>
        ''' Shared overload that runs the envelope step for every perimeter in L.
        ''' CalculateCapacitieisForAllWallSegs3D calls it after all capacity work is done.
        ''' </summary>
        Public Shared Sub SetMaxMinResults(ByRef nST As Integer, ByRef MyI As ProjectInformation, ByRef L As List(Of WallPerimeterResults))
            For Each X In L
                X.SetMaxMinResults(nST, MyI)
            Next
        End Sub

        ''' <summary>
        ''' Returns a table with one row per segment. The first array index is the column (0 to 7)
        ''' and the second is the row.
        ''' </summary>
        Public Function GenerateSummaryTable(ByRef P3 As Project3D_Deep) As String(,)
            Return GenerateSummaryTable_Table(P3)
        End Function
        ' GenerateSummaryTable(i, j) = v in the body indexes the table held in the local GenerateSummaryTable.
        Private Function GenerateSummaryTable_Table(ByRef P3 As Project3D_Deep) As String(,)
            Dim GenerateSummaryTable As String(,)
            Dim MyI As ProjectInformation = P3.GeneralInfo
            ' ni is the last segment index and nj is the last column index. The array gets ni + 2
            ' as its row upper bound, leaving room for two header rows. For example, 3 segments
            ' give ni = 2 and rows 0 to 4: a label row, a unit row and three data rows.
            Dim ni As Integer = Me.RES.Count - 1, nj As Integer = 7
            GenerateSummaryTable = New String(nj, ni + 2) {}
            Dim k As Integer = 0
            GenerateSummaryTable(0, k) = "Segment"
            GenerateSummaryTable(1, k) = "Mmax.11"
            GenerateSummaryTable(2, k) = "Mmin.11"
            GenerateSummaryTable(3, k) = "Mmax.22"
            GenerateSummaryTable(4, k) = "Mmin.22"
            GenerateSummaryTable(5, k) = "Vmax"
            GenerateSummaryTable(6, k) = "Pmax"
            GenerateSummaryTable(7, k) = "STR.max"
            k += 1

            GenerateSummaryTable(0, k) = "Name"
            ' Moment columns show UnitM and the shear and axial columns show UnitF. The stress
            ' ratio column has no unit, so it gets a blank cell.
            GenerateSummaryTable(1, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTable(2, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTable(3, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTable(4, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTable(5, k) = "(" & MyI.UnitF & ")"
            GenerateSummaryTable(6, k) = "(" & MyI.UnitF & ")"
            GenerateSummaryTable(7, k) = " "

            For Each x In Me.RES
                k += 1
                ' The segment name is read from the live project through the stored indices. This
                ' assumes P3.WallPerimeters has not been reordered since the results were
                ' generated.
                GenerateSummaryTable(0, k) = P3.WallPerimeters(Me.WallPerimeterIndex).SEGS(x.WallSegmentIndex).Name
                ' Math.Round returns a Double, which is converted to text on assignment into the
                ' String array. The stress ratio is always rounded to 3 places instead of a
                ' project setting.
                GenerateSummaryTable(1, k) = Math.Round(x.GetMaxM11, MyI.RoundM)
                GenerateSummaryTable(2, k) = Math.Round(x.GetMinM11, MyI.RoundM)
                GenerateSummaryTable(3, k) = Math.Round(x.GetMaxM22, MyI.RoundM)
                GenerateSummaryTable(4, k) = Math.Round(x.GetMinM22, MyI.RoundM)
                GenerateSummaryTable(5, k) = Math.Round(x.GetVmax11, MyI.RoundF)
                GenerateSummaryTable(6, k) = Math.Round(x.GetPmax, MyI.RoundF)
                GenerateSummaryTable(7, k) = Math.Round(x.GetSTRmax, 3)
            Next

            Return GenerateSummaryTable
        End Function

        ''' <summary>
        ''' Returns a table with one row per pile or item across all segments, filled with the
        ''' values of stage MyN rather than with envelopes.
        ''' </summary>
        Public Function GenerateSummaryTableAllPiles(ByRef P3 As Project3D_Deep, ByRef MyN As Integer) As String(,)
            Return GenerateSummaryTableAllPiles_Table(P3, MyN)
        End Function
        ' GenerateSummaryTableAllPiles(i, j) = v in the body indexes the table held in the local GenerateSummaryTableAllPiles.
        Private Function GenerateSummaryTableAllPiles_Table(ByRef P3 As Project3D_Deep, ByRef MyN As Integer) As String(,)
            Dim GenerateSummaryTableAllPiles As String(,)
            Dim MyI As ProjectInformation = P3.GeneralInfo
            Dim ni As Integer = Me.RES.Count - 1
            Dim nj As Integer = 7

            ' The initial ni is overwritten here. The row count is instead found by counting every
            ' item in every segment, starting from -1 so that ni ends at the last item index. For
            ' example, segments holding 2 and 3 items give ni = 4 and 7 rows in all.
            ni = -1

            For Each x In Me.RES
                For Each y In x.RES
                    ni += 1
                Next
            Next
            GenerateSummaryTableAllPiles = New String(nj, ni + 2) {}

            Dim k As Integer = 0

            GenerateSummaryTableAllPiles(0, k) = "Item"
            GenerateSummaryTableAllPiles(1, k) = "Mmax.11"
            GenerateSummaryTableAllPiles(2, k) = "Mmin.11"
            GenerateSummaryTableAllPiles(3, k) = "Mmax.22"
            GenerateSummaryTableAllPiles(4, k) = "Mmin.22"
            GenerateSummaryTableAllPiles(5, k) = "Vmax"
            GenerateSummaryTableAllPiles(6, k) = "Pmax"
            GenerateSummaryTableAllPiles(7, k) = "STR.max"
            k += 1

            GenerateSummaryTableAllPiles(0, k) = "Name"
            GenerateSummaryTableAllPiles(1, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTableAllPiles(2, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTableAllPiles(3, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTableAllPiles(4, k) = "(" & MyI.UnitM & ")"
            GenerateSummaryTableAllPiles(5, k) = "(" & MyI.UnitF & ")"
            GenerateSummaryTableAllPiles(6, k) = "(" & MyI.UnitF & ")"
            GenerateSummaryTableAllPiles(7, k) = " "


            ' A negative MyN skips data filling, so the table keeps its two header rows and the
            ' data cells stay Nothing.
            If (MyN >= 0) Then
                For Each x In Me.RES
                    For Each y In x.RES
                        k += 1
                        ' The segment Dx is looked up again for every item, and ZWs.ItemList is
                        ' indexed by the item's WallItemIndex to build a name such as
                        ' "SegmentName-ItemName".
                        Dim ZWs As WallSegmentDx = P3.WallPerimeters(Me.WallPerimeterIndex).SEGS(x.WallSegmentIndex).GetSegmentDx(P3)
                        GenerateSummaryTableAllPiles(0, k) = P3.WallPerimeters(Me.WallPerimeterIndex).SEGS(x.WallSegmentIndex).Name & "-" & ZWs.ItemList(y.WallItemIndex).Name
                        GenerateSummaryTableAllPiles(1, k) = Math.Round(y.MmaxST(MyN), MyI.RoundM)
                        GenerateSummaryTableAllPiles(2, k) = Math.Round(y.MminST(MyN), MyI.RoundM)
                        GenerateSummaryTableAllPiles(3, k) = Math.Round(y.MmaxST_YY(MyN), MyI.RoundM)
                        GenerateSummaryTableAllPiles(4, k) = Math.Round(y.MminST_YY(MyN), MyI.RoundM)
                        ' Taking the larger of the value and its absolute value yields the
                        ' magnitude of VmaxST_YY for stage MyN.
                        GenerateSummaryTableAllPiles(5, k) = Math.Round(Math.Max(y.VmaxST_YY(MyN), Math.Abs(y.VmaxST_YY(MyN))), MyI.RoundF)
                        GenerateSummaryTableAllPiles(6, k) = Math.Round(y.PmaxST(MyN), MyI.RoundF)
                        GenerateSummaryTableAllPiles(7, k) = Math.Round(y.STRmaxMST(MyN), 3)
                    Next
                Next

            End If

            Return GenerateSummaryTableAllPiles
        End Function


    End Class


    ''' <summary>
    ''' Creates result structures from the project geometry and runs the per-stage capacity
    ''' calculations. PerformThreading chooses whether segments are processed in parallel tasks.
    ''' </summary>
    Public Class WallPerimeterResultGenerator
        Public Shared PerformThreading As Boolean = True

        ''' <summary>
        ''' Builds one WallPerimeterResults per perimeter in P3.WallPerimeters. Each one records its
        ''' loop index, so WallPerimeterIndex matches the perimeter's position.
        ''' </summary>
        Public Shared Function GenerateFromProject3D(ByRef P3 As Project3D_Deep, ByVal GenerateAllItems As Boolean) As List(Of WallPerimeterResults)
            GenerateFromProject3D = New List(Of WallPerimeterResults)
            For i = 0 To P3.WallPerimeters.Count - 1
                Dim MyWPinit As WallPerimeterResults = GenerateFromWallPerimeter(P3.WallPerimeters(i), i, P3, GenerateAllItems)
                If Not MyWPinit Is Nothing Then GenerateFromProject3D.Add(MyWPinit)
            Next
        End Function

        ''' <summary>
        ''' Creates one WallSegmentResults per segment. Each result gets either one representative
        ''' item, evenly spaced items, or one item per real wall item, depending on useSingleSection
        ''' and GenerateAllItems.
        ''' </summary>
        Public Shared Function GenerateFromWallPerimeter(ByRef wp As WallPerimeter, ByRef iWP As Integer, ByRef P3 As Project3D_Deep, ByVal GenerateAllItems As Boolean) As WallPerimeterResults
            GenerateFromWallPerimeter = New WallPerimeterResults

            With GenerateFromWallPerimeter
                .WallPerimeterTag = wp.Tag
                .WallPerimeterIndex = iWP

                For i = 0 To wp.SEGS.Count - 1
                    ' Any exception while building a segment is swallowed, and that segment is not
                    ' added. RES can therefore hold fewer entries than wp.SEGS, which is why each
                    ' entry stores its own WallSegmentIndex.
                    Try

                        Dim wsi As WallSegment = wp.SEGS(i), NewWallSegmentResults As New WallSegmentResults
                        NewWallSegmentResults.WallSegmentTAG = wp.SEGS(i).Tag
                        NewWallSegmentResults.WallSegmentIndex = i

                        Dim StartPosition As NODE = wsi.GetStartVertexDX(P3.NODES, P3.NODES_VAR, True, P3), EndPosition As NODE = wsi.GetEndVertexDX(P3.NODES, P3.NODES_VAR, True)

                        Dim dsIndex As Integer = wsi.GetDSindex(P3.WallPerimeters(iWP))

                        ' The segment's item setting is the default. When a segment Dx exists, its
                        ' useSingleSection value wins and is written back into wsi.Items, so this
                        ' method also changes the model.
                        Dim useSingleSection As Boolean = wsi.Items.useSingleSection
                        Dim wsdx As WallSegmentDx = wsi.GetSegmentDx(Project3D)
                        If Not wsdx Is Nothing Then
                            useSingleSection = wsdx.useSingleSection
                            wsi.Items.useSingleSection = useSingleSection
                        End If

                        If useSingleSection = True Then

                            Dim whichwall As Integer = wsi.WallIndex
                            ' Base wall lengths at the segment's start and end. They feed the item
                            ' length L, either as an average or by position along the segment.
                            Dim x1m As Double = wsi.ReturnBaseWallLength(P3.WallPerimeters(iWP), Project3D.DesignSections)
                            Dim x2m As Double = wsi.ReturnBaseWallLengthEND(P3.WallPerimeters(iWP), Project3D.DesignSections)
                            Dim whichWallSectionIndex = wsi.ReturnWallSegmentWallSectionIndex(wp, P3.DesignSections)

                            ' With GenerateAllItems off, one item at the segment midpoint stands
                            ' for the whole segment. Its x, y, top and L are the averages of the
                            ' start and end values, and its tributary width S is the full section
                            ' spacing.
                            If (GenerateAllItems = False) Then
                                Dim singleitem As New WallBeamResults
                                singleitem.WallItemIndex = 0
                                singleitem.x = 0.5 * (StartPosition.X + EndPosition.X)
                                singleitem.y = 0.5 * (StartPosition.Y + EndPosition.Y)
                                singleitem.Top = 0.5 * (StartPosition.Z + EndPosition.Z)
                                singleitem.L = 0.5 * (x1m + x2m)
                                singleitem.WallSectionIndex = whichWallSectionIndex
                                singleitem.S = P3.WallSections(whichWallSectionIndex).S
                                singleitem.Is3D = True
                                NewWallSegmentResults.RES.Add(singleitem)
                            Else

                                ' Items are placed every S0 along the plan length starting at 0.
                                ' The first item's width is S0 / 2 and every later item's width is
                                ' S0. For example, a length of 10 with S0 = 3 gives items at 0, 3,
                                ' 6 and 9 with widths 1.5, 3, 3 and 3.
                                Dim totallength As Double = Node_DistancePlan(StartPosition, EndPosition)
                                Dim S0 As Double = P3.WallSections(whichWallSectionIndex).S

                                Dim dS_Half As Double = S0 / 2
                                For x = 0 To totallength Step S0
                                    Dim singleItem As New WallBeamResults
                                    Dim MiddleNode As New NODE(False)
                                    Find_NodeBetweenNodes(StartPosition, EndPosition, x, MiddleNode, False)
                                    singleItem.x = MiddleNode.X
                                    singleItem.y = MiddleNode.Y
                                    ' Top elevation and length at plan distance x are taken from
                                    ' the start and end values over the range 0 to totallength.
                                    singleItem.Top = Find_VALinBetweenX(x, 0, StartPosition.Z, totallength, EndPosition.Z)
                                    singleItem.L = (Find_VALinBetweenX(x, 0, x1m, totallength, x2m))
                                    singleItem.WallSectionIndex = whichWallSectionIndex
                                    singleItem.WallItemIndex = 0
                                    singleItem.S = dS_Half
                                    singleItem.Is3D = True
                                    NewWallSegmentResults.RES.Add(singleItem)
                                    ' After the first pass, dS_Half is set to the full spacing, so
                                    ' only the item at x = 0 keeps the half width.
                                    dS_Half = S0
                                Next
                            End If
                        Else
                            ' Without a single section, items follow the actual top and bottom
                            ' positions of the wall items. This requires at least one top
                            ' position. The bottom positions and the Items list must be at least
                            ' as long, otherwise the indexing throws and the segment is dropped by
                            ' the Catch.
                            Dim TopPositions As New List(Of NODE)
                            TopPositions = wsi.GetWallItemPositionTop(P3, False, False)

                            Dim BottomPositions As New List(Of NODE)
                            BottomPositions = wsi.GetWallItemPositionBottom(P3, False, False)


                            ' preddist starts as the plan distance from the segment start to the
                            ' first item. The first item's width therefore includes the whole
                            ' length from the start to that item.
                            Dim preddist As Double = Node_DistancePlan(StartPosition, TopPositions(0))
                            Dim whichWallSectionIndex = wsi.ReturnWallSegmentWallSectionIndex(wp, P3.DesignSections)
                            Dim Items As List(Of WallItemDx) = wsi.GetItemList(P3)
                            Dim wds As WallSegmentDx = wsi.GetSegmentDx(P3)
                            ' Each item except the last gets a width equal to preddist plus half
                            ' the gap to the next item, and that half gap becomes the next item's
                            ' preddist. For example, with a start offset of 1 and gaps of 2, every
                            ' item gets a width of 2.
                            For j = 0 To TopPositions.Count - 2
                                Dim newdist As Double = Node_DistancePlan(TopPositions(j), TopPositions(j + 1))
                                newdist /= 2
                                Dim singleItem As New WallBeamResults
                                singleItem.x = TopPositions(j).X
                                singleItem.y = TopPositions(j).Y
                                singleItem.Top = TopPositions(j).Z
                                ' The item length is the vertical distance between the item's top
                                ' and bottom positions.
                                singleItem.L = TopPositions(j).Z - BottomPositions(j).Z
                                singleItem.WallSectionIndex = whichWallSectionIndex

                                Dim ItemSCTAG As String = Items(j).GetSectionTag
                                ' When the item's own section tag matches a wall section, that
                                ' section is used. Otherwise the item falls back to the segment's
                                ' section index, which was already assigned above.
                                Dim ItemSCindex As Integer = GetWallSectionIndexByTag(P3.WallSections, ItemSCTAG)
                                singleItem.WallItemIndex = j
                                If ItemSCindex >= 0 Then
                                    singleItem.WallSectionIndex = ItemSCindex
                                Else
                                    singleItem.WallSectionIndex = whichWallSectionIndex
                                End If


                                singleItem.Is3D = True
                                singleItem.S = preddist + newdist
                                NewWallSegmentResults.RES.Add(singleItem)
                                preddist = newdist
                            Next

                            ' The last item is handled outside the loop. Its width is the half gap
                            ' from the previous item plus the full plan distance from it to the
                            ' segment end.
                            Dim iend = TopPositions.Count - 1
                            Dim newdist2 As Double = Node_DistancePlan(TopPositions(iend), EndPosition)
                            Dim finalItem As New WallBeamResults
                            finalItem.x = TopPositions(iend).X
                            finalItem.y = TopPositions(iend).Y
                            finalItem.Top = TopPositions(iend).Z
                            finalItem.L = TopPositions(iend).Z - BottomPositions(iend).Z
                            finalItem.WallSectionIndex = whichWallSectionIndex
                            finalItem.WallItemIndex = iend
                            finalItem.Is3D = True

                            Dim ItemSCTAG2 As String = Items(iend).GetSectionTag
                            Dim ItemSCindex2 As Integer = GetWallSectionIndexByTag(P3.WallSections, ItemSCTAG2)
                            If ItemSCindex2 >= 0 Then
                                finalItem.WallSectionIndex = ItemSCindex2
                            Else
                                finalItem.WallSectionIndex = whichWallSectionIndex
                            End If

                            finalItem.S = preddist + newdist2
                            NewWallSegmentResults.RES.Add(finalItem)
                        End If

                        .RES.Add(NewWallSegmentResults)

                    Catch exm As Exception

                    End Try
                Next
            End With
        End Function


        ''' <summary>
        ''' Runs the capacity calculation for every segment result in P3.WallResultsFEM3D_STR over
        ''' stages 0 to nST, then computes the envelopes. A non-negative nStages overrides the
        ''' project's maximum stage count.
        ''' </summary>
        Public Shared Sub CalculateCapacitieisForAllWallSegs3D(ByRef P3 As Project3D_Deep, Optional nStages As Integer = -1)
            Dim LOGlist As New List(Of String)

            Dim nST As Integer = P3.MaxNumberOfStages
            If (nStages >= 0) Then nST = nStages

            ' In threaded mode each non-null segment gets its own task. Task.WaitAll blocks until
            ' all tasks finish and rethrows their failures as an AggregateException, so the
            ' envelope step below runs only after every task has completed successfully.
            If (PerformThreading = True) Then
                Dim ListOfTasks As New List(Of Task)
                For Each wpr In P3.WallResultsFEM3D_STR

                    If Not wpr Is Nothing Then
                        For Each Zseg In wpr.RES

                            If Not Zseg Is Nothing Then
                                ListOfTasks.Add(Task.Run(Sub() CalculateCapacitiesForWallSegmentResults(Zseg, Project3D, wpr.WallPerimeterIndex, nST)))
                            End If
                        Next
                    End If
                Next
                Task.WaitAll(ListOfTasks.ToArray)
            Else
                ' The sequential path records the exception text and then rethrows it unchanged.
                ' The first failing segment therefore stops the whole run.
                For Each wpr In P3.WallResultsFEM3D_STR
                    If Not wpr Is Nothing Then
                        For Each Zseg In wpr.RES
                            If Not Zseg Is Nothing Then
                                Try
                                    CalculateCapacitiesForWallSegmentResults(Zseg, P3, wpr.WallPerimeterIndex, nST)
                                Catch ex As Exception
                                    LOGlist.Add(ex.ToString)
                                    Throw
                                End Try
                            End If
                        Next
                    End If
                Next
            End If

            nST = P3.MaxNumberOfStages
            If (nStages >= 0) Then nST = nStages
            ' Envelopes are computed only after all capacities exist, because Calculate_Envelopes
            ' reads the per-stage results those calculations produce.
            WallPerimeterResults.SetMaxMinResults(nST, P3.GeneralInfo, P3.WallResultsFEM3D_STR)

        End Sub

        ''' <summary>
        ''' Computes moment and shear capacities of every item in one segment result for each active
        ''' stage from 0 to nST. It uses the segment's design section, or design section 0 when the
        ''' segment has none.
        ''' </summary>
        Public Shared Sub CalculateCapacitiesForWallSegmentResults(ByRef o As WallSegmentResults, ByRef P3 As Project3D_Deep, ByRef iWP As Integer, ByRef nST As Integer)
            Dim wp As WallPerimeter = P3.WallPerimeters(iWP)
            Dim ws As WallSegment = wp.SEGS(o.WallSegmentIndex)
            Dim dsIndex As Integer = ws.GetDSindex(wp)
            Dim DS As DesignSection
            If (dsIndex >= 0) Then
                DS = P3.DesignSections(dsIndex)
            Else
                DS = P3.DesignSections(0)
            End If

            Dim iCurrentStaging As Integer = 0
            Dim SURFC As Surface3D = Surface3D.returnFromPerimeterIndex(iWP, P3.Surfaces3D, 1)
            Dim SURF0 As Surface3D = P3.Surfaces3D(0)
            Dim uSC As General_SoilCode = New General_SoilCode(0)
            Dim ucode As Integer = DS.Return_CurrentUserSoilCode()

            For Each rres In o.RES
                ' Items with element results get their per-stage result arrays sized to the
                ' element upper bound by nST, along with a matching DoNotUseBaseWall array. Items
                ' without EL are skipped here and in the stage loop.
                If Not rres.EL Is Nothing Then
                    Dim niMax As Integer = rres.EL.GetUpperBound(0)
                    rres.RedimXMLresults(niMax, nST)
                    rres.DoNotUseBaseWall = New Boolean(niMax, nST) {}
                End If
            Next

            For [iS] = 0 To nST
                ' Inactive stages are skipped, so their result slots keep whatever the redimension
                ' left in them.
                If ws.IsActive([iS]) Then

                    Dim _MYSTAGE As New Stage
                    ' Project stages beyond the design section's count reuse its last stage. For
                    ' example, with iS = 5 and GetNumberOfStages = 3, stage 3 is used.
                    Dim iIndexST As Integer = Math.Min([iS], DS.GetNumberOfStages)
                    DS.Staging(iCurrentStaging).S(iIndexST).Copy(_MYSTAGE, False, True, True, True)

                    ' The wall factor comes from the staging first and then from the temporary
                    ' user soil code. When both enable it, the soil code value wins because it is
                    ' checked last.
                    Dim FS_RE As Double = 1
                    Dim does_use_reduction_FS As Boolean = False
                    If DS.Staging(0).S(iIndexST).UseWallFS = True Then
                        does_use_reduction_FS = True
                        FS_RE = DS.Staging(0).S(iIndexST).FS_STR_Wall
                    End If

                    DS.Return_TempUserCode(iIndexST, ucode, uSC)
                    If uSC.S(0).UseWallFS = True Then
                        does_use_reduction_FS = True
                        FS_RE = uSC.S(0).F_Wall
                    End If

                    For Each rres In o.RES
                        If Not rres.EL Is Nothing Then
                            ' When the perimeter has a surface, the stage's right surface level is
                            ' set to the surface elevation at the item's plan position for stage
                            ' iS. The left surface's last point is set to the item top. _MYSTAGE
                            ' is shared by all items in a stage, so each item overwrites these
                            ' values before its own calculation.
                            If (SURFC IsNot Nothing) Then

                                Dim NewX As Double = SURFC.GetElevationAtXY(rres.x, rres.y, [iS])
                                _MYSTAGE.SurfaceR(0).Y = NewX
                                _MYSTAGE.SurfaceL(_MYSTAGE.SurfaceL.GetUpperBound(0)).Y = rres.Top
                            End If

                            Dim W0 As New WallInstance
                            ' The wall instance starts from the staging wall and then takes this
                            ' item's top, length and section index. REALWsection is filled from
                            ' the item's own section rather than the staging wall.
                            DS.Staging(iCurrentStaging).MyWall.Copy(W0, False)
                            W0.Top = rres.Top
                            W0.L = rres.L
                            W0.UseRT_Wall = False
                            W0.MyWallIndex = rres.WallSectionIndex
                            Dim REALWsection As New Wall
                            CopyWallSection(P3.WallSections(rres.WallSectionIndex), REALWsection, True, True, True)

                            Dim newUL As New WallUnbracedLengthTemporary
                            ' The unbraced length data is built from this item, stage, segment and
                            ' section before the moment calculation, which receives it as newUL.
                            newUL.SetFromWallSegment3D(rres, _MYSTAGE, [iS], ws, iWP, o.WallSegmentIndex, P3, REALWsection)

                            Update_WallCapacity_M(rres, Nothing, [iS], P3.GeneralInfo, W0, _MYSTAGE, DS, P3.Concrete, P3.RebarSteel, does_use_reduction_FS, FS_RE, REALWsection, False, P3, newUL, 0)

                            '----shear MUST COME SECOND CAUSE U3 M2 use computed permanent forces
                            Update_WallCapacity_V(REALWsection,
                                            Nothing,
                                            [iS],
                                            DS,
                                            iCurrentStaging,
                                            does_use_reduction_FS, FS_RE,
                                            DS.ConcCodeIndex, rres, False,
                                            P3, Nothing)

                        End If
                    Next
                End If
            Next

        End Sub

    End Class

End Module
