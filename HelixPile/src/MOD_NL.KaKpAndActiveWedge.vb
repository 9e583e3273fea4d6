' Back-calculates earth-pressure coefficients on one side of a wall and searches active wedges at
' a point, all working on the stress arrays held in a WallResults. ResetKa and ResetKp rewrite the
' active (Sa) or passive (Sp) stresses of elements iTop to iBot from one coefficient, the vertical
' stress and cohesion. ReadjustKpToMatchFX repeatedly calls ResetKp, re-measures the side force
' and rescales the coefficient until that force falls within a tolerance band around a target FX.
' ActiveWedgeForce_AtXZ is separate: it tries a band of wedge exit points behind a point and
' returns the largest force that Rx_Active_NEW reports for any of them.
Imports System.Security.Principal
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.XtraPrinting.BarCode
Imports DeepEx
Imports DeepEx.HorizontalGeometry
Imports FootStressNet
Imports GeometryLibNet
Imports HelixPile.ModMain
Imports HelixPile.MOD_GeneralCalcs
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.FileIO
Imports SectionTriangulatorLib
Imports System.Math

Partial Module MOD_NL

    Public Sub ResetKa(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTop As Integer, ByRef iBot As Integer, ByRef KaNEW As Double,
                   ByRef SIDE As Integer, LimitNegative As Boolean, ByRef AlphaC As Double)
        ' adjust all KA values to match given FX
        Dim i As Integer

        If SIDE = -1 Then
            'adjust internal properties used for calculation of Ka values based on user input info
            i = iTop
            ' Active stress is Ka*Sv - 2*c*Sqrt(Ka)*AlphaC. With Ka=0.33, Sv=100, c=10 and
            ' AlphaC=1, this is 33 - 11.5 = 21.5. A negative Ka makes Sqrt return NaN.
            MyW.SpLJ(i).Sa(MyN) = KaNEW * MyW.SvL(i, MyN) - 2 * MyW.SpLJ(i).C(MyN) * Sqrt(KaNEW) * AlphaC

            For i = iTop + 1 To iBot - 1
                MyW.SpLI(i).Sa(MyN) = KaNEW * MyW.SvL(i, MyN) - 2 * MyW.SpLI(i).C(MyN) * Sqrt(KaNEW) * AlphaC
                MyW.SpLJ(i).Sa(MyN) = KaNEW * MyW.SvL(i, MyN) - 2 * MyW.SpLJ(i).C(MyN) * Sqrt(KaNEW) * AlphaC
            Next

            i = iBot
            MyW.SpLI(i).Sa(MyN) = KaNEW * MyW.SvL(i, MyN) - 2 * MyW.SpLI(i).C(MyN) * Sqrt(KaNEW) * AlphaC
        End If

        If SIDE = 1 Then
            i = iTop
            MyW.SpRJ(i).Sa(MyN) = KaNEW * MyW.SvR(i, MyN) - 2 * MyW.SpRJ(i).C(MyN) * Sqrt(KaNEW) * AlphaC
            For i = iTop + 1 To iBot - 1
                MyW.SpRI(i).Sa(MyN) = KaNEW * MyW.SvR(i, MyN) - 2 * MyW.SpRI(i).C(MyN) * Sqrt(KaNEW) * AlphaC
                MyW.SpRJ(i).Sa(MyN) = KaNEW * MyW.SvR(i, MyN) - 2 * MyW.SpRJ(i).C(MyN) * Sqrt(KaNEW) * AlphaC
            Next

            i = iBot
            MyW.SpRI(i).Sa(MyN) = KaNEW * MyW.SvR(i, MyN) - 2 * MyW.SpRI(i).C(MyN) * Sqrt(KaNEW) * AlphaC
        End If

        ' With cohesion the formula can go below zero near the surface. This second pass clamps
        ' every written stress to zero, which removes tension from the resulting force.
        If LimitNegative Then
            If SIDE = -1 Then
                i = iTop
                MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), 0.0)
                For i = iTop + 1 To iBot - 1
                    MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), 0.0)
                    MyW.SpLJ(i).Sa(MyN) = Max(MyW.SpLJ(i).Sa(MyN), 0.0)
                Next
                i = iBot
                MyW.SpLI(i).Sa(MyN) = Max(MyW.SpLI(i).Sa(MyN), 0.0)
            End If

            If SIDE = 1 Then
                i = iTop
                MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), 0.0)
                For i = iTop + 1 To iBot - 1
                    MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), 0.0)
                    MyW.SpRJ(i).Sa(MyN) = Max(MyW.SpRJ(i).Sa(MyN), 0.0)
                Next
                i = iBot
                MyW.SpRI(i).Sa(MyN) = Max(MyW.SpRI(i).Sa(MyN), 0.0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Secant-like search for a passive coefficient, not an active one despite the local names. It
    ''' starts from the Rankine value for the friction of element iBOT and loops until
    ''' SoilForceOnWallSide is within FX ± |FX|*TOLERANCE. Only then are KpNEW and CaNew returned.
    ''' After 100 failed passes it exits with KpNEW unchanged, although MyW still holds the stresses
    ''' from the last trial.
    ''' </summary>
    Public Sub ReadjustKpToMatchFX(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef iTOP As Integer, ByRef iBOT As Integer, ByRef FX As Double, ByRef KpNEW As Double, ByRef TOLERANCE As Double,
                                   ByRef CaNew As Double, ByRef MyX As Double, ByRef MyXwedge As Double, ByRef MyZwedge As Double, ByRef ZSurfaceAtMyX As Double)

        Dim Fint As Double, DF As Double, MaxIt As Integer = 100

        Dim FRpeak As Double = 0.01

        Dim i As Integer

        Dim TAN2 As Double, TKa As Double, it As Integer, CMulFact As Double = 1.0

        ' Max keeps the start index at zero or above when iBOT is negative.
        i = Max(iBOT, 0)
        it = 0

        If MySide = -1 Then
            TKa = Rankine_Kp(MyW.SpLI(i).Fr(MyN), True)
            CaNew = MyW.SpLI(i).c(MyN)
        Else
            TKa = Rankine_Kp(MyW.SpRI(i).Fr(MyN), True)
            CaNew = MyW.SpRI(i).c(MyN)
        End If

        TAN2 = TKa
        Dim NEW_Ct As Double = CaNew
        ' When the starting coefficient is exactly 1, KpNEW is preset so it has a value even if
        ' the loop never converges.
        If TAN2 = 1.0 Then KpNEW = TKa
1200:
        it = it + 1
        ' Resist_Kp runs before each force evaluation. The force is therefore measured after that
        ' call, on top of the Sp values written by the previous ResetKp.
        Resist_Kp(MyN, MyW, MySide, iTOP, iBOT)
        Fint = SoilForceOnWallSide(MyW, MyN, iTOP, iBOT, False, MySide, False, 0.0)
        DF = FX - Fint

        ' The band is relative to |FX|, so FX = 0 demands an exact match. Example: FX=100 and
        ' TOLERANCE=0.01 accept Fint from 99 to 101. CMulFact stays 1, so CaNew returns the
        ' cohesion read at iBOT.
        If Fint >= FX - Abs(FX) * TOLERANCE And Fint <= FX + Abs(FX) * TOLERANCE Then
            KpNEW = TKa
            CaNew = CMulFact * NEW_Ct
            Exit Sub
        End If

        If it > MaxIt Then GoTo 1900

        ' This first branch holds only when FX is negative while Fint is positive. A proportional
        ' step would then flip the coefficient's sign, so it is nudged down by FRpeak (0.01)
        ' instead. When Fint is zero or less, a division is impossible and the coefficient moves
        ' 0.01 toward FX.
        If (Fint > 0 And DF < 0) And Abs(DF) > Fint Then
            TKa = TKa - FRpeak
        ElseIf Fint <= 0 Then
            If FX > Fint Then
                TKa = TKa + FRpeak
            Else
                TKa = TKa - FRpeak
            End If
        Else
            ' Proportional rescale, since 1+DF/Fint equals FX/Fint. For example, TKa=3, Fint=80
            ' and FX=100 give 3*1.25 = 3.75.
            If Fint > 0 Then TKa = TKa * (1 + DF / Fint)
        End If

        ' The clamp keeps Sqrt(TKa) in ResetKp defined.
        TKa = Max(TKa, 0)

        ' CMulFact is passed as AlphaC, so the cohesion term keeps its full weight on every pass.
        ResetKp(MyN, MyW, iTOP, iBOT, TKa, MySide, CMulFact)

        GoTo 1200

1900:
        'Cannot solve static equilibrium

    End Sub

    ''' <summary>
    ''' Mirrors ResetKa with the same element and end coverage, but adds the cohesion term (Kp*Sv +
    ''' 2*c*Sqrt(Kp)*AlphaC). It also has no clamp. SIDE values other than ±1 change nothing.
    ''' </summary>
    Public Sub ResetKp(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTop As Integer, ByRef iBot As Integer, ByRef KpNEW As Double, ByRef SIDE As Integer, ByRef AlphaC As Double)
        ' adjust all KP values to match given FX
        Dim i As Integer

        If SIDE = -1 Then
            i = iTop
            MyW.SpLJ(i).Sp(MyN) = KpNEW * MyW.SvL(i, MyN) + 2 * MyW.SpLJ(i).C(MyN) * Sqrt(KpNEW) * AlphaC

            For i = iTop + 1 To iBot - 1
                MyW.SpLI(i).Sp(MyN) = KpNEW * MyW.SvL(i, MyN) + 2 * MyW.SpLI(i).C(MyN) * Sqrt(KpNEW) * AlphaC
                MyW.SpLJ(i).Sp(MyN) = KpNEW * MyW.SvL(i, MyN) + 2 * MyW.SpLJ(i).C(MyN) * Sqrt(KpNEW) * AlphaC
            Next

            i = iBot
            MyW.SpLI(i).Sp(MyN) = KpNEW * MyW.SvL(i, MyN) + 2 * MyW.SpLI(i).C(MyN) * Sqrt(KpNEW) * AlphaC
        End If
        If SIDE = 1 Then
            i = iTop
            MyW.SpRJ(i).Sp(MyN) = KpNEW * MyW.SvR(i, MyN) + 2 * MyW.SpRJ(i).C(MyN) * Sqrt(KpNEW) * AlphaC

            For i = iTop + 1 To iBot - 1
                MyW.SpRI(i).Sp(MyN) = KpNEW * MyW.SvR(i, MyN) + 2 * MyW.SpRI(i).C(MyN) * Sqrt(KpNEW) * AlphaC
                MyW.SpRJ(i).Sp(MyN) = KpNEW * MyW.SvR(i, MyN) + 2 * MyW.SpRJ(i).C(MyN) * Sqrt(KpNEW) * AlphaC
            Next

            i = iBot
            MyW.SpRI(i).Sp(MyN) = KpNEW * MyW.SvR(i, MyN) + 2 * MyW.SpRI(i).C(MyN) * Sqrt(KpNEW) * AlphaC
        End If
    End Sub

    ''' <summary>
    ''' Returns the peak wedge force and fills Xwedge, Zwedge, Fact, FactCV and FactPK with one
    ''' entry per trial exit point. Xcrit and Zcrit receive the trial with the largest positive
    ''' force. FactCVmax and FactPKmax are only raised, never reset here, so the caller's starting
    ''' values carry in. If DR_Side is not ±1, the result is 0 and the arrays are untouched.
    ''' </summary>
    Public Function ActiveWedgeForce_AtXZ(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DR_Side As Integer, ByRef GWT As GroundWaterStageData, ByRef MyX As Double, ByRef MyZ As Double,
                        ByRef MyST As Stage, ByRef MySTF As Stage, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode,
                        ByRef Xwedge() As Double, ByRef Zwedge() As Double, ByRef Fact() As Double, ByRef Xcrit As Double, ByRef Zcrit As Double, ByRef DoNotAllowNegative As Boolean, ByRef UseClayPB As Boolean, ByRef FactCV() As Double, ByRef FactPK() As Double, ByRef FactCVmax As Double, ByRef FactPKmax As Double, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep) As Double

        'Purpose of this SUBROUTINE IS TO CALCULATE THE WEDGE CALCULATIONS AT A GIVEN POINT DEFINED BY INPUT PARAMETER

        Dim MaxFXfound As Double

        ' Any runtime error jumps to L8. The function then returns whatever had been assigned to
        ' it, which is 0 if the error came before the assignment.
        On Error GoTo L8

        Dim TestX As Double, FCV As Double, FPK As Double, Chk_L As Integer,
            FC As Double, Lc As Integer, SvP As Integer

        Dim DesignUnits As Integer = DS.ProjectInfo.UnitSystem

        Dim XL As Double, XR As Double

        Dim WEDGE_ACTmin As Double = 0.75, WEDGE_ACTmax As Double = 1.25

        WEDGE_ACTmin = MyST.WedgeSettings.Wedge_ACTmin
        WEDGE_ACTmax = MyST.WedgeSettings.Wedge_ACTmax

        ' A zero minimum falls back to 0.75, and the maximum is raised to at least the minimum.
        ' This guarantees WEDGE_dx2 >= WEDGE_dx1, which the descending and ascending loops below
        ' rely on.
        If WEDGE_ACTmin = 0 Then WEDGE_ACTmin = 0.75 'act: wedges overall width is 1.50 times the vertical depth below ground to the point at which the backfill meets intersects the wall.
        WEDGE_ACTmax = Max(WEDGE_ACTmax, WEDGE_ACTmin)

        MyST.GetLeftRightWaterElev(XL, XR, MyX)

        Dim YsurfaceOrg As Double = Y_SurfaceGeneral(MyN, MyX, DS, P3)
        Dim ZBelowGround As Double = YsurfaceOrg - MyZ  'this is a positive number for all points below finished grade of wall [surface blocks]

        'define the soil

        Dim BOR As New MOD_BoringClass.Boring(False, False)

        Dim sl As New SurfaceLine
        ' The soil at (MyX, MyZ) is taken from a boring generated at MyX. That same boring is
        ' passed to every Rx_Active_NEW trial.
        sl.GenerateEquivalentBoringAtX(MyN, MyX, DS, BOR, MySoils, P3)

        Dim TempSoil As Soil = SoilAt_XYZ_DS(MyN, MyX, MyZ, DS, BOR, MySoils, tempUserCode, True, False, False, False, P3.Slabs, P3, 0.0)

        If DR_Side = 1 Then 'same for all instance of wedge - width
            Dim WED_dUSE As Double = 0

            Dim TestZ As Double

            ' The search step is 2% of the depth, capped at 0.25. For example, a depth of 10 gives
            ' 0.2.
            Dim WED_dz As Double = Min(0.25, 0.02 * ZBelowGround), WEDGE_dx1 As Double, WEDGE_dx2 As Double

            '***********************************************************************************
            WEDGE_dx1 = (YsurfaceOrg - MyZ) * WEDGE_ACTmin * Tan(PI / 4 - TempSoil.FR / 2)
            ' The offsets scale depth by Tan(PI/4 - FR/2), with FR in radians. For depth 10 and FR
            ' of 30 degrees, Tan gives 0.577, so dx1 = 10*0.75*0.577 = 4.33 and dx2 =
            ' 10*1.25*0.577 = 7.22.
            WEDGE_dx2 = (YsurfaceOrg - MyZ) * WEDGE_ACTmax * Tan(PI / 4 - TempSoil.FR / 2)

            ' For clay with UseClayPB set, FRpeak sets the band width instead of FR.
            If TempSoil.SoilType = SoilTypes.Clay And UseClayPB Then  '************ DBFC ***********
                WEDGE_dx1 = (YsurfaceOrg - MyZ) * WEDGE_ACTmin * Tan(PI / 4 - TempSoil.FRpeak / 2)
                WEDGE_dx2 = (YsurfaceOrg - MyZ) * WEDGE_ACTmax * Tan(PI / 4 - TempSoil.FRpeak / 2)
            End If

            If DoNotAllowNegative Then
                WED_dUSE = 0
            Else    'allow negative backside verg press
                WED_dUSE = -TempSoil.gt * (YsurfaceOrg - MyZ) ^ 2 * DS.ProjectInfo.ConvG - TempSoil.C * ZBelowGround
            End If

            ' The step is zero only when the point sits on the surface. It then falls back to a
            ' fraction of RES.L so the For loops can advance.
            If WED_dz = 0.0 Then WED_dz = 0.025 * MyW.RES.L

            If WEDGE_dx2 = WEDGE_dx1 Then
                If WEDGE_dx2 = MyX Then WEDGE_dx2 = MyX + 0.01
                If WEDGE_dx1 = MyX Then WEDGE_dx2 = MyX + 0.05 * ZBelowGround
            End If

            Lc = -1
            ' This first pass only counts trials so the arrays can be sized. It walks from the far
            ' edge MyX+dx2 toward the wall. Using 7.22 down to 4.33 by 0.2 gives 15 points, so Lc
            ' ends at 14.
            For TestX = MyX + WEDGE_dx2 To MyX + WEDGE_dx1 Step -WED_dz
                Lc = Lc + 1
            Next

            ReDim Xwedge(Lc), Zwedge(Lc), Fact(Lc), FactCV(Lc), FactPK(Lc)

            Lc = -1

            For TestX = MyX + WEDGE_dx2 To MyX + WEDGE_dx1 Step -WED_dz

                ' Each trial evaluates a wedge from the wall point to the surface at TestX. Zwedge
                ' stores that surface elevation, not MyZ.
                FC = Rx_Active_NEW(MyN, MyW, GWT, DR_Side, MyZ, MyX, TestX, MyST, MySTF, BOR, 0.0, 1.0, 0.0, 0, DesignUnits, MySoils, tempUserCode, DS, True, DoNotAllowNegative, UseClayPB, FCV, FPK, Chk_L, SvP, MyWi, P3)
                Lc = Lc + 1
                Xwedge(Lc) = TestX
                Zwedge(Lc) = Y_Surface(MyN, TestX, MyST, MyWi, P3, False)
                Fact(Lc) = FC
                FactCV(Lc) = FCV
                FactPK(Lc) = FPK

                ' The comparison is strict and MaxFXfound starts at 0. So only positive forces set
                ' Xcrit and Zcrit, and on ties the farther trial wins.
                If FC > MaxFXfound Then
                    MaxFXfound = FC
                    Xcrit = TestX
                    Zcrit = Zwedge(Lc)
                End If

                FactCVmax = Max(FactCVmax, FCV)
                FactPKmax = Max(FactPKmax, FPK)
            Next TestX

            ActiveWedgeForce_AtXZ = MaxFXfound

            ' With no positive force, Zcrit falls back to the middle trial. Lc/2 is a Double
            ' rounded to even for the index, so Lc=3 gives index 2.
            If MaxFXfound = 0.0 Then
                TestZ = Xwedge(Lc / 2)
                Zcrit = Zwedge(Lc / 2)
            End If

            Exit Function
        End If

        If DR_Side = -1 Then
            Dim WED_dUSE As Double = 0

            Dim TestZ As Double

            If DoNotAllowNegative Then
                WED_dUSE = 0
            Else    'allow negative backside verg press
                WED_dUSE = -TempSoil.gt * (YsurfaceOrg - MyZ) ^ 2 * DS.ProjectInfo.ConvG - TempSoil.C * ZBelowGround
            End If

            Dim WED_dz As Double = Min(0.25, 0.02 * (YsurfaceOrg - MyZ))
            Dim WEDGE_dx1 As Double, WEDGE_dx2 As Double

            WEDGE_dx1 = (YsurfaceOrg - MyZ) * WEDGE_ACTmin * Tan(PI / 4 - TempSoil.FR / 2)
            WEDGE_dx2 = (YsurfaceOrg - MyZ) * WEDGE_ACTmax * Tan(PI / 4 - TempSoil.FR / 2)

            If TempSoil.SoilType = SoilTypes.Clay And UseClayPB Then  '************ DBFC ***********
                WEDGE_dx1 = (YsurfaceOrg - MyZ) * WEDGE_ACTmin * Tan(PI / 4 - TempSoil.FRpeak / 2)
                WEDGE_dx2 = (YsurfaceOrg - MyZ) * WEDGE_ACTmax * Tan(PI / 4 - TempSoil.FRpeak / 2)
            End If

            If WED_dz = 0.0 Then WED_dz = 0.025 * MyW.RES.L

            ' The left side mirrors the right, using RES.L instead of depth in the degenerate
            ' nudge. It also enters this branch only when both offsets equal MyX.
            If WEDGE_dx2 = WEDGE_dx1 And WEDGE_dx2 = MyX Then
                If WEDGE_dx2 = MyX Then WEDGE_dx2 = MyX - 0.01
                If WEDGE_dx1 = MyX Then WEDGE_dx2 = MyX - 0.05 * MyW.RES.L
            End If

            TestZ = (WEDGE_dx2 + WEDGE_dx1) / 2
            Lc = -1
            ' This also scans from the far edge MyX-dx2 toward the wall, but with a positive step.
            For TestX = MyX - WEDGE_dx2 To MyX - WEDGE_dx1 Step WED_dz
                Lc = Lc + 1
            Next

            ReDim Xwedge(Lc), Zwedge(Lc), Fact(Lc), FactCV(Lc), FactPK(Lc)

            Lc = -1
            For TestX = MyX - WEDGE_dx2 To MyX - WEDGE_dx1 Step WED_dz
                FC = Rx_Active_NEW(MyN, MyW, GWT, DR_Side, MyZ, MyX, TestX, MyST, MySTF, BOR, 0.0, 1.0, 0.0, 0, DesignUnits, MySoils, tempUserCode, DS, True, DoNotAllowNegative, UseClayPB, FCV, FPK, Chk_L, SvP, MyWi, P3)
                Lc = Lc + 1
                Xwedge(Lc) = TestX
                Zwedge(Lc) = Y_Surface(MyN, TestX, MyST, MyWi, P3, False)
                Fact(Lc) = FC
                FactCV(Lc) = FCV
                FactPK(Lc) = FPK

                If FC > MaxFXfound Then
                    MaxFXfound = FC
                    Xcrit = TestX
                    Zcrit = Zwedge(Lc)
                End If

                FactCVmax = Max(FactCVmax, FCV)
                FactPKmax = Max(FactPKmax, FPK)
            Next TestX

            ActiveWedgeForce_AtXZ = MaxFXfound

            If MaxFXfound = 0.0 Then
                TestZ = Xwedge(Lc / 2)
                Zcrit = Zwedge(Lc / 2)
            End If
        End If

' Reached both by normal fall-through on the left side and by any error trapped above.
L8:
    End Function

End Module
