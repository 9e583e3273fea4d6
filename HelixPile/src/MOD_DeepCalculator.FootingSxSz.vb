' Computes the stresses that rectangular footing loads cause at a point in the soil: horizontal
' stress (Sx) acting on a wall, and vertical stress (Sz). For each footing the code picks one
' method. A point-load footing uses a closed-form point-load solution: Boussinesq at ground level,
' Mindlin when buried below the sampled surface, or the DB33 and AREMA variants. Otherwise it uses
' a closed-form rectangular solution or a numeric sum over a grid of sub-areas. Footing_Sx and
' Footing_Sz evaluate one footing and hand distributed footings to the IntegrateFootingLoad
' family, which splits the footprint into Nx by Ny cells that each carry an equal share of the
' load. Footing_Sz3D and IntegrateFootingLoad_SZ3D follow the vertical path without stage or
' ground-surface data. Calculate_SZ_Footings_AtPoint sums Footing_Sz over a footing list, and
' Calculate_HorPointLoad_Sx_Wall spreads a horizontal point load over the nodes of a wall, adding
' into that wall's pressure arrays for one stage.
Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculatorSimple


        'Footings

        Public Shared Sub Footing_Sx(
                                     ByRef F As Footing,
                                     ByVal MyN1 As Integer,
                                     ByRef ST As Stage,
                                     ByVal X As Double, ByVal Y As Double, ByVal Z As Double,
                                     ByRef qX As Double,
                                     ByVal xDIR As Integer,
                                     ByRef MyW As WallInstance,
                                     ByRef v As Double, ByRef THETArad As Double,
                                     ByVal MyLF As Double,
                                     ByRef tempWarningMindlin As Boolean,
                                     ByRef DS As DesignSection,
                                     ByRef P3 As Project3D_Deep,
                                     Optional MyWres As WallResults = Nothing)

            ' Computes the horizontal stress qX at (X, Y, Z) from footing F at stage MyN1. X0
            ' holds the unsigned stress and is clamped to zero or more at EndSx, before the sign
            ' xDIR and the load factor MyLF are applied.
            Dim X0 As Double = 0
            Dim Y1 As Double
            ' Stage index for the footing's per-stage arrays. A MyN1 past the upper bound of
            ' IsActive falls back to the last stored stage, e.g. bound 3 and MyN1 = 5 give n1 = 3.
            Dim n1 As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)

            ' A point above the footing base gets no vertical-load contribution, but control still
            ' reaches EndSx, so the horizontal Vx/Vy term can still be added.
            If Z > F.z Then
                X0 = 0
            Else
                ' RES_X is the wall result position projected onto the design section's local x
                ' axis, and buried point-load footings sample the ground surface there. Without
                ' MyWres, the wall results of the first staging are used.
                Dim RES_X As Double
                If MyWres Is Nothing Then
                    RES_X = F.GetProjectedXCoordinateToDSlocalXaxis(DS.Staging(0).Wres)
                Else
                    RES_X = F.GetProjectedXCoordinateToDSlocalXaxis(MyWres)
                End If


                ' In the point-load branch, ElasticityEquation picks the formula. Cases 0 and 1
                ' scale the local load factor by the stage's elastic-load multiplier. Case 1 then
                ' jumps straight to Boussinesq whatever the burial, while case 0 and unlisted
                ' values fall through to the IsSurface test.
                If F.TreatAsPointLoad(n1) Then
                    Select Case F.ElasticityEquation
                        Case 0

                            MyLF *= ST.mElasticLoads

                        Case 1

                            MyLF *= ST.mElasticLoads
                            GoTo EndCaseEaceO

                        ' Cases 3 and 4 share the same set-up: a height equal to the wall's active
                        ' height measured from its active bottom, and point coordinates
                        ' transformed by the section angle in degrees. They jump straight to
                        ' EndSx, so MyLF is not multiplied by mElasticLoads on this path.
                        Case 3
                            Dim myHuay As Double = ST.WallTopActive
                            ' The level is the higher of the last left-surface point and the first
                            ' right-surface point, but never above the active wall top.
                            myHuay = Math.Min(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y), myHuay) 'Oss. Huay = la quota del terrapieno libero dietro al muro
                            Dim myL As Double = myHuay - ST.WallBottomActive
                            Dim MyP As MitaRen.Vertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI)
                            If THETArad <> 0.0 Then
                                X0 = Point_Load_Sx_3D_DB33(F.P(n1), MyP.x, MyP.y, F.z, X, Y, Z, myL, 0.0)
                            Else
                                X0 = Point_Load_Sx_3D_DB33(F.P(n1), MyP.x, MyP.y, F.z, X, Y, Z, myL, THETArad)
                            End If


                            GoTo EndSx


                        ' Same set-up as case 3, using the AREMA point-load formula instead of
                        ' DB33.
                        Case 4
                            Dim myHuay As Double = ST.WallTopActive
                            myHuay = Math.Min(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y), myHuay) 'Oss. Huay = la quota del terrapieno libero dietro al muro
                            Dim myL As Double = myHuay - ST.WallBottomActive
                            Dim MyP As MitaRen.Vertex = F.GetTransformedCoordinates(X, Y, THETArad * 180 / Math.PI)
                            If THETArad <> 0.0 Then
                                X0 = Point_Load_Sx_3D_AREMA(F.P(n1), MyP.x, MyP.y, F.z, X, Y, Z, myL, 0.0)
                            Else
                                X0 = Point_Load_Sx_3D_AREMA(F.P(n1), MyP.x, MyP.y, F.z, X, Y, Z, myL, THETArad)
                            End If


                            GoTo EndSx

                        Case Else

                    End Select

                    ' Surface footings, and case 1, use the half-space Boussinesq solution at the
                    ' footing position. Buried footings go on to the ground-level comparison
                    ' below.
                    If F.IsSurface = False Then GoTo SurfaceCheck

