' Computes where a strut's stub connection piece sits and stores the parts of a hydraulic strut as
' typed, length-ranged components. The strut method clones the strut's nodes, resolves the start
' and end positions through SetStartAndEndNodes, then places the stub point back from the end
' toward the start. Each HYDstrutComponent can be copied, written to and read from XML (singly or
' as an indexed list), turned into a delimited text line and parsed back, and described as a
' label.
Imports System.Xml
Imports MathNet.Numerics

Partial Module MOD_Struts3D

    Partial Public Class Strut3DD


        ''' <summary>
        ''' Returns a two-item list (the end node from a second SetStartAndEndNodes pass, then the
        ''' stub point), or Nothing when the first pass reports outFlag2 as False.
        ''' </summary>
        Public Function GetStubEndStartCoordinates(ByRef P3 As Project3D_Deep) As List(Of NODE)
            ' The connection is found from this strut's Tag together with the Tag of the wale
            ' segment at WL2_Index, and it supplies both the beam type and the stub length used
            ' below.
            Dim sci As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(P3.SteelConnections, Tag, P3.WaleSegments(Me.WL2_Index).Tag)
            Dim N_sta As New NODE(False)
            Dim N_end As New NODE(False)
            Dim N_stub As New NODE(False)
            Dim dist As Double
            ' Nodes are cloned, so moving them never changes the shared project node list; the end
            ' node stays at its default when N2 is negative.
            N_sta = P3.NODES(Me.N1).Clone(False)
            If Me.N2 >= 0 Then
                N_end = P3.NODES(Me.N2).Clone(False)
            End If
            Dim Ang1 As Double = 0
            Dim Ang2 As Double = 0
            If Me.GENERALTYPE <> 3 Then
                Dim Off1 As Double
                Dim Off2 As Double
                If Me.UseWaleN1 Then
                    Off1 = Me.OFFset1
                End If
                If Me.UseWaleN2 Then
                    Off2 = Me.OFFset2
                End If
            End If
            ' For general type 4 both ends use the horizontal angle of the WL1 wale segment, while
            ' every other type passes zero angles.
            If Me.GENERALTYPE = 4 Then
                Ang1 = P3.WaleSegments(Me.WL1_Index).GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
                Ang2 = Ang1
            End If
            Dim outFlag1 As Boolean
            Dim outFlag2 As Boolean
            SetStartAndEndNodes(N_sta, N_end, P3.NODES, Ang1, Ang2, P3.WallPerimeters, P3.WaleSegments, True, P3, outFlag1, outFlag2)
            ' A False outFlag2 skips the second pass and the stub calculation.
            If outFlag2 = False Then
                Return Nothing
            End If
            Dim NN2_sta As New NODE(False)
            Dim NN2_end As New NODE(False)
            ' outFlag2 is already True here, so this second pass on fresh nodes always runs, and
            ' its end node is the first item returned.
            If (outFlag1 Or outFlag2) Then
                SetStartAndEndNodes(NN2_sta, NN2_end, P3.NODES, Ang1, Ang2, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)
            End If
            ' Plan distance scales the offset below, so start and end must differ in X or Y, or
            ' the division is by zero.
            dist = Node_DistancePlan(N_sta, N_end)
            ' Beam type 3 puts the stub directly above or below the end point at the start's
            ' elevation, with no length offset.
            If sci.ConnectionBeamType = 3 Then
                N_stub.X = N_end.X
                N_stub.Y = N_end.Y
                N_stub.Z = N_sta.Z
            Else
                ' Moves from the end toward the start by Stub_L times ConvDX per unit of plan
                ' distance, giving a plan offset of exactly that converted length with Z following
                ' the strut's slope, e.g. end (0,0,0), start (3,4,2), dist 5, converted length 1
                ' gives stub (0.6,0.8,0.4).
                N_stub.X = N_end.X + sci.Stub_L * P3.GeneralInfo.ConvDX / dist * (N_sta.X - N_end.X)
                N_stub.Y = N_end.Y + sci.Stub_L * P3.GeneralInfo.ConvDX / dist * (N_sta.Y - N_end.Y)
                N_stub.Z = N_end.Z + sci.Stub_L * P3.GeneralInfo.ConvDX / dist * (N_sta.Z - N_end.Z)
            End If
            '---------------------------
            'RETURN
            Return New List(Of NODE) From {NN2_end.Clone(False), N_stub.Clone(False)}
        End Function


    End Class
    ''' <summary>
    ''' Type takes one of the constants below, and getDescription labels only those three values.
    ''' </summary>
    Public Class HYDstrutComponent
        Public Const HYDSTRUTCOMP_MAIN As Integer = 0
        Public Const HYDSTRUTCOMP_HYDRAULIC As Integer = 1
        Public Const HYDSTRUTCOMP_TRANSITION As Integer = 3
        Public Type As Integer
        Public Length As Double
        Public LengthOut As Double
        Public isReverse As Boolean = False
        Public rangeMin As Double
        Public rangeMax As Double

        ''' <summary>
        ''' Copies all six fields into a new, independent component.
        ''' </summary>
        Public Function clone() As HYDstrutComponent
            Return New HYDstrutComponent() With {
                .Type = Type,
                .Length = Length,
                .LengthOut = LengthOut,
                .isReverse = isReverse,
                .rangeMin = rangeMin,
                .rangeMax = rangeMax
            }
        End Function

        ''' <summary>
        ''' Wraps the list in one element carrying the given ID, and each item gets a zero-based
        ''' position as its own ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of HYDstrutComponent))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim cont As Integer = -1
            For Each h As HYDstrutComponent In L
                cont += 1
                h.WriteToXML(wn, "HYDstrutComponent", cont)
            Next
            wn.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of HYDstrutComponent))
            Dim GenNode As Xml.XmlNode
            ' The list is emptied first, so it holds only the components read; child nodes with
            ' other names are ignored, and the ID attribute is not read back.
            L.Clear()
            For Each GenNode In wn
                Select Case GenNode.LocalName
                    Case "HYDstrutComponent"
                        Dim W As New HYDstrutComponent()
                        W.ReadXML(GenNode.ChildNodes)
                        L.Add(W)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Numbers and the Boolean are written through implicit string conversion, one child
        ''' element per field.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Type", Type)
            wn.WriteElementString("Length", Length)
            wn.WriteElementString("LengthOut", LengthOut)
            wn.WriteElementString("isReverse", isReverse)
            wn.WriteElementString("rangeMin", rangeMin)
            wn.WriteElementString("rangeMax", rangeMax)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields are matched by element name, so order does not matter and a missing element
        ''' leaves that field's current value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            Dim GenNode As System.Xml.XmlNode
            For Each GenNode In wn
                Select Case GenNode.LocalName
                    Case "Type"
                        Type = GenNode.InnerText
                    Case "Length"
                        Length = GenNode.InnerText
                    Case "LengthOut"
                        LengthOut = GenNode.InnerText
                    Case "isReverse"
                        isReverse = GenNode.InnerText
                    Case "rangeMin"
                        rangeMin = GenNode.InnerText
                    Case "rangeMax"
                        rangeMax = GenNode.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Fields go out in a fixed order, separated by DIV, with the line ending in vbCrLf.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Return Type & DIV & Length & DIV & LengthOut & DIV & isReverse & DIV & rangeMin & DIV & rangeMax & vbCrLf
        End Function
        ''' <summary>
        ''' Reads fields in the same order ToString writes them, and the last field ends at vbCrLf
        ''' rather than DIV.
        ''' </summary>
        Public Overloads Sub FromString(ByRef n As Integer, ByRef e As String, ByRef DIV As String, ByRef MyVER As Double)
            Me.Type = GetTextToCharNew(e, n, DIV)
            Me.Length = GetTextToCharNew(e, n, DIV)
            Me.LengthOut = GetTextToCharNew(e, n, DIV)
            Me.isReverse = GetTextToCharNew(e, n, DIV)
            Me.rangeMin = GetTextToCharNew(e, n, DIV)
            Me.rangeMax = GetTextToCharNew(e, n, vbCrLf)
        End Sub

        ''' <summary>
        ''' Length shows at most two decimals, e.g. type 0 with length 2.5 gives "Main (L=2.5)".
        ''' </summary>
        Public Function getDescription() As String
            Select Case Me.Type
                Case 0
                    Return String.Format("Main (L={0:0.##})", Me.Length)
                Case 1
                    Return String.Format("Hydraulic (L={0:0.##})", Me.Length)
                Case 3
                    Return String.Format("Transition (L={0:0.##})", Me.Length)
                Case Else
                    Return Nothing
            End Select
        End Function

    End Class
End Module
