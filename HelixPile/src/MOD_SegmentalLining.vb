' Defines the data model for segmental tunnel lining rings and moves it in and out of XML: a small
' 2D ring placement, a full ring placed along a tunnel, and a ring template holding geometry,
' taper, bolt and gasket settings plus its positioned segments. Rings and templates take tags from
' separate shared counters, one per class. Each list writer saves its counter, and the matching
' list reader restores it, so tags issued after a reload continue past the loaded ones. Readers
' walk child nodes by local name and assign InnerText to typed fields through implicit conversion,
' so element names must match what the writers emit. Clone methods call Clone on nested point,
' bolt and segment objects rather than copying their references.
Imports System.Xml

Partial Module MOD_SegmentalLining
    ''' <summary>
    ''' Ring 2D
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TunnelRing2D
        ''' <summary>
        ''' Stored and round-tripped as plain text; nothing in this class checks it against existing
        ''' template tags.
        ''' </summary>
        Public TUNNEL_RING_TEMPLATE_TAG As String
        Public POS As New MOD_RC_Slab.Node3D
        Public THETA_DEG_ROTATE As Double
        Public TUNNEL_RING_INDEX As Integer
        ''' <summary>
        ''' Starts at 0.0, so a ring read from XML that lacks a JointMomentFactorZ element keeps
        ''' zero.
        ''' </summary>
        Public JointMomentFactorZ As Double = 0.0

        ''' <summary>
        ''' Sao chép ring 2D
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As TunnelRing2D
            ' All five fields are carried over, and POS goes through its own Clone() instead of
            ' having its reference copied.
            Return New TunnelRing2D With {.TUNNEL_RING_INDEX = TUNNEL_RING_INDEX, .POS = POS.Clone(), .THETA_DEG_ROTATE = THETA_DEG_ROTATE, .TUNNEL_RING_TEMPLATE_TAG = TUNNEL_RING_TEMPLATE_TAG, .JointMomentFactorZ = JointMomentFactorZ}
        End Function

        ''' <summary>
        ''' Ghi xml
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional GENNAME As String = "TunnelRing2D")
            ' The ID attribute must come straight after the start tag, because XmlWriter accepts
            ' attributes only before any child content.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Numbers become text through implicit conversion, which follows the current culture.
            ' ReadXML converts them back the same way, so writing and reading must run under
            ' matching culture settings.
            w.WriteElementString("TUNNEL_RING_INDEX", TUNNEL_RING_INDEX)
            ' POS is written as a nested element by the MOD_XML helper, and ReadXML hands the same
            ' element name back to ReadNode3DFromXML.
            MOD_XML.WriteNode3DToXML(w, POS, "POS", "POS")
            w.WriteElementString("THETA_DEG_ROTATE", THETA_DEG_ROTATE)
            w.WriteElementString("TUNNEL_RING_TEMPLATE_TAG", TUNNEL_RING_TEMPLATE_TAG)
            w.WriteElementString("JointMomentFactorZ", JointMomentFactorZ)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Đọc xml
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' Children are matched by local name in any order. Unknown names are skipped, and a
            ' missing element leaves its field at its current value.
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "TUNNEL_RING_INDEX"
                        ' InnerText is converted implicitly, so non-numeric text here raises an
                        ' InvalidCastException.
                        TUNNEL_RING_INDEX = n.InnerText
                    Case "POS"
                        MOD_XML.ReadNode3DFromXML(n, POS)
                    Case "THETA_DEG_ROTATE"
                        THETA_DEG_ROTATE = n.InnerText
                    Case "TUNNEL_RING_TEMPLATE_TAG"
                        TUNNEL_RING_TEMPLATE_TAG = n.InnerText
                    Case "JointMomentFactorZ"
                        JointMomentFactorZ = n.InnerText
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Tunnel ring
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TunnelRing
        Public NAME As String
        Public TAG As String
        Public STATION_POS As Double
        Public POS As New MOD_RC_Slab.Node3D
        Public DIR As New MOD_RC_Slab.Node3D
        Public DIR_EXIT As New MOD_RC_Slab.Node3D
        Public POS_EXIT As New MOD_RC_Slab.Node3D
        Public RING_ROTATION_DEG As Double
        Public TemplateTag As String
        Public TemplateIndex As Integer
        Public TUNNEL_OWNER_TAG As String
        Public TUNNEL_SEG_TAG As String
        Public StartRingTag As String
        Public StartRingIndex As Integer
        Public EndRingTag As String
        Public EndRingIndex As String
        ''' <summary>
        ''' Shared by every TunnelRing. The start value of -1 means the first GetNextTag call
        ''' returns TRING_0.
        ''' </summary>
        Public Shared CounterNextItem As Integer = -1

        ''' <summary>
        ''' Leaves TAG as Nothing. Clone and ReadXMLlist build rings through this constructor and
        ''' then set TAG themselves.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passing True draws a fresh tag from the shared counter; passing False leaves TAG unset,
        ''' like the parameterless constructor.
        ''' </summary>
        Public Sub New(Optional SetTag As Boolean = False)
            If SetTag = True Then TAG = GetNextTag()
        End Sub

        ''' <summary>
        ''' Lấy mã mới
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetNextTag() As String
            ' The counter is incremented before it is formatted, so a counter at 4 yields TRING_5.
            ' Afterwards the counter always equals the number in the last tag issued.
            CounterNextItem += 1
            Return "TRING_" & CounterNextItem
        End Function

        ''' <summary>
        ''' Sao chép tunnel ring
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Clone(Optional CloneTag As Boolean = True) As TunnelRing
            Dim OUT As New TunnelRing()
            ' True gives the copy the same TAG as this ring. False draws a new tag, so the copy
            ' can sit beside the original in one list without a tag clash.
            If CloneTag = True Then
                OUT.TAG = Me.TAG
            Else
                OUT.TAG = GetNextTag()
            End If
            OUT.NAME = Me.NAME
            ' Each Node3D member is taken through its Clone() rather than assigned by reference.
            OUT.DIR = Me.DIR.Clone()
            OUT.POS = Me.POS.Clone()
            OUT.DIR_EXIT = Me.DIR_EXIT.Clone()
            OUT.POS_EXIT = Me.POS_EXIT.Clone()
            OUT.RING_ROTATION_DEG = Me.RING_ROTATION_DEG
            OUT.EndRingIndex = Me.EndRingIndex
            OUT.EndRingTag = Me.EndRingTag
            OUT.STATION_POS = Me.STATION_POS
            OUT.StartRingIndex = Me.StartRingIndex
            OUT.StartRingTag = Me.StartRingTag
            OUT.TUNNEL_OWNER_TAG = Me.TUNNEL_OWNER_TAG
            OUT.TUNNEL_SEG_TAG = Me.TUNNEL_SEG_TAG
            OUT.TemplateTag = Me.TemplateTag
            OUT.TemplateIndex = Me.TemplateIndex
            Return OUT
        End Function

#Region "IO"
        ''' <summary>
        ''' Items are written in list order with IDs 0, 1, 2 and so on. The reader ignores these IDs
        ''' and rebuilds the list in document order.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of TunnelRing), ByRef ID As String, Optional ByRef GENNAME As String = "TunnelRingList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Saving the shared counter lets ReadXMLlist restore it. For example, a counter of 7
            ' at save time means the next tag issued after loading is TRING_8.
            w.WriteElementString("CounterNextItem", CounterNextItem)
            Dim SID As Integer = -1
            For Each ITEMM In L
                SID += 1
                ' The default element name TunnelRing is the only name ReadXMLlist recognises, so
                ' a different name here would load no rings.
                ITEMM.WriteToXML(w, SID)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Appends to L without clearing it; pass an empty list to get only the loaded rings.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of TunnelRing))
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "CounterNextItem"
                        ' Overwrites the counter shared by all rings. Reading a ring never draws a
                        ' tag, so it does not matter whether this element comes before or after
                        ' the rings.
                        CounterNextItem = n.InnerText
                    Case "TunnelRing"
                        ' The parameterless constructor is used so that loading a ring takes no
                        ' tag from the counter; TAG comes from the stored element.
                        Dim NewF As New TunnelRing()
                        NewF.ReadXML(n.ChildNodes)
                        L.Add(NewF)
                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelRing")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("RING_ROTATION_DEG", RING_ROTATION_DEG)
            w.WriteElementString("TemplateTag", TemplateTag)
            w.WriteElementString("TemplateIndex", TemplateIndex)
            w.WriteElementString("EndRingIndex", EndRingIndex)
            w.WriteElementString("EndRingTag", EndRingTag)
            w.WriteElementString("STATION_POS", STATION_POS)
            w.WriteElementString("StartRingIndex", StartRingIndex)
            w.WriteElementString("StartRingTag", StartRingTag)
            w.WriteElementString("TUNNEL_OWNER_TAG", TUNNEL_OWNER_TAG)
            w.WriteElementString("TUNNEL_SEG_TAG", TUNNEL_SEG_TAG)
            ' POS, DIR and DIR_EXIT are written as nested elements through MOD_XML, and ReadXML
            ' matches them by the same names.
            MOD_XML.WriteNode3DToXML(w, POS, "POS", "POS")
            MOD_XML.WriteNode3DToXML(w, DIR, "DIR", "DIR")
            MOD_XML.WriteNode3DToXML(w, DIR_EXIT, "DIR_EXIT", "DIR_EXIT")
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Follows the same matching rules as TunnelRing2D.ReadXML: any order, unknown names
        ''' ignored, and missing elements leave fields unchanged.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "Name"
                        ' The element is named Name, not NAME, to match what WriteToXML emits.
                        NAME = n.InnerText
                    Case "TAG"
                        TAG = n.InnerText
                    Case "RING_ROTATION_DEG"
                        RING_ROTATION_DEG = n.InnerText
                    Case "TemplateTag"
                        TemplateTag = n.InnerText
                    Case "TemplateIndex"
                        TemplateIndex = n.InnerText
                    Case "EndRingIndex"
                        EndRingIndex = n.InnerText
                    Case "EndRingTag"
                        EndRingTag = n.InnerText
                    Case "STATION_POS"
                        STATION_POS = n.InnerText
                    Case "StartRingIndex"
                        StartRingIndex = n.InnerText
                    Case "StartRingTag"
                        StartRingTag = n.InnerText
                    Case "TUNNEL_OWNER_TAG"
                        TUNNEL_OWNER_TAG = n.InnerText
                    Case "TUNNEL_SEG_TAG"
                        TUNNEL_SEG_TAG = n.InnerText
                    Case "POS"
                        MOD_XML.ReadNode3DFromXML(n, POS)
                    Case "DIR"
                        MOD_XML.ReadNode3DFromXML(n, DIR)
                    Case "DIR_EXIT"
                        MOD_XML.ReadNode3DFromXML(n, DIR_EXIT)
                End Select
            Next
        End Sub
#End Region
    End Class

    Partial Public Class TunnelRingTemplate
        ''' <summary>
        ''' Tên của kết cấu
        ''' </summary>
        ''' <remarks></remarks>
        Public NAME As String = "New ring template"
        ''' <summary>
        ''' Biến đếm số đối tượng
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared CounterNextItem As Integer = -1
        ''' <summary>
        ''' Mã số của đối tượng
        ''' </summary>
        ''' <remarks></remarks>
        Public TAG As String
        ''' <summary>
        ''' Segmental liring ring
        ''' </summary>
        ''' <remarks></remarks>
        Public SEGS As New List(Of SegmentalLiningPositioned)
        ''' <summary>
        ''' Thickeness unintersted
        ''' </summary>
        ''' <remarks></remarks>
        Public T As Double
        ''' <summary>
        ''' Chiều dài ring
        ''' </summary>
        ''' <remarks></remarks>
        Public Length As Double
        ''' <summary>
        ''' True nếu ring bị tapered
        ''' </summary>
        ''' <remarks></remarks>
        Public IsTapered As Integer

        ''' <summary>
        ''' Không taperred
        ''' </summary>
        ''' <remarks></remarks>
        Public Const IsTapered_NONE As Integer = 0
        ''' <summary>
        ''' dạng taper theo offset
        ''' </summary>
        ''' <remarks></remarks>
        Public Const IsTapered_Offset As Integer = 1
        ''' <summary>
        ''' dạng taper theo angles
        ''' </summary>
        ''' <remarks></remarks>
        Public Const IsTapered_Angles As Integer = 2
        ''' <summary>
        ''' Góc taper, độ
        ''' </summary>
        ''' <remarks></remarks>
        Public TaperAngleDeg As Double
        ''' <summary>
        ''' Độ offset theo X
        ''' </summary>
        ''' <remarks></remarks>
        Public TaperOffsetDX As Double
        ''' <summary>
        ''' Góc quay của taper ring tính từ vertical (độ)
        ''' </summary>
        ''' <remarks></remarks>
        Public TaperDirectionFromVertical As Double
        ''' <summary>
        ''' Đường kính ring
        ''' </summary>
        ''' <remarks></remarks>
        Public D As Double
        '0 angle radius; 1 min radius
        ''' <summary>
        ''' Kiểu bán kính ( 0 angle radius; 1 min radius )
        ''' </summary>
        ''' <remarks></remarks>
        Public RADIUS_TYPE As Integer
        ''' <summary>
        ''' min offset offset giữa face và Sc
        ''' </summary>
        ''' <remarks></remarks>
        Public MinOffsetDeg As Double = 0.0 '=DX/Sc in deg
        ''' <summary>
        ''' Bán kính nhỏ nhất có thể quay trong
        ''' </summary>
        ''' <remarks></remarks>
        Public MinTurnRadius As Double = 197 'D/2

        ''' <summary>
        ''' Bu lon xác định
        ''' </summary>
        ''' <remarks></remarks>
        Public SpecifyBolts As Boolean = False
        ''' <summary>
        ''' Bu lông
        ''' </summary>
        ''' <remarks></remarks>
        Public MyBolt As New MOD_Bolts.Bolt()
        ''' <summary>
        ''' Số lượng bu lon giữa ring
        ''' </summary>
        ''' <remarks></remarks>
        Public NoBolts As Integer = 16
        ''' <summary>
        ''' Biến dạng tối đa của gaket
        ''' </summary>
        ''' <remarks></remarks>
        Public MaxGasketDeformation As Double = 11 'mm
        ''' <summary>
        ''' Mã gasket
        ''' </summary>
        ''' <remarks></remarks>
        Public GASKET_TAG As String = ""
        ''' <summary>
        ''' Góc bu lon
        ''' </summary>
        ''' <remarks></remarks>
        Public BoltAngleDEG As Double = 30.0
        ''' <summary>
        ''' Tạo tunnel ring template
        ''' </summary>
        ''' <param name="SetTag">Có gán mã MS hay không</param>
        ''' <remarks></remarks>
        Public Sub New(Optional SetTag As Boolean = False)
            ' True takes a new TRINGTEMP_ tag from this class's own counter, which is separate
            ' from the TunnelRing counter.
            If SetTag = True Then TAG = GetNextTag()
        End Sub
        ''' <summary>
        ''' Lấy mã mới
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetNextTag() As String
            ' The counter is incremented before formatting, so the first call returns TRINGTEMP_0.
            ' The counter is shared by all templates and restored by ReadXMLlist.
            CounterNextItem += 1
            Return "TRINGTEMP_" & CounterNextItem
        End Function
        ''' <summary>
        ''' Sao chép tunnel ring template
        ''' </summary>
        ''' <param name="CloneTag"></param>
        ''' <param name="CopySegs"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone(Optional CloneTag As Boolean = True, Optional CopySegs As Boolean = True) As TunnelRingTemplate
            Dim OUT As New TunnelRingTemplate
            ' True keeps the same TAG on the copy; False gives it a newly issued tag.
            If CloneTag = True Then
                OUT.TAG = Me.TAG
            Else
                OUT.TAG = GetNextTag()
            End If

            'COPY PARAM
            OUT.NAME = Me.NAME

            ' CopyBasicTo fills in geometry, taper, radius, bolt and gasket settings. When
            ' CopySegs is True, it also clones each segment into OUT's initially empty SEGS; with
            ' CopySegs False the copy has no segments.
            Me.CopyBasicTo(OUT, CopySegs)
            OUT.MyBolt = Me.MyBolt.Clone
            OUT.NoBolts = Me.NoBolts
            OUT.SpecifyBolts = Me.SpecifyBolts
            OUT.MaxGasketDeformation = Me.MaxGasketDeformation
            OUT.GASKET_TAG = Me.GASKET_TAG
            OUT.BoltAngleDEG = Me.BoltAngleDEG

            Return OUT
        End Function
        ''' <summary>
        ''' Copies everything except NAME and TAG onto an existing template, so v keeps its
        ''' identity. Segments are added to v.SEGS rather than replacing it, so a target that
        ''' already has segments ends up holding both sets.
        ''' </summary>
        Public Sub CopyBasicTo(ByRef v As TunnelRingTemplate, Optional CopySegs As Boolean = True)
            With v
                .IsTapered = Me.IsTapered
                .TaperAngleDeg = Me.TaperAngleDeg
                .TaperOffsetDX = Me.TaperOffsetDX
                .Length = Me.Length
                .D = Me.D
                .T = Me.T
                .RADIUS_TYPE = Me.RADIUS_TYPE
                .MinOffsetDeg = Me.MinOffsetDeg
                .TaperDirectionFromVertical = Me.TaperDirectionFromVertical
                .MinTurnRadius = Me.MinTurnRadius
                ' Requires this template's MyBolt to be set, because Clone is called on it
                ' directly.
                .MyBolt = Me.MyBolt.Clone
                .NoBolts = Me.NoBolts
                .SpecifyBolts = Me.SpecifyBolts
                .MaxGasketDeformation = Me.MaxGasketDeformation
                .GASKET_TAG = Me.GASKET_TAG
                .BoltAngleDEG = Me.BoltAngleDEG
                If CopySegs = True Then
                    ' Segments are cloned one by one in list order, so the copy keeps the source's
                    ' segment ordering.
                    For Each ITEM In Me.SEGS
                        .SEGS.Add(ITEM.Clone())
                    Next
                End If
            End With
        End Sub

