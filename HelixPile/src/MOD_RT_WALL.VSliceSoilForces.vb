' Computes the horizontal earth thrust on a vertical line at x = xs running from elevation yt down
' to ys, for a retaining wall. Fhorizontal_VSliceSoil splits the line into VER_Ndiv slices and
' gets a pressure coefficient at each node (at rest, Coulomb or Rankine, chosen by TYPP). It then
' integrates trapezoidal soil, water and surcharge pressures, and returns the resultant while
' writing its elevation into Ycenter and the wall friction into FZfriction. In custom line mode,
' or when the surface angle cannot be found, it switches to an equivalent-wedge thrust and adds
' surcharges on top. Fhorizontal_VsliceSoilWedgeAnalysis sweeps trial slip-plane angles and picks
' the governing horizontal force among them.
Imports System.Math
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_SlopeStabl
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StageClass
Imports HelixPile.MODsoils
Imports HelixPile.MODwater

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Writes one node per depth into RB and reports Ycenter, FZfriction, FwaterX and ZwaterX
    ''' through ByRef arguments. Control runs either through the standard slice path or, by GoTo,
    ''' through the custom wedge path; both finish at Jump1.
    ''' </summary>
    Public Function Fhorizontal_VSliceSoil(ByRef TYPP As Integer, ByRef ST As MOD_StageClass.Stage, ByVal MyN As Integer, ByRef xs As Double _
                                           , ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer _
                                           , ByRef GWT As MODwater.GroundWaterStageData, ByVal MyB As MOD_BoringClass.Boring _
                                           , ByRef MyW As MOD_WallResults.WallInstance, ByRef MyU As Integer _
                                           , ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode _
                                           , ByRef DS As MOD_DesignSection.DesignSection, ByRef R As RT_Wall, ByVal AddWaterB As Boolean _
                                           , ByRef Ycenter As Double, ByVal DR_Side As Integer, ByRef FZfriction As Double, ByRef THETArad As Double _
                                           , ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double _
                                           , ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef RB As MOD_RT_Line.RT_Line, ByRef Wres As MOD_WallResults.WallResults _
                                           , ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double


        'TYPP = 0 AT REST
        '       1 = COULOMB
        '       2 = RANKINE

        If UseCustomLineMode Then
            ' In custom line mode an equivalent boring at xs is built first, and the standard
            ' slice block below is then skipped entirely.
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)
        End If

        ' Wall friction force, accumulated per slice as pressure times tan(delta); it starts at
        ' zero and is returned through FZfriction.
        Dim mfar As Double

        ' Node arrays with VER_Ndiv + 1 entries: index 0 is the top (yt) and index VER_Ndiv is the
        ' bottom (ys).
        Dim DL(VER_Ndiv) As Double 'depth
        ' Holds the friction angle itself in radians, converted from Soili.FR degrees, not its
        ' tangent.
        Dim tan_fd_activeI(VER_Ndiv) As Double        'ACTIVE friction angle [rad]
        Dim C(VER_Ndiv) As Double
        Dim F1Vert_DL(VER_Ndiv) As Double
        Dim Ka1(VER_Ndiv) As Double
        Dim DelRS(VER_Ndiv) As Double        'Wall friction angle [rad]
        Dim F1vertW(VER_Ndiv) As Double      'Water pressure
        Dim DelR(VER_Ndiv) As Double
        Dim i As Integer
        Dim j As Integer

        Dim Xa As Double
        Dim VFsurcharge As Double
        Dim VFsurchargeS As Double
        Dim SurchargeFlagB As Boolean

        Dim DeltaDepth As Double
        Dim UavrMax As Double
        Dim Rltrl As Double
        Dim Fxfz As Double
        Dim Ltrl As Double
        Dim YfzL As Double
        Dim Z As Double
        Dim F1 As Double
        Dim F2 As Double

        Dim Soili As MODsoils.Soil

        Dim ANGLUS As Double
        Dim LXARA As Integer

        Dim Delta_i As Double = 0
        ' Divisor for cohesion: 1000 when MyU = 1, 1 / ConvC when MyU >= 2, and it stays 1000 for
        ' any other MyU. Example: with MyU = 1, Soili.C = 20000 gives C = 20.
        Dim UavrKpaLimit As Double = 1000 '[kN/m2]
        Dim datumEL As Double

        Select Case MyU
            Case 1
                UavrKpaLimit = 1000
            Case Is >= 2
                UavrKpaLimit = 1 / DS.ProjectInfo.ConvC
        End Select

        ' Slice thickness. Example: yt = 0, ys = -10 and VER_Ndiv = 20 give 0.5, so DL runs 0,
        ' -0.5, … -10. VER_Ndiv must be positive.
        DeltaDepth = (yt - ys) / VER_Ndiv

        ' Water elevation from the first stage's data; it is passed to SVE for every node.
        UavrMax = Water_EL(MyN, GWT, xs, MyW.X, DS.Staging(0).S(MyN))


        RB.np = VER_Ndiv
        Redim_RT_Line(RB, 0, False)
        ReDim RB.xDir(VER_Ndiv)
        ReDim RB.yDir(VER_Ndiv)
        ReDim RB.xp(VER_Ndiv)
        ReDim RB.yp(VER_Ndiv)
        ReDim RB.an(VER_Ndiv)


        'We will create the original point grid as supplied

        DL(0) = yt

        For i = 0 To VER_Ndiv
            DL(i) = yt - DeltaDepth * i
            ' xDir points away from the driving side, opposite in sign to DR_Side.
            RB.xDir(i) = DR_Side * -1
            RB.xp(i) = xs
            RB.yp(i) = DL(i)
        Next


        ' -1 makes cohesion reduce the pressure and keeps surcharge with its computed sign. The
        ' Rankine branch sets +1, and it remains +1 for all later nodes.
        Dim ForceToAddition As Integer = -1
        Dim Kop As Double = 1

        'Default
        Kop = tempUserCode.S(0).F_DriveEarth
        ' Kop later scales only the soil/water resultant, never the surcharge part.
        If tempUserCode.S(0).UseCustomFS_DriveActive Then Kop = tempUserCode.S(0).FS_DriveActive


        If UseCustomLineMode = False Then

            ' If no surface angle is found on the driving side, the custom wedge path is used
            ' instead.
            If DR_Side <= 0 Then
                If SingleStageSurfaceAlpha(ANGLUS, ST, True, xs) = False Then GoTo HereHorizSliceCustom
            Else
                If SingleStageSurfaceAlpha(ANGLUS, ST, False, xs) = False Then GoTo HereHorizSliceCustom
            End If

            For i = 0 To VER_Ndiv
                Soili = SoilAt_XYZ(MyN, xs, DL(i), ST, MyB, MyW, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)

                tan_fd_activeI(i) = Soili.FR * PI / 180

                C(i) = Soili.C / UavrKpaLimit
                DelR(i) = Soili.v
                F1vertW(i) = Water_UatXYZ(MyN, GWT, MyW, ST, ST, xs, DL(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)

                'UNFAVOURABLE as default
                F1Vert_DL(i) = SVE(P3.Slabs _
                                , MyN, xs, DL(i), UavrMax, F1vertW(i), ST, MyB, MyW, True _
                                , MyU, MySoils, DS, R, False, tempUserCode, False, P3)

                Delta_i = 0
                ' Wall friction applies only when the stage enables it. Otherwise delta is zero,
                ' which gives zero friction in mfar and delta 0 in Coulomb.
                If ST.UseWallFRA Then Delta_i = Return_ActiveWallFrictionDeltaRAD(MyW, tan_fd_activeI(i))
                DelRS(i) = Delta_i

                'Determine surface angle at this point
                ANGLUS = 0

                If DR_Side <= 0 Then
                    ' Slope is sampled over a horizontal run equal to one third of the depth below
                    ' yt, toward the retained side. Example: yt = 0 and DL = -6 with DR_Side <= 0
                    ' sample from xs to xs - 2.
                    ANGLUS = SurfaceAngle_X1X2(MyN, xs, xs - (yt - DL(i)) / 3, ST, MyW, P3)
                    LXARA = 1
                Else
                    ANGLUS = SurfaceAngle_X1X2(MyN, xs, xs + (yt - DL(i)) / 3, ST, MyW, P3)
                    LXARA = -1
                End If

                ' Non-finite angles are treated as level ground.
                If Double.IsNegativeInfinity(ANGLUS) Or Double.IsPositiveInfinity(ANGLUS) Then ANGLUS = 0
                If Double.IsNaN(ANGLUS) Then ANGLUS = 0

                Select Case TYPP
                    Case 0 'AT REST
                        ' At rest uses the layer's Ko times (1 + sin slope) and drops cohesion.
                        ' When lC <= 0, Ka1 stays zero, so that node carries no soil pressure.
                        Dim lC As Integer = LayerAt_XYZ(MyN, xs, DL(i), ST, MyB, MyW, DS, False, P3.Soils, P3)
                        If lC > 0 Then
                            Ka1(i) = MyB.MyLayers(lC).Ko * (1.0 + Sin(ANGLUS))
                        End If
                        C(i) = 0
                    Case 1 'COULOMB
                        ' The wall back is taken as vertical (PI/2).
                        Ka1(i) = Coulomb_Ka(tan_fd_activeI(i), PI / 2.0, ANGLUS, Delta_i, True, True)
                    Case 2 'RANKINE
                        ' (1 + sin φ) / (1 - sin φ), paired with ForceToAddition = +1, so cohesion
                        ' adds to the pressure.
                        Ka1(i) = (1.0 + Math.Sin(tan_fd_activeI(i))) / (1.0 - Math.Sin(tan_fd_activeI(i)))
                        ForceToAddition = 1
                End Select

            Next i


            'NOTE: Soil surcharge we will calculate directly using fixed point

            i = 0
            ' The top-node surcharge is computed once here; inside the loop each bottom value is
            ' carried forward as the next top. With ForceToAddition = -1 the value keeps its sign,
            ' and with +1 it is negated; it is clipped at 0 in both cases.
            VFsurchargeS = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, DL(i), DelR(i), ST, MyW, DS, LXARA, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, SurchargeFlagB, P3, 0)
            VFsurchargeS = Math.Max(-1 * VFsurchargeS * ForceToAddition, 0)

            For i = 0 To VER_Ndiv - 1
                j = i + 1

                ' Both ends use C(i) and Ka1(i) for the cohesion term, and the pressure is clipped
                ' at zero. Example: Ka = 0.33, σv = 30 and C = 5 give 9.9 - 2·5·0.574 ≈ 4.16.
                F1 = Math.Max(Ka1(i) * F1Vert_DL(i) + ForceToAddition * 2 * C(i) * Math.Sqrt(Ka1(i)), 0)
                F2 = Math.Max(Ka1(j) * F1Vert_DL(j) + ForceToAddition * 2 * C(i) * Math.Sqrt(Ka1(i)), 0)

                If AddWaterB Then
                    F1 = F1 + F1vertW(i)
                    F2 = F2 + F1vertW(j)
                End If

                ' Trapezoid area. Example: F1 = 4, F2 = 6 and DeltaDepth = 0.5 give 2.5.
                Rltrl = DeltaDepth * (F1 + F2) / 2
                VFsurcharge = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, DL(j), DelR(j), ST, MyW, DS, LXARA, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, SurchargeFlagB, P3, 0)
                VFsurcharge = Math.Max(-1 * VFsurcharge * ForceToAddition, 0)

                ' The surcharge at the slice bottom (node j) is stored at index i.
                RB.qx(i, 0) = VFsurcharge
                ' Friction uses only the soil/water pressures, without Kop and without surcharge.
                mfar = mfar + (F1 * Math.Tan(DelRS(i)) + F2 * Math.Tan(DelRS(j))) * DeltaDepth / 2

                Fxfz = DeltaDepth * (VFsurchargeS + VFsurcharge) / 2
                ' The slice force is the Kop-scaled soil/water force plus the trapezoidal
                ' surcharge force.
                Ltrl = Rltrl * Kop + Fxfz

                ' Surcharge is added to the end pressures so the centroid reflects the combined
                ' trapezoid.
                F1 = F1 + VFsurchargeS
                F2 = F2 + VFsurcharge

                'NOTE Z here is the centroid of the slice pressure trapezoid
                Z = 0
                ' Only slices with a non-zero soil/water force add to the moment sum, although Xa
                ' still takes their surcharge. The arm is the elevation DL(i) - Z.
                If Rltrl <> 0 Then
                    Z = Mod_Math.TrapezoidRight_Center(DeltaDepth, F1, F2)
                    YfzL = YfzL + Ltrl * (DL(i) - Z) 'Sum of all moments
                End If

                Xa = Xa + Ltrl

                VFsurchargeS = VFsurcharge
            Next i

            'Calculate now moment point
            If Xa <> 0 Then
                ' Ycenter is the force-weighted elevation. Example: 10 at -2 and 30 at -6 give
                ' (-20 - 180) / 40 = -5. With zero force the fallback lies above yt.
                Ycenter = YfzL / Xa
            Else
                Ycenter = yt + (yt - ys) / 2
            End If
            FZfriction = mfar

            GoTo Jump1
        End If

' Reached when UseCustomLineMode is set or the surface angle lookup fails. On this path
' ForceToAddition is -1, so surcharges are kept only where positive.
HereHorizSliceCustom:

        'CUSTOM

        Dim WEishodeME As Boolean = True
        Dim LeYfzSA As String = ""
        Dim Ascr As Double = 0
        Dim AXwright() As Double
        Dim AXwrightH() As Double
        Dim AXwrightV() As Double
        Dim RHcS As Double
        Dim tempXX As Double
        Dim KHfwL As Double
        Dim Y0 As Double
        Dim DE_SWS() As Double

        Try

            ' Any exception is swallowed, which leaves RHcS at 0 and Ycenter unchanged, so the
            ' result then comes from surcharges alone.
            RHcS = GenerateEquivalentKa_wedge(MyN, DS _
                                          , Ascr, AXwright, AXwrightH, AXwrightV _
                                          , xs, ys, VER_Ndiv, MyB, MySoils, tempUserCode, DR_Side, FZfriction _
                                          , SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FwaterX, ZwaterX _
                                          , WEishodeME, LeYfzSA, vbTab, P3)

            'Geometric moment
            tempXX = RT_FxCalculateMoments(ys, AXwrightH, AXwrightV)

            ' tempXX acts as a moment about ys, so the lever is measured up from ys; it is used
            ' only when both values are positive.
            Ycenter = ys
            If tempXX > 0 And RHcS > 0 Then
                Ycenter = ys + tempXX / RHcS
            End If
        Catch ex As Exception

        End Try

        ' Xa starts from the wedge resultant, and the surcharge resultant is added below.
        Xa = RHcS
        KHfwL = 0
        Y0 = 0
        ReDim DE_SWS(VER_Ndiv)
        '------------------------------------------------------------
        '-----------FINALLY- Calculate the horiz.resultant----------

        i = 0
        VFsurchargeS = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, DL(i), DelR(i), ST, MyW, DS, LXARA, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, SurchargeFlagB, P3, 0)
        VFsurchargeS = Math.Max(-1 * VFsurchargeS * ForceToAddition, 0)
        RB.qx(i, 0) = VFsurcharge


        For i = 0 To VER_Ndiv - 1
            j = i + 1

            'Bottom of the slice calculations

            VFsurcharge = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, xs, MyW.Y, DL(j), DelR(j), ST, MyW, DS, LXARA, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, False, SurchargeFlagB, P3, 0)
            VFsurcharge = Math.Max(-1 * VFsurcharge * ForceToAddition, 0)
            ' Surcharge is stored at the slice's bottom node j.
            DE_SWS(j) = VFsurcharge
            RB.qx(j, 0) = VFsurcharge
            Fxfz = DeltaDepth * (VFsurchargeS + VFsurcharge) / 2
            Ltrl = Fxfz

            Z = 0
            If Fxfz <> 0 Then
                Z = Mod_Math.TrapezoidRight_Center(DeltaDepth, VFsurchargeS, VFsurcharge)
                ' The arm here is measured from ys to match tempXX.
                Y0 = Y0 + Ltrl * (DL(i) - Z - ys)
            End If

            KHfwL = KHfwL + Ltrl

            VFsurchargeS = VFsurcharge
        Next i

        ' The combined centroid is recomputed from both moments. Example: wedge force 50 with
        ' tempXX = 100 plus surcharge 10 with Y0 = 40 give ys + 140 / 60 ≈ ys + 2.33. When there
        ' is no surcharge, the wedge centroid stands.
        If KHfwL <> 0 Then
            Ycenter = (tempXX + Y0) / (Xa + KHfwL) + ys
            Xa = Xa + KHfwL 'Second horizontal force added
        End If

Jump1:

        ' Runs for both paths: water force between ys and R.H above ys goes to FwaterX, with
        ' ZwaterX filled by the call.
        datumEL = ys + R.H
        FwaterX = Water_between_two_points(DS, MyN, xs, ys, datumEL, ZwaterX)

        Fhorizontal_VSliceSoil = Xa

    End Function
    ''' <summary>
    ''' Builds trial slip surfaces from a point just off the line at (xs, ys), computes the
    ''' horizontal force for each, and returns the extreme value. The angle range comes from the 45
    ''' ± φ/2 angle scaled by the stage's wedge settings.
    ''' </summary>
    Public Function Fhorizontal_VsliceSoilWedgeAnalysis(ByRef TYPP As Integer _
                                                        , ByRef tanD As Double, ByVal MyN As Integer _
                                                        , ByRef xs As Double, ByRef ys As Double, ByRef VER_Ndiv As Integer _
                                                        , ByVal MyB As MOD_BoringClass.Boring, ByRef MySoils As List(Of MODsoils.Soil) _
                                                        , ByRef tempUserCode As MOD_SoilCodes.General_SoilCode _
                                                        , ByRef DS As MOD_DesignSection.DesignSection, ByVal DR_Side As Integer _
                                                        , ByRef FZfriction As Double _
                                                        , ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean _
                                                        , ByRef StandardFactor As Double, ByRef UseCustomLineMode As Boolean _
                                                        , ByRef FwaterX As Double, ByRef ZwaterX As Double _
                                                        , ByRef OptionIncludeWaterOnSidesB As Boolean _
                                                        , ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double


        'Create a temporary empty custom line and select the wedge surface which is the least FAVOURABLE.

        Dim SurfC As New ModBorings.SurfaceLine
        Dim SoilTempW As MODsoils.Soil
        Dim SsB As New MOD_SlopeStabl.SlidingSurface
        Dim MyPPit As MOD_SlopeStabl.SlopePoint
        Dim Fhor As Double
        Dim Ua_Right As Boolean = True

        Dim WEDGACT_min As Double
        Dim WEDGACT_max As Double


        Dim WDGE_tanA As Double
        Dim i As Integer
        Dim tanGamma As Double
        Dim JN As Integer 'Trial wedge angles
        Dim GammaIso_rad As Double 'NOTE In RADs Wedge slip line
        Dim FharPos As Boolean

        Dim xG() As Double
        Dim yG() As Double
        Dim xcL() As Double
        Dim FhorI() As Double

        ' The point is nudged 0.001 toward DR_Side and upward so the soil is sampled inside the
        ' retained mass rather than on a boundary.
        Dim xs1 As Double = xs + 0.001 * DR_Side
        Dim ys1 As Double = ys + 0.001

        'Get the Limit Friction Angle
        SoilTempW = SoilAt_XYZ_BASE(MyN, xs1, ys1, DS _
                                    , MyB, MySoils, tempUserCode, True _
                                    , False, False, P3, 0)
        FharPos = False
        If DR_Side <= 0 Then

            If Ua_Right Then
                GammaIso_rad = 3 * PI / 4 - SoilTempW.FR / 2
                WDGE_tanA = PI / 4 - SoilTempW.FR / 2 '45 - Fi / 2
                ' The limits scale tan of the base angle by Wedge_ACTmin/max and then take atan.
                ' Example: base 30°, factor 0.5 gives atan(0.289) ≈ 16.1°, plus 90° = 106.1°.
                WEDGACT_min = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Tan(WDGE_tanA))
                WEDGACT_max = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Tan(WDGE_tanA))

                WEDGACT_min = WEDGACT_min + PI / 2
                WEDGACT_max = WEDGACT_max + PI / 2
            Else
                GammaIso_rad = 3 * PI / 4 + SoilTempW.FR / 2
                WDGE_tanA = PI / 4 + SoilTempW.FR / 2 '45 + Fi / 2
                WEDGACT_min = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Tan(WDGE_tanA))
                WEDGACT_max = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Tan(WDGE_tanA))
                WEDGACT_min = WEDGACT_min + PI / 2
                WEDGACT_max = WEDGACT_max + PI / 2
            End If

        Else
            If Ua_Right Then
                GammaIso_rad = PI / 4 + SoilTempW.FR / 2
                WDGE_tanA = PI / 4 - SoilTempW.FR / 2 '45 - Fi / 2
                WEDGACT_min = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Tan(WDGE_tanA))
                WEDGACT_max = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Tan(WDGE_tanA))

                ' On the positive side the angles mirror about PI/2 instead of being offset from
                ' it.
                WEDGACT_min = PI / 2 - WEDGACT_min
                WEDGACT_max = PI / 2 - WEDGACT_max
            Else
                GammaIso_rad = PI / 4 - SoilTempW.FR / 2
                WDGE_tanA = PI / 4 + SoilTempW.FR / 2 '45 + Fi / 2
                FharPos = True
                WEDGACT_min = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmin * Tan(WDGE_tanA))
                WEDGACT_max = Atan(DS.Staging(0).S(MyN).WedgeSettings.Wedge_ACTmax * Tan(WDGE_tanA))

                WEDGACT_min = PI / 2 - WEDGACT_min
                WEDGACT_max = PI / 2 - WEDGACT_max
            End If
        End If

        ' The number of steps at 0.5° spacing (PI/360), with at least 5. Example: limits 20° apart
        ' give 40 steps.
        JN = CInt(Abs(WEDGACT_min - WEDGACT_max) / (PI / 360))

        JN = Max(JN, 5)
        tanGamma = (WEDGACT_max - WEDGACT_min) / JN
        ' Equal limits would give a zero step, so a 0.5° step is used instead.
        If tanGamma = 0 Then tanGamma = PI / 360

        ' The stage ground polyline, which every trial surface is cut against.
        MOD_SlopeStabl.SlidingSurface.SetGroundSurfaceArray(MyN, DS, xG, yG, True)

        ReDim xcL(JN)
        ReDim FhorI(JN)


        For i = 0 To JN

            'Trial wedge angle
            xcL(i) = WEDGACT_min + tanGamma * i

        Next

        ' The last angle is forced to the exact upper limit so rounding cannot shift it.
        xcL(JN) = WEDGACT_max
        ' The loop below reads its bound from xcL rather than JN, so it follows any change this
        ' call makes to the array length.
        Path_Insert_Xintersect(xcL, FhorI, GammaIso_rad)

        'Find horizontal resultant force

        For i = 0 To xcL.GetUpperBound(0)

            ' SurfC is regenerated in place for each trial angle through the offset point at ys.
            SurfC.Generate_SurfaceFromAngleAndPoint(SurfC, xcL(i), xs + 0.001 * DR_Side, ys, xG, yG)
            SsB.DR_Side = DR_Side

            Ua_Right = True

            ' FZfriction, FwaterX and ZwaterX are passed ByRef on every trial, so anything the
            ' call writes to them reflects the last angle tried, not necessarily the governing
            ' one.
            FhorI(i) = SsB.CustomSurface_HorizontalForce(FharPos, Ua_Right, tanD, MyN, DS, tempUserCode _
                                                      , MyB, MySoils, DS.SlopeSR(0), MyPPit, 1.0#, 0 _
                                                      , SoilCase1, xG, yG, UseCustomLineMode, SurfC, False _
                                                      , 0, 0 _
                                                      , False, False _
                                                      , True, FZfriction _
                                                      , FwaterX, ZwaterX _
                                                      , OptionIncludeWaterOnSidesB, False, False, 1.0#, False, 0, 1.0#, False, P3)

        Next i
        ' Ua_Right is True here, so the largest trial force is returned as the governing thrust.
        If Ua_Right Then
            Fhor = Array_FindMax(FhorI)
        Else
            Fhor = Array_FindMin(FhorI)
        End If

        Return Fhor

    End Function

End Module
