' Prepares and runs the structural checks for pile sections in a design stage. The PassToSteelBeam
' overloads turn a helical anchor's pipe or solid geometry into SteelBeam properties, allowing for
' steel loss, an outer pipe and concrete fill. PassBeamCheckOptions sets up the Beam_Check that
' pairs with that beam, and PassLoadToBeamLoad with MultiplyBeamLoadsByFactor builds the loads.
' CheckStressPointForConcreteSection checks reinforced-concrete stress points about both axes.
' CheckMechanicalStrength can lower the stage's structural capacities. Results are shared through
' HelicalPileResults arrays indexed by the stage number MyN, and the worst utilisation is kept in
' StressCheckSTR(MyN).
Partial Module MOD_PileSettlementAnalysis
    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' The parameters of CheckStressPointForConcreteSection have the same names as these two
        ''' arrays and hide them, so that method works on the scalars passed to it rather than on
        ''' these fields.
        ''' </summary>
        Public MPLwithConc() As Double
        Public MPLwithoutConcrete() As Double

        ''' <summary>
        ''' Fills one pair of plastic-moment entries for each non-helical section, both arrays
        ''' resized to the section count. Types 3 and 4 are only re-parametrised as detailed
        ''' concrete sections, unless SkipMNenvelope is set, and their Mpl/Mpls stay at the zero
        ''' left by ReDim. Every other type is solved by RCsolver. With no sections both arrays come
        ''' back empty and the loop does nothing.
        ''' </summary>
        Public Shared Sub CalculateNHsectionMNenvelopes(ByRef DS As DesignSection, ByRef Mpls() As Double, ByRef Mpl() As Double, ByRef P3 As Project3D_Deep, Optional ByVal SkipMNenvelope As Boolean = False)
            ReDim Mpls(P3.NonHelicalSections.Count - 1)
            ReDim Mpl(P3.NonHelicalSections.Count - 1)
            For cnt = 0 To P3.NonHelicalSections.Count - 1
                If (P3.NonHelicalSections(cnt).SectionType = 3) Or (P3.NonHelicalSections(cnt).SectionType = 4) Then
                    If Not SkipMNenvelope Then P3.NonHelicalSections(cnt).ParametrizationConcreteDetailedSection(DS.ConcCodeIndex)
                End If
                If P3.NonHelicalSections(cnt).SectionType <> 3 Then
                    If P3.NonHelicalSections(cnt).SectionType <> 4 Then
                        Dim cSecTmp As ConcreteSection = P3.NonHelicalSections(cnt).GetConcreteSection
                        ' RCsolver gets a fresh copy of the section, so whatever it does to the
                        ' section it is given does not touch the section held by the project.
                        Dim cSEc As New ConcreteSection(0)
                        cSecTmp.Copy(cSEc)
                        RCsolver.GetMplsMpl(cSEc, ConcreteCodes(DS.ConcCodeIndex), Mpl(cnt), Mpls(cnt),
                                            P3.RebarSteel, P3.Concrete, P3.GeneralInfo, P3)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Checks one stress point of a concrete pile section about both axes. The load is checked
        ''' as given on DSEC, then with moments and shears swapped, on DSECYY or DSEC. Moment, axial
        ''' and shear capacities and the combined ratios are written into PYpileRES(iSTRP). The
        ''' stage envelope RES.StressCheckSTR(MyN) is only raised, so it has to be reset before the
        ''' first point of a stage.
        ''' </summary>
        Public Sub CheckStressPointForConcreteSection(ByRef MyN As Integer, ByRef BML As BeamLoad, ByRef STRP As StressPoint, ByRef iSTRP As Integer, ByRef DS As DesignSection, ByRef MyXL As MyXML_Result, ByRef csec As ConcreteSection, ByRef DSEC As ConcreteDetailedSection, ByRef DSECYY As ConcreteDetailedSection, ByRef MPLwithoutConcrete As Double, ByRef MPLwithConc As Double, ByRef RES As HelicalPileResults)
            ' The load factor stays 1 unless the stage uses the wall structural factor. It divides
            ' both the concrete check capacities and the shear capacity below.
            Dim SFx As Double = 1
            Dim ShearFlag As Boolean
            If DS.Stages(MyN).UseWallFS Then
                SFx = DS.Stages(MyN).FS_STR_Wall
                MyXL.Add_SimpleEqual("Safety factor LF", "user", System.Math.Round(SFx, 3), " since using concrete design code)")
            End If
            Dim ConcCheckArray(0) As Concrete_Check
            Dim ConcCheckArray2(0) As Concrete_Check
            Dim BMLarray(0) As BeamLoad
            Dim BMLarray2(0) As BeamLoad
            Dim NA As Boolean
            BMLarray(0) = BML
            ' The design shear for each axis is the larger magnitude of the shear at the top and
            ' at the bottom of the element. For example, VTOP_XX = -12 and VBOT_XX = 8 give Vx =
            ' 12.
            BMLarray(0).Vx = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_XX), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_XX))
            BMLarray(0).Vy = Math.Max(Math.Abs(STRP.PYpileRES(iSTRP).VTOP_YY), Math.Abs(STRP.PYpileRES(iSTRP).VBOT_YY))
            BMLarray(0).Mx = Math.Round(BMLarray(0).Mx, Project3D.GeneralInfo.RoundM)
            ConcCheckArray = DSEC.GetChecks(BMLarray, SFx)
            BMLarray2(0) = BMLarray(0)
            ' Swapping Mx with Myy and Vx with Vy lets the same single-axis GetChecks call judge
            ' bending about the other axis.
            SwapValues(BMLarray2(0).Mx, BMLarray2(0).Myy)
            SwapValues(BMLarray2(0).Vx, BMLarray2(0).Vy)
            BMLarray2(0).Mx = Math.Round(BMLarray2(0).Mx, Project3D.GeneralInfo.RoundM)
            BMLarray2(0).Myy = Math.Round(BMLarray2(0).Myy, Project3D.GeneralInfo.RoundM)
            ' A zero shear in the swapped load is replaced by a tiny value before the second
            ' check.
            If BMLarray2(0).Vx = 0 Then BMLarray2(0).Vx = 0.001
            ' For a type 4 section, the second-axis check falls back to DSEC when DSEC has no poly
            ' beams and its MyRB is missing or holds one item or none.
            If csec.Type = 4 Then
                If DSEC.PolyBeams.Count = 0 And DSEC.MyRB Is Nothing Then
                    NA = True
                Else
                    If DSEC.PolyBeams.Count = 0 Then
                        If DSEC.MyRB Is Nothing Then
                            NA = True
                        Else
                            If DSEC.MyRB.Count <= 1 Then NA = True
                        End If
                    End If
                End If
            End If
            If NA Then
                ConcCheckArray2 = DSEC.GetChecks(BMLarray2, SFx)
            Else
                ConcCheckArray2 = DSECYY.GetChecks(BMLarray2, SFx)
            End If
            ' The governing moment capacity is the smaller of the bottom and top values, taken as
            ' a magnitude.
            STRP.PYpileRES(iSTRP).McapXX = Math.Abs(Math.Min(ConcCheckArray(0).McapXbot, ConcCheckArray(0).McapXtop))
            STRP.PYpileRES(iSTRP).McapYY = Math.Abs(Math.Min(ConcCheckArray2(0).McapXbot, ConcCheckArray2(0).McapXtop))

            STRP.PYpileRES(iSTRP).Pcap = Math.Abs(ConcCheckArray(0).Pcap)
            Dim XMLres As New MyXML_Result
            ' Shear capacity is computed once from the X-axis load, then reduced by the load
            ' factor and copied to every top/bottom and XX/YY slot. A section is therefore treated
            ' as having the same shear capacity in both directions and at both ends.
            STRP.PYpileRES(iSTRP).VcapXX = CalcShearCapConcreteSection(csec, ConcreteCodes(DS.ConcCodeIndex),
                            BMLarray(0), XMLres, True, DS.ProjectInfo, False, MPLwithoutConcrete, MPLwithConc, False, ShearFlag)
            STRP.PYpileRES(iSTRP).VcapXX *= 1 / SFx
            STRP.PYpileRES(iSTRP).VcapBOT = STRP.PYpileRES(iSTRP).VcapXX
            STRP.PYpileRES(iSTRP).VcapYY = STRP.PYpileRES(iSTRP).VcapXX
            STRP.PYpileRES(iSTRP).VcapBOTYY = STRP.PYpileRES(iSTRP).VcapYY
            STRP.PYpileRES(iSTRP).VcapTOP = STRP.PYpileRES(iSTRP).VcapBOT
            STRP.PYpileRES(iSTRP).VcapTOPYY = STRP.PYpileRES(iSTRP).VcapBOTYY
            ' A zero capacity gives the ratio 100, which is far above 1, so the point counts as
            ' failing instead of causing a division by zero.
            If STRP.PYpileRES(iSTRP).VcapXX <> 0 Then
                STRP.PYpileRES(iSTRP).StressCheckV = Math.Abs(BMLarray(0).Vx) / STRP.PYpileRES(iSTRP).VcapXX
            Else
                STRP.PYpileRES(iSTRP).StressCheckV = 100 '  -> larger than 1 value
            End If
            If STRP.PYpileRES(iSTRP).VcapYY <> 0 Then
                STRP.PYpileRES(iSTRP).StressCheckV = Math.Max(STRP.PYpileRES(iSTRP).StressCheckV, Math.Abs(BMLarray(0).Vy) / STRP.PYpileRES(iSTRP).VcapYY)
            Else
                STRP.PYpileRES(iSTRP).StressCheckV = 100 '  -> larger than 1 value
            End If
            ' With no bending on either axis, the larger of the two axial-governed checks is used.
            ' With bending only about X, the X check alone is used. Otherwise the two ratios
            ' combine as a square root of sums of squares, and never fall below the second-axis
            ' ratio. For example, 0.6 and 0.8 give sqrt(0.36 + 0.64) = 1.0.
            If Math.Round(BMLarray(0).Mx, 1) = 0 And Math.Round(BMLarray2(0).Mx, 0) = 0 Then
                STRP.PYpileRES(iSTRP).StressCheck = Math.Max(ConcCheckArray(0).StressCheck, ConcCheckArray2(0).StressCheck)
            Else
                If Math.Round(BMLarray2(0).Mx, 1) = 0 Then
                    STRP.PYpileRES(iSTRP).StressCheck = ConcCheckArray(0).StressCheck
                Else
                    STRP.PYpileRES(iSTRP).StressCheck = Math.Sqrt(ConcCheckArray(0).StressCheck ^ 2 + ConcCheckArray2(0).StressCheck ^ 2)
                    STRP.PYpileRES(iSTRP).StressCheck = Math.Max(STRP.PYpileRES(iSTRP).StressCheck, ConcCheckArray2(0).StressCheck)
                End If
            End If
            If ConcCheckArray(0).StressCheck > 1 Then
                iSTRP = iSTRP
            End If
            If Double.IsNaN(ConcCheckArray(0).StressCheck) Then
                iSTRP = iSTRP
            End If

            ' The stage envelope keeps the largest of the per-axis flexural and shear ratios and
            ' the combined ratios of this point.
            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), ConcCheckArray(0).StressCheck)
            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), ConcCheckArray(0).StressCheckV)
            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), ConcCheckArray2(0).StressCheck)
            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), ConcCheckArray2(0).StressCheckV)

            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), STRP.PYpileRES(iSTRP).StressCheck)
            RES.StressCheckSTR(MyN) = Math.Max(RES.StressCheckSTR(MyN), STRP.PYpileRES(iSTRP).StressCheckV)
            If Double.IsNaN(RES.StressCheckSTR(MyN)) Then
                iSTRP = iSTRP
            End If
            If RES.StressCheckSTR(MyN) > 1 Then
                iSTRP = iSTRP
            End If
        End Sub

        ''' <summary>
        ''' Zeroes the top and bottom shears and moments in both directions of every stress-point
        ''' result before new lateral forces are stored. Any exception, for instance when PYpileRES
        ''' is Nothing, ends the reset silently.
        ''' </summary>
        Public Sub ResetLatStressPointResults(ByRef STRP As StressPoint)
            Try
                For i As Integer = 0 To STRP.PYpileRES.GetUpperBound(0)
                    STRP.PYpileRES(i).VTOP_XX = 0
                    STRP.PYpileRES(i).VTOP_YY = 0
                    STRP.PYpileRES(i).MTOP_XX = 0
                    STRP.PYpileRES(i).MTOP_YY = 0
                    STRP.PYpileRES(i).VBOT_XX = 0
                    STRP.PYpileRES(i).VBOT_YY = 0
                    STRP.PYpileRES(i).MBOT_XX = 0
                    STRP.PYpileRES(i).MBOT_YY = 0
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds steel beam properties from a helical anchor, allowing for steel loss and, when
        ''' the pile has a positive external length, an outer pipe filled with concrete.
        ''' </summary>
        Public Sub PassToSteelBeam(ByRef B As SteelBeam, ByRef H As Helical_Anchor, ByRef MyN As Integer,
                                   ByRef RES As HelicalPileResults,
                                   ByRef SP As Helical_Pile)
            B.Type = 1
            B.D = H.Dp
            ' The modulus is set in the first unit system and scaled by the ratio of
            ' unit-conversion factors for any other system.
            B.E = 29000
            If GeneralInfo.UnitSystem > 1 Then
                B.E *= UnitConvert(0).E / UnitConvert(GeneralInfo.UnitSystem - 1).E
            End If
            B.tP = H.Tp
            B.A = H.A
            B.Ixx = H.I
            B.Iyy = B.Ixx
            B.J = H.J
            B.Sxx = H.Sxx
            B.Syy = B.Sxx
            B.Zxx = H.Zxx
            B.Zyy = H.Zxx
            B.Fy = H.Fy
            B.rT = H.r
            B.rX = B.rT
            B.rY = B.rT
            ' Steel loss reduces the diameter by half the loss and the wall by the full loss, and
            ' the wall is floored at zero.
            If RES.TlossSteel(MyN) > 0 Then
                B.D = B.D - (RES.TlossSteel(MyN) / 2)
                B.tP = B.tP - RES.TlossSteel(MyN)
                B.tP = Math.Max(B.tP, 0)
            End If
            ' Type 1 is given as a solid, with web and flange thickness equal to the radius. Type
            ' 2 uses the wall thickness for both. Other types keep their existing tw, tf and bf.
            Select Case H.SectionType
                Case 1
                    B.tw = B.D / 2
                    B.tf = B.tw
                    B.bf = B.D
                Case 2
                    B.tw = B.tP
                    B.tf = B.tP
                    B.bf = B.D
            End Select
            If H.HasExternalPipe And SP.Lexternal > 0 Then
                Dim A_ext As Double = H.ExternalPipe.A
                Dim D_ext As Double = H.ExternalPipe.Dp
                Dim T_ext As Double = H.ExternalPipe.Tp
                Dim I_ext As Double = H.ExternalPipe.I
                ' For the outer pipe, loss is applied the other way round: half to the wall and
                ' the full amount to the diameter. Area and inertia are then recomputed from the
                ' reduced dimensions. When the wall is gone, the outer diameter falls back to the
                ' core diameter so that Sxx below keeps a non-zero divisor.
                If RES.TlossSteel(MyN) > 0 Then
                    T_ext -= (RES.TlossSteel(MyN) / 2)
                    T_ext = Math.Max(T_ext, 0)
                    D_ext -= RES.TlossSteel(MyN)
                    A_ext = PipeA(D_ext, T_ext, 10)
                    I_ext = PipeI(D_ext, T_ext, 10)
                    If T_ext = 0 Then D_ext = B.D
                End If
                B.A = H.A + A_ext
                If T_ext > 0 Then
                    ' The concrete between the core and the outer pipe, which is the outer bore
                    ' area minus the core area, is added as an equivalent steel area scaled by
                    ' Ec/E.
                    B.A += (Math.PI / 4 * ((D_ext - (2 * T_ext)) ^ 2) - H.A) * H.Ec / B.E
                End If
                B.Ixx = I_ext + H.I
                B.Iyy = B.Ixx
                ' Because Iyy equals Ixx, J is 2 × Ixx.
                B.J = B.Ixx + B.Iyy
                B.Sxx = B.Ixx / (0.5 * D_ext)
                B.Syy = B.Sxx
                ' The plastic modulus is taken as the larger of the composite elastic modulus and
                ' the outer pipe's own plastic modulus.
                B.Zxx = Math.Max(B.Sxx, H.ExternalPipe.Zxx)
                B.Zyy = B.Zxx
                If B.A > 0 Then B.rX = Math.Sqrt(B.Iyy / B.A)
                B.rY = B.rX
                B.rT = B.rX
            Else
                ' Without an outer pipe, only a type 0 pipe gets its properties recomputed from
                ' the reduced dimensions. Types 1 and 2 keep the unreduced anchor properties.
                If RES.TlossSteel(MyN) > 0 Then
                    Select Case H.SectionType
                        Case 0
                            B.Ixx = PipeI(B.D, B.tP, 10)
                            B.Iyy = B.Ixx
                            B.Sxx = B.Ixx / (0.5 * B.D)
                            B.Syy = B.Sxx
                            B.Zxx = PipeZ(B.D, B.tP, 10)
                            B.Zyy = B.Zxx
                            B.A = PipeA(B.D, B.tP, 10)
                        Case 1
                        Case 2
                    End Select
                End If
            End If
        End Sub
        ''' <summary>
        ''' Turns a section type code into options: 1 and 2 include concrete, 3 adds an outer pipe,
        ''' and 4 does both. Code 0 and any other value use the bare anchor.
        ''' </summary>
        Public Sub PassToSteelBeam(ByRef B As SteelBeam, ByRef H As Helical_Anchor, ByRef MyN As Integer, ByRef SEC_TYP As Integer, ByRef RES As HelicalPileResults)
            Dim OptConsiderConcrete, OptHasExternalPipe As Boolean
            Select Case SEC_TYP
                Case 2
                    OptConsiderConcrete = True
                Case 1
                    OptConsiderConcrete = True
                Case 3
                    OptHasExternalPipe = True
                Case 4
                    OptConsiderConcrete = True
                    OptHasExternalPipe = True
                Case 0

            End Select
            PassToSteelBeam(B, H, MyN, OptHasExternalPipe, OptConsiderConcrete, RES)
        End Sub

        ''' <summary>
        ''' Like the overload above, but the outer pipe and concrete are chosen by flags, not by the
        ''' pile's external length.
        ''' </summary>
        Sub PassToSteelBeam(ByRef B As SteelBeam, ByRef H As Helical_Anchor, ByRef MyN As Integer, OptHasExternalPipe As Boolean, OptConsiderConcrete As Boolean, ByRef RES As HelicalPileResults)
            B.Type = 1
            B.D = H.Dp
            B.E = 29000
            If GeneralInfo.UnitSystem > 1 Then
                B.E *= UnitConvert(0).E / UnitConvert(GeneralInfo.UnitSystem - 1).E
            End If
            B.tP = H.Tp
            B.A = H.A
            B.Ixx = H.I
            B.Iyy = B.Ixx
            B.J = H.J
            B.Sxx = H.Sxx
            B.Syy = B.Sxx
            B.Zxx = H.Zxx
            B.Zyy = H.Zxx
            B.Fy = H.Fy
            B.rT = H.r
            B.rX = B.rT
            B.rY = B.rT
            If RES.TlossSteel(MyN) > 0 Then
                B.D = B.D - (RES.TlossSteel(MyN) / 2)
                B.tP = B.tP - RES.TlossSteel(MyN)
                B.tP = Math.Max(B.tP, 0)
            End If
            Select Case H.SectionType
                Case 1
                    B.tw = B.D / 2
                    B.tf = B.tw
                    B.bf = B.D
                Case 2
                    B.tw = B.tP
                    B.tf = B.tP
                    B.bf = B.D
            End Select
            Dim AREA_CONC As Double
            If OptHasExternalPipe Then
                Dim A_ext As Double = H.ExternalPipe.A
                Dim D_ext As Double = H.ExternalPipe.Dp
                Dim T_ext As Double = H.ExternalPipe.Tp
                Dim I_ext As Double = H.ExternalPipe.I
                If RES.TlossSteel(MyN) > 0 Then
                    T_ext -= (RES.TlossSteel(MyN) / 2)
                    T_ext = Math.Max(T_ext, 0)
                    D_ext -= RES.TlossSteel(MyN)
                    A_ext = PipeA(D_ext, T_ext, 10)
                    I_ext = PipeI(D_ext, T_ext, 10)
                    If T_ext = 0 Then D_ext = B.D
                End If
                ' Without concrete, or once the outer wall is lost, the beam is the outer pipe
                ' alone, and the core anchor's area and inertia are left out.
                If OptConsiderConcrete And T_ext > 0 Then
                    B.A = H.A + A_ext
                    B.A += (Math.PI / 4 * ((D_ext - (2 * T_ext)) ^ 2) - H.A) * H.Ec / B.E
                    B.Ixx = I_ext + H.I
                Else
                    B.A = A_ext
                    B.Ixx = I_ext
                End If
                B.Iyy = B.Ixx
                B.J = B.Ixx + B.Iyy
                B.Sxx = B.Ixx / (0.5 * D_ext)
                B.Syy = B.Sxx
                B.Zxx = Math.Max(B.Sxx, H.ExternalPipe.Zxx)
                B.Zyy = B.Zxx
                If B.A > 0 Then B.rX = Math.Sqrt(B.Iyy / B.A)
                B.rY = B.rX
                B.rT = B.rX
                ' Leaving here keeps the outer-pipe properties from being overwritten by the core
                ' concrete-fill area below.
                Exit Sub
            Else
                If RES.TlossSteel(MyN) > 0 Then
                    Select Case H.SectionType
                        Case 0
                            B.Ixx = PipeI(B.D, B.tP, 10)
                            B.Iyy = B.Ixx
                            B.Sxx = B.Ixx / (0.5 * B.D)
                            B.Syy = B.Sxx
                            B.Zxx = PipeZ(B.D, B.tP, 10)
                            B.Zyy = B.Zxx
                            B.A = PipeA(B.D, B.tP, 10)
                        Case 1
                        Case 2
                        Case Else
                    End Select
                End If
            End If
            ' For a type 0 pipe with concrete, the area becomes the unreduced anchor area plus one
            ' eighth of the inner bore area. This replaces any loss-reduced area set above. For
            ' example, Dp = 3.5 and Tp = 0.25 add π/4·3.0²/8 ≈ 0.884.
            If H.SectionType = 0 Then
                If OptConsiderConcrete Then
                    AREA_CONC = (Math.PI / 4 * (((H.Dp - (H.Tp * 2)) ^ 2)))
                    B.A = H.A + AREA_CONC / 8
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets the beam's diameter, wall and pipe properties straight from the given dimensions,
        ''' with equal values about both axes. A zero area gives a zero radius of gyration, which
        ''' avoids a division by zero.
        ''' </summary>
        Sub CalculatePipePropertiesFromDimensions(ByRef B As SteelBeam, ByRef Dp As Double, ByRef Tp As Double)
            B.D = Dp
            B.tP = Tp
            B.A = PipeA(Dp, Tp, 6)
            B.Sxx = PipeSxx(Dp, Tp, 6)
            B.Zxx = PipeZ(Dp, Tp, 6)
            B.Ixx = PipeI(Dp, Tp, 6)
            If B.A > 0 Then
                B.rT = Math.Sqrt(B.Ixx / B.A)
            Else
                B.rT = 0
            End If
            B.Iyy = B.Ixx
            B.Syy = B.Sxx
            B.Zyy = B.Zxx
            B.rX = B.rT
            B.rY = B.rT
        End Sub

        ''' <summary>
        ''' Axial load is taken from the tension or compression total of stage MyN, as chosen by
        ''' OptTension. Only P and Mx are written; the other load fields keep their values.
        ''' </summary>
        Public Sub PassLoadToBeamLoad(ByRef L1 As LoadGroup, ByRef L2 As BeamLoad, ByRef MyN As Integer, ByRef OptTension As Boolean)
            If Not OptTension Then
                L2.P = L1.TotalLoadZcomp(MyN)
            Else
                L2.P = L1.TotalLoadZtension(MyN)
            End If
            L2.Mx = L1.TotalLoadMx(MyN)
        End Sub

        ''' <summary>
        ''' Scales every force and moment component of the load in place, including the dead-load
        ''' moments and torsion.
        ''' </summary>
        Public Sub MultiplyBeamLoadsByFactor(ByRef L1 As BeamLoad, ByRef F As Double)
            L1.Mx *= F
            L1.MxDL *= F
            L1.Myy *= F
            L1.MyDL *= F
            L1.P *= F
            L1.T *= F
            L1.Vx *= F
            L1.Vy *= F
        End Sub

        ''' <summary>
        ''' Every unbraced and buckling length is set from the stage's unbraced length, floored at
        ''' 0.01 so it is never zero. Effective-length, moment-gradient and equivalent-moment
        ''' factors are all 1, and self-weight is excluded.
        ''' </summary>
        Public Sub PassBeamCheckOptions(ByRef BM_Check As Beam_Check, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef RES As HelicalPileResults)
            BM_Check.Ltotal = RES.Lunbraced(MyN)
            BM_Check.Ltotal = Math.Max(BM_Check.Ltotal, 0.01)
            BM_Check.Ly = BM_Check.Ltotal
            BM_Check.Lx = BM_Check.Ltotal
            BM_Check.Lb = BM_Check.Ltotal
            BM_Check.Kx = 1
            BM_Check.Ky = 1
            BM_Check.IncludeWeight = False
            BM_Check.SteelCode = DS.SteelCodeIndex
            BM_Check.SteelIndex = 0
            BM_Check.UseAngleA = False
            BM_Check.AnA = 0
            BM_Check.AnB = 0
            BM_Check.Cb = 1
            BM_Check.CmX = 1
            BM_Check.CmY = 1
        End Sub
        ''' <summary>
        ''' Runs only when the stage force Fx is negative and the anchor has a mechanical
        ''' connection. The design mechanical capacity is the connection's nominal strength times
        ''' the helical-section stress factor, capped at 1. Both allowable and ultimate structural
        ''' capacities are then lowered to the mechanical values if those are smaller.
        ''' </summary>
        Public Sub CheckMechanicalStrength(ByRef SP As Helical_Pile, ByRef HA As Helical_Anchor, ByRef MyN As Integer,
                                           ByRef DS As DesignSection, ByRef SC As Steel_Code,
                                           ByRef MyXL As MyXML_Result, ByRef RES As HelicalPileResults,
                                           ByRef HAA As Helical_Analysis_Settings)
            If RES.Fx(MyN) >= 0 Then Exit Sub
            If Not HA.HasMechanicalConnection Then Exit Sub
            Dim LFm As Double, PnM As Double, PallM As Double
            MyXL.Add_SimpleText("Pile has a mechanical connection (bolts etc) for tension.")
            PnM = HA.QyMechanical
            MyXL.Add_SimpleEqual("Nominal mechanical capacity P", "mech",
                                 Math.Round(PnM, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
            LFm = SC.Rtb
            LFm = HAA.MyTB.AllSTR
            MyXL.Add_SimpleEqual("Design stress factor " & GREEK_ALPHA, "des",
                                 Math.Round(LFm, 3), " defined at helical section.")
            ' For example, a factor of 1.2 is capped to 1, and with QyMechanical = 50 this gives
            ' PallM = 50. If PallSTR was 60, it drops to 50.
            LFm = Math.Min(LFm, 1)
            PallM = LFm * HA.QyMechanical
            MyXL.Add_TwoParameterMultiply("Design mechanical capacity P", "CAP.MECH.DES",
                                          GREEK_ALPHA, "des", "P", "mech", Math.Round(PallM, Project3D.GeneralInfo.RoundF),
                                          Project3D.GeneralInfo.UnitF)
            If PallM < RES.PallSTR(MyN) Then
                MyXL.Add_SimpleText("Structural pile capacity controlled from mechanical strength.")
                MyXL.Add_SimpleEqual("P", "DES.STR", Math.Round(PallM, Project3D.GeneralInfo.RoundF), Project3D.GeneralInfo.UnitF)
            Else
                MyXL.Add_SimpleText("Mechanical strength does not control structural pile capacity.")
            End If
            RES.PallSTR(MyN) = Math.Min(RES.PallSTR(MyN), PallM)
            RES.PultSTR(MyN) = Math.Min(RES.PultSTR(MyN), PnM)

        End Sub
    End Class
End Module
