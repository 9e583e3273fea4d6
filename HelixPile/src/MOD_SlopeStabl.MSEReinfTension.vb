Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface
        ''' <summary>
        ''' Pullout capacity of MSE reinforcement SP (types 8-10) where it crosses sliding surface S
        ''' (FHWA GEC 11 / AASHTO 11.10.6.3: Pr = F*·α·σv·C·Le over the length behind the surface, read
        ''' from the cumulative SoilReinfResults(MyN).sFu). Search order as CAP_SoilReinf_GEO: first
        ''' slice face, last slice face, then the bases from the driving side. Returns the ultimate
        ''' value (0 when not crossed); RgeoALL = RgeoULT / FS_GEO. iSliceInt is the crossed slice
        ''' (-1 if none), InterVertFaceB a face crossing, iIntSR the crossed node interval.
        ''' </summary>
        Public Function CAP_MSE_Reinforcement_Tension(ByRef MyN As Integer, ByRef SP As Support, ByRef S As SlidingSurface, ByRef MyB As Boring,
                                                      ByRef RgeoALL As Double, ByRef RgeoULT As Double, ByRef DR_Side As Integer,
                                                      ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection,
                                                      ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer,
                                                      ByRef InterVertFaceB As Boolean, ByRef iIntSR As Integer) As Double
            iSliceInt = -1 : InterVertFaceB = False : iIntSR = -1 : RgeoALL = 0 : RgeoULT = 0
            If S Is Nothing OrElse S.Slices Is Nothing OrElse SP.SoilReinfResults Is Nothing OrElse SP.SoilReinfResults.Count <= MyN Then Return 0
            Dim v As SoilReinforcementStageResult = SP.SoilReinfResults(MyN)
            If v.Xi Is Nothing OrElse v.sFu Is Nothing Then Return 0
            Dim n As Integer = v.Xi.GetUpperBound(0)
            Dim Xa As Double = v.Xi(0), Za As Double = v.Zi(0), Xb As Double = v.Xi(n), Zb As Double = v.Zi(n)
            Dim E As Integer = S.Slices.GetUpperBound(0)
            Dim XX, ZZ As Double
            Dim Found As Boolean = False
            If S.Slices(0).ZT1 > S.Slices(0).Zs1 AndAlso S.DR_Side = -1 AndAlso
               LineSegmentsIntesect(S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).Xs1, S.Slices(0).ZT1, Xa, Za, Xb, Zb, XX, ZZ) Then
                iSliceInt = 0 : InterVertFaceB = True : Found = True
            ElseIf S.Slices(E).ZT2 > S.Slices(E).Zs2 AndAlso S.DR_Side = 1 AndAlso
               LineSegmentsIntesect(S.Slices(E).Xs2, S.Slices(E).Zs2, S.Slices(E).Xs2, S.Slices(E).ZT2, Xa, Za, Xb, Zb, XX, ZZ) Then
                iSliceInt = E : InterVertFaceB = True : Found = True
            Else
                Dim i0 As Integer = 0, i1 As Integer = E, st As Integer = 1
                If S.DR_Side = 1 Then i0 = E : i1 = 0 : st = -1
                For i As Integer = i0 To i1 Step st
                    If LineSegmentsIntesect(S.Slices(i).Xs1, S.Slices(i).Zs1, S.Slices(i).Xs2, S.Slices(i).Zs2, Xa, Za, Xb, Zb, XX, ZZ) Then
                        iSliceInt = i : Found = True : Exit For
                    End If
                Next
            End If
            If Not Found Then Return 0
            Xint = XX : Yint = ZZ
            Dim iNode As Double = 0
            ' Resistance of the length beyond the surface (the side away from the face).
            RgeoULT = Math.Max(v.ReturnIntersectionGeoCap(MyN, DR_Side, Xint, Yint, False, DS.ProjectInfo, iNode, False), 0)
            iIntSR = CInt(iNode)
            Dim fs As Double = 1
            If SP.FS_GEO IsNot Nothing AndAlso SP.FS_GEO.GetUpperBound(0) >= MyN AndAlso SP.FS_GEO(MyN) > 0 Then fs = SP.FS_GEO(MyN)
            RgeoALL = RgeoULT / fs
            Return RgeoULT
        End Function
    End Class
End Module
