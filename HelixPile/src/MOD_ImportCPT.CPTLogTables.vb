' Turns the CPT log's Samples array into string tables and fills that array from a comma-separated
' text record. The import appends one CPTlogPoint per four-field data line, takes each start depth
' from an earlier end depth, and drops rows that match the empty-row pattern. When a Units line is
' met, it converts the points read so far into the project's unit system. The table builders only
' read Samples, writing field values by fixed column position into caller-supplied arrays, so the
' column order here must match whatever consumes those arrays.
Imports HelixPile.MOD_Fundations


Partial Module MOD_ImportCPT
    Partial Public Class CPTlog

        ''' <summary>
        ''' Builds a field-by-sample grid: the first index picks one of 32 fixed fields and the
        ''' second picks the sample, so S(5, 3) is MeanPhi of sample 3. Numbers go into S through
        ''' implicit string conversion, unrounded and formatted by the current culture. Samples must
        ''' hold at least one point, since its upper bound is read directly. The function sets no
        ''' return value, so callers read only S.
        ''' </summary>
        Public Function CreateCPTTable(ByRef S(,) As String)
            'NOTE: I need solid coding practices. Hence I will not parametrize the rest of this function.
            Dim j, iMax As Integer

            iMax = Samples.GetUpperBound(0)
            ' Plain ReDim discards whatever S held, so the grid is rebuilt from scratch on each
            ' call.
            ReDim S(31, iMax)

            For j = 0 To iMax
                S(0, j) = Samples(j).StartDepth
                S(1, j) = Samples(j).EndDepth
                S(2, j) = Samples(j).Color
                S(3, j) = Samples(j).MeanQt 'q_c'
                S(4, j) = Samples(j).MeanFriction
                S(5, j) = Samples(j).MeanPhi
                S(6, j) = Samples(j).MeanSu
                S(7, j) = Samples(j).MeanGamma
                S(8, j) = Samples(j).MeanOCR
                S(9, j) = Samples(j).MeanEs
                S(10, j) = Samples(j).MeanDr
                S(11, j) = Samples(j).MeanN60
                S(12, j) = Samples(j).MeanIc
                S(13, j) = Samples(j).MeanG0
                S(14, j) = Samples(j).MeanKsbt
                S(15, j) = Samples(j).MeanSuRatio
                S(16, j) = Samples(j).MeanM
                S(17, j) = Samples(j).SBTnDescription
                S(18, j) = Samples(j).SBTn
                S(19, j) = Samples(j).StdDevSu
                S(20, j) = Samples(j).StdDevPhi
                S(21, j) = Samples(j).StdDevDr
                S(22, j) = Samples(j).StdDevQt
                S(23, j) = Samples(j).StdDevOCR
                S(24, j) = Samples(j).StdDevN60
                S(25, j) = Samples(j).StdDevM
                S(26, j) = Samples(j).StdDevKsbt
                S(27, j) = Samples(j).StdDevGamma
                S(28, j) = Samples(j).StdDevFriction
                S(29, j) = Samples(j).StdDevG0
                S(30, j) = Samples(j).StdDevSuRatio
                S(31, j) = Samples(j).StdDevEs
            Next

        End Function

        ''' <summary>
        ''' Builds a 12-column raw-data table with optional one- or two-row headers above one row
        ''' per sample. With 50 samples and a two-row header, iMax is 49 and S becomes S(11, 51):
        ''' header rows at 0 and 1, data in rows 2 to 51.
        ''' </summary>
        Public Sub CreateCPTGeneralTable(ByRef S(,) As String, ByRef OptIncludeHeaders As Boolean, ByRef SingleRowHeader As Boolean,
                                         ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim j, iMax, iSDirect As Integer
            ' HdrOffset is the number of header rows, so both the array size and the first data
            ' row shift by it.
            Dim HdrOffset As Integer = 0

            ' Starting at -1 lets an empty or Nothing Samples size S to the header rows alone and
            ' skip the data loop.
            iMax = -1
            ' iSDirect is the last written row; every block increments it before writing, so rows
            ' fill downward in order.
            iSDirect = -1

            If OptIncludeHeaders Then
                If SingleRowHeader Then
                    HdrOffset = 1
                Else
                    HdrOffset = 2
                End If
            End If

            If Not Samples Is Nothing Then
                iMax = Samples.GetUpperBound(0)
            End If

            'NOTE: I need solid coding practices. Hence I will not parametrize the rest of this function.
            ReDim Preserve S(11, iMax + HdrOffset)

            ' In the two-row form only columns 0 to 4 of the name row are written; columns 5 to 11
            ' keep whatever S already held there, which is Nothing for a new array.
            If OptIncludeHeaders Then
                If Not SingleRowHeader Then
                    iSDirect += 1
                    S(0, iSDirect) = "Depth"
                    S(1, iSDirect) = "qc"
                    S(2, iSDirect) = "fs"
                    S(3, iSDirect) = "u2"
                    S(4, iSDirect) = "qt"

                    iSDirect += 1
                    ' UnitL labels the depth column and UnitS labels every pressure column, taken
                    ' from the project settings passed in MyI.
                    S(0, iSDirect) = "(" & MyI.UnitL & ")"
                    S(1, iSDirect) = "(" & MyI.UnitS & ")"
                    S(2, iSDirect) = "(" & MyI.UnitS & ")"
                    S(3, iSDirect) = "(" & MyI.UnitS & ")"
                    S(4, iSDirect) = "(" & MyI.UnitS & ")"
                    ' Columns 5 to 11 are dimensionless ratios, so their unit row shows a dash.
                    S(5, iSDirect) = "-"
                    S(6, iSDirect) = "-"
                    S(7, iSDirect) = "-"
                    S(8, iSDirect) = "-"
                    S(9, iSDirect) = "-"
                    S(10, iSDirect) = "-"
                    S(11, iSDirect) = "-"

                Else
                    iSDirect += 1
                    S(0, iSDirect) = "Depth (" & MyI.UnitL & ")"
                    S(1, iSDirect) = "qc (" & MyI.UnitS & ")"
                    S(2, iSDirect) = "fs (" & MyI.UnitS & ")"
                    S(3, iSDirect) = "u2 (" & MyI.UnitS & ")"
                    S(4, iSDirect) = "qt (" & MyI.UnitS & ")"
                    S(5, iSDirect) = "Rf"
                    S(6, iSDirect) = "Qt"
                    S(7, iSDirect) = "Qtn"
                    S(8, iSDirect) = "Du"
                    S(9, iSDirect) = "Bq"
                    S(10, iSDirect) = "Fr"
                    S(11, iSDirect) = "St"

                End If


            End If

            ' Pressure columns get one decimal more than the project setting: RoundF 2 rounds qc
            ' 1.23456 to 1.235. Math.Round throws unless RF lies in 0 to 15.
            Dim RF As Integer = MyI.RoundF + 1

            If iMax >= 0 Then
                For j = 0 To iMax
                    iSDirect += 1
                    ' Depth here is EndDepth at a fixed three decimals, the same as in
                    ' CreateCPTTableRawDataRow.
                    S(0, iSDirect) = Math.Round(Samples(j).EndDepth, 3)
                    S(1, iSDirect) = Math.Round(Samples(j).MyData.qc, RF)
                    S(2, iSDirect) = Math.Round(Samples(j).MyData.fs, RF)
                    S(3, iSDirect) = Math.Round(Samples(j).MyData.u2, RF)
                    S(4, iSDirect) = Math.Round(Samples(j).MyData.qt, RF)
                    S(5, iSDirect) = Math.Round(Samples(j).MyData.Rf, 3)
                    S(6, iSDirect) = Math.Round(Samples(j).MyData.Q_t, 3)
                    S(7, iSDirect) = Math.Round(Samples(j).MyData.Q_tn, 3)
                    S(8, iSDirect) = Math.Round(Samples(j).MyData.D_u, 3)
                    S(9, iSDirect) = Math.Round(Samples(j).MyData.Bq, 3)
                    S(10, iSDirect) = Math.Round(Samples(j).MyData.Fratio, 3)
                    S(11, iSDirect) = Math.Round(Samples(j).MyData.St, 3)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills S with one 12-column row for sample j, using the same columns and rounding as a
        ''' data row of CreateCPTGeneralTable, so a caller can write rows one at a time. j must be a
        ''' valid index into Samples. S is rebuilt with ReDim on each call.
        ''' </summary>
        Public Function CreateCPTTableRawDataRow(ByRef S() As String, ByRef j As Integer, ByRef DoRound As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim RF As Integer = MyI.RoundF + 1
            ReDim S(11)

            S(0) = Math.Round(Samples(j).EndDepth, 3)
            S(1) = Math.Round(Samples(j).MyData.qc, RF)
            S(2) = Math.Round(Samples(j).MyData.fs, RF)
            S(3) = Math.Round(Samples(j).MyData.u2, RF)
            S(4) = Math.Round(Samples(j).MyData.qt, RF)
            S(5) = Math.Round(Samples(j).MyData.Rf, 3)
            S(6) = Math.Round(Samples(j).MyData.Q_t, 3)
            S(7) = Math.Round(Samples(j).MyData.Q_tn, 3)
            S(8) = Math.Round(Samples(j).MyData.D_u, 3)
            S(9) = Math.Round(Samples(j).MyData.Bq, 3)
            S(10) = Math.Round(Samples(j).MyData.Fratio, 3)
            S(11) = Math.Round(Samples(j).MyData.St, 3)

        End Function


        ''' <summary>
        ''' Fills S with one 32-column row for sample j, in the same column order as CreateCPTTable.
        ''' Every numeric field is first rounded to seven decimals. When DoRound is set, each field
        ''' is overwritten with a coarser rounding. Colour, MeanIc, SBTnDescription and SBTn are
        ''' copied without rounding.
        ''' </summary>
        Public Function CreateCPTTableSample(ByRef S() As String,
                                             ByRef j As Integer,
                                             ByRef DoRound As Boolean,
                                             ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim DigitFSingle As Integer = 7
            Dim DigitFSmall As Integer = 7
            Dim DigitFLarge As Integer = 7
            Dim DigitFlot As Integer = 7
            Dim DigitFFric As Integer = 7
            Dim DigitFt As Integer = 7
            'NOTE: I need solid coding practices. Hence I will not parametrize the rest of this function on these last 2 rows.

            ReDim S(31)

            ' Math.Round rounds a midpoint to the even neighbour, so 2.125 to two decimals gives
            ' 2.12, not 2.13.
            S(0) = Math.Round(Samples(j).StartDepth, DigitFSingle)
            S(1) = Math.Round(Samples(j).EndDepth, DigitFSingle)
            S(2) = Samples(j).Color
            S(3) = Math.Round(Samples(j).MeanQt, DigitFLarge) 'q_c'
            S(4) = Math.Round(Samples(j).MeanFriction, DigitFSmall)
            S(5) = Math.Round(Samples(j).MeanPhi, DigitFt)
            S(6) = Math.Round(Samples(j).MeanSu, DigitFSmall)
            S(7) = Math.Round(Samples(j).MeanGamma, DigitFFric)
            S(8) = Math.Round(Samples(j).MeanOCR, DigitFLarge)
            S(9) = Math.Round(Samples(j).MeanEs, DigitFLarge)
            S(10) = Math.Round(Samples(j).MeanDr, 7)
            S(11) = Math.Round(Samples(j).MeanN60, 7)
            S(12) = Samples(j).MeanIc
            S(13) = Math.Round(Samples(j).MeanG0, 7)
            S(14) = Math.Round(Samples(j).MeanKsbt, DigitFlot)
            S(15) = Math.Round(Samples(j).MeanSuRatio, 7)
            S(16) = Math.Round(Samples(j).MeanM, 7)
            S(17) = Samples(j).SBTnDescription
            S(18) = Samples(j).SBTn
            S(19) = Math.Round(Samples(j).StdDevSu, DigitFSmall)
            S(20) = Math.Round(Samples(j).StdDevPhi, DigitFt)
            S(21) = Math.Round(Samples(j).StdDevDr, 7)
            S(22) = Math.Round(Samples(j).StdDevQt, DigitFLarge)
            S(23) = Math.Round(Samples(j).StdDevOCR, 7)
            S(24) = Math.Round(Samples(j).StdDevN60, 7)
            S(25) = Math.Round(Samples(j).StdDevM, 7)
            S(26) = Math.Round(Samples(j).StdDevKsbt, DigitFlot)
            S(27) = Math.Round(Samples(j).StdDevGamma, DigitFFric)
            S(28) = Math.Round(Samples(j).StdDevFriction, DigitFSmall)
            S(29) = Math.Round(Samples(j).StdDevG0, 7)
            S(30) = Math.Round(Samples(j).StdDevSuRatio, 7)
            S(31) = Math.Round(Samples(j).StdDevEs, DigitFLarge)
            ''NOTE: I need solid coding practices. Hence I will not parametrize the rest of this function.
            If DoRound Then
                S(0) = Math.Round(Samples(j).StartDepth, 2)
                S(1) = Math.Round(Samples(j).EndDepth, 2)
                S(2) = Samples(j).Color
                S(3) = Math.Round(Samples(j).MeanQt, MyI.RoundF) 'q_c'
                S(4) = Math.Round(Samples(j).MeanFriction, MyI.RoundF)
                S(5) = Math.Round(Samples(j).MeanPhi, DigitFt)
                S(6) = Math.Round(Samples(j).MeanSu, MyI.RoundF)
                S(7) = Math.Round(Samples(j).MeanGamma, 2)
                S(8) = Math.Round(Samples(j).MeanOCR, MyI.RoundF)
                S(9) = Math.Round(Samples(j).MeanEs, MyI.RoundF)
                S(10) = Math.Round(Samples(j).MeanDr, 3)
                S(11) = Math.Round(Samples(j).MeanN60, 3)
                S(12) = Samples(j).MeanIc
                S(13) = Math.Round(Samples(j).MeanG0, 3)
                S(14) = Math.Round(Samples(j).MeanKsbt, 3)
                S(15) = Math.Round(Samples(j).MeanSuRatio, 3)
                S(16) = Math.Round(Samples(j).MeanM, 3)
                S(17) = Samples(j).SBTnDescription
                S(18) = Samples(j).SBTn
                S(19) = Math.Round(Samples(j).StdDevSu, MyI.RoundF)
                S(20) = Math.Round(Samples(j).StdDevPhi, 3)
                S(21) = Math.Round(Samples(j).StdDevDr, 3)
                S(22) = Math.Round(Samples(j).StdDevQt, MyI.RoundF)
                S(23) = Math.Round(Samples(j).StdDevOCR, 3)
                S(24) = Math.Round(Samples(j).StdDevN60, 3)
                S(25) = Math.Round(Samples(j).StdDevM, 3)
                S(26) = Math.Round(Samples(j).StdDevKsbt, 3)
                S(27) = Math.Round(Samples(j).StdDevGamma, 2)
                S(28) = Math.Round(Samples(j).StdDevFriction, MyI.RoundF)
                S(29) = Math.Round(Samples(j).StdDevG0, 3)
                S(30) = Math.Round(Samples(j).StdDevSuRatio, 3)
                S(31) = Math.Round(Samples(j).StdDevEs, MyI.RoundF)
            End If

        End Function


        ''' <summary>
        ''' Reads a drilling record from an already opened VB file number until end of file. Lines
        ''' starting with "=======" or with the ChrW(26) end marker, and empty lines, are skipped.
        ''' </summary>
        Public Sub ImportGregDrillingRecord(ByRef nFile As Integer, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim MyStr, S() As String
            Dim j As Integer
            Dim DepthPrevious As Double
            Dim IsSample As Boolean
            ' The first line is discarded; the second is read and split here, but S is reassigned
            ' before any later use.
            LineInput(nFile)
            MyStr = LineInput(nFile)
            S = MyStr.Split(" "c)
            j = -1
            Do While Not EOF(nFile)
                MyStr = LineInput(nFile)
                If Not MyStr Is Nothing Then
                    If Not MyStr.StartsWith("=======") Then
                        'end of file is ChrW(26), the char for EOF, it is not written in vbnewline or anything
                        If Not MyStr.StartsWith(ChrW(26)) Then
                            ' Seven characters are removed before the unit list is split on
                            ' commas. The units are applied at once, so only points read before
                            ' this line are converted.
                            If MyStr.StartsWith("Units") Then
                                MyStr = MyStr.Remove(0, 7)
                                S = MyStr.Split(","c)
                                HandleGregUnits(S, MyI)
                                ' Reads one more line and keeps only the text before its first
                                ' colon, so that line is never parsed as a data row.
                                S = LineInput(nFile).Split(":"c)(0).Split(","c)
                            ElseIf MyStr.Length <> 0 Then
                                S = MyStr.Split(","c)
                                ' Only lines with exactly four comma-separated fields are treated
                                ' as data: end depth, qc, fs and u2.
                                If S.Length = 4 Then
                                    AddCPTlogPoint()
                                    j = Samples.GetUpperBound(0)
                                    IsSample = ReadGregSample(S, Samples(j))
                                    ' The first point keeps its default StartDepth; each later one
                                    ' starts at the depth held in DepthPrevious.
                                    If j > 0 Then
                                        Samples(j).StartDepth = DepthPrevious
                                    End If
                                    ' The point was appended before ReadGregSample could test it,
                                    ' so an empty-row match removes it again. Its end depth
                                    ' becomes the next point's start depth, which keeps the depth
                                    ' column without gaps.
                                    If Not IsSample Then
                                        DepthPrevious = Samples(j).EndDepth
                                        j = Samples.GetUpperBound(0)
                                        j -= 1
                                        If j < 0 Then
                                            ' Dropping the only point leaves Samples as Nothing,
                                            ' the same state as before any point was read.
                                            Samples = Nothing
                                        Else
                                            ReDim Preserve Samples(j)
                                        End If
                                    Else
                                        If j > 0 Then
                                            ' Keeps the end depth of the point before this one in
                                            ' DepthPrevious.
                                            DepthPrevious = Samples(j - 1).EndDepth
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Appends one new CPTlogPoint and grows the array by one element. Callers take
        ''' GetUpperBound(0) right after the call as the new point's index. Each call copies the
        ''' whole array, so cost rises with the number of points.
        ''' </summary>
        Public Sub AddCPTlogPoint()
            Dim NewIndex As Integer
            If Samples Is Nothing Then
                ReDim Preserve Samples(0)
                Samples(0) = New CPTlogPoint
            Else
                NewIndex = Samples.GetUpperBound(0) + 1
                ReDim Preserve Samples(NewIndex)
                Samples(NewIndex) = New CPTlogPoint
            End If

        End Sub

        ''' <summary>
        ''' Parses a four-field row into C1 through implicit string-to-Double conversion, which
        ''' follows the current culture and throws on text that is not a number. It returns False
        ''' when the row matches the empty-row pattern of qc 0.01 with zero fs and u2, and True
        ''' otherwise.
        ''' </summary>
        Private Function ReadGregSample(ByRef S1() As String, ByRef C1 As CPTlogPoint) As Boolean
            C1.EndDepth = S1(0)
            C1.MyData.qc = S1(1)
            C1.MyData.fs = S1(2)
            C1.MyData.u2 = S1(3)

            ' Exact comparison works here because the text "0.01" parses to the same Double as the
            ' literal.
            If C1.MyData.qc = 0.01 And C1.MyData.fs = 0.0 And C1.MyData.u2 = 0.0 Then
                'in case of an empty line, there this is what I check for empty line checking.
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Maps each field of S1 to a point value by the code at the same position in MyTYP: 0 is
        ''' depth, 1 qt, 2 fs, 3 u2, 4 qc. Other codes leave that field unused. MyTYP needs at least
        ''' as many entries as S1.
        ''' </summary>
        Private Sub ReadTabFile(ByRef S1() As String, ByRef C1 As CPTlogPoint, ByRef MyTYP() As Integer)
            Dim j, jMax As Integer
            jMax = S1.GetUpperBound(0)

            For j = 0 To jMax
                Select Case MyTYP(j)
                    Case 0
                        C1.EndDepth = S1(j)
                    Case 1
                        C1.MyData.qt = S1(j)
                    Case 2
                        C1.MyData.fs = S1(j)
                    Case 3
                        C1.MyData.u2 = S1(j)
                    Case 4
                        C1.MyData.qc = S1(j)
                End Select

            Next

        End Sub


        ''' <summary>
        ''' Converts depths and the qc, fs and u2 values of every point already in Samples from the
        ''' record's units to the project's units. S1(0) names the length unit, and S1(1) to S1(3)
        ''' the stress units of qc, fs and u2.
        ''' </summary>
        Private Sub HandleGregUnits(ByRef S1() As String, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim sU, sUqc, sUfs, sUu2 As Integer
            Dim s2, s3, s4 As Integer

            Select Case S1(0)
                Case "metres"
                    sU = 0
                Case "feet"
                    sU = 1
            End Select

            ' ReturnUnitStress turns each unit name into the source code that ConvertPressure
            ' expects.
            sUqc = ReturnUnitStress(S1(1))
            sUfs = ReturnUnitStress(S1(2))
            sUu2 = ReturnUnitStress(S1(3))
            'set standards to SI
            s2 = 1
            s3 = 2
            s4 = 2

            ' For UnitSystem 2 all three targets become code 0; any other value keeps the defaults
            ' set above.
            Select Case MyI.UnitSystem
                Case 2
                    s2 = 0
                    s3 = 0
                    s4 = 0
            End Select

            Dim j As Integer

            Dim sUfr As Integer

            ' fs is converted to the same target code as qc.
            sUfr = s3

            For j = 0 To Samples.GetUpperBound(0)
                Samples(j).StartDepth = ConvertLength(Samples(j).StartDepth, sU, s2)
                Samples(j).EndDepth = ConvertLength(Samples(j).EndDepth, sU, s2)
                Samples(j).MyData.qc = ConvertPressure(Samples(j).MyData.qc, sUqc, s3)
                Samples(j).MyData.fs = ConvertPressure(Samples(j).MyData.fs, sUfs, sUfr)
                Samples(j).MyData.u2 = ConvertPressure(Samples(j).MyData.u2, sUu2, s4)
            Next

        End Sub


    End Class


End Module
