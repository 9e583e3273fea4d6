' Shear capacities of reinforced concrete pile and diaphragm walls (the RC solver's code shear, per pile or per
' spacing S as the wall results are) and of combined and box sheet pile walls.
Partial Module MOD_Walls
    ''' <summary>Reinforced circular piles: shear capacity of each node's pile section at its moment, shear and (optionally) axial load.</summary>
    Public Sub VSP_CIRCOL_NEW(ByRef Wres As WallBeamResults, ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CC As ConcreteCode,
                              ByVal UseWallAxial As Boolean, ByRef MyW As Wall, ByVal IsSLS As Boolean)
        ConcreteWall_Vcap(Wres, MyN, MyI, CC, UseWallAxial, MyW, IsSLS, ConcreteSectiontype.CircularSect, False, False)
    End Sub

    ''' <summary>Rectangular (diaphragm) walls: as VSP_CIRCOL_NEW with the diaphragm's own section type and its wall shear bars.</summary>
    Public Sub VSP_DIAPHRAGM_RECT(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CC As ConcreteCode,
                                  ByVal UseWallAxial As Boolean, ByRef Wres As WallBeamResults, ByVal IsSLS As Boolean)
        ConcreteWall_Vcap(Wres, MyN, MyI, CC, UseWallAxial, MyW, IsSLS, MyW.Diaphragm(0).Type, MyW.Diaphragm(0).TreatAsSlab, True)
    End Sub

    ''' <summary>Secant walls: adds the shear capacity of the reinforced secondary pile(s) (circular, zero axial) to the present capacities.</summary>
    Public Sub VSP_SECANT_SECONDARY(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CC As ConcreteCode,
                                    ByVal UseWallAxial As Boolean, ByRef Wres As WallBeamResults, ByVal IsSLS As Boolean)
        If MyW.SecondaryPile Is Nothing Then SetSecondaryPileSection(MyW, MyI)
        Dim RC As RCsolver = NewWallRCsolver(CC), Sec As New ConcreteSection(0)
        MyW.SecondaryPile.Copy(Sec)
        Sec.Type = ConcreteSectiontype.CircularSect
        Sec.Fcd = RC.Return_Fcd(Sec.Fc, CC.gConc, CC.acc, RC.Return_kt(MyI, CC))
        Sec.Fyd = RC.Return_Fyd(CC, Sec.Fy, CC.gSteel, MyI)
        Sec.IsDrilledPile = True
        Dim n As Integer = If(MyW.Secant_MultipleEmptyPiles, Math.Max(MyW.Secant_NemptyPiles, 1), 1)
        Dim PHI As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(IsSLS, True)
        For i As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(i, MyN) Then Continue For
            Wres.MyXML(i, MyN).Add_SimpleText("Shear capacity of the reinforced secondary pile:")
            Dim V As Double = n * NodeConcreteVcap(RC, Sec, CC, MyI, Wres, i, MyN, False, False, PHI)
            Wres.VultL(i, MyN) += V : Wres.VultR(i, MyN) += V
        Next
    End Sub

    ''' <summary>Combined walls: the king pile's web carries the shear, one pile per system width S (VSP_Wall).</summary>
    Public Sub VCombinedSheetPile_Wall(ByRef MyW As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef Wres As WallBeamResults, ByRef MyWinst As MOD_WallResults.WallInstance)
        VSP_Wall(Wres, MyN, MyU, DS, False, MyW)
    End Sub

    ''' <summary>Box sheet piles: the sheet pile shear of the box's equivalent sheet (set as the wall's sheet, as the moment check does).</summary>
    Public Sub VBoxSheetPile_Wall(ByRef MyW As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef Wres As WallBeamResults)
        MyW.Sheet = MyW.MyBoxSheet.SheetEquivalent
        VSheetPile_Wall(MyW, MyN, MyU, DS, Wres)
    End Sub

    ''' <summary>
    ''' Code shear capacity (RCsolver.ConcreteSection_ShearCapacity: ACI 318 / EC2 / AS 3600 / CSA / IS 456, GFRP with its
    ''' material factor) of the wall's concrete section at each node, assigned to both sides.
    ''' </summary>
    Private Sub ConcreteWall_Vcap(ByRef Wres As WallBeamResults, ByVal MyN As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef CC As ConcreteCode,
                                  ByVal UseAxial As Boolean, ByRef MyW As Wall, ByVal IsSLS As Boolean, ByVal SecType As Integer, ByVal AsSlab As Boolean, ByVal WallBars As Boolean)
        Dim RC As RCsolver = NewWallRCsolver(CC), Secs() As ConcreteSection = Nothing
        Set_Dummy_ConcreteSectionsFromWall(RC, MyW, Secs, CC.Index, AsSlab, SecType, WallBars, MyI)
        Dim PHI As Double = MOD_GRPD_Design_Codes.GFRP_DesignCode.Return_PHI_MAT(IsSLS, True)
        For i As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(i, MyN) Then Continue For
            Wres.MyXML(i, MyN).Add_SimpleText("Examine wall shear capacity at El. " & Math.Round(Wres.EL(i), 3))
            Dim V As Double = NodeConcreteVcap(RC, Secs(Math.Min(Math.Max(Wres.SlabIndex(i), 0), Secs.GetUpperBound(0))), CC, MyI, Wres, i, MyN, UseAxial, AsSlab, PHI)
            Wres.VultL(i, MyN) = V : Wres.VultR(i, MyN) = V
        Next
    End Sub

    Private Function NodeConcreteVcap(ByRef RC As RCsolver, ByRef Sec As ConcreteSection, ByRef CC As ConcreteCode, ByRef MyI As MODprojectInfo.ProjectInformation,
                                      ByRef Wres As WallBeamResults, ByVal i As Integer, ByVal MyN As Integer, ByVal UseAxial As Boolean, ByVal AsSlab As Boolean, ByVal PHI As Double) As Double
        Dim L As New BeamLoad, ok As Boolean, smax As Double
        L.Mx = Wres.M(i, MyN)
        L.Vx = If(Math.Abs(Wres.VI(i, MyN)) >= Math.Abs(Wres.VJ(i, MyN)), Wres.VI(i, MyN), Wres.VJ(i, MyN))
        If UseAxial Then L.P = Wres.P(i, MyN)
        Dim V As Double = RC.ConcreteSection_ShearCapacity(Sec, CC, Wres.MyXML(i, MyN), L, UseAxial, ok, smax, True, MyI, AsSlab, PHI)
        Wres.MyXML(i, MyN).Add_SimpleEqual("Design shear capacity V", "cap", Math.Round(V, MyI.RoundF), MyI.UnitF)
        Return V
    End Function

    Private Function NewWallRCsolver(ByRef CC As ConcreteCode) As RCsolver
        Dim RC As New RCsolver
        RC.Code_Selected = If(CC.IsEC2, RC.Codes.EC2, RC.Codes.ACI318_08)
        RC.CurrentConcreteCode = CC.Index
        Return RC
    End Function
End Module
