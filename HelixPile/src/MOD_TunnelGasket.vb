''' <summary>
''' Holds a tunnel gasket's descriptive fields and two families of curve tables, and moves them
''' through cloning, XML, unit conversion and lookups. TunnelGasket owns two lists of
''' TunnelGasketGapDiagram, each a set of points tagged with an offset, and hands cloning, XML
''' reading and writing, and unit conversion to that class one diagram at a time. A gasket is stored
''' either alone under a GasketFile root (SaveToFile and GetFromXMLfile) or inside a list element
''' that also saves the shared tag counter, so tags issued after loading keep counting past the
''' saved ones. FindYvalueAtX and FindXvalueAtY read a family at any offset by bracketing it between
''' two neighbouring diagrams and blending their two readings.
''' </summary>
Module MOD_TunnelGasket
    Public Class TunnelGasket

        Public Name As String
        Public Manufacturer As String
        Public webSite As String
        ''' <summary>
        ''' Identity searched by ReturnFromTag and ReturnIndexFromTag; it comes from GetNextTag,
        ''' from Clone or from XML, and stays Nothing when the constructor runs without SetTag.
        ''' </summary>
        Public TAG As String
        Public describe As String
        ''' <summary>
        ''' Multiplied by the same length factor as the diagram X values in ModifyUnits, so after a
        ''' conversion it holds the project's length unit.
        ''' </summary>
        Public WidthMM As Double

        ''' <summary>
        ''' Curves searched by the shared lookups; ModifyUnits scales their Y values by U.F / U.L,
        ''' while WaterTightnessDiagrams keep their Y values unchanged.
        ''' </summary>
        Public GapDiagrams As New List(Of TunnelGasketGapDiagram)
        Public WaterTightnessDiagrams As New List(Of TunnelGasketGapDiagram)
        ''' <summary>
        ''' Shared by every TunnelGasket; it only moves through GetNextTag and through ReadXMLlist,
        ''' which overwrites it with a saved value.
        ''' </summary>
        Public Shared CounterNextItem As Integer = 0

        ''' <summary>
        ''' Draws a tag only when asked, so objects that Clone or the XML readers fill in don't use
        ''' up counter values they would overwrite anyway.
        ''' </summary>
        Sub New(Optional SetTag As Boolean = False)
            If SetTag Then
                TAG = GetNextTag()
            End If
        End Sub

        ''' <summary>
        ''' Increments before formatting, so from a counter of 0 the first tag is GASK_1 and the
        ''' next is GASK_2.
        ''' </summary>
        Public Shared Function GetNextTag() As String
            CounterNextItem += 1
            Return "GASK_" & CStr(CounterNextItem)
        End Function

        Function Clone(Optional CopyTags As Boolean = True) As TunnelGasket

            Dim it As New TunnelGasket(False)

            it.Name = Name
            it.Manufacturer = Manufacturer
            it.webSite = webSite
            it.describe = describe
            it.WidthMM = WidthMM

            ' With CopyTags the copy shares this gasket's TAG, so a tag search can match either
            ' one; otherwise the copy takes a fresh tag and advances the shared counter.
            If CopyTags Then
                it.TAG = Me.TAG
            Else
                it.TAG = GetNextTag()
            End If

            ' Each diagram is cloned, so adding, removing or converting diagrams on the copy
            ' leaves this gasket's lists alone.
            For Each d As TunnelGasketGapDiagram In GapDiagrams
                it.GapDiagrams.Add(d.Clone)
            Next
            For Each d As TunnelGasketGapDiagram In WaterTightnessDiagrams
                it.WaterTightnessDiagrams.Add(d.Clone)
            Next

            Return it

        End Function

        Public Sub SaveToFile(myFile1 As String)

            Try
                ' Removes any existing file first; a missing file or a failed delete is swallowed,
                ' and the writer below then creates the file.
                My.Computer.FileSystem.DeleteFile(myFile1)
            Catch ex As Exception
            End Try

            Dim writer As New Xml.XmlTextWriter(myFile1, System.Text.Encoding.UTF8)

            writer.WriteStartDocument(True)

            ' Writes a root element named GasketFile with ID Data, which is the node
            ' GetFromXMLfile selects with the path /GasketFile.
            WriteToXML(writer, "Data", "GasketFile")

            writer.WriteEndDocument()
            writer.Close()


        End Sub

        Public Shared Function GetFromXMLfile(ByRef FileToOpen As String) As TunnelGasket

            ' Marks the project as not calculated before anything is read, so this flag is cleared
            ' even if the file holds no gasket.
            ModMain.IsCalculated = False

            Dim myfile = FileToOpen.Substring(0, FileToOpen.Length - 5)
            Dim t1 As String
            Dim UnitsOfImportedFile As Integer

            Dim WNls As Xml.XmlNodeList

            Dim it As TunnelGasket = Nothing

            WNls = ReturnXmlNodeList(FileToOpen, "/GasketFile")

            ' If several nodes match, each builds a new gasket and only the last one is returned;
            ' if none match, the result is Nothing.
            For Each wn As Xml.XmlNode In WNls
                t1 = wn.LocalName
                Select Case t1
                    Case "GasketFile"

                        it = New TunnelGasket(False)
                        ' ReadXML sets UnitsOfImportedFile from the UnitSystem element; if that
                        ' element is missing it stays 0 and is converted from as if it were a real
                        ' unit system.
                        it.ReadXML(wn.ChildNodes, UnitsOfImportedFile)

                        ' Conversion runs from the file's unit system to the project's, so the
                        ' returned gasket is always in the project's current units.
                        If UnitsOfImportedFile <> Project3D.GeneralInfo.UnitSystem Then
                            Dim MyU = DetermineUnitConvertor(UnitsOfImportedFile, Project3D.GeneralInfo.UnitSystem)
                            it.ModifyUnits(MyU, True, Project3D.GeneralInfo.UnitSystem, UnitsOfImportedFile)
                        End If

                End Select
            Next

            Return it

        End Function

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "TunnelGasket")


            w.WriteStartElement(GENNAME)

            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            ' Records the project's current unit system rather than one kept on the gasket, so the
            ' values must already be in that system when saved; ReadXML returns it for the
            ' conversion in GetFromXMLfile.
            w.WriteElementString("UnitSystem", Project3D.GeneralInfo.UnitSystem)
            w.WriteElementString("Manufacturer", Manufacturer)
            w.WriteElementString("website", webSite)
            w.WriteElementString("describe", describe)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("WidthMM", WidthMM)

            TunnelGasketGapDiagram.WriteXMLlist(w, GapDiagrams, "List", "GapDiagrams")
            TunnelGasketGapDiagram.WriteXMLlist(w, WaterTightnessDiagrams, "List", "WaterTightnessDiagrams")

            w.WriteEndElement()


        End Sub

        ''' <summary>
        ''' Unknown elements are skipped, and elements that are missing leave their fields as they
        ''' were.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList, Optional ByRef MyUnitSystem As Integer = 0)

            For Each wn1 As Xml.XmlNode In wn
                Select Case wn1.LocalName
                    Case "Name"
                        Name = wn1.InnerText
                    Case "UnitSystem"
                        MyUnitSystem = CInt(wn1.InnerText)
                    Case "Manufacturer"
                        Manufacturer = wn1.InnerText
                    Case "website"
                        webSite = wn1.InnerText
                    Case "describe"
                        describe = wn1.InnerText
                    Case "TAG"
                        TAG = wn1.InnerText
                    Case "WidthMM"
                        WidthMM = CDbl(wn1.InnerText)
                    Case "GapDiagrams"
                        ' ReadXMLlist replaces the list passed by reference with a new one, so any
                        ' diagrams already on the gasket are dropped, not appended to.
                        TunnelGasketGapDiagram.ReadXMLlist(wn1.ChildNodes, GapDiagrams)
                    Case "WaterTightnessDiagrams"
                        TunnelGasketGapDiagram.ReadXMLlist(wn1.ChildNodes, WaterTightnessDiagrams)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Items get IDs 0, 1, 2 and so on in list order, and each is written under the default
        ''' element name TunnelGasket, which ReadXMLlist looks for.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of TunnelGasket), ByRef ID As String, Optional GENNAME As String = "TunnelGasketGapDiagramList")

            Dim itemNum As Integer
            itemNum = -1
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            ' Saves the shared counter next to the items so that reading the list restores it.
            w.WriteElementString("CounterNextItem", CounterNextItem)

            For Each point As TunnelGasket In L
                itemNum += 1
                point.WriteToXML(w, itemNum)
            Next
            w.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of TunnelGasket))

            ' The caller's list is replaced, not cleared, so other references to the old list keep
            ' their old contents.
            L = New List(Of TunnelGasket)

            For Each wn1 As Xml.XmlNode In wn

                Select Case wn1.LocalName
                    Case "CounterNextItem"
                        ' Overwrites the shared counter for all gaskets, so tags drawn later
                        ' continue from the saved value.
                        CounterNextItem = CInt(wn1.InnerText)
                    Case "TunnelGasket"
                        ' Built without drawing a tag, because TAG is read from the XML.
                        Dim it As New TunnelGasket()
                        it.ReadXML(wn1.ChildNodes)
                        L.Add(it)
                End Select

            Next

        End Sub

        ''' <summary>
        ''' Fills the gasket with built-in curve data given in unit system 2 and then converts it to
        ''' the project's system; TAG, webSite and describe are left untouched.
        ''' </summary>
        Public Sub SetDefault(ByRef MyI As ProjectInformation)

            Name = "HD20155A Mono Type EPDM"
            Manufacturer = "HD"
            WidthMM = 33
            ' Clearing first keeps repeated calls from stacking duplicate diagrams.
            WaterTightnessDiagrams.Clear()
            GapDiagrams.Clear()


            ' Water-tightness curves sit at offsets 0, 5, 10 and 15, added in ascending order,
            ' which the lookups need in order to bracket an offset; in each curve Y falls as X
            ' grows.
            Dim G0 As New TunnelGasketGapDiagram

            G0.OffsetMM = 0
            G0.PT.Add(New Dpoint With {.X = 0, .Y = 50})
            G0.PT.Add(New Dpoint With {.X = 2, .Y = 46})
            G0.PT.Add(New Dpoint With {.X = 4, .Y = 26})
            G0.PT.Add(New Dpoint With {.X = 6, .Y = 15})
            G0.PT.Add(New Dpoint With {.X = 10, .Y = 9})

            WaterTightnessDiagrams.Add(G0)

            Dim G5 As New TunnelGasketGapDiagram
            G5.OffsetMM = 5
            G5.PT.Add(New Dpoint With {.X = 0, .Y = 49})
            G5.PT.Add(New Dpoint With {.X = 2, .Y = 38})
            G5.PT.Add(New Dpoint With {.X = 4, .Y = 22})
            G5.PT.Add(New Dpoint With {.X = 6, .Y = 11.5})
            G5.PT.Add(New Dpoint With {.X = 10, .Y = 7.5})
            WaterTightnessDiagrams.Add(G5)

            Dim G10 As New TunnelGasketGapDiagram
            G10.OffsetMM = 10
            G10.PT.Add(New Dpoint With {.X = 0, .Y = 47})
            G10.PT.Add(New Dpoint With {.X = 2, .Y = 31})
            G10.PT.Add(New Dpoint With {.X = 4, .Y = 20})
            G10.PT.Add(New Dpoint With {.X = 6, .Y = 9.8})
            G10.PT.Add(New Dpoint With {.X = 10, .Y = 5})
            WaterTightnessDiagrams.Add(G10)

            Dim G15 As New TunnelGasketGapDiagram
            G15.OffsetMM = 15
            G15.PT.Add(New Dpoint With {.X = 0, .Y = 45})
            G15.PT.Add(New Dpoint With {.X = 2, .Y = 27.5})
            G15.PT.Add(New Dpoint With {.X = 4, .Y = 14})
            G15.PT.Add(New Dpoint With {.X = 6, .Y = 7.5})
            G15.PT.Add(New Dpoint With {.X = 10, .Y = 4})
            WaterTightnessDiagrams.Add(G15)

            ' Gap curves sit at offsets 0, 5 and 10 and share the X values 0 to 13; each starts at
            ' Y 0 and rises.
            Dim J As New TunnelGasketGapDiagram
            J.OffsetMM = 0
            J.PT.Add(New Dpoint With {.X = 0, .Y = 0})
            J.PT.Add(New Dpoint With {.X = 1, .Y = 1.8})
            J.PT.Add(New Dpoint With {.X = 2, .Y = 3})
            J.PT.Add(New Dpoint With {.X = 3, .Y = 6.2})
            J.PT.Add(New Dpoint With {.X = 4, .Y = 7.5})
            J.PT.Add(New Dpoint With {.X = 5, .Y = 9})
            J.PT.Add(New Dpoint With {.X = 6, .Y = 10.3})
            J.PT.Add(New Dpoint With {.X = 7, .Y = 11.5})
            J.PT.Add(New Dpoint With {.X = 8, .Y = 12.8})
            J.PT.Add(New Dpoint With {.X = 9, .Y = 14.2})
            J.PT.Add(New Dpoint With {.X = 10, .Y = 17})
            J.PT.Add(New Dpoint With {.X = 11, .Y = 21})
            J.PT.Add(New Dpoint With {.X = 12, .Y = 27.5})
            J.PT.Add(New Dpoint With {.X = 13, .Y = 34.5})
            GapDiagrams.Add(J)


            Dim J5 As New TunnelGasketGapDiagram
            J5.OffsetMM = 5
            J5.PT.Add(New Dpoint With {.X = 0, .Y = 0})
            J5.PT.Add(New Dpoint With {.X = 1, .Y = 1.5})
            J5.PT.Add(New Dpoint With {.X = 2, .Y = 2.3})
            J5.PT.Add(New Dpoint With {.X = 3, .Y = 4.3})
            J5.PT.Add(New Dpoint With {.X = 4, .Y = 5.8})
            J5.PT.Add(New Dpoint With {.X = 5, .Y = 7})
            J5.PT.Add(New Dpoint With {.X = 6, .Y = 7.8})
            J5.PT.Add(New Dpoint With {.X = 7, .Y = 8.5})
            J5.PT.Add(New Dpoint With {.X = 8, .Y = 10})
            J5.PT.Add(New Dpoint With {.X = 9, .Y = 11.8})
            J5.PT.Add(New Dpoint With {.X = 10, .Y = 13.7})
            J5.PT.Add(New Dpoint With {.X = 11, .Y = 17.7})
            J5.PT.Add(New Dpoint With {.X = 12, .Y = 23.7})
            J5.PT.Add(New Dpoint With {.X = 13, .Y = 30.5})
            GapDiagrams.Add(J5)

            Dim J10 As New TunnelGasketGapDiagram
            J10.OffsetMM = 10
            J10.PT.Add(New Dpoint With {.X = 0, .Y = 0})
            J10.PT.Add(New Dpoint With {.X = 1, .Y = 1.1})
            J10.PT.Add(New Dpoint With {.X = 2, .Y = 1.8})
            J10.PT.Add(New Dpoint With {.X = 3, .Y = 2.3})
            J10.PT.Add(New Dpoint With {.X = 4, .Y = 2.8})
            J10.PT.Add(New Dpoint With {.X = 5, .Y = 3.8})
            J10.PT.Add(New Dpoint With {.X = 6, .Y = 4.5})
            J10.PT.Add(New Dpoint With {.X = 7, .Y = 5})
            J10.PT.Add(New Dpoint With {.X = 8, .Y = 6.8})
            J10.PT.Add(New Dpoint With {.X = 9, .Y = 7.5})
            J10.PT.Add(New Dpoint With {.X = 10, .Y = 9.5})
            J10.PT.Add(New Dpoint With {.X = 11, .Y = 13})
            J10.PT.Add(New Dpoint With {.X = 12, .Y = 18})
            J10.PT.Add(New Dpoint With {.X = 13, .Y = 26.5})
            GapDiagrams.Add(J10)

            ' Conversion is skipped when the project already uses system 2; otherwise ModifyUnits
            ' gets 2 as the source and the project's system as the target.
            If MyI.UnitSystem <> 2 Then
                Dim mu As New UnitConversion
                mu = DetermineUnitConvertor(2, MyI.UnitSystem)
                Me.ModifyUnits(mu, True, MyI.UnitSystem, 2)
            End If

        End Sub

        ''' <summary>
        ''' Returns the first gasket whose TAG matches, or Nothing for a null or empty list or no
        ''' match; later gaskets with the same tag are never reached.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of TunnelGasket), ByRef TAG_TO_MATCH As String) As TunnelGasket
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            For Each it In L
                If it.TAG = TAG_TO_MATCH Then Return it
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Position of the first matching tag in list order, with -1 for a null or empty list or no
        ''' match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of TunnelGasket), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1
            If L.Count = 0 Then Return -1
            Dim myIndex As Integer = -1
            For Each it In L
                myIndex += 1
                If it.TAG = TAG_TO_MATCH Then Return myIndex
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Picks one length factor from the two unit systems: a target MyU of 1 gives U.Dx times
        ''' 0.1, otherwise a source MyU1 of 1 gives 25.4, and any other pair leaves lengths
        ''' unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean, ByRef MyU As Integer, ByRef MyU1 As Integer)
            ' Used only for gap-diagram Y values; for example U.F = 2 and U.L = 4 halve them.
            Dim ConvF As Double = U.F / U.L
            Dim ConvDxMain = U.Dx
            Dim ConvDx As Double
            If MyU = 1 Then

                ConvDx = ConvDxMain * 0.1
            ElseIf MyU1 = 1 Then
                ConvDx = 25.4
            Else
                ConvDx = 1
            End If

            WidthMM *= ConvDx

            For Each d In GapDiagrams
                d.ModifyUnits(ConvDx, ConvF)
            Next
            For Each d In WaterTightnessDiagrams
                ' Water-tightness diagrams pass a Y factor of 1, so only their X values and
                ' offsets change.
                d.ModifyUnits(ConvDx, 1)
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Points of one curve together with the offset they belong to; a list of these sorted by
    ''' OffsetMM forms a family that the shared lookups interpolate across.
    ''' </summary>
    Public Class TunnelGasketGapDiagram

        Public OffsetMM As Double
        Public PT As New List(Of Dpoint)

        Function Clone() As TunnelGasketGapDiagram
            Dim it As New TunnelGasketGapDiagram
            ' MemberwiseClone copies OffsetMM, and PT then gets a list of its own holding the same
            ' elements, so adding or removing points on the copy leaves the original's list alone.
            it = CType(Me.MemberwiseClone, TunnelGasketGapDiagram)
            it.PT = New List(Of Dpoint)(PT)
            Return it
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of TunnelGasketGapDiagram), ByRef ID As String, Optional GENNAME As String = "TunnelGasketGapDiagramList")

            Dim itemNum As Integer
            itemNum = -1
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)


            ' Diagrams get IDs 0, 1, 2 and so on, under the element name TunnelGasketGapDiagram
            ' that ReadXMLlist matches.
            For Each point As TunnelGasketGapDiagram In L
                itemNum += 1
                point.WriteToXML(w, itemNum)
            Next
            w.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of TunnelGasketGapDiagram))

            ' Replaces the caller's list, so loading never merges with diagrams already present.
            L = New List(Of TunnelGasketGapDiagram)

            For Each wn1 As Xml.XmlNode In wn

                Select Case wn1.LocalName
                    Case "TunnelGasketGapDiagram"
                        Dim it As New TunnelGasketGapDiagram()
                        it.ReadXML(wn1.ChildNodes)
                        L.Add(it)
                End Select

            Next

        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "TunnelGasketGapDiagram")

            w.WriteStartElement(GENNAME)

            w.WriteAttributeString("ID", ID)

            w.WriteElementString("OffsetMM", OffsetMM)
            MOD_XML.WriteDpointListToXML(w, PT, "PT", "list")

            w.WriteEndElement()

        End Sub

        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)

            For Each wn1 As Xml.XmlNode In wn
                Select Case wn1.LocalName
                    Case "OffsetMM"
                        OffsetMM = CDbl(wn1.InnerText)
                    Case "PT"
                        MOD_XML.ReadDpointListFromXML(wn1, PT)
                End Select
            Next

        End Sub

        Public Shared Function FindYvalueAtX(ByRef L As List(Of TunnelGasketGapDiagram), ByRef x As Double, ByRef Offset As Double) As Double

            Dim Ia As Integer = -1
            Dim Ib As Integer = -1
            Dim v1, v2 As Double

            ' Needs L sorted by ascending OffsetMM with at least two entries; the first pair whose
            ' offsets enclose Offset wins, so with offsets 0, 5, 10 and 15 an Offset of 7 picks 5
            ' and 10, and an Offset of exactly 5 picks 0 and 5.
            For i = 0 To L.Count - 2
                If L(i).OffsetMM <= Offset And L(i + 1).OffsetMM >= Offset Then
                    Ia = i
                    Ib = i + 1
                    Exit For
                End If
            Next

            ' An Offset below the first offset or above the last, or a list of fewer than two
            ' diagrams, finds no pair and returns the sentinel -1.
            If Ia < 0 And Ib < 0 Then
                Return -1
            Else

                ' Reads Y at x on both bracketing curves and blends the two readings between their
                ' offsets through Find_VALinBetweenX; -1 comes back if either curve gives no value
                ' at x.
                If Find_VALatX(L(Ia).PT, x, v1, 0) Then
                    If Find_VALatX(L(Ib).PT, x, v2, 0) Then
                        Return Find_VALinBetweenX(Offset, L(Ia).OffsetMM, v1, L(Ib).OffsetMM, v2)
                    Else
                        Return -1
                    End If
                Else
                    Return -1
                End If

            End If


        End Function

        Public Shared Function FindXvalueAtY(ByRef L As List(Of TunnelGasketGapDiagram), ByRef y As Double, ByRef Offset As Double) As Double

            Dim Ia As Integer = -1
            Dim Ib As Integer = -1


            ' Brackets Offset between two diagrams exactly as FindYvalueAtX does, with the same
            ' ordering rule and the same -1 when no pair is found.
            For i = 0 To L.Count - 2
                If L(i).OffsetMM <= Offset And L(i + 1).OffsetMM >= Offset Then
                    Ia = i
                    Ib = i + 1
                    Exit For
                End If
            Next

            If Ia < 0 And Ib < 0 Then
                Return -1
            Else

                Dim y0, yf As Double
                ' yf holds an X value: the probe runs horizontally at height y from X = -1 to 2
                ' past the last point of the lower curve, for example from -1 to 15 for a curve
                ' ending at X 13.
                yf = L(Ia).PT(L(Ia).PT.Count - 1).X + 2


                Dim x1, x2, y2 As Double

                ' The crossings of the probe with the two bracketing curves give x1 and x2, which
                ' are blended by offset as in FindYvalueAtX; the crossing Y values are not used,
                ' and -1 is returned if either curve is not crossed.
                If Path_Segment_Intersect(L(Ia).PT, -1, y, yf, y, x1, y0) Then
                    If Path_Segment_Intersect(L(Ib).PT, -1, y, yf, y, x2, y2) Then
                        Return Find_VALinBetweenX(Offset, L(Ia).OffsetMM, x1, L(Ib).OffsetMM, x2)
                    Else
                        Return -1
                    End If
                Else
                    Return -1
                End If

            End If


        End Function

        ''' <summary>
        ''' Scales the offset and each X by convX and each Y by ConvY, and refills PT with new
        ''' points instead of editing the old ones, so a clone holding the same elements keeps its
        ''' values.
        ''' </summary>
        Public Sub ModifyUnits(ByRef convX As Double, ByRef ConvY As Double)
            OffsetMM *= convX
            Dim o As New List(Of Dpoint)
            For Each d As Dpoint In PT
                o.Add(New Dpoint With {.X = d.X * convX, .Y = d.Y * ConvY})
            Next
            PT.Clear()
            PT.AddRange(o)
        End Sub

    End Class


End Module
