' Builds, scales and serializes tables of partial factors for pile resistance. Each
' PileResistanceFactors holds a name, a pile type code, a flag and a list of PileRComb entries,
' and each PileRComb carries a label and four Gamma values. The SetDefault routines fill a list
' passed in by the caller with fixed sets: three sets of four R combinations, an all-1.0 version
' of that layout, three sets of three load cases, or four identical sets of three levels chosen by
' an analysis case. MultiplyFactors and MultiplyListByFactors scale every Gamma in place, so
' repeated calls compound. WriteToXML writes a set with its combinations inline as PileRcomb
' elements, and ReadFromXML rebuilds the list from those elements by their ID attribute.
Partial Module MOD_SoilCodes


    Partial Public Class PileResistanceFactors

        Public Name As String 'Factors name
        ''' <summary>
        ''' Combination entries are indexed from 0. The NameR and Gamma accessors and every default
        ''' routine address them by position, so list order is what callers see as R1, R2, ... or
        ''' Usual, Unusual, Extreme.
        ''' </summary>
        Public PileRcombs As List(Of PileRComb)
        ''' <summary>
        ''' Flag carried through XML as True/False text. Nothing here reads or sets it except
        ''' serialization.
        ''' </summary>
        Public OptionUseSoilTypeSet As Boolean
        ''' <summary>
        ''' Type code set by the default routines: 0 or 1 for the EC7 and unity sets, -1 or 0 for
        ''' the USA and CSA sets. Here it is only stored and serialized.
        ''' </summary>
        Public PileType As Integer

        ''' <summary>
        ''' Works on the list passed in, not on the instance it is called through. Resets that list
        ''' to exactly three sets of four combinations: driven, bored and CFA. Existing entries are
        ''' reused in place, so their OptionUseSoilTypeSet flags survive while names, types and all
        ''' combinations are replaced.
        ''' </summary>
        Public Sub SetDefaultEC7(ByRef P As List(Of PileResistanceFactors))

            Dim i As Integer

            'Codes Provision
            'Partial factors for driven piles
            'R1            R2            R3            R4
            'Base            1.0            1.1            1.0            1.3
            'Shaft (compression)            1.0            1.1            1.0            1.3
            'Total (compression)            1.25            1.15            1.1            1.6
            '
            'Partial factors for bored piles
            'R1            R2            R3            R4
            'Base            1.25            1.1            1.0            1.6
            'Shaft (compression)            1.0            1.1            1.0            1.3

            If P.Count < 3 Then
                ' The loop runs from the current count through 3 inclusive, so padding always ends
                ' at four entries. An empty list gets four, a list of two gets two more, and the
                ' trim below removes the surplus.
                For i = P.Count To 3
                    Dim Pi As New PileResistanceFactors(3)
                    ' These placeholder names do not last, because every entry that survives is
                    ' renamed below.
                    Pi.Name = "R" & i + 1
                    P.Add(Pi)
                Next i
            End If

            ' Removes entries from the end down to index 3 so exactly three sets remain, which the
            ' fixed indices 0 to 2 below require.
            If P.Count > 3 Then
                For i = P.Count - 1 To 3 Step -1
                    P.RemoveAt(i)
                Next i
            End If

            ' Rebuilds each set's combinations from scratch with four fresh PileRComb objects
            ' (Gammas 1.0, no name), so indices 0 to 3 exist whatever the set held before. Clear
            ' needs PileRcombs to be non-null on every entry, including the ones just added.
            For Each Pi As PileResistanceFactors In P
                Pi.PileRcombs.Clear()
                i = 0
                Do
                    Pi.PileRcombs.Add(New PileRComb)
                    i += 1
                Loop Until i > 3
            Next

            Dim k As Integer
            'Codes Provision
            'Partial factors for driven piles
            'R1            R2            R3            R4 

            i = 0
            ' Set 0, driven piles. Each block of k writes one combination, and NameR becomes R1 to
            ' R4 from k + 1.
            P(i).Name = "Partial factors for driven piles"
            P(i).PileType = 0

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.25

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.1
            P(i).PileRcombs(k).GammaS = 1.1
            P(i).PileRcombs(k).GammaT = 1.1
            P(i).PileRcombs(k).GammaST = 1.15

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.1

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            ' R4 carries the largest driven factors: 1.3 on the first three Gammas and 1.6 on
            ' GammaST.
            P(i).PileRcombs(k).GammaB = 1.3
            P(i).PileRcombs(k).GammaS = 1.3
            P(i).PileRcombs(k).GammaT = 1.3
            P(i).PileRcombs(k).GammaST = 1.6

            'Codes Provision
            'Partial factors for bored piles
            'R1            R2            R3            R4

            i = 1
            ' Set 1, bored piles, PileType 1. Only R1 and R4 differ from the driven set; R2 and R3
            ' repeat its values.
            P(i).Name = "Partial factors for bored piles"
            P(i).PileType = 1

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.25
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.15
            P(i).PileRcombs(k).GammaST = 1.25

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.1
            P(i).PileRcombs(k).GammaS = 1.1
            P(i).PileRcombs(k).GammaT = 1.1
            P(i).PileRcombs(k).GammaST = 1.15

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.1

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.6
            P(i).PileRcombs(k).GammaS = 1.3
            P(i).PileRcombs(k).GammaT = 1.5
            P(i).PileRcombs(k).GammaST = 1.6

            'Partial factors for CFA piles

            i = 2
            ' Set 2, CFA piles, stored with PileType 0 like the driven set. Its R1 and R4 GammaB
            ' and GammaT lie between the driven and bored values, e.g. R4 GammaB 1.45 between 1.3
            ' and 1.6.
            P(i).Name = "Partial factors for CFA piles"
            P(i).PileType = 0

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.1
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.1
            P(i).PileRcombs(k).GammaST = 1.25

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.1
            P(i).PileRcombs(k).GammaS = 1.1
            P(i).PileRcombs(k).GammaT = 1.1
            P(i).PileRcombs(k).GammaST = 1.15

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.1

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.45
            P(i).PileRcombs(k).GammaS = 1.3
            P(i).PileRcombs(k).GammaT = 1.4
            P(i).PileRcombs(k).GammaST = 1.6

        End Sub

        'Set Default Values UnityFactors
        Public Sub SetDefaultUnityValues(ByRef P As List(Of PileResistanceFactors))

            Dim i As Integer

            ' Unlike the EC7 routine, this discards the caller's entries entirely, so no earlier
            ' flag survives. It uses the same names and PileType codes, with every Gamma 1.0, the
            ' same value PileRComb's constructor gives.
            P.Clear()
            i = 0
            ' Loop Until i > 2 runs for i = 0, 1 and 2, giving three sets.
            Do
                ' The writes to indices 0 to 3 below rely on the constructor called with 3
                ' providing at least four combinations.
                P.Add(New PileResistanceFactors(3))
                i += 1
            Loop Until i > 2

            Dim k As Integer

            i = 0
            P(i).Name = "Partial factors for driven piles"
            P(i).PileType = 0

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            i = 1
            P(i).Name = "Partial factors for bored piles"
            P(i).PileType = 1

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            i = 2
            P(i).Name = "Partial factors for CFA piles"
            P(i).PileType = 0

            k = 0
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0

            k = k + 1
            P(i).PileRcombs(k).NameR = "R" & k + 1
            P(i).PileRcombs(k).GammaB = 1.0
            P(i).PileRcombs(k).GammaS = 1.0
            P(i).PileRcombs(k).GammaT = 1.0
            P(i).PileRcombs(k).GammaST = 1.0


        End Sub

        ''' <summary>
        ''' Because P is ByRef, assigning a new list replaces the caller's variable, and any other
        ''' reference to the old list keeps its contents. Builds three sets, each with three load
        ''' cases: Usual, Unusual and Extreme.
        ''' </summary>
        Public Sub SetDefaultServiceUSA(ByRef P As List(Of PileResistanceFactors))

            P = New List(Of PileResistanceFactors)
            Dim i As Integer = 0
            Do
                ' Indices 0 to 2 below rely on the constructor called with 2 giving at least three
                ' combinations.
                P.Add(New PileResistanceFactors(2))
                i += 1
            Loop Until i > 2

            Dim k As Integer

            i = 0
            ' All four Gammas are equal in this set: 3.0, 2.25 and 1.7 from Usual to Extreme.
            P(i).Name = "Theoretical or empirical not verified by load test"
            P(i).PileType = -1
            k = 0
            P(i).PileRcombs(k).NameR = "Usual"
            P(i).PileRcombs(k).GammaB = 3.0
            P(i).PileRcombs(k).GammaS = 3.0
            P(i).PileRcombs(k).GammaT = 3.0
            P(i).PileRcombs(k).GammaST = 3.0
            k = k + 1
            P(i).PileRcombs(k).NameR = "Unusual"
            P(i).PileRcombs(k).GammaB = 2.25
            P(i).PileRcombs(k).GammaS = 2.25
            P(i).PileRcombs(k).GammaT = 2.25
            P(i).PileRcombs(k).GammaST = 2.25
            k = k + 1
            P(i).PileRcombs(k).NameR = "Extreme"
            P(i).PileRcombs(k).GammaB = 1.7
            P(i).PileRcombs(k).GammaS = 1.7
            P(i).PileRcombs(k).GammaT = 1.7
            P(i).PileRcombs(k).GammaST = 1.7

            i = 1
            ' This is the only set here with PileType 0 and the only one where GammaST differs
            ' from the other three. For example, Usual uses 2.5 on GammaB, GammaS and GammaT but
            ' 3.0 on GammaST.
            P(i).Name = "Theoretical or empirical verified by pile driving analyzer"
            P(i).PileType = 0
            k = 0
            P(i).PileRcombs(k).NameR = "Usual"
            P(i).PileRcombs(k).GammaB = 2.5
            P(i).PileRcombs(k).GammaS = 2.5
            P(i).PileRcombs(k).GammaT = 2.5
            P(i).PileRcombs(k).GammaST = 3.0
            k = k + 1
            P(i).PileRcombs(k).NameR = "Unusual"
            P(i).PileRcombs(k).GammaB = 1.9
            P(i).PileRcombs(k).GammaS = 1.9
            P(i).PileRcombs(k).GammaT = 1.9
            P(i).PileRcombs(k).GammaST = 2.25
            k = k + 1
            P(i).PileRcombs(k).NameR = "Extreme"
            P(i).PileRcombs(k).GammaB = 1.4
            P(i).PileRcombs(k).GammaS = 1.4
            P(i).PileRcombs(k).GammaT = 1.4
            P(i).PileRcombs(k).GammaST = 1.7

            i = 2
            ' Lowest factors of the three sets: 2.0, 1.5 and 1.15.
            P(i).Name = "Theoretical or empirical verified by load test"
            P(i).PileType = -1
            k = 0
            P(i).PileRcombs(k).NameR = "Usual"
            P(i).PileRcombs(k).GammaB = 2.0
            P(i).PileRcombs(k).GammaS = 2.0
            P(i).PileRcombs(k).GammaT = 2.0
            P(i).PileRcombs(k).GammaST = 2.0
            k = k + 1
            P(i).PileRcombs(k).NameR = "Unusual"
            P(i).PileRcombs(k).GammaB = 1.5
            P(i).PileRcombs(k).GammaS = 1.5
            P(i).PileRcombs(k).GammaT = 1.5
            P(i).PileRcombs(k).GammaST = 1.5
            k = k + 1
            P(i).PileRcombs(k).NameR = "Extreme"
            P(i).PileRcombs(k).GammaB = 1.15
            P(i).PileRcombs(k).GammaS = 1.15
            P(i).PileRcombs(k).GammaT = 1.15
            P(i).PileRcombs(k).GammaST = 1.15

        End Sub

        ''' <summary>
        ''' Writes one set as a PileResistanceFactors element with the given ID attribute (default
        ''' ALL), then its fields and one PileRcomb element per combination in list order. Numbers
        ''' and the flag pass through VB's implicit string conversion, which uses the current
        ''' culture, as do CDbl, CInt and CBool in ReadFromXML.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, Optional ByRef ID As String = "ALL")

            x.WriteStartElement("PileResistanceFactors")

            x.WriteAttributeString("ID", ID)

            ' n is the last index, not the count, and that is what goes out as Combinations. Four
            ' combinations write 3; an empty list writes -1 and no PileRcomb elements.
            Dim n As Integer = PileRcombs.Count - 1
            x.WriteElementString("Name", Name)
            x.WriteElementString("Combinations", n)
            x.WriteElementString("OptionUseSoilTypeSet", OptionUseSoilTypeSet)
            x.WriteElementString("PileType", PileType)
            If n >= 0 Then
                For i As Integer = 0 To n
                    x.WriteStartElement("PileRcomb")
                    ' The ID attribute is the list position, and ReadFromXML uses it to pick which
                    ' appended entry receives the values.
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("NameR", NameR(i))
                    x.WriteElementString("GammaB", GammaB(i))
                    x.WriteElementString("GammaS", GammaS(i))
                    x.WriteElementString("GammaT", GammaT(i))
                    x.WriteElementString("GammaST", GammaST(i))
                    x.WriteEndElement()
                Next
            End If

            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Rebuilds this set from a PileResistanceFactors element. The combination list is emptied
        ''' first, then one entry is appended per PileRcomb child. Unknown child names are skipped,
        ''' and fields with no element keep their current value.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As Xml.XmlNode)

            Dim i As Integer
            Dim nd2 As Xml.XmlNode

            PileRcombs.Clear()
            For Each nd1 As Xml.XmlNode In XL.ChildNodes
                Select Case nd1.LocalName
                    Case "Name"
                        Name = nd1.InnerText
                    Case "Combinations"
                        i = CInt(nd1.InnerText)
                    Case "OptionUseSoilTypeSet"
                        OptionUseSoilTypeSet = CBool(nd1.InnerText)
                    Case "PileType"
                        PileType = CInt(nd1.InnerText)
                    Case "PileRcomb"
                        ' The entry is appended first and then indexed by the element's ID, so IDs
                        ' must appear as 0, 1, 2 in document order. An ID at or past the current
                        ' count throws. A repeated or lower ID overwrites an earlier entry, while
                        ' the newly appended one keeps PileRComb defaults.
                        PileRcombs.Add(New PileRComb)
                        For Each nd2 In nd1.ChildNodes
                            ' This is reread for every child node, and the ID attribute must be
                            ' present, otherwise reading Value from Nothing fails.
                            i = CInt(nd1.Attributes("ID").Value)
                            Select Case nd2.LocalName
                                Case "NameR"
                                    PileRcombs(i).NameR = nd2.InnerText
                                Case "GammaB"
                                    PileRcombs(i).GammaB = CDbl(nd2.InnerText)
                                Case "GammaS"
                                    PileRcombs(i).GammaS = CDbl(nd2.InnerText)
                                Case "GammaT"
                                    PileRcombs(i).GammaT = CDbl(nd2.InnerText)
                                Case "GammaST"
                                    PileRcombs(i).GammaST = CDbl(nd2.InnerText)
                            End Select
                        Next
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Clears the caller's list and builds four sets of three combinations (Low, Typ, High).
        ''' All four sets are filled identically according to CASE_PILE_ANALYSIS 0 to 3; any other
        ''' value leaves the four new sets as the constructor made them. Each Gamma is the
        ''' reciprocal of a factor.
        ''' </summary>
        Public Sub SetDefaultServiceCSA_S16_19(ByRef P As List(Of PileResistanceFactors), ByRef CASE_PILE_ANALYSIS As Integer)

            Dim i As Integer

            P.Clear()
            i = 0
            Do
                ' Loop Until i > 3 gives i = 0 to 3, four sets. The constructor argument 2 must
                ' yield at least three combinations for indices 0 to 2.
                P.Add(New PileResistanceFactors(2))
                i += 1
            Loop Until i > 3

            Dim k As Integer

            Select Case CASE_PILE_ANALYSIS
                Case 0
                    i = 0
                    Do
                        P(i).Name = "Static Analysis"
                        P(i).PileType = -1
                        k = 0
                        P(i).PileRcombs(k).NameR = "Low"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.35
                        ' Reads back, through the accessor, the GammaB assigned on the line above,
                        ' so GammaS equals GammaB for this level. The assignment order matters,
                        ' and the same pattern copies GammaT into GammaST.
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        ' Worked example: Low in static analysis gives GammaB = GammaS = 1 / 0.35
                        ' ≈ 2.857 and GammaT = GammaST = 1 / 0.2 = 5.0.
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.2
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "Typ"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.3
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "High"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.45
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        i += 1
                    Loop Until i > 3

                ' Static test: GammaB is 2.0, 2.5 and about 2.222 for Low, Typ and High, while
                ' GammaT goes 2.5, 2.0 and about 1.667.
                Case 1
                    i = 0
                    Do
                        P(i).Name = "Static Test"
                        P(i).PileType = -1
                        k = 0
                        P(i).PileRcombs(k).NameR = "Low"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.5
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "Typ"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.5
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "High"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.45
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.6
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        i += 1
                    Loop Until i > 3

                ' Dynamic analysis switches PileType to 0. GammaB matches static analysis, while
                ' GammaT runs 2.5, 2.0 and about 1.818.
                Case 2
                    i = 0
                    Do
                        P(i).Name = "Dynamic analysis"
                        P(i).PileType = 0
                        k = 0
                        P(i).PileRcombs(k).NameR = "Low"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.35
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "Typ"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.5
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "High"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.45
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.55
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        i += 1
                    Loop Until i > 3

                ' Dynamic test: Low has about 2.222 on GammaB and GammaS and 2.5 on GammaT and
                ' GammaST; Typ is 2.0 on all four, and High about 1.818 on all four.
                Case 3
                    i = 0
                    Do
                        P(i).Name = "Dynamic test"
                        P(i).PileType = 0
                        k = 0
                        P(i).PileRcombs(k).NameR = "Low"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.45
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.4
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "Typ"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.5
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.5
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        k = k + 1
                        P(i).PileRcombs(k).NameR = "High"
                        P(i).PileRcombs(k).GammaB = 1.0 / 0.55
                        P(i).PileRcombs(k).GammaS = P(i).GammaB(k)
                        P(i).PileRcombs(k).GammaT = 1.0 / 0.55
                        P(i).PileRcombs(k).GammaST = P(i).GammaT(k)
                        i += 1
                    Loop Until i > 3
            End Select

        End Sub

        ''' <summary>
        ''' Scales every Gamma of every combination in this set by m in place, leaving NameR alone.
        ''' Calling twice with 1.5 multiplies by 2.25 in total.
        ''' </summary>
        Public Sub MultiplyFactors(ByRef m As Double)

            For Each p As PileRComb In PileRcombs
                p.MultiplyBy(m)
            Next

        End Sub

        ''' <summary>
        ''' Does nothing for a Nothing list and otherwise scales each set in order. For example, m =
        ''' 2 turns the EC7 driven R4 GammaST of 1.6 into 3.2. Each entry's PileRcombs must be
        ''' non-null.
        ''' </summary>
        Public Shared Sub MultiplyListByFactors(ByRef L As List(Of PileResistanceFactors), ByRef m As Double)

            If L Is Nothing Then Exit Sub

            For i As Integer = 0 To L.Count - 1
                L(i).MultiplyFactors(m)
            Next

        End Sub

        ''' <summary>
        ''' Positional accessors over PileRcombs; an index outside 0 to Count - 1 throws from the
        ''' list. WriteToXML and the CSA defaults use them to read values back.
        ''' </summary>
        Public Function NameR(ByRef i As Integer) As String
            Return PileRcombs(i).NameR
        End Function

        Public Function GammaB(ByRef i As Integer) As Double
            Return PileRcombs(i).GammaB
        End Function

        Public Function GammaS(ByRef i As Integer) As Double
            Return PileRcombs(i).GammaS
        End Function

        Public Function GammaT(ByRef i As Integer) As Double
            Return PileRcombs(i).GammaT
        End Function

        ''' <summary>
        ''' Unlike the other accessors, this index arrives as Object and is converted to Integer
        ''' when the list is indexed, so a value that cannot convert fails at runtime.
        ''' </summary>
        Public Function GammaST(ByRef i As Object) As Double
            Return PileRcombs(i).GammaST
        End Function

    End Class

    ''' <summary>
    ''' One combination: a label and four Gamma factors. Its writer and reader use the same element
    ''' names as the parent's inline writer and reader, so either output can be read back by
    ''' ReadFromXML.
    ''' </summary>
    Public Class PileRComb

        Public NameR As String 'Name
        Public GammaB As Double 'Gamma Base
        Public GammaS As Double 'Gamma Skin
        Public GammaT As Double
        Public GammaST As Double

        Public Sub New()
            GammaB = 1.0
            GammaS = 1.0
            GammaT = 1.0
            GammaST = 1.0
        End Sub


        ''' <summary>
        ''' Writes a standalone PileRcomb element with the given ID in the layout ReadFromXML
        ''' expects. The numbers pass through culture-dependent string conversion.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As Integer)

            x.WriteStartElement("PileRcomb")

            x.WriteAttributeString("ID", ID)
            x.WriteElementString("NameR", NameR)
            x.WriteElementString("GammaB", GammaB)
            x.WriteElementString("GammaS", GammaS)
            x.WriteElementString("GammaT", GammaT)
            x.WriteElementString("GammaST", GammaST)

            x.WriteEndElement()

        End Sub

        Public Function Clone() As PileRComb

            Dim s As New PileRComb
            ' MemberwiseClone copies the four Doubles and the string reference. Strings are
            ' immutable and the rest are values, so changing the copy's Gammas leaves the original
            ' unchanged.
            s = Me.MemberwiseClone
            Return s

        End Function

        ''' <summary>
        ''' Multiplies all four Gammas by m. An m of 0 zeroes them, and the old values come back
        ''' only by multiplying by 1 / m.
        ''' </summary>
        Public Sub MultiplyBy(ByRef m As Double)

            GammaB *= m
            GammaS *= m
            GammaT *= m
            GammaST *= m

        End Sub


        ''' <summary>
        ''' Takes the child nodes of one PileRcomb element, not the element itself. Unlisted names
        ''' are ignored and absent ones leave current values, so a fresh instance keeps its 1.0
        ''' defaults. CDbl throws on text that is not a number in the current culture.
        ''' </summary>
        Public Sub ReadXML(ByRef x1 As Xml.XmlNodeList)


            For Each node As Xml.XmlNode In x1
                Select Case node.LocalName
                    Case "NameR"
                        NameR = node.InnerText
                    Case "GammaB"
                        GammaB = CDbl(node.InnerText)
                    Case "GammaS"
                        GammaS = CDbl(node.InnerText)
                    Case "GammaT"
                        GammaT = CDbl(node.InnerText)
                    Case "GammaST"
                        GammaST = CDbl(node.InnerText)

                End Select
            Next

        End Sub


    End Class


End Module
