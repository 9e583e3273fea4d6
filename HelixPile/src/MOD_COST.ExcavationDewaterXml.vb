' Saves and restores cost-option records as XML, fills a cost record with default settings, and
' loads a country, state and city cost-multiplier table from a tab-delimited text file. Each
' writer opens an element under the caller's chosen name, tags it with ID="opts" and writes one
' child element per field. The matching reader walks that element's children and sets fields by
' element name, so child order does not matter, unknown elements are skipped, and absent ones
' leave the field untouched. The table loader reads the whole file into one string, then scans it
' character by character, growing nested arrays as rows arrive.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml
Imports DeepEx
Imports HelixPile.mod_STRINGOPS_ENCRYPT
Imports Newtonsoft.Json
Partial Module MOD_COST

    ''' <summary>
    ''' Enumerating an XmlNode walks its child nodes, so wn must be the record's own element. CBool
    ''' and CDbl follow the current culture and throw on unparsable text, which stops the read
    ''' partway with the earlier fields already set.
    ''' </summary>
    Public Sub ReadWaleCostFromXML(ByRef wn As Xml.XmlNode, ByRef C As WaleCost)
        For Each n As XmlNode In wn
            Select Case n.LocalName
                Case "Include" : C.Include = CBool(n.InnerText)
                Case "Cost_MAT_36" : C.Cost_MAT_36 = CDbl(n.InnerText)
                Case "Cost_MAT_50" : C.Cost_MAT_50 = CDbl(n.InnerText)
                Case "INST" : C.INST = CDbl(n.InnerText)
                Case "Use_Assume_Weight" : C.Use_Assume_Weight = CBool(n.InnerText)
                Case "W_User" : C.W_User = CDbl(n.InnerText)
            End Select
        Next
    End Sub

    Public Sub WriteExcavationCostToXML(ByRef w As XmlWriter, ByRef C As ExcavationCost, ByRef GENNAME As String)
        ' Numbers and booleans reach WriteElementString through implicit string conversion, so
        ' they are written in the current culture's format, the same format the readers' CDbl and
        ' CBool conversions expect.
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opts")
        w.WriteElementString("S_L", C.S_L)
        w.WriteElementString("R_L", C.R_L)
        w.WriteElementString("B_L", C.B_L)
        w.WriteElementString("B_M", C.B_M)
        w.WriteElementString("H_E", C.H_E)
        w.WriteElementString("C_L", C.C_L)
        w.WriteElementString("C_M", C.C_M)

        w.WriteElementString("Use_Exc_Mult", C.Use_Exc_Mult)
        w.WriteElementString("Exc_Mult", C.Exc_Mult)

        w.WriteElementString("VOL_EXP", C.VOL_EXP)

        w.WriteElementString("Use_Mcompact", C.Use_Mcompact)
        w.WriteElementString("Use_Sizefactors", C.Use_Sizefactors)
        w.WriteElementString("f", C.f)
        w.WriteElementString("m", C.m)
        w.WriteElementString("ST_D", C.ST_D)

        w.WriteElementString("ContaminationType", C.ContaminationType)
        w.WriteElementString("D1", C.D1)
        w.WriteElementString("D2", C.D2)
        w.WriteElementString("CP", C.CP)
        w.WriteElementString("ContaminationM", C.ContaminationM)

        ' The MC array goes through its own helper under the element name MC and is read back by
        ' ReadDoubleArrayFromXML when the reader meets that name.
        WriteDoubleArrayToXM(w, "MC", C.MC, "MC")


        w.WriteElementString("F_Struts", C.F_Struts)
        w.WriteElementString("F_TopDown", C.F_TopDown)

        w.WriteEndElement() 'name

    End Sub
    ''' <summary>
    ''' wn is the element written by WriteExcavationCostToXML. Fields whose elements are missing
    ''' keep whatever C held before, so C should already hold defaults before this call.
    ''' </summary>
    Public Sub ReadExcavationCostFromXML(ByRef wn As Xml.XmlNode, ByRef C As ExcavationCost)
        For Each n As XmlNode In wn.ChildNodes
            Select Case n.LocalName
                Case "S_L" : C.S_L = CDbl(n.InnerText)
                Case "R_L" : C.R_L = CDbl(n.InnerText)
                Case "B_L" : C.B_L = CDbl(n.InnerText)
                Case "B_M" : C.B_M = CDbl(n.InnerText)
                Case "H_E" : C.H_E = CDbl(n.InnerText)
                Case "C_L" : C.C_L = CDbl(n.InnerText)
                Case "C_M" : C.C_M = CDbl(n.InnerText)

                Case "Use_Exc_Mult" : C.Use_Exc_Mult = CBool(n.InnerText)
                Case "Exc_Mult" : C.Exc_Mult = CDbl(n.InnerText)

                Case "VOL_EXP" : C.VOL_EXP = CDbl(n.InnerText)

                Case "Use_Mcompact" : C.Use_Mcompact = CBool(n.InnerText)
                Case "Use_Sizefactors" : C.Use_Sizefactors = n.InnerText
                Case "f" : C.f = CDbl(n.InnerText)
                Case "m" : C.m = CDbl(n.InnerText)
                Case "ST_D" : C.ST_D = CDbl(n.InnerText)

                Case "ContaminationType" : C.ContaminationType = CInt(n.InnerText)
                Case "D1" : C.D1 = CDbl(n.InnerText)
                Case "D2" : C.D2 = CDbl(n.InnerText)
                Case "CP" : C.CP = CDbl(n.InnerText)
                Case "ContaminationM" : C.ContaminationM = CInt(n.InnerText)

                Case "MC" : ReadDoubleArrayFromXML(n, C.MC)

                Case "F_Struts" : C.F_Struts = CDbl(n.InnerText)
                Case "F_TopDown" : C.F_TopDown = CDbl(n.InnerText)


            End Select
        Next
    End Sub

    ''' <summary>
    ''' Element names written here must stay identical to the Case labels in ReadDewaterCostFromXML,
    ''' or the value is silently skipped on load.
    ''' </summary>
    Public Sub WriteDewaterCostToXML(ByRef w As XmlWriter, ByRef C As DewaterCost, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "opts")

        w.WriteElementString("Include", C.Include)
        w.WriteElementString("Include_Pumps", C.Include_Pumps)
        w.WriteElementString("Include_wells", C.Include_wells)
        w.WriteElementString("Wells_INST", C.Wells_INST)
        w.WriteElementString("Wells_MAT", C.Wells_MAT)
        w.WriteElementString("Wells_Nuser", C.Wells_Nuser)
        w.WriteElementString("Wells_SP", C.Wells_SP)

        w.WriteElementString("Wells_User", C.Wells_User)
        w.WriteElementString("Wells_ST_D", C.Wells_ST_D)

        w.WriteElementString("Pumps_INST", C.Pumps_INST)

        w.WriteElementString("Pumps_Nwell", C.Pumps_Nwell)
        w.WriteElementString("Pumps_Nuser", C.Pumps_Nuser)
        w.WriteElementString("Pumps_User", C.Pumps_User)
        w.WriteEndElement() 'name

    End Sub
    ''' <summary>
    ''' The counts are read with CInt, which rounds a fractional value to the nearest even integer
    ''' instead of failing, so "2.5" becomes 2.
    ''' </summary>
    Public Sub ReadDewaterCostFromXML(ByRef wn As Xml.XmlNode, ByRef C As DewaterCost)
        For Each n As XmlNode In wn.ChildNodes
            Select Case n.LocalName
                Case "Include" : C.Include = CBool(n.InnerText)
                Case "Include_Pumps" : C.Include_Pumps = CBool(n.InnerText)
                Case "Include_wells" : C.Include_wells = CBool(n.InnerText)
                Case "Wells_INST" : C.Wells_INST = CDbl(n.InnerText)
                Case "Wells_MAT" : C.Wells_MAT = CDbl(n.InnerText)
                Case "Wells_Nuser" : C.Wells_Nuser = CInt(n.InnerText)
                Case "Wells_SP" : C.Wells_SP = CDbl(n.InnerText)

                Case "Wells_User" : C.Wells_User = CBool(n.InnerText)
                Case "Wells_ST_D" : C.Wells_ST_D = CDbl(n.InnerText)

                Case "Pumps_INST" : C.Pumps_INST = CDbl(n.InnerText)

                Case "Pumps_Nwell" : C.Pumps_Nwell = CInt(n.InnerText)
                Case "Pumps_Nuser" : C.Pumps_Nuser = CInt(n.InnerText)
                Case "Pumps_User" : C.Pumps_User = CBool(n.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Sets fixed starting values on CT. Only the fields listed here are assigned, so any other
    ''' fields of CT keep their prior values.
    ''' </summary>
    Public Sub COST_DEFAULT(ByRef CT As COST)

        CT.Include_MOB = True : CT.Include_Over = True : CT.Include_Cont = True : CT.Include_MGlobal = False
        CT.P_MOB = 5 : CT.P_Over = 15 : CT.P_Cont = 20
        CT.Use_Length = False
        CT.Exc_L = 1000 : CT.Exc_PER = 250
        CT.TimeType = 0
        CT.TimeTotal = 300
        CT.CUR.DES = "$" : CT.CUR.CONV = 1
        ' The fallback city entry is named Default, with all three city multipliers at 100 and
        ' both ZIP bounds at 0, while M_Global starts at 1.
        CT.CityCST.City = "Default"
        CT.CityCST.M_Inst = 100 : CT.CityCST.M_mat = 100 : CT.CityCST.M_Tot = 100
        CT.M_Global = 1
        CT.CityCST.ZIP1 = 0 : CT.CityCST.ZIP2 = 0

    End Sub

    ''' <summary>
    ''' Each line holds ten tab-separated fields: country index, country name, state index, state
    ''' name, two ZIP values, city name, then the material, installation and total multipliers. CR
    ''' is ByRef because ReDim Preserve replaces the array. Lines must be grouped by country in
    ''' ascending index and, within a country, by state in ascending index.
    ''' </summary>
    Public Sub UpdateCostListFromDB(ByRef CR() As CountryCost, FileLocation2 As String)
        Dim HS As String
        Dim TXT As String
        Dim sTXT As String

        Dim iFL1 As Integer, Line As Long

        Dim COL As Integer
        Dim ROW As Integer
        Dim LE As Integer
        Dim iCR As Integer
        Dim iST As Integer
        Dim iCity As Integer

        Dim CountryLast As Integer
        Dim StateLast As Integer
        Dim CityLast As Integer

        Dim I1 As Integer
        Dim I2 As Integer
        Dim J1 As Integer
        Dim J2 As Integer

        Dim FileLocation As String
        Dim FileLine As String
        Dim FL2 As String
        FileLocation = FileLocation2

        Try
            iFL1 = 1
            Try
                ' If file number 1 is still open, the first open fails. Closing it and retrying
                ' once recovers, and a second failure falls through to the outer Catch.
                FileOpen(iFL1, FileLocation, 1)
            Catch
                FileClose(iFL1)
                FileOpen(iFL1, FileLocation, 1)
            End Try

            Do Until EOF(iFL1)
                FileLine = LineInput(iFL1)
                Line = Line + 1
                ' Every line, including the last, is rejoined with vbCrLf, so the final record
                ' also ends in a CR and gets its total multiplier stored.
                FL2 = FL2 & FileLine & vbCrLf
            Loop
            LE = FL2.Length()
            COL = -1
            CountryLast = -1
            CityLast = -1
            HS = ""
            TXT = ""
            J2 = 0
            ' I1 is 0 at this point, so the scan covers the whole string.
            For J1 = I1 To LE - 1
                ' HS gathers the characters before the current one. When a tab is reached, HS
                ' holds the field just ended; for fields after the first, it starts with the tab
                ' that ended the previous field, which the Replace below strips.
                HS = HS & TXT
                TXT = FL2.Substring(J1, 1)
                If Asc(TXT) = 9 Then
                    If COL < 10 Then
                        If HS.Length > 1 Then

                        End If
                    Else
                        I1 = HS.Length
                    End If
                    Try
                        sTXT = HS.Replace(vbTab, "")
                    Catch ex As Exception

                    End Try

                    ' ROW is the zero-based field number within the current line.
                    Select Case ROW
                        Case 0
                            '#######################################CONTRY
                            iCR = CInt(sTXT)
                            If iCR > 8 Then iCR = iCR
                            ' Only a higher country index advances COL; a lower or equal index
                            ' keeps writing into the current country. For example, with COL at 1,
                            ' a row starting with 3 grows CR to indexes 0 to 3 and leaves entry 2
                            ' empty.
                            If iCR > COL Then
                                COL = iCR
                                ReDim Preserve CR(iCR)
                                ' 100000 cannot match a state index, so the next row's state field
                                ' always allocates the new country's States array.
                                CountryLast = 100000
                            End If
                        Case 1
                            CR(COL).Name = sTXT
                        Case 2
                            iST = CInt(sTXT)
                            ' CountryLast holds the last state index seen. A new index resizes
                            ' States to end at that index and restarts the city count, while rows
                            ' repeating the same index add cities to that state. A lower index
                            ' would shrink States under ReDim Preserve.
                            If iST <> CountryLast Then
                                CityLast = -1
                                CountryLast = iST
                                ReDim Preserve CR(COL).States(iST)
                            End If

                        Case 3
                            CR(COL).States(CountryLast).Name = sTXT
                        Case 4
                            '#############################################
                            CityLast = CityLast + 1
                            ReDim Preserve CR(COL).States(CountryLast).Cities(CityLast)
                            CR(COL).States(CountryLast).Cities(CityLast).ZIP1 = sTXT
                        Case 5
                            CR(COL).States(CountryLast).Cities(CityLast).ZIP2 = sTXT
                        Case 6
                            CR(COL).States(CountryLast).Cities(CityLast).City = sTXT
                        Case 7
                            CR(COL).States(CountryLast).Cities(CityLast).M_mat = CDbl(sTXT)
                        Case 8
                            CR(COL).States(CountryLast).Cities(CityLast).M_Inst = CDbl(sTXT)
                    End Select
                    ROW += 1
                    HS = ""
                End If

                If TXT = vbCr Then

                    ' A CR ends the line. If ten fields were seen, HS holds the last field, still
                    ' led by its tab, and it becomes M_Tot; lines with fewer fields leave M_Tot
                    ' unset.
                    If ROW = 9 Then
                        sTXT = HS
                        CR(COL).States(CountryLast).Cities(CityLast).M_Tot = CDbl(sTXT)

                    End If

                    ' I2 counts completed lines for the error messages below.
                    I2 += 1
                    ' Advancing one extra character steps over the LF after each CR, and clearing
                    ' TXT keeps the CR out of the next line's first field.
                    J1 += 1
                    ROW = 0
                    J2 += 1
                    HS = ""
                    TXT = ""
                End If
            Next

        Catch exc As Exception
            ' Any exception, including a non-numeric field, stops parsing. If no full line was
            ' read, the message reports the database as not found, so a bad first line does too;
            ' otherwise it reports the error and the line. Rows parsed before a later error are kept.
            If I2 = 0 Then
                MsgBox("Cost Database not Found." & FileLocation)
            Else
                MsgBox("Cost Database read error at line " & (I2 + 1) & ". " & FileLocation & vbCrLf & exc.Message)
            End If

        Finally
            ' Closes the file whether parsing ended normally or through an error.
            FileClose(iFL1)
        End Try

    End Sub

End Module