EndCaseEaceO:
                    X0 = Point_Load_Boussinesq_Sx_3D(F.P(n1), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                    GoTo EndSx

SurfaceCheck:
                    'Verifico se sono sopra o sotto il piano di campagna
                    'del plotter (il piano viene scelto in relazione con
                    'l'asse x) Sono effettivamente sotto
                    'ma voglio capire se è l'interazione con il piano di campagna
                    'a configurare l'integrazione con attrito alla Mindlin
                    Y1 = Y_Surface(MyN1, RES_X, ST, MyW, P3, False)

                    ' A footing above the ground sampled at RES_X contributes nothing. A footing
                    ' exactly at ground level uses Boussinesq, and one below it uses Mindlin with
                    ' Y1 passed as the surface elevation.
                    If F.z > Y1 Then
                        X0 = 0

                    ElseIf F.z = Y1 Then

                        X0 = Point_Load_Boussinesq_Sx_3D(F.P(n1), F.x, F.y, F.z, X, Y, Z, v, THETArad)

                        'Calcolo le tensioni considerando le strisce (3D) simulanti il footing piu' caricato dalle strisce

                    ElseIf F.z < Y1 Then
                        X0 = Point_Load_Mindlin_Sx_3D(F.P(n1), Y1, F.x, F.y, F.z, X, Y, Z, v, THETArad)

                    End If

                End If

                'Calcolo le tensioni per gli stage successivi al primo considerando le strisce (3D) simulanti il footing piu' caricato dalle strisce
                If F.TreatAsPointLoad(n1) = False Then
                    ' For distributed footings, the cosine of the angle between the footing
                    ' orientation and the section direction, rounded to three decimals, chooses
                    ' the method. |cos| = 1 (e.g. 0° or 180°) uses the footing's own rectangular
                    ' closed form at the unchanged point. |cos| = 0 (e.g. 90°) rotates a copy into
                    ' the section frame. Any other angle, e.g. 30° giving 0.866, goes to numeric
                    ' integration.
                    If Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 1 Then
                        'stessa direzione evita integrazione
                        If F.IsSurface Then
                            ' An exception from the closed-form evaluation is treated as zero
                            ' stress, so the whole calculation does not abort.
                            Try
                                X0 = F.qX_Footing_Rect_AtXYZ(n1, X, Y, Z)
                            Catch iEX As Exception
                                X0 = 0
                            End Try
                        Else
                            ' An aligned buried footing gives zero if it lies above the ground
                            ' sampled at RES_X. Otherwise the same rectangular closed form is
                            ' used, with no Mindlin treatment.
                            Y1 = Y_Surface(MyN1, RES_X, ST, MyW, P3, False)
                            If F.z > Y1 Then
                                X0 = 0
                            Else
                                Try
                                    X0 = F.qX_Footing_Rect_AtXYZ(n1, X, Y, Z)
                                Catch iEX As Exception
                                    X0 = 0
                                End Try
                            End If

                        End If

                    ElseIf Math.Abs(Math.Round(Math.Cos(RAD(F.THETA) - THETArad), 3)) = 0 Then
                        'perpendicolare
                        Dim A1 As Double = THETArad * 180 / Math.PI
                        ' A temporary copy is changed so that F itself stays untouched. Its centre
                        ' is transformed with (X, Y) as reference and angle A1, and its
                        ' orientation is increased by A1, so the stress is then evaluated at local
                        ' point (0, 0, Z).
                        Dim Ftemp As New Footing(False)
                        F.Copy(Ftemp, True, False)
                        Dim FtX(0) As Double
                        Dim FtY(0) As Double
                        FtX(0) = F.x
                        FtY(0) = F.y
                        Call TransformCoordinatesXref(FtX, FtY, X, Y, A1, True)
                        Ftemp.x = FtX(0)
                        Ftemp.y = FtY(0)
                        Ftemp.THETA += A1
                        If F.IsSurface Then
                            Try
                                X0 = Ftemp.qX_Footing_Rect_AtXYZ(n1, 0, 0, Z)
                            Catch iEX As Exception
                                X0 = 0
                            End Try
                        Else

                            ' For a buried perpendicular footing, the ground is sampled at the
                            ' footing centre transformed with the flag False, not at RES_X.
                            Dim MyX(0) As Double
                            Dim MyY(0) As Double
                            MyX(0) = F.x
                            MyY(0) = F.y
                            Call TransformCoordinatesXref(MyX, MyY, X, Y, A1, False)
                            Y1 = Y_Surface(MyN1, MyX(0), ST, MyW, P3, False)

                            If F.z > Y1 Then
                                X0 = 0
                            Else
                                Try
                                    X0 = Ftemp.qX_Footing_Rect_AtXYZ(n1, 0, 0, Z)
                                Catch iEX As Exception
                                    X0 = 0
                                End Try
                            End If

                        End If

                    Else
                        'da integrare
                        'non si rischia il doppio conteggio perchè l'integrale non viene effettuato sulle x, y delle strisce precedentemente determinate, bensì su di un numbero di strisce piu' fitto (vedi subroutine sotto)
                        X0 = IntegrateFootingLoad(F, MyN1, ST, MyW, X, Y, Z, v, THETArad, tempWarningMindlin, P3)
                    End If
                End If
            End If
