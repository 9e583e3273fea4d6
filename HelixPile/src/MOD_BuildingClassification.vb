''' <summary>
''' Holds the data model for scoring buildings against ground-movement damage and for grading
''' monitored settlements, distortions and strains into alert categories, together with preset
''' tables and XML persistence. BuildingDamageClassProfile groups per-factor lists of
''' BuildingClassificationProfile rows for a set of building type codes, while
''' BuildingScoreClassification stores the chosen answers and scores for one building.
''' BuildingDamageActionLevelLimitSet holds ordered BuildingDamageActionLevelLimit levels. Each
''' level carries AlertLevelLimits ranges derived from a maximum value times percentage bounds, and
''' lookups return the first level whose inclusive range holds the absolute value. Every class
''' writes itself with WriteToXML and reads back from the child nodes of its element, so element
''' names on both sides must stay matched, and two shared counters issue tags for sets and levels.
''' </summary>
Module MOD_BuildingClassification
    'Description of the file
    '-------------------------------------------------------------
    'This file contains the definition of the module MOD_BuildingClassification which includes classes used for the classification
    'and assessment of buildings according to Greek Legislation
    Public Class BuildingScoreClassification


#Region "DataMembers"
        ''' <summary>
        ''' The category fields start at -1 while the two factors start at 1.0, so a record that was
        ''' never assigned carries neutral multipliers. ReadXML overwrites these defaults only for
        ''' elements present in the XML.
        ''' </summary>
        Public UseProfile As Integer = -1
        Public ImportanceFactor As Double = 1.0   ' Importance factor
        Public ImportanceCategory As Integer = -1 'importance category
        Public OccupancyFactor As Double = 1.0    'occupancy factor
        Public OccupancyCategory As Integer = -1 ' occupancy category

        ' A-FACTORS ON STRUCTURE QUALITY
#Region "A - STRUCTURE SCORE"


        ''' <summary>
        ''' One integer per structure-quality factor, matching the per-factor lists of
        ''' BuildingDamageClassProfile by name, except that ModificationsToLoadCarryingMembers pairs
        ''' with the list called ModificationsToStructure there and SubstrataIssues is spelled
        ''' SubStrataIssues there. No value is range-checked in this class.
        ''' </summary>
        Public AgeClass As Integer
        Public NumberOfFloors As Integer
        Public NumberOfBasementFloors As Integer
        Public FoundationType As Integer
        Public HistoryOfExistingDamage As Integer
        Public HorizontalAdditions As Integer
        Public VerticalAdditions As Integer
        Public ModificationsToLoadCarryingMembers As Integer
        Public InTouchWithOtherStructures As Integer
        Public SubstrataIssues As Integer
        Public SoftStoreyConditions As Integer
        Public SurroundingEnvironment As Integer
        Public VerticalElementArrangement As Integer
        Public VerticalElementDensity As Integer
        Public ExistingStructuralCondition As Integer
#End Region

        ' SCORES
        Public OverallScore As Double
        ''' <summary>
        ''' OverallScore and InitialDamageScore are stored results; within this module they are only
        ''' copied by Clone and carried through XML, never computed.
        ''' </summary>
        Public InitialDamageScore As Double

#End Region


#Region "Methods"
        ''' <summary>
        ''' Builds a new instance through an object initializer listing every field; since all
        ''' fields are Integer or Double, the copy shares nothing with the original. A field added
        ''' to the class must also be added here, in WriteToXML and in ReadXML, or it is silently
        ''' lost on copy or save.
        ''' </summary>
        Public Function Clone() As BuildingScoreClassification
            Clone = New HelixPile.MOD_BuildingClassification.BuildingScoreClassification With {.UseProfile = UseProfile, .ImportanceFactor = ImportanceFactor, .ImportanceCategory = ImportanceCategory, .OccupancyFactor = OccupancyFactor, .OccupancyCategory = OccupancyCategory, .AgeClass = AgeClass, .NumberOfFloors = NumberOfFloors, .NumberOfBasementFloors = NumberOfBasementFloors, .FoundationType = FoundationType, .HistoryOfExistingDamage = HistoryOfExistingDamage, .HorizontalAdditions = HorizontalAdditions, .VerticalAdditions = VerticalAdditions, .ModificationsToLoadCarryingMembers = ModificationsToLoadCarryingMembers, .InTouchWithOtherStructures = InTouchWithOtherStructures, .SubstrataIssues = SubstrataIssues, .SoftStoreyConditions = SoftStoreyConditions, .SurroundingEnvironment = SurroundingEnvironment, .VerticalElementArrangement = VerticalElementArrangement, .VerticalElementDensity = VerticalElementDensity, .ExistingStructuralCondition = ExistingStructuralCondition, .OverallScore = OverallScore, .InitialDamageScore = InitialDamageScore}
            Exit Function
        End Function
        ''' <summary>
        ''' Writes one element named GENAME with an ID attribute and one child per field. Numbers
        ''' reach WriteElementString through Visual Basic's implicit conversion to String, so the
        ''' text follows the current culture's number format, and the file round-trips when written
        ''' and read under the same culture settings.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENAME As String = "BuildingScoreClassification")
            w.WriteStartElement(GENAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("UseProfile", UseProfile)
            w.WriteElementString("ImportanceFactor", ImportanceFactor)
            w.WriteElementString("ImportanceCategory", ImportanceCategory)
            w.WriteElementString("OccupancyFactor", OccupancyFactor)
            w.WriteElementString("OccupancyCategory", OccupancyCategory)
            w.WriteElementString("AgeClass", AgeClass)
            w.WriteElementString("NumberOfFloors", NumberOfFloors)
            w.WriteElementString("NumberOfBasementFloors", NumberOfBasementFloors)
            w.WriteElementString("FoundationType", FoundationType)
            w.WriteElementString("HistoryOfExistingDamage", HistoryOfExistingDamage)
            w.WriteElementString("HorizontalAdditions", HorizontalAdditions)
            w.WriteElementString("VerticalAdditions", VerticalAdditions)
            w.WriteElementString("ModificationsToLoadCarryingMembers", ModificationsToLoadCarryingMembers)
            w.WriteElementString("InTouchWithOtherStructures", InTouchWithOtherStructures)
            w.WriteElementString("SubstrataIssues", SubstrataIssues)
            w.WriteElementString("SoftStoreyConditions", SoftStoreyConditions)
            w.WriteElementString("SurroundingEnvironment", SurroundingEnvironment)
            w.WriteElementString("VerticalElementArrangement", VerticalElementArrangement)
            w.WriteElementString("VerticalElementDensity", VerticalElementDensity)
            w.WriteElementString("ExistingStructuralCondition", ExistingStructuralCondition)
            w.WriteElementString("OverallScore", OverallScore)
            w.WriteElementString("InitialDamageScore", InitialDamageScore)

            ' Closes the GENAME element, so every child must be written between the start element
            ' and this call.
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Expects the child nodes of the element written by WriteToXML, not the element itself.
        ''' Each child is matched by LocalName, unknown names are skipped, a missing element leaves
        ''' the field's current value and a repeated element overwrites the earlier one. InnerText
        ''' is converted implicitly to the field's type, so empty or non-numeric text raises an
        ''' InvalidCastException.
        ''' </summary>
        Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "UseProfile" : UseProfile = w.InnerText
                    Case "ImportanceFactor" : ImportanceFactor = w.InnerText
                    Case "ImportanceCategory" : ImportanceCategory = w.InnerText
                    Case "OccupancyFactor" : OccupancyFactor = w.InnerText
                    Case "OccupancyCategory" : OccupancyCategory = w.InnerText
                    Case "AgeClass" : AgeClass = w.InnerText
                    Case "NumberOfFloors" : NumberOfFloors = w.InnerText
                    Case "NumberOfBasementFloors" : NumberOfBasementFloors = w.InnerText
                    Case "FoundationType" : FoundationType = w.InnerText
                    Case "HistoryOfExistingDamage" : HistoryOfExistingDamage = w.InnerText
                    Case "HorizontalAdditions" : HorizontalAdditions = w.InnerText
                    Case "VerticalAdditions" : VerticalAdditions = w.InnerText
                    Case "ModificationsToLoadCarryingMembers" : ModificationsToLoadCarryingMembers = w.InnerText
                    Case "InTouchWithOtherStructures" : InTouchWithOtherStructures = w.InnerText
                    Case "SubstrataIssues" : SubstrataIssues = w.InnerText
                    Case "SoftStoreyConditions" : SoftStoreyConditions = w.InnerText
                    Case "SurroundingEnvironment" : SurroundingEnvironment = w.InnerText
                    Case "VerticalElementArrangement" : VerticalElementArrangement = w.InnerText
                    Case "VerticalElementDensity" : VerticalElementDensity = w.InnerText
                    Case "ExistingStructuralCondition" : ExistingStructuralCondition = w.InnerText
                    Case "OverallScore" : OverallScore = w.InnerText
                    Case "InitialDamageScore" : InitialDamageScore = w.InnerText
                End Select
            Next

            Exit Sub
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' One selectable row of a scoring factor: a Description shown to the user, the Score it
    ''' contributes, and an optional numeric test described by ValCheck with Val, ValMin and ValMax.
    ''' SpecialAnalysisRequired carries an extra note, such as the one set on the tallest floor
    ''' classes.
    ''' </summary>
    Public Class BuildingClassificationProfile
        Public Description As String
        Public Score As Double
        Public Val As Double
        ''' <summary>
        ''' ValCheck defaults to 0, the value of ValCheckEqual, so a row created without setting it
        ''' carries an equality check against Val, which also defaults to 0.
        ''' </summary>
        Public ValCheck As Integer = 0
        Public ValMax As Double
        Public ValMin As Double
        Public SpecialAnalysisRequired As String ' description of special analysis requirement for this field

        ''' <summary>
        ''' In the presets below, ValCheckEqual rows set Val, ValCheckSmaller rows set ValMax,
        ''' ValCheckGreater and ValCheckGreaterEqual rows mostly set ValMin, and ValCheckInbetween
        ''' rows set both bounds. ValCheckNotApplicable marks rows with no numeric bound at all,
        ''' such as foundation types or damage history.
        ''' </summary>
        Public Const ValCheckNotApplicable As Integer = -1
        Public Const ValCheckEqual As Integer = 0
        Public Const ValCheckSmaller As Integer = 1
        Public Const ValCheckGreater As Integer = 2
        Public Const ValCheckInbetween As Integer = 3
        Public Const ValCheckGreaterEqual As Integer = 4

#Region "Methods"
        ''' <summary>
        ''' Wraps the rows in a GENNAME element with the given ID and writes each row with a running
        ''' ID starting at 0. cnt begins at -1 and is incremented before each write, so three rows
        ''' get IDs 0, 1 and 2, passed to the String ID parameter by implicit conversion. A Nothing
        ''' list still produces an empty wrapper, which ReadXMLlist turns into an empty list.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.BuildingClassificationProfile), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Always assigns a fresh list to L, and because L is ByRef the caller's field is replaced
        ''' rather than appended to; any other reference to the old list keeps its old content.
        ''' Children with another LocalName, such as whitespace or comment nodes, are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingClassificationProfile))
            L = New List(Of HelixPile.MOD_BuildingClassification.BuildingClassificationProfile)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "BuildingClassificationProfile"
                        Dim NN As New MOD_BuildingClassification.BuildingClassificationProfile
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' The element name is fixed because ReadXMLlist recognises rows only by it. Description
        ''' and SpecialAnalysisRequired are written as text, the numbers through implicit string
        ''' conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("BuildingClassificationProfile")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Description", Description)
            w.WriteElementString("Score", Score)
            w.WriteElementString("Val", Val)
            w.WriteElementString("ValCheck", ValCheck)
            w.WriteElementString("ValMax", ValMax)
            w.WriteElementString("ValMin", ValMin)
            w.WriteElementString("SpecialAnalysisRequired", SpecialAnalysisRequired)
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Reads a row from its child nodes. Absent elements keep their defaults, so XML lacking
        ''' SpecialAnalysisRequired leaves it Nothing and XML lacking ValCheck leaves the equality
        ''' code 0.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each vn As Xml.XmlNode In wl
                Select Case vn.LocalName
                    Case "Description" : Description = vn.InnerText
                    Case "Score" : Score = vn.InnerText
                    Case "Val" : Val = vn.InnerText
                    Case "ValCheck" : ValCheck = vn.InnerText
                    Case "ValMax" : ValMax = vn.InnerText
                    Case "ValMin" : ValMin = vn.InnerText
                    Case "SpecialAnalysisRequired" : SpecialAnalysisRequired = vn.InnerText
                End Select
            Next
            Exit Sub
        End Sub
