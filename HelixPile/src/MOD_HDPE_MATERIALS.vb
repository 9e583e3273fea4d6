''' <summary>
''' Holds polyethylene material data for the program and its XML round trip. HDPE_Material keeps a
''' name, a type code, a temperature table of HDPE_MaterialPoint values and an
''' elasticity-versus-time table of ElasticityVsTime values. SetMDPE or SetHDPE fills both tables
''' from built-in figures: first the strength points, then the time table derived from the first
''' point's E. Lookups clamp to the table ends and interpolate between the two points that bracket
''' the request. Each class writes XML elements under names that its matching ReadXML searches for
''' by local name.
''' </summary>
Module MOD_HDPE_MATERIALS


    Public Class HDPE_Material
        ''' <summary>
        ''' Type receives TYPE_MDPE or TYPE_HDPE from the Set methods; g and E24HOURS are only
        ''' copied, written and read here, never computed.
        ''' </summary>
        Public Type As Integer
        Public NAME As String
        Public TAG As String
        Public g As Double
        Public Const TYPE_MDPE As Integer = 0
        Public Const TYPE_HDPE As Integer = 1

        '-----------------------------------------------------

        Public E24HOURS As Double = 0.0#
        '-------------------------------------------------------
        Public PT As New List(Of HDPE_MaterialPoint)
        '-------------------------------------------------------
        Public vShortTerm As Double = 0.35
        Public vLongTerm As Double = 0.45
        '-------------------------------------------------------
        Public ET As New List(Of ElasticityVsTime)
        '------------------------------------------------------
        Public Shared NextItemTagCounter As Integer = -1

        ''' <summary>
        ''' Only the SetTag path uses up a counter value; Clone and ReadXMLlist use the plain
        ''' constructor and then copy or read TAG, so they leave the counter alone.
        ''' </summary>
        Public Sub New(Optional SetTag As Boolean = False)

            If SetTag = True Then Me.TAG = GetNextTag()

        End Sub

        ''' <summary>
        ''' Increments the shared counter and then formats it, so the first call gives "HDPEMAT_0"
        ''' and the next gives "HDPEMAT_1".
        ''' </summary>
        Public Shared Function GetNextTag() As String

            NextItemTagCounter += 1
            Return "HDPEMAT_" & NextItemTagCounter
        End Function


        ''' <summary>
        ''' Linear search that returns the first position whose TAG equals the given one; it returns
        ''' -1 for a Nothing list or when nothing matches.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of HDPE_Material), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then Return -1

            For i = 0 To L.Count - 1
                If L(i).TAG = TAG_TO_MATCH Then
                    Return i
                End If
            Next

            Return -1
        End Function

        ''' <summary>
        ''' Deep copy: the PT and ET lists are rebuilt from per-item clones, so edits to the copy's
        ''' points leave the original intact. TAG is copied as well, so ReturnIndexFromTag finds the
        ''' copy under the same tag.
        ''' </summary>
        Public Function Clone() As HDPE_Material

            Dim cL = New HDPE_Material
            cL.Type = Me.Type
            cL.NAME = Me.NAME
            cL.TAG = Me.TAG
            cL.g = Me.g
            cL.E24HOURS = Me.E24HOURS
            cL.vLongTerm = Me.vLongTerm
            cL.vShortTerm = Me.vShortTerm

            cL.PT = New List(Of HDPE_MaterialPoint)
            For Each p In Me.PT
                cL.PT.Add(p.Clone)
            Next

            cL.ET = New List(Of ElasticityVsTime)
            For Each e As ElasticityVsTime In Me.ET
                cL.ET.Add(e.Clone)
            Next

            Return cL
        End Function

        ''' <summary>
        ''' Appends four strength points at rising temperatures, so calling it on a material that
        ''' already has points adds more. Fb is set equal to Ft and Fv to 0.6 times Fb, so an Ft of
        ''' 17.9 gives an Fv of 10.74.
        ''' </summary>
        Public Sub SetMDPE(ByRef MyI As ProjectInformation)


            Type = HDPE_Material.TYPE_MDPE
            NAME = "MDPE"

            If MyI.UnitSystem = UnitSystemEnum.IMPERIAL Then
                PT.Add(New HDPE_MaterialPoint With {.Ft = 2.6, .Temperature = 73.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 2.365, .Temperature = 100.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 1.92, .Temperature = 120.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 1.65, .Temperature = 140.0})

                For Each p In PT

                    p.E = 28.2
                    p.Fb = p.Ft
                    p.Fv = p.Fb * 0.6

                Next


            Else
                PT.Add(New HDPE_MaterialPoint With {.Ft = 17.9, .Temperature = 23.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 16.3, .Temperature = 38.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 15.4, .Temperature = 49.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 14.3, .Temperature = 60.0})

                For Each p In PT

                    p.E = 190.0
                    p.Fb = p.Ft
                    p.Fv = p.Fb * 0.6

                Next


                ' The Else branch covers every unit system other than IMPERIAL. A system that is
                ' not METRIC gets the metric table converted, and this happens after Fb, Fv and E
                ' are filled so that they are scaled too.
                If MyI.UnitSystem <> UnitSystemEnum.METRIC Then
                    Dim UC = DetermineUnitConvertor(UnitSystemEnum.METRIC, MyI.UnitSystem)
                    For Each p In PT
                        p.ModifyUnits(UC)
                    Next

                End If
            End If
            ' Runs after any unit conversion, so the time table starts from the converted E. For
            ' imperial, 28.2 * 4.445 = 125.349, which rounds to 125.3.
            Me.ET = ElasticityVsTime.GenereteTypicalTimeFrame(Math.Round(PT(0).E * 4.445, 1))
        End Sub


        ''' <summary>
        ''' Same steps as SetMDPE, with higher strength values that drop more steeply with
        ''' temperature.
        ''' </summary>
        Public Sub SetHDPE(ByRef MyI As ProjectInformation)

            Type = HDPE_Material.TYPE_HDPE
            NAME = "HDPE"

            If MyI.UnitSystem = UnitSystemEnum.IMPERIAL Then
                PT.Add(New HDPE_MaterialPoint With {.Ft = 3.2, .Temperature = 73.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 2.91, .Temperature = 100.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 2.365, .Temperature = 120.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 2.015, .Temperature = 140.0})

                For Each P In PT

                    P.E = 28.2
                    P.Fb = P.Ft
                    P.Fv = P.Fb * 0.6

                Next


            Else
                PT.Add(New HDPE_MaterialPoint With {.Ft = 22.1, .Temperature = 23.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 17.4, .Temperature = 38.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 13.7, .Temperature = 49.0})
                PT.Add(New HDPE_MaterialPoint With {.Ft = 11.0, .Temperature = 60.0})

                For Each P In PT

                    P.E = 190.0
                    P.Fb = P.Ft
                    P.Fv = P.Fb * 0.6

                Next

                If MyI.UnitSystem <> UnitSystemEnum.METRIC Then
                    Dim UC = DetermineUnitConvertor(UnitSystemEnum.METRIC, MyI.UnitSystem)
                    For Each p In PT
                        p.ModifyUnits(UC)
                    Next
                End If
            End If
            Me.ET = ElasticityVsTime.GenereteTypicalTimeFrame(Math.Round(PT(0).E * 4.445, 1))
        End Sub


        ''' <summary>
        ''' Returns two new tagged materials, the MDPE entry first and the HDPE entry second, each
        ''' set up for the project's unit system.
        ''' </summary>
        Public Shared Function SetDefaultMaterials(ByRef MyI As ProjectInformation) As List(Of HDPE_Material)
            Dim lNP = New List(Of HDPE_Material)

            Dim HDPE = New HDPE_Material(True)
            HDPE.SetMDPE(MyI)
            lNP.Add(HDPE)


            HDPE = New HDPE_Material(True)
            HDPE.SetHDPE(MyI)
            lNP.Add(HDPE)

            Return lNP

        End Function


        ''' <summary>
        ''' Each material gets its running position, starting at 0, as its ID attribute, so IDs
        ''' reflect list order and not the tags.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of HDPE_Material), Optional ByRef GENNAME As String = "HDPE_MaterialList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cID = -1
            For Each i In L
                cID += 1
                i.WriteXML(w, cID)
            Next
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The child element names must match the cases in ReadXML, including "PT" and
        ''' "ElasticityVsTimeList" for the two nested lists.
        ''' </summary>
        Public Sub WriteXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "HDPE_Material")
            w.WriteStartElement("HDPE_Material")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Type", Type)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("TAG", Me.TAG)
            w.WriteElementString("g", Me.g)
            w.WriteElementString("E24HOURS", Me.E24HOURS)
            w.WriteElementString("vLongTerm", Me.vLongTerm)
            w.WriteElementString("vShortTerm", Me.vShortTerm)
            HDPE_MaterialPoint.WriteXMLlist(w, "list", Me.PT, "PT")


            ElasticityVsTime.WriteXMLlist(w, "List", Me.ET, "ElasticityVsTimeList")

            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Replaces the caller's list with a new one and reads only child elements named
        ''' HDPE_Material, skipping anything else.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of HDPE_Material))

            L = New List(Of HDPE_Material)

            For Each ch As Xml.XmlNode In wn
                Select Case ch.LocalName
                    Case "HDPE_Material"

                        Dim cHDPE = New HDPE_Material
                        cHDPE.ReadXML(ch.ChildNodes)
                        L.Add(cHDPE)


                End Select

            Next
        End Sub

        ''' <summary>
        ''' Matches children by name, so their order does not matter. Any element that is absent
        ''' leaves its field at the constructor default, for example vShortTerm stays 0.35.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)

            For Each ch As Xml.XmlNode In wn
                Select Case ch.LocalName
                    Case "Type"
                        Type = Integer.Parse(ch.InnerText)

                    Case "NAME"
                        NAME = ch.InnerText

                    Case "TAG"
                        Me.TAG = ch.InnerText

                    Case "g"
                        Me.g = Double.Parse(ch.InnerText)

                    Case "E24HOURS"
                        Me.E24HOURS = Double.Parse(ch.InnerText)
                    Case "vLongTerm"
                        Me.vLongTerm = Double.Parse(ch.InnerText)
                    Case "vShortTerm"
                        Me.vShortTerm = Double.Parse(ch.InnerText)

                    Case "PT"
                        Me.PT = HDPE_MaterialPoint.ReadXMLlist(ch.ChildNodes)

                    Case "ElasticityVsTimeList"
                        Me.ET = ElasticityVsTime.ReadXMLlist(ch.ChildNodes)

                End Select

            Next
        End Sub

        ''' <summary>
        ''' Temperatures at or outside the table ends return a copy of the end point. Inside the
        ''' range, the first point at or above Temp and the point before it bracket the request.
        ''' With the metric tables, 30 falls between 23 and 38, and each property is computed by
        ''' Find_VALinBetweenX from those two points.
        ''' </summary>
        Public Function ReturnMaterialPointAtTemperature(ByRef Temp As Double) As HDPE_MaterialPoint

            If PT Is Nothing Then Return Nothing

            If PT.Count = 0 Then Return Nothing

            If PT.Count = 1 Then Return PT(0).Clone

            If Temp <= PT(0).Temperature Then Return PT(0).Clone

            Dim k = PT.Count - 1
            If Temp >= PT(k).Temperature Then Return PT(k).Clone


            ' The search relies on PT being in rising Temperature order, as the Set methods build
            ' it; the closing Nothing is reached only when no later point lies at or above Temp.
            For i = 1 To k
                If Temp <= PT(i).Temperature Then
                    Dim q = New HDPE_MaterialPoint With {.Temperature = Temp,
                        .Fb = Find_VALinBetweenX(Temp, PT(i - 1).Temperature, PT(i).Temperature, PT(i - 1).Fb, PT(i).Fb),
                        .Ft = Find_VALinBetweenX(Temp, PT(i - 1).Temperature, PT(i).Temperature, PT(i - 1).Ft, PT(i).Ft),
                        .Fv = Find_VALinBetweenX(Temp, PT(i - 1).Temperature, PT(i).Temperature, PT(i - 1).Fv, PT(i).Fv),
                        .E = Find_VALinBetweenX(Temp, PT(i - 1).Temperature, PT(i).Temperature, PT(i - 1).E, PT(i).E)}
                    Return q
                End If
            Next


            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the E at the requested time divided by the E at the reference time; for example,
        ''' 90 at the requested time against 200 at the reference gives 0.45. A Nothing result in a
        ''' Double function comes back as 0.
        ''' </summary>
        Public Function GetChangeRatioFromEref(ByRef TrefOAdate As Double, ByRef TrequestedOAdate As Double) As Double

            Dim vA = GetPointFromTime(TrefOAdate)
            Dim vB = GetPointFromTime(TrequestedOAdate)
            If vA Is Nothing Then Return Nothing
            If vB Is Nothing Then Return Nothing
            Return vB.E / vA.E
        End Function


        ''' <summary>
        ''' Follows the same clamp-then-bracket scheme as ReturnMaterialPointAtTemperature, with
        ''' time as OLE Automation date numbers in place of temperature.
        ''' </summary>
        Public Function GetPointFromTime(ByRef TimeOAdate As Double) As ElasticityVsTime

            If ET Is Nothing Then Return Nothing

            If ET.Count = 0 Then Return Nothing

            If ET.Count = 1 Then Return ET(0).Clone

            If TimeOAdate <= ET(0).T.ToOADate Then Return ET(0).Clone

            Dim k = ET.Count - 1
            If TimeOAdate >= ET(k).T.ToOADate Then Return ET(k).Clone


            For i = 1 To k
                If TimeOAdate <= ET(i).T.ToOADate Then
                    ' The result carries the requested time itself, not the time of either
                    ' neighbouring point.
                    Dim q = New ElasticityVsTime With {.T = DateTime.FromOADate(TimeOAdate)}
                    q.E = Find_VALinBetweenX(TimeOAdate, ET(i - 1).T.ToOADate, ET(i).T.ToOADate, ET(i - 1).E, ET(i).E)
                    Return q
                End If
            Next

            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' One point of the elasticity-versus-time curve.
    ''' </summary>
    Public Class ElasticityVsTime
        Public T As Date = New DateTime 'time
        Public E As Double 'elasticity modulus

        Public Function Clone() As ElasticityVsTime
            Dim c = New ElasticityVsTime
            c.T = Me.T
            c.E = Me.E
            Return c
        End Function

        ''' <summary>
        ''' Builds six points starting at the default DateTime value, with E0 at the start and fixed
        ''' fractions of E0 after that, so an E0 of 125.3 gives 62.1488 at 10 hours.
        ''' </summary>
        Public Shared Function GenereteTypicalTimeFrame(ByRef E0 As Double) As List(Of ElasticityVsTime)

            Dim L = New List(Of ElasticityVsTime)
            For i = 0 To 5

                L.Add(New ElasticityVsTime)
            Next
            L(1).T = L(1).T.AddHours(10)
            L(2).T = L(2).T.AddHours(100)
            L(3).T = L(3).T.AddHours(1000)
            L(4).T = L(4).T.AddYears(50)
            ' Offset from L(4) rather than from the start, so this point lies 150 years after the
            ' base time.
            L(5).T = L(4).T.AddYears(100)
            L(0).E = E0
            L(1).E = E0 * 0.496
            L(2).E = E0 * 0.416
            L(3).E = E0 * 0.352
            L(4).E = E0 * 0.224
            L(5).E = E0 * 0.216


            Return L
        End Function

        ''' <summary>
        ''' Gives each point its running position, starting at 0, as its ID attribute.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of ElasticityVsTime), Optional ByRef GENNAME As String = "ElasticityVsTimeList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cID = -1
            For Each i In L
                cID += 1
                i.WriteToXML(w, cID)
            Next
            w.WriteEndElement()
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "ElasticityVsTime")
            w.WriteStartElement(GENNAME) : w.WriteAttributeString("ID", ID)
            ' If computing the OA date value throws, 0 is written for T so the element is still
            ' produced.
            Try

                If IsNothing(T) Then T = New Date
                Dim td = T.ToOADate
                w.WriteElementString("T", td)
            Catch ex As Exception
                Dim td As Double = 0
                w.WriteElementString("T", td)
            End Try

            w.WriteElementString("E", Me.E)

            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each ch As Xml.XmlNode In wn
                Select Case ch.LocalName
                    Case "T"
                        ' The text is converted to Double by Visual Basic's implicit string
                        ' conversion before being turned back into a Date.
                        Dim dto As Double = ch.InnerText
                        T = DateTime.FromOADate(dto)


                    Case "E"
                        E = Double.Parse(ch.InnerText)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Reads only children named ElasticityVsTime, in document order, into a new list.
        ''' </summary>
        Public Shared Function ReadXMLlist(ByRef wn As Xml.XmlNodeList) As List(Of ElasticityVsTime)
            Dim L = New List(Of ElasticityVsTime)

            For Each ch As Xml.XmlNode In wn
                If ch.LocalName = "ElasticityVsTime" Then
                    Dim c = New ElasticityVsTime
                    c.ReadXML(ch.ChildNodes)
                    L.Add(c)
                End If

            Next
            Return L
        End Function

    End Class


    ''' <summary>
    ''' Allowable stresses and modulus at one temperature; HDPE_Material keeps these in rising
    ''' temperature order.
    ''' </summary>
    Public Class HDPE_MaterialPoint
        Public Ft As Double
        Public Fb As Double
        Public Fv As Double
        Public Temperature As Double
        Public E As Double
        Public Sub New()
        End Sub
        Public Function Clone() As HDPE_MaterialPoint
            Dim CLOONED = New HDPE_MaterialPoint
            CLOONED.Ft = Me.Ft
            CLOONED.Fb = Me.Fb
            CLOONED.Fv = Me.Fv
            CLOONED.Temperature = Me.Temperature
            CLOONED.E = Me.E
            Return CLOONED
        End Function


        ''' <summary>
        ''' Scales the three stresses by u.fc and E by u.E; Temperature is left as is.
        ''' </summary>
        Public Sub ModifyUnits(ByRef u As UnitConversion)
            Ft *= u.fc
            Fb *= u.fc
            Fv *= u.fc
            E *= u.E
        End Sub

        ''' <summary>
        ''' Assigns each point's list position, starting at 0, as its ID attribute.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef ID As String, ByRef L As List(Of HDPE_MaterialPoint), Optional ByRef GENNAME As String = "HDPE_MaterialPointList")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            Dim cID = -1
            For Each i In L
                cID += 1
                i.WriteXML(w, cID)
            Next
            w.WriteEndElement()
        End Sub

        Public Sub WriteXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "HDPE_MaterialPoint")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Ft", Me.Ft)
            w.WriteElementString("Fb", Me.Fb)
            w.WriteElementString("Fv", Me.Fv)
            w.WriteElementString("Temperature", Me.Temperature)
            w.WriteElementString("E", Me.E)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each ch As Xml.XmlNode In wn
                Select Case ch.LocalName
                    Case "Ft"
                        Ft = Double.Parse(ch.InnerText)


                    Case "Fb"
                        Fb = Double.Parse(ch.InnerText)

                    Case "Fv"
                        Fv = Double.Parse(ch.InnerText)

                    Case "Temperature"
                        Temperature = Double.Parse(ch.InnerText)

                    Case "E"
                        E = Double.Parse(ch.InnerText)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Builds a new list from children named HDPE_MaterialPoint; with no such children it
        ''' returns an empty list, not Nothing.
        ''' </summary>
        Public Shared Function ReadXMLlist(ByRef wn As Xml.XmlNodeList) As List(Of HDPE_MaterialPoint)
            Dim L = New List(Of HDPE_MaterialPoint)

            For Each ch As Xml.XmlNode In wn
                If ch.LocalName = "HDPE_MaterialPoint" Then
                    Dim c = New HDPE_MaterialPoint
                    c.ReadXML(ch.ChildNodes)
                    L.Add(c)
                End If
            Next
            Return L
        End Function

    End Class
End Module
