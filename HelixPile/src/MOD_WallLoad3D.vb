' Holds a load spread over a wall area, keyed by a perimeter tag and a segment tag, with deep
' copying, unit conversion, XML storage and lookup by tag pair. A list is written under one
' wrapper element, and each item's ID is its zero-based position. A list is read back by
' rebuilding it from child elements named WallAreaLoad3D.
Imports System.Xml
Module MOD_WallLoad3D

    Class WallAreaLoad3D

        ''' <summary>
        ''' compiled with WallPerimeter_TAG and WallSegment_TAG
        ''' </summary>
        Public WALLPERIMETER_TAG As String

        ''' <summary>
        ''' compiled with WallPerimeter_TAG and WallSegment_TAG
        ''' </summary>
        Public WALLSEGMENT_TAG As String

        Public Load As MOD_AreaLoad.AreaLoad

        ''' <summary>
        ''' The constructor creates Load, so Clone, ModifyUnits and WriteToXML can use it on a new
        ''' object straight away.
        ''' </summary>
        Sub New()

            Load = New MOD_AreaLoad.AreaLoad

        End Sub

        Public Function Clone() As wallareaload3d

            Clone = New wallareaload3d

            ' The tags are immutable strings, so sharing them between the copy and the source is
            ' harmless, while Load is copied through its own Clone.
            Clone.WALLSEGMENT_TAG = Me.WALLSEGMENT_TAG
            Clone.WALLPERIMETER_TAG = Me.WALLPERIMETER_TAG
            Clone.Load = Me.Load.Clone

        End Function

        Public Shared Function CloneList(ByRef L As List(Of WallAreaLoad3D)) As List(Of WallAreaLoad3D)

            Dim LNew As New List(Of WallAreaLoad3D)
            For Each V In L
                LNew.Add(V.Clone)
            Next
            Return LNew

        End Function

        Public Sub ModifyUnits(ByVal u As UnitConversion, ByVal DoRound As Boolean)

            Load.ModifyUnits(u, DoRound)

        End Sub

        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of WallAreaLoad3D))

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")

            ' Starting at -1 means the first item gets ID 0, so three loads are written with IDs
            ' 0, 1 and 2.
            Dim count As Integer = -1
            For Each V As WallAreaLoad3D In L
                count += 1
                V.WriteToXML(w, count)

            Next
            w.WriteEndElement()

        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of WallAreaLoad3D))

            ' The target list is emptied before reading, so it ends up holding only what this node
            ' list contains, in document order.
            L.Clear()
            For Each b As XmlNode In wn

                Select Case b.LocalName
                    Case "WallAreaLoad3D"
                        Dim V As New WallAreaLoad3D
                        V.ReadXML(b.ChildNodes)
                        L.Add(V)
                End Select
            Next

        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As String, Optional GENNAME As String = "WallAreaLoad3D")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("WALLPERIMETER_TAG", WALLPERIMETER_TAG)
            w.WriteElementString("WALLSEGMENT_TAG", WALLSEGMENT_TAG)

            If Load IsNot Nothing Then
                Load.WriteToXml(w, "Load")
            End If

            w.WriteEndElement()

        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)

            ' Child elements that are not listed here are ignored, and fields with no matching
            ' element keep their current values.
            For Each b As XmlNode In wn

                Select Case b.LocalName

                    Case "WALLPERIMETER_TAG"
                        WALLPERIMETER_TAG = b.InnerText

                    Case "WALLSEGMENT_TAG"
                        WALLSEGMENT_TAG = b.InnerText

                    Case "AreaLoad"
                        Load = New MOD_AreaLoad.AreaLoad
                        Load.ReadFromXML(b)

                End Select

            Next

        End Sub

        ''' <summary>
        ''' returns from L Matching Perimetro Finito and Segmento Wall specified
        ''' </summary>
        Public Shared Function ReturnFromMatchingTags(ByRef WP_TAG As String, ByRef WSEG_TAG As String, ByRef L As List(Of wallareaload3d)) As List(Of wallareaload3d)

            ' The result holds the same instances as L, not copies, so changes made through it
            ' also change L's entries.
            Dim Lout As New List(Of wallareaload3d)
            For Each V In L
                If V.WALLPERIMETER_TAG = WP_TAG And V.WALLSEGMENT_TAG = WSEG_TAG Then
                    Lout.Add(V)
                End If
            Next
            Return Lout

        End Function


    End Class

End Module
