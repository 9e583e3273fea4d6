Option Explicit On

Imports System.Math
Imports HelixPile.MOD_Excavations
Imports HelixPile.MOD_SoilParams
Imports HelixPile.MOD_LoadingStack
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_DesignSection
Imports HelixPile.ModMain
Imports HelixPile.MODsoils
Imports HelixPile.MOD_ActivePassive_UI_Pressures
Imports HelixPile.MOD_Walls
Imports HelixPile.MOD_GroundAnchors
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Water
Imports HelixPile.MOD_Stages
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_StripSurcharges
Imports HelixPile.MOD_LineLoads
Imports HelixPile.MOD_3D_Project


Partial Module MOD_DeepCalculator

#Region "Auxiliary: CLASS DeepCalculatorSimple"
    ''' <summary>
    ''' CLASS DeepCalculatorSimple : Supporting Types
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class DeepCalculatorSimple

#Region "[ Apply Surcharges ]"
        ''' <summary>
        ''' Integrates Vertical Stress due to a strip surcharge discretized into short segments
        ''' at the point X=x and elevation Z=z
        ''' </summary>
        ''' <param name="S1"></param>
        ''' <param name="x"></param>
        ''' <param name="z"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IntegrateStripSurchargeDistribution(ByRef S1 As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection) As Double
            '############################
            Dim V As Double = 0
            Dim dV As Double
            Dim q1 As Double
            Dim dqdx As Double
            Dim DL As Double
            Dim dFACT As Double
            Dim nSUB As Integer
            Dim xSUB As Double
            Dim ZSUB As Double
            Dim xi As Double
            Dim zi As Double
            '====================================================================
            Dim Xsurf(1) As Double
            Dim Zsurf(1) As Double
            '============================================================================================================================
            '●Check if Z' <> z due to different LEFT/RIGHT Slopes
            Xsurf(0) = S1.x(0)
            Zsurf(0) = S1.z(0, MyN)
            Xsurf(1) = S1.x(1)
            Zsurf(1) = S1.z(1, MyN)
            ' When the strip is not flagged as surface, its two nodes are replaced by the strip
            ' ends plus the stage ground points between them, so each segment follows one ground
            ' slope.
            If S1.IsSurface = False Then
                InsertStageSurfacePoints(Xsurf, Zsurf, ST, S1.x(0), S1.x(1), S1.z(0, MyN), S1.z(1, MyN))
            End If
            '==============================================================================================================================
            If S1.x(0) <> S1.x(1) Then
                '●Uniform Stress Increment (Q/d1+Q/d2)
                '----------------------------------------------------------------
                dqdx = (S1.Qz(1, MyN) - S1.Qz(0, MyN)) / (S1.x(1) - S1.x(0))
                '===================================================================================================================================================================
                dFACT = 1
                ' Pieces are half a unit long when UnitSystem > 1, and one unit otherwise.
                If DS.ProjectInfo.UnitSystem > 1 Then dFACT = 0.5
                DL = 10
                ' Xsurf holds only the two strip ends unless ground points were inserted, so this
                ' runs over one or more segments.
                For i = 0 To Xsurf.GetUpperBound(0) - 1
                    'Discretize every strip surcharge segment
                    nSUB = CInt((Xsurf(i + 1) - Xsurf(i)) / dFACT)
                    nSUB = CInt(Max(nSUB, DL))
                    xSUB = (Xsurf(i + 1) - Xsurf(i)) / nSUB
                    ZSUB = (Zsurf(i + 1) - Zsurf(i)) / nSUB

                    'Loop through all discretized segments for every strip of soil
                    For j = 0 To nSUB - 1
                        'SUBSEGMENT Left end, mid elevation
                        xi = Xsurf(i) + xSUB * j
                        ' xi is the left end of the piece, but zi is its mid elevation. The load
                        ' below is also taken at the mid x, so each piece stands for its centre.
                        zi = Zsurf(i) + ZSUB * j + ZSUB * 0.5
                        'Current Vertical Stress(Z) -----------------------------------------------------------
                        q1 = S1.Qz(0, MyN) + dqdx * (xi + xSUB / 2 - S1.x(0))
                        '===========================================================================
                        'Distribute the stress of the segment at (x, z)
                        dV = DistributeVerticalSurchargeAtXZ(q1, xi, xi + xSUB, zi, x, z, xLimL, xLimR, THETArad)
                        ' The result is the sum over all pieces, and 0 when none contributes.
                        V += dV
                    Next
                Next
            End If
            Return V
        End Function
        ''' <summary>
        ''' Insert all points between (xStripL,Zsurf(0)) and (xStripR,Zsurf(0))
        '''     with x-coordinates such that xStripL<X<xStripR to break strip surcharge to make it suitable for ground projection, in case of changing slopes
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        ''' <param name="ST"></param>
        ''' <param name="x1"></param>
        ''' <param name="x2"></param>
        ''' <param name="y1"></param>
        ''' <param name="y2"></param>
        ''' <remarks></remarks>
        Public Shared Sub InsertStageSurfacePoints(ByRef x() As Double, ByRef y() As Double, ByRef ST As MOD_StageClass.Stage, ByRef x1 As Double, ByRef x2 As Double, ByRef y1 As Double, ByRef y2 As Double)
            'x -> nodes of strip surcharges
            'y -> projection of those nodes on the ground surface
            ReDim x(0)
            ReDim y(0)
            Dim ip As Integer = 0
            x(0) = x1
            y(0) = y1

            ' Ground points are inserted only when x2 does not pass the last surface point,
            ' compared at 4 decimals. Otherwise only the two ends are kept.
            If Round(x2, 4) <= Round(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, 4) Then
                For i = 0 To ST.SurfaceL.GetUpperBound(0)
                    ' Comparing with x(ip), the last x kept, adds only points that increase
                    ' strictly in x and lie strictly inside (x1, x2). Points out of order or equal
                    ' to an end are skipped.
                    If ST.SurfaceL(i).X > x(ip) And ST.SurfaceL(i).X < x2 Then
                        ip += 1
                        ReDim Preserve x(ip)
                        ReDim Preserve y(ip)
                        x(ip) = ST.SurfaceL(i).X
                        y(ip) = ST.SurfaceL(i).Y
                    End If
                Next
            End If
            ip += 1
            ReDim Preserve x(ip)
            ReDim Preserve y(ip)
            x(ip) = x2
            y(ip) = y2
        End Sub
        ''' <summary>
        ''' Returns the effective projected length of a horizontal surcharge based on the x-coordinate "x"
        '''     given horizontal |EL| of the elevation produced by LIMITED UI 2D Projection from ground at x=xSURF
        ''' </summary>
        ''' <param name="xL"></param>
        ''' <param name="xR"></param>
        ''' <param name="Zb">elevation at (xL or xR) to produce limited ui 2d projection</param>
        ''' <param name="x">x-coordinate to be considered</param>
        ''' <param name="Z">base Z of surcharge at "x"</param>
        ''' <param name="xLimL">2D limits on the LEFT and RIGHT of each ground projection</param>
        ''' <param name="xLimR">2D limits on the LEFT and RIGHT of each ground projection</param>
        ''' <param name="THETArad">Limited ui 2d projection angle from vertical</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function EffectiveLengthAtElevation(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double
            Dim res As Double
            '##################################################################################################################
            If Not Z > Zb Then
                'Type of Surcharge UNDER THE GROUND SURFACE===============================================
                Dim m As Double = -Math.Tan(THETArad)
                Dim zSvpL As Double
                Dim zSvpR As Double
                If x >= xR Then '│├< this surface is at "x" > |xR| (right of xR)
                    'Complete Vertical Stress projection to Rankine "y": ---------------------------------
                    zSvpR = Zb + m * (x - xR)
                    'Different cases for the limited length of Vertical Stress projection to Rankine "y": -
                    If Z > zSvpR Then
                    Else
                        'LUI2DP: Find xL at |theta#| from "xR"
                        zSvpL = xL + (Zb - Z) / m
                        zSvpL = Max(zSvpL, xLimL)
                        res = x - zSvpL
                    End If
                ElseIf x <= xL Then '│ x < this surface is at "x" < |xL| (left of xL)
                    'Complete Vertical Stress projection: -----------------------------------------
                    zSvpL = Zb - m * (x - xL)
                    'Different cases for the limited length of Vertical Stress projection to Rankine "y": -
                    If Z > zSvpL Then
                    Else
                        'Find xR at |theta#| from "xR"
                        zSvpR = xR - (Zb - Z) / m
                        zSvpR = Min(zSvpR, xLimR)
                        res = zSvpR - x
                    End If
                Else
                    'Find xR & xL at |theta#| from "x"
                    ':::::::::::::::::::::::::::::::::::::::::::::::::::::
                    Dim xrst As Double = Max(xL + (Zb - Z) / m, xLimL)
                    Dim xrsb As Double = xR - (Zb - Z) / m
                    xrsb = Min(xrsb, xLimR)
                    res = Math.Abs(xrst - xrsb)
                End If
            End If
            Return res
            '############################################
        End Function
        ''' <summary>
        ''' Returns the effective projected length of a horizontal surcharge based on the x-coordinate "x"
        '''     given horizontal |EL| of the elevation produced by RESTRICTED UI 2D Projection from ground at x=xSURF
        ''' </summary>
        ''' <param name="xL"></param>
        ''' <param name="xR"></param>
        ''' <param name="Zb">elevation at (xL or xR) to produce limited ui 2d projection</param>
        ''' <param name="x">x-coordinate to be considered</param>
        ''' <param name="Z">base Z of surcharge at "x"</param>
        ''' <param name="xLimL">2D limits on the LEFT and RIGHT of each ground projection</param>
        ''' <param name="xLimR">2D limits on the LEFT and RIGHT of each ground projection</param>
        ''' <param name="THETArad">Limited ui 2d projection angle from vertical</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function EffectiveLengthAtElevationRestricted(ByRef xL As Double, ByRef xR As Double, ByRef Zb As Double, ByRef x As Double, ByRef Z As Double, ByRef xLimL As Double, ByRef xLimR As Double, ByRef THETArad As Double) As Double
            Dim res As Double
            '##################################################################################################################
            If Not Z > Zb Then
                'Type of Surcharge UNDER THE GROUND SURFACE===============================================
                Dim m As Double = -Math.Tan(THETArad)
                Dim zSvpL As Double
                Dim zSvpR As Double
                If x >= xR Then '│├< this surface is at "x" > |xR| (right of xR)
                    'Complete Vertical Stress projection to Rankine "y": ---------------------------------
                    zSvpR = Zb + m * (x - xR)
                    'Different cases for the limited length of Vertical Stress projection to Rankine "y": -
                    If Z > zSvpR Then
                    Else
                        'UI2DP: Find xL at |theta#| from "xR"
                        zSvpL = xL - (x - xR)
                        zSvpL = Max(zSvpL, xLimL)
                        res = x - zSvpL
                    End If
                ElseIf x <= xL Then '│ x < this surface is at "x" < |xL| (left of xL)
                    'Complete Vertical Stress projection: -----------------------------------------
                    zSvpL = Zb - m * (x - xL)
                    'Different cases for the limited length of Vertical Stress projection to Rankine "y": -
                    If Z > zSvpL Then
                    Else
                        'UI2DP: Find xR at |theta#| from "xR"
                        zSvpR = xR + (xL - x)
                        zSvpR = Min(zSvpR, xLimR)
                        res = zSvpR - x
                    End If
                Else
                    'Find xR & xL at |theta#| from "x"
                    ':::::::::::::::::::::::::::::::::::::::::::::::::::::
                    Dim xrst As Double = Max(xL + (Zb - Z) / m, xLimL)
                    Dim xrsb As Double = xR - (Zb - Z) / m
                    xrsb = Min(xrsb, xLimR)
                    res = Math.Abs(xrst - xrsb)
                End If
            End If
            Return res
            '############################################
        End Function
        ''' <summary>
        ''' Returns the effective projected length of a horizontal surcharge based on the x-coordinate "x"
        '''     given horizontal |EL| of its elevation produced by projecting from the surface at |theta#| (π/4+φ/2)
        ''' </summary>
        ''' <param name="S">Strip surcharge</param>
        ''' <param name="MyN">Stage index</param>
        ''' <param name="x">x-coordinate to be considered</param>
        ''' <param name="Z">Cartesian elevation</param>
        ''' <param name="THETArad">(π/4+φ/2)</param>
        ''' <param name="XlimL">Left Boundary Cartesian x coordinate</param>
        ''' <param name="XlimR">Right Boundary Cartesian x coordinate</param>
        ''' <param name="OptLimitAt2ndProjection">Optional, applies only if specified, in this case, the loading length gets limited by a second projection from the far end of the effective length</param>
        ''' <param name="Z0rat">Declared as BYREF in order to obtain immediately the ratio</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function EffectiveBaseLengthAtElevation(ByRef S As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef Z As Double, ByRef THETArad As Double, ByRef XlimL#, ByRef XlimR#, ByVal OptLimitAt2ndProjection As Boolean, ByRef Z0rat As Double) As Double
            ' The function returns 0 and leaves Z0rat unchanged whenever the point lies above the
            ' strip end or above its ray, since no branch assigns a result then.
            Dim EL As Double
            Dim xEL As Double
            Dim zs As Double
            '##################################################################################################################
            'CONCEPTUAL CRITERION FOR THIS FUNCTION
            '###########################################################################################################################
            'Given an Observation Z, it determines the effective length so that from the given point (x, Z), any projection
            '-> at the slope dz/dx = m crosses the EFFECTIVE part of the surcharge
            '###########################################################################################################################
            'x => X-coordinate of the point to be evaluated
            'Z => Given TARGET Elevation of the Point to be evaluated
            Dim m As Double = -Math.Tan(THETArad)
            '-> EL.....elevation of the projection from the nearest end of the surcharge at "x"
            '-> Z0rat.....Dimensionless ratio of the elevation Z between the two limiting projections
            'THETArad = Theta angle in radians
            '##################################################################################################################################
            If x >= S.x(1) Then
                If Not Z > S.z(1, MyN) Then
                    '-Calculate elevation on the vertical crossing the threshold to evaluate
                    EL = S.z(1, MyN) + m * (x - S.x(1)) 'Projection of the right end on the vertical at "x"
                    '------------------------------------------------------------------------------------------------------------
                    If Not Z > EL Then
                        '1=> THE INTERSECTION POINT EXISTS
                        '-> Find a line (±THETArad) that starts from the other end of the given surcharge
                        xEL = S.x(0) - (EL - S.z(0, MyN)) / m 'Find XR at same z1 from XL
                        xEL = Max(xEL, XlimL)
                        ' With this option on, points below the ray from xEL through x get 0.
                        ' Z0rat then runs from 0 on that lower ray to 1 at EL.
                        If OptLimitAt2ndProjection = True Then
                            zs = EL + m * (x - xEL)
                            If Z < zs Then Exit Function
                        End If
                        Z0rat = (Z - zs) / (EL - zs)
                        EffectiveBaseLengthAtElevation = x - xEL
                    End If
                End If
            ElseIf x <= S.x(0) Then
                If Not Z > S.z(0, MyN) Then
                    '-Calculate elevation on the vertical crossing the threshold to evaluate
                    EL = S.z(0, MyN) - m * (x - S.x(0)) 'Projection of the left end on the vertical at "x"
                    '------------------------------------------------------------------------------------------------------------
                    If Not Z > EL Then 'THEN THE POINT IS BELOW THE CRITICAL LINE MUST BE EFFECTIVE
                        '1=> THE INTERSECTION POINT EXISTS
                        '-> Find a line (θ#) that starts from the other end of the given surcharge
                        xEL = S.x(1) + (EL - S.z(1, MyN)) / m   'Find XL at same z1 from XR
                        xEL = Min(xEL, XlimR)
                        If OptLimitAt2ndProjection = True Then
                            zs = EL - m * (x - xEL)
                            If Z < zs Then Exit Function
                        End If
                        Z0rat = (Z - zs) / (EL - zs)
                        EffectiveBaseLengthAtElevation = xEL - x
                    End If
                End If
            Else
                ' A zero-width strip is always caught by one of the two branches above, so the
                ' division by S.x(1)-S.x(0) here only happens for a strip of positive width.
                If Not Z > S.z(0, MyN) Then
                    ' Inside the strip, the length is its width plus the spread on both sides,
                    ' 2·depth/tan(θ). E.g. width 2, 3 below the left end and θ=45° give 8. Z0rat
                    ' is the relative position of x across the strip, 0 at x(0) and 1 at x(1).
                    EffectiveBaseLengthAtElevation = S.x(1) - S.x(0) + Abs(2 * (Z - S.z(0, MyN)) / m)
                    Z0rat = (x - S.x(0)) / (S.x(1) - S.x(0))
                End If
            End If
            '##################################################################################################################################
            Exit Function
        End Function

        ''' <summary>
        ''' Applies a line load to the wall as a short strip surcharge
        '''     distributed through the soil with the given distribution angle
        ''' </summary>
        ''' <param name="L"></param>
        ''' <param name="MyW"></param>
        ''' <param name="ST"></param>
        ''' <param name="DS"></param>
        ''' <param name="MyN"></param>
        ''' <param name="THETAdegV"></param>
        ''' <param name="MyLF"></param>
        ''' <param name="OptConsiderSoilPHI"></param>
        ''' <param name="tempUserCode"></param>
        ''' <param name="OptUseElasticToSVE"></param>
        ''' <param name="MyB"></param>
        ''' <param name="MySoils"></param>
        ''' <param name="OptDistApproach"></param>
        ''' <remarks>THE LINE LOAD IS CONVERTED TO A UNIFORM STRIP SURCHARGE OF SHORT LENGTH</remarks>
        Public Shared Sub LineLoad_ApplyToWallWithDistributionAngle(ByRef L As LineLoad, ByRef MyW As MOD_WallResults.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef OptUseElasticToSVE As Boolean, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef OptDistApproach As Integer, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            '-> strip surcharge of predefined length and distribution
            Dim tmpS As New Surcharge
            '-> Calculate the strip surcharge
            Dim sLen As Double = 0.5
            ' The equivalent strip is 0.5 units wide, or 0.2 when UnitSystem > 1.
            If P3.GeneralInfo.UnitSystem > 1 Then sLen = 0.2
            '====================================================================================================
            tmpS.RedimPreserveStages(MyN)
            tmpS.X1 = L.X - sLen / 2
            tmpS.X2 = L.X + sLen / 2
            tmpS.Q(MyN).IsActive = True
            ' A load on one side of the wall is shifted so its strip stops at the wall line
            ' instead of straddling it. A load exactly at MyW.RES.X stays centred.
            If L.X < MyW.RES.X Then
                If tmpS.x(1) > MyW.RES.X Then
                    tmpS.X2 = MyW.RES.X
                    tmpS.X1 = MyW.RES.X - sLen
                End If
            ElseIf L.X > MyW.RES.X Then
                If tmpS.x(0) < MyW.RES.X Then
                    tmpS.X1 = MyW.RES.X
                    tmpS.X2 = MyW.RES.X + sLen
                End If
            End If
            '====================================================================================================
            tmpS.Q(MyN).qz1 = L.PZ(MyN) / sLen
            tmpS.Q(MyN).qz2 = tmpS.Qz(0, MyN)
            '====================================================================================================
            Call StripSurcharges_ApplyFromVerticalStressAndKa(tmpS, MyW, ST, DS, MyN, THETAdegV, MyLF, True, OptConsiderSoilPHI, tempUserCode, OptUseElasticToSVE, MySoils, MyB, OptDistApproach, P3)
        End Sub
        ''' <summary>
        ''' Applies Strip Surcharges to the Vertical Stress Vectors on one side of "x"
        '''     UNIFORM RATE DISTRIBUTION at |theta#|
        ''' </summary>
        ''' <param name="S1"></param>
        ''' <param name="MyN"></param>
        ''' <param name="x"></param>
        ''' <param name="ST"></param>
        ''' <param name="DS"></param>
        ''' <param name="XlimL"></param>
        ''' <param name="XlimR"></param>
        ''' <param name="THETAxRad1"></param>
        ''' <param name="EL"></param>
        ''' <param name="SVLI"></param>
        ''' <param name="SVLJ"></param>
        ''' <param name="SVRI"></param>
        ''' <param name="SVRJ"></param>
        ''' <param name="LF"></param>
        ''' <remarks>A uniform distribution at |theta#| of strip surcharges is considered on the ground</remarks>
        Public Shared Sub StripSurcharge_ApplyToVerticalOneDirection(ByRef S1 As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef XlimL As Double, ByRef XlimR As Double, ByRef THETAxRad1 As Double, ByRef EL() As Double, ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef SVRI() As Double, ByRef SVRJ() As Double, ByRef LF As Double, ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef P3 As Project3D_Deep)
            '##################################################################################################################################
            'MyD = -1 : surcharge on the LEFT of "x"
            'MyD = 1  : surcharge on the RIGHT of "x"
            '##################################################################################################################################
            Dim THETAxRad As Double = THETAxRad1
            Dim m As Double = -Tan(THETAxRad)
            Dim Z(1) As Double
            Dim i1 As Integer
            Dim i2 As Integer
            Dim MyD As Integer = 1
            Dim n As Integer = EL.GetUpperBound(0)
            Dim zRay As Double
            ' A strip whose right end is at or left of x counts as left. A strip that straddles x
            ' is treated as right.
            If S1.x(1) <= x Then MyD = -1
            '========================================================================================================
            'Projection angle from the soil under the end of the surcharge
            If OptConsiderSoilPHI <> 0 Then
                If MyD <= 0 Then
                    Dim tempysurf As Double = Y_SurfaceGeneral(MyN, S1.x(1), DS, P3)
                    If S1.z(1, MyN) - 0.1 < tempysurf Then
                        Dim tmpS As Soil = SoilAt_XYZ(MyN, S1.x(1), S1.z(1, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3)
                        THETAxRad = PI / 4 + tmpS.FR / 2
                    End If
                Else
                    Dim tempysurf As Double = Y_SurfaceGeneral(MyN, S1.x(0), DS, P3)
                    If S1.z(0, MyN) - 0.1 < tempysurf Then
                        Dim tmpS As Soil = SoilAt_XYZ(MyN, S1.x(0), S1.z(0, MyN) - 0.1, DS, P3.Borings(DS.BoringIndex), P3.Soils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3)
                        THETAxRad = PI / 4 + tmpS.FR / 2
                    End If
                End If
            End If
            'SKIP IF NOT A SURFACE AND VERTICAL
            If S1.IsSurface = True OrElse S1.x(0) <> S1.x(1) Then
                ' Horizontal, uniform strips take a closed-form path: the stress goes in as one
                ' constant band between the rays from both ends, with no integration over pieces.
                If S1.z(0, MyN) = S1.z(1, MyN) Then
                    If S1.Qz(0, MyN) = S1.Qz(1, MyN) Then
                        'Calculate the elevation of the ray based on its direction
                        If MyD <= 0 Then
                            zRay = S1.z(1, MyN) + m * (x - S1.x(1))
                        Else
                            zRay = S1.z(0, MyN) - m * (x - S1.x(0))
                        End If
                        ' EL runs from the top, EL(0), down to EL(n). A near-end ray that reaches
                        ' x below EL(n) means no elevation is loaded.
                        If zRay < EL(n) Then Exit Sub
                        ' The closed form is used only when the ground between the ends is flat at
                        ' the strip elevation. Otherwise the code falls through to the
                        ' integration.
                        If StageSurfacePointsAreHorizontal(ST.SurfaceL, S1.x(0), S1.x(1), S1.z(0, MyN)) Then
                            DetermineSurchargeProjections(S1, MyN, x, THETAxRad, XlimL, XlimR, Z, EL, i1, i2)
                            If MyD <= 0 Then
                                ApplyToSV(i1, i2, SVLI, SVLJ, S1.Qz(0, MyN) * LF)
                            Else
                                ApplyToSV(i1, i2, SVRI, SVRJ, S1.Qz(0, MyN) * LF)
                            End If
                            Exit Sub
                        End If
                    End If
                End If
            End If
            '==============================================================================================================
            If MyD <= 0 Then
                ' Left strips load the SVL vectors and right strips the SVR vectors, so the two
                ' sides are accumulated separately.
                IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, THETAxRad, ST, DS, EL, SVLI, SVLJ, MyD, LF)
            Else
                IntegrateStripSurchargeDistributionOneDIR(S1, MyN, x, XlimL, XlimR, THETAxRad, ST, DS, EL, SVRI, SVRJ, MyD, LF)
            End If
        End Sub
        ''' <summary>
        ''' Find the projections of the given surcharges
        ''' </summary>
        ''' <param name="S1"></param>
        ''' <param name="MyN"></param>
        ''' <param name="x"></param>
        ''' <param name="THETAxRad"></param>
        ''' <param name="XlimL"></param>
        ''' <param name="XlimR"></param>
        ''' <param name="Zint"></param>
        ''' <param name="EL"></param>
        ''' <param name="i1"></param>
        ''' <param name="i2"></param>
        ''' <remarks></remarks>
        Private Shared Sub DetermineSurchargeProjections(ByRef S1 As MOD_StripSurcharges.Surcharge, ByRef MyN As Integer, ByRef x As Double, ByRef THETAxRad As Double, ByRef XlimL As Double, ByRef XlimR As Double, ByRef Zint() As Double, ByRef EL() As Double, ByRef i1 As Integer, ByRef i2 As Integer)
            Dim m As Double = -Math.Tan(THETAxRad)
            Dim n As Integer = EL.GetUpperBound(0)
            ' Zint(0) is the ray from the end nearest x and Zint(1) the ray from the far end. The
            ' far ray is deeper, so the band spans from i1 down to i2.
            If S1.x(1) <= x Then
                Zint(0) = S1.z(1, MyN) + m * (x - S1.x(1))
                Zint(1) = S1.z(0, MyN) + m * (x - S1.x(0))
                ' When the far end lies at or beyond the boundary, the band is extended down to
                ' the bottom elevation EL(n).
                If S1.x(0) <= XlimL Then
                    'BOTH POINTS ON LEFT OF XLIMX
                    Zint(1) = EL(n)
                End If
            Else
                Zint(0) = S1.z(0, MyN) - m * (x - S1.x(0))
                Zint(1) = S1.z(1, MyN) - m * (x - S1.x(1))
                If S1.x(1) >= XlimR Then
                    'BOTH POINTS ON RIGHT OF XLIMX
                    Zint(1) = EL(n)
                End If
            End If
            ' If the near ray is at or below the bottom, i1 and i2 are left as they were passed
            ' in.
            If Zint(0) <= EL(n) Then Exit Sub
            ' Rays above the top clamp to index 0, and rays below the bottom clamp to n.
            If Zint(0) >= EL(0) Then
                i1 = 0
            Else
                i1 = Find_iAtEL(EL, Zint(0))
            End If
            If Zint(1) <= EL(n) Then
                i2 = n
            Else
                i2 = Find_iAtEL(EL, Zint(1))
            End If
        End Sub
        ''' <summary>
        ''' Adds q-value from SVI-element to SVJ-element
        ''' </summary>
        ''' <param name="i1">Start Index</param>
        ''' <param name="i2">End Index</param>
        ''' <param name="SVI">Vertical Stress Vector I</param>
        ''' <param name="SVJ">Vertical Stress Vector J</param>
        ''' <param name="q">Applied Stress</param>
        ''' <remarks></remarks>
        Public Shared Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef q As Double)
            'Add all values at SVI(i) to the previous ones in SVJ(i) in order to chain them
            SVJ(i1) += q
            'Add one layer at EACH STEP only
            For i = i1 + 1 To i2 - 1
                SVI(i) += q
                SVJ(i) += q
            Next
            SVI(i2) += q
        End Sub
        ''' <summary>
        ''' Adds q-values from SVI-element to SVJ-element
        ''' </summary>
        ''' <param name="i1">Start Index</param>
        ''' <param name="i2">End Index</param>
        ''' <param name="SVI">Vertical Stress Vector I</param>
        ''' <param name="SVJ">Vertical Stress Vector J</param>
        ''' <param name="q1">Applied Stress A</param>
        ''' <param name="q2">Applied Stress B</param>
        ''' <param name="EL">Elevations Vector</param>
        ''' <remarks></remarks>
        Public Shared Sub ApplyToSV(ByRef i1 As Integer, ByRef i2 As Integer, ByRef SVI() As Double, ByRef SVJ() As Double, ByRef q1 As Double, ByRef q2 As Double, ByRef EL() As Double)
            'Add all values at SVI(i) to the previous ones in SVJ(i) in order to chain them
            SVJ(i1) += q1
            Dim Dq As Double = 0
            ' Dq is the change of stress per unit elevation. E.g. q1=10, q2=20, EL(i1)=0 and
            ' EL(i2)=-5 give Dq=-2, so the node at EL=-2.5 gets 15. When i1 = i2 the loop does not
            ' run, so Dq is never used.
            Dq = (q2 - q1) / (EL(i2) - EL(i1))
            'Add one layer at EACH STEP only
            For i = i1 + 1 To i2 - 1
                SVI(i) += q1 + Dq * (EL(i) - EL(i1))
                SVJ(i) += q1 + Dq * (EL(i) - EL(i1))
            Next
            SVI(i2) += q2
        End Sub
#End Region

    End Class

#End Region

End Module