#End Region


    End Class

#Region "CLASSIFICATION PER BUILDING TYPE"
    ''' <summary>
    ''' Holds the full scoring table for a group of building types. BUILDING_TYPES lists the integer
    ''' type codes it serves, and each remaining list holds the candidate rows for one factor. The
    ''' Attiko Metro setters fill the factor lists, and ReturnMatchingBuildingType selects the
    ''' profile for a building.
    ''' </summary>
    Public Class BuildingDamageClassProfile
        Public Description As String
        ''' <summary>
        ''' Starts empty, and no setter in this class fills it, so a profile built by SetAttikoMetro
        ''' matches no building type until the caller adds codes.
        ''' </summary>
        Public BUILDING_TYPES As New List(Of Integer)
        Public AgeClass As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public NumberOfFloors As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public NumberOfBasementFloors As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public FoundationType As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public HistoryOfExistingDamage As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public HorizontalAdditions As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public VerticalAdditions As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public ModificationsToStructure As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public InTouchWithOtherStructures As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public SubStrataIssues As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public SoftStoreyConditions As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public SurroundingEnvironment As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public VerticalElementArrangement As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public VerticalElementDensity As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public ExistingStructuralCondition As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        Public ImportanceCategories As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)
        ''' <summary>
        ''' The field is spelled OccupancyCatories but is written to and read from XML as
        ''' OccupancyCategories, so renaming the field alone does not change the file format.
        ''' </summary>
        Public OccupancyCatories As New List(Of MOD_BuildingClassification.BuildingClassificationProfile)

