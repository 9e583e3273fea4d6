''' <summary>
''' Holds three reinforcement material types (steel strips, geogrids and geotextiles) plus a set of
''' geotextile reduction factors, and moves lists of them to and from a delimited text format and
''' XML. Each list writer emits a start-marker line, the last index (Count - 1) and one record line
''' per item, then an end-marker line. Each list reader walks the same layout by passing one string
''' e and one position n through every call, so each item's FromString continues where the previous
''' one stopped and reads its fields in the order its ToString wrote them. XML uses the same split:
''' shared WriteXMLlist and ReadXMLlist wrap the per-item WriteToXML and ReadXML, keyed by element
''' names. Each class also builds a header-plus-rows string table for reports, converts its units in
''' place, and copies its values into another instance; Geotextile also keeps a shared counter for
''' tags that later find items in a list.
''' </summary>
Module MOD_Geogrids

    ''' <summary>
    ''' Replaces the contents of SS with what SteelStripsToString wrote. The first call consumes the
    ''' start marker, the second returns the stored last index, and the final call consumes the end
    ''' marker. A stored 2 creates three strips (i = 0..2); a stored -1 leaves SS empty.
    ''' </summary>
    Sub SteelStripsFromString(ByRef e As String, ByRef SS As List(Of SteelStrip), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)

        Dim i As Integer, nG As Integer
        GetTextToCharNew(e, n)
        ' The stored value is Count - 1, not Count, so the loop bound is used directly as the last
        ' index.
        nG = GetTextToCharNew(e, n)
        ' Clearing before the loop keeps SS(i) aligned with the item just added, because each
        ' strip is appended and then filled through its index.
        SS.Clear()
        If (nG >= 0) Then
            For i = 0 To nG
                SS.Add(New SteelStrip())
                SS(i).FromString(e, n, DIVS, MyVER)
            Next i
        End If
        GetTextToCharNew(e, n)
    End Sub
    ''' <summary>
    ''' Writes the block that SteelStripsFromString reads: marker line, last index, one line per
    ''' strip, marker line. e0 starts as Nothing, which VB concatenation treats as an empty string.
    ''' </summary>
    Function SteelStripsToString(ByRef SS As List(Of SteelStrip), ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer, nG As Integer, e0 As String
        e0 += "*START DATA FOR ADDITIONAL STEEL STRIP" & vbCrLf
        ' If SS is Nothing, reading Count throws and nG becomes -1, so an empty block is still
        ' written and the reader still finds both markers.
        Try
            nG = SS.Count - 1
        Catch ex As Exception
            nG = -1
        End Try
        e0 += nG & vbCrLf
        If (nG >= 0) Then
            For i = 0 To nG
                e0 += SS(i).ToString(DIVS, MyVER)
            Next i
        End If
        e0 += "*END DATA FOR ADDITIONAL STEEL STRIP" & vbCrLf
        SteelStripsToString = e0
    End Function
    ''' <summary>
    ''' Same layout and cursor handling as SteelStripsFromString, applied to geogrids; SS is
    ''' cleared, so earlier contents are discarded.
    ''' </summary>
    Sub GeoGridsFromString(ByRef e As String, ByRef SS As List(Of GeoGrid), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)

        Dim i As Integer, nG As Integer
        GetTextToCharNew(e, n)
        nG = GetTextToCharNew(e, n)
        SS.Clear()
        If (nG >= 0) Then
            For i = 0 To nG
                SS.Add(New GeoGrid())
                SS(i).FromString(e, n, DIVS, MyVER)
            Next i
        End If
        GetTextToCharNew(e, n)
    End Sub
    ''' <summary>
    ''' Same block structure as SteelStripsToString, with geogrid markers; a Nothing list is written
    ''' as last index -1.
    ''' </summary>
    Function GeoGridsToString(ByRef SS As List(Of GeoGrid), ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer, nG As Integer, e0 As String
        e0 += "*START DATA FOR ADDITIONAL GEOGRID" & vbCrLf
        Try
            nG = SS.Count - 1
        Catch ex As Exception
            nG = -1
        End Try
        e0 += nG & vbCrLf
        If (nG >= 0) Then
            For i = 0 To nG
                e0 += SS(i).ToString(DIVS, MyVER)
            Next i
        End If
        e0 += "*END DATA FOR ADDITIONAL GEOGRID" & vbCrLf
        GeoGridsToString = e0
    End Function


    ''' <summary>
    ''' Same layout as the other list readers. Items are built with Geotextile(False), so strips
    ''' read from text get no tag and keep TAG empty.
    ''' </summary>
    Sub GeoTextilesFromString(ByRef e As String, ByRef SS As List(Of Geotextile), ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)

        Dim i As Integer, nG As Integer
        GetTextToCharNew(e, n)
        nG = GetTextToCharNew(e, n)
        SS.Clear()
        If (nG >= 0) Then
            For i = 0 To nG
                SS.Add(New Geotextile(False))
                SS(i).FromString(e, n, DIVS, MyVER)
            Next i
        End If
        GetTextToCharNew(e, n)
    End Sub
    ''' <summary>
    ''' Geotextile counterpart of the other list writers. A TAG is not part of the text record, so
    ''' tags only survive through the XML path.
    ''' </summary>
    Function GeoTextilesToString(ByRef SS As List(Of Geotextile), ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer, nG As Integer, e0 As String
        e0 += "*START DATA FOR ADDITIONAL GEOTEXTILE" & vbCrLf
        Try
            nG = SS.Count - 1
        Catch ex As Exception
            nG = -1
        End Try
        e0 += nG & vbCrLf
        If (nG >= 0) Then
            For i = 0 To nG
                e0 += SS(i).ToString(DIVS, MyVER)
            Next i
        End If
        e0 += "*END DATA FOR ADDITIONAL GEOTEXTILE" & vbCrLf
        GeoTextilesToString = e0
    End Function

    ''' <summary>
    ''' Steel reinforcement section whose area depends on SteelStripType. Grids use Anet and bar
    ''' diameter R.D; smooth and ribbed strips use Ac and thickness Ec, including when corrosion
    ''' loss is applied.
    ''' </summary>
    Public Class SteelStrip
        Public SteelStripType As Integer
        ''' <summary>
        ''' Only whether the type is TypeSteelGrid is stored in the text format; XML stores the full
        ''' integer in SteelStripType.
        ''' </summary>
        Public Const TypeSteelGrid As Integer = 0
        Public Const TypeSmoothSteelStrips As Integer = 1
        Public Const TypeRibbedSteelStrips As Integer = 2
        Public Name As String
        Public b, Ec As Double
        Public Ac, Anet As Double ' Area x unit width (1m or 1 ft)
        Public St As Double ' width perpendicular to the block
        Public R As Rebar
        Public N_of_bars As Integer, Fy As Double
        Public Rebar_mat_index As Integer

        Public E As Double
        ''' <summary>
        ''' Defaults give a ribbed strip with one bar, material index 1 and a zero bar diameter.
        ''' With that diameter, GetAreaWithLoss returns 0 if the type is changed to grid.
        ''' </summary>
        Sub New()
            SteelStripType = TypeRibbedSteelStrips
            Name = "Steel Strip"
            b = 2.0
            Ec = 0.25
            Ac = 0.5
            Anet = 0.5
            SteelStripType = TypeRibbedSteelStrips
            N_of_bars = 1
            R.D = 0 : R.Name = " "
            Rebar_mat_index = 1
            Fy = 60.0
            St = 6.0
            E = 29000.0
        End Sub ' New
        ''' <summary>
        ''' Returns a string table with six rows; column 0 holds the headers and column k holds the
        ''' k-th strip of L.
        ''' </summary>
        Public Shared Function GenerateTable(ByRef MyI As ProjectInformation, ByRef L As List(Of SteelStrip)) As String(,)
            Return GenerateTable_Table(MyI, L)
        End Function
        ' GenerateTable(i, j) = v in the body indexes the table held in the local GenerateTable.
        Private Shared Function GenerateTable_Table(ByRef MyI As ProjectInformation, ByRef L As List(Of SteelStrip)) As String(,)
            Dim GenerateTable As String(,)
            Dim n As Integer = L.Count
            ' New String(5, n) gives indices 0..5 by 0..n, so there are n + 1 columns for the
            ' header plus n strips. An empty list yields a header-only table.
            GenerateTable = New String(5, n) {}
            Dim i As Integer = 0
            GenerateTable(0, i) = "Section"
            GenerateTable(1, i) = "Type"
            GenerateTable(2, i) = "Fy (" & MyI.UnitFy & ")"
            GenerateTable(3, i) = "Width b(" & MyI.UnitD & ")"
            GenerateTable(4, i) = "t (" & MyI.UnitD & ")"
            GenerateTable(5, i) = "A (" & MyI.UnitD & "2)"
            For Each X As SteelStrip In L
                i += 1
                GenerateTable(0, i) = X.Name
                ' The area shown follows GetArea: Anet for grids and Ac for both strip kinds. A
                ' type outside the three constants leaves the Type and A cells as Nothing.
                Select Case X.SteelStripType
                    Case TypeSteelGrid
                        GenerateTable(1, i) = "Grid"
                        GenerateTable(5, i) = Math.Round(X.Anet, MyI.RoundA)
                    Case TypeSmoothSteelStrips
                        GenerateTable(1, i) = "Smooth strip"
                        GenerateTable(5, i) = Math.Round(X.Ac, MyI.RoundA)
                    Case TypeRibbedSteelStrips
                        GenerateTable(1, i) = "Ribbed strip"
                        GenerateTable(5, i) = Math.Round(X.Ac, MyI.RoundA)
                End Select
                ' The Fy column comes from the shared material table Project3D.RebarSteel at
                ' Rebar_mat_index, not from the strip's own Fy field. The index must be valid for
                ' that table.
                GenerateTable(2, i) = Math.Round(Project3D.RebarSteel(X.Rebar_mat_index).Fb, MyI.RoundF)
                GenerateTable(3, i) = Math.Round(X.b, MyI.RoundDX)
                GenerateTable(4, i) = Math.Round(X.Ec, MyI.RoundDX)
            Next
            Return GenerateTable
        End Function

        ''' <summary>
        ''' Writes the 13 fields numbered 0..12, joined by D and ending with vbCrLf instead of D.
        ''' FromString must read them in exactly this order.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String

            ' An empty name is replaced by a space so the first field is never an empty token.
            ' Note that this changes the object's own Name.
            If (Name = "") Then Name = " "
            ToString = ""
            ToString += Name & D ' 0
            ToString += b & D ' 1
            ToString += Ec & D ' 2
            ToString += Ac & D ' 3
            ToString += Anet & D ' 4
            ' Field 5 is a Boolean, so smooth and ribbed strips write the same value here.
            ToString += Is_SteelGrid() & D ' 5
            ToString += CStr(N_of_bars) & D ' 6
            ToString += R.D & D ' 7
            ToString += CStr(Rebar_mat_index) & D ' 8
            ToString += Fy & D ' 9
            ToString += R.Name & D ' 10
            ToString += St & D ' 11
            ToString += E & vbCrLf ' 12
        End Function
        ''' <summary>
        ''' Reads the fields in ToString's order, advancing nST after each token. CDbl and the
        ''' implicit conversions throw if a token is not numeric.
        ''' </summary>
        Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Name = GetTextToCharNew(e1, nST, D)
            b = CDbl(GetTextToCharNew(e1, nST, D))
            Ec = CDbl(GetTextToCharNew(e1, nST, D))
            Ac = CDbl(GetTextToCharNew(e1, nST, D))
            Anet = CDbl(GetTextToCharNew(e1, nST, D))
            Dim x1 As New Boolean
            x1 = CBool(GetTextToCharNew(e1, nST, D))
            ' A False flag leaves SteelStripType unchanged. On a freshly constructed strip, as the
            ' list reader uses, that is TypeRibbedSteelStrips, so a smooth strip reads back as
            ' ribbed.
            If (x1) Then SteelStripType = TypeSteelGrid
            N_of_bars = GetTextToCharNew(e1, nST, D)
            R.D = GetTextToCharNew(e1, nST, D)
            Rebar_mat_index = GetTextToCharNew(e1, nST, D)
            Fy = GetTextToCharNew(e1, nST, D)
            R.Name = GetTextToCharNew(e1, nST, D)
            St = GetTextToCharNew(e1, nST, D)
            ' The last field is read without the delimiter argument, because ToString ends the
            ' record with vbCrLf rather than D.
            E = GetTextToCharNew(e1, nST)

        End Sub
        ''' <summary>
        ''' Loads the next line from the open file number nFILE and restores the line break that
        ''' LineInput strips. n is set to 0 so the next parse starts at the beginning of the new
        ''' line.
        ''' </summary>
        Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub


        ''' <summary>
        ''' Scales the lengths by U.Dx, the areas by U.A, E by U.E and Fy by U.fc. Calling it twice
        ''' applies the factors twice.
        ''' </summary>
        Sub ModifyUnits_SteelStrip(ByVal U As UnitConversion, ByVal DoRound As Boolean)
            R.D *= U.Dx
            St *= U.Dx
            b *= U.Dx
            Ec *= U.Dx
            Ac *= U.A
            Anet *= U.A
            E *= U.E
            Fy *= U.fc
            ' Only some converted fields are rounded: b and Ec are scaled above but keep full
            ' precision.
            If (DoRound) Then
                R.D = Math.Round(R.D, U.rD)
                St = Math.Round(St, U.rD)
                Ac = Math.Round(Ac, U.rA)
                Anet = Math.Round(Anet, U.rA)
                E = Math.Round(E, U.rE)
                Fy = Math.Round(Fy, U.rfc)
            End If
        End Sub

        ''' <summary>
        ''' Copies values into an existing instance S2 field by field, so S2 must not be Nothing.
        ''' The R parts are assigned one at a time rather than through R itself.
        ''' </summary>
        Sub Copy(ByRef S2 As SteelStrip)
            S2.Name = Name
            S2.b = b
            S2.Ec = Ec
            S2.Ac = Ac
            S2.Anet = Anet
            S2.N_of_bars = N_of_bars
            S2.Rebar_mat_index = Rebar_mat_index
            S2.Fy = Fy
            S2.R.D = R.D
            S2.R.Name = R.Name
            S2.St = St
            S2.E = E
            S2.SteelStripType = SteelStripType
        End Sub
        ''' <summary>
        ''' Writes a list element carrying the ID attribute, with one child per strip whose ID is
        ''' its position 0, 1, 2, and so on. A Nothing list produces an empty element.
        ''' </summary>
        Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of SteelStrip),
       ByRef ID As String,
       Optional ByRef GENNAME As String = "SteelStripList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If (Not L Is Nothing) Then
                ' Starting at -1 and incrementing before each use makes the first strip's ID 0.
                Dim i As Integer = -1
                For Each X As SteelStrip In L
                    i += 1
                    X.WriteToXML(w, i, "SteelStrip")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Builds the list from the child nodes of a list element. Only elements named SteelStrip
        ''' become items, and any other node is skipped.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SteelStrip))
            If (L Is Nothing) Then L = New List(Of SteelStrip)
            ' Clearing happens after the Nothing check, so a caller passing Nothing receives a new
            ' empty list through the ByRef parameter.
            L.Clear()
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "SteelStrip"
                        Dim S As New SteelStrip()
                        S.ReadXML(W.ChildNodes)
                        L.Add(S)
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes one element per field. Numeric and Boolean values are converted to text
        ''' implicitly, and ReadXML converts them back.
        ''' </summary>
        Sub WriteToXML(ByRef w As Xml.XmlWriter,
       ByRef ID As String,
       Optional ByRef GENNAME As String = "SteelStrip")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("b", b)
            w.WriteElementString("Ec", Ec)
            w.WriteElementString("Ac", Ac)
            w.WriteElementString("Anet", Anet)
            w.WriteElementString("Is_SteelGrid", Is_SteelGrid())
            w.WriteElementString("N_of_bars", N_of_bars)
            w.WriteElementString("Rebar_mat_index", Rebar_mat_index)
            w.WriteElementString("Is_SteelGrid", Is_SteelGrid())
            w.WriteElementString("Fy", Fy)
            w.WriteElementString("R.D", R.D)
            w.WriteElementString("R.Name", R.Name)
            w.WriteElementString("St", St)
            w.WriteElementString("E", E)
            ' ReadXML restores the type from this element, not from Is_SteelGrid, so all three
            ' strip kinds round-trip through XML.
            w.WriteElementString("SteelStripType", SteelStripType)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns each known child element to its field through implicit conversion from text.
        ''' Missing elements keep constructor defaults, and unknown names such as Is_SteelGrid are
        ''' ignored.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "Name" : Name = W.InnerText
                    Case "b" : b = W.InnerText
                    Case "Ec" : Ec = W.InnerText
                    Case "Ac" : Ac = W.InnerText
                    Case "Anet" : Anet = W.InnerText
                    Case "N_of_bars" : N_of_bars = W.InnerText
                    Case "Rebar_mat_index" : Rebar_mat_index = W.InnerText
                    Case "Fy" : Fy = W.InnerText
                    Case "R.D" : R.D = W.InnerText
                    Case "R.Name" : R.Name = W.InnerText
                    Case "St" : St = W.InnerText
                    Case "E" : E = W.InnerText
                    Case "SteelStripType" : SteelStripType = W.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Returns the uncorroded area: Anet for a grid, Ac for both strip types.
        ''' </summary>
        Function GetArea() As Double
            If (Is_SteelGrid()) Then
                GetArea = Anet
            Else
                GetArea = Ac
            End If

        End Function
        ''' <summary>
        ''' For a grid, the area is scaled by the ratio of squared diameters after losing tLoss on
        ''' each side. With R.D = 0.5 and tLoss = 0.05: 0.4² / 0.5² = 0.64, so Anet 0.5 gives 0.32.
        ''' A strip scales Ac by the remaining thickness: with Ec = 0.25 and tLoss = 0.05, 0.5 ×
        ''' 0.15 / 0.25 = 0.3.
        ''' </summary>
        Function GetAreaWithLoss(ByRef tLoss As Double) As Double
            Dim t As Double, dt As Double
            If (Is_SteelGrid()) Then
                t = R.D ^ 2
                dt = Math.Max(R.D - 2 * tLoss, 0) ^ 2
                ' Checking dt before dividing also covers R.D = 0, where t is 0 too; the result is
                ' then 0 instead of a division by zero.
                If (dt <= 0) Then
                    GetAreaWithLoss = 0
                Else
                    Dim gg = dt / t
                    GetAreaWithLoss = Anet * gg
                End If
            Else
                Dim dt1 As Double = Math.Max(Ec - 2 * tLoss, 0)
                ' Loss of the whole thickness, or Ec = 0, gives 0 before the division by Ec is
                ' reached.
                If (dt1 <= 0) Then
                    GetAreaWithLoss = 0
                Else
                    GetAreaWithLoss = Ac * dt1 / Ec
                End If
            End If
        End Function
        ''' <summary>
        ''' Same arithmetic as the two-argument overload, but each intermediate value is also added
        ''' to MyXML as a report line. Areas are rounded to iRR places only for display; the
        ''' returned value is unrounded.
        ''' </summary>
        Function GetAreaWithLoss(ByRef tLoss As Double, ByRef MyXML As MyXML_Result, ByRef iRR As Integer) As Double
            Dim t As Double, dt As Double
            If (Is_SteelGrid()) Then
                t = R.D ^ 2
                ' The report shows the diameter term rounded to 4 places. The computation uses
                ' R.D² without the π/4 factor, and that factor cancels in the ratio dt / t.
                MyXML.Add_TwoParameterFractionExtended("A", "o", GREEK_PI & " D", "bar", "2", "4", "", "", Math.Round(t, 4), " initial bar area")
                dt = Math.Max(R.D - 2 * tLoss, 0) ^ 2
                MyXML.Add_TwoParameterFractionExtended("A", "t", GREEK_PI & " (D.bar - t.loss)", "", "2", "4", "", "", Math.Round(dt, 4), " final bar area")
                If (dt <= 0) Then
                    MyXML.Add_SimpleText("Warning: All section lost due to corrosion structure collapse.")
                    GetAreaWithLoss = 0
                Else
                    Dim gg = dt / t
                    Dim ad1 As Double = Anet * gg
                    MyXML.Add_FractionTwoByOne("A", "st.des", "", "A", "t", "A", "net", "", "A", "o", "", Math.Round(ad1, iRR), " adjusted area for corrosion loss")
                    GetAreaWithLoss = ad1
                End If
            Else
                ' dt1 is clamped at 0, so the reported final thickness is never negative even when
                ' 2·tLoss exceeds Ec.
                Dim dt1 As Double = Math.Max(Ec - 2 * tLoss, 0)
                MyXML.Add_TwoParameterSubtract("t", "final", "t", "initial", "2 t", "loss", Math.Round(dt1, iRR), " final strip thickness")
                If (dt1 <= 0) Then
                    MyXML.Add_SimpleText("Warning: All section lost due to corrosion structure collapse.")
                    GetAreaWithLoss = 0
                Else
                    Dim gg As Double = Ac * dt1 / Ec
                    MyXML.Add_FractionTwoByOne("A", "st.des", "", "t", "final", "A", "c", "", "t", "initial", "", Math.Round(gg, iRR), " adjusted area for corrosion loss")
                    GetAreaWithLoss = gg
                End If
            End If
        End Function

        ''' <summary>
        ''' Grid and non-grid are the only cases the area methods distinguish, so smooth and ribbed
        ''' strips are computed the same way.
        ''' </summary>
        Function Is_SteelGrid() As Boolean

            If (SteelStripType = TypeSteelGrid) Then
                Is_SteelGrid = True
            Else
                Is_SteelGrid = False
            End If
        End Function
    End Class

    ''' <summary>
    ''' Geogrid record holding dimensional, weight, polymer and strength data; ULS and J are the
    ''' values shown in reports and converted as force per length.
    ''' </summary>
    Public Class GeoGrid
        Public Name As String
        Public LL, LW As Double
        Public AL, AT, WLR, WTR, TJ, TLR, TTR As Double
        Public Is_Unixial As Boolean
        Public carbon As Double
        Public Uweight As Double
        Public Polymer As String
        Public Rweight As Double
        Public Jstr As Double
        Public ULS As Double
        ''' <summary>
        ''' The initializer and the constructor both give J a value of 250, but FromString then sets
        ''' J to 20.0, so a geogrid read from text does not keep 250.
        ''' </summary>
        Public J As Double = 250

        Sub New()
            Name = "Geogrid"
            LL = 0.0 : LW = 0.0 : AL = 0.0 : AT = 0.0
            WLR = 0.0 : WTR = 0.0 : TJ = 0.0 : TLR = 0.0 : TTR = 0.0
            Is_Unixial = False : carbon = 0.0 : Uweight = 0.0
            Polymer = " " : Rweight = 0.0 : Jstr = 0.0 : ULS = 0.0
            J = 250.0
        End Sub
        ''' <summary>
        ''' Returns a four-row table with headers in column 0 and one column per geogrid, sized 0..3
        ''' by 0..Count like the steel strip table.
        ''' </summary>
        Public Shared Function GenerateTable(ByRef MyI As ProjectInformation, ByRef L As List(Of GeoGrid)) As String(,)
            Return GenerateTable_Table(MyI, L)
        End Function
        ' GenerateTable(i, j) = v in the body indexes the table held in the local GenerateTable.
        Private Shared Function GenerateTable_Table(ByRef MyI As ProjectInformation, ByRef L As List(Of GeoGrid)) As String(,)
            Dim GenerateTable As String(,)
            Dim n As Integer = L.Count
            GenerateTable = New String(3, n) {}
            Dim i As Integer = 0
            GenerateTable(0, i) = "Section"
            GenerateTable(1, i) = "Uniaxial"
            GenerateTable(2, i) = "ULS (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            GenerateTable(3, i) = "J (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            For Each X As GeoGrid In L
                i += 1
                GenerateTable(0, i) = X.Name
                GenerateTable(1, i) = "Yes"
                If (X.Is_Unixial = False) Then
                    GenerateTable(1, i) = "No"
                End If
                ' ULS and J are shown with one more decimal place than MyI.RoundF.
                GenerateTable(2, i) = Math.Round(X.ULS, MyI.RoundF + 1)
                GenerateTable(3, i) = Math.Round(X.J, MyI.RoundF + 1)
            Next
            Return GenerateTable
        End Function
        ''' <summary>
        ''' Writes 17 fields; J is not part of the text record, which is why FromString assigns it a
        ''' fixed value.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            If (Name = "") Then Name = " "
            ToString = ""
            ToString += Name & D
            ToString += LL & D
            ToString += LW & D
            ToString += AL & D
            ToString += AT & D
            ToString += WLR & D
            ToString += WTR & D
            ToString += TJ & D

            ToString += TLR & D
            ToString += TTR & D

            ToString += Is_Unixial & D
            ToString += carbon & D
            ToString += Uweight & D
            ToString += Polymer & D
            ToString += Rweight & D
            ToString += Jstr & D
            ToString += ULS & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the 17 fields in ToString order. The final ULS token is read without the delimiter
        ''' because the record ends with vbCrLf.
        ''' </summary>
        Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Name = GetTextToCharNew(e1, nST, D)
            LL = CDbl(GetTextToCharNew(e1, nST, D))
            LW = CDbl(GetTextToCharNew(e1, nST, D))
            AL = CDbl(GetTextToCharNew(e1, nST, D))
            AT = CDbl(GetTextToCharNew(e1, nST, D))
            WLR = CDbl(GetTextToCharNew(e1, nST, D))
            WTR = CDbl(GetTextToCharNew(e1, nST, D))
            TJ = CDbl(GetTextToCharNew(e1, nST, D))
            TLR = CDbl(GetTextToCharNew(e1, nST, D))
            TTR = CDbl(GetTextToCharNew(e1, nST, D))
            Is_Unixial = CBool(GetTextToCharNew(e1, nST, D))
            carbon = CDbl(GetTextToCharNew(e1, nST, D))
            Uweight = CDbl(GetTextToCharNew(e1, nST, D))
            Polymer = GetTextToCharNew(e1, nST, D)
            Rweight = CDbl(GetTextToCharNew(e1, nST, D))
            Jstr = CDbl(GetTextToCharNew(e1, nST, D))
            ULS = CDbl(GetTextToCharNew(e1, nST))
            ' J is not stored in the text record, so every geogrid read here gets this fixed value
            ' regardless of what was saved.
            J = 20.0
        End Sub
        Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub
        ''' <summary>
        ''' LL and LW are scaled by U.L, the section dimensions by U.Dx, Uweight by U.S, and ULS and
        ''' J as force per length. carbon, Rweight and Jstr are left as they are.
        ''' </summary>
        Sub ModifyUnits_GeoGrid(ByVal U As UnitConversion, ByVal DoRound As Boolean)
            LL *= U.L
            LW *= U.L
            AL *= U.Dx
            AT *= U.Dx
            WLR *= U.Dx
            WTR *= U.Dx
            TJ *= U.Dx
            TLR *= U.Dx
            TTR *= U.Dx
            Uweight *= U.S
            ULS *= U.F / U.L
            J *= U.F / U.L
            If (DoRound) Then
                LL = Math.Round(LL, U.rL)
                LW = Math.Round(LW, U.rL)
                AL = Math.Round(AL, U.rD)
                AT = Math.Round(AT, U.rD)
                WLR = Math.Round(WLR, U.rD)
                WTR = Math.Round(WTR, U.rD)
                TJ = Math.Round(TJ, U.rD)
                TLR = Math.Round(TLR, U.rD)
                TTR = Math.Round(TTR, U.rD)
                Uweight = Math.Round(Uweight, U.rS)
                ' ULS keeps one more decimal than U.rF, and J two more.
                ULS = Math.Round(ULS, U.rF + 1)


                J = Math.Round(J, U.rF + 2)

            End If
        End Sub

        ''' <summary>
        ''' Copies every field, including J, into the existing instance G2, which must already
        ''' exist.
        ''' </summary>
        Sub Copy(ByRef G2 As GeoGrid)
            G2.Name = Name

            G2.LL = LL
            G2.LW = LW
            G2.AL = AL
            G2.AT = AT
            G2.WLR = WLR
            G2.WTR = WTR
            G2.TJ = TJ
            G2.TLR = TLR
            G2.TTR = TTR
            G2.Is_Unixial = Is_Unixial
            G2.carbon = carbon
            G2.Uweight = Uweight
            G2.Polymer = Polymer
            G2.Rweight = Rweight
            G2.Jstr = Jstr
            G2.ULS = ULS
            G2.J = J
        End Sub
        ''' <summary>
        ''' Same element layout as SteelStrip.WriteXMLlist, with each geogrid written under the name
        ''' GeoGrid and its list index as ID.
        ''' </summary>
        Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of GeoGrid),
        ByRef ID As String,
        Optional ByRef GENNAME As String = "GeoGridList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If (Not L Is Nothing) Then
                Dim i As Integer = -1
                For Each X As GeoGrid In L
                    i += 1
                    X.WriteToXML(w, i, "GeoGrid")

                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the contents of L with one new GeoGrid per child element named GeoGrid; any
        ''' other node is ignored.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of GeoGrid))
            If (L Is Nothing) Then L = New List(Of GeoGrid)
            L.Clear()
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "GeoGrid"
                        Dim S As New GeoGrid()
                        S.ReadXML(W.ChildNodes)
                        L.Add(S)
                End Select
            Next
        End Sub
        Sub WriteToXML(ByRef w As Xml.XmlWriter,
       ByRef ID As String,
       Optional ByRef GENNAME As String = "GeoGrid")
            ' Unlike the text format, XML includes J, so a geogrid's J survives an XML round trip.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            w.WriteElementString("LL", LL)
            w.WriteElementString("LW", LW)
            w.WriteElementString("AL", AL)
            w.WriteElementString("AT", AT)
            w.WriteElementString("WLR", WLR)
            w.WriteElementString("WTR", WTR)
            w.WriteElementString("TJ", TJ)
            w.WriteElementString("TLR", TLR)
            w.WriteElementString("TTR", TTR)
            w.WriteElementString("Is_Unixial", Is_Unixial)
            w.WriteElementString("carbon", carbon)
            w.WriteElementString("Uweight", Uweight)
            w.WriteElementString("Polymer", Polymer)
            w.WriteElementString("Rweight", Rweight)
            w.WriteElementString("Jstr", Jstr)
            w.WriteElementString("ULS", ULS)
            w.WriteElementString("J", J)

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields without a matching element keep their defaults, so J stays 250 when an older file
        ''' has no J element.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "Name" : Name = W.InnerText
                    Case "LL" : LL = W.InnerText
                    Case "LW" : LW = W.InnerText
                    Case "AL" : AL = W.InnerText
                    Case "AT" : AT = W.InnerText
                    Case "WLR" : WLR = W.InnerText
                    Case "WTR" : WTR = W.InnerText
                    Case "TJ" : TJ = W.InnerText
                    Case "TLR" : TLR = W.InnerText
                    Case "TTR" : TTR = W.InnerText
                    Case "Is_Unixial" : Is_Unixial = W.InnerText
                    Case "carbon" : carbon = W.InnerText
                    Case "Uweight" : Uweight = W.InnerText
                    Case "Polymer" : Polymer = W.InnerText
                    Case "Rweight" : Rweight = W.InnerText
                    Case "Jstr" : Jstr = W.InnerText
                    Case "ULS" : ULS = W.InnerText
                    Case "J" : J = W.InnerText
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Geotextile record with tensile strengths in two directions plus creep. An optional TAG
    ''' identifies a specific instance within a list, and ReturnFromTag and ReturnIndexFromTag
    ''' search by it.
    ''' </summary>
    Public Class Geotextile

        Public Name As String
        Public LL, LW As Double
        ' AL, AT: information of geotextiles stored in files provided by the manufacturer does not provide these values
        Public Uweight As Double
        Public Polymer As String

        Public Strain As Double
        Public Creep As Double
        Public LTS As Double 'longitudinal direction
        Public TTS As Double 'transverse direction
        Public J As Double = 250 ' = 1675 lb/in or 1675/100/2.54*1000 in Mg/s2 or ton/s2

        Public TAG As String = "" ' tag is used to store the reference to the object
        ' used when preparing or using the geotextile list

        Public Const STRENGTH_MIN As Integer = 0
        ''' <summary>
        ''' These constants select which strength ReturnStrength returns; STRENGTH_MIN compares LTS
        ''' and TTS.
        ''' </summary>
        Public Const STRENGTH_LTS As Integer = 1
        Public Const STRENGTH_TTS As Integer = 2
        Public Const STRENGTH_CREEP As Integer = 3


        ''' <summary>
        ''' Shared by all instances. Starting at -1 makes the first tag end in 0, and WriteXMLlist
        ''' and ReadXMLlist save and restore the counter.
        ''' </summary>
        Public Shared NEXT_TAG_COUNTER As Integer = -1
        ''' <summary>
        ''' Increments the shared counter before building the string, so successive calls give
        ''' GTXTL_0, GTXTL_1, and so on; every call consumes a number.
        ''' </summary>
        Public Function GetNextTag() As String
            NEXT_TAG_COUNTER += 1
            GetNextTag = "GTXTL_" & NEXT_TAG_COUNTER
        End Function
        ''' <summary>
        ''' Only SetTag = True draws a tag from the shared counter. The list readers pass False, so
        ''' their items keep the empty TAG unless XML supplies one.
        ''' </summary>
        Sub New(Optional ByVal SetTag As Boolean = False)


            Name = " Geotextile "
            LL = 0.0 : LW = 0.0
            Uweight = 0.0
            Polymer = " "
            Strain = 0.0
            Creep = 0.0 : LTS = 0.0 : TTS = 0.0
            J = 250.0

            If (SetTag) Then
                TAG = GetNextTag()
            End If
        End Sub
        ''' <summary>
        ''' Returns the strength selected by one of the STRENGTH_ constants. Any other value matches
        ''' no case and leaves the function's default result of 0.
        ''' </summary>
        Function ReturnStrength(ByVal StrengthType As Integer) As Double

            Select Case StrengthType
                Case STRENGTH_MIN : ReturnStrength = Math.Min(LTS, TTS)
                Case STRENGTH_LTS : ReturnStrength = LTS
                Case STRENGTH_TTS : ReturnStrength = TTS
                Case STRENGTH_CREEP : ReturnStrength = Creep
            End Select

        End Function

        Public Shared Function GenerateTable(ByRef MyI As ProjectInformation, ByRef L As List(Of Geotextile)) As String(,)
            Return GenerateTable_Table(MyI, L)
        End Function
        ' GenerateTable(i, j) = v in the body indexes the table held in the local GenerateTable.
        Private Shared Function GenerateTable_Table(ByRef MyI As ProjectInformation, ByRef L As List(Of Geotextile)) As String(,)
            Dim GenerateTable As String(,)
            Dim n As Integer = L.Count
            ' Six rows by Count + 1 columns, with headers in column 0 and one geotextile per later
            ' column.
            GenerateTable = New String(5, n) {}
            Dim i As Integer = 0
            GenerateTable(0, i) = "Section"
            GenerateTable(1, i) = "Strain (%)"
            GenerateTable(2, i) = "Creep (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            GenerateTable(3, i) = "LTS (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            GenerateTable(4, i) = "TTS (" & MyI.UnitF & "/" & MyI.UnitL & ")"
            GenerateTable(5, i) = "J (" & MyI.UnitF & "/" & MyI.UnitL & ")"

            For Each X As Geotextile In L
                i += 1
                GenerateTable(0, i) = X.Name
                ' Strain always shows two decimals; the force-per-length columns use one more
                ' decimal than MyI.RoundF.
                GenerateTable(1, i) = Math.Round(X.Strain, 2)
                GenerateTable(2, i) = Math.Round(X.Creep, MyI.RoundF + 1)
                GenerateTable(3, i) = Math.Round(X.LTS, MyI.RoundF + 1)
                GenerateTable(4, i) = Math.Round(X.TTS, MyI.RoundF + 1)
                GenerateTable(5, i) = Math.Round(X.J, MyI.RoundF + 1)

            Next
            Return GenerateTable
        End Function

        ''' <summary>
        ''' Writes nine fields; J and TAG are not part of the text record.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            If (Name = "") Then Name = " "
            ToString = ""

            ToString += Name & D
            ToString += LL & D
            ToString += LW & D
            ToString += Uweight & D
            ToString += Polymer & D
            ToString += Strain & D
            ToString += Creep & D
            ToString += LTS & D
            ToString += TTS & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the nine fields written by ToString in the same order. J and TAG are left
        ''' untouched, so list-read items keep a J of 250 and an empty TAG.
        ''' </summary>
        Function FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Name = GetTextToCharNew(e1, nST, D)
            LL = CDbl(GetTextToCharNew(e1, nST, D))
            LW = CDbl(GetTextToCharNew(e1, nST, D))
            Uweight = CDbl(GetTextToCharNew(e1, nST, D))
            Polymer = GetTextToCharNew(e1, nST, D)
            Strain = CDbl(GetTextToCharNew(e1, nST, D))
            Creep = CDbl(GetTextToCharNew(e1, nST, D))
            LTS = CDbl(GetTextToCharNew(e1, nST, D))
            TTS = CDbl(GetTextToCharNew(e1, nST))
        End Function
        ''' <summary>
        ''' Reloads e from file number nFILE with its line break restored and resets the parse
        ''' position n to 0.
        ''' </summary>
        Sub ReadFileLineAndResetN(ByRef e As String, ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub

        ''' <summary>
        ''' Creep, LTS, TTS and J are scaled as force per length, LL and LW by U.L, and Uweight by
        ''' U.S; Strain is a percentage and is not scaled.
        ''' </summary>
        Sub ModifyUnits_Geotextile(ByVal U As UnitConversion, ByVal DoRound As Boolean)
            LL *= U.L
            LW *= U.L
            Uweight *= U.S
            Creep *= U.F / U.L
            LTS *= U.F / U.L
            TTS *= U.F / U.L
            J *= U.F / U.L
            If (DoRound) Then
                LL = Math.Round(LL, U.rL)
                LW = Math.Round(LW, U.rL)
                Uweight = Math.Round(Uweight, U.rS)
                ' Strengths keep one more decimal than U.rF and J two more, matching the geogrid
                ' rounding.
                Creep = Math.Round(Creep, U.rF + 1) : LTS = Math.Round(LTS, U.rF + 1) : TTS = Math.Round(TTS, U.rF + 1)


                J = Math.Round(J, U.rF + 2)

            End If
        End Sub

        ''' <summary>
        ''' Copies the values into G2. The tag is copied only on request, so by default the copy
        ''' keeps its own TAG and tag lookups do not confuse the two instances.
        ''' </summary>
        Sub Copy(ByRef G2 As Geotextile, Optional ByVal CopyTag As Boolean = False)
            G2.Name = Name

            G2.LL = LL
            G2.LW = LW
            G2.Uweight = Uweight
            G2.Polymer = Polymer
            G2.Strain = Strain
            G2.Creep = Creep : G2.LTS = LTS : G2.TTS = TTS
            G2.J = J
            If (CopyTag) Then
                G2.TAG = TAG
            End If
        End Sub
        ''' <summary>
        ''' Writes the shared counter ahead of the items so loading restores it, and tags issued
        ''' after a load continue from the saved count.
        ''' </summary>
        Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of Geotextile),
        ByRef ID As String,
        Optional ByRef GENNAME As String = "GeoTextileList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("NEXT_TAG_COUNTER", NEXT_TAG_COUNTER)
            If (Not L Is Nothing) Then
                Dim i As Integer = -1
                For Each X As Geotextile In L
                    i += 1
                    X.WriteToXML(w, i, "GeoTextile")
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Sets the shared counter from the saved value and appends one Geotextile per GeoTextile
        ''' element. L is not cleared here, so existing items stay ahead of the loaded ones.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of Geotextile))
            If (L Is Nothing) Then L = New List(Of Geotextile)
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "NEXT_TAG_COUNTER" : NEXT_TAG_COUNTER = W.InnerText
                    Case "GeoTextile"
                        Dim S As New Geotextile(False)
                        S.ReadXML(W.ChildNodes)
                        L.Add(S)
                End Select
            Next

        End Sub
        Sub WriteToXML(ByRef w As Xml.XmlWriter,
       ByRef ID As String,
       Optional ByRef GENNAME As String = "GeoTextile")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("LL", LL)
            w.WriteElementString("LW", LW)
            w.WriteElementString("Uweight", Uweight)
            w.WriteElementString("Polymer", Polymer)

            w.WriteElementString("Strain", Strain)
            w.WriteElementString("Creep", Creep) : w.WriteElementString("LTS", LTS) : w.WriteElementString("TTS", TTS)

            w.WriteElementString("J", J)
            ' TAG is written so that ReturnFromTag and ReturnIndexFromTag lookups still match
            ' after the list is reloaded from XML.
            w.WriteElementString("TAG", TAG)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Restores the fields and TAG from child elements; missing elements keep constructor
        ''' defaults, including an empty TAG.
        ''' </summary>
        Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each W As Xml.XmlNode In wn
                Select Case W.LocalName
                    Case "Name" : Name = W.InnerText
                    Case "LL" : LL = W.InnerText
                    Case "LW" : LW = W.InnerText
                    Case "Uweight" : Uweight = W.InnerText
                    Case "Polymer" : Polymer = W.InnerText
                    Case "Strain" : Strain = W.InnerText
                    Case "Creep" : Creep = W.InnerText
                    Case "LTS" : LTS = W.InnerText
                    Case "TTS" : TTS = W.InnerText
                    Case "J" : J = W.InnerText
                    Case "TAG" : TAG = W.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Returns the first geotextile whose TAG equals MyTag, or Nothing if L is Nothing or has
        ''' no match. An empty MyTag matches the first untagged item.
        ''' </summary>
        Shared Function ReturnFromTag(ByRef MyTag As String, ByRef L As List(Of Geotextile)) As Geotextile
            If (L Is Nothing) Then
                ReturnFromTag = Nothing
            Else
                For Each X As Geotextile In L
                    If (X.TAG = MyTag) Then
                        ReturnFromTag = X
                        Exit Function
                    End If
                Next
                ReturnFromTag = Nothing
            End If
        End Function
        ''' <summary>
        ''' Index form of ReturnFromTag: the position of the first match, or -1 when L is Nothing or
        ''' nothing matches.
        ''' </summary>
        Shared Function ReturnIndexFromTag(ByRef MyTag As String, ByRef L As List(Of Geotextile)) As Integer
            If (L Is Nothing) Then
                ReturnIndexFromTag = -1
            Else
                Dim i As Integer = -1
                For Each X As Geotextile In L
                    i += 1
                    If (X.TAG = MyTag) Then
                        ReturnIndexFromTag = i
                        Exit Function
                    End If
                Next
                ReturnIndexFromTag = -1
            End If
        End Function

    End Class
    ''' <summary>
    ''' Combines geotextile reduction factors into one multiplier, chosen by MODE.
    ''' </summary>
    Public Class GeotextileDesignFactors
        ''' <summary>
        ''' Selects how ReturnRfactor combines the factors: 0 uses only FS and 1 multiplies the five
        ''' reduction factors.
        ''' </summary>
        Public MODE As Integer

        Public FS As Double
        Public RFf As Double ' strength reducion factor for manufacturing process and polymer durability
        Public RFdm As Double ' strength reduction factor for potential mechanical daamage at installation
        Public RFamb As Double ' strength reduction factor for ambient conditions
        Public RFjoint As Double ' strength reduction factor for joints (=Tult-joint/T-ult)
        Public Rallow As Double ' allowable reduction factor for chemical instability

        Public Sub New()
            MODE = 0
            FS = 3.0
            RFf = 0.25
            RFdm = 0.5
            RFamb = 1.0
            RFjoint = 1.0
            Rallow = 0.3
        End Sub

        ''' <summary>
        ''' Mode 0 returns 1 / FS, so the default FS of 3 gives about 0.333. Mode 1 multiplies the
        ''' factors: the defaults give 0.25 × 0.5 × 1 × 1 × 0.3 = 0.0375. Any other MODE returns 0,
        ''' and FS = 0 in mode 0 yields infinity.
        ''' </summary>
        Public Function ReturnRfactor() As Double
            Select Case MODE
                Case 0 : ReturnRfactor = 1 / FS
                Case 1 : ReturnRfactor = RFf * RFdm * RFamb * RFjoint * Rallow

            End Select

        End Function

    End Class

End Module
