' Holds the settings that choose how soil layers are defined, saves them to and loads them from
' XML, and builds the geological model in the multi-boring mode. StratigraphyType takes one of the
' three constants, and BoringIndex, ExtrapolationType and RestructureType qualify it.
Imports MathNet.Numerics.Integration

Public Class SoilStratigraphy3DFEM
    Public StratigraphyType As Integer = StratigraphyType_Boring
    Public Const StratigraphyType_Boring As Integer = 0
    Public BoringIndex As Integer = 1
    Public Const StratigraphyType_MultiBorings As Integer = 1

    Public GEOmodel As geologicalModel3D

    Public ExtrapolationType As Integer = 1
    Public RestructureType As Integer = 0


    Public Const StratigraphyType_Volumes As Integer = 2
    Public SoilLayers As FEvolume3D
    Sub New()

    End Sub
    ''' <summary>
    ''' Only the multi-boring type builds anything. The settings and CreateVolumes are reached
    ''' through the project's own instance, so this object is affected only when it is that
    ''' instance.
    ''' </summary>
    Public Sub load()
        If Me.StratigraphyType = StratigraphyType_MultiBorings Then
            Me.GEOmodel = New geologicalModel3D(MOD_3D_Project.Project3D, MOD_3D_Project.Project3D.Borings, MOD_3D_Project.Project3D.SoilStratigraphy3DFEM.ExtrapolationType, MOD_3D_Project.Project3D.SoilStratigraphy3DFEM.RestructureType)
            MOD_3D_Project.Project3D.SoilStratigraphy3DFEM.GEOmodel.CreateVolumes()
        End If

    End Sub

    Public Sub AdjustBoringToMax()
        ' Clamps the index to the last boring: with 3 borings, an index of 5 becomes 2. There is
        ' no lower bound, so an empty boring list gives -1.
        Me.BoringIndex = Math.Min(Me.BoringIndex, MOD_3D_Project.Project3D.Borings.Count - 1)
    End Sub
    Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)
        wn.WriteElementString("StratigraphyType", CStr(Me.StratigraphyType))
        wn.WriteElementString("BoringIndex", CStr(Me.BoringIndex))

        wn.WriteElementString("ExtrapolationType", CStr(Me.ExtrapolationType))
        wn.WriteElementString("RestructureType", CStr(Me.RestructureType))

        wn.WriteEndElement()
    End Sub
    Public Sub ReadXML(ByRef wn1 As System.Xml.XmlNodeList)
        ' Unknown elements are ignored, and absent ones leave their fields unchanged. CInt throws
        ' on text that is not a number.
        For Each xNode As System.Xml.XmlNode In wn1
            Select Case xNode.LocalName
                Case "StratigraphyType"
                    Me.StratigraphyType = CInt(xNode.InnerText)
                Case "BoringIndex"
                    Me.BoringIndex = CInt(xNode.InnerText)
                Case "ExtrapolationType"
                    Me.ExtrapolationType = CInt(xNode.InnerText)
                Case "RestructureType"
                    Me.RestructureType = CInt(xNode.InnerText)
            End Select
        Next

    End Sub

End Class
