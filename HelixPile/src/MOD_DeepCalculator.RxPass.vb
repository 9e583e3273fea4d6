' Computes the passive resistance on a straight failure plane that runs from the point (X0, Y) up
' to the ground surface above X1, by cutting the wedge into vertical slices. Rx_Pass first samples
' soil, vertical stress, pore pressure and surface water pressure at every slice node through the
' shared soil, water and surface helpers, converting Hoek-Brown rock to an equivalent friction
' angle and cohesion. It then builds per-slice weights, pore forces and interface strengths. A
' second pass balances each slice for its normal force and horizontal resultant, adds seismic and
' water terms, and sums them into the returned force. MyDIR is written as a diagnostic: 2 or -1 on
' early exits, otherwise the count of positive slices minus negative ones.
Imports HelixPile.MOD_BoringClass
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_WallResults
Imports HelixPile.MODsoils
Imports HelixPile.MODwater
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_HoekBrown
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Runs the passive wedge computation on a straight plane, X0 is the excavation side, X1 the soil mass side
    ''' </summary>
    Public Function Rx_Pass(ByVal MyN As Integer,
                            ByRef MyW As WallInstance,
                            ByRef GWT As GroundWaterStageData,
                            ByRef R_Side As Integer,
                            ByVal Y As Double,
                            ByVal X0 As Double, ByVal X1 As Double,
                            ByRef MyST As Stage, ByRef MySTF As Stage,
                            ByRef MyB As Boring,
                            ByVal Pwater As Double,
                            ByVal DX As Double, ByVal MyD As Double,
                            ByRef MyDIR As Integer,
                            ByRef MyU As Integer,
                            ByRef MySoils As List(Of Soil),
                            ByRef tempUserCode As General_SoilCode,
                            ByRef DS As DesignSection,
                            ByRef UseCustomLineMode As Boolean, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double



        Dim II As Integer = 2
        Dim iSlice As Integer
        Dim TotalQ_Pass As Double = 0
        Dim TotalPsi As Double = 0
        Dim TotalWT As Double = 0
        Dim TotalPressureEQ As Double = 0
        Dim TotalTriangles2 As Double = 0
        Dim TotalIi As Double = 0
        Dim Q As Double
        Dim Ii_Slice As Double

        ' A zero step would divide by zero when counting slices, so the call returns 0 (the
        ' function's default value) with MyDIR = 2 as a flag; DX is ByVal, so resetting it changes
        ' only the local copy.
        If DX = 0 Then
            'The program may get into trouble
            DX = 0.1
            TotalQ_Pass = 0
            MyDIR = 2
            Exit Function
        End If

        'Seismic case management...
        Dim EQ_k As Double = 1
        Dim Pseismic As Double = 0
        ' With seismic action on, weights are scaled by EQ_k = 1/(1+ay), so ay = 0.1 gives 0.909.
        ' Pseismic = max(ax·R_Side, 0), so the horizontal coefficient acts only when ax has the
        ' same sign as R_Side and is 0 otherwise.
        If MyST.EQ_Use = True Then
            EQ_k = 1 / (1 + MyST.EQ_ay)
            Pseismic = Math.Max(MyST.EQ_ax * R_Side, 0)
        End If

        ' The slice count is the rounded span divided by the requested step, held to 5..150. For
        ' example, X0 = 0, X1 = 3.2 and DX = 0.5 give 6.4, which rounds to 6 slices.
        II = CInt(Math.Round(Math.Abs(X1 - X0) / DX, 0))
        II = Math.Max(II, 5)
        If II > 150 Then II = 150
        ' The step is recomputed so the II slices exactly cover the span (3.2/6 = 0.533 in the
        ' example). It is signed, so the nodes march from X0 towards X1 even when X1 < X0.
        DX = (X1 - X0) / II
        ' Node arrays run 0..II, with node 0 at the start point (X0, Y) and node II on the
        ' surface. Slice arrays below run 0..II-1, and slice k lies between nodes k and k+1.
        Dim Y_s(0 To II) As Double
        Dim D_s(0 To II) As Double
        Dim X_s(0 To II) As Double
        Dim R_s(0 To II) As Double
        Dim Alfa_s(0 To II) As Double
        Dim MyPorePressures(0 To II) As Double
        Dim MyUD(0 To II) As Double
        Dim U_s(0 To II) As Double
        Dim MySurchs(0 To II) As Double
        Dim S_s(0 To II) As Soil
        Dim MySoilOrientations(0 To II) As Boolean

        Dim MyDeltaX(0 To II - 1) As Double
        Dim MyDeltaY(0 To II - 1) As Double
        Dim MyITA(0 To II - 1) As Double
        Dim MyBeta(0 To II - 1) As Double
        Dim MyPsi(0 To II - 1) As Double
        Dim MyWSin_S(0 To II - 1) As Double
        Dim MyWaterLine(0 To II - 1) As Double
        Dim EmptyLenght(0 To II - 1) As Double
        Dim MyEq_Weight_Incr(0 To II - 1) As Double
        Dim MyPoreForce(0 To II - 1) As Double
        Dim MyWeigths(0 To II - 1) As Double
        Dim MyDeltaS(0 To II - 1) As Double
        Dim MyCohesiones_Interf(0 To II - 1) As Double
        Dim MyFrictAng_Interf(0 To II - 1) As Double

        Dim MySWeitgh(0 To II) As Double

        Dim tanBeta As Double


        Dim HasRockAnchors As Boolean = False
        Dim MyDinterf As Double = 0.1
        Dim MyTrueDeltaY As Double
        Dim XDesign As Double

        ' Conv scales cohesion. For MyU of 1 or more it is 1/ConvC, so c is multiplied by ConvC;
        ' for any other MyU, c is divided by 1000.
        Dim TedgeMax As Double = 1000
        Dim Conv As Double = TedgeMax
        Select Case MyU
            Case 1
                Conv = 1 / DS.ProjectInfo.ConvC
            Case Is >= 2
                Conv = 1 / DS.ProjectInfo.ConvC
        End Select

        'Imposto le coordinate del punto più lontano...
        Y_s(II) = Y_Surface(MyN, X1, MyST, MyW, P3, False)
        ' The far node lies on the ground surface at X1, and D_s(II) gives the same elevation, so
        ' the last slice closes the wedge at the surface.
        X_s(II) = X1

        ' BetaE is the overall inclination of the plane from the far node back to the start point,
        ' and it is handed to every soil lookup below.
        Dim BetaE As Double = Math.Atan((Y - Y_s(II)) / (X0 - X_s(II)))
        ' The far node's soil is sampled MyDinterf (0.1) below the surface point rather than on
        ' it; every other node is sampled exactly on the plane.
        S_s(II) = SoilAt_XYZ(MyN, X_s(II), Y_s(II) - MyDinterf, MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, BetaE)
        R_s(II) = S_s(II).c / Conv
        Alfa_s(II) = S_s(II).FR * Math.PI / 180
        MySWeitgh(II) = Water_EL(MyN, GWT, X_s(II), MyW.X, DS.Staging(0).S(MyN))
        ' U_s holds the vertical stress from SVE at each node, using the water elevation just
        ' found; the trapezoidal slice weights are built from it.
        U_s(II) = SVE(P3.Slabs, MyN, X_s(II), Y_s(II), MySWeitgh(II), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

        ' XDesign is the last point of the right-hand surface when the wedge extends rightwards,
        ' or the first point of the left-hand surface when it extends leftwards. Pore-pressure and
        ' water-line lookups clamp X to it, so points beyond that profile reuse its edge value.
        If X1 >= X0 Then
            XDesign = MyST.SurfaceR(MyST.SurfaceR.GetUpperBound(0)).X
            MyPorePressures(II) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Min(X_s(II), XDesign), Y_s(II), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        Else
            'X0 > X1
            XDesign = MyST.SurfaceL(0).X
            MyPorePressures(II) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Max(X_s(II), XDesign), Y_s(II), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        End If

        ' D_s is the ground elevation above each node, and MyUD is the water pressure at that
        ' surface point, floored at 0; together they give the water load on the surface.
        D_s(II) = Y_Surface(MyN, X_s(II), MyST, MyW, P3, False)

        If X1 >= X0 Then
            MyUD(II) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Min(X_s(II), XDesign), D_s(II), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
        Else
            'X0 > X1
            MyUD(II) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Max(X_s(II), XDesign), D_s(II), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
        End If

        ' Hoek-Brown rock (type 5 with a strength model) is converted to an equivalent friction
        ' angle and cohesion at the effective vertical stress, U_s minus pore pressure. The node
        ' is flagged so that its slice is iterated later.
        If S_s(II).SoilType = 5 AndAlso S_s(II).RockStrengthModel > 0 Then
            HasRockAnchors = True
            MySoilOrientations(II) = True
            HoekBrownConverter.SetFrictionAndCohesion(S_s(II), U_s(II) - MyPorePressures(II), tempUserCode.S(0).F_Su, Alfa_s(II), R_s(II))
        End If
        '############################################################################################################

        Y_s(0) = Y
        X_s(0) = X0

        '####################EXCAVATION SIDE POINTS##################################################################

        S_s(0) = SoilAt_XYZ(MyN, X_s(0), Y_s(0), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, BetaE)

        R_s(0) = S_s(0).c / Conv
        Alfa_s(0) = S_s(0).FR * Math.PI / 180
        MySWeitgh(0) = Water_EL(MyN, GWT, X_s(0), MyW.X, DS.Staging(0).S(MyN))

        U_s(0) = SVE(P3.Slabs, MyN, X_s(0), Y_s(0), MySWeitgh(0), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)

        MyPorePressures(0) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, X_s(0), Y_s(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3)


        ' This is the slope of the straight plane through the start and far nodes; the
        ' intermediate nodes are placed on it.
        tanBeta = (Y_s(II) - Y_s(0)) / (X_s(II) - X_s(0))
        D_s(0) = Y_Surface(MyN, X_s(0), MyST, MyW, P3, False)
        MyUD(0) = Math.Max(0, Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, X_s(0), D_s(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3))
        ' This is the water-line value at node 0. In the loop, each node's value is stored both as
        ' MyWaterLine of its own slice and as EmptyLenght of the slice before it.
        MyWaterLine(0) = Water_LineF(MyN, GWT, MyW, MyST, X_s(0), Y_s(0), X_s(0), D_s(0), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
        If S_s(0).SoilType = 5 AndAlso S_s(0).RockStrengthModel > 0 Then
            HasRockAnchors = True
            MySoilOrientations(0) = True
            HoekBrownConverter.SetFrictionAndCohesion(S_s(0), U_s(0) - MyPorePressures(0), tempUserCode.S(0).F_Su, Alfa_s(0), R_s(0))
        End If

        '################################################################################################################


        For iSlice = 1 To II - 1

            X_s(iSlice) = X_s(0) + DX * iSlice
            Y_s(iSlice) = Y_s(0) + (X_s(iSlice) - X_s(0)) * tanBeta

            MySWeitgh(iSlice) = Water_EL(MyN, GWT, X_s(iSlice), MyW.X, DS.Staging(0).S(MyN))
            S_s(iSlice) = SoilAt_XYZ(MyN, X_s(iSlice), Y_s(iSlice), MyST, MyB, MyW, MySoils, tempUserCode, False, DS, UseCustomLineMode, False, False, P3.Slabs, P3, BetaE)
            R_s(iSlice) = S_s(iSlice).c / Conv
            Alfa_s(iSlice) = S_s(iSlice).FR * Math.PI / 180
            U_s(iSlice) = SVE(P3.Slabs, MyN, X_s(iSlice), Y_s(iSlice), MySWeitgh(iSlice), 0, MyST, MyB, MyW, False, MyU, MySoils, DS, True, UseCustomLineMode, tempUserCode, True, P3)
            If X1 >= X0 Then
                MyPorePressures(iSlice) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Min(X_s(iSlice), XDesign), Y_s(iSlice), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            Else
                MyPorePressures(iSlice) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Max(X_s(iSlice), XDesign), Y_s(iSlice), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
            End If

            If S_s(iSlice).SoilType = 5 AndAlso S_s(iSlice).RockStrengthModel > 0 Then
                HasRockAnchors = True
                MySoilOrientations(iSlice) = True
                HoekBrownConverter.SetFrictionAndCohesion(S_s(iSlice), U_s(iSlice) - MyPorePressures(iSlice), tempUserCode.S(0).F_Su, Alfa_s(iSlice), R_s(iSlice))
            End If

            D_s(iSlice) = Y_Surface(MyN, X_s(iSlice), MyST, MyW, P3, False)

            If X1 >= X0 Then
                MyUD(iSlice) = Math.Max(0, Water_U(MyN, GWT, Math.Min(X_s(iSlice), XDesign), D_s(iSlice), MyW.X, DS.ProjectInfo, DS))
            Else
                MyUD(iSlice) = Math.Max(0, Water_U(MyN, GWT, Math.Max(X_s(iSlice), XDesign), D_s(iSlice), MyW.X, DS.ProjectInfo, DS))
            End If
            ' MyDeltaX is the slice length along the failure plane and MyDeltaY the length along
            ' the ground surface, despite the names.
            MyDeltaX(iSlice - 1) = Math.Sqrt((X_s(iSlice) - X_s(iSlice - 1)) ^ 2 + (Y_s(iSlice) - Y_s(iSlice - 1)) ^ 2)
            MyDeltaY(iSlice - 1) = Math.Sqrt((X_s(iSlice) - X_s(iSlice - 1)) ^ 2 + (D_s(iSlice) - D_s(iSlice - 1)) ^ 2)
            ' MyTrueDeltaY is the signed horizontal width. Dividing by it gives the plane angle
            ' MyITA and the surface angle MyBeta, each signed by the marching direction.
            MyTrueDeltaY = X_s(iSlice) - X_s(iSlice - 1)

            MyITA(iSlice - 1) = Math.Atan((Y_s(iSlice) - Y_s(iSlice - 1)) / MyTrueDeltaY)
            MyBeta(iSlice - 1) = Math.Atan((D_s(iSlice) - D_s(iSlice - 1)) / MyTrueDeltaY)
            If X1 >= X0 Then
                MyWaterLine(iSlice) = Water_LineF(MyN, GWT, MyW, MyST, Math.Min(X_s(iSlice), XDesign), Y_s(iSlice), Math.Min(X_s(iSlice), XDesign), D_s(iSlice), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
            Else
                MyWaterLine(iSlice) = Water_LineF(MyN, GWT, MyW, MyST, Math.Max(X_s(iSlice), XDesign), Y_s(iSlice), Math.Max(X_s(iSlice), XDesign), D_s(iSlice), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
            End If
            ' For slice k, EmptyLenght minus MyWaterLine is therefore the water-line value at node
            ' k+1 minus the value at node k.
            EmptyLenght(iSlice - 1) = MyWaterLine(iSlice)

            ' The surface water load is the average surface pressure of the two nodes times the
            ' surface length.
            MyEq_Weight_Incr(iSlice - 1) = (MyUD(iSlice) + MyUD(iSlice - 1)) * MyDeltaY(iSlice - 1) / 2

            TotalTriangles2 = TotalTriangles2 + MyEq_Weight_Incr(iSlice - 1)

            ' The pore force on the plane is the mean pore pressure times the plane length; for
            ' example, 20 and 30 over 2 m gives 50.
            MyPoreForce(iSlice - 1) = (MyPorePressures(iSlice) + MyPorePressures(iSlice - 1)) * MyDeltaX(iSlice - 1) / 2
            TotalPressureEQ = TotalPressureEQ + MyPoreForce(iSlice - 1)
            ' The slice weight is the trapezoid of the two nodal vertical stresses over the
            ' horizontal width (the MyUD terms carry a zero factor), then scaled by EQ_k.
            MyWeigths(iSlice - 1) = (U_s(iSlice) + U_s(iSlice - 1) - 0 * MyUD(iSlice) - 0 * MyUD(iSlice - 1)) * Math.Abs(X_s(iSlice) - X_s(iSlice - 1)) / 2
            MyWeigths(iSlice - 1) *= EQ_k
            TotalWT = TotalWT + MyWeigths(iSlice - 1)

            ' The interface strength of the slice is the average of its two nodes' friction angles
            ' (in radians) and cohesions.
            MyFrictAng_Interf(iSlice - 1) = (Alfa_s(iSlice) + Alfa_s(iSlice - 1)) / 2
            MyCohesiones_Interf(iSlice - 1) = (R_s(iSlice) + R_s(iSlice - 1)) / 2
        Next

        ' The last slice, between node II-1 and the surface node, is finished outside the loop
        ' because node II's soil, stress and surface water were sampled up front.
        iSlice = II
        MyDeltaX(iSlice - 1) = Math.Sqrt((X_s(iSlice) - X_s(iSlice - 1)) ^ 2 + (Y_s(iSlice) - Y_s(iSlice - 1)) ^ 2)
        MyDeltaY(iSlice - 1) = Math.Sqrt((X_s(iSlice) - X_s(iSlice - 1)) ^ 2 + (D_s(iSlice) - D_s(iSlice - 1)) ^ 2)

        If X1 >= X0 Then
            MyWaterLine(iSlice - 1) = Water_LineF(MyN, GWT, MyW, MyST, Math.Min(X_s(iSlice - 1), XDesign), Y_s(iSlice - 1), Math.Min(X_s(iSlice - 1), XDesign), D_s(iSlice - 1), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
        Else
            'X0 > X1
            MyWaterLine(iSlice - 1) = Water_LineF(MyN, GWT, MyW, MyST, Math.Max(X_s(iSlice - 1), XDesign), Y_s(iSlice - 1), Math.Max(X_s(iSlice - 1), XDesign), D_s(iSlice - 1), 1, MyU, DS.ProjectInfo, DS, Wres, P3, MySTF)
        End If
        ' With EmptyLenght zero on the last slice, the water-line terms summed over all slices,
        ' before any clamping, reduce to minus the node-0 value.
        EmptyLenght(iSlice - 1) = 0
        If X1 >= X0 Then
            ' The far-node pore pressure is looked up again with the XDesign clamp before the last
            ' pore force is formed.
            MyPorePressures(iSlice) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Min(X_s(iSlice), XDesign), Y_s(iSlice), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        Else
            'X0 > X1
            MyPorePressures(iSlice) = Water_UatXYZ(MyN, GWT, MyW, MyST, MySTF, Math.Max(X_s(iSlice), XDesign), Y_s(iSlice), 0, MyU, DS.ProjectInfo, DS, Wres, P3)
        End If
        MySWeitgh(iSlice) = Water_EL(MyN, GWT, X_s(iSlice), MyW.X, DS.Staging(0).S(MyN))

        MyEq_Weight_Incr(iSlice - 1) = (MyUD(iSlice) + MyUD(iSlice - 1)) * MyDeltaY(iSlice - 1) / 2
        TotalTriangles2 = TotalTriangles2 + MyEq_Weight_Incr(iSlice - 1)
        MyPoreForce(iSlice - 1) = (MyPorePressures(iSlice) + MyPorePressures(iSlice - 1)) * MyDeltaX(iSlice - 1) / 2
        TotalPressureEQ = TotalPressureEQ + MyPoreForce(iSlice - 1)
        MyTrueDeltaY = X_s(iSlice) - X_s(iSlice - 1)
        MyITA(iSlice - 1) = Math.Atan((Y_s(iSlice) - Y_s(iSlice - 1)) / MyTrueDeltaY)
        MyBeta(iSlice - 1) = Math.Atan((D_s(iSlice) - D_s(iSlice - 1)) / MyTrueDeltaY)
        MyWeigths(iSlice - 1) = (U_s(iSlice) + U_s(iSlice - 1) - 0 * MyUD(iSlice) - 0 * MyUD(iSlice - 1)) * Math.Abs(X_s(iSlice) - X_s(iSlice - 1)) / 2
        MyWeigths(iSlice - 1) *= EQ_k

        TotalWT = TotalWT + MyWeigths(iSlice - 1)
        MyFrictAng_Interf(iSlice - 1) = (Alfa_s(iSlice) + Alfa_s(iSlice - 1)) / 2
        MyCohesiones_Interf(iSlice - 1) = (R_s(iSlice) + R_s(iSlice - 1)) / 2
        '############################################################################################################################

        If R_Side = -1 Then
            ' For R_Side = -1, every plane angle is made positive, so the sine and cosine terms
            ' below are taken at a non-negative inclination.
            For iSlice = 0 To II - 1
                MyITA(iSlice) = Math.Abs(MyITA(iSlice))
            Next
        End If

        ' From here MyDIR counts slices: +1 for each positive normal force and -1 for each
        ' negative one, which is then set to zero.
        MyDIR = 0

        ' R multiplies the cohesion term in the normal-force numerator and is fixed at 1.
        Dim R As Double = 1


        '######################################################################################################################


        'NON SAT -> Scorro in passivo
        Dim MyTanBeta As Double
        Dim MyNum As Double
        If HasRockAnchors = False Then
            For iSlice = 0 To II - 1
                ' This is the denominator of the slice normal force, cos(ita) - tan(phi)·sin(ita),
                ' which turns negative once ita + phi exceeds 90°. For example, ita = 30° and phi
                ' = 30° give 0.577, while ita = 60° and phi = 40° give -0.227.
                MyTanBeta = Math.Cos(MyITA(iSlice)) - Math.Tan(MyFrictAng_Interf(iSlice)) * Math.Sin(MyITA(iSlice))
                ' A negative denominator ends the whole computation, returning 0 with MyDIR = -1
                ' instead of producing a normal force with the wrong sign.
                If MyTanBeta < 0 Then
                    'COMUNQUE EVITO DI CADERE SULLO 0 (CAMPO NUMERICO)
                    MyDIR = -1
                    TotalQ_Pass = 0
                    Exit Function
                End If
                ' The numerator is the slice weight, minus the pore force times |cos ita|, plus
                ' the surface water load times |cos beta|, plus cohesion times plane length times
                ' sin(ita).
                MyNum = MySurchs(iSlice) + MyDeltaS(iSlice) + MyWeigths(iSlice) - MyPoreForce(iSlice) * Math.Abs(Math.Cos(MyITA(iSlice))) + MyEq_Weight_Incr(iSlice) * Math.Abs(Math.Cos(MyBeta(iSlice))) + R * MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice) * Math.Sin(MyITA(iSlice))
                MyPsi(iSlice) = MyNum / MyTanBeta
                ' The horizontal seismic force, weight times Pseismic, adds its |sin ita| share to
                ' the normal force here and removes its |cos ita| share from the shear below.
                MyPsi(iSlice) += MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Sin(MyITA(iSlice)))

                If MyPsi(iSlice) > 0 Then MyDIR = MyDIR + 1
                If MyPsi(iSlice) < 0 Then
                    MyPsi(iSlice) = 0
                    MyDIR = MyDIR - 1
                End If

                ' The mobilised shear on the plane is Psi·tan(phi) plus cohesion times plane
                ' length, less the seismic share.
                MyWSin_S(iSlice) = MyPsi(iSlice) * Math.Tan(MyFrictAng_Interf(iSlice)) + MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice)
                MyWSin_S(iSlice) += (-MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Cos(MyITA(iSlice))))

                TotalPsi = TotalPsi + MyPsi(iSlice)
                ' Q is the slice's horizontal resultant: the normal force times sin(ita) plus the
                ' shear times cos(ita).
                Q = MyPsi(iSlice) * Math.Sin(MyITA(iSlice)) + MyWSin_S(iSlice) * Math.Cos(MyITA(iSlice))

                ' The water term is the water-line difference across the slice, plus the pore
                ' force times sin(ita), minus the surface water load times sin(beta) signed by
                ' R_Side. It is rounded to 8 decimals.
                Ii_Slice = Math.Round(EmptyLenght(iSlice) + MyPoreForce(iSlice) * Math.Sin(MyITA(iSlice)) - MyWaterLine(iSlice) - MyEq_Weight_Incr(iSlice) * Math.Sin(MyBeta(iSlice)) * R_Side, 8)

                TotalIi = TotalIi + Ii_Slice

                Q = Q + Ii_Slice
                ' On R_Side = 1 a slice cannot subtract from the total, while on R_Side = -1 its
                ' magnitude is added.
                If R_Side = 1 Then
                    Q = Math.Max(Q, 0)
                ElseIf R_Side = -1 Then
                    Q = Math.Abs(Q)
                End If
                TotalQ_Pass = TotalQ_Pass + Q
            Next
        Else

            'NON SAT -> Scorro in passivo
            For iSlice = 0 To II - 1
                ' This loop uses the same slice balance as the soil-only loop; only the flagged
                ' rock slices differ.
                MyTanBeta = Math.Cos(MyITA(iSlice)) - Math.Tan(MyFrictAng_Interf(iSlice)) * Math.Sin(MyITA(iSlice))
                If MyTanBeta < 0 Then
                    'COMUNQUE EVITO DI CADERE SULLO 0 (CAMPO NUMERICO)
                    MyDIR = -1
                    TotalQ_Pass = 0
                    Exit Function
                End If
                ' Each slice uses the flag of its starting node (index iSlice), and unflagged
                ' slices follow the plain formula.
                If MySoilOrientations(iSlice) = False Then
                    MyNum = MySurchs(iSlice) + MyDeltaS(iSlice) + MyWeigths(iSlice) - MyPoreForce(iSlice) * Math.Abs(Math.Cos(MyITA(iSlice))) + MyEq_Weight_Incr(iSlice) * Math.Abs(Math.Cos(MyBeta(iSlice))) + R * MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice) * Math.Sin(MyITA(iSlice))
                    MyPsi(iSlice) = MyNum / MyTanBeta
                    MyPsi(iSlice) += MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Sin(MyITA(iSlice)))
                Else
                    MyNum = MySurchs(iSlice) + MyDeltaS(iSlice) + MyWeigths(iSlice) - MyPoreForce(iSlice) * Math.Abs(Math.Cos(MyITA(iSlice))) + MyEq_Weight_Incr(iSlice) * Math.Abs(Math.Cos(MyBeta(iSlice))) + R * MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice) * Math.Sin(MyITA(iSlice))
                    MyPsi(iSlice) = MyNum / MyTanBeta
                    MyPsi(iSlice) += MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Sin(MyITA(iSlice)))

                    ' Rock slices iterate: the normal stress on the plane is fed to the Hoek-Brown
                    ' converter together with the interface strength values, and Psi is recomputed
                    ' until it settles.
                    Dim NN As Integer = 10
                    Dim NC As Integer = 0
                    Dim Conv2, tmpPP As Double
                    Do
                        'DETERMINE SIGMA 3
                        Conv2 = MyPsi(iSlice)
                        ' The normal stress is estimated as the normal force divided by the plane
                        ' length.
                        tmpPP = MyPsi(iSlice) / MyDeltaX(iSlice)
                        HoekBrownConverter.SetFrictionAndCohesion(S_s(iSlice), tmpPP, tempUserCode.S(0).F_Su, MyFrictAng_Interf(iSlice), MyCohesiones_Interf(iSlice))

                        MyNum = MySurchs(iSlice) + MyDeltaS(iSlice) + MyWeigths(iSlice) - MyPoreForce(iSlice) * Math.Abs(Math.Cos(MyITA(iSlice))) + MyEq_Weight_Incr(iSlice) * Math.Abs(Math.Cos(MyBeta(iSlice))) + R * MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice) * Math.Sin(MyITA(iSlice))
                        MyPsi(iSlice) = MyNum / MyTanBeta
                        MyPsi(iSlice) += MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Sin(MyITA(iSlice)))

                        ' The loop makes at most 12 passes: NC reaches 11 after 11 unconverged
                        ' passes, and the 12th pass exits here.
                        If NC > NN Then
                            Exit Do
                        End If
                        ' The convergence band is 5% of the previous Psi, so if that value was 0
                        ' the band is also 0.
                        If VAL_IsWithinTolerance(MyPsi(iSlice), Conv2, Math.Abs(0.05 * Conv2)) = True Then Exit Do
                        NC = NC + 1
                    Loop
                End If


                If MyPsi(iSlice) > 0 Then MyDIR = MyDIR + 1
                If MyPsi(iSlice) < 0 Then
                    MyPsi(iSlice) = 0
                    MyDIR = MyDIR - 1
                End If

                MyWSin_S(iSlice) = MyPsi(iSlice) * Math.Tan(MyFrictAng_Interf(iSlice)) + MyCohesiones_Interf(iSlice) * MyDeltaX(iSlice)
                MyWSin_S(iSlice) += (-MyWeigths(iSlice) * Pseismic * Math.Abs(Math.Cos(MyITA(iSlice))))

                TotalPsi = TotalPsi + MyPsi(iSlice)
                Q = MyPsi(iSlice) * Math.Sin(MyITA(iSlice)) + MyWSin_S(iSlice) * Math.Cos(MyITA(iSlice))

                Ii_Slice = Math.Round(EmptyLenght(iSlice) + MyPoreForce(iSlice) * Math.Sin(MyITA(iSlice)) - MyWaterLine(iSlice) - MyEq_Weight_Incr(iSlice) * Math.Sin(MyBeta(iSlice)) * R_Side, 8)

                TotalIi = TotalIi + Ii_Slice

                Q = Q + Ii_Slice
                If R_Side = 1 Then
                    Q = Math.Max(Q, 0)
                ElseIf R_Side = -1 Then
                    Q = Math.Abs(Q)
                End If
                TotalQ_Pass = TotalQ_Pass + Q
            Next
        End If

        ' Negative totals can arise only when R_Side is neither 1 nor -1, since those cases clamp
        ' each slice; they are returned as 0.
        TotalQ_Pass = Math.Max(TotalQ_Pass, 0)

        Return TotalQ_Pass


    End Function


End Module
