' Extends two partial classes in this module: Floor gains an XML reader, and BuildingColumn holds
' one column's top and bottom coordinates, material, section and per-stage arrays.
' BuildingColumn.WriteToXML writes one element per field, and ReadToXML reads back the element
' names WriteToXML writes directly. Redim_ForStages sizes the per-stage arrays. That sizing must
' happen before the drawing methods index IsActive by stage or Copy walks the arrays. Both drawing
' methods draw the column as a filled rectangle in an X–Z elevation. Copy duplicates the scalar
' fields and the boolean stage arrays into another column.
Imports System.Drawing.Drawing2D
Imports System.Xml
Imports HelixPile.MODgraphs
Imports HelixPile.Mod_Math
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Runtime.ExceptionServices
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraScheduler
Imports System.Drawing.Printing
Imports GMap.NET
Imports System.Data.SqlTypes
Imports netDxf
Imports System.Net.NetworkInformation

Partial Module MOD_Buildings

    Partial Public Class Floor


        ''' <summary>
        ''' Walks the child nodes and dispatches on LocalName, so element order does not matter.
        ''' Unknown names are ignored, and any field without an element keeps its current value.
        ''' Scalars go through CInt/CDbl, which use the current culture and throw on text they
        ''' cannot parse.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As XmlNodeList)
            For Each WNi As XmlNode In wn1
                Select Case WNi.LocalName

                    Case "name"
                        name = WNi.InnerText

                    Case "Level_N"
                        Level_N = CInt(WNi.InnerText)

                    Case "n"
                        n = CInt(WNi.InnerText)

                    Case "Z"
                        Z = CDbl(WNi.InnerText)

                    Case "T"
                        T = CDbl(WNi.InnerText)

                    Case "HasBeam"
                        ' Two-dimensional arrays are read from the element's ChildNodes, while
                        ' one-dimensional arrays are given the element itself. Each element must
                        ' be written in the matching shape.
                        ReadBoolean2ArrayXML(WNi.ChildNodes, HasBeam)

                    Case "HasWall"
                        ReadBoolean2ArrayXML(WNi.ChildNodes, HasWall)

                    Case "BeamIndex"
                        ReadIntegerArrayFromXML(WNi, BeamIndex)

                    Case "WallIndex"
                        ReadIntegerArrayFromXML(WNi, WallIndex)

                    Case "IsSupportedOnWall"
                        ReadBoolean2ArrayXML(WNi.ChildNodes, IsSupportedOnWall)

                    Case "Sup_WallIndex"
                        ReadInteger2ArrayXML(WNi.ChildNodes, Sup_WallIndex)

                    Case "IsSupportedOnCol"
                        ReadBoolean2ArrayXML(WNi.ChildNodes, IsSupportedOnCol)

                    Case "Sup_ColIndexI"
                        ReadIntegerArrayFromXML(WNi, Sup_ColIndexI)

                    Case "Sup_ColIndexJ"
                        ReadIntegerArrayFromXML(WNi, Sup_ColIndexJ)

                    Case "Sup_ColIndexK"
                        ReadIntegerArrayFromXML(WNi, Sup_ColIndexK)

                    Case "IsSupportedOnFooting"
                        ReadBooleanArrayFromXML(WNi, IsSupportedOnFooting)

                    Case "LL"
                        ReadDoubleArrayFromXML(WNi, LL)

                    Case "DL"
                        ReadDoubleArrayFromXML(WNi, DL)

                    Case "W"
                        ReadDoubleArrayFromXML(WNi, W)

                    Case "WLL"
                        ReadDoubleArrayFromXML(WNi, WLL)

                    Case "WDL"
                        ReadDoubleArrayFromXML(WNi, WDL)

                    Case "Type"
                        Type = CInt(WNi.InnerText)

                    Case "IsActive"
                        ReadBooleanArrayFromXML(WNi, IsActive)

                    Case "X"
                        ReadDoubleArrayFromXML(WNi, X)

                    Case "Y"
                        ReadDoubleArrayFromXML(WNi, Y)
                End Select
            Next
        End Sub

    End Class

    Partial Public Class BuildingColumn
        Public Name As String
        ''' <summary>
        ''' The drawing code treats Zt as the upper end and Zb as the lower end, and uses Zt - Zb as
        ''' the drawn height, so Zt is expected to be at least Zb.
        ''' </summary>
        Public Xt As Double
        Public Yt As Double
        Public Zt As Double
        Public Xb As Double
        Public Yb As Double
        Public Zb As Double
        Public MAT As StructuralMaterial
        Public Pt() As Double 'axial force at top (tension positive)
        Public Pb() As Double 'axial force at bottom (tension positive)
        Public SEC As Section
        Public W As Double

        ''' <summary>
        ''' Per-stage arrays are indexed by stage number and get upper bound nST from
        ''' Redim_ForStages, giving nST + 1 entries.
        ''' </summary>
        Public IsActive() As Boolean
        Public MyColor As Color
        Public IsSupportedOnCol() As Boolean
        Public IsSupportingCol() As Boolean
        Public Bot_ColIndexI As Integer
        Public Top_ColIndexI As Integer
        Public Bot_ColIndexK As Integer
        Public Bot_ColIndexJ As Integer
        Public Top_ColIndexJ As Integer
        Public Top_ColIndexK As Integer
        Public IsSupportedOnFooting() As Boolean


        ''' <summary>
        ''' No initialisation is done here, so every array field stays Nothing until
        ''' Redim_ForStages, ReadToXML or Copy assigns it.
        ''' </summary>
        Sub New()
        End Sub

        Sub New(ByRef nST As Integer)
        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME carrying an ID attribute, with one child element per
        ''' field. Numbers are formatted by CStr in the current culture, so the file must be read
        ''' back under a culture with the same decimal separator.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Xt", CStr(Xt))
            wn.WriteElementString("Yt", CStr(Yt))
            wn.WriteElementString("Zt", CStr(Zt))
            wn.WriteElementString("Xb", CStr(Xb))
            wn.WriteElementString("Yb", CStr(Yb))
            wn.WriteElementString("Zb", CStr(Zb))

            WriteStructuralMaterialToXML(MAT, wn, "mat", "mat")

            WriteDoubleArrayToXM(wn, "Pt", Pt, "array")
            WriteDoubleArrayToXM(wn, "Pb", Pb, "array")
            Building.WriteSectionToXML(wn, "SEC", SEC, "sec")

            wn.WriteElementString("W", CStr(W))
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")

            ' The colour is stored as a signed 32-bit ARGB integer; for example, opaque red is
            ' -65536, which Color.FromArgb restores on reading.
            wn.WriteElementString("MyColor", CStr(MyColor.ToArgb))
            WriteBooleanArrayToXM(wn, "IsSupportedOnCol", IsSupportedOnCol, "array")
            WriteBooleanArrayToXM(wn, "IsSupportingCol", IsSupportingCol, "array")

            wn.WriteElementString("Bot_ColIndexI", CStr(Bot_ColIndexI))
            wn.WriteElementString("Top_ColIndexI", CStr(Top_ColIndexI))
            wn.WriteElementString("Bot_ColIndexK", CStr(Bot_ColIndexK))
            wn.WriteElementString("Bot_ColIndexJ", CStr(Bot_ColIndexJ))
            wn.WriteElementString("Top_ColIndexJ", CStr(Top_ColIndexJ))
            wn.WriteElementString("Top_ColIndexK", CStr(Top_ColIndexK))

            WriteBooleanArrayToXM(wn, "IsSupportedOnFooting", IsSupportedOnFooting, "array")
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of an element produced by WriteToXML. The ID attribute is not
        ''' read here, elements with other names are skipped, and fields whose elements are absent
        ''' keep their previous values.
        ''' </summary>
        Public Sub ReadToXML(ByRef wn1 As XmlNodeList)


            For Each WNi As XmlNode In wn1

                Select Case WNi.LocalName

                    Case "Name"
                        Name = WNi.InnerText
                    Case "Xt"
                        Xt = CDbl(WNi.InnerText)
                    Case "Yt"
                        Yt = CDbl(WNi.InnerText)
                    Case "Zt"
                        Zt = CDbl(WNi.InnerText)
                    Case "Xb"
                        Xb = CDbl(WNi.InnerText)
                    Case "Yb"
                        Yb = CDbl(WNi.InnerText)
                    Case "Zb"
                        Zb = CDbl(WNi.InnerText)

                    Case "mat"
                        ReadStructuralMaterialXML(MAT, WNi)

                    Case "Pt"
                        ReadDoubleArrayFromXML(WNi, Pt)
                    Case "Pb"
                        ReadDoubleArrayFromXML(WNi, Pb)
                    Case "SEC"
                        ' The section is read by the Building helper from the same "SEC" element
                        ' that WriteSectionToXML produced.
                        Building.ReadSectionToXML(WNi, SEC)
                    Case "W"
                        W = CDbl(WNi.InnerText)
                    Case "IsActive"
                        ReadBooleanArrayFromXML(WNi, IsActive)
                    Case "MyColor"
                        MyColor = Color.FromArgb(CInt(WNi.InnerText))
                    Case "IsSupportedOnCol"
                        ReadBooleanArrayFromXML(WNi, IsSupportedOnCol)
                    Case "IsSupportingCol"
                        ReadBooleanArrayFromXML(WNi, IsSupportingCol)
                    Case "Bot_ColIndexI"
                        Bot_ColIndexI = CInt(WNi.InnerText)
                    Case "Top_ColIndexI"
                        Top_ColIndexI = CInt(WNi.InnerText)
                    Case "Bot_ColIndexK"
                        Bot_ColIndexK = CInt(WNi.InnerText)
                    Case "Bot_ColIndexJ"
                        Bot_ColIndexJ = CInt(WNi.InnerText)
                    Case "Top_ColIndexJ"
                        Top_ColIndexJ = CInt(WNi.InnerText)
                    Case "Top_ColIndexK"
                        Top_ColIndexK = CInt(WNi.InnerText)
                    Case "IsSupportedOnFooting"
                        ReadBooleanArrayFromXML(WNi, IsSupportedOnFooting)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' ReDim Preserve keeps existing entries and fills new ones with False or 0, and it also
        ''' creates an array when the field is Nothing. Passing nST = 3 gives indices 0 to 3, and a
        ''' smaller nST drops the higher stages.
        ''' </summary>
        Public Sub Redim_ForStages(ByRef nST As Integer)
            ReDim Preserve IsActive(nST)
            ReDim Preserve Pb(nST)
            ReDim Preserve Pt(nST)
            ReDim Preserve IsSupportingCol(nST)
            ReDim Preserve IsSupportedOnFooting(nST)
            ReDim Preserve IsSupportedOnCol(nST)
        End Sub

        ''' <summary>
        ''' MyN selects the stage, and inactive columns are not drawn. With DrawWithinLimits set,
        ''' the column is skipped whenever its top is above Ymax or its bottom is below Ymin, so a
        ''' column only partly inside the range is not drawn at all. The width is SEC.r for circular
        ''' sections and SEC.bx otherwise, centred on Xt.
        ''' </summary>
        Public Sub Draw_Column2D(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef g As Graphics,
                           ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer, ByRef DrawWithinLimits As Boolean)

            If Not IsActive(MyN) Then Exit Sub
            If DrawWithinLimits Then
                If Zt > MyG.Ymax Or Zb < MyG.Ymin Then Exit Sub
            End If
            Dim myPen As Pen = New Pen(Color.Black)
            myPen.Width = 1
            Dim drawFontElement As System.Drawing.Font
            drawFontElement = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim drawBrushElement As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Color.LightGray)
            Dim X1, Y1, BX, BY As Integer
            Dim csbase As Double
            If SEC.IsCircular Then
                csbase = SEC.r
            Else
                csbase = SEC.bx
            End If

            If DrawWithinLimits Then
                If Zt > MyG.Ymax Or Zb < MyG.Ymin Then Exit Sub
            End If

            ' Screen Y grows downward, so the vertical offset is measured down from Ymax. For
            ' example, Xo = 50, Xt = 4, width 0.4, Xmin = 0 and SCLx = 20 give X1 = 50 + 3.8·20 =
            ' 126 and BX = 8.
            X1 = CInt(Xo + (Xt - csbase / 2 - MyG.Xmin) * SCLx)
            Y1 = CInt(Zo + (MyG.Ymax - Zt) * SCLz)
            BX = CInt(csbase * SCLx)
            ' Continuing the example, Zo = 10, Ymax = 12, Zt = 9, Zb = 6 and SCLz = 20 give Y1 =
            ' 70 and BY = 60.
            BY = CInt((Zt - Zb) * SCLz)
            g.FillRectangle(drawBrushElement, X1, Y1, BX, BY)
            g.DrawRectangle(myPen, X1, Y1, BX, BY)
            myPen.Dispose()
            drawFontElement.Dispose()
            drawBrushElement.Dispose()

        End Sub


        ''' <summary>
        ''' Works like Draw_Column2D, except that the top point's plan position goes through
        ''' TransformCoordinatesXref with reference point (xWall, yWall) and angle THETAdeg first.
        ''' Only the resulting X coordinate positions the rectangle; the heights still come from Zt
        ''' and Zb.
        ''' </summary>
        Public Sub Draw_Column2D_RotatedAxis(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef g As Graphics,
                           ByRef SCLx As Double, ByRef SCLz As Double, ByRef Xo As Integer, ByRef Zo As Integer,
                           ByRef DrawWithinLimits As Boolean,
                           ByRef THETAdeg As Double, ByRef xWall As Double, ByRef yWall As Double)

            If Not IsActive(MyN) Then Exit Sub
            If DrawWithinLimits Then
                If Zt > MyG.Ymax Or Zb < MyG.Ymin Then Exit Sub
            End If
            Dim myPen As Pen = New Pen(Color.Black)
            myPen.Width = 1
            Dim drawFontElement As System.Drawing.Font
            drawFontElement = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
            Dim drawBrushElement As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Color.LightGray)
            Dim X1, Y1, BX, BY As Integer
            Dim csbase As Double
            If SEC.IsCircular Then
                csbase = SEC.r
            Else
                csbase = SEC.bx
            End If

            If DrawWithinLimits Then
                If Zt > MyG.Ymax Or Zb < MyG.Ymin Then Exit Sub
            End If

            ' Single-element arrays are used because the transform helper takes coordinate arrays.
            Dim XX(0) As Double
            Dim YY(0) As Double
            XX(0) = Xt
            YY(0) = Yt
            ' The call is skipped at zero angle, so the untransformed Xt is used then.
            If THETAdeg <> 0 Then TransformCoordinatesXref(XX, YY, xWall, yWall, THETAdeg, False)

            X1 = CInt(Xo + (XX(0) - csbase / 2 - MyG.Xmin) * SCLx)
            Y1 = CInt(Zo + (MyG.Ymax - Zt) * SCLz)
            BX = CInt(csbase * SCLx)
            BY = CInt((Zt - Zb) * SCLz)
            g.FillRectangle(drawBrushElement, X1, Y1, BX, BY)
            g.DrawRectangle(myPen, X1, Y1, BX, BY)
            myPen.Dispose()
            drawFontElement.Dispose()
            drawBrushElement.Dispose()

        End Sub

        ''' <summary>
        ''' Fills B2 from this column. S comes from IsActive, so IsActive must be assigned and each
        ''' other stage array copied here must have at least S + 1 entries, or indexing fails.
        ''' </summary>
        Public Sub Copy(ByRef B2 As BuildingColumn)
            Dim S As Integer = IsActive.GetUpperBound(0)

            B2.Bot_ColIndexI = Bot_ColIndexI
            B2.Bot_ColIndexJ = Bot_ColIndexJ
            B2.Bot_ColIndexK = Bot_ColIndexK
            B2.MAT = MAT

            B2.MyColor = Color.AliceBlue
            B2.MyColor = MyColor
            B2.Name = Name
            B2.SEC = SEC
            B2.Top_ColIndexI = Top_ColIndexI
            B2.Top_ColIndexJ = Top_ColIndexJ
            B2.Top_ColIndexK = Top_ColIndexK
            B2.W = W
            B2.Xb = Xb
            B2.Xt = Xt
            B2.Yb = Yb
            B2.Yt = Yt
            B2.Zb = Zb
            B2.Zt = Zt
            ' ReDim without Preserve replaces B2's arrays with new ones of upper bound S. Pb and
            ' Pt are sized here but not filled in the loop, so B2 receives zeros for them.
            ReDim B2.IsActive(S)
            ReDim B2.Pb(S)
            ReDim B2.Pt(S)
            ReDim B2.IsSupportedOnCol(S)
            ReDim B2.IsSupportedOnFooting(S)
            ReDim B2.IsSupportingCol(S)
            For i As Integer = 0 To S
                B2.IsActive(i) = IsActive(i)
                B2.IsSupportedOnCol(i) = IsSupportedOnCol(i)
                B2.IsSupportedOnFooting(i) = IsSupportedOnFooting(i)
                B2.IsSupportingCol(i) = IsSupportingCol(i)
            Next
        End Sub

    End Class


End Module
