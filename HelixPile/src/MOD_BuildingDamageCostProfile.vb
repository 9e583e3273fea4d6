''' <summary>
''' Holds the building damage cost model: settings for a cost analysis, named cost profiles made of
''' strain bands, the band records, and the cost result record. A profile is filled either by one of
''' its preset routines or from XML. It then maps a tensile strain to a band and to cost values
''' taken from that band's end points. Each class writes itself to an XmlWriter and reads back from
''' the child nodes of its own element, with list helpers that wrap items in a container element.
''' Numbers pass to and from XML text through Visual Basic's implicit conversions, which follow the
''' current culture.
''' </summary>
Module MOD_BuildingDamageCostProfile
    ''' <summary>
    ''' Analysis options, with ProfileTag naming the profile to use. ShowAverageCosts and
    ''' ContourResults are Shared, so every instance reads and writes the same two values.
    ''' </summary>
    Public Class BuildingDamageCostAnalysisSettings
        Public AnalysisMode As Integer = 0
        Public ProfileTag As String
        Public Shared ShowAverageCosts As Boolean
        Public Shared ContourResults As Integer
        ''' <summary>
        ''' Integer codes for ContourResults. They are Shared fields, not constants, so code can
        ''' reassign them.
        ''' </summary>
        Public Shared ContourResults_None As Integer = 0
        Public Shared ContourResults_Cost_Average As Integer = 1
        Public Shared ContourResults_Cost_95 As Integer = 2
        Public Shared ContourResults_Total_Cost As Integer = 3
        Public Shared ContourResults_Total_Cost_95 As Integer = 4
        Public Shared ContourResults_DamageCategory As Integer = 5
        ''' <summary>
        ''' Writes the two Shared values along with the instance fields, so saving any instance
        ''' records the current process-wide settings.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "BuildingDamageCostAnalysisSettings")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("AnalysisMode", AnalysisMode)
            w.WriteElementString("ProfileTag", ProfileTag)
            w.WriteElementString("ShowAverageCosts", ShowAverageCosts)
            w.WriteElementString("ContourResults", ContourResults)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Elements with unknown names are ignored, and a missing element leaves its field
        ''' unchanged. Reading ShowAverageCosts or ContourResults overwrites the Shared value for
        ''' every instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            For Each xNod As System.Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "AnalysisMode" : AnalysisMode = xNod.InnerText
                    Case "ProfileTag" : ProfileTag = xNod.InnerText
                    Case "ShowAverageCosts" : ShowAverageCosts = xNod.InnerText
                    Case "ContourResults" : ContourResults = xNod.InnerText
                End Select
            Next

        End Sub
    End Class
    ''' <summary>
    ''' A named set of damage bands, plus a general property cost per area in the given currency and
    ''' area units.
    ''' </summary>
    Public Class BuildingDamageCostProfile
        Public NAME As String = "Building damage cost profile"
        Public TAG As String

        Public GeneralPropertyCostPerUnitArea As Double
        Public CurrencyDescribe As String
        Public AreaUnits As String = "m2"
        ''' <summary>
        ''' An empty tag leaves TAG as Nothing. Clone and XML reading start from this state.
        ''' </summary>
        Sub New(ByRef TagVal As String)
            If TagVal <> "" Then TAG = TagVal
        End Sub
        ''' <summary>
        ''' Bands in ascending strain order. ReturnBaseApplicableCostCategoryFromTensileStrain scans
        ''' this list in order and falls back to its last entry.
        ''' </summary>
        Public Items As New List(Of BuildingDamageCostCategory)
        ''' <summary>
        ''' Increments the caller's counter through ByRef and builds the tag from the new value. For
        ''' example, a counter of 4 becomes 5 and yields "BLDGP_5".
        ''' </summary>
        Public Shared Function SetNextTagBuildingDamageCostProfile(ByRef CounterTemp As Integer) As String
            CounterTemp += 1
            Return "BLDGP_" & CounterTemp
        End Function
        ''' <summary>
        ''' Returns the first profile whose TAG equals the given tag, or Nothing if no profile
        ''' matches or the list is Nothing. Visual Basic string equality treats Nothing and "" as
        ''' equal, so a profile with no tag matches "".
        ''' </summary>
        Public Shared Function GetByTag(ByRef TAG_TO_MATCH As String, ByRef L As List(Of BuildingDamageCostProfile)) As BuildingDamageCostProfile
            If L Is Nothing Then Return Nothing
            For Each Item In L
                If Item.TAG = TAG_TO_MATCH Then Return Item
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Builds a new list of deep copies. A Nothing list gives back Nothing, not an empty list.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of BuildingDamageCostProfile)) As List(Of BuildingDamageCostProfile)
            If L Is Nothing Then Return Nothing
            Dim Ln As New List(Of BuildingDamageCostProfile)
            For Each Item In L
                Ln.Add(Item.Clone())
            Next
            Return Ln
        End Function
        ''' <summary>
        ''' Copies the scalar fields and clones each band, so changing the copy's Items never
        ''' touches this profile's bands.
        ''' </summary>
        Public Function Clone() As BuildingDamageCostProfile
            Dim COS As New BuildingDamageCostProfile("")
            COS.NAME = NAME
            COS.TAG = TAG
            COS.GeneralPropertyCostPerUnitArea = GeneralPropertyCostPerUnitArea
            COS.CurrencyDescribe = CurrencyDescribe
            COS.AreaUnits = AreaUnits
            For Each itm As BuildingDamageCostCategory In Items
                COS.Items.Add(itm.Clone())
            Next
            Return COS
        End Function

        ''' <summary>
        ''' SetNYC, SetAthens and SetParis rebuild the bands through SetBurlandMaier and then
        ''' replace the currency, area units and unit cost. The band table stays the same for all of
        ''' them.
        ''' </summary>
        Sub SetNYC()
            SetBurlandMaier()
            ' SetBurlandMaier has just assigned a NAME that starts with "Burland", so this test
            ' passes here and the city name is always applied.
            If NAME = "" Or NAME.StartsWith("Burland") Then
                NAME = "New York City costs"
            End If
            CurrencyDescribe = "USD $"
            AreaUnits = "ft2"
            GeneralPropertyCostPerUnitArea = 350
        End Sub
        Sub SetAthens()
            SetBurlandMaier()
            If NAME = "" Or NAME.StartsWith("Burland") Then
                NAME = "Athens, Greece cost"
            End If
            ' AreaUnits is not reset by SetBurlandMaier, so it is set here.
            CurrencyDescribe = "EUR"
            AreaUnits = "m2"
            GeneralPropertyCostPerUnitArea = 1100
        End Sub
        Sub SetParis()
            SetBurlandMaier()

            If NAME = "" Or NAME.StartsWith("Burland") Then
                NAME = "Paris France costs"
            End If
            CurrencyDescribe = "EUR"
            AreaUnits = "m2"
            GeneralPropertyCostPerUnitArea = 4500
        End Sub
        ''' <summary>
        ''' Sets NAME, the unit cost and the currency, and replaces Items with five bands
        ''' (categories 0 to 5). AreaUnits is left untouched. Neighbouring bands share their
        ''' boundary strain and cost values, so the piecewise values join up at each boundary.
        ''' </summary>
        Sub SetBurlandMaier()
            NAME = "Burland-Maier 2018-UK"
            GeneralPropertyCostPerUnitArea = 2400
            CurrencyDescribe = "GBP"
            Dim C0 As New BuildingDamageCostCategory With {
                .CAT_MIN = 0, .CAT_MAX = 1,
                .STRAIN_MIN = 0, .STRAIN_MAX = 0.05,
                .COST_AVE_P_MIN = 0, .COST_AVE_P_MAX = 0.02,
                .COST_95_P_MIN = 0, .COST_95_P_MAX = 0.0485
            }
            Dim C1 As New BuildingDamageCostCategory With {
                .CAT_MIN = 1, .CAT_MAX = 2,
                .STRAIN_MIN = 0.05, .STRAIN_MAX = 0.075,
                .COST_AVE_P_MIN = 0.02, .COST_AVE_P_MAX = 0.1,
                .COST_95_P_MIN = 0.0485, .COST_95_P_MAX = 0.375
            }
            Dim C2 As New BuildingDamageCostCategory With {
                .CAT_MIN = 2, .CAT_MAX = 3,
                .STRAIN_MIN = 0.075, .STRAIN_MAX = 0.15,
                .COST_AVE_P_MIN = 0.1, .COST_AVE_P_MAX = 0.4,
                .COST_95_P_MIN = 0.375, .COST_95_P_MAX = 1.375
            }
            Dim C3 As New BuildingDamageCostCategory With {
                .CAT_MIN = 3, .CAT_MAX = 4,
                .STRAIN_MIN = 0.15, .STRAIN_MAX = 0.3,
                .COST_AVE_P_MIN = 0.4, .COST_AVE_P_MAX = 0.75,
                .COST_95_P_MIN = 1.375, .COST_95_P_MAX = 2.083
            }
            Dim C4 As New BuildingDamageCostCategory With {
                .CAT_MIN = 4, .CAT_MAX = 5,
                .STRAIN_MIN = 0.3, .STRAIN_MAX = 0.35,
                .COST_AVE_P_MIN = 0.75, .COST_AVE_P_MAX = 1,
                .COST_95_P_MIN = 2.083, .COST_95_P_MAX = 2.67
            }
            ' Clears Items before adding, so calling a preset again does not stack bands, and the
            ' strain scaling below runs on fresh values only.
            Items.Clear()
            Items.Add(C0)
            Items.Add(C1)
            Items.Add(C2)
            Items.Add(C3)
            Items.Add(C4)
            ' Scales the strain limits by the default factor of 0.01. For example, band C1 becomes
            ' 0.0005 to 0.00075.
            Me.MultipleStrainsByValue()
        End Sub
        ''' <summary>
        ''' Multiplies both strain limits of every band in place. Each call compounds: calling it
        ''' twice with 0.01 scales by 0.0001. Cost values are not changed.
        ''' </summary>
        Sub MultipleStrainsByValue(Optional ByRef val As Double = 0.01)
            For Each itm As BuildingDamageCostCategory In Me.Items
                itm.STRAIN_MAX *= val
                itm.STRAIN_MIN *= val
            Next
        End Sub
        ''' <summary>
        ''' Returns the first band whose inclusive range holds eT. A strain that sits on a shared
        ''' boundary goes to the lower band. After SetBurlandMaier, 0.0005 falls in C0, not C1.
        ''' </summary>
        Function ReturnBaseApplicableCostCategoryFromTensileStrain(ByRef eT As Double) As BuildingDamageCostCategory
            For Each CAT In Items
                If CAT.STRAIN_MIN <= eT And eT <= CAT.STRAIN_MAX Then Return CAT
            Next
            ' A strain outside every band, including one above the top limit, gets the last band.
            ' At least one band must exist, or indexing at Count - 1 throws.
            Return Me.Items(Me.Items.Count - 1)
        End Function
        ''' <summary>
        ''' Finds the band for eT, then takes its cost values from that band's end points. Only
        ''' COST_AVERAGE and COST_95_PERCENT are set; the totals stay at zero.
        ''' </summary>
        Function ReturnAverageAndTotalCostProfileAtStrainValue(ByRef eT As Double) As BuildingDamageCost
            Dim Cat As BuildingDamageCostCategory = Me.ReturnBaseApplicableCostCategoryFromTensileStrain(eT)
            Dim BC As New BuildingDamageCost
            ' At or above the band's top strain, the band's maximum costs are used directly. With
            ' the preset bands, eT = 0.005 falls back to C4 (0.003 to 0.0035), so it gets 1 and
            ' 2.67. eT = 0.0005 hits the top of C0 and gets 0.02 and 0.0485.
            If eT >= Cat.STRAIN_MAX Then
                BC.COST_AVERAGE = Cat.COST_AVE_P_MAX
                BC.COST_95_PERCENT = Cat.COST_95_P_MAX
            Else
                ' Below the top, each cost comes from Find_VALinBetweenX, given eT and the band's
                ' two (strain, cost) end points.
                BC.COST_AVERAGE = Find_VALinBetweenX(eT, Cat.STRAIN_MIN, Cat.COST_AVE_P_MIN, Cat.STRAIN_MAX, Cat.COST_AVE_P_MAX)
                BC.COST_95_PERCENT = Find_VALinBetweenX(eT, Cat.STRAIN_MIN, Cat.COST_95_P_MIN, Cat.STRAIN_MAX, Cat.COST_95_P_MAX)
            End If
            ' A NaN result is turned into zero, so callers never receive NaN costs.
            If Double.IsNaN(BC.COST_AVERAGE) Then BC.COST_AVERAGE = 0
            If Double.IsNaN(BC.COST_95_PERCENT) Then BC.COST_95_PERCENT = 0
            Return BC
        End Function
        ''' <summary>
        ''' Wraps each profile in a container element tagged ID="List". Each child's ID attribute is
        ''' its position, starting at 0; reading ignores it.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of BuildingDamageCostProfile), Optional ByRef GENNAME As String = "BuildingDamageCostProfileList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim ID As Integer = -1
            For Each Item In L
                ID += 1 : Item.WriteToXML(w, ID)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the caller's list with a new one (ByRef), so any earlier contents are dropped.
        ''' Only child elements named BuildingDamageCostProfile become items.
        ''' </summary>
        Public Shared Sub ReadXMLList(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of BuildingDamageCostProfile))
            L = New List(Of BuildingDamageCostProfile)
            For Each xNod As Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "BuildingDamageCostProfile"
                        Dim Item As New BuildingDamageCostProfile("")
                        Item.ReadXML(xNod.ChildNodes)
                        L.Add(Item)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The element name is fixed as BuildingDamageCostProfile, which is the name ReadXMLList
        ''' looks for. The bands are nested under an "Items" container.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BuildingDamageCostProfile")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("GeneralPropertyCostPerUnitArea", GeneralPropertyCostPerUnitArea)
            w.WriteElementString("CurrencyDescribe", CurrencyDescribe)
            w.WriteElementString("AreaUnits", AreaUnits)
            BuildingDamageCostCategory.WriteXMLList(w, Me.Items, "Items")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Unknown elements are skipped, and missing ones keep the values set by the constructor or
        ''' by earlier code.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            For Each xNod As System.Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "NAME" : NAME = xNod.InnerText
                    Case "TAG" : TAG = xNod.InnerText
                    Case "GeneralPropertyCostPerUnitArea" : GeneralPropertyCostPerUnitArea = xNod.InnerText
                    Case "CurrencyDescribe" : CurrencyDescribe = xNod.InnerText
                    Case "AreaUnits" : AreaUnits = xNod.InnerText
                    ' Passing the field ByRef lets ReadXMLlist assign a new list to Items, so
                    ' saved bands replace any existing ones instead of adding to them.
                    Case "Items" : BuildingDamageCostCategory.ReadXMLlist(xNod.ChildNodes, Items)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' One damage band: the category numbers at its two ends, its strain range, and the average and
    ''' 95 cost values at STRAIN_MIN and STRAIN_MAX.
    ''' </summary>
    Public Class BuildingDamageCostCategory
        Public CAT_MIN As Integer
        Public CAT_MAX As Integer
        Public STRAIN_MIN As Double
        Public STRAIN_MAX As Double
        Public COST_AVE_P_MIN As Double
        Public COST_AVE_P_MAX As Double
        Public COST_95_P_MIN As Double
        Public COST_95_P_MAX As Double

        ''' <summary>
        ''' All fields are value types, so this member-by-member copy is fully independent of the
        ''' source.
        ''' </summary>
        Public Function Clone() As BuildingDamageCostCategory
            Return New BuildingDamageCostCategory With {.CAT_MIN = CAT_MIN, .CAT_MAX = CAT_MAX, .STRAIN_MIN = STRAIN_MIN, .STRAIN_MAX = STRAIN_MAX, .COST_95_P_MAX = COST_95_P_MAX, .COST_95_P_MIN = COST_95_P_MIN, .COST_AVE_P_MAX = COST_AVE_P_MAX, .COST_AVE_P_MIN = COST_AVE_P_MIN}
        End Function
        ''' <summary>
        ''' Same container layout as the profile list: an element tagged ID="List" whose children
        ''' carry ID attributes 0, 1, 2 and so on.
        ''' </summary>
        Public Shared Sub WriteXMLList(ByRef w As Xml.XmlWriter, ByRef L As List(Of BuildingDamageCostCategory), ByRef GENNAME As String)
            Dim ID As Integer = -1
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            For Each Item In L
                ID += 1 : Item.WriteToXML(w, ID)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns a new list through ByRef and adds only elements named
        ''' BuildingDamageCostCategory, in document order, which the band lookup relies on.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As System.Xml.XmlNodeList, ByRef L As List(Of BuildingDamageCostCategory))
            L = New List(Of BuildingDamageCostCategory)
            For Each xNod As System.Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "BuildingDamageCostCategory"
                        Dim Item As New BuildingDamageCostCategory
                        Item.ReadXML(xNod.ChildNodes)
                        L.Add(Item)
                End Select
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BuildingDamageCostCategory")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CAT_MIN", CAT_MIN)
            w.WriteElementString("CAT_MAX", CAT_MAX)
            w.WriteElementString("STRAIN_MIN", STRAIN_MIN)
            w.WriteElementString("STRAIN_MAX", STRAIN_MAX)
            w.WriteElementString("COST_AVE_P_MIN", COST_AVE_P_MIN)
            w.WriteElementString("COST_AVE_P_MAX", COST_AVE_P_MAX)
            w.WriteElementString("COST_95_P_MIN", COST_95_P_MIN)
            w.WriteElementString("COST_95_P_MAX", COST_95_P_MAX)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Text is converted implicitly to Integer or Double, so text that cannot be converted
        ''' throws here.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As System.Xml.XmlNodeList)
            For Each xNod As System.Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "CAT_MIN" : CAT_MIN = xNod.InnerText
                    Case "CAT_MAX" : CAT_MAX = xNod.InnerText
                    Case "STRAIN_MIN" : STRAIN_MIN = xNod.InnerText
                    Case "STRAIN_MAX" : STRAIN_MAX = xNod.InnerText
                    Case "COST_AVE_P_MIN" : COST_AVE_P_MIN = xNod.InnerText
                    Case "COST_AVE_P_MAX" : COST_AVE_P_MAX = xNod.InnerText
                    Case "COST_95_P_MIN" : COST_95_P_MIN = xNod.InnerText
                    Case "COST_95_P_MAX" : COST_95_P_MAX = xNod.InnerText

                End Select
            Next
        End Sub

    End Class
    ''' <summary>
    ''' Cost result for one strain. ReturnAverageAndTotalCostProfileAtStrainValue fills the first
    ''' two fields; the totals are plain stored values.
    ''' </summary>
    Public Class BuildingDamageCost
        Public COST_AVERAGE As Double
        Public COST_95_PERCENT As Double
        Public TOTAL_AVERAGE_COST As Double
        Public TOTAL_95_COST As Double
        ''' <summary>
        ''' Each item is written under the fixed name BuildingDamageCost, the name that ReadXMLlist
        ''' filters on.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of BuildingDamageCost), Optional ByRef GENNAME As String = "BuildingDamageCostList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim ID As Integer = -1
            For Each Item In L
                ID += 1 : Item.WriteToXML(w, ID, "BuildingDamageCost")
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the caller's list and keeps only BuildingDamageCost elements.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of BuildingDamageCost))
            L = New List(Of BuildingDamageCost)
            For Each xNod As Xml.XmlNode In wl
                Select Case xNod.LocalName
                    Case "BuildingDamageCost"
                        Dim Item As New BuildingDamageCost
                        Item.ReadXML(xNod.ChildNodes)
                        L.Add(Item)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "BuildingDamageCost")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("COST_AVERAGE", COST_AVERAGE)
            w.WriteElementString("COST_95_PERCENT", COST_95_PERCENT)
            w.WriteElementString("TOTAL_AVERAGE_COST", TOTAL_AVERAGE_COST)
            w.WriteElementString("TOTAL_95_COST", TOTAL_95_COST)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Missing elements leave their fields at zero for a new instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xNod As Xml.XmlNode In wn
                Select Case xNod.LocalName
                    Case "COST_AVERAGE" : COST_AVERAGE = xNod.InnerText
                    Case "COST_95_PERCENT" : COST_95_PERCENT = xNod.InnerText
                    Case "TOTAL_AVERAGE_COST" : TOTAL_AVERAGE_COST = xNod.InnerText
                    Case "TOTAL_95_COST" : TOTAL_95_COST = xNod.InnerText
                End Select
            Next
        End Sub

    End Class
End Module