EndSx:
            ' Negative results are dropped before the sign and factor are applied, e.g. X0 = 3.2,
            ' xDIR = −1 and MyLF = 1.5 give qX = −4.8.
            X0 = Math.Max(X0, 0)
            qX = X0 * xDIR * MyLF
            'Problema 3D, ossia carico verticale che genera carichi orizzontali
            'in direzione x che agiscono sulle pareti, nella soluzione 3D
            If F.Piles.Count = 0 AndAlso (F.Vx(n1) <> 0.0 Or F.Vy(n1) <> 0.0) Then
                Dim myFhorX As Double
                Dim myFhorY As Double
                Dim FootThetaRad As Double = RAD(F.THETA)
                myFhorX = (F.Vx(n1) * Math.Cos(FootThetaRad) - F.Vy(n1) * Math.Sin(FootThetaRad)) * MyLF
                myFhorY = (F.Vx(n1) * Math.Sin(FootThetaRad) + F.Vy(n1) * Math.Cos(FootThetaRad)) * MyLF

                ' The load acts from the higher of the ground at X and the footing base, so a
                ' footing above the sampled ground still has a surface elevation at or above its
                ' own level.
                Dim Elevaz As Double = Y_SurfaceGeneral(MyN1, X, DS, P3)
                Elevaz = Math.Max(Elevaz, F.z)

                Dim qxHor As Double = Point_Load_Mindlin_Sx_3D_HorLoadXY(myFhorX, myFhorY, Elevaz, F.x, F.y, F.z, X, Y, Z, v, THETArad)
                ' The absolute value of the horizontal contribution is added without the xDIR
                ' sign.
                qX += Math.Abs(qxHor)
            End If

        End Sub

        Public Shared Sub Footing_Sz(
                                    ByRef F As Footing,
                                    ByRef MyN1 As Integer,
                                    ByRef ST As Stage,
                                    ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                                    ByRef qZ As Double,
                                    ByRef MyW As WallInstance,
                                    ByRef v As Double, ByRef THETArad As Double,
                                    ByRef P3 As Project3D_Deep)

            ' Computes the vertical stress qZ at (X, Y, Z) from footing F at stage MyN1. The
            ' result is capped at the footing's average contact pressure and scaled by the
            ' soil-code load factor when the stage uses one; otherwise lF stays 1.
            Dim X0 As Double = 0
            Dim Y1 As Double
            Dim lF As Double = 1
            Dim n1 As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)

            If ST.SoilCode_Use Then
                lF = SoilCodes(ST.SoilCode_Index).S(ST.SoilCode_Case).F_LP
            End If

            ' Early exit: a point inside the footing's x-band and above its base gets zero. The
            ' band is measured unrotated as F.x ± Bx/2, e.g. F.x = 5 and Bx = 2 cover 4 to 6.
            If X <= F.x + F.Bx / 2 And X >= F.x - F.Bx / 2 Then
                If Z > F.z Then
                    X0 = 0
                    GoTo EndSz
                End If
            End If

            ' At the footing base level, with both values rounded to two decimals, the stress is
            ' the uniform contact pressure inside the footprint and zero outside. The four corners
            ' are rotated by THETA about the centre, the closed outline is cut at X, and Y must
            ' lie between the first and last intersection found.
            If Math.Round(F.z, 2) = Math.Round(Z, 2) Then
                Dim Xpath(3) As Double
                Dim Ypath(3) As Double
                Dim ysez() As Double
                Xpath(0) = F.x - F.Bx / 2
                Ypath(0) = F.y - F.By / 2
                Xpath(1) = Xpath(0) + F.Bx
                Ypath(1) = Ypath(0)
                Xpath(2) = Xpath(1)
                Ypath(2) = F.y + F.By / 2
                Xpath(3) = Xpath(0)
                Ypath(3) = Ypath(2)
                If F.THETA <> 0 Then
                    Call Rotate_CoordinatesMult(Xpath, Ypath, F.x, F.y, F.THETA * Math.PI / 180)
                End If

                If Inter_ClosedPath_MultiYatX(Xpath, Ypath, ysez, X, Y <> 0) Then
                    If Y <= Math.Max(ysez(0), ysez(ysez.GetUpperBound(0))) And Y >= Math.Min(ysez(0), ysez(ysez.GetUpperBound(0))) Then
                        ' This is the uniform contact pressure, e.g. P = 200 on a 2 × 1 footprint
                        ' gives 100.
                        X0 = (F.P(n1) / (F.Bx * F.By))
                    Else
                        X0 = 0
                    End If
                Else
                    X0 = 0
                End If
            ElseIf Z > F.z Then
                X0 = 0

            Else

                If F.TreatAsPointLoad(n1) Then

                    ' For a point load, surface footings use Boussinesq directly. Buried footings
                    ' compare their level with the ground: zero above it, Boussinesq at it, and
                    ' Mindlin below it.
                    If F.IsSurface Then
                        X0 = Point_Load_Boussinesq_Sz_3D(F.P(n1), F.x, F.y, F.z, X, Y, Z, v, THETArad)
                        GoTo EndSz
                    End If

                    'Verifico se sono sopra o sotto il piano di campagna
                    'del plotter (il piano viene scelto in relazione con
                    'l'asse x) Sono effettivamente sotto
                    'ma voglio capire se è l'interazione con il piano di campagna
                    'a configurare l'integrazione con attrito alla Mindlin

                    Y1 = Y_Surface(n1, F.x, ST, MyW, P3, False)

                    ' Here the ground was sampled at F.x with the clamped stage n1, unlike
                    ' Footing_Sx, which samples at RES_X with MyN1.
                    If F.z > Y1 Then
                        X0 = 0

                    ElseIf F.z = Y1 Then

                        X0 = Point_Load_Boussinesq_Sz_3D(F.P(n1), F.x, F.y, F.z, X, Y, Z, v, THETArad)

                        'Calcolo le tensioni considerando le strisce (3D) simulanti il footing piu' caricato dalle strisce

                    ElseIf F.z < Y1 Then
                        X0 = Point_Load_Mindlin_Sz_3D(F.P(n1), Y1, F.x, F.y, F.z, X, Y, Z, v, THETArad)

                    End If

                End If

                'calcolo le tensioni per gli stage successivi al primo considerando le strisce (3D) simulanti il footing piu' caricato dalle strisce
                If F.TreatAsPointLoad(n1) = False Then
                    'integrare
                    X0 = IntegrateFootingLoad_SZ(F, n1, ST, MyW, X, Y, Z, v, THETArad, P3)
                End If
            End If

