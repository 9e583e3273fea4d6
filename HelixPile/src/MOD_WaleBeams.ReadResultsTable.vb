' Restores a wale beam's stored results from a text results table into a WaleBeam object. Lines
' are read one at a time with ReadFileLineAndResetN, and each line is split into fields by
' GetTextToCharNew, using D between fields and vbCr for the last field. The table gives a row
' count and a layout code first. Per-station rows follow, with columns that depend on the layout
' code, and then four summary lines of maximum and global values. Fields are taken strictly in
' file order, so the reader must match the table column by column.
Imports DeepEx15_3
Imports MathNet.Numerics.Interpolation
Imports DeepEx

Partial Module MOD_WaleBeams


    Sub ReadWalebeamResultsTable(ByRef MyW As WaleBeam, ByRef nC As Integer, ByRef e As String,
                        ByRef MyVER As Double, ByRef D As String, ByRef nFILE As Integer)
        Dim N As Integer
        Dim NP As Integer
        Dim i As Integer
        ' The first line is a heading, and its text is discarded.
        ReadFileLineAndResetN(e, nFILE, nC)
        GetTextToCharNew(e, nC, vbCr)
        Try

            ReadFileLineAndResetN(e, nFILE, nC)
            N = GetTextToCharNew(e, nC, vbCr)
            ' A negative row count jumps to the Catch block, so nothing in MyW is reset or read.
            If N < 0 Then Throw New Exception()
            ReadFileLineAndResetN(e, nFILE, nC)
            NP = GetTextToCharNew(e, nC, vbCr)
            ' Results are cleared and sized from N before any row is stored. Rows are indexed 0
            ' through N, so with N = 3 four rows are read.
            MyW.ResetResults(N)
            ' With any NP other than 0 or 1, no rows are read and the code goes straight to the
            ' summary lines.
            Select Case NP
                Case 0
                    ' Two heading lines come before the rows and are skipped.
                    ReadFileLineAndResetN(e, nFILE, nC)
                    GetTextToCharNew(e, nC, vbCr)
                    ReadFileLineAndResetN(e, nFILE, nC)
                    GetTextToCharNew(e, nC, vbCr)
                    For i = 0 To N
                        ReadFileLineAndResetN(e, nFILE, nC)
                        ' The first column of each row is read and discarded.
                        GetTextToCharNew(e, nC, D)
                        MyW.P(i) = GetTextToCharNew(e, nC, D)
                        MyW.Mxx(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxLLsup(i) = GetTextToCharNew(e, nC, D)
                        MyW.Myy(i) = GetTextToCharNew(e, nC, D)
                        MyW.MyLLsup(i) = GetTextToCharNew(e, nC, D)
                        MyW.Vxx(i) = GetTextToCharNew(e, nC, D)
                        MyW.Vyy(i) = GetTextToCharNew(e, nC, D)
                        MyW.PULT(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxULT(i) = GetTextToCharNew(e, nC, D)
                        MyW.MyULT(i) = GetTextToCharNew(e, nC, D)

                        MyW.StressCheck(i) = GetTextToCharNew(e, nC, D)
                        MyW.StressCheckM(i) = GetTextToCharNew(e, nC, D)
                        ' The last field of a row ends at vbCr rather than at D.
                        MyW.StressCheckV(i) = GetTextToCharNew(e, nC, vbCr)

                    Next
                Case 1
                    ' This layout has the same two heading lines, but each row has more columns
                    ' than layout 0.
                    ReadFileLineAndResetN(e, nFILE, nC)
                    GetTextToCharNew(e, nC, vbCr)
                    ReadFileLineAndResetN(e, nFILE, nC)
                    GetTextToCharNew(e, nC, vbCr)
                    For i = 0 To N
                        ReadFileLineAndResetN(e, nFILE, nC)
                        GetTextToCharNew(e, nC, D)
                        MyW.P(i) = GetTextToCharNew(e, nC, D)
                        MyW.Mxx(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxLLsup(i) = GetTextToCharNew(e, nC, D)
                        MyW.Myy(i) = GetTextToCharNew(e, nC, D)
                        MyW.MyLLsup(i) = GetTextToCharNew(e, nC, D)
                        MyW.Vxx(i) = GetTextToCharNew(e, nC, D)
                        MyW.Vyy(i) = GetTextToCharNew(e, nC, D)
                        MyW.PULT(i) = GetTextToCharNew(e, nC, D)
                        ' Some members are read more than once in a row. Each extra read consumes
                        ' a column so that later fields stay aligned, and only the last value read
                        ' is kept.
                        MyW.PULT(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxALL(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxALL(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxALL(i) = GetTextToCharNew(e, nC, D)
                        MyW.MxALL(i) = GetTextToCharNew(e, nC, D)
                        MyW.VxULT(i) = GetTextToCharNew(e, nC, D)
                        MyW.VxULT(i) = GetTextToCharNew(e, nC, D)
                        MyW.MyFS(i) = GetTextToCharNew(e, nC, D)
                        MyW.MyFS(i) = GetTextToCharNew(e, nC, D)
                        MyW.StressCheck(i) = GetTextToCharNew(e, nC, D)
                        MyW.StressCheckM(i) = GetTextToCharNew(e, nC, D)
                        MyW.StressCheckV(i) = GetTextToCharNew(e, nC, vbCr)

                    Next

            End Select

            ' The writer puts the summary lines once after the rows, whatever the layout.
            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
            ' This line is consumed up to vbCr, and then nC = 0 rewinds the cursor, so the same
            ' text in e is parsed again field by field. The line read just before it is a heading
            ' that is only skipped.
            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
            nC = 0
            MyW.LunbracedY = GetTextToCharNew(e, nC, D)
            MyW.StressCheckmax = GetTextToCharNew(e, nC, D)
            MyW.StressCheckMmax = GetTextToCharNew(e, nC, D)
            MyW.StressCheckVmax = GetTextToCharNew(e, nC, vbCr)

            ' Each of the next summary lines follows the same pattern: it is read once, skipped to
            ' vbCr, and then re-parsed from its start.
            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
            nC = 0
            MyW.iSTmaxCHK = GetTextToCharNew(e, nC, D)
            MyW.MxxMax = GetTextToCharNew(e, nC, D)
            MyW.MyyMax = GetTextToCharNew(e, nC, D)
            MyW.VxxMax = GetTextToCharNew(e, nC, D)
            MyW.VyyMax = GetTextToCharNew(e, nC, D)
            MyW.Pmax = GetTextToCharNew(e, nC, vbCr)

            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
            nC = 0
            ' Global maxima are stored separately from the per-beam maxima read on the previous
            ' line.
            MyW.MxxMaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.MyyMaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.VxxMaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.VyyMaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.PmaxGlobal = GetTextToCharNew(e, nC, vbCr)
            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
            nC = 0
            ' The last summary line holds the three global stress check maxima.
            MyW.StressCheckmaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.StressCheckMmaxGlobal = GetTextToCharNew(e, nC, D)
            MyW.StressCheckVmaxGlobal = GetTextToCharNew(e, nC, vbCr)


        Catch ex As Exception
            ' The exception is not rethrown. One more line is consumed, and the caller continues
            ' with whatever values were already stored in MyW.
            N = -1
            ReadFileLineAndResetN(e, nFILE, nC)
            GetTextToCharNew(e, nC, vbCr)
        End Try
    End Sub


End Module
