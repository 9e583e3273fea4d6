''' <summary>
''' Geological units are modelled here as depth intervals with descriptive text, integer class
''' codes, material colours, a hatch tag and a list of depth-located notes. WriteToXML emits one
''' GeologicalUnit element holding its fields and a nested GeoNote element per note, and ReadXML
''' rebuilds a unit from that element's child nodes, handing each GeoNote child to a new GeoNote.
''' CopyTo and ModifyUnits also cascade from each unit into its notes. Shared helpers locate the
''' hatch pattern folder and load its files into the module-level HatchPatternStorage.
''' </summary>
Module MOD_GeologicalUnit
    Public Class GeologicalUnit
        Public StartDepth As Double
        ''' <summary>
        ''' -1 marks an unset end depth; ModifyUnits scales EndDepth only when it is zero or more,
        ''' so this marker survives unit conversion.
        ''' </summary>
        Public EndDepth As Double = -1
        ''' <summary>
        ''' -1 means the unit has no database record; CopyTo leaves the copy at -1 unless asked to
        ''' copy ids.
        ''' </summary>
        Public DataBaseID As Integer = -1
        Public Header As String
        Public Description As String
        Public GeoNotes As New List(Of GeoNote)

        Public UnitVerticalDescription As String
        Public Lithology As String
        Public ClassType As New List(Of Integer)

        ''' <summary>
        ''' Stays Nothing until set; it is written to XML only when present, and ReadXML and CopyTo
        ''' always store it back as a string.
        ''' </summary>
        Public MaterialHatchTag As Object
        Public ForeColor As Color = Color.Black
        Public BackColor As Color = Color.Empty


        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("GeologicalUnit")
            w.WriteStartAttribute("ID", ID)
            ' Numeric fields become text through Visual Basic's implicit conversion, and ReadXML
            ' converts the text back the same way.
            w.WriteElementString("StartDepth", StartDepth)
            w.WriteElementString("EndDepth", EndDepth)
            w.WriteElementString("Header", Header)
            w.WriteElementString("Description", Description)

            w.WriteElementString("UnitVerticalDescription", UnitVerticalDescription)
            w.WriteElementString("Lithology", Lithology)

            w.WriteElementString("DataBaseID", DataBaseID)
            w.WriteElementString("MaterialForeColor", ForeColor.ToArgb)
            w.WriteElementString("MaterialBackColor", BackColor.ToArgb)
            If Not MaterialHatchTag Is Nothing Then
                w.WriteElementString("MaterialGraphicTag", MaterialHatchTag)
            End If
            ' Each class code gets its own repeated ClassType element, which ReadXML appends in
            ' document order.
            For Each S In ClassType
                w.WriteElementString("ClassType", S)
            Next
            ' Starts at -1 because it is incremented before use, so the notes get IDs 0, 1, 2 in
            ' list order.
            Dim q = -1
            For Each G In GeoNotes
                q += 1
                G.WriteToXML(w, q)

            Next
            w.WriteEndElement()


        End Sub
        ''' <summary>
        ''' Expects the child nodes of a GeologicalUnit element. The two lists are cleared first so
        ''' reading twice does not duplicate entries, while scalar fields absent from the XML keep
        ''' their current values and unknown element names are ignored.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            ClassType.Clear()
            GeoNotes.Clear()
            For Each S In w
                Dim n = CType(S, Xml.XmlNode)
                Select Case n.LocalName
                    Case "StartDepth"
                        StartDepth = n.InnerText
                    Case "EndDepth"
                        EndDepth = n.InnerText
                    Case "Header"
                        Header = n.InnerText
                    Case "Description"
                        Description = n.InnerText
                    Case "UnitVerticalDescription"
                        UnitVerticalDescription = n.InnerText
                    Case "Lithology"
                        Lithology = n.InnerText
                    Case "DataBaseID"
                        DataBaseID = n.InnerText
                    Case "MaterialGraphicTag"
                        MaterialHatchTag = n.InnerText
                    Case "MaterialForeColor"
                        ' Colours are stored as signed ARGB integers, so opaque black round-trips
                        ' as -16777216.
                        Dim NN As Integer = n.InnerText
                        ForeColor = Color.FromArgb(NN)
                    Case "MaterialBackColor"
                        Dim NN As Integer = n.InnerText
                        BackColor = Color.FromArgb(NN)
                    Case "ClassType"
                        Dim s1 As Integer = n.InnerText
                        ClassType.Add(s1)
                    Case "GeoNote"
                        Dim g As New GeoNote
                        g.ReadXML(n.ChildNodes)
                        GeoNotes.Add(g)
                End Select

            Next

        End Sub
        ''' <summary>
        ''' The caller's variable is replaced with a brand-new unit, so the copy shares no lists
        ''' with this one; notes are cloned one by one with the same id choice.
        ''' </summary>
        Public Sub CopyTo(ByRef g As GeologicalUnit, ByRef CopyDBids As Boolean)
            g = New GeologicalUnit
            g.Description = Description
            g.EndDepth = EndDepth
            g.Header = Header
            g.Lithology = Lithology
            g.StartDepth = StartDepth
            g.UnitVerticalDescription = UnitVerticalDescription
            g.ClassType.AddRange(ClassType)
            If Not MaterialHatchTag Is Nothing Then
                g.MaterialHatchTag = MaterialHatchTag.ToString
            End If
            If CopyDBids Then
                g.DataBaseID = DataBaseID
            End If

            For Each V As GeoNote In GeoNotes
                g.GeoNotes.Add(V.Clone(CopyDBids))
            Next


        End Sub
        ''' <summary>
        ''' Returns positions in l ordered by ascending StartDepth without reordering l. For
        ''' example, StartDepths [5, 0, 3]: i=0 swaps with j=1 giving [0, 5, 3] and indexes [1, 0,
        ''' 2], then i=1 swaps with j=2 giving [0, 3, 5] and indexes [1, 2, 0].
        ''' </summary>
        Public Shared Function ReturnSortedItemIndexes(ByRef l As List(Of GeologicalUnit)) As List(Of Integer)
            Dim R As New List(Of Integer)
            Dim temp As New List(Of Double)

            For i = 0 To l.Count - 1
                R.Add(i)
                temp.Add(l(i).StartDepth)
            Next

            If R.Count > 1 Then
                For i = 0 To R.Count - 2
                    For j = i + 1 To R.Count - 1
                        If temp(i) > temp(j) Then
                            SwapValues(temp(i), temp(j))
                            SwapValues(R(i), R(j))
                        End If
                    Next
                Next
            End If

            Return R
        End Function
        ''' <summary>
        ''' One entry per note in list order, including -1 for notes without a database record.
        ''' </summary>
        Public Function ReturnListOfDBgeonoteIndexes() As List(Of Integer)
            Dim R As New List(Of Integer)
            For Each G As GeoNote In GeoNotes
                R.Add(G.DataBaseID)
            Next
            Return R
        End Function
        ''' <summary>
        ''' Linear search returning the position of the first note with that database id, or -1 when
        ''' none matches.
        ''' </summary>
        Public Function ReturnGeonoteIndexFromDBindex(ByRef DBid As Integer) As Integer
            If GeoNotes.Count = 0 Then Return -1

            For i = 0 To GeoNotes.Count - 1
                If GeoNotes(i).DataBaseID = DBid Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Multiplies depths by the factor u.rL, rounding afterwards when DoRound is set, and
        ''' applies the same conversion to every note.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            StartDepth *= u.rL
            If EndDepth >= 0 Then
                EndDepth *= u.rL

                If DoRound Then EndDepth = Math.Round(EndDepth, u.rL)
            End If
            If DoRound Then StartDepth = Math.Round(StartDepth, u.rL)

            For Each G In GeoNotes
                G.ModifyUnits(u, DoRound)
            Next

        End Sub

        Public Shared Function GetHatchDirectory() As String
            ' The relative folder is appended directly, so ParentDirectory must already end with a
            ' path separator.
            Return ParentDirectory & "TXTdata\HatchPatterns"
        End Function
        Public Shared Sub InitializeHatchPatterns()
            Dim DIR As String = GetHatchDirectory()
            ' Whatever ImportFromDir returns is echoed to the console.
            Console.Write(HatchPatternStorage.ImportFromDir(DIR, True))

        End Sub
        Public Shared Function ListOfHatchPatternFiles() As List(Of IO.FileInfo)
            ' Builds the same path as GetHatchDirectory.
            Dim DIR As String = ParentDirectory & "TXTdata\HatchPatterns"
            Dim d As New IO.DirectoryInfo(DIR)
            Return ListOfHatchPatternFiles(d)
        End Function

        Public Shared Function ListOfHatchPatternFiles(ByRef DIR As IO.DirectoryInfo) As List(Of IO.FileInfo)
            ' Searches only the top level of the folder for files with the pat extension.
            Dim p = DIR.GetFiles("*.pat")
            Dim R As New List(Of IO.FileInfo)
            R.AddRange(p)
            Return R
        End Function
    End Class
    Public Class GeoNote
        Public Depth As Double
        Public Note As String
        Public DataBaseID As Integer = -1
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("GeoNote")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("Depth", Depth)
            w.WriteElementString("Note", Note)
            w.WriteElementString("DataBaseID", DataBaseID)
            w.WriteEndElement()


        End Sub
        ''' <summary>
        ''' Unlike the unit's reader, this one resets nothing, so fields missing from the XML keep
        ''' their prior values.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)

            For Each S In w
                Dim n = CType(S, Xml.XmlNode)
                Select Case n.LocalName
                    Case "Depth"
                        Depth = n.InnerText
                    Case "Note"
                        Note = n.InnerText
                    Case "DataBaseID"
                        DataBaseID = n.InnerText
                End Select

            Next

        End Sub
        ''' <summary>
        ''' The copy's DataBaseID stays -1 unless CopyDBID is set.
        ''' </summary>
        Public Function Clone(ByVal CopyDBID As Boolean) As GeoNote
            Dim R As New GeoNote
            R.Depth = Depth
            R.Note = Note
            If CopyDBID Then R.DataBaseID = DataBaseID

            Return R
        End Function


        ''' <summary>
        ''' No sentinel check here, so any depth is scaled.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As ModMain.UnitConversion, ByRef DoRound As Boolean)
            Depth *= u.rL
            If DoRound Then Depth = Math.Round(Depth, u.rL)

        End Sub
    End Class
    ''' <summary>
    ''' Shared application-wide and filled by InitializeHatchPatterns.
    ''' </summary>
    Public HatchPatternStorage As New calnotoCad.HatchPatternStorage
    Public selectedPattern As calnotoCad.sDxfHatchPattern
End Module