#Region "IO"
        ''' <summary>
        ''' Ghi xml
        ''' </summary>
        ''' <param name="w"></param>
        ''' <param name="L"></param>
        ''' <param name="ID"></param>
        ''' <param name="GENNAME"></param>
        ''' <remarks></remarks>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of TunnelRingTemplate), ByRef ID As String, Optional ByRef GENNAME As String = "TunnelRingTemplateList")
            ' Uses the same layout as the TunnelRing list: the counter first, then each item with
            ' IDs 0, 1, 2 and so on in list order.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            ' Saving the template counter lets ReadXMLlist restore it, so new TRINGTEMP_ tags
            ' issued after a reload do not repeat loaded ones.
            w.WriteElementString("CounterNextItem", CounterNextItem)
            Dim SID As Integer = -1
            For Each ITEMM In L
                SID += 1
                ' The default element name TunnelRingTemplate is the name ReadXMLlist looks for
                ' when loading.
                ITEMM.WriteToXML(w, SID)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Đọc xml
        ''' </summary>
        ''' <param name="wn"></param>
        ''' <param name="L"></param>
        ''' <remarks></remarks>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of TunnelRingTemplate))
            ' Appends to L in document order without clearing it first.
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "CounterNextItem"
                        CounterNextItem = n.InnerText
                    Case "TunnelRingTemplate"
                        ' Constructed with False so that no tag is drawn from the counter for a
                        ' loaded template.
                        Dim NewF As New TunnelRingTemplate(False)
                        NewF.ReadXML(n.ChildNodes)
                        L.Add(NewF)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Ghi xml
        ''' </summary>
        ''' <param name="w"></param>
        ''' <param name="ID"></param>
        ''' <remarks></remarks>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelRingTemplate")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("Length", Length)
            w.WriteElementString("D", D)
            w.WriteElementString("T", T)
            w.WriteElementString("RADIUS_TYPE", RADIUS_TYPE)
            ' The taper mode is written as its integer code: IsTapered_NONE, IsTapered_Offset or
            ' IsTapered_Angles.
            w.WriteElementString("IsTapered", IsTapered)
            w.WriteElementString("MinOffsetDeg", MinOffsetDeg)
            w.WriteElementString("TaperDirectionFromVertical", TaperDirectionFromVertical)
            w.WriteElementString("MinTurnRadius", MinTurnRadius)

            w.WriteElementString("NoBolts", NoBolts)
            w.WriteElementString("SpecifyBolts", SpecifyBolts)
            w.WriteElementString("MaxGasketDeformation", MaxGasketDeformation)
            w.WriteElementString("GASKET_TAG", GASKET_TAG)
            w.WriteElementString("BoltAngleDEG", BoltAngleDEG)
            ' Each segment is written under the element name SEGS with IDs 0, 1, 2 and so on,
            ' which keeps the segment order visible in the file.
            Dim SID As Integer = -1
            For Each SEGGxx As SegmentalLiningPositioned In SEGS
                SID += 1
                SEGGxx.WriteXML(w, SID, "SEGS")
            Next
            ' MyBolt is optional in the output: when it is Nothing, no MyBolt element is written.
            If MyBolt IsNot Nothing Then MyBolt.WriteToXML(w, "MyBolt", "MyBolt")
            w.WriteEndElement()
        End Sub

#End Region


    End Class
End Module
