''' <summary>
''' Stores a tunnel installation template (a tunnel instance, a list of support elements, a stage
''' count and TBM 3D FEM settings) and the settings class it uses. Templates are told apart by
''' string tags taken from one shared counter, and two lookup helpers search a list by tag.
''' Templates are written to XML and read back; the list writer saves the counter and the list
''' reader restores it, so tags made after a load carry on past the saved ones. Clone builds new
''' sub-objects, and ModifyUnits passes a unit conversion on to each part.
''' </summary>
Module MOD_TunnelInstallTemplate
    Public Class TunnelInstallTemplate
        Public Name As String
        Public TAG As String
        ''' <summary>
        ''' Starts as a new instance; ReadXML swaps in a new one when it finds a TunnelInstance
        ''' element.
        ''' </summary>
        Public T As New TunnelInstance
        Public Bolts As New List(Of SupportElement)
        Public Nstages As Integer = 1
        Public TBMsettings As New TBM3DFEMsettings


        ''' <summary>
        ''' Leaves TAG as Nothing and uses up no counter value; ReadListFromXML and Clone use it and
        ''' then set TAG themselves.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Passing True takes a new tag, which moves the shared counter forward.
        ''' </summary>
        Public Sub New(ByVal OptSetTag As Boolean)
            If OptSetTag Then Me.TAG = GetNextTag()

        End Sub


        ''' <summary>
        ''' Shared by every template; starting at -1 makes the first tag end in 0. WriteListToXML
        ''' saves it and ReadListFromXML restores it.
        ''' </summary>
        Public Shared NextTagCounter As Integer = -1

        ''' <summary>
        ''' Increments before building the tag, so counter -1 gives "TUNNELINSTTEMP_0" and the next
        ''' call gives "TUNNELINSTTEMP_1".
        ''' </summary>
        Public Shared Function GetNextTag() As String
            NextTagCounter += 1
            Return "TUNNELINSTTEMP_" & NextTagCounter
        End Function



        ''' <summary>
        ''' Linear scan that returns the first template whose tag matches, so with duplicate tags
        ''' the earlier one wins; returns Nothing when none match.
        ''' </summary>
        Public Shared Function ReturnBasedOnTag(ByRef mytag As String, ByRef TunnelSections As List(Of TunnelInstallTemplate)) As TunnelInstallTemplate
            For Each X In TunnelSections
                If X.TAG = mytag Then Return X
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the zero-based position of the first match, or -1 when the list is empty or
        ''' holds no match.
        ''' </summary>
        Public Shared Function ReturnIndexBasedOnTag(ByRef mytag As String, ByRef TunnelSections As List(Of TunnelInstallTemplate)) As Integer
            Dim i As Integer = -1
            For Each X In TunnelSections
                i += 1
                If X.TAG = mytag Then Return i
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Writes the child elements that ReadXML expects; the settings are written under their
        ''' default element name "TBM3DFEMsettings", which is the name ReadXML matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("TunnelInstallTemplate")
            w.WriteAttributeString("ID", ID)

            'Specific data write
            w.WriteElementString("Name", Me.Name)
            w.WriteElementString("Tag", Me.TAG)

            ' The integer is turned into element text by implicit conversion.
            w.WriteElementString("Nstages", Me.Nstages)


            If Not Me.T Is Nothing Then Me.T.WriteToXML(w, "T")
            If Not Me.Bolts Is Nothing Then SupportElement.WriteElementsToXML(w, Me.Bolts, "Bolts")
            Me.TBMsettings.WriteToXML(w, "TBMsettings")
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes the child nodes of one template element. Unknown names are skipped, and fields
        ''' missing from the file keep their current values.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each M As Xml.XmlNode In wn
                Dim OutmatProp As Xml.XmlNodeList
                Select Case M.LocalName
                    Case "Name"
                        Me.Name = M.InnerText
                    Case "Tag"
                        Me.TAG = M.InnerText
                    Case "Nstages"
                        ' Text is converted implicitly to Integer, so text that is not numeric
                        ' throws.
                        Me.Nstages = M.InnerText
                    Case "Bolts"
                        OutmatProp = M.ChildNodes
                        SupportElement.ReadXMLlist(OutmatProp, Me.Bolts)
                    Case "TunnelInstance"
                        Me.T = New TunnelInstance
                        OutmatProp = M.ChildNodes
                        Me.T.ReadXML(OutmatProp)
                    Case "TBM3DFEMsettings"
                        OutmatProp = M.ChildNodes
                        ' Reads into the existing settings object rather than a new one, so
                        ' settings fields not found in the file keep their defaults.
                        Me.TBMsettings.Readxml(OutmatProp)
                End Select
            Next


        End Sub

        ' GENERAL LIST XML
        Public Shared Sub WriteListToXML(ByRef x As Xml.XmlWriter, ByRef SP As List(Of TunnelInstallTemplate), Optional ByRef GENNAME As String = "TunnelInstallTemplates")
            ' The ID attribute holds the template count, and NextTagCounter is written before the
            ' templates so the reader restores it.
            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", SP.Count)
            Dim counter As Integer = -1
            x.WriteElementString("NextTagCounter", NextTagCounter)
            For Each E As TunnelInstallTemplate In SP
                counter += 1
                ' The running counter becomes each template's ID, giving 0, 1, 2 in list order.
                E.WriteToXML(x, counter)
            Next
            x.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Clears the target list first, so its contents are replaced, not merged. Templates are
        ''' made with the parameterless constructor, so loading uses up no tags; the tags come from
        ''' the file.
        ''' </summary>
        Public Shared Sub ReadListFromXML(ByRef x As Xml.XmlNodeList, ByRef SP As List(Of TunnelInstallTemplate))
            SP.Clear()
            For Each M As Xml.XmlNode In x
                Select Case M.LocalName
                    Case "NextTagCounter"
                        NextTagCounter = M.InnerText
                    Case "TunnelInstallTemplate"
                        Dim myLE As New TunnelInstallTemplate
                        myLE.ReadXML(M.ChildNodes)
                        SP.Add(myLE)
                End Select
            Next
        End Sub


        ''' <summary>
        ''' With OptCopyTag False the clone has no tag, and the caller must give it one. T, each
        ''' bolt and the settings are copied into new objects instead of shared.
        ''' </summary>
        Public Function Clone(ByVal OptCopyTag As Boolean) As TunnelInstallTemplate
            Clone = New TunnelInstallTemplate
            Clone.Name = Me.Name
            If OptCopyTag Then Clone.TAG = Me.TAG

            Clone.T = Me.T.Clone(False)


            For Each X In Me.Bolts
                ' Each bolt is copied into a new SupportElement so the clone's list holds its own
                ' objects.
                Dim dummy As New SupportElement
                X.CopyTo(dummy, False)
                Clone.Bolts.Add(dummy)
            Next

            Clone.Nstages = Me.Nstages

            Clone.TBMsettings = Me.TBMsettings.Clone()

        End Function

        ''' <summary>
        ''' T and TBMsettings are checked for Nothing before use; each bolt is passed two extra
        ''' False flags.
        ''' </summary>
        Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
            If Not Me.T Is Nothing Then Me.T.ModifyUnits(u, DoRound)
            For Each E As SupportElement In Me.Bolts
                E.ModifyUnits(u, DoRound, False, False)
            Next

            If Not Me.TBMsettings Is Nothing Then Me.TBMsettings.ModifyUnits(u, DoRound)


        End Sub

    End Class

    Public Class TBM3DFEMsettings
        ''' <summary>
        ''' Mode fields are plain integers compared against the constants below: 0 to 3 for soil
        ''' loss and 0 to 2 for pressure.
        ''' </summary>
        Public SoilLossMode As Integer = TBM3DFEMsettings.SoilLossMode_None
        Public Const SoilLossMode_None As Integer = 0
        Public Const SoilLossMode_TriangularToFace As Integer = 1
        Public Const SoilLossMode_Uniform As Integer = 2
        Public Const SoilLossMode_TriangularToLastSegment As Integer = 3
        Public SoilLossPercentTop As Double = 1
        Public SoilLossPercentBottom As Double = 1

        Public FacePressureMode As Integer = 0
        Public Const Pressure_None As Integer = 0
        Public Const Pressure_Uniform As Integer = 1
        Public Const Pressure_Increasing As Integer = 2
        Public FacePressureTop As Double = 0
        Public FacePressureIncrease As Double = 0

        Public NumberOfSegmentsForTMBshield As Integer = 3

        ''' <summary>
        ''' Starts at -1, which matches none of the Pressure constants.
        ''' </summary>
        Public WallpressureMode As Integer = -1
        Public WallPressureTop As Double = 0
        Public WallPressureIncrease As Double = 0

        Public Function Clone() As TBM3DFEMsettings
            ' Copies all ten fields; they are all value types, so the copy shares no state with
            ' the source.
            Return New TBM3DFEMsettings With {.SoilLossMode = Me.SoilLossMode, .FacePressureMode = Me.FacePressureMode, .FacePressureTop = Me.FacePressureTop, .FacePressureIncrease = Me.FacePressureIncrease, .WallpressureMode = Me.WallpressureMode, .WallPressureTop = Me.WallPressureTop, .WallPressureIncrease = Me.WallPressureIncrease, .SoilLossPercentBottom = Me.SoilLossPercentBottom, .SoilLossPercentTop = Me.SoilLossPercentTop, .NumberOfSegmentsForTMBshield = Me.NumberOfSegmentsForTMBshield}
        End Function


        ''' <summary>
        ''' ID goes into an attribute, and each field is written as a child element with the same
        ''' name that Readxml matches.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "TBM3DFEMsettings")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("SoilLossMode", SoilLossMode)
            w.WriteElementString("SoilLossPercentBottom", SoilLossPercentBottom)
            w.WriteElementString("SoilLossPercentTop", SoilLossPercentTop)

            w.WriteElementString("FacePressureMode", FacePressureMode)
            w.WriteElementString("FacePressureTop", FacePressureTop)
            w.WriteElementString("FacePressureIncrease", FacePressureIncrease)

            w.WriteElementString("WallpressureMode", WallpressureMode)
            w.WriteElementString("WallPressureTop", WallPressureTop)
            w.WriteElementString("WallPressureIncrease", WallPressureIncrease)

            w.WriteElementString("NumberOfSegmentsForTMBshield", NumberOfSegmentsForTMBshield)


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields whose elements are missing keep their current values; each text value is
        ''' converted implicitly to the field's numeric type.
        ''' </summary>
        Public Sub Readxml(ByRef wn As Xml.XmlNodeList)
            For Each M As Xml.XmlNode In wn

                Select Case M.LocalName
                    Case "SoilLossMode"
                        SoilLossMode = M.InnerText
                    Case "SoilLossPercentBottom"
                        SoilLossPercentBottom = M.InnerText
                    Case "SoilLossPercentTop"
                        SoilLossPercentTop = M.InnerText

                    Case "FacePressureMode"
                        FacePressureMode = M.InnerText
                    Case "FacePressureTop"
                        FacePressureTop = M.InnerText
                    Case "FacePressureIncrease"
                        FacePressureIncrease = M.InnerText

                    Case "WallpressureMode"
                        WallpressureMode = M.InnerText
                    Case "WallPressureTop"
                        WallPressureTop = M.InnerText
                    Case "WallPressureIncrease"
                        WallPressureIncrease = M.InnerText

                    Case "NumberOfSegmentsForTMBshield"
                        NumberOfSegmentsForTMBshield = M.InnerText
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Only the four pressure values are scaled; modes, soil loss percentages and the segment
        ''' count are not changed.
        ''' </summary>
        Sub ModifyUnits(ByRef u As UnitConversion, ByVal DoRound As Boolean)
            FacePressureTop *= u.S
            WallPressureTop *= u.S

            'pressure per length
            FacePressureIncrease *= (u.S / u.L)
            ' For example, with u.S = 2 and u.L = 4, a top value of 10 becomes 20 and an increase
            ' of 8 becomes 8 × 0.5 = 4.
            WallPressureIncrease *= (u.S / u.L)
            ' Rounding to u.rS decimals comes after scaling, so it acts on the converted values.
            If DoRound Then
                Me.FacePressureTop = Math.Round(Me.FacePressureTop, u.rS)
                Me.WallPressureTop = Math.Round(Me.WallPressureTop, u.rS)
                Me.FacePressureIncrease = Math.Round(Me.FacePressureIncrease, u.rS)
                Me.WallPressureIncrease = Math.Round(Me.WallPressureIncrease, u.rS)
            End If

        End Sub
    End Class



End Module
