Imports HelixPile.Mod_Math


Partial Module MOD_SlopeStabl



    ''' <summary>
    ''' Builds a slip surface from the lower arc of circle (Xc, Yc, R). Each end can have a straight
    ''' wedge, tangent to the circle, rising to the ground. Xs/Ys are filled left to right, and narm
    ''' gets one lever arm per segment. Returns False when an end without a wedge finds no crossing
    ''' with the stage surface.
    ''' </summary>
    Public Function GenerateWedgeCircleSlip(ByRef MyN As Integer,
                                          ByRef Xs() As Double,
                                          ByRef Ys() As Double,
                                          ByRef narm() As Double,
                                          ByRef S As SlopeSearch,
                                          ByRef ST As Stage,
                                          ByVal Xc As Double,
                                          ByVal Yc As Double,
                                          ByVal R As Double,
                                          ByVal DR_Side As Integer,
                                          ByRef MyW As MOD_WallResults.WallInstance,
                                           ByRef P3 As Project3D_Deep) As Boolean

        'Algoritmo per intercettare circonferenze che sono incastrate su esternità


        'this function is similar to the one that generates circular slips for ordinary
        ' problems. The only difference is that the slip surface must hit the external
        ' wall which is present in the stage

        ' RETURNS : TRUE     if the slip surface intersects the external wall
        '           FALSE    otherwise

        '         : Xs() and Ys() arrays of coordinates of the slip surface

        'INPUTS: ST as Stage
        '        S as SlopeSearch
        '        DR_side is -1 if Drivind side is on the left
        '        DR_side is 1 if Drivind side is on the right

        Dim i As Integer
        Dim Y_WallTop As Double

        Dim A_act As Double, A_pas As Double

        Dim YaEND As Double, XaEND As Double
        Dim XpEND As Double, YpEND As Double

        Dim DX_Actfacte As Double
        Dim DX_Pasfacte As Double
        Dim Appo As String

        Dim SLOPE As Double
        Dim WedgeLeftIntersectionFound As Boolean
        Dim WedgeRightIntersectionFound As Boolean

        Dim XactWedge As Double
        Dim YactWedge As Double
        Dim XwedgeLT As Double
        Dim YwedgeLT As Double

        Dim XpasWedge As Double
        Dim YpasWedge As Double
        Dim XwedgeRT As Double
        Dim YwedgeRT As Double

        Dim NptsWact As Integer
        Dim NptsWpas As Integer
        Dim NptsXact As Integer
        Dim NptsXpas As Integer
        Dim DXact As Double
        Dim DXpas As Double

        Dim AlphaAct As Double
        Dim AlphaPas As Double
        Dim JSTART As Integer
        Dim Xa As Double, Ya As Double, Ya1 As Double

        GenerateWedgeCircleSlip = False
        Appo = " " + vbCrLf
        WedgeLeftIntersectionFound = False
        WedgeRightIntersectionFound = False

        'TROVO i punti landside all'esterno del cerchio di arretramento
        'IN BASE AL TIPO DI DRIVING SIDE
        If DR_Side = -1 Then
            If S.IncludeAct Then
                ' The left end sits A_act degrees below the horizontal through the centre. A_act =
                ' 30 and R = 10 place it at (Xc - 8.66, Yc - 5).
                AlphaAct = Math.PI + S.A_act * Math.PI / 180
                XaEND = Xc + R * Math.Cos(AlphaAct)
                YaEND = Yc + R * Math.Sin(AlphaAct)
            End If
            If S.IncludePas Then
                ' The right end mirrors it, A_pas degrees below the horizontal on the right side
                ' of the circle.
                AlphaPas = 2 * Math.PI - S.A_pas * Math.PI / 180
                XpEND = Xc + R * Math.Cos(AlphaPas)
                YpEND = Yc + R * Math.Sin(AlphaPas)
            End If
        End If

        ' With the driving side on the right the angles swap: the passive angle sets the left end
        ' and the active angle the right end. The Act/Pas variables still hold the left and right
        ' ends.
        If DR_Side = 1 Then
            If S.IncludePas Then
                AlphaAct = Math.PI + S.A_pas * Math.PI / 180
                XaEND = Xc + R * Math.Cos(AlphaAct)
                YaEND = Yc + R * Math.Sin(AlphaAct)
            End If
            If S.IncludeAct Then
                AlphaPas = 2 * Math.PI - S.A_act * Math.PI / 180
                XpEND = Xc + R * Math.Cos(AlphaPas)
                YpEND = Yc + R * Math.Sin(AlphaPas)
            End If
        End If


        'intercetto il cerchio con la superficie del terreno
        If DR_Side = -1 Then
            If Not S.IncludeAct Then GoTo NO_LEFT_WEDGE
        Else
            If Not S.IncludePas Then GoTo NO_LEFT_WEDGE
        End If


