' Moment capacities of steel, timber, vinyl and combined walls for Update_WallCapacity_M: MultL/MultR (per pile, or
' per spacing S for continuous walls), the moment ratio StressCheckM and the combined ratio StressCheck of each node.
Partial Module MOD_Walls
    ''' <summary>Steel soldier piles: the beam's code check (Mall_SteelBeam) over Lx = Lux, Ly = Lb = Lb of the node.</summary>
    Public Sub SPWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                ByVal FS As Double, ByRef MyWsec As Wall, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, MyWsec.Beam, MyWsec.UseDoubleChannel, MyWsec.SteelMatIndex, SC, UNB, FS, False)
    End Sub

    ''' <summary>Steel beams set in secant/tangent/diaphragm piles: as SPWALL, the concrete bracing the flanges (UNB Lb).</summary>
    Public Sub SPTC_WALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                   ByVal FS As Double, ByRef MyWsec As Wall, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, MyWsec.Beam, MyWsec.UseDoubleChannel, MyWsec.SteelMatIndex, SC, UNB, FS, False)
    End Sub

    ''' <summary>
    ''' Steel sheet piles: the sheet over the spacing S as an equivalent beam (ReturnEquivalentBeamFromSheetPile) checked
    ''' by the steel code with the sheet passed for its class (EC3), Lx = Lux, no lateral buckling; corroded
    ''' properties at the node's elevation when the stage examines corrosion. FS counts only when the stage or code uses it.
    ''' </summary>
    Public Sub SHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                   ByVal FS As Double, ByRef MyWsec As Wall, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary, ByRef MyWinst As MOD_WallResults.WallInstance)
        Dim BM As SteelBeam = ReturnEquivalentBeamFromSheetPile(MyWsec.Sheet, MyWsec.Esteel, MyWsec.FySteel, MyWsec.S, DS.ProjectInfo, MOD_3D_Project.Project3D.UsePlasticSectionModulusForSheetPiles)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, BM, False, MyWsec.SteelMatIndex, SC, UNB, If(ST.UseWallFS Or SC.UseWallFS, FS, 1.0), True, MyWsec.Sheet, MyWinst.X)
    End Sub

    ''' <summary>Combined (king pile + sheet) walls: the combined section's system modulus (CombinedSheet, per width) over S as an equivalent beam.</summary>
    Public Sub COMBINEDSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyWsec As Wall, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                           ByVal FS As Double, ByRef MyW As WallBeamResults, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary, ByRef MyWinst As MOD_WallResults.WallInstance)
        Dim BM As SteelBeam = ReturnEquivalentBeamFromSheetPile(MyWsec.CombinedSheet, MyWsec.Esteel, MyWsec.FySteel, MyWsec.S, DS.ProjectInfo, False)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, BM, False, MyWsec.SteelMatIndex, SC, UNB, FS, True)
    End Sub

    ''' <summary>
    ''' Combined walls of concrete filled pipes, steel code with a composite check: the pipe made composite with its RC core
    ''' (AdjustSteelBeamPropertiesForFilledRC: concrete moments at zero axial added to the steel S fy / Z fy) and checked by the code.
    ''' </summary>
    Public Sub COMBINEDSHEETWALL_FILLED_RC_Mcapacity(ByVal MyN As Integer, ByRef MyWsec As Wall, ByRef ST As Stage, ByRef SP As List(Of Support), ByRef MyP() As Double, ByVal MyU As Integer,
                                                     ByVal Windex As Integer, ByRef DS As DesignSection, ByVal FS As Double, ByRef MyW As WallBeamResults, ByRef SC As MOD_SoilCodes.SoilCodeCase,
                                                     ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        Dim BM As SteelBeam = MyWsec.Beam, c As New ConcreteSection(0), cL, cR, cYL, cYR As Double
        If BM.Fy <= 0 Then BM.Fy = MyWsec.FySteel
        MyWsec.Diaphragm(0).Copy(c)
        AdjustSteelBeamPropertiesForFilledRC(BM, c, MCONC, MREB, DS.ProjectInfo, True, ConcreteCodes(DS.ConcCodeIndex), cL, cR, cYL, cYR, False, False)
        AdjustSteelBeamPropertiesForFilledRC(BM, c, MCONC, MREB, DS.ProjectInfo, False, ConcreteCodes(DS.ConcCodeIndex), cL, cR, cYL, cYR, True, False)
        Dim UNB As New WallUnbracedLengthTemporary
        UNB.SetFromWallType(MyW, SP, Windex, MyN, ST, MyWsec)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, BM, False, MyWsec.SteelMatIndex, SC, UNB, FS, True)
    End Sub

    ''' <summary>
    ''' Concrete filled pipes without a composite steel check: the RC solver's envelope of the core with the pipe as its
    ''' external casing (a steel member of each diaphragm), through Concrete_Pile_Mcapacity (FS applied there).
    ''' </summary>
    Public Sub COMBINEDSHEETWALL_FILLED_RC_Mcapacity_RCSOLVER(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef MyP() As Double, ByVal Windex As Integer,
                                                              ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef DS As DesignSection, ByRef CC As ConcreteCode,
                                                              ByVal FS As Double, ByRef MyWsec As Wall, ByVal PHI_GFRP As Double, ByVal IsSLS As Boolean,
                                                              ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MSTL() As StructuralMaterial)
        Dim W2 As Wall = Nothing
        CopyWallSection(MyWsec, W2, True)
        Dim Pipe As SteelBeam = MyWsec.Beam
        If Pipe.Fy <= 0 Then Pipe.Fy = If(MyWsec.FySteel > 0, MyWsec.FySteel, MSTL(MyWsec.SteelMatIndex).Fb)
        If Pipe.E <= 0 Then Pipe.E = If(MyWsec.Esteel > 0, MyWsec.Esteel, MSTL(MyWsec.SteelMatIndex).E)
        For Each D As ConcreteSection In W2.Diaphragm
            D.H = Pipe.D - 2 * Pipe.tP
            D.A = Math.PI / 4 * D.H ^ 2
            D.HasSteelBeams = True
            D.SteelBMS = New List(Of PositionedSteelBeam) From {New PositionedSteelBeam With {.BM = Pipe, .IsInternal = False}}
        Next
        Concrete_Pile_Mcapacity(MyN, MyW, MyP, MCONC, MREB, DS, CC, FS, W2, PHI_GFRP, IsSLS, MyI)
    End Sub

    ''' <summary>
    ''' Secant walls of steel beams in the primary piles and reinforced secondary piles: the beam's code moment plus the
    ''' secondary piles' RC envelope moments at zero axial (as SecantPile_2ndReinf_Mcapacity), divided by FS here.
    ''' </summary>
    Public Sub SECANT_BEAM_REINF_WALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection, ByVal FS As Double,
                                                ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef CC As ConcreteCode, ByRef MyWsec As Wall,
                                                ByVal PHI_GFRP As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef UNB As WallUnbracedLengthTemporary)
        Dim SC As MOD_SoilCodes.SoilCodeCase = Nothing
        Dim GC As New MOD_SoilCodes.General_SoilCode
        DS.Return_TempUserCode(MyN, GC)
        If GC.S.Count > 0 Then SC = GC.S(0)
        SteelWall_Mcap(MyN, MyW, MyP, DS, ST, MyWsec.Beam, MyWsec.UseDoubleChannel, MyWsec.SteelMatIndex, SC, UNB, 1.0, False)
        If MyWsec.SecondaryPile Is Nothing Then SetSecondaryPileSection(MyWsec, DS.ProjectInfo)
        Dim RC As New RCsolver, Sec As New ConcreteSection(0), KPL, KPR As Double
        RC.Code_Selected = If(CC.IsEC2, RC.Codes.EC2, RC.Codes.ACI318_08)
        RC.CurrentConcreteCode = DS.ConcCodeIndex
        MyWsec.SecondaryPile.Copy(Sec)
        Sec.Fcd = RC.Return_Fcd(Sec.Fc, CC.gConc, CC.acc, RC.Return_kt(DS.ProjectInfo, CC))
        Sec.Fyd = RC.Return_Fyd(CC, Sec.Fy, CC.gSteel, DS.ProjectInfo)
        Dim DD As New ConcreteDetailedSection
        DD.SetFromConcreteSection(Sec, 0, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
        DD.GenerateEnvelope(MREB, MCONC, Sec, CC, PHI_GFRP, DS.ProjectInfo, False, False, 0)
        Array_Copy(DD.Menv, Sec.Menv, -1)
        Array_Copy(DD.Nenv, Sec.Nenv, -1)
        Sec.DetermineAllowableMomentsFromEnvelope(KPL, KPR, 0, True)
        Dim n As Integer = If(MyWsec.Secant_MultipleEmptyPiles, Math.Max(MyWsec.Secant_NemptyPiles, 1), 1)
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) Then Continue For
            MyW.MyXML(i, MyN).Add_SimpleEqual("Secondary reinforced piles moment M", "sec", Math.Round(Math.Abs(KPL) * n, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM)
            SetWallMcap(MyW, i, MyN, (MyW.MultL(i, MyN) + Math.Abs(KPL) * n) / FS, (MyW.MultR(i, MyN) + Math.Abs(KPR) * n) / FS, 0, 1.0, DS.ProjectInfo)
        Next
    End Sub

    ''' <summary>
    ''' Steel plate walls (class 48): a plate of thickness W over the spacing S bent through its thickness. Compact
    ''' rectangle: AISC 360 F11 / EN 1993-1-1 6.2.5 Mp = fy b t²/4 (EC3 / gM0, else times the code factor RbX; service
    ''' codes on the elastic b t²/6); axial Pn = Ra Fcr A with the column curve of AISC E3 over Lux; linear interaction.
    ''' </summary>
    Public Sub STEELPLATEWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                        ByVal FS As Double, ByRef MyWsec As Wall, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary, ByRef MyWinst As MOD_WallResults.WallInstance)
        Dim MyI As MODprojectInfo.ProjectInformation = DS.ProjectInfo, C As Steel_Code = SteelCodes(DS.SteelCodeIndex)
        Dim Mat As StructuralMaterial = MOD_3D_Project.Project3D.Steel(MyWsec.SteelMatIndex)
        Dim b As Double = MyWsec.S * MyI.ConvLD, t As Double = MyWsec.W * MyI.ConvLD, fy As Double = Mat.Fb
        Dim fd As Double = If(C.IsEC3code, fy / C.GammaM0, fy * C.RbX)
        Dim Mc As Double = b * t ^ 2 / If(C.IsService And Not C.IsEC3code, 6, 4) * fd * MyI.ConvFY / MyI.ConvLD
        Dim F As Double = If(C.IsService Or Not (ST.UseWallFS Or SC.UseWallFS), 1.0, FS)
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) Then Continue For
            Dim X As MyXML_Result = MyW.MyXML(i, MyN), P As Double = 0, r As Double = 0
            X.Add_SimpleText("Examine steel plate wall moment capacity at El. " & Math.Round(MyW.EL(i), 3))
            X.Add_SimpleEqual("M", "cap", Math.Round(Mc, MyI.RoundM), MyI.UnitM & " plastic plate moment b t²/4 f.d")
            If ST.UseWallAxial AndAlso MyP IsNot Nothing AndAlso i <= MyP.GetUpperBound(0) Then P = MyP(i)
            If P <> 0 Then
                Dim KLr As Double = UnbracedAt(UNB, True, i, 1.0) * MyI.ConvLD / (t / Math.Sqrt(12))
                Dim Fe As Double = Math.PI ^ 2 * Mat.E / KLr ^ 2
                Dim Fcr As Double = If(P < 0, fy, If(fy / Fe <= 2.25, 0.658 ^ (fy / Fe) * fy, 0.877 * Fe))
                Dim Pc As Double = b * t * Fcr * If(C.IsEC3code, 1 / C.GammaM1, C.Ra) * MyI.ConvFY
                r = Math.Abs(P) / Pc
                X.Add_SimpleEqual("P", "cap", Math.Round(Pc, MyI.RoundF), MyI.UnitF)
            End If
            SetWallMcap(MyW, i, MyN, Mc, Mc, r + Math.Abs(MyW.M(i, MyN)) / Mc, F, MyI)
        Next
    End Sub

    ''' <summary>Timber soldier piles: round (class 33, IsRect False) or square (class 42) of width W.</summary>
    Public Sub SPWALLtimber_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                      ByVal FS As Double, ByRef MyWsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal IsRect As Boolean, ByRef UNB As WallUnbracedLengthTemporary)
        Dim d As Double = MyWsec.W * DS.ProjectInfo.ConvLD
        TimberWall_Mcap(MyN, MyW, ST, MyP, DS, FS, MyWsec, P3, UNB, d, d, If(IsRect, 1, 0))
    End Sub

    ''' <summary>Timber sheeting: a plank of thickness W over the spacing S.</summary>
    Public Sub TIMBERSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection,
                                         ByVal FS As Double, ByRef MyWsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef UNB As WallUnbracedLengthTemporary)
        TimberWall_Mcap(MyN, MyW, ST, MyP, DS, FS, MyWsec, P3, UNB, MyWsec.W * DS.ProjectInfo.ConvLD, MyWsec.S * DS.ProjectInfo.ConvLD, 1)
    End Sub

    ''' <summary>
    ''' Vinyl sheet piles: the manufacturer's allowable moment Mallow (per width) times S; the section data carry no
    ''' area, so axial load is not checked.
    ''' </summary>
    Public Sub VinylSHEETWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByVal UseWallAxial As Boolean, ByRef MyP() As Double, ByVal MyU As Integer,
                                        ByRef DS As DesignSection, ByVal FS As Double, ByRef MyWsec As Wall, ByRef UNB As WallUnbracedLengthTemporary)
        Dim Mc As Double = MyWsec.MyVinylSheet.Mallow * MyWsec.S
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) Then Continue For
            MyW.MyXML(i, MyN).Add_TwoParameterMultiply("Vinyl sheet allowable moment M", "cap", "M", "allow", "S", "", Math.Round(Mc, DS.ProjectInfo.RoundM), DS.ProjectInfo.UnitM)
            SetWallMcap(MyW, i, MyN, Mc, Mc, 0, 1.0, DS.ProjectInfo)
        Next
    End Sub

    ''' <summary>
    ''' AASHTO LRFD 8.6 timber member: Mn = S Fb (Fb = PHI_B Fb times the size factor, TimberPileSTRdesign.ReturnFb) as the
    ''' capacity, and the code's axial-bending interaction (TimberPileSTRdesign.Analyze, Le = Lux / Lb) as StressCheck.
    ''' SecType 0 is a round pile of diameter d, else a b x d rectangle bent about b.
    ''' </summary>
    Private Sub TimberWall_Mcap(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef ST As Stage, ByRef MyP() As Double, ByRef DS As DesignSection, ByVal FS As Double,
                                ByRef MyWsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef UNB As WallUnbracedLengthTemporary, ByVal d As Double, ByVal b As Double, ByVal SecType As Integer)
        Dim MyI As MODprojectInfo.ProjectInformation = DS.ProjectInfo, TC As MOD_TimberDesign.TimberDesignCode = MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex)
        Dim Mat As StructuralMaterial = P3.Timber(MyWsec.TimberMatIndex), TPD As New MOD_TimberDesign.TimberPileSTRdesign
        Dim A As Double = If(SecType = 0, Math.PI / 4 * d ^ 2, b * d)
        Dim Sx As Double = If(SecType = 0, Math.PI * d ^ 3 / 32, b * d ^ 2 / 6)
        Dim F As Double = If(TC.IsService, 1.0, FS)
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) Then Continue For
            Dim X As MyXML_Result = MyW.MyXML(i, MyN)
            X.Add_SimpleText("Examine timber wall moment capacity at El. " & Math.Round(MyW.EL(i), 3))
            Dim Mc As Double = TPD.Mn_Section(Sx, TPD.ReturnFb(d, MyI, Mat, TC, b, SecType, False, False), MyI, X, "xx")
            Dim L As New BeamLoad, B1 As New Beam_Check
            L.Mx = Math.Abs(MyW.M(i, MyN))
            If ST.UseWallAxial AndAlso MyP IsNot Nothing AndAlso i <= MyP.GetUpperBound(0) Then L.P = MyP(i)
            B1.Lx = UnbracedAt(UNB, True, i, 1.0) : B1.Ly = UnbracedAt(UNB, False, i, B1.Lx)
            TPD.Analyze(X, d, A, B1.Lx, L, B1, MyI, Mat, TC, b, SecType, B1.Ly, L.P > 0, False)
            SetWallMcap(MyW, i, MyN, Mc, Mc, B1.StressCheck, F, MyI)
        Next
    End Sub

    ''' <summary>
    ''' The steel code check of the design section (SteelBeamCalculator.Mall_SteelBeam: AISC 360 / ASD / AASHTO / EC3 /
    ''' BS 5950 / CSA / AS 4100 / IS 800 as selected) at every node, Lx = Lux, Ly = Lb = Lb of the node (0 for sheets), with
    ''' the node's moment, shear and (stage using wall axial) axial load. FS enters the ratios only for non-service codes.
    ''' </summary>
    Private Sub SteelWall_Mcap(ByVal MyN As Integer, ByRef MyW As WallBeamResults, ByRef MyP() As Double, ByRef DS As DesignSection, ByRef ST As Stage, ByVal BM As SteelBeam,
                               ByVal DoubleC As Boolean, ByVal MatI As Integer, ByRef SC As MOD_SoilCodes.SoilCodeCase, ByRef UNB As WallUnbracedLengthTemporary, ByVal FS As Double,
                               ByVal IsSheet As Boolean, Optional ByVal Sheet As SheetPile = Nothing, Optional ByVal WallX As Double = Double.NaN)
        Dim MyI As MODprojectInfo.ProjectInformation = DS.ProjectInfo, C As Steel_Code = SteelCodes(DS.SteelCodeIndex)
        Dim Calc As New SteelBeamCalculator, F As Double = If(C.IsService, 1.0, FS)
        Dim Corr As Boolean = Not Double.IsNaN(WallX) AndAlso ST.SheetPileCorrosionSettings IsNot Nothing AndAlso ST.SheetPileCorrosionSettings.ExamineCorrosion
        For i As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(i, MyN) Then Continue For
            Dim X As MyXML_Result = MyW.MyXML(i, MyN), S As SteelBeam = BM, tl As Double
            X.Add_SimpleText("Examine wall moment capacity at El. " & Math.Round(MyW.EL(i), 3))
            Dim B As New Beam_Check
            B.Kx = 1 : B.Ky = 1 : B.CmX = 1 : B.CmY = 1 : B.Cb = 1 : B.AnA = 90 : B.AnB = 0 : B.IncludeWeight = False
            B.IsEQK = DS.IsSeismic(MyN)
            B.Lx = UnbracedAt(UNB, True, i, 1.0)
            If Not IsSheet Then B.Ly = UnbracedAt(UNB, False, i, 0.01) : B.Lb = B.Ly
            If SC IsNot Nothing Then DS.SetBeamCheckOverstress(SC, B)
            If Corr Then ST.SheetPileCorrosionSettings.AdjustSheetBeamProperties(S, MyW.EL(i), ST, MyN, Sheet, tl, WallX, X, MyI)
            Dim P As Double = 0
            If ST.UseWallAxial AndAlso MyP IsNot Nothing AndAlso i <= MyP.GetUpperBound(0) Then P = MyP(i)
            Dim V As Double = Math.Max(Math.Abs(MyW.VI(i, MyN)), Math.Abs(MyW.VJ(i, MyN)))
            Dim Mc As Double = Calc.Mall_SteelBeam(S, C, B, P, MyI.UnitSystem, Math.Abs(MyW.M(i, MyN)), 0, DoubleC, MatI, X, V, MyI, 0, Sheet)
            SetWallMcap(MyW, i, MyN, Mc, Mc, B.StressCheck, F, MyI)
        Next
    End Sub

    ''' <summary>Assigns the capacities of node i and the ratios: StressCheckM = FS |M| / Mcap, StressCheck the larger of it and FS x the combined ratio.</summary>
    Private Sub SetWallMcap(ByRef MyW As WallBeamResults, ByVal i As Integer, ByVal MyN As Integer, ByVal McL As Double, ByVal McR As Double, ByVal Ratio As Double, ByVal FS As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
        MyW.MultL(i, MyN) = McL : MyW.MultR(i, MyN) = McR
        MyW.StressCheckM(i, MyN) = WALL_STR_CHECK(MyW.M(i, MyN), McL, McR, FS)
        If Double.IsNaN(Ratio) OrElse Double.IsInfinity(Ratio) Then Ratio = 100
        MyW.StressCheck(i, MyN) = Math.Max(MyW.StressCheckM(i, MyN), FS * Ratio)
        MyW.MyXML(i, MyN).Add_SimpleEqual("Wall moment capacity M", "cap", Math.Round(Math.Min(McL, McR), MyI.RoundM), MyI.UnitM)
        MyW.MyXML(i, MyN).Add_SimpleEqual("Wall stress check RAT", "M", Math.Round(MyW.StressCheck(i, MyN), 3), "")
    End Sub

    ''' <summary>Unbraced length of node i from UNB (Lux, else Lb); Def where UNB holds none.</summary>
    Private Function UnbracedAt(ByRef UNB As WallUnbracedLengthTemporary, ByVal Lux As Boolean, ByVal i As Integer, ByVal Def As Double) As Double
        If UNB Is Nothing Then Return Def
        Dim L() As Double = If(Lux, UNB.Lux, UNB.Lb)
        If L Is Nothing OrElse i > L.GetUpperBound(0) OrElse L(i) <= 0 Then Return Def
        Return L(i)
    End Function
End Module
