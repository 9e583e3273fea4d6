' Reads and writes a COST record's cost options and general cost tables as text whose fields are
' separated by DIVS. Open_Default_GeneralOPTIONS loads a whole file into one string, then walks it
' with a cursor and fills C field by field in a fixed order. The three save routines build their
' text through the To_String helpers and write it with file number 249, replacing the target file.
' Save_DeepCostOptions writes a version line, the options text and the general cost text of
' P3.DEEP_COST(0) into one file. Open_DeepCostOptions parses text in that same order: version,
' then options, then general cost.
Partial Module MOD_COST

    ''' <summary>
    ''' Fills C from a text file made of lines of DIVS-separated fields. A cursor, Istart, walks the
    ''' text. Each field runs from Istart to the next DIVS, or to the next CRLF for the last field
    ''' of a line. If the file cannot be read, C is left unchanged.
    ''' </summary>
    Public Sub Open_Default_GeneralOPTIONS(ByRef C As COST, ByVal FileLocation2 As String, ByRef DIVS As String)

        Dim MyI As Integer
        Dim FILE_NAME = FileLocation2
        Dim MyText As String = ""
        Dim TEXT_ALL As String = ""

        FILE_NAME = FileLocation2

        Try
            ' File number 1 is fixed. If the first open fails, that number is closed and the open
            ' is tried once more, which handles number 1 still being open. A second failure falls
            ' to the outer Catch.
            MyI = 1
            Try
                FileOpen(MyI, FILE_NAME, OpenMode.Input)
            Catch ex As Exception
                FileClose(MyI)
                FileOpen(MyI, FILE_NAME, OpenMode.Input)
            End Try
            Do Until EOF(MyI)
                MyText = LineInput(MyI)
                ' LineInput drops each line terminator, so every line is rejoined with CRLF, the
                ' last line included. The parser relies on this when it searches for vbCrLf to end
                ' each line's final field, down to the very last value.
                TEXT_ALL = TEXT_ALL & MyText & vbCrLf
            Loop
            FileClose(MyI)
            Dim B = TEXT_ALL.Length
        Catch ex As Exception
            ' A failure to open or read jumps to LINE1 and skips all parsing, so every field of C
            ' keeps its earlier value.
            MsgBox("FILE NOT FOUND:" & FILE_NAME)
            GoTo LINE1
        End Try

        Dim X As String

        Dim Istart As Integer
        Dim IEND As Integer
        Istart = 0
        ' Parsing assumes DIVS is exactly one character, since the cursor steps over it with +1.
        ' It also assumes no field contains DIVS or a line break. Example with DIVS = "," and text
        ' "USA,TX,...": IEND = 3, X = "USA", and Istart becomes 4, the start of "TX".
        IEND = TEXT_ALL.IndexOf(DIVS, Istart)


        ' The first text line of the file holds nine fields: country, state, city name, three
        ' numbers, two ZIP strings and a Boolean that ends the line.
        X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CountryDes = X : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.StateDes = X : Istart = Istart + X.Length + 1

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.City = X : Istart = Istart + X.Length + 1
        ' CDbl, CInt and CBool throw on text they cannot convert, and CDbl reads decimals by the
        ' current culture. A missing separator makes IndexOf return -1, and Substring then throws.
        ' None of this is inside a Try, so such errors reach the caller with C only partly filled.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.M_mat = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.M_Inst = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.M_Tot = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.ZIP1 = X : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.ZIP2 = X : Istart = Istart + X.Length + 1
        ' The last field of a line ends at CRLF, so the cursor advances by length + 2 and lands on
        ' the first character of the next line.
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CityCST.Use_Mtot = CBool(X) : Istart = Istart + X.Length + 2

        ' The second line holds three currency fields. The third line, starting at Use_Length,
        ' holds four. The fourth line, the time values, holds three. The fifth line holds seven.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CUR.DES = X : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.CUR.CONV = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Currency_AutoConvert = CBool(X) : Istart = Istart + X.Length + 2

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Use_Length = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Exc_L = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Exc_PER = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Exc_Lsup = CDbl(X) : Istart = Istart + X.Length + 2

        ' TimeType goes through CInt, so text with a fraction is rounded to a whole number rather
        ' than rejected.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.TimeType = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.TimePerStage = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.TimeTotal = CDbl(X) : Istart = Istart + X.Length + 2

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.Use_Exc_Mult = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.Exc_Mult = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.VOL_EXP = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.Use_Mcompact = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.Use_Sizefactors = X : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.f = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.m = CDbl(X) : Istart = Istart + X.Length + 2

        ' The sixth line holds eight fields: five contamination values followed by the three
        ' entries of MC.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.ContaminationType = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.D1 = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.D2 = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.CP = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.ContaminationM = CInt(X) : Istart = Istart + X.Length + 1

        ' The MC(0) text is cut out before the ReDim. The ReDim only sizes the array and does not
        ' touch X or Istart.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart)
        ' ReDim without Preserve gives MC exactly three slots, 0 to 2, and discards its earlier
        ' contents. The three assignments that follow therefore have room whatever size MC had
        ' before.
        ReDim C.C_EXC.MC(2)
        C.C_EXC.MC(0) = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.MC(1) = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_EXC.MC(2) = CDbl(X) : Istart = Istart + X.Length + 2

        ' The seventh line has ten fields, and the eighth line, from S_Type, has another ten.
        ' Nothing in the text names a field, so the order here must match the writer's order field
        ' for field.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Include = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Include_Pumps = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Include_wells = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Wells_Nuser = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Wells_ST_D = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Pumps_Nwell = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Pumps_Nuser = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Pumps_User = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Wells_SP = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WTR.Wells_User = CBool(X) : Istart = Istart + X.Length + 2

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.S_Type = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.Use_M_Obstruct = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.M_Obstruct = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.R_Type = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.Use_Header = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.Header = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.UseSizeFactors = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.f = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.m = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_TB.grout_Over = CDbl(X) : Istart = Istart + X.Length + 2

        ' The ninth and tenth lines hold three fields each.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_SLB.Mties = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_SLB.Mtop = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_SLB.Conventional = CBool(X) : Istart = Istart + X.Length + 2

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALE.Include = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALE.Use_Assume_Weight = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALE.W_User = CDbl(X) : Istart = Istart + X.Length + 2

        ' The eleventh line has ten wall fields, and the twelfth, from Include_MOB, has nine.
        ' Use_total_M is the last value read, and its terminator is the CRLF added to the final
        ' line during reading.
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.SP_Type = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.SHP_Type = CInt(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.SW_Over = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.SW_M_R = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.M_Obstruct = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.Use_M_Obstruct = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.f = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.m = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.Use_SizeFactors = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.C_WALL.DoNotAllowLessThan1 = CBool(X) : Istart = Istart + X.Length + 2

        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Include_MOB = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Include_Over = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Include_Cont = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Include_MGlobal = CBool(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.P_MOB = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.P_Over = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.P_Cont = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(DIVS, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.M_Global = CDbl(X) : Istart = Istart + X.Length + 1
        IEND = TEXT_ALL.IndexOf(vbCrLf, Istart) : X = TEXT_ALL.Substring(Istart, IEND - Istart) : C.Use_total_M = CBool(X) : Istart = Istart + X.Length + 2

' LINE1 is reached both after a full parse and after a read failure. File number 1 is usually
' closed by then, so any error from this second FileClose is ignored.
LINE1:
        Try
            FileClose(MyI)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes the general cost table text built from C to FileLocation2, replacing any existing
    ''' file. File number 249 is fixed. An open or write failure is shown in a message box and the
    ''' file number is released.
    ''' </summary>
    Public Sub Save_Default_GeneralCost(ByRef C As COST, ByVal FileLocation2 As String, ByRef tempCUR As Currency, ByRef MyI As Integer, ByRef DIVS As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' All three save routines use file number 249. If that number is already open when
        ' FileOpen runs, the open fails and the error is shown in the message box.
        Dim MyI2 As Integer = 249
        Dim MyText As String

        ' MyI is passed in the same position where Save_DeepCostOptions passes the project's unit
        ' system. The text is built before the Try, so an error while building it is not caught
        ' here. MyVersion is not a parameter; it comes from outside this method.
        Default_GeneralCost_To_String(C, FileLocation2, MyText, MyI, DIVS, MyVersion, P3)

        Try
            ' OpenMode.Output creates the file or empties an existing one, and PrintLine writes a
            ' line break after the text.
            FileOpen(MyI2, FileLocation2, OpenMode.Output)
            PrintLine(MyI2, MyText)
            FileClose(MyI2)
        Catch ex As Exception
            ' The nested Try frees number 249 if the failure left it open, and ignores the error
            ' when it was never opened, before the message is shown.
            Try
                FileClose(MyI2)
            Catch ex2 As Exception
            End Try
            MsgBox(ex.ToString(), Title:=MyProgName & ": SAVING ERROR GENERAL COST DATA")
        End Try

    End Sub

    ''' <summary>
    ''' Writes only the options text from Deep_Cost_Options_To_String to FileLocation2, with no
    ''' version line, through file number 249.
    ''' </summary>
    Public Sub Save_Default_GeneralOptions(ByRef C As COST, ByVal FileLocation2 As String, ByRef DIVS As String)

        Dim MyI2 As Integer = 249
        Dim MyText As String

        Deep_Cost_Options_To_String(MyText, C, DIVS, MyVersion)

        Try
            FileOpen(MyI2, FileLocation2, OpenMode.Output)
            PrintLine(MyI2, MyText)
            FileClose(MyI2)
        Catch ex As Exception
            Try
                FileClose(MyI2)
            Catch ex2 As Exception
            End Try
            MsgBox(ex.ToString(), Title:=MyProgName & ": SAVING ERROR GENERAL COST OPTIONS DATA")
        End Try

    End Sub

    ''' <summary>
    ''' Writes one combined file: a version line, then the options text from C, then the general
    ''' cost text of P3.DEEP_COST(0).
    ''' </summary>
    Public Sub Save_DeepCostOptions(ByRef C As COST, ByVal FileLocation2 As String, ByRef tempCUR As Currency, ByRef DIVS As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim MyI2 As Integer = 249
        Dim MyText As String
        Dim MyText2 As String = ""

        ' MyText starts as Nothing, which VB concatenation treats as an empty string. This puts
        ' the version first, where Open_DeepCostOptions reads it before anything else.
        MyText = MyText & MyVersion & vbCrLf
        Deep_Cost_Options_To_String(MyText, C, DIVS, MyVersion)
        ' ParentDirectory is joined directly to "TXTdata\", so it must already end with a path
        ' separator. The general cost text is built from P3.DEEP_COST(0) rather than from C, using
        ' the project's unit system.
        Dim FILE_COST_CONSTRUCTION As String = ParentDirectory & "TXTdata\" & "GEN_COST_TABLE_SHORT.TXT"
        Default_GeneralCost_To_String(P3.DEEP_COST(0), FILE_COST_CONSTRUCTION, MyText2, P3.GeneralInfo.UnitSystem, DIVS, MyVersion, P3)
        ' MyText2 is built separately and appended, so the general cost section follows the
        ' options section in the written file.
        MyText = MyText & MyText2

        Try
            FileOpen(MyI2, FileLocation2, OpenMode.Output)
            PrintLine(MyI2, MyText)
            FileClose(MyI2)
        Catch ex As Exception
            Try
                FileClose(MyI2)
            Catch ex2 As Exception
            End Try
            MsgBox(ex.ToString(), Title:=MyProgName & ": SAVING ERROR FULL COST DATA")
        End Try

    End Sub

    ''' <summary>
    ''' Parses one string, not a file, in the order Save_DeepCostOptions writes it: a version
    ''' number, the options section, then the general cost section.
    ''' </summary>
    Public Sub Open_DeepCostOptions(ByRef InputText As String, ByRef C As COST, ByRef DIVS As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim Istart As Integer = 0
        ' The version is read up to the CR of the first line and held as a Double. It is handed to
        ' both parsers, and the same Istart is passed along as their starting position.
        Dim Ver As Double = GetTextToCharNew(InputText, Istart, vbCr)

        ' The two steps have separate Try blocks. If the options section fails, the error is shown
        ' and the general cost parse still runs from whatever position Istart then holds.
        Try
            String_To_Deep_Cost_Options(Ver, InputText, C, Istart, DIVS)
        Catch ex As Exception
            MsgBox(ex.ToString(), Title:=MyProgName & ": OPENING ERROR GENERAL COST OPTIONS DATA")
        End Try

        Try
            ' Putting C.UnitSystem in parentheses passes a copy, so even a ByRef parameter in
            ' GeneneralCost_From_String cannot change C.UnitSystem itself.
            GeneneralCost_From_String(C, InputText, Istart, C.CUR, (C.UnitSystem), DIVS, Ver, P3)
        Catch ex As Exception
            MsgBox(ex.ToString(), Title:=MyProgName & ": OPENING ERROR FULL COST DATA")
        End Try

    End Sub


End Module
