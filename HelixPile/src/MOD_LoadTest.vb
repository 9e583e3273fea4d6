''' <summary>
''' Keeps a pile load-test record, made of descriptive fields, test and load type codes, a pile
''' reference and a load-displacement curve held in PY as the parallel arrays P and y. It also keeps
''' the routines that read, edit, convert and analyse that curve. Curves come in through ReadFromXML
''' or ImportFromTabFile and go out through WriteToXML, GenerateTable, the chart curve and the
''' JSON-style dictionary. Nearly every routine takes its point count from P's upper bound and then
''' indexes y the same way, so P and y must keep the same length, and Nothing in P means the test
''' has no points. The envelope routines pick a compression or a tension variant from the sign of
''' the last displacement.
''' </summary>
Module MOD_LoadTest

    ''' <summary>
    ''' Arrays of these records are reshaped by RemoveAt, which shifts contents with CopyTo, and are
    ''' searched by pile through the Shared PileID lookups.
    ''' </summary>
    Public Class LoadTest
        Public Name As String
        Public MyDate As DateTime
        Public MyOperator As String
        Public MyCompany As String
        Public IsTensionTest As Boolean
        ''' <summary>
        ''' P(i) is the load that goes with displacement y(i); insert, delete and dedupe always
        ''' change both arrays together to keep the pairs aligned.
        ''' </summary>
        Public PY As HelixPile.MOD_HelicalPileResults.PYresponse
        Public IsLateralLoadTest As Boolean  ' Lateral load test flag

        ' Test type, load type and pile reference
        Public LoadTestType As Integer = LoadTestType_STD
        Public LoadType As Integer = LoadType_B
        Public PileID As String = ""

        ' Numeric values, codes and descriptions of the test types
        Public Const LoadTestType_STD As Integer = 0
        Public Const LoadTestType_OST As Integer = 1
        Public Const LoadTestType_STA As Integer = 2
        Public Const LoadTestType_CAP As Integer = 3

        Public Const LoadTestCode_STD As String = "STD"
        Public Const LoadTestCode_OST As String = "OST"
        Public Const LoadTestCode_STA As String = "STA"
        Public Const LoadTestCode_CAP As String = "CAP"

        Public Const LoadTestDesc_STD As String = "Static"
        Public Const LoadTestDesc_OST As String = "Osterberg"
        Public Const LoadTestDesc_STA As String = "Statnamic"
        Public Const LoadTestDesc_CAP As String = "CapWap"

        ''' <summary>
        ''' B is the default LoadType; GetLoadTypeFromDisplacementSum only ever returns C or T,
        ''' never B.
        ''' </summary>
        Public Const LoadType_B As Integer = 0
        Public Const LoadType_C As Integer = 1
        Public Const LoadType_T As Integer = 2

        Public Const LoadTypeCode_B As String = "B"
        Public Const LoadTypeCode_C As String = "C"
        Public Const LoadTypeCode_T As String = "T"

        Public Const LoadTypeDesc_B As String = "Compression-Tension"
        Public Const LoadTypeDesc_C As String = "Compression"
        Public Const LoadTypeDesc_T As String = "Tension"

        ''' <summary>
        ''' A new record has no curve points, today's date and single-space operator and company
        ''' strings.
        ''' </summary>
        Sub New()
            Name = "Load test"
            MyDate = Today
            MyOperator = " "
            MyCompany = " "
            IsTensionTest = False
            IsLateralLoadTest = False  ' Initialize to False
            PY.P = Nothing
            PY.y = Nothing
        End Sub

        ''' <summary>
        ''' Copies element by element into freshly sized arrays, so the target never shares the
        ''' source's P and y storage and later edits to either record stay separate.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As LoadTest)
            ' With Resume Next a failing assignment is skipped and copying goes on, so a partial
            ' copy can result instead of an exception.
            On Error Resume Next
            ' The parameter is ByRef, so a Nothing target is swapped for a new record that the
            ' caller then receives.
            If S2 Is Nothing Then S2 = New LoadTest
            S2.Name = Name
            S2.MyDate = MyDate
            S2.MyOperator = MyOperator
            S2.MyCompany = MyCompany
            S2.IsTensionTest = IsTensionTest
            S2.IsLateralLoadTest = IsLateralLoadTest
            S2.LoadTestType = LoadTestType
            S2.LoadType = LoadType
            S2.PileID = PileID
            ' The target's old points are dropped first, so copying a record with no points leaves
            ' the target with none as well.
            S2.PY.P = Nothing
            S2.PY.y = Nothing
            Dim Ns As Integer = -1
            If PY.P IsNot Nothing Then
                ' y is sized from P's bound and assumed to be at least as long as P.
                Ns = PY.P.GetUpperBound(0)
                ReDim S2.PY.P(Ns), S2.PY.y(Ns)
                For i As Integer = 0 To Ns
                    S2.PY.y(i) = PY.y(i)
                    S2.PY.P(i) = PY.P(i)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Emits one LoadTestRecord element; ReadFromXML walks the same child names, so any renamed
        ''' tag must change in both places.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("LoadTestRecord")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' Only the date part is kept, as an OLE Automation number, so any time of day is lost
            ' on the round trip through FromOADate.
            w.WriteElementString("MyDate", MyDate.Date.ToOADate.ToString)
            w.WriteElementString("MyOperator", MyOperator)
            w.WriteElementString("MyCompany", MyCompany)
            w.WriteElementString("IsTensionTest", IsTensionTest.ToString)
            ' This tag spelling is the exact name ReadFromXML matches; if the two differ, the
            ' lateral flag silently reverts to False on reload.
            w.WriteElementString("IsLateralLoatTest", IsLateralLoadTest.ToString)
            w.WriteElementString("LoadTestType", LoadTestType.ToString)
            Dim Nps As Integer
            If PY.P IsNot Nothing Then
                Nps = PY.P.GetUpperBound(0)
            Else
                Nps = -1
            End If
            ' Stores the upper bound, not the count: three points write "2" and an empty curve
            ' writes "-1", which ReadFromXML uses directly as the ReDim bound.
            w.WriteElementString("Points", Nps)
            If Nps >= 0 Then
                w.WriteStartElement("PointData")
                w.WriteAttributeString("ID", Nps)
                Dim i As Integer
                For i = 0 To Nps
                    w.WriteStartElement("PY_Point")
                    ' The ID attribute is each point's index, which the reader uses as the array
                    ' slot, so the order of elements in the file does not matter.
                    w.WriteAttributeString("ID", i)
                    w.WriteElementString("P", PY.P(i))
                    w.WriteElementString("Y", PY.y(i))
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End If
            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Fills fields from the children of a LoadTestRecord node, ignoring unknown tags; fields
        ''' with no tag keep their current values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)
            Dim XNdCH As Xml.XmlNode
            Dim nPTS As Integer
            Dim ip As Integer
            For Each XNdCH In XL.ChildNodes
                Select Case XNdCH.LocalName
                    Case "Name"
                        Name = XNdCH.InnerText
                    Case "MyDate"
                        ' The text becomes a Double, Boolean or Integer by VB's implicit
                        ' conversion, so text that does not parse raises an exception out of this
                        ' method.
                        Dim DblMyD As Double = XNdCH.InnerText
                        MyDate = Date.FromOADate(DblMyD)
                    Case "MyOperator"
                        MyOperator = XNdCH.InnerText
                    Case "MyCompany"
                        MyCompany = XNdCH.InnerText
                    Case "IsTensionTest"
                        IsTensionTest = XNdCH.InnerText
                    Case "IsLateralLoatTest"
                        IsLateralLoadTest = XNdCH.InnerText
                    Case "LoadTestType"
                        LoadTestType = XNdCH.InnerText
                    Case "Points"
                        ' Points must come before PointData, because this step sizes the arrays
                        ' the points are stored into; WriteToXML writes them in that order.
                        nPTS = XNdCH.InnerText
                        If nPTS >= 0 Then
                            ReDim PY.P(nPTS), PY.y(nPTS)
                        Else
                            PY.P = Nothing
                            PY.y = Nothing
                        End If
                    Case "PointData"
                        Dim XNPT As Xml.XmlNode
                        For Each XNPT In XNdCH
                            ' Every child of PointData must carry an ID attribute, read as the
                            ' target index, and an index above the Points bound fails on
                            ' assignment.
                            ip = XNPT.Attributes("ID").InnerText
                            Select Case XNPT.LocalName
                                Case "PY_Point"
                                    Dim XNode As Xml.XmlNode
                                    For Each XNode In XNPT.ChildNodes
                                        Select Case XNode.LocalName
                                            Case "P"
                                                PY.P(ip) = XNode.InnerText
                                            Case "Y"
                                                PY.y(ip) = XNode.InnerText
                                        End Select
                                    Next
                            End Select
                        Next
                End Select
            Next
        End Sub

        ' Sub to insert a point at a given index
        Sub InsertPoint(ByRef iIns As Integer, ByRef VALinsP As Double, ByRef VALinsY As Double)
            ' With no points, GetUpperBound throws and the empty Catch swallows it, so nothing is
            ' inserted into an empty curve.
            Try
                Dim j, nums As Integer
                nums = PY.P.GetUpperBound(0)
                ' A negative index does nothing; an index equal to the old count appends at the
                ' end.
                If iIns >= 0 Then
                    nums = nums + 1
                    ReDim Preserve PY.P(0 To nums), PY.y(0 To nums)
                    ' Walking backwards moves each pair up by one slot without overwriting; for
                    ' P={10,20,30} and iIns=1 this gives {10,20,20,30}, and then slot 1 takes the
                    ' new value.
                    For j = nums To iIns + 1 Step -1
                        PY.P(j) = PY.P(j - 1)
                        PY.y(j) = PY.y(j - 1)
                    Next
                    PY.P(iIns) = VALinsP
                    PY.y(iIns) = VALinsY
                End If
            Catch e As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Replaces SPR with a new record whose curve comes from a tab-separated text file,
        ''' treating the first line as a header and reading load then displacement from each later
        ''' line.
        ''' </summary>
        Public Sub ImportFromTabFile(ByRef nFile As Integer, ByRef FName As String, ByRef SPR As LoadTest)
            ' The file number is closed first in case it is still open from an earlier use, so
            ' FileOpen does not fail on a busy handle.
            FileClose(nFile)
            On Error GoTo NoDEP
            Dim i As Integer
            FileOpen(nFile, FName, OpenMode.Input)
            Dim Items() As String
            Dim Strline As String
            i = -1
            SPR = New LoadTest
            Dim Ndot As Integer = FName.LastIndexOfAny({"\"c, "/"c})
            With SPR
                ' The test is named after the file, so "C:\tests\P1.txt" (or "/tests/P1.txt") gives
                ' "P1.txt". With no folder separator, Ndot is -1 and the whole string is used.
                .Name = FName.Substring(Ndot + 1, FName.Length - Ndot - 1)
            End With
            Do While Not EOF(nFile)
                Strline = LineInput(nFile)
                ' A line with no tab has no Items(1); the error jumps to NoDEP, which keeps the
                ' points already read and closes the file.
                Items = Strline.Split(Chr(9))
                If i <> -1 Then
                    ReDim Preserve SPR.PY.P(0 To i), SPR.PY.y(0 To i)
                    SPR.PY.P(i) = Items(0)
                    SPR.PY.y(i) = Items(1)
                End If
                i = i + 1
            Loop
' Both normal end of file and any error arrive here, so the file is always closed before leaving.
NoDEP:
            FileClose(nFile)
        End Sub

        ''' <summary>
        ''' An index outside 0..Length-1 is ignored; the later pairs move down one slot and both
        ''' arrays then shrink by one.
        ''' </summary>
        Public Sub DeletePoint(i As Integer)
            Dim j As Integer
            If PY.P Is Nothing Then Exit Sub
            If i >= 0 AndAlso i <= PY.P.Length - 1 Then
                Dim Ntot As Integer = PY.P.Length
                For j = i To Ntot - 2
                    PY.P(j) = PY.P(j + 1)
                    PY.y(j) = PY.y(j + 1)
                Next
                ' When the only point is deleted, Ntot-2 is -1 and both arrays become empty but
                ' not Nothing, so callers that test only for Nothing still see a curve.
                ReDim Preserve PY.P(0 To Ntot - 2), PY.y(0 To Ntot - 2)
            End If
        End Sub

        ''' <summary>
        ''' Only neighbouring points equal in both load and displacement collapse: P={0,10,10,20}
        ''' with y={0,1,1,2} becomes three points, while a repeat further on is kept.
        ''' </summary>
        Public Sub RemoveDuplicateConsecutivePoints()
            If PY.P Is Nothing OrElse PY.P.Length < 2 Then Exit Sub

            Dim cleanPoints As New List(Of Double)
            Dim cleanSettlements As New List(Of Double)

            ' Add the first point
            cleanPoints.Add(PY.P(0))
            cleanSettlements.Add(PY.y(0))

            ' Check for duplicates
            For i As Integer = 1 To PY.P.Length - 1
                ' Skip if this point is the same as the previous one (both load and settlement)
                If PY.P(i) <> PY.P(i - 1) OrElse PY.y(i) <> PY.y(i - 1) Then
                    cleanPoints.Add(PY.P(i))
                    cleanSettlements.Add(PY.y(i))
                Else
                    ' Log the duplicate point removal
                    Console.WriteLine($"Removed duplicate consecutive point at index {i}: P={PY.P(i)}, y={PY.y(i)}")
                End If
            Next

            ' Only update if we removed at least one point
            If cleanPoints.Count < PY.P.Length Then
                ' The arrays are replaced only when something was removed, so an unchanged curve
                ' keeps its original array objects.
                Console.WriteLine($"Removed {PY.P.Length - cleanPoints.Count} duplicate consecutive point(s)")
                PY.P = cleanPoints.ToArray()
                PY.y = cleanSettlements.ToArray()
            End If
        End Sub

        ''' <summary>
        ''' Scales loads by U.F and displacements by U.Dx, then, if asked, rounds them to U.rF and
        ''' U.rDx decimals; applying it twice scales twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean)
            If PY.P Is Nothing Then Exit Sub
            Dim i As Integer
            For i = 0 To PY.P.GetUpperBound(0)
                PY.P(i) *= U.F
                PY.y(i) *= U.Dx
            Next
            If DoRound Then
                For i = 0 To PY.P.GetUpperBound(0)
                    PY.P(i) = Math.Round(PY.P(i), U.rF)
                    PY.y(i) = Math.Round(PY.y(i), U.rDx)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills a 3-column grid with a header row at column index 0 and one row per point; two
        ''' points give S(0 To 2, 0 To 2).
        ''' </summary>
        Public Sub GenerateTable(ByRef S As String(,))
            Dim Nrec As Integer
            Dim Ndec As Integer
            Nrec = -1
            If PY.P IsNot Nothing Then Nrec = PY.P.GetUpperBound(0)
            ' Only the last dimension of S can be resized by ReDim Preserve, so an S passed in
            ' with a first dimension other than 0 To 2 makes this line fail.
            ReDim Preserve S(0 To 2, 0 To Nrec + 1)
            S(0, 0) = "Step"
            S(1, 0) = "Load P (" & MOD_3D_Project.GeneralInfo.UnitF & ")"
            S(2, 0) = "Settlement y (" & MOD_3D_Project.GeneralInfo.UnitD & ")"
            If Nrec < 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To Nrec
                Ndec = i + 1
                S(0, Ndec) = i
                S(1, Ndec) = Math.Round(PY.P(i), Project3D.GeneralInfo.RoundF)
                ' Displacements are shown with one more decimal than the project's RoundDX
                ' setting, and loads use RoundF.
                S(2, Ndec) = Math.Round(PY.y(i), Project3D.GeneralInfo.RoundDX + 1)
            Next
        End Sub
        ''' <summary>
        ''' Removes entry iDEL by copying each later record's contents into the one before it, then
        ''' drops the last slot; the record objects keep their identity and only their data moves.
        ''' </summary>
        Public Sub RemoveAt(ByRef iDEL As Integer, ByRef T() As LoadTest)
            If T Is Nothing Then Exit Sub
            Dim iTop As Integer = T.GetUpperBound(0)
            ' A one-element array becomes Nothing instead of an empty array, so callers must test
            ' T for Nothing before using it.
            If iTop = 0 Then T = Nothing : Exit Sub
            Dim i As Integer
            For i = iDEL To iTop - 1
                ' CopyTo gives deep copies of the arrays, so after the shift no two remaining
                ' records share P or y storage.
                T(i + 1).CopyTo(T(i))
            Next
            ReDim Preserve T(0 To iTop - 1)
        End Sub

        ''' <summary>
        ''' Builds a black circle-marker chart curve labelled with the test name, passing
        ''' displacements before loads, and adds it to the picker; any error is swallowed and no
        ''' curve is added.
        ''' </summary>
        Public Sub UpdateCorrelationControlPYlateral(ByRef CVP_PY As correlationControl.CorrelationValuePicker, ByRef MyN As Integer)

            Try
                If PY.P Is Nothing Then Exit Sub
                Dim n As Integer = PY.P.GetUpperBound(0)
                ' The values are copied into new arrays, so the chart curve never holds references
                ' to this record's PY arrays.
                Dim LoadV(0 To n), VV(0 To n) As Double
                Dim CPYlat As correlationControl.GraphCurve
                For i As Integer = 0 To n
                    LoadV(i) = PY.P(i)
                    VV(i) = PY.y(i)
                Next
                CPYlat = New correlationControl.GraphCurve("Load test: " & Name, Color.Black, VV, LoadV)
                CPYlat.ShowMarker = True
                CPYlat.Symbol = ZedGraph.SymbolType.Circle
                CVP_PY.addCurve(CPYlat, True)
                CVP_PY.showPanel(False)

            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' The four lookups map among integer type, short code and description; an unknown integer
        ''' gives an empty string and an unknown code gives -1.
        ''' </summary>
        Public Function GetLoadTestCode(ByVal testType As Integer) As String
            Select Case testType
                Case LoadTestType_STD
                    Return LoadTestCode_STD
                Case LoadTestType_OST
                    Return LoadTestCode_OST
                Case LoadTestType_STA
                    Return LoadTestCode_STA
                Case LoadTestType_CAP
                    Return LoadTestCode_CAP
                Case Else
                    Return String.Empty
            End Select
        End Function
        Public Function GetLoadTestDescription(ByVal testType As Integer) As String
            Select Case testType
                Case LoadTestType_STD
                    Return LoadTestDesc_STD
                Case LoadTestType_OST
                    Return LoadTestDesc_OST
                Case LoadTestType_STA
                    Return LoadTestDesc_STA
                Case LoadTestType_CAP
                    Return LoadTestDesc_CAP
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' The code is trimmed and upper-cased before matching, so " ost " gives LoadTestType_OST;
        ''' code must not be Nothing.
        ''' </summary>
        Public Function GetLoadTestType(ByVal code As String) As Integer
            Select Case code.Trim().ToUpper()
                Case LoadTestCode_STD
                    Return LoadTestType_STD
                Case LoadTestCode_OST
                    Return LoadTestType_OST
                Case LoadTestCode_STA
                    Return LoadTestType_STA
                Case LoadTestCode_CAP
                    Return LoadTestType_CAP
                Case Else
                    Return -1
            End Select
        End Function
        ''' <summary>
        ''' Chains the two lookups: "sta" gives 2 and then "Statnamic", while an unknown code gives
        ''' -1 and so an empty string.
        ''' </summary>
        Public Function GetLoadTestDescriptionFromCode(ByVal code As String) As String
            Return GetLoadTestDescription(GetLoadTestType(code))
        End Function
        Public Function GetLoadTypeCode(ByVal loadType As Integer) As String
            Select Case loadType
                Case LoadType_B
                    Return LoadTypeCode_B
                Case LoadType_C
                    Return LoadTypeCode_C
                Case LoadType_T
                    Return LoadTypeCode_T
                Case Else
                    Return String.Empty
            End Select
        End Function
        Public Function GetLoadTypeDescription(ByVal loadType As Integer) As String
            Select Case loadType
                Case LoadType_B
                    Return LoadTypeDesc_B
                Case LoadType_C
                    Return LoadTypeDesc_C
                Case LoadType_T
                    Return LoadTypeDesc_T
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Matches after trimming and upper-casing, as GetLoadTestType does, so "c" gives
        ''' LoadType_C.
        ''' </summary>
        Public Function GetLoadTypeFromCode(ByVal code As String) As Integer
            Select Case code.Trim().ToUpper()
                Case LoadTypeCode_B
                    Return LoadType_B
                Case LoadTypeCode_C
                    Return LoadType_C
                Case LoadTypeCode_T
                    Return LoadType_T
                Case Else
                    Return -1
            End Select
        End Function
        Public Function GetLoadTypeDescriptionFromCode(ByVal code As String) As String
            Return GetLoadTypeDescription(GetLoadTypeFromCode(code))
        End Function
        ''' <summary>
        ''' Compares PileID ignoring case and returns the first matching index, or -1 if none match
        ''' or the array is Nothing.
        ''' </summary>
        Public Shared Function ReturnIndexFromPileID(ByRef L() As LoadTest, ByRef MyID As String) As Integer
            If L Is Nothing Then Return -1
            Dim i As Integer
            For i = 0 To L.GetUpperBound(0)
                If L(i).PileID.ToLower = MyID.ToLower Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Gives Nothing for a Nothing array but an empty list when no pile matches, so callers
        ''' must handle both.
        ''' </summary>
        Public Shared Function ReturnListFromPileID(ByRef L() As LoadTest, ByRef MyID As String) As List(Of Integer)
            If L Is Nothing Then Return Nothing
            Dim LST As New List(Of Integer)
            Dim i As Integer
            For i = 0 To L.GetUpperBound(0)
                If L(i).PileID.ToLower = MyID.ToLower Then LST.Add(i)
            Next
            Return LST
        End Function

        ''' <summary>
        ''' A zero or positive displacement sum counts as compression and a negative one as tension;
        ''' with no displacements it defaults to compression.
        ''' </summary>
        Public Function GetLoadTypeFromDisplacementSum() As Integer
            If PY.y Is Nothing Then Return LoadType_C
            Dim Sum As Double = Mod_Math.ArraySum(PY.y)
            If Sum >= 0 Then
                Return LoadType_C
            Else
                Return LoadType_T
            End If
        End Function

        ''' <summary>
        ''' The sign of the last displacement picks the variant; the curve must have at least one
        ''' point, since an empty or Nothing y fails on indexing.
        ''' </summary>
        Public Function ExtractVirginCurve() As MOD_HelicalPileResults.PYresponse
            Dim res As MOD_HelicalPileResults.PYresponse
            Dim iend As Integer = PY.y.GetUpperBound(0)
            If PY.y(iend) >= 0 Then
                res = ExtractVirginCurveShared(Me.PY)
            Else
                res = ExtractVirginCurveTension(Me.PY)
            End If
            Return res
        End Function

        ''' <summary>
        ''' Keeps the first point and then only points whose load exceeds every load kept so far;
        ''' P={0,50,100,60,100,150} keeps the loads 0, 50, 100 and 150 with their own displacements.
        ''' </summary>
        Public Shared Function ExtractVirginCurveShared(ByVal PTL As MOD_HelicalPileResults.PYresponse) As MOD_HelicalPileResults.PYresponse
            ' Returns a new curve with only monotonically increasing points
            Dim res As New MOD_HelicalPileResults.PYresponse
            Dim filteredPoints As New List(Of Double)
            Dim filteredSettlements As New List(Of Double)
            Dim maxSettlement As Double = Double.MinValue
            Dim maxLoad = Double.MinValue
            ' P.Length controls the loop, so y must be at least as long as P.
            For i As Integer = 0 To PTL.P.Length - 1
                Dim currentPoint As Double = PTL.P(i)
                Dim currentSettlement As Double = PTL.y(i)

                If i = 0 Then
                    ' Always add the first point
                    filteredPoints.Add(currentPoint)
                    filteredSettlements.Add(currentSettlement)
                    maxSettlement = currentSettlement
                    maxLoad = currentPoint
                ElseIf currentPoint > maxLoad Then  ' Only add subsequent points if their load is greater than the current maximum
                    filteredPoints.Add(currentPoint)
                    filteredSettlements.Add(currentSettlement)
                    maxLoad = currentPoint
                    maxSettlement = Math.Max(maxSettlement, currentSettlement)
                End If
            Next

            res.P = filteredPoints.ToArray()
            res.y = filteredSettlements.ToArray()
            res.Name = PTL.Name
            res.POS = PTL.POS
            Return res
        End Function


        ''' <summary>
        ''' Filters by rising load exactly as ExtractVirginCurveShared does, without regard to the
        ''' sign of displacement, and copies Name and POS across.
        ''' </summary>
        Public Shared Function ExtractVirginCurveTension(ByVal PTL As MOD_HelicalPileResults.PYresponse) As MOD_HelicalPileResults.PYresponse
            Dim res As MOD_HelicalPileResults.PYresponse
            ' Returns a new curve with only monotonically increasing points
            Dim filteredPoints As New List(Of Double)
            Dim filteredSettlements As New List(Of Double)
            Dim maxLoad As Double = Double.MinValue
            For i As Integer = 0 To PTL.P.Length - 1
                Dim currentPoint As Double = PTL.P(i)
                Dim currentSettlement As Double = PTL.y(i)

                If i = 0 Then
                    ' Always add the first point
                    filteredPoints.Add(currentPoint)
                    filteredSettlements.Add(currentSettlement)
                    maxLoad = currentPoint
                ElseIf currentPoint > maxLoad Then  ' Only add subsequent points if their load is greater than the current maximum
                    filteredPoints.Add(currentPoint)
                    filteredSettlements.Add(currentSettlement)
                    maxLoad = currentPoint
                End If
            Next

            res.P = filteredPoints.ToArray()
            res.y = filteredSettlements.ToArray()
            res.Name = PTL.Name
            res.POS = PTL.POS
            Return res
        End Function

        ''' <summary>
        ''' The sign of the last displacement chooses the compression or tension envelope; Tolerance
        ''' is the load band used to keep creep points whose load barely changes.
        ''' </summary>
        Public Function ExtractEnvelopeWithMaxSettlement(Optional ByVal Tolerance As Double = 5) As MOD_HelicalPileResults.PYresponse
            Dim iend As Integer = PY.y.GetUpperBound(0)
            If PY.y(iend) >= 0 Then
                Return ExtractEnvelopeWithMaxSettlementShared(PY, Tolerance)
            Else
                Return ExtractEnvelopeWithMaxSettlementTension(PY, Tolerance)
            End If
        End Function

        ''' <summary>
        ''' Builds an envelope from the first point plus points with rising load, or with load
        ''' within Tolerance and displacement up by more than 0.5, then appends the largest
        ''' displacement found near the peak load; PT.P must hold at least one point.
        ''' </summary>
        Public Shared Function ExtractEnvelopeWithMaxSettlementShared(ByVal PT As MOD_HelicalPileResults.PYresponse, Optional ByVal Tolerance As Double = 5) As MOD_HelicalPileResults.PYresponse

            ' Returns a new curve with only monotonically increasing points
            Dim filteredPoints As New List(Of Double)
            Dim filteredSettlements As New List(Of Double)

            ' Always add the first point
            filteredPoints.Add(PT.P(0))
            filteredSettlements.Add(PT.y(0))

            ' Iterate from the second point onwards
            For i As Integer = 1 To PT.P.Length - 1
                Dim loadDifference As Double = PT.P(i) - filteredPoints.Last()
                Dim settlementDifference As Double = PT.y(i) - filteredSettlements.Last()

                ' For P={0,100,96}, y={0,2,3} and Tolerance 5, 96 is kept because |96-100|=4 and
                ' 3-2=1>0.5.
                If PT.P(i) > filteredPoints.Last() Then
                    ' Load is increasing, add the point
                    filteredPoints.Add(PT.P(i))
                    filteredSettlements.Add(PT.y(i))
                ElseIf Math.Abs(loadDifference) <= Tolerance AndAlso settlementDifference > 0.5 Then
                    ' Load is similar or slightly lower, but settlement is increasing significantly
                    filteredPoints.Add(PT.P(i))
                    filteredSettlements.Add(PT.y(i))
                End If ' Else, skip the point
            Next

            ' Replace the maximum load with the max settlement in the final tail
            ' Find the maximum load in the virgin curve
            Dim maxLoad As Double = PT.P.Max()

            ' Consider 95% of the maximum load as the threshold for the final tail
            Dim thresholdLoad As Double = maxLoad * 0.95

            ' Initialize variables to find the maximum settlement in the final tail
            Dim maxSettlementIndex As Integer = -1
            ' Among loads of at least 95% of the peak, the first largest displacement wins; for
            ' the example the peak is 100, the threshold is 95, and index 2 (load 96, y=3) is
            ' chosen.
            Dim maxSettlement As Double = Double.MinValue

            ' Iterate through all points to find the maximum settlement with load >= thresholdLoad
            For i As Integer = 0 To PT.y.Length - 1
                If PT.P(i) >= thresholdLoad Then
                    If PT.y(i) > maxSettlement Then
                        maxSettlement = PT.y(i)
                        maxSettlementIndex = i
                    End If
                End If
            Next

            ' If no point was found (e.g., all loads are less than thresholdLoad), consider all points
            If maxSettlementIndex < 0 Then
                ' Find the global maximum settlement
                maxSettlementIndex = 0
                ' This runs only when every load is negative, because then 0.95 times the peak is
                ' above every load; otherwise the peak itself passes the threshold.
                For i As Integer = 1 To PT.y.Length - 1
                    If PT.y(i) > PT.y(maxSettlementIndex) Then
                        maxSettlementIndex = i
                    End If
                Next
                maxSettlement = PT.y(maxSettlementIndex)
            End If

            ' Get the load associated with the maximum settlement
            Dim newX As Double = PT.P(maxSettlementIndex)

            ' Get the current settlement value
            Dim currentY As Double = PT.y(maxSettlementIndex)

            ' Update the filtered settlements for the final point in the tail
            If currentY > filteredSettlements.Last() Then
                ' Add the replacement point to ensure monotonicity
                filteredPoints.Add(newX)
                filteredSettlements.Add(currentY)
            End If

            ' Ensure monotonicity by adjusting loads if necessary
            For i As Integer = 0 To filteredPoints.Count - 2
                ' Earlier kept loads above the chosen load are pulled just below it, stepping by
                ' 0.01 per place from the end; in the example the load 100 at index 1 of 3 becomes
                ' 96-0.01*2=95.98, giving P={0,95.98,96}.
                If filteredPoints(i) > newX Then
                    filteredPoints(i) = newX - 0.01 * (filteredPoints.Count - i)
                End If
            Next

            ' Return the envelope curve
            Dim LD As New MOD_HelicalPileResults.PYresponse
            LD.P = filteredPoints.ToArray()
            LD.y = filteredSettlements.ToArray()
            LD.POS = PT.POS
            LD.Name = PT.Name

            Return LD
        End Function

        ''' <summary>
        ''' The tension mirror of the envelope: creep points are kept when displacement falls by
        ''' more than 0.5, and the most negative displacement over the whole curve is appended if it
        ''' lies below the last kept one.
        ''' </summary>
        Public Shared Function ExtractEnvelopeWithMaxSettlementTension(ByVal PT As MOD_HelicalPileResults.PYresponse, Optional ByVal Tolerance As Double = 5) As MOD_HelicalPileResults.PYresponse

            ' Returns a new curve with only monotonically increasing points
            Dim filteredPoints As New List(Of Double)
            Dim filteredSettlements As New List(Of Double)

            ' Always add the first point
            filteredPoints.Add(PT.P(0))
            filteredSettlements.Add(PT.y(0))

            ' Iterate from the second point onwards
            For i As Integer = 1 To PT.P.Length - 1
                Dim loadDifference As Double = PT.P(i) - filteredPoints.Last()
                Dim settlementDifference As Double = PT.y(i) - filteredSettlements.Last()

                If PT.P(i) > filteredPoints.Last() Then
                    ' Load is increasing, add the point
                    filteredPoints.Add(PT.P(i))
                    filteredSettlements.Add(PT.y(i))
                ElseIf Math.Abs(loadDifference) <= Tolerance AndAlso settlementDifference < -0.5 Then
                    ' Load is similar or slightly lower, but displacement is growing significantly
                    filteredPoints.Add(PT.P(i))
                    filteredSettlements.Add(PT.y(i))
                End If ' Else, skip the point
            Next

            ' Find the index of the maximum settlement
            Dim maxSettlementIndex As Integer = 0
            ' Searches every point with no load threshold, taking the first minimum of y as the
            ' largest tension displacement.
            For i As Integer = 1 To PT.y.Length - 1
                If PT.y(i) < PT.y(maxSettlementIndex) Then
                    maxSettlementIndex = i
                End If
            Next

            ' Get the load and settlement associated with the maximum settlement
            Dim newX As Double = PT.P(maxSettlementIndex)
            Dim newY As Double = PT.y(maxSettlementIndex)

            ' Ensure the final point represents the maximum settlement
            If newY < filteredSettlements.Last() Then
                filteredPoints.Add(newX)
                filteredSettlements.Add(newY)
            End If

            ' Ensure monotonicity by adjusting loads if necessary
            For i As Integer = 0 To filteredPoints.Count - 2
                ' Uses the same load adjustment as the compression envelope, so earlier loads
                ' above the chosen point's load are lowered in 0.01 steps.
                If filteredPoints(i) > newX Then
                    filteredPoints(i) = newX - 0.01 * (filteredPoints.Count - i)
                End If
            Next

            ' Return the envelope curve
            Dim LD As New MOD_HelicalPileResults.PYresponse
            LD.P = filteredPoints.ToArray()
            LD.y = filteredSettlements.ToArray()
            LD.POS = PT.POS
            LD.Name = PT.Name

            Return LD
        End Function

        ''' <summary>
        ''' Returns True when the mean stiffness of the last three increments drops below
        ''' stiffnessDropThreshold times the peak increment stiffness, or when any displacement
        ''' reaches settlementThreshold in the curve's own units; fewer than five points return
        ''' False.
        ''' </summary>
        Public Function HasPileReachedFailure(Optional ByVal stiffnessDropThreshold As Double = 0.2,
                                          Optional ByVal settlementThreshold As Double = 0.05) As Boolean
            ' Variables to store needed values
            Dim loadValues() As Double = Me.PY.P
            Dim displacementValues() As Double = Me.PY.y

            ' Validate input data
            If loadValues Is Nothing OrElse displacementValues Is Nothing OrElse
           loadValues.Length < 5 OrElse displacementValues.Length < 5 Then
                Return False ' Not enough data to make a determination
            End If

            ' Get arrays of load and displacement
            Dim numPoints As Integer = loadValues.Length

            ' Calculate secant stiffness at each point
            ' K = ΔF/Δd between consecutive points
            Dim averageStiffness As Double = 0
            Dim validStiffnessCount As Integer = 0

            ' Despite its name, averageStiffness ends as the largest load/displacement slope among
            ' increments with positive displacement change.
            For i As Integer = 1 To numPoints - 1
                Dim deltaF As Double = loadValues(i) - loadValues(i - 1)
                Dim deltaD As Double = displacementValues(i) - displacementValues(i - 1)

                ' Avoid division by zero or negative displacement
                If deltaD > 0 Then
                    Dim secantStiffness As Double = deltaF / deltaD

                    ' Track maximum stiffness (initial stiffness)
                    If secantStiffness > averageStiffness Then
                        averageStiffness = secantStiffness
                    End If
                End If
            Next

            ' Calculate average stiffness of final 3 increments
            Dim finalStiffness As Double = 0

            ' Covers exactly the last three increments; for P={0,100,200,250,260} and
            ' y={0,1,2,4,9} the slopes are 100, 25 and 2, giving a mean of 42.33 against a peak of
            ' 100, so the ratio is 0.42.
            For i As Integer = numPoints - 3 To numPoints - 1
                Dim deltaF As Double = loadValues(i) - loadValues(i - 1)
                Dim deltaD As Double = displacementValues(i) - displacementValues(i - 1)

                If deltaD > 0 Then
                    finalStiffness += deltaF / deltaD
                    validStiffnessCount += 1
                End If
            Next

            ' Average the final stiffness if we have valid readings
            If validStiffnessCount > 0 Then
                finalStiffness /= validStiffnessCount
            End If

            ' Check failure criteria:
            ' 1. Stiffness has degraded significantly (final < threshold * initial)
            ' 2. OR max displacement reaches the settlement threshold
            If (finalStiffness / averageStiffness < stiffnessDropThreshold) OrElse
           (displacementValues.Max() >= settlementThreshold) Then
                ' In the example the ratio test fails at 0.2, but the largest displacement 9 is at
                ' least 0.05, so the result is True.
                Return True
            End If

            ' Not clearly in failure state yet
            Return False
        End Function

        ''' <summary>
        ''' Passes the negated first displacement to Mod_Math.Array_AddVal; it does nothing when
        ''' there are no displacements or the first is already 0.
        ''' </summary>
        Public Sub MoveToZeroPt()
            If Me.PY.y Is Nothing Then Exit Sub
            Dim v As Double = Me.PY.y(0)
            If v = 0 Then Exit Sub
            Mod_Math.Array_AddVal(Me.PY.y, -v)

        End Sub
        ''' <summary>
        ''' Passes the displacements to Mod_Math.Array_Multiply with -1, as a way to switch the sign
        ''' convention between compression and tension data.
        ''' </summary>
        Public Sub ReverseY()
            If Me.PY.y Is Nothing Then Exit Sub
            Mod_Math.Array_Multiply(Me.PY.y, -1)
        End Sub
        ''' <summary>
        ''' Passes the loads to Mod_Math.Array_Multiply with -1; the guard on y relies on P and y
        ''' being present together.
        ''' </summary>
        Public Sub ReverseP()
            If Me.PY.y Is Nothing Then Exit Sub
            Mod_Math.Array_Multiply(Me.PY.P, -1)
        End Sub


        ' Generates the JSON data of a load test
        Public Function GenerateLoadTestJSON(ByVal loadTest As LoadTest) As Dictionary(Of String, Object)
            ' Create dictionary to store load test data
            Dim testData As New Dictionary(Of String, Object)

            ' Any exception stops filling and is recorded under "error", so the caller receives
            ' whatever keys were added before the failure.
            Try
                ' Add basic information
                testData.Add("name", loadTest.Name.Replace("""", "'").Replace(vbCrLf, "").Replace(vbNewLine, "").Replace(vbCr, "").Replace(vbLf, ""))
                ' Double quotes in the name become single quotes and line breaks are removed, so
                ' the name can go into a JSON string without escaping.
                testData.Add("date", loadTest.MyDate.ToString("yyyy-MM-dd"))
                testData.Add("operator", loadTest.MyOperator)
                testData.Add("company", loadTest.MyCompany)
                ' Add the test type
                testData.Add("test_type", loadTest.LoadTestType)
                testData.Add("test_type_code", GetLoadTestCode(loadTest.LoadTestType))
                testData.Add("test_type_description", GetLoadTestDescription(loadTest.LoadTestType))

                testData.Add("is_tension_test", loadTest.IsTensionTest)
                testData.Add("is_lateral_load_test", loadTest.IsLateralLoadTest)
                ' pile_id is left out when PileID is empty or Nothing, so consumers must treat the
                ' key as optional.
                If Not String.IsNullOrEmpty(loadTest.PileID) Then
                    testData.Add("pile_id", loadTest.PileID)
                End If
                ' Add load-displacement data if available
                If loadTest.PY.P IsNot Nothing AndAlso loadTest.PY.P.Length > 0 Then
                    Dim loadDisplacementData As New List(Of Dictionary(Of String, Double))

                    ' Add all load-displacement points
                    For i As Integer = 0 To loadTest.PY.P.GetUpperBound(0)
                        Dim point As New Dictionary(Of String, Double)
                        point.Add("load", loadTest.PY.P(i))
                        point.Add("displacement", loadTest.PY.y(i))
                        loadDisplacementData.Add(point)
                    Next

                    testData.Add("load_displacement_data", loadDisplacementData)

                    ' Add statistics
                    Dim statistics As New Dictionary(Of String, Double)

                    ' Find max load
                    Dim maxLoad As Double = loadTest.PY.P.Max()

                    ' Find max displacement
                    Dim maxDisplacement As Double = loadTest.PY.y.Max()

                    ' Find min load
                    Dim minLoad As Double = loadTest.PY.P.Min()

                    ' Find min displacement
                    Dim minDisplacement As Double = loadTest.PY.y.Min()

                    statistics.Add("max_load", maxLoad)
                    statistics.Add("max_displacement", maxDisplacement)

                    ' Find displacement at max load
                    Dim maxLoadIndex As Integer = Array.IndexOf(loadTest.PY.P, maxLoad)
                    ' Array.IndexOf returns the first position of the peak, so with repeated peak
                    ' loads the displacement of the earliest one is reported.
                    statistics.Add("displacement_at_max_load", loadTest.PY.y(maxLoadIndex))

                    If Me.IsTensionTest AndAlso minLoad < 0 Then
                        statistics.Add("min_load", minLoad)
                        statistics.Add("min_displacement", minDisplacement)
                    End If

                    ' Calculate initial stiffness if there are at least 3 points
                    If loadTest.PY.P.Length >= 3 Then
                        ' Calculate initial stiffness using first 3 points
                        Dim initialPtCount As Integer = Math.Min(3, loadTest.PY.P.Length)
                        ' Math.Min always yields 3 inside this branch, so the stiffness comes from
                        ' exactly the first three points.
                        Dim sumLoad As New List(Of Double)
                        Dim sumDisp As New List(Of Double)
                        For i As Integer = 0 To initialPtCount - 1
                            sumLoad.Add(loadTest.PY.P(i))
                            sumDisp.Add(loadTest.PY.y(i))
                        Next
                        Dim initialStiffness As Double = CalculateInitialStiffness(sumLoad.ToArray, sumDisp.ToArray)
                        statistics.Add("initial_stiffness", initialStiffness)
                    End If

                    testData.Add("statistics", statistics)
                End If

            Catch ex As Exception
                ' Handle errors
                testData.Add("error", "Error generating load test JSON: " & ex.Message)
            End Try

            ' Statistics and point lists appear only when there is at least one load; otherwise
            ' just the descriptive fields are returned.
            Return testData
        End Function

        ' Helper method to calculate initial stiffness (simplified least squares)
        Public Function CalculateInitialStiffness(ByVal loads() As Double, ByVal displacements() As Double) As Double
            ' This is a simplified linear regression to estimate initial stiffness
            ' K = ΔF/Δd

            Dim n As Integer = loads.Length
            ' Computes the least-squares slope of load against displacement; for d={0,1,2} and
            ' F={0,10,20}, n=3, sumX=3, sumY=30, sumXY=50 and sumXX=5, giving (150-90)/(15-9)=10.
            Dim sumX As Double = 0
            Dim sumY As Double = 0
            Dim sumXY As Double = 0
            Dim sumXX As Double = 0

            For i As Integer = 0 To n - 1
                sumX += displacements(i)
                sumY += loads(i)
                sumXY += displacements(i) * loads(i)
                sumXX += displacements(i) * displacements(i)
            Next

            ' Linear regression formula
            Dim denominator As Double = (n * sumXX - sumX * sumX)
            ' When all displacements are equal, the denominator is zero and no slope exists, so 0
            ' is returned instead of dividing.
            If Math.Abs(denominator) < 0.0000001 Then
                Return 0
            End If

            Dim k As Double = (n * sumXY - sumX * sumY) / denominator

            Return k
        End Function

        ''' <summary>
        ''' Returns the absolute value of Mod_Math.Array_FindMax over the displacements, falling
        ''' back to yDefault when there are none or that value is exactly 0.
        ''' </summary>
        Public Function ReturnMaxY(ByRef yDefault As Double) As Double
            ' Restituisce il valore massimo di spostamento o un valore predefinito se non disponibile
            If Me.PY.y Is Nothing Then Return yDefault
            If Me.PY.y.GetUpperBound(0) < 0 Then Return yDefault

            Dim maxY As Double = Mod_Math.Array_FindMax(Me.PY.y)
            If maxY = 0 Then Return yDefault

            Return Math.Abs(maxY)
        End Function
    End Class


End Module
