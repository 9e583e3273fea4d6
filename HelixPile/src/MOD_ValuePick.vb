' Reads numeric values off a chart image that is split into angular sectors around one center
' pixel. Each PixelValuePick holds one sector: the center, the pixel corner that matches the value
' extents, the derived pixels-per-value scales, the band values and two LimitLine angle bounds.
' ScanImage walks a ray from the center toward the requested point and records where each colored
' band is crossed. DetermineValsFromPixels then interpolates a value between those crossings, and
' ReturnValueFromSectorVal picks the matching sector or interpolates between two neighbors.
' SetDefaultValuePickers or SetRemainingSectorsFromZeroSector fill the corners, scales and limit
' lines that scanning needs, and WriteXML/ReadXML save and load the sector array.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports System.Text
Imports System.IO
Imports System.Math

Module MOD_ValuePick


    ''' <summary>
    ''' Eight slots, indices 0 to 7, the same count that SetDefaultValuePickers builds; each slot is
    ''' Nothing until it is assigned.
    ''' </summary>
    Public ValPick(7) As PixelValuePick
    ''' <summary>
    ''' Single shared detector; it stays Nothing until something assigns it.
    ''' </summary>
    Public MyAxVal As ColorAxesDetector

    ''' <summary>
    ''' Draws a mark of size S centered on (Xo, Yo); MarkType 1 to 5 selects plus, cross, square,
    ''' circle or triangle, and any other value draws nothing. The optional fill is drawn before the
    ''' outline so the outline stays on top.
    ''' </summary>
    Public Sub DrawSimpleMarkGR(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MarkType As Integer,
                                ByRef usebackcolor As Boolean, ByRef S As Integer, ByRef BackCol As Color, ByRef FrColor As Color)
        Dim fPen As Pen = New Pen(FrColor)
        Dim bColour As SolidBrush = New SolidBrush(Color.Empty)
        bColour.Color = BackCol
        fPen.Width = 1
        fPen.DashStyle = Drawing2D.DashStyle.Solid

        Dim Xtop As Integer
        Dim Xlower As Integer
        Dim Yup As Integer
        Dim YLow As Integer

        Select Case MarkType
            Case 1 ' BOB Plus
                ' CInt rounds halves to even, so an odd S can shift the mark by one pixel: with Xo
                ' 10 and S 5, 7.5 becomes 8 and 12.5 becomes 12.
                Xtop = CInt(Xo - S / 2)
                Yup = CInt(Yo - S / 2)
                If usebackcolor Then g.FillRectangle(bColour, Xtop, Yup, S, S)
                Xlower = CInt(Xo + S / 2)
                YLow = CInt(Yo + S / 2)
                g.DrawLine(fPen, Xo, Yup, Xo, YLow)
                g.DrawLine(fPen, Xtop, Yo, Xlower, Yo)

            Case 2 ' times
                Xtop = CInt(Xo - S / 2)
                Yup = CInt(Yo - S / 2)
                Xlower = CInt(Xo + S / 2)
                YLow = CInt(Yo + S / 2)
                If usebackcolor Then g.FillRectangle(bColour, Xtop, Yup, S, S)
                g.DrawLine(fPen, Xtop, Yup, Xlower, YLow)
                g.DrawLine(fPen, Xtop, YLow, Xlower, Yup)

            Case 3 ' Square
                Xtop = CInt(Xo - S / 2)
                Yup = CInt(Yo - S / 2)
                If usebackcolor Then g.FillRectangle(bColour, Xtop, Yup, S, S)
                g.DrawRectangle(fPen, Xtop, Yup, S, S)


            Case 4 ' circle
                Xtop = CInt(Xo - S / 2)
                Yup = CInt(Yo - S / 2)
                If usebackcolor Then g.FillEllipse(bColour, Xtop, Yup, S, S)
                g.DrawEllipse(fPen, Xtop, Yup, S, S)

            ' Triangle with its apex at (Xo, Yo - S/2) and its base along Yo + S/2; in this case
            ' Yup holds the base y, not the top.
            Case 5 ' CML
                Dim gP As GraphicsPath = New GraphicsPath()
                Dim X1 As Integer
                Dim Y1 As Integer
                X1 = Xo
                Y1 = CInt(Yo - S / 2)
                Xtop = CInt(Xo - S / 2)
                YLow = CInt(Yo + S / 2)
                ' Path errors are caught and dropped so that gP, the pen and the brush are still
                ' disposed below.
                Try
                    gP.AddLine(X1, Y1, Xtop, YLow)
                    Xlower = CInt(Xo + S / 2)
                    Yup = CInt(Yo + S / 2)
                    gP.AddLine(X1, Y1, Xlower, Yup)
                    gP.AddLine(Xtop, YLow, Xlower, Yup)
                    If usebackcolor Then g.FillPath(bColour, gP)
                    g.DrawPath(fPen, gP)
                Catch ex As Exception
                    ex.ToString()
                End Try
                gP.Dispose()


            Case Else
                ' means no mark will be seen

        End Select
        ' Pen and brush are made on every call and released here, whatever MarkType was given.
        fPen.Dispose()
        bColour.Dispose()

    End Sub

    ''' <summary>
    ''' One angular sector of the chart, in pixels and in chart values. Bands crossed along a ray
    ''' from (Xcp, Ycp) take the values ValMin, ValMin + ValStep and so on, and the center itself is
    ''' ValCenter. The SCLX and SCLY scales are valid only after SetScale, and scanning also needs
    ''' both LimitLines to be filled.
    ''' </summary>
    Public Class PixelValuePick
        Public Xmax As Double ' val of x in axis that maps to XmaxP
        Public Ymax As Double
        Public XmaxP As Integer ' pixels. of x end on best fit line (for XvalueIsInX)
        Public YmaxP As Integer

        Public Xcp As Integer ' pixels
        Public Ycp As Integer

        Public SCLX As Double 'xpixels/xval
        Public SCLY As Double 'ypixels/yval


        Public ValMax As Double ' end value in direction of XmaxP from cp or  max vlue in Ymax direction from CP
        Public ValMin As Double
        Public ValCenter As Double
        Public ValStep As Double
        ''' <summary>
        ''' When False, the two input values are swapped before scaling, so the second input runs
        ''' along pixel X (see ScanImage and DetermineValsFromPixels).
        ''' </summary>
        Public XvalIsInX As Boolean
        ''' <summary>
        ''' Index 0 is the lower angle bound and index 1 the upper one in ScanImage; ReadXMLnode can
        ''' resize this array or set it to Nothing.
        ''' </summary>
        Public LimitLines(1) As LimitLine

        ''' <summary>
        ''' Key that ReturnValueFromSectorVal matches, after rounding to 4 decimals, or interpolates
        ''' between.
        ''' </summary>
        Public ValSector As Double
        ''' <summary>
        ''' Changes how ScanImage clamps the angle and turns on merging of nearby crossings into one
        ''' line.
        ''' </summary>
        Public Is2D As Boolean ' 3d not implemented

        Sub New()
            ' limit lines will always be two
        End Sub
        ''' <summary>
        ''' Uses no instance state, so any instance can load the whole array; V is cleared first so
        ''' its size comes only from the file.
        ''' </summary>
        Public Sub ReadXML(fname As String, ByRef V() As PixelValuePick)
            Dim ANode As XmlNodeList
            ANode = ReturnXmlNodeList(fname, "/PixelValuePickerRange")
            V = Nothing
            ReadFromXML(ANode, V)

        End Sub
        ''' <summary>
        ''' XmlResolver is set to Nothing so that loading does not fetch external DTDs or entities;
        ''' Load throws on a missing or malformed file, and that is not caught here.
        ''' </summary>
        Public Function ReturnXmlNodeList(Xdoc As String, Path As String) As XmlNodeList
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(Xdoc)
            Return xmlDoc.SelectNodes(Path)
        End Function
        ''' <summary>
        ''' Needs at least one matched node and reads only the first. Each child becomes one new
        ''' PixelValuePick, in document order. A child that is not an element, such as a comment,
        ''' still gets a slot, but ReadXMLnode leaves that slot at its default values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef w As XmlNodeList, ByRef V() As PixelValuePick) 'reads a xmlNodeList of sector
            Dim x As XmlNode
            x = w.Item(0)
            Dim ns As XmlNodeList
            ns = x.ChildNodes
            Dim i As Integer
            Dim Cn As Integer = -1
            For i = 0 To x.ChildNodes.Count - 1
                Cn += 1
                ReDim Preserve V(Cn)
                V(Cn) = New PixelValuePick
                V(Cn).ReadXMLnode(x.ChildNodes.Item(i))
            Next i

        End Sub

        ''' <summary>
        ''' The old file is deleted first, and any failure is ignored, for example when it does not
        ''' exist. The method then writes a root with id "all" and one Sector per array entry, using
        ''' the entry's index as its id, in the layout that ReadXML expects.
        ''' </summary>
        Public Sub WriteXML(ByRef fname As String, ByRef V() As PixelValuePick)
            Dim myXmlTextWriter As XmlTextWriter
            Try
                My.Computer.FileSystem.DeleteFile(fname)
            Catch ex As Exception

            End Try

            myXmlTextWriter = New XmlTextWriter(fname, Encoding.UTF8)
            myXmlTextWriter.WriteStartDocument(True)
            myXmlTextWriter.WriteStartElement("PixelValuePickerRange")
            myXmlTextWriter.WriteAttributeString("id", "all")
            For k As Integer = 0 To V.GetUpperBound(0)
                V(k).WriteToXML(myXmlTextWriter, k.ToString())
            Next
            myXmlTextWriter.WriteEndElement()
            myXmlTextWriter.WriteEndDocument()
            myXmlTextWriter.Close()
        End Sub
        ''' <summary>
        ''' Because of On Error Resume Next, a failing write is skipped and the rest of the sector
        ''' is still written. CStr uses the current culture, and ReadXMLnode's CDbl does too, so a
        ''' file reads back correctly only under the same number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef iD As String)
            On Error Resume Next
            x.WriteStartElement("Sector")
            x.WriteAttributeString("id", iD)

            x.WriteElementString("Xmax", CStr(Xmax))
            x.WriteElementString("Ymax", CStr(Ymax))
            x.WriteElementString("XmaxP", CStr(XmaxP))
            x.WriteElementString("YmaxP", CStr(YmaxP))
            x.WriteElementString("Xcp", CStr(Xcp))
            x.WriteElementString("Ycp", CStr(Ycp))
            x.WriteElementString("SCLX", CStr(SCLX))
            x.WriteElementString("SCLY", CStr(SCLY))
            x.WriteElementString("ValMax", CStr(ValMax))
            x.WriteElementString("ValMin", CStr(ValMin))
            x.WriteElementString("ValCenter", CStr(ValCenter))
            x.WriteElementString("ValStep", CStr(ValStep))
            x.WriteElementString("XvalIsInX", CStr(XvalIsInX))
            x.WriteElementString("ValSector", CStr(ValSector))
            x.WriteElementString("Is2D", CStr(Is2D))
            ' -1 marks "no limit lines". LimitLinesNo must come before the LimitLine elements
            ' because the reader allocates the array when it meets that count.
            Dim LLNum As Integer = -1
            If LimitLines IsNot Nothing Then
                LLNum = LimitLines.GetUpperBound(0)
            End If
            x.WriteElementString("LimitLinesNo", CStr(LLNum))
            If LLNum >= 0 Then
                For i As Integer = 0 To LimitLines.GetUpperBound(0)
                    LimitLines(i).WriteToXml(x, i.ToString)
                Next i
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children are matched by local name in any order, except that LimitLine elements must
        ''' follow LimitLinesNo. Unknown elements are ignored. A field that is missing from the file
        ''' keeps its current value, apart from Is2D and LimitLines, which are reset here.
        ''' </summary>
        Public Sub ReadXMLnode(ByRef x As XmlNode)
            ' the root node passed is called Sector
            If x.HasChildNodes Then
                LimitLines = Nothing
                Dim i As Integer
                Dim ni As Integer = -1
                Dim NoLL As Integer
                Is2D = False
                For i = 0 To x.ChildNodes.Count - 1
                    Select Case x.ChildNodes.Item(i).LocalName
                        Case "Xmax"
                            Xmax = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "Ymax"
                            Ymax = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "XmaxP"
                            XmaxP = CInt(x.ChildNodes.Item(i).InnerText)
                        Case "YmaxP"
                            YmaxP = CInt(x.ChildNodes.Item(i).InnerText)
                        Case "Xcp"
                            Xcp = CInt(x.ChildNodes.Item(i).InnerText)
                        Case "Ycp"
                            Ycp = CInt(x.ChildNodes.Item(i).InnerText)
                        Case "SCLX"
                            SCLX = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "SCLY"
                            SCLY = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "ValMax"
                            ValMax = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "ValMin"
                            ValMin = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "ValCenter"
                            ValCenter = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "ValStep"
                            ValStep = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "XvalIsInX"
                            XvalIsInX = CBool(x.ChildNodes.Item(i).InnerText)
                        Case "ValSector"
                            ValSector = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "Is2D"
                            Is2D = CBool(x.ChildNodes.Item(i).InnerText)
                        Case "LimitLinesNo"
                            NoLL = CInt(x.ChildNodes.Item(i).InnerText)
                            ' A count of -1 leaves LimitLines as Nothing; ScanImage and
                            ' SetDefaultLimitLines both need the array to exist, so it must be
                            ' allocated again before either is used.
                            If NoLL >= 0 Then
                                ReDim LimitLines(NoLL)
                            Else
                                LimitLines = Nothing
                            End If
                        Case "LimitLine"
                            ' ni counts LimitLine elements in order, so the n-th one fills index
                            ' n-1; the file may hold at most LimitLinesNo + 1 of them.
                            ni += 1
                            LimitLines(ni) = New LimitLine
                            LimitLines(ni).ReadXMLNode(x.ChildNodes.Item(i))


                    End Select
                Next i
            End If


        End Sub
        ''' <summary>
        ''' Pixels per value is the pixel offset from the center to the corner divided by the value
        ''' extent. For default sector 0 this gives (693 - 374) / 0.5 = 638 and (136 - 387) / 0.5 =
        ''' -502; the sign is negative because screen y grows downward. Run this again whenever the
        ''' center, the corner or the extents change. A zero extent gives an infinite or NaN scale
        ''' rather than an error.
        ''' </summary>
        Public Sub SetScale()
            On Error Resume Next
            SCLX = (XmaxP - Xcp) / Xmax
            SCLY = (YmaxP - Ycp) / Ymax

        End Sub
        ''' <summary>
        ''' The Image must really be a Bitmap, or the cast fails. The requested value pair becomes a
        ''' pixel offset, its angle is clamped inside the limit lines, and the method steps outward
        ''' one pixel at a time. The first pixel of each colored band is recorded in YP and CP, and
        ''' DetermineValsFromPixels turns them into ValComp. It returns True when at least one band
        ''' is found, or when the point lies at the center.
        ''' </summary>
        Public Function ScanImage(ByRef I As Image, ByRef MyValX As Double, ByRef MyValY As Double, ByRef ValL As Double, ByRef ValR As Double,
                                  ByRef YP() As Point, ByRef CP() As Color, ByRef ValComp As Double) As Boolean
            ScanImage = False
            Dim B As Bitmap
            B = CType(I, Bitmap)

            Dim X1 As Double
            Dim Y1 As Double
            ' Example: inputs (0.2, 0.1) with XvalIsInX False and SCLX 638 give X1 = 0.1 * 638 =
            ' 63.8.
            If XvalIsInX Then
                X1 = MyValX * SCLX
                Y1 = MyValY * SCLY
            Else
                X1 = MyValY * SCLX
                Y1 = MyValX * SCLY
            End If
            'simple interpolation check
            Dim Cget As Color
            Dim span As Double
            Dim DIsq As Integer
            Dim k As Integer
            Dim XTest As Double
            Dim YTest As Double
            Dim nn As Integer
            Dim Ctest As Color
            Dim Cp1 As Integer = 230
            Dim NewPtOk As Boolean
            Dim X2con As Double = (0)
            Dim Y2con As Double = (0)
            Dim thetaX As Double = FindAnglefromX(X1, Y1, X2con, Y2con)
            Dim R As Double
            ' The angle is kept inside [LimitLines(0).theta + ThetaDIF, LimitLines(1).theta -
            ' ThetaDIF], so the ray stays a small margin away from both bounds.
            If Not Is2D Then 'enfore limits
                ' With an upper bound of exactly 2π, an angle between 0 and 0.1 is treated as 2π.
                ' For example, 0.05 becomes 2π and is then clamped to 2π - 0.025, so it lands on
                ' the upper side rather than the lower.
                If LimitLines(1).theta = 2 * PI Then
                    ' need to avoid issue with atan2 returing 0 instead of pi with xo= xcp, y0<ycp andY0>Ycp
                    If thetaX >= 0 And thetaX <= 0.1 Then
                        thetaX = 2 * PI
                    End If
                End If
                thetaX = Max(LimitLines(0).theta + LimitLines(0).ThetaDIF, thetaX)
                thetaX = Min(LimitLines(1).theta - LimitLines(1).ThetaDIF, thetaX)
            Else
                ' In 2D mode only one bound applies: a non-negative Y1 is clamped against the
                ' upper bound, and a negative Y1 against the lower one.
                If Y1 >= 0 Then
                    thetaX = Min(LimitLines(1).theta - LimitLines(1).ThetaDIF, thetaX)

                Else
                    thetaX = Max(LimitLines(0).theta + LimitLines(0).ThetaDIF, thetaX)
                End If
            End If
            ' Only the direction changes and the radius is kept; for example, (3, 4) clamped to
            ' angle 0 becomes (5, 0).
            R = Sqrt(X1 ^ 2 + Y1 ^ 2)
            X1 = R * Cos(thetaX)
            Y1 = R * Sin(thetaX)

            Dim CX123 As Integer = CInt(Xcp + X1)
            Dim CY123 As Integer = CInt(Ycp + Y1)
            ' Integer length of the ray in pixels; it is 0 when the offset is under half a pixel.
            DIsq = CInt(Sqrt(X1 ^ 2 + Y1 ^ 2))
            Dim colcount As Integer = -1
            Dim PtOk As Integer
            ' At the center the result is ValCenter, and since colcount stays -1, YP and CP are
            ' still set to Nothing below while the function returns True.
            If DIsq = 0 Then ' return center
                ValComp = ValCenter
                ScanImage = True
            Else
                NewPtOk = True
                ' Each step moves one pixel along the unit direction (X1/DIsq, Y1/DIsq). The extra
                ' 30 steps go past the target so that a band beyond it is also recorded, which
                ' interpolation needs to bound the point.
                For k = 1 To DIsq + 30 ' to get past zone
                    XTest = Xcp + k * X1 / DIsq
                    YTest = Ycp + k * Y1 / DIsq
                    ' GetPixel throws if a coordinate leaves the bitmap, so the sector rectangle
                    ' checked at CheckBounds must lie inside the image.
                    Cget = B.GetPixel(CInt(XTest), CInt(YTest))
                    ' Opaque pixels with every channel at 230 or more become Color.White. This is
                    ' needed because Color equality also compares known-color identity, so a pixel
                    ' read from the bitmap never equals Color.White, even when it is pure white.
                    If Cget.A >= 253 And Cget.R >= Cp1 And Cget.G >= Cp1 And Cget.B >= Cp1 Then Cget = Color.White
                    ' Four filters skip a pixel: exact gray at or below 229; near-gray, within 3
                    ' of its own average, below 90; opaque with all channels at or below 25; or
                    ' opaque with R and G at or below 48 and B at or below 30. Skipped pixels
                    ' neither record a band nor re-arm NewPtOk.
                    If Not ColorIsBlackRange(Cget, 229) Then ' by experience
                        If Not ColorIsBlackRangeAlmost(Cget, 90) Then ' by experience
                            If Not (Cget.A >= 253 And Cget.R <= (255 - Cp1) And Cget.G <= (255 - Cp1) And Cget.B <= (255 - Cp1)) Then
                                If Not (Cget.A >= 253 And Cget.R <= 48 And Cget.G <= 48 And Cget.B <= 30) Then ' color band like nafta line
                                    ' NewPtOk lets a band be recorded only on its first pixel; it
                                    ' is set again only by a white pixel, so a band several pixels
                                    ' wide is recorded once.
                                    If Cget <> Color.White And NewPtOk Then ' ***** handle double line code here
                                        ' In 2D mode a candidate counts as the same line as the
                                        ' last recorded one when it is within 3 px of it, or
                                        ' within 8 px with a red channel within ±1 of that band's
                                        ' color. Then only nn and PtOk, the last X and Y, move,
                                        ' and no new entry is added.
                                        If Is2D Then
                                            If colcount >= 0 Then
                                                span = Sqrt((XTest - nn) ^ 2 + (YTest - PtOk) ^ 2)
                                                If span <= 8 Then
                                                    Ctest = B.GetPixel(CInt(XTest), CInt(YTest))
                                                    If span <= 3 Then
                                                        nn = CInt(XTest)
                                                        PtOk = CInt(YTest)
                                                        GoTo CheckBounds
                                                    Else
                                                        If Ctest.R <= CP(colcount).R + 1 And Ctest.R >= CP(colcount).R - 1 Then
                                                            nn = CInt(XTest)
                                                            PtOk = CInt(YTest)
                                                            GoTo CheckBounds
                                                        End If
                                                    End If


                                                End If

                                            End If
                                        End If
                                        ' New band: its rounded position and its original pixel
                                        ' color, not the whitened one, are appended, then the
                                        ' detector is disarmed until white is seen.
                                        colcount += 1

                                        ReDim Preserve YP(colcount)
                                        ReDim Preserve CP(colcount)
                                        YP(colcount).X = CInt(XTest)
                                        YP(colcount).Y = CInt(YTest)
                                        CP(colcount) = B.GetPixel(CInt(XTest), CInt(YTest))
                                        nn = CInt(XTest)
                                        PtOk = CInt(YTest)
                                        NewPtOk = False

                                    Else
                                        If NewPtOk = False And Cget = Color.White Then
                                            NewPtOk = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
