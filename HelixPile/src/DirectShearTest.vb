' Holds the setup, sample measurements and shear readings of one direct shear test, and saves them
' to XML and loads them back. WriteToXML writes the test settings, then each optional measurement
' that has a value, then one child element per reading in list order. ReadFromXML takes the child
' nodes of such an element, rebuilds the Readings list and hands each reading element to
' DirectShearReading.ReadFromXML. AreaFactor gives the share of the sample still in contact at a
' given shear displacement, and Clone copies the test's fields but not its readings.
Imports System.Data.Common
Imports System.Windows.Forms.DataVisualization
Imports System.Xml

Module MOD_DirectShear
    Public Class DirectShearTest
        Public UnitSystem As Integer
        Public Const Units_US = 0
        Public Const Units_METRIC = 1

        Public SampleType As Integer
        Public Const Sample_Saturated = 0
        Public Const Sample_Natural = 1
        Public Const Sample_Other = 2

        Public SampleShape As Integer
        Public Const Sample_Circular = 0
        Public Const Sample_Rect = 1
        Public Sample_Diam As Double = 100
        Public Sample_Width As Double = 100
        ''' <summary>
        ''' Evaluated once at construction from the default diameter, giving π·100²/4 ≈ 7853.98;
        ''' within this class it changes afterwards only when ReadFromXML loads a stored value.
        ''' </summary>
        Public Sample_Area As Double = Math.PI * (Sample_Diam ^ 2) / 4

        Public IncludeAreaCorrections As Boolean = True
        Public RingFactor As Double = 10 'R_ring
        Public RingFactorVertical As Double = 10 'R_ring

        Public Gs As Double = 2.75

        ''' <summary>
        ''' These Object fields stay Nothing until a value is entered or loaded, and otherwise hold
        ''' a boxed Double, so WriteToXML can skip measurements that were never given.
        ''' </summary>
        Public Height_Initial As Object
        Public Height_Preshear As Object
        Public Height_Final As Object

        ''' <summary>
        ''' The weights are copied by Clone but are neither written nor read by the XML methods.
        ''' </summary>
        Public Wt_Wet_Soil_Tare As Object
        Public Wt_Tare As Object
        Public Wt_soil_Dry As Object

        Public Water_Content As Object
        Public Dry_Density As Object
        Public Wet_Density As Object

        Public Readings As New List(Of DirectShearReading)

        ''' <summary>
        ''' Numbers and Booleans become element text through Visual Basic's implicit conversion to
        ''' String, and ReadFromXML converts the text back the same way.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("DirectShearTest")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("UnitSystem", UnitSystem)
            w.WriteElementString("SampleType", SampleType)
            w.WriteElementString("SampleShape", SampleShape)
            w.WriteElementString("Sample_Diam", Sample_Diam)
            w.WriteElementString("Sample_Width", Sample_Width)
            w.WriteElementString("Sample_Area", Sample_Area)
            w.WriteElementString("IncludeAreaCorrections", IncludeAreaCorrections)
            w.WriteElementString("RingFactor", RingFactor)
            w.WriteElementString("RingFactorVertical", RingFactorVertical)
            w.WriteElementString("Gs", Gs)
            ' A measurement still set to Nothing gets no element, so loading the file later leaves
            ' that field as it was.
            If Not Height_Initial Is Nothing Then w.WriteElementString("Height_Initial", Height_Initial)
            If Not Height_Preshear Is Nothing Then w.WriteElementString("Height_Preshear", Height_Preshear)
            If Not Height_Final Is Nothing Then w.WriteElementString("Height_Final", Height_Final)
            If Not Water_Content Is Nothing Then w.WriteElementString("Water_Content", Water_Content)
            If Not Dry_Density Is Nothing Then w.WriteElementString("Dry_Density", Dry_Density)
            If Not Wet_Density Is Nothing Then w.WriteElementString("Wet_Density", Wet_Density)
            ' Starts at -1 so the first reading gets 0, and the rest get consecutive indices in
            ' list order.
            Dim i As Integer = -1
            For Each r In Readings
                i += 1
                r.WriteToXML(w, i)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Element names it doesn't know are ignored, and text that can't convert to the field's
        ''' type raises a cast exception partway through the load.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As XmlNodeList)
            ' Cleared first so that loading into an existing test replaces its readings instead of
            ' adding to them, while the scalar fields are simply overwritten by whichever elements
            ' are present.
            Readings.Clear()
            For Each n As XmlNode In xl
                Select Case n.LocalName
                    Case "UnitSystem" : UnitSystem = n.InnerText
                    Case "SampleType" : SampleType = n.InnerText
                    Case "SampleShape" : SampleShape = n.InnerText
                    Case "Sample_Diam" : Sample_Diam = n.InnerText
                    Case "Sample_Width" : Sample_Width = n.InnerText
                    Case "Sample_Area" : Sample_Area = n.InnerText
                    Case "IncludeAreaCorrections" : IncludeAreaCorrections = n.InnerText
                    Case "RingFactor" : RingFactor = n.InnerText
                    Case "RingFactorVertical" : RingFactorVertical = n.InnerText
                    Case "Gs" : Gs = n.InnerText
                    ' Converting through a Double local makes the Object field hold a number
                    ' rather than the element's string.
                    Case "Height_Initial" : Dim v As Double = n.InnerText : Height_Initial = v
                    Case "Height_Preshear" : Dim v As Double = n.InnerText : Height_Preshear = v
                    Case "Height_Final" : Dim v As Double = n.InnerText : Height_Final = v
                    Case "Water_Content" : Dim v As Double = n.InnerText : Water_Content = v
                    Case "Dry_Density" : Dim v As Double = n.InnerText : Dry_Density = v
                    Case "Wet_Density" : Dim v As Double = n.InnerText : Wet_Density = v
                    ' Each reading is built fresh, so any field missing from its element keeps its
                    ' default of 0 or Nothing, and readings are appended in document order.
                    Case "DirectShearReading"
                        Dim w As New DirectShearReading
                        w.ReadFromXML(n.ChildNodes)
                        Readings.Add(w)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Share of the sample area still in contact after a shear displacement dx (in the unit of
        ''' the sample size): the overlap of two circles dx apart over the circle for a circular
        ''' sample, (width - dx) / width for a rectangular one. Any SampleShape other than circular
        ''' or rectangular falls through and returns 0.
        ''' </summary>
        Public Function AreaFactor(ByRef dx As Double) As Double
            Select Case SampleShape
                Case Sample_Circular
                    ' Area_InteresectingCircles takes one segment, half the overlap, off the circle.
                    Dim a As Double = Math.PI * (Sample_Diam ^ 2) / 4
                    Return 2 * (a - Mod_Math.Area_InteresectingCircles(Sample_Diam, dx)) / a

                Case Sample_Rect
                    ' For example, width 100 and dx 10 give (100 − 10) / 100 = 0.9, and dx equal
                    ' to the width gives 0.
                    Return (Sample_Width - dx) / Sample_Width

            End Select
        End Function
        ''' <summary>
        ''' ByRef is needed because the caller's variable is replaced by a new instance rather than
        ''' filled in.
        ''' </summary>
        Public Sub CopyTo(ByRef t As DirectShearTest)
            t = Clone()
        End Sub
        ''' <summary>
        ''' Sample_Area is copied as stored rather than recomputed, and the new test starts with an
        ''' empty Readings list.
        ''' </summary>
        Public Function Clone() As DirectShearTest
            Dim l As New DirectShearTest
            With l
                .UnitSystem = UnitSystem
                .SampleType = SampleType
                .SampleShape = SampleShape
                .Sample_Diam = Sample_Diam
                .Sample_Width = Sample_Width
                .Sample_Area = Sample_Area
                .IncludeAreaCorrections = IncludeAreaCorrections
                .RingFactor = RingFactor
                .RingFactorVertical = RingFactorVertical
                .Gs = Gs
                .Height_Initial = Height_Initial
                .Height_Preshear = Height_Preshear
                .Height_Final = Height_Final

                .Wt_Wet_Soil_Tare = Wt_Wet_Soil_Tare
                .Wt_Tare = Wt_Tare
                .Wt_soil_Dry = Wt_soil_Dry

                .Water_Content = Water_Content
                .Dry_Density = Dry_Density
                .Wet_Density = Wet_Density
            End With

            Return l
        End Function

    End Class
    ''' <summary>
    ''' One recorded step of the shear, where DY, Relative_DY and Load_Reading use Nothing for "not
    ''' entered", as the test's optional measurements do.
    ''' </summary>
    Public Class DirectShearReading
        Public DX As Double
        Public Relative_DX As Double
        Public DY As Object
        Public Relative_DY As Object
        Public Area As Double
        Public Load_Reading As Object
        Public ShearLoad As Double
        Public ShearStress As Double
        Public NormalStress As Double
        Public Strain As Double

        ''' <summary>
        ''' All value fields are copied directly, and the Object fields share their boxed Doubles
        ''' with the original.
        ''' </summary>
        Public Function Clone() As DirectShearReading
            Dim l As New DirectShearReading
            With l
                .DX = DX
                .Relative_DX = Relative_DX
                .DY = DY
                .Relative_DY = Relative_DY
                .Area = Area
                .Load_Reading = Load_Reading
                .ShearLoad = ShearLoad
                .ShearStress = ShearStress
                .NormalStress = NormalStress
                .Strain = Strain
            End With
            Return l
        End Function

        ''' <summary>
        ''' ID receives the reading's zero-based position from DirectShearTest.WriteToXML, and the
        ''' optional Object fields are skipped when they are Nothing.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("DirectShearReading")
            w.WriteStartAttribute("ID", ID)
            w.WriteElementString("DX", DX)
            w.WriteElementString("Relative_DX", Relative_DX)
            If Not DY Is Nothing Then w.WriteElementString("DY", DY)
            If Not Relative_DY Is Nothing Then w.WriteElementString("Relative_DY", Relative_DY)
            w.WriteElementString("Area", Area)
            If Not Load_Reading Is Nothing Then w.WriteElementString("Load_Reading", Load_Reading)
            w.WriteElementString("ShearLoad", ShearLoad)
            w.WriteElementString("ShearStress", ShearStress)
            w.WriteElementString("NormalStress", NormalStress)
            w.WriteElementString("Strain", Strain)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Nothing is reset before the loop, so only fields with a matching element change, and
        ''' unknown element names are ignored.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wl As XmlNodeList)
            For Each n As XmlNode In wl
                Select Case n.LocalName
                    Case "DX" : DX = n.InnerText
                    Case "Relative_DX" : Relative_DX = n.InnerText
                    Case "DY" : Dim v As Double = n.InnerText : DY = v
                    Case "Relative_DY" : Dim v As Double = n.InnerText : Relative_DY = v
                    Case "Area" : Area = n.InnerText
                    Case "Load_Reading" : Dim v As Double = n.InnerText : Load_Reading = v
                    Case "ShearLoad" : ShearLoad = n.InnerText
                    Case "ShearStress" : ShearStress = n.InnerText
                    Case "NormalStress" : NormalStress = n.InnerText
                    Case "Strain" : Strain = n.InnerText

                End Select
            Next
        End Sub

    End Class
End Module
