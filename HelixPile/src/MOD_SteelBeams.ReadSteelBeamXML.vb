' Three independent routines for steel beam data: one fills a SteelBeam from the child elements of
' an XML node, one draws a table of beam check factors on a print page, and one sorts parallel
' arrays by area and builds printable lines. They share no module state; each works only on what
' is passed in by reference. PrintBeamCheckData returns the vertical position below its table so
' the caller can keep printing beneath it.
Imports System.Drawing.Printing
Imports System.Xml


Partial Module MOD_SteelBeams

    ''' <summary>
    ''' Each child element is matched by its local name. Unknown names are ignored, and fields with
    ''' no matching element keep whatever value B already had. CInt, CDbl and CBool throw on text
    ''' they cannot convert, so bad input stops the read partway with the earlier fields already
    ''' assigned.
    ''' </summary>
    Public Sub ReadSteelBeamFromXML(ByRef B As SteelBeam, ByRef x1 As XmlNode)
        For Each x2 As XmlNode In x1.ChildNodes
            Select Case x2.LocalName
                Case "DES"
                    B.DES = x2.InnerText
                Case "Name"
                    B.Name = x2.InnerText
                Case "Section"
                    B.Section = x2.InnerText
                Case "Type"
                    B.Type = CInt(x2.InnerText)
                Case "IsCustom"
                    B.IsCustom = CBool(x2.InnerText)
                Case "IsComposite"
                    B.IsComposite = CBool(x2.InnerText)
                Case "WebIsCompact"
                    B.WebIsCompact = CInt(x2.InnerText)
                Case "WebIsCompactB"
                    B.WebIsCompactB = CInt(x2.InnerText)
                Case "FlangeIsCompact"
                    B.FlangeIsCompact = CInt(x2.InnerText)
                Case "FlangeIsCompactB"
                    B.FlangeIsCompactB = CInt(x2.InnerText)
                Case "MyColor"
                    ' The colour is stored as a single integer ARGB value.
                    B.MyColor = Color.FromArgb(CInt(x2.InnerText))
                Case "Rotation"
                    B.Rotation = CDbl(x2.InnerText)
                Case "IsFlat"
                    B.IsFlat = CBool(x2.InnerText)
                Case "E"
                    B.E = CDbl(x2.InnerText)
                Case "Ixx"
                    B.Ixx = CDbl(x2.InnerText)
                Case "Iyy"
                    B.Iyy = CDbl(x2.InnerText)
                Case "Sxx"
                    B.Sxx = CDbl(x2.InnerText)
                Case "Syy"
                    B.Syy = CDbl(x2.InnerText)
                Case "A"
                    B.A = CDbl(x2.InnerText)
                Case "D"
                    B.D = CDbl(x2.InnerText)
                Case "tP"
                    B.tP = CDbl(x2.InnerText)
                Case "bf"
                    B.bf = CDbl(x2.InnerText)
                Case "tf"
                    B.tf = CDbl(x2.InnerText)
                Case "tw"
                    B.tw = CDbl(x2.InnerText)
                Case "T"
                    B.T = CDbl(x2.InnerText)
                Case "k"
                    B.k = CDbl(x2.InnerText)
                Case "Fy"
                    B.Fy = CDbl(x2.InnerText)
                Case "Fall"
                    B.Fall = CDbl(x2.InnerText)
                Case "Fmax"
                    B.Fmax = CDbl(x2.InnerText)
                Case "rX"
                    B.rX = CDbl(x2.InnerText)
                Case "rY"
                    B.rY = CDbl(x2.InnerText)
                Case "rT"
                    B.rT = CDbl(x2.InnerText)
                Case "J"
                    B.J = CDbl(x2.InnerText)
                Case "W"
                    B.W = CDbl(x2.InnerText)
                Case "Cw"
                    B.Cw = CDbl(x2.InnerText)
                Case "Zxx"
                    B.Zxx = CDbl(x2.InnerText)
                Case "Zyy"
                    B.Zyy = CDbl(x2.InnerText)
                Case "Standard"
                    B.Standard = CInt(x2.InnerText)
                Case "IsWelded"
                    B.IsWelded = CBool(x2.InnerText)
                Case "IsColdFormed"
                    B.IsColdFormed = CBool(x2.InnerText)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fills a text grid MyData(column, row), where rows 0 and 1 are the two header lines and rows
    ''' 2 to N+2 hold one Beam_Check each. It then draws columns 1 to 9 as boxes and returns j, the
    ''' y just below the last data row. For example, with three checks (N = 2), it returns MyHDY +
    ''' 25 + 40 + 60.
    ''' </summary>
    Public Function PrintBeamCheckData(ByRef S() As Beam_Check, ByVal MyHDX As Integer, ByVal MyHDY As Integer, ByRef ev As PrintPageEventArgs) As Integer

        Const du = 14
        Dim Fnt14 As New Font("Times New Roman", du, FontStyle.Bold)
        Dim Pen1 As New Pen(Color.Black)
        Dim Brush1 As New SolidBrush(Color.Black)
        Dim WordW As Integer
        Dim ii, N As Integer
        Dim tempString As String
        N = S.GetUpperBound(0)
        ' Only columns 1 to 9 are filled and drawn. The row count is N+3, for two header rows plus
        ' N+1 checks.
        Dim MyData(16, N + 2) As String
        Dim PosData(16) As Integer
        MyData(1, 0) = "Design"
        MyData(2, 0) = "Angle A"
        MyData(3, 0) = "Angle B"
        MyData(4, 0) = "Lx"
        MyData(5, 0) = "Ly"
        MyData(6, 0) = "Lb"
        MyData(7, 0) = "Cb"
        MyData(8, 0) = "Cmx"
        MyData(9, 0) = "Cmy"
        MyData(1, 1) = "Code"
        MyData(2, 1) = "(deg)"
        MyData(3, 1) = "(deg)"
        MyData(4, 1) = "(ft)"
        MyData(5, 1) = "(ft)"
        MyData(6, 1) = "(ft)"
        MyData(7, 1) = " "
        MyData(8, 1) = " "
        MyData(9, 1) = " "

        For ii = 2 To N + 2
            MyData(1, ii) = S(ii - 2).SteelCode
            MyData(2, ii) = CStr(S(ii - 2).AnA)
            MyData(3, ii) = CStr(S(ii - 2).AnB)
            MyData(4, ii) = CStr(S(ii - 2).Lx)
            MyData(5, ii) = CStr(S(ii - 2).Ly)
            MyData(6, ii) = CStr(S(ii - 2).Lb)
            MyData(7, ii) = CStr(S(ii - 2).Cb)
            MyData(8, ii) = CStr(S(ii - 2).CmX)
            MyData(9, ii) = CStr(S(ii - 2).CmY)
        Next

        ' Column widths are 80 for the design code column and 50 for each factor column.
        PosData(1) = 80

        For ii = 2 To 9
            PosData(ii) = 50
        Next

        Dim Fnt As New Font("Times New Roman", 12, FontStyle.Underline)
        tempString = "Table: Steel Design Code and Beam Factors"
        ev.Graphics.DrawString(tempString, Fnt, Brush1, MyHDX, MyHDY)
        MyHDY = MyHDY + 25

        Dim xPos, yPos, Xa, Ya, j As Single
        Dim i As Integer

        xPos = MyHDX
        i = MyHDX
        ' A zero width for the nonexistent column 0 makes the first column start at MyHDX. Each
        ' later column starts at the previous left edge plus the previous width, so column 2 is at
        ' MyHDX+80 and column 3 at MyHDX+130.
        PosData(0) = 0
        For ii = 1 To 9
            Xa = PosData(ii)
            Ya = 40
            i = i + PosData(ii - 1)
            xPos = i
            yPos = MyHDY
            ev.Graphics.DrawRectangle(Pen1, xPos, yPos, Xa, Ya)
            ' The font is rebuilt for each header line. After the loop the regular 8-point font is
            ' left in Fnt and is also used for the data rows.
            Fnt.Dispose()
            Fnt = New Font("Times New Roman", 8, FontStyle.Italic)
            ' Text is roughly centred by estimating 2.5 units per character. For example, "Angle
            ' A" (7 chars) in a width-50 column starts at xPos + 25 - 17.5 = xPos + 7.5.
            WordW = xPos + Xa / 2 - MyData(ii, 0).Length * 2.5
            ev.Graphics.DrawString(MyData(ii, 0), Fnt, Brush1, WordW, MyHDY + 10)
            Fnt.Dispose()
            Fnt = New Font("Times New Roman", 8, FontStyle.Regular)
            WordW = xPos + Xa / 2 - MyData(ii, 1).Length * 2.5
            ev.Graphics.DrawString(MyData(ii, 1), Fnt, Brush1, WordW, MyHDY + 25)
            ' Data rows start under the 40-high header box and are each 20 high, so j ends at the
            ' bottom of the last row.
            j = yPos + Ya
            For ii1 As Integer = 2 To N + 2
                ev.Graphics.DrawRectangle(Pen1, xPos, j, Xa, 20)
                WordW = xPos + Xa / 2 - MyData(ii, ii1).Length * 3
                ev.Graphics.DrawString(MyData(ii, ii1), Fnt, Brush1, WordW, j + 5)
                j = j + 20
            Next
        Next

        Fnt.Dispose()
        Fnt14.Dispose()
        Pen1.Dispose()
        Brush1.Dispose()
        Return j
    End Function
    ''' <summary>
    ''' Order the list with area from lower to higher area. Keep track of the list so 
    ''' that it keeps ahead of the Area.
    ''' </summary>
    ''' <param name="MyArea">An array containing the areas of the profiles.</param>
    ''' <param name="MyList">An array containing the index of the areas interest.</param>
    ''' <param name="BEAM_DES">An array containing the section of the profiles.</param>
    ''' <param name="nMax">The max nuber of value to process. if -1 that the max num is defined elsewhere .</param>
    ''' <param name="MyI">The project information.</param>
    ''' <param name="tempString">An array containing the list of strings to be printed</param>
    ''' <param name="UseWeightDef">If useweightdef is true then display the weightlinear.</param>
    Public Sub SortListRedesignList(ByRef MyArea() As Double, ByRef MyList() As Integer, ByRef BEAM_DES() As String, ByRef nMax As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef tempString() As String, Optional UseWeightDef As Boolean = False)
        Dim ii, jj As Integer
        Dim MaxNVal As Integer = -1
        MaxNVal = MyArea.GetUpperBound(0)
        ' An exchange sort into ascending area. Every swap is applied to all three arrays
        ' together, so each MyList index and BEAM_DES entry stays paired with its own area. Equal
        ' areas are not swapped, and a single-element array is left as is.
        If MaxNVal > 0 Then
            For ii = 0 To MaxNVal - 1
                For jj = ii + 1 To MaxNVal
                    If MyArea(ii) > MyArea(jj) Then
                        'SHIFT THE LIST AREA
                        SwapValues(MyArea(ii), MyArea(jj))
                        SwapValues(MyList(ii), MyList(jj))
                        SwapValues(BEAM_DES(ii), BEAM_DES(jj))
                    End If
                Next
            Next
        End If
        ' A negative nMax leaves every array at full length and does not build tempString. nMax
        ' acts as the last kept index, not a count. For example, with 10 entries and nMax = 3, the
        ' four smallest areas (indices 0 to 3) are kept.
        If nMax >= 0 Then
            MaxNVal = Math.Min(nMax, MaxNVal)
            ' Because the arrays are passed ByRef, ReDim Preserve truncates the caller's own
            ' arrays, and the larger entries past MaxNVal are lost.
            ReDim Preserve MyList(MaxNVal), MyArea(MaxNVal), BEAM_DES(MaxNVal)
            ReDim tempString(MaxNVal)
            'Create the TempString to Print
            If UseWeightDef Then
                For ii = 0 To MaxNVal
                    ' The value is rounded to MyI.RoundF decimal places. For example, 12.3456 with
                    ' RoundF = 2 yields "Weight= 12.35 " followed by the weight unit, then ": "
                    ' and the designation.
                    tempString(ii) = "Weight= " + CStr(Math.Round(MyArea(ii), MyI.RoundF)) + " " + MyI.UnitWL
                    tempString(ii) = tempString(ii) + ": " + BEAM_DES(ii)
                Next
            Else
                For ii = 0 To MaxNVal
                    ' The same layout is used here, but with area rounding and area units.
                    tempString(ii) = "Area= " + CStr(Math.Round(MyArea(ii), MyI.RoundA)) + " " + MyI.UnitA
                    tempString(ii) = tempString(ii) + ": " + BEAM_DES(ii)
                Next
            End If
        End If
    End Sub


End Module
