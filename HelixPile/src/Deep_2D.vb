' Draws support elements of a two-dimensional excavation section onto a GDI+ Graphics surface:
' shear and moment diagrams from a support's FEM results, fixed and spring support symbols, and
' rakers drawn as banded struts with optional prestress and stress-check labels. Each routine
' turns model coordinates into pixels from the GraphSetting limits and scales plus the Xo/Yo pixel
' origin. The fixed, spring and raker routines honour ReverseX/ReverseY by measuring from the
' opposite limit with a negated scale. Whether a support is active in the requested stage decides
' colour and dash style, and ShowTransparentB with TranLevel sets the alpha of pens and brushes.
' Exceptions inside the Try blocks are swallowed, so a failing step leaves the picture partly
' drawn rather than raising.
Imports HelixPile.MODconcreteProperties
Imports HelixPile.MOD_BearingCapacity_Calcs
Imports HelixPile.MOD_ConcreteSections
Imports HelixPile.Mod_Eurocode_Piling
Imports HelixPile.ModMain
Imports HelixPile.MODprojectInfo
Imports HelixPile.MOD_Anchors
Imports HelixPile.MOD_Supports
Imports HelixPile.MOD_Struts
Imports HelixPile.MODgraphs
Imports HelixPile.MOD_MSGs
Imports HelixPile.Mod_TSD_IO
Imports HelixPile.MODmathFEM
Imports HelixPile.MOD_Math
Imports HelixPile.MOD_DesignSection
Imports System.Runtime.InteropServices
Imports DeepEx
Imports GMap.NET.MapProviders
Imports HelixPile.MOD_DistributionLoadSupports
Imports HelixPile.MODlinkSupports
Imports HelixPile.MOD_DrawDeepEx2D
Imports HelixPile.MODSoilClassifications

