' Cover values of the concrete section form.
Partial Public Class FRM_ConcreteSectionsNew
    ''' <summary>
    ''' Re-derives the covers of every reinforcement layer of S from the shear bar Rv in the direction of its
    ''' ClearanceType (clear covers from C, or C from the clear covers) and shows them: TXT_C the value the user enters
    ''' (C, or the clear cover for Value_of_Cvalue), TXT_Ctop and TXT_Cbot the top and bottom layer C.
    ''' </summary>
    Private Sub SetAndUpdateCvaluesAndTextBoxes(ByRef S As ConcreteSection)
        If S.ClearanceType = CvalueType.Value_of_Cvalue Then S.SetCvalueAll() Else S.SetCclearFromC()
        If S.RStop IsNot Nothing AndAlso S.RStop.Length > 0 Then
            TXT_C.Text = If(S.ClearanceType = CvalueType.Value_of_Cvalue, S.RStop(0).Cclear, S.RStop(0).C).ToString
            TXT_Ctop.Text = S.RStop(0).C.ToString
        End If
        If S.RSbot IsNot Nothing AndAlso S.RSbot.Length > 0 Then TXT_Cbot.Text = S.RSbot(0).C.ToString
    End Sub
End Class
