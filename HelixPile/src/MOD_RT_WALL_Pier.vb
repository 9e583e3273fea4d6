' Computes the geotechnical response of a wall base and of the piles under a pier-type wall for
' one stage index MyN. The bearing routine samples stress, cohesion and friction angle beside the
' base and feeds them to a footing bearing-capacity equation. The pile routines pick the wall's
' qualifying piles and split the pier's net moment and axial load among them by axial stiffness.
' Calculate_PierType_SupportReactions then calls Calculate_PierType_LateralPileLoads, which uses
' GetPileSizeFromSupport, and writes per-stage forces, moments, capacities and displacements back
' into the shared support list, wall results and wall segments.
Imports System.Math
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SVE

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Returns the ultimate bearing pressure for a point offset by B beside X. Vertical stress at Z
    ''' and at Z - B gives an average unit weight. Cohesion and friction angle are averaged over 21
    ''' samples between Z and Z - B. These values go to the footing bearing-capacity equation,
    ''' either with its own factors or with the stage MyN factors stored on R. The result is 0 when
    ''' the base sits above the ground surface at the offset point.
    ''' </summary>
    Function RT_Wall_BearingCapacity_qU(ByVal MyN As Integer, ByRef X As Double, ByRef B As Double, ByRef Z As Double, ByVal LookDIR As Double,
                                       ByRef MyW As MOD_WallResults.WallInstance, ByRef R As RT_Wall, ByVal BetaDeg As Double, ByVal IsStrip As Boolean, ByVal IsCircle As Boolean,
                                       ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData, ByRef MySoils As List(Of MODsoils.Soil),
                                       ByRef MyB1 As MOD_BoringClass.Boring, ByRef tempUsercode As MOD_SoilCodes.General_SoilCode,
                                       ByRef DS As MOD_DesignSection.DesignSection, ByRef MyU As Integer, ByRef OptionPassBearingCapFactorsToRTwall As Boolean,
                                       ByRef UseCustomLineMode As Boolean, ByRef Beff_bear As Double,
                                        ByRef baseTiltRad As Double, ByRef Wres As MOD_WallResults.WallResults,
                                       ByRef FX As Double, ByRef Nres As Double, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                       ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MyXML As MOD_XmlResults.MyXML_Result)

        ' Works on a copy of the boring, so GenerateEquivalentBoringAtX can overwrite it without
        ' touching MyB1.
        Dim MyWB As New MOD_BoringClass.Boring(False,) : MyB1.CopyTo(MyWB,,)
        Dim Hull As Double, qU As Double, MyXWall As Double, Beff As Double
        Dim c As Double, Phi As Double, dZ As Double
        Dim ch_real As Double
        Dim TEST1 As Double
        Dim WaterY As Double, WaterU As Double

        ' Passed as the second width argument of the footing equation, set to ten times B.
        Beff = 10 * B

        ' Moves the point by B toward the sign of LookDIR; for example X = 5, B = 2, LookDIR = -1
        ' gives 3.
        MyXWall = X + B * LookDIR

        ' For an inclined wall the point is pushed 0.01 past the outline's extreme x on the
        ' looking side, so it lies outside the wall body. Looking right with a negative BetaWall,
        ' it must also be at least 0.01 past the first right-surface point.
        If MyW.WallIsInclined Then
            If LookDIR > 0.0# Then
                If MyW.BetaWall < 0.0# Then
                    MyXWall = Max(MyXWall, ST.SurfaceR(0).X + 0.01)
                End If
                MyXWall = Max(MyXWall, Array_FindMax(R.x))
                MyXWall = MyXWall + 0.01
            Else
                MyXWall = Min(MyXWall, Array_FindMin(R.x))
                MyXWall = MyXWall - 0.01
            End If
        End If

        ' Looking left, the point may not pass the last point of the left surface.
        If LookDIR < 0.0# Then
            MyXWall = Min(MyXWall, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X)
        End If


        ' Water level and pore pressure are taken at the base depth Z at the offset point, not at
        ' X.
        WaterY = MODwater.Y_water(MyN, ST.Water, MyXWall, MyW.X)
        WaterU = MODwater.Water_UatXYZ(MyN, GWT, MyW, ST, ST, MyXWall, Z, 0.0, MyU, DS.ProjectInfo, DS, Wres, P3)

        ' In custom line mode the copied boring is rebuilt at the offset point before the stress
        ' is computed there.
        If UseCustomLineMode = True Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyXWall, DS, MyWB, MySoils, P3)
        End If

        'in formula 1, pass MyXWall as X location
        TEST1 = SVE(P3.Slabs, MyN, MyXWall, Z, WaterY, WaterU, ST, MyWB, MyW, False, MyU, MySoils, DS, R, UseCustomLineMode, tempUsercode, False, P3)
        'test the depth of footing
        Hull = Y_Surface(MyN, MyXWall, ST, MyW, R, P3) - Z 'this subtraction is needed so I can use next painted code portion the same for every stage
        Hull = Round(Hull, 10)
        If Hull < 0.0# Then
            'foundation is above the surface and exposed on side, therefore no passive wedge from cohesion
            'negative Hull means that the footing bottom is elevated above ground surface (not buried).
            qU = 0.0#
        Else
            ' A negative vertical stress is offset by the positive pore pressure before it is used
            ' as the overburden term.
            If TEST1 < 0.0# And WaterU > 0.0# Then
                TEST1 = WaterU + TEST1
            End If
            ' Pore pressure is re-read one width deeper while WaterY is kept. The stress gain over
            ' B, divided by B, becomes ch_real: 30 at Z and 68 at Z - B with B = 2 gives 19.
            WaterU = MODwater.Water_UatXYZ(MyN, GWT, MyW, ST, ST, MyXWall, Z - B, 0.0, MyU, DS.ProjectInfo, DS, Wres, P3)
            'in formula 2, pass MyXWall as X location and Z - B as Z location
            ch_real = (SVE(P3.Slabs, MyN, MyXWall, Z - B, WaterY, WaterU, ST, MyWB, MyW, True, MyU, MySoils, DS, True, False, tempUsercode, False, P3) - TEST1) / B
            'now find average friction angle and unit weight
            Dim NoLayers As Integer, NoSLices As Double
            ' Twenty slices plus the sample just under Z make 21 samples, hence the division by
            ' NoSLices + 1 below.
            NoSLices = 20.0#
            ' The boring is rebuilt at X itself, so soil parameters come from beneath the footing
            ' point rather than the offset point used for stress.
            If UseCustomLineMode = True Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyWB, MySoils, P3)
            End If
            ' The first sample is 0.001 below Z so the layer under the base is read, not the
            ' boundary.
            dZ = Z - 0.001
            Dim MySOILl As MODsoils.Soil = SoilAt_XYZ(MyN, X, dZ, ST, MyWB, MyW, MySoils, tempUsercode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
            Phi = Phi + RAD(MySOILl.FR)
            c = c + MySOILl.c
            ' Samples are taken at Z - B·k/20 for k = 1 to 20; with B = 2 they fall every 0.1 down
            ' to Z - 2. Phi is summed in radians.
            For NoLayers = 1 To NoSLices
                dZ = Z - B * NoLayers / NoSLices
                Dim MySOIL As MODsoils.Soil = SoilAt_XYZ(MyN, X, dZ, ST, MyWB, MyW, MySoils, tempUsercode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3)
                Phi = Phi + RAD(MySOIL.FR)
                c = c + MySOIL.c
            Next NoLayers
            ' Converts cohesion units: MyU = 1 divides by 1000, MyU of 2 or more multiplies by
            ' ConvC, and other values leave it as read.
            Select Case MyU
                Case 1
                    c = c / 1000#
                Case Is >= 2
                    c = c * DS.ProjectInfo.ConvC
            End Select
            c = c / (NoSLices + 1.0#) : Phi = Phi / (NoSLices + 1.0#)
            MyXML.Add_SimpleEqual("c", "ave", Round(c, DS.ProjectInfo.RoundF + 1), DS.ProjectInfo.UnitS)
            MyXML.Add_SimpleEqual(GREEK_PHI, "ave", Round(DEG(Phi), 2), " deg")
            ' The equation receives Phi in degrees after the radian sum is reported.
            Phi = DEG(Phi)
            MyXML.Add_SimpleEqual(GREEK_GAMMA, "ave", Round(ch_real, DS.ProjectInfo.RoundF + 2), DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL & "3")

            ' A temporary footing object is created only to run its bearing-capacity equation.
            Dim MyTestFooting As New MOD_Footings.Footing(False)

            Dim FrictionAngleAdhesion As Double

            ' The wall's adhesion term, c times cot(phi), is passed to both forms of the equation.
            FrictionAngleAdhesion = Calc_RT_Wall_cACotPHI(MyN, R, ST, False, MyW, MyXML) 'get cot(PHI) * c
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "c.cotPHI", Round(FrictionAngleAdhesion, 3), " ")

            ' When false, the footing routine derives its own factors. Otherwise the stage MyN
            ' entries of R's Nc, Nq and Ng and their shape, depth and inclination factors are
            ' passed, followed by two trailing 1.0 arguments.
            If OptionPassBearingCapFactorsToRTwall = False Then

                qU = MyTestFooting.BearingCapacityEquation_qU(MyScratch, Beff_bear, Beff, True, False, Hull, BetaDeg, ch_real, c _
                                                            , Phi, TEST1, baseTiltRad, FrictionAngleAdhesion, FX, Nres, ST.Bearing_Capacity_Equation, MyXML)

            Else

                qU = MyTestFooting.BearingCapacityEquation_qU(MyScratch, Beff_bear, Beff, True, False, Hull, BetaDeg, ch_real, c _
                                                            , Phi, TEST1, R.Nc(MyN), R.Nq(MyN), R.Ng(MyN), R.Fcs(MyN) _
                                                            , R.Fqs(MyN), R.Fgs(MyN), R.Fcd(MyN) _
                                                            , R.Fqd(MyN), R.Fgd(MyN), R.Fci(MyN), R.Fqi(MyN), R.Fgi(MyN), FrictionAngleAdhesion, FX, Nres, ST.Bearing_Capacity_Equation, MyXML, 1.0#, 1.0#)

            End If
        End If

        ' qU stays 0 on the exposed-base path.
        Return qU

    End Function


    ''' <summary>
    ''' Length-weighted mean angle of the outline segments flagged IsAtBot(0), reflected about PI by
    ''' side. Segment i runs from point i to point i + 1. For example, lengths 1 and 3 at angles 0.1
    ''' and 0.2 give 0.175, and DR_SIDE = 1 then returns PI - 0.175. A missing RL returns 0 with no
    ''' reflection.
    ''' </summary>
    Function RT_WAll_FindAverageBaseAngleRad(ByRef R As RT_Wall, ByRef DR_SIDE As Integer) As Double
        Dim Li As Double, TotLength As Double, SumProdAngle As Double, Angle As Double, Ang_Avg As Double

        If R.RL Is Nothing Then
            Ang_Avg = 0.0

            Return Ang_Avg

        End If

        Ang_Avg = 0.0
        SumProdAngle = 0.0 : TotLength = 0.0


        For i As Integer = 0 To R.RL.GetUpperBound(0)

            ' RL(i) pairs with outline points i and i + 1, so R.x and R.y need one more entry than
            ' RL.
            If R.RL(i).IsAtBot IsNot Nothing Then
                If R.RL(i).IsAtBot(0) = True Then
                    Angle = FindAnglefromX(R.x(i + 1), R.y(i + 1), R.x(i), R.y(i))
                    Li = Sqrt(((R.x(i + 1) - R.x(i)) ^ 2) + ((R.y(i + 1) - R.y(i)) ^ 2))
                    SumProdAngle = SumProdAngle + Angle * Li
                    TotLength = TotLength + Li
                End If
            End If

        Next i

        ' Li holds the length of the last flagged segment; with no flagged segment it stays 0 and
        ' the mean stays 0.
        If Li > 0.0# Then Ang_Avg = SumProdAngle / TotLength

        If DR_SIDE <= 0 Then
            Ang_Avg = Ang_Avg - PI
        Else
            Ang_Avg = PI - Ang_Avg
        End If

        Return Ang_Avg

    End Function

    ''' <summary>
    ''' True only for a support on wall Windex that is not above the wall top R.y(0) + R.Th. It must
    ''' also be active in stage MyN, unprestressed when CheckPrestressB is set, angled 60 to 120
    ''' inclusive, and of Pile type. Any exception yields False.
    ''' </summary>
    Function SupportIsPile(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef Windex As Integer, ByRef SP As MOD_Supports.Support, ByRef CheckPrestressB As Boolean) As Boolean

        SupportIsPile = False

        Try
            Dim TOPz As Double = R.y(0) + R.Th

            With SP
                ' Each failed test leaves the Try with the result still False.
                If .WallIndex <> Windex Then Exit Try
                If .Z > TOPz Then Exit Try 'refers to pile cap
                If .IsActive(MyN) = False Then Exit Try
                If CheckPrestressB Then
                    If .IsPrestressed(MyN) = True Then Exit Try
                End If
                If .Angle < 60.0# Or .Angle > 120.0# Then Exit Try
                If .Type <> MOD_Supports.Support.SupportTypes.Pile Then Exit Try
            End With

            SupportIsPile = True
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Applies the same wall, height, stage, prestress and angle tests as SupportIsPile. Any type
    ''' other than Sheetpile, Pile, ConcreteSlab or Reinf_Concrete counts as a tiedown, and an
    ''' exception yields False.
    ''' </summary>
    Function SupportIsTiedown(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef Windex As Integer, ByRef SP As MOD_Supports.Support, ByRef CheckPrestressB As Boolean) As Boolean

        SupportIsTiedown = False

        Try
            Dim TOPz As Double = R.y(0) + R.Th

            With SP
                If .WallIndex <> Windex Then Exit Try
                If .Z > TOPz Then Exit Try
                If .IsActive(MyN) = False Then Exit Try
                If CheckPrestressB Then
                    If .IsPrestressed(MyN) = True Then Exit Try
                End If
                If .Angle < 60.0# Or .Angle > 120.0# Then Exit Try
                If .Type = MOD_Supports.Support.SupportTypes.Sheetpile Or .Type = MOD_Supports.Support.SupportTypes.Pile Or
                    .Type = MOD_Supports.Support.SupportTypes.ConcreteSlab Or .Type = MOD_Supports.Support.SupportTypes.Reinf_Concrete Then Exit Try
            End With

            SupportIsTiedown = True
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Splits the pier's net moment Mnet and axial force Nres among its piles in proportion to
    ''' their axial stiffness, like a pile group. It then writes per-stage axial forces, runs the
    ''' lateral analysis, adds the group displacement to the wall's dx and stores each pile's
    ''' geotechnical capacities.
    ''' </summary>
    Sub Calculate_PierType_SupportReactions(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As MOD_WallResults.WallInstance,
                                             ByRef DS As MOD_DesignSection.DesignSection, ByRef ST As MOD_StageClass.Stage,
                                             ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                             ByRef SP As List(Of MOD_Supports.Support), ByRef Mnet As Double, ByRef Nres As Double,
                                             ByRef FXgroup As Double, ByRef DXgroup As Double, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef MyU As Integer,
                                             ByRef GWT As MODwater.GroundWaterStageData, ByRef FX_PerM_Capacity As Double, ByRef UseCustomLineMode As Boolean,
                                             ByRef Wres As MOD_WallResults.WallResults, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                             ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim ZTopWall As Double

        ' NoPierPiles is the last filled index of iSP, so the pile count is NoPierPiles + 1.
        Dim IC As Integer, NoPierPiles As Integer = -1, IcJ As Integer
        Dim iSP() As Integer

            Try
                ZTopWall = R.y(0) + R.Th

                ' Uses the same filter as SupportIsPile with the prestress check on. An exception
                ' stops the scan but keeps the piles found so far.
                For iZSP As Integer = 0 To SP.Count - 1

                    If SP(iZSP).WallIndex = Windex AndAlso Not SP(iZSP).Z > ZTopWall AndAlso SP(iZSP).IsActive(MyN) AndAlso
                        Not SP(iZSP).IsPrestressed(MyN) AndAlso Not (SP(iZSP).Angle < 60.0# Or SP(iZSP).Angle > 120.0#) AndAlso
                        SP(iZSP).Type = MOD_Supports.Support.SupportTypes.Pile Then
                        NoPierPiles = NoPierPiles + 1
                        ReDim Preserve iSP(NoPierPiles)
                        iSP(NoPierPiles) = iZSP
                    End If
                Next
            Catch ex As Exception

            End Try


            ' Runs only when at least two piles qualify; otherwise no support or wall result is
            ' changed.
            If NoPierPiles >= 1 Then


                Dim X_SP(NoPierPiles) As Double, Apile(NoPierPiles) As Double, Lfree(NoPierPiles) As Double, Ipile(NoPierPiles) As Double, Epile(NoPierPiles) As Double
                Dim Angle(NoPierPiles) As Double, S(NoPierPiles) As Double
                Dim QpileLAT(NoPierPiles) As Double
                Dim FY_sp(NoPierPiles) As Double

                For IC = 0 To NoPierPiles

                    IcJ = iSP(IC)

                X_SP(IC) = SP(IcJ).X
                S(IC) = SP(IcJ).S
                Lfree(IC) = SP(IcJ).Lfree

                Apile(IC) = P3.Struts(SP(IcJ).Index).BM.A
                Epile(IC) = P3.Struts(SP(IcJ).Index).BM.E

                ' Converts to radians measured from vertical: a support angle of 90 gives 0, and
                ' 60 gives about 0.524.
                Angle(IC) = (90.0# - SP(IcJ).Angle) * PI / 180.0#

                ' Vertical component of axial stiffness per unit wall length, A·E·cos/(Lfree·S).
                QpileLAT(IC) = Apile(IC) * Epile(IC) * Cos(Angle(IC)) / (Lfree(IC) * S(IC))

            Next IC

                Dim XbarEsp As Double

                ' XbarEsp is the stiffness-weighted centroid of the pile positions; nothing is
                ' assigned unless AverageXA returns True.
                If AverageXA(QpileLAT, X_SP, XbarEsp) = True Then

                Dim Igroup As Double

                Igroup = MomentInertia_Agroup(QpileLAT, X_SP, XbarEsp)

                Dim Xdif As Double

                ' DR_Side is ByRef, so a 0 is changed to -1 for the caller as well.
                Select Case DR_Side
                    Case 0
                        DR_Side = -1
                End Select

                Xdif = 0.0#

                ' Each pile's moment share is proportional to its stiffness times its distance
                ' from the centroid, over Igroup. Xdif collects the total stiffness.
                For IC = 0 To NoPierPiles
                    FY_sp(IC) = -DR_Side * Mnet * QpileLAT(IC) * (X_SP(IC) - XbarEsp) / Igroup
                    Xdif = Xdif + QpileLAT(IC)
                Next IC

                ' Axial share follows stiffness: Nres = 20 with stiffnesses 1 and 3 gives 5 and
                ' 15.
                For IC = 0 To NoPierPiles
                    FY_sp(IC) = FY_sp(IC) + Nres * QpileLAT(IC) / Xdif
                Next IC

                ' Converts from per unit length to per pile along its axis; with S = 2 on a
                ' vertical pile, 5 becomes 10.
                For IC = 0 To NoPierPiles
                    FY_sp(IC) *= S(IC) / Cos(Angle(IC))
                Next IC

                'first assign the axial bending resulting from moment
                For IC = 0 To NoPierPiles
                    ' The same axial value is stored as both Fx and FxST for stage MyN.
                    SP(iSP(IC)).Fx(MyN) = FY_sp(IC)
                    SP(iSP(IC)).FxST(MyN) = FY_sp(IC)
                    SP(iSP(IC)).ResultsExist(MyN) = True
                Next IC

                'First assign the lateral forces that are causing flexural response (not axial).
                FX_PerM_Capacity = Calculate_PierType_LateralPileLoads(MyN, DR_Side, R, MyW, SP, DS, ST, iSP, Angle,
                                                                       FY_sp, MyB, MySoils, tempUserCode,
                                                                       FXgroup, DXgroup, MyU, GWT, UseCustomLineMode, Wres, P3)
                ' Converts the group displacement to the units of Wres.dx: times 12 when MyU = 1,
                ' times ConvLD when MyU is 2 or more.
                Select Case MyU
                    Case 1
                        DXgroup = DXgroup * 12.0#
                    Case Is >= 2
                        DXgroup = DXgroup * DS.ProjectInfo.ConvLD
                End Select

                ' The group's lateral displacement is added uniformly to every wall node for this
                ' stage.
                For iZD As Integer = 0 To Wres.dx.GetUpperBound(0)
                    Wres.dx(iZD, MyN) = Wres.dx(iZD, MyN) + DXgroup
                Next iZD

                'finally find the Pult and the allowable Pa for each pile
                Dim mSkin As Double = MOD_Piles.PileSettings(0).mSkin
                ' All piles use the settings in PileSettings(0).
                Dim LimitSkinFriction As Boolean = MOD_Piles.PileSettings(0).LimitSkinFriction
                Dim FScheck As Double = MOD_Piles.PileSettings(0).FSallow
                Dim ComputeAGEO As Boolean

                ' The seismic factor of safety replaces the static one when EQ_ax is nonzero and
                ' EQ_Use is set.
                If ST.EQ_ax <> 0.0# And ST.EQ_Use = True Then FScheck = MOD_Piles.PileSettings(0).FSeq

                Dim Ptens As Boolean, Pult As Double

                For IC = 0 To NoPierPiles

                    ' A negative force is treated as tension and skips ComputeAGEO; zero counts as
                    ' compression.
                    If FY_sp(IC) < 0.0# Then
                        Ptens = True : ComputeAGEO = False
                    Else
                        Ptens = False : ComputeAGEO = True
                    End If

                    ' Capacity is evaluated from the wall base elevation R.y(0).
                    Pult = MOD_Piles.PILE_FindAxialCapacity(MyN, SP(iSP(IC)), R.y(0), MyB, MyW, ST, GWT, MySoils, tempUserCode, 40, DS,
                                                        LimitSkinFriction, mSkin, ComputeAGEO,
                                                        MyU, R, MOD_Piles.PileSettings(0), UseCustomLineMode, Wres, MyScratch, P3)

                    ' Tension capacity is cut to TensionRP percent; 50 halves it.
                    If Ptens = True Then
                        Pult *= MOD_Piles.PileSettings(0).TensionRP / 100.0#
                    End If


                    SP(iSP(IC)).PultGEO(MyN) = Pult
                    ' Allowable capacity is the ultimate capacity divided by the selected factor
                    ' of safety.
                    SP(iSP(IC)).PallGEO(MyN) = SP(iSP(IC)).PultGEO(MyN) / FScheck
                Next IC

                ' Clears sy at every point of each base-flagged segment for stage MyN.
                For i As Integer = 0 To R.RL.GetUpperBound(0)

                    If R.RL(i).IsAtBot IsNot Nothing Then
                        If R.RL(i).IsAtBot(0) = True Then
                            For j As Integer = 0 To R.RL(i).xp.GetUpperBound(0)
                                R.RL(i).sy(j, MyN) = 0
                            Next
                        End If
                    End If

                Next i
            End If
        End If

    End Sub


    ''' <summary>
    ''' Runs the lateral pile-group analysis for the piles in iSP under FXgroup. It stores each
    ''' pile's lateral force and moment and returns the group's lateral capacity per unit length.
    ''' That capacity is every pile's lateral force scaled so the most stressed pile reaches its
    ''' allowable moment.
    ''' </summary>
    Function Calculate_PierType_LateralPileLoads(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef R As RT_Wall,
                                                 ByRef MyW As MOD_WallResults.WallInstance, ByRef SP As List(Of MOD_Supports.Support), ByRef DS As MOD_DesignSection.DesignSection, ByRef ST As MOD_StageClass.Stage,
                                                 ByRef iSP() As Integer, ByRef Angle() As Double, ByRef Paxial() As Double,
                                                 ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                                 ByRef FXgroup As Double, ByRef DX As Double, ByRef MyU As Integer, ByRef GWT As MODwater.GroundWaterStageData,
                                                 ByRef UseCustomLineMode As Boolean, ByRef Wres As MOD_WallResults.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double

        Dim ZT As Double, FX() As Double
        Const ConvUF As Double = 12.0#
        ' ZT is the wall base elevation; embedment and lateral lengths are measured from it.
        ZT = R.y(0)

        Dim nps As Integer = iSP.GetUpperBound(0)
        Dim icap As Integer, DRs As Integer
        Dim Epile(nps) As Double, H_Embed(nps) As Double, DX_SP(nps) As Double, DY_SP(nps) As Double, Dx_Lat2(nps) As Double, Ipile(nps) As Double
        Dim S(nps) As Double, X_SP(nps) As Double, FY(nps) As Double, E_Horiz(nps) As Double, ZB(nps) As Double, EsP_SP(nps) As Double
        Dim DXlat As Double
        For icap = 0 To nps
            GetPileSizeFromSupport(SP(iSP(icap)), Ipile(icap), DX_SP(icap), DY_SP(icap), Epile(icap), MyU, P3)
            H_Embed(icap) = SP(iSP(icap)).Z - ZT
            ' Lateral length runs from ZT down to the pile bottom, Z - Lfree·cos(angle), and is
            ' floored at 0.1.
            Dx_Lat2(icap) = ZT - (SP(iSP(icap)).Z - (SP(iSP(icap)).Lfree * Cos(Angle(icap))))
            Dx_Lat2(icap) = Max(Dx_Lat2(icap), 0.1)
            X_SP(icap) = SP(iSP(icap)).X
            S(icap) = SP(iSP(icap)).S
            ' The subgrade modulus is sampled over the shorter of that length and 12 pile widths:
            ' width 0.5 and length 10 give ZB = ZT - 6.
            ZB(icap) = ZT - Min(Dx_Lat2(icap), ConvUF * DX_SP(icap))
        Next
        For icap = 0 To nps
            ' Sampling starts 0.01 below ZT and passes 19.0 and the pile width to the modulus
            ' routine.
            EsP_SP(icap) = MOD_Piles.Find_SubgradeModulusAlongVerticalLine(MyN, DS, MySoils, MyB, ST, GWT, X_SP(icap), ZT - 0.01, ZB(icap), MyW, tempUserCode, 19.0#, DX_SP(icap), MyU, UseCustomLineMode, Wres, P3)
        Next

        Call MOD_Piles.DM7_LateralPileAnalysis(DR_Side, X_SP, Dx_Lat2, S, EsP_SP, FXgroup, H_Embed, DX_SP, DY_SP, Ipile, Epile, MyU, FY, E_Horiz, DXlat)
        DX = DXlat
        ' A local copy maps side 0 to -1 without changing DR_Side.
        DRs = DR_Side
        Select Case DR_Side
            Case 0
                DRs = -1
        End Select
        For icap = 0 To nps
            ' The lateral force sign is flipped by side; the moment is stored unchanged.
            SP(iSP(icap)).Flat(MyN) = -DRs * FY(icap)
            SP(iSP(icap)).M(MyN) = E_Horiz(icap)
        Next


        Dim Ustress(nps) As Double, Ustress_max As Double, iP_Umax As Double
        ' Ustress_max starts at 0, so iP_Umax stays at pile 0 when no ratio is positive.
        For icap = 0 To nps
            Ustress(icap) = MOD_Piles.PileStressCheck_STR(MyN, SP(iSP(icap)), E_Horiz(icap), Paxial(icap), DS, MyU, True, iSP(icap), P3)
            If Ustress(icap) > Ustress_max Then Ustress_max = Ustress(icap) : iP_Umax = icap
        Next

        Dim LimitAxial As Double, MaxKmulti_qAllow As Double
        ' LimitAxial is the allowable moment of the governing pile under its axial load.
        LimitAxial = MOD_Piles.PileStressCheck_FindMallow(MyN, SP(iSP(iP_Umax)), P3.Struts, E_Horiz(iP_Umax), Paxial(iP_Umax), DS, MyU, iSP(iP_Umax), P3)
        ReDim FX(nps)
        ' A zero moment leaves the multiplier at 0, so every FX and the returned sum are 0.
        If E_Horiz(iP_Umax) <> 0.0# Then
            MaxKmulti_qAllow = Abs(LimitAxial / E_Horiz(iP_Umax))
        End If

        For icap = 0 To nps
            ' Scales and converts to per unit length: LimitAxial 120 and moment 40 give a
            ' multiplier of 3, so FY = 10 with S = 2 gives 15.
            FX(icap) = MaxKmulti_qAllow * FY(icap) / S(icap)
            Calculate_PierType_LateralPileLoads = Calculate_PierType_LateralPileLoads + FX(icap)
        Next
    End Function


    ''' <summary>
    ''' For Pile supports only, returns section widths, second moment and modulus from the strut's
    ''' section, converted by CFT. CFT is 12 unless MyU is 2 or more, when it is ConvLD. Other
    ''' support types leave the outputs unchanged.
    ''' </summary>
    Sub GetPileSizeFromSupport(ByRef SP As MOD_Supports.Support, ByRef Ipile As Double, ByRef DX As Double, ByRef DY As Double, ByRef Epile As Double, ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim CFT As Double = 12.0#
        If MyU >= 2 Then CFT = P3.GeneralInfo.ConvLD
        Dim ZI As Integer = SP.Index
        ' Second moments scale by CFT to the fourth, 20736 when CFT is 12.
        Dim CFT_torsion As Double = CFT ^ 4.0#
        If SP.Type = MOD_Supports.Support.SupportTypes.Pile Then
            'fixed x and y in Section factors.
            If P3.Struts(ZI).BM.Type = OptionsBMcrossSection.TypeSection.RectTubular Then
                If P3.Struts(ZI).BM.IsFlat Then
                    DX = P3.Struts(ZI).BM.bf / CFT
                    DY = P3.Struts(ZI).BM.D / CFT
                    Ipile = P3.Struts(ZI).BM.Iyy / CFT_torsion
                Else
                    DX = P3.Struts(ZI).BM.D / CFT
                    DY = P3.Struts(ZI).BM.bf / CFT
                    Ipile = P3.Struts(ZI).BM.Ixx / CFT_torsion
                End If
            Else
                DX = P3.Struts(ZI).BM.D / CFT : DY = DX
                Ipile = P3.Struts(ZI).BM.Ixx / CFT_torsion
            End If

            ' English units multiply E by CFT², 144; SI uses ConvE·ConvEA/CFT². A MyU below 1
            ' leaves Epile unset.
            If MyU = 1 Then 'English
                Epile = P3.Struts(ZI).BM.E * CFT ^ 2.0#
            ElseIf MyU >= 2 Then 'SI
                Epile = P3.Struts(ZI).BM.E * P3.GeneralInfo.ConvE * P3.GeneralInfo.ConvEA / CFT ^ 2.0#
            End If

        End If
    End Sub


End Module
