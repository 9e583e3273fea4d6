' Loads a "~"-separated text file of default cost figures into a COST structure, a Currency record
' and an integer, all passed by reference. The whole file is first read into one string in which
' every line ends in vbCrLf. A single cursor then walks that string field by field: each field
' ends at the next "~", and the sixth and last field of a row ends at vbCrLf. Values are picked
' purely by row order and column position, not by any label, so most fields are read only to move
' the cursor past them. Decimal separators are matched to the current culture before any number is
' converted, and a unit-system value follows the fixed rows.
Imports System.Math
Imports HelixPile.ModMain

Partial Module MOD_COST
    ''' <summary>
    ''' Fills tempCUR.DES, tempCUR.CONV and MyI from the first row, and many COST fields from the
    ''' later rows. If the file cannot be opened, a message box is shown and none of the ByRef
    ''' arguments is assigned. A malformed field makes CDbl, CInt or Substring throw, and that
    ''' exception leaves this Sub. Fields assigned before the bad one keep their new values.
    ''' </summary>
    Sub Open_Default_GeneralCost(ByRef C As COST, ByVal FileLocation2 As String, ByRef tempCUR As Currency, ByRef MyI As Integer)
        Dim d As Integer
        Dim mystr2 As String = ""
        Dim s As String = ""
        Dim line As String
        Dim word As String
        ' Field delimiter inside a row. The last field of each row is delimited by vbCrLf instead.
        Dim sep As String = "~"
        Dim a, i As Integer
        Dim tempDbl As Double
        mystr2 = FileLocation2
        Try
            ' Fixed file number 1. If the first FileOpen fails, the retry closes that number
            ' before reopening, which frees it when it is still open from an earlier use.
            d = 1
            Try : FileOpen(d, mystr2, OpenMode.Input) : Catch ex As Exception : FileClose(d) : FileOpen(d, mystr2, OpenMode.Input) : End Try
            While Not EOF(d)
                line = LineInput(d)
                ' LineInput returns the line without its terminator, so re-adding vbCrLf here
                ' makes every line end in the same two characters, including the last line. The
                ' end-of-row lookups below depend on that.
                s += line + vbCrLf
            End While
            FileClose(d)
            i = s.Length
        Catch ex As Exception
            ' Any failure to open or read the file ends up here, not only a missing file, so the
            ' message text does not identify the actual cause.
            MsgBox("FILE NOT FOUND:" + mystr2)
            ' Skips all parsing. C, tempCUR and MyI are returned exactly as the caller passed them
            ' in.
            GoTo ErrorHandler
        End Try

        ' Cursor rule: a always points at the first character of the next field. Each field is
        ' taken from a up to the delimiter found at i, and then a moves past it by word.Length +
        ' 1. Example: in "AB~1.5~", i = 2 and word = "AB", so a becomes 0 + 2 + 1 = 3; the next
        ' search then finds i = 6 and word = "1.5".
        a = 0
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The very first field of the file starts at offset 0, so it is the only row-opening field
        ' with no leading line-feed character; it becomes the description.
        tempCUR.DES = word
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        ' The second field of the first row is the conversion factor. It is kept in word so it can
        ' receive the same separator fix as s.
        word = s.Substring(a, i - a)
        Try
            ' 0.1 formatted with the current culture puts that culture's decimal separator at
            ' index 1, for example "0.1" or "0,1". If the file text contains "." but the culture's
            ' separator is not ".", every "." becomes ","; the ElseIf branch does the reverse. The
            ' check looks at the whole file text, descriptions included.
            If s.IndexOf(".") >= 0 Then
                tempDbl = 0.1
                If tempDbl.ToString.Substring(1, 1) <> "." Then
                    ' Each replacement swaps one character for one character, so all offsets in s,
                    ' including the cursor a, still point at the same fields. "~" and vbCrLf are
                    ' left untouched.
                    s = s.Replace(".", ",")
                    word = word.Replace(".", ",")
                End If
            ElseIf s.IndexOf(",") >= 0 Then
                tempDbl = 0.1
                If tempDbl.ToString.Substring(1, 1) = "." Then
                    s = s.Replace(",", ".")
                    word = word.Replace(",", ".")
                End If
            End If
        Catch ex As Exception
        End Try
        ' CDbl parses with the current culture, which is why the separator fix has to run first. A
        ' value that still cannot be parsed throws out of the Sub.
        tempCUR.CONV = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The third field of the first row is skipped; the fourth becomes MyI.
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        MyI = CInt(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        ' The sixth field runs up to vbCrLf. Adding word.Length + 1 steps over only the carriage
        ' return, so a is left sitting on the line feed.
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        ' Because of that leftover line feed, the first field of every later row begins with a
        ' line-feed character. That first column is never converted in any row, so it is only used
        ' to advance the cursor.
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        ' ReDim without Preserve replaces any existing array with two empty slots, 0 and 1. This
        ' row fills slot 0 and the next row fills slot 1.
        ReDim C.C_WALL.SP_INST(1)
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The third column of this row supplies SP_INST(0).
        C.C_WALL.SP_INST(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The fourth column supplies SP_ST_D. The fifth and sixth columns are skipped.
        C.C_WALL.SP_ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        ' In this row only the third column is used; it supplies SP_INST(1).
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SP_INST(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        ' Both arrays get slots 0 and 1. In this row and the next, the second column supplies
        ' SHP_MAT and the third supplies SHP_INST.
        ReDim C.C_WALL.SHP_MAT(1)
        ReDim C.C_WALL.SHP_INST(1)
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SHP_MAT(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SHP_INST(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The fourth column of the first SHP row is the only SHP_ST_D value read.
        C.C_WALL.SHP_ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second row of the pair supplies slot 1 of both SHP arrays; its fourth column is
        ' skipped.
        C.C_WALL.SHP_MAT(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SHP_INST(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The ReDim comes after word is extracted but before the assignment, so no field is lost.
        ' SCP_INST gets two slots, filled from the third column of this row and the next.
        ReDim C.C_WALL.SCP_INST(1)
        C.C_WALL.SCP_INST(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The fourth column of the first SCP row supplies SCP_ST_D.
        C.C_WALL.SCP_ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second SCP row supplies index 1 from its third column.
        C.C_WALL.SCP_INST(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' This row supplies SW_Trench_SOIL from its third column and SW_ST_D from its fourth.
        C.C_WALL.SW_Trench_SOIL = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SW_ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The next row supplies only SW_Trench_ROCK, again from the third column.
        C.C_WALL.SW_Trench_ROCK = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The grout row supplies the material value from its second column and the installation
        ' value from its third.
        C.C_TB.grout_MAT = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_TB.grout_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' RC gets three slots, 0 to 2, and is filled out of order across three rows: slot 1 here,
        ' slot 0 on the next row and slot 2 on the row after.
        ReDim C.C_TB.RC(2)
        C.C_TB.RC(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' C_TB.ST_D is written again from the fourth column of the first SC row, so after the Sub
        ' only that later value remains.
        C.C_TB.ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Slot 0 of RC comes from the second of the three RC rows.
        C.C_TB.RC(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Slot 2 comes from the third RC row.
        C.C_TB.RC(2) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' SC gets three slots, filled in order 0, 1, 2 from the third column of three consecutive
        ' rows.
        ReDim C.C_TB.SC(2)
        C.C_TB.SC(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_TB.ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second SC row supplies SC(1).
        C.C_TB.SC(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The third SC row supplies SC(2).
        C.C_TB.SC(2) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Strand_MAT gets four slots, 0 to 3, filled from the second column of four consecutive
        ' rows. Columns 3 to 6 of those rows are skipped.
        ReDim C.C_TB.Strand_MAT(3)
        C.C_TB.Strand_MAT(0) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second strand row supplies slot 1.
        C.C_TB.Strand_MAT(1) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The third strand row supplies slot 2.
        C.C_TB.Strand_MAT(2) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The fourth strand row supplies slot 3.
        C.C_TB.Strand_MAT(3) = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second column supplies Steel_C_36 and the third supplies C_STR.INST.
        C.C_STR.Steel_C_36 = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_STR.INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_STR.Steel_C_50 = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' C_STR.INST is assigned again from this row, so the value read one row earlier does not
        ' survive the Sub.
        C.C_STR.INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Two slab rows follow; each gives a material value in its second column and an
        ' installation value in its third.
        C.C_SLB.C_MAT = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_SLB.C_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_SLB.R_MAT = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_SLB.R_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        ' All six fields of this row are discarded. The row must still exist with five "~" and a
        ' line end, or every later value is read from the wrong position.
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second column supplies Cost_MAT_36 and the third supplies C_WALE.INST.
        C.C_WALE.Cost_MAT_36 = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALE.INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Only the second column of this row is used; C_WALE.INST is not touched here.
        C.C_WALE.Cost_MAT_50 = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Two excavation rows follow, each supplying an _M value from its second column and an _L
        ' value from its third.
        C.C_EXC.B_M = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_EXC.B_L = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_EXC.C_M = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_EXC.C_L = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' This row supplies S_L from its third column and C_EXC.ST_D from its fourth.
        C.C_EXC.S_L = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_EXC.ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The next two rows each supply one value from their third column: R_L here and H_E on the
        ' following row.
        C.C_EXC.R_L = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_EXC.H_E = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' This is the only row from which three consecutive columns (second, third and fourth) are
        ' stored.
        C.C_WTR.Wells_MAT = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WTR.Wells_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WTR.Wells_ST_D = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' Only the third column is stored.
        C.C_WTR.Pumps_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The second column supplies SP_Lagging_M and the third supplies SP_Lagging_I.
        C.C_WALL.SP_Lagging_M = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SP_Lagging_I = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The tremie values come from the second and third columns.
        C.C_WALL.SW_Tremie_MAT = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        C.C_WALL.SW_Tremie_INST = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        ' The last fixed row stores only its third column. After it, a sits on the line feed that
        ' precedes the unit-system text.
        C.C_TB.Header = CDbl(word)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(sep, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1
        i = s.IndexOf(vbCrLf, a)
        word = s.Substring(a, i - a)
        a = a + word.Length + 1

        Try
            ' The unit system is whatever GetTextToCharNew returns for the text from a, with
            ' vbCrLf as the delimiter. If that call or CInt throws, for example on a file with
            ' nothing after the last fixed row, the Try lets the load finish and C.UnitSystem
            ' keeps its previous value.
            word = GetTextToCharNew(s, a, vbCrLf)
            C.UnitSystem = CInt(word)
        Catch ex As Exception
        End Try
        ' Forces a floor of 1. A missing or zero value becomes 1, -3 becomes 1, and 2 stays 2.
        C.UnitSystem = Max(C.UnitSystem, 1)

' This label is reached after a normal parse and after a failed read. An exception thrown while
' parsing fields leaves the Sub before it, but the file is already closed once reading ends.
ErrorHandler:
        ' The Try ignores any error from this second close.
        Try
            FileClose(d)
        Catch ex As Exception
        End Try
    End Sub

End Module
