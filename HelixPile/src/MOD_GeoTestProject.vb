' Maps numbers to colors and stores the geotechnical test database, with its XML save and load.
' ColorGradient blends linearly between two colors over a value range and caches the color
' channels the first time it is asked for an in-between value. GeoBaseProject, reached through the
' shared module instance GeoTechData, keeps one list of GeotechTest per test category, plus cross
' sections and triaxial settings. Saving runs writeToXMLString → WriteToXML → WriteTestList →
' GeotechTest.WriteXML, and loading runs readXMLString → ReadFromXML → ReadTestList, which match
' on the same element names. The remaining methods gather boring indices, filter tests by boring
' and depth, or convert units across the test lists.
Imports System.Runtime.CompilerServices
Imports System.Xml
Public Class ColorGradient
    Public MinValue As Double
    Public MaxValue As Double
    Public MinColor As Color
    Public MaxColor As Color
    Public PerimeterColor As Color
    Public ContourColor As Color
    Public ValueStep As Double

    Private minA As Single
    Private minR As Single
    Private minG As Single
    Private minB As Single
    Private maxA As Single
    Private maxR As Single
    Private maxG As Single
    Private maxB As Single
    ''' <summary>
    ''' Set by the first in-range InterpolateColor call and never reset, so the cached channels keep
    ''' whatever MinColor and MaxColor held at that moment.
    ''' </summary>
    Private isInitialized As Boolean

    Public Sub New()
        isInitialized = False
    End Sub

    Private Sub Initialize()
        minA = MinColor.A
        minR = MinColor.R
        minG = MinColor.G
        minB = MinColor.B
        maxA = MaxColor.A
        maxR = MaxColor.R
        maxG = MaxColor.G
        maxB = MaxColor.B
        isInitialized = True
    End Sub

    ''' <summary>
    ''' Values at or below MinValue return MinColor, and values at or above MaxValue return
    ''' MaxColor, without using the cache. Example: MinValue 0, MaxValue 10, opaque red to opaque
    ''' blue, value 2.5 gives ratio 0.25, so R = 255 - 255*0.25 = 191.25 → 191, B = 63.75 → 64, and
    ''' alpha stays 255.
    ''' </summary>
    Public Function InterpolateColor(value As Double) As Color
        Dim result As Color
        If value <= MinValue Then
            result = MinColor
        ElseIf value >= MaxValue Then
            result = MaxColor
        Else
            If Not isInitialized Then
                Initialize()
            End If
            Try
                ' Both guards above must fail to reach this line, which forces MinValue < value <
                ' MaxValue, so the divisor is positive and ratio lies strictly between 0 and 1.
                Dim ratio As Single = CSng((value - MinValue) / (MaxValue - MinValue))
                Dim red As Single = minR + (maxR - minR) * ratio
                Dim green As Single = minG + (maxG - minG) * ratio
                Dim blue As Single = minB + (maxB - minB) * ratio
                result = Color.FromArgb(CInt(minA + (maxA - minA) * ratio), CInt(red), CInt(green), CInt(blue))
            Catch ex As Exception
                ' On failure the beep is the only signal, and result keeps its default Color
                ' value.
                Beep()
            End Try
        End If
        Return result
    End Function
End Class

