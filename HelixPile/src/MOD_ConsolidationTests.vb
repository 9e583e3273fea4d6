''' <summary>
''' Holds one consolidation test record (specimen size, densities, water contents, fitted parameters
''' and a list of load-step readings) and round-trips it through XML.
''' ConsolidationRawData.WriteToXML writes a ConsolidationRawData element with the scalar fields
''' first and then one ConsolidationReadingPT element per reading. Its ReadXML walks the child nodes
''' of such an element and rebuilds each reading by passing that element's children to
''' ConsolidationReadingPT.ReadXML. Clone copies the scalars and clones each reading, and the
''' Return* helpers take void ratio and stress columns or extremes from the readings.
''' </summary>
Module MOD_ConsolidationTests

    ''' <summary>
    ''' Fields declared without As are Object: they start as Nothing, WriteToXML writes them only
    ''' when set, and after ReadXML they hold the element's text as a String.
    ''' </summary>
    Public Class ConsolidationRawData
        Public DeflectionUnits As Integer
        ''' <summary>
        ''' DeflectionUnits holds one of these two codes; nothing in this class converts values by
        ''' it.
        ''' </summary>
        Public Const DeflectionUnits_inch As Integer = 0
        Public Const DeflectionUnits_mm As Integer = 1
        Public Height_mm As Double
        Public Diameter_mm As Double
        Public Wet_Density As Double
        Public Dry_Density As Double
        Public Water_Content As Double
        Public Wt_Spec_tare As Double
        Public Wt_Tare As Double
        Public WC_Wt_Wet
        Public WC_Wt_Dry
        Public Wc_Wt_Tare

        Public Dry_Density_After As Double
        Public Water_Content_After As Double
        Public SaturationInitial As Double
        Public SaturationFinal As Double
        ''' <summary>
        ''' Stays 2.7 unless ReadXML finds a Gs element.
        ''' </summary>
        Public Gs As Double = 2.7
        Public Po   ' stress !! prior or equivalent to void
        Public Pmax
        Public Cr, Cc, Cv50_Typical, Cv90_Typical
        Public Note_Init, Note_Final
        Public eo, ef

        ''' <summary>
        ''' Readings are kept in the order they are added, and WriteToXML numbers them in that
        ''' order.
        ''' </summary>
        Public Data As New List(Of ConsolidationReadingPT)

        ''' <summary>
        ''' Scalar fields are assigned directly, while the readings list gets new reading objects,
        ''' so editing the clone's readings leaves this record's readings unchanged.
        ''' </summary>
        Public Function Clone() As ConsolidationRawData
            Dim c As New ConsolidationRawData

            c.DeflectionUnits = DeflectionUnits
            c.Height_mm = Height_mm
            c.Diameter_mm = Diameter_mm
            c.Wet_Density = Wet_Density
            c.Dry_Density = Dry_Density
            c.Water_Content = Water_Content
            c.Wt_Spec_tare = Wt_Spec_tare
            c.Wt_Tare = Wt_Tare

            c.WC_Wt_Wet = WC_Wt_Wet
            c.WC_Wt_Dry = WC_Wt_Dry
            c.Wc_Wt_Tare = Wc_Wt_Tare

            c.Dry_Density_After = Dry_Density_After
            c.Water_Content_After = Water_Content_After
            c.SaturationFinal = SaturationFinal
            c.SaturationInitial = SaturationInitial

            c.Gs = Gs
            c.Po = Po
            c.Pmax = Pmax

            c.Cr = Cr
            c.Cc = Cc

            c.Cv50_Typical = Cv50_Typical
            c.Cv90_Typical = Cv90_Typical

            c.Note_Init = Note_Init
            c.Note_Final = Note_Final

            c.eo = eo
            c.ef = ef


            For Each d In Data
                c.Data.Add(d.Clone)
            Next

            Return c
        End Function

        ''' <summary>
        ''' Write to XML
        ''' </summary>
        ''' <param name="w">The w.</param>
        ''' <param name="ID">The ID.</param>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter,
                              ByRef ID As String)
            ' These element names must match the Case labels in ReadXML, and renaming one side
            ' alone drops that field on reload.
            w.WriteStartElement("ConsolidationRawData")
            w.WriteStartAttribute("ID", ID)

            w.WriteElementString("DeflectionUnits", DeflectionUnits)
            w.WriteElementString("Height_mm", Height_mm)
            w.WriteElementString("Diameter_mm", Diameter_mm)
            w.WriteElementString("Wet_Density", Wet_Density)
            w.WriteElementString("SaturationInitial", SaturationInitial)
            w.WriteElementString("SaturationFinal", SaturationFinal)
            w.WriteElementString("Dry_Density", Dry_Density)
            w.WriteElementString("Water_Content", Water_Content)
            w.WriteElementString("Wt_Spec_tare", Wt_Spec_tare)
            w.WriteElementString("Wt_Tare", Wt_Tare)
            ' Object fields are skipped while Nothing, so on reload they keep whatever the target
            ' instance already held, which is Nothing for a fresh one.
            If WC_Wt_Wet IsNot Nothing Then
                w.WriteElementString("WC_Wt_Wet", WC_Wt_Wet)
            End If
            If WC_Wt_Dry IsNot Nothing Then
                w.WriteElementString("WC_Wt_Dry", WC_Wt_Dry)
            End If
            If Wc_Wt_Tare IsNot Nothing Then
                w.WriteElementString("Wc_Wt_Tare", Wc_Wt_Tare)
            End If

            w.WriteElementString("Dry_Density_After", Dry_Density_After)
            w.WriteElementString("Water_Content_After", Water_Content_After)

            w.WriteElementString("Gs", Gs)
            If Po IsNot Nothing Then
                w.WriteElementString("Po", Po)
            End If
            If Pmax IsNot Nothing Then
                w.WriteElementString("Pmax", Pmax)
            End If
            If Cr IsNot Nothing Then
                w.WriteElementString("Cr", Cr)
            End If
            If Cc IsNot Nothing Then
                w.WriteElementString("Cc", Cc)
            End If
            If Cv50_Typical IsNot Nothing Then
                w.WriteElementString("Cv50_Typical", Cv50_Typical)
            End If
            If Cv90_Typical IsNot Nothing Then
                w.WriteElementString("Cv90_Typical", Cv90_Typical)
            End If

            If Note_Init IsNot Nothing Then
                w.WriteElementString("Note_Init", Note_Init)
            End If
            If Note_Final IsNot Nothing Then
                w.WriteElementString("Note_Final", Note_Final)
            End If

            If eo IsNot Nothing Then
                w.WriteElementString("eo", eo)
            End If
            If ef IsNot Nothing Then
                w.WriteElementString("ef", ef)
            End If


            ' i starts at -1 and is incremented before each write, so readings get IDs 0, 1, 2 and
            ' so on; the Integer is converted to String for the ByRef parameter.
            Dim i As Integer = -1
            For Each d In Data
                i += 1
                d.WriteToXML(w, i)
            Next

            ' The element is closed only after the readings, so they sit inside it, as the
            ' ConsolidationReadingPT case in ReadXML expects.
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Read XML List
        ''' </summary>
        ''' <param name="xl">The xl.</param>
        Public Sub ReadXML(ByRef xl As Xml.XmlNodeList)

            ' Clearing Data stops a second load from duplicating readings, but the scalar fields
            ' are not reset, so any element missing from xl leaves the earlier value in place.
            Data.Clear()
            For Each xn As Xml.XmlNode In xl
                Select Case xn.LocalName
                    Case "DeflectionUnits"
                        ' Text goes into typed fields by implicit conversion, and non-numeric text
                        ' in a Double or Integer field throws InvalidCastException.
                        DeflectionUnits = xn.InnerText
                    Case "Height_mm"
                        Height_mm = xn.InnerText
                    Case "Diameter_mm"
                        Diameter_mm = xn.InnerText
                    Case "Wet_Density"
                        Wet_Density = xn.InnerText
                    Case "Dry_Density"
                        Dry_Density = xn.InnerText
                    Case "Water_Content"
                        Water_Content = xn.InnerText
                    Case "Wt_Spec_tare"
                        Wt_Spec_tare = xn.InnerText
                    Case "Wt_Tare"
                        Wt_Tare = xn.InnerText
                    Case "WC_Wt_Wet"
                        ' The untyped fields from here on receive the raw string.
                        WC_Wt_Wet = xn.InnerText
                    Case "WC_Wt_Dry"
                        WC_Wt_Dry = xn.InnerText
                    Case "Wc_Wt_Tare"
                        Wc_Wt_Tare = xn.InnerText
                    Case "Dry_Density_After"
                        Dry_Density_After = xn.InnerText
                    Case "Water_Content_After"
                        Water_Content_After = xn.InnerText
                    Case "SaturationInitial"
                        SaturationInitial = xn.InnerText
                    Case "SaturationFinal"
                        SaturationFinal = xn.InnerText
                    Case "Gs"
                        Gs = xn.InnerText
                    Case "Po"
                        Po = xn.InnerText
                    Case "Pmax"
                        Pmax = xn.InnerText

                    Case "Cr"
                        Cr = xn.InnerText
                    Case "Cc"
                        Cc = xn.InnerText
                    Case "Cv50_Typical"
                        Cv50_Typical = xn.InnerText
                    Case "Cv90_Typical"
                        Cv90_Typical = xn.InnerText

                    Case "Note_Init"
                        Note_Init = xn.InnerText
                    Case "Note_Final"
                        Note_Final = xn.InnerText

                    Case "eo"
                        eo = xn.InnerText
                    Case "ef"
                        ef = xn.InnerText

                    ' Each reading element becomes a new reading appended in document order, which
                    ' is the order WriteToXML wrote them.
                    Case "ConsolidationReadingPT"
                        Dim c As New ConsolidationReadingPT
                        c.ReadXML(xn.ChildNodes)
                        Data.Add(c)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' Because c is ByRef, the caller's variable is replaced by a clone of this record; the
        ''' first New instance is discarded at once and the object originally passed in is not
        ''' modified.
        ''' </summary>
        Public Sub CopyTo(ByRef c As ConsolidationRawData)
            c = New ConsolidationRawData
            c = Clone()
        End Sub
        ''' <summary>
        ''' Returns one e per reading in Data order, parallel to ReturnStressPTS, so index i of both
        ''' arrays describes the same reading; with no readings the upper bound is -1 and a
        ''' zero-length array is returned.
        ''' </summary>
        Function ReturnVoidRatioPTS() As Double()
            If Data Is Nothing Then Return Nothing
            Dim dfloats(Data.Count - 1) As Double
            For i = 0 To Data.Count - 1
                dfloats(i) = Data.Item(i).e
            Next
            Return dfloats
        End Function
        ''' <summary>
        ''' Returns stresses in the same order as ReturnVoidRatioPTS, for pairing stress with void
        ''' ratio point by point.
        ''' </summary>
        Function ReturnStressPTS() As Double()
            If Data Is Nothing Then Return Nothing
            Dim pts(Data.Count - 1) As Double
            For i = 0 To Data.Count - 1
                pts(i) = Data.Item(i).Stress
            Next
            Return pts
        End Function
        ''' <summary>
        ''' Starts from 0.0, so the result is never negative; e values 0.9, 1.1 and 0.8 give 1.1.
        ''' The return type is Object, which is Nothing when there are no readings.
        ''' </summary>
        Function ReturnMaxVoidRatio()
            If Data.Count = 0 Then Return Nothing
            Dim v = 0.0
            For i = 0 To Data.Count - 1
                v = Math.Max(Data(i).e, v)
            Next
            Return v
        End Function
        ''' <summary>
        ''' Starts from 1.0 and clamps at 0, so the result always lies in 0 to 1; e values 0.9 and
        ''' 0.7 give 0.7, while 1.2 and 1.5 give 1.0. The return type is Object, which is Nothing
        ''' when there are no readings.
        ''' </summary>
        Function ReturnMinVoidRatio()
            If Data.Count = 0 Then Return Nothing
            Dim v = 1.0
            For i = 0 To Data.Count - 1
                v = Math.Min(Data(i).e, v)
            Next
            Return Math.Max(v, 0)

        End Function
    End Class
    ''' <summary>
    ''' Holds one load step: stress, deflection, strain, time readings, coefficients and the current
    ''' void ratio e. Its Clone, WriteToXML and ReadXML mirror those of ConsolidationRawData and are
    ''' driven by them.
    ''' </summary>
    Public Class ConsolidationReadingPT
        Public Stress As Double
        Public Cumulative_Deflection As Double
        Public Strain As Double
        ''' <summary>
        ''' T50 and T90 are Object, and unlike the parent's optional fields they are written without
        ''' a Nothing check.
        ''' </summary>
        Public T50
        Public T90
        Public Cv50 As Double
        Public Cv90 As Double
        Public e As Double 'current
        Public Sub New()
        End Sub
        Public Function Clone() As ConsolidationReadingPT
            Dim c As New ConsolidationReadingPT
            c.Stress = Stress
            c.Cumulative_Deflection = Cumulative_Deflection
            c.Strain = Strain
            c.T50 = T50
            c.T90 = T90
            c.Cv50 = Cv50
            c.Cv90 = Cv90
            c.e = e
            Return c
        End Function
        ''' <summary>
        ''' Write to XML
        ''' </summary>
        ''' <param name="w">The w.</param>
        ''' <param name="ID">The ID.</param>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter,
                              ByRef ID As String)
            ' The parent's ReadXML recognises readings by this element name.
            w.WriteStartElement("ConsolidationReadingPT")
            w.WriteStartAttribute("ID", ID)

            w.WriteElementString("Stress", Stress)
            w.WriteElementString("Cumulative_Deflection", Cumulative_Deflection)
            w.WriteElementString("Strain", Strain)
            w.WriteElementString("T50", T50)
            w.WriteElementString("T90", T90)
            w.WriteElementString("Cv50", Cv50)
            w.WriteElementString("Cv90", Cv90)
            w.WriteElementString("e", e)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Read XML
        ''' </summary>
        ''' <param name="xl">The xl.</param>
        Public Sub ReadXML(ByRef xl As Xml.XmlNodeList)
            ' Unknown element names are ignored, and missing ones leave the field unchanged, which
            ' is 0 for Double fields and Nothing for T50 and T90 on a fresh reading.
            For Each xn As Xml.XmlNode In xl
                Select Case xn.LocalName
                    Case "Stress"
                        Stress = xn.InnerText
                    Case "Cumulative_Deflection"
                        Cumulative_Deflection = xn.InnerText
                    Case "Strain"
                        Strain = xn.InnerText
                    Case "T50"
                        T50 = xn.InnerText
                    Case "T90"
                        T90 = xn.InnerText
                    Case "Cv50"
                        Cv50 = xn.InnerText
                    Case "Cv90"
                        Cv90 = xn.InnerText
                    Case "e"
                        e = xn.InnerText
                End Select
            Next
        End Sub

    End Class


End Module
