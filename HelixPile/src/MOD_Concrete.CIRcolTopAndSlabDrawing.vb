' Redesigns the top bars of a section checked as a circular column under a moment and an axial
' load, and draws a slab section with its bars. The redesign tries each spacing from Smin to Smax
' with each allowed entry of R, sets the bar count from a circle of (H - 2C)π, rejects candidates
' that fail the spacing, minimum, maximum or interaction checks, and keeps the passing one with
' the least area. When none pass, it can grow H by DSslab and retry while H is below Dmax. For
' unit system 2 and up the work runs in converted units and the result is converted back before it
' reaches S. Both Draw_SlabSection overloads build the same rectangle, H by Bf, centred on (Xo,
' Yo) and optionally rotated by THETA degrees, with top bars on one face and bottom bars on the
' other.
Option Strict Off
Option Explicit On
Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports HelixPile.MOD_ConcreteSections


Partial Module MOD_Concrete


#Region "DESIGN ROUTINES"
    ''' <summary>
    ''' Returns True when a passing top-bar layout was found, or when M is zero, and only then
    ''' overwrites S. R must list the entries whose names start with "#" before those starting with
    ''' "D", because the two scans below depend on that order.
    ''' </summary>
    Public Function Redesign_WallSlab_CIRcolTop(ByRef S As ConcreteSection, ByVal M As Double, ByVal P As Double, ByRef MyFS As Double, ByRef Lu As Double, ByRef R() As MOD_Concrete.Rebar, ByVal Smin As Double, ByVal Smax As Double, ByVal DS As Double, ByVal IncreaseThickness As Boolean, ByVal Dmax As Double, ByVal DSslab As Double, ByVal MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial)
        Dim MyFSmom As Double
        Dim Pu As Double = P
        Dim h As Integer
        Dim c As Integer
        Dim MinThick As Double
        Dim MyFac, SpaL, A, BStrain, SstrainC, sfactc, ccfac, Af, Ycg, COut As Double
        Dim SpaR, SPFstr, SPFstrSlab As Double
        Dim i, j, IMc As Integer
        Dim Spacing() As Double
        Dim CAST() As Double
        Dim PMIN As Double
        Dim PMAX As Double
        Dim OKtrivial() As Boolean
        Dim Splitbar() As MOD_Concrete.Rebar
        Dim Splitbar_N() As Double
        Dim OKadd() As Boolean
        Dim OKTEMP As Boolean = False
        Dim ReducedSection As ConcreteSection
        Dim Dstep, Dstep_S, Dmax_S, MyFC, MyFY As Double
        Dim SmaxLoop, SminLoop, dSloop, DSslab_S As Double
        Dim MyUnit, Imin, Imax, D_TEMP As Integer
        Dim CONV As UnitConversion
        Dim ConvINFO As ProjectInformation


        ' ReducedSection is the working copy; every candidate is written into it, so S changes
        ' only when a candidate passes.
        Dim kk As Integer = 0
        ReducedSection = New ConcreteSection(kk)

        MyUnit = MyI.UnitSystem
        D_TEMP = 0
        ' IMax starts at the last entry of R and may be lowered below.
        IMax = R.GetUpperBound(0)

        MyFC = MCONC(S.ConcMatIndex).g


        MyFY = MREB(S.RebarMatIndex).E

        ' With a "#" bar in S, the search ends just before the first "D" entry, so the two
        ' families are never mixed; if R starts with a "D" entry, IMax becomes -1 and no candidate
        ' is tried.
        If S.RStop(0).R.Name.Substring(0, 1) = "#" Then
            kk = IMax
            For i = 0 To kk
                If R(i).Name.Substring(0, 1) = "D" Then
                    IMax = i - 1
                    Exit For
                End If
            Next i
        End If

        ' With a "D" bar in S, the search starts at the first "D" entry; if none is found, D_TEMP
        ' stays 0.
        If S.RStop(0).R.Name.Substring(0, 1) = "D" Then
            kk = IMax
            For i = 0 To kk
                If R(i).Name.Substring(0, 1) = "D" Then
                    D_TEMP = i
                    Exit For
                End If
            Next i
        End If

        Try

            ' A zero moment needs no redesign: the function returns True and S is left as it was.
            If M = 0 Then
                OKTEMP = True
                GoTo 10

            End If


            ' Unit system 1 works on S's own values; the ElseIf branch converts them first.
            If MyI.UnitSystem = 1 Then

                S.Copy(ReducedSection)

65:             SPFstr = 0

            ' MyFSmom is the factored moment used in each interaction ratio below.
            MyFSmom = M * MyFS


            ' IMin counts the candidates tried. It is reset after label 65, so a retry with a
            ' larger H starts a fresh candidate list.
            IMin = -1
            For SminLoop = Smin To Smax Step DS

                For i = D_TEMP To IMax

                    ReducedSection.RStop(0).R = R(i)
                    ' The bar count comes from the circle through the bar centres. For example, H
                    ' = 36, C = 3 and spacing 6 give (36 - 6)π / 6 ≈ 15.7, which rounds to 16
                    ' bars.
                    ReducedSection.RStop(0).N = Round(((ReducedSection.H - 2 * ReducedSection.RStop(0).C) * PI) / SminLoop, 0)
                    ReducedSection.RStop(0).Ast = ReducedSection.RStop(0).R.Ast * ReducedSection.RStop(0).N
                    ' Bottom steel is set to zero so that only the top bars count in the checks.
                    ReducedSection.RSbot(0).Ast = 0

                    IMin = IMin + 1
                    ' The arrays grow by one slot per candidate. New OKTRIVIAL slots start False,
                    ' so a candidate rejected early can never be selected, while its Spacing and
                    ' CAST slots stay zero.
                    Redim preserve SpaCing(0 to IMin)
                    Redim preserve CAST(0 to IMin)
                    Redim preserve OKTRIVIAL(0 to IMin)
                    Redim preserve SplitBar(0 to IMin)
                    Redim preserve SplitBar_N(0 to IMin)
                    Redim preserve OKadd(0 to IMin)
                    OKadd(IMin) = False

                    SplitBar(IMin) = ReducedSection.RStop(0).R
                    SplitBar_N(IMin) = ReducedSection.RStop(0).N
                    ' A spacing below 2.5 times R.D rejects the candidate before any strength
                    ' check.
                    If SminLoop < ReducedSection.RStop(0).R.D * 2.5 Then

                        OKTRIVIAL(IMin) = False


                    Else

                        'minimum reinforcement check

                        PMIN = Concrete_Amin(0, ReducedSection)

                        ' A candidate below the minimum area is not rejected here; the flag makes
                        ' the interaction check use 4/3 of the moment instead.
                        If ReducedSection.RStop(0).Ast < PMIN Then
                            OKadd(IMin) = True
                        End If

                        'maximum reinforcement check
                        PMAX = Concrete_Asmax_Comp(0, ReducedSection)

                        If ReducedSection.RStop(0).Ast > PMAX Then

                            OKTRIVIAL(IMin) = False


                        Else

                            Try


                                ' Only column-type sections reach the pass test; for any other
                                ' type OKTRIVIAL keeps its initial False.
                                If ReducedSection.Type = ConcreteSection.enumSectionType.T1_COLUMN Then

                                    ' With an axial load, Pu_RectSlab supplies ccfac as the
                                    ' divisor for the axial term. With no load, ccfac is 1 and the
                                    ' axial term is zero because Pu is zero.
                                    If Pu <> 0 Then
                                        MyFac = CIRCOL_Mult(ReducedSection, MyUnit, Pu, ReducedSection.IsSpiral, ReducedSection.Fy, ReducedSection.Rv.Ast, MyFY, MyI)
                                        ccfac = Pu_RectSlab(ReducedSection, MyFSmom, Pu * MyFS, MyFac, 1)
                                    Else
                                        MyFac = CIRCOL_Mult(ReducedSection, MyUnit, P, ReducedSection.IsSpiral, ReducedSection.Fy, ReducedSection.Rv.Ast, MyFY, MyI)
                                        ccfac = 1.00
                                    End If

                                    ' A candidate passes only when ccfac has the same sign as Pu;
                                    ' here a zero ccfac counts as passing when Pu is non-negative.
                                    If Pu >= 0 Then
                                            If ccfac >= 0 Then
                                                OKTRIVIAL(IMin) = True
                                            Else
                                                OKTRIVIAL(IMin) = False
                                            End If
                                        Else
                                            If ccfac < 0 Then
                                                OKTRIVIAL(IMin) = True
                                            Else
                                                OKTRIVIAL(IMin) = False
                                            End If
                                        End If


                                End If


                            Catch ex As Exception
                                ccfac = 0
                                OKTRIVIAL(IMin) = False
                            End Try

                            Try

                                If OKadd(IMin) = False Then


                                    ' Af combines the axial and moment demands as the square root
                                    ' of the sum of their squared ratios; a value of 1 or less
                                    ' passes. For example, 0.6 and 0.8 give exactly 1.0, which
                                    ' just passes.
                                    Af = Sqrt((((Pu * MyFS) / ccfac) ^ 2) + (((MyFSmom) / MyFac) ^ 2))

                                Else
                                    ' A below-minimum candidate is checked against 4/3 of the
                                    ' moment, so it needs a higher capacity to pass.
                                    Af = Sqrt((((Pu * MyFS) / ccfac) ^ 2) + (((4 * MyFSmom) / (3 * MyFac)) ^ 2))


                                End If

                                ' A zero ratio with zero moment is forced to 10, so that case can
                                ' never be selected.
                                If Af = 0 And MyFSmom = 0 Then
                                    Af = 10
                                End If

                            Catch ex As Exception
                                ' Any exception in the ratio gives a value far above 1, so the
                                ' candidate cannot be chosen.
                                OKTRIVIAL(IMin) = False
                                Af = 100000.0
                            End Try


                            ' Spacing holds the candidate's total top area, not a spacing; the
                            ' selection below minimises this value.
                            Spacing(IMin) = ReducedSection.RStop(0).Ast
                            CAST(IMin) = Af

                        End If

                    End If


                Next i

            Next SminLoop


            ' Af is reused as the running minimum area. Because the comparison is strict, a tie
            ' keeps the earlier candidate, which has the smaller spacing or the lower index in R.
            Af = 1000000.0
            For j = 0 To IMin
                If OKTRIVIAL(j) = True And CAST(j) <= 1 AndAlso Spacing(j) < Af Then

                    ReducedSection.RStop(0).R = SplitBar(j)
                    ReducedSection.RStop(0).Ast = Round(Spacing(j), 3)
                    ' The bar count is restored from SplitBar_N so that it matches the stored
                    ' area.
                    ReducedSection.RStop(0).N = Round(SplitBar_N(j), 3)

                        OKTEMP = True
                        Af = Spacing(j)
                        ' IMc records the chosen index for the minimum-reinforcement note below.
                        IMc = j

                End If
            Next j

                ' Growth example: starting at H = 30 with Dmax = 36 and DSslab = 3, the search
                ' tries 30, 33 and 36, then stops because 36 is not below Dmax.
                If OKTEMP = False And IncreaseThickness = True Then

                    If ReducedSection.H < Dmax Then

                        ReducedSection.H = ReducedSection.H + DSslab

                        ' A is recomputed as the circle area πH²/4 so that it matches the new H
                        ' before the search repeats.
                        ReducedSection.A = (Math.PI * Math.Pow(ReducedSection.H, 2)) / 4.0

                        ' Jumps back to label 65 to rerun the whole candidate search on the
                        ' enlarged section.
                        GoTo 65

                    End If

                End If

                If OKTEMP = True Then
                    ' The note appears only when the chosen candidate was below the minimum area
                    ' and was checked at 4/3 of the moment.
                    If OKadd(IMc) = True Then

                        MsgBox("Minimum reinforcement for 4/3 max moment Controls" & vbCrLf & "Minimum required top reinforcement.", , ModMain.MyProgName & ": Note")

                    End If

                    ' Writes the chosen layout, and any enlarged H and A, back into the caller's
                    ' section.
                    ReducedSection.Copy(S)

                End If


            ElseIf MyI.UnitSystem >= 2 Then
                ' Builds a converter from the project's unit system to UnitConvert(0); the reverse
                ' converter is built after the search.
                CONV = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))

                ' ConvInfo is passed to CIRCOL_Mult in this branch instead of MyI.
                ResetProjectInfo(ConvInfo, 1)
                ' Thickness step and limit are multiplied by the length factor to bring them into the
                ' design units.
                DSslab_S = DSslab * CONV.D

                Dmax_S = Dmax * CONV.D

                ' M is passed ByVal, so this conversion leaves the caller's value unchanged.
                Pu = Pu * CONV.F
                M = M * CONV.M

                S.Copy(ReducedSection)
                ' Only ReducedSection is converted; S stays in project units until the copy at the
                ' end.
                ReducedSection.ModifyUnits(CONV, False)

45:             Af = W_Slab(ReducedSection, 1, MyI, MyFC * CONV.g)

                ' Label 45 just above is the retry point, so a thickness increase restarts from
                ' this reset.
                SPFstr = 0

                MyFSmom = M * MyFS

                IMin = -1
                ' This search follows the unit system 1 search with these differences: no 2.5
                ' times R.D spacing test, an outright rejection below the minimum area, no
                ' section-type test, and a strict ccfac > 0 test for non-negative Pu.
                For SminLoop = Smin To Smax Step DS

                    For i = D_TEMP To IMax

                        ReducedSection.RStop(0).R = R(i)
                        ReducedSection.RStop(0).N = Round(((ReducedSection.H - 2 * ReducedSection.RStop(0).C) * PI) / SminLoop, 0)
                        ReducedSection.RStop(0).Ast = ReducedSection.RStop(0).R.Ast * ReducedSection.RStop(0).N
                        ReducedSection.RSbot(0).Ast = 0

                        IMin = IMin + 1
                        ReDim Preserve SpaCing(0 To IMin)
                        ReDim Preserve CAST(0 To IMin)
                        ReDim Preserve OKTRIVIAL(0 To IMin)
                        ReDim Preserve SplitBar(0 To IMin)
                        ReDim Preserve SplitBar_N(0 To IMin)

                        SplitBar(IMin) = ReducedSection.RStop(0).R
                        SplitBar_N(IMin) = ReducedSection.RStop(0).N

                        'minimum reinforcement check

                        PMIN = Concrete_Amin(0, ReducedSection)

                        ' Unlike the unit system 1 branch, a candidate below the minimum is
                        ' rejected here, with no 4/3-moment retry.
                        If ReducedSection.RStop(0).Ast < PMIN Then
                            OKTRIVIAL(IMin) = False
                        Else

                            'maximum reinforcement check
                            PMAX = Concrete_Asmax_Comp(0, ReducedSection)

                            If ReducedSection.RStop(0).Ast > PMAX Then

                                OKTRIVIAL(IMin) = False
                            Else

                                Try

                                    If Pu <> 0 Then
                                        MyFac = CIRCOL_Mult(ReducedSection, MyUnit, Pu, ReducedSection.IsSpiral, ReducedSection.Fy, ReducedSection.Rv.Ast, MyFY, ConvInfo)
                                        ccfac = Pu_RectSlab(ReducedSection, MyFSmom, Pu * MyFS, MyFac, 1)
                                    Else
                                        MyFac = CIRCOL_Mult(ReducedSection, MyUnit, P, ReducedSection.IsSpiral, ReducedSection.Fy, ReducedSection.Rv.Ast, MyFY, ConvInfo)
                                        ccfac = 1.00
                                    End If

                                    If Pu >= 0 Then
                                        ' A zero ccfac fails here, while the unit system 1 branch
                                        ' accepts it.
                                        If ccfac > 0 Then
                                            OKTRIVIAL(IMin) = True
                                        Else
                                            OKTRIVIAL(IMin) = False
                                        End If
                                    Else
                                        If ccfac < 0 Then
                                            OKTRIVIAL(IMin) = True
                                        Else
                                            OKTRIVIAL(IMin) = False
                                        End If
                                    End If


                                Catch ex As Exception
                                    ccfac = 0
                                    OKTRIVIAL(IMin) = False
                                End Try

                                Try


                                    ' No 4/3 moment factor is applied in this branch.
                                    Af = Sqrt((((Pu * MyFS) / ccfac) ^ 2) + (((MyFSmom) / MyFac) ^ 2))


                                Catch ex As Exception
                                    OKTRIVIAL(IMin) = False
                                    Af = 100000.0
                                End Try

                                Spacing(IMin) = ReducedSection.RStop(0).Ast
                                CAST(IMin) = Af
                                End If
                            End If

                    Next i

                Next SminLoop

            ' Same selection rule: the least area among passing candidates with a ratio of 1 or
            ' less.
            Af = 1000000.0
            For j = 0 To IMin
                If OKTRIVIAL(j) = True And CAST(j) <= 1 AndAlso Spacing(j) < Af Then

                    ReducedSection.RStop(0).R = SplitBar(j)
                    ReducedSection.RStop(0).Ast = Round(Spacing(j), 3)
                    ReducedSection.RStop(0).N = Round(SplitBar_N(j), 3)

                    OKTEMP = True
                    Af = Spacing(j)

                End If
            Next j

            ' The limit and step used here are the converted Dmax_S and DSslab_S.
            If OKTEMP = False And IncreaseThickness = True Then

                If ReducedSection.H < Dmax_S Then

                    ReducedSection.H = ReducedSection.H + DSslab_S

                    ReducedSection.A = (Math.PI * Math.Pow(ReducedSection.H, 2)) / 4.0

                    GoTo 45

                End If

            End If

            Try

                ' Converts ReducedSection back to project units whether or not a candidate passed,
                ' so S receives values in its own units.
                CONV = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))

                ReducedSection.ModifyUnits(CONV, False)

            Catch ex As Exception
                MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR CONVERTING UNITS TEMP SLABS")
            End Try

            Try

                ' Here ReducedSection is copied to S only when a candidate passed.
                If OKTEMP = True Then ReducedSection.Copy(S)
            Catch ex As Exception
                MsgBox(ex.ToString, , ModMain.MyProgName & ": ERROR PASSING PARAMETERS TO PERMANENT SLABS")
            End Try
            End If

        Catch ex As Exception
            ' Any exception is shown in a message box, and the function then returns OKTEMP as it
            ' stands.
            MsgBox(ex.ToString, , ModMain.MyProgName & ": REDESIGN DIAPHRAGM WALL CONCRETE ERROR")
        End Try

10:

        Redesign_WallSlab_CIRcolTop = OKTEMP

        Exit Function


    End Function


    ''' <summary>
    ''' Draws S into g with its centre at pixel (Xo, Yo), SCL pixels per model unit, filled with
    ''' Fcolor and outlined in black. Tie lines and bars are drawn on top of the fill.
    ''' </summary>
    Public Sub Draw_SlabSection(ByRef g As System.Drawing.Graphics, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef MyI As ProjectInformation)

        Dim p1x As Integer
        Dim p1y As Integer
        Dim p2x As Integer
        Dim p2y As Integer
        Dim dx(0 To 3) As Integer
        Dim dy(0 To 3) As Integer
        Dim j As Integer
        Dim dy1 As Double
        Dim a As Integer
        Dim Y As Double
        Dim X As Double
        Dim dy2 As Double
        Dim dyT As Double
        Dim sb As System.Drawing.SolidBrush
        Dim p As System.Drawing.Pen
        Dim w, h As Integer
        Dim MyGP As System.Drawing.Drawing2D.GraphicsPath

        sb = New SolidBrush(Fcolor)
        p = New Pen(Color.Black)

        MyGP = New Drawing2D.GraphicsPath

        Dim CNV As Double = 12
        If MyI.UnitSystem >= 2 Then CNV = MyI.ConvLD
        Dim SCLm As Double = SCL / CNV


        Dim sty As Double

        Dim LX(0 To 3) As Double
        Dim LY(0 To 3) As Double

        ' The four corners trace the rectangle in order around the origin, with LX spanning H and
        ' LY spanning Bf.
        LX(0) = -0.5 * S.H
        LX(1) = 0.5 * S.H
        LX(2) = LX(1)
        LX(3) = LX(0)

        LY(0) = -0.5 * S.Bf
        LY(1) = LY(0)
        LY(2) = 0.5 * S.Bf
        LY(3) = LY(2)


        Dim angle As Double
        Dim cx As Double
        Dim cy As Double

        ' THETA is in degrees and is turned into radians. The rotation is about (0, 0) before the
        ' (Xo, Yo) offset, and the same angle is reused for every bar below.
        If THETA <> 0 Then
            angle = (THETA * Math.PI) / 180.0
            cx = 0
            cy = 0
            Rotate_CoordinatesMult(LX, LY, cx, cy, angle)

        End If


        j = 0
        ' Pixel variables are Integer, so with Option Strict Off each Double product is rounded on
        ' assignment.
        dx(j) = Xo + LX(j) * SCL
        dy(j) = Yo + LY(j) * SCL

        w = S.Bf * SCL
        h = S.H * SCL

        p1x = dx(j)
        p1y = dy(j)

        j = 1

        ' Joins corner 0 to 1, 1 to 2 and 2 to 3; the line after the loop closes 3 back to 0.
        Do While j <= 3

            dx(j) = Xo + LX(j) * SCL
            dy(j) = Yo + LY(j) * SCL

            MyGP.AddLine(p1x, p1y, dx(j), dy(j))

            p1x = dx(j)
            p1y = dy(j)

            j = j + 1

        Loop


        MyGP.AddLine(p1x, p1y, dx(0), dy(0))
        g.FillPath(sb, MyGP)
        g.DrawPath(p, MyGP)

        ' Tie lines are drawn only when Sh and Rv.Ast are positive, Sh exceeds 3 times Rv.D, and
        ' the pen width comes to at least one pixel.
        If S.Sh > 0 And S.Rv.Ast > 0 Then
            If S.Sh > 3 * S.Rv.D Then

                a = S.Rv.D * SCL
                If a > 0 Then


                    p.Color = Color.DarkGray
                    p.Width = a
                    Y = S.Sh
                    ' The first line sits half of Sh plus half of Rv.D in from the Bf/2 edge, and
                    ' each later line is Sh further. For example, Bf = 12, Sh = 4 and Rv.D = 0.5
                    ' give 4.25, 0.25 and -3.75; the next value, -7.75, ends the loop.
                    dy1 = 0.5 * S.Bf - 0.5 * Y + S.Rv.D / 2


                    p1x = Xo - (0.5 * (S.H) - S.RStop(0).C) * SCL
                    p2x = Xo + (0.5 * (S.H) - S.RSbot(0).C) * SCL

                    Do While dy1 > -0.5 * S.Bf

                        p1y = Yo + dy1 * SCL
                        sty = -(0.5 * (S.H) - S.RStop(0).C)
                        dyT = dy1
                        p2y = Yo + dy1 * SCL
                        X = 0.5 * (S.H) - S.RSbot(0).C
                        dy2 = dy1

                        ' When rotated, p2x/p1y take the rotated top end and p1x/p2y the rotated
                        ' bottom end, which swaps their unrotated roles so the single DrawLine
                        ' below still joins the two bar lines.
                        If THETA <> 0 Then

                            cy = 0
                            cx = 0
                            Rotate_Coordinates(sty, dyT, cy, cx, angle)

                            p2x = Xo + (sty) * SCL
                            p1y = Yo + dyT * SCL

                            cx = 0
                            cy = 0
                            Rotate_Coordinates(X, dy2, cx, cy, angle)

                            p1x = Xo + X * SCL
                            p2y = Yo + dy2 * SCL

                        End If


                        g.DrawLine(p, p2x, p1y, p1x, p2y)

                        dy1 = dy1 - Y

                    Loop

                End If
            End If
        End If

        For j = 0 To S.RStop.GetUpperBound(0)

            ' Bars are spread evenly over Bf at a pitch of Bf/N, starting half a pitch from the
            ' edge. For example, Bf = 12 with N = 4 places bars at 4.5, 1.5, -1.5 and -4.5. Counts
            ' of 200 or more are not drawn.
            If S.RStop(j).N > 0 And S.Bf > 0 And S.RStop(j).N < 200 Then

                Y = S.Bf / S.RStop(j).N
                dy1 = 0.5 * S.Bf - 0.5 * Y

                p1x = Xo - (0.5 * (S.H) - S.RStop(j).C) * SCL

                Do While dy1 > -0.5 * S.Bf
                    p1y = Yo + dy1 * SCL

                    sty = -(0.5 * (S.H) - S.RStop(j).C)

                    dyT = dy1
                    If THETA <> 0 Then
                        cy = 0
                        cx = 0
                        Rotate_Coordinates(sty, dyT, cy, cx, angle)
                        p1x = Xo + (sty) * SCL
                        p1y = Yo + dyT * SCL
                    End If

                    Draw_Rebar(g, S.RStop(j).R, p1x, p1y, SCL, Color.Black)
                    dy1 = dy1 - Y

                Loop

            End If

        Next j

        ' Bottom bars use the same even spread but sit at +(H/2 - C), on the face opposite the top
        ' bars.
        For j = 0 To S.RSbot.GetUpperBound(0)

            If S.RSbot(j).N > 0 And S.Bf > 0 And S.RSbot(j).N < 200 Then

                Y = S.Bf / S.RSbot(j).N
                dy1 = 0.5 * S.Bf - 0.5 * Y

                p2x = Xo + (0.5 * (S.H) - S.RSbot(j).C) * SCL

                Do While dy1 > -0.5 * S.Bf
                    p1y = Yo + dy1 * SCL
                    sty = 0.5 * (S.H) - S.RSbot(j).C
                    dyT = dy1
                    If THETA <> 0 Then
                        cx = 0
                        cy = 0
                        Rotate_Coordinates(sty, dyT, cx, cy, angle)
                        p2x = Xo + sty * SCL
                        p1y = Yo + dyT * SCL
                    End If
                    Draw_Rebar(g, S.RSbot(j).R, p2x, p1y, SCL, Color.Black)
                    dy1 = dy1 - Y

                Loop

            End If

        Next j

        ' Releases the brush, pen and path, which this method created.
        sb.Dispose()
        p.Dispose()
        MyGP.Dispose()

    End Sub

    ''' <summary>
    ''' Same rectangle and bar layout as the overload above, but with outline colour Lcolor and an
    ''' optional dashed pen. This overload draws no tie lines and has no upper cap on N.
    ''' </summary>
    Public Sub Draw_SlabSection(ByRef g As System.Drawing.Graphics, ByRef S As ConcreteSection, ByRef THETA As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCL As Double, ByRef Fcolor As Color, ByRef Lcolor As Color, ByRef UseDashB As Boolean, ByRef MyI As ProjectInformation)

        Dim p1x As Integer
        Dim p1y As Integer
        Dim p2x As Integer
        Dim p2y As Integer
        Dim dx(0 To 3) As Integer
        Dim dy(0 To 3) As Integer
        Dim j As Integer
        Dim dy1 As Double
        Dim Y As Double
        Dim X As Double
        Dim dy2 As Double
        Dim dyT As Double
        Dim sb As System.Drawing.SolidBrush
        Dim p As System.Drawing.Pen
        Dim MyGP As System.Drawing.Drawing2D.GraphicsPath

        sb = New SolidBrush(Fcolor)
        p = New Pen(Lcolor)
        If UseDashB = True Then
            p.DashStyle = Drawing2D.DashStyle.Dash
        End If

        MyGP = New Drawing2D.GraphicsPath

        Dim CNV As Double = 12
        If MyI.UnitSystem >= 2 Then CNV = MyI.ConvLD
        Dim SCLm As Double = SCL / CNV


        Dim sty As Double

        Dim LX(0 To 3) As Double
        Dim LY(0 To 3) As Double

        LX(0) = -0.5 * S.H
        LX(1) = 0.5 * S.H
        LX(2) = LX(1)
        LX(3) = LX(0)

        LY(0) = -0.5 * S.Bf
        LY(1) = LY(0)
        LY(2) = 0.5 * S.Bf
        LY(3) = LY(2)


        Dim angle As Double
        Dim cx As Double
        Dim cy As Double

        If THETA <> 0 Then
            angle = (THETA * Math.PI) / 180.0
            cx = 0
            cy = 0
            Rotate_CoordinatesMult(LX, LY, cx, cy, angle)

        End If


        j = 0
        dx(j) = Xo + LX(j) * SCL
        dy(j) = Yo + LY(j) * SCL

        Dim w, h As Integer
        w = S.Bf * SCL
        h = S.H * SCL


        p1x = dx(j)
        p1y = dy(j)

        j = 1

        Do While j <= 3

            dx(j) = Xo + LX(j) * SCL
            dy(j) = Yo + LY(j) * SCL

            MyGP.AddLine(p1x, p1y, dx(j), dy(j))

            p1x = dx(j)
            p1y = dy(j)

            j = j + 1

        Loop


        MyGP.AddLine(p1x, p1y, dx(0), dy(0))
        g.FillPath(sb, MyGP)
        g.DrawPath(p, MyGP)
        ' The brush, pen and path can be released before the bars are drawn, because Draw_Rebar is
        ' given its own colour.
        sb.Dispose()
        p.Dispose()
        MyGP.Dispose()

        For j = 0 To S.RStop.GetUpperBound(0)

            ' Without the cap of the first overload, a large N draws one bar per pitch across the
            ' whole of Bf.
            If S.RStop(j).N > 0 And S.Bf > 0 Then

                Y = S.Bf / S.RStop(j).N
                dy1 = 0.5 * S.Bf - 0.5 * Y

                p1x = Xo - (0.5 * (S.H) - S.RStop(j).C) * SCL

                Do While dy1 > -0.5 * S.Bf
                    p1y = Yo + dy1 * SCL

                    sty = -(0.5 * (S.H) - S.RStop(j).C)

                    dyT = dy1
                    If THETA <> 0 Then
                        cy = 0
                        cx = 0
                        Rotate_Coordinates(sty, dyT, cy, cx, angle)
                        p1x = Xo + (sty) * SCL
                        p1y = Yo + dyT * SCL
                    End If

                    Draw_Rebar(g, S.RStop(j).R, p1x, p1y, SCL, Color.Black)
                    dy1 = dy1 - Y

                Loop

            End If

        Next j

        For j = 0 To S.RSbot.GetUpperBound(0)

            If S.RSbot(j).N > 0 And S.Bf > 0 Then

                Y = S.Bf / S.RSbot(j).N
                dy1 = 0.5 * S.Bf - 0.5 * Y

                p2x = Xo + (0.5 * (S.H) - S.RSbot(j).C) * SCL

                Do While dy1 > -0.5 * S.Bf
                    p1y = Yo + dy1 * SCL
                    sty = 0.5 * (S.H) - S.RSbot(j).C
                    dyT = dy1
                    If THETA <> 0 Then
                        cx = 0
                        cy = 0
                        Rotate_Coordinates(sty, dyT, cx, cy, angle)
                        p2x = Xo + sty * SCL
                        p1y = Yo + dyT * SCL
                    End If
                    Draw_Rebar(g, S.RSbot(j).R, p2x, p1y, SCL, Color.Black)
                    dy1 = dy1 - Y

                Loop

            End If

        Next j

    End Sub


#End Region

End Module
