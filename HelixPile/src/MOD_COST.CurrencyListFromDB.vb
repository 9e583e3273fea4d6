' Loads a currency table from a tab-separated text file into a Currency array, and serialises a
' COST record's options into a delimited text block. The loader reads the whole file into one
' string with CRLF line ends, then scans it character by character. The first field of a row
' becomes DES and the second becomes CONV. The serialiser appends fields in a fixed order, grouped
' into lines.
Imports System.Math
Partial Module MOD_COST

    ''' <summary>
    ''' CR is ByRef because it is resized with ReDim Preserve. Its entries are overwritten from
    ''' index 0, and any entries beyond the last row read are kept.
    ''' </summary>
    Public Sub UpdateCurrencyListFromDB(ByRef CR As Currency(), FileLocation2 As String)
        Dim FileLocation As String = FileLocation2
        Dim FILE_STRING As String
        Dim FileNum As Integer = 1
        Dim WORDS As String
        Dim WORDprev As String
        Dim Word As String
        Dim FILE_LENGTH As Integer
        Dim N2 As Integer
        Dim I1 As Integer, J1 As Integer = 0, N1 As Integer = 0
        Try
            Try
                ' If the open fails, the file number may still be held, so it is closed and the
                ' open is tried once more. A second failure goes to the outer Catch.
                FileOpen(FileNum, FileLocation, OpenMode.Input)
            Catch ex As Exception
                FileClose(FileNum)
                FileOpen(FileNum, FileLocation, OpenMode.Input)
            End Try
            'This Loop Reads the Database and Put the 
            Do Until EOF(FileNum)
                Word = LineInput(FileNum)
                FILE_STRING = FILE_STRING & Word & vbCrLf
            Loop
            FILE_LENGTH = FILE_STRING.Length
            N2 = 0
            WORDS = ""
            WORDprev = ""
            N2 = 0
            For I1 = 0 To FILE_LENGTH - 1
                ' WORDS lags one character behind: it gets the character from the previous pass.
                ' So at a tab or CR, WORDS holds the text before that delimiter.
                WORDS = WORDS & WORDprev
                WORDprev = FILE_STRING.Substring(I1, 1)
                ' Character code 9 is a tab. J1 counts the tabs seen in the current row.
                If Asc(WORDprev) = 9 Then
                    If J1 = 0 Then
                        ' The array grows only when a row's first tab is found. A row with no tab
                        ' still advances N2, so it leaves a default entry at its index. For
                        ' "Euro<tab>0.9", index N2 gets DES "Euro".
                        ReDim Preserve CR(N2)
                        CR(N2).DES = WORDS
                    End If
                    J1 = J1 + 1
                    WORDS = ""
                End If
                If WORDprev = vbCr Then
                    ' CONV is set only when exactly one tab came before the CR. Rows with two or
                    ' more tabs keep an empty CONV.
                    If J1 = 1 Then
                        CR(N2).CONV = WORDS
                    End If
                    N1 = N1 + 1
                    ' Skips the LF that follows each CR, since lines were joined with vbCrLf.
                    ' Clearing WORDprev stops the CR from being added to the next field.
                    I1 = I1 + 1
                    J1 = 0
                    N2 = N2 + 1
                    WORDS = ""
                    WORDprev = ""
                End If
            Next
        Catch ex As Exception
            ' An empty file leaves FILE_STRING as Nothing, so .Length throws and lands here too.
            ' Errors after the first full line report the error and the line.
            If N1 = 0 Then
                MsgBox("Cost Database not Found." & FileLocation)
            Else
                MsgBox("Cost Database read error at line " & (N1 + 1) & ". " & FileLocation & vbCrLf & ex.Message)
            End If
        Finally
            FileClose(FileNum)
        End Try
    End Sub

    ''' <summary>
    ''' Appends to e and does not clear it. DIVS separates fields within a line, and each group ends
    ''' with vbCrLf. The field order and the line breaks set the layout, so adding or moving a field
    ''' shifts the position of every later one.
    ''' </summary>
    Public Sub Deep_Cost_Options_To_String(ByRef e As String, ByRef C As COST, ByRef DIVS As String, ByRef MyVER As Double)
        e = e & C.CountryDes & DIVS
        e = e & C.StateDes & DIVS
        e = e & C.CityCST.City & DIVS
        e = e & C.CityCST.M_mat & DIVS
        e = e & C.CityCST.M_Inst & DIVS
        e = e & C.CityCST.M_Tot & DIVS
        e = e & C.CityCST.ZIP1 & DIVS
        e = e & C.CityCST.ZIP2 & DIVS
        e = e & C.CityCST.Use_Mtot & vbCrLf
        e = e & C.CUR.DES & DIVS
        e = e & C.CUR.CONV & DIVS
        e = e & C.Currency_AutoConvert & vbCrLf
        e = e & C.Use_Length & DIVS
        e = e & C.Exc_L & DIVS
        e = e & C.Exc_PER & DIVS
        e = e & C.Exc_Lsup & vbCrLf
        e = e & C.TimeType & DIVS
        e = e & C.TimePerStage & DIVS
        e = e & C.TimeTotal & vbCrLf
        e = e & C.C_EXC.Use_Exc_Mult & DIVS
        e = e & C.C_EXC.Exc_Mult & DIVS
        e = e & C.C_EXC.VOL_EXP & DIVS
        e = e & C.C_EXC.Use_Mcompact & DIVS
        e = e & C.C_EXC.Use_Sizefactors & DIVS
        e = e & C.C_EXC.f & DIVS
        e = e & C.C_EXC.m & vbCrLf
        e = e & C.C_EXC.ContaminationType & DIVS
        e = e & C.C_EXC.D1 & DIVS
        e = e & C.C_EXC.D2 & DIVS
        e = e & C.C_EXC.CP & DIVS
        e = e & C.C_EXC.ContaminationM & DIVS
        e = e & C.C_EXC.MC(0) & DIVS
        e = e & C.C_EXC.MC(1) & DIVS
        e = e & C.C_EXC.MC(2) & vbCrLf
        e = e & C.C_WTR.Include & DIVS
        e = e & C.C_WTR.Include_Pumps & DIVS
        e = e & C.C_WTR.Include_wells & DIVS
        e = e & C.C_WTR.Wells_Nuser & DIVS
        e = e & C.C_WTR.Wells_ST_D & DIVS
        e = e & C.C_WTR.Pumps_Nwell & DIVS
        e = e & C.C_WTR.Pumps_Nuser & DIVS
        e = e & C.C_WTR.Pumps_User & DIVS
        e = e & C.C_WTR.Wells_SP & DIVS
        e = e & C.C_WTR.Wells_User & vbCrLf
        e = e & C.C_TB.S_Type & DIVS
        e = e & C.C_TB.Use_M_Obstruct & DIVS
        e = e & C.C_TB.M_Obstruct & DIVS
        e = e & C.C_TB.R_Type & DIVS
        e = e & C.C_TB.Use_Header & DIVS
        e = e & C.C_TB.Header & DIVS
        e = e & C.C_TB.UseSizeFactors & DIVS
        e = e & C.C_TB.f & DIVS
        e = e & C.C_TB.m & DIVS
        e = e & C.C_TB.grout_Over & vbCrLf
        e = e & C.C_SLB.Mties & DIVS
        e = e & C.C_SLB.Mtop & DIVS
        e = e & C.C_SLB.Conventional & vbCrLf
        e = e & C.C_WALE.Include & DIVS
        e = e & C.C_WALE.Use_Assume_Weight & DIVS
        e = e & C.C_WALE.W_User & vbCrLf
        e = e & C.C_WALL.SP_Type & DIVS
        e = e & C.C_WALL.SHP_Type & DIVS
        e = e & C.C_WALL.SW_Over & DIVS
        e = e & C.C_WALL.SW_M_R & DIVS
        e = e & C.C_WALL.M_Obstruct & DIVS
        e = e & C.C_WALL.Use_M_Obstruct & DIVS
        e = e & C.C_WALL.f & DIVS
        e = e & C.C_WALL.m & DIVS
        e = e & C.C_WALL.Use_SizeFactors & DIVS
        e = e & C.C_WALL.DoNotAllowLessThan1 & vbCrLf
        e = e & C.Include_MOB & DIVS
        e = e & C.Include_Over & DIVS
        e = e & C.Include_Cont & DIVS
        e = e & C.Include_MGlobal & DIVS
        e = e & C.P_MOB & DIVS
        e = e & C.P_Over & DIVS
        e = e & C.P_Cont & DIVS
        e = e & C.M_Global & DIVS
        e = e & C.Use_total_M & vbCrLf
        ' UnitSystem is written on its own extra line only when MyVER is 10.009 or higher. For
        ' example, MyVER 10.008 omits that line.
        If MyVER >= 10.009 Then e = e & C.UnitSystem & vbCrLf
    End Sub


End Module
