' Computes the section properties of the weld group that joins a strut to a plate, then uses them
' in an ASD connection check. DetermineWeldProperties handles three strut shapes. W and
' rectangular HSS struts are modelled as up to twelve weighted straight weld lines, and round
' struts as a full circle or two arcs. The resulting length, Ix, Iy, Sx and Sy go into the shared
' SteelConnectionResults. StressInWelds reads those same RES fields, so DetermineWeldProperties
' must already have filled them for the connection being checked. DesignASD clears the result
' tables and runs end-plate design, then weld or double-web-angle design. It then collects every
' Table K1 stiffener check into RES.STIFFEQ and ends with stiffener design.
Imports System.Math

Partial Module MOD_SteelConnectionCalculator
    Partial Public Class SteelConnectionCalculator

        ''' <summary>
        ''' Fills RES.WeldsLength, Ixwelds, Iywelds, Sxwelds and Sywelds. Line-based shapes get line
        ''' lengths and centre coordinates first, then a length-weighted centroid, then
        ''' parallel-axis sums and extreme fibre distances. The round case computes its values
        ''' directly and leaves early.
        ''' </summary>
        Public Sub DetermineWeldProperties(ByRef C As SteelConnection,
                                           tweld1 As Double,
                                           ByRef RES As SteelConnectionResults)

            ' Working throat thickness; it is recomputed per weld line from tweld1 and that line's
            ' angle factor.
            Dim tWD As Double
            tWD = tweld1

            ' nL is a Double used as an array bound, so each array runs 0 to 12 and index 0 is
            ' never read.
            Dim nL As Double = 12.0  'number of weld lines 
            Dim MyL(nL) As Double    'length of weld lines 
            Dim MyY(nL) As Double    'local eccentricity relative to base plate
            Dim MyX(nL) As Double    'local eccentricity
            Dim MyT(nL) As Double    'inclination angle

            Dim MyYBAR As Double     'eccentricity of centroid of weld group from base plate
            Dim MyXBAR As Double     'eccentricity of centroid of weld group
            Dim Tangle As Double
            Dim i As Integer
            Dim SUML As Double = 0

            ' Type 0 is a W section, 2 a rectangular HSS and 1 a round strut. Any other value
            ' skips every case and reaches the common section with all lengths at zero. SUML is
            ' then 0 and the Double divisions give NaN or infinity rather than an error.
            Select Case C.Strut.Type

                Case 0
                    'WSection (W...)

                    'DO WELD GEOMETRY

                    For i = 1 To 12
                        MyT(i) = PI / 2
                    Next
                    MyT(2) = 0.0R
                    MyT(4) = 0.0R
                    MyT(6) = 0.0R
                    MyT(8) = 0.0R
                    MyT(10) = 0.0R
                    MyT(12) = 0.0R

                    'determine sizes of welds for strut
                    DetermineStrutWeldSizes(C, RES)

                    'Store Weld Lengths
                    MyL(1) = RES.LweldFlange
                    ' Each angle is multiplied by its Use flag, so a disabled angle gives Cos(0) =
                    ' 1 and the length stays tf. Cosine is even, so the sign of the product has no
                    ' effect.
                    MyL(2) = C.Strut.tf / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    ' Flange-tip return on each side of the web, e.g. LweldFlange 8 and tw 0.5
                    ' with no angle give (8 − 0.5) / 2 = 3.75.
                    MyL(3) = (RES.LweldFlange - C.Strut.tw) / 2 / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    ' A flange weld shorter than the web thickness would give a negative length;
                    ' it is clamped to zero so it adds nothing to any sum.
                    If MyL(3) < 0 Then
                        MyL(3) = 0.0R
                    End If
                    MyL(4) = RES.LweldWeb
                    MyL(5) = MyL(3)
                    MyL(6) = C.Strut.tf / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyL(7) = MyL(1)
                    MyL(8) = C.Strut.tf / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyL(9) = MyL(3)
                    MyL(10) = RES.LweldWeb
                    MyL(11) = MyL(3)
                    MyL(12) = C.Strut.tf / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)

                    'Y-coord 
                    MyY(1) = (C.Strut.D / 2) / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(2) = (C.Strut.D - C.Strut.tf) / 2 / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(3) = ((C.Strut.D / 2) - C.Strut.tf) / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(4) = 0.0R
                    ' Lines on the far side of the section take the negated y-values of their
                    ' mirror lines.
                    MyY(5) = -MyY(3)
                    MyY(6) = -MyY(2)
                    MyY(7) = -MyY(1)
                    MyY(8) = MyY(6)
                    MyY(9) = -MyY(3)
                    MyY(10) = 0.0R
                    MyY(11) = MyY(3)
                    MyY(12) = MyY(2)

                    'X-coord
                    MyX(1) = 0
                    MyX(2) = -(C.Strut.bf / 2) / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    MyX(3) = -(MyL(3) / 2) - C.Strut.tw / 2 / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    MyX(4) = -C.Strut.tw / 2 / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    MyX(5) = MyX(3)
                    MyX(6) = MyX(2)
                    MyX(7) = 0
                    MyX(8) = -MyX(2)
                    MyX(9) = -MyX(3)
                    MyX(10) = -MyX(4)
                    MyX(11) = -MyX(3)
                    MyX(12) = -MyX(2)

                    Dim ii As Integer
                    Dim Weld1mult As Double = 1.0

                    'SUM lengths of welds to get total length of welds
                    For ii = 1 To 12
                        ' UseWeldsInteger both switches a line off (0) and weights it, so a value
                        ' of 2 counts that line twice in every sum.
                        Weld1mult = C.UseWeldsInteger(ii)
                        Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 2 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 3 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 4 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 5 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 6 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                        If ii = 7 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 8 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 9 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 10 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 11 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 12 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                        ' The total length uses the absolute factor, but the first moments keep
                        ' the signed factor. The centroid sums therefore hold L·Y and L·X weighted
                        ' by the same per-line factor.
                        SUML += Weld1mult * MyL(ii) * Abs(Tangle)
                        MyXBAR += Weld1mult * MyL(ii) * MyY(ii) * Tangle
                        MyYBAR += Weld1mult * MyL(ii) * MyX(ii) * Tangle

                    Next

                Case 2
                    'HSS rectangular section

                    'DO WELD GEOMETRY

                    For i = 1 To 12
                        MyT(i) = PI / 2
                    Next
                    MyT(2) = 0.0R
                    MyT(4) = 0.0R
                    MyT(6) = 0.0R
                    MyT(8) = 0.0R
                    MyT(10) = 0.0R
                    MyT(12) = 0.0R

                    'determine sizes of welds for strut
                    DetermineStrutWeldSizesHSS(C, RES)

                    'Store Weld Lengths
                    MyL(1) = RES.LweldFlange
                    MyL(2) = 0
                    MyL(3) = 0
                    MyL(4) = RES.LweldWeb
                    MyL(5) = 0
                    MyL(6) = 0
                    MyL(7) = MyL(1)
                    MyL(8) = 0
                    MyL(9) = 0
                    MyL(10) = RES.LweldWeb
                    MyL(11) = 0
                    MyL(12) = 0

                    'Y-coord 
                    MyY(1) = (C.Strut.D / 2) / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(2) = (C.Strut.D - C.Strut.tf) / 2 / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(3) = ((C.Strut.D / 2) - C.Strut.tf) / Cos(C.StrutAngleAA * pi / 180 * C.UseStrutAngleAA)
                    MyY(4) = 0.0R
                    MyY(5) = -MyY(3)
                    MyY(6) = -MyY(2)
                    MyY(7) = -MyY(1)
                    MyY(8) = MyY(6)
                    MyY(9) = -MyY(3)
                    MyY(10) = 0.0R
                    MyY(11) = MyY(3)
                    MyY(12) = MyY(2)

                    'X-coord
                    MyX(1) = 0
                    MyX(2) = -(C.Strut.bf / 2) / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    MyX(3) = -(MyL(3) / 2) + C.Strut.tw / 2 / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    ' Here the web lines sit at x = ±D/2 rather than at half the web thickness.
                    MyX(4) = -(C.Strut.D / 2) / Cos(C.StrutAngleBB * pi / 180 * C.UseStrutAngleBB)
                    MyX(5) = MyX(3)
                    MyX(6) = MyX(2)
                    MyX(7) = 0
                    MyX(8) = -MyX(2)
                    MyX(9) = -MyX(3)
                    MyX(10) = -MyX(4)
                    MyX(11) = -MyX(3)
                    MyX(12) = -MyX(2)

                    Dim ii As Integer
                    Dim Weld1mult As Double = 1.0

                    'SUM lengths of welds to get total length of welds
                    For ii = 1 To 12
                        Weld1mult = C.UseWeldsInteger(ii)
                        Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 2 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 3 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 4 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 5 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 6 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                        If ii = 7 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 8 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 9 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 10 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                        If ii = 11 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                        If ii = 12 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                        SUML += Weld1mult * MyL(ii) * Abs(Tangle)
                        MyXBAR += Weld1mult * MyL(ii) * MyY(ii) * Tangle
                        MyYBAR += Weld1mult * MyL(ii) * MyX(ii) * Tangle

                    Next

                ' Round strut: the common section below is bypassed by Exit Sub.
                Case 1
                    'Fillet strut

                    Dim bf As Double = C.Beam.bf
                    Dim closeenough As Boolean = True
                    If C.UseMultipleBeams = True Then
                        ' Several beams side by side act as one wider flange, e.g. bf 6, two beams
                        ' and 1 clear gives 6·2 + 1 = 13.
                        bf = bf * C.nBeams + (C.nBeams - 1) * C.ClearBetweenBeams
                    End If

                    ' The projected diameter is only checked against the flange width when there
                    ' is no base plate. With a base plate the full circle is always used.
                    If Not C.BasePlateExists Then
                        Dim sz = C.Strut.D
                        If C.UseStrutAngleBB = True Then
                            ' The strut cut at angle BB is elongated by 1 / |cos BB|, e.g. D 10 at
                            ' 60° projects to 20.
                            sz = sz * (1 / Abs(Cos(RAD(C.StrutAngleBB))))
                        End If
                        If sz > bf Then
                            closeenough = False
                        End If
                    End If

                    If closeenough = True Then

                        'The choice was close enough so put full pipe stem in calculation

                        'Ixx BASIC
                        Dim Ixxbasicpipetubing As Double
                        Ixxbasicpipetubing = MOD_Struts.PipeI(C.Strut.D, C.tWelds, 12)
                        Dim Iyybasicpipetubing As Double
                        Iyybasicpipetubing = Ixxbasicpipetubing 'always the same since WT welding to a round plate in this connection type
                        'modify Ixx and Iyy because of angle

                        RES.Ixwelds = Ixxbasicpipetubing
                        RES.Iywelds = Iyybasicpipetubing 'since pipe circular is always symmetrical

                        'Rest is just estimates since weld is not 90 degrees to pipe in the symmetric direction
                        RES.Sxwelds = MOD_Struts.PipeSxx(C.Strut.D, C.tWelds, 12)
                        RES.Sywelds = RES.Sxwelds 'since pipe circular is always symmetrical

                        RES.WeldsLength = PI * C.Strut.D
                        ' The BB stretch scales Sx, Ix and the length but leaves Iy and Sy at the
                        ' straight-pipe values.
                        If C.UseStrutAngleBB = True Then
                            Dim f34 As Double
                            f34 = 1 / Abs(Cos(RAD(C.StrutAngleBB)))
                            RES.Sxwelds = RES.Sxwelds * f34

                            RES.Ixwelds = RES.Ixwelds * f34


                            RES.WeldsLength = RES.WeldsLength * f34
                        End If
                    Else

                        'The choice was not close enough
                        'So use equivalent for the actual angle between the flanges
                        Dim MyAngle As Double = System.Math.Abs(Atan(bf / C.Strut.D))
                        ' The weld is two arcs, each spanning 2·MyAngle at radius D/2, so the
                        ' length is 2·MyAngle·D. With bf = D, MyAngle is π/4 and the length is
                        ' πD/2, half the circumference.
                        RES.WeldsLength = 4 * MyAngle * C.Strut.D / 2
                        ' The sector helpers take the full included angle of one arc, hence
                        ' MyAngle·2.
                        RES.Ixwelds = ThinPipeSymmetricalSectorIxx(MyAngle * 2, C.Strut.D / 2, C.tWelds)
                        RES.Iywelds = ThinPipeSymmetricalSectorIyy(MyAngle * 2, C.Strut.D / 2, C.tWelds)
                        RES.Sxwelds = RES.Ixwelds / (C.Strut.D / 2)
                        ' Sy measures to the edge of the flange width, while Sx measures to the
                        ' strut radius.
                        RES.Sywelds = RES.Iywelds / (bf / 2)



                    End If


                    ' The AA stretch is applied after the BB stretch, so with both angles active
                    ' the full-circle values grow by both factors. In the arc case the weld length
                    ' is not scaled by AA.
                    If closeenough = True Then
                        If C.UseStrutAngleAA = True Then
                            Dim f34 As Double
                            f34 = 1 / Abs(Cos(RAD(C.StrutAngleAA)))
                            RES.Sxwelds = RES.Sxwelds * f34
                            RES.Ixwelds = RES.Ixwelds * f34

                            RES.WeldsLength = RES.WeldsLength * f34

                        End If
                    Else
                        If C.UseStrutAngleAA = True Then
                            Dim f34 As Double
                            f34 = 1 / Abs(Cos(RAD(C.StrutAngleAA)))
                            RES.Sxwelds = RES.Sxwelds * f34
                            RES.Ixwelds = RES.Ixwelds * f34
                        End If
                    End If

                    ' Leaves so the line-based centroid and inertia code below does not overwrite
                    ' the round-strut results.
                    Exit Sub


            End Select

            ' SUML is built from absolute factors; Abs keeps the stored length non-negative.
            RES.WeldsLength = Abs(SUML)
            MyYBAR = MyYBAR / SUML 'x centroid of welds about centroidal y-axis
            MyXBAR = MyXBAR / SUML 'y centroid of welds about centroidal x-axis 

            ' Ix and Iy are rebuilt from zero because they are accumulated with += in the two
            ' loops below.
            RES.Ixwelds = 0
            RES.Iywelds = 0
            Dim FlangeCG As Double = 0
            Dim WebCG As Double = 0
            Dim FlangeYBARMAX As Double = 0
            Dim WebXBARMAX As Double = 0
            Dim sina As Double
            Dim cosa As Double
            Dim VariableA As Double
            Dim Mult As Double
            'Ixx and Sxx welds
            For i = 1 To 11 Step 2
                ' Odd lines lie along x, so their own term about the x-axis is L·t³/12 and about
                ' the y-axis t·L³/12. Both get parallel-axis terms to the group centroid.
                Mult = C.UseWeldsInteger(i)
                ' In this loop only the odd-numbered overrides can match; even lines get their
                ' factors in the second loop.
                Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 2 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 3 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 4 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 5 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 6 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                If i = 7 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 8 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 9 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 10 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 11 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 12 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))


                ' The throat is scaled by the same angle factor used for the centroid, and made
                ' positive so the cubic and area terms stay positive.
                tWD = tweld1 * Tangle
                tWD = System.Math.Abs(tWD)
                RES.Ixwelds += Mult * ((1 / 12) * (MyL(i) * tWD ^ 3) + ((MyY(i) - (MyXBAR)) ^ 2) * MyL(i) * tWD)

                RES.Iywelds += Mult * ((1 / 12) * (tWD * MyL(i) ^ 3) + ((MyX(i) - (MyYBAR)) ^ 2) * MyL(i) * tWD)

                'Checking all Weldlines for Sxx about CG of Weld Group
                If Mult > 0 Then
                    ' These are the x-distances of both line ends from the centroid, multiplied by
                    ' Mult. The largest becomes the extreme fibre for Sy.
                    FlangeCG = Mult * System.Math.Abs(MyX(i) - (MyL(i) / 2) * Sin(MyT(i)) - MyYBAR)
                    WebCG = Mult * System.Math.Abs(MyX(i) + (MyL(i) / 2) * Sin(MyT(i)) - MyYBAR)

                    FlangeYBARMAX = Max(FlangeYBARMAX, FlangeCG)
                    FlangeYBARMAX = Max(FlangeYBARMAX, WebCG)

                    ' The y-distance of the whole line from the centroid feeds the extreme fibre
                    ' for Sx.
                    sina = Mult * System.Math.Abs(MyY(i) - (MyXBAR))

                    WebXBARMAX = Max(WebXBARMAX, sina)
                End If
            Next

            'Ixx and Sxx welds
            For i = 2 To 12 Step 2
                ' Even lines lie along y, so the L³ term goes into Ix and the t³ term into Iy, the
                ' reverse of the odd loop.
                Mult = C.UseWeldsInteger(i)
                Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 2 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 3 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 4 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 5 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 6 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))

                If i = 7 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 8 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 9 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 10 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))
                If i = 11 Then Tangle = (System.Math.Cos(0.5 * (90 - C.UseStrutAngleAA * C.StrutAngleAA) * pi / 180) / Cos(PI / 4))
                If i = 12 Then Tangle = (System.Math.Cos(0.5 * (90 + C.UseStrutAngleBB * C.StrutAngleBB) * pi / 180) / Cos(PI / 4))


                ' The signed product is used here. Tangle stays positive while the enabled angle
                ' is between −90 and 90 degrees.
                tWD = tweld1 * Tangle
                RES.Ixwelds += Mult * ((1 / 12) * (tWD * MyL(i) ^ 3) + ((MyY(i) - (MyXBAR)) ^ 2) * MyL(i) * tWD)
                RES.Iywelds += Mult * ((1 / 12) * (MyL(i) * tWD ^ 3) + ((MyX(i) - (MyYBAR)) ^ 2) * MyL(i) * tWD)

                If Mult > 0 Then
                    ' Cos(0) = 1 puts the line ends at Y ± L/2; both ends are candidates for the
                    ' Sx extreme fibre.
                    cosa = System.Math.Abs(MyY(i) - (MyL(i) / 2) * Cos(MyT(i)) - MyXBAR)
                    sina = System.Math.Abs(MyY(i) + (MyL(i) / 2) * Cos(MyT(i)) - MyXBAR)

                    WebXBARMAX = Max(WebXBARMAX, cosa)
                    WebXBARMAX = Max(WebXBARMAX, sina)
                End If
                ' A disabled line gives 0 and cannot raise the running maximum, so no Mult > 0
                ' test is needed here.
                VariableA = Mult * System.Math.Abs(MyX(i) - (MyYBAR))

                FlangeYBARMAX = Max(FlangeYBARMAX, VariableA)
            Next


            ' For full-penetration welds the Sy fibre distance is replaced by the strut depth plus
            ' two flange thicknesses, projected by the AA angle.
            If C.WeldType = "FULL PEN" Then FlangeYBARMAX = (C.Strut.D + 2 * C.Strut.tf) * Cos(PI * C.StrutAngleAA / 180 * C.UseStrutAngleAA)
            ' Each modulus divides by the largest distance found; with no enabled line the maximum
            ' stays 0 and the result is infinite.
            RES.Sxwelds = RES.Ixwelds / WebXBARMAX
            RES.Sywelds = RES.Iywelds / FlangeYBARMAX

        End Sub

        ''' <summary>
        ''' Combines bending, axial and shear into one weld stress value, using the weld properties
        ''' already stored in RES.
        ''' </summary>
        Function StressInWelds(ttweld As Double, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad, ByRef C As SteelConnection)

            ' Alignment 1 pairs Mx with Sxwelds and Myy with Sywelds; alignment 2 swaps the
            ' pairing. Any other value leaves only the shear term added below.
            Select Case C.StrutAlignment

                Case 1
                    If MyL.P >= 0 Then
                        ' Non-negative P is subtracted from the bending stress. Negative P is
                        ' added by magnitude in the Else branch.
                        StressInWelds = Abs(MyL.Mx * 12) / RES.Sxwelds + Abs(MyL.Myy * 12) / RES.Sywelds - MyL.P / (RES.WeldsLength * ttweld)
                    Else
                        StressInWelds = Abs(MyL.Mx * 12) / RES.Sxwelds + Abs(MyL.Myy * 12) / RES.Sywelds + Abs(MyL.P / (RES.WeldsLength * ttweld))
                    End If
                    ' Taking the larger value keeps a non-negative P from reducing the stress
                    ' below bending alone. For example, bending 10 and P/(L·t) 3 give 7, which is
                    ' raised back to 10.
                    StressInWelds = Max(Abs(MyL.Mx * 12) / RES.Sxwelds + Abs(MyL.Myy * 12) / RES.Sywelds, StressInWelds)

                Case 2
                    If MyL.P >= 0 Then
                        ' Same logic as alignment 1 with the two moments swapped between the
                        ' section moduli.
                        StressInWelds = Abs(MyL.Myy * 12) / RES.Sxwelds + Abs(MyL.Mx * 12) / RES.Sywelds - MyL.P / (RES.WeldsLength * ttweld)
                    Else
                        StressInWelds = Abs(MyL.Myy * 12) / RES.Sxwelds + Abs(MyL.Mx * 12) / RES.Sywelds + Abs(MyL.P / (RES.WeldsLength * ttweld))
                    End If
                    StressInWelds = Max(Abs(MyL.Myy * 12) / RES.Sxwelds + Abs(MyL.Mx * 12) / RES.Sywelds, StressInWelds)
            End Select

            ' The shear resultant √(Vx² + Vy²) spread over the weld area is added directly to the
            ' normal stress, whatever the alignment.
            StressInWelds += ((MyL.Vx ^ 2 + MyL.Vy ^ 2) ^ 0.5) / (RES.WeldsLength * ttweld)

        End Function


        ''' <summary>
        ''' Runs the ASD design sequence. The K1 checks read RES.Pbf, RES.PbfTension and
        ''' RES.Pflange, so those must be set by the earlier calls in this method or by the caller.
        ''' </summary>
        Public Sub DesignASD(ByRef C As SteelConnection, ByRef RES As SteelConnectionResults, ByRef MyL As BeamLoad)

            'Hashtables for output
            RES.RES.Clear()

            'IMPORTANT FRONT PLATE SIZE DESIGN BASED ON SMALLEST PROJECTION
            ASDEndPlateDesign(C, RES, MyL)

            'COLUMN APPURTENANCE DESIGN
            If C.UseDoubleWebAngles = True Then
                ' Double web angles and the weld check are exclusive: exactly one of the two runs,
                ' depending on UseDoubleWebAngles.
                DesignDoubleWebAngles(C)
            End If

            'DESIGN WELDS USING CODE POSSIBLY TAILORED TO PROGRAM FORCES
            If C.UseDoubleWebAngles = False Then
                WeldCheck(C, RES, MyL)
            End If

            ' K1-1 yields one result and is added with Add. The K1-2/3, K1-4/5 and K1-6/7 helpers
            ' yield several and use AddRange. Flange forces 1+2 and 3+4 are passed as two separate
            ' totals.
            RES.STIFFEQ.Add(ASDEquationK1_1(RES.Pbf, RES.PbfTension, C, RES)) 'Pbf/(phi*Pn)+Mf/(phi*Mn) = 1.0
            'Column Web No stiffeners required
            RES.STIFFEQ.AddRange(ASDEquationK1_2_3(C, RES.Pflange(1) + RES.Pflange(2), RES.Pflange(3) + RES.Pflange(4), RES)) 'Pbf/(phi*Rn)=1.0
            'Strut Web No stiffeners required
            RES.STIFFEQ.AddRange(ASDEquationK1_4_5(C, RES.Pflange(1) + RES.Pflange(2), RES.Pflange(3) + RES.Pflange(4), RES)) 'Pbf/(phi*Rn)=1.0
            'END PLATE No stiffeners required
            RES.STIFFEQ.AddRange(ASDEquationK1_6_7(C, RES.Pflange(1) + RES.Pflange(2), RES.Pflange(3) + RES.Pflange(4), RES)) 'Pbf/(phi*Rn)=1.0
            'BASE PLATE No stiffeners required
            RES.STIFFEQ.Add(ASDEquationK1_8(C, C.ASDPbfMult * (RES.Pflange(1) + RES.Pflange(2)), C.ASDPbfMult * (RES.Pflange(3) + RES.Pflange(4)))) 'Pbf/(phi*Rn)=1.0
            'ANCHOR BOLT TENSION No stiffeners required
            RES.STIFFEQ.Add(ASDEquationK1_9(C, RES.Pflange(1) + RES.Pflange(2), RES.Pflange(3) + RES.Pflange(4), RES, MyL))

            ' Stiffener design runs last, after STIFFEQ holds every K1 result.
            ASDStiffenerDesign(C, RES.Pbf, RES.PbfTension, C.ASDPbfMult, RES)

        End Sub


        'GASD: Gives strut design load for one stiffener plate
        Function ASDEquationK1_1(MyPcomp As Double, MyPtension As Double, ByRef C As SteelConnection, ByRef RES As SteelConnectionResults) As StiffenerEquationResult
            'Table K1-1 Pbf/(phi*Pn)+Mf/(phi*Mn) = 1.0

            Dim Pn As Double

            ' Requirement and force fields are zeroed so the non-applicable path below leaves no
            ' stale values.
            ASDEquationK1_1 = New StiffenerEquationResult(1)

            'EVALUATE STIFFENER REQUIREMENTS
            ASDEquationK1_1.StiffenersRequired = 0
            ASDEquationK1_1.StiffenerForceReqT = 0
            ASDEquationK1_1.StiffenerForceReqC = 0
            ASDEquationK1_1.EquationName = "ASD Eq. K1-1"

            ' A non-negative tension value ends the check with StiffenersRequired −1, distinct
            ' from the 0 and 1 outcomes below.
            If MyPtension >= 0 Then
                ASDEquationK1_1.StiffenersRequired = -1
                Exit Function

            Else

                ' Despite its name, Pn here is the flange thickness the tension needs,
                ' 0.4·√(|PbfTension| / Fy). It is then compared with the actual flange thickness.
                Pn = 0.4 * (Abs(RES.PbfTension) / C.Beam.Fy) ^ 0.5

                ASDEquationK1_1.ResistanceProvided = Pn
                ' A stiffener is required only when the needed thickness exceeds tf. Otherwise
                ' StiffenersRequired stays 0.
                If Pn > C.Beam.tf Then
                    ASDEquationK1_1.StiffenersRequired = 1

                    ' Inverting the thickness formula gives the force the flange alone can carry.
                    ' For example, tf 0.5 and Fy 50 give (1.25)²·50 = 78.125.
                    Pn = ((C.Beam.tf / 0.4) ^ 2) * (C.Beam.Fy)
                    ' The stiffener takes the excess, e.g. a tension of −100 leaves 100 − 78.125 =
                    ' 21.875.
                    ASDEquationK1_1.StiffenerForceReqT = Abs(MyPtension) - Pn
                End If
            End If


        End Function


    End Class
End Module
