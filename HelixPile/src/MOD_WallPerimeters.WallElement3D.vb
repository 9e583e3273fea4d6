' Loads wall elements from XML, looks them up by tag and tests how their Bottom..Top elevation
' ranges overlap. ReadXMLlist empties the caller's list and builds one element per "WallElement3D"
' node, each filling itself through ReadXML, which ignores unknown child names and leaves absent
' fields unchanged. Tag lookups scan in list order and return the first match. Overlap tests treat
' ranges that only touch as not overlapping, while the elevation search includes both ends.
' FEM3D_WallConnection holds a connection's spring stiffnesses and writes them under the same
' element names its ReadXML expects, so the two round-trip.
Option Strict Off

Imports G = HelixPile.ModGlobalDefinitions
Imports System.Xml
Imports HelixPile.MOD_StageItemActive
Partial Module MOD_WallPerimeters

    Partial Public Class WallElement3D          'Wall Element for generic wall design



        ''' <summary>
        ''' With Option Strict Off, each InnerText string is converted implicitly to the field's
        ''' type, so text that cannot be converted throws instead of being skipped.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "Name" : Name = n.InnerText
                    Case "TAG" : Tag = n.InnerText
                    Case "UseMainWallSection" : UseMainWallSection = n.InnerText
                    Case "WallSectionTag" : WallSectionTag = n.InnerText
                    Case "Xoff" : Xoff = n.InnerText

                    Case "Top" : Top = n.InnerText
                    Case "Bottom" : Bottom = n.InnerText

                    Case "PositionOption" : PositionOption = n.InnerText
                    Case "IsSlave" : IsSlave = n.InnerText
                    Case "LengthMode" : LengthMode = n.InnerText

                    Case "TOP_CONNECTION_TYPE" : TOP_CONNECTION_TYPE = n.InnerText
                    Case "TOP_CONNECTED_ITEM_TAG" : TOP_CONNECTED_ITEM_TAG = n.InnerText

                    Case "BOT_CONNECTION_TYPE" : BOT_CONNECTION_TYPE = n.InnerText
                    Case "BOT_CONNECTED_ITEM_TAG" : BOT_CONNECTED_ITEM_TAG = n.InnerText

                    Case "ConnectionBotFixityType" : ConnectionBotFixityType = n.InnerText
                    Case "ConnectionTopFixityType" : ConnectionTopFixityType = n.InnerText

                    Case "StageManager"
                        ' A fresh manager replaces any existing one, so stage data is never merged
                        ' with earlier state.
                        StageManager = New ItemActiveStateManager
                        Me.StageManager.ReadXML(n.ChildNodes)
                End Select
            Next
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef WL As System.Collections.Generic.List(Of WallElement3D))
            ' The caller's list is emptied first, so it ends empty when no "WallElement3D" node is
            ' present.
            WL.Clear()
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "WallElement3D"
                        Dim Welement As New WallElement3D(False)
                        Welement.ReadXML(n.ChildNodes)
                        WL.Add(Welement)
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Returns Nothing for a null or empty list or when no tag matches; with duplicate tags
        ''' only the first element is found.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef NN As System.Collections.Generic.List(Of WallElement3D), ByRef TAG_TO_MATCH As String) As WallElement3D
            If NN Is Nothing Then Return Nothing
            If NN.Count = 0 Then Return Nothing

            For i As Integer = 0 To NN.Count - 1
                If (NN(i).Tag = TAG_TO_MATCH) Then Return NN(i)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same search as ReturnFromTag but yields the position, with -1 meaning not found.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef NN As System.Collections.Generic.List(Of WallElement3D), ByRef TAG_TO_MATCH As String) As Integer
            If NN Is Nothing Then Return -1
            If NN.Count = 0 Then Return -1

            For i As Integer = 0 To NN.Count - 1
                If (NN(i).Tag = TAG_TO_MATCH) Then Return i
            Next
            Return -1
        End Function


        ''' <summary>
        ''' Overlap needs a strict interval intersection: with Me at 0..3, an element at 3..5 gives
        ''' False because its Bottom equals Me.Top, while one at 2..5 gives True.
        ''' </summary>
        Public Function ElementsOverlapSides(ByRef o As WallElement3D) As Boolean
            If o.Top <= Me.Bottom Then Return False
            If o.Bottom >= Me.Top Then Return False

            Return True
        End Function

        ''' <summary>
        ''' If Me is itself in L and its Top is above its Bottom, its own index is included.
        ''' </summary>
        Public Function ListOfOverlapItems(ByRef L As List(Of WallElement3D)) As List(Of Integer)
            Dim Ris As New List(Of Integer)
            For i As Integer = 0 To L.Count - 1
                If (Me.ElementsOverlapSides(L(i))) Then
                    Ris.Add(i)
                End If
            Next
            Return Ris
        End Function

        Public Function ElementsOverlapSides(ByRef ELT As Double, ByRef ELB As Double) As Boolean
            If ELT <= Me.Bottom Then Return False
            If ELB >= Me.Top Then Return False

            Return True
        End Function


        ''' <summary>
        ''' Both ends are inclusive and -1 stands for the wall segment itself: EL=3, segment 0..5,
        ''' elements 0..3, 3..6 and 4..8 give [-1, 0, 1].
        ''' </summary>
        Public Shared Function ListOfElementIndexesAtElevation(ByRef EL As Double, ByRef L As List(Of WallElement3D), ByRef ELwallSEGTOP As Double, ByRef ELwallSEGBOT As Double) As List(Of Integer)
            Dim Ris As New List(Of Integer)

            If (EL <= ELwallSEGTOP) And (EL >= ELwallSEGBOT) Then Ris.Add(-1)
            For i As Integer = 0 To L.Count - 1
                If (EL <= L(i).Top) And (EL >= L(i).Bottom) Then
                    Ris.Add(i)
                End If
            Next
            Return Ris
        End Function

    End Class



    Public Class FEM3D_WallConnection
        Public TYPE As Integer                      'TYPE 0 = HINGED; 1 = FIXED
        Public Kx As Double = 900000       'ktm/m2
        Public Ky As Double = 900000       'ktm/m2
        Public Kz As Double = 900000       'ktm/m2
        Public KxROT As Double = 1.0!  'ktm/rad
        Public kyROT As Double = 1.0!  'ktm/rad
        Public KzROT As Double = 1.0!   'ktm/rad

        ''' <summary>
        ''' Every field is a value type, so the copy shares no state with the original.
        ''' </summary>
        Public Function clone() As FEM3D_WallConnection
            Return New FEM3D_WallConnection With {.TYPE = TYPE, .Kx = Kx, .Ky = Ky, .Kz = Kz, .KxROT = KxROT, .kyROT = kyROT, .KzROT = KzROT}
        End Function

        ''' <summary>
        ''' GENNAME lets the same layout be written under another element name, and the ID goes in
        ''' an attribute rather than a child element.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String, Optional ByVal GENNAME As String = "FEM3D_WallConnection")

            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Type", TYPE)
            w.WriteElementString("Kx", Kx)
            w.WriteElementString("Ky", Ky)
            w.WriteElementString("Kz", Kz)
            w.WriteElementString("KxROT", KxROT)
            w.WriteElementString("kyROT", kyROT)
            w.WriteElementString("KzROT", KzROT)
            w.WriteEndElement()
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Missing elements keep their current values, so a new instance keeps the 900000 and 1.0
        ''' defaults for any stiffness not present.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each n As XmlNode In wn
                Select Case n.LocalName
                    Case "Type"
                        TYPE = n.InnerText
                    Case "Kx"
                        Kx = n.InnerText
                    Case "Ky"
                        Ky = n.InnerText
                    Case "Kz"
                        Kz = n.InnerText
                    Case "KxROT"
                        KxROT = n.InnerText
                    Case "kyROT"
                        kyROT = n.InnerText
                    Case "KzROT"
                        KzROT = n.InnerText
                End Select
            Next
        End Sub
    End Class

End Module