WEDGE_ON_LEFT:
        '************************************************************************
        'LEFT SIDE
        '***********************************************************************
        'The drive wedge is present in this case
        'STARTING POINT IS at the wall, in the surface slope
        Y_WallTop = Y_Surface(MyN, XaEND, ST, MyW, P3, False)

        ' The wedge is used only when its end point lies at or below the ground. Otherwise control
        ' falls through to the plain circle-surface crossing.
        If YaEND <= Y_WallTop Then
            'SI ESEGUE SE IL CERCHIO DI ARRETRAMENTO RAGGIUNGE LA SUPERFICIE RIPIDA ASSEGNATA
            A_act = AlphaAct
            XactWedge = XaEND
            YactWedge = YaEND
            GenerateWedgeCircleSlip = True
            ' Devo trovare l'intersezione di una linea passante per lo start nord con l'angolo [arctan(aaastart+PIGRECO/2)]
            SLOPE = Math.Tan(AlphaAct + Math.PI / 2)
            WedgeLeftIntersectionFound = Find_Line_StageIntersection(True, XactWedge, YactWedge, SLOPE, ST, XwedgeLT, YwedgeLT)
            If Not WedgeLeftIntersectionFound Then
                Appo = Appo + "Left intersection wedge point not found" + vbCrLf
                GoTo ERROR_FOUND
            End If
            GoTo LEFT_SIDE_DONE
        End If

NO_LEFT_WEDGE:
        '****************************
        'Trovo il punto di intersezione con la superficie di slip cricolare
        GenerateWedgeCircleSlip = SurfaceCircleInter(True, ST, Xc, Yc, R, XactWedge, YactWedge, A_act)
        If Not GenerateWedgeCircleSlip Then
            Appo = Appo + "Left intersection point not found" + vbCrLf
            GoTo ERROR_FOUND
        End If

LEFT_SIDE_DONE:

        If DR_Side = -1 Then
            If Not S.IncludePas Then GoTo NO_RIGHT_WEDGE
        Else
            If Not S.IncludeAct Then GoTo NO_RIGHT_WEDGE
        End If

WEDGE_ON_RIGHT:
        '************************************************************************
        'RIGHT SIDE
        '***********************************************************************
        'The drive wedge is present in this case
        'STARTING POINT IS at the wall, in the surface slope

        Y_WallTop = Y_Surface(MyN, XpEND, ST, MyW, P3, False)

        If YpEND <= Y_WallTop Then


            'SI ESEGUE SE IL CERCHIO DI ARRETRAMENTO RAGGIUNGE LA SUPERFICIE RIPIDA ASSEGNATA
            A_pas = AlphaPas
            XpasWedge = XpEND
            YpasWedge = YpEND
            GenerateWedgeCircleSlip = True
            ' Devo trovare l'intersezione di una linea passante per lo start nord con l'angolo [arctan(aaastart+PIGRECO/2)]
            SLOPE = Math.Tan(AlphaPas - 3 * Math.PI / 2)
            WedgeRightIntersectionFound = Find_Line_StageIntersection(False, XpasWedge, YpasWedge, SLOPE, ST, XwedgeRT, YwedgeRT)
            If Not WedgeRightIntersectionFound Then
                Appo = Appo + "Right intersection wedge point not found" + vbCrLf
                GoTo ERROR_FOUND
            End If
            GoTo RIGHT_SIDE_DONE
        End If

NO_RIGHT_WEDGE:
        '****************************
        'Trovo il punto di intersezione con la superficie di slip cricolare
        GenerateWedgeCircleSlip = SurfaceCircleInter(False, ST, Xc, Yc, R, XpasWedge, YpasWedge, A_pas)
        If Not GenerateWedgeCircleSlip Then
            Appo = Appo + "Right intersection point not found" + vbCrLf
            GoTo ERROR_FOUND
        End If



RIGHT_SIDE_DONE:
        NptsWact = 0
        NptsWpas = 0
        If WedgeLeftIntersectionFound Then
            ' The wedge line always gets at least 4 segments, whatever DX is. A horizontal span of
            ' 3.0 with DX 0.5 gives 6 steps of 0.5; a span of 1.0 gives 4 steps of 0.25.
            NptsWact = Math.Max(Int((XactWedge - XwedgeLT) / S.DX), 4)
            DX_Actfacte = (XactWedge - XwedgeLT) / NptsWact
        End If
        If WedgeRightIntersectionFound Then
            NptsWpas = Math.Max(Int((XwedgeRT - XpasWedge) / S.DX), 4)
            DX_Pasfacte = (XwedgeRT - XpasWedge) / NptsWpas
        End If


        'passo allo step 3
        NptsXact = Math.Max(Int((MyW.X - XactWedge) / S.DX), 5)
        NptsXpas = Math.Max(Int((XpasWedge - (MyW.X + MyW.W())) / S.DX), 5)

        If NptsXact + NptsXpas < S.nX Then
            NptsXact = Int(S.nX * NptsXact / (NptsXact + NptsXpas))
            NptsXpas = S.nX - NptsXact
        End If
        DXact = (MyW.X - XactWedge) / NptsXact
        DXpas = (XpasWedge - (MyW.X + MyW.W())) / NptsXpas