EndSz:
            ' The cap P/(Bx·By), e.g. 100 for the footing above, limits every path, including the
            ' point-load formulas near the load. The load factor is applied afterwards.
            X0 = Math.Min(X0, F.P(n1) / (F.Bx * F.By))
            qZ = X0 * lF
        End Sub

        Public Shared Function Footing_Sz3D(
                                    ByRef F As Footing,
                                    ByRef MyN1 As Integer,
                                    ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                                    ByRef v As Double, ByRef THETArad As Double,
                                    ByRef P3 As Project3D_Deep, ByRef LF As Double) As Double

            ' This vertical-stress variant has no stage, wall or ground-surface data. Point loads
            ' always use Boussinesq and distributed footings use the 3D grid sum, and LF is
            ' applied as given.
            Dim X0 As Double = 0
            Dim CoeffLkx As Double = LF
            Dim n1 As Integer = Math.Min(F.IsActive.GetUpperBound(0), MyN1)

            If X <= F.x + F.Bx / 2 And X >= F.x - F.Bx / 2 Then
                If Z > F.z Then
                    X0 = 0
                    GoTo EndSz
                End If
            End If

            ' Same base-level contact-pressure test as in Footing_Sz: uniform pressure inside the
            ' rotated footprint and zero outside.
            If Math.Round(F.z, 2) = Math.Round(Z, 2) Then
                Dim X1(3) As Double
                Dim Y1(3) As Double
                Dim ysez() As Double


                X1(0) = F.x - F.Bx / 2
                Y1(0) = F.y - F.By / 2
                X1(1) = X1(0) + F.Bx
                Y1(1) = Y1(0)
                X1(2) = X1(1)
                Y1(2) = F.y + F.By / 2
                X1(3) = X1(0)
                Y1(3) = Y1(2)
                If F.THETA <> 0 Then
                    Call Rotate_CoordinatesMult(X1, Y1, F.x, F.y, F.THETA * Math.PI / 180)
                End If

                If Inter_ClosedPath_MultiYatX(X1, Y1, ysez, X, Y <> 0) Then
                    If Y <= Math.Max(ysez(0), ysez(ysez.GetUpperBound(0))) And Y >= Math.Min(ysez(0), ysez(ysez.GetUpperBound(0))) Then
                        X0 = (F.P(n1) / (F.Bx * F.By))
                    Else
                        X0 = 0
                    End If
                Else
                    X0 = 0
                End If
            ElseIf Z > F.z Then
                X0 = 0

            Else

                If F.TreatAsPointLoad(n1) Then

                    X0 = Point_Load_Boussinesq_Sz_3D(F.P(n1), F.x, F.y, F.z, X, Y, Z, v, THETArad)

                ElseIf F.TreatAsPointLoad(n1) = False Then

                    X0 = IntegrateFootingLoad_SZ3D(F, n1, X, Y, Z, v, THETArad, P3)

                End If
            End If

