' Loads steel sheet pile sections and combined sheet-pile walls from tab-separated catalogue files
' under ParentDirectory\TXTdata. It fills combo boxes with countries, manufacturers and
' designations, and stores sections in XML and in a delimited text format. The catalogue readers
' use the numbered-file calls of Visual Basic, treat the first line as a header and split each row
' on tabs. Readers that convert units compare the row's unit column with the caller's unit number
' and run the matching converter. GetSheetPileFromDatabase and both
' UpdateSheetPileListFromDatabase_ARRAY overloads wait on the shared SheetPileDataFileIsOpen flag,
' raise it while SHEETPILESDATA.TXT is open and lower it afterwards. The text writer and reader
' pairs must keep the same field order, because the readers walk the text by position.
Option Explicit On
Imports HelixPile.ModMain
Imports HelixPile.Mod_Math
Imports System.Xml
Imports System.Runtime.InteropServices

Module MOD_SheetPiles
    ''' <summary>
    ''' One catalogue section. The text fields come from the leading text columns of
    ''' SHEETPILESDATA.TXT, and after loading the numeric fields are in the caller's unit system.
    ''' </summary>
    Structure SheetPile
        Dim Designation As String
        Dim Manufacturer As String
        Dim Country As String
        Dim Shape As String
        Dim Interlock As String
        Dim HotRolled As String
        Dim A As Double     'CROSS SECTIONAL AREA
        Dim W As Double     'Weight

        ''' <summary>
        ''' The catalogue readers fill b from column 8, which they label as the sheet width. The
        ''' drawing code uses it as the overall length of the section outline.
        ''' </summary>
        Dim b As Double      'IBEAM WIDTH
        Dim h As Double      'IBEAM HEIGHT
        Dim Tw As Double     'IBEAM WEB THICKNESS
        Dim Tf As Double     'IBEAM FLANGE THICKNESS
        Dim Ixx As Double
        Dim Sxx As Double
        ''' <summary>
        ''' Zxx is assigned only by ReadSheetPileXML, which sets it to -1 when the element is
        ''' absent. The catalogue readers leave it as it was.
        ''' </summary>
        Dim Zxx As Double
        Dim Alpha As Double   'ANGLE AT WHICH THE U-PROFILE IS ROLLED CAN VARY
    End Structure
    ''' <summary>
    ''' Extra geometry for a combined wall made of a sheet pile plus a connecting beam or pipe. The
    ''' three OpenFromDataBase functions fill it, and CombinedSheetPileAddData_ModifyUnits converts
    ''' it.
    ''' </summary>
    Structure CombinedSheetPileAdditionalData
        'Dimensions
        Dim v As Double
        ''' <summary>
        ''' The single-pile loader copies v2 into v3. The double-pile loader reads v3 from its own
        ''' column. The pipe loader sets all four to half the pipe diameter.
        ''' </summary>
        Dim v1 As Double
        Dim v2 As Double
        Dim v3 As Double

        ''' <summary>
        ''' The vB group mirrors v, v1, v2 and v3 for the beam side. The pipe loader sets all four
        ''' to zero.
        ''' </summary>
        Dim vB As Double
        Dim vB1 As Double
        Dim vB2 As Double
        Dim vB3 As Double

        ''' <summary>
        ''' The index fields are written and read by the XML and text routines in this module; no
        ''' other code here assigns them.
        ''' </summary>
        Dim SteelBeamIndexBeam As Integer
        Dim SteelBeamIndexSheet As Integer
        Dim SteelBeamIndexConnectors As Integer

        ''' <summary>
        ''' Sxx1 and Sxx2 are the two section moduli of the combined section. The loaders store the
        ''' smaller of them in the combined SheetPile's Sxx.
        ''' </summary>
        Dim Sxx1 As Double
        Dim Sxx2 As Double
        Dim SxxB2 As Double         'Section modulus of the connecting beam only

        Dim u As Double             'Dist from sheet pile web to beam web
        Dim u1 As Double            'Dist from sheet pile edge to beam bottom flange edge

        Dim SystemWidth As Double   'SHEET PILE SPACING !!!
    End Structure

    ''' <summary>
    ''' Shared busy flag for SHEETPILESDATA.TXT. The database readers poll it until it is False, set
    ''' it before opening the file and clear it in Finally. Any path that set it must clear it, or
    ''' later callers spin forever.
    ''' </summary>
    Public SheetPileDataFileIsOpen As Boolean
    ''' <summary>
    ''' Adds every country returned by the function overload to CBX, without clearing what the box
    ''' already holds.
    ''' </summary>
    Public Sub SheetPileListOfCountries(ByRef CBX As ComboBox)
        Dim COUNTRYlst As New List(Of String)
        COUNTRYlst = SheetPileListOfCountries()
        For i = 0 To COUNTRYlst.Count - 1
            CBX.Items.Add(COUNTRYlst(i))
        Next
    End Sub
    ''' <summary>
    ''' Reads the catalogue and returns the country column of every data row. The header line only
    ''' picks which column that is.
    ''' </summary>
    Public Function SheetPileListOfCountries() As List(Of String)
        Dim SheetPile_List As New List(Of String)
        Dim FILENUM As Integer
        Dim FILE As String
        Dim LN As String
        Dim DIVFILE() As String
        Dim FOUND As Boolean
        Dim I, CNT As Integer
        Dim CNTRY_NDX As Integer
        Try
            FILENUM = 1
            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            ' The fixed file number 1 is closed in Finally. If number 1 is already open, FileOpen
            ' throws, CNT is still 0, and the message is shown before an empty list is returned.
            FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE
            FOUND = False
            ' Column 2 is the default. The header scan below replaces it with the first header
            ' cell starting with "COUNTRY".
            CNTRY_NDX = 2
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                CNT = CNT + 1
                DIVFILE = LN.Split(Chr(9))
                If CNT > 1 Then
                    If DIVFILE IsNot Nothing Then
                        ' A data row with fewer cells than the country index throws. That
                        ' exception ends the read, and because CNT is then above 0 the rows
                        ' collected so far are returned without a message.
                        SheetPile_List.Add(DIVFILE(CNTRY_NDX))
                    End If
                Else
                    For I = 0 To DIVFILE.GetUpperBound(0)
                        If DIVFILE(I).StartsWith("COUNTRY") Then
                            CNTRY_NDX = I
                            Exit For
                        End If
                    Next
                End If
            Loop
        Catch ex As Exception
            ' CNT stays 0 only when the open or the first read fails, so the message appears for a
            ' missing or unreadable file and not for a bad row.
            If CNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE)
            End If
        Finally
            FileClose(1)
        End Try
        ' ListRemoveDuplicates runs last, so each country appears once however many sections list
        ' it.
        ListRemoveDuplicates(SheetPile_List)
        Return SheetPile_List
    End Function
    ''' <summary>
    ''' Adds every manufacturer returned by the function overload to CBX, leaving existing items in
    ''' place.
    ''' </summary>
    Public Sub SheetPileListOfManufacturers(ByRef CBX As ComboBox)
        Dim MANFlst As New List(Of String)
        MANFlst = SheetPileListOfManufacturers()
        For i = 0 To MANFlst.Count - 1
            CBX.Items.Add(MANFlst(i))
        Next
    End Sub
    ''' <summary>
    ''' Same reading as the country list, but for the manufacturer column.
    ''' </summary>
    Public Function SheetPileListOfManufacturers() As List(Of String)
        Dim SheetPile_List As New List(Of String)
        Dim FILENUM As Integer
        Dim FILE As String
        Dim LN As String
        Dim DIVFILE() As String
        Dim FOUND As Boolean
        Dim I, CNT As Integer
        Dim MN_NDX As Integer

        Try
            FILENUM = 1
            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE
            FOUND = False
            ' Column 1 is the default. The header scan below replaces it with the first header
            ' cell starting with "MAN".
            MN_NDX = 1
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                CNT = CNT + 1
                DIVFILE = LN.Split(Chr(9))
                If CNT > 1 Then
                    If DIVFILE IsNot Nothing Then
                        SheetPile_List.Add(DIVFILE(MN_NDX))
                    End If
                Else
                    For I = 0 To DIVFILE.GetUpperBound(0)
                        If DIVFILE(I).StartsWith("MAN") Then
                            MN_NDX = I
                            Exit For
                        End If
                    Next
                End If
            Loop
        Catch ex As Exception
            If CNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE)
            End If
        Finally
            FileClose(1)
        End Try
        ListRemoveDuplicates(SheetPile_List)
        Return SheetPile_List
    End Function
    ''' <summary>
    ''' Appends the designation in column 0 of every data row, skipping only the header, to MyCBX.
    ''' The box is not cleared first.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As ComboBox)
        Dim FILENUM As Integer
        Dim FILE As String
        Dim LN As String
        Dim DIVFILE() As String
        Dim FOUND As Boolean
        Dim CNT As Integer
        Dim ndx_DES As Integer

        Try


            ' FreeFile picks an unused number, so this reader does not share number 1 with the
            ' list functions above.
            FILENUM = FreeFile()
            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE
            FOUND = False
            ndx_DES = 0
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                CNT = CNT + 1
                DIVFILE = LN.Split(vbTab)
                ' CNT is 1 on the header line, so only lines from the second onward are added.
                If CNT > 1 Then
                    If DIVFILE IsNot Nothing Then
                        MyCBX.Items.Add(DIVFILE(ndx_DES))
                    End If
                End If
            Loop
        Catch ex As Exception
            ' The message only appears when nothing was read. A later failure leaves the rows
            ' added so far in the box.
            If CNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE)
            End If
        Finally
            FileClose(FILENUM)
        End Try
    End Sub
    ''' <summary>
    ''' Same reading as the overload above, for an Elegant.Ui combo box.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As Elegant.Ui.ComboBox)
        Dim FILENUM As Integer
        Dim FILE As String
        Dim LN As String
        Dim DIVFILE() As String
        Dim FOUND As Boolean
        Dim CNT As Integer
        Dim ndx_DES As Integer

        Try


            FILENUM = FreeFile()
            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE
            FOUND = False
            ndx_DES = 0
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                CNT = CNT + 1
                DIVFILE = LN.Split(vbTab)
                If CNT > 1 Then
                    If DIVFILE IsNot Nothing Then
                        MyCBX.Items.Add(DIVFILE(ndx_DES))
                    End If
                End If
            Loop
        Catch ex As Exception
            If CNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE)
            End If
        Finally
            FileClose(FILENUM)
        End Try
    End Sub
    ''' <summary>
    ''' Clears MyCBX, then adds the designation of each data row whose manufacturer (column 1) and
    ''' country (column 2) pass the filters.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As ComboBox, ByRef MAN As String, ByRef COUNTRY As String)
        MyCBX.Items.Clear()

        Dim FILENUM As Integer
        Dim FILE As String
        Dim LN As String
        Dim DIVFILE() As String
        Dim FOUND As Boolean
        Dim CNT As Integer
        Dim MANIDX As Integer = 1
        Dim COUNTRYIDX As Integer = 2
        Dim DES As String
        Dim CT As String
        Dim MN As String

        Dim OK_MN As Boolean
        Dim OK_CN As Boolean

        Dim NDX As Integer

        Try
            FILENUM = 1
            ' FreeFile overrides the 1 set just before, so the number actually used is whatever
            ' FreeFile returns.
            FILENUM = FreeFile()
            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE

            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                CNT = CNT + 1
                DIVFILE = LN.Split(Chr(9))
                If CNT > 1 Then
                    If DIVFILE IsNot Nothing Then
                        MN = DIVFILE(MANIDX)
                        CT = DIVFILE(COUNTRYIDX)
                        OK_MN = False
                        OK_CN = False
                        ' Any filter value that starts with "ALL" accepts every row. For example,
                        ' "ALL MANUFACTURERS" lists all makers, while "Acme" keeps only rows whose
                        ' column 1 is exactly "Acme".
                        If MAN.StartsWith("ALL") Then
                            OK_MN = True
                        Else
                            If MAN = MN Then OK_MN = True
                        End If
                        If COUNTRY.StartsWith("ALL") Then
                            OK_CN = True
                        Else
                            If COUNTRY = CT Then OK_CN = True
                        End If
                        ' Both tests must pass. For example, MAN "ALL…" with COUNTRY "USA" lists
                        ' every section whose column 2 equals "USA".
                        If (OK_CN = True) And (OK_MN = True) Then MyCBX.Items.Add(DIVFILE(0))
                    End If
                End If
            Loop
        Catch ex As Exception
            If CNT = 0 Then MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE)
        Finally
            FileClose(FILENUM)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the first data row whose designation (column 0) equals MYDES, ignoring case, and
    ''' copies columns 0–15 into MyST. If the row's unit system differs from MyU, the values are
    ''' converted. When no row matches, MyST keeps its previous contents.
    ''' </summary>
    Public Sub GetSheetPileFromDatabase(ByVal MYDES As String, ByRef MyST As SheetPile, ByRef MyU As Integer, ByRef DoRound As Boolean, Optional ByVal OverrideFileNumber As Integer = -1)
        Dim FILE As String
        Dim FILENUM As Integer
        Dim LN As String
        Dim CNT As Integer
        Dim NTRY As Integer
        Dim NDX_DES As Integer = 0
        Dim NDX_U As Integer
        Dim DIVFILE() As String
        Dim OK As Boolean
        Try
            ' Polls the shared flag every 0.25 s until another reader has cleared it, then claims
            ' it.
            Do Until SheetPileDataFileIsOpen = False
                wait(0.25)
            Loop
            SheetPileDataFileIsOpen = True

            FILENUM = FreeFile()
            ' A positive OverrideFileNumber replaces the FreeFile choice. The close below releases
            ' that number in case it is still held, ignoring any error.
            If OverrideFileNumber > 0 Then FILENUM = OverrideFileNumber

            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            Try
                FileClose(FILENUM)
            Catch ex As Exception
            End Try
            ' Up to 11 open attempts (NTRY 0 to 10) with 0.5 s pauses cover a file briefly held
            ' elsewhere. After the last attempt, one more open outside the inner Try lets its
            ' exception reach the outer Catch.
            For NTRY = 0 To 10
                Try
                    FileOpen(FILENUM, FILE, OpenMode.Input)
                    SheetPileDataFileIsOpen = True
                    OK = True
                    Exit For
                Catch ex As Exception
                    wait(0.5)
                End Try
            Next
            If OK = False Then
                FileOpen(FILENUM, FILE, OpenMode.Input)
            End If

            ' The first line is the header and is read and discarded before the search.
            LN = LineInput(FILENUM)
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                ' Smart_DecimalStringReplace is applied to the whole line before splitting, so
                ' CDbl sees the text it returns.
                Smart_DecimalStringReplace(LN, ".")
                DIVFILE = LN.Split(vbTab)
                ' Both sides are uppercased and compared in text mode, so "az18" matches "AZ18".
                If StrComp(MYDES.ToUpper, DIVFILE(NDX_DES).ToUpper, CompareMethod.Text) = 0 Then
                    MyST.Designation = DIVFILE(0)
                    MyST.Manufacturer = DIVFILE(1)
                    MyST.Country = DIVFILE(2)
                    MyST.Shape = DIVFILE(3)
                    MyST.Interlock = DIVFILE(4)
                    MyST.HotRolled = DIVFILE(5)
                    ' Column 6 is a 1-based unit-system number. It indexes UnitConvert as NDX_U -
                    ' 1, so 1 selects UnitConvert(0).
                    NDX_U = CInt(DIVFILE(6))

                    MyST.A = CDbl(DIVFILE(7))          'CROSS SECTIONAL AREA
                    MyST.b = CDbl(DIVFILE(8))           'SHEET WIDTH
                    MyST.W = CDbl(DIVFILE(9))           'SHEET WEIGHT
                    MyST.h = CDbl(DIVFILE(10))
                    MyST.Tf = CDbl(DIVFILE(11))
                    MyST.Tw = CDbl(DIVFILE(12))
                    MyST.Ixx = CDbl(DIVFILE(13))
                    MyST.Sxx = CDbl(DIVFILE(14))
                    MyST.Alpha = CDbl(DIVFILE(15))

                    ' Converts only when the file's unit system differs from the caller's. For
                    ' example, a row marked 1 read with MyU = 2 is converted from UnitConvert(0)
                    ' to UnitConvert(1), with rounding controlled by DoRound.
                    If NDX_U <> MyU Then
                        Dim U As UnitConversion
                        U = DetermineUnitConvertor(UnitConvert(NDX_U - 1), UnitConvert(MyU - 1))
                        ModifyUnits_SheetPile(MyST, U, DoRound)
                    End If
                    ' Stops at the first match, so a designation listed twice returns only its
                    ' earlier row.
                    Exit Do

                End If
            Loop

        Catch ex As Exception
            ' CNT is never advanced in this method, so any exception in the Try shows this message
            ' with the exception text.
            If CNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found. File number: " & FILENUM & ", " & FILE & " " & ex.ToString)
            End If
        Finally
            ' Closing in Finally and lowering the flag there lets the next waiting reader proceed
            ' even after an error.
            FileClose(FILENUM)
            SheetPileDataFileIsOpen = False
        End Try
        SheetPileDataFileIsOpen = False
    End Sub
    ''' <summary>
    ''' Reads all of SHEETPILESDATA.TXT into one string and walks it by character position,
    ''' splitting fields on "~". It fills MyST from the first record whose leading field matches
    ''' MYDES, ignoring case.
    ''' </summary>
    Public Sub GetSheetPileFromDatabase_OLD(ByVal MYDES As String, ByRef MyST As SheetPile, ByRef MyU As Integer, ByRef DoRound As Boolean, Optional ByVal OverrideFileNumber As Integer = -1)
        Dim FILE As String = ParentDirectory & "TXTdata\" & "DATABASE_v3MOD.txt"
        Dim NDX As Integer
        Dim FILENUM As Integer
        Dim LN As String
        Dim CNT As Integer
        Dim LNCNT As Integer
        Dim INS As String
        Dim DAT As String
        Dim LOC As Integer
        Dim LENDAT As Integer
        Dim NDX_DES As Integer = 0
        Dim NDX_U As Integer
        Dim DIVFILE() As String
        Dim OK As Boolean
        Try
            FILENUM = FreeFile()
            If OverrideFileNumber > 0 Then FILENUM = OverrideFileNumber

            FILE = ParentDirectory
            ' This later assignment replaces the path set in the declaration, so
            ' SHEETPILESDATA.TXT is the file read.
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"
            ' Waits for the flag to be clear but does not raise it until after the open below.
            Do Until SheetPileDataFileIsOpen = False
                wait(0.1)
            Loop
            Try
                FileClose(FILENUM)
            Catch ex As Exception
            End Try
            ' Up to three open attempts with 0.1 s pauses, then a final unguarded attempt whose
            ' failure goes to the Catch.
            For CNT = 0 To 2
                Try
                    FileOpen(FILENUM, FILE, OpenMode.Input)
                    OK = True
                    Exit For
                Catch ex As Exception
                    wait(0.1)
                End Try
            Next
            If OK = False Then
                FileOpen(FILENUM, FILE, OpenMode.Input)
            End If
            SheetPileDataFileIsOpen = True
            ' Every line is appended with vbCrLf, and LNCNT counts them. The loop below runs at
            ' most once per line.
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                INS = INS & LN + vbCrLf
                LNCNT = LNCNT + 1
            Loop
            ' The decimal replacement is applied once to the whole buffer rather than line by
            ' line.
            Smart_DecimalStringReplace(INS, ".")
            LENDAT = INS.Length
            LOC = 0
            For NDX = 1 To LNCNT
                ' LOC is advanced past each field by its length plus one delimiter character, so
                ' the next GetTextToChar call starts at the following field.
                DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                LOC = LOC + DAT.Length + 1
                If StrComp(MYDES.ToUpper, DAT.ToUpper, CompareMethod.Text) = 0 Then
                    MyST.Designation = DAT
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)   'MANUFACTURER
                    MyST.Manufacturer = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Country = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Shape = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Interlock = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.HotRolled = DAT
                    LOC = LOC + DAT.Length + 1
                    ' The unit number is taken with GetTextToCharNew before the area is read,
                    ' using the same LOC.
                    NDX_U = GetTextToCharNew(INS, LOC, "~")
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.A = DAT
                    LOC = LOC + DAT.Length + 1

                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.b = DAT
                    LOC = LOC + DAT.Length + 1

                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.W = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.h = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Tf = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Tw = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Ixx = DAT
                    LOC = LOC + DAT.Length + 1
                    DAT = GetTextToChar(INS, LOC, LENDAT, "~", True)
                    MyST.Sxx = DAT
                    LOC = LOC + DAT.Length + 1
                    ' Alpha is the last field of its line, so it is read up to vbCrLf instead of
                    ' "~".
                    DAT = GetTextToChar(INS, LOC, LENDAT, vbCrLf, True)
                    MyST.Alpha = DAT
                    LOC = LOC + DAT.Length + 1

                    ' Same unit rule as GetSheetPileFromDatabase: convert when the record's unit
                    ' number differs from MyU.
                    If NDX_U <> MyU Then
                        Dim U As UnitConversion
                        U = DetermineUnitConvertor(UnitConvert(NDX_U - 1), UnitConvert(MyU - 1))
                        ModifyUnits_SheetPile(MyST, U, DoRound)
                    End If
                    Exit For
                End If
                ' On a non-matching record, the rest of the line is skipped. The extra 2 covers
                ' the two characters of vbCrLf.
                DAT = GetTextToChar(INS, LOC, LENDAT, vbCrLf, True)
                LOC = LOC + DAT.Length + 2
            Next

        Catch ex As Exception
            If LNCNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found. File number: " & FILENUM & ", " & FILE & " " & ex.ToString)
            End If
        Finally
            FileClose(FILENUM)
            SheetPileDataFileIsOpen = False
        End Try
    End Sub
    ''' <summary>
    ''' Appends one entry per data row to five parallel lists (designation, manufacturer, depth,
    ''' area, weight), converting numeric values to unit system MyU. The lists are not cleared here.
    ''' </summary>
    Public Sub UpdateSheetPileListFromDatabase_ARRAY(ByRef BM_L As List(Of String), ByRef BM_M As List(Of String), ByRef BM_D As List(Of Double), ByRef BM_A As List(Of Double), ByRef BM_W As List(Of Double), ByRef MyU As Integer, ByVal OverrideFileNumber As Integer)
        Dim FILE As String = ParentDirectory & "TXTdata\" & "DATABASE_v3MOD.txt"
        Dim I As Integer
        Dim FILENUM As Integer
        Dim LN As String
        Dim CNT As Integer
        Dim NTRY As Integer
        Dim NDX_U As Integer
        Dim DIVFILE() As String
        Dim OK As Boolean
        Dim VAR As Double
        Try
            ' Waits for the shared flag, then claims it before opening the file.
            Do Until SheetPileDataFileIsOpen = False
                wait(0.5)
            Loop
            SheetPileDataFileIsOpen = True
            FILENUM = FreeFile()
            If OverrideFileNumber > 0 Then FILENUM = OverrideFileNumber

            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"

            Try
                FileClose(FILENUM)
            Catch ex As Exception

            End Try
            ' Three open attempts with 0.1 s pauses, then a final unguarded attempt.
            For NTRY = 0 To 2
                Try
                    FileOpen(FILENUM, FILE, OpenMode.Input)
                    SheetPileDataFileIsOpen = True
                    OK = True
                    Exit For
                Catch ex As Exception
                    wait(0.1)
                End Try
            Next
            If OK = False Then
                FileOpen(FILENUM, FILE, OpenMode.Input)
            End If


            LN = LineInput(FILENUM)
            I = -1
            Do Until EOF(FILENUM)
                I = I + 1
                LN = LineInput(FILENUM)
                Smart_DecimalStringReplace(LN, ".")
                DIVFILE = LN.Split(vbTab)
                BM_L.Add(DIVFILE(0))
                BM_M.Add(DIVFILE(1))
                NDX_U = CInt(DIVFILE(6))        'Unit number

                ' Area comes from column 7, weight from column 9 and depth from column 10 (the h
                ' column). Column 8 is skipped.
                VAR = CDbl(DIVFILE(7))          'CROSS SECTIONAL AREA
                BM_A.Add(VAR)

                VAR = CDbl(DIVFILE(9))          'SHEET WEIGHT
                BM_W.Add(VAR)

                VAR = CDbl(DIVFILE(10))
                BM_D.Add(VAR)

                If NDX_U <> MyU Then
                    Dim U As UnitConversion
                    U = DetermineUnitConvertor(UnitConvert(NDX_U - 1), UnitConvert(MyU - 1))
                    ' Depth is scaled by U.Dx, area by the ratio U.A / U.L and weight by U.W. For
                    ' example, with U.Dx = 2 a depth of 10 becomes 20.
                    BM_D(I) *= U.Dx
                    BM_A(I) *= (U.A / U.L)
                    BM_W(I) *= U.W
                End If

            Loop

        Catch ex As Exception
            If CNT = 0 Then MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE & " Filenum: " & FILENUM & " " & ex.ToString)
        Finally
            FileClose(FILENUM)
            SheetPileDataFileIsOpen = False
        End Try
        SheetPileDataFileIsOpen = False
    End Sub
    ''' <summary>
    ''' Clears the five parallel lists, then fills them only with rows whose manufacturer (column 1)
    ''' equals ManufacturerName, ignoring case. Unit conversion follows the overload above.
    ''' </summary>
    Public Sub UpdateSheetPileListFromDatabase_ARRAY(ByRef BM_L As List(Of String), ByRef BM_M As List(Of String), ByRef BM_D As List(Of Double), ByRef BM_A As List(Of Double), ByRef BM_W As List(Of Double), ByRef ManufacturerName As String, ByRef MyU As Integer, ByVal OverrideFileNumber As Integer)
        Dim FILE As String
        Dim I As Integer
        Dim FILENUM As Integer
        Dim LN As String
        Dim CNT As Integer
        Dim NTRY As Integer
        Dim NDX_U As Integer
        Dim DIVFILE() As String
        Dim OK As Boolean
        Dim VAR As Double
        Try
            Do Until SheetPileDataFileIsOpen = False
                wait(0.5)
            Loop
            SheetPileDataFileIsOpen = True
            FILENUM = FreeFile()
            If OverrideFileNumber > 0 Then FILENUM = OverrideFileNumber

            FILE = ParentDirectory
            FILE = FILE & "TXTdata\" & "SHEETPILESDATA.TXT"

            Try
                FileClose(FILENUM)
            Catch ex As Exception

            End Try
            ' Eleven open attempts with 0.1 s pauses, then a final unguarded attempt.
            For NTRY = 0 To 10
                Try
                    FileOpen(FILENUM, FILE, OpenMode.Input)
                    SheetPileDataFileIsOpen = True
                    OK = True
                    Exit For
                Catch ex As Exception
                    wait(0.1)
                End Try
            Next
            If OK = False Then
                FileOpen(FILENUM, FILE, OpenMode.Input)
            End If
            BM_L.Clear()            'DESIGNATION
            BM_M.Clear()            'MANUFACTURER
            BM_D.Clear()            'DEPTH
            BM_A.Clear()            'AREA
            BM_W.Clear()            'WEIGHT

            LN = LineInput(FILENUM)
            I = -1
            Do Until EOF(FILENUM)
                LN = LineInput(FILENUM)
                Smart_DecimalStringReplace(LN, ".")
                DIVFILE = LN.Split(vbTab)
                If ManufacturerName.ToUpper = DIVFILE(1).ToUpper Then
                    I = I + 1
                    BM_L.Add(DIVFILE(0))
                    BM_M.Add(DIVFILE(1))
                    NDX_U = CInt(DIVFILE(6))

                    VAR = CDbl(DIVFILE(7))          'CROSS SECTIONAL AREA
                    BM_A.Add(VAR)

                    VAR = CDbl(DIVFILE(9))          'SHEET WEIGHT
                    BM_W.Add(VAR)

                    VAR = CDbl(DIVFILE(10))
                    BM_D.Add(VAR)
                    If NDX_U <> MyU Then
                        Dim U As UnitConversion
                        U = DetermineUnitConvertor(UnitConvert(NDX_U - 1), UnitConvert(MyU - 1))
                        BM_D(I) *= U.Dx
                        BM_A(I) *= (U.A / U.L)
                        BM_W(I) *= U.W
                    End If
                End If
            Loop

        Catch ex As Exception
            If CNT = 0 Then MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." & FILE & " Filenum: " & FILENUM & " " & ex.ToString)
        Finally
            FileClose(FILENUM)
            SheetPileDataFileIsOpen = False
        End Try
        SheetPileDataFileIsOpen = False
    End Sub

    ''' <summary>
    ''' Writes s as an element named GENNAME with an ID attribute and one child element per field,
    ''' including Zxx. ReadSheetPileXML reads back the same element names.
    ''' </summary>
    Public Sub WriteSheetPileToXML(ByRef wn As XmlWriter, ByRef s As SheetPile, ByRef GENNAME As String, ByRef ID As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)

        wn.WriteElementString("Designation", s.Designation)
        wn.WriteElementString("Manufacturer", s.Manufacturer)
        wn.WriteElementString("Country", s.Country)
        wn.WriteElementString("Shape", s.Shape)
        wn.WriteElementString("Interlock", s.Interlock)
        wn.WriteElementString("HotRolled", s.HotRolled)
        ' The Double values are turned into strings by implicit conversion, which follows the
        ' current culture. ReadSheetPileXML parses them with CDbl under the same rule.
        wn.WriteElementString("A", s.A)
        wn.WriteElementString("W", s.W)
        wn.WriteElementString("b", s.b)
        wn.WriteElementString("h", s.h)
        wn.WriteElementString("Tw", s.Tw)
        wn.WriteElementString("Tf", s.Tf)
        wn.WriteElementString("Ixx", s.Ixx)
        wn.WriteElementString("Sxx", s.Sxx)
        wn.WriteElementString("Alpha", s.Alpha)
        wn.WriteElementString("Zxx", s.Zxx)
        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Fills s from the child elements of wn, matched by local name. Unknown names are ignored, and
    ''' fields with no element keep the value s already had.
    ''' </summary>
    Public Sub ReadSheetPileXML(ByRef wn As XmlNode, ByRef s As SheetPile)
        Dim reader As XmlNodeList = wn.ChildNodes
        ' Zxx is preset to -1, so XML without a Zxx element yields -1 rather than a stale value.
        s.Zxx = -1.0R
        For Each node As XmlNode In reader
            Dim label As String = node.LocalName

            Select Case label
                Case "Designation"
                    s.Designation = node.InnerText
                Case "Manufacturer"
                    s.Manufacturer = node.InnerText
                Case "Country"
                    s.Country = node.InnerText
                Case "Shape"
                    s.Shape = node.InnerText
                Case "Interlock"
                    s.Interlock = node.InnerText
                Case "HotRolled"
                    s.HotRolled = node.InnerText
                Case "A"
                    s.A = CDbl(node.InnerText)
                Case "W"
                    s.W = CDbl(node.InnerText)
                Case "b"
                    s.b = CDbl(node.InnerText)
                Case "h"
                    s.h = CDbl(node.InnerText)
                Case "Tw"
                    s.Tw = CDbl(node.InnerText)
                Case "Tf"
                    s.Tf = CDbl(node.InnerText)
                Case "Ixx"
                    s.Ixx = CDbl(node.InnerText)
                Case "Sxx"
                    s.Sxx = CDbl(node.InnerText)
                Case "Alpha"
                    s.Alpha = CDbl(node.InnerText)
                Case "Zxx"
                    s.Zxx = CDbl(node.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Appends s to e as four lines: designation, shape, then the eight numbers followed by
    ''' country, manufacturer, hot-rolled and interlock separated by DIVS, then Alpha.
    ''' StringToSheetPile reads this layout back.
    ''' </summary>
    Public Sub SheetPileToString(ByRef e As String, ByRef S As SheetPile, ByRef DIVS As String)
        ' Empty text fields are written as one space. Because S is passed ByRef, the caller's
        ' record keeps the space afterwards.
        If S.Designation = "" Then S.Designation = " "
        e = e & S.Designation & vbCrLf
        If S.Shape = "" Then S.Shape = " "
        e = e & S.Shape & vbCrLf
        ' Each number is followed by DIVS, so the country text continues on the same line after
        ' the last separator.
        e = e &
            S.A & DIVS &
            S.b & DIVS &
            S.h & DIVS &
            S.Ixx & DIVS &
            S.Sxx & DIVS &
            S.Tf & DIVS &
            S.Tw & DIVS &
            S.W & DIVS

        If S.Country = "" Then S.Country = " "
        If S.Manufacturer = "" Then S.Manufacturer = " "
        If S.HotRolled = "" Then S.HotRolled = " "
        If S.Interlock = "" Then S.Interlock = " "

        e = e & S.Country & DIVS &
            S.Manufacturer & DIVS &
            S.HotRolled & DIVS &
            S.Interlock &
            vbCrLf

        ' Alpha gets its own line. StringToSheetPile reads that line only for MyVER of 8.121 or
        ' higher.
        e = e & S.Alpha & vbCrLf

    End Sub
    ''' <summary>
    ''' Parses the layout written by SheetPileToString, starting at index nST of e. It returns the
    ''' index just past the last line consumed, so the caller can continue reading the next item.
    ''' </summary>
    Public Function StringToSheetPile(ByRef e As String, ByVal nST As Integer, ByRef S As SheetPile, ByRef DIVS As String, ByRef MyVER As Double) As Integer
        Dim DUM As String
        Dim LT As Integer
        Dim LN As Integer
        Dim LD As Boolean = False

        ' LT is the last valid index of e and is passed as the end bound to every GetTextToChar
        ' call.
        LT = e.Length - 1

        LN = nST
        S.Designation = GetTextToChar(e, LN, LT, vbCrLf, True)
        DUM = S.Designation.ToString
        ' The extra 2 skips the vbCrLf that ends the designation line. Single-character DIVS
        ' separators advance by 1 instead.
        LN = LN + DUM.Length + 2
        S.Shape = GetTextToChar(e, LN, LT, vbCrLf, True)
        DUM = S.Shape.ToString
        LN = LN + DUM.Length + 2


        ' The position advances by the length of the parsed number's ToString, not the raw text.
        ' Text written as "12.5" advances 4 characters, but text written as "12.50" would leave
        ' the position one short.
        S.A = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.A.ToString
        LN = LN + DUM.Length + 1

        S.b = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.b.ToString
        LN = LN + DUM.Length + 1

        S.h = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.h.ToString
        LN = LN + DUM.Length + 1

        S.Ixx = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.Ixx.ToString
        LN = LN + DUM.Length + 1

        S.Sxx = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.Sxx.ToString
        LN = LN + DUM.Length + 1

        S.Tf = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.Tf.ToString
        LN = LN + DUM.Length + 1

        ' Tw keeps the raw field text in DUM, so its advance follows the characters actually in
        ' the file.
        DUM = GetTextToChar(e, LN, LT, DIVS, True)
        S.Tw = CDbl(DUM)
        DUM = DUM
        LN = LN + DUM.Length + 1

        S.W = CDbl(GetTextToChar(e, LN, LT, DIVS, True))
        DUM = S.W.ToString
        LN = LN + DUM.Length + 1

        S.Country = GetTextToChar(e, LN, LT, DIVS, True)
        DUM = S.Country.ToString
        LN = LN + DUM.Length + 1

        S.Manufacturer = GetTextToChar(e, LN, LT, DIVS, True)
        DUM = S.Manufacturer.ToString
        LN = LN + DUM.Length + 1

        S.HotRolled = GetTextToChar(e, LN, LT, DIVS, True)
        DUM = S.HotRolled.ToString
        LN = LN + DUM.Length + 1

        S.Interlock = GetTextToChar(e, LN, LT, vbCrLf, True)
        DUM = S.Interlock.ToString
        LN = LN + DUM.Length + 2

        ' Older texts have no Alpha line. They get 45 and the position does not move.
        If MyVER >= 8.121 Then
            DUM = GetTextToChar(e, LN, LT, vbCrLf, True)
            S.Alpha = CDbl(DUM)
            LN = LN + DUM.Length + 2
        Else
            S.Alpha = 45
        End If
        StringToSheetPile = LN
    End Function
    ''' <summary>
    ''' Turns a sheet pile into a SteelBeam for a width Lz. Area, Ixx and the section moduli are
    ''' multiplied by Lz, and missing thicknesses are replaced by A / (1.5 × Bf).
    ''' </summary>
    Public Sub Transfer_Sheet_To_Beam(ByRef SH As SheetPile, ByRef BM As SteelBeam, ByRef Esteel As Double, ByRef Fy As Double, ByRef MyU As Integer, ByVal Lz As Double)
        Dim Bf As Double = 12
        ' Bf is 12 for unit system 1. Otherwise it is 100 scaled by the ratio of the Dx factors of
        ' UnitConvert(1) and the current system.
        If MyU >= 2 Then Bf = 100 * UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx

        BM.Type = 0
        BM.A = SH.A * Lz
        BM.bf = Bf
        BM.tf = SH.Tf
        If SH.Tf = 0 Then
            ' Substitute thickness when Tf is 0. For example, A = 6 and Bf = 12 give 6 / 18 =
            ' 0.333.
            BM.tf = SH.A / (1.5 * Bf)
        End If
        BM.D = SH.h
        ' T is the depth less two flange thicknesses, using the substitute when Tf was 0.
        BM.T = BM.D - 2 * BM.tf
        BM.tP = SH.Tf
        If SH.Tf = 0 Then BM.tP = SH.A / (1.5 * Bf)
        BM.E = Esteel

        ' Ixx is scaled by Lz before Iyy and J are derived from it, so both inherit the width.
        BM.Ixx = SH.Ixx * Lz
        BM.Iyy = BM.Ixx
        BM.J = BM.Ixx * 2 * Lz
        BM.E = Esteel
        BM.IsComposite = False

        BM.W = 0
        BM.Zxx = SH.Sxx * Lz
        BM.Zyy = SH.Sxx * Lz
        BM.Fy = Fy
        BM.k = BM.tf

        ' Cw starts at a fixed 1.0E+7. For unit systems above 1 it is multiplied by the sixth
        ' power of the ratio of the Dx factors of UnitConvert(0) and the current system.
        BM.Cw = 1.0E+7
        If MyU >= 2 Then
            BM.Cw *= (UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx) ^ 6
        End If


        Try
            ' Uses the unscaled SH.Ixx and SH.A. Double division by a zero A gives infinity or NaN
            ' rather than an exception, so the Catch only handles an exception.
            BM.rX = Math.Sqrt(SH.Ixx / SH.A)
        Catch ex As Exception
            BM.rX = 0
        End Try
        BM.rY = BM.rX
        BM.rT = BM.rX
        BM.Sxx = SH.Sxx * Lz
        BM.Syy = SH.Sxx * Lz
        ' These final assignments replace earlier values: tf returns to SH.Tf, W becomes SH.W and
        ' J becomes 2 × Ixx. The substitute thickness therefore survives only in T, tP and k.
        BM.tf = SH.Tf
        BM.tw = SH.Tw
        ' tw gets the same substitute thickness when the sheet's web thickness is 0.
        If BM.tw = 0 Then BM.tw = SH.A / (1.5 * Bf)
        BM.W = SH.W
        BM.J = 2.0 * BM.Ixx
    End Sub
    ''' <summary>
    ''' Draws one sheet pile cross-section on g. It builds outline points in section units for the
    ''' shape, mirrors them when DrawUP is True, rotates by THETA degrees, then maps to pixels
    ''' around (Xo, Yo) at SCL pixels per unit and fills and outlines the result.
    ''' </summary>
    Public Sub Draw_SheetPileSection(ByRef g As System.Drawing.Graphics, ByRef S As SheetPile, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer,
                              ByRef DrawUP As Boolean, ByRef Fcolor As System.Drawing.Color, ByRef FcolorIn As System.Drawing.Color, ByRef THETA As Double)

        Dim FONT1 As New System.Drawing.Font("Arial", 10)
        Dim X() As Double
        Dim Y() As Double
        Dim XI() As Integer
        Dim YI() As Integer
        Dim V As Double
        Dim H As Double
        Dim PH As Double
        Dim NPTS As Integer
        Dim X4() As Double
        Dim Y4() As Double
        Dim XI4() As Integer
        Dim YI4() As Integer
        Dim GPATH As System.Drawing.Drawing2D.GraphicsPath
        Dim GPATH4 As System.Drawing.Drawing2D.GraphicsPath
        Dim PEN1 As System.Drawing.Pen
        Dim DRAWB As System.Drawing.SolidBrush
        Dim FILLB As System.Drawing.SolidBrush
        If DrawUP = False Then
            Select Case S.Shape.ToUpper
                ' Shape "A" is a plain strip Tf wide and half of b long, drawn from Y = 0 to b/2.
                Case "A"
                    V = S.b
                    ReDim X(3)
                    ReDim Y(3)
                    V = S.b / 2.0
                    H = S.Tf / 2
                    X(0) = H
                    X(1) = H
                    X(2) = -H
                    X(3) = -H
                    Y(0) = 0
                    Y(1) = V
                    Y(2) = V
                    Y(3) = 0
                Case "U"
                    ' For "U" the outline runs along Y from -3·Tf to b + 3·Tf. The flanges reach X
                    ' = h/2 at Y(2) and Y(3), and the inner edge is inset by Tf, with the web
                    ' offsets scaled by sin(Alpha).
                    V = S.h * Math.Cos(S.Alpha * Math.PI / 180) / 4
                    H = S.h / 2
                    ReDim X(11)
                    ReDim Y(11)
                    X(0) = 0
                    X(1) = 0
                    X(2) = H
                    X(3) = H
                    X(4) = 0
                    X(5) = 0
                    X(6) = -S.Tf
                    X(7) = X(6)
                    X(8) = X(3) - S.Tf
                    X(9) = X(8)
                    X(10) = X(6)
                    X(11) = X(6)

                    Y(0) = -3 * S.Tf
                    Y(1) = 3 * S.Tf
                    Y(2) = Y(1) + H
                    Y(4) = S.b - 3 * S.Tf
                    Y(3) = Y(4) - H
                    Y(5) = S.b + 3 * S.Tf
                    Y(6) = Y(5)
                    Y(7) = Y(4) - S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(8) = Y(3) - S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(9) = Y(2) + S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(10) = Y(1) + S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(11) = Y(0)
                ' Any other shape gets an eight-point Z-like outline. For example, with b = 600, h
                ' = 400 and Alpha = 60, V = (600 − 400·cos60°) / 2 = 200 and H = 200, so the web
                ' runs from Y ≈ 200 to Y ≈ 400 between X = ±200.
                Case Else
                    ReDim X(7)
                    ReDim Y(7)
                    V = (S.b - S.h * Math.Cos(S.Alpha * Math.PI / 180)) / 2
                    H = S.h / 2
                    X(0) = H
                    X(1) = H
                    X(2) = -H + S.Tf
                    X(3) = X(2)
                    X(4) = -H
                    X(5) = -H
                    X(6) = H - S.Tf
                    X(7) = X(6)
                    Y(0) = 0
                    Y(1) = V + S.Tf / 2
                    Y(2) = S.b - V + S.Tf / 2
                    Y(3) = S.b
                    Y(4) = S.b
                    Y(5) = S.b - V - S.Tf / 2
                    Y(6) = V - S.Tf / 2
                    Y(7) = 0
            End Select
        Else
            ' With DrawUP True the same shapes are built with X mirrored, so the flanges point to
            ' the opposite side.
            Select Case S.Shape.ToUpper
                Case "A"
                    V = S.b
                    ReDim X(3)
                    ReDim Y(3)
                    V = S.b / 2.0
                    H = S.Tf / 2
                    X(0) = H
                    X(1) = H
                    X(2) = -H
                    X(3) = -H
                    Y(0) = 0
                    Y(1) = V
                    Y(2) = V
                    Y(3) = 0
                Case "U"
                    V = S.h * Math.Cos(S.Alpha * Math.PI / 180) / 4
                    H = S.h / 2
                    ReDim X(11)
                    ReDim Y(11)
                    X(0) = 0
                    X(1) = 0
                    X(2) = -H
                    X(3) = -H
                    X(4) = 0
                    X(5) = 0
                    X(6) = S.Tf
                    X(7) = X(6)
                    X(8) = X(3) + S.Tf
                    X(9) = X(8)
                    X(10) = X(6)
                    X(11) = X(6)

                    Y(0) = -S.Tf * 3
                    Y(1) = 3 * S.Tf
                    Y(2) = Y(1) + H
                    Y(4) = S.b - 3 * S.Tf
                    Y(3) = Y(4) - H
                    Y(5) = S.b + S.Tf * 3
                    Y(6) = Y(5)
                    Y(7) = Y(4) - S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(8) = Y(3) - S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(9) = Y(2) + S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(10) = Y(1) + S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    Y(11) = Y(0)
                Case Else
                    ReDim X(7)
                    ReDim Y(7)
                    V = (S.b - S.h * Math.Cos(S.Alpha * Math.PI / 180)) / 2
                    H = S.h / 2
                    X(0) = -H + S.Tf
                    X(1) = X(0)
                    X(2) = H
                    X(3) = X(2)
                    X(4) = X(3) - S.Tf
                    X(5) = X(4)
                    X(6) = -H
                    X(7) = X(6)
                    Y(0) = 0
                    Y(1) = V - S.Tf / 2
                    Y(2) = S.b - V - S.Tf / 2
                    Y(3) = S.b
                    Y(4) = S.b
                    Y(5) = S.b - V + S.Tf / 2
                    Y(6) = V + S.Tf / 2
                    Y(7) = 0
            End Select
        End If
        ' LAST is taken before the fill quad is built, so the main outline uses every point of the
        ' chosen shape.
        Dim LAST As Integer = X.GetUpperBound(0)
        Dim X1(3) As Double
        Dim Y1(3) As Double

        ' For shapes other than "A", X1/Y1 form a four-corner area from the first outline points.
        ' It is filled with FcolorIn under the main fill. Shape "A" leaves X1/Y1 at zero and draws
        ' no such area.
        If DrawUP = True And Not S.Shape.ToUpper = "A" Then
            X1(0) = X(0)
            X1(1) = X(1)
            X1(2) = X(2)
            X1(3) = X(2)
            Y1(0) = Y(0)
            Y1(1) = Y(1)
            Y1(2) = Y(2)
            Y1(3) = Y(0)
        ElseIf DrawUP = False And Not S.Shape.ToUpper = "A" Then
            X1(0) = X(1)
            X1(1) = X(2)
            X1(2) = X(3)
            X1(3) = X(1)
            Y1(0) = Y(1)
            Y1(1) = Y(2)
            Y1(2) = Y(3)
            Y1(3) = Y(3)
        End If

        ' Both point sets are rotated about the origin by THETA converted to radians, so a THETA
        ' of 0 skips the call.
        If Not THETA = 0.0# Then
            PH = THETA * Math.PI / 180
            Dim XO1 As Double = 0
            Dim YO1 As Double = 0
            Rotate_CoordinatesMult(X, Y, XO1, YO1, PH)
            YO1 = 0
            XO1 = 0
            Rotate_CoordinatesMult(X1, Y1, YO1, XO1, PH)
        End If

        GPATH = New System.Drawing.Drawing2D.GraphicsPath
        GPATH4 = New System.Drawing.Drawing2D.GraphicsPath
        PEN1 = New System.Drawing.Pen(System.Drawing.Color.Black)
        DRAWB = New System.Drawing.SolidBrush(Fcolor)
        FILLB = New System.Drawing.SolidBrush(FcolorIn)

        ' XI/YI are sized to the outline. Y is subtracted from Yo because screen Y grows downward,
        ' so a point at Y = 10 with SCL 2 lands 20 pixels above Yo.
        ReDim XI(LAST)
        ReDim YI(LAST)
        Dim I As Integer
        I = 0
        XI(I) = CInt(Xo + SCL * X(I))
        Y(I) = Y(I) - 0 * S.b / 2.0
        YI(I) = CInt(Yo - SCL * Y(I))
        For I = 1 To LAST
            XI(I) = CInt(Xo + SCL * X(I))
            Y(I) = Y(I) - 0 * S.b / 2.0
            YI(I) = CInt(Yo - SCL * Y(I))
            GPATH.AddLine(XI(I - 1), YI(I - 1), XI(I), YI(I))
        Next I
        ' The first four entries of XI/YI are reused for the fill area only after the outline path
        ' has been built from them.
        If Not S.Shape.ToUpper = "A" Then
            For I = 0 To 3
                XI(I) = CInt(Xo + SCL * X1(I))
                YI(I) = CInt(Yo - SCL * Y1(I))
            Next
        End If
        If Not S.Shape.ToUpper = "A" Then
            GPATH4.AddLine(XI(0), YI(0), XI(1), YI(1))
            GPATH4.AddLine(XI(1), YI(1), XI(2), YI(2))
            GPATH4.AddLine(XI(2), YI(2), XI(3), YI(3))
            GPATH4.AddLine(XI(3), YI(3), XI(0), YI(0))
            GPATH4.CloseFigure()
            ' The fill area is painted first, so the main fill and the outline drawn next cover it
            ' where they overlap.
            g.FillPath(FILLB, GPATH4)
        End If
        ' CloseFigure joins the last outline point back to the first, so the points need not
        ' repeat the start.
        GPATH.CloseFigure()
        g.FillPath(DRAWB, GPATH)       'FILL
        g.DrawPath(PEN1, GPATH)       'outline
        FONT1.Dispose()
        PEN1.Dispose()
        DRAWB.Dispose()
        FILLB.Dispose()
        GPATH.Dispose()
        GPATH4.Dispose()
    End Sub
    ''' <summary>
    ''' Writes c as an element named GENNAME with an ID attribute and one child per field.
    ''' ReadCombinedSheetPileXML reads back the same names.
    ''' </summary>
    Public Sub WriteCombinedSheetPileToXML(ByRef wn As XmlWriter, ByRef c As CombinedSheetPileAdditionalData, ByRef ID As String, Optional ByRef GENNAME As String = "CombinedSheetPileAdditionalData")
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)

        wn.WriteElementString("v", c.v)
        wn.WriteElementString("v1", c.v1)
        wn.WriteElementString("v2", c.v2)
        wn.WriteElementString("v3", c.v3)

        wn.WriteElementString("vB", c.vB)
        wn.WriteElementString("vB1", c.vB1)
        wn.WriteElementString("vB2", c.vB2)
        wn.WriteElementString("vB3", c.vB3)

        wn.WriteElementString("SteelBeamIndexBeam", c.SteelBeamIndexBeam)
        wn.WriteElementString("SteelBeamIndexSheet", c.SteelBeamIndexSheet)
        wn.WriteElementString("SteelBeamIndexConnectors", c.SteelBeamIndexConnectors)
        wn.WriteElementString("Sxx1", c.Sxx1)
        wn.WriteElementString("Sxx2", c.Sxx2)

        wn.WriteElementString("SxxB2", c.SxxB2)
        wn.WriteElementString("u", c.u)
        wn.WriteElementString("u1", c.u1)
        wn.WriteElementString("SystemWidth", c.SystemWidth)


        wn.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Fills c from the child elements of wn by local name. Missing elements leave the fields
    ''' unchanged, and the three index fields are parsed with CInt.
    ''' </summary>
    Public Sub ReadCombinedSheetPileXML(ByRef wn As XmlNode, ByRef c As CombinedSheetPileAdditionalData)
        Dim reader As XmlNodeList = wn.ChildNodes
        For Each node As XmlNode In reader
            Dim label As String = node.LocalName

            Select Case label
                Case "v"
                    c.v = CDbl(node.InnerText)
                Case "v1"
                    c.v1 = CDbl(node.InnerText)
                Case "v2"
                    c.v2 = CDbl(node.InnerText)
                Case "v3"
                    c.v3 = CDbl(node.InnerText)
                Case "vB"
                    c.vB = CDbl(node.InnerText)
                Case "vB1"
                    c.vB1 = CDbl(node.InnerText)
                Case "vB2"
                    c.vB2 = CDbl(node.InnerText)
                Case "vB3"
                    c.vB3 = CDbl(node.InnerText)
                Case "SteelBeamIndexBeam"
                    c.SteelBeamIndexBeam = CInt(node.InnerText)
                Case "SteelBeamIndexSheet"
                    c.SteelBeamIndexSheet = CInt(node.InnerText)
                Case "SteelBeamIndexConnectors"
                    c.SteelBeamIndexConnectors = CInt(node.InnerText)
                Case "Sxx1"
                    c.Sxx1 = CDbl(node.InnerText)
                Case "Sxx2"
                    c.Sxx2 = CDbl(node.InnerText)
                Case "SxxB2"
                    c.SxxB2 = CDbl(node.InnerText)
                Case "u"
                    c.u = CDbl(node.InnerText)
                Case "u1"
                    c.u1 = CDbl(node.InnerText)
                Case "SystemWidth"
                    c.SystemWidth = CDbl(node.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Converts a combined-wall record in place. Lengths are multiplied by U.Dx and the three
    ''' section moduli by U.Sx / U.L. Index fields are left alone.
    ''' </summary>
    Public Sub CombinedSheetPileAddData_ModifyUnits(ByRef U As UnitConversion, ByRef c As CombinedSheetPileAdditionalData, ByRef DoRound As Boolean)

        c.v *= U.Dx
        c.v1 *= U.Dx
        c.v2 *= U.Dx
        c.v3 *= U.Dx

        c.vB *= U.Dx
        c.vB1 *= U.Dx
        c.vB2 *= U.Dx
        c.vB3 *= U.Dx

        ' The section moduli use the ratio U.Sx / U.L. For example, with U.Sx = 10 and U.L = 2, an
        ' Sxx1 of 100 becomes 500.
        c.Sxx1 *= (U.Sx / U.L)
        c.Sxx2 *= (U.Sx / U.L)
        c.SxxB2 *= (U.Sx / U.L)


        c.u *= U.Dx

        c.u1 *= U.Dx

        c.SystemWidth *= U.Dx

        ' Rounding uses U.rDx digits for lengths and U.rSx digits for section moduli. SystemWidth
        ' is scaled but not rounded.
        If DoRound = True Then
            c.v = Math.Round(c.v, U.rDx)
            c.v1 = Math.Round(c.v1, U.rDx)
            c.v2 = Math.Round(c.v2, U.rDx)
            c.v3 = Math.Round(c.v3, U.rDx)

            c.vB = Math.Round(c.vB, U.rDx)
            c.vB1 = Math.Round(c.vB1, U.rDx)
            c.vB2 = Math.Round(c.vB2, U.rDx)
            c.vB3 = Math.Round(c.vB3, U.rDx)

            c.u = Math.Round(c.u, U.rDx)
            c.u1 = Math.Round(c.u1, U.rDx)

            c.Sxx1 = Math.Round(c.Sxx1, U.rSx)
            c.Sxx2 = Math.Round(c.Sxx2, U.rSx)
            c.SxxB2 = Math.Round(c.SxxB2, U.rSx)
        End If

    End Sub
    ''' <summary>
    ''' Builds the text block that CombinedSheetPileAdditionalData_FromString reads. The block has a
    ''' start marker, SystemWidth, the eight v values, the three moduli, the three indices, u and
    ''' u1, and an end marker, each group on its own line with D between items.
    ''' </summary>
    Public Function CombinedSheetPileAdditionalData_ToString(ByRef c As CombinedSheetPileAdditionalData, ByRef MyVER As Double, ByRef D As String) As String

        Dim DAT As String = "* Start additional combined sheet pile data" & vbCrLf
        DAT = DAT & c.SystemWidth & vbCrLf

        DAT = DAT & c.v & D
        DAT = DAT & c.v1 & D
        DAT = DAT & c.v2 & D
        DAT = DAT & c.v3 & D
        DAT = DAT & c.vB & D
        DAT = DAT & c.vB1 & D
        DAT = DAT & c.vB2 & D
        DAT = DAT & c.vB3 & vbCrLf

        DAT = DAT & c.Sxx1 & D & c.Sxx2 & D & c.SxxB2 & vbCrLf

        ' The index order here is beam, connectors, sheet, which differs from the field order of
        ' the structure. The reader must follow this line.
        DAT = DAT & c.SteelBeamIndexBeam & D & c.SteelBeamIndexConnectors & D & c.SteelBeamIndexSheet & vbCrLf

        DAT = DAT & c.u & D & c.u1 & vbCrLf

        DAT = DAT & "* End additional combined sheet pile data" & vbCrLf

        Return DAT

    End Function
    ''' <summary>
    ''' Reads the block written by CombinedSheetPileAdditionalData_ToString, starting at position n.
    ''' GetTextToCharNew moves n along as each item is read, so the caller's n ends just after the
    ''' end marker.
    ''' </summary>
    Public Sub CombinedSheetPileAdditionalData_FromString(ByRef e As String, ByRef c As CombinedSheetPileAdditionalData, ByRef MyVER As Double, ByRef D As String, ByRef n As Integer)

        Dim DM As String
        ' The first read consumes the start-marker line. Its text is kept in DAT but not checked.
        Dim DAT As String = GetTextToCharNew(e, n, vbCrLf)
        c.SystemWidth = GetTextToCharNew(e, n, vbCrLf)

        c.v = GetTextToCharNew(e, n, D)
        c.v1 = GetTextToCharNew(e, n, D)
        c.v2 = GetTextToCharNew(e, n, D)
        c.v3 = GetTextToCharNew(e, n, D)
        c.vB = GetTextToCharNew(e, n, D)
        c.vB1 = GetTextToCharNew(e, n, D)
        c.vB2 = GetTextToCharNew(e, n, D)
        c.vB3 = GetTextToCharNew(e, n, vbCrLf)

        c.Sxx1 = GetTextToCharNew(e, n, D)
        c.Sxx2 = GetTextToCharNew(e, n, D)
        c.SxxB2 = GetTextToCharNew(e, n, vbCrLf)

        ' Read in the same beam, connectors, sheet order the writer used. Each text value is
        ' converted to the field type implicitly.
        c.SteelBeamIndexBeam = GetTextToCharNew(e, n, D)
        c.SteelBeamIndexConnectors = GetTextToCharNew(e, n, D)
        c.SteelBeamIndexSheet = GetTextToCharNew(e, n, vbCrLf)

        c.u = GetTextToCharNew(e, n, D)
        c.u1 = GetTextToCharNew(e, n, vbCrLf)


        ' Consumes the end-marker line, so n is left at the start of whatever follows the block.
        DAT = GetTextToCharNew(e, n, vbCrLf)


    End Sub
    ''' <summary>
    ''' Skips the header. Exactly "ALL MANUFACTURERS", in any case, lists every data row. Otherwise
    ''' the manufacturer column (36 single, 38 double, 1 for the pipe table) must equal MAN,
    ''' ignoring case.
    ''' </summary>
    Public Sub PopulateCombinedSheetPileList(ByRef MyCBX As ComboBox, WTYPE As Integer, ByRef MAN As String)
        Dim FILE As String
        Dim FILENUM As Integer
        Dim N As Integer
        Dim LN As String
        Dim INDEXDES As Integer = 0
        Dim INDEXMAN As Integer = 1
        Dim DIVFILE() As String

        ' Any error, including a WTYPE outside 26, 27, 28 and 46 (which leaves FILE empty), jumps
        ' to L0. The file is closed there and the box keeps whatever was added.
        On Error GoTo L0
        FILENUM = 1
        ' WTYPE is the wall class, which picks the catalogue and its manufacturer column as the
        ' loaders of that class do.
        Select Case WTYPE
            Case 26
                FILE = ParentDirectory & "TXTdata\SingleHpileCombinedSheetData.txt"
                INDEXMAN = 36
            Case 27
                FILE = ParentDirectory & "TXTdata\DoubleHpileCombinedSheetData.txt"
                INDEXMAN = 38
            Case 28, 46
                FILE = ParentDirectory & "TXTdata\CombinedSheetPipePileData.txt"
        End Select
        ' The box is cleared only after the open succeeds, so a failed open leaves its previous
        ' items.
        FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE
        MyCBX.Items.Clear()

        N = -1
        Do Until EOF(FILENUM)
            LN = LineInput(FILENUM)
            N = N + 1

            ' N is 0 on the header line, which is skipped. Every later line is split and checked.
            If N > 0 Then
                DIVFILE = LN.Split(Chr(9))
                If DIVFILE(INDEXDES) IsNot Nothing Then
                    Select Case MAN.ToUpper
                        Case "ALL MANUFACTURERS"
                            MyCBX.Items.Add(DIVFILE(0))
                        Case Else
                            If DIVFILE(INDEXMAN).ToUpper = MAN.ToUpper Then MyCBX.Items.Add(DIVFILE(0))
                    End Select
                End If
            End If
        Loop


