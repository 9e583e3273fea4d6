' Turns a SteelBeam into delimited text for a database and parses it back. The writer and the
' reader must walk the same field order, and both use the saved program version to decide whether
' the WForm flag, the Type line and the welded and cold-formed line are present.
' SteelBeamToDatabase adds a header line holding the version and the unit system.
' SteelBeamFromDatabase reads that header first, parses the body with StringToSteelBeam, then
' converts units if they differ from the project. The module also draws two ruled print tables,
' one of beam check factors and one of section properties, and computes simple-span moments from a
' uniform load and from a midspan point load.
Partial Module MOD_SteelBeams

    Public Sub SteelBeamToString(ByRef e As String, ByRef S As SteelBeam, ByRef DIVS As String, ByRef MyVER As Double)
        'This sub copies the contents of a SteelBeam to an array of strings for export to a database
        'MyVER carries the version of the program that is being saved to the database
        If S.Name = "" Then S.Name = " "
        If S.Section = "" Then S.Section = " "
        ' These flags only exist in the text. On old files the reader rebuilds Type from isWForm
        ' and isRound.
        Dim isTube, isRound, isWForm As Boolean
        Select Case S.Type
            ' Type 0 sets the flag written in the 7th slot, and the reader loads that slot into
            ' Temp. Type 3 sets the WForm slot, Type 1 sets the round slot, and any other Type
            ' leaves all three False.
            Case 0 'W shape
                isTube = True
            Case 3 'WForm
                isWForm = True
            Case 1 'PIPE
                isRound = True
        End Select
        e += S.Name + vbNewLine 'Name of the beam
        e += S.Section + vbNewLine 'Code nomenclature for beam
        ' The fields go out in alphabetical order of member name, which is the order
        ' StringToSteelBeam reads them. Adding or moving a field means changing both methods
        ' behind a new version gate.
        e += S.A & DIVS & S.bf & DIVS & S.Cw & DIVS & S.D & DIVS & S.E & DIVS & S.Fy & DIVS
        e += isTube & DIVS & S.IsComposite & DIVS & isRound & DIVS & S.IsCustom & DIVS
        e += S.IsFlat & DIVS & S.Ixx & DIVS & S.Iyy & DIVS & S.J & DIVS & S.k & DIVS & S.Rotation & DIVS
        e += S.rT & DIVS & S.rX & DIVS & S.rY & DIVS
        ' The version gates here must use the same thresholds as the reader. A file written with
        ' 8.0 has no WForm slot, and a reader given 8.2 would then take Sxx as the WForm flag.
        If MyVER >= 8.165 Then
            e += isWForm & DIVS
        End If
        e += S.Sxx & DIVS & S.Syy & DIVS & S.T & DIVS & S.tf & DIVS & S.tP & DIVS & S.tw & DIVS & S.W & DIVS
        ' Zyy ends the delimited line with a newline rather than DIVS, so the reader reads it up
        ' to vbNewLine.
        e += S.Zxx & DIVS & S.Zyy & vbNewLine
        If MyVER >= 10.001 Then
            e += S.Type & vbNewLine
        End If
        If MyVER >= 12.33 Then
            e += S.IsWelded & DIVS & S.IsColdFormed & vbNewLine
        End If
    End Sub
    ''' <summary>
    ''' Reads fields from e starting at offset nST, advancing n past each value and its delimiter,
    ''' and returns the final offset. Every field is converted with CDbl, CBool or CInt, so text
    ''' that does not convert throws to the caller.
    ''' </summary>
    Public Function StringToSteelBeam(ByRef e As String, ByVal nST As Integer, ByRef S As SteelBeam, ByRef DIVS As String, ByRef MyVER As Double) As Integer
        'This sub imports e to a SteelBeam
        'MyVER carries the version of the program that is being saved to the database
        Dim t As String
        Dim L As Integer
        Dim n As Integer
        Dim Temp As Boolean
        Dim isWForm As Boolean
        ' L is the last valid index. It bounds every GetTextToChar call.
        L = e.Length - 1
        n = nST

        S.Name = GetTextToChar(e, n, L, vbNewLine, True)
        t = S.Name.ToString 'Name of profile
        ' vbNewLine is two characters (CR LF), hence +2. For a name "W12" at offset 0, n moves to
        ' 5, the first character of the section line.
        n += t.Length + 2

        S.Section = GetTextToChar(e, n, L, vbNewLine, True)
        t = S.Section.ToString 'Code nomenclature for beam
        n += t.Length + 2
        ' DES is not stored separately; on load it always equals Section.
        S.DES = S.Section

        t = GetTextToChar(e, n, L, DIVS, True) '1 Area
        S.A = CDbl(t)
        ' The +1 step assumes DIVS is one character long. For area text "4.71", n moves 5
        ' characters.
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '2 Flange width
        S.bf = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '3 Cw
        S.Cw = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '4 Beam depth
        S.D = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '5 E Modulus
        S.E = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '6 Fy
        S.Fy = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '7 Is tube
        Temp = CBool(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '8 Is composite
        S.IsComposite = CBool(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '9 Is round
        Dim isRound As Boolean = CBool(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '10 Custom
        S.IsCustom = CBool(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '11 Is flat
        S.IsFlat = CBool(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '12 Ixx
        S.Ixx = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '13 Iyy
        S.Iyy = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '14 J
        S.J = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '15 k
        S.k = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '16 Rotation
        S.Rotation = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '17 rT
        S.rT = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '18 rX
        S.rX = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '19 rY
        S.rY = CDbl(t)
        n += t.Length + 1

        ' This version threshold must match the writer's. Older files go straight from rY to Sxx.
        If MyVER >= 8.165 Then
            t = GetTextToChar(e, n, L, DIVS, True) 'Is WForm
            isWForm = CBool(t)
            n += t.Length + 1
        End If

        t = GetTextToChar(e, n, L, DIVS, True) '20 Sxx
        S.Sxx = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '21 Syy
        S.Syy = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '22 T
        S.T = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '23 tf
        S.tf = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '24 tP
        S.tP = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '25 tw
        S.tw = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '26 W
        S.W = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, DIVS, True) '27 Zxx
        S.Zxx = CDbl(t)
        n += t.Length + 1

        t = GetTextToChar(e, n, L, vbNewLine, True) '28 Zyy
        S.Zyy = CDbl(t)
        ' Zyy is the last value on the line, so n skips its CR LF.
        n += t.Length + 2

        If MyVER >= 10.001 Then
            t = GetTextToChar(e, n, L, vbNewLine, True) '29 Type
            S.Type = CInt(t)
            n += t.Length + 2
        Else
            S.Type = SteelBeamTypeEnum.WBeam
            If isWForm Then S.Type = SteelBeamTypeEnum.WForm
            If isRound Then S.Type = SteelBeamTypeEnum.Pipe
        End If
        ' Only files of version 12.33 or later carry the welded and cold-formed line. For older
        ' ones both flags are reset so no stale value stays in S.
        If MyVER >= 12.33 Then
            S.IsWelded = CBool(GetTextToCharNew(e, n, DIVS))
            S.IsColdFormed = CBool(GetTextToCharNew(e, n, vbNewLine))
        Else
            S.IsWelded = False
            S.IsColdFormed = False
        End If
        ' n is the offset reached by the offset arithmetic above. The welded and cold-formed reads
        ' are done through GetTextToCharNew.
        Return n
    End Function

    ''' <summary>
    ''' The header line is the version, then DIVS, then the unit system, ending in CR LF. The body
    ''' comes from SteelBeamToString with the same version. For 12.5 and unit 1 with DIVS ",", the
    ''' text starts "12.5,1" and a newline.
    ''' </summary>
    Public Function SteelBeamToDatabase(ByRef S As SteelBeam, ByRef MyVER As Double, ByRef MyI As ProjectInformation, ByRef DIVS As String) As String
        Dim e As String
        e += MyVER & DIVS & MyI.UnitSystem & vbNewLine
        SteelBeamToString(e, S, DIVS, MyVER)
        Return e
    End Function
    ''' <summary>
    ''' Returns True only when every step finishes. Any error jumps to L0, so the function returns
    ''' the default False and S may be left partly filled.
    ''' </summary>
    Public Function SteelBeamFromDatabase(ByRef e As String, ByRef S As SteelBeam, ByRef MyI As ProjectInformation, ByRef DIVS As String) As Boolean
        Dim MyVER As Double
        Dim MyUnit As Integer
        Dim n As Integer
        On Error GoTo L0
        MyVER = CDbl(GetTextToCharNew(e, n, DIVS))
        MyUnit = CInt(GetTextToCharNew(e, n, vbNewLine))
        ' The header's version, not the running program's, decides which optional fields
        ' StringToSteelBeam expects.
        StringToSteelBeam(e, n, S, DIVS, MyVER)

        If MyUnit <> MyI.UnitSystem Then
            Dim myConv As ModMain.UnitConversion
            ' UnitConvert is indexed by unit system minus one. A beam saved in system 1 and loaded
            ' into a system 2 project converts from UnitConvert(0) to UnitConvert(1).
            myConv = ModMain.DetermineUnitConvertor(ModMain.UnitConvert(MyUnit - 1), ModMain.UnitConvert(MyI.UnitSystem - 1))
            ModifyUnits_SteelBeam(S, myConv, True)
        End If
        SteelBeamFromDatabase = True
