' Shear capacity of timber walls (timber lagging plates and timber piles).
Partial Module MOD_Walls
    ''' <summary>
    ''' Timber wall shear capacity at every wall node: V = A fv / 1.5 (TimberPileSTRdesign.Vn) with fv = Fv PHI_V of the
    ''' wall's timber and the design section's timber code; A = W S (IsRect, a plate per spacing S) or PI W² / 4 (a
    ''' round pile), lengths scaled by ConvLD. As VSPsteelPlate_Wall: assigns the capacity, or with
    ''' OptionExamineWithExistingCap keeps the smaller of it and the current one.
    ''' </summary>
    Public Sub VSPtimber_Wall(ByRef P3 As Project3D_Deep, ByRef MyW As WallBeamResults, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection,
                              ByVal OptionExamineWithExistingCap As Boolean, ByRef MyWsec As Wall, Optional IsRect As Boolean = True)
        Dim A As Double = If(IsRect, MyWsec.W * DS.ProjectInfo.ConvLD ^ 2 * MyWsec.S, Math.PI / 4 * (MyWsec.W * DS.ProjectInfo.ConvLD) ^ 2)
        Dim fv As Double = P3.Timber(MyWsec.TimberMatIndex).Fv * MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex).PHI_V
        Dim TPD As New MOD_TimberDesign.TimberPileSTRdesign
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For
            MyW.MyXML(i, MyN).Add_SimpleText("Examine timber wall shear capacity at El. " & Math.Round(MyW.EL(i), 3))
            Dim Vcap As Double = TPD.Vn(A, fv, DS.ProjectInfo, MyW.MyXML(i, MyN))
            If OptionExamineWithExistingCap Then
                MyW.VultL(i, MyN) = Math.Min(Vcap, MyW.VultL(i, MyN))
                MyW.VultR(i, MyN) = Math.Min(Vcap, MyW.VultR(i, MyN))
            Else
                MyW.VultL(i, MyN) = Vcap : MyW.VultR(i, MyN) = Vcap
            End If
        Next
    End Sub
End Module
