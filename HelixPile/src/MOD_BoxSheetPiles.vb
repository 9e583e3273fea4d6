' Models a box pile made from sheet piles and draws its cross-section. MyBaseSheet holds one
' component sheet's section and drives every drawn outline. SheetEquivalent holds a second set of
' section values read from later catalogue columns. TYPE picks the layout: 0 for a Z-sheet box, 1
' for a double U box. Draw asks SetSheetBaseCoord for each component polygon, which builds it
' locally and then shifts and turns it, and GenAndDrawSheetPath fills and strokes the result.
' Catalogue reads, text and XML serialisation and unit conversion always handle both sections
' together, in a fixed order.
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Math
Imports ZedGraph
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Xml
Imports System.IO.StringReader
Imports Triangle.Primitives
Imports Triangle.Geometry

Module MOD_BoxSheetPiles

    Public Class BoxSheetPile
        ''' <summary>
        ''' Takes its designation, maker, country, shape and flags from a catalogue line, plus its
        ''' own b, h, A, Ixx and Sxx from columns 16 to 24; Draw never uses it.
        ''' </summary>
        Public SheetEquivalent As SheetPile
        ''' <summary>
        ''' Width b, height h, thicknesses Tf and Tw, angle Alpha and Shape of this section decide
        ''' every polygon Draw produces.
        ''' </summary>
        Public MyBaseSheet As SheetPile 'using SHEET PILES should work for both 
        Public Const TYPE_BOX_Z As Integer = 0
        Public Const TYPE_DOUBLE_BOX_U As Integer = 1
        ''' <summary>
        ''' Read by both Draw overloads: 0 draws four sheets and 1 draws two; any other value draws
        ''' nothing.
        ''' </summary>
        Public TYPE As Integer
        Public Sub New()
            ' Placeholder designations that stay until a catalogue read, FromString or ReadXML
            ' replaces them.
            SheetEquivalent.Designation = "BOX1"
            MyBaseSheet.Designation = "BX2"
        End Sub

        ''' <summary>
        ''' Draws the box with a plain scale factor SCL around origin (Xo, Yo). THETA is in degrees.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Fcolor As System.Drawing.Color, ByRef FcolorIn As System.Drawing.Color, ByRef THETA As Double, ByRef SCL As Double)
            Dim x1() As Double
            Dim y1() As Double
            Dim MyPEN As New System.Drawing.Pen(System.Drawing.Color.Black)
            Dim MyB As New SolidBrush(Fcolor)
            Dim THETAr As Double
            ' A zero angle leaves THETAr at 0, which also makes SetSheetBaseCoord skip its
            ' rotation step.
            If THETA <> 0.0 Then
                THETAr = THETA * PI / 180.0
            End If
            Select Case TYPE
                Case 0
                    ' Z box, first pair at y = 0. A sheet facing one way is shifted right by Tf +
                    ' h/2 and a mirrored one is shifted left by h/2, each turned about its own
                    ' base.
                    SetSheetBaseCoord(True, MyBaseSheet, x1, y1, MyBaseSheet.Tf + MyBaseSheet.h * 0.5, 0.0, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, -MyBaseSheet.h * 0.5, 0.0, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)
                    Dim X, Y As Double
                    X = -MyBaseSheet.h / 2.0
                    Y = MyBaseSheet.b

                    ' For the far pair at y = b, the offset itself is turned about the origin
                    ' first. The sheet base then lands on the rotated box before the sheet is
                    ' turned about that base.
                    If THETAr <> 0.0 Then
                        Rotate_Coordinates(X, Y, 0.0, 0.0, THETAr)
                    End If
                    SetSheetBaseCoord(True, MyBaseSheet, x1, y1, X, Y, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)

                    X = MyBaseSheet.h / 2.0 + MyBaseSheet.Tf
                    Y = MyBaseSheet.b
                    If THETAr <> 0.0 Then
                        Rotate_Coordinates(X, Y, 0.0, 0.0, THETAr)
                    End If
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, X, Y, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)

                Case 1
                    ' Double U box: two mirrored U sheets offset by +Tf and -Tf. They are turned
                    ' about the origin, not about their bases, so the pair turns as one piece.
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, MyBaseSheet.Tf, 0.0, THETAr, False)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)
                    SetSheetBaseCoord(True, MyBaseSheet, x1, y1, -MyBaseSheet.Tf, 0.0, THETAr, False)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, SCL)
            End Select
            ' Both pen and brush are created per call, so they are released here after the last
            ' path.
            MyPEN.Dispose() : MyB.Dispose()
        End Sub
        ''' <summary>
        ''' Same two layouts, but scaled through a GraphSetting. In the Z case the four offsets are
        ''' measured from -Tf and -h rather than from the box centre.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Fcolor As System.Drawing.Color, ByRef FcolorIn As System.Drawing.Color, ByRef THETA As Double, ByRef MyG As MODgraphs.GraphSetting)
            Dim x1() As Double
            Dim y1() As Double
            Dim MyPEN As New System.Drawing.Pen(System.Drawing.Color.Black)
            Dim MyB As New SolidBrush(Fcolor)
            Dim THETAr As Double
            If THETA <> 0.0 Then
                THETAr = THETA * PI / 180.0
            End If
            Select Case TYPE
                Case 0
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, -MyBaseSheet.Tf, 0.0, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)
                    SetSheetBaseCoord(True, MyBaseSheet, x1, y1, 0.0, 0.0, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)
                    Dim X, Y As Double
                    X = -MyBaseSheet.Tf + MyBaseSheet.h
                    Y = MyBaseSheet.b
                    If THETAr <> 0.0 Then
                        Rotate_Coordinates(X, Y, 0.0, 0.0, THETAr)
                    End If
                    ' This sheet alone is turned about the origin (last argument False), while its
                    ' offset was already rotated above.
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, X, Y, THETAr, False)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)
                    X = -MyBaseSheet.h
                    Y = MyBaseSheet.b
                    If THETAr <> 0.0 Then
                        Rotate_Coordinates(X, Y, 0.0, 0.0, THETAr)
                    End If
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, X, Y, THETAr, True)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)

                Case 1
                    SetSheetBaseCoord(False, MyBaseSheet, x1, y1, MyBaseSheet.Tf, 0.0, THETAr, False)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)
                    SetSheetBaseCoord(True, MyBaseSheet, x1, y1, -MyBaseSheet.Tf, 0.0, THETAr, False)
                    GenAndDrawSheetPath(g, x1, y1, Xo, Yo, MyPEN, MyB, MyG)
            End Select
        End Sub
        ''' <summary>
        ''' Builds the point array through the GraphSetting overload of GenPointsF, which receives
        ''' PTS unsized.
        ''' </summary>
        Private Sub GenAndDrawSheetPath(ByRef g As System.Drawing.Graphics, ByRef x1() As Double, ByRef y1() As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As System.Drawing.Pen, ByRef MyB As SolidBrush, ByRef MyG As MODgraphs.GraphSetting)
            Dim GP As New System.Drawing.Drawing2D.GraphicsPath
            Dim PTS() As System.Drawing.PointF
            GenPointsF(PTS, x1, y1, Xo, Yo, MyG)
            GP.AddPolygon(PTS)
            GP.CloseFigure()
            ' The fill comes before the outline, so the black edge stays visible on top of the
            ' fill colour.
            g.FillPath(MyB, GP)
            g.DrawPath(MyPEN, GP)
        End Sub
        Private Sub GenAndDrawSheetPath(ByRef g As System.Drawing.Graphics, ByRef x1() As Double, ByRef y1() As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As System.Drawing.Pen, ByRef MyB As SolidBrush, ByRef SCL As Double)
            Dim GP As New System.Drawing.Drawing2D.GraphicsPath
            ' PTS is sized to match x1 before GenPointsF fills it with the scaled, origin-shifted
            ' points.
            Dim PTS(x1.GetUpperBound(0)) As System.Drawing.PointF
            GenPointsF(PTS, x1, y1, Xo, Yo, SCL)
            GP.AddPolygon(PTS)
            GP.CloseFigure()
            g.FillPath(MyB, GP)
            g.DrawPath(MyPEN, GP)
            GP.Dispose()
        End Sub
        ''' <summary>
        ''' Writes into x1/y1 the outline of one sheet in its local frame, then adds DX and DY and
        ''' finally rotates. The array length depends on Shape: 4 points for "A", 12 for "U", 8
        ''' otherwise. DrawUp picks between two mirror images across the y axis.
        ''' </summary>
        Private Sub SetSheetBaseCoord(ByRef DrawUp As Boolean, ByRef S As SheetPile, ByRef x1() As Double, ByRef y1() As Double, ByRef DX As Double, ByRef DY As Double, ByRef THETArad As Double, ByRef OptRotateAboutPTbase As Boolean)
            Dim wWeb As Double 'width of web/2
            Dim wFlange As Double
            If DrawUp = False Then
                Select Case S.Shape.ToUpper
                    ' A flat plate Tf thick along x and b/2 long along y. For example, Tf = 10 and
                    ' b = 600 give corners at x = ±5 and y = 0..300. Both DrawUp branches produce
                    ' the same plate.
                    Case "A"
                        wWeb = S.b
                        ReDim x1(3), y1(3)
                        wWeb = S.b / 2.0
                        wFlange = S.Tf / 2.0
                        x1(0) = wFlange
                        x1(1) = wFlange
                        x1(2) = -wFlange
                        x1(3) = -wFlange
                        y1(0) = 0.0
                        y1(1) = wWeb
                        y1(2) = wWeb
                        y1(3) = 0.0
                    ' Outer line from (0, -3Tf) through the flange corners at x = h/2, then an
                    ' inner line offset by Tf (web by Tw·sinα) back to the start. With h = 400, Tf
                    ' = 10, b = 600, α = 90: y runs -30, 30, 230, 370, 570, 630 and x reaches 200.
                    Case "U"
                        'number of points for generating path
                        wWeb = S.h * Cos(S.Alpha * PI / 180.0) / 4.0
                        wFlange = S.h / 2.0
                        ReDim x1(11), y1(11)
                        x1(0) = 0.0
                        x1(1) = 0.0
                        x1(2) = wFlange
                        x1(3) = wFlange
                        x1(4) = 0.0
                        x1(5) = 0.0
                        x1(6) = -S.Tf
                        x1(7) = x1(6)
                        x1(8) = x1(3) - S.Tf
                        x1(9) = x1(8)
                        x1(10) = x1(6)
                        x1(11) = x1(6)
                        y1(0) = -3 * S.Tf
                        y1(1) = 3 * S.Tf
                        y1(2) = y1(1) + wFlange
                        y1(4) = S.b - 3 * S.Tf
                        y1(3) = y1(4) - wFlange
                        y1(5) = S.b + 3 * S.Tf
                        y1(6) = y1(5)
                        y1(7) = y1(4) - S.Tw * Math.Sin(S.Alpha * PI / 180.0)
                        y1(8) = y1(3) - S.Tf * Math.Sin(S.Alpha * PI / 180.0)
                        y1(9) = y1(2) + S.Tf * Math.Sin(S.Alpha * PI / 180.0)
                        y1(10) = y1(1) + S.Tw * Math.Sin(S.Alpha * PI / 180.0)
                        y1(11) = y1(0)
                    ' Z outline: one flange at x = +h/2 near y = 0, a web across to x = -h/2 near
                    ' y = b, and Tf thickness on the return side. With b = 700, h = 400, α = 60
                    ' the web rise is wWeb = (700 - 400·0.5)/2 = 250. With Tf = 10 the corners sit
                    ' at y = 255 and 455.
                    Case Else
                        ReDim x1(7), y1(7)
                        wWeb = (S.b - S.h * Cos(S.Alpha * PI / 180.0)) / 2.0
                        wFlange = S.h / 2.0
                        'for modified sheet coordinates system 
                        x1(0) = wFlange
                        x1(1) = wFlange
                        x1(2) = -wFlange + S.Tf
                        x1(3) = x1(2)
                        x1(4) = -wFlange
                        x1(5) = -wFlange
                        x1(6) = wFlange - S.Tf
                        x1(7) = x1(6)

                        y1(0) = 0.0
                        y1(1) = wWeb + S.Tf / 2.0
                        y1(2) = S.b - wWeb + S.Tf / 2.0
                        y1(3) = S.b
                        y1(4) = S.b
                        y1(5) = S.b - wWeb - S.Tf / 2.0
                        y1(6) = wWeb - S.Tf / 2.0
                        y1(7) = 0.0
                End Select
            Else
                ' Mirror images of the shapes above: x signs flip, so U flanges point to -x and
                ' the Z runs the other way.
                Select Case S.Shape.ToUpper
                    Case "A"
                        wWeb = S.b
                        ReDim x1(3), y1(3)
                        wWeb = S.b / 2.0
                        wFlange = S.Tf / 2.0
                        x1(0) = wFlange
                        x1(1) = wFlange
                        x1(2) = -wFlange
                        x1(3) = -wFlange
                        y1(0) = 0.0
                        y1(1) = wWeb

                        y1(2) = wWeb
                        y1(3) = 0.0
                    Case "U"
                        'number of points for generating path
                        wWeb = S.h * Cos(S.Alpha * PI / 180.0) / 4.0
                        wFlange = S.h / 2.0
                        ReDim x1(11), y1(11)
                        x1(0) = 0.0
                        x1(1) = 0.0
                        x1(2) = -wFlange
                        x1(3) = -wFlange
                        x1(4) = 0.0
                        x1(5) = 0.0
                        x1(6) = S.Tf
                        x1(7) = x1(6)
                        x1(8) = x1(3) + S.Tf
                        x1(9) = x1(8)
                        x1(10) = x1(6)
                        x1(11) = x1(6)
                        y1(0) = -S.Tf * 3
                        y1(1) = 3 * S.Tf
                        y1(2) = y1(1) + wFlange
                        y1(4) = S.b - 3 * S.Tf
                        y1(3) = y1(4) - wFlange
                        y1(5) = S.b + S.Tf * 3
                        y1(6) = y1(5)
                        y1(7) = y1(4) - S.Tw * Math.Sin(S.Alpha * PI / 180.0)
                        y1(8) = y1(3) - S.Tf * Math.Sin(S.Alpha * PI / 180.0)
                        y1(9) = y1(2) + S.Tf * Math.Sin(S.Alpha * PI / 180.0)
                        y1(10) = y1(1) + S.Tw * Math.Sin(S.Alpha * PI / 180.0)
                        y1(11) = y1(0)
                    Case Else
                        ReDim x1(7), y1(7)
                        wWeb = (S.b - S.h * Cos(S.Alpha * PI / 180.0)) / 2.0
                        wFlange = S.h / 2.0

                        x1(0) = -wFlange + S.Tf
                        x1(1) = x1(0)
                        x1(2) = wFlange
                        x1(3) = x1(2)
                        x1(4) = x1(3) - S.Tf
                        x1(5) = x1(4)
                        x1(6) = -wFlange
                        x1(7) = x1(6)
                        y1(0) = 0.0
                        y1(1) = wWeb - S.Tf / 2.0

                        y1(2) = S.b - wWeb - S.Tf / 2.0
                        y1(3) = S.b
                        y1(4) = S.b

                        y1(5) = S.b - wWeb + S.Tf / 2.0
                        y1(6) = wWeb + S.Tf / 2.0
                        y1(7) = 0.0
                End Select
            End If
            'Rotate, translate as needed 
            If DX <> 0.0 Then 'translate
                For i = 0 To x1.GetUpperBound(0)
                    x1(i) += DX
                Next
            End If
            If DY <> 0.0 Then
                For i = 0 To y1.GetUpperBound(0)
                    y1(i) += DY
                Next
            End If
            If THETArad <> 0.0 Then
                ' The pivot is the midpoint of the first and last points, which lie at the sheet's
                ' base. For a Z sheet drawn down, that is (h/2 - Tf/2, 0) plus the offset.
                If OptRotateAboutPTbase = True Then
                    Dim XPIV, YPIV As Double
                    XPIV = 0.5 * (x1(0) + x1(x1.GetUpperBound(0)))
                    YPIV = 0.5 * (y1(0) + y1(y1.GetUpperBound(0)))
                    Rotate_CoordinatesMult(x1, y1, XPIV, YPIV, THETArad)
                Else
                    Rotate_CoordinatesMult(x1, y1, 0.0, 0.0, THETArad)
                End If
            End If
        End Sub

        ''' <summary>
        ''' C is ByRef and is replaced by a new instance, so the caller's variable ends up pointing
        ''' at the new object.
        ''' </summary>
        Public Sub Copy(ByRef C As BoxSheetPile)
            C = New BoxSheetPile
            C.SheetEquivalent = SheetEquivalent
            C.MyBaseSheet = MyBaseSheet

            C.TYPE = TYPE
        End Sub


        ''' <summary>
        ''' Writes TYPE on its own line, then SheetEquivalent, then MyBaseSheet. FromString must
        ''' read back in that same order.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ToString = CStr(TYPE) & vbNewLine
            SheetPileToString(ToString, SheetEquivalent, DIVS)
            SheetPileToString(ToString, MyBaseSheet, DIVS)
        End Function
        ''' <summary>
        ''' n is the read position in e. Each helper returns the position after its sheet, so the
        ''' three reads must follow the write order.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            TYPE = GetTextToCharNew(e, n, vbNewLine)
            n = StringToSheetPile(e, n, SheetEquivalent, DIVS, MyVER)
            n = StringToSheetPile(e, n, MyBaseSheet, DIVS, MyVER)
        End Sub
        ''' <summary>
        ''' Both sections are converted with the same converter, so they stay in one unit system.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ModifyUnits_SheetPile(SheetEquivalent, U, DoRound)
            ModifyUnits_SheetPile(MyBaseSheet, U, DoRound)
        End Sub
        ''' <summary>
        ''' MyTYP 0 reads the Z-pile catalogue and 1 the U-pile catalogue. For any other value fname
        ''' stays Nothing, which VB treats as equal to "", so nothing is read and the result is
        ''' False.
        ''' </summary>
        Public Function ReadFromDatabase(ByRef DES As String, ByRef MyI As ProjectInformation, ByRef MyTYP As Integer) As Boolean
            Dim fname As String
            Select Case MyTYP
                Case 0
                    fname = ParentDirectory & "TXTdata\BOXPILESDATA_ZPILES_WITH_UNITSYSTEM.txt"
                Case 1
                    fname = ParentDirectory & "TXTdata\BOXPILESDATA_UPILES_WITH_UNITSYSTEM.txt"
            End Select

            If fname <> "" Then
                ReadFromDatabase = ReadFromDatabase(DES, MyI, fname)
            End If

        End Function

        Public Function ReadFromDatabase(ByRef DES As String, ByRef MyI As ProjectInformation, ByRef fname As String) As Boolean
            ' Uses fixed file number 172, closing it first in case an earlier read left it open.
            ' PopulateList uses the same number.
            Dim Filenum As Integer = 172
            FileClose(Filenum)
            FileOpen(Filenum, fname, OpenMode.Input)
            LineInput(Filenum) 'skip the header 

            Do Until EOF(Filenum) = True
                Dim LINEREAD As String = LineInput(Filenum)
                ' Matching is by prefix, so a DES that begins a longer designation also matches
                ' that line. The loop leaves at the first matching line.
                If LINEREAD.StartsWith(DES) = True Then 'that's a match
                    ' A matching line must have at least 25 tab-separated fields, since index 24
                    ' is read. Columns 9, 19 to 21 and 23 are not used.
                    Dim SS() As String = LINEREAD.Split(vbTab)
                    SheetEquivalent.Designation = SS(0)
                    SheetEquivalent.Manufacturer = SS(1)
                    SheetEquivalent.Country = SS(2)
                    SheetEquivalent.Shape = SS(3)
                    ' A shape other than U or Z leaves TYPE at its previous value.
                    If SheetEquivalent.Shape.ToUpper = "U" Then TYPE = 1
                    If SheetEquivalent.Shape.ToUpper = "Z" Then TYPE = 0
                    SheetEquivalent.Interlock = SS(4)
                    SheetEquivalent.HotRolled = SS(5)
                    Dim CURRUNITSYS As Integer = CInt(SS(6))
                    ' The base sheet starts as the equivalent so it inherits the text fields. Its
                    ' own dimensions then overwrite those values.
                    MyBaseSheet = SheetEquivalent
                    MyBaseSheet.A = CDbl(SS(7))
                    MyBaseSheet.b = CDbl(SS(8))
                    MyBaseSheet.h = CDbl(SS(10))
                    MyBaseSheet.Tf = CDbl(SS(11))
                    MyBaseSheet.Tw = CDbl(SS(12))
                    MyBaseSheet.Ixx = CDbl(SS(13))
                    MyBaseSheet.Sxx = CDbl(SS(14))
                    MyBaseSheet.Alpha = CDbl(SS(15))


                    SheetEquivalent.b = CDbl(SS(16))
                    SheetEquivalent.h = CDbl(SS(17))
                    SheetEquivalent.A = CDbl(SS(18))

                    SheetEquivalent.Ixx = CDbl(SS(22))
                    SheetEquivalent.Sxx = CDbl(SS(24))

                    ' Catalogue values carry their own unit system in column 6. UnitConvert is
                    ' indexed by system number minus one, so systems count from 1. Conversion
                    ' rounds, and it changes both sections.
                    If MyI.UnitSystem <> CURRUNITSYS Then 'convert
                        Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(CURRUNITSYS - 1), UnitConvert(MyI.UnitSystem - 1))
                        ModifyUnits(U, True)
                    End If
                    ' Without a matching line the function returns its default False.
                    ReadFromDatabase = True
                    Exit Do
                End If
            Loop
            FileClose(Filenum)
        End Function
        Public Sub PopulateList(ByRef LST As Object, ByRef OptClear As Boolean, ByRef MyTYP As Integer)
            Dim fname As String
            Select Case MyTYP
                Case 0
                    fname = ParentDirectory & "TXTdata\BOXPILESDATA_ZPILES_WITH_UNITSYSTEM.txt"
                Case 1
                    fname = ParentDirectory & "TXTdata\BOXPILESDATA_UPILES_WITH_UNITSYSTEM.txt"
            End Select

            If fname <> "" Then
                PopulateList(LST, OptClear, fname)
            End If
        End Sub

        ''' <summary>
        ''' LST is typed Object and used late-bound through Items.Clear and Items.Add.
        ''' </summary>
        Public Sub PopulateList(ByRef LST As Object, ByVal OptClear As Boolean, ByRef fname As String)
            Dim Filenum As Integer = 172
            FileClose(Filenum)
            FileOpen(Filenum, fname, OpenMode.Input)
            LineInput(Filenum) 'skip the header 
            If OptClear = True Then LST.Items.Clear()
            Do Until EOF(Filenum) = True
                Dim SS() As String = LineInput(Filenum).Split(vbTab)
                ' Only the designation column is listed, and lines with an empty first field are
                ' skipped.
                If SS(0) <> "" Then LST.Items.add(SS(0))
            Loop
            FileClose(Filenum)
        End Sub
        ''' <summary>
        ''' Writes one GENNAME element with an ID attribute holding TYPE and both sections. The
        ''' child names must match those ReadXML looks for.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("TYPE", TYPE)
            WriteSheetPileToXML(w, SheetEquivalent, "SheetEquivalent", "0")
            WriteSheetPileToXML(w, MyBaseSheet, "MyBaseSheet", "1")
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As XmlNode)
            For Each TOP As XmlNode In wn.ChildNodes
                ' Children are matched by name, so their order does not matter. Unknown children
                ' are ignored, and a missing one leaves that member unchanged.
                Select Case TOP.LocalName
                    Case "TYPE"
                        TYPE = CInt(TOP.InnerText)
                    Case "SheetEquivalent"
                        ReadSheetPileXML(TOP, SheetEquivalent)
                    Case "MyBaseSheet"
                        ReadSheetPileXML(TOP, MyBaseSheet)


                End Select
            Next
        End Sub
    End Class

End Module
