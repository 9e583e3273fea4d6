' Builds the stirrup outlines of a detailed concrete section and draws the section with
' System.Drawing. SetGeneralShearReinforcementWithUserRebars derives control points from the
' section Type and cover. The AddNew methods then append a new RebarShear to MyRV and fill the
' outline of that last item through SetShearReinforcementRect or SetShearReinforcementCircular.
' Where positioned bars exist in MyRB, the rectangle is snapped to the extreme bars, and the
' PositionInternal methods add an inner stirrup around interior bars. The scale functions write
' viewport bounds into MyG, and Draw and DrawPositionedRebar read MyG.Left and MyG.Top from there
' to map model coordinates to pixels.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text.Json.Serialization
Imports ClipperLib
Imports OpenTK.Graphics.ES11
Imports simplexEng
Imports SP_SECTION_HANDLER
Imports Newtonsoft.Json
Imports netDxf


Partial Module MOD_ConcreteDetailSection
    ''' <summary>
    ''' this is the instance for a detailed concrete section, defined by: 
    ''' define all reinforcements on top and bottom for tensile forces associated with top and bottom rebars
    ''' left and right shear reinforcement for longitudinal and transversal verifications
    ''' The Geometry of the main polygon
    ''' </summary>
    Partial Class ConcreteDetailedSection

        ''' <summary>
        ''' this sub sets the control points for reinforcement
        ''' it applies the rules of internal defined rebars
        ''' </summary>
        ''' <param name="S"></param>
        ''' <param name="ang"></param>
        ''' <param name="OptSetReinforcement1"></param>
        ''' <param name="OptConsiderSectionPlacements"></param>
        ''' <param name="SEC_POS"></param>

        Sub SetGeneralShearReinforcementWithUserRebars(ByRef S As ConcreteSection, _
             ByRef ang As Double, _
            ByRef OptSetReinforcement1 As Boolean, _
            ByRef OptConsiderSectionPlacements As Boolean, _
            ByRef SEC_POS As Integer, ByRef IsBeamProb As Boolean)
            Dim i As Integer
            Dim a1 As Integer
            Dim c As Double
            Dim a As Double
            Dim c1 As Double
            Dim b1 As Double
            Dim DYtop As Double
            Dim DYbot As Double
            Dim MyD As Double
            Dim OPT As Integer
            Dim TOT As Integer
            Dim A2 As Double
            ' a1 multiplies every dimension below; with a1 = 1 the section's own units are used
            ' unchanged.
            a1 = 1
            OPT = 0
            With S
                ' c is half the web width less the cover of the first bottom layer, and a is half
                ' the height less that same cover. For a rectangle with Tw = 300, H = 500 and
                ' cover 40, c = 110 and a = 210, so the outer stirrup is proposed from x = -110 to
                ' 110 and y = -210 to 210. AddNewShearReinforcementRectVertical then replaces y
                ' with the placed bar rows when bars exist.
                Select Case .Type
                    Case 0 'rectangular
                        'define control points
                        c = (.Tw * a1) / 2 - .RSbot(0).C * a1
                        a = .H * a1 / 2 - .RSbot(0).C * a1
                        AddNewShearReinforcementRectVertical(-c, c, a, -a, .Rv, 0)
                        ' An inner stirrup is added only when IsBeam is set and the section has
                        ' four stirrup legs. Its proposed legs sit at ±c/2, and
                        ' PositionInternalShearReinforcementLegs replaces them with positions
                        ' taken from interior bars when bars exist.
                        If IsBeam And .N_stirrup_legs = 4 Then
                            PositionInternalShearReinforcementLegs(S, .RSbot(0).C * a1, -c * 0.5, c * 0.5, a, -a)
                        End If
                        Return
                    Case 1 'T
                        'define control points
                        c = (.Tw * (a1)) / 2 - .RSbot(0).C * a1
                        a = .H * (a1) / 2 - .RSbot(0).C * (a1)
                        ' T sections pass 0 as the lower bound instead of -a, so without placed
                        ' bars the stirrup runs from y = a down to y = 0. With bars, the callee
                        ' takes both y values from the top and bottom bar rows.
                        AddNewShearReinforcementRectVertical(-c, c, a, 0, .Rv, 0)
                        If IsBeam And .N_stirrup_legs = 4 Then
                            PositionInternalShearReinforcementLegs(S, .RSbot(0).C * a1, -c * 0.5, c * 0.5, a, 0)
                        End If
                    Case 2 ' double T
                        'define control points
                        c = (.Tw * (a1)) / 2 - .RSbot(0).C * a1
                        a = .H * (a1) / 2 - .RSbot(0).C * (a1)
                        AddNewShearReinforcementRectVertical(-c, c, a, 0, .Rv, 0)
                        If IsBeam And .N_stirrup_legs = 4 Then
                            PositionInternalShearReinforcementLegs(S, .RSbot(0).C * a1, -c * 0.5, c * 0.5, a, 0)
                        End If

                    ' Generic shapes get no automatic stirrup.
                    Case 5 'generic shape
                    Case 4 'circular
                        ' The hoop diameter is the height less twice the cover, plus one top bar
                        ' diameter and one stirrup diameter. For H = 600, cover 50, bar 20 and
                        ' stirrup 10: 600 - 100 + 20 + 10 = 530, centred at the origin.
                        A2 = .H * a1 - .RSbot(0).C * 2 * a1 + .RStop(0).R.D * a1 + .Rv.D * a1
                        AddNewShearReinforcementCircular(A2, 0, 0, .Rv)
                    Case 3 'O section

                        c = (.Tw * (a1)) / 2 - .RSbot(0).C * a1
                        a = .H * (a1) / 2 - .RSbot(0).C * (a1)
                        AddNewShearReinforcementRectVertical(-c, c, a, 0, .Rv, 0)
                        If IsBeam And .N_stirrup_legs = 4 Then
                            PositionInternalShearReinforcementLegs(S, .RSbot(0).C * a1, -c * 0.5, c * 0.5, a, 0)
                        End If

                End Select

            End With
        End Sub
        ''' <summary>
        ''' Appends an empty RebarShear named by its 1-based position, so the third becomes "Shear
        ''' rebars 3". Callers then fill the last item of MyRV, so this must run before each Set
        ''' call.
        ''' </summary>
        Sub AddShearReinfocement()
            Dim N1 As Integer
            Dim RV As RebarShear
            N1 = MyRV.Count
            RV = New RebarShear
            RV.GROUP = "Shear rebars " & N1 + 1
            MyRV.Add(RV)
        End Sub


        ''' <summary>
        ''' Adds a rectangular stirrup with vertical legs at DXL and DXR. With placed bars, the top
        ''' and bottom y come from the highest and lowest bar rather than the arguments, and cbase
        ''' only moves x inward. Without bars, all four sides move inward by cbase.
        ''' </summary>
        Sub AddNewShearReinforcementRectVertical(ByVal DXL As Double, ByVal DXR As Double, ByVal DYtop As Double, ByVal DYbot As Double, ByRef R As Rebar, ByRef cbase As Double)
            AddShearReinfocement()
            Dim rb As RebarPositioned
            Dim RBB As RebarPositioned
            If Not MyRB Is Nothing Then
                rb = MyRB(0)
                RBB = MyRB(0)
                DYtop = rb.Y
                DYbot = RBB.Y
                Dim i As Integer
                ' A single pass keeps both the highest bar (rb) and the lowest bar (RBB), whose
                ' diameters size the offsets below.
                For i = 0 To MyRB.GetUpperBound(0)
                    If MyRB(i).Y > DYtop Then
                        rb = MyRB(i)
                        DYtop = MyRB(i).Y
                    End If
                    If MyRB(i).Y < DYbot Then
                        RBB = MyRB(i)
                        DYbot = MyRB(i).Y
                    End If
                Next
                DXR -= (cbase)
                DXL += (cbase)

            Else
                DXR -= (cbase)
                DXL += (cbase)
                DYbot += (cbase)
                DYtop -= (cbase)
            End If
            'do not starts from the default position, but from the position of the rebars 
            Dim S1 As New sNodeCl
            Dim S2 As New sNodeCl
            Dim offtop As Double
            Dim offbot As Double
            ' S1 is the top-right corner and S2 the bottom-left corner, as
            ' SetShearReinforcementRect expects.
            S1.x = DXR
            S1.y = DYtop
            S2.x = DXL
            S2.y = DYbot
            ' Each offset is the full stirrup diameter plus half the extreme bar's diameter. With
            ' a 10 stirrup and a 20 top bar, offtop = 10 + 10 = 20.
            offtop = R.D + rb.d / 2.0
            offbot = R.D + RBB.d / 2.0
            ' Fills the RebarShear just appended by AddShearReinfocement, which is the last item
            ' of MyRV.
            SetShearReinforcementRect(MyRV.Item(MyRV.Count - 1), S1, S2, R, offtop, offbot)
        End Sub
        ''' <summary>
        ''' Adds a circular hoop of 36 points around (Xc, Yc); MyD is a diameter, not a radius.
        ''' </summary>
        Sub AddNewShearReinforcementCircular(ByRef MyD As Double, ByRef Xc As Double, ByRef Yc As Double, ByRef R As Rebar)
            AddShearReinfocement()
            Dim RP As RebarPositioned
            If Not MyRB Is Nothing Then
                RP = MyRB(0)
            End If
            SetShearReinforcementCircular(MyRV.Item(MyRV.Count - 1), R, MyD, 36, Xc, Yc)
        End Sub
        ''' <summary>
        ''' Horizontal counterpart of the vertical routine. With placed bars, the left and right x
        ''' come from the leftmost and rightmost bars, the passed y bounds stay as given and cbase
        ''' is not applied. Without bars, only the y bounds shrink by cbase.
        ''' </summary>
        Sub AddNewShearReinforcementRectHorizontal(ByVal DXL As Double, ByVal DXR As Double, ByVal DYtop As Double, ByVal DYbot As Double, ByRef R As Rebar, ByRef cbase As Double)
            AddShearReinfocement()
            Dim rb As RebarPositioned
            Dim RBB As RebarPositioned
            ' After the loop, rb is the rightmost bar and RBB the leftmost.
            If Not MyRB Is Nothing Then
                rb = MyRB(0)
                RBB = MyRB(0)
                DXR = rb.X
                DXL = RBB.X
                Dim i As Integer
                For i = 0 To MyRB.GetUpperBound(0)
                    If MyRB(i).X > DXR Then
                        rb = MyRB(i)
                        DXR = MyRB(i).X
                    End If
                    If MyRB(i).X < DXL Then
                        RBB = MyRB(i)
                        DXL = MyRB(i).X
                    End If
                Next
            Else
                DYbot += (cbase)
                DYtop -= (cbase)
            End If

            Dim S1 As New sNodeCl
            Dim S2 As New sNodeCl
            Dim offtop As Double
            Dim offbot As Double
            S1.x = DXR
            S1.y = DYtop
            S2.x = DXL
            S2.y = DYbot
            ' The top offset uses the leftmost bar and the bottom offset the rightmost.
            ' SetShearReinforcementRect applies them vertically and uses the larger of the two
            ' sideways.
            offtop = R.D + RBB.d / 2.0
            offbot = R.D + rb.d / 2.0
            SetShearReinforcementRect(MyRV.Item(MyRV.Count - 1), S1, S2, R, offtop, offbot)
        End Sub
        ''' <summary>
        ''' Builds a rectangle symmetric about the origin from one corner (DX1, DY1) and its mirror
        ''' (-DX1, -DY1). The offsets come from the diameters of the given top and bottom bars.
        ''' </summary>
        Sub SetShearReinforcementRect(ByRef RV As RebarShear, ByRef DX1 As Double, ByRef DY1 As Double, ByRef R As Rebar, ByRef Rtop As Rebar, ByRef Rbot As Rebar)
            Dim S1 As New sNodeCl
            Dim S2 As New sNodeCl
            S1.x = DX1
            S1.y = DY1
            S2.x = -DX1
            S2.y = -DY1
            Dim offtop As Double
            Dim offbot As Double
            offtop = R.D + Rtop.D / 2.0
            offbot = R.D + Rbot.D / 2.0
            SetShearReinforcementRect(RV, S1, S2, R, offtop, offbot)
        End Sub
        ''' <summary>
        ''' Turns two opposite corners into a four-point outline: POS(0) top-right, POS(1)
        ''' bottom-right, POS(2) bottom-left and POS(3) top-left. S1 must be the top-right corner
        ''' and S2 the bottom-left.
        ''' </summary>
        Sub SetShearReinforcementRect(ByRef RV As RebarShear, ByRef S1 As sNodeCl, ByRef S2 As sNodeCl, ByRef R As Rebar, ByRef OffsetTop As Double, ByRef OffsetBot As Double)
            Dim d1 As Double
            RV.IsCircular = False
            ReDim RV.POS(3)
            For i As Integer = 0 To RV.POS.GetUpperBound(0)
                RV.POS(i) = New sNodeCl
            Next
            ' Both sides move outward by the larger offset, so the vertical legs clear the thicker
            ' extreme bar.
            d1 = Math.Max(OffsetBot, OffsetTop)
            RV.POS(0) = S1.clone()
            RV.POS(1) = RV.POS(0).clone()
            RV.POS(1).y = S2.y
            RV.POS(2) = S2.clone()
            RV.POS(3) = S2.clone
            RV.POS(3).y = S1.y
            ' Corners move outward from the bar centres: right corners +x, left corners -x, top
            ' corners +y and bottom corners -y. Example: S1 = (110, 210), S2 = (-110, -210),
            ' OffsetTop 20 and OffsetBot 18 give (130, 230), (130, -228), (-130, -228) and (-130,
            ' 230).
            RV.POS(0).x += d1
            RV.POS(1).x += d1
            RV.POS(2).x -= d1
            RV.POS(3).x -= d1
            RV.POS(0).y += OffsetTop
            RV.POS(1).y -= OffsetBot
            RV.POS(2).y -= OffsetBot
            RV.POS(3).y += OffsetTop
            RV.RB = R

        End Sub
        ''' <summary>
        ''' Approximates a hoop by nDIV points on a circle of radius DIAM/2 centred at (Xo, Yo).
        ''' With nDIV = 36 the points are 10 degrees apart, starting at angle 0, which is (Xo +
        ''' DIAM/2, Yo).
        ''' </summary>
        Sub SetShearReinforcementCircular(ByRef RV As RebarShear, ByRef R As Rebar, ByRef DIAM As Double, ByRef nDIV As Integer, ByRef Xo As Double, ByRef Yo As Double)
            'currently i suppose to work a inscribed regular polygon around the circle
            Dim tmax As Double
            Dim t As Double
            Dim i As Integer
            Dim R1 = DIAM / 2
            Dim ang As Double
            ReDim RV.POS(nDIV - 1)
            For i = 0 To nDIV - 1
                RV.POS(i) = New sNodeCl
            Next
            tmax = 2 * Math.PI
            For i = 0 To nDIV - 1
                ' For nDIV = 36, i = 9 gives 90 degrees, which places POS(9) at (Xo, Yo + DIAM/2).
                ang = (i * 2) * Math.PI / nDIV
                RV.POS(i).x = (Xo + R1 * Math.Cos(ang))
                RV.POS(i).y = (Yo + R1 * Math.Sin(ang))
            Next
            RV.RB = R

            ' do not repeat last point equal to the first
        End Sub
        ''' <summary>
        ''' this group apply with various rules the position of intermediate stirrup legs between two 
        ''' main external stirrup legs. It applies to T,I,H and rectangular sections. It does not apply for Circular sections 
        ''' or generic section
        ''' </summary>
        ''' <param name="S"></param>
        ''' <param name="cbase"></param>
        ''' <param name="XwebL"></param>
        ''' <param name="XwebR"></param>
        ''' <param name="YwebTop"></param>
        ''' <param name="YwebBot"></param>
        Public Sub PositionInternalShearReinforcementLegs(ByRef S As ConcreteSection, ByVal cbase As Double, ByRef XwebL As Double, ByRef XwebR As Double, ByRef YwebTop As Double, ByRef YwebBot As Double)
            Dim xmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim ymin As Double
            Dim i As Integer
            Dim TOL As Double
            Dim XTOPL As Double
            Dim XTOPR As Double
            Dim XBOTL As Double
            Dim XBOTR As Double
            Dim OptCountBotRebars As Boolean
            Dim NBotRebars As Integer
            Dim NTopRebars As Integer
            Dim dtop As Double
            Dim dbot As Double
            Dim Xtloc As Double
            Dim Xbloc As Double
            ' With placed bars, the inner stirrup is derived from them; otherwise the given web
            ' bounds are used directly.
            If Not MyRB Is Nothing Then
                ' i is still 0 here, so the first bar seeds the bounding box that the loop then
                ' widens.
                xmin = MyRB(i).X
                ymax = MyRB(i).Y
                xmax = xmin
                ymin = ymax
                For i = 1 To MyRB.GetUpperBound(0)
                    xmin = Math.Min(xmin, MyRB(i).X)
                    xmax = Math.Max(xmax, MyRB(i).X)
                    ymax = Math.Max(ymax, MyRB(i).Y)
                    ymin = Math.Min(ymin, MyRB(i).Y)
                Next
                ' Bars within TOL = 1 of ymax form the top row, and bars within 1 of ymin the
                ' bottom row. The four row extremes start at 0, so each range includes x = 0.
                ' XTOPR ends as the smaller top x and XTOPL as the larger.
                TOL = 1
                For i = 0 To MyRB.GetUpperBound(0)
                    If MyRB(i).Y <= ymax + TOL And MyRB(i).Y >= ymax - TOL Then
                        XTOPR = Math.Min(XTOPR, MyRB(i).X)
                        XTOPL = Math.Max(XTOPL, MyRB(i).X)
                    End If
                    If MyRB(i).Y <= ymin + TOL And MyRB(i).Y >= ymin - TOL Then
                        XBOTL = Math.Min(XBOTL, MyRB(i).X)
                        XBOTR = Math.Max(XBOTR, MyRB(i).X)
                    End If
                Next


                'SHEAR REINFORCEMENT COUNT
                For i = 0 To MyRB.GetUpperBound(0)
                    ' Counts bars strictly inside each row's extremes. Comparing x rounded to 3
                    ' decimals keeps the end bars from counting as interior.
                    If MyRB(i).Y <= ymax + TOL And MyRB(i).Y >= ymax - TOL Then
                        If Math.Round(MyRB(i).X, 3) > Math.Round(XTOPR, 3) And Math.Round(MyRB(i).X, 3) < Math.Round(XTOPL, 3) Then
                            NTopRebars += 1
                        End If
                    End If
                    If MyRB(i).Y <= ymin + TOL And MyRB(i).Y >= ymin - TOL Then
                        If Math.Round(MyRB(i).X, 3) > Math.Round(XBOTL, 3) And Math.Round(MyRB(i).X, 3) < Math.Round(XBOTR, 3) Then
                            NBotRebars += 1
                        End If
                    End If
                Next
                ' With no interior bar in either row, no inner stirrup is added.
                If NBotRebars = 0 And NTopRebars = 0 Then
                    Exit Sub
                End If
                dtop = XTOPL - XTOPR
                dbot = XBOTR - XBOTL

                ' dtop becomes the spacing of evenly spaced interior bars, and the legs go
                ' max(N/2, 1) spacings in from each end. Bars at -110, -55, 0, 55, 110 give N = 3,
                ' spacing 220/4 = 55 and 1.5 spacings, so legs at -27.5 and 27.5. Bars at -110,
                ' -36.7, 36.7, 110 give legs on the two inner bars.
                If NTopRebars > 1 Then
                    dtop = dtop / (NTopRebars + 1)
                    Xtloc = XTOPR + dtop * Math.Max(NTopRebars / 2, 1)
                    Xbloc = XTOPL - dtop * Math.Max(NTopRebars / 2, 1)
                    OptCountBotRebars = True
                End If
                ' When neither row has more than one interior bar, Xtloc and Xbloc keep their zero
                ' start. The inner stirrup is then centred on x = 0, with only the offsets giving
                ' it width.
                If NBotRebars > 1 Then
                    dbot = dbot / (NBotRebars + 1)
                    If Not OptCountBotRebars Then
                        Xtloc = XBOTL + dbot * Math.Max(NBotRebars / 2, 1)
                        Xbloc = XBOTR - dbot * Math.Max(NBotRebars / 2, 1)
                    Else
                        ' When both rows qualify, the larger left and smaller right positions are
                        ' kept, which is the narrower of the two candidate stirrups.
                        Xtloc = Math.Max(XBOTL + dbot * Math.Max(NBotRebars / 2, 1), Xtloc)
                        Xbloc = Math.Min(XBOTR - dbot * Math.Max(NBotRebars / 2, 1), Xbloc)
                    End If
                End If
                ' Xtloc is passed as the left leg and Xbloc as the right. The callee replaces ymax
                ' and ymin with the highest and lowest bar, then adds its outward offsets.
                AddNewShearReinforcementRectVertical(Xtloc, Xbloc, ymax, ymin, S.Rv, 0)

            Else
                AddNewShearReinforcementRectVertical(XwebL, XwebR, YwebTop, YwebBot, S.Rv, 0)

            End If
        End Sub
        ''' <summary>
        ''' Finds interior bars along the left and right columns of the bar layout and adds a
        ''' stirrup whose horizontal legs pass near them. Without placed bars nothing is added. Here
        ''' NTopRebars counts the left column and NBotRebars the right column.
        ''' </summary>
        Public Sub PositionInternalHorizontalShearReinforcementLegs(ByRef S As ConcreteSection, ByVal cbase As Double, ByRef XwebL As Double, ByRef XwebR As Double, ByRef YwebTop As Double, ByRef YwebBot As Double)
            Dim xmin As Double
            Dim xmax As Double
            Dim ymax As Double
            Dim ymin As Double
            Dim i As Integer
            Dim TOL As Double
            Dim XTOPL As Double
            Dim XTOPR As Double
            Dim XBOTL As Double
            Dim XBOTR As Double
            Dim OptCountBotRebars As Boolean
            Dim NBotRebars As Integer
            Dim NTopRebars As Integer
            Dim dtop As Double
            Dim dbot As Double
            Dim Xtloc As Double
            Dim Xbloc As Double
            If Not MyRB Is Nothing Then
                xmin = MyRB(i).X
                ymax = MyRB(i).Y
                xmax = xmin
                ymin = ymax
                For i = 1 To MyRB.GetUpperBound(0)
                    xmin = Math.Min(xmin, MyRB(i).X)
                    xmax = Math.Max(xmax, MyRB(i).X)
                    ymax = Math.Max(ymax, MyRB(i).Y)
                    ymin = Math.Min(ymin, MyRB(i).Y)
                Next
                TOL = 1.0
                ' Sentinels of ±1,000,000 let the first bar in each row set the extremes.
                XTOPR = 1000000
                XTOPL = -1000000
                XBOTL = XTOPR
                XBOTR = XTOPL
                For i = 0 To MyRB.GetUpperBound(0)
                    If MyRB(i).Y <= ymax + TOL And MyRB(i).Y >= ymax - TOL Then
                        XTOPR = Math.Min(XTOPR, MyRB(i).X)
                        XTOPL = Math.Max(XTOPL, MyRB(i).X)
                    End If
                    If MyRB(i).Y <= ymin + TOL And MyRB(i).Y >= ymin - TOL Then
                        XBOTL = Math.Min(XBOTL, MyRB(i).X)
                        XBOTR = Math.Max(XBOTR, MyRB(i).X)
                    End If
                Next

                'SHEAR REINFORCEMENT COUNT
                For i = 0 To MyRB.GetUpperBound(0)
                    ' A bar belongs to a column if its x is within TOL of the bottom row's extreme
                    ' x. It is interior if its y lies strictly between ymin and ymax after
                    ' rounding to 3 decimals.
                    If MyRB(i).X <= XBOTL + TOL And MyRB(i).X >= XBOTL - TOL Then
                        If Math.Round(MyRB(i).Y, 3) > Math.Round(ymin, 3) And Math.Round(MyRB(i).Y, 3) < Math.Round(ymax, 3) Then
                            NTopRebars += 1
                        End If
                    End If
                    If MyRB(i).X <= XBOTR + TOL And MyRB(i).X >= XBOTR - TOL Then
                        If Math.Round(MyRB(i).Y, 3) > Math.Round(ymin, 3) And Math.Round(MyRB(i).Y, 3) < Math.Round(ymax, 3) Then
                            NBotRebars += 1
                        End If
                    End If
                Next
                If NBotRebars = 0 And NTopRebars = 0 Then
                    Exit Sub
                End If
                ' Both columns share the full bar height as their span; each is divided by its own
                ' count below.
                dtop = ymax - ymin
                dbot = ymax - ymin
                ' Legs go max(N/2, 1) spacings in from ymax and ymin, and for an odd count they
                ' move half a spacing outward. ymin = -210, ymax = 210 and N = 3 give spacing 105
                ' and 1.5 spacings = 157.5, so ±52.5, shifted to ±105. N = 2 gives spacing 140 and
                ' legs at ±70.
                If NTopRebars > 1 Then
                    dtop = dtop / (NTopRebars + 1)
                    Xtloc = ymax - dtop * Math.Max(NTopRebars / 2, 1)
                    Xbloc = ymin + dtop * Math.Max(NTopRebars / 2, 1)
                    If Not IsEven(NTopRebars) Then
                        Xtloc += dtop / 2
                        Xbloc += -dtop / 2
                    End If
                    OptCountBotRebars = True
                End If
                If NBotRebars > 1 Then
                    dbot = dbot / (NBotRebars + 1)
                    If Not OptCountBotRebars Then
                        Xtloc = ymax - dbot * Math.Max(NBotRebars / 2, 1)
                        Xbloc = ymin + dbot * Math.Max(NBotRebars / 2, 1)
                        If Not IsEven(NBotRebars) Then
                            Xtloc += dbot / 2
                            Xbloc += -dbot / 2
                        End If
                    Else
                        ' When both columns qualify, the higher top and the lower bottom are kept,
                        ' so the taller candidate wins.
                        Xtloc = Math.Max(ymax - dbot * Math.Max(NBotRebars / 2, 1), Xtloc)
                        Xbloc = Math.Min(ymin + dbot * Math.Max(NBotRebars / 2, 1), Xbloc)
                    End If
                End If
                ' Because bars exist on this path, the callee takes the left and right x from the
                ' extreme bars and ignores cbase. Xtloc and Xbloc become the top and bottom y.
                AddNewShearReinforcementRectHorizontal(XTOPR, XBOTR, Xtloc, Xbloc, S.Rv, S.RSleft(0).R.D)

            End If

        End Sub

        ''' <summary>
        ''' Fits the first polygon's bounding box into H by W pixels, less the origin and an
        ''' 80-pixel margin, using the smaller ratio so both directions fit. H = 600, W = 800, Xo =
        ''' Yo = 20 and extents 300 by 500 give min(500/500, 700/300) = 1. MyG is then centred on
        ''' the box: Top = centre y + H/(2·SC) and Left = centre x - W/(2·SC).
        ''' </summary>
        Function SetDrawScale_Slab(ByRef Xo As Integer, ByRef Yo As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyG As MODprojectInfo.ProjectInformation) As Double
            Dim PMX As sNodeCl
            Dim PMN As sNodeCl
            Dim DX As Double
            Dim DY As Double
            Dim SC As Double
            Dim d As Double
            PMX = MyPoly.armax(MyPoly.polygons(1).vertex)
            PMN = MyPoly.armin(MyPoly.polygons(1).vertex)
            DX = 1 * (PMX.x - PMN.x)
            DY = 1 * (PMX.y - PMN.y)
            d = 80
            SC = Math.Min((H - Yo - d) / DY, (W - Xo - d) / DX)
            ' A zero scale falls back to the larger full-area ratio and then to 1, so the
            ' divisions by SC below never divide by zero.
            If SC = 0 Then
                SC = Math.Max(H / DY, W / DX)
            End If
            If SC = 0 Then
                SC = 1
            End If
            MyG.Top = (PMX.y + PMN.y) * 0.5 + 0.5 * H / SC
            MyG.Left = (PMX.x + PMN.x) / 2 - 0.5 * W / SC
            MyG.Bottom = MyG.Top - H / SC
            MyG.Right = MyG.Left + W / SC
            Return SC
        End Function
        ''' <summary>
        ''' Same fit as SetDrawScale_Slab, but Type 9 merges the first beam polygon and the main
        ''' polygon into one box. Failures reading the main polygon are swallowed.
        ''' </summary>
        Function SetDrawScale(ByRef Xo As Integer, ByRef Yo As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyG As MODprojectInfo.ProjectInformation) As Double
            Dim PMX As sNodeCl
            Dim PMN As sNodeCl
            Dim DX As Double
            Dim DY As Double
            Dim SC As Double
            Dim d As Double
            ' The extremes start as new nodes, so their initial coordinates also take part in the
            ' Max/Min merge below.
            PMX = New sNodeCl
            PMN = New sNodeCl
            'beam as element of slab
            If Me.Type = 9 Then
                PMX.x = Math.Max(PMX.x, MyPoly.armax(PolyBeams(0).polygons(1).vertex).x)
                PMX.y = Math.Max(PMX.y, MyPoly.armax(PolyBeams(0).polygons(1).vertex).y)
                PMN.x = Math.Min(PMN.x, MyPoly.armin(PolyBeams(0).polygons(1).vertex).x)
                PMN.y = Math.Min(PMN.y, MyPoly.armin(PolyBeams(0).polygons(1).vertex).y)
                Dim PMX1 As New sNodeCl
                Dim PMN1 As New sNodeCl
                ' If the main polygon cannot be read, PMX1 and PMN1 stay new nodes, and only the
                ' beam box and their initial coordinates set the extent.
                Try
                    PMX1 = MyPoly.armax(MyPoly.polygons(1).vertex)
                    PMN1 = MyPoly.armin(MyPoly.polygons(1).vertex)
                Catch ex As Exception

                End Try
                PMX.x = Math.Max(PMX1.x, PMX.x)
                PMX.y = Math.Max(PMX1.y, PMX.y)
                PMN.x = Math.Min(PMN1.x, PMN.x)
                PMN.y = Math.Min(PMN1.y, PMN.y)
            Else
                ' On failure, PMX and PMN keep the nodes created above.
                Try
                    PMX = MyPoly.armax(MyPoly.polygons(1).vertex)
                    PMN = MyPoly.armin(MyPoly.polygons(1).vertex)
                Catch ex As Exception
                End Try

            End If
            DX = 1 * (PMX.x - PMN.x)
            DY = 1 * (PMX.y - PMN.y)
            d = 80
            SC = Math.Min((H - Yo - d) / DY, (W - Xo - d) / DX)
            If SC = 0 Then
                SC = Math.Max(H / DY, W / DX)
            End If
            If SC = 0 Then
                SC = 1
            End If
            MyG.Top = (PMX.y + PMN.y) * 0.5 + 0.5 * H / SC
            MyG.Left = (PMX.x + PMN.x) / 2 - 0.5 * W / SC
            MyG.Bottom = MyG.Top - H / SC
            MyG.Right = MyG.Left + W / SC
            Return SC
        End Function
      
        ''' <summary>
        ''' Uses a caller-given margin OFFset1 instead of 80 pixels. It sets only Top and Left of
        ''' MyG, leaving Bottom and Right unchanged.
        ''' </summary>
        Function SetDrawScale(ByRef Xo As Integer, ByRef Yo As Integer, ByRef H As Integer, ByRef W As Integer, ByRef MyG As MODprojectInfo.ProjectInformation, ByRef OFFset1 As Integer) As Double
            Dim PMX As sNodeCl
            Dim PMN As sNodeCl
            Dim DX As Double
            Dim DY As Double
            Dim SC As Double
            PMX = MyPoly.armax(MyPoly.polygons(1).vertex)
            PMN = MyPoly.armin(MyPoly.polygons(1).vertex)
            DX = (PMX.x - PMN.x)
            DY = (PMX.y - PMN.y)
            SC = Math.Min((H - Yo - OFFset1) / DY, (W - Xo - OFFset1) / DX)
            If SC = 0 Then
                SC = Math.Max(H / DY, W / DX)
            End If
            If SC = 0 Then
                SC = 1
            End If
            MyG.Top = (PMX.y + PMN.y) * 0.5 + 0.5 * H / SC
            MyG.Left = (PMX.x + PMN.x) / 2 - 0.5 * W / SC
            Return SC
        End Function

        ''' <summary>
        ''' Draws in layers: main polygon, stirrups, bars, prestressing bars and beam polygons, then
        ''' the optional plastic point, dimensions and moment axis on top. Paths are gathered into
        ''' GRPD, which is created when the caller passes Nothing.
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, _
                        ByRef OptDrawSlices As Boolean, _
                        ByRef OptDrawDim As Boolean, _
                        ByRef SCL As Double, _
                        ByRef Xo As Integer, _
                        ByRef Yo As Integer, _
                        ByRef MyG As MODprojectInfo.ProjectInformation, _
                        ByRef GRPD As System.Drawing.Drawing2D.GraphicsPath, _
                        ByRef Draw_Pos As Integer, _
                        ByRef optDrawMomentAxis As Boolean, _
                        ByRef OptDrawPlastic As Boolean)
            If GRPD Is Nothing Then
                GRPD = New GraphicsPath
            End If
            ' Type 10 draws the main polygon in SaddleBrown; other types use the default colour of
            ' drawMe.
            If Me.Type = 10 Then
                'the main polygon
                MyPoly.drawMe(g, OptDrawSlices, Xo, Yo, SCL, MyG, GRPD, Color.SaddleBrown)
            Else
                MyPoly.drawMe(g, OptDrawSlices, Xo, Yo, SCL, MyG, GRPD)
            End If
            'end the main poly draw
            Dim scd As Double = SCL
            Dim rv As RebarShear
            ' flag stays False, so bars use their base colours (black, or dark violet for
            ' prestressing) rather than stress colours.
            Dim flag As Boolean = False
            For Each rv In MyRV
                Me.DrawShearRebar(g, rv, flag, Xo, Yo, SCL, scd, MyG)
            Next
            If Not MyRB Is Nothing Then
                ' Bar symbols use a scale of at least 2, while stirrups above use SCL itself, so
                ' SCL = 0.5 still draws bars at scale 2.
                scd = Math.Max(scd, 2)
                For i As Integer = 0 To MyRB.GetUpperBound(0)
                    ' A bar is drawn when its placement is All or matches Draw_Pos, so a view can
                    ' show only bars of one placement.
                    If MyRB(i).PLACEMENT = ConcreteSection.rbPosition.All Or _
                        Draw_Pos = MyRB(i).PLACEMENT Then
                        DrawPositionedRebar(g, MyRB(i), flag, Xo, Yo, SCL, scd, MyG, Color.Black)
                    End If

                Next
            End If
            If Not MyRBprestress Is Nothing Then
                scd = Math.Max(scd, 2)
                For i As Integer = 0 To MyRBprestress.GetUpperBound(0)
                    If MyRBprestress(i).PLACEMENT = ConcreteSection.rbPosition.All Or _
                        Draw_Pos = MyRBprestress(i).PLACEMENT Then
                        DrawPositionedRebar(g, MyRBprestress(i), flag, Xo, Yo, SCL, scd, MyG, Color.DarkViolet)
                    End If

                Next
            End If
            If Not Me.PolyBeams Is Nothing Then
                Dim GRP1 As New System.Drawing.Drawing2D.GraphicsPath

                ' GRP1 is reset for each beam, so each AddPath appends only that beam's outline to
                ' GRPD.
                For i As Integer = 0 To Me.PolyBeams.Count - 1
                    GRP1.Reset()
                    Me.PolyBeams(i).drawMe(g, OptDrawSlices, Xo, Yo, SCL, MyG, GRP1, Color.Crimson)
                    GRPD.AddPath(GRP1, True)
                Next
                GRP1.Dispose()
            End If

            ' The optional overlays come after the bars, so they appear on top.
            If OptDrawPlastic Then
                Me.DrawPlasticPointAndAxis(g, Color.DarkGreen, Xo, Yo, SCL, MyG)
            End If
            If OptDrawDim Then
                DrawDimensions(g, Xo, Yo, SCL, MyG)
            End If

            If optDrawMomentAxis Then
                Me.DrawMomentAxis(g, SCL, Xo, Yo, MyG)
            End If
        End Sub
        ''' <summary>
        ''' Draws a bar at its raw model coordinates with a fixed symbol scale of 10 and no viewport
        ''' mapping. With OptShowStress, the bar's own MyBackColor replaces BaseColor.
        ''' </summary>
        Public Sub DrawPositionedRebar(ByRef g As System.Drawing.Graphics,
        ByRef R As RebarPositioned,
                                       ByRef OptShowStress As Boolean,
        ByRef BaseColor As System.Drawing.Color)
            If Not OptShowStress Then
                Draw_Rebar(g, R.RB, R.X, R.Y, 10, BaseColor)
            Else
                Draw_Rebar(g, R.RB, R.X, R.Y, 10, R.MyBackColor)
            End If
        End Sub
        ''' <summary>
        ''' Maps the model position to pixels: x grows right from MyG.Left, and y is flipped because
        ''' screen y grows downward. Left = -400, Top = 300, SCL = 1, Xo = Yo = 20 and a bar at
        ''' (110, 210) give PLX = 530 and PLY = 110.
        ''' </summary>
        Public Sub DrawPositionedRebar(ByRef g As System.Drawing.Graphics,
                                       ByRef R As RebarPositioned,
                                       ByRef OptShowStress As Boolean,
                                       ByRef Xo As Integer,
                                       ByRef Yo As Integer,
                                       ByRef SCL As Double,
                                       ByRef SCLR As Double,
                                       ByRef MyG As MODprojectInfo.ProjectInformation,
                                       ByRef BaseColor As System.Drawing.Color)
            ' The bar's GraphicsPath is created on first use and passed to Draw_Rebar with every
            ' draw.
            If R.GRP Is Nothing Then R.GRP = New GraphicsPath
            Dim PLX As Integer
            Dim PLY As Integer
            If Not OptShowStress Then
                ' Assigning the Double results to Integer rounds them to the nearest pixel.
                PLX = Xo + (R.X - MyG.Left) * SCL
                PLY = Yo + (MyG.Top - R.Y) * SCL
                Draw_Rebar(g, R.RB, PLX, PLY, SCLR, BaseColor, R.GRP)
            Else
                PLY = Yo + (MyG.Top - R.Y) * SCL
                PLX = Xo + (R.X - MyG.Left) * SCL
                Draw_Rebar(g, R.RB, PLX, PLY, SCLR, R.MyBackColor, R.GRP)
            End If
        End Sub
        ''' <summary>
        ''' Draws each bar of the array through the mapped overload; a Nothing array draws nothing.
        ''' </summary>
        Public Sub DrawPositionedRebars(ByRef g As System.Drawing.Graphics,
       ByRef R() As RebarPositioned,
       ByRef OptShowStress As Boolean,
       ByRef Xo As Integer,
       ByRef Yo As Integer,
       ByRef SCL As Double,
       ByRef SCLR As Double,
       ByRef MyG As MODprojectInfo.ProjectInformation,
       ByRef BaseColor As System.Drawing.Color)
            If Not R Is Nothing Then
                For i As Integer = 0 To R.GetUpperBound(0)
                    DrawPositionedRebar(g, R(i), OptShowStress, Xo, Yo, SCL, SCLR, MyG, BaseColor)
                Next
            End If
        End Sub


    End Class
End Module