StepNpts_2_Complete:
        ' Point layout: indices 0..NptsWact hold the left wedge, whose last point is the arc
        ' start. Then come NptsXact arc steps up to MyW.X, one point at MyW.X + MyW.W(), NptsXpas
        ' arc steps to the right end, and finally NptsWpas right wedge points. The +1 is the point
        ' at the far wall face.
        ReDim Xs(NptsXact + NptsXpas + NptsWact + NptsWpas + 1)
        ReDim Ys(NptsXact + NptsXpas + NptsWact + NptsWpas + 1)

        'STEP 3
        'definizione dei punti su superfice per passi orizzontali "DX_facte" o "DX_pasFACTE"

        If WedgeLeftIntersectionFound Then
            Xs(0) = XwedgeLT
            Ys(0) = YwedgeLT
            SLOPE = Math.Tan(AlphaAct + Math.PI / 2)
            For i = 1 To NptsWact
                Xs(i) = Xs(0) + i * DX_Actfacte
                Ys(i) = Ys(0) + SLOPE * (Xs(i) - Xs(0))
            Next i
        End If
        '************************ACTWEDGE SECTION
        Xs(NptsWact) = XactWedge
        ' The minus root means the slip always follows the lower half of the circle.
        Ys(NptsWact) = -Math.Sqrt(Math.Pow(R, 2) - Math.Pow((Xs(NptsWact) - Xc), 2)) + Yc

        For i = NptsWact + 1 To NptsWact + NptsXact
            Xs(i) = Xs(i - 1) + DXact
            Ys(i) = -Math.Sqrt(Math.Pow(R, 2) - Math.Pow((Xs(i) - Xc), 2)) + Yc
        Next i

        ' The arc jumps from MyW.X straight to MyW.X + MyW.W(), so no point falls inside the wall
        ' width.
        Xs(NptsWact + NptsXact + 1) = MyW.X + MyW.W() 'XwithoutSurch
        Ys(NptsWact + NptsXact + 1) = -Math.Sqrt(Math.Pow(R, 2) - Math.Pow((Xs(NptsWact + NptsXact + 1) - Xc), 2)) + Yc

        For i = NptsWact + NptsXact + 2 To NptsWact + NptsXact + NptsXpas + 1
            Xs(i) = Xs(i - 1) + DXpas
            ' Abs keeps Sqrt from returning NaN when accumulated DXpas steps carry the last point
            ' slightly outside the circle.
            Ys(i) = -Math.Sqrt(Math.Abs(Math.Pow(R, 2) - Math.Pow((Xs(i) - Xc), 2))) + Yc
        Next i

        If WedgeRightIntersectionFound Then
            ' JSTART is the last arc point. It is reset to the exact right wedge start before the
            ' wedge points follow it.
            JSTART = NptsWact + NptsXact + NptsXpas + 1
            Xs(JSTART) = XpasWedge
            Ys(JSTART) = YpasWedge

            SLOPE = Math.Tan(AlphaPas - 3 * Math.PI / 2)
            For i = JSTART + 1 To JSTART + NptsWpas
                Xs(i) = Xs(JSTART) + (i - JSTART) * DX_Pasfacte
                Ys(i) = Ys(JSTART) + SLOPE * (Xs(i) - Xs(JSTART))
            Next i
        End If

        ReDim narm(NptsXact + NptsXpas + NptsWact + NptsWpas)
        If WedgeLeftIntersectionFound Then
            For i = 0 To NptsWact - 1
                ' Lever arm of a wedge segment. SLOPE is the slope of the segment's normal, and
                ' that normal is drawn through the segment midpoint. The arm is Xc minus Ya1, the
                ' X where that normal reaches the centre's level. Example: centre (0, 0), R = 10,
                ' wedge touching the circle at 225°. The segment from (-8.57, -5.57) to (-7.57,
                ' -6.57) has midpoint (-8.07, -6.07) and SLOPE = 1, which gives Ya1 = -2.0 and an
                ' arm of 2.0.
                SLOPE = -(Xs(i + 1) - Xs(i)) / (Ys(i + 1) - Ys(i))
                Xa = (Xs(i) + Xs(i + 1)) / 2
                Ya = (Ys(i) + Ys(i + 1)) / 2
                ' A horizontal segment gives an infinite SLOPE, so Ya1 equals Xa. A vertical
                ' segment gives SLOPE 0 and takes the Else branch. Both end as Xc - Xa.
                If SLOPE <> 0 Then
                    Ya1 = (Yc - Ya) / SLOPE + Xa
                    narm(i) = Xc - Ya1
                Else
                    narm(i) = Xc - Xa
                End If
            Next i
        End If

        ' Arc segments get a zero arm because their normals pass through the centre.
        For i = NptsWact To NptsWact + NptsXact + NptsXpas - 1
            narm(i) = 0
        Next i

        If WedgeRightIntersectionFound Then
            For i = NptsWact + NptsXact + NptsXpas To NptsWact + NptsXact + NptsXpas + NptsWpas
                SLOPE = -(Xs(i + 1) - Xs(i)) / (Ys(i + 1) - Ys(i))
                Xa = (Xs(i) + Xs(i + 1)) / 2
                Ya = (Ys(i) + Ys(i + 1)) / 2
                If SLOPE <> 0 Then
                    Ya1 = (Yc - Ya) / SLOPE + Xa
                    narm(i) = Xc - Ya1
                Else
                    narm(i) = Xc - Xa
                End If
            Next i
        End If

