' Soil parameters and colours of imported geology codes.
Partial Module MOD_ImportDingo
    Partial Class DingoImporter
        ''' <summary>
        ''' Overwrites the soil properties that parameter row P gives (the average of a range such as "18-20"): bulk unit
        ''' weight (kN/m3; a value below 3 is a density in Mg/m3 and is multiplied by 9.81) into gt and gd, undrained
        ''' strength Su (kPa), effective friction angle FR and critical-state angle FRcv (degrees). Empty or unreadable
        ''' entries leave the soil as it is.
        ''' </summary>
        Public Shared Sub ApplyParametersToSoil(ByRef Soil As MODsoils.Soil, ByRef P As DingoParameter, ByRef Layers As List(Of GeologyLayer), ByRef d As DingoFile)
            If Soil Is Nothing OrElse P Is Nothing Then Exit Sub
            Dim v As Nullable(Of Double) = P.TryGetAverageValue(P.BulkDensity)
            If v.HasValue AndAlso v.Value > 0 Then
                Soil.gt = If(v.Value < 3, v.Value * 9.81, v.Value)
                Soil.gd = Soil.gt
            End If
            v = P.TryGetAverageValue(P.Undrained)
            If v.HasValue AndAlso v.Value > 0 Then Soil.Su = v.Value
            v = P.TryGetAverageValue(P.EffectiveAngle)
            If v.HasValue AndAlso v.Value > 0 Then Soil.FR = v.Value
            v = P.TryGetAverageValue(P.CriticalState)
            If v.HasValue AndAlso v.Value > 0 Then Soil.FRcv = v.Value
        End Sub

        ''' <summary>
        ''' A colour for a geology code: the same code always gets the same colour of a palette of distinct earth tones
        ''' (chosen by the code's characters); an empty code gets gray.
        ''' </summary>
        Public Shared Function GetGeologyColor(ByVal Code As String) As System.Drawing.Color
            If String.IsNullOrEmpty(Code) Then Return System.Drawing.Color.Gray
            Dim Pal() As Integer = {&HC8A165, &H9C7A4A, &HD9C27E, &H7F8C5A, &HB5651D, &H8B8B83, &HA0522D, &HCDB79E, &H6B8E23, &H8FBC8F, &HBC8F8F, &H708090}
            Dim h As Integer = 0
            For Each ch As Char In Code.ToUpperInvariant : h = (h * 31 + AscW(ch)) And &HFFFFFF : Next
            Return System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(Pal(h Mod Pal.Length)))
        End Function
    End Class
End Module