Module MOD_GeoTestProject

    Public GeoTechData As New GeoBaseProject
    Public Class GeoBaseProject

        Public MyInfo As New MOD_GeoBaseProject.GeoBaseProjectInfo

        Public Shared UseTableFormat As Boolean

        Public Shared DBfileLocation As String

        '###################################################################################################################################################
        'Data Base Lists
        Public AtterbergLimits As New List(Of GeotechTest)
        Public FieldVaneTests As New List(Of GeotechTest)
        Public PocketPenetrometer As New List(Of GeotechTest)
        Public TriaxialTests As New List(Of GeotechTest)
        Public UU_Tests As New List(Of GeotechTest)
        Public DirectShear As New List(Of GeotechTest)
        Public SieveTests As New List(Of GeotechTest)
        Public OCRprofiles As New List(Of GeotechTest)
        Public DensityTests As New List(Of GeotechTest)
        Public Sections As New List(Of MOD_CrossSectionPlan.CrossSectionPlan)

        Public ShearEstimateSettings As New List(Of MOD_Triaxial.TriaxialStrengthEstimateSettings)
        Public ShearStrengthFit As New List(Of MOD_Triaxial.TriaxialAverageTestStrength)
     
        'End Of Database Lists
        '###################################################################################################################################################
        '###################################################################################################################################################
        'I/O Section
        Public Shared Function writeToXMLString(ByRef P1 As GeoBaseProject) As String
            Dim SB As System.Text.StringBuilder = New System.Text.StringBuilder()

            Try
                Dim Settings As XmlWriterSettings = New XmlWriterSettings()
                Settings.Indent = True
                Settings.IndentChars = (vbTab)
                Settings.Encoding = New System.Text.UTF8Encoding
                Dim SWriter As XmlWriter = XmlWriter.Create(SB, Settings)
                P1.WriteToXML(SWriter, "ALL")
                ' Flushing and closing push the buffered text into SB, so SB is complete only
                ' after these calls.
                SWriter.Flush()
                SWriter.Close()

            Catch ex As Exception
                Return ""
            End Try
            Return SB.ToString

        End Function

        ''' <summary>
        ''' P is replaced by a new empty project before parsing, so a caller whose parse fails gets
        ''' False together with a blank project. The XPath only matches a root element named
        ''' GeoBaseProject; any other root still returns True with the project left empty.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef P As GeoBaseProject) As Boolean

            P = New GeoBaseProject
            Try
                Dim SR As XmlReader = XmlReader.Create(New IO.StringReader(xml))

                Dim doc As XmlDocument = New XmlDocument()
                doc.Load(SR)

                Dim nodeList = doc.SelectNodes("/GeoBaseProject")

                For Each node As XmlNode In nodeList
                    Select Case node.LocalName
                        Case "GeoBaseProject"
                            P.ReadFromXML(node.ChildNodes)
                    End Select

                Next
                SR.Close()
            Catch ex As Exception

                Return False
            End Try
            Return True

        End Function

        ''' <summary>
        ''' Passes this project, together with P3's borings, SPT records and CPT logs, to
        ''' MyInfo.GenerateSummarysFromGeoTest.
        ''' </summary>
        Public Sub ResetInfo(ByRef P3 As Project3D_Deep)

            With P3
                MyInfo.GenerateSummarysFromGeoTest(Me, .Borings, .SPT_Records, .CPTlogs, MOD_3D_Project.GeneralInfo, True)
            End With

        End Sub


        ''' <summary>
        ''' Collects boring indices only from the Atterberg, field vane, pocket penetrometer and
        ''' sieve lists. The merged list goes through ListRemoveDuplicates again, because each
        ''' per-list pass cannot see a boring that appears in two lists.
        ''' </summary>
        Public Function ReturnListOfApplicableBorings() As List(Of Integer)
            Dim L As New List(Of Integer)
            L.AddRange(ReturnListOfApplicableBorings(AtterbergLimits))
            L.AddRange(ReturnListOfApplicableBorings(FieldVaneTests))
            L.AddRange(ReturnListOfApplicableBorings(PocketPenetrometer))
            L.AddRange(ReturnListOfApplicableBorings(SieveTests))
            ListRemoveDuplicates(L)
            Return L
        End Function
        Public Function ReturnListOfApplicableBorings(ByRef T1 As List(Of GeotechTest)) As List(Of Integer)
            Dim L As New List(Of Integer)
            For Each G As GeotechTest In T1
                ' Only indices above zero are kept, so tests with index 0 or a negative index are
                ' left out.
                If G.BoringIndex > 0 Then
                    L.add(G.BoringIndex)
                End If
            Next
            ListRemoveDuplicates(L)
            Return L
        End Function

        ''' <summary>
        ''' Clears every test list and the estimate settings first, so loading replaces the data
        ''' rather than appending to it. Sections and ShearStrengthFit are not cleared here. Child
        ''' elements with names not listed below are ignored.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xL As XmlNodeList)
            EraseAllTests()
            ShearEstimateSettings.Clear()
            For Each x As XmlNode In xL
                Select Case x.LocalName
                    Case "AtterbergLimitTests"

                        ReadTestList(x.ChildNodes, AtterbergLimits)

                    Case "FieldVaneTests"

                        ReadTestList(x.ChildNodes, FieldVaneTests)
                    Case "PocketPenetrometerTests"

                        ReadTestList(x.ChildNodes, PocketPenetrometer)

                    Case "SieveTests"
                        ReadTestList(x.ChildNodes, SieveTests)
                    Case "OCRprofiles"
                        ReadTestList(x.ChildNodes, OCRprofiles)

                    Case "TriaxialTests"

                        ReadTestList(x.ChildNodes, TriaxialTests)
                    Case "UU_Tests"
                        ReadTestList(x.ChildNodes, UU_Tests)

                    Case "DirectShear"
                        ReadTestList(x.ChildNodes, DirectShear)

                    Case "DensityTests"

                        ReadTestList(x.ChildNodes, DensityTests)
                    Case "GeoBaseProjectInfo"
                        MyInfo.ReadFromXML(x.ChildNodes)
                    Case "CrossSections"

                        MOD_CrossSectionPlan.CrossSectionPlan.ReadListFromXML(x.ChildNodes, Sections)

                    Case "TriaxialStrengthEstimateSettings"
                        MOD_Triaxial.TriaxialStrengthEstimateSettings.ReadFromXML(x.ChildNodes, ShearEstimateSettings)


                End Select


            Next


        End Sub

        ''' <summary>
        ''' The child element names must stay identical to the Case labels in ReadFromXML. Reading
        ''' dispatches by name, so the order written here does not matter when loading.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("GeoBaseProject")
            x.WriteStartAttribute("ID", ID)
            WriteTestList(x, AtterbergLimits, "AtterbergLimitTests")
            WriteTestList(x, FieldVaneTests, "FieldVaneTests")
            WriteTestList(x, PocketPenetrometer, "PocketPenetrometerTests")
            WriteTestList(x, SieveTests, "SieveTests")
            WriteTestList(x, OCRprofiles, "OCRprofiles")
            WriteTestList(x, TriaxialTests, "TriaxialTests")
            WriteTestList(x, UU_Tests, "UU_Tests")
            WriteTestList(x, DirectShear, "DirectShear")
            WriteTestList(x, DensityTests, "DensityTests")
            MyInfo.WriteToXML(x, "Info")
            MOD_CrossSectionPlan.CrossSectionPlan.WriteListToXML(x, Sections, "CrossSections", "ALL")
            MOD_Triaxial.TriaxialStrengthEstimateSettings.WriteToXML(x, "ALL", ShearEstimateSettings)

            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Each test gets a zero-based running index: the first test is written with 0, the second
        ''' with 1. An empty list still writes the wrapper element, which reads back as an empty
        ''' list.
        ''' </summary>
        Public Sub WriteTestList(ByRef x As XmlWriter, ByRef TL As List(Of GeotechTest), ByRef TestDescribe As String)
            x.WriteStartElement(TestDescribe)
            x.WriteStartAttribute("ID", TestDescribe)
            Dim a = -1
            For Each tt In TL
                a += 1
                tt.WriteXML(x, a)

            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' TL is cleared before reading, and only children named GeotechTest become tests. An input
        ''' with no such children leaves TL empty.
        ''' </summary>
        Public Sub ReadTestList(ByRef xl As XmlNodeList, ByRef TL As List(Of GeotechTest))
            TL.Clear()
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "GeotechTest"
                        Dim tt As New GeotechTest
                        tt.ReadFromXML(x.ChildNodes)
                        TL.Add(tt)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Clears only the nine test lists; Sections, ShearEstimateSettings and ShearStrengthFit
        ''' keep their contents.
        ''' </summary>
        Public Sub EraseAllTests()

            AtterbergLimits.Clear()
            FieldVaneTests.Clear()
            PocketPenetrometer.Clear()

            SieveTests.Clear()
            OCRprofiles.Clear()

            TriaxialTests.Clear()
            UU_Tests.Clear()
            DirectShear.Clear()
            DensityTests.Clear()

        End Sub

        ''' <summary>
        ''' Applies u to every test in the nine test lists. Sections and the triaxial settings are
        ''' not converted.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, DoRound As Boolean)
            ModifyUnitGeotestList(AtterbergLimits, u, DoRound)
            ModifyUnitGeotestList(FieldVaneTests, u, DoRound)
            ModifyUnitGeotestList(PocketPenetrometer, u, DoRound)

            ModifyUnitGeotestList(SieveTests, u, DoRound)

            ModifyUnitGeotestList(OCRprofiles, u, DoRound)
            ModifyUnitGeotestList(TriaxialTests, u, DoRound)
            ModifyUnitGeotestList(UU_Tests, u, DoRound)
            ModifyUnitGeotestList(DirectShear, u, DoRound)
            ModifyUnitGeotestList(DensityTests, u, DoRound)


        End Sub

        Public Sub ModifyUnitGeotestList(ByRef L As List(Of GeotechTest), ByRef u As UnitConversion, DoRound As Boolean)
            For Each g In L
                g.ModifyUnits(u, DoRound)
            Next
        End Sub

        ''' <summary>
        ''' The result is grouped by category in the order of the calls below, because each call
        ''' appends its matches to V.
        ''' </summary>
        Public Function ReturnTestListAtBoringAndDepth(ByRef BoringIndex As Integer, ByRef depth1 As Double, ByRef depth2 As Double, ByRef ListInputToInclude As List(Of Integer)) As List(Of GeotechTest)
            Dim V As New List(Of GeotechTest)

            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, AtterbergLimits)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, FieldVaneTests)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, PocketPenetrometer)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, TriaxialTests)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, UU_Tests)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, DirectShear)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, SieveTests)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, OCRprofiles)
            AddMatchingTestList(depth1, depth2, V, BoringIndex, ListInputToInclude, DensityTests)

            Return V

        End Function

        ''' <summary>
        ''' Appends to v the tests in gt at the given boring whose depth lies in the closed range
        ''' between the two bounds. Min/Max let the bounds come in either order: depth1 5 and depth2
        ''' 2 accept depths from 2 to 5, both ends included.
        ''' </summary>
        Public Sub AddMatchingTestList(ByRef depth1 As Double, ByRef depth2 As Double, ByRef v As List(Of GeotechTest), ByRef BoringIndex As Integer, ByRef ListInputToInclude As List(Of Integer), ByRef gt As List(Of GeotechTest))

            For Each g As GeotechTest In gt

                If g.BoringIndex = BoringIndex AndAlso (g.Position.Depth <= Math.Max(depth1, depth2) And g.Position.Depth >= Math.Min(depth1, depth2)) Then
                    ' An empty filter list means every test at the boring and depth is accepted.
                    If ListInputToInclude.Count = 0 Then
                        v.Add(g)
                    Else
                        For Each kk In ListInputToInclude
                            ' A test passes if GetValByType returns a value of 0 or more for any
                            ' requested type. Exit For stops the same test from being added once
                            ' per matching type.
                            If g.GetValByType(kk) >= 0 Then

                                v.Add(g)
                                Exit For
                            End If
                        Next
                    End If
                End If

            Next


        End Sub


    End Class


End Module
