' Restores a wall segment's settings from XML and provides shared helpers that write and read its
' item definitions, single wall items and vertices. ReadXML goes through the child nodes by local
' name. It converts text with CInt, CBool and CDbl, and hands nested elements to the reader of the
' matching type. A segment's item definitions are stored as one serialized string. WallItemDx and
' Vertex are written as element trees whose tag names must match the Select Case labels on the
' read side, so the writers and readers have to change together.
Imports System.Math
Imports System.Xml
Imports ClipperLib
Imports MitaRen
Imports GeometRi
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_BracingLine3D
Imports HelixPile.MOD_GeneralSection
Imports HelixPile.MOD_Perimeters3D
Imports HelixPile.MOD_SPW
Imports HelixPile.MOD_StageItemActive
Imports HelixPile.MOD_Tunnels
Imports HelixPile.MOD_WallLoad3D
Imports HelixPile.MOD_Workflow
Imports Microsoft.Office.Interop
Imports MOD_HP_general
Imports MOD_Perimeters2D
Imports MOD_SurCharges3D
Imports OfficeOpenXml
Partial Module MOD_WallPerimeters

    Partial Public Class WallSegment


        ''' <summary>
        ''' The stage manager and Cuts list are replaced first, so values from an earlier read are
        ''' not kept. Fields with no matching element keep their current values, and unknown
        ''' elements are ignored. Malformed text makes the CInt, CBool or CDbl conversion throw,
        ''' which ends the whole read.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As Xml.XmlNodeList, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            StageManager = New ItemActiveStateManager
            Cuts = New List(Of SectionForExtraction)

            For Each Nx As Xml.XmlNode In wn1
                Dim Nam As String = Nx.LocalName
                Select Case Nam
                    Case "Name" : Name = Nx.InnerText
                    Case "Tag" : Tag = Nx.InnerText

                    ' StartPT and EndPT must already exist, because their own readers fill them in
                    ' place.
                    Case "StartPT" : StartPT.ReadXML(Nx.ChildNodes)
                    Case "EndPT" : EndPT.ReadXML(Nx.ChildNodes)

                    ' These flat elements write straight onto the existing start and end point
                    ' objects, bypassing the point readers used above.
                    Case "N1" : StartPT.N1 = CInt(Nx.InnerText)
                    Case "IsVar1" : StartPT.IsVAR = CBool(Nx.InnerText)

                    Case "N2" : EndPT.N1 = CInt(Nx.InnerText)
                    Case "IsVar2" : EndPT.IsVAR = CBool(Nx.InnerText)


                    Case "L1" : L1 = CDbl(Nx.InnerText)
                    Case "L2" : L2 = CDbl(Nx.InnerText)
                    Case "ToeType" : ToeType = CInt(Nx.InnerText)
                    Case "UseCustomDS" : UseCustomDS = CBool(Nx.InnerText)
                    Case "DSindex" : DSindex = CInt(Nx.InnerText)
                    ' A negative stored index is clamped, so -1 is read as 0.
                    Case "WallIndex" : WallIndex = CInt(Nx.InnerText) : If WallIndex < 0 Then WallIndex = 0


                    Case "UseIndividualElements" : UseIndividualElements = CBool(Nx.InnerText)
                    ' The segment itself and the project are passed on, because the nested string
                    ' is applied to this segment through UpdateSegmentDxFromXMLstring.
                    Case "Items" : ReadWallSegmentDXtoXML(Nx.ChildNodes, Me, P3)
                    Case "BracingLines" : BracingLine3D.ReadXMLlist(Nx.ChildNodes, BracingLines)
                    Case "ArchMode" : ArchMode = CInt(Nx.InnerText)

                    Case "ConsiderArchOnStart" : ConsiderArchOnStart = CBool(Nx.InnerText)
                    Case "ConsiderArchOnEnd" : ConsiderArchOnEnd = CBool(Nx.InnerText)
                    Case "ArchPercentAtCorner" : ArchPercentAtCorner = CDbl(Nx.InnerText)
                    Case "ArchPercentAtCenter" : ArchPercentAtCenter = CDbl(Nx.InnerText)
                    Case "ArchUser_aByH" : ArchUser_aByH = CDbl(Nx.InnerText)
                    Case "LinkedDSpassWorstLoad" : LinkedDSpassWorstLoad = CBool(Nx.InnerText)
                    Case "DoNotLinkToDesignSection" : DoNotLinkToDesignSection = CBool(Nx.InnerText)

                    Case "WallSectionTag" : WallSectionTag = Nx.InnerText
                    Case "WallSectionIndex" : WallSectionIndex = CInt(Nx.InnerText)

                    Case "AllignWithNodes" : AllignWithNodes = CInt(Nx.InnerText)

                    ' This fills the fresh manager created at the top of the method, not one left
                    ' from earlier.
                    Case "StageManager" : StageManager.ReadXML(Nx.ChildNodes)

                    Case "UseCustomElevationStart" : UseCustomElevationStart = CBool(Nx.InnerText)
                    Case "StartElevation" : StartElevation = CDbl(Nx.InnerText)
                    Case "EndElevation" : EndElevation = CDbl(Nx.InnerText)

                    Case "OverrideInterface" : OverrideInterface = CBool(Nx.InnerText)
                    Case "UserInterface" : UserInterface = CDbl(Nx.InnerText)

                    ' Both this flat element and the FEMconnectStart block further down write into
                    ' the same FEMConnectStart object.
                    Case "ConnectionStartFixityType" : FEMConnectStart.TYPE = CInt(Nx.InnerText)
                    Case "ConnectionEndFixityType" : FEMConnectEND.TYPE = CInt(Nx.InnerText)

                    ' SEGS and MyAreaLoads get new lists before they are filled, so stored entries
                    ' replace any existing ones. Cuts is filled into the list created at the start
                    ' of this method.
                    Case "SEGS" : SEGS = New List(Of WallElement3D) : WallElement3D.ReadXMLlist(Nx.ChildNodes, SEGS)
                    Case "MyAreaLoads" : MyAreaLoads = New List(Of WallAreaLoad3D) : WallAreaLoad3D.ReadXMLlist(Nx.ChildNodes, MyAreaLoads)
                    Case "Cuts" : If Cuts IsNot Nothing Then SectionForExtraction.ReadXMLlist(Nx.ChildNodes, Cuts)

                    Case "FEM_MODEL_APPROACH" : FEM_MODEL_APPROACH = CInt(Nx.InnerText)

                    Case "FEMconnectStart" : FEMConnectStart.ReadXML(Nx.ChildNodes)
                    Case "FEMconnectEnd" : FEMConnectEND.ReadXML(Nx.ChildNodes)
                    Case "IgnoreLagging" : IgnoreLagging = CBool(Nx.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes an element named GENNAME with an ID attribute. Its only child is a retstring
        ''' element holding the whole object as a single-line XML string from
        ''' Utilities.XML.ExportToSingleLineXmlString.
        ''' </summary>
        Public Shared Sub WriteWallSegmentDXtoXML(ByRef wn As Xml.XmlWriter, ByRef wi As WallSegmentDx, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim retstring As String = Utilities.XML.ExportToSingleLineXmlString(wi)
            wn.WriteElementString("retstring", retstring)
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Only retstring children are used. Each one is applied to SEG through
        ''' UpdateSegmentDxFromXMLstring with False, so several such children would be applied one
        ''' after another.
        ''' </summary>
        Public Shared Sub ReadWallSegmentDXtoXML(ByRef wn As Xml.XmlNodeList, ByRef SEG As WallSegment, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            For Each Nx As Xml.XmlNode In wn
                Dim Nam As String = Nx.LocalName
                Select Case Nam
                    Case "retstring"
                        Dim retstring As String = Nx.InnerText
                        SEG.UpdateSegmentDxFromXMLstring(retstring, False, P3)

                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes the three vertices as child elements, each with the ID "dim", followed by scalar
        ''' fields converted with CStr. The element names must match the Case labels in
        ''' ReadWallItemDXtoXML.
        ''' </summary>
        Public Shared Sub WriteWallItemDXtoXML(ByRef wn As Xml.XmlWriter, ByRef wi As WallItemDx, ByRef GENNAME As String, ByRef ID As String)


            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            WriteVertexDXtoXML(wn, wi.Dimension, "Dimension", "dim")
            WriteVertexDXtoXML(wn, wi.RelativePosition, "RelativePosition", "dim")
            WriteVertexDXtoXML(wn, wi.InitialOffsetFromReference, "InitialOffsetFromReference", "dim")

            ' CStr turns a Boolean into "True" or "False", which CBool reads back on load.
            wn.WriteElementString("IsAlternate", CStr(wi.isAlternate))
            wn.WriteElementString("IsDisabled", CStr(wi.isDisabled))
            wn.WriteElementString("IsLast", CStr(wi.isLast))
            wn.WriteElementString("IsManuallyModified", CStr(wi.isManuallyModified))
            wn.WriteElementString("IsRelativeTo", CStr(wi.isRelativeTo))
            wn.WriteElementString("LayerTag", CStr(wi.LayerTag))

            wn.WriteElementString("LocalIndex", CStr(wi.LocalIndex))
            wn.WriteElementString("UseLocalDef", CStr(wi.useLocalDef))
            wn.WriteElementString("Name", CStr(wi.Name))

            wn.WriteElementString("RelativeItemTag", CStr(wi.RelativeItemTag))
            wn.WriteElementString("SingleTemplateIndex", CStr(wi.SingleTemplateIndex))
            wn.WriteElementString("Tag", CStr(wi.Tag))
            wn.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Fills an existing WallItemDx field by field. Elements that are absent leave their fields
        ''' unchanged.
        ''' </summary>
        Public Shared Sub ReadWallItemDXtoXML(ByRef wn1 As Xml.XmlNodeList, ByRef wi As WallItemDx)
            For Each Nx As Xml.XmlNode In wn1
                Dim Nam As String = Nx.LocalName
                Select Case Nam

                    ' ReadVertexDXtoXML takes the vertex ByRef, so a Nothing vertex can be created
                    ' there and handed back to the item.
                    Case "Dimension" : ReadVertexDXtoXML(Nx.ChildNodes, wi.Dimension)
                    Case "RelativePosition" : ReadVertexDXtoXML(Nx.ChildNodes, wi.RelativePosition)
                    Case "InitialOffsetFromReference" : ReadVertexDXtoXML(Nx.ChildNodes, wi.InitialOffsetFromReference)

                    Case "IsAlternate" : wi.isAlternate = CBool(Nx.InnerText)
                    Case "IsDisabled" : wi.isDisabled = CBool(Nx.InnerText)
                    Case "IsLast" : wi.isLast = CBool(Nx.InnerText)
                    Case "IsManuallyModified" : wi.isManuallyModified = CBool(Nx.InnerText)
                    Case "IsRelativeTo" : wi.isRelativeTo = CInt(Nx.InnerText)

                    Case "LayerTag" : wi.LayerTag = Nx.InnerText
                    Case "LocalIndex" : wi.LocalIndex = CInt(Nx.InnerText)
                    Case "UseLocalDef" : wi.useLocalDef = CBool(Nx.InnerText)
                    Case "Name" : wi.Name = Nx.InnerText
                    Case "RelativeItemTag" : wi.RelativeItemTag = Nx.InnerText
                    Case "SingleTemplateIndex" : wi.SingleTemplateIndex = CInt(Nx.InnerText)
                    Case "Tag" : wi.Tag = Nx.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes x, y and z as text with CStr. CStr and the CDbl used on read both follow the
        ''' current culture, so a file written under one decimal separator may not read back under
        ''' another.
        ''' </summary>
        Public Shared Sub WriteVertexDXtoXML(ByRef wn As Xml.XmlWriter, ByRef wi As Vertex, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("x", CStr(wi.x))
            wn.WriteElementString("y", CStr(wi.y))
            wn.WriteElementString("z", CStr(wi.z))

            wn.WriteEndElement()
        End Sub

        Public Shared Sub ReadVertexDXtoXML(ByRef wn As Xml.XmlNodeList, ByRef wi As Vertex)
            ' A missing vertex is created here, and the ByRef parameter passes the new object back
            ' to the caller before any coordinate is set.
            If wi Is Nothing Then wi = New Vertex
            For Each Nx As Xml.XmlNode In wn
                Dim Nam As String = Nx.LocalName
                Select Case Nam
                    Case "x" : wi.x = CDbl(Nx.InnerText)
                    Case "y" : wi.y = CDbl(Nx.InnerText)
                    Case "z" : wi.z = CDbl(Nx.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Gives the drawing offset from the AllignWithNodes setting and the wall width. For a
        ''' width of 0.6, mode 0 gives -0.3 and mode 2 gives 0.3. Mode 1 and any other value give 0.
        ''' </summary>
        Public Function ReturnOffSetForDrawing(ByRef WallWidth As Double) As Double
            Select Case AllignWithNodes
                Case 0 : Return -0.5 * WallWidth
                Case 1 : Return 0
                Case 2 : Return 0.5 * WallWidth
                Case Else : Return 0
            End Select
        End Function


    End Class

End Module
