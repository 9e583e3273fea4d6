Option Strict Off
Option Explicit On
Partial Module MOD_NL

    'converting data maps from file to PARAM(#) arrays
    Public Function PAR_ToPARAM_upTo8_NEW(ByRef PAR1() As Double, ByRef PAR2() As Double, ByRef PAR3() As Double, ByRef PAR4() As Double, ByRef PAR5() As Double, ByRef PAR6() As Double, ByRef PAR7() As Double, ByRef PAR8() As Double, ByVal Redim1 As Boolean, ByVal Redim2 As Boolean, ByVal Redim3 As Boolean, ByVal Redim4 As Boolean, ByVal Redim5 As Boolean, ByVal Redim6 As Boolean, ByVal Redim7 As Boolean, ByVal Redim8 As Boolean, ByVal nPARAM As Integer, ByRef nFILE As Integer) As Integer

        ' Reads rows until a line that is exactly \END, storing value k of each row into PARk for
        ' k up to nPARAM. Arrays whose flag is set are first cut to one element and then grown by
        ' one per row.
        Dim TextLine$ = ""
        Dim nPAR As Integer
        Dim resetN As Integer
        Dim PARtxt$
        Dim newPARtxt$
        Dim CHAR1$
        Dim COUNTER As Integer

        If Redim1 = True And nPARAM >= 1 Then
            ' ReDim Preserve to (0) cuts the array to one element but keeps any old value at index
            ' 0, and a Nothing array becomes a single zero. So when \END is the first line the
            ' array still has one element, and by length alone zero rows looks like one row.
            ReDim Preserve PAR1(0)
        End If
        If Redim2 = True And nPARAM >= 2 Then
            ReDim Preserve PAR2(0)
        End If
        If Redim3 = True And nPARAM >= 3 Then
            ReDim Preserve PAR3(0)
        End If
        If Redim4 = True And nPARAM >= 4 Then
            ReDim Preserve PAR4(0)
        End If
        If Redim5 = True And nPARAM >= 5 Then
            ReDim Preserve PAR5(0)
        End If
        If Redim6 = True And nPARAM >= 6 Then
            ReDim Preserve PAR6(0)
        End If
        If Redim7 = True And nPARAM >= 7 Then
            ReDim Preserve PAR7(0)
        End If
        If Redim8 = True And nPARAM >= 8 Then
            ReDim Preserve PAR8(0)
        End If

        ' Starting at -1 puts the first data row at index 0, so after the loop each resized array
        ' has upper bound COUNTER and its length equals the row count.
        COUNTER = -1 'reset counter for new array 

NextDATA: resetN = 0
        ' resetN is zeroed for a fresh line; the data is taken from whatever offset resetN holds
        ' after this call.
        ReadFileLineAndResetN(TextLine, nFILE, resetN)
        ' The text from resetN on must contain a CRLF; otherwise IndexOf gives -1 and Substring
        ' throws.
        nPAR = TextLine.IndexOf(vbCrLf, resetN)  'find cr at end
        PARtxt = TextLine.Substring(resetN, nPAR - resetN)  'read part wit data

        ' The marker must be the whole line and is case-sensitive: "\END " or "\end" is taken as a
        ' data row and fails in CDbl.
        If PARtxt = "\END" Then
            GoTo ExitDataMaps
        Else
            'NOW TO ADD MORE INTO PAR and create another entry
            TextLine = PARtxt & "  " & vbCr & vbLf
            ' Each ReDim Preserve allocates a new array and copies the old one, growing it by one
            ' element per row.
            COUNTER = COUNTER + 1
            If Redim1 = True And nPARAM >= 1 Then
                ReDim Preserve PAR1(COUNTER)
            End If
            If Redim2 = True And nPARAM >= 2 Then
                ReDim Preserve PAR2(COUNTER)
            End If
            If Redim3 = True And nPARAM >= 3 Then
                ReDim Preserve PAR3(COUNTER)
            End If
            If Redim4 = True And nPARAM >= 4 Then
                ReDim Preserve PAR4(COUNTER)
            End If
            If Redim5 = True And nPARAM >= 5 Then
                ReDim Preserve PAR5(COUNTER)
            End If
            If Redim6 = True And nPARAM >= 6 Then
                ReDim Preserve PAR6(COUNTER)
            End If
            If Redim7 = True And nPARAM >= 7 Then
                ReDim Preserve PAR7(COUNTER)
            End If
            If Redim8 = True And nPARAM >= 8 Then
                ReDim Preserve PAR8(COUNTER)
            End If
        End If

