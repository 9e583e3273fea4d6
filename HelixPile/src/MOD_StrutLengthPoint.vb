' Represents one bracing point along a strut, with its distance L, a fixity mode, an optional
' vertical spring stiffness, a 3D position and codes for vertical and horizontal placement. A
' point is created either with a fresh tag taken from the shared Project3D counter, or blank so
' that it can be filled from XML or from a delimited text record. It can be written back out in
' either form, and the list routines wrap the per-item XML routines. The two fixity queries decode
' FixityMode, and DrawPlan uses them to choose the plan symbol.
Imports System.Math
Imports System.Xml

Module MOD_StrutLengthPoint
    Public Class StrutLengthPoint
        Public ID As String
        Public TAG As String

        Public L As Double

        ''' <summary>
        ''' Holds one of the four constants below. IsFixedLateral and IsFixedVertical both count
        ''' BRACED_ALL, and any value outside 1 to 3 counts as neither.
        ''' </summary>
        Public FixityMode As Integer

        Public Const FixityMode_Free As Integer = 0
        Public Const FixityMode_BRACED_VERTICAL As Integer = 1
        Public Const FixityMode_BRACED_LATERAL As Integer = 2
        Public Const FixityMode_BRACED_ALL As Integer = 3


        Public UseVerticalSpringStiffness As Boolean
        Public Kvert As Double

        Public POS As New MOD_RC_Slab.Node3D

        Public VERT_POS As Integer
        Public Const VERT_POS_CENTER As Integer = 0
        Public Const VERT_POS_FLANGE_TOP As Integer = 1
        Public Const VERT_POS_FLANGE_TOP_INSIDE As Integer = 2
        Public Const VERT_POS_FLANGE_BOT_FLANGE_INSIDE As Integer = 3
        Public Const VERT_POS_FLANGE_BOT_FLANGE_OUTSIDE As Integer = 4

        Public HOR_POS As Integer
        Public Const HOR_POS_CENTER As Integer = 0
        Public Const HOR_POS_LEFT As Integer = 1
        Public Const HOR_POS_RIGHT As Integer = 2

        ''' <summary>
        ''' With OptionSetTag False, TAG stays Nothing until ReadXML or FromString supplies one; ID
        ''' always starts as a single space.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean)
            ID = " "
            If OptionSetTag = True Then SetTag(Project3D.CounterNextStrutLengthPoint)
        End Sub
        ''' <summary>
        ''' NextTag is ByRef, so passing the shared counter advances it: a counter of 7 gives
        ''' "STRPOINT3_7" and leaves the counter at 8.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            TAG = "STRPOINT3_" & CStr(NextTag)
            NextTag += 1
        End Sub

        ''' <summary>
        ''' Fills the existing s2 field by field, and Copy_Node3DC writes into s2's own POS node.
        ''' With OptCopyTag False, s2 keeps its own ID and TAG.
        ''' </summary>
        Public Sub CopyTo(ByRef s2 As StrutLengthPoint, ByRef OptCopyTag As Boolean)
            If OptCopyTag = True Then
                s2.ID = Me.ID
                s2.TAG = Me.TAG
            End If

            s2.L = L
            s2.FixityMode = FixityMode
            s2.UseVerticalSpringStiffness = UseVerticalSpringStiffness
            s2.Kvert = Kvert
            s2.HOR_POS = HOR_POS
            s2.VERT_POS = VERT_POS

            Copy_Node3DC(POS, s2.POS)


        End Sub
        ''' <summary>
        ''' Each item becomes a "StrutLengthPoint" element whose ID1 is its zero-based list index. A
        ''' Nothing list still produces the empty wrapper element.
        ''' </summary>
        Public Shared Sub WriteToXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID1 As String, ByRef vl As List(Of StrutLengthPoint))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID1", ID1)
            If vl Is Nothing = False Then
                Dim ct As Integer = -1
                For Each element In vl
                    ct += 1
                    element.WriteToXML(wn, "StrutLengthPoint", ct)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears vl first, so vl must already exist. Children with other names are ignored, and
        ''' items are built without a tag, so their TAG comes only from the XML.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef vl As List(Of StrutLengthPoint))
            vl.Clear()
            For Each i As XmlNode In wn
                Select Case i.LocalName
                    Case "StrutLengthPoint"
                        Dim item As New StrutLengthPoint(False)
                        item.ReadXML(i.ChildNodes)
                        vl.Add(item)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' The numeric and Boolean fields are converted to text implicitly here, and ReadXML parses
        ''' them back with CDbl, CInt and CBool.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID1 As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID1", ID1)
            wn.WriteElementString("ID", ID)
            wn.WriteElementString("TAG", TAG)

            wn.WriteElementString("L", L)
            wn.WriteElementString("FixityMode", FixityMode)
            wn.WriteElementString("UseVerticalSpringStiffness", UseVerticalSpringStiffness)
            wn.WriteElementString("Kvert", Kvert)

            WriteNode3DToXML(wn, POS, "POS", "Node3D")

            wn.WriteElementString("VERT_POS", VERT_POS)
            wn.WriteElementString("HOR_POS", HOR_POS)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Child elements may come in any order. A missing element leaves its field unchanged, and
        ''' unparsable text makes the conversion throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)

            For Each i As XmlNode In wn
                Select Case i.LocalName
                    Case "ID"
                        ID = i.InnerText
                    Case "TAG"
                        TAG = i.InnerText

                    Case "L"
                        L = CDbl(i.InnerText)
                    Case "FixityMode"
                        FixityMode = CInt(i.InnerText)
                    Case "UseVerticalSpringStiffness"
                        UseVerticalSpringStiffness = CBool(i.InnerText)
                    Case "Kvert"
                        Kvert = CDbl(i.InnerText)
                    Case "POS"
                        ReadNode3DFromXML(i, POS)
                    Case "VERT_POS"
                        VERT_POS = CInt(i.InnerText)
                    Case "HOR_POS"
                        HOR_POS = CInt(i.InnerText)
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Layout: ID on its own line, then L, FixityMode, UseVerticalSpringStiffness, Kvert, X, Y,
        ''' Z, VERT_POS and HOR_POS joined by DIVS and ended by CRLF. When MyVER is 17.18 or later,
        ''' TAG follows on a third line.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String

            Dim ff As String = ID & vbCrLf
            ff += CStr(L) & DIVS & CStr(FixityMode) & DIVS & CStr(UseVerticalSpringStiffness) & DIVS & CStr(Kvert) & DIVS

            ff += CStr(POS.X) & DIVS & CStr(POS.Y) & DIVS & CStr(POS.Z) & DIVS & CStr(VERT_POS) & DIVS & CStr(HOR_POS) & vbCrLf

            If MyVER >= 17.18 Then
                ff += TAG & vbCrLf
            End If

            Return ff
        End Function
        ''' <summary>
        ''' Reads the ToString layout by advancing n through e, with the last value on each line
        ''' ending at vbCr. Records older than 17.18 carry no tag, so a new tag is drawn from the
        ''' shared counter, which also advances it.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String)

            ID = GetTextToCharNew(e, n, vbCr)

            L = CDbl(GetTextToCharNew(e, n, DIVS))
            FixityMode = CInt(GetTextToCharNew(e, n, DIVS))
            UseVerticalSpringStiffness = CBool(GetTextToCharNew(e, n, DIVS))

            Kvert = CDbl(GetTextToCharNew(e, n, DIVS))

            POS.X = CDbl(GetTextToCharNew(e, n, DIVS))
            POS.Y = CDbl(GetTextToCharNew(e, n, DIVS))
            POS.Z = CDbl(GetTextToCharNew(e, n, DIVS))
            VERT_POS = CInt(GetTextToCharNew(e, n, DIVS))
            HOR_POS = CInt(GetTextToCharNew(e, n, vbCr))

            If MyVER >= 17.18 Then
                TAG = GetTextToCharNew(e, n, vbCr)
            Else
                SetTag(Project3D.CounterNextStrutLengthPoint)
            End If


        End Sub

        Public Function IsFixedLateral() As Boolean
            If FixityMode = FixityMode_BRACED_ALL Or FixityMode = FixityMode_BRACED_LATERAL Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function IsFixedVertical() As Boolean
            If FixityMode = FixityMode_BRACED_ALL Or FixityMode = FixityMode_BRACED_VERTICAL Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' POS is mapped to pixels from MyG.Xmin, and Y is flipped against MyG.Ymax so that larger
        ''' Y is drawn higher. Both results are rounded to Integer.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef SCL As Double, ByRef MyG As GraphSetting, ByRef THETArad As Double, ByRef MyPEN As Pen, ByRef size1 As Integer, ByRef Xo As Integer, ByRef Yo As Integer)

            Dim XPVT As Integer = Xo + (POS.X - MyG.Xmin) * SCL
            Dim YPVT As Integer = Yo + (MyG.Ymax - POS.Y) * SCL
            Dim OO As Integer

            If IsFixedLateral() Then
                ' The brace line is perpendicular to THETArad. For example, THETArad 0 gives TH =
                ' pi/2, so the line runs vertically on screen from YPVT-R to YPVT+R, with R twice
                ' size1.
                Dim TH As Double = THETArad + PI * 0.5
                Dim R As Integer = size1 * 2
                Dim PA, PB As PointF
                PA.X = XPVT - R * Math.Cos(TH) : PA.Y = YPVT - R * Math.Sin(TH)
                PB.X = XPVT + R * Math.Cos(TH) : PB.Y = YPVT + R * Math.Sin(TH)
                g.DrawLine(MyPEN, PA, PB)
            End If

            ' The Integer conversion rounds half to even, so size1 8 gives OO 4 and an 8-pixel
            ' circle, while size1 5 gives OO 2 and a 4-pixel circle.
            OO = size1 / 2
            ' Vertically braced points are filled yellow first, so the outline drawn next sits on
            ' top; every point gets the outline.
            If IsFixedVertical() Then g.FillEllipse(Brushes.Yellow, XPVT - OO, YPVT - OO, 2 * OO, 2 * OO)
            g.DrawEllipse(MyPEN, XPVT - OO, YPVT - OO, 2 * OO, 2 * OO)

        End Sub

    End Class
End Module
