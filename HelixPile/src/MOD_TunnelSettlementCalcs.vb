' Holds the options and the per-stage results of a tunnel settlement analysis.
' TunnelSettlementOptions carries two switches and a DX value; it can copy itself, set a default
' DX from a unit flag, write and read XML, and rescale by a unit factor. TunnelSettlementResults2D
' keeps one stage's profile as a node list P, with the lists DXPT and ELw running alongside it,
' and a stage can be looked up by its number. Its queries scan P in order, so the nodes must be
' sorted by ascending X.
Imports System.Xml

Module MOD_TunnelSettlementCalcs

    Public Class TunnelSettlementOptions
        Public PerformAnalysis As Boolean
        ''' <summary>
        ''' DX starts at 5.0, the same value SetDefault gives when MyU is 1 or less.
        ''' </summary>
        Public DX As Double = 5.0
        Public IncludeConsolidation As Boolean
        Public Function Clone() As TunnelSettlementOptions
            Dim myOptions As New TunnelSettlementOptions
            myOptions.PerformAnalysis = PerformAnalysis
            myOptions.DX = DX
            myOptions.IncludeConsolidation = IncludeConsolidation
            Return myOptions
        End Function
        Public Sub SetDefault(ByRef MyU As Integer)
            DX = 5.0
            If MyU > 1 Then DX = 1.5
        End Sub
        ''' <summary>
        ''' The Booleans and the Double are passed where strings are expected, so each is written as
        ''' its implicit string conversion. ReadXML reads the same child names back.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("TunnelSettlementOptions")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("PerformAnalysis", PerformAnalysis)
            w.WriteElementString("DX", DX)
            w.WriteElementString("IncludeConsolidation", IncludeConsolidation)
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Only the three known child names are applied and all others are ignored. A missing
        ''' element keeps its current value, and InnerText that cannot convert throws.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xN As XmlNode In wn
                Select Case xN.LocalName
                    Case "PerformAnalysis" : PerformAnalysis = xN.InnerText
                    Case "DX" : DX = xN.InnerText
                    Case "IncludeConsolidation" : IncludeConsolidation = xN.InnerText
                End Select
            Next xN
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            ' DX is scaled by the length factor rL of U.
            DX *= U.rL

            If DoRound = True Then
                DX = Math.Round(DX, U.rL)

            End If

        End Sub

    End Class
    Public Class TunnelSettlementCalculator

    End Class


    Public Class TunnelSettlementResults2D

        Public StageNumber As Integer
        Public P As New List(Of NODE)
        ''' <summary>
        ''' Nodes are cloned one by one, and ELw and DXPT are copied into the new lists, so the
        ''' clone shares no list with the original.
        ''' </summary>
        Public Function Clone() As TunnelSettlementResults2D
            Dim RR As New TunnelSettlementResults2D
            RR.StageNumber = StageNumber
            For Each N In P
                RR.P.Add(N.Clone(True))
            Next
            If ELw IsNot Nothing Then
                RR.ELw.AddRange(ELw)
            End If
            If DXPT IsNot Nothing Then
                RR.DXPT.AddRange(DXPT)
            End If
            RR.xREF = xREF

            Return RR
        End Function

        ''' <summary>
        ''' Returns the first entry whose StageNumber equals MyN, or -1 when L is Nothing or no
        ''' stage matches.
        ''' </summary>
        Public Shared Function GetIndexForStage(ByRef L As List(Of TunnelSettlementResults2D), ByRef MyN As Integer) As Integer
            If L Is Nothing Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i).StageNumber = MyN Then Return i
            Next
            Return -1
        End Function
        Public Shared Function GetObjectForStage(ByRef L As List(Of TunnelSettlementResults2D), ByRef MyN As Integer) As TunnelSettlementResults2D
            Dim jj As Integer = GetIndexForStage(L, MyN)
            If jj < 0 Then Return Nothing
            Return L(jj)
        End Function
        ''' <summary>
        ''' Nothing becomes 0.0 in a Double function, and Max starts at 0. So an empty list gives 0,
        ''' and all-negative Y values such as {-2, -5} also give 0.
        ''' </summary>
        Public Function GetMaxDY() As Double
            If P Is Nothing Then Return Nothing
            If P.Count = 0 Then Return Nothing
            Dim Max As Double
            For i As Integer = 0 To P.Count - 1
                Max = Math.Max(Max, P(i).Y)
            Next
            Return Max
        End Function
        ''' <summary>
        ''' Takes the largest of the per-stage maxima, so the same floor of 0 applies.
        ''' </summary>
        Public Shared Function GetMaxDY(ByRef L As List(Of TunnelSettlementResults2D)) As Double
            If L Is Nothing Then Return Nothing
            If L.Count = 0 Then Return Nothing
            Dim Max As Double
            For Each RR In L
                Max = Math.Max(Max, RR.GetMaxDY)
            Next
            Return Max
        End Function
        ''' <summary>
        ''' Restituisce 0.0 se MyX fuori intervallo
        ''' </summary>
        Public Function GetSettlementAtX(ByRef MyX As Double) As Double

            ' With fewer than two nodes, or with MyX outside the range of the first and last X,
            ' the result is 0.0.
            If P Is Nothing Then Return Nothing
            If P.Count <= 1 Then Return Nothing
            If MyX < P.First.X Then Return Nothing
            If MyX > P.Last.X Then Return Nothing

            ' The first segment that brackets MyX is used, so at a node shared by two segments the
            ' left segment wins.
            For i = 0 To P.Count - 2
                If MyX >= P(i).X And MyX <= P(i + 1).X Then
                    Return Find_VALinBetweenX(MyX, P(i).X, P(i).Y, P(i + 1).X, P(i + 1).Y)
                End If
            Next
            Return Nothing

        End Function


        ''' <summary>
        ''' DXPT is indexed like P: GetDXAtX reads DXPT(i) beside P(i), and the extension step grows
        ''' DXPT together with P.
        ''' </summary>
        Public ELw As New List(Of Double)
        Public DXPT As New List(Of Double)
        Public Function GetMaxDX() As Double
            If DXPT Is Nothing Then Return Nothing
            If DXPT.Count = 0 Then Return Nothing
            Dim Max As Double
            For i As Integer = 0 To DXPT.Count - 1
                Max = Math.Max(Max, DXPT(i))
            Next
            Return Max
        End Function
        ''' <summary>
        ''' Min starts at 0, so the result never exceeds 0; for example, DXPT {3, 1} gives 0.
        ''' </summary>
        Public Function GetMinDX() As Double
            If DXPT Is Nothing Then Return Nothing
            If DXPT.Count = 0 Then Return Nothing
            Dim Min As Double
            For i As Integer = 0 To DXPT.Count - 1
                Min = Math.Min(Min, DXPT(i))
            Next
            Return Min
        End Function
        Public Function GetDXAtX(ByRef MyX As Double) As Double

            If P Is Nothing Then Return Nothing
            If P.Count <= 1 Then Return Nothing
            If MyX < P.First.X Then Return Nothing
            If MyX > P.Last.X Then Return Nothing

            For i = 0 To P.Count - 2
                ' This is the same bracketing as GetSettlementAtX but reads DXPT, so DXPT needs at
                ' least as many entries as P.
                If MyX >= P(i).X And MyX <= P(i + 1).X Then
                    Return Find_VALinBetweenX(MyX, P(i).X, DXPT(i), P(i + 1).X, DXPT(i + 1))
                End If
            Next
            Return Nothing

        End Function
        Public xREF As Double

        ''' <summary>
        ''' For each end with a non-zero Y, adds a node at distance DX with half that Y and a node
        ''' at 3*DX with Y 0, plus DXPT entries of half the end value and then 0. It needs at least
        ''' two nodes.
        ''' </summary>
        Public Sub ExtendPointsForNonZeroAtStartEnd()

            Dim NP As Integer = 2

            Dim [iN] As Integer = P.Count - 1
            ' tB is the original X span, taken before any node is added, so both ends share the
            ' same cap and the same flat-segment fallback.
            Dim tB As Double = P([iN]).X - P(0).X

            If P([iN]).Y <> 0 Then
                ' m is the negated slope of the last segment, so Y/m is the distance at which that
                ' line reaches zero, and DX is half of it. For example, (10, 2) and (12, 1) give m
                ' = 0.5 and DX = 1, which adds (13, 0.5) and (15, 0).
                Dim m As Double = -(P([iN]).Y - P([iN] - 1).Y) / (P([iN]).X - P([iN] - 1).X)
                Dim DX As Double
                If m <> 0 Then
                    DX = 0.5 * P([iN]).Y / m
                Else
                    ' For a flat segment this makes DX equal tB/4 whatever the Y; with tB = 12, DX
                    ' = 3.
                    m = P([iN]).Y / (tB / NP)
                    DX = 0.5 * P([iN]).Y / m
                End If
                DX = Math.Abs(DX)
                ' Abs makes the step point outward, and the cap keeps it within twice the original
                ' span.
                DX = Math.Min(DX, tB * NP)

                Dim tN1 As New NODE(False)
                tN1.X = P([iN]).X + DX
                tN1.Y = P([iN]).Y * 0.5
                tN1.Z = P([iN]).Z
                Me.DXPT.Add(0.5 * Me.DXPT([iN]))
                P.Add(tN1)

                Dim tN2 As New NODE(False)
                tN2.X = P([iN]).X + DX * 3
                tN2.Y = 0
                tN2.Z = P([iN]).Z
                Me.DXPT.Add(0.0)
                P.Add(tN2)

                If ELw IsNot Nothing Then
                    Try
                        ' The index still points at the old last entry after the first Add, so
                        ' both new entries copy it. A failure here is swallowed, leaving P and
                        ' DXPT already extended.
                        ELw.Add(ELw([iN]))
                        ELw.Add(ELw([iN]))
                    Catch ex As Exception

                    End Try
                End If

            End If

            If P(0).Y <> 0 Then
                ' This repeats the construction on the first segment, mirrored to the left.
                Dim m As Double = -(P(1).Y - P(0).Y) / (P(1).X - P(0).X)
                Dim DX As Double
                If m <> 0 Then
                    DX = 0.5 * P(0).Y / m
                Else
                    m = P(0).Y / (tB / NP)
                    DX = 0.5 * P(0).Y / m
                End If
                DX = Math.Abs(DX)
                DX = Math.Min(DX, tB * NP)

                Dim tN1 As New NODE(False)
                tN1.X = P(0).X - DX
                tN1.Y = P(0).Y * 0.5
                tN1.Z = P(0).Z
                Me.DXPT.Insert(0, 0.5 * Me.DXPT(0))
                P.Insert(0, tN1)

                Dim tN2 As New NODE(False)
                ' After the first Insert the original first node sits at index 1, so the zero node
                ' is placed 3*DX to its left.
                tN2.X = P(1).X - DX * 3
                tN2.Y = 0
                tN2.Z = P(1).Z
                Me.DXPT.Insert(0, 0.0)
                P.Insert(0, tN2)

            End If

        End Sub

    End Class

End Module