L0:
        FileClose(FILENUM)
    End Sub
    ''' <summary>
    ''' Searches the single-H-pile catalogue for the row whose designation equals DES and whose
    ''' manufacturer passes MAN. It builds the beam, sheet, combined section and extra data from
    ''' that row, converts them to the project's units and stores them in W. It returns True only on
    ''' a match.
    ''' </summary>
    Public Function CombinedSheetPile_SinglePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean
        ' Any error jumps to L0 and closes the file. The function result stays False unless a
        ' match had already been stored.
        On Error GoTo L0
        CombinedSheetPile_SinglePile_OpenFromDataBase = False

        Dim FILE As String
        Dim FILENUM As Integer
        Dim N As Integer
        Dim LN As String
        Dim INDEXDES As Integer = 0
        Dim INDEXMAN As Integer = 1
        Dim DIVFILE() As String

        Dim Beam As New SteelBeam
        Dim Sheet As New SheetPile
        Dim SheetCombined As New SheetPile
        Dim DataCombined As New CombinedSheetPileAdditionalData

        FILENUM = 1
        FILE = ParentDirectory & "TXTdata\SingleHpileCombinedSheetData.txt"
        FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE

        N = -1
        Do Until EOF(FILENUM)
            LN = LineInput(FILENUM)
            N = N + 1

            If N = 0 Then DIVFILE = LN.Split(Chr(9))
            If N > 0 Then
                DIVFILE = LN.Split(vbTab)   'use tab character for item divide
                If DIVFILE(INDEXDES) IsNot Nothing Then
                    ' Designation comparison is plain string equality, so case must match here,
                    ' unlike the manufacturer test below.
                    If DIVFILE(INDEXDES) = DES Then
                        Dim MyU As UnitConversion
                        Select Case MAN.ToUpper
                            Case "ALL MANUFACTURERS"
                            Case Else
                                ' A row with the right designation but another manufacturer
                                ' (column 36, ignoring case) jumps to CNT1 and the search
                                ' continues with the next line.
                                If DIVFILE(36).ToUpper <> MAN.ToUpper Then GoTo CNT1
                        End Select

                        SheetCombined.Designation = DES
                        SheetCombined.Shape = DIVFILE(38)
                        SheetCombined.Country = DIVFILE(37)

                        DataCombined.SystemWidth = DIVFILE(5)

                        DataCombined.v = DIVFILE(6)
                        DataCombined.v1 = DIVFILE(7)
                        DataCombined.v2 = DIVFILE(8)
                        ' This catalogue has no separate v3 or vB3 column, so each copies the
                        ' value before it.
                        DataCombined.v3 = DataCombined.v2

                        SheetCombined.A = DIVFILE(9)
                        SheetCombined.Ixx = DIVFILE(10)
                        DataCombined.Sxx1 = DIVFILE(11)
                        DataCombined.Sxx2 = DIVFILE(12)
                        ' The combined Sxx is the smaller of the two moduli. For example, 3000 and
                        ' 2500 give 2500.
                        SheetCombined.Sxx = Math.Min(DataCombined.Sxx1, DataCombined.Sxx2)

                        ' The combined section gets a fixed Alpha of 89.7.
                        SheetCombined.Alpha = 89.7

                        Beam.Type = 0
                        Beam.Name = DIVFILE(1)
                        Beam.DES = Beam.Name

                        DataCombined.vB = DIVFILE(16)
                        DataCombined.vB1 = DIVFILE(17)
                        DataCombined.vB2 = DIVFILE(18)
                        DataCombined.vB3 = DataCombined.vB2

                        DataCombined.u = DIVFILE(19)
                        DataCombined.u1 = DIVFILE(20)
                        Beam.A = DIVFILE(21)
                        Beam.W = DIVFILE(22)
                        Beam.D = DIVFILE(23)
                        Beam.bf = DIVFILE(24)
                        Beam.tf = DIVFILE(25)
                        Beam.tw = DIVFILE(26)
                        Beam.k = DIVFILE(27)
                        ' The k column is added to the flange thickness, and T uses twice that
                        ' value. For example, D = 400, tf = 20 and a k column of 15 give k = 35
                        ' and T = 330.
                        Beam.k = Beam.tf + Beam.k
                        Beam.T = Beam.D - 2 * Beam.k

                        Beam.Ixx = DIVFILE(28)
                        Beam.Iyy = DIVFILE(29)
                        Beam.Sxx = DIVFILE(30)
                        Beam.Syy = DIVFILE(31)
                        Beam.Zxx = Beam.Sxx
                        Beam.Zyy = Beam.Syy
                        ' Steel_Ibeam_Cw is called after the dimensions and inertias of this row
                        ' are set, and before unit conversion.
                        Beam.Cw = Steel_Ibeam_Cw(Beam)
                        DataCombined.SxxB2 = DIVFILE(32)
                        Beam.rX = DIVFILE(33)
                        Beam.rY = DIVFILE(34)

                        ' J is taken as the root of the sum of the squared inertias. For example,
                        ' Ixx = 4 and Iyy = 3 give J = 5, and rT is the square root of J / A.
                        Beam.J = Math.Sqrt(Beam.Iyy ^ 2 + Beam.Ixx ^ 2)
                        Beam.rT = Math.Sqrt(Beam.J / Beam.A)


                        Sheet.Designation = DIVFILE(35)
                        Sheet.Manufacturer = DIVFILE(36)
                        Sheet.Country = DIVFILE(37)
                        Sheet.Shape = DIVFILE(38)
                        Sheet.Interlock = DIVFILE(39)
                        Sheet.HotRolled = DIVFILE(40)
                        Sheet.A = DIVFILE(41)
                        Sheet.b = DIVFILE(42)
                        Sheet.W = DIVFILE(43)
                        Sheet.h = DIVFILE(44)
                        Sheet.Tf = DIVFILE(45)
                        Sheet.Tw = DIVFILE(46)
                        Sheet.Ixx = DIVFILE(47)
                        Sheet.Sxx = DIVFILE(48)

                        Sheet.Alpha = CDbl(DIVFILE(49))

                        ' Catalogue values are taken as unit system 1. Any other project unit
                        ' system converts all four records, with rounding on.
                        If MyI.UnitSystem <> 1 Then
                            MyU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(Sheet, MyU, True)
                            ModifyUnits_SheetPile(SheetCombined, MyU, True)
                            ModifyUnits_SteelBeam(Beam, MyU, True)
                            CombinedSheetPileAddData_ModifyUnits(MyU, DataCombined, True)
                        End If

                        W.UseDoubleChannel = False
                        ' SheetCombined's height and width are copied after conversion, so they
                        ' are already in project units.
                        SheetCombined.h = Beam.D
                        SheetCombined.b = Sheet.b



                        W.UseDoubleChannel = False
                        W.Sheet = Sheet
                        W.CombinedSheet = SheetCombined
                        W.CombinedSheetData = DataCombined
                        W.CombinedSheet.Manufacturer = DIVFILE(36)
                        W.Beam = Beam
                        ' The wall depth and all four spacings are the converted values multiplied
                        ' by MyI.ConvDX. Depth is rounded to 2 decimals and the spacings to 3.
                        W.W = Math.Round(Beam.D * MyI.ConvDX, 2)


                        W.S = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Sact = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Spass = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Swater = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        CombinedSheetPile_SinglePile_OpenFromDataBase = True
                        Exit Do
                    End If
                End If
            End If
