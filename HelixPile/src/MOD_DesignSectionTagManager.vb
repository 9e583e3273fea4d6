' Hands out sequential string tags for supports (SUP_n), support elements (SUPE_n) and heel blocks
' (HEELB_n), and finds items in a DesignSection by tag. Each tag kind has its own integer counter;
' a tag is made by first advancing the counter and then reading the current tag. Duplicate support
' tags are repaired by moving the support counter past every tag already in use. The three
' counters round-trip through XML, either inside a larger writer or as a standalone string, so a
' reloaded section keeps numbering where it stopped.
Imports System.Text
Imports System.Xml
Imports System.IO
Module MOD_DesignSectionTagManager
    Public Class DesignSectionTagManager
        ''' <summary>
        ''' Starts at -1 so that the first increment gives SUP_0; it holds the last number handed
        ''' out, not the next free one.
        ''' </summary>
        Public NextTagSupport As Integer = -1 ' last support that was created and ahs already a value assigned
        Public NextTagHeelBlock As Integer = -1 'heel block tags ususally assigned later
        Public NextTagSupportElement As Integer = -1 'supportelement count 
        ''' <summary>
        ''' Copies the three counters into a new manager, so the copy and the original then advance
        ''' separately.
        ''' </summary>
        Function Clone() As DesignSectionTagManager
            Dim tagman As New DesignSectionTagManager 'provides the unique tag for the item
            tagman.NextTagHeelBlock = Me.NextTagHeelBlock
            tagman.NextTagSupport = Me.NextTagSupport
            tagman.NextTagSupportElement = Me.NextTagSupportElement
            Return tagman
        End Function
        ''' <summary>
        ''' Only increments the counter; callers read the new tag through ReturnCurrentSupportTag.
        ''' </summary>
        Function SetNextTagSupport() As Integer
            Me.NextTagSupport += 1
        End Function
        Function SetNextTagHeelBlock() As Integer
            Me.NextTagHeelBlock += 1
        End Function
        Function SetNextTagSupportElement() As Integer
            Me.NextTagSupportElement += 1
        End Function

        ''' <summary>
        ''' Builds the tag from the counter's current value without changing it, so calling it twice
        ''' gives the same tag.
        ''' </summary>
        Function ReturnCurrentSupportTag() As String
            Return "SUP_" & Me.NextTagSupport
        End Function
        Function ReturnCurrentSupportElementTag() As String
            Return "SUPE_" & Me.NextTagSupportElement
        End Function
        Function ReturnCurrentHeelBlockTag() As String
            Return "HEELB_" & Me.NextTagHeelBlock
        End Function

        ''' <summary>
        ''' Tags the support added last to DS.Supports, so at least one support must be present.
        ''' With the counter at 2, the last support becomes SUP_3.
        ''' </summary>
        Sub SetLastSupportTagAndIndex(ByRef DS As DesignSection)
            Dim SupportIndex As Integer = DS.Supports.Count - 1 'earlier one thatw ent in
            Me.SetNextTagSupport()
            DS.Supports(SupportIndex).Tag = Me.ReturnCurrentSupportTag
        End Sub
        ''' <summary>
        ''' Does the advance and the read in one call. With the counter at -1 it returns SUPE_0.
        ''' </summary>
        Function ReturnSetNextSupportElementTag() As String
            Me.NextTagSupportElement += 1
            Return "SUPE_" & Me.NextTagSupportElement
        End Function
        ''' <summary>
        ''' Advances the heel block counter and returns the new tag. The DS argument is not read.
        ''' </summary>
        Function SetLastHeelBlockTagAndIndex(ByRef DS As DesignSection) As String
            Me.SetNextTagHeelBlock()
            Return Me.ReturnCurrentHeelBlockTag
        End Function
        ''' <summary>
        ''' Compares in upper case, so "sup_3" finds SUP_3. It returns the first match, or Nothing
        ''' when no support matches.
        ''' </summary>
        Function ReturnSupportFromTag(ByRef DS As DesignSection, ByRef TAG As String) As Object
            If DS.Supports.Count = 0 Then
                Return Nothing
            End If
            For Each Sup In DS.Supports
                If Sup.Tag.ToUpper = TAG.ToUpper() Then
                    Return Sup
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Walks from the last support to the first. Once a later duplicate has been renamed, the
        ''' list rebuilt for an earlier copy finds that tag unique, so the first occurrence keeps
        ''' it.
        ''' </summary>
        Sub AdjustAllSupportTagAndCounterIfNotUnique(ByRef DS As DesignSection)
            If DS.Supports.Count <= 1 Then
                Exit Sub
            End If
            Dim i As Integer
            For i = DS.Supports.Count - 1 To 0 Step -1
                Call AdjustSupportTagAndCounterIfNotUnique(DS, DS.Supports(i).Tag)
            Next
        End Sub
        ''' <summary>
        ''' Renames TAG only when it occurs more than once, and the match here is case-sensitive.
        ''' For example, with tags SUP_0, SUP_1, SUP_1 and the counter at 1, the count is 2, so the
        ''' counter moves to 2; SUP_2 is not in use, so TAG becomes SUP_2 through the ByRef
        ''' parameter.
        ''' </summary>
        Sub AdjustSupportTagAndCounterIfNotUnique(ByRef DS As DesignSection, ByRef TAG As String)
            'creates current tag list from models supports
            Dim TagList As New List(Of String)
            For Each sup In DS.Supports
                TagList.Add(sup.Tag)
            Next
            Dim TaggedCOunter As Integer
            If TagList.Contains(TAG) Then
                TaggedCOunter = 0
                For Each te In TagList
                    If te = TAG Then TaggedCOunter += 1
                Next
                If TaggedCOunter = 1 Then Exit Sub
                Dim NewTag As String = TAG
                ' Skips every number already taken, so tags from loaded data that are ahead of the
                ' counter are not reused.
                While TagList.Contains(NewTag)
                    Me.NextTagSupport += 1
                    NewTag = "SUP_" & Me.NextTagSupport
                End While
                TAG = NewTag
            End If
        End Sub
        ''' <summary>
        ''' Matches tunnel instances case-insensitively and returns the first hit, or Nothing.
        ''' </summary>
        Function ReturnTunnelInstanceFromTag(ByRef DS As DesignSection, ByRef TAG As String) As Object
            If DS.TunnelInstances.Count = 0 Then
                Return Nothing
            End If
            For Each TUN In DS.TunnelInstances
                If TUN.Tag.ToUpper = TAG.ToUpper() Then
                    Return TUN
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' The prefix test is case-sensitive. "SUPE_1" does not start with "SUP_", so the order of
        ''' the checks does not matter. A tag with an unknown prefix gives -1.
        ''' </summary>
        Shared Function ItemTypeFromTag(ByRef TAG As String) As Integer
            'currently support elementsd do not have other members - therefore ther is no "element" type
            'design and result supots are indeed if different lists the same type concerning every properity and if they have results or not
            If TAG.StartsWith("SUP_") = True Then
                Return elementType.SupportLine
            End If
            If TAG.StartsWith("SUPE_") = True Then
                Return elementType.SupportElement
            End If
            If TAG.StartsWith("HEELB_") = True Then
                Return elementType.HeelBlock
            End If
            If TAG.StartsWith("TUN_") = True Then
                Return elementType.TunnelItem
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Uses the same case-insensitive first-match lookup, over DS.SupportElements.
        ''' </summary>
        Function ReturnSupportElementFromTag(ByRef DS As DesignSection, ByRef TAG As String) As Object
            If DS.SupportElements.Count = 0 Then
                Return Nothing
            End If
            For Each SUPE In DS.SupportElements
                If SUPE.Tag.ToUpper = TAG.ToUpper() Then
                    Return SUPE
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Writes the counters as text child elements of one TagManager element. ReadFromXML
        ''' expects these element names.
        ''' </summary>
        Sub WriteToXML(ByRef w As XmlWriter)
            w.WriteStartElement("TagManager")
            w.WriteAttributeString("ID", "DS")
            w.WriteElementString("NextTagSupport", NextTagSupport)
            w.WriteElementString("NextTagSupportElement", NextTagSupportElement)
            w.WriteElementString("NextTagHeelBlock", NextTagHeelBlock)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Takes the children of a TagManager element. Unknown names are ignored, and counters that
        ''' are absent keep their current values. InnerText is converted to Integer, so non-numeric
        ''' text throws.
        ''' </summary>
        Sub ReadFromXML(ByRef x1 As XmlNodeList)

            For Each xL1 As XmlNode In x1
                Select Case xL1.LocalName
                    Case "NextTagSupport"
                        NextTagSupport = xL1.InnerText
                    Case "NextTagSupportElement"
                        NextTagSupportElement = xL1.InnerText
                    Case "NextTagHeelBlock"
                        NextTagHeelBlock = xL1.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Wraps the manager in a TagManagerData root. Any exception gives an empty string instead
        ''' of partial XML.
        ''' </summary>
        Shared Function writeToXMLString(ByRef T As DesignSectionTagManager) As String

            Dim sb As New StringBuilder
            Try
                Dim settings As New XmlWriterSettings
                settings.Indent = True
                settings.IndentChars = vbTab
                settings.Encoding = New UTF8Encoding
                Dim w As XmlWriter = XmlWriter.Create(sb, settings)

                w.WriteStartElement("TagManagerData")
                w.WriteAttributeString("ID", "ITEMS")

                T.WriteToXML(w)

                w.WriteEndElement()
                w.Flush()
                w.Close()
            Catch ex As Exception
                Return ""
            End Try

            Return sb.ToString()

        End Function

        ''' <summary>
        ''' P is replaced by a fresh manager before parsing. On failure P keeps whatever was read so
        ''' far, otherwise the -1 defaults, and the function returns False.
        ''' </summary>
        Shared Function readXMLString(ByRef xml As String, ByRef P As DesignSectionTagManager) As Boolean
            P = New DesignSectionTagManager

            Try
                Dim r As XmlReader = XmlReader.Create(New StringReader(xml))

                Dim doc As New XmlDocument
                doc.Load(r)

                ' Selects only the root element. The loop below then finds the TagManager children
                ' inside it.
                Dim xNodList As XmlNodeList = doc.SelectNodes("/TagManagerData")

                For Each xN As XmlNode In xNodList
                    Select Case xN.LocalName
                        Case "TagManagerData"
                            For Each xn2 As XmlNode In xN.ChildNodes
                                Select Case xn2.LocalName
                                    Case "TagManager"
                                        P.ReadFromXML(xn2.ChildNodes)
                                End Select
                            Next
                    End Select
                Next

                r.Close()
            Catch ex As Exception
                Return False
            End Try

            Return True
        End Function

    End Class
End Module
