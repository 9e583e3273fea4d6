' Loads of a 3D building's footings on the slices of a sliding surface.
Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface
        ''' <summary>
        ''' As Qy_footings, for the footing grid F of a building: adds LF times the load of every footing within the
        ''' band y1..y2 on each slice (per unit length of the band when ModifyToLinear) to the slices' QsurY.
        ''' </summary>
        Public Sub Qy_Buildingfootings(ByRef MyN As Integer, ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef F(,) As Footing,
                                       ByRef y1 As Double, ByRef y2 As Double, ByVal ModifyToLinear As Boolean, ByRef LF As Double, ByRef P3 As Project3D_Deep)
            If F Is Nothing OrElse S.Slices Is Nothing Then Exit Sub
            Dim r As Integer = S.Slices.GetUpperBound(0)
            Dim dy(r) As Double
            For Each FT As Footing In F
                If FT Is Nothing Then Continue For
                For i As Integer = 0 To r
                    Try
                        dy(i) += LF * P_FootingWithinSlice(FT, MyN, y1, y2, S.Slices(i).Xs1, S.Slices(i).Xs2, DS, S.Slices(i).Zs1, S.Slices(i).Zs2, P3)
                    Catch ex As Exception
                    End Try
                Next
            Next
            For i As Integer = 0 To r
                S.Slices(i).QsurY += If(ModifyToLinear, dy(i) / Math.Abs(y2 - y1), dy(i))
            Next
        End Sub
    End Class
End Module