EndSz:
            ' This cap divides by F.Area rather than Bx·By, so it equals the average rectangular
            ' pressure only when Area matches Bx·By.
            X0 = Math.Min(X0, F.P(n1) / F.Area)
            Footing_Sz3D = X0 * CoeffLkx
        End Function


        'Calcola lo sforzo orizzontale Sx agente su di una parete generato da un
        'carico orizzontale per la generazione del codice ETABS
        'VersoX puo' essere 1 o -1
        Public Shared Sub Calculate_HorPointLoad_Sx_Wall(ByRef FhorX As Double, ByRef FhorY As Double, ByRef ELsur As Double, ByRef Xload As Double, ByRef Yload As Double, ByRef ELload As Double, ByVal MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef IgnoreSigns As Boolean, ByRef DS As DesignSection, ByVal MyLF As Double)

            ' Spreads a horizontal point load (FhorX, FhorY), applied at (Xload, Yload, ELload)
            ' with ground at ELsur, over wall nodes 0 to Nd. For stage MyN it adds the I-side
            ' values into QpresI and the J-side values into QpresJ.
            Dim Lfront(MyW.Nd) As Double
            Dim Lback(MyW.Nd) As Double
            Dim versoX As Integer
            Dim d As Integer
            Dim TLfront As Double
            Dim TLback As Double
            'Applicazione della mindlin lungo i nodi del muro

            Dim THETArad As Double = DS.AngleFromY * Math.PI / 180
            Dim Yprime As Double, Xprime As Double
            ' The load point is projected onto the line through the wall result point at angle
            ' THETArad + π/2. The load and its projection are then rotated by −THETArad about that
            ' point, so their x coordinates can be compared in section-aligned axes.
            Call FindProjectionPointToLine(MyW.RES.Y, MyW.RES.x, THETArad + Math.PI / 2, Xload, Yload, Xprime, Yprime)
            Dim XprimeRot As Double = Xprime
            Dim YprimeRot As Double = Yprime
            Dim XloadRot As Double = Xload
            Dim YloadRot As Double = Yload
            If DS.AngleFromY <> 0 Then
                Call Rotate_Coordinates(XprimeRot, YprimeRot, MyW.RES.x, MyW.RES.Y, -THETArad)
                Call Rotate_Coordinates(XloadRot, YloadRot, MyW.RES.x, MyW.RES.Y, -THETArad)
            End If
            ' A tie, with the load exactly on the line, counts as versoX = 1.
            If XloadRot <= XprimeRot Then
                versoX = 1 'il muro si trova a sinistra del piano del footing
            Else
                versoX = -1
            End If

            For d = 0 To MyW.Nd
                TLfront = 0
                TLback = 0
                ' Nodes above the ground level ELsur get no load. Each node uses its own I-side
                ' Poisson ratio, and the J side is recomputed only when its ratio differs.
                If MyW.RES.EL(d) <= ELsur Then
                    'Xres, Yres, ELres sono in coordinate assolute

                    'VersoX dice da che parte stanno le pareti in relazione
                    'al DesignSection


                    TLfront = Point_Load_Mindlin_Sx_3D_HorLoadXY(FhorX, FhorY, ELsur, Xload, Yload, ELload, MyW.RES.x, MyW.RES.Y, MyW.RES.EL(d), MyW.nPoissonI(d), THETArad)
                    TLback = TLfront

                    If MyW.nPoissonI(d) <> MyW.nPoissonJ(d) Then
                        TLback = Point_Load_Mindlin_Sx_3D_HorLoadXY(FhorX, FhorY, ELsur, Xload, Yload, ELload, MyW.RES.x, MyW.RES.Y, MyW.RES.EL(d), MyW.nPoissonJ(d), THETArad)
                    End If

                    ' Unless IgnoreSigns is set, values of the wrong sign for the side are
                    ' dropped. Positive values are kept for versoX = 1 and negative ones for −1,
                    ' e.g. −2.5 becomes 0 when versoX = 1.
                    If IgnoreSigns = False Then
                        If versoX = 1 Then
                            TLfront = Math.Max(TLfront, 0)
                            TLback = Math.Max(TLback, 0)
                        Else
                            TLfront = Math.Min(TLfront, 0)
                            TLback = Math.Min(TLback, 0)
                        End If
                    End If

                End If
                Lfront(d) = TLfront
                Lback(d) = TLback
            Next

            Lfront(0) = 0
            Lback(MyW.Nd) = 0


            'Ora le strisce vanno messe in relazione con i nuclei principali:
            For d = 0 To MyW.Nd
                If versoX = 1 Then
                    ' Springs inactive at stage MyN receive no load. The left springs are checked
                    ' when versoX = 1 and the right springs when versoX = −1.
                    If MyW.SpLI(d).IsActive(MyN) = False Then Lfront(d) = 0
                    If MyW.SpLJ(d).IsActive(MyN) = False Then Lback(d) = 0
                End If
                If versoX = -1 Then
                    If MyW.SpRI(d).IsActive(MyN) = False Then Lfront(d) = 0
                    If MyW.SpRJ(d).IsActive(MyN) = False Then Lback(d) = 0
                End If

                ' NaN results are detected through the value's string form and replaced by zero,
                ' so they do not spread into the accumulated pressures.
                If Lfront(d).ToString = "NaN" Then Lfront(d) = 0
                If Lback(d).ToString = "NaN" Then Lback(d) = 0

                ' The values are added, not assigned, so repeated calls for several loads build up
                ' in the same stage column.
                MyW.QpresI(d, MyN) += Lfront(d)
                MyW.QpresJ(d, MyN) += Lback(d)
            Next d

        End Sub

        Public Shared Function IntegrateFootingLoad(
                                                    ByRef F As Footing,
                                                    ByRef MyN As Double,
                                                    ByRef ST As Stage,
                                                    ByRef MyW As WallInstance,
                                                    ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                                                    ByRef v As Double, ByRef THETArad As Double,
                                                    ByRef tempWarningMindlin As Boolean,
                                                    ByRef P3 As Project3D_Deep) As Double

            ' Strip counts are the footprint size divided by the target spacing, at least nMin and
            ' at least 1, and rounded to an integer on assignment. For example, Bx = 3, Dx = 0.5
            ' and nMin = 4 give Nx = 6 and DeltaX = 0.5.
            Dim Nx As Integer = Math.Max(F.Bx / F.Dx, F.nMin)
            Nx = Math.Max(Nx, 1)
            Dim Ny As Integer = Math.Max(F.By / F.Dy, F.nMin)
            Ny = Math.Max(Ny, 1)
            Dim i As Integer
            Dim j As Integer
            Dim SumaX As Double
            'Integrazione della superficie del footing
            Dim DeltaX As Double = F.Bx / Nx
            Dim DeltaY As Double = F.By / Ny
            Dim DeltaSurf As Double = DeltaX * DeltaY
            Dim qX As Double
            ' Each cell carries P·DeltaSurf/(Bx·By), which equals P/(Nx·Ny), e.g. P = 120 over 6 ×
            ' 4 cells gives 5 per cell.
            Dim n1 As Double = Math.Min(F.IsActive.GetUpperBound(0), MyN)

            'Per permettere un calcolo omogeneo
            'con la versione per pareti, porto il valore della pressione per area ad area unitaria
            qX = F.P(n1) * DeltaSurf / (F.Bx * F.By)

            Dim Xg As Double
            Dim Yg As Double
            Dim Y1 As Double
            Dim qXtemp((Nx - 1), (Ny - 1)) As Double
            For i = 0 To Nx - 1
                For j = 0 To Ny - 1

                    ' Cell centres are laid out in the footing's local axes from its lower-left
                    ' corner, then rotated about the footing centre by the footing angle plus
                    ' THETArad.
                    Xg = F.x - F.Bx / 2 + DeltaX * i + DeltaX / 2 'punrte medio del rettangolino dell'integrazione
                    Yg = F.y - F.By / 2 + DeltaY * j + DeltaY / 2

                    If F.THETA * Math.PI / 180 + THETArad <> 0 Then
                        Call Rotate_Coordinates(Xg, Yg, F.x, F.y, F.THETA * Math.PI / 180 + THETArad)
                    End If


                    If F.IsSurface Then
                        SumaX += Point_Load_Boussinesq_Sx_3D(qX, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                    Else
                        ' The ground is sampled with the same arguments for every cell, so all
                        ' cells take the same above, at or below branch. A footing above ground
                        ' resets the sum to zero on each cell and returns zero.
                        Y1 = Y_Surface(MyN, F.x, ST, MyW, P3, False)
                        If F.z > Y1 Then
                            SumaX = 0
                        ElseIf F.z = Y1 Then
                            SumaX += Point_Load_Boussinesq_Sx_3D(qX, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                        ElseIf F.z < Y1 Then
                            qXtemp(i, j) = Point_Load_Mindlin_Sx_3D(qX, Y1, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                            SumaX += qXtemp(i, j)

                        End If
                    End If

                Next
            Next

            ' A NaN sum leaves the function's return value at its default of zero.
            If SumaX.ToString = "NaN" Then
            Else
                IntegrateFootingLoad = SumaX
            End If

        End Function

        Public Shared Function IntegrateFootingLoad_SZ(
                                                    ByRef F As Footing,
                                                    ByRef MyN As Double,
                                                    ByRef ST As Stage,
                                                    ByRef MyW As WallInstance,
                                                   ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                                                    ByRef v As Double, ByRef THETArad As Double,
                                                    ByRef P3 As Project3D_Deep) As Double

            ' Uses the same grid and per-cell share as IntegrateFootingLoad, but for vertical
            ' stress. MyN indexes P directly, so callers pass an already clamped stage, as
            ' Footing_Sz does with n1.
            Dim Nx As Integer = Math.Max(F.Bx / F.Dx, F.nMin)
            Nx = Math.Max(Nx, 1)
            Dim Ny As Integer = Math.Max(F.By / F.Dy, F.nMin)
            Ny = Math.Max(Ny, 1)
            Dim i As Integer
            Dim j As Integer
            Dim SumaX As Double
            'Integrazione della superficie del footing

            Dim DeltaX As Double = F.Bx / Nx
            Dim DeltaY As Double = F.By / Ny
            Dim DeltaSurf As Double = DeltaX * DeltaY
            Dim qX As Double
            'Per permettere un calcolo omogeneo
            'con la versione per pareti, porto il valore della pressione per area ad area unitaria
            qX = F.P(MyN) * DeltaSurf / (F.Bx * F.By)
            Dim Xg As Double
            Dim Yg As Double

            ' This base-level test uses exact equality, without Footing_Sz's rounding. When it
            ' holds, the result is the contact pressure inside the rotated footprint and zero
            ' outside.
            If Z = F.z Then
                Dim X1(3) As Double
                Dim Y1(3) As Double
                Dim ysez() As Double
                X1(0) = F.x - F.Bx / 2
                Y1(0) = F.y - F.By / 2
                X1(1) = X1(0) + F.Bx
                Y1(1) = Y1(0)
                X1(2) = X1(1)
                Y1(2) = F.y + F.By / 2
                X1(3) = X1(0)
                Y1(3) = Y1(2)
                If F.THETA <> 0 Then
                    Call Rotate_CoordinatesMult(X1, Y1, F.x, F.y, F.THETA * Math.PI / 180)
                End If

                If Inter_ClosedPath_MultiYatX(X1, Y1, ysez, X, Y <> 0) Then
                    If Y <= Math.Max(ysez(0), ysez(ysez.GetUpperBound(0))) And Y >= Math.Min(ysez(0), ysez(ysez.GetUpperBound(0))) Then
                        SumaX = (F.P(MyN) / (F.Bx * F.By))
                    Else
                        SumaX = 0
                    End If
                Else
                    SumaX = 0
                End If
                'ad attivazione allo stage selezionato completamente caricato sul lembo superiore

            Else
                Dim Y1 As Double
                For i = 0 To Nx - 1
                    For j = 0 To Ny - 1
                        Xg = F.x - F.Bx / 2 + DeltaX * i + DeltaX / 2 'punrte medio del rettangolino dell'integrazione
                        Yg = F.y - F.By / 2 + DeltaY * j + DeltaY / 2
                        If F.THETA * Math.PI / 180 + THETArad <> 0 Then
                            Call Rotate_Coordinates(Xg, Yg, F.x, F.y, F.THETA * Math.PI / 180 + THETArad)
                        End If


                        If F.IsSurface Then
                            SumaX += Point_Load_Boussinesq_Sz_3D(qX, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                        Else
                            ' As in the horizontal integration, the ground is sampled at F.x for
                            ' every cell, so a footing above ground gives zero.
                            Y1 = Y_Surface(MyN, F.x, ST, MyW, P3, False)
                            If F.z > Y1 Then
                                SumaX = 0
                            ElseIf F.z = Y1 Then
                                SumaX += Point_Load_Boussinesq_Sz_3D(qX, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                            ElseIf F.z < Y1 Then
                                SumaX += Point_Load_Mindlin_Sz_3D(qX, Y1, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                            End If
                        End If

                    Next
                Next

            End If


            ' A NaN sum returns the default zero.
            If SumaX.ToString = "NaN" Then
            Else
                IntegrateFootingLoad_SZ = SumaX
            End If
        End Function
        Public Shared Function IntegrateFootingLoad_SZ3D(
                                                    ByRef F As Footing,
                                                    ByRef MyN As Double,
                                                    ByRef X As Double, ByRef Y As Double, ByRef Z As Double,
                                                    ByRef v As Double, ByRef THETArad As Double,
                                                    ByRef P3 As Project3D_Deep) As Double

            ' Vertical grid integration without ground-surface data. At the base level it gives
            ' the contact pressure inside the footprint; elsewhere it gives the Boussinesq sum
            ' over all Nx·Ny cells.
            Dim Nx As Integer = Math.Max(F.Bx / F.Dx, F.nMin)
            Nx = Math.Max(Nx, 1)
            Dim Ny As Integer = Math.Max(F.By / F.Dy, F.nMin)
            Ny = Math.Max(Ny, 1)
            Dim i As Integer
            Dim j As Integer
            Dim SumaX As Double
            'Integrazione della superficie del footing

            Dim DeltaX As Double = F.Bx / Nx
            Dim DeltaY As Double = F.By / Ny
            Dim DeltaSurf As Double = DeltaX * DeltaY
            Dim qX As Double
            'Per permettere un calcolo omogeneo
            'con la versione per pareti, porto il valore della pressione per area ad area unitaria
            qX = F.P(MyN) * DeltaSurf / (F.Bx * F.By)
            Dim Xg As Double
            Dim Yg As Double

            If Z = F.z Then
                Dim X1(3) As Double
                Dim Y1(3) As Double
                Dim ysez() As Double
                X1(0) = F.x - F.Bx / 2
                Y1(0) = F.y - F.By / 2
                X1(1) = X1(0) + F.Bx
                Y1(1) = Y1(0)
                X1(2) = X1(1)
                Y1(2) = F.y + F.By / 2
                X1(3) = X1(0)
                Y1(3) = Y1(2)
                If F.THETA <> 0 Then
                    Call Rotate_CoordinatesMult(X1, Y1, F.x, F.y, F.THETA * Math.PI / 180)
                End If

                If Inter_ClosedPath_MultiYatX(X1, Y1, ysez, X, Y <> 0) Then
                    If Y <= Math.Max(ysez(0), ysez(ysez.GetUpperBound(0))) And Y >= Math.Min(ysez(0), ysez(ysez.GetUpperBound(0))) Then
                        SumaX = (F.P(MyN) / (F.Bx * F.By))
                    Else
                        SumaX = 0
                    End If
                Else
                    SumaX = 0
                End If
                'ad attivazione allo stage selezionato completamente caricato sul lembo superiore

            Else
                For i = 0 To Nx - 1
                    For j = 0 To Ny - 1
                        Xg = F.x - F.Bx / 2 + DeltaX * i + DeltaX / 2 'punrte medio del rettangolino dell'integrazione
                        Yg = F.y - F.By / 2 + DeltaY * j + DeltaY / 2
                        If F.THETA * Math.PI / 180 + THETArad <> 0 Then
                            Call Rotate_Coordinates(Xg, Yg, F.x, F.y, F.THETA * Math.PI / 180 + THETArad)
                        End If
                        ' Each cell acts as a point load of P/(Nx·Ny) at its centre, at the
                        ' footing base level.
                        SumaX += Point_Load_Boussinesq_Sz_3D(qX, Xg, Yg, F.z, X, Y, Z, v, THETArad)
                    Next
                Next
            End If


            ' A NaN sum returns the default zero.
            If SumaX.ToString = "NaN" Then
            Else
                IntegrateFootingLoad_SZ3D = SumaX
            End If
        End Function

        'Somma le tensioni verticali indotte nel punto dai footing attivi
        Public Shared Function Calculate_SZ_Footings_AtPoint(ByRef MyN As Integer, ByRef FT As List(Of Footing), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double

            ' Sums the vertical stress at (x, y, z) from every footing active at stage MyN,
            ' skipping buried footings according to where they and the point lie relative to the
            ' wall. A Nothing list gives 0.
            Dim FtNum As Integer
            Dim FszPar As Double
            Dim SumSZ As Double
            If FT IsNot Nothing Then
                ' Any exception ends the loop silently, and the sum built so far is returned.
                Try
                    For FtNum = 0 To FT.Count - 1
                        If FT(FtNum).IsActive(MyN) Then
                            ' myParetex1 shifts the wall x by the footing's y offset times the
                            ' sine of the section angle. myParetex2 adds the wall width times the
                            ' cosine, so an angle of 0 gives MyW.x and MyW.x + MyW.w.
                            Dim myParetex1 As Double = MyW.x + (FT(FtNum).y - MyW.y) * Math.Sin(DS.AngleFromY * Math.PI / 180)
                            Dim myParetex2 As Double = MyW.x + MyW.w * Math.Cos(DS.AngleFromY * Math.PI / 180)
                            ' A footing is skipped when its base is above MyW.Top − MyW.L and one
                            ' of two cases holds. Either its x lies between the two bounds, or it
                            ' lies beyond one bound while the point x is past the wall on the
                            ' opposite side.
                            If FT(FtNum).x >= myParetex1 And FT(FtNum).x <= myParetex2 Then
                                If FT(FtNum).z > MyW.Top - MyW.L Then
                                    Continue For 'analizzo il prossimo footing
                                End If
                            ElseIf FT(FtNum).x <= myParetex1 And x >= MyW.x + MyW.w Then
                                If FT(FtNum).z > MyW.Top - MyW.L Then
                                    Continue For 'analizzo il prossimo footing
                                End If
                            ElseIf FT(FtNum).x >= myParetex2 And x <= MyW.x Then
                                If FT(FtNum).z > MyW.Top - MyW.L Then
                                    Continue For 'analizzo il prossimo footing
                                End If
                            End If
                            'THETArad e' forzato a zero proprio per ripristinare la geometria originale che dovra' essere ruotata in 3D in seguito
                            Call Footing_Sz(FT(FtNum), MyN, ST, x, y, z, FszPar, MyW, v, 0, P3)
                            SumSZ += FszPar
                        End If
                    Next
                Catch ex As Exception
                End Try

            End If
            Calculate_SZ_Footings_AtPoint = SumSZ
        End Function


    End Class

End Module