#Region "Methods"
        ''' <summary>
        ''' Returns the first profile in L whose BUILDING_TYPES contains the code, so when two
        ''' profiles share a code the earlier one wins. Returns Nothing when none matches. L must
        ''' not be Nothing, because For Each over Nothing throws.
        ''' </summary>
        Public Shared Function ReturnMatchingBuildingType(ByRef MyBuildingType As Integer, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageClassProfile)) As MOD_BuildingClassification.BuildingDamageClassProfile
            For Each cnb In L
                If cnb.BUILDING_TYPES.Contains(MyBuildingType) Then Return cnb
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same list format as BuildingClassificationProfile.WriteXMLlist: a wrapper named GENNAME,
        ''' entries numbered from 0, and an empty wrapper for Nothing.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageClassProfile), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' As with the row reader, L is replaced by a new list holding one profile per
        ''' BuildingDamageClassProfile child.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageClassProfile))
            L = New List(Of HelixPile.MOD_BuildingClassification.BuildingDamageClassProfile)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "BuildingDamageClassProfile"
                        Dim NN As New MOD_BuildingClassification.BuildingDamageClassProfile
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' Writes the profile as nested lists, one wrapper per factor, each with ID "list" (the
        ''' occupancy wrapper uses "List"); ReadXML ignores these IDs and matches only wrapper
        ''' names. ExistingStructuralCondition is written under the plural
        ''' ExistingStructuralConditions and OccupancyCatories under OccupancyCategories, and
        ''' ReadXML uses the same names, so both sides must change together.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("BuildingDamageClassProfile")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Description", Description)
            ' BUILDING_TYPES goes through the module-level helper WriteIntegerListToXML under the
            ' element name BUILDING_TYPES, which ReadXML matches.
            WriteIntegerListToXML(w, "BUILDING_TYPES", BUILDING_TYPES, "LIST")
            BuildingClassificationProfile.WriteXMLlist(w, AgeClass, "AgeClass", "list")
            BuildingClassificationProfile.WriteXMLlist(w, NumberOfFloors, "NumberOfFloors", "list")
            BuildingClassificationProfile.WriteXMLlist(w, NumberOfBasementFloors, "NumberOfBasementFloors", "list")
            BuildingClassificationProfile.WriteXMLlist(w, FoundationType, "FoundationType", "list")
            BuildingClassificationProfile.WriteXMLlist(w, HistoryOfExistingDamage, "HistoryOfExistingDamage", "list")
            BuildingClassificationProfile.WriteXMLlist(w, HorizontalAdditions, "HorizontalAdditions", "list")
            BuildingClassificationProfile.WriteXMLlist(w, VerticalAdditions, "VerticalAdditions", "list")
            BuildingClassificationProfile.WriteXMLlist(w, ModificationsToStructure, "ModificationsToStructure", "list")
            BuildingClassificationProfile.WriteXMLlist(w, InTouchWithOtherStructures, "InTouchWithOtherStructures", "list")
            BuildingClassificationProfile.WriteXMLlist(w, SubStrataIssues, "SubStrataIssues", "list")
            BuildingClassificationProfile.WriteXMLlist(w, SoftStoreyConditions, "SoftStoreyConditions", "list")
            BuildingClassificationProfile.WriteXMLlist(w, SurroundingEnvironment, "SurroundingEnvironment", "list")
            BuildingClassificationProfile.WriteXMLlist(w, VerticalElementArrangement, "VerticalElementArrangement", "list")
            BuildingClassificationProfile.WriteXMLlist(w, VerticalElementDensity, "VerticalElementDensity", "list")
            BuildingClassificationProfile.WriteXMLlist(w, ExistingStructuralCondition, "ExistingStructuralConditions", "list")
            BuildingClassificationProfile.WriteXMLlist(w, ImportanceCategories, "ImportanceCategories", "list")
            BuildingClassificationProfile.WriteXMLlist(w, OccupancyCatories, "OccupancyCategories", "List")

            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Each factor wrapper is read into a new list that replaces the field. Factors missing
        ''' from the XML keep whatever list the instance already had, which for a new instance is
        ''' empty. BUILDING_TYPES is handed to ReadIntegerListFromXML as the existing list instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each vn As Xml.XmlNode In wl
                Select Case vn.LocalName
                    Case "Description" : Description = vn.InnerText
                    Case "BUILDING_TYPES" : ReadIntegerListFromXML(vn, BUILDING_TYPES)
                    Case "AgeClass" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, AgeClass)
                    Case "NumberOfFloors" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, NumberOfFloors)
                    Case "NumberOfBasementFloors" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, NumberOfBasementFloors)
                    Case "FoundationType" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, FoundationType)
                    Case "HistoryOfExistingDamage" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, HistoryOfExistingDamage)
                    Case "HorizontalAdditions" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, HorizontalAdditions)
                    Case "VerticalAdditions" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, VerticalAdditions)
                    Case "ModificationsToStructure" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, ModificationsToStructure)
                    Case "InTouchWithOtherStructures" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, InTouchWithOtherStructures)
                    Case "SubStrataIssues" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, SubStrataIssues)
                    Case "SoftStoreyConditions" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, SoftStoreyConditions)
                    Case "SurroundingEnvironment" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, SurroundingEnvironment)
                    Case "VerticalElementArrangement" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, VerticalElementArrangement)
                    Case "VerticalElementDensity" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, VerticalElementDensity)
                    Case "ExistingStructuralConditions" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, ExistingStructuralCondition)
                    Case "ImportanceCategories" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, ImportanceCategories)
                    Case "OccupancyCategories" : BuildingClassificationProfile.ReadXMLlist(vn.ChildNodes, OccupancyCatories)
                End Select
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Returns two profiles in a fixed order, reinforced concrete first and bearing-wall
        ''' second, both with empty BUILDING_TYPES. Dim BR, BW As New creates a separate instance
        ''' for each variable.
        ''' </summary>
        Public Shared Function SetAttikoMetro() As List(Of MOD_BuildingClassification.BuildingDamageClassProfile)
            Dim LL As New List(Of MOD_BuildingClassification.BuildingDamageClassProfile)
            Dim BR, BW As New MOD_BuildingClassification.BuildingDamageClassProfile
            BR.SetAttikoMetroRCstructures()
            LL.Add(BR)

            BW.SetAttikoMetroBearingWallStructures()
            LL.Add(BW)
            Return LL
        End Function
        ''' <summary>
        ''' Replaces every factor list with a newly built preset, so previously held rows are
        ''' dropped rather than merged. Tables shared with the bearing-wall variant come from the
        ''' same functions, which build a new list on each call, so the two profiles never share
        ''' list instances.
        ''' </summary>
        Public Sub SetAttikoMetroRCstructures()
            Description = "RC Structures"


            ImportanceCategories = SetAttikoMetroImportanceFactor()

            OccupancyCatories = SetAttikoMetroOccupancyCat()

            AgeClass = SetAttikoMetroAgeClasses()

            NumberOfFloors = SetAttikoMetroFloorClasses()

            NumberOfBasementFloors = SetAttikoMetroBasementFloorsClasses()

            FoundationType = SetAttikoMetroFoundationTypes()
            HistoryOfExistingDamage = SetAttikoMetroDamageHistory()
            HorizontalAdditions = SetAttikoMetroHorizontalAdditions()
            VerticalAdditions = SetAttikoMetroVerticalAdditions()
            ModificationsToStructure = SetAttikoMetroModificationsToStructure()
            InTouchWithOtherStructures = SetAttikoMetroAdjacentStructures()
            SubStrataIssues = SetAttikoMetroSubstrataIssues()
            SoftStoreyConditions = SetAttikoMetroSoftStorey()
            SurroundingEnvironment = SetAttikoMetroEnvironmentConditions()
            VerticalElementArrangement = SetAttikoMetroVerticalElementArrangement()
            VerticalElementDensity = SetAttikoMetroVerticalElementDensity()

            ' Empties the list in place instead of filling it, leaving this profile with no rows
            ' for that factor, unlike the bearing-wall variant.
            ExistingStructuralCondition.Clear()

        End Sub
        ''' <summary>
        ''' Same sequence as SetAttikoMetroRCstructures but with bearing-wall tables for age,
        ''' floors, basements and foundations, and with the three existing-condition rows filled in.
        ''' </summary>
        Public Sub SetAttikoMetroBearingWallStructures()
            Description = "Wall bearing (masonry etc) structures (older construction)"

            ImportanceCategories = SetAttikoMetroImportanceFactor()
            OccupancyCatories = SetAttikoMetroOccupancyCat()
            AgeClass = SetAttikoMetroAgeClassesBearingWallStructures()
            NumberOfFloors = SetAttikoMetroFloorClassesBearingWallStructures()
            NumberOfBasementFloors = SetAttikoMetroBasementFloorsClassesBearingWalls()

            FoundationType = SetAttikoMetroFoundationTypesBearingWalls()
            HistoryOfExistingDamage = SetAttikoMetroDamageHistory()
            HorizontalAdditions = SetAttikoMetroHorizontalAdditions()
            VerticalAdditions = SetAttikoMetroVerticalAdditions()
            ModificationsToStructure = SetAttikoMetroModificationsToStructure()
            InTouchWithOtherStructures = SetAttikoMetroAdjacentStructures()
            SubStrataIssues = SetAttikoMetroSubstrataIssues()
            SoftStoreyConditions = SetAttikoMetroSoftStorey()
            SurroundingEnvironment = SetAttikoMetroEnvironmentConditions()
            VerticalElementArrangement = SetAttikoMetroVerticalElementArrangement()
            VerticalElementDensity = SetAttikoMetroVerticalElementDensity()

            ExistingStructuralCondition = SetAttikoMetroExistingCondition()

        End Sub

        ''' <summary>
        ''' Adjacent rows share a boundary year, so 1959, 1985 and 2000 each appear as the upper
        ''' bound of one row and the lower bound of the next; which row a boundary year falls in
        ''' depends on how the caller applies ValCheck. Scores fall from 15 for the oldest class to
        ''' 2 for the newest.
        ''' </summary>
        Public Function SetAttikoMetroAgeClasses() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Older than 1959", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckSmaller,
            .ValMax = 1959
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "From 1959 to 1985", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckInbetween,
            .ValMin = 1959, .ValMax = 1985
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "From 1985 to 2000", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckInbetween,
            .ValMin = 1985, .ValMax = 2000
            })

            L2.Add(New BuildingClassificationProfile With {.Description = "After 2000", .Score = 2, .ValCheck = BuildingClassificationProfile.ValCheckGreater,
            .ValMin = 2000
            })
            Return L2
        End Function
        ''' <summary>
        ''' Three bearing-wall age rows scored 10, 5 and 2, with shared boundaries at 1900 and 1950.
        ''' </summary>
        Public Function SetAttikoMetroAgeClassesBearingWallStructures() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Older than 1900", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckSmaller,
            .ValMax = 1900
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "From 1900 to 1950", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckInbetween,
            .ValMin = 1900, .ValMax = 1950
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "After 1950", .Score = 2, .ValCheck = BuildingClassificationProfile.ValCheckGreater,
            .ValMin = 1950
            })

            Return L2
        End Function
        ''' <summary>
        ''' Exact floor counts 1 to 7 score 3 to 9, one point per extra floor; for example, 5 floors
        ''' matches the Val = 5 row and scores 7. The last row covers 8 or more through
        ''' ValCheckGreaterEqual on ValMin, keeps the score at 9 and adds the Level II note in
        ''' SpecialAnalysisRequired.
        ''' </summary>
        Public Function SetAttikoMetroFloorClasses() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "1 Floor", .Score = 3, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 1
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "2 Floors", .Score = 4, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 2
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "3 Floors", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 3
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "4 Floors", .Score = 6, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 4
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "5 Floors", .Score = 7, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 5
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "6 Floors", .Score = 8, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 6
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "7 Floor", .Score = 9, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 7
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "8 or Floor", .Score = 9, .ValCheck = BuildingClassificationProfile.ValCheckGreaterEqual, .ValMin = 8,
             .SpecialAnalysisRequired = "Level II required"
            })
            Return L2
        End Function
        ''' <summary>
        ''' Bearing-wall floors score more steeply, 5, 7 and 10 for one to three floors. Four or
        ''' more stays at 10 and carries the Level II note.
        ''' </summary>
        Public Function SetAttikoMetroFloorClassesBearingWallStructures() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "1 Floor", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 1
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "2 Floors", .Score = 7, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 2
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "3 Floors", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 3
            })

            L2.Add(New BuildingClassificationProfile With {.Description = "4 or more floors", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckGreaterEqual, .ValMin = 4,
             .SpecialAnalysisRequired = "Level II required"
            })
            Return L2
        End Function
        ''' <summary>
        ''' Fewer basement floors score higher: none 15, one 8, two or more 2.
        ''' </summary>
        Public Function SetAttikoMetroBasementFloorsClasses() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Without a basement", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 0
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "1 Basement floor", .Score = 8, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 1
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "2 or more basement floors", .Score = 2, .ValCheck = BuildingClassificationProfile.ValCheckGreaterEqual, .Val = 2
            })
            Return L2
        End Function
        ''' <summary>
        ''' Two bearing-wall basement rows, none at 15 and one basement floor at 8.
        ''' </summary>
        Public Function SetAttikoMetroBasementFloorsClassesBearingWalls() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Without a basement", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckEqual, .Val = 0
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "1 Basement floor", .Score = 8, .ValCheck = BuildingClassificationProfile.ValCheckGreaterEqual, .Val = 1
            })
            Return L2
        End Function
        ''' <summary>
        ''' Foundation rows carry no numeric check and run from 20 down to 5 in steps of 5.
        ''' </summary>
        Public Function SetAttikoMetroFoundationTypes() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Individual footings without connecting grade beams", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Individual footings with connecting grade beams", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Wall footings (connected)", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Mat foundation or pile supported", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' Uses the same 20-15-10-5 scale as the reinforced concrete table with different
        ''' descriptions; individual footings, which score 20 and 15 there, score 10 and 5 here.
        ''' </summary>
        Public Function SetAttikoMetroFoundationTypesBearingWalls() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Perimeter foundation on gravel or stone", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Foundations on wall with greater thickness", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Individual footings without connected grade beams", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Individual footings with connected grade beams", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' Scores range from 30 for unrepairable damage to load-carrying members down to 0 for no
        ''' damage. 30 is the highest single-row score among all the structural tables here.
        ''' </summary>
        Public Function SetAttikoMetroDamageHistory() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Damage on load carrying structure - not repairable", .Score = 30, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Damage on load carrying structure - repairable", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Damage on infill elements", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No damage", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' 5 points with horizontal additions and 0 without; vertical additions, built below, score
        ''' 15 instead.
        ''' </summary>
        Public Function SetAttikoMetroHorizontalAdditions() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Horizontal additions to original structure", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No horizontal additions to original structure", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })


            Return L2
        End Function

        Public Function SetAttikoMetroVerticalAdditions() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Vertical additions to original structure", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No vertical additions to original structure", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })


            Return L2
        End Function
        ''' <summary>
        ''' Both building families use this pair: 10 points for modified frame elements and 0
        ''' otherwise.
        ''' </summary>
        Public Function SetAttikoMetroModificationsToStructure() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Modifications to structural frame elements", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No modifications", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' Same scores as SetAttikoMetroModificationsToStructure, 10 and 0, with wording about
        ''' load-carrying members.
        ''' </summary>
        Public Function SetAttikoMetroModificationsToLoadcarryingMembers() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Load carrying members modified", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No modifications", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' The score grows with the number of touching sides, 0, 4, 7 and 10 for zero to three
        ''' sides, listed from three sides down.
        ''' </summary>
        Public Function SetAttikoMetroAdjacentStructures() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Touching other buildings on 3 sides", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Touching other buildings on 2 sides", .Score = 7, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Touching other buildings on 1 side", .Score = 4, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Not adjacent to other buildings", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            Return L2
        End Function

        ''' <summary>
        ''' Rows by distance to wells or underground water: within 5 m scores 20, 5 to 15 m scores
        ''' 10, otherwise 0.
        ''' </summary>
        Public Function SetAttikoMetroSubstrataIssues() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Wells or underground rivers, etc within 5m", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Wells or underground rivers, etc from 5m to 15m", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            L2.Add(New BuildingClassificationProfile With {.Description = "Not issues", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            Return L2
        End Function
        ''' <summary>
        ''' 10 when soft-storey conditions are present, 0 when absent.
        ''' </summary>
        Public Function SetAttikoMetroSoftStorey() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Soft storey conditions or floor with great height at ground level.", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "No soft storey conditions", .Score = 0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            Return L2
        End Function
        ''' <summary>
        ''' Classes 1 to 4 score 5, 10, 15 and 20; unlike most other tables, this list runs from the
        ''' lowest score upward.
        ''' </summary>
        Public Function SetAttikoMetroEnvironmentConditions() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Class 1", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Class 2", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Class 3", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Class 4", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            Return L2
        End Function
        ''' <summary>
        ''' From regular, scoring 5, to irregular, scoring 15.
        ''' </summary>
        Public Function SetAttikoMetroVerticalElementArrangement() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Normal-reqular", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Intermediate", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Irregular", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })


            Return L2
        End Function
        ''' <summary>
        ''' Wider column spacing scores higher, from 5 below 5 m to 20 at 10 m and above.
        ''' </summary>
        Public Function SetAttikoMetroVerticalElementDensity() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Spacing smaller than 5m", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Spacing from 5m to 7,", .Score = 10, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Spacing from 7m to 10m", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Spacing from 10m and greater", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })


            Return L2
        End Function
        ''' <summary>
        ''' Used only by the bearing-wall profile in this class: insufficient 20, sufficient 15,
        ''' good 5.
        ''' </summary>
        Public Function SetAttikoMetroExistingCondition() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Insufficient", .Score = 20, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Sufficient", .Score = 15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "Good", .Score = 5, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })

            Return L2
        End Function

        ''' <summary>
        ''' These rows hold multipliers, not points. Score runs 0.85, 1.0, 1.15 and 1.3 for
        ''' categories 1 to 4, the same scale as BuildingScoreClassification.ImportanceFactor, whose
        ''' neutral default is 1.0.
        ''' </summary>
        Public Function SetAttikoMetroImportanceFactor() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "1: Small importance in respect to public safety (farming, cover structures)", .Score = 0.85, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "2: Typical residential, office, industrial, hotels, etc.", .Score = 1.0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "3: Educational buildings, public meeting spaces, airports, computing centers, important economic facilities.", .Score = 1.15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "4: Buildings of vital importance during and after earthquakes (telecom, energy, hospitals, firestations, etc).", .Score = 1.3, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
        ''' <summary>
        ''' Also multipliers: 1.0 below 100 occupants and 1.15 at 100 or more.
        ''' </summary>
        Public Function SetAttikoMetroOccupancyCat() As List(Of BuildingClassificationProfile)
            Dim L2 As New List(Of BuildingClassificationProfile)
            L2.Add(New BuildingClassificationProfile With {.Description = "Fewer than 100 occupants", .Score = 1.0, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            L2.Add(New BuildingClassificationProfile With {.Description = "100 or more occupants", .Score = 1.15, .ValCheck = BuildingClassificationProfile.ValCheckNotApplicable
            })
            Return L2
        End Function
#End Region
    End Class
#End Region


    ''' <summary>
    ''' One band of a limit table. For an Ir value from IrMin to IrMax it gives the allowed
    ''' settlement in millimetres and the allowed angular distortion as a ratio.
    ''' </summary>
    Public Class BuildingScoreDisplacementLimits
        Public MaxSettlement_mm As Double
        Public MaxAngularDistortion As Double
        Public IrMin As Double
        Public IrMax As Double
        ''' <summary>
        ''' Same list shape as the other WriteXMLlist methods: a wrapper named GENNAME, items
        ''' numbered from 0, and an empty wrapper for Nothing.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Replaces L with a new list of bands read from the BuildingScoreDisplacementLimits
        ''' children.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits))
            L = New List(Of HelixPile.MOD_BuildingClassification.BuildingScoreDisplacementLimits)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "BuildingScoreDisplacementLimits"
                        Dim NN As New MOD_BuildingClassification.BuildingScoreDisplacementLimits
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BuildingScoreDisplacementLimits")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("MaxSettlement_mm", MaxSettlement_mm)
            w.WriteElementString("MaxAngularDistortion", MaxAngularDistortion)
            w.WriteElementString("IrMin", IrMin)
            w.WriteElementString("IrMax", IrMax)
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Absent elements keep their current values, and each InnerText is converted to Double
        ''' implicitly.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each vn As Xml.XmlNode In wl
                Select Case vn.LocalName
                    Case "MaxSettlement_mm" : MaxSettlement_mm = vn.InnerText
                    Case "MaxAngularDistortion" : MaxAngularDistortion = vn.InnerText
                    Case "IrMin" : IrMin = vn.InnerText
                    Case "IrMax" : IrMax = vn.InnerText
                End Select
            Next
            Exit Sub
        End Sub
    End Class
    ''' <summary>
    ''' Callers first pick the profile for a building with ReturnForMatchingBuildingType, then the
    ''' band for a measured Ir with ReturnBuildingScoreDisplacementLevel.
    ''' </summary>
    Public Class BuildingScoreDisplacementLimitProfile 'defines which are the critical distortion values based on the 'radius' Ir measured
        Public BUILDING_TYPES As New List(Of Integer)
        Public LIMITS As New List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits) 'for building types and importance

        ''' <summary>
        ''' Takes the list first and the type second, the reverse of
        ''' BuildingDamageClassProfile.ReturnMatchingBuildingType. The first match wins, Nothing
        ''' means no match, and L must not be Nothing.
        ''' </summary>
        Public Shared Function ReturnForMatchingBuildingType(ByRef L As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile), ByRef MyBuildingType As Integer) As MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile
            For Each cnp In L
                If cnp.BUILDING_TYPES.Contains(MyBuildingType) Then Return cnp
            Next
            Return Nothing
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile))
            L = New List(Of HelixPile.MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "BuildingScoreDisplacementLimitProfile"
                        Dim NN As New MOD_BuildingClassification.BuildingScoreDisplacementLimitProfile
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' The type list gets ID "List" and the band wrapper "list"; the reader ignores both IDs
        ''' and matches element names only.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)

            w.WriteStartElement("BuildingScoreDisplacementLimitProfile")
            w.WriteAttributeString("ID", ID)

            WriteIntegerListToXML(w, "BUILDING_TYPES", BUILDING_TYPES, "List")
            MOD_BuildingClassification.BuildingScoreDisplacementLimits.WriteXMLlist(w, LIMITS, "LIMITS", "list")

            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Clears both lists first, so re-reading into an existing profile starts from empty.
        ''' LIMITS is afterwards replaced outright by ReadXMLlist, while BUILDING_TYPES is refilled
        ''' in the existing instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            BUILDING_TYPES.Clear() : LIMITS.Clear()
            For Each vn As Xml.XmlNode In wl
                Select Case vn.LocalName
                    Case "BUILDING_TYPES" : ReadIntegerListFromXML(vn, BUILDING_TYPES)
                    Case "LIMITS" : BuildingScoreDisplacementLimits.ReadXMLlist(vn.ChildNodes, LIMITS)
                End Select
            Next
            Exit Sub
        End Sub


        ''' <summary>
        ''' Limits tighten as Ir rises, from 30 mm and 2/1000 below Ir 30 to 15 mm and 1.25/1000
        ''' above 214, with 10000 as the upper cap of the last band. Adjacent bands share their
        ''' boundary values.
        ''' </summary>
        Public Shared Function SetAttikoMetroRCbuildings() As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits)
            Dim L As New List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits)
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 0, .IrMax = 30, .MaxSettlement_mm = 30, .MaxAngularDistortion = 2 / 1000})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 30, .IrMax = 100, .MaxSettlement_mm = 25, .MaxAngularDistortion = 1 / 600})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 100, .IrMax = 214, .MaxSettlement_mm = 20, .MaxAngularDistortion = 1 / 700})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 214, .IrMax = 10000, .MaxSettlement_mm = 15, .MaxAngularDistortion = 1.25 / 1000})

            Return L
        End Function
        ''' <summary>
        ''' The bearing-wall bands are stricter at every Ir: 20 mm and 1/700 below Ir 30, falling to
        ''' 10 mm and 1/1000 above 180.
        ''' </summary>
        Public Shared Function SetAttikoMetroBearingWallStructures() As List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits)
            Dim L As New List(Of MOD_BuildingClassification.BuildingScoreDisplacementLimits)
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 0, .IrMax = 30, .MaxSettlement_mm = 20, .MaxAngularDistortion = 1 / 700})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 30, .IrMax = 90, .MaxSettlement_mm = 15, .MaxAngularDistortion = 1.25 / 1000})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 90, .IrMax = 180, .MaxSettlement_mm = 12, .MaxAngularDistortion = 1 / 900})
            L.Add(New BuildingScoreDisplacementLimits With {.IrMin = 180, .IrMax = 10000, .MaxSettlement_mm = 10, .MaxAngularDistortion = 1 / 1000})

            Return L
        End Function
        ''' <summary>
        ''' Scans LIMITS in order and returns the first band with IrMin &lt;= Ir &lt;= IrMax, so
        ''' shared boundaries go to the earlier band. With the reinforced concrete table, Ir = 100
        ''' fits both the 30–100 and 100–214 bands and returns 25 mm and 1/600, while Ir = 150
        ''' returns 20 mm and 1/700. Values outside the table, or an empty table, give Nothing.
        ''' </summary>
        Public Function ReturnBuildingScoreDisplacementLevel(ByRef Ir As Double) As MOD_BuildingClassification.BuildingScoreDisplacementLimits
            For Each ph In LIMITS
                If ph.IrMin <= Ir And Ir <= ph.IrMax Then Return ph
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' This class defines an entire set of distortion levels. Each set can be assigned a TAG and then can be referred from 
    ''' in the parametric analysis. Thus, it is easy to apply and work with multiple GIA dependent distortion levels
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BuildingDamageActionLevelLimitSet
        ''' <summary>
        ''' Identifies the set for GetFromTag. It stays Nothing unless assigned by SetNextTag, the
        ''' New(True) constructor, Clone or ReadXML.
        ''' </summary>
        Public TAG As String
        Public Description As String = "Action limits for monitored settlements and distortions"
        Public LIMITS As New List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimit)
        ''' <summary>
        ''' Shared by all instances: each GetNextTag increments it, and ReadXML overwrites it with
        ''' the stored value, so tags issued after loading continue from the counter saved in the
        ''' file.
        ''' </summary>
        Public Shared CounterTag As Integer
        ''' <summary>
        ''' Leaves TAG Nothing. Clone and ReadListXML use this constructor, so copying or loading
        ''' does not consume a counter value.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' New(True) draws the next tag at once; New(False) behaves like New().
        ''' </summary>
        Public Sub New(ByVal OptSetTag As Boolean)
            If OptSetTag Then SetNextTag()
        End Sub
        Public Sub SetNextTag()
            TAG = GetNextTag()

            Exit Sub
        End Sub
        ''' <summary>
        ''' Increments before building the text, so with CounterTag at 0 the first tag is
        ''' BLDGACTIONSET_1 and the next BLDGACTIONSET_2.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterTag = CounterTag + 1
            Return "BLDGACTIONSET_" & CounterTag
        End Function
        ''' <summary>
        ''' Deep-copies each set through Clone; the returned list and sets are new, but each copy
        ''' keeps its source's TAG. L must not be Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet)) As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet)
            Dim R As New List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet)
            For Each cnbg In L
                R.Add(cnbg.Clone)
            Next
            Return R
        End Function
        ''' <summary>
        ''' Copies TAG and Description and clones each level, so edits to the copy's limits do not
        ''' reach the original. The copy has the same TAG, so GetFromTag returns whichever of the
        ''' two comes first in a list.
        ''' </summary>
        Public Function Clone() As BuildingDamageActionLevelLimitSet
            Dim cln As New BuildingDamageActionLevelLimitSet
            cln.TAG = TAG
            cln.Description = Description
            For Each cn In LIMITS
                cln.LIMITS.Add(cn.Clone)
            Next
            Return cln
        End Function
        ''' <summary>
        ''' Returns the highest category among three checks: the absolute valDZ against
        ''' SettlementLimits, and both the plan magnitude sqrt(DX²+DY²) and the 3D magnitude
        ''' sqrt(DX²+DY²+DZ²) against HorizontalLimits. A check matching no level adds nothing, and
        ''' 0 means none matched. With DX = 3, DY = 4 and DZ = 12 the plan value is 5 and the 3D
        ''' value 13; with settlement bands 0–15, 15–20 and 20–20000 and horizontal limits inactive,
        ''' only settlement counts and the result is 1.
        ''' </summary>
        Public Function ReturnAlertMaxLevelTopo(ByRef valDX As Double, ByRef valDY As Double, ByRef valDZ As Double) As Integer

            Dim cat As Integer = 0, CATZ As BuildingDamageActionLevelLimit = ReturnSettlementLimitFromValue(valDZ),
            CATtotalH As BuildingDamageActionLevelLimit, CATtotalHV As BuildingDamageActionLevelLimit
            ' vlTot is reused: it first holds the plan magnitude, then is overwritten with the 3D
            ' magnitude after the horizontal lookup.
            Dim vlTot As Double = Math.Sqrt(valDX ^ 2 + valDY ^ 2)
            CATtotalH = ReturnHorizontalDisplacementLimitFromValue(vlTot)
            vlTot = Math.Sqrt(valDX ^ 2 + valDY ^ 2 + valDZ ^ 2)
            CATtotalHV = ReturnHorizontalDisplacementLimitFromValue(vlTot)

            ' Math.Max against the running cat keeps the worst category, so the order of these
            ' three lines does not affect the result.
            If CATZ IsNot Nothing Then cat = Math.Max(cat, CATZ.CAT)
            If CATtotalH IsNot Nothing Then cat = Math.Max(cat, CATtotalH.CAT)
            If CATtotalHV IsNot Nothing Then cat = Math.Max(cat, CATtotalHV.CAT)
            Return cat
        End Function
        ''' <summary>
        ''' Matches the absolute tilt against each level's DistortionLimits in list order, without
        ''' checking IsActive; a value on a shared boundary returns the earlier level. With bands
        ''' from SetAttikoMetroStandardSets and MAX_DIST = 1/700, the ranges are about 0–0.00107,
        ''' 0.00107–0.00143 and 0.00143–1.43, so a tilt of -0.0012 is taken as 0.0012 and returns
        ''' category 2.
        ''' </summary>
        Public Function ReturnTiltLimitFromValue(ByRef VALtiltRAD As Double) As MOD_BuildingClassification.BuildingDamageActionLevelLimit
            Dim VL As Double = Math.Abs(VALtiltRAD)
            For Each cn In LIMITS
                If cn.DistortionLimits.IsWithinLimits(VL) Then Return cn
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Settlement counterpart of the tilt lookup: the sign is dropped, levels are tested in
        ''' order, IsActive is not checked, and Nothing means no range holds the value. With
        ''' MAX_SETTL = 20 the bands are 0–15, 15–20 and 20–20000, so exactly 15 returns category 1
        ''' because that level comes first.
        ''' </summary>
        Public Function ReturnSettlementLimitFromValue(ByRef VALy As Double) As MOD_BuildingClassification.BuildingDamageActionLevelLimit
            Dim VL As Double = Math.Abs(VALy)
            For Each cn In LIMITS
                If cn.SettlementLimits.IsWithinLimits(VL) Then Return cn
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Only levels whose HorizontalLimits.IsActive is True are considered. New levels create
        ''' HorizontalLimits inactive, so this returns Nothing until some level's horizontal limits
        ''' are switched on, directly or through ReadXML.
        ''' </summary>
        Public Function ReturnHorizontalDisplacementLimitFromValue(ByRef VALy As Double) As MOD_BuildingClassification.BuildingDamageActionLevelLimit
            Dim VL As Double = Math.Abs(VALy)
            For Each cn In LIMITS
                If cn.HorizontalLimits.IsActive Then
                    If cn.HorizontalLimits.IsWithinLimits(VL) Then Return cn
                End If

            Next
            Return Nothing
        End Function
        Public Function ReturnTotalDisplacementLimitFromValue(ByRef VALy As Double) As MOD_BuildingClassification.BuildingDamageActionLevelLimit
            Dim VL As Double = Math.Abs(VALy)
            For Each cn In LIMITS
                If cn.HorizontalLimits.IsActive Then
                    If cn.HorizontalLimits.IsWithinLimits(VL) Then Return cn
                End If

            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' The default wrapper name, BuildingDamageActionLevelLimitSetList, is the root path
        ''' ReadFile queries, and each set is written under the element name ReadListXML matches.
        ''' </summary>
        Public Shared Sub WriteListXML(ByRef w As Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet), Optional ByRef GENNAME As String = "BuildingDamageActionLevelLimitSetList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If Not L Is Nothing Then
                Dim ct As Integer = -1
                For Each cn As MOD_BuildingClassification.BuildingDamageActionLevelLimitSet In L
                    cn.WriteToXML(w, ct, "BuildingDamageActionLevelLimitSet")
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Besides the set's own fields, the current shared CounterTag is written into every set,
        ''' so a file records the counter as it stood when saved. Levels go into a LIMITS wrapper.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "BuildingDamageActionLevelLimitSet")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Description", Description)
            w.WriteElementString("CounterTag", CounterTag)
            w.WriteElementString("TAG", TAG)
            MOD_BuildingClassification.BuildingDamageActionLevelLimit.WriteXMLlist(w, LIMITS, "LIMITS", "List")
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Reading CounterTag assigns the shared counter, not a per-set value, so after loading a
        ''' list the counter equals the value stored in the last set read. The LIMITS wrapper is
        ''' read into a new list that replaces the existing one.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "TAG" : TAG = w.InnerText
                    Case "CounterTag" : CounterTag = w.InnerText
                    Case "Description" : Description = w.InnerText
                    Case "LIMITS" : MOD_BuildingClassification.BuildingDamageActionLevelLimit.ReadXMLlist(w.ChildNodes, LIMITS)
                End Select
            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' Replaces L with a new list and adds one set per BuildingDamageActionLevelLimitSet child;
        ''' other children are ignored.
        ''' </summary>
        Public Shared Sub ReadListXML(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet))
            L = New List(Of BuildingDamageActionLevelLimitSet)
            For Each w As Xml.XmlNode In wn
                If w.LocalName = "BuildingDamageActionLevelLimitSet" Then
                    Dim TMP As New MOD_BuildingClassification.BuildingDamageActionLevelLimitSet
                    TMP.ReadXML(w.ChildNodes)
                    L.Add(TMP)
                End If
            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' Rebuilds LIMITS as three levels given as fractions of the maxima: category 1 from 0 to
        ''' 0.75, category 2 from 0.75 to 1.0, and category 3 from 1.0 to 1000 as an open upper
        ''' band. SetValues then scales the fractions, so MAX_SETTL = 20 gives settlement ranges
        ''' 0–15, 15–20 and 20–20000. Horizontal and total limits stay inactive, and the new levels
        ''' have no TAG.
        ''' </summary>
        Public Sub SetAttikoMetroStandardSets(ByRef MAX_SETTL As Double, ByRef MAX_DIST As Double)
            Description = "Action limits per Attiko Metro Recommendations"
            LIMITS.Clear()
            Dim LEV1 As New BuildingDamageActionLevelLimit With {.CAT = 1, .PercentMax = 0.75, .PercentMin = 0, .MyColor = Drawing.Color.Green}
            LEV1.Description = "Very light to light damage, reactivation or worsening of existing older cracks (every kind)."
            LIMITS.Add(LEV1)

            Dim LEV2 As New BuildingDamageActionLevelLimit With {.CAT = 2, .PercentMax = 1.0, .PercentMin = 0.75, .MyColor = Drawing.Color.Orange}
            LEV2.Description = "Light to medium damage, architectural damage and cracking."
            LIMITS.Add(LEV2)

            Dim LEV3 As New BuildingDamageActionLevelLimit With {.CAT = 3, .PercentMax = 1000, .PercentMin = 1.0, .MyColor = Drawing.Color.Red}
            LEV3.Description = "Medium to significant damage, architectural to small structural damage."
            LIMITS.Add(LEV3)

            ' SetValues must run after each level has its percentages, because it reads PercentMin
            ' and PercentMax; every level receives the same maxima.
            For Each cl In LIMITS
                cl.SetValues(MAX_SETTL, MAX_DIST)
            Next

            Exit Sub
        End Sub
        'read write files
        Public Shared Sub WriteFile(ByRef MyFil As String, ByRef ID1 As String, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet))


            ' XmlTextWriter creates or overwrites the file at MyFil and writes it with UTF-8
            ' encoding.
            Dim w As New Xml.XmlTextWriter(MyFil, System.Text.Encoding.UTF8)
            'open the xml document
            w.WriteStartDocument()
            'root element: file
            MOD_BuildingClassification.BuildingDamageActionLevelLimitSet.WriteListXML(w, "List", L)

            'close the xml document
            w.WriteEndDocument()
            ' Close flushes buffered output and releases the file; without it the document may be
            ' left incomplete on disk.
            w.Close()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Empties L first, then returns with L still empty if the file does not exist, so L must
        ''' be an existing list. Otherwise it takes the nodes MOD_XML.ReturnXmlNodeList returns for
        ''' the root path and passes the children of each BuildingDamageActionLevelLimitSetList node
        ''' to ReadListXML, which replaces L with a new list.
        ''' </summary>
        Public Shared Sub ReadFile(ByRef myFile As String, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet))
            L.Clear()
            Dim WNL As Xml.XmlNodeList
            If My.Computer.FileSystem.FileExists(myFile) = False Then Exit Sub
            WNL = MOD_XML.ReturnXmlNodeList(myFile, "/BuildingDamageActionLevelLimitSetList")
            For Each w As Xml.XmlNode In WNL
                Select Case w.LocalName
                    Case "BuildingDamageActionLevelLimitSetList"
                        MOD_BuildingClassification.BuildingDamageActionLevelLimitSet.ReadListXML(w.ChildNodes, L)

                End Select
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Returns the first set whose TAG equals TagToMatch, or Nothing for a Nothing or empty
        ''' list or when nothing matches. The early checks keep the For Each from running over a
        ''' Nothing list.
        ''' </summary>
        Public Shared Function GetFromTag(ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimitSet), ByRef TagToMatch As String) As MOD_BuildingClassification.BuildingDamageActionLevelLimitSet

            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each CNT In L
                If CNT.TAG = TagToMatch Then Return CNT
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' This class defines an alert level for a structure damage state. It may contain vertical and horizontal distortions. 
    ''' Ο προσδιορισμός της στάθμης συναγερμού μεταξύ επεμβατικής ζώνης και Α.Μ. εξαρτάται από το ΓΕΝΙΚΟ ΖΗΜΑ του κτιρίου σύμφωνα με το Ο.Ι. 48025/2450
    ''' It may assign a category and a description value and assign colors.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BuildingDamageActionLevelLimit
        ''' <summary>
        ''' Optional; SetNextTag issues it from the shared NextTagCounter as BLDGALERT_1,
        ''' BLDGALERT_2 and so on.
        ''' </summary>
        Public TAG As String
        Public CAT As Integer 'category number
        Public Description As String 'textual description of the damage state
        ''' <summary>
        ''' Defaults to green; SetAttikoMetroStandardSets assigns green, orange and red to
        ''' categories 1 to 3.
        ''' </summary>
        Public MyColor As Drawing.Color = Drawing.Color.Green
        Public PercentMin As Double 'the Percent Min refers to the Action Level perspective of maximum allowable distortion < 1 means that this distortion will occur before critical
        ''' <summary>
        ''' SetValues multiplies PercentMin and PercentMax by the supplied maximum, so 0.75 and 1.0
        ''' with a maximum of 20 give the range 15 to 20.
        ''' </summary>
        Public PercentMax As Double
        ''' <summary>
        ''' Settlement and distortion limits are created active, horizontal and total inactive. The
        ''' lookups in BuildingDamageActionLevelLimitSet check IsActive only for the horizontal
        ''' limits.
        ''' </summary>
        Public SettlementLimits As New AlertLevelLimits(True, AlertLevelLimits.AlertType.SETTLEMENT)
        Public DistortionLimits As New AlertLevelLimits(True, AlertLevelLimits.AlertType.DISTORTION)
        Public HorizontalLimits As New AlertLevelLimits(False, AlertLevelLimits.AlertType.HORIZONTAL)
        Public TotalDisplacementLimits As New AlertLevelLimits(False, AlertLevelLimits.AlertType.TOTAL)
        ''' <summary>
        ''' Shared across all levels. Unlike the set counter, it is not written to XML, so loading
        ''' levels does not advance it.
        ''' </summary>
        Public Shared NextTagCounter As Integer
        Public Sub New()
        End Sub
        Public Sub New(ByVal OptSetNextTag As Boolean)
            If OptSetNextTag Then
                SetNextTag()
            End If
        End Sub
        ''' <summary>
        ''' Increments before use, so the first tag is BLDGALERT_1.
        ''' </summary>
        Public Sub SetNextTag()
            NextTagCounter = NextTagCounter + 1
            TAG = "BLDGALERT_" & NextTagCounter
            Exit Sub
        End Sub
        ''' <summary>
        ''' Copies the scalar fields and clones each of the four AlertLevelLimits, so the copy's
        ''' ranges can be edited independently; TAG is copied, not reissued.
        ''' </summary>
        Public Function Clone() As BuildingDamageActionLevelLimit
            Clone = New BuildingDamageActionLevelLimit With {.CAT = CAT, .TAG = TAG, .Description = Description, .MyColor = MyColor, .PercentMin = PercentMin, .PercentMax = PercentMax, .SettlementLimits = SettlementLimits.Clone, .DistortionLimits = DistortionLimits.Clone, .HorizontalLimits = HorizontalLimits.Clone, .TotalDisplacementLimits = TotalDisplacementLimits.Clone}
            Exit Function
        End Function
        ''' <summary>
        ''' Same list format as the other writers: a GENNAME wrapper, entries numbered from 0, and
        ''' an empty wrapper for Nothing.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimit), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Replaces L with a new list of one level per BuildingDamageActionLevelLimit child.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.BuildingDamageActionLevelLimit))
            L = New List(Of HelixPile.MOD_BuildingClassification.BuildingDamageActionLevelLimit)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "BuildingDamageActionLevelLimit"
                        Dim NN As New MOD_BuildingClassification.BuildingDamageActionLevelLimit
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' The four limit objects are written as child elements named after the fields, each with
        ''' ID "Opts", and ReadXML matches them by those names.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("BuildingDamageActionLevelLimit")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CAT", CAT)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("Description", Description)
            ' ToArgb packs alpha, red, green and blue into one Integer, which is negative for
            ' fully opaque colours.
            w.WriteElementString("MyColor", MyColor.ToArgb)
            w.WriteElementString("PercentMin", PercentMin)
            w.WriteElementString("PercentMax", PercentMax)

            SettlementLimits.WriteToXML(w, "Opts", "SettlementLimits")
            DistortionLimits.WriteToXML(w, "Opts", "DistortionLimits")

            HorizontalLimits.WriteToXML(w, "Opts", "HorizontalLimits")
            TotalDisplacementLimits.WriteToXML(w, "Opts", "TotalDisplacementLimits")

            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' The limit objects are read into the existing instances rather than replaced, so any of
        ''' their fields missing from the XML keeps its constructor value.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "CAT" : CAT = w.InnerText
                    Case "TAG" : TAG = w.InnerText
                    Case "Description" : Description = w.InnerText
                    ' The text is converted to Integer and then through Color.FromArgb, which
                    ' restores the same ARGB value but not a named colour, so an equality test
                    ' against Color.Green reports a difference.
                    Case "MyColor" : Dim NMR As Integer = w.InnerText : MyColor = Drawing.Color.FromArgb(NMR)

                    Case "SettlementLimits" : SettlementLimits.ReadXML(w.ChildNodes)
                    Case "DistortionLimits" : DistortionLimits.ReadXML(w.ChildNodes)
                    Case "HorizontalLimits" : HorizontalLimits.ReadXML(w.ChildNodes)

                    Case "TotalDisplacementLimits" : TotalDisplacementLimits.ReadXML(w.ChildNodes)
                    Case "PercentMin" : PercentMin = w.InnerText
                    Case "PercentMax" : PercentMax = w.InnerText

                End Select
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Derives both ranges by scaling: with PercentMin 0.75, PercentMax 1.0, VAL_SETTL 20 and
        ''' VAL_DIST 0.002, the settlement range becomes 15 to 20 and the distortion range 0.0015 to
        ''' 0.002. Horizontal and total limits are not touched.
        ''' </summary>
        Public Sub SetValues(ByRef VAL_SETTL As Double, ByRef VAL_DIST As Double)
            SettlementLimits.SetValues(VAL_SETTL * PercentMin, VAL_SETTL * PercentMax)
            DistortionLimits.SetValues(VAL_DIST * PercentMin, VAL_DIST * PercentMax)
            Exit Sub
        End Sub
    End Class
    ''' <summary>
    ''' This class defines a monitoring strain recommendation. It incorporates a set of 
    ''' structural categories from the greek standards, with a specific color and percentage of monitoring
    ''' for each category. The percentage of monitoring number may ne be defined here
    ''' </summary>
    ''' <remarks></remarks>
    Public Class StrainRecommendationMonitoringCategory
        Public CAT As Integer 'category number
        Public Description As String 'textual description of the damage state
        Public MyColor As Drawing.Color = Drawing.Color.Green

        ''' <summary>
        ''' Bound the absolute strain for this category; ReturnStrainLimitFromValue treats both ends
        ''' as inclusive.
        ''' </summary>
        Public ValMin, ValMax As Double
#Region "Sets"
        ''' <summary>
        ''' Same list format as the other writers: a GENNAME wrapper, entries numbered from 0, and
        ''' an empty wrapper for Nothing.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategory), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Replaces L with a new list of one category per StrainRecommendationMonitoringCategory
        ''' child.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategory))
            L = New List(Of HelixPile.MOD_BuildingClassification.StrainRecommendationMonitoringCategory)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "StrainRecommendationMonitoringCategory"
                        Dim NN As New MOD_BuildingClassification.StrainRecommendationMonitoringCategory
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' The colour is stored as its ARGB integer, as in BuildingDamageActionLevelLimit.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("StrainRecommendationMonitoringCategory")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("CAT", CAT)
            w.WriteElementString("Description", Description)
            w.WriteElementString("MyColor", MyColor.ToArgb)

            w.WriteElementString("ValMin", ValMin)
            w.WriteElementString("ValMax", ValMax)


            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Absent elements keep their current values; the colour is restored through Color.FromArgb
        ''' from the stored integer.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "CAT" : CAT = w.InnerText
                    Case "Description" : Description = w.InnerText
                    Case "MyColor" : Dim NMR As Integer = w.InnerText : MyColor = Drawing.Color.FromArgb(NMR)
                    Case "ValMin" : ValMin = w.InnerText
                    Case "ValMax" : ValMax = w.InnerText

                End Select
            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' Clones each category into a new list; L must not be Nothing.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of StrainRecommendationMonitoringCategory)) As List(Of StrainRecommendationMonitoringCategory)
            Dim r As New List(Of StrainRecommendationMonitoringCategory)
            For Each ph In L
                r.Add(ph.Clone)
            Next
            Return r
        End Function
        ''' <summary>
        ''' Every field is a value type, Color included, or an immutable String, so the copy is
        ''' independent of the original.
        ''' </summary>
        Public Function Clone() As StrainRecommendationMonitoringCategory
            Clone = New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = CAT, .Description = Description, .MyColor = MyColor, .ValMax = ValMax, .ValMin = ValMin}
        End Function
