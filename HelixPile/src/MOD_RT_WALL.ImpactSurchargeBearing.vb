' Converts the load that an RT_Wall puts on the ground in stage MyN into a single Surcharge and
' adds the lateral stress it causes somewhere else. Two sources are used in turn: first each
' bottom or key layer with its vertical stresses, then the base shear spread across the width R.B.
' The first overload adds the stresses to a wall's node pressures (MyW.QpresI/QpresJ) or passes
' them to the strip or triangle routines. The second overload adds them to another RT_Wall's layer
' loads (RT.RL(k).qx). Both work on a local Stage filled from MyST2 and lower its edge surface
' point to the bearing level before evaluating SH_StripLoad. DS's approach flags pick how the
' stress is distributed.
Imports DevExpress.XtraRichEdit.Layout
Imports DXGrid.Extensions
Imports HelixPile.ModMain
Imports MathNet.Numerics
Imports Microsoft.VisualBasic.ApplicationServices
Imports System

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Adds to the wall described by MyW/MyWi, for stage MyN, the lateral stress from R's bottom or
    ''' key layers and then from R's base shear. It returns with nothing added when R.RL is not
    ''' allocated, and it skips the base part when R has piles.
    ''' </summary>
    Public Sub CALC_RT_Wall_ImpactSurchargeBearing(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST2 As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        Dim i, j As Integer
        Dim istr, iend As Integer
        Dim bsurf As Boolean
        Dim WallBottomIsActive As Boolean
        Dim ddx As Double
        Dim P1 As New Dpoint
        Dim Xstr, Zstr, BearingPressure As Double
        Dim FlowZero As Double
        Dim tYieldI As Double
        Dim tyieldJ As Double
        Dim tYieldI_Fac As Double = 0.35
        Dim UseTypsMuval As Boolean
        Dim PerpMulFac As Double
        UseTypsMuval = True
        PerpMulFac = 1.0!
        Dim Stg As New Stage
        ' Stg is filled from MyST2, and the layer loop below lowers Stg's surface points, so those
        ' edits are made on Stg rather than on MyST2.
        Call MyST2.Copy_Methods(Stg, True)
        Call MyST2.CopyStage_Surfaces(Stg, True)
        Stg.WallBottomActive = DS.ReturnActiveWallBottom(MyWi, MyN, Windex, WallBottomIsActive)


        'BEARING SURCHARGES()
        Dim MYB As New General_SoilCode
        ' MYB goes on to Calculate_StripSurcharge and SoilAt_XYZ_DS.
        Reset_SoilCode(MYB)
        Dim NL As Integer
        Try
            ' GetUpperBound throws when R.RL has not been allocated; the Catch treats that as no
            ' layers and leaves without adding anything.
            NL = R.RL.GetUpperBound(0)
        Catch ex As Exception
            Exit Sub
        End Try
        ' One Surcharge is reused for every layer and then for the base; each use overwrites X1,
        ' X2 and the Q(MyN) fields before the stress is evaluated.
        Dim QBearing As New Surcharge
        Dim NS = DS.GetNumberOfStages
        QBearing.RedimStages(NS)
        QBearing.WallIndex = Windex
        QBearing.WallIndexList = New List(Of Integer)
        QBearing.WallIndexList.Add(Windex)


        Dim BoringX As Boring
        ' The boring used for soil lookups is taken at the wall's result x when the stage's
        ' DR_Side is zero or negative, otherwise at the first right surface point.
        If Stg.DR_Side <= 0 Then
            BoringX = DS.BoringAtX(MyW.RES.x, MyN, P3.Soils, P3.Borings, P3, False)
        Else
            BoringX = DS.BoringAtX(Stg.SurfaceR(0).X, MyN, P3.Soils, P3.Borings, P3, False)
        End If

        For i = 0 To NL
            If R.RL(i).IsAtBot Is Nothing Then Continue For
            ' The strip runs from the layer's first point to its last, with that layer's stage-MyN
            ' vertical stresses sy at those two points and no horizontal traction.
            If R.RL(i).IsAtBot(0) = True Or R.RL(i).IsKey(0) = True Then
                iend = R.RL(i).xp.GetUpperBound(0)
                QBearing.X1 = R.RL(i).xp(0)
                QBearing.X2 = R.RL(i).xp(iend)
                QBearing.Q(MyN).Z1 = R.RL(i).yp(0)
                QBearing.Q(MyN).Z2 = R.RL(i).yp(iend)
                QBearing.Q(MyN).qZ1 = R.RL(i).sy(0, MyN)
                QBearing.Q(MyN).qZ2 = R.RL(i).sy(iend, MyN)
                QBearing.Q(MyN).qX1 = 0.0#
                QBearing.Q(MyN).qX2 = 0.0#
                QBearing.IsSurface = True
                ' A horizontal layer stays a surface strip, while a vertical layer (equal end x)
                ' has its vertical stresses zeroed and is treated as non-surface.
                If R.RL(i).yp(0) = R.RL(i).yp(iend) Then
                    QBearing.Q(MyN).qX1 = 0.0#
                    QBearing.Q(MyN).qX2 = 0.0#
                    QBearing.IsSurface = True
                End If

                If R.RL(i).xp(0) = R.RL(i).xp(iend) Then
                    QBearing.Q(MyN).qZ1 = 0.0#
                    QBearing.Q(MyN).qZ2 = 0.0#
                    QBearing.IsSurface = False
                End If
                If QBearing.Qz(0, MyN) = 0.0# And QBearing.Qz(1, MyN) Then
                    If QBearing.Qx(0, MyN) = 0.0# And QBearing.Qx(1, MyN) Then
                        Continue For
                    End If
                End If

                ' A strip that starts at or left of the wall's left face X is evaluated along that
                ' face, and the last left surface point is lowered to the layer level if that is
                ' lower (surface 10.0, layer 8.5 gives Zstr 8.5). A strip that starts at or right
                ' of X+W uses the first right surface point. A strip that starts strictly between
                ' the two matches neither branch and keeps the previous Xstr, Zstr and FlowZero,
                ' which are zero on the first pass.
                If QBearing.x(0) <= MyWi.X Then
                    Xstr = MyWi.X
                    istr = Stg.SurfaceL.GetUpperBound(0)
                    Zstr = Math.Min(Stg.SurfaceL(istr).Y, R.RL(i).yp(0))    'BEARING SURFACE
                    Stg.SurfaceL(istr).Y = Zstr
                    FlowZero = 1.0#
                ElseIf QBearing.x(0) >= (MyWi.X + MyWi.W) Then
                    Xstr = MyWi.X + MyWi.W
                    istr = 0
                    Zstr = Math.Min(Stg.SurfaceR(0).Y, R.RL(i).yp(0))    'BEARING SURFACE
                    Stg.SurfaceR(0).Y = Zstr
                    FlowZero = 1.0#
                End If
                P1.X = Xstr

                bsurf = QBearing.IsSurface
                Select Case DS.GravityWallDistributionImpactApproachLEM


                Case MOD_WallResults.ElementStrainDistributionApproaches.Standard_Piecewise_linear
                    For j = 0 To MyW.Nd

                        P1.Y = MyW.RES.EL(j)
                        If MyW.RES.EL(j) > Zstr Then Continue For

                        '##############################
                        tYieldI_Fac = MyW.nPoissonI(j)
                        tYieldI = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, False, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                        tYieldI_Fac = MyW.nPoissonJ(j)
                        tyieldJ = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, False, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                        MyW.QpresI(j, MyN) += tYieldI
                        MyW.QpresJ(j, MyN) += tyieldJ
                    Next j
                ' For any other approach, stage MyN's load is marked active and the whole
                ' surcharge is passed to Calculate_StripSurcharge, together with the stage's
                ' DR_Side and BoringX.
                Case Else

                    'FLOWMETHOD
                    QBearing.Q(MyN).IsActive = True
                    Call MOD_DeepCalculator.DeepCalculatorSimple.Calculate_StripSurcharge(MyN, MyW, Stg, Windex, DS, MYB, 0, "", Stg.DR_Side, False, 0.0#, False, True, False, False, Nothing, DS.GravityWallDistributionImpactApproachLEM, BoringX, P3.Soils, MyWi, QBearing, 0, 1.0#, Nothing, P3)

                End Select


            End If
        Next i

        '---------------BEARING PRESSURE SURCHARGES-------------------
        If R.Piles.Count <> 0 Then Exit Sub 'its a combi wall

        ' The base-shear strip spans R's base from R.x(0) to R.x(0)+R.B at level R.y(0) and
        ' carries only horizontal traction.
        QBearing.X1 = R.x(0)
        QBearing.X2 = R.x(0) + R.B
        QBearing.Q(MyN).Z1 = R.y(0)
        QBearing.Q(MyN).Z2 = R.y(0)
        QBearing.Q(MyN).qZ1 = 0.0#
        QBearing.Q(MyN).qZ2 = 0.0#


        tYieldI = R.tBase(MyN)
        ' Mean base shear per unit width: a tBase of 50 over a B of 2.5 gives 20 at both ends
        ' before any sign change or redistribution.
        tYieldI = tYieldI / R.B
        tyieldJ = tYieldI
        ' A base at or left of the left face uses the last left surface point. A base at or right
        ' of the right face uses the first right surface point and negates only the first-end
        ' value, tYieldI.
        If QBearing.x(0) <= MyWi.X Then
            Xstr = MyW.RES.x
            istr = Stg.SurfaceL.GetUpperBound(0)
            Zstr = Stg.SurfaceL(istr).Y    'BEARING SURFACE
            FlowZero = 1.0#
            tYieldI = tYieldI * FlowZero
        ElseIf QBearing.x(0) >= (MyWi.X + MyWi.W) Then
            Xstr = MyWi.X + MyWi.W
            istr = 0
            Zstr = Stg.SurfaceR(0).Y    'BEARING SURFACE
            FlowZero = 1.0#
            tYieldI = tYieldI * FlowZero * -1.0#
        End If

        Dim flownegative As Boolean = False
        ' The flow side is read from the other wall's stage: Windex 0 checks Staging(1) and Windex
        ' 1 checks Staging(0). A DR_Side of zero or less there marks flow from the right. Any
        ' other Windex leaves flownegative False.
        Select Case Windex
            Case 0
                If DS.Staging(1).S(MyN).DR_Side <= 0 Then
                    flownegative = True
                End If
            Case 1
                If DS.Staging(0).S(MyN).DR_Side <= 0 Then
                    flownegative = True
                End If
        End Select

        ' When qMax is positive, the mean is split into a trapezoid with factors
        ' 2·qMin/(qMax+qMin) and 2·qMax/(qMax+qMin), which average to 1. For qMax 150 and qMin 50
        ' the factors are 0.5 and 1.5, so a mean of 20 becomes 10 and 30. Flow from the right
        ' gives the smaller value to the first end; flow from the left gives it the larger one.
        If R.MyResults.qMax(MyN) > 0.0# Then
            If flownegative = True Then

                'flow from the right
                tYieldI = tYieldI * 2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
                tyieldJ = tyieldJ * 2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
            Else
                'flow from the left
                tyieldJ = tyieldJ * 2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
                tYieldI = tYieldI * 2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))

            End If
            Debug.Print("TYIELDIANDJ" & tYieldI.ToString() & " " & tyieldJ.ToString())
        End If
        QBearing.Q(MyN).qX1 = tYieldI
        QBearing.Q(MyN).qX2 = tyieldJ

        P1.X = Xstr

        QBearing.IsSurface = True
        bsurf = QBearing.IsSurface
        ' The piecewise-linear branch repeats the layer node loop, but it passes Nothing instead
        ' of False as SH_StripLoad's ninth argument. Approaches other than the two handled here
        ' add no base load.
        Select Case DS.BaseShearDistributionApproach


        Case MOD_WallResults.ElementStrainDistributionApproaches.Standard_Piecewise_linear
            For j = 0 To MyW.Nd

                P1.Y = MyW.RES.EL(j)
                If MyW.RES.EL(j) > Zstr Then Continue For

                '##############################
                tYieldI_Fac = MyW.nPoissonI(j)
                tYieldI = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, Nothing, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                tYieldI_Fac = MyW.nPoissonJ(j)
                tyieldJ = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, Nothing, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                MyW.QpresI(j, MyN) += tYieldI
                MyW.QpresJ(j, MyN) += tyieldJ
            Next j


        ' The soil is sampled 0.01 below the base's right end. QB is π/4 plus half of FR, so an FR
        ' of 0.6 gives about 1.0854. The stage's DR_Side then selects the side on which the
        ' triangle is placed.
        Case MOD_WallResults.ElementStrainDistributionApproaches.SimpleEquivalence_toLoads_AtNodes
            Dim xtest As Double = QBearing.x(1)
            Dim ztest As Double = QBearing.z(1, MyN) - 0.01
            Dim soilAtBase As MODsoils.Soil = SoilAt_XYZ_DS(MyN, xtest, ztest, DS, BoringX, P3.Soils, MYB, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3, 0.0#)
            '###FLOWMETHOD
            Dim QB As Double = 0.7853981633974483 + 0.5 * soilAtBase.FR
            Call RT_Wall_PlaceHorizontalTractionSurchargeTriangleApproachOnRegularWall(MyN, Stg, QBearing, Stg.DR_Side, QB, MyWi, MyW)

        End Select

    End Sub
    ''' <summary>
    ''' Overload that puts the same two loads onto another RT_Wall, RT, by adding to its layers' qx
    ''' arrays instead of wall nodes. It has no early exit for piles.
    ''' </summary>
    Public Sub CALC_RT_Wall_ImpactSurchargeBearing(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST2 As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef RT As RT_Wall, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep, ByRef drside As Integer)
        Dim i, j As Integer
        Dim istr, iend As Integer
        Dim bsurf As Boolean
        Dim WallBottomIsActive As Boolean
        Dim ddx As Double
        Dim P1 As New Dpoint
        Dim Xstr, Zstr, BearingPressure As Double
        Dim FlowZero As Double
        Dim tYieldI As Double
        Dim tyieldJ As Double
        Dim tYieldI_Fac As Double = 0.35
        Dim UseTypsMuval As Boolean
        Dim PerpMulFac As Double
        Dim IsRTLeft As Boolean
        Dim BearingSide As Integer
        UseTypsMuval = True
        PerpMulFac = 1.0#
        ' When the stage uses a soil code, every strip stress is scaled by that code case's F_LV
        ' instead of 1.
        If MyST2.SoilCode_Use Then PerpMulFac = SoilCodes(MyST2.SoilCode_Index).S(MyST2.SoilCode_Case).F_LV
        Dim Stg As New Stage
        Call MyST2.Copy_Methods(Stg, True)
        Call MyST2.CopyStage_Surfaces(Stg, True)
        Stg.WallBottomActive = DS.ReturnActiveWallBottom(MyWi, MyN, Windex, WallBottomIsActive)


        'BEARING SURCHARGES()
        Dim NL As Integer
        Try
            NL = R.RL.GetUpperBound(0)
        Catch ex As Exception
            Exit Sub
        End Try
        Dim QBearing As New Surcharge
        Dim NS = DS.GetNumberOfStages
        QBearing.RedimStages(NS)
        QBearing.WallIndex = Windex
        QBearing.WallIndexList = New List(Of Integer)
        QBearing.WallIndexList.Add(Windex)
        ' R counts as left of RT when its x-center is not greater than RT's. This choice decides
        ' which Stg surface is lowered and which RT layers are loaded.
        If R.FindXcenter <= RT.FindXcenter Then
            IsRTLeft = True
        End If

        For i = 0 To NL
            If R.RL(i).IsAtBot Is Nothing Then Continue For
            If R.RL(i).IsAtBot(0) = True Or R.RL(i).IsKey(0) = True Then
                iend = R.RL(i).xp.GetUpperBound(0)
                Dim lowerbound, upperbound As Integer
                lowerbound = 0
                upperbound = iend
                ' Zero-stress runs at both ends are trimmed, but one zero point is kept next to
                ' the first and last positive stress. For sy = 0,0,5,8,0 the bounds become 1 and
                ' 4. When every sy is zero, the bounds stay 0 and iend.
                If R.RL(i).sy(0, MyN) = 0.0# Then
                    For j = 0 To iend
                        If R.RL(i).sy(j, MyN) > 0.0# Then
                            lowerbound = Math.Max(j - 1, 0)
                            Exit For
                        End If
                    Next
                End If
                If R.RL(i).sy(iend, MyN) = 0.0# Then
                    For j = iend - 1 To 0 Step -1
                        If R.RL(i).sy(j, MyN) > 0.0# Then
                            upperbound = Math.Min(j + 1, iend)
                            Exit For
                        End If
                    Next
                End If
                QBearing.X1 = R.RL(i).xp(lowerbound)
                QBearing.X2 = R.RL(i).xp(upperbound)
                QBearing.Q(MyN).Z1 = R.RL(i).yp(lowerbound)
                QBearing.Q(MyN).Z2 = R.RL(i).yp(upperbound)
                QBearing.Q(MyN).qZ1 = R.RL(i).sy(lowerbound, MyN)
                QBearing.Q(MyN).qZ2 = R.RL(i).sy(upperbound, MyN)
                QBearing.Q(MyN).qX1 = 0.0#
                QBearing.Q(MyN).qX2 = 0.0#
                QBearing.IsSurface = True
                ' The horizontal and vertical tests still compare the untrimmed first and last
                ' points.
                If R.RL(i).yp(0) = R.RL(i).yp(iend) Then
                    QBearing.Q(MyN).qX1 = 0.0#
                    QBearing.Q(MyN).qX2 = 0.0#
                    QBearing.IsSurface = True
                End If

                If R.RL(i).xp(0) = R.RL(i).xp(iend) Then
                    QBearing.Q(MyN).qZ1 = 0.0#
                    QBearing.Q(MyN).qZ2 = 0.0#
                    QBearing.IsSurface = False
                End If
                ' BearingSide is 1 when R is on the left and -1 when it is on the right. Only RT
                ' layers whose first xDir equals it receive load.
                If IsRTLeft = True Then
                    istr = Stg.SurfaceL.GetUpperBound(0)
                    Zstr = Math.Min(Stg.SurfaceL(istr).Y, R.RL(i).yp(0))    'BEARING SURFACE
                    Stg.SurfaceL(istr).Y = Zstr
                    FlowZero = 1.0#
                    BearingSide = 1
                Else
                    istr = 0
                    Zstr = Math.Min(Stg.SurfaceR(0).Y, R.RL(i).yp(0))    'BEARING SURFACE
                    Stg.SurfaceR(0).Y = Zstr
                    FlowZero = 1.0#
                    BearingSide = -1

                End If
                P1.X = Xstr

                bsurf = QBearing.IsSurface
                ' A qualifying RT layer has xp and IsAtBot allocated and its first point not at
                ' the bottom. Each of its points at or below Zstr gets the stress at that point's
                ' own x and elevation, and the result is added to qx for stage MyN.
                For k = 0 To RT.RL.GetUpperBound(0)
                    If RT.RL(k).xp IsNot Nothing AndAlso RT.RL(k).IsAtBot IsNot Nothing AndAlso RT.RL(k).IsAtBot(0) = False Then
                        If RT.RL(k).xDir(0) = BearingSide Then
                            Select Case DS.GravityWallDistributionImpactApproachLEM


                            Case MOD_WallResults.ElementStrainDistributionApproaches.Standard_Piecewise_linear
                                For j = 0 To RT.RL(k).xp.GetUpperBound(0)

                                    P1.Y = RT.RL(k).yp(j)
                                    P1.X = RT.RL(k).xp(j)
                                    If P1.Y > Zstr Then Continue For
                                    ' Find_iAtEL matches the point to a wall node so that node's
                                    ' nPoissonJ can be used; a negative index falls back to node
                                    ' 0.
                                    Dim jj = MOD_Walls.Find_iAtEL(MyW.RES.EL, P1.Y)
                                    '##############################
                                    tYieldI_Fac = MyW.nPoissonJ(Math.Max(jj, 0))
                                    tyieldJ = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, False, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                                    RT.RL(k).qx(j, MyN) += tyieldJ
                                Next j
                            ' No layer load is added under this approach.
                            Case MOD_WallResults.ElementStrainDistributionApproaches.SimpleEquivalence_toLoads_AtNodes

                                'FLOWMETHOD
                            End Select
                        End If

                    End If
                Next
            End If
        Next i

        '---------------BEARING PRESSURE SURCHARGES-------------------

        QBearing.X1 = R.x(0)
        QBearing.X2 = R.x(0) + R.B
        QBearing.Q(MyN).Z1 = R.y(0)
        QBearing.Q(MyN).Z2 = R.y(0)
        QBearing.Q(MyN).qZ1 = 0.0#
        QBearing.Q(MyN).qZ2 = 0.0#


        tYieldI = R.tBase(MyN)
        tYieldI = tYieldI / R.B
        tyieldJ = tYieldI
        ' Because the second test is > MyWi.X, every base position falls into exactly one of the
        ' two branches.
        If QBearing.x(0) <= MyWi.X Then
            Xstr = MyW.RES.x
            istr = Stg.SurfaceL.GetUpperBound(0)
            Zstr = Stg.SurfaceL(istr).Y    'BEARING SURFACE
            FlowZero = 1.0#
            tYieldI = tYieldI * FlowZero
        ElseIf QBearing.x(0) > MyWi.X Then
            Xstr = MyWi.X + MyWi.W
            istr = 0
            Zstr = Stg.SurfaceR(0).Y    'BEARING SURFACE
            FlowZero = 1.0#
            tYieldI = tYieldI * FlowZero * -1.0#
        End If

        Dim flownegative As Boolean = False
        Select Case Windex
            Case 0
                If DS.Staging(1).S(MyN).DR_Side <= 0 Then
                    flownegative = True
                End If
            Case 1
                If DS.Staging(0).S(MyN).DR_Side <= 0 Then
                    flownegative = True
                End If
        End Select

        ' Same trapezoid split as in the first overload, driven by R's qMax and qMin for stage
        ' MyN.
        If R.MyResults.qMax(MyN) > 0.0# Then
            If flownegative = True Then

                'flow from the right
                tYieldI = tYieldI * 2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
                tyieldJ = tyieldJ * 2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
            Else
                'flow from the left
                tyieldJ = tyieldJ * 2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))
                tYieldI = tYieldI * 2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN))

            End If
            Debug.Print("TYIELDIANDJ" & tYieldI.ToString() & " " & tyieldJ.ToString())
        End If
        QBearing.Q(MyN).qX1 = tYieldI
        QBearing.Q(MyN).qX2 = tyieldJ

        P1.X = Xstr

        QBearing.IsSurface = True
        bsurf = QBearing.IsSurface
        Select Case DS.BaseShearDistributionApproach


        Case MOD_WallResults.ElementStrainDistributionApproaches.Standard_Piecewise_linear
            ' BearingSide keeps the value from the last layer that passed the check above, or 0 if
            ' none did. Every matching RT point at or below Zstr receives the base-shear strip
            ' stress.
            For j = 0 To RT.RL.GetUpperBound(0)
                If RT.RL(j).xp IsNot Nothing AndAlso RT.RL(j).IsAtBot(0) = False Then
                    If RT.RL(j).xDir(0) = BearingSide Then
                        For k = 0 To RT.RL(j).xp.GetUpperBound(0)

                            P1.Y = RT.RL(j).yp(k)
                            P1.X = RT.RL(j).xp(k)
                            If P1.Y > Zstr Then Continue For

                            '##############################
                            Dim jj = Find_iAtEL(MyW.RES.EL, P1.Y)
                            If jj >= 0 Then
                                tYieldI_Fac = MyW.nPoissonJ(jj)
                            Else
                                tYieldI_Fac = MyW.nPoissonJ(0)
                            End If

                            tYieldI = FlowZero * MOD_DeepCalculator.DeepCalculatorSimple.SH_StripLoad(QBearing, MyN, P1, tYieldI_Fac, bsurf, Stg, MyWi, DS, Nothing, QBearing.CutOffAboveElevation, P3, 0) * PerpMulFac
                            RT.RL(j).qx(k, MyN) += tYieldI
                        Next
                    End If
                End If

            Next



        Case MOD_WallResults.ElementStrainDistributionApproaches.SimpleEquivalence_toLoads_AtNodes
            ' Scans down from the top index for a layer whose first point is not at the bottom,
            ' then takes the layer one index before it. If no such layer is found, iLayer stays at
            ' the upper bound.
            Dim iLayer As Integer = RT.RL.GetUpperBound(0)
            For iScan = iLayer To 0 Step -1
                If RT.RL(iScan).IsAtBot IsNot Nothing Then
                    If RT.RL(iScan).IsAtBot(0) = False Then
                        iLayer = iScan - 1
                        Exit For
                    End If
                End If

            Next
            ' When drside is zero or less, the friction is read at point np of that layer;
            ' otherwise it is read at point 0. QB is π/4 plus half of that frj.
            If drside <= 0 Then
                istr = RT.RL(iLayer).np
            Else
                istr = 0
            End If
            Dim QB = 0.7853981633974483 + 0.5 * RT.RL(iLayer).frj(istr)

            ' This call receives MyST2 rather than the local Stg, and DS.MyWall(Windex) rather
            ' than MyWi.
            Call RT_Wall_PlaceHorizontalTractionSurchargeTriangleApproach(MyN, RT, MyST2, QBearing, drside, QB, DS.MyWall(Windex))
        End Select

    End Sub

End Module
