' Saves tunnel segmental-lining gasket and hanging-bolt result records to XML, reads them back,
' and lays hanging-bolt results out as a text table for display. Each record type writes itself as
' one element with an ID attribute and one child element per value. Each shared list writer wraps
' a list's records in a named container element and numbers them from zero. The matching readers
' walk the child nodes by local name, skip names they do not know, and append new records to the
' list passed in, so the element names written and read must agree. Gasket results nest their
' bursting results as a child list and read them through the bursting type's list reader.
Imports DevExpress.Utils.Design
Imports MitaRen
Imports ETABSv1
Imports GMap.NET
Imports MathNet.Numerics
Imports OpenTK.Graphics.ES20
Imports SAP2000v1
Partial Module MOD_SegmentalLining


    Partial Public Class TunnelGasketResults

        '-Components for Fremp con contact lenght

#Region "XML Serialization"
        ''' <summary>
        ''' Fills this gasket result from the child elements of its own XML element. Each value is
        ''' assigned from the element text and implicitly converted to the field's type, so the text
        ''' must parse in the current culture. Names not listed are ignored, and a missing element
        ''' leaves its field unchanged.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    Case "BoltTension"
                        Me.BoltTension = nd.InnerText
                    Case "BoltShear"
                        Me.BoltShear = nd.InnerText
                    Case "BoltTallow"
                        Me.BoltTallow = nd.InnerText
                    Case "BoltStressCheck"
                        Me.BoltStressCheck = nd.InnerText
                    Case "F0"
                        Me.F0 = nd.InnerText
                    Case "dxRelax"
                        Me.dxRelax = nd.InnerText
                    Case "Frelax"
                        Me.Frelax = nd.InnerText
                    Case "gap"
                        Me.gap = nd.InnerText
                    Case "offset"
                        Me.offset = nd.InnerText
                    Case "relaxPercent"
                        Me.relaxPercent = nd.InnerText
                    Case "MaxPressure"
                        Me.MaxPressure = nd.InnerText
                    Case "LF"
                        Me.LF = nd.InnerText
                    Case "MyXML"
                        ' Equations are read into the existing MyXML object rather than into a new
                        ' one.
                        Me.MyXML.ReadXML(nd.ChildNodes)
                    Case "BurstRes"
                        ' Bursting results are appended to BurstRes, so reading into an object
                        ' that already holds entries adds to them rather than replacing them.
                        TunnelGaksetBurstingResults.ReadXMLlist(nd.ChildNodes, Me.BurstRes)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Writes every gasket result in list order inside one container element tagged with the
        ''' caller's ID. ReadXMLlist expects the child name TunnelGasketResults used here.
        ''' </summary>
        Overloads Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of TunnelGasketResults), ByRef ID As String, Optional ByRef GENNAME As String = "TunnelGasketResultsList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            ' Starts at -1 so the first item gets ID 0: three items get IDs 0, 1 and 2. The
            ' integer is implicitly converted for the string parameter.
            Dim i As Integer = -1
            For Each item In L
                i = i + 1
                item.WriteToXML(w, i, "TunnelGasketResults")
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Rebuilds records from the container's children in document order. The ID attributes are
        ''' not read, and only elements named TunnelGasketResults become records.
        ''' </summary>
        Overloads Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TunnelGasketResults))
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    Case "TunnelGasketResults"
                        Dim item As New TunnelGasketResults
                        item.ReadXML(nd.ChildNodes)
                        L.Add(item)
                End Select
            Next

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Holds one bursting result as public numbers, a text description and an equations object, all
    ''' of which round-trip through WriteToXML and ReadXML.
    ''' </summary>
    Public Class TunnelGaksetBurstingResults
        Public Describe As String
        Public zB As Double
        Public zBU As Double
        Public GroovePressure As Double
        Public GrooveForce As Double
        Public shearLength As Double
        Public shearStressSLS As Double
        Public shearStressULS As Double
        Public vcShearStrength As Double
        Public RAT_vc As Double
        Public AsReq As Double

        ''' <summary>
        ''' Created up front so ReadXML can load into it directly. WriteToXML skips it if it has
        ''' been set to Nothing.
        ''' </summary>
        Public MyXML As New MOD_XmlResults.MyXML_Result

#Region "serialize to XML"
        ''' <summary>
        ''' Each Double is implicitly converted to a string for WriteElementString, so the output
        ''' uses the current culture's number format.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter,
                               ByRef ID As String, Optional ByRef GENNAME As String = "TunnelGasketBurstingResults")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Describe", Describe)
            w.WriteElementString("zB", zB)
            w.WriteElementString("zBU", zBU)
            w.WriteElementString("GroovePressure", GroovePressure)
            w.WriteElementString("GrooveForce", GrooveForce)
            w.WriteElementString("shearLength", shearLength)
            w.WriteElementString("shearStressSLS", shearStressSLS)
            w.WriteElementString("shearStressULS", shearStressULS)
            w.WriteElementString("vcShearStrength", vcShearStrength)
            w.WriteElementString("RAT_vc", RAT_vc)
            w.WriteElementString("AsReq", AsReq)

            ' Only written when present. On reading, an element named MyXML is handed to
            ' MyXML.ReadXML.
            If Me.MyXML IsNot Nothing Then
                Me.MyXML.SaveToXML(w, "Equations", "MyXML")
            End If

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Mirrors WriteToXML by matching each child by local name and implicitly converting its
        ''' text to the field's type. Unknown or missing elements leave fields as they were.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    Case "Describe"
                        Me.Describe = nd.InnerText
                    Case "zB"
                        Me.zB = nd.InnerText
                    Case "zBU"
                        Me.zBU = nd.InnerText
                    Case "GroovePressure"
                        Me.GroovePressure = nd.InnerText
                    Case "GrooveForce"
                        Me.GrooveForce = nd.InnerText
                    Case "shearLength"
                        Me.shearLength = nd.InnerText
                    Case "shearStressSLS"
                        Me.shearStressSLS = nd.InnerText
                    Case "shearStressULS"
                        Me.shearStressULS = nd.InnerText
                    Case "vcShearStrength"
                        Me.vcShearStrength = nd.InnerText
                    Case "RAT_vc"
                        Me.RAT_vc = nd.InnerText
                    Case "AsReq"
                        Me.AsReq = nd.InnerText
                    Case "MyXML"
                        Me.MyXML.ReadXML(nd.ChildNodes)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Writes bursting results to XML
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter,
                               ByRef L As List(Of TunnelGaksetBurstingResults),
                               ByRef ID As String, Optional ByRef GENNAME As String = "TunnelGaksetBurstingResultsList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            Dim i As Integer = -1
            For Each item In L
                i = i + 1
                ' Items are written under the name TunnelGasketBurstingResults, which ReadXMLlist
                ' accepts along with the TunnelGaksetBurstingResults spelling.
                item.WriteToXML(w, i, "TunnelGasketBurstingResults")
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads results from XML
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TunnelGaksetBurstingResults))
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    ' Both spellings are accepted, so lists load under either element name.
                    Case "TunnelGaksetBurstingResults", "TunnelGasketBurstingResults"
                        Dim item As New TunnelGaksetBurstingResults
                        item.ReadXML(nd.ChildNodes)
                        L.Add(item)
                End Select
            Next
        End Sub
#End Region


    End Class

    ''' <summary>
    ''' Holds the hanging-bolt check values for one top panel. GenerateResultsTable lays out a list
    ''' of these for display, and the XML methods round-trip all six fields.
    ''' </summary>
    Public Class TunnelTopPanelHangingBoltResults
        Public BoltTension As Double
        Public BoltShear As Double
        Public BoltTallow As Double
        Public StressCheck As Double
        Public PanelIndex As Integer
        Public PanelSectionName As String
        Sub New()

        End Sub
        ''' <summary>
        ''' Builds a string table indexed as (column, row), with headers in row 0 and one row per
        ''' result in list order. It returns Nothing for an empty list, so callers must handle that
        ''' case.
        ''' </summary>
        Public Shared Function GenerateResultsTable(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef L As List(Of TunnelTopPanelHangingBoltResults)) As String(,)

            Dim n As Integer = L.Count

            If n = 0 Then
                Return Nothing
            End If

            ' Bounds are inclusive, giving five columns (0 to 4) and n + 1 rows. For example,
            ' three results give A(4, 3), with rows 0 to 3.
            Dim A(4, n) As String

            Dim i As Integer = 0
            A(0, i) = "Panel"
            ' The three force headers carry the project's force unit label.
            A(1, i) = "Bolt Tension ULS (" & MyI.UnitF & ")"
            A(2, i) = "Bolt Shear ULS (" & MyI.UnitF & ")"
            A(3, i) = "Bolt strength T.des (" & MyI.UnitF & ")"
            A(4, i) = "Stress check"

            For Each res In L
                i += 1
                A(0, i) = res.PanelSectionName
                ' Forces are rounded to one more decimal than the project's setting and then
                ' implicitly stored as text. For example, RoundF = 2 turns 12.34567 into 12.346.
                A(1, i) = Math.Round(res.BoltTension, MyI.RoundF + 1)
                A(2, i) = Math.Round(res.BoltShear, MyI.RoundF + 1)
                A(3, i) = Math.Round(res.BoltTallow, MyI.RoundF + 1)
                ' The stress check uses three decimals whatever the project setting is.
                A(4, i) = Math.Round(res.StressCheck, 3)
            Next

            Return A
        End Function