REDOPAR1_NEW:
        ' Only the space character is skipped, not tabs. If the line holds fewer values than
        ' nPARAM needs, this loop reaches the CR, IndexOf(" ") below returns -1 and Substring
        ' throws. A blank line before \END throws the same way.
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR1_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        ' PAR1 is written even when Redim1 is False, so the caller must then pass an array already
        ' sized for every row. CDbl follows the current culture's decimal separator and throws on
        ' text that is not a number.
        PAR1(COUNTER) = CDbl(CHAR1.ToString)  'convert to number

        resetN = nPAR + 1
        If nPARAM = 1 Then GoTo PAR_ASSIGNED_NEW

REDOPAR2_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR2_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        ' A value whose flag is False is still consumed, so later columns keep their position; it
        ' is only not stored.
        If Redim2 = True Then
            PAR2(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
            newPARtxt = newPARtxt + CHAR1 + vbCrLf
        End If
        resetN = nPAR + 1
        If nPARAM = 2 Then GoTo PAR_ASSIGNED_NEW

REDOPAR3_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR3_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim3 = True Then
            PAR3(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 3 Then GoTo PAR_ASSIGNED_NEW

REDOPAR4_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR4_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim4 = True Then
            PAR4(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 4 Then GoTo PAR_ASSIGNED_NEW

REDOPAR5_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR5_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim5 = True Then
            PAR5(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 5 Then GoTo PAR_ASSIGNED_NEW

REDOPAR6_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR6_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim6 = True Then
            PAR6(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 6 Then GoTo PAR_ASSIGNED_NEW

REDOPAR7_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR7_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim7 = True Then
            PAR7(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 7 Then GoTo PAR_ASSIGNED_NEW

REDOPAR8_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR8_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim8 = True Then
            PAR8(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1

' Moves past the CRLF of the current line, so values after the nPARAM-th are skipped here.
PAR_ASSIGNED_NEW:
        'find end of line IDEALLY vbCRLF)
        resetN = TextLine.IndexOf(vbCrLf, resetN) + 2

        GoTo NextDATA
ExitDataMaps:

        ' Returns resetN as it stood when \END was read, that is the offset the reader left for
        ' that line, not a row count. Rows are counted by the array bounds.
        PAR_ToPARAM_upTo8_NEW = resetN

    End Function
    ''' <summary>
    ''' Same as the overload above, except that when OptionSkipEndsB is True the first SkipEnds \END
    ''' markers are passed over and the rows after them are appended to the same arrays.
    ''' </summary>
    Public Function PAR_ToPARAM_upTo8_NEW(ByRef PAR1() As Double, ByRef PAR2() As Double, ByRef PAR3() As Double, ByRef PAR4() As Double, ByRef PAR5() As Double, ByRef PAR6() As Double, ByRef PAR7() As Double, ByRef PAR8() As Double, ByVal Redim1 As Boolean, ByVal Redim2 As Boolean, ByVal Redim3 As Boolean, ByVal Redim4 As Boolean, ByVal Redim5 As Boolean, ByVal Redim6 As Boolean, ByVal Redim7 As Boolean, ByVal Redim8 As Boolean, ByVal nPARAM As Integer, ByRef nFILE As Integer, ByRef OptionSkipEndsB As Boolean, ByRef SkipEnds As Integer, ByRef SkipLines As Integer) As Integer

        Dim TextLine$ = ""
        Dim nPAR As Integer
        Dim resetN As Integer
        Dim PARtxt$
        Dim newPARtxt$
        Dim CHAR1$
        Dim COUNTER As Integer

        If Redim1 = True And nPARAM >= 1 Then
            ReDim Preserve PAR1(0)
        End If
        If Redim2 = True And nPARAM >= 2 Then
            ReDim Preserve PAR2(0)
        End If
        If Redim3 = True And nPARAM >= 3 Then
            ReDim Preserve PAR3(0)
        End If
        If Redim4 = True And nPARAM >= 4 Then
            ReDim Preserve PAR4(0)
        End If
        If Redim5 = True And nPARAM >= 5 Then
            ReDim Preserve PAR5(0)
        End If
        If Redim6 = True And nPARAM >= 6 Then
            ReDim Preserve PAR6(0)
        End If
        If Redim7 = True And nPARAM >= 7 Then
            ReDim Preserve PAR7(0)
        End If
        If Redim8 = True And nPARAM >= 8 Then
            ReDim Preserve PAR8(0)
        End If

        COUNTER = -1 'reset counter for new array 
        ' Starts at 0 and is not reset within a call, so it counts every skipped marker.
        Dim SkipEnds_Counter As Integer

NextDATA: resetN = 0
        ReadFileLineAndResetN(TextLine, nFILE, resetN)
        nPAR = TextLine.IndexOf(vbCrLf, resetN)  'find cr at end
        PARtxt = TextLine.Substring(resetN, nPAR - resetN)  'read part wit data

        If OptionSkipEndsB = False Then
            If PARtxt = "\END" Then
                GoTo ExitDataMaps
            Else
                'NOW TO ADD MORE INTO PAR and create another entry
                TextLine = PARtxt & "  " & vbCr & vbLf
            End If
        Else 'what about OptionSkipEndsB

            If PARtxt = "\END" Then
                ' With SkipEnds = 2 the first two \END markers are passed and the third ends
                ' reading. Zero or less stops at the first.
                If SkipEnds_Counter >= SkipEnds Then
                    GoTo ExitDataMaps
                Else
                    SkipEnds_Counter = SkipEnds_Counter + 1

                    ' Reads and discards up to SkipLines + 2 lines, e.g. 5 lines for SkipLines =
                    ' 3. A line starting with \START cuts this short, and that \START line itself
                    ' is not parsed. Reading resumes at NextDATA either way.
                    For i As Integer = 1 To SkipLines + 2
                        resetN = 0
                        ReadFileLineAndResetN(TextLine, nFILE, resetN)
                        ' The test is on the raw line from position 0, not from resetN.
                        If TextLine.StartsWith("\START") = True Then
                            GoTo NextDATA
                        End If
                    Next
                    GoTo NextDATA

                End If
            Else
                'NOW TO ADD MORE INTO PAR and create another entry
                TextLine = PARtxt & "  " & vbCr & vbLf
            End If

        End If

        ' COUNTER is not reset after a skipped marker, so rows from every section follow each
        ' other in the same arrays.
        COUNTER = COUNTER + 1
        If Redim1 = True And nPARAM >= 1 Then
            ReDim Preserve PAR1(COUNTER)
        End If
        If Redim2 = True And nPARAM >= 2 Then
            ReDim Preserve PAR2(COUNTER)
        End If
        If Redim3 = True And nPARAM >= 3 Then
            ReDim Preserve PAR3(COUNTER)
        End If
        If Redim4 = True And nPARAM >= 4 Then
            ReDim Preserve PAR4(COUNTER)
        End If
        If Redim5 = True And nPARAM >= 5 Then
            ReDim Preserve PAR5(COUNTER)
        End If
        If Redim6 = True And nPARAM >= 6 Then
            ReDim Preserve PAR6(COUNTER)
        End If
        If Redim7 = True And nPARAM >= 7 Then
            ReDim Preserve PAR7(COUNTER)
        End If
        If Redim8 = True And nPARAM >= 8 Then
            ReDim Preserve PAR8(COUNTER)
        End If

REDOPAR1_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR1_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        ' Written regardless of Redim1, as in the overload above.
        PAR1(COUNTER) = CDbl(CHAR1.ToString)  'convert to number

        resetN = nPAR + 1
        If nPARAM = 1 Then GoTo PAR_ASSIGNED_NEW

REDOPAR2_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR2_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim2 = True Then
            PAR2(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
            newPARtxt = newPARtxt + CHAR1 + vbCrLf
        End If
        resetN = nPAR + 1
        If nPARAM = 2 Then GoTo PAR_ASSIGNED_NEW

REDOPAR3_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR3_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim3 = True Then
            PAR3(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 3 Then GoTo PAR_ASSIGNED_NEW

REDOPAR4_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR4_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim4 = True Then
            PAR4(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 4 Then GoTo PAR_ASSIGNED_NEW

REDOPAR5_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR5_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim5 = True Then
            PAR5(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 5 Then GoTo PAR_ASSIGNED_NEW

REDOPAR6_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR6_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim6 = True Then
            PAR6(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 6 Then GoTo PAR_ASSIGNED_NEW

REDOPAR7_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR7_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim7 = True Then
            PAR7(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 7 Then GoTo PAR_ASSIGNED_NEW

REDOPAR8_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR8_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim8 = True Then
            PAR8(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1

PAR_ASSIGNED_NEW:
        'find end of line IDEALLY vbCRLF)
        resetN = TextLine.IndexOf(vbCrLf, resetN) + 2

        GoTo NextDATA
ExitDataMaps:

        PAR_ToPARAM_upTo8_NEW = resetN

    End Function

    ''' <summary>
    ''' Ten-column form of PAR_ToPARAM_upTo8_NEW, without section skipping. Redim9 and Redim10 are
    ''' taken ByRef but only read.
    ''' </summary>
    Public Function PAR_ToPARAM_upTo10_NEW(ByRef PAR1() As Double, ByRef PAR2() As Double, ByRef PAR3() As Double, ByRef PAR4() As Double, ByRef PAR5() As Double, ByRef PAR6() As Double, ByRef PAR7() As Double, ByRef PAR8() As Double, ByRef PAR9() As Double, ByRef PAR10() As Double, ByVal Redim1 As Boolean, ByVal Redim2 As Boolean, ByVal Redim3 As Boolean, ByVal Redim4 As Boolean, ByVal Redim5 As Boolean, ByVal Redim6 As Boolean, ByVal Redim7 As Boolean, ByVal Redim8 As Boolean, ByRef Redim9 As Boolean, ByRef Redim10 As Boolean, ByVal nPARAM As Integer, ByRef nFILE As Integer) As Integer

        Dim TextLine$ = ""
        Dim nPAR As Integer
        Dim resetN As Integer
        Dim PARtxt$
        Dim newPARtxt$
        Dim CHAR1$
        Dim COUNTER As Integer

        If Redim1 = True And nPARAM >= 1 Then
            ReDim Preserve PAR1(0)
        End If
        If Redim2 = True And nPARAM >= 2 Then
            ReDim Preserve PAR2(0)
        End If
        If Redim3 = True And nPARAM >= 3 Then
            ReDim Preserve PAR3(0)
        End If
        If Redim4 = True And nPARAM >= 4 Then
            ReDim Preserve PAR4(0)
        End If
        If Redim5 = True And nPARAM >= 5 Then
            ReDim Preserve PAR5(0)
        End If
        If Redim6 = True And nPARAM >= 6 Then
            ReDim Preserve PAR6(0)
        End If
        If Redim7 = True And nPARAM >= 7 Then
            ReDim Preserve PAR7(0)
        End If
        If Redim8 = True And nPARAM >= 8 Then
            ReDim Preserve PAR8(0)
        End If
        If Redim9 = True And nPARAM >= 9 Then
            ReDim Preserve PAR9(0)
        End If
        If Redim10 = True And nPARAM >= 10 Then
            ReDim Preserve PAR10(0)
        End If

        COUNTER = -1 'reset counter for new array 

NextDATA: resetN = 0
        ReadFileLineAndResetN(TextLine, nFILE, resetN)
        nPAR = TextLine.IndexOf(vbCrLf, resetN)  'find cr at end
        PARtxt = TextLine.Substring(resetN, nPAR - resetN)  'read part wit data

        If PARtxt = "\END" Then
            GoTo ExitDataMaps
        Else
            'NOW TO ADD MORE INTO PAR and create another entry
            TextLine = PARtxt & "  " & vbCr & vbLf
            COUNTER = COUNTER + 1
            If Redim1 = True And nPARAM >= 1 Then
                ReDim Preserve PAR1(COUNTER)
            End If
            If Redim2 = True And nPARAM >= 2 Then
                ReDim Preserve PAR2(COUNTER)
            End If
            If Redim3 = True And nPARAM >= 3 Then
                ReDim Preserve PAR3(COUNTER)
            End If
            If Redim4 = True And nPARAM >= 4 Then
                ReDim Preserve PAR4(COUNTER)
            End If
            If Redim5 = True And nPARAM >= 5 Then
                ReDim Preserve PAR5(COUNTER)
            End If
            If Redim6 = True And nPARAM >= 6 Then
                ReDim Preserve PAR6(COUNTER)
            End If
            If Redim7 = True And nPARAM >= 7 Then
                ReDim Preserve PAR7(COUNTER)
            End If
            If Redim8 = True And nPARAM >= 8 Then
                ReDim Preserve PAR8(COUNTER)
            End If
            If Redim9 = True And nPARAM >= 9 Then
                ReDim Preserve PAR9(COUNTER)
            End If
            If Redim10 = True And nPARAM >= 10 Then
                ReDim Preserve PAR10(COUNTER)
            End If
        End If

REDOPAR1_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR1_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        PAR1(COUNTER) = CDbl(CHAR1.ToString)  'convert to number

        resetN = nPAR + 1
        If nPARAM = 1 Then GoTo PAR_ASSIGNED_NEW

REDOPAR2_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR2_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim2 = True Then
            PAR2(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
            newPARtxt = newPARtxt + CHAR1 + vbCrLf
        End If
        resetN = nPAR + 1
        If nPARAM = 2 Then GoTo PAR_ASSIGNED_NEW

REDOPAR3_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR3_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim3 = True Then
            PAR3(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 3 Then GoTo PAR_ASSIGNED_NEW

REDOPAR4_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR4_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim4 = True Then
            PAR4(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 4 Then GoTo PAR_ASSIGNED_NEW

REDOPAR5_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR5_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim5 = True Then
            PAR5(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 5 Then GoTo PAR_ASSIGNED_NEW

REDOPAR6_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR6_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim6 = True Then
            PAR6(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 6 Then GoTo PAR_ASSIGNED_NEW

REDOPAR7_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR7_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim7 = True Then
            PAR7(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 7 Then GoTo PAR_ASSIGNED_NEW

REDOPAR8_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR8_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim8 = True Then
            PAR8(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 8 Then GoTo PAR_ASSIGNED_NEW

' Fields 9 and 10 are parsed only when nPARAM reaches 9 and 10, and each line must hold at
' least nPARAM values.
REDOPAR9_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR9_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim9 = True Then
            PAR9(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1
        If nPARAM = 9 Then GoTo PAR_ASSIGNED_NEW

REDOPAR10_NEW:
        CHAR1 = TextLine.Substring(resetN, 1)       'is this " "; empty character, if so redo
        If CHAR1 = " " Then
            resetN = resetN + 1  'increase reading index
            GoTo REDOPAR10_NEW
        End If
        nPAR = TextLine.IndexOf(" ", resetN)
        CHAR1 = TextLine.Substring(resetN, nPAR - resetN)
        If Redim10 = True Then
            PAR10(COUNTER) = CDbl(CHAR1.ToString)  'convert to number
        End If
        resetN = nPAR + 1

PAR_ASSIGNED_NEW:
        'find end of line IDEALLY vbCRLF)
        resetN = TextLine.IndexOf(vbCrLf, resetN) + 2

        GoTo NextDATA
ExitDataMaps:

        ' Same return value as the eight-column form: the reader's offset on the \END line.
        PAR_ToPARAM_upTo10_NEW = resetN

    End Function


End Module