CheckBounds:
                    ' The loop stops once the test point leaves the rectangle around the center
                    ' with half-widths |XmaxP - Xcp| and |YmaxP - Ycp|. For default sector 0 that
                    ' is x inside (55, 693) and y inside (136, 638).
                    If XTest >= Xcp + Abs(XmaxP - Xcp) Or XTest <= Xcp - Abs(XmaxP - Xcp) Or YTest <= Ycp - Abs(YmaxP - Ycp) Or YTest >= Ycp + Abs(YmaxP - Ycp) Then
                        Exit For
                    End If
                Next
            End If
            ' When no band is found, both arrays are cleared and the result stays False, except in
            ' the center case.
            If colcount < 0 Then
                YP = Nothing
                CP = Nothing
            Else
                ' now map 
                DetermineValsFromPixels(MyValX, MyValY, ValL, ValR, YP, ValComp)
                ScanImage = True
            End If

        End Function
        ''' <summary>
        ''' Overload for callers that do not need the crossings; the four local arrays map in order
        ''' to YP1, YP2, CP1 and CP2 and are thrown away afterwards.
        ''' </summary>
        Public Function ReturnValueFromSectorVal(ByRef Img As Image, ByRef VALsec As Double, ByRef MyValX As Double, ByRef MyValY As Double,
                                                 ByRef V() As PixelValuePick, ByRef tempECHO As String, ByRef ValComp As Double) As Boolean

            Dim oo As Point()
            Dim POS As Color()
            Dim A As Point()
            Dim B As Color()
            ReturnValueFromSectorVal = ReturnValueFromSectorVal(Img, VALsec, MyValX, MyValY, V, tempECHO, ValComp, oo,
                                                                A, POS, B)
        End Function

        ''' <summary>
        ''' A VALsec outside the range of all ValSector values is refused, with a message in
        ''' tempECHO. An exact match scans that one sector. Otherwise two neighboring sectors are
        ''' scanned and both the value and ValMax are interpolated linearly. The result is refused
        ''' at the end if it is above the sector maximum.
        ''' </summary>
        Public Function ReturnValueFromSectorVal(ByRef Img As Image, ByRef VALsec As Double, ByRef MyValX As Double, ByRef MyValY As Double,
                                                 ByRef V() As PixelValuePick, ByRef tempECHO As String, ByRef ValComp As Double,
                                                 ByRef YP1() As Point, ByRef YP2() As Point, ByRef CP1() As Color, ByRef CP2() As Color) As Boolean
            ' returnd true if value is within boundaries
            Dim ValCompSector As Double
            Dim ValLEFT As Double
            Dim ValRight As Double
            Dim ValL As Double
            Dim ValR As Double
            Dim ValMAXSector As Double
            ' This is the upper bound, not the count; V must contain at least one element.
            Dim sectorNumber As Integer = V.GetUpperBound(0)
            Dim VALMAXinsectors As Double = V(0).ValSector
            Dim VALMinSectors As Double = V(0).ValSector
            For i As Integer = 1 To sectorNumber
                VALMAXinsectors = Max(VALMAXinsectors, V(i).ValSector)
                VALMinSectors = Min(VALMinSectors, V(i).ValSector)
            Next i
            If VALsec > VALMAXinsectors Then
                tempECHO = "Sector value exceeds maximum of " & VALMAXinsectors
            ElseIf VALsec < VALMinSectors Then
                tempECHO = "Sector value exceeds minimum of " & VALMinSectors
            Else
                'simple interpolation check
                'check for slf sector
                Dim Res As Boolean
                For i As Integer = 0 To sectorNumber
                    ' Rounding lets computed keys match; for example, -3 * 0.1 is
                    ' -0.30000000000000004 as a Double but rounds to -0.3.
                    If Round(V(i).ValSector, 4) = Round(VALsec, 4) Then
                        ' ValComp changes only when the scan succeeds, so a failed scan leaves the
                        ' caller's value as it was.
                        Res = V(i).ScanImage(Img, MyValX, MyValY, ValLEFT, ValRight, YP1, CP1, ValCompSector)
                        If Res Then
                            ValComp = ValCompSector
                        End If
                        ReturnValueFromSectorVal = Res
                        ValMAXSector = V(i).ValMax
                        GoTo CheckMax
                    End If
                Next i

                ' if here then SLF sector value is not on one of existing sector - make an interpolation
                'find bounding sectors
                ' the sector bound variables now receive the left and right scanned values
                For i As Integer = 0 To (sectorNumber - 1)
                    ' Neighbors must be in descending ValSector order, as in the default array 0,
                    ' -0.1 … -0.6. For example, VALsec -0.15 lies between sectors 1 and 2.
                    If (VALsec < V(i).ValSector) And (VALsec > V(i + 1).ValSector) Then
                        ' bound by i and i+1
                        Res = V(i).ScanImage(Img, MyValX, MyValY, ValLEFT, ValRight, YP1, CP1, VALMAXinsectors)
                        Dim ResRight As Boolean = V(i + 1).ScanImage(Img, MyValX, MyValY, ValL, ValR, YP2, CP2, VALMinSectors)
                        'scan left right sectors
                        If Res And ResRight Then
                            ' interpolate
                            ValCompSector = VALMAXinsectors + (VALsec - V(i).ValSector) * (VALMinSectors - VALMAXinsectors) / (V(i + 1).ValSector - V(i).ValSector)
                            ValComp = ValCompSector
                            ValMAXSector = V(i).ValMax + (VALsec - V(i).ValSector) * (V(i + 1).ValMax - V(i).ValMax) / (V(i + 1).ValSector - V(i).ValSector)
                            ReturnValueFromSectorVal = True
                            GoTo CheckMax
                        Else
                            ' If either scan fails the function stops here with False and no
                            ' message; no other pair is tried.
                            Exit Function
                        End If
                    End If
                Next i
                ' here if bound by last and first
                If (VALsec < V(sectorNumber).ValSector) And (VALsec > V(0).ValSector) Then
                    Res = V(sectorNumber).ScanImage(Img, MyValX, MyValY, ValLEFT, ValRight, YP1, CP1, VALMAXinsectors)
                    Dim ResRight As Boolean = V(0).ScanImage(Img, MyValX, MyValY, ValL, ValR, YP2, CP2, VALMinSectors)
                    'scan left right sectors
                    If Res And ResRight Then
                        ' interpolate
                        ValCompSector = VALMAXinsectors + (VALsec - V(sectorNumber).ValSector) * (VALMinSectors - VALMAXinsectors) / (V(0).ValSector - V(sectorNumber).ValSector)
                        ValComp = ValCompSector
                        ValMAXSector = V(sectorNumber).ValMax + (VALsec - V(sectorNumber).ValSector) * (V(0).ValMax - V(sectorNumber).ValMax) / (V(0).ValSector - V(sectorNumber).ValSector)
                        ReturnValueFromSectorVal = True
                    End If
                End If

            End If

