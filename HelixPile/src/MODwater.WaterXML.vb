Imports System.Xml
Partial Module MODwater
    ''' <summary>Design-section water element: a "Water" element holding the ground water (WriteGroundWaterToXML).</summary>
    Public Sub WaterToXML(ByRef w As XmlWriter, ByRef GWT As GroundWater, ByVal ID As String)
        w.WriteStartElement("Water")
        w.WriteAttributeString("ID", ID)
        WriteGroundWaterToXML(w, GWT, "GWT")
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Reads a "Water" element written by WaterToXML into GWT. Per-stage water (WL) is kept with
    ''' the stages and not written here, so WL and DS are left as they are.
    ''' </summary>
    Public Sub WaterFromXML(ByRef XL As XmlNode, ByRef GWT As GroundWater, ByRef DS As MOD_DesignSection.DesignSection, ByRef WL As List(Of GroundWaterStageData))
        For Each n As XmlNode In XL.ChildNodes
            If n.LocalName = "GroundWater" Then ReadGroundWaterXML(n.ChildNodes, GWT)
        Next
    End Sub
End Module
