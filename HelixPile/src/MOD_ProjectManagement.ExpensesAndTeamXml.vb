' Saves and loads project expenses and construction-team settings. Expenses go into a text block
' in which each record is one line of tab-separated fields. Reading moves a shared cursor n
' through that text, and each list is preceded by a line holding its upper index. Team and crew
' settings are written as XML, one child element per field, and read back by matching element
' names. The crew array is sized from a Number element before the crews are filled.
Imports System.IO.Compression
Imports System.Math

Partial Module MOD_ProjectManagement
#Region "GenericFunctions"
    ''' <summary>
    ''' Appends one line per expense in GE.EXP to e: eleven fields separated by tabs and ended by CR
    ''' LF, in the order StringToGeneralExpense reads them. No field may itself contain a tab or
    ''' line break, because the reader splits only on those.
    ''' </summary>
    Public Sub GeneralExpenseToString(ByRef GE As GeneralExpense, ByRef e As String, ByRef DIVS As String)
        Dim i, j As Integer
        Dim s As String
        For i = 0 To GE.EXP.Count - 1
            Try
                ' Each field has its own Try, so a failed read writes a placeholder and the line
                ' keeps eleven columns. Blank text becomes a single space, which the reader keeps
                ' as " " rather than an empty string.
                s = GE.EXP(i).OrderNo
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                ' Assigning the date to a string gives its text in the current culture. On failure
                ' the fallback is today's OLE Automation number written as text, not a formatted
                ' date.
                s = CDate(GE.EXP(i).Edate)
            Catch ex As Exception
                s = Today.ToOADate
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).Name
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).Type
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                ' A blank cost is written as 0 instead of a space.
                s = GE.EXP(i).Cost
                If s = "" Then s = 0
            Catch ex As Exception
                s = 0
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).Quantity
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab

            ' Unit and Contact are not padded, so an empty value leaves two adjacent tabs; the
            ' reader still parses that as an empty substring.
            Try
                s = GE.EXP(i).Unit
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).Contact
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).ContactCompany
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).ContactTel
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            e = e & s & vbTab
            Try
                s = GE.EXP(i).ContactEmail
                If s = "" Then s = " "
            Catch ex As Exception
                s = " "
            End Try
            ' The last field ends with vbNewLine (CR LF, two characters) instead of a tab, which
            ' is why the reader advances n by 2 after it.
            e = e & s & vbNewLine
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds GEE from e starting at index n. It reads a line with the list's upper index, then
    ''' that many plus one blocks, each parsed by StringToGeneralExpense. n is shared and ends just
    ''' past the last parsed record, so the caller can keep reading.
    ''' </summary>
    Public Sub StringToGeneralExpenses(ByRef GEE As List(Of MOD_ProjectManagement.GeneralExpense), ByRef e As String, ByRef n As Integer, ByRef DIVS As String)

        Dim i, j As Integer
        Dim ss() As String
        Dim Prj As MOD_ProjectManagement.GeneralExpense

        Dim s As String
        GEE.Clear()
        ' The count text runs from n to the next CR LF. If no line break follows, IndexOf returns
        ' -1 and Substring throws; non-numeric text makes CInt throw.
        j = e.IndexOf(vbNewLine, n)
        s = e.Substring(n, j - n)
        j = CInt(s)

        ' A negative upper index still adds one blank GeneralExpense, so GEE is never left empty.
        If j < 0 Then
            GEE.Add(New GeneralExpense)
            Exit Sub
        End If
        ' Skips the digits and the two-character CR LF. For example, count "2" at n=10 moves n to
        ' 13, and the loop reads three expenses (0 to 2).
        n = n + s.Length + 2
        For i = 0 To j
            GEE.Add(New GeneralExpense)
            ' GEE(i) is a list property. VB passes it ByRef by copying it out and writing it back
            ' after the call, so the new object that StringToGeneralExpense assigns to GE replaces
            ' the one just added.
            StringToGeneralExpense(GEE(i), e, n, DIVS)
        Next i
    End Sub
    ''' <summary>
    ''' Parses one GeneralExpense at cursor n. It reads a line holding the upper index of its
    ''' Expense list, then one line per expense with ten tab-ended fields and a final CR LF-ended
    ''' field, matching GeneralExpenseToString.
    ''' </summary>
    Public Sub StringToGeneralExpense(ByRef GE As GeneralExpense, ByRef e As String, ByRef n As Integer, ByRef DIVS As String)
        Dim s As String
        Dim i, j As Integer
        Dim k As Integer
        Dim PS As Object ' (type ProjectSection not in the code; PS is unused)
        ' GE is replaced by a fresh object, so whatever the caller passed in is discarded.
        GE = New GeneralExpense
        j = e.IndexOf(vbNewLine, n)
        s = e.Substring(n, j - n)

        i = CInt(s)
        ' As in StringToGeneralExpenses, a negative count yields one blank Expense.
        If i < 0 Then
            GE.EXP.Add(New Expense)
            Exit Sub
        End If
        n = n + s.Length + 2
        For j = 0 To i
            GE.EXP.Add(New Expense)
#Region "PrjDESIGN"
#Region "PrjDESIGN1"

            Dim t As String

            ' Each field is the text from n up to the next tab; n then moves past the field and
            ' its one-character tab. A field with no tab after it makes Substring throw.
            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).OrderNo = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            Try
                ' A date that cannot be parsed falls back to today instead of aborting the whole
                ' load.
                GE.EXP(j).Edate = CDate(t)
            Catch ex As Exception
                GE.EXP(j).Edate = Today
            End Try
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).Name = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).Type = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).Cost = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            ' Quantity gets the raw text, so a value written blank comes back as a single space.
            GE.EXP(j).Quantity = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).Unit = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).Contact = t
            n = n + t.Length + 1


            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).ContactCompany = t
            n = n + t.Length + 1

            k = e.IndexOf(vbTab, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).ContactTel = t
            n = n + t.Length + 1

            ' The eleventh field ends with CR LF, so the cursor moves by 2 and lands on the next
            ' expense line.
            k = e.IndexOf(vbNewLine, n)
            t = e.Substring(n, k - n)
            GE.EXP(j).ContactEmail = t
            n = n + t.Length + 2

#End Region



#End Region


        Next j
    End Sub

#End Region

#Region "Construction Team"

    ''' <summary>
    ''' Writes a ConstructionTeam as one element named GENNAME: three shift arrays through the array
    ''' helpers, then one child element per scalar setting, then an optional GeneralCrews block. The
    ''' ID attribute is always written as "list".
    ''' </summary>
    Public Sub WriteConstructionTeamToXML(ByRef w As System.Xml.XmlWriter,
                                 ByRef C As ConstructionTeam,
                                 ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "list")
        WriteBooleanArrayToXM(w, "SHIFT_EFF_USE", C.SHIFT_EFF_USE, "array")
        WriteDoubleArrayToXM(w, "SHIFT_EFF", C.SHIFT_EFF, "array")
        WriteDoubleArrayToXM(w, "SHIFT_Cost_F", C.SHIFT_Cost_F, "array")

        ' CStr formats with the current culture, so decimal separators in the Double settings must
        ' match the culture CDbl uses when they are read back.
        w.WriteElementString("Use_Wall_CONC_Delay", CStr(C.Use_Wall_CONC_Delay))
        w.WriteElementString("Use_Wall_Delay_ALL", CStr(C.Use_Wall_Delay_ALL))
        w.WriteElementString("Wall_Tdelay", CStr(C.Wall_Tdelay))
        w.WriteElementString("Use_EXC_Overlap", CStr(C.Use_EXC_Overlap))
        w.WriteElementString("EXC_Toverlap", CStr(C.EXC_Toverlap))
        w.WriteElementString("EXC_ChargeDownTime", CStr(C.EXC_ChargeDownTime))
        w.WriteElementString("SLABS_UseCuring", CStr(C.SLABS_UseCuring))
        w.WriteElementString("Slabs_Tcuring", CStr(C.Slabs_Tcuring))
        w.WriteElementString("TB_ChargeDownTime", CStr(C.TB_ChargeDownTime))

        w.WriteElementString("SHIFTS_REG", CStr(C.SHIFTS_REG))
        w.WriteElementString("SHIFTS_SAT", CStr(C.SHIFTS_SAT))
        w.WriteElementString("SHIFTS_SUN", CStr(C.SHIFTS_SUN))
        w.WriteElementString("SAT_WORK", CStr(C.SAT_WORK))
        w.WriteElementString("SUN_WORK", CStr(C.SUN_WORK))


        w.WriteElementString("OVER_REG", CStr(C.OVER_REG))
        w.WriteElementString("OVER_SAT", CStr(C.OVER_SAT))
        w.WriteElementString("OVER_SUN", CStr(C.OVER_SUN))

        w.WriteElementString("OVER_REG_USE", CStr(C.OVER_REG_USE))
        w.WriteElementString("OVER_SAT_USE", CStr(C.OVER_SAT_USE))
        w.WriteElementString("OVER_SUN_USE", CStr(C.OVER_SUN_USE))

        ' GeneralCrews is written only when Crews exists. The reader resets Crews to Nothing, so
        ' an absent block restores that state.
        If C.Crews Is Nothing = False Then
            w.WriteStartElement("GeneralCrews")
            w.WriteStartAttribute("ID", "array")
            ' Number holds the upper bound, not the count: three crews give 2, and an empty array
            ' gives -1 with no crew elements. It is written before the crews because the reader
            ' sizes the array from it.
            Dim num As Integer = C.Crews.GetUpperBound(0)
            w.WriteElementString("Number", CStr(num))
            For i = 0 To C.Crews.GetUpperBound(0)
                WriteGeneralCrewToXML(w, C.Crews(i), "GeneralCrew", i)
            Next
            w.WriteEndElement()
        End If
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Fills C from the child elements of wn by local name. Unknown names are skipped, and settings
    ''' whose element is absent keep whatever value C already had.
    ''' </summary>
    Public Sub ReadConstructionTeamToXML(ByRef wn As System.Xml.XmlNode,
                            ByRef C As ConstructionTeam)

        ' Cleared first, so a document without GeneralCrews leaves no crews from an earlier load.
        C.Crews = Nothing

        For Each x As System.Xml.XmlNode In wn.ChildNodes
            Select Case CType(x, System.Xml.XmlNode).LocalName
                Case "SHIFT_EFF_USE"
                    ReadBooleanArrayFromXML(x, C.SHIFT_EFF_USE)

                Case "SHIFT_EFF"
                    ReadDoubleArrayFromXML(x, C.SHIFT_EFF)
                Case "SHIFT_Cost_F"

                    ReadDoubleArrayFromXML(x, C.SHIFT_Cost_F)

                Case "Use_Wall_CONC_Delay"
                    ' CBool accepts the "True"/"False" text that CStr wrote; any other text throws
                    ' and stops the read.
                    C.Use_Wall_CONC_Delay = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "Use_Wall_Delay_ALL"
                    C.Use_Wall_Delay_ALL = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "Wall_Tdelay"
                    C.Wall_Tdelay = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "Use_EXC_Overlap"
                    C.Use_EXC_Overlap = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "EXC_Toverlap"
                    C.EXC_Toverlap = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "EXC_ChargeDownTime"
                    C.EXC_ChargeDownTime = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "SLABS_UseCuring"
                    C.SLABS_UseCuring = CBool(CType(x, System.Xml.XmlNode).InnerText)

                Case "Slabs_Tcuring"

                    C.Slabs_Tcuring = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "TB_ChargeDownTime"
                    C.TB_ChargeDownTime = CBool(CType(x, System.Xml.XmlNode).InnerText)


                Case "SHIFTS_REG"
                    C.SHIFTS_REG = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "SHIFTS_SAT"
                    C.SHIFTS_SAT = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "SHIFTS_SUN"
                    C.SHIFTS_SUN = CDbl(CType(x, System.Xml.XmlNode).InnerText)

                Case "SAT_WORK"
                    C.SAT_WORK = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "SUN_WORK"
                    C.SUN_WORK = CBool(CType(x, System.Xml.XmlNode).InnerText)


                Case "OVER_REG"
                    C.OVER_REG = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "OVER_SAT"
                    C.OVER_SAT = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "OVER_SUN"
                    C.OVER_SUN = CDbl(CType(x, System.Xml.XmlNode).InnerText)
                Case "OVER_REG_USE"
                    C.OVER_REG_USE = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "OVER_SAT_USE"
                    C.OVER_SAT_USE = CBool(CType(x, System.Xml.XmlNode).InnerText)
                Case "OVER_SUN_USE"
                    C.OVER_SUN_USE = CBool(CType(x, System.Xml.XmlNode).InnerText)

                Case "GeneralCrews"
                    ' ii is the crew index and starts at -1, so the first GeneralCrew goes to slot
                    ' 0.
                    Dim ii As Integer = -1
                    For Each xx As Xml.XmlNode In CType(x, Xml.XmlNode).ChildNodes
                        Dim uu As Integer
                        Select Case CType(xx, Xml.XmlNode).LocalName
                            Case "Number"
                                uu = CInt(CType(xx, Xml.XmlNode).InnerText)
                                ' Number must come before any GeneralCrew, since ReDim allocates
                                ' the slots; for example, Number 2 gives Crews(0..2). A negative
                                ' Number leaves Crews as Nothing.
                                If uu >= 0 Then
                                    ReDim C.Crews(uu)
                                End If
                            Case "GeneralCrew"
                                ii = ii + 1
                                ' The array element is passed ByRef, so the reader can fill or
                                ' replace that slot directly.
                                ReadGeneralCrewXML(xx, C.Crews(ii))
                        End Select
                    Next
            End Select
        Next


    End Sub


#Region "Crew"
    ''' <summary>
    ''' Writes one Crew as an element named GENNAME with the given ID attribute. Name, DES and UN
    ''' are written as text directly, the other values through CStr, and IsActive through the
    ''' boolean array helper.
    ''' </summary>
    Public Sub WriteCrewToXML(ByRef w As System.Xml.XmlWriter,
                              ByRef C As Crew,
                              ByRef GENNAME As String, ByRef ID As String)

        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", C.Name)
        w.WriteElementString("DES", C.DES)
        w.WriteElementString("GenType", CStr(C.GenType))
        w.WriteElementString("SubType", CStr(C.SubType))
        w.WriteElementString("MAT", CStr(C.MAT))
        w.WriteElementString("INST", CStr(C.INST))
        w.WriteElementString("UN", C.UN)
        w.WriteElementString("PROD", CStr(C.PROD))
        w.WriteElementString("HasMAT", CStr(C.HasMAT))
        WriteBooleanArrayToXM(w, "IsActive", C.IsActive, "array")
        w.WriteEndElement()

    End Sub
#End Region

#End Region
End Module