#End Region
    End Class
    ''' <summary>
    ''' This class defines the maximum allowed strain recommendations corresponding to building classes
    ''' </summary>
    ''' <remarks></remarks>
    Public Class StrainRecommendationMonitoringCategoryList
        ''' <summary>
        ''' BUILDING_TYPES lists the codes this table serves, and LIMITS holds the strain categories
        ''' in ascending order as the presets build them.
        ''' </summary>
        Public BUILDING_TYPES As New List(Of Integer)
        Public LIMITS As New List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategory) 'for building types

        ''' <summary>
        ''' BUILDING_TYPES is filled with AddRange, copying the integers, and LIMITS is replaced by
        ''' a deep copy, so AdjustLimits on the clone leaves the original unchanged.
        ''' </summary>
        Public Function Clone() As StrainRecommendationMonitoringCategoryList
            Clone = New MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList
            Clone.BUILDING_TYPES.AddRange(BUILDING_TYPES)
            Clone.LIMITS = StrainRecommendationMonitoringCategory.CloneList(LIMITS)
            Exit Function
        End Function
        ''' <summary>
        ''' Takes the absolute strain and returns the first category whose inclusive range holds it.
        ''' With the reinforced concrete presets, -0.001 becomes 0.001 and returns category 2,
        ''' exactly 0.0005 returns category 1 because it is listed first, and a strain above the top
        ''' bound of 1 returns Nothing.
        ''' </summary>
        Public Function ReturnStrainLimitFromValue(ByRef VALe As Double) As StrainRecommendationMonitoringCategory
            Dim V As Double = Math.Abs(VALe)
            For Each cnt In LIMITS
                If cnt.ValMin <= V And V <= cnt.ValMax Then Return cnt
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Takes the type first and the list second. The first match wins, Nothing means no match,
        ''' and L must not be Nothing.
        ''' </summary>
        Public Shared Function ReturnMatchingBuildingType(ByRef MyBuildingType As Integer, ByRef L As List(Of StrainRecommendationMonitoringCategoryList)) As StrainRecommendationMonitoringCategoryList
            For Each cnt In L
                If cnt.BUILDING_TYPES.Contains(MyBuildingType) Then Return cnt
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same list format as the other writers: a GENNAME wrapper, entries numbered from 0, and
        ''' an empty wrapper for Nothing.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList), ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If Not L Is Nothing Then

                For Each cnbg In L
                    cnt = cnt + 1
                    cnbg.WriteToXML(w, cnt)
                Next
            End If
            w.WriteEndElement()
            Exit Sub
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wl As Xml.XmlNodeList, ByRef L As List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList))
            L = New List(Of HelixPile.MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList)
            For Each w As Xml.XmlNode In wl
                Dim SN As String = w.LocalName
                Select Case SN
                    Case "StrainRecommendationMonitoringCategoryList"
                        Dim NN As New MOD_BuildingClassification.StrainRecommendationMonitoringCategoryList
                        NN.ReadXML(w.ChildNodes)
                        L.Add(NN)
                End Select

            Next
            Exit Sub
        End Sub
        ''' <summary>
        ''' Writes BUILDING_TYPES through the module-level helper and the categories inside a LIMITS
        ''' wrapper, the two element names ReadXML matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "StrainRecommendationMonitoringCategoryList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            WriteIntegerListToXML(w, "BUILDING_TYPES", BUILDING_TYPES, "List")
            MOD_BuildingClassification.StrainRecommendationMonitoringCategory.WriteXMLlist(w, LIMITS, "LIMITS", "list")

            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' LIMITS is replaced by a new list, while BUILDING_TYPES is passed to
        ''' ReadIntegerListFromXML as the existing instance.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "BUILDING_TYPES" : ReadIntegerListFromXML(w, BUILDING_TYPES)
                    Case "LIMITS" : MOD_BuildingClassification.StrainRecommendationMonitoringCategory.ReadXMLlist(w.ChildNodes, LIMITS)
                End Select
            Next
            Exit Sub
        End Sub

        ''' <summary>
        ''' Three reinforced concrete bands: 0–0.0005 green, 0.0005–0.0015 yellow, and 0.0015–1 red,
        ''' with 1 as an open upper bound. Category 2 is yellow here but orange in
        ''' SetAttikoMetroStandardSets.
        ''' </summary>
        Public Shared Function AttikoMetroRCstructures() As List(Of StrainRecommendationMonitoringCategory)
            Return New List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategory) From {New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 1, .MyColor = Color.Green, .Description = "Very light to light damage, reactivation or worsening of existing older cracks (every kind).", .ValMin = 0, .ValMax = 0.0005},
                                   New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 2, .MyColor = Color.Yellow, .Description = "Light to medium damage, architectural damage and cracking.", .ValMin = 0.0005, .ValMax = 0.0015},
                                   New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 3, .MyColor = Color.Red, .Description = "Medium to significant damage, architectural to small structural damage.", .ValMin = 0.0015, .ValMax = 1}}
        End Function
        ''' <summary>
        ''' Each boundary is 20 percent lower than in the reinforced concrete bands: 0.0004 and
        ''' 0.0012 instead of 0.0005 and 0.0015.
        ''' </summary>
        Public Shared Function AttikoMetroWallBearingStructures() As List(Of StrainRecommendationMonitoringCategory)
            Return New List(Of MOD_BuildingClassification.StrainRecommendationMonitoringCategory) From {New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 1, .MyColor = Color.Green, .Description = "Very light to light damage, reactivation or worsening of existing older cracks (every kind).", .ValMin = 0, .ValMax = 0.0004},
                                   New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 2, .MyColor = Color.Yellow, .Description = "Light to medium damage, architectural damage and cracking.", .ValMin = 0.0004, .ValMax = 0.0012},
                                   New MOD_BuildingClassification.StrainRecommendationMonitoringCategory With {.CAT = 3, .MyColor = Color.Red, .Description = "Medium to significant damage, architectural to small structural damage.", .ValMin = 0.0012, .ValMax = 1}}
        End Function
        ''' <summary>
        ''' Scales every category's bounds by factor in place, so factor 0.8 turns the reinforced
        ''' concrete bands into the bearing-wall ones, 0.0004 and 0.0012. Repeated calls compound.
        ''' The loop variable CAT names a category object, not the CAT field.
        ''' </summary>
        Public Sub AdjustLimits(ByRef factor As Double)
            For Each CAT In LIMITS
                CAT.ValMax = CAT.ValMax * factor
                CAT.ValMin = CAT.ValMin * factor

            Next
        End Sub
    End Class

    ''' <summary>
    ''' An inclusive numeric range with a type code and an active flag.
    ''' BuildingDamageActionLevelLimit holds four of them, and the level-set lookups test measured
    ''' values against them.
    ''' </summary>
    Public Class AlertLevelLimits
        Public TYPE As Integer 'alert type as defined by the Alert ACTION. 0->settlement, 1->horizontal, 2->total, 3->distortion (i-Dz, 4->tension (compression), 5->tensile_strain (compression strain)
        ''' <summary>
        ''' True for the parameterless constructor; the two-argument constructor lets
        ''' BuildingDamageActionLevelLimit create the horizontal and total limits inactive.
        ''' </summary>
        Public IsActive As Boolean = True
        Public ValMin, ValMax As Double

        ''' <summary>
        ''' Named values for TYPE, matching the codes listed beside the TYPE field.
        ''' </summary>
        Public Class AlertType
            Public Const SETTLEMENT As Integer = 0
            Public Const HORIZONTAL As Integer = 1
            Public Const TOTAL As Integer = 2
            Public Const DISTORTION As Integer = 3
            Public Const TENSION As Integer = 4
            Public Const TENSILE_STRAIN As Integer = 5
        End Class
        ''' <summary>
        ''' Used by Clone and by object initializers; it leaves TYPE at 0, which is SETTLEMENT, and
        ''' IsActive True.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal IsAct As Boolean, ByVal MyType As Integer)
            IsActive = IsAct
            TYPE = MyType
        End Sub
        Public Function Clone() As AlertLevelLimits
            Clone = New AlertLevelLimits With {.TYPE = TYPE, .IsActive = IsActive, .ValMax = ValMax, .ValMin = ValMin}
            Exit Function
        End Function
        ''' <summary>
        ''' Multiplies both bounds by m and, when DoRound is True, rounds both to iR decimals; in a
        ''' single-line If, both assignments after Then belong to the condition. ValMin 0.0015 and
        ''' ValMax 0.002 with m = 1000 become 1.5 and 2. Math.Round defaults to rounding half to
        ''' even, so 0.125 with iR = 2 gives 0.12.
        ''' </summary>
        Public Sub MultiplyVals(ByRef m As Double, ByRef DoRound As Boolean, ByRef iR As Integer)
            ValMin *= m : ValMax *= m
            If DoRound Then ValMax = Math.Round(ValMax, iR) : ValMin = Math.Round(ValMin, iR)
            Exit Sub
        End Sub
        ''' <summary>
        ''' IsActive is written as the text of the Boolean conversion, True or False, which ReadXML
        ''' converts back implicitly.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "AlertLevelLimit")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("IsActive", IsActive)

            w.WriteElementString("ValMax", ValMax)
            w.WriteElementString("ValMin", ValMin)
            w.WriteEndElement()
            Exit Sub
        End Sub
        ''' <summary>
        ''' Absent elements keep their current values, so limits built by the two-argument
        ''' constructor keep their IsActive and TYPE when the XML omits them.
        ''' </summary>
        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            For Each w As Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "TYPE" : TYPE = w.InnerText
                    Case "IsActive" : IsActive = w.InnerText
                    Case "ValMax" : ValMax = w.InnerText
                    Case "ValMin" : ValMin = w.InnerText

                End Select
            Next
        End Sub
        ''' <summary>
        ''' Both bounds are inclusive, and a range with ValMin above ValMax matches nothing. The And
        ''' operator evaluates both comparisons.
        ''' </summary>
        Public Function IsWithinLimits(ByVal val As Double) As Boolean
            If ValMin <= val And val <= ValMax Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Scales both bounds by AdjustFactor for the test only, without storing them; a 15–20
        ''' range with factor 2 tests 30 to 40.
        ''' </summary>
        Public Function IsWithinLimits(ByVal val As Double, ByVal AdjustFactor As Double) As Boolean
            If ValMin * AdjustFactor <= val And val <= ValMax * AdjustFactor Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Linear position of val inside the range: 0 at ValMin, 1 at ValMax, and below 0 or above
        ''' 1 outside it, so a 15–20 range with val 17.5 gives 0.5. A zero-width range returns 0
        ''' instead of dividing by zero.
        ''' </summary>
        Public Function ReturnRatioWithin(ByRef val As Double) As Double
            If ValMax = ValMin Then Return 0
            Return (val - ValMin) / (ValMax - ValMin)
        End Function
        ''' <summary>
        ''' Same ratio for the range scaled by adjustfactor. With 15–20, factor 2 and val 35 it
        ''' gives (35 - 30) / (2 × 5) = 0.5.
        ''' </summary>
        Public Function ReturnRatioWithin(ByRef val As Double, adjustfactor As Double) As Double
            If ValMax = ValMin Then Return 0
            Return (val - ValMin * adjustfactor) / (adjustfactor * (ValMax - ValMin))
        End Function
        ''' <summary>
        ''' Sets both bounds directly with no ordering check, so MinV must not exceed MaxV for
        ''' IsWithinLimits to match anything.
        ''' </summary>
        Public Sub SetValues(ByVal MinV As Double, ByVal MaxV As Double)
            ValMin = MinV : ValMax = MaxV
        End Sub
    End Class


End Module
