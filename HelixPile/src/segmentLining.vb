Imports System.Xml
''' <summary>
''' One lining layer of a tunnel control segment: its name, the lining section it uses
''' (SectionId, an index into the project's linings), its thickness, and a stiffness factor per
''' stage (1 = full stiffness).
''' </summary>
Public Class segmentLining
    Public Name As String = ""
    Public SectionId As Integer
    Public thickness As Double
    Public stg_StiffnessAdjust() As Double = New Double() {1.0#}

    Public Sub New()
    End Sub
    Public Sub New(ByVal name As String, ByVal sectionId As Integer)
        Me.Name = name
        Me.SectionId = sectionId
    End Sub

    Public Function copyme() As segmentLining
        Dim c As New segmentLining(Name, SectionId) With {.thickness = thickness}
        c.stg_StiffnessAdjust = CType(stg_StiffnessAdjust.Clone(), Double())
        Return c
    End Function

    ''' <summary>One factor per stage; factors already set are kept, new stages get 1.</summary>
    Public Sub redimStg(nstages As Integer)
        Dim old As Integer = If(stg_StiffnessAdjust Is Nothing, 0, stg_StiffnessAdjust.Length)
        ReDim Preserve stg_StiffnessAdjust(Math.Max(nstages, 1) - 1)
        For k As Integer = old To stg_StiffnessAdjust.GetUpperBound(0)
            stg_StiffnessAdjust(k) = 1.0#
        Next
    End Sub

    Public Sub WriteToXML(ByRef v As XmlWriter, ByRef ID As String)
        v.WriteStartElement("segmentLining")
        v.WriteAttributeString("ID", ID)
        v.WriteElementString("Name", Name)
        v.WriteElementString("SectionId", SectionId)
        v.WriteElementString("thickness", thickness)
        For k As Integer = 0 To stg_StiffnessAdjust.GetUpperBound(0)
            v.WriteElementString("stg_StiffnessAdjust", stg_StiffnessAdjust(k))
        Next
        v.WriteEndElement()
    End Sub

    Public Sub ReadFromXML(ByRef xl As XmlNodeList)
        Dim st As New List(Of Double)
        For Each x As XmlNode In xl
            Select Case x.LocalName
                Case "Name" : Name = x.InnerText
                Case "SectionId" : SectionId = CInt(x.InnerText)
                Case "thickness" : thickness = CDbl(x.InnerText)
                Case "stg_StiffnessAdjust" : st.Add(CDbl(x.InnerText))
            End Select
        Next
        If st.Count > 0 Then stg_StiffnessAdjust = st.ToArray()
    End Sub
End Class
