' Checks bearing under an MSE block behind a wall for one stage, and writes each intermediate
' value to the XML report as it goes. It builds an inclined edge line down from the top of the
' block and a horizontal base line out to the furthest MSE support. It then sums factored
' horizontal driving forces and moments about the wall bottom elevation: earth, net water,
' surcharges, earthquake, line loads and footings. It also sums the resisting vertical forces and
' moments: weight on both lines, wall friction, line loads and external supports. The net moment
' over the total vertical force places the resultant, which sets eccentricity, effective width and
' load inclination for the ultimate bearing stress routine. The result is ultimate stress over
' maximum base stress, and both lines are stored on the wall results for the stage.
Option Explicit On
Imports HelixPile.MODGEN
Imports HelixPile.Mod_Math
Imports HelixPile.MODFOOTINGS
Imports GMap.NET.WindowsForms
Imports GMap.NET
Imports DeepExLinkCsharp
Imports correlationControl
Imports HelixPile.MOD_StripSurcharges
Imports Elegant.Ui.Common
Imports System.Windows.Forms
Imports ZedGraph
Imports SAP2000v1
Imports ETABSv1
Imports CBIOS4NET
Imports DeepEx2
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.Numerics
Imports dxSectionTriangulator
Imports Triangle
Imports GeometryLibNet
Imports HelixPile.MOD_Seismic
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraReports.Expressions
Imports DevExpress.XtraReports.UI
Imports System.Drawing

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple

