' Holds the definition of a tunnel ring as a template with a list of positioned segments, the
' segment shape definitions, and the positioned segment records. TunnelRingTemplate.ReadXML builds
' its SEGS list by handing each "SEGS" element to SegmentalLiningPositioned.ReadXML. ModifyUnits,
' OffsetSegments and GenerateArrangementTable then walk that same list. SegmentalLining and
' SegmentalLiningPositioned each issue tags from a shared counter. Only the SegmentalLining
' counter is saved and restored with its list, so tag numbering continues from the saved value
' after a load.
Imports System.Xml

Partial Module MOD_SegmentalLining

    Partial Public Class TunnelRingTemplate




        ''' <summary>
        ''' Reads the arrangement from XML. This contains the definition of the arrangement
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' SEGS is replaced on every read, so reading twice does not append to earlier
            ' segments. Scalar fields whose element is absent keep whatever value they already
            ' had.
            SEGS = New List(Of SegmentalLiningPositioned)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "Name"
                        NAME = xNode.InnerText
                    Case "TAG"
                        TAG = xNode.InnerText
                    Case "IsTapered"
                        ' IsTapered is the mode switch used by ReturnTotalTaper (0, 1 or 2); CInt
                        ' throws on non-numeric text, aborting the whole read.
                        IsTapered = CInt(xNode.InnerText)
                    Case "Length"
                        Length = CDbl(xNode.InnerText)
                    Case "D"
                        D = CDbl(xNode.InnerText)
                    Case "T"
                        T = CDbl(xNode.InnerText)
                    Case "RADIUS_TYPE"
                        RADIUS_TYPE = CInt(xNode.InnerText)
                    Case "MinOffsetDeg"
                        MinOffsetDeg = CDbl(xNode.InnerText)
                    Case "TaperDirectionFromVertical"
                        TaperDirectionFromVertical = CDbl(xNode.InnerText)
                    Case "MinTurnRadius"
                        MinTurnRadius = CDbl(xNode.InnerText)
                    Case "NoBolts"
                        NoBolts = CInt(xNode.InnerText)
                    Case "SpecifyBolts"
                        SpecifyBolts = CBool(xNode.InnerText)
                    Case "MaxGasketDeformation"
                        MaxGasketDeformation = CDbl(xNode.InnerText)
                    Case "GASKET_TAG"
                        GASKET_TAG = xNode.InnerText
                    Case "BoltAngleDEG"
                        BoltAngleDEG = CDbl(xNode.InnerText)
                    Case "SEGS"
                        ' Each "SEGS" element holds one positioned segment, parsed from its child
                        ' nodes and appended in document order, which is the order used by the
                        ' arrangement table.
                        Dim newitem As New SegmentalLiningPositioned : newitem.ReadXML(xNode.ChildNodes) : SEGS.Add(newitem)
                    Case "MyBolt"
                        ' Unlike SEGS, the whole node is passed rather than its children, and the
                        ' existing MyBolt is filled in place.
                        MyBolt.ReadFromXML(xNode)
                End Select
            Next


            ' In VB a Nothing string also equals "", so a missing or empty Name element both fall
            ' back to the default.
            If NAME = "" Then NAME = "Ring template"


        End Sub

        ''' <summary>
        ''' T is scaled by the D factor while Length and D use the L factor; the template's own
        ''' values are never rounded, DoRound is only forwarded to the segments, and angles are left
        ''' unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)

            'Convert to program units

            T *= U.D
            Length *= U.L

            D *= U.L

            ' Each positioned segment converts only its POS node.
            For Each Seg In SEGS
                Seg.ModifyUnits(U, DoRound)
            Next

        End Sub


        'Utility functions
        ''' <summary>
        ''' Offsets all segments to add the specified angle to the segment centre angle THETA_REF
        ''' </summary>
        ''' <param name="ANG_DEG"></param>
        Public Sub OffsetSegments(ByRef ANG_DEG As Double)

            ' Only one 360 is added or removed per segment, so the result is in range only if the
            ' shift is at most 360 in magnitude. Example: 350 + 20 = 370 becomes 10, and 10 - 30 =
            ' -20 becomes 340. A result of exactly 360 stays 360.
            For Each SEG_POS In SEGS

                SEG_POS.THETA_REF += ANG_DEG

                If SEG_POS.THETA_REF > 360 Then SEG_POS.THETA_REF += -360
                If SEG_POS.THETA_REF < 0 Then SEG_POS.THETA_REF = 360 + SEG_POS.THETA_REF

            Next

        End Sub

        ''' <summary>
        ''' Returns the total vertical taper for the arrngement (can be negative)
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        Public Function ReturnTotalTaper(ByRef MyI As ProjectInformation) As Double

            ' Mode 1 treats TaperOffsetDX as the offset itself. Mode 2 treats it as an angle in
            ' degrees: D=6, ConvLD=1000 and 0.1 deg give 6000 * tan(0.001745) * 2 ≈ 20.94. Any
            ' other mode falls through and returns the Double default 0.
            Select Case IsTapered
                Case 0
                    Return 0
                Case 1
                    Return TaperOffsetDX
                Case 2
                    Return D * MyI.ConvLD * Math.Tan(RAD(TaperOffsetDX)) * 2
            End Select

        End Function
        ''' <summary>
        ''' Returns the total required deviation for this template
        ''' </summary>
        ''' <param name="MyI"></param>
        ''' <returns></returns>
        Public Function ReturnRequiredDeviation(ByRef MyI As ProjectInformation) As Double
            ' Twice the offset over the ring length at the minimum radius. Example: D=6,
            ' MinTurnRadius=250, Length=1.5, ConvLD=1000 gives 6/2/250 = 0.012, then 0.018, then
            ' 18, then 36. A zero radius yields Infinity from Double division rather than an
            ' exception.
            Return Math.Round(D / 2 / MinTurnRadius * Length * MyI.ConvLD * 2, MyI.RoundDX)
        End Function

        ''' <summary>
        ''' Returns the segmental lining template with the matching tag
        ''' </summary>
        ''' <param name="L"></param>
        ''' <param name="TAG_TO_MATCH"></param>
        ''' <returns></returns>
        Shared Function ReturnFromTag(ByRef L As List(Of TunnelRingTemplate), ByRef TAG_TO_MATCH As String) As TunnelRingTemplate
            ' Null and empty lists both return Nothing; with duplicate tags the first match in
            ' list order wins.
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each SL In L
                If SL.TAG = TAG_TO_MATCH Then Return SL
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the index of the item in the arrangement library of SSEGMENTAL LININGs
        ''' </summary>
        ''' <param name="L"></param>
        ''' <param name="TAG_TO_MATCH"></param>
        ''' <returns></returns>
        Shared Function ReturnIndexFromTag(ByRef L As List(Of TunnelRingTemplate), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1

            ' Starting at -1 and incrementing before the test makes the first item index 0. No
            ' match returns -1, the same as a null or empty list.
            Dim index As Integer = -1

            For Each SL In L
                index += 1
                If SL.TAG = TAG_TO_MATCH Then Return index
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Generates the template panel arrangement
        ''' </summary>
        ''' <returns></returns>
        Public Function GenerateArrangementTable(ByRef THETA_OFFSET_DEG As Double, ByRef TD As TunnelSegmentSectionHolder) As String(,)

            ' Bounds are inclusive, giving 4 rows by N+2 columns. Columns 0 and 1 are the two
            ' header lines and segment k sits in column k+1; for example, N=3 gives a 4x5 array.
            Dim N = SEGS.Count
            Dim mi As String(,) = New String(3, N + 1) {}
            'Set up header

            Dim i As Integer

            ' i starts at 0 by default, so this fills header column 0.
            mi(0, i) = "Panel" : mi(1, i) = "Panel" : mi(2, i) = "Start Angle" : mi(3, i) = "End Angle"
            i += 1

            mi(0, i) = "Number" : mi(1, i) = "Section" : mi(2, i) = "(deg)" : mi(3, i) = "(deg)"

            Dim k As Integer = 0

            For Each Seg In SEGS
                i += 1 : k += 1
                ' The integer counter is stored as text through implicit conversion; numbering is
                ' 1-based.
                mi(0, i) = k

                ' Any failure in the lookup, such as an out-of-range SectionIndex or a missing TD
                ' or PANELS, gives "N/A" for that row instead of aborting the table.
                Try
                    mi(1, i) = TD.PANELS(Seg.SectionIndex).Name
                Catch ex As Exception
                    mi(1, i) = "N/A"
                End Try

                ' Angles are shifted but not wrapped. THETA_REF 350 with THETA 40 and offset 0
                ' gives start 330 and end 370.
                mi(2, i) = Seg.THETA1() + THETA_OFFSET_DEG
                mi(3, i) = Seg.THETA2() + THETA_OFFSET_DEG
            Next

            Return mi
        End Function
    End Class

    Partial Public Class SegmentalLining
        Public Name As String
        Public TAG As String
        Public Category As Integer
        ''' <summary>
        ''' The values that Category is compared against.
        ''' </summary>
        Public Const CAT_MAIN As Integer = 0
        Public Const CAT_KEY As Integer = 1
        Public Const CAT_COUNTER As Integer = 2
        Public Const CAT_COUNTER_MIRROR As Integer = 3
        Public Const CAT_OTHER As Integer = 4

        Public width As Double

        Public T As Double
        'LARC



        Public LarcStartOut As Double
        Public LarcEndOut As Double
        Public LarcStartIn As Double
        Public LarcEndIn As Double
        Public RADIUS_TYPE As Integer
        ''' <summary>
        ''' The values that RADIUS_TYPE is compared against.
        ''' </summary>
        Public Const RADIUS_TYPE_EXTERNAL As Integer = 0
        Public Const RADIUS_TYPE_INTERNAL As Integer = 1
        Public Const RADIUS_TYPE_CENTER As Integer = 2
        Public r As Double
        'end larc
        Public Shape As Integer

        Public Const SHAPE_RECT As Integer = 0
        Public Const SHAPE_TRAPEZOIDAL As Integer = 1
        Public Const SHAPE_ROMBOIDAL As Integer = 2
        Public Const SHAPE_HONEYCOMB As Integer = 3

        ''' <summary>
        ''' ModifyUnits scales the offset fields but leaves the taper angle fields unchanged.
        ''' </summary>
        Public TAPER_DEFINITION As Integer = 0
        Public Const TAPER_DEFINE_ANGLE As Integer = 0
        Public Const TAPER_DEFINE_OFFSETS As Integer = 1

        Public taperAngleLeft As Double
        Public taperAngleRight As Double

        Public taperOffsetLeft As Double
        Public taperOffsetRight As Double

        Public TAPER_CIRCUMFERANCE_TYPE As Integer
        Public Const TAPER_CIRCUMFERANCE_NONE As Integer = 0
        Public Const TAPER_CIRCUMFERANCE_SYMMETRICAL As Integer = 1
        Public Const TAPER_CIRCUMFERANCE_END_SIDE As Integer = 2

        Public CenterOffsetFromStart As Double
        Public taperLongStart As Double
        Public taperLongEnd As Double
        Public taperVerticalStart As Double
        Public taperVerticalEnd As Double
        Public THETA_DEG As Double
        Public HoneyCombOffset As Double

        Public TAG_JOINT_LEFT As String
        Public TAG_JOINT_RIGHT As String

        Public RADIAL_SLANT_TYPE As Integer = 0
        Public Const RADIAL_SLANT_NONE As Integer = 0
        Public Const RADIAL_SLANT_ANGLE As Integer = 1
        Public Const RADIAL_SLANT_OFFSET As Integer = 2

        Public RadialSlant_DEG As Double = 0
        Public RadialSland_Offset As Double

        Public ConcMatIndex As Integer = 0
        ''' <summary>
        ''' Shared by all instances and starting at -1, so the first generated tag is SEGLN_0. It is
        ''' saved by WriteXMLlist and overwritten by ReadXMLlist.
        ''' </summary>
        Public Shared CounterNextSegmentalLining As Integer = -1
        Public Sub New(Optional SetTag As Boolean = False)
            ' Without SetTag the TAG stays Nothing until it is assigned or read.
            If SetTag = True Then TAG = GetNextTag()
        End Sub
        ''' <summary>
        ''' Increments and then formats the counter; if the counter is 4, this returns "SEGLN_5".
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterNextSegmentalLining += 1
            Return "SEGLN_" & CounterNextSegmentalLining
        End Function
        ''' <summary>
        ''' Copies every instance field. With CopyTag False the copy's TAG stays Nothing, because
        ''' the constructor is called with False.
        ''' </summary>
        Public Function Clone(Optional CopyTag As Boolean = True) As SegmentalLining
            Dim out As New SegmentalLining(False)
            out.HoneyCombOffset = HoneyCombOffset
            out.LarcEndIn = LarcEndIn
            out.LarcEndOut = LarcEndOut
            out.LarcStartOut = LarcStartOut
            out.LarcStartIn = LarcStartIn
            out.RADIAL_SLANT_TYPE = RADIAL_SLANT_TYPE
            out.RADIUS_TYPE = RADIUS_TYPE
            out.RadialSland_Offset = RadialSland_Offset
            out.RadialSlant_DEG = RadialSlant_DEG
            out.Shape = Shape
            out.CenterOffsetFromStart = CenterOffsetFromStart
            out.T = T
            out.r = r
            out.Name = Name
            If CopyTag = True Then out.TAG = TAG
            out.taperAngleLeft = taperAngleLeft
            out.taperAngleRight = taperAngleRight
            out.taperLongEnd = taperLongEnd
            out.taperLongStart = taperLongStart
            out.taperOffsetLeft = taperOffsetLeft
            out.taperOffsetRight = taperOffsetRight
            out.taperVerticalEnd = taperVerticalEnd
            out.taperVerticalStart = taperVerticalStart
            out.TAG_JOINT_LEFT = TAG_JOINT_LEFT
            out.TAG_JOINT_RIGHT = TAG_JOINT_RIGHT
            out.TAPER_DEFINITION = TAPER_DEFINITION
            out.THETA_DEG = THETA_DEG
            out.width = width
            out.TAPER_CIRCUMFERANCE_TYPE = TAPER_CIRCUMFERANCE_TYPE
            out.ConcMatIndex = ConcMatIndex
            out.Category = Category
            Return out
        End Function
        ''' <summary>
        ''' Every length uses the D factor except r, which uses L. This matches the template, where
        ''' the diameter also uses L. The angle fields (taper angles, THETA_DEG, RadialSlant_DEG)
        ''' are not touched, and rounding happens after scaling with rD or rL respectively.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            HoneyCombOffset *= U.D
            LarcEndIn *= U.D
            LarcEndOut *= U.D
            LarcStartOut *= U.D
            LarcStartIn *= U.D
            RadialSland_Offset *= U.D
            CenterOffsetFromStart *= U.D
            T *= U.D
            r *= U.L

            taperLongEnd *= U.D
            taperLongStart *= U.D
            taperOffsetLeft *= U.D
            taperOffsetRight *= U.D
            taperVerticalEnd *= U.D
            taperVerticalStart *= U.D
            width *= U.D

            If DoRound = True Then
                HoneyCombOffset = Math.Round(HoneyCombOffset, U.rD)
                LarcEndIn = Math.Round(LarcEndIn, U.rD)
                LarcEndOut = Math.Round(LarcEndOut, U.rD)
                LarcStartOut = Math.Round(LarcStartOut, U.rD)
                LarcStartIn = Math.Round(LarcStartIn, U.rD)
                RadialSland_Offset = Math.Round(RadialSland_Offset, U.rD)
                CenterOffsetFromStart = Math.Round(CenterOffsetFromStart, U.rD)
                T = Math.Round(T, U.rD)
                r = Math.Round(r, U.rL)

                taperLongEnd = Math.Round(taperLongEnd, U.rD)
                taperLongStart = Math.Round(taperLongStart, U.rD)
                taperOffsetLeft = Math.Round(taperOffsetLeft, U.rD)
                taperOffsetRight = Math.Round(taperOffsetRight, U.rD)
                taperVerticalEnd = Math.Round(taperVerticalEnd, U.rD)
                taperVerticalStart = Math.Round(taperVerticalStart, U.rD)
                width = Math.Round(width, U.rD)
            End If

        End Sub
        Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of SegmentalLining), ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalLiningList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' The counter is saved with the list so a later read restores tag numbering. Each
            ' item's ID is its 0-based position.
            w.WriteElementString("CounterNextSegmentalLining", CounterNextSegmentalLining)
            Dim i As Integer = -1

            For Each V In L
                i += 1
                V.WriteToXML(w, i, "SegmentalLining")
            Next
            w.WriteEndElement()

        End Sub
        Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of SegmentalLining))
            For Each xNode As XmlNode In wn

                Select Case xNode.LocalName
                    Case "CounterNextSegmentalLining"
                        ' The InnerText is converted implicitly to Integer and throws if it is not
                        ' numeric.
                        CounterNextSegmentalLining = xNode.InnerText
                    Case "SegmentalLining"
                        ' Items are appended without clearing L. Each item is constructed without
                        ' a generated tag, so its TAG comes only from the XML.
                        Dim newitem As New SegmentalLining : newitem.ReadXML(xNode.ChildNodes) : L.Add(newitem)
                End Select
            Next

        End Sub
    End Class

    Public Class SegmentalLiningPositioned
        Public NAME As String
        ''' <summary>
        ''' THETA_REF is the segment's centre angle and THETA its angular span, both in degrees.
        ''' THETA1 and THETA2 derive the two edges from them.
        ''' </summary>
        Public THETA_REF As Double
        Public THETA As Double
        Public TAG As String

        ''' <summary>
        ''' Reverses the arrangement to the counter clockwise direction
        ''' </summary>
        ''' <remarks>If TRUE this segment is reversed. This is the way of identifying whether a segment is reversedm easier than comparing the directional vectors of the segments</remarks>
        Public IsReversed As Boolean

        ''' <summary>
        ''' RING_OWNER_TAG is not included in Clone, WriteXML or ReadXML.
        ''' </summary>
        Public RING_OWNER_TAG As String

        Public POS As New Node3D
        Public DIR As New Node3D

        Public SectionTag As String
        Public SectionIndex As Integer

        ''' <summary>
        ''' Works like the SegmentalLining counter but yields "SEGLINP_" tags. Nothing in these
        ''' files saves or restores it.
        ''' </summary>
        Public Shared CounterNextTag As Integer = -1
        Public Sub New(Optional SetTag As Boolean = False)
            If SetTag = True Then TAG = GetNextTag()
        End Sub
        Public Shared Function GetNextTag() As String
            CounterNextTag += 1
            Return "SEGLINP_" & CounterNextTag
        End Function

        ''' <summary>
        ''' THETA_REF 90 with THETA 45 gives an edge at 67.5. There is no wrapping, so THETA_REF 10
        ''' with THETA 40 gives -10.
        ''' </summary>
        Public Function THETA1() As Double
            Return THETA_REF - THETA / 2
        End Function
        ''' <summary>
        ''' With the same example, 90 + 22.5 = 112.5; the result can exceed 360.
        ''' </summary>
        Public Function THETA2() As Double
            Return THETA_REF + THETA / 2
        End Function

        ''' <summary>
        ''' Only POS is converted; DIR, the angles and the section references are unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            POS.ModifyUnits(U, DoRound)
        End Sub

        ''' <summary>
        ''' POS and DIR go through Node3D.Clone instead of assigning the existing references.
        ''' </summary>
        Public Function Clone() As SegmentalLiningPositioned
            Dim OUT As New SegmentalLiningPositioned
            OUT.NAME = NAME
            OUT.THETA_REF = THETA_REF
            OUT.THETA = THETA
            OUT.TAG = TAG
            OUT.IsReversed = IsReversed
            OUT.POS = POS.Clone
            OUT.DIR = DIR.Clone

            OUT.SectionTag = SectionTag
            OUT.SectionIndex = SectionIndex
            Return OUT
        End Function

        ''' <summary>
        ''' Numeric and Boolean values are converted to text implicitly. The element names match the
        ''' cases in ReadXML, so the two methods round-trip the same fields.
        ''' </summary>
        Public Sub WriteXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalLiningPositioned")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", NAME)
            w.WriteElementString("THETA_REF", THETA_REF)
            w.WriteElementString("THETA", THETA)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("IsReversed", IsReversed)
            WriteNode3DToXML(w, POS, "POS", "POS")
            WriteNode3DToXML(w, DIR, "DIR", "DIR")

            w.WriteElementString("SectionTag", SectionTag)
            w.WriteElementString("SectionIndex", SectionIndex)

            w.WriteEndElement()

        End Sub
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xNode As XmlNode In wn
                Select Case xNode.LocalName
                    Case "Name"
                        NAME = xNode.InnerText
                    Case "THETA_REF"
                        ' Text is converted back implicitly, and non-numeric or non-Boolean text
                        ' in these elements throws.
                        THETA_REF = xNode.InnerText
                    Case "THETA"
                        THETA = xNode.InnerText
                    Case "TAG"
                        TAG = xNode.InnerText
                    Case "IsReversed"
                        IsReversed = xNode.InnerText
                    Case "POS"
                        ReadNode3DFromXML(xNode, POS)
                    Case "DIR"
                        ReadNode3DFromXML(xNode, DIR)
                    Case "SectionTag"
                        SectionTag = xNode.InnerText
                    Case "SectionIndex"
                        ' SectionIndex is later used by GenerateArrangementTable to index
                        ' TD.PANELS.
                        SectionIndex = xNode.InnerText
                End Select
            Next
        End Sub
    End Class

End Module