L0:
    End Function

    ''' <summary>
    ''' Fills a string grid DTD: row 0 holds headers, row 1 holds units, and rows 2 to LastP+2 hold
    ''' one beam each. Columns 1 to 9 are drawn left to right, each fully top to bottom, starting at
    ''' MyHDX, MyHDY. The return value is the bottom Y of the last column.
    ''' </summary>
    Public Function PrintBeamCheckData(ByRef S() As Beam_Check, ByVal MyHDX As Integer, ByVal MyHDY As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByRef MyI As ProjectInformation) As Integer
        Dim DTD(,) As String
        Dim MyFontSize As Integer = 14
        Dim MyHdFont As New Font("Arial", MyFontSize, FontStyle.Bold)
        Dim MyPen As New Pen(Drawing.Color.Black)
        Dim myPenForSolids As New SolidBrush(Drawing.Color.Black)
        Dim LastP As Integer
        Dim i, bI, k As Integer
        Dim dx, yd, hI As Single
        Dim wI As Integer
        Dim YY As Single
        Dim MyTit As String
        LastP = S.GetUpperBound(0)

        ' DTD is allocated with 17 columns, but only 1 to 9 are filled and drawn.
        ReDim Preserve DTD(16, LastP + 2)
        DTD(1, 0) = "Design"
        DTD(2, 0) = "Angle A"
        DTD(3, 0) = "Angle B"
        DTD(4, 0) = "Lx"
        DTD(5, 0) = "Ly"
        DTD(6, 0) = "Lb"
        DTD(7, 0) = "Cb"
        DTD(8, 0) = "Cmx"
        DTD(9, 0) = "Cmy"

        ' Row 1 is filled only for English and Metric. The drawing loop reads its Length, so it
        ' must be set.
        Select Case MyI.UnitSystem
            Case UnitSystemEnum.English
                DTD(1, 1) = "Code"
                DTD(2, 1) = "(deg)"
                DTD(3, 1) = "(deg)"
                DTD(4, 1) = "(ft)"
                DTD(5, 1) = "(ft)"
                DTD(6, 1) = "(ft)"
                DTD(7, 1) = " "
                DTD(8, 1) = " "
                DTD(9, 1) = " "

            Case UnitSystemEnum.Metric
                DTD(1, 1) = "Code"
                DTD(2, 1) = "(deg)"
                DTD(3, 1) = "(deg)"
                DTD(4, 1) = "(m)"
                DTD(5, 1) = "(m)"
                DTD(6, 1) = "(m)"
                DTD(7, 1) = " "
                DTD(8, 1) = " "
                DTD(9, 1) = " "
        End Select

        ' Grid row k holds beam k-2, so the first beam lands on row 2, under the two header rows.
        For k = 2 To LastP + 2
            DTD(1, k) = S(k - 2).SteelCode
            DTD(2, k) = S(k - 2).AnA
            DTD(3, k) = S(k - 2).AnB
            DTD(4, k) = S(k - 2).Lx
            DTD(5, k) = S(k - 2).Ly
            DTD(6, k) = S(k - 2).Lb
            DTD(7, k) = S(k - 2).Cb
            DTD(8, k) = S(k - 2).CmX
            DTD(9, k) = S(k - 2).CmY
        Next

        ' These are pixel widths per column: 80 for Design and 50 for the rest. Index 0 is set to
        ' zero below so the first column starts exactly at MyHDX.
        Dim DetWMax(16) As Integer
        DetWMax(1) = 80
        For k = 2 To 9
            DetWMax(k) = 50
        Next

        MyHdFont.Dispose()
        MyHdFont = New Font("Times New Roman", 12, FontStyle.Underline)

        MyTit = "Table: Steel Design Code and Beam Factors"
        ev.Graphics.DrawString(MyTit, MyHdFont, myPenForSolids, MyHDX, MyHDY)
        MyHDY += 25

        dx = MyHDX
        wI = MyHDX
        DetWMax(0) = 0

        For k = 1 To 9
            hI = DetWMax(k)
            yd = 40
            ' Each column's X is the sum of the widths before it. Design sits at MyHDX, Angle A at
            ' MyHDX+80, Angle B at MyHDX+130.
            wI += DetWMax(k - 1)
            dx = wI
            YY = MyHDY

            ev.Graphics.DrawRectangle(MyPen, dx, YY, hI, yd)

            MyHdFont.Dispose()
            MyHdFont = New Font("Times New Roman", 8, FontStyle.Italic)
            ' This centers the text roughly, at about 2.5 units per character. "Angle A" in a
            ' 50-wide cell gives dx+25-17.5, so bI is dx+7.5 rounded into the Integer.
            bI = dx + hI / 2 - DTD(k, 0).Length * 2.5
            ev.Graphics.DrawString(DTD(k, 0), MyHdFont, myPenForSolids, bI, MyHDY + 10)
            MyHdFont.Dispose()
            MyHdFont = New Font("Times New Roman", 8, FontStyle.Regular)
            bI = dx + hI / 2 - DTD(k, 1).Length * 2.5
            ev.Graphics.DrawString(DTD(k, 1), MyHdFont, myPenForSolids, bI, MyHDY + 25)

            ' The header cell is 40 high and each data cell is 20. With two beams, a column ends
            ' at MyHDY+25+40+40.
            YY = YY + yd
            For i = 2 To LastP + 2
                ev.Graphics.DrawRectangle(MyPen, dx, YY, hI, 20)

                bI = dx + hI / 2 - DTD(k, i).Length * 3
                ev.Graphics.DrawString(DTD(k, i), MyHdFont, myPenForSolids, bI, YY + 5)
                YY += 20
            Next
        Next

        MyHdFont.Dispose()
        MyPen.Dispose()
        myPenForSolids.Dispose()
        ' YY holds the last column's bottom, which equals every column's bottom because all have
        ' the same row count. Callers can start their next content from here.
        Return CInt(YY)
    End Function
    ''' <summary>
    ''' Same layout as PrintBeamCheckData, but with 18 property columns and a caller-supplied title.
    ''' Values are rounded per column before drawing.
    ''' </summary>
    Public Function PrintSteelBeamData(ByRef S() As SteelBeam, ByVal MyHDX As Integer, ByVal MyHDY As Integer, ByRef ev As System.Drawing.Printing.PrintPageEventArgs, ByVal MyTITL As String, ByRef MyI As ProjectInformation) As Integer
        Dim DTD(,) As String
        Dim MyFontSize As Integer = 14
        Dim MyHdFont As New Font("Arial", MyFontSize, FontStyle.Bold)
        Dim MyPen As New Pen(Drawing.Color.Black)
        Dim myPenForSolids As New SolidBrush(Drawing.Color.Black)
        Dim LastP As Integer
        Dim i, bI, k As Integer
        Dim dx, yd, hI As Single
        Dim wI As Integer
        Dim YY As Single
        Dim MyTit As String
        LastP = S.GetUpperBound(0)

        ReDim Preserve DTD(18, LastP + 2)
        DTD(1, 0) = "Name"
        DTD(2, 0) = "Section"
        DTD(3, 0) = "W"
        DTD(4, 0) = "A"
        DTD(5, 0) = "D"
        DTD(6, 0) = "tw or tP"
        DTD(7, 0) = "bf"
        DTD(8, 0) = "tf"
        DTD(9, 0) = "k"
        DTD(10, 0) = "Ixx"
        DTD(11, 0) = "Sxx"
        DTD(12, 0) = "rX"
        DTD(13, 0) = "Iyy"
        DTD(14, 0) = "Syy"
        DTD(15, 0) = "rY"
        DTD(16, 0) = "rT"
        DTD(17, 0) = "Cw"
        DTD(18, 0) = "fy"

        Select Case MyI.UnitSystem
            Case UnitSystemEnum.English
                DTD(1, 1) = ""
                DTD(2, 1) = ""
                DTD(3, 1) = "(plf)"
                DTD(4, 1) = "(in^2)"
                DTD(5, 1) = "(in)"
                DTD(6, 1) = "(in)"
                DTD(7, 1) = "(in)"
                DTD(8, 1) = "(in)"
                DTD(9, 1) = "(in)"
                DTD(10, 1) = "(in^4)"
                DTD(11, 1) = "(in^3)"
                DTD(12, 1) = "(in)"
                DTD(13, 1) = "(in^4)"
                DTD(14, 1) = "(in^3)"
                DTD(15, 1) = "(in)"
                DTD(16, 1) = "(in)"
                DTD(17, 1) = "(in^6)"
                DTD(18, 1) = "(ksi)"
            Case UnitSystemEnum.Metric
                DTD(1, 1) = ""
                DTD(2, 1) = ""
                DTD(3, 1) = "(kN/m)"
                DTD(4, 1) = "(cm2)"
                DTD(5, 1) = "(cm)"
                DTD(6, 1) = "(cm)"
                DTD(7, 1) = "(cm)"
                DTD(8, 1) = "(cm)"
                DTD(9, 1) = "(cm)"
                DTD(10, 1) = "(cm4)"
                DTD(11, 1) = "(cm3)"
                DTD(12, 1) = "(cm)"
                DTD(13, 1) = "(cm4)"
                DTD(14, 1) = "(cm3)"
                DTD(15, 1) = "(cm)"
                DTD(16, 1) = "(cm)"
                DTD(17, 1) = "(cm6)"
                DTD(18, 1) = "(MPa)"
        End Select

        ' Every beam must be WBeam, WForm, Pipe or custom, because cells left empty fail at the Length
        ' call while drawing. A custom pipe passes both tests, and the Pipe block runs second, so
        ' it shows the pipe layout.
        For k = 2 To LastP + 2
            If S(k - 2).Type = SteelBeamTypeEnum.WBeam Or S(k - 2).Type = SteelBeamTypeEnum.WForm Or S(k - 2).IsCustom = True Then
                DTD(1, k) = S(k - 2).Name
                DTD(2, k) = S(k - 2).Section
                DTD(3, k) = CStr(Math.Round(S(k - 2).W, 1))
                DTD(4, k) = CStr(Math.Round(S(k - 2).A, 2))
                DTD(5, k) = CStr(Math.Round(S(k - 2).D, 1))
                DTD(6, k) = CStr(Math.Round(S(k - 2).tw, 3))
                DTD(7, k) = CStr(Math.Round(S(k - 2).bf, 3))
                DTD(8, k) = CStr(Math.Round(S(k - 2).tf, 3))
                DTD(9, k) = CStr(Math.Round(S(k - 2).k, 3))
                DTD(10, k) = CStr(Math.Round(S(k - 2).Ixx, 0))
                DTD(11, k) = CStr(Math.Round(S(k - 2).Sxx, 1))
                DTD(12, k) = CStr(Math.Round(S(k - 2).rX, 2))
                DTD(13, k) = CStr(Math.Round(S(k - 2).Iyy, 0))
                DTD(14, k) = CStr(Math.Round(S(k - 2).Syy, 1))
                DTD(15, k) = CStr(Math.Round(S(k - 2).rY, 2))
                DTD(16, k) = CStr(Math.Round(S(k - 2).rT, 2))
                DTD(17, k) = CStr(Math.Round(S(k - 2).Cw, 1))
                DTD(18, k) = CStr(Math.Round(S(k - 2).Fy, 1))
            End If
            ' Pipes show tP in the "tw or tP" column and a single space in the bf, tf, k and Cw
            ' cells. A space keeps those cells non-empty for the Length call while drawing.
            If S(k - 2).Type = SteelBeamTypeEnum.Pipe Then
                DTD(1, k) = S(k - 2).Name
                DTD(2, k) = S(k - 2).Section
                DTD(3, k) = CStr(Math.Round(S(k - 2).W, 1))
                DTD(4, k) = CStr(Math.Round(S(k - 2).A, 2))
                DTD(5, k) = CStr(Math.Round(S(k - 2).D, 1))
                DTD(6, k) = CStr(Math.Round(S(k - 2).tP, 3))
                DTD(7, k) = " "
                DTD(8, k) = " "
                DTD(9, k) = " "
                DTD(10, k) = CStr(Math.Round(S(k - 2).Ixx, 0))
                DTD(11, k) = CStr(Math.Round(S(k - 2).Sxx, 1))
                DTD(12, k) = CStr(Math.Round(S(k - 2).rX, 2))
                DTD(13, k) = CStr(Math.Round(S(k - 2).Iyy, 0))
                DTD(14, k) = CStr(Math.Round(S(k - 2).Syy, 1))
                DTD(15, k) = CStr(Math.Round(S(k - 2).rY, 2))
                DTD(16, k) = CStr(Math.Round(S(k - 2).rT, 2))
                DTD(17, k) = " "
                DTD(18, k) = CStr(Math.Round(S(k - 2).Fy, 1))
            End If
        Next

        Dim DetWMax(18) As Integer
        DetWMax(1) = 80
        For k = 2 To 16
            DetWMax(k) = 40
        Next

        ' These widths overwrite the uniform 40 from the loop. Columns 17 and 18 lie outside the
        ' loop, so they are set only here.
        DetWMax(2) = 60
        DetWMax(3) = 30
        DetWMax(5) = 30
        DetWMax(12) = 30
        DetWMax(14) = 40
        DetWMax(15) = 30
        DetWMax(17) = 40
        DetWMax(16) = 30
        DetWMax(18) = 30

        MyHdFont.Dispose()
        MyHdFont = New Font("Times New Roman", 12, FontStyle.Underline)

        MyTit = MyTITL
        ev.Graphics.DrawString(MyTit, MyHdFont, myPenForSolids, MyHDX, MyHDY)
        MyHDY += 25

        dx = MyHDX
        wI = MyHDX
        DetWMax(0) = 0

        ' Column X positions accumulate as before. Name starts at MyHDX and Section at MyHDX+80; W
        ' starts at MyHDX+140 because Section is 60 wide.
        For k = 1 To 18
            hI = DetWMax(k)
            yd = 40
            wI += DetWMax(k - 1)
            dx = wI
            YY = MyHDY

            ev.Graphics.DrawRectangle(MyPen, dx, YY, hI, yd)

            MyHdFont.Dispose()
            MyHdFont = New Font("Times New Roman", 8, FontStyle.Italic)
            bI = dx + hI / 2 - DTD(k, 0).Length * 2.5
            ev.Graphics.DrawString(DTD(k, 0), MyHdFont, myPenForSolids, bI, MyHDY + 10)
            MyHdFont.Dispose()
            MyHdFont = New Font("Times New Roman", 8, FontStyle.Regular)
            bI = dx + hI / 2 - DTD(k, 1).Length * 2.5
            ev.Graphics.DrawString(DTD(k, 1), MyHdFont, myPenForSolids, bI, MyHDY + 25)

            YY = YY + yd
            For i = 2 To LastP + 2
                ev.Graphics.DrawRectangle(MyPen, dx, YY, hI, 20)

                bI = dx + hI / 2 - DTD(k, i).Length * 3
                ev.Graphics.DrawString(DTD(k, i), MyHdFont, myPenForSolids, bI, YY + 5)
                YY += 20
            Next
        Next

        MyHdFont.Dispose()
        MyPen.Dispose()
        myPenForSolids.Dispose()
        Return CInt(YY)
    End Function

    ''' <summary>
    ''' Simple-span uniform-load moments, w·L²/8. With UseAngleA, w is first scaled by |cos AnA|.
    ''' The result is then split by AnB: the cos part is Phor and goes to Mx over Lx, the sin part
    ''' is Pvert and goes to My over Ly. For w=1, AnA unused, AnB=90 and Lx=Ly=10, Mx is about 0 and
    ''' My is 12.5.
    ''' </summary>
    Public Sub DL_Moments(ByRef B As Beam_Check, ByVal w As Double, ByRef MxDL As Double, ByRef MyDL As Double)
        'DL moments
        Dim Pvert, Phor As Double
        If B.UseAngleA = True Then Pvert = Math.Abs(w * Math.Cos(B.AnA * Math.PI / 180)) Else Pvert = w

        ' Phor must be computed before Pvert is overwritten on the next line, since both use the
        ' scaled load.
        Phor = Math.Abs(Pvert * Math.Cos(B.AnB * Math.PI / 180))
        Pvert = Math.Abs(Pvert * Math.Sin(B.AnB * Math.PI / 180))

        Dim Mx, My As Double
        Mx = Phor * B.Lx ^ 2 / 8
        My = Pvert * B.Ly ^ 2 / 8
        MxDL = Mx
        MyDL = My
    End Sub
    ''' <summary>
    ''' Midspan point-load moments, P·L/4, with every term using span Lx. Pvert gives cos AnB to
    ''' MxAcc and sin AnB to MyAcc; Phor gives the opposite pairing, and the absolute values are
    ''' added. For Pvert=2, Phor=0, AnB=0 and Lx=8, MxAcc is 4 and MyAcc is 0.
    ''' </summary>
    Public Sub Point_AccidentalLoading(ByRef B As Beam_Check, ByRef Phor As Double, ByRef Pvert As Double, ByRef MxAcc As Double, ByRef MyAcc As Double)
        MxAcc = 0
        MyAcc = 0

        MxAcc = Math.Abs(Pvert * Math.Cos(B.AnB * Math.PI / 180)) * B.Lx / 4
        MyAcc = Math.Abs(Pvert * Math.Sin(B.AnB * Math.PI / 180)) * B.Lx / 4
        MxAcc = MxAcc + Math.Abs(Phor * Math.Sin(B.AnB * Math.PI / 180)) * B.Lx / 4
        MyAcc = MyAcc + Math.Abs(Phor * Math.Cos(B.AnB * Math.PI / 180)) * B.Lx / 4

    End Sub

End Module
