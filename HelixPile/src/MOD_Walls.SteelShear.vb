' Shear capacity of walls of steel soldier piles (any wall whose piles are steel beams) and of
' steel sheet piles, node by node, as VSPsteelPlate_Wall does for steel plates.
Partial Module MOD_Walls
    ''' <summary>
    ''' Shear capacity of the wall's steel beam (Vcap_SoldierPile, per pile, i.e. per spacing S)
    ''' at every node of stage MyN, both sides. With OptionExamineWithExistingCap the present
    ''' capacities can only decrease. Overstress raises the ASD shear factor.
    ''' </summary>
    Public Sub VSP_Wall(ByRef MyW As WallBeamResults, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection,
                        ByVal OptionExamineWithExistingCap As Boolean, ByRef MyWsec As Wall, Optional ByVal Overstress As Double = 1)
        Dim iCode As Integer = DS.SteelCodeIndex, EQK As Boolean = DS.IsSeismic(MyN)
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For
            MyW.MyXML(i, MyN).Add_SimpleText("Examine wall shear capacity at El. " & Math.Round(MyW.EL(i), 3))
            Dim Vcap As Double = Vcap_SoldierPile(MyWsec.Beam, iCode, MyU, MyW.MyXML(i, MyN), SteelCodes(iCode), DS.ProjectInfo, EQK, Overstress)
            SetWallShearCapacity(MyW, i, MyN, Vcap, OptionExamineWithExistingCap, DS.ProjectInfo)
        Next
    End Sub

    ''' <summary>Shear capacity of a steel sheet pile wall over the spacing S (Vcap_SheetPile), both sides.</summary>
    Public Sub VSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallBeamResults,
                               Optional ByVal Overstress As Double = 1)
        Dim iCode As Integer = DS.SteelCodeIndex, EQK As Boolean = DS.IsSeismic(MyN)
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For
            MyW.MyXML(i, MyN).Add_SimpleText("Examine sheet pile shear capacity at El. " & Math.Round(MyW.EL(i), 3))
            Dim Vcap As Double = Vcap_SheetPile(MyWsec.Sheet, iCode, MyWsec, MyU, MyW.MyXML(i, MyN), DS.ProjectInfo, EQK, Overstress)
            MyW.MyXML(i, MyN).Add_SimpleEqual("Design shear capacity V", "cap.des", Math.Round(Vcap, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF)
            SetWallShearCapacity(MyW, i, MyN, Vcap, False, DS.ProjectInfo)
        Next
    End Sub

    ''' <summary>Assigns Vcap to both sides of node i, or keeps the smaller of it and the present values.</summary>
    Private Sub SetWallShearCapacity(ByRef MyW As WallBeamResults, ByVal i As Integer, ByVal MyN As Integer, ByVal Vcap As Double, ByVal KeepSmaller As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        If KeepSmaller Then
            MyW.MyXML(i, MyN).Add_SimpleEqual("Design shear capacity kept as the smaller of this and the current value V", "cap.des", Math.Round(Math.Min(Vcap, MyW.VultL(i, MyN)), MyI.RoundF), MyI.UnitF)
            MyW.VultL(i, MyN) = Math.Min(Vcap, MyW.VultL(i, MyN))
            MyW.VultR(i, MyN) = Math.Min(Vcap, MyW.VultR(i, MyN))
        Else
            MyW.VultL(i, MyN) = Vcap
            MyW.VultR(i, MyN) = Vcap
        End If
    End Sub
End Module