ERROR_FOUND:


    End Function

    ''' <summary>
    ''' Same construction, but against the ground profile Xground/Zground and the design section
    ''' rather than the stage. It also reports whether each wedge was built and where it meets the
    ''' arc. ActAngle and PasAngle are used instead of the angles in S.
    ''' </summary>
    Public Function GenerateWedgeCircleSlipNEW(ByRef MyN As Integer,
                                          ByRef Xs() As Double,
                                          ByRef Ys() As Double,
                                          ByRef narm() As Double,
                                          ByRef S As SlopeSearch,
                                          ByVal Xc As Double,
                                          ByVal Yc As Double,
                                          ByVal R As Double,
                                          ByVal DR_Side As Integer,
                                                 ByRef Xground() As Double,
                                           ByRef Zground() As Double,
                                           ByRef DS As DesignSection,
                                             ByRef ActAngle As Double,
                                          ByRef PasAngle As Double,
                                       ByRef LeftWedgeExists As Boolean,
                                      ByRef RightWedgeExists As Boolean,
                                       ByRef XwedgeLB As Double,
                                      ByRef XwedgeRB As Double,
                                      ByRef P3 As Project3D_Deep) As Boolean

        'Algoritmo per intercettare circonferenze che sono incastrate su esternità


        'this function is similar to the one that generates circular slips for ordinary
        ' problems. The only difference is that the slip surface must hit the external
        ' wall which is present in the stage

        ' RETURNS : TRUE     if the slip surface intersects the external wall
        '           FALSE    otherwise

        '         : Xs() and Ys() arrays of coordinates of the slip surface

        'INPUTS: S as SlopeSearch
        '        DR_side is -1 if Drivind side is on the left
        '        DR_side is 1 if Drivind side is on the right

        Dim i, Jmax As Integer
        Dim NInter As Integer
        Dim NPts As Integer
        Dim AtLeft As Boolean
        Dim Xinter() As Double
        Dim Yinter() As Double
        Dim AlphaInter() As Double
        Dim YgroundLeft As Double
        Dim YgroundRight As Double

        Dim XactStartSurf As Double, YactStartSurf As Double
        Dim YpasStartSurf As Double, XpasStartSurf As Double

        Dim NptsWact As Integer
        Dim NptsWpas As Integer
        Dim JmaxL As Integer
        Dim JmaxR As Integer
        Dim JSTART As Integer


        Dim DX_Actfacte As Double
        Dim DX_Pasfacte As Double
        Dim Appo As String
        Dim SLOPE As Double

        Dim XactWedge As Double
        Dim YactWedge As Double
        Dim XwedgeLT As Double
        Dim YwedgeLT As Double

        Dim XpasWedge As Double
        Dim YpasWedge As Double
        Dim XwedgeRT As Double
        Dim YwedgeRT As Double

        Dim AlphaAct As Double
        Dim AlphaPas As Double

        Dim Ywgz As Double
        Dim Xa As Double, Ya As Double, Ya1 As Double

        GenerateWedgeCircleSlipNEW = False
        Appo = " " + vbCrLf

        LeftWedgeExists = False
        RightWedgeExists = False

        'INITIALIZE ACTIVE AND PASSIVE REFERENCE POINTS OF THE SLIP CIRCLE. THE SURFACE DELIMITED BY THESE POINTS WILL HAVE SLOPE EQUAL TO THE SLOPE FACTOR
        ' THE POINTS ARE PLACED CONSIDERING IF THE ACT IS ON PASSIVE THE LEFT OR RIGHT SIDE OF THE WALL
        '*****************************************

        'since hypotizing an horizontal datum, I search for intersection with the horizontal plane (end with the surface)
        AtLeft = True
        If DR_Side = 1 Then AtLeft = False
        GenerateWedgeCircleSlipNEW = SurfaceCircleInterNew(AtLeft, Xc, Yc, R, Xinter, Yinter, AlphaInter, Xground, Zground)

        If GenerateWedgeCircleSlipNEW Then
            NInter = Xinter.GetUpperBound(0)
            If NInter = 0 Then
                AlphaInter(0) = FindAnglefromX(Xinter(0), Yinter(0), Xc, Yc)
                ' A single crossing right of the centre becomes the right end at index 1. The left
                ' end becomes the circle's leftmost point (Xc - R, Yc) when the ground there
                ' stands at or above the centre.
                If Xinter(0) > Xc Then
                    NInter = NInter + 1
                    ReDim Preserve Xinter(NInter)
                    ReDim Preserve Yinter(NInter)
                    ReDim Preserve AlphaInter(NInter)
                    AlphaInter(1) = AlphaInter(0)
                    Xinter(1) = Xinter(0)
                    Yinter(1) = Yinter(0)
                    If Not Find_VALatX(Xground, Zground, Xc - R, YgroundLeft, 0) Then GoTo ERROR_FOUND
                    If YgroundLeft >= Yc Then
                        Xinter(0) = Xc - R
                        Yinter(0) = Yc
                    End If
                Else
                    ' For a single crossing left of the centre, the rightmost point (Xc + R, Yc)
                    ' is added as the right end when the ground there stands at or above the
                    ' centre.
                    If Not Find_VALatX(Xground, Zground, Xc + R, YgroundRight, 0) Then GoTo ERROR_FOUND
                    If YgroundRight >= Yc Then
                        NInter = NInter + 1
                        ReDim Preserve Xinter(NInter)
                        ReDim Preserve Yinter(NInter)
                        ReDim Preserve AlphaInter(NInter)
                        Xinter(NInter) = Xc + R
                        Yinter(NInter) = Yc
                    End If
                End If
            Else
                AlphaInter(0) = FindAnglefromX(Xinter(0), Yinter(0), Xc, Yc)
                AlphaInter(1) = FindAnglefromX(Xinter(1), Yinter(1), Xc, Yc)
            End If
        End If

        If Not GenerateWedgeCircleSlipNEW Then
            NPts = -1
            ' With no crossing at all, each horizontal extreme of the circle is used where the
            ' ground covers it. If fewer than two are found, the function returns False.
            If Find_VALatX(Xground, Zground, Xc - R, YgroundLeft, 0) AndAlso YgroundLeft >= Yc Then
                NPts = NPts + 1
                ReDim Preserve Xinter(NPts)
                ReDim Preserve Yinter(NPts)
                Xinter(NPts) = Xc - R
                Yinter(NPts) = Yc
            End If
            If Find_VALatX(Xground, Zground, Xc + R, YgroundRight, 0) AndAlso YgroundRight >= Yc Then
                NPts = NPts + 1
                ReDim Preserve Xinter(NPts)
                ReDim Preserve Yinter(NPts)
                Xinter(NPts) = Xc + R
                Yinter(NPts) = Yc
            End If
            If NPts < 1 Then GoTo ERROR_FOUND
            ReDim AlphaInter(1)
            AlphaInter(0) = FindAnglefromX(Xinter(0), Yinter(0), Xc, Yc)
            AlphaInter(1) = FindAnglefromX(Xinter(1), Yinter(1), Xc, Yc)
        End If


        '******************************************************************
        'NULL DRIVING SIDE  - INITIALIZE THE STARTING POINTS OF LEFT SIDE
        'NULL DRIVING SIDE  - INITIALIZE THE STARTING POINTS OF RIGHT SIDE
        '***************************************************************
        If DR_Side = -1 Then
            ' By default each end is the surface crossing. An included wedge replaces it below
            ' with the point at the wedge angle.
            XactStartSurf = Xinter(0)
            YactStartSurf = Yinter(0)
            AlphaAct = AlphaInter(0)
            XactWedge = XactStartSurf
            YactWedge = YactStartSurf
            XpasStartSurf = Xinter(1)
            YpasStartSurf = Yinter(1)
            AlphaPas = AlphaInter(1)
            XpasWedge = XpasStartSurf
            YpasWedge = YpasStartSurf

            If S.IncludeAct Then
                AlphaAct = Math.PI + ActAngle * Math.PI / 180
                XactStartSurf = Xc + R * Math.Cos(AlphaAct)
                YactStartSurf = Yc + R * Math.Sin(AlphaAct)
            End If
            If S.IncludePas Then
                AlphaPas = 2 * Math.PI - PasAngle * Math.PI / 180
                XpasStartSurf = Xc + R * Math.Cos(AlphaPas)
                YpasStartSurf = Yc + R * Math.Sin(AlphaPas)
            End If

        End If


        If DR_Side = 1 Then
            ' The search from the right stores the right crossing first when the two lie on
            ' different ground segments, so the crossings are put in x order here.
            If Xinter(1) < Xinter(0) Then
                SwapValues(Xinter(0), Xinter(1)) : SwapValues(Yinter(0), Yinter(1)) : SwapValues(AlphaInter(0), AlphaInter(1))
            End If
            XactStartSurf = Xinter(0)
            YactStartSurf = Yinter(0)
            AlphaAct = AlphaInter(0)
            XactWedge = XactStartSurf
            YactWedge = YactStartSurf
            XpasStartSurf = Xinter(1)
            YpasStartSurf = Yinter(1)
            AlphaPas = AlphaInter(1)
            XpasWedge = XpasStartSurf
            YpasWedge = YpasStartSurf

            If S.IncludePas Then
                AlphaAct = Math.PI + PasAngle * Math.PI / 180
                XactStartSurf = Xc + R * Math.Cos(AlphaAct)
                YactStartSurf = Yc + R * Math.Sin(AlphaAct)
            End If
            If S.IncludeAct Then
                AlphaPas = 2 * Math.PI - ActAngle * Math.PI / 180
                XpasStartSurf = Xc + R * Math.Cos(AlphaPas)
                YpasStartSurf = Yc + R * Math.Sin(AlphaPas)
            End If

        End If

        'if the active wedge exists then we try to find the starting point of the surface


        'intercetto il cerchio con la superficie del terreno
        If DR_Side = -1 Then
            If Not S.IncludeAct Then GoTo NO_LEFT_WEDGE
        Else
            If Not S.IncludePas Then GoTo NO_LEFT_WEDGE
        End If

        Ywgz = Y_SurfaceGeneral(MyN, XactStartSurf, DS, P3)

        ' As in the stage version, the wedge is used only when its end point lies at or below the
        ' ground.
        If YactStartSurf <= Ywgz Then

            XactWedge = XactStartSurf
            YactWedge = YactStartSurf
            GenerateWedgeCircleSlipNEW = True

            ' Devo trovare l'intersezione di una linea passante per lo start con SLOPE corrispondente all'angolo [arctan(aaastart+PIGRECO/2)]
            SLOPE = Math.Tan(AlphaAct + Math.PI / 2)
            '*************************************
            'Ora devo trovare il punto estremo  sinistra dell'unghia
            LeftWedgeExists = Find_Line_SurfaceIntersection(XactWedge, YactWedge, SLOPE, XwedgeLT, YwedgeLT, Xground, Zground, True)
            If Not LeftWedgeExists Then
                Appo = Appo + "Left intersection wedge point not found" + vbCrLf
                GoTo ERROR_FOUND
            End If
        End If

NO_LEFT_WEDGE:

        If DR_Side = -1 Then
            If Not S.IncludePas Then GoTo NO_RIGHT_WEDGE
        Else
            If Not S.IncludeAct Then GoTo NO_RIGHT_WEDGE
        End If


        Ywgz = Y_SurfaceGeneral(MyN, XpasStartSurf, DS, P3)


        If YpasStartSurf <= Ywgz Then

            XpasWedge = XpasStartSurf
            YpasWedge = YpasStartSurf
            GenerateWedgeCircleSlipNEW = True
            ' Devo trovare l'intersezione di una linea passante per lo start con SLOPE corrispondente all'angolo [arctan(aaastart+PIGRECO/2)]
            SLOPE = Math.Tan(AlphaPas - 3 * Math.PI / 2)
            RightWedgeExists = Find_Line_SurfaceIntersection(XpasWedge, YpasWedge, SLOPE, XwedgeRT, YwedgeRT, Xground, Zground, False)
            ' Unlike the left side, this does not abort. RightWedgeExists stays False and the slip
            ' ends at the arc.
            If Not RightWedgeExists Then
                Appo = Appo + "Right intersection wedge point not found" + vbCrLf
            End If
        End If


NO_RIGHT_WEDGE:
        ' These report to the caller where the arc meets each wedge, or the surface crossing when
        ' that end has no wedge.
        XwedgeLB = XactWedge
        XwedgeRB = XpasWedge

        NptsWact = 0
        NptsWpas = 0
        If LeftWedgeExists Then
            ' JmaxL and JmaxR are 1 when the matching wedge exists and 0 otherwise. They shift the
            ' arc and right wedge indices by one point.
            JmaxL = 1
            NptsWact = Math.Max(Int((XactWedge - XwedgeLT) / S.DX), 4)
            DX_Actfacte = (XactWedge - XwedgeLT) / NptsWact

        End If

        If RightWedgeExists Then
            JmaxR = 1
            NptsWpas = Math.Max(Int((XwedgeRT - XpasWedge) / S.DX), 4)
            DX_Pasfacte = (XwedgeRT - XpasWedge) / NptsWpas
        End If

        Jmax = JmaxR

        Dim NptsXact As Integer
        Dim NptsXpas As Integer
        Dim DXseg As Double


        'FUNZIONE NUOVA
        '****************************************************************************
        If XactWedge < XpasWedge Then
            ' The implicit Double-to-Integer conversion rounds here, unlike Int() on the wedges. A
            ' span of 10.6 with DX 1 gives 11 segments, and there are never fewer than 3. When the
            ' left end is not left of the right end, NptsXact and DXseg stay 0 and no arc is
            ' built.
            NptsXact = Math.Max((XpasWedge - XactWedge) / S.DX, 3)
            DXseg = (XpasWedge - XactWedge) / NptsXact
        End If


StepNpts_2_Complete:
        ReDim Xs(NptsWact + NptsXact + NptsWpas + Jmax)
        ReDim Ys(NptsWact + NptsXact + NptsWpas + Jmax)

        'STEP 3
        'definizione dei punti su superfice per passi orizzontali "DX_facte" o "DX_pasFACTE"
        If LeftWedgeExists Then
            Xs(0) = XwedgeLT
            Ys(0) = YwedgeLT
            SLOPE = Math.Tan(AlphaAct + Math.PI / 2)
            For i = 1 To NptsWact
                Xs(i) = Xs(0) + i * DX_Actfacte
                Ys(i) = Ys(0) + SLOPE * (Xs(i) - Xs(0))
            Next i
        End If

        '************************of ACTWEDGE SECTION***************************************************

        If DXseg > 0.0 Then 'altrimenti non eseguo..altrimenti genera zero con xc-(-R) e problema in discesa asintotica

            Xs(NptsWact) = XactWedge
            Ys(NptsWact) = -Math.Sqrt(Math.Pow(R, 2) - Math.Pow((Xs(NptsWact) - Xc), 2)) + Yc

            For i = Math.Max(NptsWact + JmaxL, 1) To NptsWact + NptsXact + NptsXpas + JmaxR
                Xs(i) = Xs(i - 1) + DXseg
                Ys(i) = -Math.Sqrt(Math.Pow(R, 2) - Math.Pow((Xs(i) - Xc), 2)) + Yc
            Next i

        End If

        If RightWedgeExists Then
            JSTART = NptsWact + NptsXact + JmaxL
            Xs(JSTART) = XpasWedge
            Ys(JSTART) = YpasWedge

            SLOPE = Math.Tan(AlphaPas - 3 * Math.PI / 2)
            For i = JSTART + 1 To JSTART + NptsWpas
                Xs(i) = Xs(JSTART) + (i - JSTART) * DX_Pasfacte
                Ys(i) = Ys(JSTART) + SLOPE * (Xs(i) - Xs(JSTART))
            Next i
        End If

        ReDim narm(NptsWact + NptsXact + NptsWpas + Jmax)
        If LeftWedgeExists Then
            For i = 0 To NptsWact - 1
                SLOPE = -(Xs(i + 1) - Xs(i)) / (Ys(i + 1) - Ys(i))
                Xa = (Xs(i) + Xs(i + 1)) / 2
                Ya = (Ys(i) + Ys(i + 1)) / 2
                If SLOPE <> 0 Then
                    Ya1 = (Yc - Ya) / SLOPE + Xa
                    narm(i) = Xc - Ya1
                Else
                    narm(i) = Xc - Xa
                End If
            Next i
        End If

        For i = NptsWact To NptsWact + NptsXact + NptsXpas - 1
            narm(i) = 0
        Next i

        If RightWedgeExists Then

            For i = NptsWact + NptsXact To NptsWact + NptsXact + NptsWpas
                SLOPE = -(Xs(i + 1) - Xs(i)) / (Ys(i + 1) - Ys(i))
                Xa = (Xs(i) + Xs(i + 1)) / 2
                Ya = (Ys(i) + Ys(i + 1)) / 2
                If SLOPE <> 0 Then
                    Ya1 = (Yc - Ya) / SLOPE + Xa
                    narm(i) = Xc - Ya1
                Else
                    narm(i) = Xc - Xa
                End If
            Next i
        End If


        '****************************************************************************************
        'TOLGO EVENTUALI PUNTI DOPPIEPer evitare sovrapposizioni
        '****************************************************************************************
        For i = UBound(Xs) To 1 Step -1
            If Math.Round(Xs(i), 3) <= Math.Round(Xs(i - 1), 3) Then
                Array_RemoveItem(Xs, i)
                Array_RemoveItem(Ys, i)
            End If
        Next

ERROR_FOUND:


    End Function

    ''' <summary>
    ''' Linearly interpolates the Y of polyline xs/ys at X. The points may run in either X
    ''' direction; the order is read from the two end points. Returns False with Y = 0 when X lies
    ''' outside the end points. Example: xs = {0, 10}, ys = {5, 7} and X = 5 give Y = 6.
    ''' </summary>
    Public Function Y_SpecificSurface(ByRef xs() As Double, ByRef ys() As Double, ByRef X As Double, ByRef Y As Double) As Boolean

        Dim i As Integer, imax As Integer
        Dim SLOPE As Double
        Dim CINTER As Double, CTy As Double, CTz As Double

        Y_SpecificSurface = False

        imax = xs.GetUpperBound(0)
        CTy = xs(0)
        CTz = xs(imax)

        If (CTy <= CTz) Then
            If CTy <= X And X <= CTz Then GoTo CALCULATE_SECTION
            GoTo EXIT_SECTION
        ElseIf CTz <= X And X <= CTy Then
            GoTo CALCULATE_SECTION
        Else
            GoTo EXIT_SECTION
        End If
