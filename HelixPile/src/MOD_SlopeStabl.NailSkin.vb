Partial Module MOD_SlopeStabl
    ''' <summary>
    ''' Ultimate skin friction at every node of each soil nail active in stage MyN (as
    ''' SoilReinf_SetUltSkin does for soil reinforcements). A failure leaves the later nails as
    ''' they were.
    ''' </summary>
    Public Sub SoilNails_SetUltSkin(ByRef DS As MOD_DesignSection.DesignSection, ByRef MyN As Integer, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                    ByRef MySoils As List(Of MODsoils.Soil), ByRef MyB As MOD_BoringClass.Boring, ByRef UseCustomLineMode As Boolean,
                                    ByRef UseSlopeCodeB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS.SoilNails Is Nothing Then Exit Sub
        Try
            For Each N As SoilNail In DS.SoilNails
                If N.IsActive IsNot Nothing AndAlso MyN <= N.IsActive.GetUpperBound(0) AndAlso N.IsActive(MyN) Then
                    N.SetNailSkinFrictionsAtEachNode(MyN, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, UseSlopeCodeB, P3.Tiebacks, P3)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
End Module
