Imports System.Xml

Module MOD_ITEM3D_CONNECTOR
    Public Class Item3D_Connector

        ''' <summary>
        ''' A negative value means no connected item, so the default of -1 makes a new connector
        ''' unconnected.
        ''' </summary>
        Public ConnectionItemType As Integer = -1
        Public ConnectionItemTag As String = ""
        ''' <summary>
        ''' Holds one of the two constants below: FIXITY_FULL (0, the default) or FIXITY_PIN (1).
        ''' </summary>
        Public FixityType As Integer = FIXITY_FULL

        Public Const FIXITY_FULL As Integer = 0
        Public Const FIXITY_PIN As Integer = 1

        Public Z As Double

        ''' <summary>
        ''' The new connector gets the tag, type and fixity of this one.
        ''' </summary>
        Function Clone() As Item3D_Connector
            Dim C1 As New Item3D_Connector

            C1.ConnectionItemTag = ConnectionItemTag
            C1.ConnectionItemType = ConnectionItemType
            C1.FixityType = FixityType


            Return C1
        End Function

        ''' <summary>
        ''' Writes an element named GENNAME whose child element names match the cases ReadXML
        ''' handles, so a written connector can be read back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "ITEM3D_CONNECTOR")

            ' Este trozo puede estar contenido en un elemnto padre

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "ID")

            w.WriteElementString("ConnectionItemTag", ConnectionItemTag)
            w.WriteElementString("ConnectionItemType", ConnectionItemType)
            w.WriteElementString("FixityType", FixityType)

            w.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Unrecognised node names are skipped, and absent ones leave the current value. Text is
        ''' converted to Integer implicitly, so non-numeric type or fixity text throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "ConnectionItemTag"
                        ConnectionItemTag = n.InnerText
                    Case "ConnectionItemType"
                        ConnectionItemType = n.InnerText
                    Case "FixityType"
                        FixityType = n.InnerText
                End Select
            Next
        End Sub

        Function ReturnConnectedItem(ByRef P3 As Project3D_Deep)

            If ConnectionItemType < 0 Then Return Nothing

            ' The lookup uses the stored type and tag together.
            Return Project3D.ReturnProjectItem(ConnectionItemType, ConnectionItemTag)

        End Function

    End Class
End Module