CALCULATE_SECTION:

        Y_SpecificSurface = True
        If ys(0) = 0 Then Y_SpecificSurface = False
        If (CTy < CTz) Then
            For i = 0 To imax - 1
                If X >= xs(i) And X <= xs(i + 1) Then
                    SLOPE = (ys(i + 1) - ys(i)) / (xs(i + 1) - xs(i))
                    CINTER = ys(i) + SLOPE * (X - xs(i))
                    Y_SpecificSurface = True
                    Exit For
                End If
            Next i
        Else
            For i = 0 To imax - 1
                If X <= xs(i) And X >= xs(i + 1) Then
                    SLOPE = (ys(i + 1) - ys(i)) / (xs(i + 1) - xs(i))
                    CINTER = ys(i) + SLOPE * (X - xs(i))
                    Y_SpecificSurface = True
                    Exit For
                End If
            Next i
        End If

EXIT_SECTION:
        Y = CINTER

    End Function


    ''' <summary>
    ''' Cuts the slip surface at its driving end where it reaches Crack_thickness below the ground,
    ''' dropping the part that runs through the tension crack.
    ''' </summary>
    Sub TensionCrack_AdjustSurface(ByRef Xs() As Double, ByRef Ys() As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByVal MyB As Boring, ByRef MyN As Integer, ByRef MySoils As List(Of Soil), ByRef SLS As SlopeSearch, ByRef DR_Side As Integer, ByVal UseCustomLineMode As Boolean, ByRef UseSlopeCodesB As Boolean, ByRef P3 As Project3D_Deep)
        If SLS.UseTensionCrack = False Then Exit Sub
        Dim Crack_thickness As Double = SLS.Crack_Depth
        Dim i, imax As Integer
        If SLS.Crack_Auto Then
            Crack_thickness = 0
            Dim Sc As Soil
            ' The soil is read at the surface's left end when DR_Side is 0 or -1, and at its right
            ' end otherwise.
            If DR_Side <= 0 Then
                Sc = SoilAt_XYZ_DS(MyN, Xs(0), Ys(0), DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodesB, False, P3.Slabs, P3, 0)
            Else
                imax = Xs.GetUpperBound(0)
                Sc = SoilAt_XYZ_DS(MyN, Xs(imax), Ys(imax), DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodesB, False, P3.Slabs, P3, 0)
            End If
            Dim Coesione As Double = Sc.c
            Dim AngAttrito As Double = Sc.FR
            Rankine_Ka(AngAttrito, True)
            ' A zero unit weight leaves the surface unchanged instead of dividing by zero.
            If Sc.gt = 0 Then Exit Sub
            ' Example: AngAttrito = 0.5236 (30° in radians) makes tan(π/4 + 0.2618) equal about
            ' 1.732. With c = 10 and gt = 20 the depth is 2·10·1.732/20 = 1.732.
            Crack_thickness = 2 * Coesione * Math.Tan(Math.PI / 4 + AngAttrito / 2) / Sc.gt
        End If


        Dim Y_SlopeSurface, Y_SlopeSurfaceDX As Double
        Dim deltaZ_A, deltaZ_B As Double
        Dim X_Int, Y_Int As Double


        imax = Xs.GetUpperBound(0)
        If DR_Side <= 0 Then
            Y_SlopeSurface = Y_SurfaceGeneral(MyN, Xs(0), DS, P3)
            For i = 1 To imax
                Y_SlopeSurfaceDX = Y_SurfaceGeneral(MyN, Xs(i), DS, P3)
                ' Depth is ground level minus slip level. The crossing segment is the first one
                ' whose start is no deeper than the crack and whose end is deeper. If no segment
                ' qualifies, the surface is left unchanged. Y_SlopeSurface carries the previous
                ' ground level, so each level is fetched only once.
                If Y_SlopeSurface - Ys(i - 1) <= Crack_thickness And Y_SlopeSurfaceDX - Ys(i) > Crack_thickness Then GoTo 99
                Y_SlopeSurface = Y_SlopeSurfaceDX
            Next i
            Exit Sub

