''' <summary>
''' Holds the project's soil-estimation sets and the statistics built from estimated soil
''' parameters. SoilEstimationSet is what gets saved and loaded as XML; it keeps the selected
''' borings, equation codes and soil types, and it can find which borings carry SPT data.
''' SoilEstimateResultsGroup holds the estimated points for one parameter type. It filters them with
''' ReturnSubSet, then hands them to StatisticalDistributionSet with a bin width chosen per type and
''' unit system. StatisticalDistributionSet computes min, max, average, standard deviation, a
''' confidence value and histogram bins made of StatisticalGroup objects, and can write the
''' confidence value back into a Soil.
''' </summary>
Module MOD_SoilStatisticalSettings
#Region "Declarations"
    ''' <summary>
    ''' The shared, module-wide list of sets; writeToXMLString and readXMLString operate on
    ''' whichever list is passed in, so callers decide whether this list is the one saved or
    ''' reloaded.
    ''' </summary>
    Public SoilEstimationSets As New List(Of SoilEstimationSet)
#End Region

#Region "Classes"
    ''' <summary>
    ''' Only Name, RANGE_PERCENT and the three index lists are written to or read from XML; RES and
    ''' DistributionSets exist in memory only and are rebuilt or lost across a save/load.
    ''' </summary>
    Public Class SoilEstimationSet
        Public Name As String
        ''' <summary>
        ''' When empty, ReturnListOfApplicableBoringsForSPT treats it as "every boring"; otherwise
        ''' only the listed boring indices are considered.
        ''' </summary>
        Public ListOfBorings As New List(Of Integer)
        ''' <summary>
        ''' Equation codes grouped in blocks by parameter type (see ContainsGeneralTypeEquation),
        ''' e.g. 1000-1999 for Su and 2000-2999 for density.
        ''' </summary>
        Public ListEq As New List(Of Integer)
        Public ListOfSoilTypes As New List(Of Integer)
        ''' <summary>
        ''' Percentage handed to StatisticalDistributionSet as its range; a default of 25 gives a
        ''' probability of 0.25 in SetConfidenceVal.
        ''' </summary>
        Public RANGE_PERCENT As Double = 25
        Public RES As New List(Of SoilEstimateResultsGroup)
        Public DistributionSets As New List(Of StatisticalDistributionSet)
        ''' <summary>
        ''' Wraps WriteToXML with an indented, tab-based writer over a StringBuilder; any exception
        ''' yields an empty string instead of partial XML.
        ''' </summary>
        Shared Function writeToXMLString(ByRef P1 As List(Of SoilEstimationSet)) As String
            Dim s As New System.Text.StringBuilder
            Try
                Dim xwsettings = New Xml.XmlWriterSettings
                xwsettings.Indent = True
                xwsettings.IndentChars = ControlChars.Tab
                xwsettings.Encoding = New System.Text.UTF8Encoding
                Dim xw As xml.XmlWriter = xml.XmlWriter.Create(s, xwsettings)
                SoilEstimationSet.WriteToXML(P1, xw)
                ' Flush and Close must run before s.ToString, otherwise buffered elements are
                ' missing from the returned text.
                xw.Flush()
                xw.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return s.ToString
        End Function
        ''' <summary>
        ''' Clears P first, then only reads children of a root element named SoilEstimationSets, so
        ''' XML written with a different GENNAME loads as an empty list yet still returns True. A
        ''' parse or conversion error returns False, with P left holding whatever sets were added
        ''' before the failure.
        ''' </summary>
        Shared Function readXMLString(ByRef xml As String, ByRef P As List(Of SoilEstimationSet)) As Boolean
            P.Clear()
            Try
                Dim xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim xD As New System.Xml.XmlDocument
                xD.Load(xr)
                ' An absolute path from the document root, so at most the root element itself
                ' matches; the Select Case below is a second guard on its name.
                Dim xx As System.Xml.XmlNodeList = xD.SelectNodes("/SoilEstimationSets")
                For Each n As System.Xml.XmlNode In xx
                    Select Case n.LocalName
                        Case "SoilEstimationSets"
                            SoilEstimationSet.ReadFromXML(P, n.ChildNodes)
                    End Select
                Next
                xr.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Emits one wrapper element whose ID attribute is the fixed text "ALL", then one child per
        ''' set, using each set's Name as that child's ID. The reader ignores both ID attributes.
        ''' </summary>
        Shared Sub WriteToXML(ByRef S As List(Of SoilEstimationSet), ByRef x As Xml.XmlWriter, Optional ByRef GENNAME As String = "SoilEstimationSets")
            Dim ID As String = "ALL"
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", ID)
            For Each s1 As SoilEstimationSet In S
                s1.WriteToXML(x, s1.Name)
            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds S from scratch; nodes other than SoilEstimationSet, such as whitespace or
        ''' comments, are skipped.
        ''' </summary>
        Shared Sub ReadFromXML(ByRef S As List(Of SoilEstimationSet), ByRef x As Xml.XmlNodeList)
            S.Clear()
            For Each x2 As Xml.XmlNode In x
                Select Case x2.LocalName
                    Case "SoilEstimationSet"
                        Dim S1 As New SoilEstimationSet
                        S1.ReadFromXML(x2.ChildNodes)
                        S.Add(S1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Each list entry becomes its own repeated element (BoringIndex, Equation, SoilTypes), so
        ''' list order is preserved and ReadFromXML simply appends them back in document order.
        ''' </summary>
        Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("SoilEstimationSet")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            ' RANGE_PERCENT is a Double implicitly converted to text here and back in ReadFromXML,
            ' so the value round-trips as its string form.
            x.WriteElementString("RANGE_PERCENT", RANGE_PERCENT)
            For Each i As Integer In ListOfBorings
                x.WriteElementString("BoringIndex", i)
            Next
            For Each i As Integer In ListEq
                x.WriteElementString("Equation", i)
            Next
            For Each i In ListOfSoilTypes
                x.WriteElementString("SoilTypes", i)
            Next
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The three lists are cleared, but Name and RANGE_PERCENT keep their current values unless
        ''' matching elements are present. InnerText is converted implicitly to Integer or Double,
        ''' so non-numeric text throws and aborts the whole read.
        ''' </summary>
        Sub ReadFromXML(ByRef x2 As Xml.XmlNodeList)
            ListEq.Clear()
            ListOfBorings.Clear()
            ListOfSoilTypes.Clear()
            For Each x As Xml.XmlNode In x2
                Select Case x.LocalName
                    Case "Name"
                        Name = x.InnerText
                    Case "BoringIndex"
                        Dim iINT As Integer = x.InnerText
                        ListOfBorings.Add(iINT)
                    Case "Equation"
                        Dim iINT As Integer = x.InnerText
                        ListEq.Add(iINT)
                    Case "SoilTypes"
                        Dim iINT As Integer = x.InnerText
                        ListOfSoilTypes.Add(iINT)
                    Case "RANGE_PERCENT"
                        RANGE_PERCENT = x.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Collects boring indices that have SPT data, either directly on the boring (SPTindex
        ''' &gt;= 0) or through a design section pointing to that boring with its own SPTindex &gt;=
        ''' 0. With an empty ListOfBorings all borings from index 1 up are scanned. Otherwise only
        ''' listed borings, and sections whose BoringIndex is listed, qualify.
        ''' </summary>
        Function ReturnListOfApplicableBoringsForSPT(ByRef DS() As DesignSection, ByRef B As List(Of Boring)) As List(Of Integer)
            Dim IA As New List(Of Integer)
            If ListOfBorings.Count = 0 Then
                'include all
                For i = 1 To B.Count - 1
                    If B(i).SPTindex >= 0 Then IA.Add(i)
                Next
                For D = 0 To DS.GetUpperBound(0)
                    If DS(D).SPTindex >= 0 Then IA.Add(DS(D).BoringIndex)
                Next
            Else
                Dim bINDX As Integer
                For i = 0 To ListOfBorings.Count - 1
                    bINDX = ListOfBorings(i)
                    ' Listed indices are used directly as positions in B, so each must be within
                    ' 0..B.Count-1 or this throws.
                    If B(bINDX).SPTindex >= 0 Then IA.Add(bINDX)
                Next
                For D = 0 To DS.GetUpperBound(0)
                    If ListOfBorings.Contains(DS(D).BoringIndex) Then
                        If DS(D).SPTindex >= 0 Then IA.Add(DS(D).BoringIndex)
                    End If
                Next
            End If
            ' The same boring can be added by both loops (its own SPT and a section's SPT), so
            ' duplicates are collapsed before returning.
            Mod_Math.ListRemoveDuplicates(IA)
            Return IA
        End Function
        ''' <summary>
        ''' Returns the boring's own SPTindex if non-negative. Otherwise it returns the SPTindex of
        ''' the first design section with that boring index and a non-negative SPTindex, and
        ''' otherwise the boring's negative value unchanged.
        ''' </summary>
        Function GetSPTindexFromBoring(ByRef B As Boring, ByRef Bindex As Integer, ByRef DS() As DesignSection) As Integer
            Dim SPTIN As Integer = B.SPTindex
            If B.SPTindex < 0 Then
                For D = 0 To DS.GetUpperBound(0)
                    If DS(D).BoringIndex = Bindex And DS(D).SPTindex >= 0 Then
                        SPTIN = DS(D).SPTindex
                        Exit For
                    End If
                Next
            End If
            Return SPTIN
        End Function
        ''' <summary>
        ''' Returns the first design section whose BoringIndex equals Bindex. If none matches it
        ''' returns -1, or 0 when ForceZeroIfNotFound is set, so forced callers always get a usable
        ''' array index as long as DS is not empty.
        ''' </summary>
        Function ReturnDSindex(ByRef Bindex As Integer, ByRef DS() As DesignSection, ByVal ForceZeroIfNotFound As Boolean) As Integer
            ReturnDSindex = -1
            For D = 0 To DS.GetUpperBound(0)
                If DS(D).BoringIndex = Bindex Then
                    ReturnDSindex = D
                    Exit For
                End If
            Next
            If ForceZeroIfNotFound And ReturnDSindex < 0 Then
                ReturnDSindex = 0
            End If
        End Function
        ''' <summary>
        ''' Resets the equation list to one code from each of four blocks. For example, 3 lies in
        ''' 0-999, so ContainsGeneralTypeEquation(0) becomes True, and likewise 1000, 2000 and 4000
        ''' cover types 1, 2 and 4; ListOfBorings is left as is, and when it is empty every boring
        ''' is used.
        ''' </summary>
        Sub SetTypical(ByRef MyName As String)
            Name = MyName
            ListEq.Clear()
            'borings all
            ListEq.Add(2000)
            ListEq.Add(3)
            ListEq.Add(1000)
            ListEq.Add(4000)
        End Sub
        ''' <summary>
        ''' Replaces the caller's S2 variable with a brand-new object rather than filling the
        ''' existing one, so other references to the old S2 are unaffected. RES and DistributionSets
        ''' are not carried over.
        ''' </summary>
        Sub Copy(ByRef S2 As SoilEstimationSet)
            S2 = New SoilEstimationSet
            S2.Name = Me.Name
            S2.RANGE_PERCENT = Me.RANGE_PERCENT
            S2.ListOfBorings.Clear()
            S2.ListEq.Clear()
            S2.ListOfSoilTypes.Clear()
            Mod_Math.CloneList(ListOfBorings, S2.ListOfBorings)
            Mod_Math.CloneList(ListEq, S2.ListEq)
            Mod_Math.CloneList(ListOfSoilTypes, S2.ListOfSoilTypes)
        End Sub
        ''' <summary>
        ''' Maps a general type to an inclusive band of equation codes and reports whether any code
        ''' in ListEq falls inside it. Example: GenType 7 gives 6001-6002, so a list holding 6002
        ''' returns True and one holding only 6000 returns False. An unlisted GenType leaves both
        ''' bounds at 0, so only equation code 0 would match.
        ''' </summary>
        Function ContainsGeneralTypeEquation(ByRef GenType As Integer) As Boolean
            If ListEq.Count = 0 Then Return False
            Dim eqMin As Integer, EqMax As Integer
            ' The GenType values line up with the Type_ constants of SoilEstimateResultsGroup, for
            ' example 9 = Type_BOND, which maps to the 3000-3999 block rather than 9000.
            Select Case GenType
                Case 2
                    eqMin = 2000
                    EqMax = 2999
                Case 0
                    eqMin = 0
                    EqMax = 999
                Case 1
                    eqMin = 1000
                    EqMax = 1999
                Case 9
                    eqMin = 3000
                    EqMax = 3999
                Case 4
                    eqMin = 4000
                    EqMax = 4999
                Case 5
                    eqMin = 5000
                    EqMax = 5999
                Case 6
                    eqMin = 6000
                    EqMax = 6000
                Case 7
                    eqMin = 6001
                    EqMax = 6002
                Case 8
                    eqMin = 7000
                    EqMax = 7499
            End Select
            For Each eq In ListEq
                If eq >= eqMin And eq <= EqMax Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Same type-to-band table as the instance overload, applied to a single equation code
        ''' instead of the whole ListEq; both tables must be edited together to stay consistent.
        ''' </summary>
        Shared Function ContainsGeneralTypeEquation(ByRef GenType As Integer, ByRef EQTYPE As Integer) As Boolean
            'Is EQTYPE inside GENTYPE
            Dim eqMin As Integer, EqMax As Integer
            Select Case GenType
                Case 2
                    eqMin = 2000
                    EqMax = 2999
                Case 0
                    eqMin = 0
                    EqMax = 999
                Case 1
                    eqMin = 1000
                    EqMax = 1999
                Case 9
                    eqMin = 3000
                    EqMax = 3999
                Case 4
                    eqMin = 4000
                    EqMax = 4999
                Case 5
                    eqMin = 5000
                    EqMax = 5999
                Case 6
                    eqMin = 6000
                    EqMax = 6000
                Case 7
                    eqMin = 6001
                    EqMax = 6002
                Case 8
                    eqMin = 7000
                    EqMax = 7499
            End Select
            If EQTYPE >= eqMin And EQTYPE <= EqMax Then Return True
            Return False
        End Function
        ''' <summary>
        ''' For each boring index from 1 up, averages the VAL and Z of every point of the requested
        ''' item type whose Z passes PointIsWithin against ELBOT/ELTOP and whose BoringIndex
        ''' matches. The result is one point per boring that had matches, placed at the boring's
        ''' X/Y. Example: two matches with VAL 30 and 34 at Z -2 and -4 give VAL 32 at Z -3.
        ''' </summary>
        Shared Function GenerateListOfAveragePointsBetweenElevations(ByRef RES As List(Of SoilEstimateResultsGroup),
                                                                     ByRef ELTOP As Double, ByRef ELBOT As Double,
                                                                     ByRef ITEMTYPE As Integer, ByRef B As List(Of Boring),
                                                                     Optional ByRef SOILTYPE As Integer = -1) As List(Of SoilStatPoint)
            Dim DL As New List(Of SoilStatPoint)
            'for all borings
            Dim BIND As New List(Of Integer)
            For BI = 1 To B.Count - 1
                Dim P1 As New SoilStatPoint
                Dim NPTS = 0
                For Each R As SoilEstimateResultsGroup In RES
                    ' Groups are filtered by TypeParameter and each point again by its own
                    ' ItemType, so a point only counts if both agree with ITEMTYPE.
                    If R.TypeParameter = ITEMTYPE Then
                        For Each s As SoilStatPoint In R.v
                            Dim OKtoADD As Boolean = True
                            If PointIsWithin(s.Z, ELBOT, ELTOP) Then
                                If s.ItemType <> ITEMTYPE Then OKtoADD = False
                                If s.BoringIndex <> BI Then OKtoADD = False
                                ' Only a positive SOILTYPE filters, so both the default -1 and 0
                                ' mean "any soil type".
                                If SOILTYPE > 0 Then
                                    If s.SoilTypeIndex <> SOILTYPE Then OKtoADD = False
                                End If
                                If OKtoADD Then
                                    NPTS += 1
                                    p1.VAL += s.VAL
                                    p1.Z += s.Z
                                    ' Overwritten on every match, so the averaged point carries
                                    ' the soil type of the last matching point, not a majority.
                                    p1.SoilTypeIndex = s.SoilTypeIndex
                                End If
                            End If
                        Next
                    End If
                Next
                If NPTS > 0 Then
                    p1.BoringIndex = BI
                    ' Sums are turned into means only when NPTS > 0, which also keeps borings
                    ' without matches out of the result and avoids dividing by zero.
                    p1.VAL *= 1.0# / NPTS
                    p1.Z *= 1.0# / NPTS
                    p1.x = B(BI).X
                    p1.y = B(BI).Y
                    p1.ItemType = ITEMTYPE
                    DL.Add(p1)
                End If
            Next
            Return DL
        End Function
        ''' <summary>
        ''' Reports the minVal of the first distribution set with the given item type, or 0 when
        ''' none matches; the second loop stops at that same first match.
        ''' </summary>
        Function ReturnMinVal(ByRef MyItemType As Integer) As Double
            ReturnMinVal = 0.0
            For Each S In DistributionSets
                If S.ItemType = MyItemType Then
                    ReturnMinVal = S.minVal
                    Exit For
                End If
            Next
            For Each S In DistributionSets
                If S.ItemType = MyItemType Then
                    ReturnMinVal = Math.Min(ReturnMinVal, S.minVal)
                    Exit For
                End If
            Next
        End Function
        ''' <summary>
        ''' Reports the maxVal of the first distribution set with the given item type, or 0 when
        ''' none matches; as in ReturnMinVal, both loops stop at the first match.
        ''' </summary>
        Function ReturnMaxVal(ByRef MyItemType As Integer) As Double
            ReturnMaxVal = 0.0
            For Each S In DistributionSets
                If S.ItemType = MyItemType Then
                    ReturnMaxVal = S.maxVal
                    Exit For
                End If
            Next
            For Each S In DistributionSets
                If S.ItemType = MyItemType Then
                    ReturnMaxVal = Math.Max(ReturnMaxVal, S.maxVal)
                    Exit For
                End If
            Next
        End Function
    End Class
    ''' <summary>
    ''' A named collection of estimated points for one parameter; TypeParameter (one of the Type_
    ''' constants, -1 when unset) selects the bin width, labels and units used below.
    ''' </summary>
    Public Class SoilEstimateResultsGroup
        Public Name As String
        Public v As New List(Of SoilStatPoint)
        Public TypeParameter As Integer = -1
        Public Const Type_Density = 2
        Public Const Type_Friction = 0
        Public Const Type_Su = 1
        Public Const Type_E = 4
        Public Const Type_DR = 5
        Public Const Type_e50 = 6
        Public Const Type_kReese = 7
        Public Const Type_OCR = 8
        Public Const Type_BOND = 9
        ''' <summary>
        ''' Builds a new group holding clones of the points that pass every filter; any filter
        ''' argument below 0 is a wildcard. Example: (-1, 1, -1, 3) keeps points of item type 1 from
        ''' boring 3 regardless of soil or equation.
        ''' </summary>
        Function ReturnSubSet(ByRef SoilTypeIndex As Integer, ByRef StatItemType As Integer,
                              ByRef EquationRef As Integer, ByRef BoringIndex As Integer,
                              ByRef OptCopyXMLcalc As Boolean) As SoilEstimateResultsGroup
            Dim SERG As New SoilEstimateResultsGroup
            SERG.TypeParameter = TypeParameter
            SERG.Name = Me.Name
            For Each pt In v
                Dim OKtoInclude = True
                If SoilTypeIndex >= 0 Then
                    If pt.SoilTypeIndex <> SoilTypeIndex Then OKtoInclude = False
                End If
                If StatItemType >= 0 Then
                    If pt.ItemType <> StatItemType Then OKtoInclude = False
                End If
                If EquationRef >= 0 Then
                    If pt.EquationReference <> EquationRef Then OKtoInclude = False
                End If
                If BoringIndex >= 0 Then
                    If pt.BoringIndex <> BoringIndex Then OKtoInclude = False
                End If
                If OKtoInclude Then
                    Dim pt2 = pt.Clone(OptCopyXMLcalc)
                    SERG.v.Add(pt2)
                End If
            Next
            Return SERG
        End Function
        ''' <summary>
        ''' Filters the points with ReturnSubSet, picks a histogram bin width DIV for this group's
        ''' type, and lets the distribution set compute its statistics and bins. It then stores the
        ''' filtered points themselves in vals.
        ''' </summary>
        Function ReturnStandardDistributionSets(ByRef SoilTypeIndex As Integer, ByRef StatItemType As Integer,
                                                ByRef EquationRef As Integer, ByRef BoringIndex As Integer,
                                                ByRef MyI As ProjectInformation, ByRef USER_DEFINED_RANGE_PERCENT As Double) As StatisticalDistributionSet
            Dim S1 As New SoilEstimateResultsGroup
            S1 = ReturnSubSet(SoilTypeIndex, StatItemType, EquationRef, BoringIndex, False)
            Dim SDS As New StatisticalDistributionSet(USER_DEFINED_RANGE_PERCENT)
            Dim DIV As Double
            Dim u As UnitConversion
            Dim RoundDigits As Integer = 0
            ' u is only assigned for unit systems 2 and above; the per-type overrides below read u
            ' only under UnitSystem > 1, so for lower systems the fixed widths apply and u is
            ' never touched.
            If MyI.UnitSystem >= 2 Then u = DetermineUnitConvertor(2, MyI.UnitSystem)
            Select Case TypeParameter
                Case Type_Density
                    DIV = 10.0
                    If MyI.UnitSystem > 1 Then DIV = 1.0 * u.g
                    ' Density always uses a 50 percent range, overriding the user-defined value
                    ' passed to the constructor just above.
                    SDS.Range_Percent = 50.0
                Case Type_Friction
                    DIV = 1.0
                Case Type_Su
                    DIV = 250.0
                    If MyI.UnitSystem > 1 Then DIV = 5 * u.c
                Case Type_E
                    DIV = 100.0
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_DR
                    DIV = 10.0
                Case Type_kReese
                    DIV = 20.0
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_e50
                    DIV = 0.01
                Case Type_OCR
                    DIV = 0.5
                Case Type_BOND
                    DIV = 5
                    If MyI.UnitSystem > 1 Then DIV = 25.0 * u.S
            End Select
            'Assign groups
            SDS.SetFromStatisticalPoints(S1.v, DIV, RoundDigits)
            SDS.vals.Clear()
            SDS.vals.AddRange(S1.v)
            Return SDS
        End Function
        ''' <summary>
        ''' Alternative bin-width table; for the first unit systems it differs from the inline table
        ''' above for density (5 vs 10) and friction (0.5 vs 1), so callers get a finer grid here.
        ''' </summary>
        Shared Function ReturnDiv(ByRef TypeParameter As Integer, ByRef MyI As ProjectInformation) As Double
            Dim DIV As Double
            Dim u As UnitConversion
            If MyI.UnitSystem >= 2 Then u = DetermineUnitConvertor(2, MyI.UnitSystem)
            Select Case TypeParameter
                Case Type_Density
                    DIV = 5.0
                    If MyI.UnitSystem > 1 Then DIV = 1.0 * u.g
                Case Type_Friction
                    DIV = 0.5
                Case Type_Su
                    DIV = 250.0
                    If MyI.UnitSystem > 1 Then DIV = 5 * u.c
                Case Type_E
                    DIV = 100.0
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_DR
                    DIV = 10.0
                Case Type_kReese
                    DIV = 20.0
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_e50
                    DIV = 0.01
                Case Type_OCR
                    DIV = 0.5
                Case Type_BOND
                    DIV = 5
                    If MyI.UnitSystem > 1 Then DIV = 25.0 * u.S
            End Select
            Return DIV
        End Function
        ''' <summary>
        ''' Third bin-width table, coarser for friction (5), kReese (25), OCR (1) and bond (10, or
        ''' 50 times u.S), and with no case for any other type, which leaves DIV at 0.
        ''' </summary>
        Shared Function ReturnStandardDivisionValue(ByRef MyTypeParameter As Integer, ByRef MyI As ProjectInformation) As Double
            Dim DIV As Double
            Dim u As UnitConversion
            If MyI.UnitSystem >= 2 Then u = DetermineUnitConvertor(2, MyI.UnitSystem)
            Select Case MyTypeParameter
                Case Type_Density
                    DIV = 10.0
                    If MyI.UnitSystem > 1 Then DIV = 1.0 * u.g
                Case Type_Friction
                    DIV = 5.0
                Case Type_Su
                    DIV = 250.0
                    If MyI.UnitSystem > 1 Then DIV = 5 * u.c
                Case Type_E
                    DIV = 100.0
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_e50
                    DIV = 0.01
                Case Type_DR
                    DIV = 10.0
                Case Type_kReese
                    DIV = 25
                    If MyI.UnitSystem > 1 Then DIV = 10000.0 * u.S
                Case Type_OCR
                    DIV = 1.0
                Case Type_BOND
                    DIV = 10
                    If MyI.UnitSystem > 1 Then DIV = 50.0 * u.S
            End Select
            Return DIV
        End Function
        Function ReturnConfidenceLevelValue() As Double
            Return Nothing
        End Function
        ''' <summary>
        ''' Short symbol for this group's parameter, without units; the shared overload below adds
        ''' unit text from the project.
        ''' </summary>
        Function ReturnDescription() As String
            Select Case TypeParameter
                Case Type_Friction
                    Return GREEK_PHI
                Case Type_Density
                    Return GREEK_GAMMA
                Case Type_Su
                    Return "Su"
                Case Type_E
                    Return "E"
                Case Type_DR
                    Return "DR"
                Case Type_e50
                    Return GREEK_Epsilon & "50"
                Case Type_kReese
                    Return "k.Reese"
                Case Type_OCR
                    Return "OCR"
                Case Type_BOND
                    Return "qBond"
                Case Else
                    Return ""
            End Select
        End Function
        Shared Function ReturnDescription(ByRef MyTypeParameter As Integer, ByRef MyI As ProjectInformation) As String
            Select Case MyTypeParameter
                Case Type_Friction
                    Return GREEK_PHI & " (deg)"
                Case Type_Density
                    Return GREEK_GAMMA & " (" & MyI.UnitDS & ")"
                Case Type_Su
                    Return "Su  (" & MyI.UnitC & ")"
                Case Type_E
                    Return "E (" & MyI.UnitS & ")"
                Case Type_DR
                    Return "DR (%)"
                Case Type_e50
                    Return GREEK_Epsilon & "50"
                Case Type_kReese
                    Return "k.Reese (" & MyI.UnitFSUB & ")"
                Case Type_OCR
                    Return "OCR"
                Case Type_BOND
                    Return "qBond (" & MyI.UnitQ & ")"
                Case Else
                    Return ""
            End Select
        End Function
        Function ReturnUnits(ByRef MyI As ProjectInformation) As String
            Select Case TypeParameter
                Case Type_Friction
                    Return "deg"
                Case Type_Density
                    Return MyI.UnitDS
                Case Type_Su
                    Return MyI.UnitC
                Case Type_E
                    Return MyI.UnitS
                Case Type_e50
                    Return " "
                Case Type_kReese
                    Return MyI.UnitFSUB
                Case Type_OCR
                    Return " "
                Case Type_BOND
                    Return MyI.UnitQ
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Builds a text grid whose first index is the field and whose second is the record. Record
        ''' 0 holds headings and record 1 holds units, and each point takes a record from 2 on.
        ''' Input-value fields follow the input types of the first point, so types present only in
        ''' later points are not shown.
        ''' </summary>
        Function GenerateTable(ByRef MyI As ProjectInformation, ByVal OptShortCols As Boolean, ByRef Soils As List(Of Soil)) As String(,)
            If v.Count = 0 Then Return Nothing
            'row number
            Dim Nvals As Integer = v(0).InputVals.Count - 1
            ' Six fixed fields (0-5) plus one per input type of v(0); Nvals is -1 when v(0) has no
            ' inputs.
            Dim NrowsTOT As Integer = 5 + 1 + Nvals
            Dim NcolsTOT As Integer = v.Count + 1
            ' VB array bounds are inclusive, so records 0..v.Count+1 exactly fit the two header
            ' records plus v.Count points.
            Dim O(NrowsTOT, NcolsTOT) As String
            Dim ir As Integer = 0
            O(0, ir) = "Data"
            O(1, ir) = "Parameter"
            O(2, ir) = "Reference"
            O(3, ir) = "Depth"
            O(4, ir) = "Soil"
            O(5, ir) = ReturnDescription()
            If Nvals >= 0 Then
                For j = 0 To Nvals
                    O(6 + j, ir) = SoilStatPoint.GetInputDescription(v(0).InputVals(j).Type, OptShortCols)
                Next
            End If
            ir += 1
            O(0, ir) = "Point"
            O(1, ir) = "Name"
            O(2, ir) = "Equation"
            O(3, ir) = "(" & myI.UnitL & ")"
            O(4, ir) = "Name"
            O(5, ir) = "(" & ReturnUnits(MyI) & ")"
            Dim ValT As New List(Of Integer)
            If Nvals >= 0 Then
                For j = 0 To Nvals
                    O(6 + j, ir) = "(" & SoilStatPoint.ReturnUnits(v(0).InputVals(j).Type, MyI) & ")"
                    ValT.Add(v(0).InputVals(j).Type)
                Next
            End If
            'load the data
            For r = 0 To v.Count - 1
                ir += 1
                ' Numbers the points from 1, since the first data record is record 2.
                O(0, ir) = ir - 1
                O(1, ir) = v(r).ReturnItemType()
                O(2, ir) = MOD_SoilEquationList.SoilEquationReferenceList.ReturnReferenceDescription(v(r).EquationReference)
                O(3, ir) = Math.Round(v(r).depth, 3)
                If v(r).SoilTypeIndex >= 0 Then
                    ' SoilTypeIndex is used directly as a position in Soils, so it must be valid
                    ' whenever it is non-negative.
                    O(4, ir) = Soils(v(r).SoilTypeIndex).Name
                Else
                    O(4, ir) = "-"
                End If
                O(5, ir) = Math.Round(v(r).VAL, SoilStatPoint.ReturnRoundDigits(v(r).ItemType))
                If Nvals >= 0 Then
                    For i = 0 To Nvals
                        ' Defaults to "-" and is replaced only when this point has an input of the
                        ' same type as the column, matched by type rather than position.
                        O(6 + i, ir) = "-"
                        For Each iv In v(r).InputVals
                            If iv.Type = ValT(i) Then
                                O(6 + i, ir) = Math.Round(iv.val, 3)
                                Exit For
                            End If
                        Next
                    Next
                End If
            Next
            Return O
        End Function
    End Class
    ''' <summary>
    ''' Summary statistics and histogram bins for one parameter, computed by
    ''' SetFromStatisticalPoints. ConfidenceLevelVal is the value SetSoilProperty writes into a
    ''' Soil.
    ''' </summary>
    Public Class StatisticalDistributionSet
        Public Name As String
        Public Sets As New List(Of StatisticalGroup)
        Public SoilIndex As Integer = -1
        Public BoringIndex As Integer = -1
        Public ItemType As Integer = -1
        Public Range_Percent As Double = 25
        Public InputVals As New List(Of SoilInputVal)
        Public vals As New List(Of SoilStatPoint)
        Public ave As Double
        Public minVal As Double
        Public maxVal As Double
        Public median As Double
        Public StdDev As Double
        Public ConfidenceLevelVal As Double
        Public SampleCount As Integer
        ''' <summary>
        ''' A range of zero or less keeps the default 25 percent.
        ''' </summary>
        Sub New(ByRef USER_DEFINED_RANGE As Double)
            If USER_DEFINED_RANGE > 0.0# Then Range_Percent = USER_DEFINED_RANGE
        End Sub
        ''' <summary>
        ''' SampleCount and ConfidenceLevelVal are not reset here; SetFromStatisticalPoints sets
        ''' SampleCount right after calling this.
        ''' </summary>
        Sub resetAverages()
            ave = 0.0#
            minVal = 0.0#
            maxVal = 0.0#
            median = 0.0#
            StdDev = 0.0#
        End Sub
        ''' <summary>
        ''' Turns n ascending limits into n-1 adjacent bins. Example: limits 0, 10, 20 give [0,10)
        ''' and [10,20); fewer than two limits give no bins.
        ''' </summary>
        Sub SetGroups(ByRef LIMS As List(Of Double))
            Sets.Clear()
            For i = 0 To LIMS.Count - 2
                Dim S1 As New StatisticalGroup
                S1.ValMin = LIMS(i)
                S1.ValMax = LIMS(i + 1)
                Sets.Add(S1)
            Next
        End Sub
        ''' <summary>
        ''' Computes the statistics and then builds bins of width DIV that cover every value.
        ''' Example with DIV 5 and min 28.3: LMIN = 5*Round(5.66) = 30, lowered to 25 because 28.3
        ''' &lt; 30. With max 41.7, lMAX = 5*(1+Round(8.34)) = 45, which gives 4 bins from 25 to 45.
        ''' DIV must be positive for the bin count to make sense.
        ''' </summary>
        Sub SetFromStatisticalPoints(ByRef v As List(Of SoilStatPoint), ByRef DIV As Double, ByVal RoundDigits As Integer)
            Sets.Clear()
            resetAverages()
            SampleCount = v.Count
            ' With no points, statistics stay at zero and there are no bins; ConfidenceLevelVal
            ' keeps its previous value.
            If v.Count = 0 Then Exit Sub
            maxVal = SoilStatPoint.FindMax(v)
            minVal = SoilStatPoint.FindMin(v)
            ave = SoilStatPoint.FindAverage(v)
            StdDev = SoilStatPoint.FindStandardDeviation(v, ave)
            ' Must run after ave and StdDev are set because it is computed from them.
            SetConfidenceVal()
            Dim LMIN As Double
            LMIN = DIV * Math.Round(minVal / DIV, RoundDigits)
            ' Rounding can move LMIN above the minimum, so one step down guarantees the lowest
            ' value falls inside the first half-open bin.
            If minVal < LMIN Then LMIN += -DIV
            Dim lMAX As Double
            ' Adding one step after rounding keeps lMAX above maxVal by at least half a step, so
            ' the maximum never lands on the excluded upper edge.
            lMAX = DIV * (1.0 + Math.Round(maxVal / DIV, RoundDigits))
            ' Rounded because the span is a multiple of DIV only up to floating-point error.
            Dim NGroups As Integer = CInt(Math.Round((lMAX - LMIN) / DIV))
            For iG = 1 To NGroups
                Dim l As Double = LMIN + (iG - 1) * DIV
                Dim SG As New StatisticalGroup
                SG.ValMax = LMIN + iG * DIV
                SG.ValMin = l
                Sets.Add(SG)
            Next
            SetInputVals(v)
            PopulateSets(v, True)
        End Sub
        ''' <summary>
        ''' Passes ave, StdDev and Range_Percent as a fraction (25 becomes 0.25) to
        ''' xAtCumulativeDensityFunction; ReturnSummaryString labels the result a lower bound at
        ''' that percentage.
        ''' </summary>
        Sub SetConfidenceVal()
            Dim PP1 As Double = Range_Percent / 100.0#
            ConfidenceLevelVal = xAtCumulativeDensityFunction(ave, StdDev, PP1)
        End Sub
        ''' <summary>
        ''' Collects each distinct input type seen across all points, in first-seen order, and
        ''' stores the average value for each.
        ''' </summary>
        Sub SetInputVals(ByRef v As List(Of SoilStatPoint))
            InputVals.Clear()
            Dim vl As New List(Of Integer)
            For Each p In v
                For Each iv In p.InputVals
                    If vl.Contains(iv.Type) = False Then vl.Add(iv.Type)
                Next
            Next
            For Each vali In vl
                Dim InputV As New SoilInputVal
                InputV.Type = vali
                InputV.val = GetAverageInputVal(v, vali)
                InputVals.Add(InputV)
            Next
        End Sub
        ''' <summary>
        ''' Averages only the points that actually have the given input type. Example: values 10 and
        ''' 14 on two of three points give 12, not 8. No occurrences give 0.
        ''' </summary>
        Function GetAverageInputVal(ByRef v As List(Of SoilStatPoint), ByRef ValType As Integer) As Double
            Dim N As Integer = 0
            For i = 0 To v.Count - 1
                For Each iv In v(i).InputVals
                    If iv.Type = ValType Then
                        GetAverageInputVal += iv.val
                        N += 1
                    End If
                Next
            Next
            If N > 0 Then GetAverageInputVal *= 1.0 / N
        End Function
        ''' <summary>
        ''' Counts, for every bin, the points whose VAL falls inside it. Without OptReset the counts
        ''' add to existing totals, so calling it twice with the same points doubles them.
        ''' </summary>
        Sub PopulateSets(ByRef v As List(Of SoilStatPoint), ByVal OptReset As Boolean)
            For Each SG In Sets
                If OptReset Then SG.Nvals = 0
                For Each pt In v
                    If SG.ValIsWithin(pt.VAL) Then SG.Nvals += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' Builds a multi-line report. Soil and boring lines appear only when their indices are
        ''' non-negative, and the statistics block only when there is at least one sample.
        ''' </summary>
        Function ReturnSummaryString(ByRef MySoils As List(Of Soil), ByRef MyB As List(Of Boring), ByRef MyI As ProjectInformation) As String
            Dim s As String = "Parameter estimation for:" & vbNewLine
            s += ReturnDescribeParameter() & vbNewLine
            If SoilIndex >= 0 Then s += "Soil type: " & MySoils(SoilIndex).Name & vbNewLine
            If BoringIndex >= 0 Then s += "Boring: " & MyB(BoringIndex).Name & vbNewLine
            'unitstring
            Dim UN As String = ReturnUnit(MyI)
            ' A leading space is added only when a unit exists, so unitless parameters don't get a
            ' trailing blank.
            If UN <> "" Then UN = " " & UN
            Dim quickP As String = ReturnQuickParameter()
            Dim RD As Integer = 3
            'summary values
            s += "Sample count: " & SampleCount & vbNewLine
            If SampleCount > 0 Then
                s += "Average Input values" & vbNewLine
                For Each iv In InputVals
                    s += "Average " & SoilStatPoint.GetInputDescription(iv.Type, False) & "= " & Math.Round(iv.val, SoilStatPoint.ReturnRoundDigits(iv.Type)) & " " & SoilStatPoint.ReturnUnits(iv.Type, MyI) & vbNewLine
                Next
                s += vbNewLine
                s += "Estimate results" & vbNewLine
                s += "Average estimate " & quickP & "= " & Math.Round(ave, RD) & UN & vbNewLine
                s += "Standard deviation " & quickP & "= " & Math.Round(StdDev, RD) & UN & vbNewLine
                s += "Max. value " & quickP & ".max= " & Math.Round(maxVal, RD) & UN & vbNewLine
                s += "Min. value " & quickP & ".min= " & Math.Round(minVal, RD) & UN & vbNewLine
                s += "Confidence level " & quickP & ".des=" & Math.Round(ConfidenceLevelVal, RD) & UN & vbNewLine
                s += "Confidence level at " & Range_Percent & "% lower bound" & vbNewLine
            End If
            Return s
        End Function
        ''' <summary>
        ''' Only item types 0, 1, 2 and 4 have long names; ReturnQuickParameter covers more types,
        ''' so other types print an empty description line.
        ''' </summary>
        Function ReturnDescribeParameter() As String
            Select Case ItemType
                Case 0
                    Return "Friction angle: " & GREEK_PHI
                Case 2
                    Return "Density: " & GREEK_GAMMA
                Case 1
                    Return "Undrained shear strength: Su"
                Case 4
                    Return "Modulus of elasticity: E"
                Case Else
                    Return ""
            End Select
        End Function
        Function ReturnQuickParameter() As String
            Select Case ItemType
                Case 0
                    Return GREEK_PHI
                Case 2
                    Return GREEK_GAMMA
                Case 1
                    Return "Su"
                Case 4
                    Return "E"
                Case 7
                    Return "k.Reese"
                Case 6
                    Return GREEK_Epsilon & "50"
                Case 8
                    Return "OCR"
                Case Else
                    Return ""
            End Select
        End Function
        Function ReturnUnit(ByRef MyI As ProjectInformation) As String
            Select Case ItemType
                Case 0
                    Return "deg"
                Case 2
                    Return MyI.UnitDS
                Case 1
                    Return MyI.UnitC
                Case 4
                    Return MyI.UnitS
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Writes the confidence value into the matching soil property. Item types without a case,
        ''' such as bond (9), change nothing.
        ''' </summary>
        Sub SetSoilProperty(ByRef S As Soil)
            Select Case ItemType
                Case 0 'Friction angle
                    S.FR = ConfidenceLevelVal
                    ' For soils with SoilType 1, FRcv takes the same value as FR.
                    If S.SoilType = 1 Then S.FRcv = ConfidenceLevelVal
                    ' KoNC is recomputed from the new friction angle as 1 minus its sine, after
                    ' passing it through RAD, so the two stay in step.
                    S.KoNC = 1.0 - Math.Sin(RAD(S.FR))
                Case 2
                    S.gt = ConfidenceLevelVal
                Case 1
                    S.Su = ConfidenceLevelVal
                Case 4
                    S.E = ConfidenceLevelVal
                Case 8
                    S.OCR = ConfidenceLevelVal
                Case 7
                    S.kReese = ConfidenceLevelVal
                Case 6
                    S.e50 = ConfidenceLevelVal
                Case 5
                    S.DR = ConfidenceLevelVal
            End Select
        End Sub
    End Class
    ''' <summary>
    ''' One histogram bin; Nvals is filled by PopulateSets.
    ''' </summary>
    Public Class StatisticalGroup
        Public ValMin As Double
        Public ValMax As Double
        Public Nvals As Integer
        ''' <summary>
        ''' Half-open test: ValMin is included and ValMax excluded, so a value on a shared edge is
        ''' counted in only the upper bin. NaN is rejected explicitly.
        ''' </summary>
        Function ValIsWithin(val As Double) As Boolean
            If Double.IsNaN(val) Then Return False
            If val >= ValMin And val < ValMax Then Return True
            Return False
        End Function
    End Class

#End Region
End Module
