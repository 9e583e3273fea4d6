' Computes coefficients for a Norlund-style pile calculation from fitted polynomials and declares
' the pile cap data types. Each coefficient function first clamps its inputs to the range the fits
' cover. It then evaluates one polynomial per tabulated curve with PolyVal and blends the curves
' with a Splines object at a second variable (L/D, DtoF, V or friction angle). The
' delta-by-friction and adhesion functions use closed-form polynomials instead, and convert their
' input first when MyI.UnitSystem is above 1. The pile cap module only declares fields and the
' module-level PILE_CAP_SHAPES array.
Option Strict Off
Option Explicit On
Imports HelixPile.ModMain
Module MOD_Norlund_Method
    Class NorlundMethod
        ''' <summary>
        ''' Pile type codes 0 to 6 are the only values Norlund_DeltaByFriction_for_PileTypeENG
        ''' matches; any other code falls through its Select Case and returns 0.
        ''' </summary>
        Public Const Norlund_PileType_CaseA_ClosedEndPipe As Integer = 0
        Public Const Norlund_PileType_CaseB_TimberPiles As Integer = 1
        Public Const Norlund_PileType_CaseC_PrecastConcretePiles As Integer = 2
        Public Const Norlund_PileType_CaseD_ReymondSteptaperPiles As Integer = 3
        Public Const Norlund_PileType_CaseE_ReymindUniformTaperPiles As Integer = 4
        Public Const Norlund_PileType_CaseF_Hpiles As Integer = 5
        Public Const Norlund_PileType_CaseG_MonotubeTaparedOption As Integer = 6

        ''' <summary>
        ''' The number after P is the friction-angle curve (25, 30, 35 or 40) that getKdvalues
        ''' builds. V1, V2 and V3 are the polynomials in omega placed at spline nodes V = 0.1, 1 and
        ''' 10.
        ''' </summary>
        Dim P25V1 = {0.4611, -2.2983, 3.0973, -0.0566, 0.4421, 0.707}
        Dim P25V2 = {0.3674, -2.0304, 3.1985, -0.7868, 0.7837, 0.8397}
        Dim P25V3 = {0.3402, -2.0543, 3.689, -1.6365, 1.0743, 0.9799}

        Dim P30V1 = {-2.1464, 12.7327, -26.1084, 18.8957, -0.0615, 1.1935, 0.8519}
        Dim P30V2 = {-1.3019, 7.8336, -16.0679, 10.8913, 1.118, 1.7325, 1.1688}
        Dim P30V3 = {-0.8696, 5.5898, -12.3621, 9.5279, -0.3096, 2.3107, 1.4841}

        Dim P35V1 = {-21.1066, 77.2891, -107.9295, 53.2438, 6.5337, 1.2245, 1.1584}
        Dim P35V2 = {33.4546, -120.6079, 161.2608, -112.556, 49.6858, -2.6125, 1.779}
        Dim P35V3 = {-0.3707, -15.2796, 36.4542, -37.8657, 23.6294, 1.54, 2.3454}

        Dim P40V1 = {-2787.86206634279, 4818.66726510368, -2827.23244739412, 496.31732044104, 37.7769591907092, 27.4646099203753, 1.75478537209307}
        Dim P40V2 = {2818.73141397326, -3481.0685023098, 1271.13118041381, -144.872986955589, 1.31884751334184, 34.4759722780597, 2.99682392193126}
        Dim P40V3 = {-8126.87420620759, 15457.4180481086, -11014.2092704684, 3484.53585592316, -449.742159833072, 44.3648994729617, 4.29832343171595}

        ''' <summary>
        ''' Pcd1 to Pcd7 are the curves getCdValues places at DtoF = 0.2 to 1.4. Pnq feeds getNc.
        ''' Pa45, Pa30 and Pa20 are the curves getAcoefficient places at L/D = 45, 30 and 20.
        ''' </summary>
        Dim Pcd1 = {-0.00000345761572971419, 0.0000808516182072184, -0.0139906392317419, 1.01019788458947}
        Dim Pcd2 = {-0.0000066095111805753, 0.000437664306601637, -0.0225427654030943, 1.14980290886668}
        Dim Pcd3 = {-0.000000522953833693794, -0.000109722034815092, -0.00258836575614003, 1.00553618368739}
        Dim Pcd4 = {-0.00000385695709340166, 0.000219743558764291, -0.00680947773202556, 1.04805087775615}
        Dim Pcd5 = {0.0, 0.0, 0.0, 1.0}
        Dim Pcd6 = {0.00000397958034082669, -0.000221925920179824, 0.00535274610358887, 0.961538023498594}
        Dim Pcd7 = {0.00000214622695554096, -0.0000405422262021493, 0.000934875688627812, 1.00589420891974}
        Dim Pnq = {0.000144286760245537, -0.0184089896424825, 0.928011963789602, -22.8747843501699, 275.128820276032, -1285.09644886272}
        Dim Pa45 = {0.00000104605758278662, -0.000178008713476805, 0.0100294606763572, -0.200059969538896, 1.42514705400808}
        Dim Pa30 = {0.00000110831253104465, -0.000170860688460235, 0.00895701955474838, -0.167229837909439, 1.20954666431532}
        Dim Pa20 = {0.00000131777155188183, -0.000186216601379929, 0.00926550727303545, -0.173710726730181, 1.41919753360049}
        ''' <summary>
        ''' Evaluates the three Pa curves at the clamped friction angle, then uses a spline across
        ''' L/D nodes 20, 30 and 45 to pick the value at the pile's own L/D.
        ''' </summary>
        Function getAcoefficient(ByVal frictionAngle As Double, ByRef pile As Helical_Pile)
            ' L/D is total length (Lfree + Lfix) divided by the diameter of the section named by
            ' the last entry in pile.Li. Li therefore needs at least one entry.
            Dim LbyD As Single = (pile.Lfree + pile.Lfix) / (NonHelicalSections(pile.Li(pile.Li.Count - 1).NonHelicalIndex).getD * GeneralInfo.ConvDX)

            frictionAngle = Math.Max(Math.Min(frictionAngle, 45), 20)
            ' Both inputs are pinned to 20 to 45. For example, an L/D of 60 reads the 45 curve
            ' exactly and an angle of 18 is treated as 20.
            LbyD = Math.Max(Math.Min(LbyD, 45), 20)
            Dim y45 = PolyVal(Pa45, frictionAngle)
            Dim y30 = PolyVal(Pa30, frictionAngle)
            Dim y20 = PolyVal(Pa20, frictionAngle)
            Dim sp = New Splines({20, 30, 45}, {y20, y30, y45})
            Return sp.SplineValue(LbyD)
        End Function
        ''' <summary>
        ''' The angle is clamped to 15 to 45 and fed straight into the Pnq polynomial; no spline is
        ''' involved.
        ''' </summary>
        Function getNc(ByVal frictionAngle)
            frictionAngle = Math.Max(Math.Min(frictionAngle, 45), 15)
            Return PolyVal(Pnq, frictionAngle)
        End Function
        ''' <summary>
        ''' DtoF is ByRef, so the caller's variable is left clamped to 0.2 to 1.4 after the call.
        ''' </summary>
        Function getCdValues(ByVal frictionAngle As Double, ByRef DtoF As Double, ByRef MyI As ProjectInformation)
            frictionAngle = Math.Max(Math.Min(frictionAngle, 40), 25)
            Dim Y_25 = PolyVal(Pcd1, frictionAngle)
            Dim Y_30 = PolyVal(Pcd2, frictionAngle)
            Dim Y_35 = PolyVal(Pcd3, frictionAngle)
            Dim Y_40 = PolyVal(Pcd4, frictionAngle)
            Dim Y_45 = PolyVal(Pcd5, frictionAngle)
            Dim Y_50 = PolyVal(Pcd6, frictionAngle)
            Dim Y_55 = PolyVal(Pcd7, frictionAngle)
            DtoF = Math.Max(Math.Min(DtoF, 1.4), 0.2)
            ' Seven curves, each evaluated at the angle clamped to 25 to 40, become spline
            ' ordinates over DtoF. A DtoF of 1.0 lands exactly on the Pcd5 curve.
            Dim sploc = New Splines({0.2, 0.4, 0.6, 0.8, 1.0, 1.2, 1.4}, {Y_25, Y_30, Y_35, Y_40, Y_45, Y_50, Y_55})
            Return sploc.SplineValue(DtoF)
        End Function
        ''' <summary>
        ''' Builds one value per friction-angle curve by splining across V, then splines those four
        ''' values across the clamped friction angle.
        ''' </summary>
        Function getKdvalues(ByRef pile As Helical_Pile, ByVal frictionAngle As Double, ByVal NorlundPileType As Integer, ByVal V As Double, ByVal omega As Double, ByRef MyI As ProjectInformation)
            If MyI.UnitSystem > 1 Then
                ' Uses the same scale factor as Norlund_DeltaByFriction_for_PileType, so V reaches
                ' the fits in the same terms in both functions.
                V = V * 10.763910416709722
            End If
            V = Math.Max(Math.Min(V, 10), 0.1)
            omega = Math.Max(Math.Min(omega, 2), 0)
            'UP TO 25
            Dim K_v25 = New Splines({0.1, 1, 10}, {PolyVal(P25V1, omega), PolyVal(P25V2, omega), PolyVal(P25V3, omega)}).SplineValue(V)
            'up to 30
            Dim K_v30 = New Splines({0.1, 1, 10}, {PolyVal(P30V1, omega), PolyVal(P30V2, omega), PolyVal(P30V3, omega)}).SplineValue(V)
            'up to 35
            Dim K_v35 = New Splines({0.1, 1, 10}, {PolyVal(P35V1, omega), PolyVal(P35V2, omega), PolyVal(P35V3, omega)}).SplineValue(V)
            ' Beyond these omega limits the fitted polynomials are replaced by fixed values. With
            ' omega = 0.8, K_v40 becomes 17.55 while K_v35 still comes from its spline.
            If omega > 1.1 Then K_v35 = 10.35
            'Up to 40
            Dim K_v40 = New Splines({0.1, 1, 10}, {PolyVal(P40V1, omega), PolyVal(P40V2, omega), PolyVal(P40V3, omega)}).SplineValue(V)
            If omega > 0.55 Then K_v40 = 17.55
            'and spline for friction angle
            frictionAngle = Math.Max(Math.Min(frictionAngle, 40), 25)

            ' Angle nodes are 25, 30, 35 and 40. An input angle of 45 is clamped to 40 and returns
            ' K_v40.
            Return CDbl(New Splines({25, 30, 35, 40}, {K_v25, K_v30, K_v35, K_v40}).SplineValue(frictionAngle))
        End Function


        Function Norlund_DeltaByFriction_for_PileType(ByRef V As Double, ByRef PileType As Integer, ByRef MyI As ProjectInformation) As Double
            ' Converting into the local A leaves the caller's ByRef V in its original units.
            Dim A = V
            If MyI.UnitSystem > 1 Then A = V * 10.763910416709722
            Return Norlund_DeltaByFriction_for_PileTypeENG(A, PileType)
        End Function
        ''' <summary>
        ''' Each pile type has a low-V constant, a high-V constant and a quartic between them. For
        ''' type A, V = 0.2 gives 0.35 and V = 2.0 gives 0.8.
        ''' </summary>
        Function Norlund_DeltaByFriction_for_PileTypeENG(ByRef V As Double, ByRef PileType As Integer) As Double
            Select Case PileType
                Case Norlund_PileType_CaseA_ClosedEndPipe
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.35
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.8
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.0159 * V ^ 4 + 0.0221 * V ^ 3 - 0.3658 * V ^ 2 + 0.8658 * V + 0.1177
                    End If
                Case Norlund_PileType_CaseB_TimberPiles
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.4
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.82
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = -0.0127 * V ^ 4 + 0.1201 * V ^ 3 - 0.4592 * V ^ 2 + 0.8641 * V + 0.1776
                    End If
                Case Norlund_PileType_CaseC_PrecastConcretePiles
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.47
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.92
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.0095 * V ^ 4 + 0.0482 * V ^ 3 - 0.3913 * V ^ 2 + 0.8629 * V + 0.2394
                    End If
                Case Norlund_PileType_CaseD_ReymondSteptaperPiles
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.57
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 1.02
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = -0.0531 * V ^ 4 + 0.3179 * V ^ 3 - 0.7877 * V ^ 2 + 1.0895 * V + 0.3055
                    End If
                Case Norlund_PileType_CaseE_ReymindUniformTaperPiles
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.8
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 1.27
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = -0.0583 * V ^ 4 + 0.2812 * V ^ 3 - 0.5419 * V ^ 2 + 0.7582 * V + 0.6154
                    End If
                Case Norlund_PileType_CaseF_Hpiles
                    ' H piles use a narrower band, 0.09 to 0.51, than the 0.3 to 1.9 band used by
                    ' every other type.
                    If V < 0.09 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.73
                    ElseIf V > 0.51 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.97
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = 7.3134 * V ^ 4 - 8.7306 * V ^ 3 + 2.6392 * V ^ 2 + 0.5409 * V + 0.6709
                    End If
                Case Norlund_PileType_CaseG_MonotubeTaparedOption
                    If V < 0.3 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 0.65
                    ElseIf V > 1.9 Then
                        Norlund_DeltaByFriction_for_PileTypeENG = 1.06
                    Else
                        Norlund_DeltaByFriction_for_PileTypeENG = -0.0203 * V ^ 4 + 0.1523 * V ^ 3 - 0.471 * V ^ 2 + 0.8082 * V + 0.4451
                    End If
            End Select
        End Function
        ''' <summary>
        ''' Picks top (L/D 10) and bottom (L/D 40) curves by material and interpolates between them
        ''' at LbyD. The result is scaled when Cu is above the curve cap.
        ''' </summary>
        Function Pile_Adhesion(ByRef Cu As Double, ByRef MyI As ProjectInformation, ByRef PILE_MAT As Integer, ByRef LbyD As Double) As Double
            Dim TOPVAL As Double
            Dim BOTVAL As Double
            Dim CURVAL As Double
            Dim VU As Double = Cu 'cu already in ton/ft2-kpa
            If Cu > 100 Then Cu = Cu
            If MyI.UnitSystem > 1 Then
                ' The curves take Cu in the units of UnitConvert(0); the ratio applied here is
                ' undone at the end so the result returns in the caller's units.
                VU *= UnitConvert(MyI.UnitSystem - 1).S / UnitConvert(0).S
            End If


            ' Steel goes to the smooth-steel curves; Wood, Concrete, Cast_In_Concrete and
            ' FRP_Composite share the concrete curves. Any other material skips both, so TOPVAL
            ' and BOTVAL stay 0 and the function returns 0.
            Select Case PILE_MAT
                Case MatType.Steel
                    GoTo smoothSteel
                Case MatType.Wood
                    GoTo CON
                Case MatType.Concrete
                    GoTo CON
                Case MatType.Cast_In_Concrete
                    GoTo CON
                Case MatType.FRP_Composite
                    GoTo CON
                Case Else
                    GoTo Starting
            End Select