#Region "serialize To XML"
        ''' <summary>
        ''' Writes all six fields as child elements. CType to String uses the current culture, which
        ''' matches the CType conversions in ReadXML.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelTopPanelHangingBoltResults")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("BoltTension", CType(BoltTension, String))
            w.WriteElementString("BoltShear", CType(BoltShear, String))
            w.WriteElementString("BoltTallow", CType(BoltTallow, String))
            w.WriteElementString("StressCheck", CType(StressCheck, String))
            w.WriteElementString("PanelIndex", CType(PanelIndex, String))
            w.WriteElementString("PanelSectionName", PanelSectionName)

            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    Case "BoltTension"
                        Me.BoltTension = CType(nd.InnerText, Double)
                    Case "BoltShear"
                        Me.BoltShear = CType(nd.InnerText, Double)
                    Case "BoltTallow"
                        Me.BoltTallow = CType(nd.InnerText, Double)
                    Case "StressCheck"
                        Me.StressCheck = CType(nd.InnerText, Double)
                    Case "PanelIndex"
                        ' CType from String raises InvalidCastException when the text does not
                        ' parse, so a malformed value stops the read partway with earlier fields
                        ' already set.
                        Me.PanelIndex = CType(nd.InnerText, Integer)
                    Case "PanelSectionName"
                        Me.PanelSectionName = nd.InnerText
                End Select
            Next

        End Sub
        Overloads Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter,
                               ByRef L As List(Of TunnelTopPanelHangingBoltResults),
                               ByRef ID As String, Optional ByRef GENNAME As String = "TunnelTopPanelHangingBoltResultsList")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            Dim i As Integer = -1
            For Each item In L
                i = i + 1
                item.WriteToXML(w, i, "TunnelTopPanelHangingBoltResults")
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Only children named TunnelTopPanelHangingBoltResults become records, and they are
        ''' appended to L after any records it already holds.
        ''' </summary>
        Overloads Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of TunnelTopPanelHangingBoltResults))
            '----------------------------
            Dim nd As Xml.XmlNode
            For Each nd In wn
                Select Case nd.LocalName
                    Case "TunnelTopPanelHangingBoltResults"
                        Dim item As New TunnelTopPanelHangingBoltResults
                        item.ReadXML(nd.ChildNodes)
                        L.Add(item)
                End Select
            Next

        End Sub
#End Region
    End Class
End Module
