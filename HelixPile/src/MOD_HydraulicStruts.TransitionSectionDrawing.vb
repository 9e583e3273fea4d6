' Draws 2D outlines of a strut assembly into a Graphics surface: a tapered transition, the
' hydraulic jack body, the main strut section, end connection plates and stiffener gussets. Each
' shape is built as four model-space corners laid out along X from a start point (X1, Z1), flipped
' along the axis by DIR and rotated with (X1, Z1) as pivot when AngleRAD is non-zero. The corners
' are then mapped to screen PointF values, filled with MyBR, outlined with MyPEN and usually
' appended to MyGRP. DrawStrutSection and DrawTransition2D pass their end points to
' DrawStrutConnector or straight to DrawStiffenerPlatesOnMember, which calls
' DrawStiffenerPlateOnStrut once per gusset. Section sizes and thicknesses are multiplied by
' MyI.ConvDX, while lengths such as ST.L, MyL and the jack lengths are used as given.
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Module MOD_HydraulicStruts


    Partial Public Class HydraulicStrut
        ''' <summary>
        ''' Height of the jack's end rectangle in DrawHydraulicSection2D, multiplied by MyI.ConvDX
        ''' like the other section sizes.
        ''' </summary>
        Public Dhydraulic As Double
        ''' <summary>
        ''' Draws a transition that tapers from depth hs at X1 to he at X1 + DIR*ST.L. It draws the
        ''' filled outer quadrilateral, a dashed inner outline inset by wall thickness ST.t, the
        ''' stiffeners and then the two end flanges. For shape type 2 in plan view, the widths
        ''' Bstart and Bend replace the depths.
        ''' </summary>
        Public Sub DrawTransition2D(ByRef g As Graphics, ByRef ST As StrutTransition, ByRef X1 As Double, ByRef Z1 As Double, ByRef DIR As Integer, ByRef AngleRAD As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyI As ProjectInformation, ByRef OptDrawPlan As Boolean, ByRef MyGRP As GraphicsPath)
            Dim MyPath As New GraphicsPath
            Dim X(3) As Double, Z(3) As Double
            Dim p(3) As PointF
            Dim hs As Double, he As Double
            hs = ST.Dstart
            he = ST.Dend

            If OptDrawPlan AndAlso ST.ShapeType = 2 Then
                hs = ST.Bstart
                he = ST.Bend
            End If


            ' Corners run top-start, bottom-start, bottom-end, top-end, so the polygon never
            ' crosses itself. For hs 400, he 600, ConvDX 0.001, L 1 and DIR 1 they are (X1,
            ' Z1+0.2), (X1, Z1-0.2), (X1+1, Z1-0.3) and (X1+1, Z1+0.3).
            X(0) = X1
            Z(0) = Z1 + hs * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - hs * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * ST.L
            Z(2) = Z1 - he * 0.5 * MyI.ConvDX
            X(3) = X1 + DIR * ST.L
            Z(3) = Z1 + he * 0.5 * MyI.ConvDX
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath.AddPolygon(p)
            g.FillPath(MyBR, MyPath)
            g.DrawPath(MyPEN, MyPath)
            MyGRP.AddPath(MyPath, True)
            ' The same GraphicsPath is reused for the next shape; MyGRP has already received this
            ' figure through AddPath.
            MyPath.Reset()

            ' Inner wall outline, with each face moved inward by ST.t. It collapses to a line when
            ' t equals half the depth and crosses over when t is larger.
            X(0) = X1
            Z(0) = Z1 + (hs * 0.5 - ST.t) * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - (hs * 0.5 - ST.t) * MyI.ConvDX
            X(2) = X1 + DIR * ST.L
            Z(2) = Z1 - (he * 0.5 - ST.t) * MyI.ConvDX
            X(3) = X1 + DIR * ST.L
            Z(3) = Z1 + (he * 0.5 - ST.t) * MyI.ConvDX
            Dim AlphaRAD As Double

            ' Taper slope of each face, half the change in depth over the length, taken before
            ' rotation, so it is relative to the member axis. For hs 400, he 600, ConvDX 0.001
            ' and L 1 it is Atan(0.1), about 0.0997 rad. With L zero the division gives ±π/2, or
            ' NaN when hs equals he.
            AlphaRAD = Math.Atan(0.5# * (he - hs) * MyI.ConvDX / ST.L)

            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath.AddPolygon(p)
            ' The dashed outline uses its own black pen and is neither filled nor added to MyGRP,
            ' so it only marks the inner wall.
            Dim MyPEN2 As New Pen(Color.Black, 1.0#)
            MyPEN2.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawPath(MyPEN2, MyPath)
            MyPEN2.Dispose()

            ' rinforzi

            Dim SP1 As StrutPlateStiffenerConnection, SP2 As StrutPlateStiffenerConnection
            ' With connected stiffeners, each face gets a strip running the full length plus a
            ' central plate Tstiff thick. Otherwise, separate gusset sets can sit at either end.
            If ST.StiffennersConnect = True Then

                ' Top strip: its height above the face changes linearly from Dstiff1 to Dstiff2.
                ' With Dstiff1 100, Dstiff2 150 and ConvDX 0.001, its outer edge sits 0.1 above
                ' the face at X1 and 0.15 at the end.
                X(0) = X1
                Z(0) = Z1 + hs * 0.5 * MyI.ConvDX
                X(1) = X1
                Z(1) = Z(0) + (ST.Dstiff1) * MyI.ConvDX
                X(2) = X1 + DIR * ST.L
                Z(2) = Z1 + he * 0.5 * MyI.ConvDX + ST.Dstiff2 * MyI.ConvDX
                X(3) = X(2)
                Z(3) = Z1 + he * 0.5 * MyI.ConvDX
                If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
                GenPointsF(p, X, Z, Xo, Yo, MyG)
                MyPath.Reset()
                MyPath.AddPolygon(p)
                MyGRP.AddPath(MyPath, True)
                g.FillPath(MyBR, MyPath)
                g.DrawPath(MyPEN, MyPath)

                ' The bottom strip mirrors the top one below the lower face.
                X(0) = X1
                Z(0) = Z1 - hs * 0.5 * MyI.ConvDX
                X(1) = X1
                Z(1) = Z(0) - (ST.Dstiff1) * MyI.ConvDX
                X(2) = X1 + DIR * ST.L
                Z(2) = Z1 - he * 0.5 * MyI.ConvDX - ST.Dstiff2 * MyI.ConvDX
                X(3) = X(2)
                Z(3) = Z1 - he * 0.5 * MyI.ConvDX
                If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
                GenPointsF(p, X, Z, Xo, Yo, MyG)
                MyPath.Reset()
                MyPath.AddPolygon(p)
                MyGRP.AddPath(MyPath, True)
                g.FillPath(MyBR, MyPath)
                g.DrawPath(MyPEN, MyPath)

                ' The central plate is only outlined; it is neither filled nor added to MyGRP.
                X(0) = X1
                Z(0) = Z1 + ST.Tstiff * 0.5 * MyI.ConvDX
                X(1) = X1
                Z(1) = Z1 - ST.Tstiff * 0.5 * MyI.ConvDX
                X(2) = X1 + DIR * ST.L
                Z(2) = Z1 - ST.Tstiff * 0.5 * MyI.ConvDX
                X(3) = X(2)
                Z(3) = Z1 + ST.Tstiff * 0.5 * MyI.ConvDX
                If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
                GenPointsF(p, X, Z, Xo, Yo, MyG)
                MyPath.Reset()
                MyPath.AddPolygon(p)
                g.DrawPath(MyPEN, MyPath)
            Else
                If ST.HasStiffenersStart Then
                    Dim Xs As Double, Zs As Double
                    ' The start gusset set sits one stiffener thickness in from X1. This anchor is
                    ' a single point, so it goes through the single-point rotation.
                    Xs = X1 + DIR * ST.Tstiff * MyI.ConvDX
                    Zs = Z1
                    If AngleRAD <> 0.0# Then Rotate_Coordinates(Xs, Zs, X1, Z1, AngleRAD)
                    SP1.tStiff = ST.Tstiff
                    SP1.LstBot = ST.Lstiff1
                    SP1.Dstiff1 = ST.Dstiff1
                    ' LstTop is fixed at half of LstBot. DrawStiffenerPlateOnStrut then keeps full
                    ' height over the first half and slopes over the second.
                    SP1.LstTop = 0.5 * SP1.LstBot
                    SP1.Nstiff = ST.Nstiffeners
                    DrawStiffenerPlatesOnMember(g, Xs, Zs, SP1, MyG, AngleRAD, hs, Xo, Yo, MyI, MyPEN, MyBR, MyGRP, AlphaRAD, DIR)
                End If
                If ST.HasStiffenersEnd Then
                    Dim Xs As Double, Zs As Double
                    ' The end set sits one stiffener thickness back from the end of the
                    ' transition.
                    Xs = X1 + DIR * (ST.L - ST.Tstiff * MyI.ConvDX)
                    Zs = Z1
                    If AngleRAD <> 0.0# Then Rotate_Coordinates(Xs, Zs, X1, Z1, AngleRAD)
                    SP2.tStiff = ST.Tstiff
                    SP2.LstBot = ST.Lstiff2
                    SP2.Dstiff1 = ST.Dstiff2
                    SP2.LstTop = 0.5 * SP2.LstBot
                    SP2.Nstiff = ST.Nstiffeners
                    ' Adding π points the end gussets back along the piece, and AlphaRAD is
                    ' negated so the taper slope is mirrored too.
                    DrawStiffenerPlatesOnMember(g, Xs, Zs, SP2, MyG, AngleRAD + Math.PI, he, Xo, Yo, MyI, MyPEN, MyBR, MyGRP, -AlphaRAD, DIR)
                End If
            End If

            ' testata

            '  flange a inizio
            X(0) = X1
            ' Start flange: a plate tFlanges thick along the axis and ConnectionFlangeStart tall,
            ' centred on the axis.
            Z(0) = Z1 + ST.ConnectionFlangeStart * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - ST.ConnectionFlangeStart * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * ST.tFlanges * MyI.ConvDX
            Z(2) = Z1 - ST.ConnectionFlangeStart * 0.5 * MyI.ConvDX
            X(3) = X1 + DIR * ST.tFlanges * MyI.ConvDX
            Z(3) = Z1 + ST.ConnectionFlangeStart * 0.5 * MyI.ConvDX
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath.Reset()
            MyPath.AddPolygon(p)
            g.FillPath(MyBR, MyPath)
            g.DrawPath(MyPEN, MyPath)
            MyGRP.AddPath(MyPath, True)


            ' flange a fine
            X(0) = X1 + DIR * ST.L - DIR * ST.tFlanges * MyI.ConvDX
            ' The end flange occupies the last tFlanges of the length and finishes exactly at X1 +
            ' DIR*ST.L.
            Z(0) = Z1 + ST.ConnectionFlangeEnd * 0.5 * MyI.ConvDX
            X(1) = X(0)
            Z(1) = Z1 - ST.ConnectionFlangeEnd * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * ST.L
            Z(2) = Z1 - ST.ConnectionFlangeEnd * 0.5 * MyI.ConvDX
            X(3) = X(2)
            Z(3) = Z1 + ST.ConnectionFlangeEnd * 0.5 * MyI.ConvDX
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath.Reset()
            MyPath.AddPolygon(p)
            MyGRP.AddPath(MyPath, True)
            g.FillPath(MyBR, MyPath)
            g.DrawPath(MyPEN, MyPath)


            ' Only the local path is disposed; the pen, the brush and MyGRP stay with the caller.
            MyPath.Dispose()
        End Sub

        ''' <summary>
        ''' Draws the jack as two axis-centred rectangles: a body DhydInner tall from X1 to LHydR,
        ''' and an end part Dhydraulic tall from Ltot - Lstrut to Ltot. Ltot is LhydUNIT when that
        ''' is positive, otherwise LHydraulicUnit.
        ''' </summary>
        Public Sub DrawHydraulicSection2D(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef DIR As Integer, ByRef AngleRAD As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyI As ProjectInformation, ByRef MyGRP As GraphicsPath, ByRef LhydUNIT As Double)
            Dim MyPath As New GraphicsPath
            Dim X(3) As Double, Z(3) As Double
            Dim p(3) As PointF
            Dim RateoLAPP As Double = 0.5

            ' With RateoLAPP at 0.5, the body defaults to 0.75 of the length and Lstrut below
            ' defaults to 0.25. For Ltot 2, the two parts meet at 1.5.
            Dim LHydR As Double = (LHydraulicUnit * (0.5 + RateoLAPP * 0.5))

            Dim Ltot As Double = LHydraulicUnit

            If LhydUNIT > 0 Then
                Ltot = LhydUNIT
                LHydR = (LhydUNIT * (0.5 + RateoLAPP * 0.5))
                ' HYD_Lout changes LHydR only inside this branch, but Lstrut uses it whenever it
                ' is positive. With Ltot 2 and HYD_Lout 0.8, both parts meet at 1.2.
                If HYD_Lout > 0 Then
                    LHydR = Ltot - HYD_Lout
                End If
            End If

            X(0) = X1
            Z(0) = Z1 + DhydInner * 0.5 * MyI.ConvDX
            X(1) = X(0)
            Z(1) = Z1 - DhydInner * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * LHydR
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath.AddPolygon(p)
            ' Both outlines are appended to MyGRP before anything is drawn.
            MyGRP.AddPath(MyPath, True)
            Dim MyPath2 As New GraphicsPath
            Dim LST_RATEO As Double = (0.5 - RateoLAPP * 0.5)
            Dim Lstrut As Double = LST_RATEO * Ltot
            If HYD_Lout > 0 Then Lstrut = HYD_Lout
            X(0) = X1 + DIR * (Ltot - Lstrut)

            Z(0) = Z1 + Dhydraulic * 0.5 * MyI.ConvDX
            X(1) = X(0)
            Z(1) = Z1 - Dhydraulic * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * Ltot
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p, X, Z, Xo, Yo, MyG)
            MyPath2.AddPolygon(p)

            MyGRP.AddPath(MyPath2, True)

            ' The order matters. The body is filled, then hatched when JackType is 1, then covered
            ' by the end part's fill wherever they overlap. Outlines are drawn last so both
            ' borders stay visible.
            g.FillPath(MyBR, MyPath)
            If JackType = 1 Then
                Dim MYHACT As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.LightUpwardDiagonal, Drawing.Color.LightGray, Drawing.Color.Gray)
                g.FillPath(MYHACT, MyPath)
                MYHACT.Dispose()
            End If
            g.FillPath(MyBR, MyPath2)
            g.DrawPath(MyPEN, MyPath)
            g.DrawPath(MyPEN, MyPath2)
            MyPath.Dispose()
            MyPath2.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the main strut body of length MyL and depth BM.D, or flange width bf for type 2 in
        ''' plan view. It then adds a dashed inner outline inset by tP or tf, and connection plates
        ''' at each end whose UsePlate is set.
        ''' </summary>
        Public Sub DrawStrutSection(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef MyL As Double, ByRef DIR As Integer, ByRef AngleRAD As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyI As ProjectInformation, ByRef OptIsPlan As Boolean, ByRef MyGRP As GraphicsPath)

            Dim MyPath As New GraphicsPath
            Dim X(3) As Double, Z(3) As Double
            Dim p(3) As PointF
            Dim hs As Double
            Dim i As Integer
            hs = MainStrutSection.BM.D

            If OptIsPlan = True AndAlso MainStrutSection.BM.Type = 2 Then hs = MainStrutSection.BM.bf

            X(0) = X1
            Z(0) = Z1 + hs * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - hs * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * MyL
            Z(2) = Z(1)

            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            ' Projects model points to the screen: X is shifted by Xmin and scaled, and Z is
            ' flipped against Ymax so larger Z draws higher. For example, Xo 10, Xmin 0 and ScaleX
            ' 100 put X 1.5 at pixel 160.
            For i = 0 To p.GetUpperBound(0)
                p(i).X = Xo + (X(i) - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - Z(i)) * MyG.ScaleY
            Next
            MyPath.AddPolygon(p)
            MyGRP.AddPath(MyPath, True)

            g.FillPath(MyBR, MyPath)

            g.DrawPath(MyPEN, MyPath)
            MyPath.Reset()
            Dim tf As Double
            tf = MainStrutSection.BM.tP
            If MainStrutSection.BM.Type = 2 Then tf = MainStrutSection.BM.tf

            X(0) = X1
            Z(0) = Z1 + (hs * 0.5 - tf) * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - (hs * 0.5 - tf) * MyI.ConvDX
            X(2) = X1 + DIR * MyL
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            For i = 0 To p.GetUpperBound(0)
                p(i).X = Xo + (X(i) - MyG.Xmin) * MyG.ScaleX
                p(i).Y = Yo + (MyG.Ymax - Z(i)) * MyG.ScaleY
            Next
            MyPath.AddPolygon(p)
            ' The dashed pen copies only MyPEN's colour, at the default width.
            Dim mYPEN2 As New Pen(MyPEN.Color)
            mYPEN2.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawPath(mYPEN2, MyPath)
            mYPEN2.Dispose()
            MyPath.Dispose()

            ' piastre di collegamento
            ' piastra inizio 
            If StartStrutPlate.UsePlate = True Then
                DrawStrutConnector(g, X1, Z1, StartStrutPlate, MyG, Xo, Yo, MyI, OptIsPlan, DIR, AngleRAD, MyGRP, MyPEN, MyBR, hs)
            End If

            ' piastra di fine

            If EndStrutPlate.UsePlate = True Then
                ' X and Z at indices 2 and 3 still hold the rotated end corners of the inner
                ' outline. These corners are symmetric about the axis, so their midpoint is the
                ' strut's end point, and adding π turns the end plate back onto the strut.
                ' Reordering the steps above would move this anchor.
                DrawStrutConnector(g, 0.5 * (X(2) + X(3)), 0.5 * (Z(2) + Z(3)), EndStrutPlate, MyG, Xo, Yo, MyI, OptIsPlan, DIR, AngleRAD + Math.PI, MyGRP, MyPEN, MyBR, hs)
            End If
        End Sub

        ''' <summary>
        ''' Draws a connection plate Tplate thick along the axis and Dpl tall, or Bpl for shape type
        ''' 2 when OptShowNormal is set. Its gussets, sized against ConnectMemberSize, are added
        ''' when HasStiffeners is set and the plate size is positive.
        ''' </summary>
        Public Sub DrawStrutConnector(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef PL As StrutPlateStiffenerConnection, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, ByRef OptShowNormal As Boolean, ByRef DIR As Double, ByRef AngleRAD As Double, ByRef MyGRP As GraphicsPath, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef ConnectMemberSize As Double, Optional ConnectMemberAng As Double = 0.0)
            'DIR_Z = verso delta z quota della piastra
            'DIR = verso dx o sx del deltax dell'angolo
            'piastre collegamento al pannello centrale

            Dim X(3) As Double, Z(3) As Double
            Dim p2(3) As PointF
            Dim DTmp As Double
            Dim hs As Double
            DTmp = PL.Dpl

            If PL.ShapeType = 2 Then
                If OptShowNormal Then DTmp = PL.Bpl
            End If

            hs = DTmp
            X(0) = X1
            Z(0) = Z1 + DTmp * 0.5 * MyI.ConvDX
            X(1) = X1
            Z(1) = Z1 - DTmp * 0.5 * MyI.ConvDX
            X(2) = X1 + DIR * PL.Tplate * MyI.ConvDX
            Z(2) = Z(1)
            X(3) = X(2)
            Z(3) = Z(0)
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            GenPointsF(p2, X, Z, Xo, Yo, MyG)
            Dim MyPath As New GraphicsPath

            MyPath.AddPolygon(p2)
            g.FillPath(MyBR, MyPath)
            g.DrawPath(MyPEN, MyPath)
            MyGRP.AddPath(MyPath, True)
            MyPath.Dispose()
            'ripresa della piastra oppure
            If PL.HasStiffeners = True And hs > 0.0 Then
                ' The gussets are anchored at the plate's start point; DrawStiffenerPlatesOnMember
                ' adds the Tplate offset itself.
                DrawStiffenerPlatesOnMember(g, X1, Z1, PL, MyG, AngleRAD, ConnectMemberSize, Xo, Yo, MyI, MyPEN, MyBR, MyGRP, ConnectMemberAng, DIR)
            End If
        End Sub

        ''' <summary>
        ''' Places up to four gussets on one plate face. Two sit at the member's outer edges
        ''' (±ConnectMemberSize/2) and are drawn in depth view; the inner ones sit near the axis and
        ''' are drawn in thickness view. Before rotation, every anchor sits Tplate along X from X1.
        ''' </summary>
        Public Sub DrawStiffenerPlatesOnMember(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double, ByRef PL As StrutPlateStiffenerConnection, ByRef MyG As GraphSetting, ByRef AngleRAD As Double, ByRef ConnectMemberSize As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyI As ProjectInformation, ByRef MyPEN As Pen, ByRef MyBR As Brush, ByRef MyGRP As GraphicsPath, ByRef ConnectMemberAng As Double, ByRef myDIR As Double)
            Dim X(3) As Double, Z(3) As Double
            Dim DirStiff(3) As Integer, OptShowNormal(3) As Boolean
            Dim AngRotStiff(3) As Double
            X(0) = X1 + PL.Tplate * MyI.ConvDX
            X(1) = X(0)
            X(2) = X(0)
            X(3) = X(0)

            ' Index 0 is the top edge and index 3 the bottom; indices 1 and 2 start half a plate
            ' thickness above the axis. DirStiff sends gussets 0 and 1 upward and gussets 2 and 3
            ' downward.
            Z(0) = Z1 + ConnectMemberSize * 0.5 * MyI.ConvDX
            Z(1) = Z1 + PL.Tplate * 0.5 * MyI.ConvDX
            Z(2) = Z(1)
            Z(3) = Z1 - ConnectMemberSize * 0.5 * MyI.ConvDX
            DirStiff(0) = 1
            DirStiff(1) = 1
            DirStiff(2) = -1
            DirStiff(3) = -1
            OptShowNormal(1) = True
            OptShowNormal(2) = True

            ' More than four stiffeners spread the inner pair to ±0.1 of the member size: Nstiff 8
            ' gives 2.0, which is above 1. Nstiff 4 gives exactly 1.0 and leaves the pair
            ' together.
            If PL.Nstiff / 4.0 > 1.0 Then
                Z(1) = Z1 + ConnectMemberSize * 0.1 * MyI.ConvDX
                Z(2) = Z1 - ConnectMemberSize * 0.1 * MyI.ConvDX
            End If
            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
            Dim i As Integer

            ' The inner gussets get a tenth of the member slope and the outer ones the full slope.
            If PL.Nstiff / 4.0 > 1.0 Then
                AngRotStiff(0) = ConnectMemberAng
                AngRotStiff(1) = ConnectMemberAng * 0.1
                AngRotStiff(2) = ConnectMemberAng * 0.1
                AngRotStiff(3) = ConnectMemberAng

                For i = 0 To 3
                    DrawStiffenerPlateOnStrut(g, X(i), Z(i), PL, MyG, Xo, Yo, MyI, OptShowNormal(i), 1, AngleRAD, MyGRP, MyPEN, MyBR, DirStiff(i), AngRotStiff(i))
                Next
            Else
                ' With four or fewer stiffeners, only indices 0, 1 and 3 are drawn. Index 1 uses
                ' angle 0 so its thickness-view strip stays level.
                i = 0
                DrawStiffenerPlateOnStrut(g, X(i), Z(i), PL, MyG, Xo, Yo, MyI, False, 1, AngleRAD, MyGRP, MyPEN, MyBR, DirStiff(i), ConnectMemberAng)
                i = 1
                DrawStiffenerPlateOnStrut(g, X(i), Z(i), PL, MyG, Xo, Yo, MyI, True, 1, AngleRAD, MyGRP, MyPEN, MyBR, DirStiff(i), 0.0)

                i = 3
                DrawStiffenerPlateOnStrut(g, X(i), Z(i), PL, MyG, Xo, Yo, MyI, False, 1, AngleRAD, MyGRP, MyPEN, MyBR, DirStiff(i), ConnectMemberAng)
            End If

        End Sub
        ''' <summary>
        ''' Draws one gusset outward along X from anchor (X1, Z1), offset in Z on the side set by
        ''' DIR_Z. In depth view it is Dstiff1 tall up to LstTop, then slopes down to the member
        ''' line at LstBot. In thickness view it becomes a tStiff-thick strip over LstBot whose
        ''' edges follow MemberSizeAng.
        ''' </summary>
        Public Sub DrawStiffenerPlateOnStrut(ByRef g As Graphics, ByRef X1 As Double, ByRef Z1 As Double,
                                ByRef PL As StrutPlateStiffenerConnection,
                                ByRef MyG As GraphSetting,
                                ByRef Xo As Integer, ByRef Yo As Integer,
                                ByRef MyI As ProjectInformation,
                                ByRef OptShowNormal As Boolean,
                                ByRef DIR As Double,
                                ByRef AngleRAD As Double,
                                ByRef MyGRP As GraphicsPath,
                                ByRef MyPEN As Pen,
                                ByRef MyBR As Brush,
                                ByRef DIR_Z As Double,
                                ByRef MemberSizeAng As Double)
            'DIR_Z = verso delta z quota della piastra
            'DIR = verso dx o sx del deltax dell'angolo

            'Piastra singola di aggancio o di angolo gemita su un pannello
            Dim X(3) As Double, Z(3) As Double
            Dim p2(3) As PointF
            Dim DTmp As Double
            DTmp = PL.Dstiff1

            ' Thickness view shows the plate thickness instead of its depth.
            If OptShowNormal Then DTmp = PL.tStiff

            ' Depth-view example with Dstiff1 100, LstTop 100, LstBot 200, ConvDX 0.001, angle 0
            ' and DIR_Z 1. Relative to the anchor, the corners are (0, 0.1), (0.1, 0.1), (0.2, 0)
            ' and (0, 0).
            X(0) = X1
            Z(0) = Z1 + DIR_Z * DTmp * MyI.ConvDX
            X(1) = X1 + PL.LstTop * MyI.ConvDX
            If OptShowNormal Then X(1) = X1 + PL.LstBot * MyI.ConvDX
            Z(1) = Z(0)
            If OptShowNormal Then Z(1) = Z1 + DIR_Z * (DTmp * MyI.ConvDX + ((X(1) - X(0)) * Math.Tan(MemberSizeAng)))

            X(2) = X1 + PL.LstBot * MyI.ConvDX
            ' The base offset is X(1) - X(0) times the tangent of the member angle, so the base
            ' follows the tilted member face. That length is LstTop in depth view and LstBot in
            ' thickness view.
            Z(2) = Z1 + DIR_Z * (X(1) - X(0)) * Math.Tan(MemberSizeAng)
            X(3) = X1
            Z(3) = Z1

            If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)

            GenPointsF(p2, X, Z, Xo, Yo, MyG)

            Dim MyPath As New GraphicsPath
            MyPath.AddPolygon(p2)

            g.FillPath(MyBR, MyPath)

            g.DrawPath(MyPEN, MyPath)
            MyGRP.AddPath(MyPath, True)
            MyPath.Dispose()

            ' A line at LstTop marks where the taper starts. It is drawn only in thickness view,
            ' only when tStiff times ScaleY exceeds 4, and only when LstTop lies between 0 and
            ' LstBot. Its offsets use Sin where the outline above uses Tan.
            If OptShowNormal And PL.tStiff * MyG.ScaleY > 4.0 Then
                If PL.LstTop < PL.LstBot And PL.LstTop > 0.0 Then
                    X(0) = X1
                    Z(0) = Z1 + DIR_Z * DTmp * MyI.ConvDX
                    X(1) = X1 + PL.LstTop * MyI.ConvDX
                    Z(1) = Z1 + DIR_Z * ((X(1) - X(0)) * Math.Sin(MemberSizeAng))
                    X(2) = X1 + PL.LstTop * MyI.ConvDX
                    Z(2) = Z1 + DIR_Z * (DTmp * MyI.ConvDX + ((X(1) - X(0)) * Math.Sin(MemberSizeAng)))

                    X(3) = X1
                    Z(3) = Z1 + DIR_Z * ((X(1) - X(0)) * Math.Sin(MemberSizeAng))

                    If AngleRAD <> 0.0# Then Rotate_CoordinatesMult(X, Z, X1, Z1, AngleRAD)
                    GenPointsF(p2, X, Z, Xo, Yo, MyG)

                    ' All four corners are transformed, but only the segment between the second
                    ' and third is drawn.
                    g.DrawLine(MyPEN, p2(1), p2(2))
                End If
            End If
        End Sub

    End Class
End Module