' Target of the manufacturer mismatch jump. Execution resumes with the next line of the catalogue.
CNT1:
        Loop


' Reached both by normal exit and by On Error, so the file is always closed here.
L0:

        FileClose(FILENUM)
    End Function
    ''' <summary>
    ''' Same as the single-pile loader for the double-H-pile catalogue. Its columns sit two further
    ''' along from v3 onward, the beam properties are halved, and the wall is flagged as double
    ''' channel.
    ''' </summary>
    Public Function CombinedSheetPile_DoublePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean
        On Error GoTo L0
        CombinedSheetPile_DoublePile_OpenFromDataBase = False

        Dim FILE As String
        Dim FILENUM As Integer
        Dim N As Integer
        Dim LN As String
        Dim INDEXDES As Integer = 0
        Dim INDEXMAN As Integer = 1
        Dim DIVFILE() As String

        Dim Beam As New SteelBeam
        Dim Sheet As New SheetPile
        Dim SheetCombined As New SheetPile
        Dim DataCombined As New CombinedSheetPileAdditionalData

        FILENUM = 1
        FILE = ParentDirectory & "TXTdata\DoubleHpileCombinedSheetData.txt"
        FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE

        N = -1
        Do Until EOF(FILENUM)
            LN = LineInput(FILENUM)
            N = N + 1

            If N = 0 Then DIVFILE = LN.Split(Chr(9))
            If N > 0 Then
                DIVFILE = LN.Split(vbTab)   'use tab character for item divide
                If DIVFILE(INDEXDES) IsNot Nothing Then
                    If DIVFILE(INDEXDES) = DES Then
                        Dim MyU As UnitConversion
                        Select Case MAN.ToUpper
                            Case "ALL MANUFACTURERS"
                            Case Else
                                ' The manufacturer is in column 38 in this catalogue, two places
                                ' later than in the single-pile file.
                                If DIVFILE(38).ToUpper <> MAN.ToUpper Then GoTo CNT1
                        End Select

                        SheetCombined.Designation = DES
                        SheetCombined.Shape = DES
                        SheetCombined.Country = DIVFILE(39)

                        DataCombined.SystemWidth = DIVFILE(5)

                        DataCombined.v = DIVFILE(6)
                        DataCombined.v1 = DIVFILE(7)
                        DataCombined.v2 = DIVFILE(8)
                        ' Unlike the single-pile file, v3 and vB3 have their own columns (9 and
                        ' 20).
                        DataCombined.v3 = DIVFILE(9)

                        SheetCombined.A = DIVFILE(10)
                        SheetCombined.Ixx = DIVFILE(11)
                        DataCombined.Sxx1 = DIVFILE(12)
                        DataCombined.Sxx2 = DIVFILE(13)
                        SheetCombined.Sxx = Math.Min(DataCombined.Sxx1, DataCombined.Sxx2)

                        SheetCombined.Alpha = 89.7


                        Beam.Type = 0
                        Beam.Name = DIVFILE(1)
                        Beam.DES = Beam.Name

                        DataCombined.vB = DIVFILE(17)
                        DataCombined.vB1 = DIVFILE(18)
                        DataCombined.vB2 = DIVFILE(19)
                        DataCombined.vB3 = DIVFILE(20)

                        DataCombined.u = DIVFILE(21)
                        DataCombined.u1 = DIVFILE(22)
                        Beam.A = DIVFILE(23)
                        Beam.W = DIVFILE(24)
                        Beam.D = DIVFILE(25)
                        Beam.bf = DIVFILE(26)
                        Beam.tf = DIVFILE(27)
                        Beam.tw = DIVFILE(28)
                        Beam.k = DIVFILE(29)
                        Beam.k = Beam.tf + Beam.k
                        Beam.T = Beam.D - 2 * Beam.k

                        Beam.Ixx = DIVFILE(30)
                        Beam.Iyy = DIVFILE(31)
                        Beam.Sxx = DIVFILE(32)
                        Beam.Syy = DIVFILE(33)
                        'For double beam, data in MASTER SHEETPILE AND BEAM DATABASE.DATA is set up for ONE beam only.  Hence the section properties must be divided by 2.0
                        Beam.A /= 2
                        Beam.Ixx /= 2
                        Beam.Sxx /= 2
                        Beam.Syy /= 2
                        Beam.Iyy /= 2
                        Beam.Zxx = Beam.Sxx
                        Beam.Zyy = Beam.Syy
                        ' Cw is computed after the halving, so it reflects one beam. For example,
                        ' a file Ixx of 100000 enters as 50000.
                        Beam.Cw = Steel_Ibeam_Cw(Beam)
                        DataCombined.SxxB2 = DIVFILE(34)
                        Beam.rX = DIVFILE(35)
                        Beam.rY = DIVFILE(36)

                        Beam.J = Math.Sqrt(Beam.Iyy ^ 2 + Beam.Ixx ^ 2)
                        Beam.rT = Math.Sqrt(Beam.J / Beam.A)


                        Sheet.Designation = DIVFILE(37)
                        Sheet.Manufacturer = DIVFILE(38)
                        Sheet.Country = DIVFILE(39)
                        Sheet.Shape = DIVFILE(40)
                        Sheet.Interlock = DIVFILE(41)
                        Sheet.HotRolled = DIVFILE(42)
                        Sheet.A = DIVFILE(43)
                        Sheet.b = DIVFILE(44)
                        Sheet.W = DIVFILE(45)
                        Sheet.h = DIVFILE(46)
                        Sheet.Tf = DIVFILE(47)
                        Sheet.Tw = DIVFILE(48)
                        Sheet.Ixx = DIVFILE(49)
                        Sheet.Sxx = DIVFILE(50)

                        Sheet.Alpha = CDbl(DIVFILE(51))

                        If MyI.UnitSystem <> 1 Then
                            MyU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(Sheet, MyU, True)
                            ModifyUnits_SheetPile(SheetCombined, MyU, True)
                            ModifyUnits_SteelBeam(Beam, MyU, True)
                            CombinedSheetPileAddData_ModifyUnits(MyU, DataCombined, True)
                        End If

                        SheetCombined.h = Beam.D
                        SheetCombined.b = Sheet.b
                        ' rY and Syy are doubled again after conversion, so they end at the file
                        ' values scaled to project units, while A, Ixx, Iyy and Sxx stay halved.
                        Beam.rY = 2.0 * Beam.rY
                        Beam.Syy = 2.0 * Beam.Syy
                        ' Marks the wall as double channel, which the single-pile loader sets to
                        ' False.
                        W.UseDoubleChannel = True

                        W.Sheet = Sheet
                        W.CombinedSheet = SheetCombined
                        W.CombinedSheetData = DataCombined
                        W.CombinedSheet.Manufacturer = Sheet.Manufacturer
                        W.CombinedSheet.Country = Sheet.Country
                        W.Beam = Beam
                        W.W = Math.Round(Beam.D * MyI.ConvDX, 2)


                        W.S = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Sact = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Spass = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Swater = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        CombinedSheetPile_DoublePile_OpenFromDataBase = True
                        Exit Do
                    End If
                End If
            End If
CNT1:
        Loop


L0:

        FileClose(FILENUM)
    End Function
    ''' <summary>
    ''' Searches the pipe catalogue for a row whose designation equals DES; no manufacturer filter
    ''' is applied. It builds a pipe beam from diameter and thickness, plus the sheet and combined
    ''' data, converts them to project units and stores them in W.
    ''' </summary>
    Public Function CombinedSheetPile_PipePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MyI As ProjectInformation) As Boolean
        On Error GoTo L0
        CombinedSheetPile_PipePile_OpenFromDataBase = False

        Dim FILE As String
        Dim FILENUM As Integer
        Dim N As Integer
        Dim LN As String
        Dim INDEXDES As Integer = 0
        Dim INDEXMAN As Integer = 1
        Dim DIVFILE() As String

        Dim Beam As New SteelBeam
        Dim Sheet As New SheetPile
        Dim SheetCombined As New SheetPile
        Dim DataCombined As New CombinedSheetPileAdditionalData

        FILENUM = 1
        FILE = ParentDirectory & "TXTdata\CombinedSheetPipePileData.txt"
        FileOpen(FILENUM, FILE, OpenMode.Input)    'OPEN DATA FILE

        N = -1
        Do Until EOF(FILENUM)
            LN = LineInput(FILENUM)
            N = N + 1

            If N = 0 Then DIVFILE = LN.Split(Chr(9))
            If N > 0 Then
                DIVFILE = LN.Split(vbTab)   'use tab character for item divide
                If DIVFILE(INDEXDES) IsNot Nothing Then
                    If DIVFILE(INDEXDES) = DES Then
                        SheetCombined.Designation = DES
                        SheetCombined.Shape = DES
                        SheetCombined.Country = DIVFILE(10)

                        ' The v values are all half the pipe diameter in column 1. For example, a
                        ' diameter of 24 gives 12 for v, v1, v2 and v3.
                        DataCombined.v = DIVFILE(1) / 2 'pipe diameter
                        DataCombined.v1 = DataCombined.v
                        DataCombined.v2 = DataCombined.v
                        DataCombined.v3 = DataCombined.v

                        Beam.D = DIVFILE(1)
                        Beam.tP = DIVFILE(2)
                        SheetCombined.W = DIVFILE(3)

                        DataCombined.SystemWidth = DIVFILE(4)

                        SheetCombined.Ixx = DIVFILE(5)
                        SheetCombined.A = DIVFILE(7)
                        ' Both moduli come from column 6, so the minimum taken next is that same
                        ' value.
                        DataCombined.Sxx1 = DIVFILE(6)
                        DataCombined.Sxx2 = DIVFILE(6)
                        SheetCombined.Sxx = Math.Min(DataCombined.Sxx1, DataCombined.Sxx2)

                        SheetCombined.Alpha = 89.7

                        Beam.Type = 1
                        ' The beam name joins diameter and wall thickness. For example, 24 and 0.5
                        ' give "PP24X0.5".
                        Beam.Name = "PP" & DIVFILE(1) & "X" & DIVFILE(2)
                        Beam.DES = Beam.Name


                        Sheet.Designation = DIVFILE(8)
                        Sheet.Manufacturer = DIVFILE(9)
                        Sheet.Country = DIVFILE(10)
                        Sheet.Shape = DIVFILE(11)
                        Sheet.Interlock = DIVFILE(12)
                        Sheet.HotRolled = DIVFILE(13)
                        Sheet.A = DIVFILE(14)
                        Sheet.b = DIVFILE(15)
                        Sheet.W = DIVFILE(16)
                        Sheet.h = DIVFILE(17)
                        Sheet.Tf = DIVFILE(18)
                        Sheet.Tw = DIVFILE(19)
                        Sheet.Ixx = DIVFILE(20)
                        Sheet.Sxx = DIVFILE(21)

                        Sheet.Alpha = CDbl(DIVFILE(22))


                        ' Pipe section properties are computed from diameter and thickness by the
                        ' Pipe functions, using the project's rounding digits for inertia and
                        ' area.
                        Beam.Iyy = PipeI(Beam.D, Beam.tP, MyI.RoundIX)
                        Beam.Ixx = Beam.Iyy
                        Beam.Sxx = PipeSxx(Beam.D, Beam.tP, MyI.RoundIX)
                        Beam.Syy = Beam.Sxx
                        Beam.Zxx = PipeZ(Beam.D, Beam.tP, MyI.RoundIX)
                        Beam.Zyy = Beam.Zxx

                        Beam.Cw = 1000000
                        Beam.A = PipeA(Beam.D, Beam.tP, MyI.RoundA)
                        ' Weight is the computed area divided by 144 and multiplied by a fixed
                        ' 490.
                        Beam.W = Beam.A / 144 * 490
                        DataCombined.vB = 0
                        DataCombined.vB1 = 0
                        DataCombined.vB2 = 0
                        DataCombined.vB3 = 0

                        DataCombined.u = 0
                        DataCombined.u1 = 0
                        Beam.k = 0
                        Beam.k = 0
                        Beam.T = 0

                        ' rX is the root of Ixx / A, and rY is set equal to it. J and rT follow
                        ' the same rule as the H-pile loaders.
                        Beam.rX = Math.Sqrt(Beam.Ixx / Beam.A)
                        Beam.rY = Beam.rX
                        Beam.J = Math.Sqrt(Beam.Iyy ^ 2 + Beam.Ixx ^ 2)
                        Beam.rT = Math.Sqrt(Beam.J / Beam.A)

                        ' This later assignment leaves the combined Alpha at 89.0 for pipe walls.
                        SheetCombined.Alpha = 89.0

                        If MyI.UnitSystem <> 1 Then
                            Dim MyU As UnitConversion
                            MyU = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(Sheet, MyU, True)
                            ModifyUnits_SheetPile(SheetCombined, MyU, True)
                            ModifyUnits_SteelBeam(Beam, MyU, True)
                            CombinedSheetPileAddData_ModifyUnits(MyU, DataCombined, True)
                        End If

                        W.UseDoubleChannel = False
                        SheetCombined.h = Beam.D
                        SheetCombined.b = Sheet.b
                        ' The later assignment wins, so pipe walls end with UseDoubleChannel True.
                        W.UseDoubleChannel = True


                        W.Sheet = Sheet
                        W.CombinedSheet = SheetCombined
                        W.CombinedSheetData = DataCombined
                        W.Beam = Beam
                        W.W = Math.Round(Beam.D * MyI.ConvDX, 2)


                        W.S = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Sact = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Spass = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        W.Swater = Math.Round(DataCombined.SystemWidth * MyI.ConvDX, 3)
                        CombinedSheetPile_PipePile_OpenFromDataBase = True
                        Exit Do

                    End If
                End If
            End If

        Loop