CON:
            TOPVAL = Pile_Adhension_Concrete_D10(VU)
            BOTVAL = Pile_Adhension_Concrete_D40(VU)
            GoTo Starting

smoothSteel:
            TOPVAL = Pile_Adhension_SmoothSteel_D10(VU)
            BOTVAL = Pile_Adhension_SmoothSteel_D40(VU)
            GoTo Starting

Starting:
            ' At LbyD of 10 or below the top curve is used as is, and at 40 or above the bottom
            ' curve. Between them Find_VALinBetweenX works from the points (10, TOPVAL) and (40,
            ' BOTVAL).
            If LbyD <= 10 Then
                CURVAL = TOPVAL
            ElseIf LbyD >= 40 Then
                CURVAL = BOTVAL
            Else
                CURVAL = Find_VALinBetweenX(LbyD, 10, TOPVAL, 40, BOTVAL)
            End If

            ' The curves are capped at 3.45 (3.1 for steel), so above that the adhesion is scaled in
            ' proportion to VU. For example, VU = 6.9 doubles the interpolated concrete value.
            Dim CAPVAL As Double = If(PILE_MAT = MatType.Steel, 3.1, 3.45)
            If VU > CAPVAL Then
                CURVAL *= VU / CAPVAL
            End If

            If MyI.UnitSystem > 1 Then
                ' This is the inverse of the earlier ratio, so with UnitSystem above 1 a value
                ' goes in and comes out in the same units.
                CURVAL *= UnitConvert(0).S / UnitConvert(MyI.UnitSystem - 1).S
            End If

            Return CURVAL

        End Function
        ''' <summary>
        ''' Cu is capped at 3.45 before the quintic is evaluated, matching CAPVAL in Pile_Adhesion.
        ''' The return is set to 0 first, so any exception in the Try gives 0.
        ''' </summary>
        Function Pile_Adhension_Concrete_D40(ByRef Cu As Double) As Double
            Dim VU As Double = Cu

            Dim U As Double = Math.Min(VU, 3.45)

            Pile_Adhension_Concrete_D40 = 0

            Try
                Pile_Adhension_Concrete_D40 = 0.0614 * U ^ 5 - 0.5003 * U ^ 4 + 1.3738 * U ^ 3 - 1.7405 * U ^ 2 + 1.8938 * U + 0.0005
            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Capped at 3.1, the steel cap used in Pile_Adhesion, and returns 0 if the evaluation
        ''' throws.
        ''' </summary>
        Function Pile_Adhension_SmoothSteel_D40(ByRef Cu As Double) As Double
            Dim VU As Double = Cu
            Dim U As Double = Math.Min(VU, 3.1)
            Pile_Adhension_SmoothSteel_D40 = 0

            Try
                Pile_Adhension_SmoothSteel_D40 = 0.0187 * U ^ 5 - 0.1449 * U ^ 4 + 0.3303 * U ^ 3 - 0.4429 * U ^ 2 + 1.1857 * U - 0.0036
            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Sextic fit for the L/D 10 concrete curve, with the same 3.45 cap and the same 0 on
        ''' exception.
        ''' </summary>
        Function Pile_Adhension_Concrete_D10(ByRef Cu As Double) As Double
            Pile_Adhension_Concrete_D10 = 0
            Dim VU As Double = Cu
            Dim U As Double = Math.Min(VU, 3.45)
            Try
                Pile_Adhension_Concrete_D10 = -0.0236 * U ^ 6 + 0.268 * U ^ 5 - 1.0821 * U ^ 4 + 1.864 * U ^ 3 - 1.562 * U ^ 2 + 1.4696 * U + 0.0014
            Catch ex As Exception
            End Try
        End Function
        ''' <summary>
        ''' Sextic fit for the L/D 10 smooth-steel curve, capped at 3.1 like its L/D 40 partner.
        ''' </summary>
        Function Pile_Adhension_SmoothSteel_D10(ByRef Cu As Double) As Double
            Dim VU As Double = Cu
            Dim U As Double = Math.Min(VU, 3.1)
            Pile_Adhension_SmoothSteel_D10 = 0
            Try
                Pile_Adhension_SmoothSteel_D10 =
                    0.0207 * U ^ 6 - 0.1638 * U ^ 5 + 0.5113 * U ^ 4 - 0.8825 * U ^ 3 + 0.6685 * U ^ 2 + 0.6378 * U - 0.002
            Catch ex As Exception

            End Try

        End Function
    End Class

End Module
Module MOD_PILE_CAP
    ''' <summary>
    ''' Module-level array of cap shapes, shared by any code that imports this module.
    ''' </summary>
    Public PILE_CAP_SHAPES() As PILE_CAP_SHAPE

    Public Class PILE_CAP_SHAPE
        ''' <summary>
        ''' Shape codes for a cap outline; the fields below are in metres according to their
        ''' comments.
        ''' </summary>
        Public Const SHAPE_RECT As Integer = 0
        Public Const SHAPE_CIRCULAR As Integer = 1
        Public Const SHAPE_NGONAL As Integer = 2
        Public NAME As String = "New pile cap"
        Public WIDTH As Double 'm
        Public LENGTH As Double 'm
        Public HEIGHT_CENTER As Double 'M
        Public HEIGHT_OUTSIDE As Double 'M
        Public B_CENTER As Double 'm
        Public nROWS As Integer
        Public nCOLS As Integer
        Public PILE_LOCS() As PILE_LOC
        Public OPT_SAME_PILES As Boolean 'if true => all piles have the same depth,
        'false if theya re diffrent
        Public Structure PILE_LOC
            Public xREL As Double
            Public yREL As Double
            Public LPILE As Double
            Public Lfree As Double
            Public iSECTION As Integer
        End Structure
    End Class
    ''' <summary>
    ''' Places a cap at depth Z and at easting and northing X and Y, with the load group CAP_LOAD
    ''' and the piles under it in MyPiles.
    ''' </summary>
    Public Class PILE_CAP
        Public NAME As String
        Public Z As Double 'depth under the ground surface
        Public X As Double 'easting
        Public Y As Double 'north
        Public CAP_LOAD As LoadGroup
        Public MyPiles() As Helical_Pile

    End Class
End Module
