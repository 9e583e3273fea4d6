' Provides slope-stability search helpers: one widens the out-of-plane Y band for a wall, one sums
' the seismic moment of a surface's slices about a circle centre, one copies a slope surface's
' arrays into another, and one writes the search settings to delimited text. The routines share no
' module state and work only on their ByRef arguments. The Y-limit routine only widens y1 and y2,
' so callers must seed them before the call. The serializer's field order and version thresholds
' define the text layout, so any new field changes that layout.
Imports DeepEx2
Imports HelixPile.MOD_DeepExC2D


Partial Module MOD_SlopeStabl
#Region "Core_Functions"

    ''' <summary>
    ''' Picks a half-band ym..yp for the wall according to SL.L3D_Type and then stretches y1..y2 to
    ''' cover it. For example, in 2D mode with wall Y=10 and S=4 the band is 8..12, so a prior y1=9,
    ''' y2=11 becomes 8..12.
    ''' </summary>
    Public Sub Find_Ylimits_UniformAreaSurcharges(ByRef MyN1 As Integer, ByRef MyW As MOD_WallResults.WallInstance, ByRef SP As List(Of MOD_Supports.Support), ByRef F1 As List(Of MOD_UniformAreaSurcharge.UniformAreaSurcharge), ByRef y1 As Double, ByRef y2 As Double, ByRef SL As SlopeSearch)
        Dim J As Double
        Dim i As Double
        Dim F As Double
        Dim jm As Double
        Dim ym As Double
        Dim yp As Double
        Dim FoundSurcharge As Boolean = False

        ' A type outside 0 to 3 leaves ym and yp at their default of zero, so the range is widened
        ' to include Y=0.
        If SL.L3D_Type = 0 Then
            'FULLY 2D MODE
            ym = MyW.Y - MyW.S / 2
            yp = MyW.Y + MyW.S / 2
        ElseIf SL.L3D_Type = 1 Then
            'STRUTS
            ym = MyW.Y
            yp = MyW.Y
            Try
                For J = 0 To F1.Count - 1
                    ' The stage index is clamped to the surcharge's IsActive bound: with MyN1=5
                    ' and a bound of 3, entry 3 is read. A negative MyN1 throws and falls to the
                    ' Catch.
                    jm = MyN1
                    jm = System.Math.Min(jm, F1(CInt(J)).IsActive.GetUpperBound(0))
                    For i = 0 To F1(CInt(J)).Y.GetUpperBound(0)
                        ' The active test does not depend on i, so every Y point of an active
                        ' surcharge enters the band.
                        If F1(CInt(J)).IsActive(CInt(jm)) = True Then
                            ym = Math.Min(ym, F1(CInt(J)).Y(CInt(i)))
                            yp = Math.Max(yp, F1(CInt(J)).Y(CInt(i)))
                            FoundSurcharge = True
                        End If
                    Next i
                Next J

                ' With no active surcharge the band falls back to the wall's own width centred on
                ' its Y.
                If FoundSurcharge = False Then
                    ym = MyW.Y - MyW.S / 2
                    yp = MyW.Y + MyW.S / 2
                End If
            Catch ex As Exception
                ' Any exception inside the loops, such as an index out of range, gives the same
                ' wall-width fallback.
                ym = MyW.Y - MyW.S / 2
                yp = MyW.Y + MyW.S / 2
            End Try
        ElseIf SL.L3D_Type = 2 Then
            'BACKGROUND
            F = MyW.S
            ym = MyW.Y - MyW.S / 2
            yp = MyW.Y + MyW.S / 2
            Try
                ' An empty support list is routed to the Catch so the wall width is used.
                If SP.Count - 1 < 0 Then Throw New Exception
                jm = MyN1
                For J = 0 To SP.Count - 1
                    ' Unlike the strut branch, jm is not clamped here, so a stage beyond a
                    ' support's IsActive array throws and the wall-width fallback applies.
                    If SP(CInt(J)).IsActive(CInt(jm)) = True Then
                        ' F starts at the wall's S, so the band is never narrower than the wall:
                        ' Y=10, S=4 and an active support with S=6 gives 7..13.
                        F = Math.Max(F, SP(CInt(J)).S)
                        FoundSurcharge = True
                    End If
                Next J
                ym = MyW.Y - F / 2
                yp = MyW.Y + F / 2
            Catch ex As Exception
                ym = MyW.Y - MyW.S / 2
                yp = MyW.Y + MyW.S / 2
            End Try
        ElseIf SL.L3D_Type = 3 Then
            'MANUALLY DEFINED LIMITS BY USER
            ym = MyW.Y + Math.Min(SL.L3D_Ymin, SL.L3D_Yplus)
            yp = MyW.Y + Math.Max(SL.L3D_Yplus, SL.L3D_Ymin)
        End If

        y1 = System.Math.Min(y1, ym)
        y2 = System.Math.Max(y2, yp)

    End Sub


    ''' <summary>
    ''' Each slice contributes weight times aX times its lever arm YC minus its mid-elevation. For
    ''' example, Wn=100, aX=0.1, YC=20 and Yn=5 give 150.
    ''' </summary>
    Public Function M_seismic_AX(ByRef S As SlopeSurface, ByRef XC As Double, ByRef YC As Double, ByRef aX As Double) As Double
        Dim i As Integer
        Dim m As Double
        Dim Yn(S.Wn.GetUpperBound(0)) As Double

        m = 0

        For i = 0 To S.Wn.GetUpperBound(0)

            ' The mid-elevation averages the slice's four corner elevations; reading ys(i+1) means
            ' ys needs one more entry than Wn.
            Yn(i) = (S.ys(i) + S.ytL(i) + S.ys(i + 1) + S.ytR(i)) / 4

            'COMPUTE THE MOMENT Mw DUE TO SEISMIC
            m = m + S.Wn(i) * aX * (YC - Yn(i))
        Next i

        Return m

    End Function

    ''' <summary>
    ''' Node arrays are sized from S1.xs (JJ+1 entries), and per-slice arrays get one fewer entry
    ''' (Nav+1).
    ''' </summary>
    Public Sub Copy_SlopeSurfaceTo(ByRef S1 As SlopeSurface, ByRef S2 As SlopeSurface)
        Dim Nav As Integer
        Dim JJ As Integer

        'N.B. Copy of S1 into S2
        JJ = S1.xs.GetUpperBound(0)
        Nav = JJ - 1
        ReDim S2.xs(JJ)
        ReDim S2.ys(JJ)
        ReDim S2.c(JJ)
        ReDim S2.fr(JJ)
        ReDim S2.xt(JJ)
        ReDim S2.ytL(JJ)
        ReDim S2.ytR(JJ)
        ReDim S2.r(JJ)
        ReDim S2.ub(JJ)
        ReDim S2.ut(JJ)
        ReDim S2.st(JJ)
        ReDim S2.sve(JJ)
        ReDim S2.Pn(JJ)
        ReDim S2.Tn(JJ)
        ReDim S2.ca(0 To Nav)
        ReDim S2.fra(0 To Nav)
        ReDim S2.rs(0 To Nav)
        ReDim S2.Narm(0 To Nav)
        ReDim S2.an(0 To Nav)
        ReDim S2.Tr(0 To Nav)
        ReDim S2.Nr(0 To Nav)
        ReDim S2.Ln(0 To Nav)
        ReDim S2.Wn(0 To Nav)

        ReDim S2.UbF(0 To Nav)
        ReDim S2.UtF(0 To Nav)
        ReDim S2.UlF(0 To Nav)
        ReDim S2.UlR(0 To Nav)

        ReDim S2.DT(Nav)
        ReDim S2.DP(Nav)
        ReDim S2.Qy(Nav)
        ReDim S2.Qx(Nav)


        ReDim S2.PxSUP(0 To Nav)
        ReDim S2.PySUP(0 To Nav)

        ' These flags and factors of safety are scalar values and are copied outright.
        S2.FSrotExists = S1.FSrotExists
        S2.FSslideExists = S1.FSslideExists
        S2.FSrot = S1.FSrot
        S2.FSslide = S1.FSslide

        ' Assigning an array copies its reference, so after these lines S2 and S1 share the same
        ' arrays and element changes through either are seen by both.
        S2.xs = S1.xs
        S2.ys = S1.ys
        S2.c = S1.c
        S2.fr = S1.fr
        S2.xt = S1.xt
        S2.ytL = S1.ytL
        S2.ytR = S1.ytR
        S2.r = S1.r
        S2.ub = S1.ub
        S2.ut = S1.ut
        S2.st = S1.st
        S2.sve = S1.sve
        S2.Pn = S1.Pn
        S2.Tn = S1.Tn
        S2.ca = S1.ca
        S2.fra = S1.fra
        S2.rs = S1.rs
        S2.Narm = S1.Narm
        S2.PxSUP = S1.PxSUP
        S2.PySUP = S1.PySUP

        S2.an = S1.an
        S2.Tr = S1.Tr
        S2.Nr = S1.Nr
        S2.Ln = S1.Ln
        S2.Wn = S1.Wn
        S2.UbF = S1.UbF
        S2.UtF = S1.UtF
        S2.UlF = S1.UlF
        S2.UlR = S1.UlR


        S2.DT = S1.DT
        S2.DP = S1.DP
        S2.Qy = S1.Qy
        S2.Qx = S1.Qx


    End Sub
    ''' <summary>
    ''' Appends to E rather than replacing it, with DIVS between fields and CR LF after each group
    ''' of fields.
    ''' </summary>
    Public Sub SlopeSearch_ToString(ByRef E As String, ByRef S As SlopeSearch, ByRef DIVS As String, ByRef myVER As Double)
        Dim USC, USCX As Boolean
        ' These two flags are derived from CenterSearchMethod by helper calls rather than read
        ' from stored fields.
        USC = SlopeReturnUseSingleCenterRad(S.CenterSearchMethod, True)
        USCX = SlopeReturnUseExactCoord(S.CenterSearchMethod, True)

        E = E & S.A_act & DIVS & S.A_pas & DIVS & S.DX & DIVS
        E = E & S.IncludeAct & DIVS & S.IncludePas & DIVS & S.nIter & DIVS
        E = E & S.nMIN & DIVS & S.nR & DIVS & S.nX & DIVS & S.nY & DIVS
        E = E & S.R_FinType & DIVS & S.R_StartType & DIVS & S.Rf_EL & DIVS
        E = E & S.Rf_StrP & DIVS & S.Rs_FromBot & DIVS & S.Rs_FromSub & DIVS
        E = E & S.SUP_Type & DIVS & S.TOL & DIVS & S.Type & DIVS & S.UseWallShear & DIVS
        E = E & S.UseWallVult & DIVS & S.VER_Ndiv & DIVS & S.VER_Type & DIVS
        E = E & S.xL & DIVS & S.xR & DIVS & S.yB & DIVS & S.yT & vbCr & vbLf

        E = E & S.L3D_Type & DIVS & S.L3D_Ymin & DIVS & S.L3D_Yplus & vbCr & vbLf
        E = E & S.Rotation & DIVS & USC & DIVS & S.UseSingleRadius & DIVS & S.Option_IncreaseBaseShearDueToTiebacks & DIVS & S.rSingle & vbCr & vbLf

        E = E & S.MP_FSinitial & DIVS & S.MP_LamdaZero & DIVS & S.MP_mEXP & DIVS & S.MP_vEXP & vbCr & vbLf

        E = E & USCX & DIVS & S.UseExactRadius & DIVS & S.UseRadiiPoints & vbCr & vbLf
        E = E & S.Xc & DIVS & S.Yc & DIVS & S.DXX & DIVS & S.DZZ & vbCr & vbLf
        E = E & S.R_Start & DIVS & S.R_Fin & DIVS & S.RPstart.X & DIVS & S.RPstart.Y & DIVS & S.RPfinish.X & DIVS & S.RPfinish.Y & vbCr & vbLf

        E = E & S.UseTensionCrack & DIVS & S.Crack_FillWithWater & DIVS & S.Crack_Auto & DIVS & S.Crack_Depth & vbCr & vbLf
        E = E & S.UseBlockAnalysis & DIVS & S.BL_Ndiv & DIVS & S.BL_PT1.X & DIVS & S.BL_PT1.Y & DIVS & S.BL_PT2.X & DIVS & S.BL_PT2.Y & vbCr & vbLf

        E = E & S.Sweep_Act & DIVS & S.Sweep_Pas & DIVS & S.Sweep_ActUse & DIVS & S.Sweep_PasUse & DIVS & S.Sweep_ActN & DIVS & S.Sweep_PasN & vbCr & vbLf
        E = E & S.UseUserSurface & vbCr & vbLf
        ' Each later block is written only when myVER reaches its threshold: for myVER=9.0 the
        ' 8.184 line is written, but the 9.043 line and all later ones are not.
        If myVER >= 8.184 Then
            E = E & S.SoilNails_UseQskinTests & vbCr & vbLf
        End If
        If myVER >= 9.043 Then
            E = E & S.SoilNails_CalculateMobilizationFromIteration & DIVS & S.SoilNails_MobilizationInteractionFactor & DIVS & S.SoilsNails_MinMobilizationFactor & vbCr & vbLf
        End If
        If myVER >= 10.008 Then
            E = E & S.IncludeWallPulloutResistance & vbCr & vbLf
        End If
        If myVER >= 11.002 Then
            E = E & S.MP_ApplyForceCorrectionsForNails & vbCr & vbLf
            ' The automatic-search settings and the force tolerances share one DIVS-separated line
            ' that ends after ExamineForceTol.
            E = E & S.AUTO_Use & DIVS
            E = E & S.AUTO_DXi & DIVS
            E = E & S.AUTO_DYi & DIVS
            E = E & S.AUTO_nP & DIVS
            E = E & S.AUTO_XLmin & DIVS
            E = E & S.AUTO_XLmax & DIVS
            E = E & S.AUTO_XRmin & DIVS
            E = E & S.AUTO_XRmax & DIVS
            E = E & S.AUTO_MaxIter & DIVS
            E = E & S.ForceTolerance & DIVS
            E = E & S.ExamineForceTol & vbCr & vbLf
        End If
        If myVER >= 12.7 Then
            E = E & S.CenterSearchMethod & vbCr & vbLf
        End If

        If myVER >= 12.71 Then
            E = E & S.UseFactorForTiebackShear & DIVS & S.FactorTiebackShear & vbCr & vbLf
        End If
        If myVER >= 12.85 Then
            E = E & S.IgnoreTiebackNormalAtWall & vbCr & vbLf
        End If
        If myVER >= 12.92 Then
            E = E & S.UseAvailableNailShearMethod & vbCr & vbLf
        End If
        ' The newest fields go last, so the earlier layout stays unchanged for lower myVER values.
        If myVER >= 20.27 Then
            E = E & S.ForceUltimateWallShear & DIVS & S.LimitNegativeAngle & DIVS & S.NegAngLim & vbCr & vbLf
        End If
    End Sub
#End Region

End Module
