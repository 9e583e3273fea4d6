' Writes one RT_Line to XML and reads it back, and manages the list of piles attached to an
' RT_Wall. The writer emits each field as a child element named after it, and the reader matches
' on those same local names, so the two must change together. Piles is the shared state: AddPile
' grows it, ResetPileXYZ and ResetPileDetailedSection reposition and rebuild its entries, and the
' draw methods render it. The ReturnMaxPileCheck functions read MyResults.PileRES, so results must
' be filled before they are called.
Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MOD_RT_WALL

#Region "Classes"
    Partial Public Class RT_Wall
        ''' <summary>
        ''' Per-pile results read by the three ReturnMaxPileCheck functions; they index PileRES
        ''' directly, so MyResults and its PileRES array must exist first.
        ''' </summary>
        Public MyResults As RT_Wall_Results

        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute, np as text, then every array
        ''' through the MOD_XML helpers with item name "Array"; any field added here needs a
        ''' matching Case in ReadXMLrtLine or it is silently lost on reload.
        ''' </summary>
        Public Shared Sub WriteRTlineToXML(ByRef w As Xml.XmlWriter, ByRef r As MOD_RT_Line.RT_Line,
                                           ByVal ID As String, Optional ByRef GENNAME As String = "RT_line")

            w.WriteStartElement(GENNAME) ' RT_line
            w.WriteAttributeString("ID", ID)
            ' np goes to a string parameter; Option Strict Off lets the conversion happen
            ' implicitly.
            w.WriteElementString("np", r.np)
            MOD_XML.WriteDoubleArrayToXM(w, "xp", r.xp, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "yp", r.yp, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "an", r.an, "Array")
            MOD_XML.WriteIntegerArrayToXML(w, "xDir", r.xDir, "Array")
            MOD_XML.WriteIntegerArrayToXML(w, "yDir", r.yDir, "Array")
            MOD_XML.WriteBooleanArrayToXM(w, "IsAtBot", r.IsAtBot, "Array")
            MOD_XML.WriteBooleanArrayToXM(w, "IsKey", r.IsKey, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "EurI", r.EurI, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "EurJ", r.EurJ, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "ecc", r.ecc, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "ci", r.ci, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "cj", r.cj, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "fri", r.fri, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "frj", r.frj, "Array")
            ' Two-dimensional arrays use the Double2 writer, which is why the reader hands these
            ' nodes' ChildNodes rather than the node itself to ReadDouble2ArrayXML.
            MOD_XML.WriteDouble2ArrayToXML(w, "sy", r.sy, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "sxi", r.sxi, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "sxj", r.sxj, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "st", r.st, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "sve", r.sve, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "svt", r.svt, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "sveb", r.sveb, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "up", r.up, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "uWave", r.uWave, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "uFlow", r.uFlow, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "EQx", r.EQx, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "EQy", r.EQy, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "QLx", r.QLx, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "QLy", r.QLy, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "qx", r.qx, "Array")
            MOD_XML.WriteDouble2ArrayToXML(w, "qy", r.qy, "Array")
            MOD_XML.WriteIntegerArrayToXML(w, "SoilType", r.SoilType, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "gd", r.gd, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "gt", r.gt, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "Kx", r.Kx, "Array")
            MOD_XML.WriteDoubleArrayToXM(w, "v", r.v, "Array")

            w.WriteEndElement() ' End RT_line

        End Sub

        ''' <summary>
        ''' Expects the child nodes of an RT_line element rather than the element, and does not read
        ''' the ID attribute; fields are matched by local name, so element order does not matter,
        ''' unknown names are ignored and any field with no element keeps whatever r already held.
        ''' </summary>
        Public Shared Sub ReadXMLrtLine(ByRef wn As Xml.XmlNodeList, ByRef r As MOD_RT_Line.RT_Line)

            For Each xN As Xml.XmlNode In wn

                Select Case xN.LocalName

                    ' InnerText is converted implicitly under Option Strict Off, so non-numeric
                    ' text throws here.
                    Case "np" : r.np = xN.InnerText
                    Case "xp" : MOD_XML.ReadDoubleArrayFromXML(xN, r.xp)
                    Case "yp" : MOD_XML.ReadDoubleArrayFromXML(xN, r.yp)
                    Case "an" : MOD_XML.ReadDoubleArrayFromXML(xN, r.an)
                    Case "xDir" : MOD_XML.ReadIntegerArrayFromXML(xN, r.xDir)
                    Case "yDir" : MOD_XML.ReadIntegerArrayFromXML(xN, r.yDir)
                    Case "IsAtBot" : MOD_XML.ReadBooleanArrayFromXML(xN, r.IsAtBot)
                    Case "IsKey" : MOD_XML.ReadBooleanArrayFromXML(xN, r.IsKey)
                    Case "EurI" : MOD_XML.ReadDoubleArrayFromXML(xN, r.EurI)
                    Case "EurJ" : MOD_XML.ReadDoubleArrayFromXML(xN, r.EurJ)
                    Case "ecc" : MOD_XML.ReadDoubleArrayFromXML(xN, r.ecc)
                    Case "ci" : MOD_XML.ReadDoubleArrayFromXML(xN, r.ci)
                    Case "cj" : MOD_XML.ReadDoubleArrayFromXML(xN, r.cj)
                    Case "fri" : MOD_XML.ReadDoubleArrayFromXML(xN, r.fri)
                    Case "frj" : MOD_XML.ReadDoubleArrayFromXML(xN, r.frj)
                    Case "sy" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.sy)
                    Case "sxi" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.sxi)
                    Case "sxj" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.sxj)
                    Case "st" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.st)
                    Case "sve" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.sve)
                    Case "svt" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.svt)
                    Case "sveb" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.sveb)

                    Case "up" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.up)
                    Case "uWave" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.uWave)
                    Case "uFlow" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.uFlow)
                    Case "EQx" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.EQx)
                    Case "EQy" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.EQy)
                    Case "QLx" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.QLx)
                    Case "QLy" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.QLy)
                    Case "qx" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.qx)
                    Case "qy" : MOD_XML.ReadDouble2ArrayXML(xN.ChildNodes, r.qy)

                    Case "SoilType" : MOD_XML.ReadIntegerArrayFromXML(xN, r.SoilType)
                    Case "gd" : MOD_XML.ReadDoubleArrayFromXML(xN, r.gd)
                    Case "gt" : MOD_XML.ReadDoubleArrayFromXML(xN, r.gt)
                    Case "Kx" : MOD_XML.ReadDoubleArrayFromXML(xN, r.Kx)
                    Case "v" : MOD_XML.ReadDoubleArrayFromXML(xN, r.v)
                End Select
            Next xN

        End Sub

        ''' <summary>
        ''' Only helical piles get their plate positions regenerated, each from the same
        ''' HelicalAnchors table; other pile types are left as they are.
        ''' </summary>
        Public Sub UpdatePlatePositions(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor)
            For Each fi As MOD_Footings.FootingPile In Piles
                If fi.MyPile.IsHelical() Then fi.MyPile.MyPile.GeneratePlatePositions(False, HelicalAnchors)
            Next
        End Sub

        ''' <summary>
        ''' Names the new pile from the current count, e.g. with 3 piles nn = 2 and the name is
        ''' "P4"; with existing piles it starts from a copy of the last one, otherwise from built-in
        ''' defaults, and its detailed section is rebuilt before it joins the list.
        ''' </summary>
        Public Sub AddPile(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef nST As Integer)

            Dim FP As New MOD_Footings.FootingPile
            Dim nn As Integer = Piles.Count - 1

            FP.MyPile.MyPile.Name = "P" & (nn + 2)
            FP.MyPile.MyPile.Type = 1
            FP.MyPile.MyPile.GeneralType = 0
            FP.MyPile.MyPile.Angle = 90
            If Piles.Count > 0 Then
                ' The name is set again after Copy so the new pile does not end up with the last
                ' pile's name.
                Piles(nn).Copy(FP)
                FP.MyPile.MyPile.Name = "P" & (nn + 2)
            Else
                ' Default length is 30, or 10 when UnitSystem is above 1; that one value sets the
                ' single section's length, its dL and Lfix.
                Dim H As Double = 30
                If P3.GeneralInfo.UnitSystem > 1 Then H = 10
                Dim LS As New Lsection(H, 0)
                LS.dL = H
                FP.MyPile.MyPile.Li.Add(LS)
                FP.MyPile.MyPile.Lfix = H
                ' Stage arrays are sized to nST so the new pile matches the project's stage count,
                ' then every IsActive entry is set to -1.
                FP.MyPile.MyPile.Redim_InputDataNstages(nST, False)
                Mod_Math.ArraySetVal(FP.MyPile.MyPile.IsActive, -1)
            End If

            FP.ResetDetailedSection(P3)
            Piles.Add(FP)

        End Sub
        ''' <summary>
        ''' Rotates each pile's stored local offset by THETA degrees about the origin and adds it to
        ''' (MyX, MyY); all piles get Z = MyZ. The rotation works on copies, so localX/localY stay
        ''' unrotated and repeated calls do not accumulate, e.g. MyX = 10, localX = 2, THETA = 0
        ''' gives X = 12 every time.
        ''' </summary>
        Public Sub ResetPileXYZ(ByRef MyX As Double, ByRef MyY As Double, ByRef MyZ As Double, ByRef p3 As MOD_3D_Project.Project3D_Deep, Optional THETA As Double = 0.0)

            If Piles.Count = 0 Then Exit Sub

            For i As Integer = 0 To Piles.Count - 1
                Dim THETArad As Double = Mod_Math.RAD(THETA)
                Dim MyLocalX As Double = Piles(i).localX
                Dim MyLocalY As Double = Piles(i).localY
                If THETA <> 0 Then Mod_Math.Rotate_Coordinates(MyLocalX, MyLocalY, 0.0, 0.0, THETArad)
                Piles(i).MyPile.MyPile.X = MyX + MyLocalX
                Piles(i).MyPile.MyPile.Y = MyY + MyLocalY
                Piles(i).MyPile.MyPile.Z = MyZ
                ' A failing section rebuild is swallowed so the remaining piles are still placed;
                ' the pile's X, Y and Z are already set when this runs.
                Try
                    Piles(i).ResetDetailedSection(p3)
                Catch ex As Exception

                End Try
            Next

        End Sub

        Public Sub ResetPileDetailedSection(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            For i = 0 To Piles.Count - 1
                Piles(i).ResetDetailedSection(P3)
            Next
        End Sub

        Public Sub DrawSideViewPiles(ByRef g As Graphics, ByRef MyG As GraphSetting,
                                  ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double,
                                  ByRef MyI As ProjectInformation,
                                  ByRef NHsections As List(Of Object),
                                  ByRef HA() As MOD_Helical.Helical_Anchor,
                                  ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font,
                                  ByRef ResultOpt As Integer,
                                  ByRef yMIN As Double, ByRef yMax As Double)

            ' Only piles whose Y lies in the inclusive range yMIN to yMax are drawn; the fixed -1
            ' and False are passed to every DrawSide call.
            For i As Integer = 0 To Piles.Count - 1
                If (Piles(i).MyPile.Y >= yMIN) And (Piles(i).MyPile.Y <= yMax) Then
                    Piles(i).DrawSide(g, MyG, MyN, Xo, Yo, MyI, NHsections, HA, ShowTransparentB, TranLevel, MyFont, ResultOpt, -1, False)
                End If
            Next i

        End Sub


        ''' <summary>
        ''' Starts at 0, so the result is never negative; a zero-length PileRES gives an upper bound
        ''' of -1, skipping the loop and returning 0.
        ''' </summary>
        Public Function ReturnMaxPileCheck() As Double
            Dim MAXCHECK As Double = 0
            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                MAXCHECK = Math.Max(MAXCHECK, MyResults.PileRES(i).StressCheckMax)
            Next i
            Return MAXCHECK
        End Function
        ''' <summary>
        ''' Same scan as ReturnMaxPileCheck, over StressCheckMaxGEO.
        ''' </summary>
        Public Function ReturnMaxPileCheckGEO() As Double
            Dim MAXCHECK As Double = 0
            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                MAXCHECK = Math.Max(MAXCHECK, MyResults.PileRES(i).StressCheckMaxGEO)
            Next i
            Return MAXCHECK
        End Function
        ''' <summary>
        ''' Same scan as ReturnMaxPileCheck, over StressCheckMaxSTR.
        ''' </summary>
        Public Function ReturnMaxPileCheckSTR() As Double
            Dim MAXCHECK As Double = 0
            For i As Integer = 0 To MyResults.PileRES.GetUpperBound(0)
                MAXCHECK = Math.Max(MAXCHECK, MyResults.PileRES(i).StressCheckMaxSTR)
            Next i
            Return MAXCHECK
        End Function

        ''' <summary>
        ''' Draws the base footprint as a rectangle, the infill zone and then every pile with its
        ''' name label, all turned by THETArad about (MyX, MyY).
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyG As GraphSetting,
                      ByRef MyN As Integer, ByRef Xo As Integer, ByRef Yo As Integer,
                      ByRef MyX As Double, ByRef MyY As Double, ByRef THETArad As Double,
                      ByRef MyI As ProjectInformation,
                      ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim x(3) As Double
            Dim y(3) As Double

            ' Footprint spans MyX - Xs to that plus ReturnWallBase(0.0) along x and AbutmentWidth
            ' centred on MyY along y, e.g. MyX = 0, Xs = 2, base 5, width 8 gives x from -2 to 3
            ' and y from -4 to 4.
            x(0) = MyX - Me.Xs
            x(1) = x(0) + ReturnWallBase(0.0)
            x(2) = x(1)
            x(3) = x(0)
            y(0) = MyY - AbutmentWidth / 2
            y(1) = y(0)
            y(2) = MyY + AbutmentWidth / 2
            y(3) = y(2)
            If THETArad <> 0 Then MOD_Math.Rotate_CoordinatesMult(x, y, MyX, MyY, THETArad)
            DrawFillPath(g, x, y, MyG, Xo, Yo, Brushes.LightGray, Pens.Black)

            DrawInfillZonePlan(g, MyG, MyN, Xo, Yo, MyX, MyY, THETArad, MyI, P3.Soils)

            ' With no piles the footprint and infill zone are still drawn.
            If Piles.Count = 0 Then Exit Sub
            Dim nn As Integer = Piles.Count - 1
            ' px/py only place the labels; each pile draws its own shape in Draw, given the same
            ' THETArad.
            Dim px(nn), py(nn) As Double
            Dim DX As Integer, DY As Integer
            For i As Integer = 0 To nn
                px(i) = Piles(i).localX + MyX
                py(i) = Piles(i).localY + MyY
            Next

            If THETArad <> 0 Then MOD_Math.Rotate_CoordinatesMult(px, py, MyX, MyY, THETArad)

            For i As Integer = 0 To nn
                Piles(i).Draw(g, MyG, MyN, Xo, Yo, MyI, THETArad)
            Next i

            For i = 0 To nn
                ' Converts world to screen coordinates, flipping y through Ymax, and shifts the
                ' label 10 pixels left and up; e.g. Yo = 0, Ymax = 20, py = 5, ScaleY = 10 gives
                ' DY = 140. The Double results are rounded into the Integer DX and DY.
                DX = Xo + (px(i) - MyG.Xmin) * MyG.ScaleX - (10)
                DY = Yo + (MyG.Ymax - py(i)) * MyG.ScaleY - 10
                g.DrawString(Piles(i).MyPile.MyPile.Name, ModMain.MyFontMedium, Brushes.Black, DX, DY)
            Next i

        End Sub
    End Class
#End Region

End Module