Partial Module MOD_DrawDeepEX2D
Partial Public Class DrawDeepEX2D

    ''' <summary>
    ''' Plots the shear and bending-moment diagrams of one support against the horizontal screen
    ''' axis, using the FEM result set at index MyN. Node positions come from the distances Li
    ''' measured back from the support head at SP.X, SP.Z along SP.Angle. Shear and moment are
    ''' divided by SP.S, so plotted values are per unit length, matching the UnitF/UnitL and
    ''' UnitM/UnitL labels. Both diagrams share one baseline at the head elevation SZ0: shear is
    ''' drawn upwards by SCLshear and moment downwards by SCLLOAD.
    ''' </summary>
    Public Shared Sub DrawsupportMNQFEM( _
                    ByRef g As Graphics, _
                    ByRef S As ConcreteSection, _
                    ByRef SP As Support, _
                    ByRef MyN As Integer, _
                    ByVal Xo As Integer, _
                    ByVal Yo As Integer, _
                    ByRef MyG As GraphSetting, _
                    ByVal MyI As ProjectInformation, _
                    ByVal SCLLOAD As Double, _
                    ByRef ShowTransparentB As Boolean, _
                    ByRef TranLevel As Integer, _
                    ByRef ShowStressCheckB As Boolean, _
                    ByRef ResultOptionB As Integer, _
                    ByRef MyFont As Font, _
                    ByRef OptionShowMoments As Boolean, _
                    ByRef OptionShowShears As Boolean, _
                    ByRef SCLshear As Double _
                  )


        Dim p As New SolidBrush(Color.Black)
        Dim MyPEN5 As New Pen(Color.DarkGreen)
        Dim MyPENQ As New Pen(Color.DarkBlue)
        Dim SX0, SZ0 As Double
        Dim SXs As Double
        Dim L0 As Double
        Dim NL As Integer
        Dim t As Integer
        Dim xGr() As Double
        Dim yGr() As Double
        Dim MrL() As Double
        Dim MrR() As Double
        Dim QL() As Double
        Dim QR() As Double
        Dim RL() As Double
        Dim RR() As Double
        Dim i As Integer
        Dim X1 As Integer
        Dim Y1 As Integer
        Dim X2 As Integer
        Dim Y2 As Integer
        Dim Max_Mom, Min_Mom As Double
        Dim Min_i As Integer = -1
        Dim Max_i As Integer = -1

        Dim SCLX As Double = MyG.ScaleX
        Dim SCLY As Double = MyG.ScaleY

        Dim UnitSys As Integer = MyI.UnitSystem

        ' NL is the last node index, so every array below holds NL + 1 entries, one per node in
        ' Li.
        NL = SP.FEMres(MyN).Li.GetUpperBound(0)
        SXs = SP.X
        SZ0 = SP.Z

        ReDim xGr(NL)
        ReDim yGr(NL)
        ReDim MrL(NL)
        ReDim MrR(NL)
        ReDim QL(NL)
        ReDim QR(NL)
        ReDim RL(NL)
        ReDim RR(NL)

        L0 = -SP.Lfree * Math.Cos(SP.Angle * System.Math.PI / 180) / NL

        For i = 0 To NL
            ' Each node lies Li(i) back from the head along the member: with Angle 30 and Li 2,
            ' xGr is SP.X - 1.732 and yGr is SP.Z - 1.
            xGr(i) = SP.X - SP.FEMres(MyN).Li(i) * Math.Cos(RAD(SP.Angle))
            yGr(i) = SP.Z - SP.FEMres(MyN).Li(i) * Math.Sin(RAD(SP.Angle))
            ' getQ fills a left and a right shear value for the node. Drawing uses QR as the start
            ' of the segment leaving a node and QL as the end of the segment arriving at it, so a
            ' difference between them shows as a break between segments.
            SP.FEMres(MyN).getQ(QL(i), QR(i), xGr(i), yGr(i))
            SP.FEMres(MyN).getReactionY(RL(i), RR(i), xGr(i), yGr(i))
            QL(i) = QL(i) / SP.S
            QR(i) = QR(i) / SP.S
        Next

        For i = 0 To SP.FEMres(MyN).Li.GetUpperBound(0)
            ' Left and right moments are set from the same nodal value Mt, so the moment polyline
            ' has no breaks. Min_Mom and Max_Mom start at zero, so Min_i stays -1 when no moment
            ' is negative and Max_i stays -1 when none is positive. Only a strictly smaller or
            ' larger value replaces the index, so ties keep the first node.
            MrL(i) = SP.FEMres(MyN).Mt(i) / SP.S
            MrR(i) = SP.FEMres(MyN).Mt(i) / SP.S
            If MrL(i) < Min_Mom Then
                Min_i = i
                Min_Mom = MrL(i)
            End If
            If MrL(i) > Max_Mom Then
                Max_i = i
                Max_Mom = MrL(i)
            End If
        Next

        '''''Shear design
        If OptionShowShears Then
            Try
                ' Baseline pixel row at the support head elevation, measured down from Ymax: with
                ' Yo 50, Ymax 10, SZ0 4 and SCLY 20 it is 170. This first line is the vertical
                ' closing line from the baseline up to the start shear QR(0).
                Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY)
                X1 = Xo + ((xGr(0) - MyG.Xmin) * SCLX)
                X2 = X1
                Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QR(0) * SCLshear)
                g.DrawLine(MyPENQ, X1, Y2, X2, Y1)
                ' Each segment joins the shear leaving node i-1 (QR) to the shear arriving at node
                ' i (QL). Screen Y grows downward, so subtracting Q*SCLshear puts positive shear
                ' above the baseline; QR 5 with SCLshear 4 rises 20 pixels.
                For i = 1 To NL
                    Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QR(i - 1) * SCLshear)
                    X1 = Xo + ((xGr(i - 1) - MyG.Xmin) * SCLX)
                    Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QL(i) * SCLshear)
                    X2 = Xo + ((xGr(i) - MyG.Xmin) * SCLX)
                    g.DrawLine(MyPENQ, X1, Y2, X2, Y1)
                Next
                ' Closes the diagram with a vertical line from the end shear QL(NL) back to the
                ' baseline at the last node.
                Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QL(NL) * SCLshear)
                X1 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)
                Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY)
                X2 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)
                g.DrawLine(MyPENQ, X1, Y2, X2, Y1)

            Catch ex As Exception
            End Try
            ' End labels are written only when Show_MinMax is set, and each is skipped when its
            ' value is exactly zero.
            If Show_MinMax Then

                Try
                    Dim SUnits = " " & MyI.UnitF & "/" & MyI.UnitL
                    If QR(0) <> 0 Then

                        ' The start label sits 20 pixels above the start shear point, left-aligned
                        ' at the first node.
                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QR(0) * SCLshear) - 20
                        X1 = Xo + ((xGr(0) - MyG.Xmin) * SCLX)
                        g.DrawString("VL= " & Math.Round(QR(0), MyI.RoundM) & SUnits, MyFont, p, X1, Y1)

                    End If
                    If QL(NL) <> 0 Then

                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) - (QL(NL) * SCLshear) + 20
                        X1 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)
                        Dim Sadd = "VR= " & Math.Round(QL(NL), MyI.RoundM) & SUnits
                        ' Right-aligns the end label at the last node by shifting it left by the
                        ' measured text width, with layout width 100 bounding the measurement; it
                        ' sits 20 pixels below the end shear point.
                        X1 -= g.MeasureString(Sadd, MyFont, 100).ToSize().Width

                        g.DrawString(Sadd, MyFont, p, X1, Y1)

                    End If

                Catch ex As Exception
                End Try
            End If
        End If


        '''''Moment Design
        If OptionShowMoments Then
            Try
                Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY)
                X1 = Xo + ((xGr(0) - MyG.Xmin) * SCLX)
                X2 = X1
                ' Moment follows the same polyline scheme as shear but adds M*SCLLOAD, so positive
                ' moments fall below the baseline, opposite to shear.
                Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrR(0) * SCLLOAD)
                g.DrawLine(MyPEN5, X1, Y2, X2, Y1)
                For i = 1 To NL
                    Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrR(i - 1) * SCLLOAD)
                    X1 = Xo + ((xGr(i - 1) - MyG.Xmin) * SCLX)
                    Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrL(i) * SCLLOAD)
                    X2 = Xo + ((xGr(i) - MyG.Xmin) * SCLX)

                    g.DrawLine(MyPEN5, X1, Y2, X2, Y1)
                Next
                Y2 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrL(NL) * SCLLOAD)
                X1 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)
                Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY)
                X2 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)
                g.DrawLine(MyPEN5, X1, Y2, X2, Y1)

            Catch ex As Exception
            End Try

            If Show_MinMax Then

                Try
                    Dim SUnits = " " & MyI.UnitM & "/" & MyI.UnitL
                    If MrR(0) <> 0 Then

                        ' Moment labels are lifted 10 pixels above their diagram point; the end
                        ' label is right-aligned the same way as the shear end label.
                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrR(0) * SCLLOAD) - 10
                        X1 = Xo + ((xGr(0) - MyG.Xmin) * SCLX)
                        g.DrawString("ML= " & Math.Round(MrR(0), MyI.RoundM) & SUnits, MyFont, p, X1, Y1)

                    End If
                    If MrL(NL) <> 0 Then

                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (MrL(NL) * SCLLOAD) - 10
                        X1 = Xo + ((xGr(NL) - MyG.Xmin) * SCLX)

                        Dim Sadd = "MR= " & Math.Round(MrL(NL), MyI.RoundM) & SUnits
                        X1 -= g.MeasureString(Sadd, MyFont, 100).ToSize().Width
                        g.DrawString(Sadd, MyFont, p, X1, Y1)

                    End If


                    ' Extreme labels are written only for an interior node (0 < index < NL),
                    ' leaving end values to the ML/MR labels. They also need the right sign after
                    ' rounding to RoundM digits; with RoundM 1 a minimum of -0.04 rounds to zero
                    ' and is not labelled.
                    If Math.Round(Min_Mom, MyI.RoundM) < 0 And Min_i > 0 And Min_i < NL Then

                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (Min_Mom * SCLLOAD) - 10
                        X1 = Xo + ((xGr(Min_i) - MyG.Xmin) * SCLX)

                        g.DrawString("Mmin= " & Math.Round(Min_Mom, MyI.RoundM) & SUnits, MyFont, p, X1, Y1)

                    End If
                    If Math.Round(Max_Mom, MyI.RoundM) > 0 And Max_i > 0 And Max_i < NL Then

                        Y1 = Yo + ((MyG.Ymax - SZ0) * SCLY) + (Max_Mom * SCLLOAD) - 10
                        X1 = Xo + ((xGr(Max_i) - MyG.Xmin) * SCLX)

                        g.DrawString("Mmax= " & Math.Round(Max_Mom, MyI.RoundM) & SUnits, MyFont, p, X1, Y1)

                    End If

                Catch ex As Exception
                End Try
            End If

        End If
        p.Dispose()
        MyPEN5.Dispose()
        MyPENQ.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a fixed support symbol at the support point: two small filled bars on either side of a
    ''' hinge circle. The bars are blue-outlined and red-filled when the support is active in
    ''' MyStage, and grey otherwise.
    ''' </summary>
    Public Shared Sub DrawFixedSupport(ByRef g As Graphics,
                          ByRef MySP As Support,
                          ByVal MyStage As Integer,
                          ByVal Xo As Integer,
                          ByVal Yo As Integer,
                          ByRef MyG As GraphSetting,
                          ByVal MyI As ProjectInformation,
                          ByRef ShowTransparentB As Boolean,
                          ByRef TranLevel As Integer)


        Dim X0, Y0 As Integer
        Dim X1, Y1 As Integer
        Dim L, H As Integer
        Dim LL = 8
        Dim Lb = 18
        Dim Hb = 4
        Dim MyPEN As New Pen(Color.DimGray)
        Dim MybrushRED As New SolidBrush(Color.Red)
        Dim SCLX As Double = MyG.ScaleX
        Dim SCLY As Double = MyG.ScaleY

        Dim SCLXTemp, SCLYtemp As Integer
        Dim Xtemp, Ytemp As Double

        ' With ReverseX the axis is measured from Xmax with a negative scale, so the symbol
        ' mirrors within the same pixel range; ReverseY does the same with Ymax.
        If Not MyG.ReverseX Then SCLXTemp = 1 Else SCLXTemp = -1
        If Not MyG.ReverseX Then Xtemp = MyG.Xmin Else Xtemp = MyG.Xmax

        If Not MyG.ReverseY Then SCLYtemp = 1 Else SCLYtemp = -1
        If Not MyG.ReverseY Then Ytemp = MyG.Ymin Else Ytemp = MyG.Ymax

        MyPEN.Width = 1
        X0 = Xo + ((MySP.X - Xtemp) * SCLXTemp * SCLX)
        Y0 = Yo + ((MySP.Z - Ytemp) * SCLYtemp * SCLY)

        MyPEN.Color = Color.DarkBlue
        If Not MySP.IsActive(MyStage) Then MyPEN.Color = Color.DimGray : MybrushRED.Color = Color.DimGray

        If ShowTransparentB Then
            MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
            MybrushRED.Color = Color.FromArgb(TranLevel, MybrushRED.Color.R, MybrushRED.Color.G, MybrushRED.Color.B)

        End If
        ' Sizes are fixed in pixels, independent of zoom. With Lb 18, LL 8 and Hb 4, the left bar
        ' spans X0-14 to X0-5 and the right bar X0+5 to X0+14, each 4 high and centred on Y0. That
        ' leaves a 1-pixel gap on each side of the 8-pixel circle centred on X0.
        X1 = X0 - Lb / 2 - LL / 2 - 1
        Y1 = Y0 - Hb / 2
        L = Lb / 2
        H = Hb
        g.FillRectangle(MybrushRED, X1, Y1, L, H)
        g.DrawRectangle(MyPEN, X1, Y1, L, H)

        X1 = X0 + LL / 2 + 1
        Y1 = Y0 - Hb / 2
        g.FillRectangle(MybrushRED, X1, Y1, L, H)
        g.DrawRectangle(MyPEN, X1, Y1, L, H)

        ' Moves X0, Y0 from the circle centre to its bounding-box corner, which FillEllipse and
        ' DrawEllipse take.
        X0 = X0 - LL / 2

        Y0 = Y0 - LL / 2

        ' The hinge is filled white when active. In that case the pen keeps the colour and alpha
        ' set above while the white fill stays opaque; only the inactive branch reapplies
        ' transparency, to the grey fill.
        MybrushRED.Color = Color.White
        If Not MySP.IsActive(MyStage) Then
            MyPEN.Color = Color.DimGray : MybrushRED.Color = Color.DimGray

            If ShowTransparentB Then
                MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
                MybrushRED.Color = Color.FromArgb(TranLevel, MybrushRED.Color.R, MybrushRED.Color.G, MybrushRED.Color.B)

            End If

        End If
        g.FillEllipse(MybrushRED, X0, Y0, LL, LL)
        g.DrawEllipse(MyPEN, X0, Y0, LL, LL)


    End Sub

    ''' <summary>
    ''' Draws a spring support as a zigzag polyline starting at the support point and turned to the
    ''' support angle, with a hinge circle on the point and an optional prestress label. Inactive
    ''' supports get a dashed grey zigzag.
    ''' </summary>
    Public Shared Sub DrawSpringSupport(ByRef g As Graphics,
                   ByVal MySP As Support,
                   ByVal MyStage As Integer,
                   ByVal Xo As Integer,
                   ByVal Yo As Integer,
                   ByRef MyG As GraphSetting,
                   ByVal MyI As ProjectInformation,
                   ByRef ShowTransparentB As Boolean,
                   ByRef TranLevel As Integer)


        Dim X0, Y0 As Integer
        Dim Xi(6) As Double
        Dim Yi(6) As Double
        Dim L, H As Integer
        Dim LL = 8
        Dim Lb = 18
        Dim Hb = 4
        Dim MyPEN As New Pen(Color.DimGray)
        Dim MybrushRED As New SolidBrush(Color.Red)
        Dim SCLX As Double = MyG.ScaleX
        Dim SCLY As Double = MyG.ScaleY

        Dim SCLXTemp, SCLYtemp, i As Integer
        Dim Xtemp, Ytemp As Double
        Dim [tO] As String
        Dim X3, Y3 As Single
        Dim GraphPath As System.Drawing.Drawing2D.GraphicsPath
        GraphPath = New System.Drawing.Drawing2D.GraphicsPath

        If Not MyG.ReverseX Then SCLXTemp = 1 Else SCLXTemp = -1
        If Not MyG.ReverseX Then Xtemp = MyG.Xmin Else Xtemp = MyG.Xmax

        If Not MyG.ReverseY Then SCLYtemp = 1 Else SCLYtemp = -1
        If Not MyG.ReverseY Then Ytemp = MyG.Ymin Else Ytemp = MyG.Ymax

        MyPEN.Width = 1
        X0 = Xo + ((MySP.X - Xtemp) * SCLXTemp * SCLX)
        Y0 = Yo + ((MySP.Z - Ytemp) * SCLYtemp * SCLY)
        MyPEN.Color = Color.DarkBlue
        If Not MySP.IsActive(MyStage) Then
            MyPEN.Color = Color.DimGray
            MybrushRED.Color = Color.DimGray
            MyPEN.DashStyle = Drawing2D.DashStyle.Dash

        End If

        If ShowTransparentB Then
            MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
            MybrushRED.Color = Color.FromArgb(TranLevel, MybrushRED.Color.R, MybrushRED.Color.G, MybrushRED.Color.B)
        End If

        Dim X1, Y1, X2, Y2 As Integer
        Dim Rad As Double
        ' Zigzag points relative to (X0, Y0) with Hb 4 are (0,0), (4,4), (8,-4), (12,4), (16,-4),
        ' (20,4), (20,-4), built pointing toward +X in pixels before rotation.
        Xi(0) = X0 : Yi(0) = Y0
        Xi(1) = Xi(0) + Hb : Yi(1) = Yi(0) + Hb
        i = 2 : Xi(i) = Xi(i - 1) + Hb : Yi(i) = Yi(i - 1) - 2 * Hb
        i = 3 : Xi(i) = Xi(i - 1) + Hb : Yi(i) = Yi(i - 1) + 2 * Hb
        i = 4 : Xi(i) = Xi(i - 1) + Hb : Yi(i) = Yi(i - 1) - 2 * Hb
        i = 5 : Xi(i) = Xi(i - 1) + Hb : Yi(i) = Yi(i - 1) + 2 * Hb
        i = 6 : Xi(i) = Xi(i - 1) : Yi(i) = Yi(i - 1) - 2 * Hb

        ' The rotation angle is pi minus the support angle, pivoting on the first point; with
        ' Angle 180 it is zero and the rotation call is skipped.
        Rad = Math.PI - MySP.Angle * Math.PI / 180
        If Rad <> 0 Then Rotate_CoordinatesMult(Xi, Yi, Xi(0), Yi(0), Rad)

        ' Six segments join the seven points into a single path drawn by one DrawPath call.
        For i = 0 To 5
            X1 = Xi(i)
            X2 = Xi(i + 1)
            Y1 = Yi(i)
            Y2 = Yi(i + 1)
            GraphPath.AddLine(X1, Y1, X2, Y2)
        Next
        g.DrawPath(MyPEN, GraphPath)

        X0 = X0 - LL / 2
        Y0 = Y0 - LL / 2

        MybrushRED.Color = Color.White
        ' The hinge outline is solid, even for an inactive spring whose zigzag was dashed.
        MyPEN.DashStyle = Drawing2D.DashStyle.Solid
        If Not MySP.IsActive(MyStage) Then
            MyPEN.Color = Color.DimGray
            MybrushRED.Color = Color.DimGray

            If ShowTransparentB Then
                MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
                MybrushRED.Color = Color.FromArgb(TranLevel, MybrushRED.Color.R, MybrushRED.Color.G, MybrushRED.Color.B)

            End If

        End If
        g.FillEllipse(MybrushRED, X0, Y0, LL, LL)
        g.DrawEllipse(MyPEN, X0, Y0, LL, LL)


        ' Prestress is shown per unit length: stage prestress divided by spacing S, rounded to 2
        ' decimals, so 150 over S 2.5 gives p 60 followed directly by the force and length units.
        ' The label starts 20 pixels right of the larger of the first two zigzag x values and 10
        ' pixels above the first point.
        If MySP.IsPrestressed(MyStage) Then
            Dim tFONT = New Font("Arial", 12, FontStyle.Bold)

            [tO] = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL

            X3 = Math.Max(Xi(0), Xi(1)) + 20
            Y3 = Yi(0) - 10
            MybrushRED.Color = Color.Black
            If ShowTransparentB Then
                MybrushRED.Color = Color.FromArgb(TranLevel, MybrushRED.Color.R, MybrushRED.Color.G, MybrushRED.Color.B)
            End If
            g.DrawString([tO], tFONT, MybrushRED, X3, Y3)
            tFONT.Dispose()

        End If
        GraphPath.Dispose()
        MyPEN.Dispose()
        MybrushRED.Dispose()


    End Sub
    ''' <summary>
    ''' Draws a raker or strut as a band running from its face point back along the support angle
    ''' over its free length Lfree, sized from the section MyST.BM, then adds prestress and
    ''' stress-check labels. An inactive support is drawn only as a thick dashed grey centreline.
    ''' </summary>
    Public Shared Sub DrawRaker(ByRef g As Graphics, _
                               ByRef MySP As Support, _
                               ByVal MyST As Strut, _
                               ByVal MyStage As Integer, _
                               ByVal Xo As Integer, _
                               ByVal Yo As Integer, _
                               ByRef MyG As GraphSetting, _
                               ByVal MyI As ProjectInformation, _
                            ByRef ShowTransparentB As Boolean, _
                            ByRef TranLevel As Integer, _
                            ByRef ShowStressCheckB As Boolean, _
                            ByRef ResultOptionB As Integer, _
                            ByRef MyFont As Font, _
                            ByRef DS As DesignSection)
        ' Lstrut_mm divides the section depth for type 1 sections; it is 12 by default and 100
        ' when the unit system is 2 or higher.
        Dim Lstrut_mm As Double = 12
        If DS.ProjectInfo.UnitSystem >= 2 Then
            Lstrut_mm = 100
        End If

        Dim X0, Y0 As Integer
        Dim X1, Y1 As Integer
        Dim X3, Y3 As Integer
        Dim X4, Y4 As Single
        Dim IsHorizontal As Boolean
        Dim MyPEN As New Pen(Color.DimGray)
        Dim MybrushWATER As New SolidBrush(Color.LightGray)
        Dim WIDTH As Integer
        Dim MyAngleRAD As Double
        Dim SCLX As Double = MyG.ScaleX

        Dim SCLY As Double = MyG.ScaleY

        Dim SCLXtemp, SCLYTemp As Integer
        Dim Xtemp, Ytemp As Double
        Dim GraphPath As Drawing2D.GraphicsPath

        Dim MyString As String

        If Not MyG.ReverseX Then SCLXtemp = 1 Else SCLXtemp = -1
        If Not MyG.ReverseX Then Xtemp = MyG.Xmin Else Xtemp = MyG.Xmax

        If Not MyG.ReverseY Then SCLYTemp = 1 Else SCLYTemp = -1
        If Not MyG.ReverseY Then Ytemp = MyG.Ymin Else Ytemp = MyG.Ymax

        ' The band starts at the linked wale beam's tempXface when the support has a wale index.
        ' An exception while reading it, such as an index outside WaleBeams, is ignored and SP.X
        ' is kept.
        Dim Xface As Double = MySP.X
        Try
            If MySP.WaleBeamIndex >= 0 Then
                Xface = DS.WaleBeams(MySP.WaleBeamIndex).tempXface
            End If

        Catch ex As Exception

        End Try
        X0 = Xo + ((Xface - Xtemp) * SCLXtemp * SCLX)
        Y0 = Yo + ((MySP.Z - Ytemp) * SCLYTemp * SCLY)



        ' The far end lies Lfree back along the angle from the face point; Angle 45 with Lfree 10
        ' moves about 7.07 in both X and Z before scaling.
        X1 = Xo + ((Xface - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - Xtemp) * SCLXtemp * SCLX)
        Y1 = Yo + ((MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * Math.PI / 180) - Ytemp) * SCLYTemp * SCLY)

        MyAngleRAD = MySP.Angle * Math.PI / 180
        GraphPath = New System.Drawing.Drawing2D.GraphicsPath
        ' WIDTH is half the band thickness in pixels and never falls below 2. Type 1 sections use
        ' depth D scaled through Lstrut_mm; other types use ConvDX, taking flange width bf for
        ' flat sections and depth D otherwise.
        WIDTH = CInt(Math.Max(2, 0.5 * MyST.BM.D * SCLX / Lstrut_mm))
        If MyST.BM.Type <> 1 Then
            If MyST.BM.IsFlat Then
                WIDTH = CInt(Math.Max(2, 1 / 2 * MyST.BM.bf * SCLX * MyI.ConvDX))
            Else
                WIDTH = CInt(Math.Max(2, 1 / 2 * MyST.BM.D * SCLX * MyI.ConvDX))

            End If
        End If
        ' Pen set up for the inactive case, a dashed grey line WIDTH pixels thick; the active
        ' branch below replaces it with a thin solid black outline.
        MyPEN.Width = WIDTH
        MyPEN.Color = Color.DimGray
        MyPEN.DashStyle = Drawing2D.DashStyle.Dash
        If ShowTransparentB Then
            MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
            MybrushWATER.Color = Color.FromArgb(TranLevel, MybrushWATER.Color.R, MybrushWATER.Color.G, MybrushWATER.Color.B)


        End If

        If MySP.IsActive(MyStage) Then
            MyPEN.DashStyle = Drawing2D.DashStyle.Solid
            MyPEN.Width = 1
            MyPEN.Color = Color.Black
            If ShowTransparentB Then
                MyPEN.Color = Color.FromArgb(TranLevel, MyPEN.Color.R, MyPEN.Color.G, MyPEN.Color.B)
            End If

            ' Default upper edges, one WIDTH above each end; the steep branch overwrites them.
            Y3 = Y0 - WIDTH
            Y4 = Y1 - WIDTH

            ' Angles from 60 to 120 degrees inclusive count as steep. Both ends are shifted by
            ' WIDTH·sin horizontally and WIDTH·cos vertically to either side, giving corners
            ' X0/Y0, X1/Y1, X4/Y4 and X3/Y3. At 90 degrees this is a vertical band 2·WIDTH pixels
            ' wide. From here on X0, Y0, X1 and Y1 hold one edge, not the centreline.
            If MySP.Angle >= 60 And MySP.Angle <= 120 Then
                X3 = CInt(X0 + WIDTH * Math.Sin(MyAngleRAD))
                X0 = CInt(X0 - WIDTH * Math.Sin(MyAngleRAD))
                X4 = X1 + WIDTH * Math.Sin(MyAngleRAD)
                X1 = CInt(X1 - WIDTH * Math.Sin(MyAngleRAD))

                Y3 = CInt(Y0 + WIDTH * Math.Cos(MyAngleRAD))
                Y0 = CInt(Y0 - WIDTH * Math.Cos(MyAngleRAD))
                Y4 = Y1 + WIDTH * Math.Cos(MyAngleRAD)
                Y1 = CInt(Y1 - WIDTH * Math.Cos(MyAngleRAD))

                GraphPath.AddLine(X0, Y0, X1, Y1)
                GraphPath.AddLine(X1, Y1, X4, Y4)
                GraphPath.AddLine(X4, Y4, X3, Y3)
                GraphPath.AddLine(X3, Y3, X0, Y0)


            Else
                ' Other angles get vertical end caps, with the band running WIDTH above and below
                ' the centreline at both ends. X0 to Y1 stay on the centreline, and IsHorizontal
                ' records this for the inner lines.
                GraphPath.AddLine(X0, Y3, X1, Y4)
                GraphPath.AddLine(X1, Y1 - WIDTH, X1, Y1 + WIDTH)
                GraphPath.AddLine(X1, Y1 + WIDTH, X0, Y0 + WIDTH)
                GraphPath.AddLine(X0, Y0 + WIDTH, X0, Y0 - WIDTH)
                X4 = X1
                IsHorizontal = True
            End If

            ' With stress checking on, the fill takes its colour from SupportStressColor instead
            ' of light grey; the same brush is used later for the prestress text.
            If ShowStressCheckB Then
                MybrushWATER.Color = SupportStressColor(MySP, MyStage, 1, ResultOptionB)
            End If
            g.FillPath(MybrushWATER, GraphPath)
            g.DrawPath(MyPEN, GraphPath)

        End If
        ' Inner lines marking flange or wall thickness are added only for an active band whose
        ' half-width exceeds 5 pixels.
        If WIDTH > 5 And MySP.IsActive(MyStage) Then
            Select Case MyST.BM.Type
                Case 0, 2
                    Dim H As Integer
                    ' For types 0 and 2 the tP-based H is always replaced. Flat sections get a
                    ' dashed line at half of bf minus tw inside each edge; other sections get a
                    ' solid line at the flange thickness tf.
                    H = CInt(Math.Max(1, MyST.BM.tP * SCLX * MyI.ConvDX))
                    If MyST.BM.IsFlat Then
                        MyPEN.DashStyle = Drawing2D.DashStyle.Dash
                        H = CInt(Math.Max(1, 1 / 2 * (MyST.BM.bf - MyST.BM.tw) * SCLX * MyI.ConvDX))

                    Else
                        H = CInt(Math.Max(1, MyST.BM.tf * SCLX * MyI.ConvDX))
                    End If
                    Dim Xa1, Ya1, Xa2, Ya2, Xb1, Yb1, Xb2, Yb2 As Integer
                    ' In the horizontal case the lines sit H inside the lower and upper edges,
                    ' placed WIDTH - H from the centreline. In the steep case they are offset H
                    ' inward from the two edge lines along the same sin/cos direction.
                    If IsHorizontal Then
                        Xa1 = X0
                        Ya1 = Y0 + WIDTH - H
                        Xa2 = X1
                        Ya2 = Y1 + WIDTH - H

                        Xb1 = X0
                        Yb1 = Y0 - WIDTH + H
                        Xb2 = X1
                        Yb2 = Y1 - WIDTH + H
                    Else
                        Xa1 = CInt(X0 + H * Math.Sin(MyAngleRAD))
                        Ya1 = CInt(Y0 + H * Math.Cos(MyAngleRAD))
                        Xa2 = CInt(X1 + H * Math.Sin(MyAngleRAD))
                        Ya2 = CInt(Y1 + H * Math.Cos(MyAngleRAD))
                        Xb1 = CInt(X3 - H * Math.Sin(MyAngleRAD))
                        Yb1 = CInt(Y3 - H * Math.Cos(MyAngleRAD))
                        Xb2 = CInt(X4 - H * Math.Sin(MyAngleRAD))
                        Yb2 = CInt(Y4 - H * Math.Cos(MyAngleRAD))
                    End If

                    g.DrawLine(MyPEN, Xa1, Ya1, Xa2, Ya2)
                    g.DrawLine(MyPEN, Xb1, Yb1, Xb2, Yb2)

                ' Type 1 always draws dashed inner lines at thickness tP inside each edge.
                Case 1
                    Dim H As Integer
                    MyPEN.DashStyle = Drawing2D.DashStyle.Dash
                    H = CInt(Math.Max(1, MyST.BM.tP * SCLX * MyI.ConvDX))

                    Dim Xa1, Ya1, Xa2, Ya2, Xb1, Yb1, Xb2, Yb2 As Integer
                    If IsHorizontal Then
                        Xa1 = X0
                        Ya1 = Y0 + WIDTH - H
                        Xa2 = X1
                        Ya2 = Y1 + WIDTH - H

                        Xb1 = X0
                        Yb1 = Y0 - WIDTH + H
                        Xb2 = X1
                        Yb2 = Y1 - WIDTH + H
                    Else
                        Xa1 = CInt(X0 + H * Math.Sin(MyAngleRAD))
                        Ya1 = CInt(Y0 + H * Math.Cos(MyAngleRAD))
                        Xa2 = CInt(X1 + H * Math.Sin(MyAngleRAD))
                        Ya2 = CInt(Y1 + H * Math.Cos(MyAngleRAD))
                        Xb1 = CInt(X3 - H * Math.Sin(MyAngleRAD))
                        Yb1 = CInt(Y3 - H * Math.Cos(MyAngleRAD))
                        Xb2 = CInt(X4 - H * Math.Sin(MyAngleRAD))
                        Yb2 = CInt(Y4 - H * Math.Cos(MyAngleRAD))
                    End If

                    g.DrawLine(MyPEN, Xa1, Ya1, Xa2, Ya2)
                    g.DrawLine(MyPEN, Xb1, Yb1, Xb2, Yb2)
            End Select


        End If
        ' An inactive support gets only the thick dashed centreline prepared before the active
        ' branch.
        If Not MySP.IsActive(MyStage) Then
            g.DrawLine(MyPEN, X0, Y0, X1, Y1)

        End If

        ' For ShapeType 3 the prestress is multiplied by the cosine of AnglePlane before dividing
        ' by S; 100 at AnglePlane 60 with S 1 shows p 50. The label is centred roughly by assuming
        ' 5 pixels per character.
        If MySP.IsPrestressed(MyStage) Then
            If DS.ShapeType <> 3 Then
                MyString = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL
            Else
                MyString = "p " & Math.Round((Math.Cos(MySP.AnglePlane * Math.PI / 180) * MySP.Prestress(MyStage) / MySP.S), 2) & MyI.UnitF & "/" & MyI.UnitL
            End If

            X4 = (X0 + X1) / 2 - MyString.Length * 5
            Y4 = (Y3 + Y1) / 2 - 6
            g.DrawString(MyString, MyFont, MybrushWATER, X4, Y4)
        End If
        Try
            ' The stage utilisation is shown by default. It is replaced by the envelope maximum
            ' when Show_Envelopes is set and by the global envelope maximum when
            ' Show_GlobalEnvelopes is set, and the later check wins when both are on. Values are
            ' rounded to 3 decimals.
            If MySP.IsActive(MyStage) And ShowStressCheckB Then

                MyString = Math.Round(MySP.StressCheckSTR(MyStage), 3)
                If Show_Envelopes Then
                    MyString = Math.Round(MySP.StressCheckMaxSTR, 3)
                End If
                If Show_GlobalEnvelopes Then
                    MyString = Math.Round(MySP.StressCheckMaxSTRGlobal, 3)
                End If
                MyString = "STR= " & MyString

                ' Supports connected to a heel block also show a GEO utilisation, picked by the
                ' same flags.
                If MySP.IsConnectedToHeelBlock Then
                    Dim STRGEO As String = Math.Round(MySP.StressCheckGEO(MyStage), 3)
                    If Show_Envelopes Then
                        STRGEO = Math.Round(MySP.StressCheckMaxGEO, 3)
                    End If
                    If Show_GlobalEnvelopes Then
                        STRGEO = Math.Round(MySP.StressCheckMaxGEO,
                                                             3)
                    End If
                    MyString = MyString & " GEO=" & STRGEO

                End If

                Dim ANGRAD As Double = MySP.Angle * Math.PI / 180
                ' Converts the model angle to the on-screen angle when the axis scales differ:
                ' with ScaleY twice ScaleX, 45 degrees appears as atan(2), about 63.4 degrees.
                ' Atan returns values between -90 and 90, so 135 degrees with equal scales gives
                ' -45.
                Dim ANGOUT As Double = Math.Atan(Math.Sin(ANGRAD) * MyG.ScaleY / (Math.Cos(ANGRAD) * MyG.ScaleX)) * 180 / Math.PI

                ' The text is anchored at the midpoint of X0/X1 and of Y3/Y1, lifted by WIDTH/2
                ' pixels.
                X4 = (X0 + X1) / 2
                Y4 = (Y3 + Y1) / 2 - WIDTH / 2

                DrawRotatedText(g, MyString, -ANGOUT, X4, Y4, MyFont, Brushes.Black)

            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
End Module
