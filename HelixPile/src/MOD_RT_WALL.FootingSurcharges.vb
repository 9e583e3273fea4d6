' Sums how line loads, footings and strip surcharges act on a retaining wall at stage MyN, as
' overturning and resisting moments about a point (Xc, Yc) plus driving, resisting, downward and
' upward force totals. Separately, it spreads footing loads onto support lines as nodal loads qy.
' The list routines for line loads and strip surcharges skip loads inactive at the stage and send
' non-permanent ones to the _LL totals and permanent ones to the _LP totals. The per-load routines
' then add into the shared ByRef totals, which are only ever added to, so their starting values
' come from the caller. A footing resting on the wall crest becomes a temporary line load, while
' other footings go through P_FootingWithinSlice onto an RT_Wall's RL lines or an RT_Line.
' Exceptions inside the Try blocks are caught and dropped, so a failure keeps whatever was already
' summed.
Imports GMap.NET.MapProviders
Imports MathNet.Numerics.Distributions
Imports Microsoft.Office.Interop
Imports netDxf.Entities
Imports System.Reflection
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Sends each line load active at stage MyN to one of two accumulator sets: loads whose type
    ''' IsPermanent reports false go to the _LL totals, the rest to the _LP totals. A factor of 1
    ''' goes to the per-load routine in both cases. If the loop itself raises an exception it ends
    ''' there, and the loads already added stay in the totals.
    ''' </summary>
    Public Sub Calc_RT_Mlineloads(ByRef MyN As Integer,
                                    ByRef L As List(Of MOD_LineLoads.LineLoad),
                                    ByRef R As RT_Wall,
                                    ByRef MyW As WallInstance,
                                    ByRef ST As Stage,
                                    ByRef Xc As Double,
                                    ByRef Yc As Double,
                                    ByRef Mdr_LL As Double,
                                    ByRef Mres_LL As Double,
                                    ByRef FxDR_LL As Double,
                                    ByRef FXres_LL As Double,
                                    ByRef DR_Side As Double,
                                    ByRef FZdown_LL As Double,
                                    ByRef FZup_LL As Double,
                                    ByRef Mdr_LP As Double,
                                    ByRef Mres_LP As Double,
                                    ByRef FxDR_LP As Double,
                                    ByRef FXres_LP As Double,
                                    ByRef FZdown_LP As Double,
                                    ByRef FZup_LP As Double,
                                    ByRef P3 As Project3D_Deep)

        ' An empty list returns before the Try and leaves every total as the caller set it.
        If L.Count = 0 Then Exit Sub
        Dim i As Integer
        Dim LF As Double = 1

        Try
            LF = 1   'no load factor for normal loads (not analyzed in DS)  (12 FEBRERO 2013)
            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = True Then
                    If LoadType.IsPermanent(L(i).Type) = False Then
                        Calc_RT_MlineLoad(MyN, L(i), R, MyW, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, LF, P3)
                    Else
                        Calc_RT_MlineLoad(MyN, L(i), R, MyW, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, LF, P3)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Adds one line load's effect at stage MyN, scaled by LF, to the moments about (Xc, Yc) and to
    ''' the horizontal and vertical force totals. DR_Side decides which direction is driving, so the
    ''' same load lands in Mdr for one sign and in Mres for the other.
    ''' </summary>
    Public Sub Calc_RT_MlineLoad(ByRef MyN As Integer,
                                    ByRef L As LineLoad,
                                    ByRef R As RT_Wall,
                                    ByRef MyW As WallInstance,
                                    ByRef ST As Stage,
                                    ByRef Xc As Double,
                                    ByRef Yc As Double,
                                    ByRef Mdr As Double,
                                    ByRef Mres As Double,
                                    ByRef FxDR As Double,
                                    ByRef FXres As Double,
                                    ByRef DR_Side As Double,
                                    ByRef FZdown As Double,
                                    ByRef FZup As Double,
                                    ByRef LF As Double,
                                    ByRef P3 As Project3D_Deep)


        Dim xx() As Double   'x de las intersecciones con muro

        Try

            If L.IsActive(MyN) = False Then Exit Sub
            ' Inter_ClosedPath_MultiYatX fills xx with the crossings of the vertical line x = L.X
            ' with the wall outline R.x/R.y. When it reports failure, the load's x misses the wall
            ' and nothing is added. A load whose Z lies below the last entry of xx is skipped
            ' next.
            If Mod_Math.Inter_ClosedPath_MultiYatX(R.x, R.y, xx, L.X, True) = False Then Exit Sub
            '--------------------------------- ZS en X
            If L.Z(MyN) < xx(xx.GetUpperBound(0)) Then Exit Sub

            '-------------------- AL MENOS PASA POR EL MURO Y HAY URL:
            Dim YSUR As Double
            ' The surface test runs only when Detect_RT_Wall_POS returns a negative value. Then
            ' the load counts only if its Z is not above the ground level that Y_Surface gives at
            ' L.X.
            If Detect_RT_Wall_POS(R, L.X, L.Z(MyN)) < 0 Then     'el punto de aplicación está sobre el nivel del terreno
                YSUR = Y_Surface(MyN, L.X, ST, MyW, R, P3)
                If L.Z(MyN) > YSUR Then Exit Sub
            End If

            '-------------------- OK, SUMA MTOS RESISTENTES Y DE VUELCO:

            Dim Mo As Double
            Dim M_res As Double
            Dim FX As Double
            Select Case DR_Side
                Case -1 'ok
                Case Else
            End Select


            ' The lever arm Xc - L.X is signed by -DR_Side, so a non-negative product is
            ' stabilizing. Example: Xc = 2, L.X = 5, Pz = 10, LF = 1, DR_Side = -1 gives Mo =
            ' (-3)(10)(1)(1) = -30, so 30 goes to Mdr. With DR_Side = 1 the same load gives +30
            ' into Mres.
            Mo = ((Xc - L.X) * L.Pz(MyN) * LF) * (-DR_Side)
            ' A zero moment takes the resisting branch, where it adds nothing.
            If Mo >= 0 Then
                Mres += Math.Abs(Mo)
            Else
                Mdr += Math.Abs(Mo)   'vuelco
            End If

            '-------------------------------- SUMA Fz
            FZdown += Math.Max(L.Pz(MyN) * LF, 0)
            ' Together with the FZdown line above, a positive Pz·LF counts as downward force and a
            ' negative one as an upward magnitude. Pz = -8 with LF = 1 adds 8 to FZup and nothing
            ' to FZdown.
            FZup += Math.Abs(Math.Min(L.Pz(MyN) * LF, 0))

            '-------------------------------- SUMA Fx
            FX = Math.Abs(Math.Max(DR_Side * L.Px(MyN) * LF, 0))
            ' Horizontal force in the DR_Side direction (DR_Side·Px·LF > 0) is resisting. Its arm
            ' L.Z - Yc is signed, so a load below Yc lowers Mres.
            FXres += FX
            Mres += FX * (L.Z(MyN) - Yc)

            ' The opposite sign of the same product is driving, so for a non-zero DR_Side·Px·LF
            ' exactly one branch adds. Example: DR_Side = -1, Px = 4, LF = 1 gives a resisting
            ' product of -4, which adds nothing, and a driving one of 4, so FxDR gains 4 and Mdr
            ' gains 4·(L.Z - Yc).
            FX = Math.Abs(Math.Max(-DR_Side * L.Px(MyN) * LF, 0))
            FxDR += FX
            Mdr += FX * (L.Z(MyN) - Yc)


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Same routing as the unfactored overload, but it passes the soil code case s and
    ''' FAVORABLE_IS_DOWN. Each load then takes factors from its own type instead of a fixed factor
    ''' of 1.
    ''' </summary>
    Public Sub Calc_RT_Mlineloads(ByRef MyN As Integer,
                                    ByRef L As List(Of MOD_LineLoads.LineLoad),
                                    ByRef R As RT_Wall,
                                    ByRef MyW As WallInstance,
                                    ByRef ST As Stage,
                                    ByRef Xc As Double,
                                    ByRef Yc As Double,
                                    ByRef Mdr_LL As Double,
                                    ByRef Mres_LL As Double,
                                    ByRef FxDR_LL As Double,
                                    ByRef FXres_LL As Double,
                                    ByRef DR_Side As Double,
                                    ByRef FZdown_LL As Double,
                                    ByRef FZup_LL As Double,
                                    ByRef Mdr_LP As Double,
                                    ByRef Mres_LP As Double,
                                    ByRef FxDR_LP As Double,
                                    ByRef FXres_LP As Double,
                                    ByRef FZdown_LP As Double,
                                    ByRef FZup_LP As Double,
                                    ByRef s As SoilCodeCase,
                                    ByRef FAVORABLE_IS_DOWN As Boolean,
                                    ByRef P3 As Project3D_Deep)

        ' An empty list returns before the Try without touching any total.
        If L.Count = 0 Then Exit Sub
        Dim i As Integer

        Try

            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = True Then
                    If LoadType.IsPermanent(L(i).Type) = False Then
                        Calc_RT_MlineLoad(MyN, L(i), R, MyW, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, s, FAVORABLE_IS_DOWN, P3)
                    Else
                        Calc_RT_MlineLoad(MyN, L(i), R, MyW, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, s, FAVORABLE_IS_DOWN, P3)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Factored counterpart of the LF routine, with the same geometric filters and sign rules. The
    ''' favourable factor LFfav and the destabilizing factor LFdes for this load's type and code
    ''' case are applied separately, each to the components that help or harm stability.
    ''' </summary>
    Public Sub Calc_RT_MlineLoad(ByRef MyN As Integer,
                                    ByRef L As LineLoad,
                                    ByRef R As RT_Wall,
                                    ByRef MyW As WallInstance,
                                    ByRef ST As Stage,
                                    ByRef Xc As Double,
                                    ByRef Yc As Double,
                                    ByRef Mdr As Double,
                                    ByRef Mres As Double,
                                    ByRef FxDR As Double,
                                    ByRef FXres As Double,
                                    ByRef DR_Side As Double,
                                    ByRef FZdown As Double,
                                    ByRef FZup As Double,
                                    ByRef s As SoilCodeCase,
                                    ByRef FAVORABLE_VERT_IS_DOWN As Boolean,
                                    ByRef P3 As Project3D_Deep)


        Dim xx() As Double   'x de las intersecciones con muro
        Dim YSUR As Double
        Dim Mo As Double
        Dim M_res As Double
        Dim FX As Double
        Dim LFfav As Double
        Dim LFdes As Double

        Try

            If L.IsActive(MyN) = False Then Exit Sub
            If Mod_Math.Inter_ClosedPath_MultiYatX(R.x, R.y, xx, L.X, True) = False Then Exit Sub

            ' Fills LFdes and LFfav from the load's Type and the code case, with both flags passed
            ' as False. This runs before the height and surface checks, so it is called even for
            ' loads that are then skipped.
            Call SetSoilCaseLoadFactors(L.Type, s, LFdes, LFfav, False, False)

            ' Same filters as the unfactored routine: a load below the last crossing in xx is
            ' skipped, and so is one above the ground surface at L.X wherever Detect_RT_Wall_POS
            ' is negative.
            If L.Z(MyN) < xx(xx.GetUpperBound(0)) Then Exit Sub
            If Detect_RT_Wall_POS(R, L.X, L.Z(MyN)) < 0 Then     'el punto de aplicación está sobre el nivel del terreno
                YSUR = Y_Surface(MyN, L.X, ST, MyW, R, P3)
                If L.Z(MyN) > YSUR Then Exit Sub
            End If

            '-------------------- OK, SUMA MTOS RESISTENTES Y DE VUELCO:


            Select Case DR_Side
                Case -1 'ok
                Case Else
            End Select

            ' Mo is formed without factors, so its sign alone picks the branch; the factor comes
            ' after. Stabilizing magnitudes take LFfav and overturning ones take LFdes: |Mo| = 30
            ' with LFdes = 1.5 adds 45 to Mdr.
            Mo = ((Xc - L.X) * L.Pz(MyN)) * (-DR_Side)
            If Mo >= 0 Then
                Mres += Math.Abs(Mo) * LFfav
            Else
                Mdr += Math.Abs(Mo) * LFdes  'vuelco
            End If

            '-------------------------------- SUMA Fz
            If FAVORABLE_VERT_IS_DOWN = True Then
                ' FAVORABLE_VERT_IS_DOWN tells which vertical direction helps stability. When it
                ' is true, downward Pz takes LFfav and upward Pz takes LFdes: Pz = 10 with LFfav =
                ' 0.9 adds 9 to FZdown.
                FZdown += Math.Max(L.Pz(MyN) * LFfav, 0)
                FZup += Math.Abs(Math.Min(L.Pz(MyN) * LFdes, 0))
            Else
                ' Here upward force is the favourable one, so the factors swap: downward Pz takes
                ' LFdes and upward Pz takes LFfav.
                FZdown += Math.Max(L.Pz(MyN) * LFdes, 0)
                FZup += Math.Abs(Math.Min(L.Pz(MyN) * LFfav, 0))
            End If

            '-------------------------------- SUMA Fx
            FX = Math.Abs(Math.Max(DR_Side * L.Px(MyN) * LFfav, 0))
            ' The resisting horizontal part was scaled by LFfav before its sign test, and the
            ' driving part below uses LFdes. Both moment arms about Yc are L.Z - Yc, as in the
            ' unfactored routine.
            FXres += FX
            Mres += FX * (L.Z(MyN) - Yc)

            FX = Math.Abs(Math.Max(-DR_Side * L.Px(MyN) * LFdes, 0))
            FxDR += FX
            Mdr += FX * (L.Z(MyN) - Yc)


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Spreads every footing active at stage MyN onto the wall's support lines R.RL through
    ''' Calc_RT_Wall_FootingSur. MyW.RES.y, not the Ywall argument, is passed on as the wall's y
    ''' position.
    ''' </summary>
    Public Sub Calc_RT_WallFootingsSur(ByRef MyN As Integer,
                                       ByRef R As RT_Wall,
                                       ByRef FT As List(Of Footing),
                                       ByRef MyW As WallResults,
                                       ByRef Xwall As Double,
                                       ByRef Ywall As Double,
                                       ByRef ST As Stage,
                                       ByRef GWT As GroundWaterStageData,
                                       ByRef MyB As Boring,
                                       ByRef MyU As Integer,
                                       ByRef MySoils As List(Of Soil),
                                       ByRef DS As DesignSection,
                                       ByRef tempUserCode As General_SoilCode,
                                       ByRef MyWi As WallInstance,
                                       ByRef P3 As Project3D_Deep)


        If FT.Count = 0 Then Exit Sub
        Dim i As Integer
        ' The window half-widths start at half the wall height: R.H = 6 gives YPLUS = YMINUS = 3.
        Dim YPLUS As Double = R.H * 0.5  'para acotar y 
        Dim YMINUS As Double = YPLUS

        Try

            For i = 0 To FT.Count - 1
                ' Only footings active at this stage are passed on; the others add nothing to any
                ' line.
                If FT(i).IsActive(MyN) = True Then Call Calc_RT_Wall_FootingSur(MyN, R, FT(i), MyW, Xwall, MyW.RES.y, ST, MyU, DS, tempUserCode, YPLUS, YMINUS, MyWi, P3)
            Next

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Adds one footing's load, scaled by the first soil case's F_LP, to the vertical nodal loads
    ''' qy of the lines in R.RL at stage MyN. For each segment, the footing share from
    ''' P_FootingWithinSlice is divided by a window width and then by the segment length to give a
    ''' line load. Lines at the bottom or marked as key at this stage get nothing.
    ''' </summary>
    Public Sub Calc_RT_Wall_FootingSur(ByRef MyN As Integer,
                                       ByRef R As RT_Wall,
                                       ByRef FT As Footing,
                                       ByRef MyW As WallResults,
                                       ByRef Xwall As Double,
                                       ByRef Ywall As Double,
                                       ByRef ST As Stage,
                                       ByRef MyU As Integer,
                                       ByRef DS As DesignSection,
                                       ByRef tempUserCode As General_SoilCode,
                                       ByVal Yplus As Double,
                                       ByVal Yminus As Double,
                                       ByRef MyWi As WallInstance,
                                       ByRef P3 As Project3D_Deep)

        Dim ang As Double = (DS.AngleFromY * Math.PI) / 180 '  AngleFromY

        Dim FXt As Double
        Dim i As Integer
        Dim j As Integer
        Dim K As Integer
        Dim iw As Integer
        Dim iEL As Integer
        Dim q As Double
        Dim flp As Double
        Dim xRL1 As Double
        Dim xRL2 As Double
        Dim yRL1 As Double
        Dim yRL2 As Double
        Dim qy1 As Double
        Dim qy2 As Double
        Dim xFTmin As Double
        Dim xFTmax As Double
        Dim Area As Double
        Dim BT As Double
        Dim DymaxMuro As Double
        Dim YRL As Double
        Dim ysur As Double

        ' These starting bounds from Yplus and Yminus are replaced for each segment inside the
        ' loop.
        Dim Ymin As Double = MyW.RES.y - Yminus
        Dim Ymax As Double = MyW.RES.y + Yplus

        Try
            flp = tempUserCode.S(0).F_LP
            ' A footing is skipped here if its x lies within the wall thickness R.Ts from RES.x
            ' and its z equals RES.Top exactly, meaning it rests on the wall.
            ' Calc_RT_Wall_FootingOnTop applies a test of the same kind to take such footings as a
            ' line load.
            If FT.x >= MyW.RES.x And FT.x <= MyW.RES.x + R.Ts And FT.z = MyW.RES.Top Then  'zapata sobre el muro
                Exit Sub
            End If


            If FT.IsActive(MyN) = False Then Exit Sub
            K = R.RL.GetUpperBound(0)
            ' BT is the footing's extent projected through THETA in degrees: THETA = 0 gives By
            ' and THETA = 90 gives Bx. Example: Bx = 2, By = 3, THETA = 30 gives 2·0.5 + 3·0.866 ≈
            ' 3.60.
            BT = FT.Bx * Math.Sin(FT.THETA * Math.PI / 180) + FT.By * Math.Cos(FT.THETA * Math.PI / 180)
            ' xFTmin and xFTmax span the width Bx about the footing centre: x = 4 with Bx = 2
            ' gives 3 to 5.
            xFTmin = FT.x - FT.Bx / 2
            xFTmax = FT.x + FT.Bx / 2

            ' Any exception in this inner Try ends the loop over lines, and qy values already
            ' written for earlier segments are kept.
            Try
                For i = 0 To K
                    ' Lines without node coordinates or without an IsAtBot array are skipped
                    ' before IsAtBot(MyN) is read.
                    If R.RL(i).xp IsNot Nothing AndAlso R.RL(i).IsAtBot IsNot Nothing Then
                        'vertical
                        If R.RL(i).IsAtBot(MyN) = False And R.RL(i).IsKey(MyN) = False Then
                            j = R.RL(i).xp.GetUpperBound(0)
                            ' Only lines whose first and last x differ take vertical load; a line
                            ' with equal end x values gets none here.
                            If R.RL(i).xp(0) <> R.RL(i).xp(j) Then
                                ' q0 is taken once, before any segment of this footing writes to
                                ' the line.
                                Dim q0(j) As Double
                                For iw = 0 To j
                                    q0(iw) = R.RL(i).qy(iw, MyN)
                                Next iw
                                For iw = 0 To j - 1
                                    xRL1 = R.RL(i).xp(iw)
                                    yRL1 = R.RL(i).yp(iw)
                                    xRL2 = R.RL(i).xp(iw + 1)
                                    yRL2 = R.RL(i).yp(iw + 1)
                                    qy1 = 0
                                    qy2 = 0
                                    ysur = Y_Surface(MyN, xRL1, ST, MyWi, P3, False)
                                    ysur = Y_Surface(MyN, xRL2, ST, MyWi, P3, False)

                                    ' The window about MyW.RES.y has a total width of BT + FT.z -
                                    ' yRL1, the footing extent plus the drop from the footing
                                    ' level to the segment's first node. Example: BT = 3, FT.z =
                                    ' 10, yRL1 = 5 gives a width of 8, so the window is RES.y ± 4.
                                    Ymin = MyW.RES.y - ((BT + FT.z - yRL1) * 0.5)
                                    Ymax = MyW.RES.y + ((BT + FT.z - yRL1) * 0.5)
                                    ' DymaxMuro is that width as a magnitude, used as the divisor.
                                    ' When it is zero the division is skipped.
                                    DymaxMuro = Math.Abs(BT + FT.z - yRL1)

                                    q = 0
                                    ' q becomes the share P_FootingWithinSlice returns for this
                                    ' segment, its end nodes and the window, times flp.
                                    q = flp * P_FootingWithinSlice(FT, MyN, Ymin, Ymax, xRL1, xRL2, DS, yRL1, yRL2, P3)

                                    If xRL1 >= xFTmin And xRL1 <= xFTmax Then
                                        q = q
                                    End If


                                    ' Dividing by the window width spreads the share across it:
                                    ' continuing the example, q = 160 over a width of 8 becomes
                                    ' 20.
                                    If DymaxMuro > 0 Then q = q / DymaxMuro
                                    'de momento me quedo con esto que es lo mas sencillo, pero escalando con el ancho de la zapata, q tiene unidades de tensión

                                    If q <> 0 Then
                                        ' Dividing by the segment's horizontal length gives the
                                        ' same value at both end nodes: 20 over a segment from x =
                                        ' 1 to x = 3 gives 10 at each. When q is zero both nodes
                                        ' keep their values.
                                        qy1 = q / Math.Abs(xRL1 - xRL2)  '/ ancho_elemento
                                        qy2 = q / Math.Abs(xRL1 - xRL2)   'carga lineal
                                        ' This footing's values are added to what the line held
                                        ' before it (q0), so several footings add up. A node shared
                                        ' by two segments keeps the later segment's value.
                                        R.RL(i).qy(iw, MyN) = q0(iw) + qy1  'carga lineal
                                        R.RL(i).qy(iw + 1, MyN) = q0(iw + 1) + qy2  'carga lineal
                                    End If


                                Next iw
                            End If
                        End If

                        'Horizontal
                        If R.RL(i).IsAtBot(MyN) = False And R.RL(i).IsKey(MyN) = False Then
                            ' The horizontal part covers only lines whose end y values differ, and
                            ' only while the footing z is at or above the first wall point R.y(0).
                            j = R.RL(i).xp.GetUpperBound(0)
                            If R.RL(i).yp(0) <> R.RL(i).yp(j) Then
                                If FT.z >= R.y(0) Then
                                    For iw = 0 To j
                                        xRL1 = R.RL(i).xp(iw)
                                        yRL1 = R.RL(i).yp(iw)
                                        ysur = Y_Surface(MyN, xRL1, ST, MyWi, R, P3)
                                        ' Only nodes at or below the ground surface at their own x
                                        ' are considered.
                                        If yRL1 <= ysur Then
                                            ' With xDir = 1 a node is kept only when the footing
                                            ' lies to its left (FT.x < node x); with any other
                                            ' xDir only when the footing lies to its right. A
                                            ' footing exactly at the node's x is skipped in both
                                            ' cases.
                                            If R.RL(i).xDir(iw) = 1 Then   'izquierda - derecha
                                                If FT.x >= xRL1 Then
                                                    Continue For
                                                End If
                                            Else
                                                If FT.x > xRL1 Then
                                                Else
                                                    Continue For
                                                End If
                                            End If
                                            YRL = yRL1
                                            ' Find_iAtEL locates the element of MyW at the node's
                                            ' level YRL.
                                            iEL = Find_iAtEL(MyW, YRL)
                                            K = MyW.nPoissonI(iEL)

                                            R.RL(i).qx(iw, MyN) += FXt
                                        End If

                                    Next iw
                                End If
                            End If
                        End If
                    End If

                Next i

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same distribution as the wall version, but onto a single RT_Line. The window half-width
    ''' comes from the excavation height Hexc, and the caller chooses F_LP or F_LPfavor.
    ''' </summary>
    Public Sub Calc_RT_LineFootingsSur(ByRef MyN As Integer,
                                        ByRef R As RT_Line,
                                        ByRef FT As List(Of Footing),
                                        ByRef MyW As WallResults,
                                        ByRef Xwall As Double,
                                        ByRef Ywall As Double,
                                        ByRef ST As Stage,
                                        ByRef MyU As Integer,
                                        ByRef MySoils As List(Of Soil),
                                        ByRef DS As DesignSection,
                                        ByRef tempUserCode As General_SoilCode,
                                        ByRef MyWi As WallInstance,
                                        ByRef P3 As Project3D_Deep,
                                       byref Hexc as double,
                                       byval UseFavorableFactor as boolean)

        If FT.Count = 0 Then Exit Sub
        Dim i As Integer
        ' The half-width is half of Hexc with a floor of 1: Hexc = 1.4 gives 0.7, raised to 1,
        ' while Hexc = 5 gives 2.5.
        Dim YPLUS As Double = Hexc * 0.5
        YPLUS = Math.Max(YPLUS, 1)
        Dim YMINUS As Double = YPLUS

        Try

            For i = 0 To FT.Count - 1
                ' Only footings active at this stage reach the per-footing routine.
                If FT(i).IsActive(MyN) = True Then Call Calc_RT_Line_FootingSur(MyN, R, FT(i), MyW, Xwall, MyW.RES.y, ST, MyU, DS, tempUserCode, YPLUS, YMINUS, MyWi, P3, UseFavorableFactor)
            Next

        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Per-footing counterpart for one RT_Line. It runs the same vertical distribution as
    ''' Calc_RT_Wall_FootingSur on RL.qy, without that routine's on-top exclusion, its IsAtBot and
    ''' IsKey tests, or its horizontal part.
    ''' </summary>
    Public Sub Calc_RT_Line_FootingSur(ByRef MyN As Integer,
                                       ByRef RL As RT_Line,
                                       ByRef FT As Footing,
                                       ByRef MyW As WallResults,
                                       ByRef Xwall As Double,
                                       ByRef Ywall As Double,
                                       ByRef ST As Stage,
                                       ByRef MyU As Integer,
                                       ByRef DS As DesignSection,
                                       ByRef tempUserCode As General_SoilCode,
                                       ByVal Yplus As Double,
                                       ByVal Yminus As Double,
                                       ByRef MyWi As WallInstance,
                                       ByRef P3 As Project3D_Deep,
                                       ByVal UseFavorableFactor As Boolean)

        Dim ang As Double = (DS.AngleFromY * Math.PI) / 180 '  AngleFromY

        Dim FXt As Double
        Dim i As Integer
        Dim j As Integer
        Dim K As Integer
        Dim q As Double
        Dim flp As Double
        Dim xRL1 As Double
        Dim xRL2 As Double
        Dim yRL1 As Double
        Dim yRL2 As Double
        Dim qy1 As Double
        Dim qy2 As Double
        Dim xFTmin As Double
        Dim xFTmax As Double
        Dim Area As Double
        Dim BT As Double
        Dim DymaxMuro As Double
        Dim YRL As Double
        Dim ysur As Double
        Dim FZsur As Double

        Dim Ymin As Double = MyW.RES.y - Yminus
        Dim Ymax As Double = MyW.RES.y + Yplus

        Try
            flp = tempUserCode.S(0).F_LP
            ' UseFavorableFactor swaps the permanent-load factor for the favourable one from the
            ' same first soil case.
            If UseFavorableFactor Then
                flp = tempUserCode.S(0).F_LPfavor
            End If


            If FT.IsActive(MyN) = False Then Exit Sub

            BT = FT.Bx * Math.Sin(FT.THETA * Math.PI / 180) + FT.By * Math.Cos(FT.THETA * Math.PI / 180)
            xFTmin = FT.x - FT.Bx / 2
            xFTmax = FT.x + FT.Bx / 2

            Try
                'vertical
                If RL.xp IsNot Nothing AndAlso RL.IsAtBot IsNot Nothing Then
                    j = RL.xp.GetUpperBound(0)
                    ' Only a line whose end nodes differ in x takes load.
                    If RL.xp(0) <> RL.xp(j) Then
                        ' q0 holds each node's stage value before this footing, so the footing's
                        ' share is added on top of it.
                        Dim q0(j) As Double
                        For i = 0 To j
                            q0(i) = RL.qy(i, MyN)
                        Next i
                        For i = 0 To j - 1
                            xRL1 = RL.xp(i)
                            yRL1 = RL.yp(i)
                            xRL2 = RL.xp(i + 1)
                            yRL2 = RL.yp(i + 1)
                            qy1 = 0
                            qy2 = 0
                            ysur = Y_Surface(MyN, xRL1, ST, MyWi, P3, False)
                            ysur = Y_Surface(MyN, xRL2, ST, MyWi, P3, False)

                            ' The window width BT + FT.z - yRL1 about MyW.RES.y is recomputed for
                            ' each segment, as in the wall routine, so Yplus and Yminus only set
                            ' the starting bounds.
                            Ymin = MyW.RES.y - ((BT + FT.z - yRL1) * 0.5)
                            Ymax = MyW.RES.y + ((BT + FT.z - yRL1) * 0.5)
                            DymaxMuro = Math.Abs(BT + FT.z - yRL1)

                            q = 0
                            q = flp * P_FootingWithinSlice(FT, MyN, Ymin, Ymax, xRL1, xRL2, DS, yRL1, yRL2, P3)

                            If xRL1 >= xFTmin And xRL1 <= xFTmax Then
                                q = q
                            End If


                            ' The share is divided first by the window width and then by the
                            ' segment length, as in the wall routine.
                            If DymaxMuro > 0 Then q = q / DymaxMuro
                            'de momento me quedo con esto que es lo mas sencillo, pero escalando con el ancho de la zapata, q tiene unidades de tensión

                            If q <> 0 Then
                                qy1 = q / Math.Abs(xRL1 - xRL2)  '/ ancho_elemento
                                qy2 = q / Math.Abs(xRL1 - xRL2)   'carga lineal
                                ' An end node shared by two segments ends up with the later
                                ' segment's value.
                                RL.qy(i, MyN) = q0(i) + qy1  'carga lineal
                                RL.qy(i + 1, MyN) = q0(i + 1) + qy2  'carga lineal
                            End If


                        Next i
                    End If
                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Adds the on-top effect of every footing active at stage MyN into the totals. Each footing is
    ''' evaluated into locals reset to zero and then added, so two footings giving 12 and 8 to Mdr
    ''' raise Mdr by 20.
    ''' </summary>
    Public Sub Calc_RT_Wall_FootingsOnTop(ByRef MyN As Integer,
                                           ByRef FT As List(Of Footing),
                                           ByRef R As RT_Wall,
                                           ByRef MyW As WallInstance,
                                           ByRef ST As Stage,
                                           ByRef DR_Side As Integer,
                                           ByRef Xc As Double,
                                           ByRef Yc As Double,
                                           ByRef Mres As Double,
                                           ByRef Mdr As Double,
                                           ByRef FXres As Double,
                                           ByRef FXdr As Double,
                                           ByRef FZdown As Double,
                                           ByRef FZup As Double,
                                           ByRef LFP As Double,
                                          ByRef P3 As Project3D_Deep)
        'genera carga lineal sobre el muro cuando la zapata se apoya encima del muro:

        '- para el calculo de la carga lineal equivalente sobre el muro, calcula P*(b/B), siendo b el ancho del muro bajo la zapata, y B el ancho de la zapata
        Try

            Dim i As Integer
            Dim MOres, MOdr, FX_res, Fx_dr, Fz_up, Fz_down, FzRES As Double


            For i = 0 To FT.Count - 1
                If FT(i).IsActive(MyN) = True Then
                    ' The locals are reset before each call because the callee only adds to them.
                    MOres = 0
                    MOdr = 0
                    FX_res = 0
                    Fx_dr = 0
                    Fz_down = 0
                    Fz_up = 0
                    Call Calc_RT_Wall_FootingOnTop(MyN, FT(i), R, MyW, ST, DR_Side, Xc, Yc, _
                                                   MOres, MOdr, FX_res, Fx_dr, Fz_down, Fz_up, LFP, P3)
                    Mres = Mres + MOres
                    Mdr = Mdr + MOdr
                    FXres = FXres + FX_res
                    FXdr = FXdr + Fx_dr
                    FZup = FZup + Fz_up
                    FZdown = FZdown + Fz_down
                End If
            Next i

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Turns a footing resting on the wall crest into a vertical line load and adds its effect
    ''' through the unfactored Calc_RT_MlineLoad. Only the part of the footing length inside the
    ''' window of width MyW.S around MyW.Y is carried, as P·LC/Ls.
    ''' </summary>
    Public Sub Calc_RT_Wall_FootingOnTop(ByRef MyN As Integer,
                                         ByRef FT As Footing,
                                         ByRef R As RT_Wall,
                                          ByRef MyW As WallInstance,
                                          ByRef ST As Stage,
                                           ByRef DR_Side As Integer,
                                         ByRef Xc As Double,
                                         ByRef Yc As Double,
                                         ByRef Mres As Double,
                                         ByRef Mdr As Double,
                                         ByRef FXres As Double,
                                         ByRef FXdr As Double,
                                         ByRef FZdown As Double,
                                         ByRef FZup As Double,
                                         ByRef LFP As Double,
                                          ByRef P3 As Project3D_Deep)

        Dim Fz As Double
        Dim Ws() As Double
        Dim Ls As Double
        Dim LC As Double
        Dim st_min As Double
        Dim st_max As Double
        Dim FZsur As Double
        Dim FZsur1 As Double
        Dim FXT As Double
        Dim ii As Integer
        Dim iw As Integer
        Dim j As Integer
        Dim q As Double
        Dim qmax As Double
        Dim flp As Double
        Dim xRL1 As Double
        Dim xRL2 As Double
        Dim yRL1 As Double
        Dim yRL2 As Double

        Dim xRL As Double
        Dim yRL As Double
        Dim qy As Double
        Dim Area As Double 'área envuelta por la base de la zapata
        Dim BT As Double  'base total atravesada
        Dim Ymin As Double
        Dim Ymax As Double

        Try
            If FT.IsActive(MyN) = False Then Exit Sub
            ' The footing's x must lie within the wall thickness from MyW.X and its z must equal
            ' MyW.Top exactly; any other footing adds nothing here.
            If FT.x < MyW.X Or FT.x > MyW.X + R.Ts Then Exit Sub
            If FT.z <> MyW.Top Then Exit Sub

            ' The window is MyW.S wide and centred on MyW.Y: MyW.Y = 0 with MyW.S = 4 gives -2 to
            ' 2.
            Dim S As Double = MyW.S * 0.5
            Dim DHT1 As Double = S
            Dim DHT2 As Double = S
            Ymin = MyW.Y - S
            Ymax = MyW.Y + S
            ' Ls is the footing length across the window, from the same THETA projection used for
            ' BT in the surcharge routines.
            Ls = FT.Bx * Math.Sin(FT.THETA * Math.PI / 180) + FT.By * Math.Cos(FT.THETA * Math.PI / 180)
            Ymin = MyW.Y - S
            Ymax = MyW.Y + S
            Dim Cxs As Double
            Dim Cxi As Double

            Cxi = FT.y - Ls / 2
            Cxs = FT.y + Ls / 2

            ' Both ends of the footing span FT.y ± Ls/2 are clamped into the window, so LC is the
            ' overlap length and is zero when the footing lies wholly outside.
            If Cxi < Ymin Then
                Cxi = Ymin
            ElseIf Cxi >= Ymin And Cxi <= Ymax Then
                Cxi = Cxi
            Else
                Cxi = Ymax
            End If

            If Cxs < Ymin Then
                Cxs = Ymin
            ElseIf Cxs >= Ymin And Cxs <= Ymax Then
                Cxs = Cxs
            Else
                Cxs = Ymax
            End If

            LC = Cxs - Cxi
            ' With no overlap nothing is added.
            If LC = 0 Then Exit Sub

            ' Example: window -2 to 2, FT.y = 1.5, Ls = 3. The span 0 to 3 clamps to 0 to 2, so LC
            ' = 2, and P = 90 gives Fz = 60.
            Fz = FT.P(MyN) * LC / Ls

            ' A temporary line load carries Fz. Its arrays are sized to the footing's IsActive
            ' bound so index MyN exists, only stage MyN is set active, and Px is not set here.
            Dim LL As MOD_LineLoads.LineLoad = New MOD_LineLoads.LineLoad
            Dim UBU As Integer
            UBU = FT.IsActive.GetUpperBound(0)
            ReDim Preserve LL.Z(UBU)
            ReDim Preserve LL.Pz(UBU)
            ReDim Preserve LL.Px(UBU)
            ReDim Preserve LL.Z(UBU)
            ReDim Preserve LL.IsActive(UBU)
            LL.IsActive(MyN) = True
            LL.Z(MyN) = FT.z
            LL.Pz(MyN) = Fz
            LL.X = FT.x

            ' The totals go in the callee's parameter order, Mdr before Mres and FXdr before
            ' FXres, with LFP as the factor. The callee still applies its wall-crossing and
            ' ground-surface checks at x = FT.x, z = FT.z.
            Call Calc_RT_MlineLoad(MyN, LL, R, MyW, ST, Xc, Yc, Mdr, Mres, FXdr, FXres, DR_Side, FZdown, FZup, LFP, P3)
            Mres = Mres


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sends each strip surcharge active at stage MyN to Calc_RT_WallStripLoad_Mx: into the _LL
    ''' totals when its type is not permanent, into the _LP totals otherwise. A factor of 1 goes in
    ''' both factor positions.
    ''' </summary>
    Public Sub Calc_RT_WallStripLoads_Mx(ByRef MyN As Integer,
                                            ByRef L As List(Of MOD_StripSurcharges.Surcharge),
                                            ByRef R As RT_Wall,
                                            ByRef ST As Stage,
                                            ByRef Xc As Double,
                                            ByRef Yc As Double,
                                            ByRef Mdr_LL As Double,
                                            ByRef Mres_LL As Double,
                                            ByRef FxDR_LL As Double,
                                            ByRef FXres_LL As Double,
                                            ByRef DR_Side As Double,
                                            ByRef FZdown_LL As Double,
                                            ByRef FZup_LL As Double,
                                            ByRef Mdr_LP As Double,
                                            ByRef Mres_LP As Double,
                                            ByRef FxDR_LP As Double,
                                            ByRef FXres_LP As Double,
                                            ByRef FZdown_LP As Double,
                                            ByRef FZup_LP As Double)

        ' An empty list returns before the Try and leaves all totals unchanged.
        If L.Count = 0 Then Exit Sub
        Dim i As Integer
        Dim LF As Double = 1

        Try
            LF = 1   'no load factor for normal loads (not analyzed in DS)  (12 FEBRERO 2013)
            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = True Then
                    If LoadType.IsPermanent(L(i).Type) = False Then
                        Call Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, LF, LF)
                    Else
                        Call Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, LF, LF)
                    End If
                End If
            Next

        Catch ex As Exception
        End Try


    End Sub


End Module