' ValMAXSector is the matched sector's ValMax or its interpolated value; the message quotes ValMax
' of the instance this method is called on.
CheckMax:
            If ValComp > ValMAXSector And ReturnValueFromSectorVal Then
                tempECHO = "Value exceeds maximum in chart " & ValMax
                ReturnValueFromSectorVal = False
            End If
        End Function

        ''' <summary>
        ''' Band i has value ValMin + i * ValStep at its distance from the center. DIsq is found
        ''' from the unclamped offset, which has the same radius that ScanImage kept after clamping.
        ''' ValL and ValR return the two bounding band values.
        ''' </summary>
        Public Function DetermineValsFromPixels(ByRef MyValX As Double, ByRef MyValY As Double, ByRef ValL As Double,
                                                ByRef ValR As Double, ByRef YP() As Point, ByRef ValComp As Double) As Boolean
            DetermineValsFromPixels = False
            If YP Is Nothing Then Exit Function

            ' set Interval Possition

            Dim X1 As Double
            Dim Y1 As Double
            If XvalIsInX Then
                X1 = MyValX * SCLX
                Y1 = MyValY * SCLY
            Else
                X1 = MyValY * SCLX
                Y1 = MyValX * SCLY
            End If

            Dim CX123 As Double = Xcp
            Dim CY123 As Double = Ycp
            Dim DIsq As Double = Sqrt(X1 ^ 2 + Y1 ^ 2)
            Dim i As Integer
            Dim lastpix As Integer = YP.GetUpperBound(0)
            ' With only one crossing nothing can be interpolated, so ValComp is set to 0 and the
            ' function returns True.
            If lastpix = 0 Then
                DetermineValsFromPixels = True
                ValComp = 0
                Exit Function
            End If
            Dim DEFR As Double = DistanceToPoint(YP(0))
            Dim DEFR1 As Double = DistanceToPoint(YP(lastpix))
            ' Inside the first band the value scales linearly from ValCenter. Example: first band at 40
            ' px, distance 20, ValMin 0.1 and ValCenter 0 give 20 * 0.1 / 40 = 0.05.
            If DIsq <= DEFR Then ' prior to min value
                ValComp = ValCenter + DIsq * (ValMin - ValCenter) / DEFR
                ' Inside the first band the bounds are always 0 and ValStep, whatever ValMin is.
                ValL = 0
                ValR = ValStep
                DetermineValsFromPixels = True
                Exit Function
            End If
            Dim Dad As Double
            Dim DbD As Double
            Dim Val As Double
            If DIsq > DEFR1 Then ' beyond last beyond last pixel - so Val more than last val
                i = lastpix - 1
                Dad = DistanceToPoint(YP(i))
                DbD = DistanceToPoint(YP(i + 1))
                ' Past the last band the value is extrapolated using the spacing of the last two
                ' bands. With 5 bands, ValMin 0.1 and ValStep 0.1, the last value is 0.5;
                ' distances 80 and 100 with DIsq 110 give 0.5 + 10 * 0.1 / 20 = 0.55. ValR is -1
                ' to mark "no upper band".
                Dim VALlastpoint As Double = (YP.GetUpperBound(0) * ValStep) + ValMin
                ValComp = VALlastpoint + ((DIsq - DbD) * ValStep / (DbD - Dad))
                ValL = ValMax
                ValR = -1
                DetermineValsFromPixels = True
                Exit Function
            End If
            ' now need to find which to bound algebracly 
            For i = 0 To lastpix - 1
                Dad = DistanceToPoint(YP(i))
                DbD = DistanceToPoint(YP(i + 1))
                Val = ValMin + ValStep * i
                If DIsq >= Dad And DIsq <= DbD Then
                    ValComp = Val + ((DIsq - Dad) * ValStep / (DbD - Dad))
                    ValL = Val
                    ValR = Val + ValStep
                    DetermineValsFromPixels = True
                    Exit Function
                End If
            Next i
        End Function
        ''' <summary>
        ''' Euclidean pixel distance from the sector center (Xcp, Ycp).
        ''' </summary>
        Public Function DistanceToPoint(ByRef P As Point) As Double
            DistanceToPoint = Sqrt((P.X - Xcp) ^ 2 + (P.Y - Ycp) ^ 2)

        End Function
        ''' <summary>
        ''' First drops the leading entries whose color is exact gray (R = G = B), up to the first
        ''' colored one. Then it drops any remaining point that lies on a grid line and is gray at
        ''' or below 45. CP and Pint must have the same length, and each removal is applied to both
        ''' at the same index so they stay paired.
        ''' </summary>
        Public Sub RemoveAxisPoints(ByRef CP() As Color, ByRef Pint() As Point) ' removes from the list of inreserction points pixels on the axis
            Dim i As Integer
            Dim cmax As Integer = CP.GetUpperBound(0)
            ' clast stays 0 when the first entry is colored or when every entry is gray, and in
            ' both cases nothing is removed. Grays at 0 and 1 with a color at 2 give clast 2, and
            ' indices 1 and then 0 are removed.
            Dim clast As Integer
            For i = 0 To cmax
                If Not (CP(i).R = CP(i).G And CP(i).R = CP(i).B) Then
                    clast = i
                    Exit For
                End If
            Next i
            If clast > 0 Then
                For i = clast - 1 To 0 Step -1
                    Array_RemoveItem(CP, i)
                    Array_RemoveItem(Pint, i)
                Next
            End If
            ' Both arrays may be empty after the first pass, so the method stops here.
            If Pint Is Nothing Then Exit Sub
            cmax = Pint.GetUpperBound(0)
            Dim Ps(cmax) As Boolean
            For i = 0 To cmax
                Ps(i) = PointFallsInAxis(Pint(i))
            Next
            ' Ps is filled before any removal and the loop runs from the top down, so removing an
            ' entry shifts only indices that were already visited.
            For i = cmax To 0 Step -1
                If Ps(i) Then
                    If ColorIsBlackRange(CP(i), 45) Then
                        Array_RemoveItem(Pint, i)
                        Array_RemoveItem(CP, i)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Grid spacing is one fifth of the value extent in pixels, and a point is on a grid line
        ''' when its offset in grid units rounds to a whole number at one decimal. Example: STX =
        ''' 0.5 * 638 / 5 = 63.8; an offset of 128 gives 2.006, which counts, and 100 gives 1.567,
        ''' which does not. DY holds the x offset and DX the y offset.
        ''' </summary>
        Public Function PointFallsInAxis(ByRef P As Point) As Boolean
            PointFallsInAxis = False
            On Error GoTo L0
            Dim DY As Double = P.X - Xcp
            Dim DX As Double = P.Y - Ycp
            Dim STY As Double = (Ymax * SCLY) / 5
            Dim STX As Double = (Xmax * SCLX) / 5
            Dim Testx As Double = DY / STX
            Dim Testy As Double = DX / STY
            If Round(Testx, 1) = Int(Round(Testx, 0)) Or Round(Testy, 1) = Int(Round(Testy, 0)) Then
                PointFallsInAxis = True
            End If
