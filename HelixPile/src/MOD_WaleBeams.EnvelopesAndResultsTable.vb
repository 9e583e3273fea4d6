' Reads a waler beam's stored definition from a delimited text record, folds its per-stage results
' into envelope maxima, merges those maxima across lists of beams into global envelopes, and lays
' the per-stage results out as a string table for a DataGridView. The IsActive flags filled by
' FromString fix the number of stages, and they decide which stages count in the envelopes and the
' table. SetInitialGlobalEnvelopes seeds the Global fields from one list. SetGlobalEnvelope then
' merges each further list, which must keep the same beam order. GenerateGrid builds the table
' through CreateResultsTable and copies it cell by cell into the grid.
Partial Module MOD_WaleBeams
    Partial Class WaleBeam
        '--properties
        '-------------------------------------------------------------------------------------------------------
        '----------------calculations/results --------------------------
        '------------------------------------------------------
        '--
        Public Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            ' Fields are taken in a fixed order from e1, with nST passed by reference between
            ' calls, so the order of these assignments is the record layout. Inserting or moving a
            ' line shifts every later field. The string results are converted implicitly to each
            ' property's type.
            Name = GetTextToCharNew(e1, nST, D)
            x = GetTextToCharNew(e1, nST, D)
            z = GetTextToCharNew(e1, nST, D)
            Angle = GetTextToCharNew(e1, nST, D)
            TypeUnbracedY = GetTextToCharNew(e1, nST, D)
            LunbracedY = GetTextToCharNew(e1, nST, D)
            LuserY = GetTextToCharNew(e1, nST, D)
            Ntype = GetTextToCharNew(e1, nST, D)
            Npercent = GetTextToCharNew(e1, nST, D)
            Nuser = GetTextToCharNew(e1, nST, D)
            BaseType = GetTextToCharNew(e1, nST, D)
            IsPointLoad = GetTextToCharNew(e1, nST, D)
            Index = GetTextToCharNew(e1, nST, D)
            ' The extra field exists only in records written at version 8.18 or later. For older
            ' files it is not read, so the following fields stay aligned.
            If MyVER >= 8.18 Then tempXface = GetTextToCharNew(e1, nST, D)
            Wallindex = GetTextToCharNew(e1, nST, D)
            ' From here on the delimiter is a carriage return rather than D. This relies on the
            ' line ending that ReadFileLineAndResetN appends to each line it reads.
            Supportindex = GetTextToCharNew(e1, nST, ControlChars.Cr)
            Dim NumST As Integer = GetTextToCharNew(e1, nST, ControlChars.Cr)
            ' The loop below runs from 0 to NumST, which is NumST + 1 flags. IsActive must
            ' therefore hold at least NumST + 1 entries after this reset. For example, NumST = 3
            ' reads four flags for stages 0 to 3.
            ResetInputStages(NumST)
            For i = 0 To NumST
                IsActive(i) = GetTextToCharNew(e1, nST, ControlChars.Cr)
            Next
            ' Records from version 12.49 onward carry the section type. That field may be an older
            ' boolean text or a number: "true" in any case gives 1, "false" gives 0, and any other
            ' text such as "2" is converted directly. Older records default to 0.
            If MyVER >= 12.49 Then
                Dim TypeCHAR As String = GetTextToCharNew(e1, nST, ControlChars.Cr)
                Select Case TypeCHAR.ToUpper
                    Case "TRUE"
                        WalerSectionType = 1
                    Case "FALSE"
                        WalerSectionType = 0
                    Case Else
                        WalerSectionType = TypeCHAR
                End Select
            Else
                WalerSectionType = 0
            End If
        End Sub
        ''' <summary>
        ''' LineInput reads the next line of the open file number nFILE. vbNewLine is appended so
        ''' the carriage-return-delimited fields at the end of the line still find their terminator.
        ''' Resetting n makes the next parse start at the beginning of the new line.
        ''' </summary>
        Public Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) + vbNewLine
            n = 0
        End Sub
        ''' <summary>
        ''' Rebuilds this beam's envelope from its per-stage arrays: the largest stress checks, the
        ''' largest absolute moments and shears, and the largest absolute axial force. Inactive
        ''' stages are ignored, so a beam with no active stage keeps all maxima at 0.
        ''' </summary>
        Public Sub SetEnvelopeStages()
            'get stages with max stress check
            'USE ONLY FOR STAGES AND NOT FOR COMBINANIONS!!
            StressCheckMmax = 0.0 : StressCheckmax = 0.0 : StressCheckVmax = 0.0
            MxxMax = 0.0 : MyyMax = 0.0 : VxxMax = 0.0 : VyyMax = 0.0 : Pmax = 0.0
            ' Any exception, such as a result array shorter than IsActive, ends the scan silently.
            ' Maxima gathered up to that stage are kept.
            Try
                Dim n As Integer = IsActive.GetUpperBound(0)
                Dim temp As Double, Smax As Double
                ' iSTmaxCHK ends as the stage whose worst check (axial, moment or shear) is
                ' largest. temp starts at 0, so the first active stage always qualifies. Ties go
                ' to the later stage because of >=. For example, stage 0 with checks (0.4, 0.6,
                ' 0.2) gives 0.6, then stage 1 with (0.6, 0.3, 0.1) also gives 0.6, so iSTmaxCHK
                ' becomes 1.
                iSTmaxCHK = 0
                For i = 0 To n
                    If IsActive(i) = True Then
                        StressCheckMmax = Math.Max(StressCheckMmax, StressCheckM(i))
                        StressCheckmax = Math.Max(StressCheckmax, StressCheck(i))
                        StressCheckVmax = Math.Max(StressCheckVmax, StressCheckV(i))
                        Smax = Math.Max(StressCheck(i), StressCheckM(i))
                        Smax = Math.Max(Smax, StressCheckV(i))
                        If (Smax >= temp) Then
                            temp = Smax : iSTmaxCHK = i
                        End If
                        'momentMaxs
                        MxxMax = Math.Max(MxxMax, Math.Abs(Mxx(i)))
                        ' The moment envelope takes the larger absolute value of the span moment
                        ' and the support moment in each direction. The sign of the governing
                        ' value is not kept.
                        MxxMax = Math.Max(MxxMax, Math.Abs(MxLLsup(i)))
                        MyyMax = Math.Max(MyyMax, Math.Abs(Myy(i)))
                        MyyMax = Math.Max(MyyMax, Math.Abs(MyLLsup(i)))
                        'shears max:
                        VxxMax = Math.Max(VxxMax, Math.Abs(Vxx(i)))
                        VyyMax = Math.Max(VyyMax, Math.Abs(Vyy(i)))
                        'pmax (should it be along xx?)I don't think so)
                        Pmax = Math.Max(Pmax, Math.Abs(P(i)))
                        MyyMax = Math.Max(MyyMax, Math.Abs(MyLLsup(i)))
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Applies the per-beam envelope to each beam in W. Each call has its own Try, so a failure
        ''' on one beam does not stop the others. An empty list does nothing.
        ''' </summary>
        Public Sub SetEnvelopeStages(ByRef W As List(Of WaleBeam))
            If (W.Count = 0) Then
            Else
                Try
                    For i = 0 To W.Count - 1
                        Try
                            W.Item(i).SetEnvelopeStages()
                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Copies each beam's current envelope into its Global fields. This starts a global
        ''' envelope that later SetGlobalEnvelope calls can only raise, so it must run on the first
        ''' list before any merge.
        ''' </summary>
        Public Sub SetInitialGlobalEnvelopes(ByRef W1 As List(Of WaleBeam))
            'to be called for every wall mesh beam group for a global envelope stages
            If (W1.Count = 0) Then
            Else
                For i = 0 To W1.Count - 1
                    W1(i).StressCheckmaxGlobal = W1(i).StressCheckmax
                    W1(i).StressCheckMmaxGlobal = W1(i).StressCheckMmax
                    W1(i).StressCheckVmaxGlobal = W1(i).StressCheckVmax
                    W1(i).PmaxGlobal = W1(i).Pmax
                    W1(i).MxxMaxGlobal = W1(i).MxxMax
                    W1(i).VxxMaxGlobal = W1(i).VxxMax
                    W1(i).MyyMaxGlobal = W1(i).MyyMax
                    W1(i).VyyMaxGlobal = W1(i).VyyMax
                Next
            End If
        End Sub
        ''' <summary>
        ''' W2 is matched to W1 by list position, so both lists must hold the same beams in the same
        ''' order. If W2 is shorter, the exception ends the loop, and only the beams already visited
        ''' are updated.
        ''' </summary>
        Public Sub SetGlobalEnvelope(ByRef W1 As List(Of WaleBeam), ByRef W2 As List(Of WaleBeam))
            'to be called for every wall mesh beam group for a global envelope stages
            'by inserting W2 to W1 (check which is maximum)
            If (W1.Count = 0) Then
            Else
                Try
                    For i = 0 To W1.Count - 1
                        ' Each global value keeps the larger of the running global and W2's stage
                        ' envelope. For example, a global Pmax of 120 merged with a W2 Pmax of 150
                        ' becomes 150, and a later 130 leaves it at 150.
                        W1(i).StressCheckmaxGlobal = Math.Max(W1(i).StressCheckmaxGlobal, W2(i).StressCheckmax)
                        W1(i).StressCheckMmaxGlobal = Math.Max(W1(i).StressCheckMmaxGlobal, W2(i).StressCheckMmax)
                        W1(i).StressCheckVmaxGlobal = Math.Max(W1(i).StressCheckVmaxGlobal, W2(i).StressCheckVmax)
                        W1(i).PmaxGlobal = Math.Max(W1(i).PmaxGlobal, W2(i).Pmax)
                        W1(i).MxxMaxGlobal = Math.Max(W1(i).MxxMaxGlobal, W2(i).MxxMax)
                        W1(i).VxxMaxGlobal = Math.Max(W1(i).VxxMaxGlobal, W2(i).VxxMax)
                        W1(i).MyyMaxGlobal = Math.Max(W1(i).MyyMaxGlobal, W2(i).MyyMax)
                        W1(i).VyyMaxGlobal = Math.Max(W1(i).VyyMaxGlobal, W2(i).VyyMax)
                    Next
                Catch ex As Exception
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Fills S column-first: the first index is the column and the second is the row. Row 0
        ''' holds the headers, and row i + 1 holds stage i. Me.Index selects this beam's section in
        ''' WLS. The layout is chosen by WalerSectionType and, for type 0, by the section's own
        ''' Type. Values that match no case leave S as it was passed in.
        ''' </summary>
        Public Sub CreateResultsTable(ByRef S(,) As String, ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation)
            Dim ii As Integer = Me.Index
            Dim n As Integer = IsActive.GetUpperBound(0)
            Dim j As Integer
            Dim UnitF As String = MyI.UnitF
            Dim UnitM As String = MyI.UnitM
            Dim UnitL As String = MyI.UnitL

            Select Case WalerSectionType
                Case 0
                    Select Case WLS(ii).Type
                        Case 0
                            ' With n as IsActive's upper bound there are n + 1 stages plus a
                            ' header row. For example, n = 3 gives S(12, 4), which is 13 columns
                            ' by 5 rows.
                            ReDim S(12, n + 1)
                            S(0, 0) = "Stage"
                            S(1, 0) = " Paxial " + UnitF
                            S(2, 0) = "MspanXX " + UnitM
                            S(3, 0) = "MsupXX " + UnitM
                            S(4, 0) = "MspanYY " + UnitM
                            S(5, 0) = "MsupYY " + UnitM
                            S(6, 0) = "Vxx " + UnitF
                            S(7, 0) = "Vyy " + UnitF
                            S(8, 0) = "Lunbraced " + UnitL
                            S(9, 0) = "Stress Check "
                            S(10, 0) = " Pcap " + UnitF
                            S(11, 0) = " Mxcap " + UnitM
                            S(12, 0) = " Mycap " + UnitM
                            For i = 0 To n
                                j = i + 1
                                ' The stage label is written for every stage. Inactive stages get
                                ' "N/A" in all other columns, so the grid keeps one row per stage.
                                S(0, j) = "Stage: " + CStr(i)
                                If (IsActive(i) = True) Then
                                    ' Forces round to the project's RoundF places and moments to
                                    ' RoundM places. Shears, unbraced length and stress checks
                                    ' always round to 3 places.
                                    S(1, j) = CStr(Math.Round(P(i), MyI.RoundF))
                                    S(2, j) = CStr(Math.Round(Mxx(i), MyI.RoundM))
                                    S(3, j) = CStr(Math.Round(MxLLsup(i), MyI.RoundM))
                                    S(4, j) = CStr(Math.Round(Myy(i), MyI.RoundM))
                                    S(5, j) = CStr(Math.Round(MyLLsup(i), MyI.RoundM))
                                    S(6, j) = CStr(Math.Round(Vxx(i), 3))
                                    S(7, j) = CStr(Math.Round(Vyy(i), 3))
                                    S(8, j) = CStr(Math.Round(LunbracedY, 3))
                                    S(9, j) = CStr(Math.Round(StressCheck(i), 3))
                                    S(10, j) = CStr(Math.Round(PULT(i), MyI.RoundF))
                                    S(11, j) = CStr(Math.Round(MxULT(i), MyI.RoundM))
                                    S(12, j) = CStr(Math.Round(MxULT(i), MyI.RoundM))
                                Else
                                    S(1, j) = "N/A" : S(2, j) = "N/A" : S(3, j) = "N/A" : S(4, j) = "N/A" : S(5, j) = "N/A" : S(6, j) = "N/A" : S(7, j) = "N/A" : S(8, j) = "N/A" : S(9, j) = "N/A" : S(10, j) = "N/A" : S(11, j) = "N/A" : S(12, j) = "N/A"
                                End If
                            Next
                        Case 1
                            ' This layout has 21 columns. The extra columns show separate
                            ' capacities, moment capacities and safety factors at span and at
                            ' support.
                            ReDim S(20, n + 1)
                            S(0, 0) = "Stage"
                            S(1, 0) = " Paxial " + UnitF
                            S(2, 0) = "MspanXX " + UnitM
                            S(3, 0) = "MsupXX " + UnitM
                            S(4, 0) = "MspanYY " + UnitM
                            S(5, 0) = "MsupYY " + UnitM
                            S(6, 0) = "Vxx " + UnitF
                            S(7, 0) = "Vyy " + UnitF
                            S(8, 0) = "Lunbraced " + UnitL
                            S(9, 0) = "Stress Check "
                            S(10, 0) = "Stress Check V "
                            S(11, 0) = " Pult,span " + UnitF
                            S(12, 0) = " Pult,sup " + UnitF
                            S(13, 0) = " MxBot,span " + UnitM
                            S(14, 0) = " MxBot,sup " + UnitM
                            S(15, 0) = " MxTop,span " + UnitM
                            S(16, 0) = " MxTop,sup " + UnitM
                            S(17, 0) = "Vcap,span " + UnitF
                            S(18, 0) = " Vcap,sup " + UnitF
                            S(19, 0) = "FS,span "
                            S(20, 0) = " FS,sup "
                            For i = 0 To n
                                j = i + 1
                                S(0, j) = "Stage: " + CStr(i)
                                If (IsActive(i) = True) Then
                                    S(1, j) = CStr(Math.Round(P(i), MyI.RoundF))
                                    S(2, j) = CStr(Math.Round(Mxx(i), MyI.RoundM))
                                    S(3, j) = CStr(Math.Round(MxLLsup(i), MyI.RoundM))
                                    S(4, j) = CStr(Math.Round(Myy(i), MyI.RoundM))
                                    S(5, j) = CStr(Math.Round(MyLLsup(i), MyI.RoundM))
                                    S(6, j) = CStr(Math.Round(Vxx(i), 3))
                                    S(7, j) = CStr(Math.Round(Vyy(i), 3))
                                    S(8, j) = CStr(Math.Round(LunbracedY, 3))
                                    S(9, j) = CStr(Math.Round(StressCheck(i), 3))
                                    S(10, j) = CStr(Math.Round(StressCheckV(i), 3))
                                    ' In SLCHECK, the first index 0 fills the span columns and 1
                                    ' fills the support columns, as the headers show. The second
                                    ' index is the stage.
                                    S(11, j) = CStr(Math.Round(SLCHECK(0, i).Pcap, MyI.RoundF))
                                    S(12, j) = CStr(Math.Round(SLCHECK(1, i).Pcap, MyI.RoundF))

                                    S(13, j) = CStr(Math.Round(SLCHECK(0, i).McapXbot, MyI.RoundM))
                                    S(14, j) = CStr(Math.Round(SLCHECK(1, i).McapXbot, MyI.RoundM))
                                    S(15, j) = CStr(Math.Round(SLCHECK(0, i).McapXtop, MyI.RoundM))
                                    S(16, j) = CStr(Math.Round(SLCHECK(1, i).McapXtop, MyI.RoundM))

                                    S(17, j) = CStr(Math.Round(SLCHECK(0, i).VcapX, MyI.RoundF))
                                    S(18, j) = CStr(Math.Round(SLCHECK(1, i).VcapX, MyI.RoundF))
                                    S(19, j) = CStr(Math.Round(MyFS(i), 3))
                                    S(20, j) = CStr(Math.Round(MyFS(i), 3))
                                Else
                                    S(1, j) = "N/A" : S(2, j) = "N/A" : S(3, j) = "N/A" : S(4, j) = "N/A" : S(5, j) = "N/A" : S(6, j) = "N/A" : S(7, j) = "N/A" : S(8, j) = "N/A" : S(9, j) = "N/A" : S(10, j) = "N/A"
                                    S(11, j) = "N/A" : S(12, j) = "N/A" : S(13, j) = "N/A" : S(14, j) = "N/A" : S(15, j) = "N/A" : S(16, j) = "N/A" : S(17, j) = "N/A" : S(18, j) = "N/A" : S(19, j) = "N/A" : S(20, j) = "N/A"
                                End If
                            Next

                    End Select
                Case 1, 2
                    ' Section types 1 and 2 share the 13-column layout used for an ordinary
                    ' section of type 0.
                    ReDim S(12, n + 1)
                    S(0, 0) = "Stage"
                    S(1, 0) = " Paxial " + UnitF
                    S(2, 0) = "MspanXX " + UnitM
                    S(3, 0) = "MsupXX " + UnitM
                    S(4, 0) = "MspanYY " + UnitM
                    S(5, 0) = "MsupYY " + UnitM
                    S(6, 0) = "Vxx " + UnitF
                    S(7, 0) = "Vyy " + UnitF
                    S(8, 0) = "Lunbraced " + UnitL
                    S(9, 0) = "Stress Check "
                    S(10, 0) = " Pcap " + UnitF
                    S(11, 0) = " Mxcap " + UnitM
                    S(12, 0) = " Mycap " + UnitM
                    For i = 0 To n
                        j = i + 1
                        S(0, j) = "Stage: " + CStr(i)
                        If (IsActive(i) = True) Then
                            S(1, j) = CStr(Math.Round(P(i), MyI.RoundF))
                            S(2, j) = CStr(Math.Round(Mxx(i), MyI.RoundM))
                            S(3, j) = CStr(Math.Round(MxLLsup(i), MyI.RoundM))
                            S(4, j) = CStr(Math.Round(Myy(i), MyI.RoundM))
                            S(5, j) = CStr(Math.Round(MyLLsup(i), MyI.RoundM))
                            S(6, j) = CStr(Math.Round(Vxx(i), 3))
                            S(7, j) = CStr(Math.Round(Vyy(i), 3))
                            S(8, j) = CStr(Math.Round(LunbracedY, 3))
                            S(9, j) = CStr(Math.Round(StressCheck(i), 3))
                            S(10, j) = CStr(Math.Round(PULT(i), MyI.RoundM))
                            S(11, j) = CStr(Math.Round(MxULT(i), MyI.RoundM))
                            S(12, j) = CStr(Math.Round(MxULT(i), MyI.RoundM))
                        Else
                            S(1, j) = "N/A" : S(2, j) = "N/A" : S(3, j) = "N/A" : S(4, j) = "N/A" : S(5, j) = "N/A" : S(6, j) = "N/A" : S(7, j) = "N/A" : S(8, j) = "N/A" : S(9, j) = "N/A" : S(10, j) = "N/A" : S(11, j) = "N/A" : S(12, j) = "N/A"
                        End If
                    Next

            End Select

        End Sub
        ''' <summary>
        ''' The table is rebuilt on every call, and the grid's columns are cleared first, so earlier
        ''' content is replaced rather than appended.
        ''' </summary>
        Public Sub GenerateGrid(ByRef D As DataGridView, ByRef WLS As List(Of WaleSection), ByRef MyI As ProjectInformation)
            Dim S(,) As String = Nothing
            CreateResultsTable(S, WLS, MyI)
            Dim c, r As Integer
            ' c is the last column index and r is the last row index of S. Because row 0 holds
            ' headers, r also equals the number of stage rows.
            c = S.GetUpperBound(0)
            r = S.GetUpperBound(1)
            Dim i, j As Integer 'counters for grid
            D.Columns.Clear()
            For i = 0 To c
                ' Each grid column takes its header text from row 0 of S. The columns are
                ' fixed-width, read-only and unsortable, so grid row order stays equal to stage
                ' order.
                D.Columns.Add("col" + CStr(i), S(i, 0))
                D.Columns(i).Width = 60
                D.Columns(i).ReadOnly = True
                D.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            ' Adding r rows gives exactly one grid row per stage. For example, with 4 stages, r is
            ' 4 and grid rows 0 to 3 are created.
            D.Rows.Add(r) 'wierd:this is the no of rows -1!!!!
            For i = 1 To r
                ' Table row i maps to grid row i - 1, skipping the header row of S.
                j = i - 1
                For k = 0 To c
                    ' The DataGridView indexer takes the column first and then the row, which
                    ' matches the column-first layout of S.
                    D(k, j).Value = S(k, i)
                Next
            Next

        End Sub


    End Class

End Module
