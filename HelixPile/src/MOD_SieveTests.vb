''' <summary>
''' Holds the raw readings of a sieve test and round-trips them through XML, and supplies named
''' sieve lists with their openings in millimetres. SieveTestRawData keeps the test-wide weights and
''' water-content readings plus an ordered list of SieveLineData rows. Its WriteToXML and ReadXML
''' hand each row to that row's own methods, so element names must stay matched on both sides.
''' CopyTo builds a separate container whose rows come from SieveLineData.Clone. Sieve's shared
''' methods fill a caller's list with a fixed catalogue, and ReturnSieveByName searches whichever
''' list was filled.
''' </summary>
Module MOD_SieveTests
    ''' <summary>
    ''' Container for one sieve test. The Double and Boolean fields are always serialized, while the
    ''' Object fields are optional and are written only when they are not Nothing.
    ''' </summary>
    Public Class SieveTestRawData
        ''' <summary>
        ''' Rows in the order they were added or read. WriteToXML numbers them in this order, and
        ''' the two Return functions keep the same indexing.
        ''' </summary>
        Public Data As List(Of SieveLineData) = New List(Of SieveLineData)
        Public Wt_Total_Spec As Double
        Public Wt_Passing_Split_Sieve As Double
        ''' <summary>
        ''' These Object fields stay Nothing until set, which lets XML leave them out. After ReadXML
        ''' they hold the element's text as a String rather than a number.
        ''' </summary>
        Public Wt_Fines_Tested As Object
        Public Size_Split_Sieve As Object
        Public Wt_Sieving_Tare_Coarse As Object
        Public Wt_Sieving_Tare_Fine As Object
        ''' <summary>
        ''' Holds 0 or 1, matching the two constants below. Nothing in this class checks the value,
        ''' so any Integer is written and read back unchanged.
        ''' </summary>
        Public Weighing_Method As Integer
        Public Const Weight_Method_Cumulative As Integer = 0
        Public Const Weight_Method_Incremental As Integer = 1

        Public WC_Wt_Wet_Coarse As Object
        Public WC_Wt_Dry_Coarse As Object
        Public WC_Wt_Tare_Coarse As Object
        ''' <summary>
        ''' Unlike its fine counterpart, this is a Double that is always written, so an unset coarse
        ''' water content is saved as 0.
        ''' </summary>
        Public Water_Content_Coarse As Double
        Public WC_Wt_Wet_Fine As Object
        Public WC_Wt_Dry_Fine As Object
        Public WC_Wt_Tare_Fine As Object
        Public Water_Content_Fine As Object
        Public Coarse_Sieved_Wet As Boolean
        Public IsSplitSample As Boolean
        ''' <summary>
        ''' Writes one SieveTestRawData element carrying the given ID, followed by its fields and
        ''' one nested SieveLineData element per row. The caller owns the writer and must have it
        ''' positioned where an element is allowed.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            ' Starts at -1 and is incremented before each row is written, so rows get IDs 0, 1, 2
            ' and so on. For example, three rows give IDs 0, 1 and 2.
            Dim i As Integer = -1
            w.WriteStartElement("SieveTestRawData")
            w.WriteAttributeString("ID", ID)
            ' The Double is turned into a string implicitly, using the current culture. CDbl in
            ' ReadXML parses it with the current culture too, so a file read back under a
            ' different decimal separator may not parse the same way.
            w.WriteElementString("Wt_Total_Spec", Wt_Total_Spec)
            w.WriteElementString("Wt_Passing_Split_Sieve", Wt_Passing_Split_Sieve)

            ' Leaving out an unset optional field means ReadXML simply leaves that field as it
            ' was, instead of receiving an empty string.
            If Wt_Fines_Tested Is Nothing = False Then
                w.WriteElementString("Wt_Fines_Tested", CStr(Wt_Fines_Tested))
            End If
            If Size_Split_Sieve Is Nothing = False Then
                w.WriteElementString("Size_Split_Sieve", CStr(Size_Split_Sieve))
            End If
            If Wt_Sieving_Tare_Coarse Is Nothing = False Then
                w.WriteElementString("Wt_Sieving_Tare_Coarse", CStr(Wt_Sieving_Tare_Coarse))
            End If
            If Wt_Sieving_Tare_Fine Is Nothing = False Then
                w.WriteElementString("Wt_Sieving_Tare_Fine", CStr(Wt_Sieving_Tare_Fine))
            End If

            ' Always written, so a reread restores the weighing method even when it is 0.
            w.WriteElementString("Weighing_Method", CStr(Weighing_Method))

            If WC_Wt_Wet_Coarse Is Nothing = False Then
                w.WriteElementString("WC_Wt_Wet_Coarse", CStr(WC_Wt_Wet_Coarse))
            End If
            If WC_Wt_Dry_Coarse Is Nothing = False Then
                w.WriteElementString("WC_Wt_Dry_Coarse", CStr(WC_Wt_Dry_Coarse))
            End If
            If WC_Wt_Tare_Coarse Is Nothing = False Then
                w.WriteElementString("WC_Wt_Tare_Coarse", CStr(WC_Wt_Tare_Coarse))
            End If
            ' Always written, even as 0. On read the text is assigned straight to a Double and
            ' converted implicitly.
            w.WriteElementString("Water_Content_Coarse", Water_Content_Coarse)

            If WC_Wt_Wet_Fine Is Nothing = False Then
                w.WriteElementString("WC_Wt_Wet_Fine", CStr(WC_Wt_Wet_Fine))
            End If
            If WC_Wt_Dry_Fine Is Nothing = False Then
                w.WriteElementString("WC_Wt_Dry_Fine", CStr(WC_Wt_Dry_Fine))
            End If
            If WC_Wt_Tare_Fine Is Nothing = False Then
                w.WriteElementString("WC_Wt_Tare_Fine", CStr(WC_Wt_Tare_Fine))
            End If
            If Water_Content_Fine Is Nothing = False Then
                w.WriteElementString("Water_Content_Fine", CStr(Water_Content_Fine))
            End If
            ' A Boolean written this way becomes the text True or False, which CBool in ReadXML
            ' accepts.
            w.WriteElementString("Coarse_Sieved_Wet", Coarse_Sieved_Wet)
            w.WriteElementString("IsSplitSample", IsSplitSample)

            ' The loop variable is converted to String for the ByRef ID parameter. Each row writes
            ' its own element inside this one, before the closing tag below.
            For Each l In Data
                i = i + 1
                l.WriteToXML(w, i)
            Next

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Expects the child nodes of one SieveTestRawData element. Only Data is cleared first, so
        ''' any scalar field whose element is absent keeps its current value.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            Data.Clear()
            For Each a As Xml.XmlNode In w
                ' Names not listed here, such as whitespace or comment nodes, are skipped
                ' silently. Matching is exact and case-sensitive, so these strings must match the
                ' ones WriteToXML writes.
                Select Case a.LocalName
                    Case "Wt_Total_Spec" : Wt_Total_Spec = CDbl(a.InnerText)
                    Case "Wt_Passing_Split_Sieve" : Wt_Passing_Split_Sieve = CDbl(a.InnerText)
                    Case "Wt_Fines_Tested" : Wt_Fines_Tested = a.InnerText
                    Case "Size_Split_Sieve" : Size_Split_Sieve = a.InnerText
                    Case "Wt_Sieving_Tare_Coarse" : Wt_Sieving_Tare_Coarse = a.InnerText
                    Case "Wt_Sieving_Tare_Fine" : Wt_Sieving_Tare_Fine = a.InnerText
                    Case "Weighing_Method" : Weighing_Method = CInt(a.InnerText)
                    Case "WC_Wt_Wet_Coarse" : WC_Wt_Wet_Coarse = a.InnerText
                    Case "WC_Wt_Dry_Coarse" : WC_Wt_Dry_Coarse = a.InnerText
                    Case "WC_Wt_Tare_Coarse" : WC_Wt_Tare_Coarse = a.InnerText
                    ' The text is assigned to a Double field and converted implicitly. Text that
                    ' is not a number throws here, just as CDbl does for the fields above.
                    Case "Water_Content_Coarse" : Water_Content_Coarse = a.InnerText
                    Case "WC_Wt_Wet_Fine" : WC_Wt_Wet_Fine = a.InnerText
                    Case "WC_Wt_Dry_Fine" : WC_Wt_Dry_Fine = a.InnerText
                    Case "WC_Wt_Tare_Fine" : WC_Wt_Tare_Fine = a.InnerText
                    Case "Water_Content_Fine" : Water_Content_Fine = a.InnerText
                    Case "Coarse_Sieved_Wet" : Coarse_Sieved_Wet = CBool(a.InnerText)
                    Case "IsSplitSample" : IsSplitSample = CBool(a.InnerText)

                    ' Each nested row is parsed from its own children and appended in file order.
                    ' The ID attribute is not read, so row order comes only from document order.
                    Case "SieveLineData"
                        Dim n As New SieveLineData
                        n.ReadXML(a.ChildNodes)
                        Data.Add(n)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Replaces the caller's variable with a new instance, so whatever the variable pointed to
        ''' before is left untouched. The scalar fields are assigned across, and each row is cloned
        ''' so that editing a copied row does not change this instance.
        ''' </summary>
        Public Sub CopyTo(ByRef s As SieveTestRawData)
            s = New SieveTestRawData
            s.Wt_Total_Spec = Wt_Total_Spec
            s.Wt_Passing_Split_Sieve = Wt_Passing_Split_Sieve

            ' The Object fields share the same boxed value or String. Strings cannot be changed in
            ' place, so sharing them does not tie the two instances together.
            s.Wt_Fines_Tested = Wt_Fines_Tested
            s.Size_Split_Sieve = Size_Split_Sieve
            s.Wt_Sieving_Tare_Coarse = Wt_Sieving_Tare_Coarse
            s.Wt_Sieving_Tare_Fine = Wt_Sieving_Tare_Fine

            s.Weighing_Method = Weighing_Method

            s.WC_Wt_Wet_Coarse = WC_Wt_Wet_Coarse
            s.WC_Wt_Dry_Coarse = WC_Wt_Dry_Coarse
            s.WC_Wt_Tare_Coarse = WC_Wt_Tare_Coarse
            s.Water_Content_Coarse = Water_Content_Coarse
            s.WC_Wt_Wet_Fine = WC_Wt_Wet_Fine
            s.WC_Wt_Dry_Fine = WC_Wt_Dry_Fine
            s.WC_Wt_Tare_Fine = WC_Wt_Tare_Fine
            s.Water_Content_Fine = Water_Content_Fine
            s.Coarse_Sieved_Wet = Coarse_Sieved_Wet
            s.IsSplitSample = IsSplitSample

            ' The new instance's Data list starts empty, so after this loop it holds exactly as
            ' many rows as this instance, in the same order.
            For Each a In Data
                s.Data.Add(a.Clone)
            Next
        End Sub

        ''' <summary>
        ''' Returns one size per row, indexed like Data, so element t lines up with element t of
        ''' ReturnSievePercentPassing. For example, rows of 4.75, 2 and 0.075 mm give {4.75, 2,
        ''' 0.075}.
        ''' </summary>
        Public Function ReturnSieveSize() As Double()
            ' An empty test returns Nothing rather than an empty array, so callers must check for
            ' Nothing before reading Length.
            If Data.Count = 0 Then Return Nothing
            Dim out As Double() = New Double(Data.Count - 1) {}
            For t = 0 To Data.Count - 1
                out(t) = Data(t).SieveSizemm
            Next
            Return out
        End Function

        ''' <summary>
        ''' Same shape and empty-case rule as ReturnSieveSize, using each row's percent_passing
        ''' instead of its size.
        ''' </summary>
        Public Function ReturnSievePercentPassing() As Double()
            If Data.Count = 0 Then Return Nothing
            Dim out As Double() = New Double(Data.Count - 1) {}
            For t = 0 To Data.Count - 1
                out(t) = Data(t).percent_passing
            Next
            Return out
        End Function

    End Class

    ''' <summary>
    ''' One sieve row: the opening size and label plus optional weights and the two stored
    ''' percentages. Nothing here computes the percentages; they are stored and serialized as they
    ''' are given.
    ''' </summary>
    Public Class SieveLineData
        Public SieveSizemm As Double
        Public SieveName As String
        ''' <summary>
        ''' These weights are Objects so an unentered value can stay Nothing. After ReadXML they
        ''' hold the raw element text.
        ''' </summary>
        Public weight_soil_tare As Object
        Public weight_tare As Object
        Public weight_soil As Object
        Public percent_passing As Double
        Public percent_sample As Double
        Sub New()
        End Sub

        ''' <summary>
        ''' Writes one SieveLineData element. Size, name and both percentages are always present,
        ''' while each weight is written only when it is set.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("SieveLineData")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("SieveSizemm", CStr(SieveSizemm))
            w.WriteElementString("SieveName", SieveName)
            If weight_soil Is Nothing = False Then
                ' The element name weight_soi is the one ReadXML matches. Changing it on one side
                ' only would stop weight_soil from being restored.
                w.WriteElementString("weight_soi", CStr(weight_soil))
            End If
            If weight_tare Is Nothing = False Then
                w.WriteElementString("weight_tare", CStr(weight_tare))
            End If
            If weight_soil_tare Is Nothing = False Then
                w.WriteElementString("weight_soil_tare", CStr(weight_soil_tare))
            End If
            ' The XML names PercentPassing and PercentSample differ from the field names, and
            ' ReadXML reads those same names.
            w.WriteElementString("PercentPassing", percent_passing)
            w.WriteElementString("PercentSample", percent_sample)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Fills fields from one row's child nodes. Unknown names are ignored, and absent elements
        ''' leave the field at its default, since each row is read into a new instance.
        ''' </summary>
        Public Sub ReadXML(ByRef w As Xml.XmlNodeList)
            For Each a As Xml.XmlNode In w
                Select Case a.LocalName
                    Case "SieveSizemm" : SieveSizemm = CDbl(a.InnerText)
                    Case "SieveName" : SieveName = a.InnerText
                    Case "weight_soi" : weight_soil = a.InnerText
                    Case "weight_tare" : weight_tare = a.InnerText
                    Case "weight_soil_tare" : weight_soil_tare = a.InnerText
                    Case "PercentPassing" : percent_passing = CDbl(a.InnerText)
                    Case "PercentSample" : percent_sample = CDbl(a.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Copies every field into a new row. The Object weights share their values with the
        ''' source, as CopyTo relies on.
        ''' </summary>
        Public Function Clone() As SieveLineData
            Return New SieveLineData With {.SieveSizemm = SieveSizemm, .SieveName = SieveName, .weight_soil = weight_soil, .weight_soil_tare = weight_soil_tare, .weight_tare = weight_tare, .percent_passing = percent_passing, .percent_sample = percent_sample}
        End Function
    End Class

    ''' <summary>
    ''' A named sieve opening. StandardUS marks the entries with a US designation in the catalogue
    ''' below.
    ''' </summary>
    Public Class Sieve
        Public Name As String
        Public SizeMM As Double
        Public StandardUS As Boolean

        ''' <summary>
        ''' Empties the caller's list and fills it with 94 sieves in strictly descending size, from
        ''' 100 mm down to 0.02 mm. US-designated and metric-only sizes are mixed in one sequence.
        ''' </summary>
        Public Shared Sub SetStandardSieves(ByRef s As List(Of Sieve))
            s.Clear()
            s.Add(New Sieve With {.Name = "4in", .SizeMM = 100, .StandardUS = True})
            s.Add(New Sieve With {.Name = "3 1/2in", .SizeMM = 90, .StandardUS = True})
            s.Add(New Sieve With {.Name = "3in", .SizeMM = 75, .StandardUS = True})
            s.Add(New Sieve With {.Name = "2 1/2in", .SizeMM = 63, .StandardUS = True})
            s.Add(New Sieve With {.Name = "56.0mm", .SizeMM = 56, .StandardUS = False})
            s.Add(New Sieve With {.Name = "2.12in", .SizeMM = 53, .StandardUS = True})
            s.Add(New Sieve With {.Name = "2in", .SizeMM = 50, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1 3/4in", .SizeMM = 45, .StandardUS = True})
            s.Add(New Sieve With {.Name = "40.0mm", .SizeMM = 40, .StandardUS = False})
            s.Add(New Sieve With {.Name = "1 1/2in", .SizeMM = 37.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "35.5mm", .SizeMM = 35.5, .StandardUS = False})
            s.Add(New Sieve With {.Name = "1 1/4in", .SizeMM = 31.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "28.0mm", .SizeMM = 28, .StandardUS = False})
            s.Add(New Sieve With {.Name = "1.06in", .SizeMM = 26.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1in", .SizeMM = 25, .StandardUS = True})
            s.Add(New Sieve With {.Name = "7/8in", .SizeMM = 22.4, .StandardUS = True})
            s.Add(New Sieve With {.Name = "20.0mm", .SizeMM = 20, .StandardUS = False})
            s.Add(New Sieve With {.Name = "3/4in", .SizeMM = 19, .StandardUS = True})
            s.Add(New Sieve With {.Name = "18.0mm", .SizeMM = 18, .StandardUS = False})
            s.Add(New Sieve With {.Name = "5/8in", .SizeMM = 16, .StandardUS = True})
            s.Add(New Sieve With {.Name = "14.0mm", .SizeMM = 14, .StandardUS = False})
            s.Add(New Sieve With {.Name = "0.530in", .SizeMM = 13.2, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1/2in", .SizeMM = 12.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "7/16in", .SizeMM = 11.2, .StandardUS = True})
            s.Add(New Sieve With {.Name = "10.0mm", .SizeMM = 10, .StandardUS = False})
            s.Add(New Sieve With {.Name = "3/8in", .SizeMM = 9.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "9.0mm", .SizeMM = 9, .StandardUS = False})
            s.Add(New Sieve With {.Name = "5/16in", .SizeMM = 8, .StandardUS = True})
            s.Add(New Sieve With {.Name = "7.1mm", .SizeMM = 7.1, .StandardUS = False})
            s.Add(New Sieve With {.Name = "0.265in", .SizeMM = 6.7, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1/4in", .SizeMM = 6.3, .StandardUS = True})
            s.Add(New Sieve With {.Name = "No. 3 1/2", .SizeMM = 5.6, .StandardUS = True})
            s.Add(New Sieve With {.Name = "5.0mm", .SizeMM = 5, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.4", .SizeMM = 4.75, .StandardUS = True})
            s.Add(New Sieve With {.Name = "4.50mm", .SizeMM = 4.5, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.5", .SizeMM = 4, .StandardUS = True})
            s.Add(New Sieve With {.Name = "3.55mm", .SizeMM = 3.55, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.6", .SizeMM = 3.35, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1/8in*", .SizeMM = 3.18, .StandardUS = False})
            s.Add(New Sieve With {.Name = "3.15mm", .SizeMM = 3.15, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.7", .SizeMM = 2.8, .StandardUS = True})
            s.Add(New Sieve With {.Name = "2.50mm", .SizeMM = 2.5, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.8", .SizeMM = 2.36, .StandardUS = True})
            s.Add(New Sieve With {.Name = "No.10", .SizeMM = 2, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1.80mm", .SizeMM = 1.8, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.12", .SizeMM = 1.7, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1.60mm", .SizeMM = 1.6, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.14", .SizeMM = 1.4, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1.25mm", .SizeMM = 1.25, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.16", .SizeMM = 1.18, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1.12mm", .SizeMM = 1.12, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.18", .SizeMM = 1, .StandardUS = True})
            s.Add(New Sieve With {.Name = "900µm", .SizeMM = 0.9, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.20", .SizeMM = 0.85, .StandardUS = True})
            s.Add(New Sieve With {.Name = "800µm", .SizeMM = 0.8, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.25", .SizeMM = 0.71, .StandardUS = True})
            s.Add(New Sieve With {.Name = "630µm", .SizeMM = 0.63, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.30", .SizeMM = 0.6, .StandardUS = True})
            s.Add(New Sieve With {.Name = "560µm", .SizeMM = 0.56, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.35", .SizeMM = 0.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "450µm", .SizeMM = 0.45, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.40", .SizeMM = 0.425, .StandardUS = True})
            s.Add(New Sieve With {.Name = "400µm", .SizeMM = 0.4, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.45", .SizeMM = 0.355, .StandardUS = True})
            s.Add(New Sieve With {.Name = "315µm", .SizeMM = 0.315, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.50", .SizeMM = 0.3, .StandardUS = True})
            s.Add(New Sieve With {.Name = "280µm", .SizeMM = 0.28, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.60", .SizeMM = 0.25, .StandardUS = True})
            s.Add(New Sieve With {.Name = "224µm", .SizeMM = 0.224, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.70", .SizeMM = 0.212, .StandardUS = True})
            s.Add(New Sieve With {.Name = "200µm", .SizeMM = 0.2, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.80", .SizeMM = 0.18, .StandardUS = True})
            s.Add(New Sieve With {.Name = "160µm", .SizeMM = 0.16, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.100", .SizeMM = 0.15, .StandardUS = True})
            s.Add(New Sieve With {.Name = "140µm", .SizeMM = 0.14, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.120", .SizeMM = 0.125, .StandardUS = True})
            s.Add(New Sieve With {.Name = "112µm", .SizeMM = 0.112, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.140", .SizeMM = 0.106, .StandardUS = True})
            s.Add(New Sieve With {.Name = "100µm", .SizeMM = 0.1, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.170", .SizeMM = 0.09, .StandardUS = True})
            s.Add(New Sieve With {.Name = "80µm", .SizeMM = 0.08, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.200", .SizeMM = 0.075, .StandardUS = True})
            s.Add(New Sieve With {.Name = "71µm", .SizeMM = 0.071, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.230", .SizeMM = 0.063, .StandardUS = True})
            s.Add(New Sieve With {.Name = "56µm", .SizeMM = 0.056, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.270", .SizeMM = 0.053, .StandardUS = True})
            s.Add(New Sieve With {.Name = "50µm", .SizeMM = 0.05, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.325", .SizeMM = 0.045, .StandardUS = True})
            s.Add(New Sieve With {.Name = "40µm", .SizeMM = 0.04, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.400", .SizeMM = 0.038, .StandardUS = True})
            s.Add(New Sieve With {.Name = "36µm", .SizeMM = 0.036, .StandardUS = False})
            s.Add(New Sieve With {.Name = "No.450", .SizeMM = 0.032, .StandardUS = True})
            s.Add(New Sieve With {.Name = "No.500", .SizeMM = 0.025, .StandardUS = True})
            s.Add(New Sieve With {.Name = "No.635", .SizeMM = 0.02, .StandardUS = True})
        End Sub

        ''' <summary>
        ''' Empties the list and loads a shorter set of 11 US sieves, from 75 mm down to 0.075 mm.
        ''' Names here carry no No. prefix or in suffix, so a name lookup must use the form that
        ''' matches whichever list was loaded.
        ''' </summary>
        Public Shared Sub SetStandardSievesForUS(ByRef s As List(Of Sieve))
            s.Clear()
            s.Add(New Sieve With {.Name = "3", .SizeMM = 75, .StandardUS = True})
            s.Add(New Sieve With {.Name = "1 1/2", .SizeMM = 37.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "3/4", .SizeMM = 19, .StandardUS = True})
            s.Add(New Sieve With {.Name = "3/8", .SizeMM = 9.5, .StandardUS = True})
            s.Add(New Sieve With {.Name = "4", .SizeMM = 4.75, .StandardUS = True})
            s.Add(New Sieve With {.Name = "8", .SizeMM = 2.36, .StandardUS = True})
            s.Add(New Sieve With {.Name = "30", .SizeMM = 0.6, .StandardUS = True})
            s.Add(New Sieve With {.Name = "40", .SizeMM = 0.425, .StandardUS = True})
            s.Add(New Sieve With {.Name = "50", .SizeMM = 0.3, .StandardUS = True})
            s.Add(New Sieve With {.Name = "100", .SizeMM = 0.15, .StandardUS = True})
            s.Add(New Sieve With {.Name = "200", .SizeMM = 0.075, .StandardUS = True})
        End Sub

        ''' <summary>
        ''' Returns the first entry whose name matches regardless of case, or Nothing when none
        ''' matches. For example, no4 finds No.4 in the full catalogue, but not in the short US
        ''' list, where that sieve is named 4.
        ''' </summary>
        Public Shared Function ReturnSieveByName(ByRef l As List(Of Sieve), ByRef name As String) As Sieve
            For Each a In l
                ' ToUpper is called on both sides, so a Nothing name, or an entry with a Nothing
                ' Name, throws a NullReferenceException instead of failing to match.
                If a.Name.ToUpper = name.ToUpper Then Return a
            Next
            Return Nothing
        End Function

    End Class

End Module