L0:
        End Function
        ''' <summary>
        ''' True for exact gray (R = G = B) no brighter than VALlim; alpha is ignored. (200,200,200)
        ''' with 229 passes, while (200,201,200) fails.
        ''' </summary>
        Public Function ColorIsBlackRange(ByRef MyC As Color, ByRef VALlim As Integer) As Boolean
            If MyC.R = MyC.G And MyC.R = MyC.B And MyC.R <= VALlim Then
                ColorIsBlackRange = True
            Else
                ColorIsBlackRange = False
            End If

        End Function

        ''' <summary>
        ''' Either of two tests gives True: exact gray at or below VALlim, or every channel within
        ''' ±3 of the channel average with that average below VALlim. For example, (80,84,82) has
        ''' average 82 and passes with a limit of 90. The second test can only set True, never reset
        ''' it.
        ''' </summary>
        Public Function ColorIsBlackRangeAlmost(ByRef MyC As Color, ByRef VALlim As Integer) As Boolean
            On Error Resume Next
            Dim Ave As Double
            Dim Dif As Double

            If MyC.R = MyC.G And MyC.R = MyC.B And MyC.R <= VALlim And MyC.B <= (VALlim + 30) Then
                ColorIsBlackRangeAlmost = True
            Else
                ColorIsBlackRangeAlmost = False
            End If
            Dif = 3
            ' The Byte channels are widened first, because Byte plus Byte stays Byte in Visual
            ' Basic and 200 + 200 would overflow.
            Ave = (CInt(MyC.G) + CInt(MyC.R) + CInt(MyC.B)) / 3
            If ValisWithinRange(MyC.G, Ave, Dif) And ValisWithinRange(MyC.B, Ave, Dif) And ValisWithinRange(MyC.R, Ave, Dif) Then
                If Ave < VALlim Then
                    ColorIsBlackRangeAlmost = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Both ends of the range are inclusive.
        ''' </summary>
        Public Function ValisWithinRange(ByVal val1 As Double, ByRef Ave As Double, ByRef DIF As Double) As Boolean
            ValisWithinRange = False
            If val1 >= Ave - DIF And val1 <= Ave + DIF Then
                ValisWithinRange = True
            End If
        End Function

        ''' <summary>
        ''' Both LimitLines are replaced with new lines at the sector center, each with a 0.025 rad
        ''' margin. One bound comes from the sector's corner and the other is theta2: setThetaTo0
        ''' False puts theta2 at index 1 (upper), True puts it at index 0 (lower). LimitLines must
        ''' exist and XmaxP/YmaxP must be set before the call.
        ''' </summary>
        Public Sub SetDefaultLimitLines(setThetaTo0 As Boolean, theta2 As Double)
            ' set theta to 0 if ThetaZero is true = sets theta 0 of limit line
            ' set theta 2 to theta2
            ' create two new limit objects in limit lines
            Dim DelthaTheta As Double = 0.1 / 4
            Dim i As Integer
            For i = 0 To LimitLines.GetUpperBound(0)
                LimitLines(i) = New LimitLine
                LimitLines(i).xo = Xcp
                LimitLines(i).yo = Ycp
                LimitLines(i).ThetaDIF = DelthaTheta
            Next i

            If setThetaTo0 = False Then
                'set limit line 1 as in chart at left after theta 0
                LimitLines(0).theta = FindAngle_From3Points(Xcp, Ycp, Xcp + Abs(XmaxP - Xcp), Ycp, XmaxP, YmaxP)
                LimitLines(1).theta = theta2
            Else
                LimitLines(0).theta = theta2
                LimitLines(1).theta = FindAngle_From3Points(Xcp, Ycp, Xcp + Abs(XmaxP - Xcp), Ycp, XmaxP, YmaxP)
            End If


        End Sub
        ''' <summary>
        ''' Fills the right triangle formed by the center, the corner and the corner's projection
        ''' onto the horizontal through the center (or onto the vertical when XvalIsInX is False).
        ''' For default sector 0 the vertices are (374,387), (693,387) and (693,136).
        ''' </summary>
        Public Sub DrawSector(ByRef MyC As Color, ByRef g As Graphics)

            Dim gP As New GraphicsPath
            If XvalIsInX Then
                gP.AddLine(Xcp, Ycp, XmaxP, Ycp)
                gP.AddLine(XmaxP, Ycp, XmaxP, YmaxP)
                gP.AddLine(XmaxP, YmaxP, Xcp, Ycp)
            Else
                gP.AddLine(Xcp, Ycp, Xcp, YmaxP)
                gP.AddLine(Xcp, YmaxP, XmaxP, YmaxP)
                gP.AddLine(XmaxP, YmaxP, Xcp, Ycp)
            End If
            gP.CloseFigure()
            Dim C As Brush = New SolidBrush(MyC)
            g.FillPath(C, gP)
            C.Dispose()
            gP.Dispose()
        End Sub
    End Class


    ''' <summary>
    ''' Scans column X1 from Y1 to Y2 inclusive and records the first pixel of each non-white run.
    ''' The image must be a Bitmap and the column must lie inside it. It uses the same whitening as
    ''' ScanImage but filters out no grays.
    ''' </summary>
    Public Class ColorAxesDetector
        Public X1, Y1, Y2 As Integer
        Public Cols() As Color
        Public Vals() As Double
        Public ValMax As Double = 1
        Public ValMin As Double = 0
        Public ValStep As Double = 0.1
        Public Sub StartScan(ByRef I As Image)
            Dim B As Bitmap
            Dim kk As Integer
            B = CType(I, Bitmap)
            Dim vv As Integer = -1
            ' The step follows the direction of travel; when Y1 equals Y2 the single pixel is
            ' still read.
            If Y2 > Y1 Then vv = 1
            Dim cc As Color
            Dim colcount As Integer = -1
            Dim Cp1 As Integer = 230
            Dim NewPtOk As Boolean = True
            For kk = Y1 To Y2 Step vv
                cc = B.GetPixel(X1, kk)
                If cc.A >= 253 And cc.R >= Cp1 And cc.G >= Cp1 And cc.B >= Cp1 Then cc = Color.White
                If cc <> Color.White And NewPtOk Then
                    colcount += 1
                    ' Since colcount restarts at -1, ReDim Preserve cuts the arrays from any
                    ' earlier scan, so they hold only this scan's entries.
                    ReDim Preserve Cols(colcount)
                    ReDim Preserve Vals(colcount)
                    Cols(colcount) = B.GetPixel(X1, kk)
                    ' Values follow the order of discovery: with the defaults, the bands read 0,
                    ' 0.1, 0.2 and so on.
                    Vals(colcount) = ValMin + colcount * ValStep
                    NewPtOk = False

                Else
                    If NewPtOk = False And cc = Color.White Then
                        NewPtOk = True
                    End If
                End If
            Next
            ' No band found leaves both arrays as Nothing.
            If colcount < 0 Then
                Cols = Nothing
                Vals = Nothing
            End If

        End Sub
    End Class

    Public Class LimitLine
        Public xo As Double ' origin of limit angle
        Public yo As Double
        Public theta As Double
        Public LimitLeft As Boolean
        Public ThetaDIF As Double
        ''' <summary>
        ''' Rotates P1 about (xo, yo) onto the angle theta ± ThetaDIF at the same distance, using
        ''' minus when LimitL is True. For example, origin (0,0), P1 (3,4), theta 0 and ThetaDIF 0
        ''' give (5,0). The assignment to the Integer fields rounds the result.
        ''' </summary>
        Public Function ReturnLimitPoint(ByRef P1 As Point, ByRef LimitL As Boolean) As Point
            Dim [OF] As Double = Sqrt((P1.X - xo) ^ 2 + (P1.Y - yo) ^ 2)
            Dim P2 As Point
            Dim Sg As Integer = 1
            If LimitL = True Then Sg = -1
            P2.X = xo + Cos(theta + Sg * ThetaDIF) * [OF]
            P2.Y = yo + Sin(theta + Sg * ThetaDIF) * [OF]
            ReturnLimitPoint = P2

        End Function
        ''' <summary>
        ''' Numbers and Booleans are turned into text with the current culture, which ReadXMLNode's
        ''' CDbl and CBool must parse back; the "iD" attribute is not read back.
        ''' </summary>
        Public Sub WriteToXml(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("LimitLine")
            w.WriteAttributeString("iD", ID)
            w.WriteElementString("xo", xo)
            w.WriteElementString("yo", yo)
            w.WriteElementString("theta", theta)
            w.WriteElementString("LimitLeft", LimitLeft)
            w.WriteElementString("ThetaDIF", ThetaDIF)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown children are ignored and missing ones keep their current values.
        ''' </summary>
        Public Sub ReadXMLNode(ByRef x As XmlNode)
            If x.HasChildNodes Then
                Dim i As Integer
                For i = 0 To x.ChildNodes.Count - 1
                    Select Case x.ChildNodes.Item(i).LocalName
                        Case "xo"
                            xo = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "yo"
                            yo = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "theta"
                            theta = CDbl(x.ChildNodes.Item(i).InnerText)
                        Case "LimitLeft"
                            LimitLeft = CBool(x.ChildNodes.Item(i).InnerText)
                        Case "ThetaDIF"
                            ThetaDIF = CDbl(x.ChildNodes.Item(i).InnerText)
                    End Select
                Next i
            End If
        End Sub
        Public Sub New()

        End Sub

    End Class

    Public Sub DeletePoint(ByRef PT() As Point, ByRef j As Integer)
        Dim i As Integer = j
        Dim Upper As Integer = PT.GetUpperBound(0)

    End Sub
    ''' <summary>
    ''' Builds eight sectors sharing center (374,387), value extents 0.5, ValStep 0.1 and ValMax 1.
    ''' Sector 0's corner is set directly, and the others copy its pixel offsets mirrored into the
    ''' four quadrants, two sectors per quadrant. ValSector runs 0, -0.1 … -0.6 for sectors 0 to 6,
    ''' and 0.1 for sector 7.
    ''' </summary>
    Public Sub SetDefaultValuePickers(ByRef V() As PixelValuePick)
        ReDim V(7)
        Dim i As Integer

        For i = 0 To 7
            V(i) = New PixelValuePick
            V(i).Xmax = 0.5
            V(i).Ymax = 0.5
            V(i).Xcp = 374
            V(i).Ycp = 387
            V(i).ValCenter = 0
            V(i).ValMin = 0.1
            V(i).ValStep = 0.1
            V(i).ValMax = 1
            V(i).XvalIsInX = True

            ' Sector 7's key is overwritten to 0.1 after the loop.
            V(i).ValSector = -i * 0.1
        Next i
        V(7).ValSector = 0.1
        i = 0

        V(i).XmaxP = 693
        V(i).YmaxP = 136
        V(i).SetScale()
        ' The corner must already be set, because SetDefaultLimitLines computes one bound from it.
        V(i).SetDefaultLimitLines(False, 2 * PI)
        V(i).XvalIsInX = True
        ' Absolute pixel offsets of sector 0's corner, 319 and 251, which are reused below; for
        ' example, sector 1's corner is (693, 638) and sector 5's is (55, 136).
        Dim DlXp As Integer = Abs(V(i).XmaxP - V(i).Xcp)
        Dim DlXy As Integer = Abs(V(i).YmaxP - V(i).Ycp)


        'Sets s1

        i = 1
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(True, 0)
        V(i).SetScale()
        V(i).XvalIsInX = True

        'Sets s2
        i = 2
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(False, PI / 2)
        V(i).SetScale()
        ' Sectors 2, 3, 6 and 7 set XvalIsInX False, so their scans swap the two input values.
        V(i).XvalIsInX = False
        'Sets s3
        i = 3
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(True, PI / 2)
        V(i).SetScale()
        V(i).XvalIsInX = False
        'sets s4
        i = 4
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(False, PI)
        V(i).SetScale()
        V(i).XvalIsInX = True

        'sets s5
        i = 5
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(True, PI)
        V(i).SetScale()
        V(i).XvalIsInX = True
        'sets s6
        i = 6
        V(i).ValMin = 0
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(False, (3 * PI / 2))
        V(i).SetScale()
        V(i).XvalIsInX = False
        'sets s7
        i = 7
        V(i).ValMin = 0.1
        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(True, (3 * PI / 2))
        V(i).SetScale()
        V(i).XvalIsInX = False

    End Sub

    ''' <summary>
    ''' Copies center, value extents, ValMax, ValStep and ValCenter from sector 0 to every other
    ''' sector, then sets corners, limit lines and scales as SetDefaultValuePickers does. ValMin and
    ''' ValSector are left as they are. V must have upper bound 7 or more with every element
    ''' present, and sector 0's corner must be set.
    ''' </summary>
    Public Sub SetRemainingSectorsFromZeroSector(ByRef V() As PixelValuePick)
        ' Note sector 0 is assumed well defined !
        Dim i As Integer
        For i = 1 To V.GetUpperBound(0)
            V(i).Xcp = V(0).Xcp
            V(i).Ycp = V(0).Ycp
            V(i).Xmax = V(0).Xmax
            V(i).Ymax = V(0).Ymax
            V(i).ValMax = V(0).ValMax
            V(i).ValStep = V(0).ValStep
            V(i).ValCenter = V(0).ValCenter
        Next i
        i = 0
        Dim DlXp As Integer = Abs(V(i).XmaxP - V(i).Xcp)
        Dim DlXy As Integer = Abs(V(i).YmaxP - V(i).Ycp)

        'Sets s1
        i = 1
        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(True, 0)
        ' SetScale must run after the copy above, because the scale uses the copied extents.
        V(i).SetScale()
        V(i).XvalIsInX = True

        'Sets s2
        i = 2
        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(False, PI / 2)
        V(i).SetScale()
        V(i).XvalIsInX = False
        'Sets s3
        i = 3
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(True, PI / 2)
        V(i).SetScale()
        V(i).XvalIsInX = False
        'sets s4
        i = 4
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp + DlXy
        V(i).SetDefaultLimitLines(False, PI)
        V(i).SetScale()
        V(i).XvalIsInX = True

        'sets s5
        i = 5
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(True, PI)
        V(i).SetScale()
        V(i).XvalIsInX = True
        'sets s6
        i = 6
        V(i).XmaxP = V(i).Xcp - DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(False, (3 * PI / 2))
        V(i).SetScale()
        V(i).XvalIsInX = False
        'sets s7
        i = 7

        V(i).XmaxP = V(i).Xcp + DlXp
        V(i).YmaxP = V(i).Ycp - DlXy
        V(i).SetDefaultLimitLines(True, (3 * PI / 2))
        V(i).SetScale()
        V(i).XvalIsInX = False

    End Sub


End Module