99:
            If i <> 1 Then
                deltaZ_A = Y_SlopeSurface - Ys(i - 1)
                deltaZ_B = Y_SlopeSurfaceDX - Ys(i)
                'Per semplicità elimino il punto precedente di superficie
                'in pratica accorcio la superfice sulla sinistra tronacendola in corrispondenza del primo punto
                'trovato che soddisfa la condizione qualle la quota del terreno prfond crack orrizontale di z da qiella
                'del punto lungo la superficie precedente
                Call Array_RemoveItems(Xs, i - 2)
                Call Array_RemoveItems(Ys, i - 2)
            End If
            deltaZ_A = Y_SlopeSurface - Ys(0)
            deltaZ_B = Y_SlopeSurfaceDX - Ys(1)


            ' The new end point is interpolated at Crack_thickness depth along the crossing
            ' segment, which is read at indices 0 and 1.
            X_Int = Find_VALinBetweenX(Crack_thickness, deltaZ_A, Xs(0), deltaZ_B, Xs(1))
            Y_Int = Find_VALinBetweenX(Crack_thickness, deltaZ_A, Ys(0), deltaZ_B, Ys(1))
            Xs(0) = X_Int
            Ys(0) = Y_Int
        Else
            Y_SlopeSurface = Y_SurfaceGeneral(MyN, Xs(imax), DS, P3)
            ' Same search, walking from the right end toward the left.
            For i = imax - 1 To 0 Step -1
                Y_SlopeSurfaceDX = Y_SurfaceGeneral(MyN, Xs(i), DS, P3)
                If Y_SlopeSurface - Ys(i + 1) <= Crack_thickness And Y_SlopeSurfaceDX - Ys(i) > Crack_thickness Then GoTo 98
                Y_SlopeSurface = Y_SlopeSurfaceDX
            Next i
            Exit Sub

98:
            If i <> imax - 1 Then
                'Per semplicità elimino il punto precedente di superficie
                'in pratica accorcio la superfice sulla Destra tronacendola in corrispondenza del primo punto
                'trovato che soddisfa la condizione qualle la quota del terreno prfond crack orrizontale di z da qiella
                'del punto lungo la superficie precedente
                ReDim Preserve Xs(i + 1)
                ReDim Preserve Ys(i + 1)
            End If
            imax = Xs.GetUpperBound(0)
            deltaZ_A = Y_SlopeSurfaceDX - Ys(imax - 1)
            deltaZ_B = Y_SlopeSurface - Ys(imax)
            X_Int = Find_VALinBetweenX(Crack_thickness, deltaZ_A, Xs(imax - 1), deltaZ_B, Xs(imax))
            Y_Int = Find_VALinBetweenX(Crack_thickness, deltaZ_A, Ys(imax - 1), deltaZ_B, Ys(imax))
            Xs(imax) = X_Int
            Ys(imax) = Y_Int
        End If


    End Sub


End Module