#Region "MSE bearing capacity"

        ''' <summary>
        ''' Returns -1 when the wall has no MSE-type supports for this stage and side. It returns 0
        ''' for an unstable block, a zero effective width, a NaN capacity or a non-positive ratio,
        ''' and 100 when the base stress routine gives no positive stress. Otherwise it returns
        ''' ultimate over maximum base stress. FS_ROT is written as a by-reference output after the
        ''' moment sums, so the -1 exit leaves it as the caller passed it.
        ''' </summary>
        Public Shared Function MSE_BearingCapacityCheck(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyI As ProjectInformation, ByRef ST As Stage, ByRef Windex As Integer, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef GWT As GroundWaterStageData, ByRef Wres As WallResults, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef MyXML As MyXML_Result, ByRef FS_ROT As Double) As Double
            'check to see if this applicatioin is working
            Dim WallsWithMSE = New List(Of Integer) From {8, 9, 10}
            ' Support kinds 8, 9 and 10 count as MSE reinforcement here. The list found for this
            ' wall, stage and side decides the early exit, and its last entry later fixes the far
            ' end of the base line.
            Dim L1 = New List(Of Integer)
            L1 = DS.ReturnSupportList(Windex, WallsWithMSE, MyN, True, True, DR_SIDE)
            If L1.Count = 0 Then
                Return -1
            End If

            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("MSE Wall Bearing Check for wall " & Windex & " and stage " & MyN)
            Dim d As RT_Line
            ' The edge line is built with the flag False. The loop below reads its points xp and
            ' yp, the soil values fri, frj, ci and cj, the segment angles an and the vertical
            ' stresses sve for stage MyN.
            d = MSE_SetRlineAtEdge(MyN, DS, MyI, ST, Windex, DR_SIDE, P3, MySoils, tempUserCode, GWT, Wres, SoilCase1, UseStandardFactorB, StandardFactor, False)

            ArraySetVal(d.xDir, -DR_SIDE)
            Dim elbot As Double
            elbot = ST.WallBottomActive
            ' Wall axis angle in radians. Within this function it is used only by the surcharge
            ' pressure call at each edge point.
            Dim aAngle As Double = DS.AngleFromY * Math.PI / 180
            Dim y As Double
            y = d.xp(0)
            Y_SurfaceGeneral(MyN, y, DS, P3)
            Dim LeftSide As Boolean = True
            ' A positive DR_SIDE takes the surface angle from the right ground surface; zero or
            ' negative takes it from the left.
            If DR_SIDE > 0 Then LeftSide = False
            Dim lsur As Double = SurfaceAngle_AtX(MyN, DS.MyWall(Windex), ST, LeftSide, y, P3)

            ' Report values are rounded two places finer than the project rounding setting.
            Dim RoundF As Integer = MyI.RoundF + 2
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "sur", Math.Round(Mod_Math.DEG(lsur), 3), " deg. surface angle (or averaged)")


            Dim k As Integer = 1
            ' k is -1 only when DR_SIDE equals 1 and +1 otherwise. It is the side sign handed to
            ' the surcharge and water force routines.
            If DR_SIDE = 1 Then
                k = -1
            End If
            ' With m = -1, the clip after the surcharge call reduces to Max(qx, 0), so negative
            ' surcharge pressures count as zero.
            Dim m As Double = -1

            Dim KaiList As New List(Of Double)
            Dim KajList As New List(Of Double)
            Dim DeldxList As New List(Of Double)
            Dim DeldxjList As New List(Of Double)

            'set deldx lists
            Dim UiSVE(d.np, MyN) As Double 'earth vertical pressure 
            Dim UjSVE(d.np, MyN) As Double 'earth vertical pressure 
            Dim sxFlag As Boolean
            For ip = 0 To d.np
                ' When ST.UseWallFRA is off, both deltas are zero. Coulomb Ka then has no wall
                ' friction, and the vertical friction stresses below are skipped.
                If ST.UseWallFRA Then DeldxList.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), d.fri(ip))) Else DeldxList.Add(0)
                If ST.UseWallFRA Then DeldxjList.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), d.frj(ip))) Else DeldxjList.Add(0)

                Dim xtest As Double
                xtest = d.xp(0)
                ' xtest is the same for every point: the top x of the edge line, capped at the
                ' last left-surface point when DR_SIDE <= 0 and raised to the first right-surface
                ' point otherwise.
                If DR_SIDE <= 0 Then
                    xtest = Math.Min(xtest, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X)
                Else
                    xtest = Math.Max(xtest, ST.SurfaceR(0).X)
                End If

                Dim x2surcheck As Double
                ' The averaging window reaches half the depth below the top point, and at least
                ' 0.05, towards the DR_SIDE direction. For example, a depth of 4 with DR_SIDE = -1
                ' spans from xtest to xtest - 2.
                x2surcheck = xtest + DR_SIDE * 0.5 * Math.Max(Math.Abs(d.yp(0) - d.yp(ip)), 0.1)
                Dim Delx_ As Double
                ' Averaging step is the depth divided by the point index, with index 0 treated as
                ' 1. For example, a depth of 4 at ip = 4 gives a step of 1.
                Delx_ = Math.Abs(d.yp(0) - d.yp(ip)) / Math.Max(ip, 1)


                Dim ALX As Double
                ' ALX is the mean ground slope over the window. Deeper points therefore average
                ' over a wider stretch of surface behind the edge.
                ALX = AverageSurfaceAngle_X1X2(MyN, xtest, x2surcheck, ST, DS.Staging(Windex).MyWall, P3, Delx_)

                KaiList.Add(Coulomb_Ka(d.fri(ip), d.an(ip), ALX, DeldxList(ip), True, True))
                Dim ipP1 As Integer
                ipP1 = Math.Min(ip + 1, d.np)
                ' The j side of point ip uses the angle of the next segment, ipP1. At the last
                ' point, ipP1 is held at np so the index stays in range.
                KajList.Add(Coulomb_Ka(d.frj(ip), d.an(ipP1), ALX, DeldxjList(ip), True, True))
                ' Active stress is sve*Ka minus 2c*sqrt(Ka), floored at zero so cohesion cannot
                ' give tension. For example, sve = 100, Ka = 0.3 and c = 5 give 30 - 5.48 = 24.52.
                d.sxi(ip, MyN) = Math.Max(d.sve(ip, MyN) * KaiList(ip) - 2 * d.ci(ip) * Math.Sqrt(KaiList(ip)), 0)
                d.sxj(ip, MyN) = Math.Max(d.sve(ip, MyN) * KajList(ip) - 2 * d.cj(ip) * Math.Sqrt(KajList(ip)), 0)
                ' Vertical stress carried by wall friction is sx*cos(an - delta)/sin(an - delta).
                ' For example, sx = 20 with an - delta = 60 degrees gives 20 * 0.577 = 11.55.
                If DeldxList(ip) <> 0 Then UiSVE(ip, MyN) = d.sxi(ip, MyN) * Math.Cos(d.an(ip) - DeldxList(ip)) / Math.Sin(d.an(ip) - DeldxList(ip))
                If DeldxjList(ip) <> 0 Then UjSVE(ip, MyN) = d.sxj(ip, MyN) * Math.Cos(d.an(ipP1) - DeldxjList(ip)) / Math.Sin(d.an(ipP1) - DeldxjList(ip))

                Dim nex As Integer
                nex = Windex
                ' nex picks the staging entry of the wall found at this point's x: the first
                ' listed for DR_SIDE <= 0, the last listed otherwise. If no wall is found, it
                ' stays at Windex.
                If DS.GetNumberOfWalls > 0 Then
                    Dim TestIWLIST = DS.ListOfWallsAtX(d.xp(ip), MyN)
                    If TestIWLIST IsNot Nothing AndAlso TestIWLIST.Count > 0 Then
                        If DR_SIDE <= 0 Then
                            nex = TestIWLIST(0)
                        Else
                            nex = TestIWLIST(TestIWLIST.Count - 1)
                        End If
                    End If
                End If

                'use any wall surcharges that might be at base of this stage at a lower priority level
                d.qx(ip, MyN) = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, d.xp(ip), DS.MyWall(Windex).Y, d.yp(ip), d.v(ip), DS.Staging(nex).S(MyN), Wres, DS, k, aAngle, tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, sxFlag, P3, 0)
                ' Negative surcharge pressures are dropped by this clip.
                d.qx(ip, MyN) = Math.Max(-d.qx(ip, MyN) * m, 0)
            Next

            Dim ymax As Double
            ' ymax is the elevation of the last edge point, so all three integrations below cover
            ' the full edge line.
            ymax = d.yp(d.yp.GetUpperBound(0))
            Dim msoil As Double = 0
            Dim mmwater As Double = 0
            Dim MX_OverBurden_StagingMSE As Double = 0
            Dim fxsoil As Double
            ' The three integrations share the same limits and the reference level elbot. Each
            ' returns a force, and its fifth argument comes back as the moment reported below.
            fxsoil = MSE_RTline_FX_MOM_FromValues(d, MyN, 0, ymax, msoil, elbot, d.sxi, d.sxj)
            Dim fxwater As Double
            fxwater = MSE_RTline_FX_MOM_FromValues(d, MyN, 0, ymax, mmwater, elbot, d.up)
            Dim fxbuilding As Double
            fxbuilding = MSE_RTline_FX_MOM_FromValues(d, MyN, 0, ymax, MX_OverBurden_StagingMSE, elbot, d.qx)
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.soil", Math.Round(fxsoil, RoundF), MyI.UnitWL & " unfactored hor. soil force")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.water", Math.Round(fxwater, RoundF), MyI.UnitWL & " unfactored hor. water force")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.surch", Math.Round(fxbuilding, RoundF), MyI.UnitWL & " factored surface force (pressures)")

            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "h.soil", Math.Round(msoil, RoundF), MyI.UnitM & " unfactored hor. soil moment")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "h.water", Math.Round(mmwater, RoundF), MyI.UnitM & " unfactored hor. water moment")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "h.surch", Math.Round(MX_OverBurden_StagingMSE, RoundF), MyI.UnitM & " factored surface moment (pressures)")

            'LOAD FAC ACTIVE
            Dim LoadFactorA As Double
            ' The active earth load factor defaults to F_DriveEarth; a custom active factor
            ' replaces it when enabled.
            LoadFactorA = tempUserCode.S(0).F_DriveEarth
            If tempUserCode.S(0).UseCustomFS_DriveActive Then
                LoadFactorA = tempUserCode.S(0).FS_DriveActive
                MyXML.Add_SimpleEqual("LF", "h.soil", Math.Round(LoadFactorA, 3), " load factor from active earth pressure factors")
            Else
                MyXML.Add_SimpleEqual("LF", "h.soil", Math.Round(LoadFactorA, 3), " load factor from driving earth pressures")
            End If

            'Water Pressures on planes
            Dim index1 As Integer
            Dim wlides As Double
            Dim wmoms As Double

            'side bearing resisting
            index1 = Find_iAtEL(Wres.RES.EL, elbot)
            wlides = WaterForceOnWallSide(Wres, MyN, 0, index1, False, k, False, elbot)
            wmoms = WaterMomentOnWallSide(Wres, MyN, 0, index1, False, k, False, elbot, elbot)
            MyXML.Add_SimpleEqual("F", "res.water", Math.Round(wlides, RoundF), MyI.UnitWL & " resisting water force")
            MyXML.Add_SimpleEqual("M", "res.water", Math.Round(wmoms, RoundF), MyI.UnitM & " resisting water moment")


            'ADD ANY DRIVING EARTHQUAKE RESULT
            Dim EQx As Double
            Dim EQy As Double
            Dim LFeq As String = ""
            ' Earthquake terms are added only when the stage uses EQ and the earthquake load
            ' factor is non-zero; otherwise EQx and EQy stay 0.
            If ST.EQ_Use Then
                If tempUserCode.S(0).F_EQ <> 0 Then
                    Dim xave As Double
                    ' The slope for the seismic thrust is averaged from the top of the edge over
                    ' 0.66 times its height. For example, a height of 6 with np = 12 reaches 3.96
                    ' with a step of 2 * 3.96 / 12 = 0.66.
                    xave = d.xp(0) + DR_SIDE * 0.66 * Math.Abs(d.yp(0) - d.yp(d.np))
                    Dim D_X As Double
                    D_X = 2 * Math.Abs(xave - d.xp(0)) / d.np
                    Dim aveAVEangle As Double
                    aveAVEangle = AverageSurfaceAngle_X1X2(MyN, d.xp(0), xave, ST, DS.Staging(Windex).MyWall, P3, D_X)
                    EQx = SeismicWallResultCalculator.CALC_EQ_R_MononobeEC8_RT_LINE(MyN, DR_SIDE, d, ST, DS.Staging(Windex).Water, DS.ProjectInfo,
                                                         ST.EQ_kFlag, aveAVEangle, LFeq, vbTab, False, Nothing, DS.Staging(Windex).MyWall, MySoils)
                    ' The returned force is discarded because EQx already holds it; only the
                    ' moment of d.EQx about elbot is kept, in EQy.
                    MSE_RTline_FX_MOM_FromValues(d, MyN, 0, ymax, EQy, elbot, d.EQx)
                    MyXML.Add_SimpleEqual("F", "h.EQ", Math.Round(EQx, RoundF), MyI.UnitWL & " driving earthquake force")
                    MyXML.Add_SimpleEqual("LF", "EQ", Math.Round(tempUserCode.S(0).F_EQ, 3), " load factor for earthquake")
                End If

            End If

            MyXML.Add_SimpleEqual("LF", "water", Math.Round(tempUserCode.S(0).F_WaterDR, 3), " load factor for water")
            MyXML.Add_TwoParameterSubtract("F", "water.net", GREEK_Sigma_CAP & ".F", "h.water", "F", "res.water", Math.Round(fxwater - wlides, RoundF), " net driving water force")
            MyXML.Add_TwoParameterSubtract("M", "water.net", GREEK_Sigma_CAP & ".M", "h.water", "M", "res.water", Math.Round(mmwater - wmoms, RoundF), " net driving water moment")


            Dim UXT As Double
            ' Factored driving force. For example, soil 100 with LF 1.5, net water 20 with water
            ' factor 1, surcharge 10 and no EQ give 150 + 20 + 10 = 180. The surcharge enters
            ' unfactored here because it is reported as already factored.
            UXT = fxsoil * LoadFactorA + (fxwater - wlides) * tempUserCode.S(0).F_WaterDR + fxbuilding + EQx * tempUserCode.S(0).F_EQ

            Dim mxt As Double
            ' Driving moment follows the same pattern as UXT, with EQy as the earthquake moment.
            mxt = msoil * LoadFactorA + (mmwater - wmoms) * tempUserCode.S(0).F_WaterDR + MX_OverBurden_StagingMSE + EQy * tempUserCode.S(0).F_EQ

            MyXML.Add_FourParameterAdd(GREEK_Sigma_CAP & ".F", "x",
                            "LF.soil " & GREEK_Sigma_CAP & ".F", "h.soil", "", "+", "LF.water " & GREEK_Sigma_CAP & ".F",
                            "water.net", "", "+", GREEK_Sigma_CAP & ".F", "h.surch", "", "+", "LF.eq F", "h.eq", "", Math.Round(UXT, RoundF), MyI.UnitWL)

            MyXML.Add_FourParameterAdd(GREEK_Sigma_CAP & ".M", "x", "LF.soil " & GREEK_Sigma_CAP & ".M", "h.soil", "", "+",
            "LF.water " & GREEK_Sigma_CAP & ".M", "water.net", "", "+", GREEK_Sigma_CAP & ".M", "h.surch", "", "+", "LF.eq M", "h.eq", "", Math.Round(mxt, RoundF), MyI.UnitM)

            'CALCULATE RESISTING FRICTION SIDES
            Dim iAtSupport As Integer
            ' The last MSE support in the list marks the far end of the base line and is the point
            ' about which the friction moment is taken.
            iAtSupport = L1.Count - 1

            'get resisting friction force in vertical direction
            Dim Ufric As Double
            Dim Imad As Double = 0
            ' Vertical friction stresses from both sides of the edge are integrated. Imad receives
            ' their moment about the support x and is made positive below, so it always adds to
            ' resistance.
            Ufric = MSE_RTline_FY_MOM_FromValues(d, MyN, 0, ymax, Imad, DS.Supports(L1(iAtSupport)).X, UiSVE, UjSVE)

            Imad = Math.Abs(Imad)

            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "v.res.friction", Math.Round(Ufric, RoundF), " total vertical friction resistance at MSE edge")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "v.res.friction", Math.Round(Imad, RoundF), " total vertical friction moment resistance at MSE edge")

            'now calculate base line
            Dim Rbase As RT_Line
            Rbase = New RT_Line()
            Dim xs As Double, xe As Double, dxin As Double
            ' The base runs from the bottom of the edge line to the far support. nip is the number
            ' of mesh steps along it, at least 1; for example, 5 over a mesh of 0.5 gives 10.
            xs = d.xp(d.np)
            xe = Math.Abs(DS.Supports(L1(iAtSupport)).X - xs)
            dxin = DS.PARATIE_Mesh
            Dim nip As Integer
            nip = CInt(Math.Max(xe / dxin, 1))
            Rbase = MSE_SetBaseRTline(MyN, DS.Supports(L1(iAtSupport)).X, xs, dxin, ymax, MySoils, DS, Windex, ST, GWT, tempUserCode, P3, Wres, DR_SIDE)
            ' Every base point is flagged as lying at the bottom of the block.
            ArraySetVal(Rbase.IsAtBot, True)

            Dim EQDeltaHorizontalDrivingForce As Double = 0
            Dim EQDeltaVerticalResistingForce As Double = 0
            Dim EQDeltaHorizontalDrivingAboutToeMoment As Double = 0

            'FS calculation with Vertical EQ
            If EQx <> 0 Then
                Dim s1 As New SlidingSurface
                Dim SurfaceLine As New SurfaceLine
                Dim s As Integer = -1
                ' For DR_SIDE <= 0 the polygon follows the edge line from its top, keeping only
                ' points that move further in +x.
                If DR_SIDE <= 0 Then
                    SurfaceLine.AddPoint(d.xp(0), d.yp(0))
                    s += 1
                    For i = 1 To d.xp.GetUpperBound(0)
                        If d.xp(i) > SurfaceLine.PT(s).X Then
                            s += 1
                            SurfaceLine.AddPoint(d.xp(i), d.yp(i))
                        End If
                    Next
                    ' The last kept edge point is dropped to base elevation, and the far base end
                    ' is added at the same elevation. This closes the block outline along the
                    ' base.
                    s = SurfaceLine.PT.GetUpperBound(0)
                    SurfaceLine.PT(s).Y = Rbase.yp(0)
                    SurfaceLine.AddPoint(Math.Max(Rbase.xp(0), Rbase.xp(nip)), Rbase.yp(0))
                Else
                    ' For DR_SIDE > 0 the polygon starts with the two base ends, ordered by x. The
                    ' edge points are then added in reverse order, again only while x keeps
                    ' increasing.
                    SurfaceLine.PT = New Dpoint(1) {}
                    SurfaceLine.PT(0).X = Math.Min(Rbase.xp(0), Rbase.xp(nip))
                    SurfaceLine.PT(1).X = Math.Max(Rbase.xp(0), Rbase.xp(nip))
                    SurfaceLine.PT(0).Y = Rbase.yp(0)
                    SurfaceLine.PT(1).Y = Rbase.yp(0)
                    s = 1
                    For i = d.xp.GetUpperBound(0) - 1 To 0 Step -1
                        If d.xp(i) > SurfaceLine.PT(s).X Then
                            s += 1
                            SurfaceLine.AddPoint(d.xp(i), d.yp(i))
                        End If
                    Next
                End If
                Dim slop As SlopePoint = Nothing
                'GET SOIL LAYERS
                Dim SGSX As Double()
                Dim SGSY As Double()
                SlidingSurface.SetGroundSurfaceArray(MyN, DS, SGSX, SGSY, True)

                'Get EQ multiplies
                Dim B1 As New Boring(False, False)
                MOD_3D_Project.Project3D.Borings(DS.BoringIndex).CopyTo(B1, False, False)

                ' Slices are limited to the block outline in SurfaceLine. The three sums below
                ' give horizontal seismic force, upward seismic force and the change in base
                ' shear.
                s1.SetSlicesCustomLimits(MyN, DR_SIDE, DS, B1, MySoils, DS.SlopeSR(0), slop, 5, Windex, tempUserCode, False, SGSX, SGSY, DS.UseCustomLineMode, SurfaceLine, False, False, 0.5, True, P3, False)
                Dim EQbaseFORCEonSOIL As Double = s1.SumSliceHorizontalSeismicForce()
                Dim EQbaseReductionVertical As Double = s1.SumSliceUpSeismicForce()

                MyXML.Add_SimpleEqual("F", "h.eq.mass.sls", Math.Round(EQbaseFORCEonSOIL, RoundF), " soil mass horizontal acceleration")
                MyXML.Add_SimpleEqual("t", "h.red.eq.mass.sls", Math.Round(EQbaseReductionVertical, RoundF), " reduction in base friction due to vertical EQ acceleration")
                ' Each slice sum is multiplied by the earthquake load factor before it is used.
                EQDeltaHorizontalDrivingForce = EQbaseFORCEonSOIL * tempUserCode.S(0).F_EQ
                EQDeltaVerticalResistingForce = EQbaseReductionVertical * tempUserCode.S(0).F_EQ
                EQDeltaHorizontalDrivingAboutToeMoment = s1.SumSliceSeismicBaseShearChangeOnFrictionHorizontal * tempUserCode.S(0).F_EQ

                'adding required factors

                MyXML.Add_TwoParameterMultiply("F", "h.eq.mass", "LF", "EQ", "F", "h.eq.mass.sls", Math.Round(EQDeltaHorizontalDrivingForce, RoundF), MyI.UnitWL)
                MyXML.Add_TwoParameterMultiply("t", "h.red.eq.mass", "LF", "EQ", "t", "h.red.eq.mass.sls", Math.Round(EQDeltaVerticalResistingForce, RoundF), MyI.UnitWL)
                ' The horizontal inertia of the block mass adds directly to the driving force.
                UXT += EQDeltaHorizontalDrivingForce
                MyXML.Add_TwoParameterAdd(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "F", "h.eq.mass", Math.Round(UXT, RoundF), MyI.UnitWL)
                Dim Xbase As Double


                'get overturning about toe eq moment at point if mid frontal slice line
                If DR_SIDE <= 0 Then
                    ' The seismic moment is taken about the polygon end on the far side from the
                    ' start of the walk: the last point for DR_SIDE <= 0, the first otherwise. It
                    ' is written to the report.
                    Xbase = s1.MX_SeismicAboutPT(SurfaceLine.PT(SurfaceLine.PT.GetUpperBound(0)), DR_SIDE)
                Else
                    Xbase = s1.MX_SeismicAboutPT(SurfaceLine.PT(0), DR_SIDE)
                End If
                MyXML.Add_SimpleEqual("M", "eq.soil.mass", Math.Round(Xbase, RoundF), MyI.UnitM & " overturning EQ moment about base point due to MSE soil mass")
            End If

            'this is worthless as the base line does not immediately start at the bottom of the wall
            'It will have to be calculated usinfg a horizontal midlle plane that is above or below the
            'bottom of the wall, depending on the slope direction backfill.

            'add sliding during and water then build up the x and the m 
            Dim IsLeftside As Boolean = False
            ' Surcharges are passed to both lines before the base sums, which read qy and QLy.
            MSE_PassSurchargesToRTline(d, MyN, ST, DS.MyWall(Windex), DS, P3, 1, Wres, Windex, GWT, MySoils, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, False, DR_SIDE, IsLeftside)
            MSE_PassSurchargesToRTline(Rbase, MyN, ST, DS.MyWall(Windex), DS, P3, 1, Wres, Windex, GWT, MySoils, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, False, DR_SIDE, IsLeftside)

            'not considering any external surface stresses for the time being
            Dim MresB As Double = 0
            Dim Wnet As Double = 0
            ' Line load at the first base point, converted to friction resistance through tan of
            ' its friction angle.
            Wnet += Rbase.QLy(0, MyN) * Math.Tan(Rbase.fri(0))

            For ip = 1 To Rbase.np
                Dim x As Double
                x = Math.Abs(Rbase.xp(ip) - Rbase.xp(ip - 1))
                ' Cohesion over each base segment by the trapezoid rule. For example, a length of
                ' 1 with c = 5 at both ends adds 5.
                Wnet += x * 0.5 * (Rbase.cj(ip - 1) + Rbase.ci(ip))

                ' Friction over the segment by the trapezoid rule, using vertical stress plus
                ' surcharge floored at zero. For example, 100 and 110 with tan 30 degrees over a
                ' length of 1 give 60.6.
                Wnet += 0.5 * x * (Math.Tan(Rbase.frj(ip - 1)) * Math.Max(Rbase.sve(ip - 1, MyN) + Rbase.qy(ip - 1, MyN), 0) + Math.Tan(Rbase.fri(ip)) * Math.Max(Rbase.sve(ip, MyN) + Rbase.qy(ip, MyN), 0))
                Wnet += Rbase.QLy(ip, MyN) * Math.Tan(Rbase.fri(ip))
                If Rbase.QLy(ip, MyN) <> 0 Then MyXML.Add_SimpleEqual("Base resistance increase due to line load Q", "ly", Math.Round(Rbase.QLy(ip, MyN), RoundF + 1), MyI.UnitWL & " at x=" & Math.Round(Rbase.xp(ip), 3))
            Next

            ' Base sliding resistance is reduced by the resistance factor F_RES.
            Wnet *= 1 / tempUserCode.S(0).F_RES
            MyXML.Add_FractionSimple("t", "base", "", "t", "base", "", "", "FS", "sliding", "", "", Math.Round(Wnet, RoundF), MyI.UnitWL + " ")
            ' The factored base shear change from the slices is added after the division, so it is
            ' not reduced by F_RES.
            Wnet += EQDeltaHorizontalDrivingAboutToeMoment
            If EQDeltaHorizontalDrivingAboutToeMoment <> 0 Then
                MyXML.Add_TwoParameterAdd("t", "base", "t", "base", "t", "h.red.eq.mass", Math.Round(Wnet, RoundF), MyI.UnitWL & " adjusted for vertical eq. base shear")
            End If


            Dim LdeadFsliding As Double = 0
            Dim LFdead As Double = 1
            If tempUserCode.S(0).UseCustomGravityWallFactors = False Then
                LFdead = tempUserCode.S(0).F_LP
                MyXML.Add_SimpleEqual("LF", "LP", Math.Round(LFdead, 3), " load factor on soil weight for bearing check")
            Else
                LFdead = tempUserCode.S(0).F_gBackFill_Bearing
                MyXML.Add_SimpleEqual("LF", "gBackfillB", Math.Round(LFdead, 3), " load factor on soil weight for bearing check")
            End If
            ' The dead load factor is never allowed below 1.
            LFdead = Math.Max(LFdead, 1)

            'Add dead overburden resistance
            MyXML.Add_SimpleText("Calculate resising moments and loads from base and edge lines of MSE mass:")
            If LFdead > 1 Then MyXML.Add_SimpleText("Following loads are factored with LF as shown above.")
            Dim VresB, VresEp1 As Double
            Dim MresEp1 As Double
            ' The second call adds the edge line onto the base totals already held in MresB and
            ' VresB. The edge share is therefore the difference from the saved base values.
            RT_LineCalculateWnetAndMoments(Rbase, MyN, Rbase.xp(0), MresB, VresB, LFdead)
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "F", "v.res.base", Math.Round(VresB, RoundF), MyI.UnitWDL & " resisting force on base line")
            MyXML.Add_SimpleEqual("M", "res.w.base", Math.Round(MresB, RoundF), MyI.UnitM & " resisting moment on base line")

            VresEp1 = VresB
            MresEp1 = MresB
            RT_LineCalculateWnetAndMoments(d, MyN, Rbase.xp(0), MresB, VresB, LFdead)
            VresEp1 = VresB - VresEp1
            MresEp1 = MresB - MresEp1
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "F", "v.res.edge", Math.Round(VresEp1, RoundF), MyI.UnitWDL & " resisting force on edge line")
            MyXML.Add_SimpleEqual("M", "res.w.edge", Math.Round(MresEp1, RoundF), MyI.UnitM & " resisting moment on edge line")

            'Add the values and obtain the sliding resistance and overburden moment for bearing
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "F", "v.res", Math.Round(VresB, RoundF), MyI.UnitWDL & " resisting force base and edge lines")
            MyXML.Add_SimpleEqual("M", "res.w", Math.Round(MresB, RoundF), MyI.UnitM & " resisting moment on base and edge lines")

            'CALCULATE RESISTING LOADS ON MSE MASS AND ADD TO MOMENT
            Dim ZLYREs As Double 'this includes the added load factors as well, as Qy are added in the code
            Dim dum As Double
            ' Both calls accumulate into dum and ZLYREs. Base moments are taken about the first
            ' base point and edge moments about the top edge point.
            RT_LineCalculateQYLinetForceAndMoments(Rbase, MyN, Rbase.xp(0), dum, ZLYREs)
            RT_LineCalculateQYLinetForceAndMoments(d, MyN, d.xp(0), dum, ZLYREs)
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "F", "v.res.QLy", Math.Round(ZLYREs, RoundF), MyI.UnitWDL & " resisting force due to vertical line loads within MSE mass")
            MyXML.Add_SimpleEqual("M", "res.QLy", Math.Round(dum, RoundF), MyI.UnitM & " resisting moments due to vertical line loads within MSE mass")
            'turn off Qy on RT Line as these are already calculated
            ArrayDouble_Multiply(Rbase.qy, -1)
            ArrayDouble_Multiply(d.qy, -1)
            ArrayDouble_Multiply(Rbase.QLy, -1)
            ArrayDouble_Multiply(d.QLy, -1)


            ' Resisting base moment is taken as a magnitude; the sign depends on the side.
            Mresb = Math.Abs(Mresb)

            'ADD DRIVING MOMENT AND FORCE FROM   Q ON RT LINE
            Dim Qdriving_LINE_Mom As Double = 0
            Dim LoadFactorNote As String = Nothing
            ' Only line loads active in this stage contribute.
            If DS.LineLoads.Count > 0 Then
                For i = 0 To DS.LineLoads.Count - 1
                    If DS.LineLoads(i).IsActive(MyN) Then

                        'Treat Horizontally Loaded walls, 
                        '   1- Add to driving force directly 
                        If DS.LineLoads(i).IsOnWall And DS.LineLoads(i).WallIndex = Windex Then
                            Dim factor As Double = LoadFactor_LineLoad(MyN, DS.LineLoads(i), i, DS, ST, tempUserCode, SoilCase1, LoadFactorNote,
                                                                       DR_SIDE, UseStandardFactorB, StandardFactor, vbTab)
                            Dim px_ As Double = factor * DS.LineLoads(i).Px(MyN) 'add factor for line testing
                            Dim dm_ As Double = 0.0

                            UXT += px_

                            MyXML.Add_ThreeParameterMerge(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "", "+", "", "LF", "load", "", "",
                                       Math.Round(DS.LineLoads(i).Px(MyN), RoundF), "", "", "", Math.Round(UXT, RoundF),
                                       " from line load on wall " & DS.LineLoads(i).name)
                            ' For example, a factored load of 12 at Z = 5 with elbot = 2 gives 36.
                            dm_ = px_ * (DS.LineLoads(i).Z(MyN) - elbot)
                            MyXML.Add_ThreeParameterAdd("M", "x.LL." & i, "LF", "load", "", "", "(" & Math.Round(DS.LineLoads(i).Px(MyN), RoundF) & MyI.UnitWL,
                                                    "", "", ")(", Math.Round(DS.LineLoads(i).Z(MyN), 3) & MyI.UnitL & " - " & Math.Round(elbot, 3) & MyI.UnitL & ")", "", "", Math.Round(dm_, RoundF), MyI.UnitM & " due to horizontal load on wall")

                            Qdriving_LINE_Mom += dm_
                            '2'LOADS OVER RT_line ARE IGNORED. LOADS UNDER IT MUST BE CONSIDERED BOTH FOR FORCE AND MOMENT.
                        ElseIf PointIsWithinMSElines(DS.LineLoads(i).X, DS.LineLoads(i).Z(MyN), d, Rbase, ST, DR_SIDE) Then
                            Dim factor As Double = LoadFactor_LineLoad(MyN, DS.LineLoads(i), i, DS, ST, tempUserCode, SoilCase1,
                        LoadFactorNote, DR_SIDE, UseStandardFactorB, StandardFactor, vbTab)
                            Dim px_ As Double = factor * DS.LineLoads(i).Px(MyN) 'add factor for line testing
                            UXT += px_
                            Dim dm_ As Double = 0.0

                            MyXML.Add_ThreeParameterMerge(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "", "+", "", "LF", "load", "", "",
                                       Math.Round(DS.LineLoads(i).Px(MyN), RoundF), "", "", "", Math.Round(UXT, RoundF), " from line load on wall " &
                                                          DS.LineLoads(i).name & " due to horizontal load in MSE mass")
                            dm_ = px_ * (DS.LineLoads(i).Z(MyN) - elbot)
                            Qdriving_LINE_Mom += dm_
                            MyXML.Add_ThreeParameterAdd("M", "x.LL." & i, "LF", "load", "", "", "(" & Math.Round(DS.LineLoads(i).Px(MyN), RoundF) & MyI.UnitWL,
                                                    "", "", ")(", Math.Round(DS.LineLoads(i).Z(MyN), 3) & MyI.UnitL & " - " & Math.Round(elbot, 3) & MyI.UnitL & ")", "", "", Math.Round(dm_, RoundF), MyI.UnitM & "due to horizontal load in MSE mass")

                            ' A downward or zero Pz resists unfactored, with the arm measured from
                            ' the top edge point. For example, Pz = 10 at 3 from it adds 30.
                            If DS.LineLoads(i).Pz(MyN) >= 0 Then
                                dm_ = DS.LineLoads(i).Pz(MyN) * Math.Abs(DS.LineLoads(i).X - d.xp(0))
                                MyXML.Add_ThreeParameterMerge("M", "res.LL." & i, "1", "", "", "", "(", Math.Round(DS.LineLoads(i).Pz(MyN), RoundF) & MyI.UnitWL & ")", "",
                                                    "", "", "(" & Math.Round(DS.LineLoads(i).X, 3) & MyI.UnitL & "-" & Math.Round(d.xp(0), 3) & MyI.UnitL & ")",
                                                    "", "", "", Math.Round(dm_, RoundF), MyI.UnitM & " due to vertical resisting load in MSE mass (LF=1)")

                                LdeadFsliding += dm_
                            Else
                                ' A negative Pz is factored and added to the driving moment with
                                ' its sign. For example, Pz = -10, factor 1.5 and arm 2 add -30.
                                dm_ = factor * DS.LineLoads(i).Pz(MyN) * Math.Abs(DS.LineLoads(i).X - d.xp(0))

                                Qdriving_LINE_Mom += factor * DS.LineLoads(i).Pz(MyN) * Math.Abs(DS.LineLoads(i).X - d.xp(0))
                                MyXML.Add_ThreeParameterMerge("M", "res.LL." & i, Math.Round(factor, 3), "", "", "", "(", Math.Round(DS.LineLoads(i).Pz(MyN), RoundF) & MyI.UnitWL & ")", "", "", "",
                                                    "(" & Math.Round(DS.LineLoads(i).X, 3) & MyI.UnitL & "-" & Math.Round(d.xp(0), 3) & MyI.UnitL & ")", "", "", "", Math.Round(dm_, RoundF), MyI.UnitM & " due to vertical overturning load in MSE mass (LF=1)")

                                'OVERTURNING FORCE INSIDE
                            End If

                        End If
                    End If
                Next
                MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "dr.LL", Math.Round(Qdriving_LINE_Mom, RoundF), MyI.UnitWL & " total overturning moment due to line loads")
                MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "res.LL", Math.Round(LdeadFsliding, RoundF), MyI.UnitWL & " total resisting moment due to line loads")

            End If

            'CALCULATE RESISTIVE LOADS AND MOMENTS ON BUILT IN SUPPORTS
            'get all external resisting supports
            Dim EXT_WALL_SUPPORT_LIST As New List(Of Integer)
            ' Support kind 0 is used for external supports such as tiebacks, found on this wall
            ' and side.
            WallsWithMSE.Clear()
            WallsWithMSE.Add(0)
            'get current stage load on free end
            EXT_WALL_SUPPORT_LIST = DS.ReturnSupportList(Windex, WallsWithMSE, MyN, True, True, DR_SIDE)


            Dim SUP_Rfh, SUP_Rfv, orm As Double
            Dim sumSupportRFX As Double = 0
            Dim sumSupportRFZ As Double = 0
            Dim ormsupext As Double = 0
            If EXT_WALL_SUPPORT_LIST IsNot Nothing Then
                If EXT_WALL_SUPPORT_LIST.Count > 0 Then
                    For Each Sindex As Integer In EXT_WALL_SUPPORT_LIST
                        ' Each support force is split by its angle. For example, Rf = 100 at 15
                        ' degrees gives 96.59 horizontal and 25.88 vertical; the cosine is taken
                        ' as a magnitude.
                        Dim Rf As Double = MSE_SoilMassBlock_ResistingForce(DS.Supports(Sindex), d, Rbase, MyN, DS, Windex, ST, DR_SIDE, MySoils, tempUserCode, LFeq, P3, False, 0)
                        SUP_Rfh = Rf * Math.Abs(Math.Cos(RAD(DS.Supports(Sindex).Angle)))
                        SUP_Rfv = Rf * Math.Sin(RAD(DS.Supports(Sindex).Angle))
                        MyXML.Add_SimpleEqual("F", "res.sup." & Sindex, Math.Round(Rf, RoundF), " resisting support force (tieback etc.)")

                        MyXML.Add_TwoParameterMultiply("F", "h.res.sup." & Sindex, "F", "res.sup.", "cos(" & Math.Round(DS.Supports(Sindex).Angle, 3) & ")", "", Math.Round(SUP_Rfh, RoundF), " resisting horizontal support force (tieback etc.)")
                        MyXML.Add_TwoParameterMultiply("F", "v.res.sup." & Sindex, "F", "res.sup.", "sin(" & Math.Round(DS.Supports(Sindex).Angle, 3) & ")", "", Math.Round(SUP_Rfv, RoundF), " resisting vertical support force (tieback etc.)")

                        sumSupportRFX += SUP_Rfh
                        sumSupportRFZ += SUP_Rfv

                        ' Support moment arm is the support elevation above elbot.
                        orm = SUP_Rfh * (DS.Supports(Sindex).Z - elbot)
                        MyXML.Add_ThreeParameterMerge("M", "x.res.sup" & Sindex, "F", "h.res.sup." & Sindex, "", "", "(", Math.Round(DS.Supports(Sindex).Z, 3) & MyI.UnitL, "", "", "-", Math.Round(elbot, 3) & MyI.UnitL, "", "", ")", Math.Round(orm, RoundF), MyI.UnitM & " due to external support")
                        ormsupext += orm
                    Next
                End If
            End If

            ' Horizontal support resistance is subtracted from the driving force.
            UXT += -sumSupportRFX
            If sumSupportRFX <> 0 Then MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "F", "h.res.supports.ext", Math.Round(sumSupportRFX, RoundF), MyI.UnitWL & " total external non MSE support resistance")

            If sumSupportRFX <> 0 Then
                MyXML.Add_TwoParameterSubtract(GREEK_Sigma_CAP & "F", "x.1", GREEK_Sigma_CAP & "M", "Fx", GREEK_Sigma_CAP & "F", "h.res.supports.ext", Math.Round(UXT, RoundF), MyI.UnitWL & " driving horizontal load")
            Else
                MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & "M", "fx.1", Math.Round(mxt, RoundF), MyI.UnitWL & " driving horizontal load calculated up to this point")
            End If

            'factored footing force
            Dim Mfooting As Double
            Dim FFx_Footing As Double
            Dim ffx_eq As Double = 0

            ' The function return goes into Mfooting, while FFx_Footing and ffx_eq come back by
            ' reference. Mfooting is added to the driving force and ffx_eq to the driving moment.
            Mfooting = MSE_FootingLoadFxComponentsWithinAndMoment(d, Rbase, DS, MyN, P3.Footings, DR_SIDE, ST, P3, Wres, tempUserCode, SoilCase1, UseStandardFactorB,
                                                                  StandardFactor, DS.Supports(L1(iAtSupport)).X, elbot, FFx_Footing, ffx_eq)


            MyXML.Add_SimpleEqual("F", "x.Footings", Math.Round(Mfooting, RoundF), MyI.UnitWL & " horizontal factored force due to 3D footings")
            MyXML.Add_SimpleEqual("M", "res.Footings", Math.Round(Mfooting, RoundF), MyI.UnitWL & " resisting factored moment force due to 3D footings")
            MyXML.Add_SimpleEqual("M", "dr.Footings", Math.Round(Mfooting, RoundF), MyI.UnitWL & " overturning factored moment force due to 3D footings")


            'res.tot
            'res.tot
            Dim miresv As Double = Mresb + Imad + LdeadFsliding + dum + ormsupext
            MyXML.Add_FiveParameterAdd(GREEK_Sigma_CAP & "M", "res.tot", "M", "res.w", "", "+", GREEK_Sigma_CAP & ".M", "v.res.friction",
                                       "", "+", GREEK_Sigma_CAP & ".M", "res.LL", "", "+", "M", "res.QLy",
                                       "", "+", GREEK_Sigma_CAP & "M", "res", "", Math.Round(miresv, RoundF), MyI.UnitWL & " resisting moment")

            'z.tot = res.w + Rbase.F + EQ.Fz
            Dim z_tot As Double = Nothing
            ' Total vertical force used as the normal reaction for arm, eccentricity and
            ' inclination.
            z_tot = (VresB + Ufric + EQDeltaVerticalResistingForce + ZLYREs)
            MyXML.Add_FourParameterAdd(GREEK_Sigma_CAP & "F", "z.tot", GREEK_Sigma_CAP & "M", "w.net", "", "+", GREEK_Sigma_CAP & ".F", "v.res.friction", "", "+", GREEK_Sigma_CAP & ".F", "EQ.z", "", "+", "F", "QLy", "", Math.Round(z_tot, RoundF), MyI.UnitWDL & " total vertical resisting force")

            'add line load and footing moments
            mxt += Qdriving_LINE_Mom
            mxt += ffx_eq 'effect of eq footings

            MyXML.Add_ThreeParameterAdd(GREEK_Sigma_CAP & "M", "fx.total", GREEK_Sigma_CAP & "M", "fx.1", "", "+", GREEK_Sigma_CAP & "M", "dr.LL", "", "+", GREEK_Sigma_CAP & "M", "dr.footings", "", Math.Round(mxt, RoundF), MyI.UnitM & " total driving moment")


            UXT += Mfooting

            If Mfooting <> 0 Then MyXML.Add_TwoParameterSubtract(GREEK_Sigma_CAP & "F", "x.1", GREEK_Sigma_CAP & ".F", "x.1", GREEK_Sigma_CAP & "F", "x.Footings", Math.Round(UXT, RoundF), MyI.UnitWL & " total driving horizontal load")

            Dim mtot As Double = miresv - mxt
            ' The rotational factor stays at 100 when the driving moment is zero.
            Dim SF As Double = 100
            If mxt <> 0 Then
                SF = Math.Abs(miresv) / Math.Abs(mxt)
                MyXML.Add_FractionSimple("FS", "rot", "M", "res.total", "M", "drive", Math.Round(SF, 3), " rotational FS for overall mass")
            End If

            FS_ROT = SF

            ' Arm of the resultant from the rotation point.
            Dim ArmTot As Double = mtot / z_tot
            MyXML.Add_TwoParameterSubtract("M", "net", GREEK_Sigma_CAP & "M", "res.total", GREEK_Sigma_CAP & "M", "fx.total", Math.Round(mtot, RoundF), MyI.UnitM & " net moment")

            MyXML.Add_FractionSimple("x", "react.arm", "", "M", "net", "", "", GREEK_Sigma_CAP & "F", "z.tot", "", "", Math.Round(ArmTot, 3), MyI.UnitL & " distance to equivalent reaction from rotation point")

            ' A negative arm means the driving moment exceeds resistance, and the check stops with
            ' 0.
            If ArmTot < 0 Then
                MyXML.Add_SimpleText("Negative arm calculated, MSE wall is unstable for overturning and bearing capacity cannot be calculated.")
                Return 0
            End If


            'Torsion Methods end here and the old method is entered
            'get extremes for base
            Dim xleft As Double
            Dim xRight As Double
            ' dxin is reused here as the plan length of the base.
            xleft = Math.Min(Rbase.xp(0), Rbase.xp(Rbase.np))
            xRight = Math.Max(Rbase.xp(0), Rbase.xp(Rbase.np))
            dxin = Math.Abs(xRight - xleft)
            Dim qstress As Double
            ' qdum is used below as the maximum base stress: a non-positive value ends the check,
            ' and otherwise it divides the ultimate stress.
            Dim qdum As Double = Calc_RT_Wall_BaseStressesOnRTLine(MyN, Rbase, DR_SIDE, mxt, miresv, z_tot, xleft, xRight, qstress, dxin, MyXML, DS.ProjectInfo)

            Dim reff As Double
            ' Reference point is the middle of the base.
            reff = 0.5 * (xRight + xleft)

            MyXML.Add_SimpleEqual("x", "r.eff", Math.Round(reff, 3), MyI.UnitL & " (at center of base stresses)")


            Dim Blength As Double = Math.Abs(xRight - xleft)
            MyXML.Add_TwoParameterAdd("B", "eff", "X", "bsr_FU", "X", "bsl_FU", Math.Round(Blength, 3), MyI.UnitL & " effective base length")
            If qdum <= 0 Then
                MyXML.Add_SimpleText("Negative bearing stress or zero manually set FS.mse.bearing= 100")
                Return 100
            End If
            Dim Path_U As New Boring(False, False)
            MOD_3D_Project.Project3D.Borings(DS.BoringIndex).CopyTo(Path_U, False, False)

            'adjust user code
            Dim mult As Double = z_tot

            Dim e As Double
            ' e = B/2 - arm. For example, B = 6 with mtot = 200 and z_tot = 100 gives an arm of 2
            ' and e = 1. An arm beyond B/2 makes e negative.
            e = Blength / 2 - mtot / mult
            MyXML.Add_OneParameterMergeTwoParameterFraction("e", "xx.fu", "0.5 B", "eff", "-", "M", "net", "N", "r.base.FU", Math.Round(e, 3), MyI.UnitL & " reaction eccentricity")

            Dim Beff As Double
            ' Because e = B/2 - arm, Beff equals twice the arm whatever B is; the example above
            ' gives 4. With the arm already non-negative, Beff <= 0 only when the arm is zero.
            Beff = Blength - 2 * e
            MyXML.Add_TwoParameterSubtract("B", "eff.fu", "B", "eff", "2 e", "xx.fu", Math.Round(Beff, 3), MyI.UnitL & " effective base width")

            If Beff <= 0 Then
                MyXML.Add_SimpleText("Effective width is 0 or smaller FS.mse.bearing set to zero")
                Return 0
            End If

            'calculate inclination angle of load
            Dim betaD As Double
            If mult <> 0 Then
                ' Load inclination is atan of horizontal over vertical. For example, UXT = 50 and
                ' z_tot = 100 give 26.565 degrees.
                betaD = Math.Atan(Math.Abs(UXT / mult)) * 180 / Math.PI
                MyXML.Add_OneParameterMergeTwoParameterFraction(GREEK_BETA, "nr.fu", "atan", "", "", GREEK_Sigma_CAP & "F", "x.tot", "N", "r.base.fu", Math.Round(betaD, 3), "deg (load inclination angle)")
            Else
                betaD = 0
                MyXML.Add_SimpleEqual(GREEK_BETA, "nr.fu", "0", "deg")
            End If


            Dim xRpoint As Double
            ' Reference point sits 0.01 past the nearest surface point on the opposite side: the
            ' first right point for DR_SIDE <= 0, the last left point otherwise.
            If DR_SIDE <= 0 Then
                xRpoint = ST.SurfaceR(0).X + 0.01
            Else
                xRpoint = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - 0.01
            End If

            Dim Resultqu As Double

            ' The ultimate stress uses the full and effective widths, the factored horizontal
            ' force UXT and the vertical force mult.
            Resultqu = RT_Line_BearingCapacity_qU(MyN, reff, Blength, elbot, xRpoint, DS.MyWall(Windex), Rbase, 0, ST, GWT, MySoils, Path_U, tempUserCode, DS, DS.UseCustomLineMode, Beff, 0, UXT, mult, MyXML, P3)

            'change bearing capacity results with load factor
            If tempUserCode.S(0).F_BearingMSE <> 1 Then
                ' A factor below 1 is treated as 1, so it can only reduce the capacity.
                Dim LFbearing As Double = Math.Max(tempUserCode.S(0).F_BearingMSE, 1)
                Resultqu *= 1 / LFbearing
                MyXML.Add_SimpleEqual("FS", "bearing.MSE", Math.Round(LFbearing, 3), " factor for bearing capacity")
                MyXML.Add_FractionSimple("q", "u.max", "", "q", "u.max", "", "", "FS", "bearing", "", "", Math.Round(Resultqu, MyI.RoundF + 1), MyI.UnitS)
            End If
            ' Lines are stored only when the check reaches this point; earlier returns leave the
            ' stage out of these lists.
            Wres.MSE_HasLinesBearing.Add(MyN)
            Wres.MSE_BackLine_Bearing.Add(d)
            Wres.MSE_BaseLine_Bearing.Add(Rbase)


            If Double.IsNaN(Resultqu) Then Return 0

            ' The factor is reported and returned only when both stresses are positive; otherwise
            ' 0 is returned.
            If Resultqu > 0 And qdum > 0 Then
                MyXML.Add_FractionSimple("FS", "MSE.bearing", "", "q", "u.max", "", "", "q", "max", "", "", Math.Round(Resultqu / qdum, 3), " safety factor for MSE bearing")
                Return Resultqu / qdum
            Else
                MyXML.Add_SimpleEqual("FS", "MSE.bearing", "0", " bearing capacity zero")
                Return 0
            End If
        End Function

#End Region

    End Class
End Module
