' Serializes factor-of-safety requirements to XML and rebuilds lists of general soil codes from
' XML nodes. The writer nests one child element per FS_option inside a named parent, and each
' child holds IsAvailable and FSval as text. The readers walk child nodes by local name and ignore
' names they do not recognize. Repeated elements map to list indices in document order.
' ReadGeneralSoilCodeArrayToXML clears the target list and passes each General_SoilCode element to
' ReadGeneralSoilCodeXML. That routine hands soil code cases and resistance-factor sets to
' ReadSoilCodeCaseXML or to the sets' own ReadFromXML.
Imports System.Xml

Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Writes one parent element named by GENNAME and places one child per FS_option field inside
    ''' it. The writer must be positioned where a new element may start.
    ''' </summary>
    Public Sub WriteFSrequirementsToXML(ByRef w As XmlWriter, ByRef FS As FS_Requirements, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "factors")
        WriteFSoptionToXML(w, FS.FS_toe, "FS_toe")
        WriteFSoptionToXML(w, FS.FS_toe_Length, "FS_toe_Length")
        WriteFSoptionToXML(w, FS.FS_toe_Rotation, "FS_toe_Rotation")
        WriteFSoptionToXML(w, FS.FS_toe_Passive, "FS_toe_Passive")
        WriteFSoptionToXML(w, FS.FS_toe_Cantilever, "FS_toe_Cantilever")
        WriteFSoptionToXML(w, FS.FS_toe_Cantilever_L, "FS_toe_Cantilever")
        WriteFSoptionToXML(w, FS.FS_toe_Circular, "FS_toe_Circular")
        WriteFSoptionToXML(w, FS.FS_Basal, "FS_Basal")
        WriteFSoptionToXML(w, FS.FS_Basal_Prandtl, "FS_Basal_Prandtl")
        WriteFSoptionToXML(w, FS.FS_Basal_PrandtlCN, "FS_Basal_PrandtlCN")
        WriteFSoptionToXML(w, FS.FS_Basal_Circular, "FS_Basal_Circular")
        WriteFSoptionToXML(w, FS.FS_HYD, "FS_HYD")
        w.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Values are stored through CStr, so a Boolean becomes True or False text, which CBool can
    ''' read back.
    ''' </summary>
    Public Sub WriteFSoptionToXML(ByRef w As XmlWriter, ByRef FS As FS_option, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "factors")
        w.WriteElementString("IsAvailable", CStr(FS.IsAvailable))
        w.WriteElementString("FSval", CStr(FS.FSval))
        w.WriteEndElement()
    End Sub

    Public Sub ReadGeneralSoilCodeArrayToXML(ByRef wn As XmlNode, ByRef G As List(Of General_SoilCode))
        Dim oldn As String
        Dim i As New Integer
        Dim dummy As Integer
        i = -1
        ' Clearing first means the list ends up holding only what this node describes.
        G.Clear()

        For Each n As XmlNode In wn
            oldn = n.LocalName
            Select Case oldn
                Case "Number"
                    dummy = CInt(n.InnerText)
                    If dummy < 0 Then
                        Continue For
                    End If
                    ' Pre-allocates Number plus one entries, capped by the child count. For
                    ' example, Number 3 with 5 children adds 4 default entries, which later
                    ' General_SoilCode elements fill in order.
                    dummy = Math.Min(dummy, wn.ChildNodes.Count)
                    For jj As Integer = 0 To dummy
                        G.Add(New General_SoilCode)
                    Next
                Case "General_SoilCode"
                    i += 1
                    ' Grows the list when there are more General_SoilCode elements than
                    ' pre-allocated slots, so a missing or small Number element still loads every
                    ' entry.
                    If i >= G.Count Then
                        G.Add(New General_SoilCode)
                    End If
                    ReadGeneralSoilCodeXML(n, G(i))
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Because S is ByRef, a Nothing argument is replaced by a new instance that the caller also
    ''' sees.
    ''' </summary>
    Public Sub ReadGeneralSoilCodeXML(ByRef wn As XmlNode, ByRef S As General_SoilCode)
        Dim oldn As String
        If S Is Nothing Then S = New General_SoilCode
        ' Clearing the three lists lets each index counter below start at -1 and stay equal to the
        ' position of the item just added.
        S.PileR.Clear()
        S.PileR_AASHTO.Clear()
        S.S.Clear()

        For Each n As XmlNode In wn.ChildNodes
            oldn = n.LocalName
            Select Case oldn
                Case "Name"
                    S.Name = n.InnerText
                Case "HasAASHTOfefs"
                    ' CBool and CInt throw on text they cannot convert, which stops the read
                    ' partway through and leaves S partly filled.
                    S.HasAASHTOdefs = CBool(n.InnerText)


                Case "HasGeneralCodeMode"
                    S.HasGeneralCodeMode = CBool(n.InnerText)
                Case "GeneralCodeMode"
                    S.GeneralCodeMode = CInt(n.InnerText)


                Case "SoilCodeCases"
                    Dim m As New Integer
                    m = -1
                    For Each nn As XmlNode In n.ChildNodes
                        Dim strname As String = nn.LocalName
                        Select Case strname
                            Case "Cases"
                                Dim cases As Integer = CInt(nn.InnerText)


                            Case "SoilCodeCase"
                                ' m tracks the item just added, so S.S(m) is the new last entry.
                                m += 1
                                S.S.Add(New SoilCodeCase)
                                ReadSoilCodeCaseXML(nn, S.S(m))

                        End Select
                    Next


                Case "PileResistanceFactorSet"
                    Dim m As New Integer
                    m = -1
                    For Each nn As XmlNode In n.ChildNodes
                        Dim strname As String = nn.LocalName
                        Select Case strname
                            Case "Cases"
                                Dim cases As Integer = CInt(nn.InnerText)
                            Case "PileResistanceFactors"
                                m += 1
                                ' Each set is added empty and then filled by its own ReadFromXML
                                ' from the nested node.
                                S.PileR.Add(New PileResistanceFactors(0))
                                S.PileR(m).ReadFromXML(nn)
                        End Select
                    Next

                Case "PileResistanceFactorSetAASHTO"
                    Dim m As New Integer
                    m = -1
                    For Each nn As XmlNode In n.ChildNodes
                        Dim strname As String = nn.LocalName
                        Select Case strname
                            Case "Cases"
                                Dim cases As Integer = CInt(nn.InnerText)
                            Case "PileResistanceFactors"
                                m += 1
                                S.PileR_AASHTO.Add(New Pile_ResistaceFactorsAASHTO)
                                S.PileR_AASHTO(m).ReadFromXML(nn)
                        End Select
                    Next
            End Select

        Next

    End Sub

End Module
