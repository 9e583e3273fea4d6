' Stores geotechnical test records, each with a position whose Depth orders it, a list of typed
' input values and optional raw test objects. ResetSetBasedOnType fills InputVal with placeholder
' slots (value -1) for the record's test type. GetValByType and SetValByType then read and update
' those slots, and the depth helpers read them again. SortOnDepth produces the depth-ordered
' copies that GenerateArrayDepthVal uses; ReturnValAtDepth and the list form of
' RemoveHigherDuplicatesOnSameDepth expect input already in that order. WriteXML and ReadFromXML
' mirror each other element by element and delegate the position to GeoRef's pair of XML methods.
Imports System.Xml

Module MOD_GeotechTest

    ''' <summary>
    ''' Position record for a test; Depth is the only field the depth sorting and interpolation
    ''' helpers in GeotechTest read.
    ''' </summary>
    Public Class GeoRef
        Public x As Double
        Public y As Double
        Public EL As Double
        Public Depth As Double
        Public HasGeoRef As Boolean

        ''' <summary>
        ''' Written to and read from XML under the element name "Longitude", so the field name never
        ''' appears in saved files.
        ''' </summary>
        Public Longidute As Double
        Public Latitude As Double
        ''' <summary>
        ''' Field-by-field copy; every member is a value type, so the clone shares nothing with the
        ''' source.
        ''' </summary>
        Public Function Clone() As GeoRef
            Dim T As New GeoRef
            T.x = x
            T.y = y
            T.EL = EL
            T.Depth = Depth
            T.HasGeoRef = HasGeoRef
            T.Longidute = Longidute
            T.Latitude = Latitude
            Return T
        End Function


        ''' <summary>
        ''' Writes one "GeoRef" element whose children carry the numbers and the Boolean through
        ''' implicit conversion to text; ReadFromXML below accepts the same child names.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            x.WriteStartElement("GeoRef")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("x", Me.x)
            x.WriteElementString("y", Me.y)
            x.WriteElementString("EL", Me.EL)
            x.WriteElementString("Depth", Me.Depth)
            x.WriteElementString("HasGeoRef", Me.HasGeoRef)
            x.WriteElementString("Longitude", Me.Longidute)
            x.WriteElementString("Latitude", Me.Latitude)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns each known child's text by implicit conversion; unknown elements are ignored,
        ''' and fields whose element is absent keep their current value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            For Each xItem As XmlNode In xl
                Select Case xItem.LocalName
                    Case "x" : x = xItem.InnerText
                    Case "y" : y = xItem.InnerText
                    Case "EL" : EL = xItem.InnerText

                    Case "Depth" : Depth = xItem.InnerText
                    Case "HasGeoRef" : HasGeoRef = xItem.InnerText
                    Case "Longitude" : Longidute = xItem.InnerText
                    Case "Latitude" : Latitude = xItem.InnerText

                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' A single test record; InputVal holds its numeric results keyed by an integer type code, and
    ''' RawData holds richer per-test objects that XML reading and writing handle by concrete type.
    ''' </summary>
    Public Class GeotechTest
        Public name As String
        ''' <summary>
        ''' -1 marks a record not yet tied to a database row; Clone keeps -1 on the copy unless
        ''' asked to copy the ids.
        ''' </summary>
        Public DatabaseID As Integer = -1
        Public ProjectID As Integer = -1
        Public Tag As String
        ''' <summary>
        ''' Holds one of the Type_ constants below, which select the slots ResetSetBasedOnType
        ''' creates and the labels the description functions return.
        ''' </summary>
        Public TestType As Integer
        Public DateStarted As Date
        Public DateCompleted As Date

        Public ConductedBy As String
        Public BoringTag As String
        Public SoilTag As String
        Public BoringIndex As Integer
        Public SoilIndex As Integer

        ''' <summary>
        ''' Always non-null from construction; Clone deep-copies it and ReadFromXML fills it in
        ''' place.
        ''' </summary>
        Public Position As GeoRef = New GeoRef

        ''' <summary>
        ''' A value of -1 serves as the "not entered" marker: ResetSetBasedOnType seeds it,
        ''' GetValByType returns it for a missing type, and the list duplicate filter drops
        ''' negatives.
        ''' </summary>
        Public InputVal As New List(Of MOD_SoilStatPoint.SoilInputVal)

        ''' <summary>
        ''' Typed as Object so it can hold sieve, consolidation, triaxial or direct shear objects;
        ''' AddRawTestBasedOnTestType decides which one goes in.
        ''' </summary>
        Public RawData As New List(Of Object)

        Public Const Type_LiquidLimit = 0
        Public Const Type_PlasticLimit = 1
        Public Const Type_SieveAnalysis = 2

        Public Const Type_FieldVane = 3
        Public Const Type_PocketPenetrometer = 4
        Public Const Type_PressureMeter = 5

        Public Const Type_AtterbergLimits = 6

        ''' <summary>
        ''' ReturnDescription labels code 7 as a consolidation test, and AddRawTestBasedOnTestType
        ''' pairs it with ConsolidationRawData.
        ''' </summary>
        Public Const Type_OCR_Record = 7
        Public Const Type_SPT = 8

        Public Const Type_CPT = 9
        Public Const Type_UU = 10 'UNCONFINED COMPRESSION TEST
        Public Const Type_TXUU = 11 'TRIAXIAL
        Public Const Type_DirectShear = 12
        Public Const Type_Density = 13

        ''' <summary>
        ''' Both dates start at the current time, so a new record always has real dates for ToOADate
        ''' in WriteXML.
        ''' </summary>
        Public Sub New()
            DateCompleted = Now
            DateStarted = Now
        End Sub

        ''' <summary>
        ''' Any criterion left at -1 is not applied; for example, MyTestType 8 with the other two at
        ''' -1 returns every SPT record across all borings and soils.
        ''' </summary>
        Public Shared Function ReturnListBasedOnCriteria(ByRef g As List(Of GeotechTest), Optional MyTestType As Integer = -1, Optional BorIndex As Integer = -1, Optional MySoilIndex As Integer = -1) As List(Of GeotechTest)
            ' An empty input gives Nothing rather than an empty list, while a non-empty input with
            ' no matches gives an empty list.
            If g.Count = 0 Then Return Nothing
            Dim GL As New List(Of GeotechTest)
            For Each T In g
                Dim contin As Boolean = True
                If MyTestType >= 0 Then If T.TestType <> MyTestType Then contin = False
                If BorIndex >= 0 Then If T.BoringIndex <> BorIndex Then contin = False
                If MySoilIndex >= 0 Then If T.SoilIndex <> MySoilIndex Then contin = False
                If contin Then GL.Add(T)
            Next
            Return GL
        End Function


        ''' <summary>
        ''' Returns the first record in list order with the given type, or Nothing when none has it.
        ''' </summary>
        Public Shared Function ReturnTestBasedOnType(ByRef g As List(Of GeotechTest), ByRef MyTestType As Integer) As GeotechTest
            For Each T In g
                If T.TestType = MyTestType Then Return T
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Produces a new record with the same descriptive fields and a separate Position; InputVal
        ''' entries are added one by one into the copy's own list.
        ''' </summary>
        Public Function Clone(OptionCopyDBids As Boolean) As GeotechTest
            Dim T As New GeotechTest
            T.name = name
            T.Tag = Tag
            T.TestType = TestType
            T.DateStarted = DateStarted
            T.DateCompleted = DateCompleted
            T.ConductedBy = ConductedBy
            T.BoringTag = BoringTag
            T.SoilTag = SoilTag
            T.SoilIndex = SoilIndex
            T.BoringIndex = BoringIndex
            T.Position = Position.Clone

            ' Without this option the copy keeps the constructor's -1 ids, so it reads as unsaved.
            If OptionCopyDBids Then
                T.ProjectID = ProjectID
                T.DatabaseID = DatabaseID
            End If

            For Each O In InputVal
                T.InputVal.Add(O)
            Next

            T.RawData.Clear()
            For Each t3 In RawData

                Dim t4 As Object
                t3.CopyTo(t4)
                T.RawData.Add(t4)
            Next
            Return T
        End Function

        ''' <summary>
        ''' Rebuilds InputVal as the set of empty slots for the current TestType; it discards any
        ''' previous values.
        ''' </summary>
        Public Sub ResetSetBasedOnType()
            InputVal.Clear()

            ' Twelve candidate slots, each starting with Type -1 so that slots not claimed by the
            ' Select Case are skipped below.
            Dim inp1, inp2, inp3, inp4, inp5, inp6, inp7, inp8, inp9, inp10, inp11, inp12 As New MOD_SoilStatPoint.SoilInputVal
            inp1.Type = -1
            inp2.Type = -1
            inp3.Type = -1
            inp4.Type = -1
            inp5.Type = -1
            inp6.Type = -1
            inp7.Type = -1
            inp8.Type = -1
            inp9.Type = -1
            inp10.Type = -1
            inp11.Type = -1
            inp12.Type = -1
            inp1.val = -1
            inp2.val = -1
            inp3.val = -1
            inp4.val = -1
            inp5.val = -1
            inp6.val = -1
            inp7.val = -1
            inp8.val = -1
            inp9.val = -1
            inp10.val = -1
            inp11.val = -1
            inp12.val = -1

            ' Test types with no case here (SPT, CPT, UU, pressure meter and direct shear) leave
            ' every slot at -1 and end with an empty InputVal. For example, TestType 3 (field
            ' vane) yields two entries, type codes 16 and 21, each with value -1.
            Select Case TestType
                Case GeotechTest.Type_LiquidLimit
                    inp1.Type = 8

                Case GeotechTest.Type_PlasticLimit
                    inp1.Type = 7

                Case GeotechTest.Type_AtterbergLimits
                    inp1.Type = 8
                    inp2.Type = GeotechTest.Type_Density
                    inp3.Type = 7
                    inp4.Type = 25
                    inp5.Type = 38
                    inp6.Type = 39
                    inp7.Type = 40

                Case GeotechTest.Type_OCR_Record
                    inp1.Type = 14
                    inp2.Type = 43
                    inp3.Type = 44
                    inp4.Type = 42
                    inp5.Type = 25
                    inp6.Type = 22
                    inp7.Type = 23

                Case GeotechTest.Type_FieldVane
                    inp1.Type = 16
                    inp2.Type = 21

                Case GeotechTest.Type_TXUU
                    inp1.Type = 16
                    inp2.Type = 17
                    inp3.Type = 19
                    inp4.Type = 20
                    inp5.Type = 21
                    inp6.Type = 22
                    inp7.Type = 42

                Case GeotechTest.Type_PocketPenetrometer
                    inp1.Type = 16

                Case GeotechTest.Type_Density
                    inp1.Type = 22
                    inp2.Type = 25
                    inp3.Type = 24
                    inp4.Type = 23

                Case GeotechTest.Type_SieveAnalysis
                    inp1.Type = 27
                    inp2.Type = 28
                    inp3.Type = 35
                    inp4.Type = 36
                    inp5.Type = 37
                    inp6.Type = 29
                    inp7.Type = 30
                    inp8.Type = 31
                    inp9.Type = 32
                    inp10.Type = 33
                    inp11.Type = 34

            End Select

            ' Only slots given a type code are kept, in slot order, so InputVal order follows inp1
            ' to inp12.
            If inp1.Type >= 0 Then InputVal.Add(inp1)
            If inp2.Type >= 0 Then InputVal.Add(inp2)
            If inp3.Type >= 0 Then InputVal.Add(inp3)
            If inp4.Type >= 0 Then InputVal.Add(inp4)

            If inp5.Type >= 0 Then InputVal.Add(inp5)
            If inp6.Type >= 0 Then InputVal.Add(inp6)
            If inp7.Type >= 0 Then InputVal.Add(inp7)
            If inp8.Type >= 0 Then InputVal.Add(inp8)
            If inp9.Type >= 0 Then InputVal.Add(inp9)
            If inp10.Type >= 0 Then InputVal.Add(inp10)
            If inp11.Type >= 0 Then InputVal.Add(inp11)
            If inp12.Type >= 0 Then InputVal.Add(inp12)

        End Sub


        ''' <summary>
        ''' Writes one "GeotechTest" element; ReadFromXML below expects the same child names,
        ''' including the nested "InputVal" and "GeoRef" elements.
        ''' </summary>
        Public Sub WriteXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("GeotechTest")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", name)
            x.WriteElementString("Tag", Tag)
            x.WriteElementString("TestType", TestType)
            ' Dates are stored as OLE Automation doubles and turned back into dates with
            ' Date.FromOADate when read.
            x.WriteElementString("DateStarted", DateStarted.ToOADate)
            x.WriteElementString("DateCompleted", DateCompleted.ToOADate)
            x.WriteElementString("ConductedBy", ConductedBy)
            x.WriteElementString("BoringTag", BoringTag)
            x.WriteElementString("BoringIndex", BoringIndex)
            x.WriteElementString("SoilTag", SoilTag)
            x.WriteElementString("SoilIndex", SoilIndex)

            x.WriteElementString("DatabaseID", DatabaseID)
            x.WriteElementString("ProjectID", ProjectID)


            ' Each value's type code doubles as the ID attribute of its element.
            For Each inp In InputVal
                WriteSoilInputValToXML(x, inp, inp.Type)
            Next

            Me.Position.WriteToXML(x, "POS")

            ' One counter runs across all four raw-data loops, so indices keep increasing from one
            ' loop to the next instead of restarting at 0.
            Dim RawDataIndex As Integer = -1
            Try
                ' Each loop converts every RawData element to its loop's type; the first element
                ' that does not convert raises an exception that the empty Catch absorbs, which
                ' ends only that loop.
                For Each R As MOD_SieveTests.SieveTestRawData In RawData
                    RawDataIndex += 1
                    R.WriteToXML(x, RawDataIndex)
                Next
            Catch ex As Exception

            End Try

            Try
                For Each R As MOD_ConsolidationTests.ConsolidationRawData In RawData
                    RawDataIndex += 1
                    R.WriteToXML(x, RawDataIndex)
                Next
            Catch ex As Exception

            End Try
            Try
                For Each R As MOD_Triaxial.TriaxialTest In RawData
                    RawDataIndex += 1
                    R.WriteToXML(x, RawDataIndex)
                Next
            Catch ex As Exception

            End Try
            Try
                For Each R As MOD_DirectShear.DirectShearTest In RawData
                    RawDataIndex += 1
                    R.WriteToXML(x, RawDataIndex)
                Next
            Catch ex As Exception

            End Try
            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' ID arrives as a String, so the caller's numeric Type is converted to text on the way in.
        ''' </summary>
        Shared Sub WriteSoilInputValToXML(ByRef x As Xml.XmlWriter, ByRef inp As MOD_SoilStatPoint.SoilInputVal, ByRef ID As String)
            x.WriteStartElement("InputVal")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Type", inp.Type)
            x.WriteElementString("val", inp.val)
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fills the caller's variable in place through ByRef; any child other than Type and val is
        ''' ignored.
        ''' </summary>
        Shared Sub ReadSoilInputValFromXML(ByRef xl As Xml.XmlNodeList, ByRef inp As MOD_SoilStatPoint.SoilInputVal)
            For Each xItem As Xml.XmlNode In xl
                Select Case xItem.LocalName
                    Case "Type" : inp.Type = xItem.InnerText
                    Case "val" : inp.val = xItem.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Clears both lists first, so reading replaces the collections rather than appending to
        ''' them; scalar fields whose element is absent keep their old values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            Dim g As MOD_SoilStatPoint.SoilInputVal

            InputVal.Clear()
            RawData.Clear()

            For Each xItem As XmlNode In xl
                Select Case xItem.LocalName
                    Case "Name" : name = xItem.InnerText
                    Case "Tag" : Tag = xItem.InnerText
                    Case "TestType" : TestType = xItem.InnerText

                    ' The stored double is converted to a date with Date.FromOADate, reversing the
                    ' ToOADate used when writing.
                    Case "DateStarted" : Dim d As Double = xItem.InnerText : DateStarted = Date.FromOADate(d)
                    Case "DateCompleted" : Dim d As Double = xItem.InnerText : DateCompleted = Date.FromOADate(d)

                    Case "ConductedBy" : ConductedBy = xItem.InnerText
                    Case "BoringTag" : BoringTag = xItem.InnerText
                    Case "BoringIndex" : BoringIndex = xItem.InnerText
                    Case "SoilTag" : SoilTag = xItem.InnerText
                    Case "SoilIndex" : SoilIndex = xItem.InnerText

                    ' One variable g is reused for every "InputVal" element and is added to the
                    ' list right after each read.
                    Case "InputVal" : ReadSoilInputValFromXML(xItem.ChildNodes, g) : InputVal.Add(g)
                    Case "GeoRef" : Position.ReadFromXML(xItem.ChildNodes)


                    Case "DatabaseID" : DatabaseID = xItem.InnerText
                    Case "ProjectID" : ProjectID = xItem.InnerText

                    ' Raw objects are rebuilt by element name, so the element names the raw types
                    ' write must match these four cases.
                    Case "SieveTestRawData"
                        Dim rr As New MOD_SieveTests.SieveTestRawData : rr.ReadXML(xItem.ChildNodes) : RawData.Add(rr)
                    Case "ConsolidationRawData"
                        Dim rr As New MOD_ConsolidationTests.ConsolidationRawData : rr.ReadXML(xItem.ChildNodes) : RawData.Add(rr)
                    Case "TriaxialTestData"
                        Dim rr As New MOD_Triaxial.TriaxialTest : rr.ReadFromXML(xItem.ChildNodes) : RawData.Add(rr)
                    Case "DirectShearTest"
                        Dim rr As New MOD_DirectShear.DirectShearTest : rr.ReadFromXML(xItem.ChildNodes) : RawData.Add(rr)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Copies the record references into a list of Object.
        ''' </summary>
        Public Shared Function GenerateObjectList(ByRef T As List(Of GeotechTest)) As List(Of Object)
            Dim g As New List(Of Object)
            g.AddRange(T)
            Return g
        End Function
        ''' <summary>
        ''' Checks only the first entry of the requested type in each record. Because the maximum
        ''' starts at 0, all-negative or missing values give 0; values 3, -1 and 5 give 5.
        ''' </summary>
        Public Shared Function ReturnMaxValInput(ByRef T1 As List(Of GeotechTest), ByRef InputType As Integer) As Double
            Dim MaxVal As Double = 0
            For Each T In T1
                For Each ip In T.InputVal
                    If ip.Type = InputType Then
                        MaxVal = Math.Max(MaxVal, ip.val)
                        Exit For
                    End If
                Next
            Next
            Return MaxVal
        End Function
        ''' <summary>
        ''' Returns the first matching value, or -1 when no entry has the type, which matches the
        ''' placeholder that ResetSetBasedOnType stores.
        ''' </summary>
        Public Function GetValByType(ByRef InputType As Integer) As Double
            For Each T In InputVal
                If T.Type = InputType Then Return T.val
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Gives the caller's own fallback instead of -1, so a missing entry can be told apart from
        ''' a stored -1.
        ''' </summary>
        Public Function GetValByType(ByRef InputType As Integer, nullVal As Object) As Object
            For Each T In InputVal
                If T.Type = InputType Then Return T.val
            Next
            Return nullVal
        End Function


        ''' <summary>
        ''' Updates every entry with the type, not only the first; when no entry has the type,
        ''' nothing is added.
        ''' </summary>
        Public Sub SetValByType(ByRef InputType As Integer, ByVal Val As Double)
            For I As Integer = 0 To InputVal.Count - 1
                If InputVal(I).Type = InputType Then
                    ' Reads the element into a local, changes it and stores it back, so the change
                    ' reaches the list even when the element is a value type.
                    Dim T As MOD_SoilStatPoint.SoilInputVal = InputVal(I)
                    T.val = Val
                    InputVal(I) = T
                End If
            Next
        End Sub

        ''' <summary>
        ''' Leaves the input list untouched and returns clones, with database ids, ordered by
        ''' ascending Depth.
        ''' </summary>
        Public Shared Function SortOnDepth(ByRef TL As List(Of GeotechTest)) As List(Of GeotechTest)
            Dim TL1 As New List(Of GeotechTest)
            For Each item In TL
                TL1.Add(item.Clone(True))
            Next
            If TL.Count > 0 Then
                ' Exchange sort that swaps only when the earlier depth is strictly greater; for
                ' example, depths 3, 1, 2 become 1, 2, 3.
                For I = 0 To TL1.Count - 2
                    For J = I + 1 To TL1.Count - 1
                        If TL1(I).Position.Depth > TL1(J).Position.Depth Then
                            Dim temp As New GeotechTest
                            temp = TL1(I).Clone(True)
                            TL1(I) = TL1(J).Clone(True)
                            TL1(J) = temp
                        End If
                    Next
                Next
            End If
            Return TL1
        End Function
        ''' <summary>
        ''' Works on clones; it first drops records lacking a non-negative value of the type, then
        ''' merges equal depths that sit next to each other.
        ''' </summary>
        Public Shared Function RemoveHigherDuplicatesOnSameDepth(ByRef TL As List(Of GeotechTest), ByRef MyItemType As Integer) As List(Of GeotechTest)
            Dim TL1 As New List(Of GeotechTest)
            For Each item In TL
                TL1.Add(item.Clone(True))
            Next
            For I As Integer = TL1.Count - 1 To 0 Step -1
                If TL1(I).GetValByType(MyItemType) < 0 Then TL1.RemoveAt(I)
            Next
StartOver:
            ' A list of zero or one record has no neighbouring pair to compare, so it passes
            ' through unchanged.
            If TL1.Count = 1 Then Return TL1

            ' Only adjacent records are compared, so equal depths are all merged only when the
            ' input is already ordered by depth.
            For I As Integer = 0 To TL1.Count - 2
                If TL1(I + 1).Position.Depth = TL1(I).Position.Depth Then
                    ' Keeps the higher value; a tie keeps the earlier record. For example, two
                    ' records at depth 2 with values 4 and 3 leave the one with 4.
                    If TL1(I + 1).GetValByType(MyItemType) <= TL1(I).GetValByType(MyItemType) Then
                        TL1.RemoveAt(I + 1)
                    Else
                        TL1.RemoveAt(I)
                    End If
                    ' Restarts the scan from the top after each removal, since indices past the
                    ' removed position have shifted.
                    GoTo StartOver
                End If
            Next

            Return TL1
        End Function

        ''' <summary>
        ''' Compares every pair, not only neighbours, so the arrays need not be sorted. The arrays
        ''' are replaced in place through ByRef.
        ''' </summary>
        Public Shared Sub RemoveHigherDuplicatesOnSameDepth(ByRef xDepth() As Double, ByRef yVAL() As Double)
            'removes repeated depths, keeping the lower value at each depth
            Dim d1, v1 As New List(Of Double)

            If xDepth Is Nothing Then Exit Sub

            ' A one-element array has upper bound 0; an empty array has upper bound -1 and passes
            ' through the loops unchanged.
            If xDepth.GetUpperBound(0) = 0 Then Exit Sub 'if there is only one point in the array
            d1.AddRange(xDepth)
            v1.AddRange(yVAL)

StartOver:

            For I As Integer = 0 To d1.Count - 2
                For J As Integer = I + 1 To d1.Count - 1
                    If d1(I) = d1(J) Then
                        ' On a tie the later point goes. For example, depths 1, 2, 1 with values
                        ' 5, 6, 3 drop index 0, leaving depths 2, 1 and values 6, 3.
                        If v1(J) >= v1(I) Then v1.RemoveAt(J) : d1.RemoveAt(J) Else v1.RemoveAt(I) : d1.RemoveAt(I)
                        GoTo StartOver
                    End If
                Next
            Next
            ' Resizes both arrays to the surviving count before copying back, so the caller sees
            ' shorter arrays.
            Dim ub As Integer = d1.Count - 1
            ReDim xDepth(ub)
            ReDim yVAL(ub)
            For I As Integer = 0 To ub
                xDepth(I) = d1(I)
                yVAL(I) = v1(I)
            Next

        End Sub

        ''' <summary>
        ''' Builds parallel depth and value arrays from depth-sorted copies of the records.
        ''' </summary>
        Public Shared Sub GenerateArrayDepthVal(ByRef TL As List(Of GeotechTest), ByRef MyValType As Integer, ByRef xDepth() As Double, ByRef yVAL() As Double)
            Dim TestList As New List(Of GeotechTest)
            TestList = SortOnDepth(TL)
            Dim ub As Integer = TestList.Count - 1
            ' With no records the caller's arrays are left as they were.
            If ub >= 0 Then
                ReDim xDepth(ub)
                ReDim yVAL(ub)
                For I = 0 To ub
                    xDepth(I) = TestList(I).Position.Depth
                    ' A record without the type contributes -1 at its depth.
                    yVAL(I) = TestList(I).GetValByType(MyValType)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Expects TL ordered by ascending depth, because the first and last records are taken as
        ''' the depth range.
        ''' </summary>
        Public Shared Function ReturnValAtDepth(ByRef TL As List(Of GeotechTest), ByRef MyValType As Integer, ByRef d As Double) As Double
            If TL.Count = 0 Then Return -1
            Dim DepthLB As Double = TL(0).Position.Depth
            Dim iub As Integer = TL.Count - 1
            Dim DepthUB As Double = TL(iub).Position.Depth
            ' A depth outside the covered range, or an empty list, gives -1 rather than an
            ' extrapolated value.
            If d < DepthLB Or d > DepthUB Then Return -1

            ' Finds the first pair of neighbours that brackets d and passes their depths and
            ' values to Find_VALinBetweenX. For depths 2 and 4 with d = 3, the pair at i = 0 is
            ' used; a d exactly on a shared depth takes the earlier pair.
            For i = 0 To iub - 1
                If d >= TL(i).Position.Depth And d <= TL(i + 1).Position.Depth Then Return Find_VALinBetweenX(d, TL(i).Position.Depth, TL(i).GetValByType(MyValType), TL(i + 1).Position.Depth, TL(i + 1).GetValByType(MyValType))
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Scales every stored value by the factor that SoilStatPoint returns for its type code,
        ''' rewriting each list element as SetValByType does.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion, ByRef DoRound As Boolean)
            For I As Integer = 0 To InputVal.Count - 1
                Dim a As MOD_SoilStatPoint.SoilInputVal = InputVal(I)
                Dim Convval As Double = SoilStatPoint.ReturnConversionFactor(a.Type, u)
                a.val *= Convval
                InputVal(I) = a
            Next

        End Sub


        ''' <summary>
        ''' Codes 12 and 13 have no case, so the function returns Nothing for them and for any other
        ''' unlisted code.
        ''' </summary>
        Public Shared Function ReturnDescription(ByRef MyTYPE As Integer) As String
            Select Case MyTYPE
                Case 0 : Return "Liquid Limit test"
                Case 1 : Return "Plastic Limit test"
                Case 2 : Return "Sieve analysis"
                Case 3 : Return "Field vane test"
                Case 4 : Return "Pocket penetrometer test"
                Case 5 : Return "Pressure meter test"
                Case 6 : Return "Atterberg Limits test"
                Case 7 : Return "Consolidation test"
                Case 8 : Return "Standard penetration test"
                Case 9 : Return "Cone penetrometer test"
                Case 10 : Return "Unconfined Undrained compression test"
                Case 11 : Return "Triaxial unconsolidated undrained test"

            End Select
        End Function
        ''' <summary>
        ''' Short labels for the same codes 0 to 11; other codes give Nothing.
        ''' </summary>
        Public Shared Function ReturnQuickDesignation(ByRef MyTYPE As Integer) As String
            Select Case MyTYPE
                Case 0 : Return "LL"
                Case 1 : Return "PL"
                Case 2 : Return "Sieve"
                Case 3 : Return "FV"
                Case 4 : Return "PP"
                Case 5 : Return "PM"
                Case 6 : Return "AT"
                Case 7 : Return "CS"
                Case 8 : Return "SPT"
                Case 9 : Return "CPT"
                Case 10 : Return "UU"
                Case 11 : Return "TXUU"
            End Select
        End Function
        ''' <summary>
        ''' 3 and 4 are the field vane and pocket penetrometer codes.
        ''' </summary>
        Public Shared Function ReturnListOfStrengthTestTypes() As List(Of Integer)
            Return New List(Of Integer) From {3, 4, Type_UU, Type_TXUU, Type_DirectShear}
        End Function
        ''' <summary>
        ''' Only codes 2, 7, 11 and 12 create a raw object; any other code leaves RawData unchanged.
        ''' </summary>
        Public Sub AddRawTestBasedOnTestType(ByVal MyTestType As Integer)
            Select Case MyTestType
                Case 2 : Dim g As New MOD_SieveTests.SieveTestRawData : RawData.Add(g)
                Case 7 : Dim g As New MOD_ConsolidationTests.ConsolidationRawData : RawData.Add(g)
                Case 11 : Dim g As New MOD_Triaxial.TriaxialTest : RawData.Add(g)
                Case 12 : Dim g As New MOD_DirectShear.DirectShearTest : RawData.Add(g)

            End Select
        End Sub
        ''' <summary>
        ''' Each case converts every RawData element to the matching raw type and sets exists on the
        ''' first one, so for codes 2, 7, 11 and 12 a new entry is added only when RawData is empty.
        ''' </summary>
        Public Sub AddRawTestBasedOnTestTypeIfDoesNotExist(ByRef MyTestType As Integer)
            Dim exists As Boolean
            Select Case MyTestType
                Case 2
                    For Each T In RawData
                        Dim m As MOD_SieveTests.SieveTestRawData = T
                        exists = True
                    Next
                Case 7
                    For Each T In RawData
                        Dim m As MOD_ConsolidationTests.ConsolidationRawData = T
                        exists = True
                    Next
                Case 11
                    For Each T In RawData
                        Dim m As MOD_Triaxial.TriaxialTest = T
                        exists = True
                    Next
                Case 12
                    For Each T In RawData
                        Dim m As MOD_DirectShear.DirectShearTest = T
                        exists = True
                    Next
            End Select
            If exists = False Then AddRawTestBasedOnTestType(MyTestType)
        End Sub
        ''' <summary>
        ''' Code 12 has no case, so direct shear records give an empty list; each handled case
        ''' converts every RawData element to its type.
        ''' </summary>
        Public Function ReturnMatchingRawDataTestList(ByRef MyTestType As Object) As List(Of Object)
            Dim ReturnList As New List(Of Object)
            Select Case (MyTestType)
                Case 2
                    For Each T In RawData
                        Dim m As MOD_SieveTests.SieveTestRawData = T
                        ReturnList.Add(m)
                    Next
                Case 7
                    For Each T In RawData
                        Dim m As MOD_ConsolidationTests.ConsolidationRawData = T
                        ReturnList.Add(m)
                    Next
                Case GeotechTest.Type_TXUU
                    For Each T In RawData
                        Dim m As MOD_Triaxial.TriaxialTest = T
                        ReturnList.Add(m)
                    Next
            End Select
            Return ReturnList
        End Function
    End Class

End Module
