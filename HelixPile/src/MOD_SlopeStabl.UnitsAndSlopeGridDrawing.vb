' Converts slope-stability search settings, points and computed slip surfaces between unit
' systems, and draws slope results: a force polygon for one slice on a correlation graph, plus the
' center search grid and the radius range on a Graphics surface. The conversion routines scale
' lengths by U.L, stresses by U.S and per-length forces by U.F/U.L. They then optionally round to
' the decimals in U.rL, U.rS and U.rF. Both drawing routines map model to pixels as x to Xo + (x -
' Xmin)·ScaleX and y to Yo + (Ymax - y)·ScaleY, so higher elevations plot higher on screen. Both
' choose between wall-relative and absolute coordinates by calling SlopeReturnUseExactCoord on the
' search method.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Drawing.Drawing2D

Partial Module MOD_SlopeStabl
    '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
    ' Modify measure units
    '^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^^
    Public Sub ModifyUnits_SlopeSearch(ByRef S As SlopeSearch, ByVal U As UnitConversion, ByVal DoRound As Boolean)
        ' Every positional and spacing length of the search is multiplied by the length factor.
        ' The ByRef structure is changed in place, so calling this twice applies the factor twice.
        S.DX *= U.L
        S.Rf_EL *= U.L
        S.Rf_StrP *= U.L
        S.Rs_FromBot *= U.L
        S.Rs_FromSub *= U.L
        S.xL *= U.L
        S.xR *= U.L
        S.yB *= U.L
        S.yT *= U.L
        S.L3D_Ymin *= U.L
        S.L3D_Yplus *= U.L
        S.rSingle *= U.L

        S.AUTO_DXi *= U.L
        S.AUTO_DYi *= U.L
        S.AUTO_XLmax *= U.L
        S.AUTO_XLmin *= U.L
        S.AUTO_XRmax *= U.L
        S.AUTO_XRmin *= U.L
        ' Rounding happens only after all factors are applied, to U.rL decimals; e.g. 3.28084 with
        ' rL=2 becomes 3.28. Math.Round rounds exact midpoints to the even digit.
        If DoRound Then
            S.AUTO_DXi = Math.Round(S.AUTO_DXi, U.rL)
            S.AUTO_DYi = Math.Round(S.AUTO_DYi, U.rL)
            S.AUTO_XLmax = Math.Round(S.AUTO_XLmax, U.rL)
            S.AUTO_XLmin = Math.Round(S.AUTO_XLmin, U.rL)
            S.AUTO_XRmax = Math.Round(S.AUTO_XRmax, U.rL)
            S.AUTO_XRmin = Math.Round(S.AUTO_XRmin, U.rL)

            S.Rf_EL = Math.Round(S.Rf_EL, U.rL)
            S.Rf_StrP = Math.Round(S.Rf_StrP, U.rL)
            S.Rs_FromBot = Math.Round(S.Rs_FromBot, U.rL)
            S.Rs_FromSub = Math.Round(S.Rs_FromSub, U.rL)
            S.xL = Math.Round(S.xL, U.rL)
            S.xR = Math.Round(S.xR, U.rL)
            S.yB = Math.Round(S.yB, U.rL)
            S.yT = Math.Round(S.yT, U.rL)
            S.DX = Math.Round(S.DX, U.rL)
            S.L3D_Ymin = Math.Round(S.L3D_Ymin, U.rL)
            S.L3D_Yplus = Math.Round(S.L3D_Yplus, U.rL)
            S.rSingle = Math.Round(S.rSingle, U.rL)
        End If
    End Sub
    ''' <summary>
    ''' Scales one point's coordinates by the length factor and, when asked, rounds them to U.rL
    ''' decimals.
    ''' </summary>
    Public Sub ModifyUnits_SlopePoint(ByRef S As SlopePoint, ByVal U As UnitConversion, ByVal DoRound As Boolean)
        S.X *= U.L
        S.Y *= U.L
        If DoRound Then
            S.X = Math.Round(S.X, U.rL)
            S.Y = Math.Round(S.Y, U.rL)
        End If
    End Sub
    ''' <summary>
    ''' Converts a computed slip surface whose point arrays hold iL+1 entries and whose slice arrays
    ''' hold iL entries, one for each gap between consecutive points.
    ''' </summary>
    Public Sub ModifyUnits_SlopeSurface(ByRef S As SlopeSurface, ByVal U As UnitConversion, ByVal DoRound As Boolean)
        Dim I As Integer
        ' Slice forces are stored per unit length, so they scale by the force factor divided by
        ' the length factor; e.g. U.F=0.5 and U.L=2 give UNF=0.25.
        Dim UNF As Double = U.F / U.L
        ' The bound of xs sets the count for every other array. The point arrays must be at least
        ' as long as xs, and the slice arrays at most one entry shorter.
        Dim iL As Integer = S.xs.GetUpperBound(0)
        For I = 0 To iL ' For iterations
            S.xs(I) *= U.L
            S.ys(I) *= U.L
            S.xt(I) *= U.L
            S.ytL(I) *= U.L
            S.ytR(I) *= U.L
            ' Cohesion and the two pressure arrays take the stress factor instead of the length
            ' factor.
            S.c(I) *= U.S
            S.ut(I) *= U.S
            S.ub(I) *= U.S
        Next
        ' Slices sit between points, so this loop stops one short; e.g. 11 points convert 10
        ' slices, indices 0 to 9. A surface with a single point converts no slices.
        For I = 0 To iL - 1  'For sections
            S.Wn(I) *= UNF
            S.UtF(I) *= UNF
            S.UlF(I) *= UNF
            S.UlR(I) *= UNF
            S.Tr(I) *= UNF
            S.Nr(I) *= UNF
            S.Qx(I) *= UNF
            S.Qy(I) *= UNF
            ' Ln is a length rather than a force, so it takes U.L and is later rounded with rL.
            S.Ln(I) *= U.L
        Next
        ' Each kind of quantity has its own decimals count: rL for lengths, rS for stresses and rF
        ' for per-length forces.
        If DoRound Then
            For I = 0 To iL ' For iterations
                S.xs(I) = Math.Round(S.xs(I), U.rL)
                S.ys(I) = Math.Round(S.ys(I), U.rL)
                S.xt(I) = Math.Round(S.xt(I), U.rL)
                S.ytL(I) = Math.Round(S.ytL(I), U.rL)
                S.ytR(I) = Math.Round(S.ytR(I), U.rL)
                S.c(I) = Math.Round(S.c(I), U.rS)
                S.ut(I) = Math.Round(S.ut(I), U.rS)
                S.ub(I) = Math.Round(S.ub(I), U.rS)
            Next
            For I = 0 To iL - 1  'For sections
                S.Wn(I) = Math.Round(S.Wn(I), U.rF)
                S.UtF(I) = Math.Round(S.UtF(I), U.rF)
                S.UlF(I) = Math.Round(S.UlF(I), U.rF)
                S.UlR(I) = Math.Round(S.UlR(I), U.rF)
                S.Tr(I) = Math.Round(S.Tr(I), U.rF)
                S.Nr(I) = Math.Round(S.Nr(I), U.rF)
                S.Qy(I) = Math.Round(S.Qy(I), U.rF)
                S.Qx(I) = Math.Round(S.Qx(I), U.rF)
                S.Ln(I) = Math.Round(S.Ln(I), U.rL)
            Next
        End If
    End Sub
    '******************************************************************
    ' Functions to generate VALUES depending on slope data
    '******************************************************************
    Public Sub GenerateSliceForcePolygon(ByRef graph As correlationControl.CorrelationValuePicker, ByRef S As SlopeSurface, ByRef nI As Integer, ByRef MyI As ProjectInformation)
        ' The slice's force polygon is built head to tail. Each force becomes a two-point curve
        ' that starts where the previous one ended: the end in index 1 is copied to index 0 before
        ' the new end is set.
        Dim xx(1), yy(1) As Double
        Dim Beta, alpha As Double
        ' Unit suffix for labels and axis titles, formed as the force unit over the length unit.
        Dim Un As String = " " & MyI.UnitF & "/" & MyI.UnitL

        ' Beta is the inclination of the slice top, from the right top point (index nI+1, right
        ' height) to the left top point (index nI, left height). nI+1 must therefore be a valid
        ' point index.
        Beta = FindAnglefromX(S.xt(nI + 1), S.ytR(nI + 1), S.xt(nI), S.ytL(nI))
        ' alpha is the base inclination in radians. It is used for the base shear, the base water
        ' and the title.
        alpha = S.an(nI)
        ' The chain opens with the weight, drawn from (0, Wn) down to the origin, so every later
        ' force starts from (0,0).
        xx(0) = 0 : yy(0) = S.Wn(nI) ' Weight
        xx(1) = 0 : yy(1) = 0

        Dim NewCurve As New correlationControl.GraphCurve("Weight= " & Math.Round(S.Wn(nI), 3) & Un, Drawing.Color.Violet, xx, yy)
        graph.addCurve(NewCurve)
        '**********************************************************************
        ' 1. Support Force
        '**********************************************************************
        If S.PySUP(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) : yy(1) = yy(0) - S.PySUP(nI)
            NewCurve = New correlationControl.GraphCurve("Support force Y at slice base= " & Math.Round(S.PySUP(nI), 3) & Un, Drawing.Color.Violet, xx, yy)
            graph.addCurve(NewCurve)
        End If
        If S.PxSUP(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) - S.PxSUP(nI) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Support Fx at slice base= " & Math.Round(S.PxSUP(nI), 3) & Un, Drawing.Color.Violet, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 2. Top water pressure force
        '**********************************************************************
        If S.UtF(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            ' Top water acts normal to the slice top, so Beta splits it into a horizontal part
            ' along -sin and a vertical part along -cos.
            xx(1) = xx(0) - S.UtF(nI) * Sin(Beta) : yy(1) = yy(0) - S.UtF(nI) * Cos(Beta)
            NewCurve = New correlationControl.GraphCurve("Top water force= " & Math.Round(S.UtF(nI), 3) & Un, Drawing.Color.Blue, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 3. Lateral Water
        '**********************************************************************
        If S.UlR(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            ' xx(0) already equals xx(1) at this point, so subtracting from xx(1) gives the same
            ' end as the other steps.
            xx(1) = xx(1) - S.UlR(nI) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Right hor. water force= " & Math.Round(S.UlR(nI), 3) & Un, Drawing.Color.LightBlue, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 3. Interslice force (earthquake, water pressures...)
        '**********************************************************************
        If S.Pn(nI + 1) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) - S.Pn(nI + 1) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Right hor. Interslice force= " & Math.Round(S.Pn(nI + 1), 3) & Un, Drawing.Color.BurlyWood, xx, yy)
            graph.addCurve(NewCurve)
        End If
        If S.Tn(nI + 1) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) : yy(1) = yy(0) - S.Tn(nI + 1)
            NewCurve = New correlationControl.GraphCurve("Right vertical Interslice Shear= " & Math.Round(S.Tn(nI + 1), 3) & Un, Drawing.Color.BurlyWood, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 4. Normal Reaction
        '**********************************************************************
        xx(0) = xx(1) : yy(0) = yy(1)
        xx(1) = xx(0) + S.Nr(nI) * Sin(S.an(nI)) : yy(1) = yy(0) + S.Nr(nI) * Cos(S.an(nI))
        NewCurve = New correlationControl.GraphCurve("Normal slice reaction= " & Math.Round(S.Nr(nI), 3) & Un, Drawing.Color.Brown, xx, yy)
        graph.addCurve(NewCurve)
        '**********************************************************************
        ' 5. Lateral Water
        '**********************************************************************
        If S.UlF(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) + S.UlF(nI) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Left hor. water force= " & Math.Round(S.UlF(nI), 3) & Un, Drawing.Color.Cyan, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 6. Interslice force (earthquake, water pressures...)
        '**********************************************************************
        If S.Pn(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) + S.Pn(nI) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Left hor. Interslice force= " & Math.Round(S.Pn(nI), 3) & Un, Drawing.Color.Brown, xx, yy)
            graph.addCurve(NewCurve)
        End If
        If S.Tn(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) : yy(1) = yy(0) + S.Tn(nI)
            NewCurve = New correlationControl.GraphCurve("Left vertical Interslice Shear= " & Math.Round(S.Tn(nI), 3) & Un, Drawing.Color.BurlyWood, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 7. Bottom MOBILIZED SHEAR ' illustrate also the Kochi-Chowdhury case
        '**********************************************************************
        xx(0) = xx(1) : yy(0) = yy(1)
        xx(1) = xx(0) + Math.Abs(S.Tr(nI) * Cos(alpha)) * S.DR_Side : yy(1) = yy(0) - S.Tr(nI) * Sin(alpha) * S.DR_Side
        NewCurve = New correlationControl.GraphCurve("Bottom mobilized shear= " & Math.Round(S.Tr(nI), 3), Drawing.Color.Red, xx, yy)
        graph.addCurve(NewCurve)
        '**********************************************************************
        ' 8. Bottom water pressure force
        '**********************************************************************
        If S.UbF(nI) > 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) + S.UbF(nI) * Sin(alpha) : yy(1) = yy(0) + S.UbF(nI) * Cos(alpha)

            NewCurve = New correlationControl.GraphCurve("Bottom water force= " & Math.Round(S.UbF(nI), 3) & Un, Drawing.Color.Blue, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 9. Surcharge
        '**********************************************************************
        If S.Qy(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) : yy(1) = yy(0) - S.Qy(nI)
            NewCurve = New correlationControl.GraphCurve("Surcharge Z= " & Math.Round(S.Qy(nI), 3) & Un, Drawing.Color.Orange, xx, yy)
            graph.addCurve(NewCurve)
        End If
        If S.Qx(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = xx(0) + S.Qx(nI) : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Surcharge X= " & Math.Round(S.Qx(nI), 3) & Un, Drawing.Color.Orange, xx, yy)
            graph.addCurve(NewCurve)
        End If
        '**********************************************************************
        ' 10. Vertical interslice EPB stabilization, applied to vertical plates
        '**********************************************************************
        If S.DP(nI) <> 0.0 Then
            xx(0) = xx(1) : yy(0) = yy(1)
            xx(1) = 0 : yy(1) = yy(0)
            NewCurve = New correlationControl.GraphCurve("Delta Fx on Vertical ends= " & Math.Round(S.DP(nI), 3) & Un, Drawing.Color.Green, xx, yy)
            graph.addCurve(NewCurve)
        End If

        ' The title shows alpha in degrees; e.g. 0.5236 rad appears as 30 deg.
        With graph
            .XAxisTitle = "Horizontal Force" & Un
            .YAxisTitle = "Vertical Force" & Un
            .GraphTitle = "Slope Stability Slice " & nI & ": Force Polygon, bot angle= " & Math.Round(alpha * 180 / Math.PI, 2) & "deg."
        End With
    End Sub
    ''' <summary>
    ''' CEATE Grid of search SlopeSurfaces
    ''' </summary>
    Public Sub DrawSlopeGrid(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef OptionShowCoord As Boolean, ByRef MyFont As Font, ByRef ShowSlopeAssumptionsB As Boolean, ByRef MyN As Integer)
        ' Draws the search grid for circle centers. A searched region gets the outline of a
        ' rotated rectangle split into nX by nY cells; a user surface or a single center gets a
        ' cross marker at the first vertex.
        Dim xc(3), yc(3) As Double
        Dim X1, X2, Y1, Y2, Xw, Yw, Rot As Double
        Dim Cor As String
        ' Pixel vertices of the grid, filled from the model corners xc/yc.
        Dim Xv(3), Yv(3) As Integer ' To avoid errors Virtual coordinates 
        Dim LX1, LY1, LX2, LY2 As Integer
        Dim MyPenD As New Pen(Drawing.Color.DarkBlue, 1) ' colore Searchgrid 
        Dim Lungh As Double
        Dim Register As Integer
        Dim MyPointX As SlopePoint
        '******************************************************************************************
        '  generaZIONE RETTANGOLO GRIGLIA
        '******************************************************************************************
        ' 1. starting rectangle 
        ' 2. rotate the rectangle
        Dim XL As Double = MyG.ScaleX
        Dim YL As Double = MyG.ScaleY
        Dim L_cos_beta_plus_phi, Delta_teta As Double ' rotation ^n and local point delta on bottom surface
        Dim Buffer As String
        Dim bufferW As Integer
        Dim UseExactCoord As Boolean = SlopeReturnUseExactCoord(SL.CenterSearchMethod, True)
        Dim UseSingleCenter As Boolean = SlopeReturnUseSingleCenterRad(SL.CenterSearchMethod, False)
        ' In wall-relative mode the two corners are offsets from the wall X and top. The
        ' rectangle's sides come from its diagonal length and the angle Delta_teta, which already
        ' includes the grid rotation.
        If Not UseExactCoord Then
            X1 = DS.Staging(Windex).MyWall.X + SL.xL
            X2 = DS.Staging(Windex).MyWall.X + SL.xR
            Y1 = DS.Staging(Windex).MyWall.Top + SL.yT
            Y2 = DS.Staging(Windex).MyWall.Top + SL.yB
            Delta_teta = FindAnglefromX(X2, Y2, X1, Y1)
            Delta_teta = Delta_teta - 3 * PI / 2 + SL.Rotation * PI / 180
            L_cos_beta_plus_phi = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            ' Yw becomes the horizontal extent and Xw the vertical extent, and the corner
            ' assignments below use them that way.
            Yw = L_cos_beta_plus_phi * Math.Sin(Delta_teta)
            Xw = -L_cos_beta_plus_phi * Math.Cos(Delta_teta)
        Else
            ' In absolute mode the grid starts at (Xc, Yc) with spans DXX and DZZ. E.g. Xc=10,
            ' Yc=5, DXX=4 and DZZ=-3 give corners (10,5), (14,5), (14,2) and (10,2) before
            ' rotation.
            X1 = SL.Xc
            X2 = X1 + SL.DXX
            Y1 = SL.Yc
            Y2 = Y1 + SL.DZZ
            Xw = Y2 - Y1
            Yw = X2 - X1
        End If
        ' dimension & orientation of GRID with reference to starting vertex
        xc(0) = X1 : yc(0) = Y1
        xc(1) = X1 + Yw : yc(1) = yc(0)
        xc(2) = xc(1) : yc(2) = Y1 + Xw
        xc(3) = xc(0) : yc(3) = Y1 + Xw
        ' rotation
        Rot = -SL.Rotation * PI / 180
        Rotate_CoordinatesMult(xc, yc, xc(0), yc(0), Rot)
        '******************************************************************************************
        '                        GENERAZIONE VIRTUALE 2D DELLA GRIGLIA 
        '******************************************************************************************
        Register = 0
        Dim myPath As New System.Drawing.Drawing2D.GraphicsPath()
        ' The full grid is drawn only for a searched region; a user surface or a single center
        ' gets just a marker.
        If Not SL.UseUserSurface AndAlso Not UseSingleCenter Then
            ' Model to pixel: e.g. Xo=50, Xmin=-10, ScaleX=5 and x=10 give 150, and y is flipped
            ' against Ymax. Option Strict Off lets the Double results round into the Integer
            ' arrays.
            Xv(Register) = Xo + (xc(Register) - MyG.Xmin) * XL
            Yv(Register) = Yo + (MyG.Ymax - yc(Register)) * YL
            ' Disegno tratto di rettangolo 
            For Register = 1 To 3
                Xv(Register) = Xo + (xc(Register) - MyG.Xmin) * XL
                Yv(Register) = Yo + (MyG.Ymax - yc(Register)) * YL
                ' Adds sides 0-1, 1-2 and 2-3; CloseAllFigures later adds side 3-0 before drawing.
                myPath.AddLine(Xv(Register - 1), Yv(Register - 1), Xv(Register), Yv(Register))
            Next
            ' X1 and Y1 are reused to hold the pixel step of one cell along side 0-1. nX must be
            ' nonzero, because a zero makes the step infinite and the Integer conversion fails.
            X1 = Xv(1) - Xv(0) : X1 /= SL.nX
            Y1 = Yv(1) - Yv(0) : Y1 /= SL.nX
            Lungh = Math.Sqrt(X1 ^ 2 + (Y1 ^ 2))
            ' Interior lines are drawn only when a cell step exceeds 4 pixels, so a dense grid
            ' does not fill solid. The nX-1 lines run parallel to side 0-3.
            If Lungh > 4 Then
                For Register = 1 To SL.nX - 1
                    LX1 = Xv(0) + X1 * Register : LY1 = Yv(0) + Y1 * Register : LX2 = Xv(3) + X1 * Register : LY2 = Yv(3) + Y1 * Register
                    g.DrawLine(Pens.LightGray, LX1, LY1, LX2, LY2)
                Next
            End If
            ' The same applies in the other direction: steps along side 0-3 divided by nY, with
            ' lines parallel to side 0-1. nY must be nonzero for the same reason as nX.
            X1 = Xv(3) - Xv(0) : X1 /= SL.nY
            Y1 = Yv(3) - Yv(0) : Y1 /= SL.nY
            Lungh = Math.Sqrt(X1 ^ 2 + (Y1 ^ 2))
            If Lungh > 4 Then
                For Register = 1 To SL.nY - 1
                    LX1 = Xv(0) + X1 * Register : LY1 = Yv(0) + Y1 * Register : LX2 = Xv(1) + X1 * Register : LY2 = Yv(1) + Y1 * Register
                    g.DrawLine(Pens.LightGray, LX1, LY1, LX2, LY2)
                Next
            End If
            If OptionShowCoord Then
                ' 1) Coordinates of lower left vertex
                Register = 0
                ' The label sits left of vertex 0 by its measured width plus 10 pixels.
                ' MeasureString wraps at a layout width of 100 pixels.
                Cor = "(" & Math.Round(xc(Register), 3) & ", " & Math.Round(yc(Register), 3) & ")"
                bufferW = g.MeasureString(Cor, MyFont, 100).ToSize.Width
                bufferW = bufferW + 10
                g.DrawString(Cor, MyFont, Brushes.Black, Xv(Register) - bufferW, Yv(Register) - 5)
                ' 2) Coordinates of background wall
                Register = 2 : Cor = "(" & Math.Round(xc(Register), 3) & ", " & Math.Round(yc(Register), 3) & ")"
                g.DrawString(Cor, MyFont, Brushes.Black, Xv(Register) + 10, Yv(Register) - 5)

            End If
        Else
            ' Marker branch: offset is the arm length in pixels.
            Dim offset As Integer = 5
            Dim MyPoly(11) As Point
            Xv(Register) = Xo + (xc(Register) - MyG.Xmin) * XL
            Yv(Register) = Yo + (MyG.Ymax - yc(Register)) * YL
            ' The twelve points trace a plus sign two pixels thick, with arms reaching offset
            ' pixels from the center. They go around clockwise on screen: top arm, right, bottom,
            ' then left.
            MyPoly(0).X = Xv(Register) - 1 : MyPoly(0).Y = Yv(Register) - 1
            MyPoly(1).X = Xv(Register) - 1 : MyPoly(1).Y = Yv(Register) - offset
            MyPoly(2).X = Xv(Register) + 1 : MyPoly(2).Y = MyPoly(1).Y
            MyPoly(3).X = MyPoly(2).X : MyPoly(3).Y = MyPoly(0).Y
            MyPoly(4).X = Xv(Register) + offset : MyPoly(4).Y = MyPoly(3).Y
            MyPoly(5).X = MyPoly(4).X : MyPoly(5).Y = Yv(Register) + 1
            MyPoly(6).X = MyPoly(2).X : MyPoly(6).Y = MyPoly(5).Y
            MyPoly(7).X = MyPoly(2).X : MyPoly(7).Y = Yv(Register) + offset
            MyPoly(8).X = MyPoly(0).X : MyPoly(8).Y = MyPoly(7).Y
            MyPoly(9).X = MyPoly(0).X : MyPoly(9).Y = Yv(Register) + 1
            MyPoly(10).X = Xv(Register) - offset : MyPoly(10).Y = MyPoly(9).Y
            MyPoly(11).X = MyPoly(10).X : MyPoly(11).Y = MyPoly(0).Y
            myPath.AddLines(MyPoly)
            ' SHOW COORDINATES OF CENTER
            If OptionShowCoord And Not ShowSlopeAssumptionsB Then
                Register = 0
                Buffer = "(" & Math.Round(xc(Register), 3) & ", " & Math.Round(yc(Register), 3) & ")"
                bufferW = g.MeasureString(Buffer, MyFont, 100).ToSize.Width
                bufferW = bufferW + 10
                g.DrawString(Buffer, MyFont, Brushes.Black, (Xv(Register) - bufferW), Yv(Register))
            ElseIf ShowSlopeAssumptionsB Then
                ' X1 and Y1 still hold the model start vertex here, since they are reused as pixel
                ' steps only in the other branch. The panel is anchored 20 pixels right of and
                ' above the marker.
                MyPointX.X = X1 : MyPointX.Y = Y1
                Xv(0) += 20 : Yv(0) -= 20
                DrawSlopeGeneralAssumptionsBase(g, MyPointX, SL, MyG, MyFont, Xv(0), Yv(0), DS, MyN)
            End If
        End If
        ' Closes the rectangle (side 3 to 0) or the marker polygon before it is stroked with the
        ' dark blue pen.
        myPath.CloseAllFigures()
        '****************************************************************************************************************************
        '        GENERATE 2D VIRTUAL GRID 2D graphics
        '****************************************************************************************************************************

        g.DrawPath(MyPenD, myPath)
        ' The path and pen are created and disposed here; the Graphics and the font come from the
        ' caller.
        myPath.Dispose()
        MyPenD.Dispose()
    End Sub
    Public Sub DrawSlopeCircleRegion(ByRef g As Graphics, ByRef SL As SlopeSearch, ByRef MyN As Integer,
                                     ByRef MyG As MODgraphs.GraphSetting, MyI As ProjectInformation,
                                     ByVal Xo As Integer, ByVal Yo As Integer, ByRef DS As DesignSection,
                                     ByRef Windex As Integer, ByRef MyFont As Font, ByRef OptionShowCoord As Boolean)
        ' Shows the range of trial radii as a chord from the point of the starting radius to the
        ' point of the final radius, with nR+1 dots marking the radius steps.
        Dim J As Integer
        Dim RadChord, R_DX, R_DY As Double
        '*************************************************************************************************************************
        '     DORE GRID (if necessary)
        '*************************************************************************************************************************
        Dim Rstart, Rfin As Double
        Dim xc, YC, X, Y, Xstart, Ystart, Xfin, Yfin As Double
        Dim MyPenD As New Pen(Drawing.Color.DarkGreen, 1)
        Dim Cor, Cor1 As String
        ' The center is wall-relative, offset by xL and yT from the wall X and top, unless the
        ' search method uses exact coordinates.
        If Not SlopeReturnUseExactCoord(SL.CenterSearchMethod, True) Then
            xc = DS.Staging(Windex).MyWall.X + SL.xL
            YC = DS.Staging(Windex).MyWall.Top + SL.yT  ' yc is the Top Y coordinate, new formatation
        Else
            xc = SL.Xc
            YC = SL.Yc
        End If
        X = xc : Y = YC
        ' The radius range is set in one of four ways: two given points, points from wall or
        ' excavation levels, exact radii below the center, or one single radius.
        If SL.UseRadiiPoints Then
            ' The radii are the distances from the center to the two given points, and the chord
            ' joins those points.
            Rstart = Math.Sqrt((SL.RPstart.X - X) ^ 2 + (SL.RPstart.Y - Y) ^ 2)
            Rfin = Math.Sqrt((SL.RPfinish.X - X) ^ 2 + (SL.RPfinish.Y - Y) ^ 2)
            RadChord = (Rfin - Rstart) / SL.nR  ' if nR=1 the step is irrilevant
            Xstart = SL.RPstart.X : Ystart = SL.RPstart.Y : Xfin = SL.RPfinish.X : Yfin = SL.RPfinish.Y
        ElseIf Not SL.UseSingleRadius And Not SL.UseExactRadius Then
            'Radial surfaces
            Select Case SL.R_StartType
                ' The start point lies on the wall line, Rs_FromBot below the wall bottom (top
                ' minus length); e.g. top 0, L 12 and Rs_FromBot 2 give Ystart -14.
                Case 0 ' From wall bottom
                    Rstart = Math.Sqrt((X - DS.Staging(Windex).MyWall.X) ^ 2 + (Y - (DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L - SL.Rs_FromBot)) ^ 2)
                    Xstart = DS.Staging(Windex).MyWall.X : Ystart = DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L - SL.Rs_FromBot
                Case 1 ' From excavation level
                    ' For excavation start, the level is read from the result elevations at the
                    ' excavation index for step MyN, and the start lies Rs_FromSub below it.
                    Rstart = Math.Sqrt((X - DS.Staging(Windex).MyWall.X) ^ 2 + (Y - (DS.Staging(Windex).Wres.RES.EL(DS.Staging(Windex).Wres.RES.iExc(MyN)) - SL.Rs_FromSub)) ^ 2)
                    Xstart = DS.Staging(Windex).MyWall.X : Ystart = DS.Staging(Windex).Wres.RES.EL(DS.Staging(Windex).Wres.RES.iExc(MyN)) - SL.Rs_FromSub
            End Select
            ' End type 0 stops at the project bottom, type 1 runs Rf_StrP below the start, and
            ' type 2 stops at elevation Rf_EL. Types 0 and 2 measure the radius to the wall X,
            ' because the end point keeps the start's X.
            Select Case SL.R_FinType
                Case 0 : Rfin = Math.Sqrt((X - DS.Staging(Windex).MyWall.X) ^ 2 + (Y - DS.ProjectInfo.Bottom) ^ 2) : Yfin = DS.ProjectInfo.Bottom
                Case 1 : Rfin = Rstart + SL.Rf_StrP : Yfin = Ystart - SL.Rf_StrP
                Case 2 : Rfin = Math.Sqrt((X - DS.Staging(Windex).MyWall.X) ^ 2 + (Y - SL.Rf_EL) ^ 2) : Yfin = SL.Rf_EL
            End Select
            RadChord = (Rfin - Rstart) / SL.nR
            ' The chord is vertical and follows the wall line.
            Xfin = Xstart
        ElseIf SL.UseExactRadius Then
            ' With exact radii both chord ends lie straight below the center; e.g. YC=5, R_Start=8
            ' and R_Fin=12 give Ystart -3 and Yfin -7.
            Rstart = SL.R_Start : Rfin = SL.R_Fin
            Xstart = xc : Ystart = YC - Rstart
            Xfin = xc : Yfin = YC - Rfin
            RadChord = (Rfin - Rstart) / SL.nR  ' if nR=1 the step is irrilevant
        Else
            ' Single radius: only the radius is taken, and this branch assigns no chord endpoints.
            Rstart = SL.rSingle
        End If
        ' 3. Visualize chords that represent radial searches
        Cor = "(" & Math.Round(Xstart, 3) & ", " & Math.Round(Ystart, 3) & ")"
        Cor1 = "(" & Math.Round(Xfin, 3) & ", " & Math.Round(Yfin, 3) & ")"
        Xstart = Xo + (Xstart - MyG.Xmin) * MyG.ScaleX
        Xfin = Xo + (Xfin - MyG.Xmin) * MyG.ScaleX
        Ystart = Yo + (MyG.Ymax - Ystart) * MyG.ScaleY
        Yfin = Yo + (MyG.Ymax - Yfin) * MyG.ScaleY
        ' The chord is passed to DrawDimension in pixel coordinates, in dark green.
        DrawDimension(g, Xstart, Ystart, Xfin, Yfin, 10, 0, " ", Drawing.Color.DarkGreen, ModMain.MyFontSmall)
        R_DX = Xfin - Xstart
        R_DY = Yfin - Ystart
        Dim CX, CY As Integer
        ' Draws nR+1 dots at equal steps, both ends included. E.g. nR=4 on a chord from pixel y
        ' 100 to 180 gives dots at 100, 120, 140, 160 and 180, each shifted 1 pixel so the 2-pixel
        ' circle is centered. nR must be nonzero.
        For J = 0 To SL.nR
            CX = Xstart + J * R_DX / SL.nR - 1
            CY = Ystart + J * R_DY / SL.nR - 1
            g.DrawEllipse(MyPenD, CX, CY, 2, 2)
        Next
        If OptionShowCoord Then
            g.DrawString(Cor, MyFont, Brushes.Black, Xstart + 5, Ystart)
            g.DrawString(Cor1, MyFont, Brushes.Black, Xfin + 5, Yfin)
        End If
        ' Only the pen created here is disposed; the Graphics and fonts belong to the caller.
        MyPenD.Dispose()

    End Sub
End Module
