''' <summary>
''' Holds one utility section (a steel or HDPE type flag, a material name, beam geometry and a tag
''' string) and moves it to and from XML. Tags come from a shared counter that every instance uses.
''' The list writer saves that counter and the list reader restores it, so tags made after a load
''' carry on from the saved value. Tag lookups find a section in a list or array, and ReturnWeight
''' combines the beam area with a specific gravity taken from the project.
''' </summary>
Module MOD_UtilitySection

    Public Class UtilitySection
        Public TYPE As Integer = 0 '* 0 = STEEL; 1 = HDPE;
        Public MATERIAL_NAME As String = "" 'Not used if steel (only considers the specific gravity of the material)
        Public BM As MOD_SteelBeams.SteelBeam '* Geometry (Use zero value for thickness if HDPE tubing)
        Public TAG As String = "" '* Unique Identifier

        ''' <summary>
        ''' Starts at -1 so the first GetNextTag call returns "UTLSEC_0". It is shared by all
        ''' instances and only advances.
        ''' </summary>
        Public Shared NextTagCounter As Integer = -1

        Public Sub New(Optional SetTag As Boolean = False)
            Me.BM.Type = 1
            If SetTag = True Then Me.TAG = GetNextTag()
        End Sub

        ''' <summary>
        ''' Passes True to Clone, so each copy keeps its original's tag and ReturnFromTag finds it
        ''' in either list. No new tag is drawn from the counter.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of UtilitySection)) As List(Of UtilitySection)
            CloneList = New List(Of UtilitySection)
            For Each B In L
                CloneList.Add(B.Clone(True))
            Next
        End Function

        Public Function Clone(ByVal OptCopyTags As Boolean) As UtilitySection
            ' When tags are not copied, the constructor draws a fresh tag and advances the shared
            ' counter. When they are copied, the counter is left unchanged.
            Clone = New UtilitySection(Not OptCopyTags)
            Clone.TYPE = Me.TYPE
            Clone.MATERIAL_NAME = Me.MATERIAL_NAME
            Clone.BM = Me.BM
            If OptCopyTags = True Then Clone.TAG = Me.TAG
        End Function


        Public Shared Function GetNextTag() As String
            NextTagCounter = NextTagCounter + 1
            GetNextTag = "UTLSEC_" & NextTagCounter
        End Function
        ''' <summary>
        ''' The ID attribute is written but ReadXML never reads it; only the child elements are
        ''' restored. The numeric TYPE is written as text.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String, Optional GENNAME As String = "UtilitySection")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TYPE", TYPE)
            w.WriteElementString("MATERIAL_NAME", MATERIAL_NAME)
            w.WriteElementString("TAG", TAG)
            WriteSteelBeamToXML(Me.BM, w, "Beam", "BM")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children with other names are ignored. Any field missing from the XML keeps its
        ''' constructor default.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xmlIn As Xml.XmlNode In wn
                Select Case xmlIn.LocalName
                    Case "TYPE"
                        TYPE = xmlIn.InnerText
                    Case "MATERIAL_NAME"
                        MATERIAL_NAME = xmlIn.InnerText
                    Case "TAG"
                        TAG = xmlIn.InnerText
                    Case "BM"
                        ReadSteelBeamFromXML(Me.BM, xmlIn)

                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes the counter before the sections. Each section gets its zero-based list position
        ''' as its ID and the default element name "UtilitySection", which is the name ReadXMLlist
        ''' matches. A null list gives an element holding only the counter.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef L As List(Of UtilitySection), Optional ByRef GenName As String = "UtilitySectionList")
            w.WriteStartElement(GenName)
            w.WriteAttributeString("ID", "List")
            w.WriteElementString("NextTagCounter", NextTagCounter)

            If Not L Is Nothing Then
                Dim iC As Integer = -1
                For Each B In L
                    iC = iC + 1
                    B.WriteToXML(w, iC)
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the caller's list, even if the XML holds no sections. The sections are built
        ''' with SetTag False, so reading does not advance the counter.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of UtilitySection))
            L = New List(Of UtilitySection)
            For Each xmlIn As Xml.XmlNode In wn
                Select Case xmlIn.LocalName
                    Case "NextTagCounter"
                        NextTagCounter = xmlIn.InnerText
                    Case "UtilitySection"
                        Dim B As New UtilitySection(False)
                        B.ReadXML(xmlIn.ChildNodes)
                        L.Add(B)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Returns the first section in list order whose tag matches, or Nothing when the list is
        ''' null or nothing matches.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef L As List(Of UtilitySection), ByRef TAG_TO_MATCH As String) As UtilitySection
            If L Is Nothing Then
                ReturnFromTag = Nothing
            Else
                For Each B In L
                    If B.TAG = TAG_TO_MATCH Then
                        ReturnFromTag = B
                        Exit Function
                    End If
                Next
                ReturnFromTag = Nothing
            End If
        End Function
        Public Shared Function ReturnFromTag(ByRef L() As UtilitySection, ByRef TAG_TO_MATCH As String) As UtilitySection
            If L Is Nothing Then
                ReturnFromTag = Nothing
            Else

                For Each B In L
                    If B.TAG = TAG_TO_MATCH Then
                        ReturnFromTag = B
                        Exit Function
                    End If
                Next
                ReturnFromTag = Nothing
            End If

        End Function
        ''' <summary>
        ''' Returns the zero-based position of the first match, or -1 for a null list or no match.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef L As List(Of UtilitySection), ByRef TAG_TO_MATCH As String) As Integer
            If L Is Nothing Then
                ReturnIndexFromTag = -1
            Else
                For I As Integer = 0 To L.Count - 1 Step 1
                    If L(I).TAG = TAG_TO_MATCH Then
                        ReturnIndexFromTag = I
                        Exit Function
                    End If
                Next
                ReturnIndexFromTag = -1
            End If
        End Function
        ''' <summary>
        ''' Weight is area times specific gravity, then a unit division. Steel uses the project's
        ''' first steel entry. A TYPE other than 0 or 1 leaves SG at 0, so the weight is 0. Example:
        ''' UnitSystem 1, area 2, SG 490 gives 2 × 490 / 144 ≈ 6.81.
        ''' </summary>
        Public Function ReturnWeight(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            Dim AREA As Double = Me.BM.A
            Dim SG As Double

            Select Case Me.TYPE
                Case 0
                    SG = P3.Steel(0).g
                Case 1
                    Dim H = MOD_HDPE_MATERIALS.HDPE_Material.ReturnIndexFromTag(P3.HPDE_Materials, Me.MATERIAL_NAME)
                    If H >= 0 Then
                        SG = P3.HPDE_Materials(H).g
                    Else
                        ' Used when MATERIAL_NAME matches no HDPE material: 0.95 times the first
                        ' water entry's g, scaled by ConvG.
                        SG = P3.DesignSections(0).Water(0).g * P3.GeneralInfo.ConvG * 0.95
                    End If
            End Select
            If P3.GeneralInfo.UnitSystem = 1 Then
                Return AREA * SG / (12 * 12) '* From gpcf to lbf/in2
            Else
                Return AREA * SG / P3.GeneralInfo.ConvLD ^ 2 '* to kN
            End If

        End Function
        ''' <summary>
        ''' The result depends only on MyU, not on TYPE or the material: 6.5e-6 when MyU is 1,
        ''' otherwise 11.69e-6.
        ''' </summary>
        Public Function ReturnThermalExpansionCoefficient(ByRef MyU As Integer) As Double
            If MyU = 1 Then Return 6.5 / 1000000.0# Else Return 11.69 / 1000000.0#
        End Function

    End Class

End Module
