' Reads and writes the project's CPT logs in two ways. The first is a line-based text stream
' parsed with a shared cursor. The second is an import: a native routine is called with an output
' path, and the XML file found at that path is then parsed into CPTlog objects. CPTFromString and
' CPTToString are mirror images, so the header, the count written as Count - 1, the per-log blocks
' and the footer must stay in the same order in both. ImportFile runs the interactive import: it
' picks the output path, calls the native routine, asks whether to replace or append, then hands
' the file to ReadXMLcpt and lists the result.
Partial Module MOD_ImportCPT

    ''' <summary>
    ''' Folder used to build the default output path "&lt;folder&gt;\temporary" when the user
    ''' declines to pick a file.
    ''' </summary>
    Public ImportCPTdirectory As String
    ''' <summary>
    ''' Native entry point called by ImportFile; the XML read that follows expects its result at
    ''' OutputPath.
    ''' </summary>
    Private Declare Sub ExportCPTLog Lib "geologismiki.dll" (ByVal OutputPath As String, ByVal InputFile As String, ByVal AutoSelect As Boolean)

    Public Show_CPT_SBTN As Boolean = True

    ''' <summary>
    ''' Used only as the title prefix of the Italian-language message boxes.
    ''' </summary>
    Private MyProgName As String = "DeepEX"


    ''' <summary>
    ''' n is a cursor into e that each GetTextToCharNew call and each CPTlog.FromString advances, so
    ''' the order of reads here must match the order CPTToString writes. MyCPT is always emptied
    ''' first, so existing logs are replaced and never merged.
    ''' </summary>
    Public Sub CPTFromString(ByRef e As String, ByRef MyCPT As List(Of CPTlog), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)
        'ON INPUT ALL CPT DATA AS A SINGLE STRING
        GetTextToCharNew(e, n) ' "*BEGIN DATA ABOUT CPT SOILS
        Dim i As Integer


        ' The second token is the highest index, not the count. For example, "2" reads three logs
        ' (indices 0 to 2), and "-1" reads none.
        Dim iend As Integer = GetTextToCharNew(e, n)


        ' ALL CPTS DELETED
        MyCPT.Clear()


        If iend >= 0 Then
            For i = 0 To iend
                ' Each log is built with unit argument 1, whatever the caller's unit system;
                ' FromString then fills it from the stream.
                Dim Temp As New CPTlog(1)
                Temp.FromString(e, n, DIVS, MyVER)
                MyCPT.Add(Temp)
            Next
            ' ON INPUT ERROR ALL CPTS DELETED
        Else
            Try
                MyCPT.Clear()
            Catch ex As Exception

            End Try

        End If
        ' Consumes the end marker even when no logs were read, so the cursor lands after this
        ' block for the next reader.
        GetTextToCharNew(e, n) '"*END CPT LOG
        Return
    End Sub

    ''' <summary>
    ''' Writes the block that CPTFromString reads back. The function name itself is the accumulator
    ''' and starts as Nothing, which concatenation treats as empty.
    ''' </summary>
    Public Function CPTToString(ByRef MyCPT As List(Of CPTlog), ByRef DIVS As String, ByVal MyVER As Double) As String


        CPTToString += "*START DATA FOR ADDITIONAL CPTS" & vbNewLine


        Dim i As Integer
        Dim e As String
        Dim iend As Integer
        Try
            ' A Nothing list throws here and is written as -1, the same as an empty list, so the
            ' reader then loads no logs.
            iend = MyCPT.Count - 1
        Catch ex As Exception
            iend = -1
        End Try
        ' Writes Count - 1, because the reader loops 0 To iend; three logs write "2".
        CPTToString = CPTToString & iend & vbNewLine 'NUMBER OF CPT TO EXPORT

        If iend >= 0 Then
            For i = 0 To iend
                e = MyCPT(i).ToString(DIVS, MyVER)
                CPTToString += e
            Next
        End If

        CPTToString += "*END DATA FOR ADDITIONAL CPTS" & vbNewLine

        Return CPTToString
    End Function


    Partial Public Class ImportCPT

        ''' <summary>
        ''' Returns True only if every step finishes. Cancelling the save dialog exits early with
        ''' False, and any exception is shown as a message box and also yields False. LangNumber = 1
        ''' selects the Italian prompts; any other value selects the English ones.
        ''' </summary>
        Public Function ImportFile(ByRef CPTlogs As List(Of CPTlog), ByRef MyI As ProjectInformation) As Boolean
            Dim PASS As String
            ImportFile = False

            Try
                Dim save1 As New SaveFileDialog
                Dim FileToOpen As String
                FileToOpen = "C:\ZalreRel\05 Ventures\DeepParatie_Development\25 Geologismiki\TestOut"

                If Not LangNumber = 1 Then

                    If MsgBox(Prompt:="Would you like to select the Output file " & _
                        "(recommend select no)?", buttons:=MsgBoxStyle.YesNo, _
                        Title:="Option: Select output file for CPT") = _
                        MsgBoxResult.Yes Then
                        'If my output shall be selected:

                        save1.Filter = " XML Files (*.XML)|*.XML"
                        save1.AddExtension = True

                        ' Only OK proceeds; any other dialog result leaves without running the
                        ' import.
                        If save1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Else
                            Exit Function

                        End If
                        FileToOpen = save1.FileName
                    Else
                        'Case no:
                        FileToOpen = ImportCPTdirectory & "\" & "temporary"
                    End If

                Else

                    If MsgBox(Prompt:="Si desidera modificare il percorso in cui verrà salvato il file di output " & _
                        "(consigliato: no)?", buttons:=MsgBoxStyle.YesNo, _
                        Title:=MyProgName & ": Avviso") = MsgBoxResult.Yes Then
                        'If my output shall be selected:
                        save1.Filter = " XML Files (*.XML)|*.XML"
                        save1.AddExtension = True

                        If save1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Else
                            Exit Function

                        End If
                        FileToOpen = save1.FileName
                    Else
                        'Case no:
                        FileToOpen = ImportCPTdirectory & "\" & "temporary"
                    End If

                End If


                ' Errors from the library are passed to the outer handler. The read below then uses
                ' the file at FileToOpen, and a missing file throws into the outer handler.
                ExportCPTLog(FileToOpen, PASS, True)


                ' The text is only for the message box; the Yes/No answer becomes ReadXMLcpt's
                ' reset flag, with Yes clearing the existing logs before the imported ones are
                ' added.
                Dim MsgStr As String
                If LangNumber = 1 Then
                    MsgStr = "Si desidera cancellare tutte le prove CPT?" & vbNewLine
                    MsgStr = MsgStr & "YES: sostituisce le prove CPT archiviate con quella importata." & vbNewLine
                    MsgStr = MsgStr & "NO: aggiunge la prova CPT importata a quelle archiviate." & vbNewLine
                Else
                    MsgStr = "Would you like to Reset all CPT logs?" & vbNewLine
                    MsgStr = MsgStr & "YES: Deletes current CPT logs and replaces them with imported CPT logs." & vbNewLine
                    MsgStr = MsgStr & "NO: Adds imported CPT logs to current CPT logs." & vbNewLine
                End If

                If LangNumber = 1 Then
                    If MsgBox(Prompt:=MsgStr, buttons:=MsgBoxStyle.YesNo, _
                              Title:=MyProgName & ": Avviso") = _
                              MsgBoxResult.Yes Then
                        ReadXMLcpt(FileToOpen, CPTlogs, True, MyI)

                    Else
                        ReadXMLcpt(FileToOpen, CPTlogs, False, MyI)

                    End If

                Else

                    If MsgBox(Prompt:=MsgStr, buttons:=MsgBoxStyle.YesNo, _
                          Title:="Option: Reset CPT logs?") = _
                          MsgBoxResult.Yes Then
                        ReadXMLcpt(FileToOpen, CPTlogs, True, MyI)
                    Else
                        ReadXMLcpt(FileToOpen, CPTlogs, False, MyI)
                    End If

                End If

                If LangNumber = 1 Then
                    MsgStr = "Lista di prove CPT" & vbNewLine
                Else
                    MsgStr = "List of CPT logs" & vbNewLine
                End If
                ' Lists the whole collection after the read, so when the user chose to append, the
                ' previously stored logs appear as well.
                For Each C In CPTlogs
                    If LangNumber = 1 Then
                        MsgStr = MsgStr & C.Name & ", Punti: " & C.Number_of_Samples & vbNewLine
                    Else
                        MsgStr = MsgStr & C.Name & ", Points: " & C.Number_of_Samples & vbNewLine
                    End If
                Next
                MsgBox(MsgStr)

                ImportFile = True

            Catch ex As Exception

                MsgBox(ex.ToString)
            End Try

        End Function

        ''' <summary>
        ''' Walks only the direct children of XL. Each child whose local name is CPTlog becomes a
        ''' new log through ReadFromXML and is appended, and all other children are ignored. cptlogs
        ''' is never cleared, so repeated calls accumulate.
        ''' </summary>
        Public Shared Sub ImportCptFromGeo(ByRef XL As Xml.XmlNode, ByRef cptlogs As List(Of CPTlog), ByRef UnitsSystem As Integer)


            For Each nd As Xml.XmlNode In XL.ChildNodes

                Dim Name As String = nd.LocalName

                Select Case Name

                    Case "CPTlog"
                        Dim CL As CPTlog = New CPTlog(UnitsSystem)
                        CL.ReadFromXML(nd)
                        cptlogs.Add(CL)

                End Select


            Next


        End Sub

        ''' <summary>
        ''' Parses the file in document order with a streaming reader and collects complete logs
        ''' into newCPTs. MyCPTs is touched only after the whole file has been read, so an exception
        ''' partway leaves the caller's list unchanged.
        ''' </summary>
        Public Sub ReadXMLcpt(ByVal FileToOpen1 As String, ByRef MyCPTs As List(Of CPTlog), ByRef OptionResetCPTs As Boolean, ByRef MyI As ProjectInformation)

            Dim xmlDoc As New Xml.XmlDocument
            ' With no resolver, no external resources referenced by the document are fetched.
            xmlDoc.XmlResolver = Nothing

            ' Loading the whole document first makes a missing or malformed file throw before
            ' anything is parsed or added.
            xmlDoc.Load(FileToOpen1)

            Dim x As System.Xml.XmlNodeList
            x = xmlDoc.GetElementsByTagName("CPT_Logs")
            Dim sVal As String
            Dim i_samp As Integer
            Dim i_cpt As Integer
            Dim i As Integer
            Dim MyCPT As New CPTlog(MyI.UnitSystem)
            Dim newCPTs As New List(Of CPTlog)


            ' Second pass over the same file as a forward-only stream; the field mapping below
            ' depends on element order.
            Dim textReader As New Xml.XmlTextReader(FileToOpen1)
            textReader.XmlResolver = Nothing
            Dim xmlTxtReader As Xml.XmlReader = textReader

            Try
            While xmlTxtReader.Read()

                Select Case xmlTxtReader.NodeType

                    Case Xml.XmlNodeType.XmlDeclaration
                        Dim uu As String = xmlTxtReader.ToString

                    Case Xml.XmlNodeType.Entity
                        Dim uu As String = xmlTxtReader.ToString

                    Case Xml.XmlNodeType.EndEntity
                        Dim uu As String = xmlTxtReader.ToString

                    Case Xml.XmlNodeType.Element

                        'Element
                        Dim xx1 As String = xmlTxtReader.Name.ToString

                        If xx1 = "CPT-01" Then
                            Dim M As String = "CPT-01"
                            Dim uuu As String = "CPT-01"
                        End If


                        If xx1 = "CPT-02" Then
                            Dim M As String = "CPT-02"
                            Dim uuu As String = "CPT-02"
                        End If

                        ' Remembers the most recent start element, so the next Text node is
                        ' assigned to the field of that name.
                        sVal = xx1


                    Case Xml.XmlNodeType.Text
                        'Display the text in each element
                        Dim sVal2 As String = xmlTxtReader.Value.ToString
                        Select Case sVal
                            Case "CPT_Logs"

                            Case "Number_of_Samples"
                                ' The text is converted to the numeric property implicitly, and
                                ' text that cannot convert throws. The sample array is then sized
                                ' to the count, and i_cpt is reset so the next StartDepth fills
                                ' index 0.
                                MyCPT.Number_of_Samples = sVal2

                                i_samp = MyCPT.Number_of_Samples - 1
                                i_cpt = -1
                                ReDim Preserve MyCPT.Samples(i_samp)
                            Case "Test_Depth"
                                MyCPT.Test_Depth = sVal2
                            Case "GWT"
                                MyCPT.WaterDepth = sVal2
                            Case "Units"
                                MyCPT.Units = sVal2

                            Case "StartDepth"
                                ' StartDepth opens a new sample, so it must come before that
                                ' sample's other fields; a field arriving earlier would write into
                                ' the previous sample or hit index -1.
                                i_cpt = i_cpt + 1
                                MyCPT.Samples(i_cpt) = New CPTlogPoint
                                MyCPT.Samples(i_cpt).StartDepth = sVal2
                            Case "EndDepth"
                                MyCPT.Samples(i_cpt).EndDepth = sVal2

                            Case "Color"
                                MyCPT.Samples(i_cpt).Color = sVal2
                            Case "MeanQt"
                                MyCPT.Samples(i_cpt).MeanQt = sVal2
                            Case "StdDevQt"
                                MyCPT.Samples(i_cpt).StdDevQt = sVal2

                            Case "MeanFriction"
                                MyCPT.Samples(i_cpt).MeanFriction = sVal2
                            Case "StdDevFriction"
                                MyCPT.Samples(i_cpt).StdDevFriction = sVal2

                            Case "MeanIc"
                                MyCPT.Samples(i_cpt).MeanIc = sVal2
                            Case "SBTn"
                                MyCPT.Samples(i_cpt).SBTn = sVal2
                            Case "SBTnDescription"
                                MyCPT.Samples(i_cpt).SBTnDescription = sVal2

                            Case "MeanKsbt"
                                MyCPT.Samples(i_cpt).MeanKsbt = sVal2
                            Case "StdDevKsbt"
                                MyCPT.Samples(i_cpt).StdDevKsbt = sVal2

                            Case "MeanN60"
                                MyCPT.Samples(i_cpt).MeanN60 = sVal2
                            Case "StdDevN60"
                                MyCPT.Samples(i_cpt).StdDevN60 = sVal2

                            Case "MeanEs"
                                MyCPT.Samples(i_cpt).MeanEs = sVal2
                            Case "StdDevEs"
                                MyCPT.Samples(i_cpt).StdDevEs = sVal2

                            Case "MeanDr"
                                MyCPT.Samples(i_cpt).MeanDr = sVal2
                            Case "StdDevDr"
                                MyCPT.Samples(i_cpt).StdDevDr = sVal2

                            Case "MeanPhi"
                                MyCPT.Samples(i_cpt).MeanPhi = sVal2
                            Case "StdDevPhi"
                                MyCPT.Samples(i_cpt).StdDevPhi = sVal2

                            Case "MeanM"
                                MyCPT.Samples(i_cpt).MeanM = sVal2
                            Case "StdDevM"
                                MyCPT.Samples(i_cpt).StdDevM = sVal2

                            Case "MeanG0"
                                MyCPT.Samples(i_cpt).MeanG0 = sVal2
                            Case "StdDevG0"
                                MyCPT.Samples(i_cpt).StdDevG0 = sVal2

                            Case "MeanSu"
                                MyCPT.Samples(i_cpt).MeanSu = sVal2
                            Case "StdDevSu"
                                MyCPT.Samples(i_cpt).StdDevSu = sVal2

                            Case "MeanSuRatio"
                                MyCPT.Samples(i_cpt).MeanSuRatio = sVal2
                            Case "StdDevSuRatio"
                                MyCPT.Samples(i_cpt).StdDevSuRatio = sVal2

                            Case "MeanOCR"
                                MyCPT.Samples(i_cpt).MeanOCR = sVal2
                            Case "StdDevOCR"
                                MyCPT.Samples(i_cpt).StdDevOCR = sVal2

                            Case "MeanGamma"
                                MyCPT.Samples(i_cpt).MeanGamma = sVal2
                            Case "StdDevGamma"
                                MyCPT.Samples(i_cpt).StdDevGamma = sVal2
                                ' StdDevGamma is treated as the last field of a sample. When it
                                ' closes the sample at index Number_of_Samples - 1 (for example
                                ' index 2 of 3), the log is complete and is named from the running
                                ' counter, giving CPT-1, CPT-2 and so on. It is then stored, and a
                                ' fresh log is started.
                                If i_cpt = MyCPT.Number_of_Samples - 1 Then
                                    Dim M1 As String
                                    M1 = "SE"
                                    i = i + 1
                                    MyCPT.Name = "CPT-" & i
                                    newCPTs.Add(MyCPT)
                                    MyCPT = New CPTlog(MyI.UnitSystem)
                                End If
                            Case Else
                                Dim M2 As String
                                M2 = "*"


                        End Select
                    Case Xml.XmlNodeType.ProcessingInstruction
                        Dim M As String
                        M = "*"

                    Case Xml.XmlNodeType.EndElement
                        Dim M As String
                        M = "*"

                    Case Else
                        Dim M As String
                        M = "*"
                End Select


            End While
            Finally
                ' Closes the file handle even when parsing throws, before the exception reaches
                ' ImportFile's handler.
                textReader.Close()
            End Try

            ' i counts completed logs. If none completed, the caller's list is left alone even
            ' when reset was requested, and any trailing log whose last sample never closed is
            ' discarded.
            If i >= 1 Then
                If OptionResetCPTs Then MyCPTs.Clear()
                MyCPTs.AddRange(newCPTs)
            End If


        End Sub

    End Class


End Module
