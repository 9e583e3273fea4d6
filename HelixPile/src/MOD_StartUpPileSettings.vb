' Saves and loads one startup setting, an integer pile type, as a small XML file through a single
' shared instance. SaveXMLFile() builds the path from the documents folder, the temporary files
' directory and XMLstartFile, then hands it to the overload that replaces the file. WriteToXML and
' ReadXMLnode mirror the same element layout, so GetFromXML reads back what SaveXMLFile writes.
Imports System.Xml
Module MOD_StartUpPileSettings
    Public XMLstartFile As String = "StartUpPreferences.xml"
    Public MyStartUpPileSettings As StartUpPileSetting = New StartUpPileSetting


    Public Class StartUpPileSetting

        Public StartupPileType As Integer


        Public Sub New()

        End Sub
        Public Sub SaveXMLFile()
            ' TemporaryFilesDirectory is joined straight to the file name with no separator added
            ' between them.
            Dim myFile1 As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + XMLstartFile
            SaveXMLFile(myFile1)
        End Sub

        Public Sub SaveXMLFile(myFile1 As String)
            ' Any delete failure, including a missing file, is ignored so that writing still goes
            ' ahead.
            Try
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception

            End Try


            Dim w As XmlTextWriter = New XmlTextWriter(myFile1, System.Text.Encoding.UTF8)
            w.WriteStartDocument(True)

            WriteToXML(w, "ALL")
            w.WriteEndDocument()
            w.Close()
        End Sub

        Public Sub GetFromXML(ByRef WorkingDir As String)
            IsCalculated = False
            Dim mnodelist As XmlNodeList = ReturnXmlNodeList(WorkingDir, "/StartUpPileSetting")
            For Each XN0 As XmlNode In mnodelist
                Select Case XN0.LocalName
                    Case "StartUpPileSetting"
                        ' Only the first child is read, which is the StartUpPileSettings element
                        ' that WriteToXML writes directly inside the root.
                        ReadXMLnode(XN0.ChildNodes(0))
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Layout: StartUpPileSetting with a Version attribute, containing StartUpPileSettings with
        ''' an ID attribute, which holds StartupPileType.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("StartUpPileSetting")
            w.WriteAttributeString("Version", My.Application.Info.Version.ToString)

            w.WriteStartElement("StartUpPileSettings")
            w.WriteAttributeString("ID", ID)


            w.WriteElementString("StartupPileType", CStr(StartupPileType))


            w.WriteEndElement()
            w.WriteEndElement()

        End Sub
        Public Sub ReadXMLnode(ByRef XL As Xml.XmlNode)

            ' Child elements with other names are skipped, and CInt throws if the text is not
            ' numeric.
            For Each XN1 As XmlNode In XL.ChildNodes
                Select Case XN1.LocalName
                    Case "StartupPileType"
                        StartupPileType = CInt(XN1.InnerText)

                End Select
            Next


        End Sub

        Public Function SetFileExists() As Boolean
            ' This is the same path that SaveXMLFile() writes to.
            Dim myFile As String = GetDeepEXDocumentsFolder() + "\" + TemporaryFilesDirectory + XMLstartFile
            Return My.Computer.FileSystem.FileExists(myFile)
        End Function

    End Class

End Module
