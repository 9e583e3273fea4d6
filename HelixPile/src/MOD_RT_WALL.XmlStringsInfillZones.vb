' Converts RT_Wall's collections to and from XML text. readXMLString rebuilds Piles from a
' FootingPiles document. WriteInfillZonesXMLstring turns InfillZones into an indented InfillZones
' document, and readXMLStringInfillZones rebuilds InfillZones from such text. Both readers parse
' the whole string first, then clear the target list and add one new item per matching child
' element, leaving each item's fields to that item's own read method. All three catch exceptions
' and report failure through their return value.
Imports DevExpress
Imports System.Xml
Imports System.Text
Imports System.IO
Imports MathNet.Numerics.Distributions
Imports DeepEx
Imports DevExpress.Web.ASPxScheduler.Internal
Imports DevExpress.Export.Xl
Imports System.Math
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.Integration
Imports System.Windows.Forms.DataVisualization
Imports devDept.Geometry
Imports HelixPile.MOD_SoilParameters
Imports HelixPile.MOD_QuayWallOptions

Partial Module MOD_RT_WALL

    Partial Class RT_Wall

        ''' <summary>
        ''' Returns False on any parse or item-read error, and True otherwise, even when no
        ''' FootingPile element is found.
        ''' </summary>
        Public Function readXMLString(ByRef xml As String) As Boolean
            Dim txtReader As XmlReader

            Try
                txtReader = XmlReader.Create(New StringReader(xml))
                Dim myDoc As New XmlDocument
                myDoc.Load(txtReader)
                ' The absolute path matches only a root element named FootingPiles, so the list
                ' holds zero or one node; any other root leaves Piles empty.
                Dim myNodeList As XmlNodeList = myDoc.SelectNodes("/FootingPiles")
                ' Clearing comes after Load, so malformed text leaves the existing piles as they
                ' were; an exception inside the loop leaves only the piles added so far.
                Piles.Clear()
                For Each myNode As XmlNode In myNodeList
                    Select Case myNode.LocalName
                        Case "FootingPiles"
                            For Each subnode As Xml.XmlNode In myNode.ChildNodes
                                Select Case subnode.LocalName
                                    Case "FootingPile"
                                        Dim xLayer As New FootingPile
                                        ' Children with other names are skipped; each FootingPile
                                        ' node is passed whole to its reader.
                                        xLayer.ReadFromXML(subnode)
                                        Piles.Add(xLayer)
                                End Select
                            Next

                    End Select
                Next
                txtReader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function


        ''' <summary>
        ''' write the InfillZones of the Quay Wall 
        ''' to xml-string
        ''' </summary>
        Public Function WriteInfillZonesXMLstring() As String
            Dim myString As New StringBuilder
            Try
                Dim mySettings As New XmlWriterSettings
                mySettings.Indent = True
                mySettings.IndentChars = vbTab
                mySettings.Encoding = New UTF8Encoding
                Dim txtWriter As XmlWriter = Xml.XmlWriter.Create(myString, mySettings)
                txtWriter.WriteStartElement("InfillZones")
                txtWriter.WriteAttributeString("Version", MyVersion)
                ' Each zone receives its position in the list along with the writer.
                For i = 0 To InfillZones.Count - 1
                    InfillZones(i).WriteToXML(txtWriter, i)
                Next
                txtWriter.WriteEndElement()
                txtWriter.Flush()
                ' Closing ends the root element and pushes any buffered text into myString before
                ' ToString reads it.
                txtWriter.Close()
            Catch ex As Exception
                ' An empty string tells the caller that writing failed.
                Return ""
            End Try

            Return myString.ToString

        End Function

        Public Function readXMLStringInfillZones(ByRef xml As String) As Boolean
            Dim txtReader As XmlReader

            Try
                txtReader = XmlReader.Create(New StringReader(xml))
                Dim myDoc As New XmlDocument
                myDoc.Load(txtReader)
                ' As with piles, only a root named InfillZones matches, and InfillZones is cleared
                ' only after the text has parsed.
                Dim myNodeList As XmlNodeList = myDoc.SelectNodes("/InfillZones")
                InfillZones.Clear()
                For Each myNode As XmlNode In myNodeList
                    Select Case myNode.LocalName
                        Case "InfillZones"
                            For Each subnode As Xml.XmlNode In myNode.ChildNodes
                                Select Case subnode.LocalName
                                    Case "InfillZone"
                                        Dim xLayer As New InfillZone
                                        ' The zone reader receives the element's child nodes
                                        ' rather than the element itself, so attributes on
                                        ' InfillZone are not passed in.
                                        xLayer.ReadXML(subnode.ChildNodes)
                                        InfillZones.Add(xLayer)
                                End Select
                            Next

                    End Select
                Next
                txtReader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

    End Class


End Module
