''' <summary>
''' Stores a 3D path as an ordered node list and measures it with Node_DistancePlan between
''' neighbouring nodes. PlanDistance sums segment lengths between two indices, and GetNodeAtStation
''' maps a cumulative length back to an interpolated point and the segment it lies on.
''' </summary>
Module MOD_NodePath3D
    Public Class NodePath3D
        Dim name As String
        Public PT As List(Of Node3D)
        Public Sub New()
            PT = New List(Of Node3D)
        End Sub
        Public Function Clone(ByRef MyName As String) As NodePath3D
            Dim C As NodePath3D
            C = New NodePath3D
            ' An empty MyName keeps the source path's name, and each node is added through its own
            ' Clone call.
            If MyName <> "" Then
                C.name = MyName
            Else
                C.name = name
            End If
            For Each nda In PT
                C.PT.Add(nda.Clone)
            Next
            Return C
        End Function
        Public Function PlanDistance(ByRef i1 As Int32, ByRef i2 As Int32) As Double
            ' Negative indices give 0, as does i2 <= i1, where the loop never runs.
            If i1 < 0 Then Return 0
            If i2 < 0 Then Return 0
            Dim D As Double
            For I = i1 To i2 - 1
                D += Node_DistancePlan(PT(I), PT(I + 1))
            Next
            Return D
        End Function
        Public Function GetNodeAtStation(ByRef LPOS As Double, ByRef iPOS As Int32) As Node3D
            If PT.Count <= 1 Then Return Nothing
            Dim PD, dCalc As Double
            Dim CP As New Node3D
            For I = 1 To PT.Count - 1
                PD += Node_DistancePlan(PT(I), PT(I - 1))
                If LPOS <= PD Then
                    ' dCalc held the cumulative length up to node I-1. For example, segments of 10
                    ' and 15 with LPOS 15 stop at I = 2 with an offset of 5, moving X, Y and Z
                    ' 5/15 of the way along that segment.
                    dCalc = LPOS - dCalc
                    Dim SegLen = Node_DistancePlan(PT(I), PT(I - 1))
                    CP.X = PT(I - 1).X + (PT(I).X - PT(I - 1).X) * dCalc / SegLen
                    CP.Y = PT(I - 1).Y + (PT(I).Y - PT(I - 1).Y) * dCalc / SegLen
                    CP.Z = PT(I - 1).Z + (PT(I).Z - PT(I - 1).Z) * dCalc / SegLen
                    ' Past the total length, Nothing is returned and iPOS is left unchanged.
                    iPOS = I - 1
                    Return CP
                End If
                dCalc = PD
            Next
            Return Nothing
        End Function
    End Class
End Module