L0:

        FileClose(FILENUM)
    End Function
    ''' <summary>
    ''' Returns True only when every text and numeric field except Zxx is equal, testing in
    ''' declaration order and stopping at the first difference.
    ''' </summary>
    Public Function SheetPileMatches(ByRef S1 As SheetPile, ByRef S2 As SheetPile) As Boolean
        If Not S1.Designation = S2.Designation Then
            SheetPileMatches = False
        ElseIf Not S1.Manufacturer = S2.Manufacturer Then
            SheetPileMatches = False
        ElseIf Not S1.Country = S2.Country Then
            SheetPileMatches = False
        ElseIf Not S1.Shape = S2.Shape Then
            SheetPileMatches = False
        ElseIf Not S1.Interlock = S2.Interlock Then
            SheetPileMatches = False
        ElseIf Not S1.HotRolled = S2.HotRolled Then
            SheetPileMatches = False
        ElseIf Not S1.A = S2.A Then
            ' Numbers are compared exactly, so 0.1 + 0.2 and 0.3 count as different.
            SheetPileMatches = False
        ElseIf Not S1.W = S2.W Then
            SheetPileMatches = False
        ElseIf Not S1.b = S2.b Then
            SheetPileMatches = False
        ElseIf Not S1.h = S2.h Then
            SheetPileMatches = False
        ElseIf Not S1.Tw = S2.Tw Then
            SheetPileMatches = False
        ElseIf Not S1.Tf = S2.Tf Then
            SheetPileMatches = False
        ElseIf Not S1.Ixx = S2.Ixx Then
            SheetPileMatches = False
        ElseIf Not S1.Sxx = S2.Sxx Then
            SheetPileMatches = False
        ElseIf Not S1.Alpha = S2.Alpha Then
            SheetPileMatches = False
        Else
            SheetPileMatches = True
        End If
    End Function
    ''' <summary>
    ''' Estimates the plastic section modulus of a sheet pile from its flange and web areas. It
    ''' scales that estimate by the ratio of the catalogue Sxx to an elastic value built from the
    ''' same idealised parts, and never returns less than sp.Sxx.
    ''' </summary>
    Public Function SheetPilePlasticSectionModulus(sp As SheetPile, ByRef MyI As ProjectInformation) As Double
        Dim B, B_odd, H_SP, X_p1, X_p2, X_p3, X_bar_p_ip1, X_bar_p_i As Double
        Dim P1, P2, P3, ZX As Double

        H_SP = sp.h / 2.0#
        ' sp is passed by value, so this default of 55 for a zero Alpha does not reach the
        ' caller's record.
        If sp.Alpha = 0 Then sp.Alpha = 55

        B = sp.b / 2.0#

        Dim H_2 = sp.h * 0.5
        ' B_odd is the half-width less the horizontal run of the inclined web. For example, b =
        ' 600, h = 400 and Alpha = 55 give 300 − 200·tan35° ≈ 160.
        B_odd = B - (H_2 * Math.Tan(RAD(90 - sp.Alpha)))

        ' Hp is the clear web height between flanges. For example, h = 400 and Tf = 10 give 380.
        Dim Hp = sp.h - 2 * sp.Tf

        If sp.Shape.ToLower.Contains("z") Then
            P1 = (sp.A * sp.b / MyI.ConvLD) - (B_odd * sp.Tf * 2) - (Hp * sp.Tw / Math.Sin(RAD(sp.Alpha)))
        End If

        ' Web part of the plastic modulus. For example, Tw = 10 and Hp = 380 give 2·10·190·95 =
        ' 361000.
        P2 = 2 * sp.Tw * (Hp / 2.0#) * (Hp / 4.0#)

        X_p3 = sp.Tf / 2.0#

        ' Flange part: two flange areas times their lever arm to mid-thickness. For example, B_odd
        ' = 160, Tf = 10 and H_SP = 200 give 2·160·10·195 = 624000, so ZXX_SP = 985000 with the
        ' web part above.
        P3 = 2 * B_odd * sp.Tf * (H_SP - (sp.Tf / 2.0#))
        X_bar_p_ip1 = X_p3

        Dim ZXX_SP = P2 + P3


        Dim AAA, BBB, CCC, DDD As Double

        '30.  X-X PLASTIC SECTION MODULUS OF SHEET PILE = ZXX_SP
        BBB = sp.h - (2 * sp.Tf)
        X_p3 = RectSxx(sp.Tw, BBB)

        ' Elastic inertia of the idealised section: the outer rectangle less the clear inner one,
        ' plus the web. Dividing by half the height gives the matching elastic modulus.
        X_p2 = RectIxx(B_odd, sp.h) - RectIxx(B_odd, (sp.h - (2 * sp.Tf))) + RectIxx(sp.Tw, (sp.h - (2 * sp.Tf)))
        X_bar_p_i = X_p2 / H_SP

        P2 = 1.2
        ' Catalogue Sxx times the sheet width over MyI.ConvLD. It is divided by the idealised
        ' elastic modulus below to get the correction ratio P1.
        P3 = sp.Sxx * sp.b / MyI.ConvLD
        P1 = 1
        ' When the idealised modulus is 0 the ratio stays 1, which avoids dividing by zero.
        If X_bar_p_i <> 0 Then
            P1 = (P3 / X_bar_p_i)
        End If

        ' The scaled plastic estimate is returned per MyI.ConvLD of sheet width (multiplied by
        ' ConvLD / b), but never less than the catalogue Sxx.
        Return Math.Max(ZXX_SP * P1 * (MyI.ConvLD / sp.b), sp.Sxx)
    End Function
End Module
