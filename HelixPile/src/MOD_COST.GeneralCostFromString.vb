' Parses one cost section of delimited text into a COST record, a currency record, an integer and
' two trailing settings, moving a shared character cursor through the string. All the work is in
' one routine. It walks 37 lines, each closed by vbCrLf and split into six fields, and it stores
' only chosen fields into fixed members of C. Because n is passed by reference, the caller resumes
' parsing right after the last line consumed here. The file version in MyVER decides whether the
' trailing unit-system and strut settings are read from the text or filled from the project and
' fixed defaults.
Imports MathNet.Numerics
Imports MathNet.Numerics.LinearAlgebra.Double


Imports Newtonsoft.Json

Imports DeepExLinkCsharp
Imports ETABSv1


Partial Module MOD_COST
#Region "COST MANAGEMENT"

#Region "COST_1"

    ''' <summary>
    ''' Reads the section starting at character index n of e and leaves n just past the last value
    ''' consumed. The layout is purely positional: field k of line j always goes to the same member.
    ''' Inserting, removing or reordering a line or column in the writer therefore needs the same
    ''' change here. DIVS is treated as one character long, because each step skips only one
    ''' character past it. C, tempCUR, MyI and n are all written back to the caller. P3 is only
    ''' read, and only on the older-version branch.
    ''' </summary>
    Public Sub GeneneralCost_From_String(ByRef C As COST, ByRef e As String, ByRef n As Integer, ByRef tempCUR As Currency, ByRef MyI As Integer, ByRef DIVS As String, MyVER As Double, ByRef P3 As Project3D_Deep)
        Dim m As Integer
        Dim new_line As String
        ' Cursor idiom used for every field: find the next delimiter at or after n, take the text
        ' between, then move n past the text and its delimiter. With e = "Steel|12.5|3" and n = 0,
        ' m = 5 gives "Steel" and n = 6. The next search gives m = 10, "12.5" and n = 11. If no
        ' delimiter is found, m is -1, the length becomes negative and Substring throws
        ' ArgumentOutOfRangeException.
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The first line has its own layout. Field 1 is the currency description, field 2 the
        ' conversion factor and field 4 the integer returned in MyI. Fields 3, 5 and 6 are read
        ' only to move the cursor.
        tempCUR.DES = new_line
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' CDbl parses with the current culture, so a decimal separator that differs from the one
        ' used when writing the text can throw InvalidCastException or give a scaled value. An
        ' empty field also throws.
        tempCUR.CONV = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' CInt accepts a decimal text and rounds it to the nearest integer, with halves going to
        ' the even neighbour. For example, "2.5" gives 2 and "3.5" gives 4.
        MyI = CInt(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        ' The last field of each line ends at vbCrLf instead of DIVS, so the cursor moves by two
        ' characters here. A line ending with a bare LF or CR would not be found at this point.
        ' The search would run on to a later CRLF and swallow text from the lines after it.
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        ' From the second line onward, field 1 of every line is skipped. Only fields 2, 3 and 4 of
        ' these lines are ever stored, and fields 5 and 6 are consumed but discarded.
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        ' ReDim without Preserve replaces any earlier array with a new two-element one (indices 0
        ' and 1). Values held in C before this call are lost even if the text is short. The next
        ' two lines fill both slots.
        ReDim C.C_WALL.SP_INST(1)
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 3 of this line fills slot 0, and field 4 fills the scalar on the next read. Field
        ' 2 of this line is skipped.
        C.C_WALL.SP_INST(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SP_ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The second wall line supplies only its field 3, which goes to slot 1. The other fields
        ' only advance the cursor.
        C.C_WALL.SP_INST(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        ' Both arrays are re-created with two slots before this pair of lines fills them. Field 2
        ' goes to the first array and field 3 to the second, with slot 0 from this line and slot 1
        ' from the next.
        ReDim C.C_WALL.SHP_MAT(1)
        ReDim C.C_WALL.SHP_INST(1)
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SHP_MAT(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SHP_INST(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 4 of the first of the pair is the only source of this scalar. The second line's
        ' field 4 is skipped.
        C.C_WALL.SHP_ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SHP_MAT(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SHP_INST(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The array is resized after its value has been read but before the value is stored. The
        ' value read in the line above is not affected, because it lives in new_line and not in
        ' the array.
        ReDim C.C_WALL.SCP_INST(1)
        C.C_WALL.SCP_INST(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SCP_ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Slot 1 comes from field 3 of the line after the one that filled slot 0, the same pairing
        ' used for the two arrays above.
        C.C_WALL.SCP_INST(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Fields 3 and 4 of this line are stored. The next line supplies only its field 3, into
        ' the matching rock member.
        C.C_WALL.SW_Trench_SOIL = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SW_ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SW_Trench_ROCK = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Fields 2 and 3 of one line are stored as the grout material and installation values.
        ' Fields 4 and 5 are skipped.
        C.C_TB.grout_MAT = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_TB.grout_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Three slots (indices 0 to 2) are created. The three lines that follow fill them in the
        ' order 1, 0, 2, always from field 3, so the array index does not follow line order.
        ReDim C.C_TB.RC(2)
        C.C_TB.RC(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The same scalar is assigned again from field 4 of the first SC line below. After the
        ' call it holds that later value, and this one is overwritten.
        C.C_TB.ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Slot 0 comes from the second of the three lines.
        C.C_TB.RC(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Slot 2 comes from the third line, which completes the array created above.
        C.C_TB.RC(2) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' As with RC, three slots are created, here filled in line order 0, 1, 2 from field 3.
        ReDim C.C_TB.SC(2)
        C.C_TB.SC(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' This overwrites the value stored from the first RC line. Only this line's field 4
        ' survives the call.
        C.C_TB.ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_TB.SC(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_TB.SC(2) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Four slots are created. Field 2 of four lines in a row fills them in order, and the
        ' other fields of those lines are skipped.
        ReDim C.C_TB.Strand_MAT(3)
        C.C_TB.Strand_MAT(0) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_TB.Strand_MAT(1) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The third of the four lines fills slot 2. Every other field of the line only advances
        ' the cursor.
        C.C_TB.Strand_MAT(2) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The last of the four lines fills slot 3. With this, every slot of the array created
        ' above has a value.
        C.C_TB.Strand_MAT(3) = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 2 holds the material value and field 3 the installation value.
        C.C_STR.Steel_C_36 = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' INST is assigned again from the next line's field 3, so the value kept after the call
        ' comes from the second of the two lines.
        C.C_STR.INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_STR.Steel_C_50 = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_STR.INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The two slab lines each give a material value from field 2 and an installation value
        ' from field 3.
        C.C_SLB.C_MAT = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_SLB.C_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_SLB.R_MAT = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_SLB.R_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        ' Every field of this line is discarded. It must still be read in full so the cursor
        ' reaches the start of the next line.
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 2 gives the material value and field 3 the single installation member.
        C.C_WALE.Cost_MAT_36 = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALE.INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Only field 2 is stored here. The installation member keeps the value from the previous
        ' line, because this line's field 3 is skipped.
        C.C_WALE.Cost_MAT_50 = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Two lines each give a pair from fields 2 and 3.
        C.C_EXC.B_M = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.B_L = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.C_M = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.C_L = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' In the next three lines, field 3 goes to a separate member each time while field 4
        ' always goes to ST_D. After the three lines, ST_D holds the value from the last of them.
        C.C_EXC.S_L = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.R_L = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_EXC.H_E = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' This third assignment is the one kept in ST_D.
        C.C_EXC.ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' This is the only line after the first whose fields 2, 3 and 4 are all stored, each into
        ' its own member.
        C.C_WTR.Wells_MAT = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WTR.Wells_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WTR.Wells_ST_D = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Only field 3 of this line is stored. Field 2 and field 4 are skipped.
        C.C_WTR.Pumps_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 2 and field 3 of this line give the two lagging values.
        C.C_WALL.SP_Lagging_M = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SP_Lagging_I = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' Field 2 and field 3 of this line give the two tremie values.
        C.C_WALL.SW_Tremie_MAT = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        C.C_WALL.SW_Tremie_INST = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 2
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        ' The last line of the fixed table stores only its field 3.
        C.C_TB.Header = CDbl(new_line)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(DIVS, n)
        new_line = e.Substring(n, m - n)
        n = n + new_line.Length + 1
        m = e.IndexOf(vbCrLf, n)
        new_line = e.Substring(n, m - n)
        ' At this point n points to the first character after the 37th CRLF. Any further reads
        ' depend on the file version.
        n = n + new_line.Length + 2
        ' Files at or above this version carry one more line, read up to a carriage return,
        ' holding the unit system as an integer. This relies on GetTextToCharNew, which is given
        ' the shared cursor n.
        If MyVER >= 10.009 Then
            C.UnitSystem = CInt(GetTextToCharNew(e, n, vbCr))
        Else
            ' For older files the unit system is copied from the project's general settings, so
            ' the result can differ from what the text held when it was written.
            C.UnitSystem = P3.GeneralInfo.UnitSystem
        End If
        ' Files at or above this later version add two values on one line, the first ended by DIVS
        ' and the second by a carriage return. Both go through the same shared cursor.
        If MyVER >= 11.04 Then
            C.C_EXC.F_Struts = CDbl(GetTextToCharNew(e, n, DIVS))
            C.C_EXC.F_TopDown = CDbl(GetTextToCharNew(e, n, vbCr))
        Else
            ' Older files get the fixed values 3 and 5. Any later code that relies on these
            ' members sees these values rather than zero.
            C.C_EXC.F_Struts = 3
            C.C_EXC.F_TopDown = 5
        End If
    End Sub

#End Region

#End Region
End Module
