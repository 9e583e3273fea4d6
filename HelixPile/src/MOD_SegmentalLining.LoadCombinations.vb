' Reads TBM profile data from XML, and saves and loads segmental lining load combinations and a
' tunnel gasket results record to and from XML. It also finds items in a list by tag. Each load
' combination gets a tag from a shared counter. Preset factories fill in whole factor sets for
' static ULS, static SLS and two seismic cases. WriteXMLlist saves the counter before the items
' and ReadXMLlist puts it back, so tags issued after loading carry on from the saved value.
' Instances rebuilt from XML or cloned are built without a new tag, so they leave the counter
' unchanged.
Partial Module MOD_SegmentalLining

    'TBM profile pads----------------------------------------------------
    Partial Class TBMprofile

        ''' <summary>
        ''' Copies the text of each recognised child element into the field with the same name.
        ''' Unknown elements are ignored, fields with no element keep their current values, and a
        ''' repeated element overwrites the earlier one. Non-string fields get the text through
        ''' implicit conversion, which throws on text that cannot convert.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each SX As Xml.XmlNode In wn
                Select Case SX.LocalName
                    Case "Name" : Name = SX.InnerText
                    Case "TAG" : TAG = SX.InnerText
                    Case "Manufacturer" : Manufacturer = SX.InnerText
                    Case "NumberOfPads" : NumberOfPads = SX.InnerText
                    Case "ForcePerPadShoe" : ForcePerPadShoe = SX.InnerText
                    Case "MaxPadThrust" : MaxPadThrust = SX.InnerText
                    Case "EffectiveRamShoeWidth" : EffectiveRamShoeWidth = SX.InnerText
                    Case "EffectiveRamShoeHeight" : EffectiveRamShoeHeight = SX.InnerText
                    Case "PadArea" : PadArea = SX.InnerText
                    Case "AppliedPressureUnderPadArea" : AppliedPressureUnderPadArea = SX.InnerText
                    Case "EccentricitySegmentToRamShoe" : EccentricitySegmentToRamShoe = SX.InnerText
                    Case "EccentricitySegmentToBearingArea" : EccentricitySegmentToBearingArea = SX.InnerText
                    Case "EccentricityMaxSegmentAndRamShoeContactArea" : EccentricityMaxSegmentAndRamShoeContactArea = SX.InnerText
                    Case "MyUnitSystem" : MyUnitSystem = SX.InnerText
                    Case "TBMdiameter" : TBMdiameter = SX.InnerText
                    Case "ExcavationDiameter" : ExcavationDiameter = SX.InnerText
                    Case "HasEPB" : HasEPB = SX.InnerText
                    Case "EPBpressure" : EPBpressure = SX.InnerText
                    Case "NominalTorque" : NominalTorque = SX.InnerText
                    Case "BreaktrhoughTorque" : BreaktrhoughTorque = SX.InnerText
                    Case "TotalLength" : TotalLength = SX.InnerText
                    Case "ShieldLength" : ShieldLength = SX.InnerText
                    Case "RamShoeOutsideWidth" : RamShoeOutsideWidth = SX.InnerText
                    Case "RamShoeInnerWidth" : RamShoeInnerWidth = SX.InnerText
                    Case "RamShoeThickness" : RamShoeThickness = SX.InnerText
                    Case "mFriction" : mFriction = SX.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Scans the list in order and returns the first profile whose TAG equals the given one.
        ''' Returns Nothing for a null or empty list or when nothing matches. Under VB string
        ''' equality, a Nothing tag and an empty string compare equal.
        ''' </summary>
        Shared Function ReturnFromTag(ByRef L As List(Of TBMprofile), ByRef TAG_TO_MATCH As String) As TBMprofile
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each SC In L
                If SC.TAG = TAG_TO_MATCH Then Return SC
            Next
            Return Nothing
        End Function
        Shared Function ReturnIndexFromTag(ByRef L As List(Of TBMprofile), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1

            ' Starts at -1 and is incremented before the comparison, so the first element reports
            ' index 0, while -1 is kept for not found.
            Dim i As Integer = -1
            For Each SC In L
                i += 1
                If SC.TAG = TAG_TO_MATCH Then Return i
            Next

            Return -1
        End Function

    End Class
    Class SegmentalLiningLoadComb
        ''' <summary>
        ''' Shared by all instances. Starting at -1 means the first GetNextTag call yields
        ''' "SEGLOADC_0". ReadXMLlist overwrites this value from a saved file.
        ''' </summary>
        Public Shared CounterNextItem As Integer = -1

        Public IsSLS As Boolean = False
        Public IsEQ As Boolean = False
        Public Name As String = "Static ULS"

        ''' <summary>
        ''' These defaults are the same as the values SetULS assigns, so a plain New instance
        ''' already carries the static ULS factor set.
        ''' </summary>
        Public DeadLoadFactor As Double = 1.5
        Public GroundPressure As Double = 1.5
        Public ImposedLoad As Double = 1.5
        Public DerailmentCollision As Double = 1.5
        Public HandlingLoad As Double = 5
        Public TBMramShoe As Double = 1.2
        Public EQ As Double = 0

        ''' <summary>
        ''' Identity used by the tag lookups. It stays Nothing for an instance built with SetTag
        ''' False until ReadXML or Clone fills it.
        ''' </summary>
        Public TAG As String

        ''' <summary>
        ''' Copies every flag, name and factor into an instance built without a tag, so cloning
        ''' never advances CounterNextItem. The copy keeps the source TAG only when CloneTag is
        ''' True; otherwise its TAG is Nothing, and lookups cannot tell it apart from other untagged
        ''' items.
        ''' </summary>
        Public Function Clone(Optional CloneTag As Boolean = False) As SegmentalLiningLoadComb
            Dim o As New SegmentalLiningLoadComb(False)
            o.IsSLS = IsSLS
            o.IsEQ = IsEQ
            o.Name = Name
            o.DeadLoadFactor = DeadLoadFactor
            o.GroundPressure = GroundPressure
            o.ImposedLoad = ImposedLoad
            o.DerailmentCollision = DerailmentCollision
            o.HandlingLoad = HandlingLoad
            o.TBMramShoe = TBMramShoe
            o.EQ = EQ
            If CloneTag = True Then o.TAG = Me.TAG
            Return o
        End Function


        ''' <summary>
        ''' SetTag defaults to True, so New with no arguments uses up the next counter value. Pass
        ''' False when the tag will come from XML or a clone.
        ''' </summary>
        Sub New(Optional ByVal SetTag As Boolean = True)
            If SetTag = True Then TAG = GetNextTag()
        End Sub

        ''' <summary>
        ''' Increments first and then formats the tag. For example, with the counter at 4 this
        ''' returns "SEGLOADC_5" and leaves 5 stored.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterNextItem += 1
            Return "SEGLOADC_" & CounterNextItem
        End Function

        ''' <summary>
        ''' Each preset factory builds a tagged instance, so every call uses up one counter value
        ''' even if the result is thrown away.
        ''' </summary>
        Public Shared Function SetULS() As SegmentalLiningLoadComb
            Dim o As New SegmentalLiningLoadComb(True)

            o.IsSLS = False
            o.IsEQ = False
            o.Name = "Static ULS"
            o.DeadLoadFactor = 1.5
            o.GroundPressure = 1.5
            o.ImposedLoad = 1.5
            o.DerailmentCollision = 1.5
            o.HandlingLoad = 5
            o.TBMramShoe = 1.2
            o.EQ = 0

            Return o
        End Function
        Public Shared Function SetSLS() As SegmentalLiningLoadComb
            Dim o As New SegmentalLiningLoadComb(True)

            o.IsSLS = True
            o.IsEQ = False
            o.Name = "Static SLS"
            o.DeadLoadFactor = 1
            o.GroundPressure = 1
            o.ImposedLoad = 1.2
            o.DerailmentCollision = 1
            o.HandlingLoad = 1
            o.TBMramShoe = 1
            o.EQ = 0

            Return o
        End Function

        ''' <summary>
        ''' Both seismic presets set IsEQ and an EQ factor of 1 and zero the derailment and ram shoe
        ''' factors. The maximum case keeps unit factors elsewhere, while the operating case uses
        ''' 1.2 on dead, ground and imposed loads and drops the handling load.
        ''' </summary>
        Public Shared Function SetFactorsSeismicMaxDesignEQ() As SegmentalLiningLoadComb
            Dim o As New SegmentalLiningLoadComb(True)

            o.IsSLS = False
            o.IsEQ = True
            o.Name = "Max. Design Earthquake"
            o.DeadLoadFactor = 1
            o.GroundPressure = 1
            o.ImposedLoad = 1
            o.DerailmentCollision = 0
            o.HandlingLoad = 1
            o.TBMramShoe = 0
            o.EQ = 1

            Return o
        End Function
        Public Shared Function SetFactorsSeismicOperatingDesignEQ() As SegmentalLiningLoadComb
            Dim o As New SegmentalLiningLoadComb(True)

            o.IsSLS = False
            o.IsEQ = True
            o.Name = "Operating Design Earthquake"
            o.DeadLoadFactor = 1.2
            o.GroundPressure = 1.2
            o.ImposedLoad = 1.2
            o.DerailmentCollision = 0
            o.HandlingLoad = 0
            o.TBMramShoe = 0
            o.EQ = 1

            Return o
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SegmentalLiningLoadComb), ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalLiningLoadCombinationList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            ' Written before the items so that ReadXMLlist restores it, letting later GetNextTag
            ' calls continue past the tags already saved.
            w.WriteElementString("CounterNextItem", CounterNextItem)

            ' Each item's ID attribute is its zero-based position written as text; for example,
            ' the third item is written with ID "2".
            Dim i As Integer = -1
            Dim nomefile As String
            For Each SC In L
                i += 1
                nomefile = i
                SC.WriteToXML(w, nomefile, "SegmentalLiningLoadCombination")
                i = nomefile
            Next

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Appends to L without clearing it. Items are built with SetTag False, so reading does not
        ''' advance the counter, and each item takes its TAG from the XML. CounterNextItem is reset
        ''' to the saved value, replacing whatever count was reached earlier in the session.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SegmentalLiningLoadComb))
            For Each SX As Xml.XmlNode In wn
                Select Case SX.LocalName
                    Case "CounterNextItem"
                        CounterNextItem = SX.InnerText
                    Case "SegmentalLiningLoadCombination"

                        Dim O As New SegmentalLiningLoadComb(False)
                        O.ReadXML(SX.ChildNodes)
                        L.Add(O)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes one element per field, using the same names that ReadXML matches, so a field
        ''' added here needs a matching Case there. Boolean and Double values are converted to text
        ''' implicitly.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "SegmentalLiningLoadCombination")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("IsSLS", IsSLS)
            w.WriteElementString("IsEQ", IsEQ)
            w.WriteElementString("Name", Name)
            w.WriteElementString("DeadLoadFactor", DeadLoadFactor)
            w.WriteElementString("GroundPressure", GroundPressure)
            w.WriteElementString("ImposedLoad", ImposedLoad)
            w.WriteElementString("DerailmentCollision", DerailmentCollision)
            w.WriteElementString("HandlingLoad", HandlingLoad)
            w.WriteElementString("TBMramShoe", TBMramShoe)
            w.WriteElementString("EQ", EQ)

            w.WriteElementString("TAG", TAG)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads back what WriteToXML wrote. Elements are matched by local name in any order and
        ''' unknown ones are ignored. Text is converted implicitly to Boolean or Double, which
        ''' throws on text that cannot convert.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each SX As Xml.XmlNode In wn
                Select Case SX.LocalName
                    Case "IsSLS" : IsSLS = SX.InnerText
                    Case "IsEQ" : IsEQ = SX.InnerText
                    Case "Name" : Name = SX.InnerText
                    Case "DeadLoadFactor" : DeadLoadFactor = SX.InnerText
                    Case "GroundPressure" : GroundPressure = SX.InnerText
                    Case "ImposedLoad" : ImposedLoad = SX.InnerText
                    Case "DerailmentCollision" : DerailmentCollision = SX.InnerText
                    Case "HandlingLoad" : HandlingLoad = SX.InnerText
                    Case "TBMramShoe" : TBMramShoe = SX.InnerText
                    Case "EQ" : EQ = SX.InnerText

                    Case "TAG" : TAG = SX.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Same first-match linear search as the TBMprofile version. Returns Nothing for a null or
        ''' empty list or when no tag matches.
        ''' </summary>
        Shared Function ReturnFromTag(ByRef L As List(Of SegmentalLiningLoadComb), ByRef TAG_TO_MATCH As String) As SegmentalLiningLoadComb
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each SC In L
                If SC.TAG = TAG_TO_MATCH Then Return SC
            Next
            Return Nothing
        End Function
        Shared Function ReturnIndexFromTag(ByRef L As List(Of SegmentalLiningLoadComb), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1

            Dim i As Integer = -1
            For Each SC In L
                i += 1
                If SC.TAG = TAG_TO_MATCH Then Return i
            Next

            Return -1
        End Function

    End Class
    Partial Class TunnelGasketResults

        Public BoltTension As Double
        Public BoltShear As Double
        Public BoltTallow As Double
        Public BoltStressCheck As Double
        Public F0 As Double
        Public dxRelax As Double
        Public Frelax As Double
        Public gap As Double
        Public offset As Double
        Public relaxPercent As Double
        Public MaxPressure As Double
        Public LF As Double
        ''' <summary>
        ''' Created empty so that WriteToXML can test Count without first checking for Nothing.
        ''' </summary>
        Public BurstRes As New List(Of TunnelGaksetBurstingResults)

        ''' <summary>
        ''' Set a summary of Equations per topic
        ''' </summary>
        ''' <remarks></remarks>
        Public MyXML As New MyXML_Result

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TunnelGasketResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("BoltTension", BoltTension)
            w.WriteElementString("BoltShear", BoltShear)
            w.WriteElementString("BoltTallow", BoltTallow)
            w.WriteElementString("BoltStressCheck", BoltStressCheck)
            w.WriteElementString("F0", F0)
            w.WriteElementString("dxRelax", dxRelax)
            w.WriteElementString("Frelax", Frelax)
            w.WriteElementString("gap", gap)
            w.WriteElementString("offset", offset)
            w.WriteElementString("relaxPercent", relaxPercent)
            w.WriteElementString("MaxPressure", MaxPressure)
            w.WriteElementString("LF", LF)

            ' Skipped when MyXML has been set to Nothing, so the Equations element may be missing
            ' from saved output.
            If Not MyXML Is Nothing Then MyXML.SaveToXML(w, "Equations", "MyXML")

            ' No bursting element is written for an empty list, so a reader has to treat its
            ' absence as no bursting results.
            If BurstRes.Count > 0 Then
                TunnelGaksetBurstingResults.WriteXMLlist(w, BurstRes, "Bursting", "BurstRes")
            End If

            w.WriteEndElement()
        End Sub

    End Class

End Module
