' Computes, for one stage, a hydraulic heave safety factor and an uplift safety factor beside the
' wall, and fills the per-point hydraulic gradient arrays on both sides. Both factor functions
' read the WallResults point arrays (water pressure, total vertical stress and elevation) in stage
' column MyN. Each takes the smallest ratio of factored stabilizing to factored destabilizing
' pressure over points with positive water pressure below each ground surface, and can write a
' worked sample calculation to MyXML. HydraulicGradient_Calculate writes MyW.iHydL and MyW.iHydR
' in place from WpresL/WpresR, so those must already hold stage MyN. The factor functions return
' -1 when no point qualifies on either side.
Imports HelixPile.Mod_Math


Partial Module MODwater
    ''' <summary>
    ''' Returns the heave factor for stage column MyN: the lower of the left and right minimum
    ''' ratios, each clamped to zero or above, or -1 if neither side has a qualifying point. The
    ''' load factors come from tempCodeCase rather than from the arguments.
    ''' </summary>
    Public Function FSHYD_SimpleFlow(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, _
                                     ByRef MyI As ProjectInformation, _
                             ByRef tempCodeCase As SoilCodeCase, _
                             ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef GWB As GroundWater) As Double

        Dim kk, mi, ti As Double
        Dim i As Integer
        Dim LFHYDST As Double = 1
        Dim LFHYDDST As Double = 1
        ' The defaults of 1 are always replaced here, so tempCodeCase alone sets the load factors.
        LFHYDST = tempCodeCase.F_HYDgSTAB
        LFHYDDST = tempCodeCase.F_HYDgDST
        Dim TOPL, TOPR, GWSL, GWSR, uT1, uT2, uB1, uB2, gammaW As Double
        ' Unit weight of water in project units, used to turn water standing above the ground
        ' surface into a surface pressure.
        gammaW = GWB.g * MyI.ConvG

        ' The left ground level is the last point of SurfaceL and the right one is the first point
        ' of SurfaceR, so both are the surface points taken as nearest the wall.
        TOPL = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
        TOPR = MyST.SurfaceR(0).Y

        ' Z and Zexc are the default left and right water levels; a custom surface instead is
        ' sampled at the wall x on the left and at the first right surface point on the right.
        GWSL = GWT.Z
        GWSR = GWT.Zexc
        If GWT.UseCustomSurface Then
            GWSL = GWT.CustomSurface.Y_Surface(MyW.RES.x)
            GWSR = GWT.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
        End If

        ' Surface water pressure is set only when water stands above ground, otherwise it stays 0.
        ' Example: water at 12, ground at 10, gammaW 9.81 gives uT1 = 19.62.
        If GWSL > TOPL Then uT1 = (GWSL - TOPL) * gammaW
        If GWSR > TOPR Then uT2 = (GWSR - TOPR) * gammaW

        Dim critikalL, critikalR As Double
        Dim foundsomeLeft, foundsomeRight As Boolean
        Dim ZGW1, ZGW2 As Double
        Dim criticalLIndex As Integer = -1
        Dim criticalRIndex As Integer = -1

        ' Start values far above any realistic ratio, so the first qualifying point always becomes
        ' the running minimum.
        critikalL = 1000000.0
        critikalR = 1000000.0


        ' Rows of WpresL are point indices shared with WpresR, SvTL, SvTR and RES.EL; both sides
        ' are scanned in the same pass.
        For i = 0 To MyW.WpresL.GetUpperBound(0)
            ' Only points with positive water pressure and an elevation below the left ground
            ' surface enter the left minimum.
            If (MyW.WpresL(i, MyN) > 0 And MyW.RES.EL(i) < TOPL) Then
                Try
                    ' Subtracting the surface water pressure from both stress and pore pressure
                    ' leaves only the part above the surface-water level. Example: LF stab 0.9, LF
                    ' dstab 1.35, Sv 100, uT1 10, u 40 gives 0.9*90/(1.35*30) = 2.0.
                    kk = LFHYDST * ((MyW.SvTL(i, MyN) - uT1) / (LFHYDDST * (MyW.WpresL(i, MyN) - uT1)))
                    ' The index is taken before the minimum updates, so it marks the point
                    ' reported in the sample calculation.
                    If kk < critikalL Then criticalLIndex = i
                    critikalL = Math.Min(critikalL, kk)
                    ' Clamping keeps the left factor at zero or above even when the stress minus
                    ' surface pressure is negative.
                    critikalL = Math.Max(critikalL, 0)
                    foundsomeLeft = True
                Catch ex As Exception
                End Try

            End If

            If (MyW.WpresR(i, MyN) > 0 And MyW.RES.EL(i) < TOPR) Then
                Try
                    mi = LFHYDST * ((MyW.SvTR(i, MyN) - uT2) / (LFHYDDST * (MyW.WpresR(i, MyN) - uT2)))
                    If mi < critikalR Then criticalRIndex = i
                    critikalR = Math.Min(critikalR, mi)
                    critikalR = Math.Max(critikalR, 0)
                    foundsomeRight = True
                Catch ex As Exception
                End Try

            End If
        Next
        ' -1 marks that no point qualified on either side; callers get it back unchanged.
        ti = -1

        ' With only one side found, that side's minimum is returned; with both, the lower one
        ' governs.
        If (foundsomeLeft) And (foundsomeRight = False) Then
            ti = critikalL
        ElseIf (foundsomeLeft = False) And (foundsomeRight) Then
            ti = critikalR
        ElseIf (foundsomeLeft) And (foundsomeRight) Then
            ti = Math.Min(critikalL, critikalR)
        End If

        'write to XML file
        If OptRecordXML Then
            ' The report repeats the load factors, then for each side with a recorded critical
            ' point shows its stress, both water pressures and the factored ratio.
            With MyXML
                Dim temp_unit, temp_text, temp_coresult, temp_codesymbol As String
                .Add_SimpleText(" ")
                .Add_SimpleText("Calculate hydraulic heave factor of safety for stage: " & MyST.Name)
                .Add_SimpleEqual("LF", "hyd.stab", Math.Round(LFHYDST, 3), " (load factor for hydraulic heave stabilizing forces)")
                .Add_SimpleEqual("LF", "hyd.dstab", Math.Round(LFHYDDST, 3), " (load factor for hydraulic heave destabilizing forces)")

                ' Four-part label arrays for the fraction: index 0 is the load factor, 1 the
                ' stress or pressure term, 2 the subtracted surface pressure and 3 the closing
                ' bracket. The parts carry display text and subscripts in parallel arrays.
                Dim t_u1(3) As String
                Dim t_u2(3) As String
                Dim t_ur1(3) As String
                Dim t_ur2(3) As String
                Dim t_fsup(3) As String
                Dim t_result(3) As String
                Dim t_fsupr(3) As String
                Dim t_resultr(3) As String

                If foundsomeLeft = True Then

                    If (criticalLIndex >= 0) Then
                        .Add_SimpleEqual("Sample calculation on left side at EL", "upl.Left", Math.Round(MyW.RES.EL(criticalLIndex), 3), MyI.UnitL)
                        .Add_SimpleEqual(GREEK_Sigma, "vL.tot.El." & Math.Round(MyW.RES.EL(criticalLIndex), 3), Math.Round(MyW.SvTL(criticalLIndex, MyN), 3), MyI.UnitS & " (total vertical stress)")
                        ' The surface-pressure formula gammaW*(water level - ground level) is
                        ' shown only when water actually stands above the ground.
                        If uT1 > 0 Then .Add_ThreeParameterMerge("u", "topL", GREEK_GAMMA, "w", "", "(", "", Math.Round(GWSL, 3) & MyI.UnitL, "", "", "-", Math.Round(TOPL, 3) & MyI.UnitL, "", "", ")", Math.Round(uT1, 3), MyI.UnitS)
                        .Add_SimpleEqual("u", "topL", Math.Round(uT1, 3), MyI.UnitS & " (water pressure at ground surface)")
                        .Add_SimpleEqual("u", "L.El." & Math.Round(MyW.RES.EL(criticalLIndex), 3), Math.Round(MyW.WpresL(criticalLIndex, MyN), 3), MyI.UnitS & " (water pressure at point of interest)")

                        t_u1(0) = "LF"
                        t_u2(0) = "hyd.stab"
                        t_u1(1) = "(" & GREEK_Sigma
                        t_u2(1) = "vL.tot.El." & Math.Round(MyW.RES.EL(criticalLIndex), 3)
                        t_u1(2) = " - u"
                        t_u2(2) = "topL"
                        t_u1(3) = ")"
                        t_ur1(0) = "LF"
                        t_ur2(0) = "hyd.dstab"
                        t_ur1(1) = "(u"
                        t_ur2(1) = "L.El." & Math.Round(MyW.RES.EL(criticalLIndex), 3)
                        t_ur1(2) = " - u"
                        t_ur2(2) = "topL"
                        t_ur1(3) = ")"
                        ' Writes numerator and denominator labels with the already clamped left
                        ' minimum as the displayed result.
                        .Add_FractionGeneric("FS", "hyd.Critical.L", t_fsup, t_u1, t_u2, t_result, t_fsupr, t_ur1, t_ur2, t_resultr, Math.Round(critikalL, 3), " (hydraulic uplift safety factor)")
                        If MyW.WpresL(criticalLIndex, MyN) < 0 Then
                            .Add_SimpleText("Warning: FShyd might not be realistic because negative water pressures are encountered (likely excess pore pressures in clays)")
                        End If
                    End If
                End If

                If foundsomeRight = True Then

                    If (criticalRIndex >= 0) Then
                        .Add_SimpleEqual("Sample calculation on right side at EL", "upl.Right", Math.Round(MyW.RES.EL(criticalRIndex), 3), MyI.UnitL)
                        .Add_SimpleEqual(GREEK_Sigma, "vR.tot.El." & Math.Round(MyW.RES.EL(criticalRIndex), 3), Math.Round(MyW.SvTR(criticalRIndex, MyN), 3), MyI.UnitS & " (total vertical stress)")
                        If uT2 > 0 Then .Add_ThreeParameterMerge("u", "topR", GREEK_GAMMA, "w", "", "(", "", Math.Round(GWSR, 3) & MyI.UnitL, "", "", "-", Math.Round(TOPR, 3) & MyI.UnitL, "", "", ")", Math.Round(uT2, 3), MyI.UnitS)
                        .Add_SimpleEqual("u", "topR", Math.Round(uT2, 3), MyI.UnitS & " (water pressure at ground surface)")
                        .Add_SimpleEqual("u", "R.El." & Math.Round(MyW.RES.EL(criticalRIndex), 3), Math.Round(MyW.WpresR(criticalRIndex, MyN), 3), MyI.UnitS & " (water pressure at point of interest)")

                        t_u1(0) = "LF"
                        t_u2(0) = "hyd.stab"
                        t_u1(1) = "(" & GREEK_Sigma
                        t_u2(1) = "vR.tot.El." & Math.Round(MyW.RES.EL(criticalRIndex), 3)
                        t_u1(2) = " - u"
                        t_u2(2) = "topR"
                        t_u1(3) = ")"
                        t_ur1(0) = "LF"
                        t_ur2(0) = "hyd.dstab"
                        t_ur1(1) = "(u"
                        t_ur2(1) = "R.El." & Math.Round(MyW.RES.EL(criticalRIndex), 3)
                        t_ur1(2) = " - u"
                        t_ur2(2) = "topR"
                        t_ur1(3) = ")"
                        .Add_FractionGeneric("FS", "hyd.Critical.R", t_fsup, t_u1, t_u2, t_result, t_fsupr, t_ur1, t_ur2, t_resultr, Math.Round(critikalR, 3), " (hydraulic uplift safety factor)")
                        If MyW.WpresR(criticalRIndex, MyN) < 0 Then
                            .Add_SimpleText("Warning: FShyd might not be realistic because negative water pressures are encountered (likely excess pore pressures in clays)")
                        End If
                    End If
                End If
                ' The governing value is written only when a factor was found; with -1 nothing is
                ' added.
                If foundsomeRight Or foundsomeLeft Then .Add_SimpleEqual("FS", "hyd", Math.Round(ti, 3), " ")
            End With

        End If

        ' Returns -1, the clamped left or right minimum, or the lower of both.
        FSHYD_SimpleFlow = ti

    End Function
    ''' <summary>
    ''' Returns the uplift factor for stage column MyN with caller-supplied load factors. Same scan
    ''' as the heave function, but without clamping at zero, so the result can be negative; -1 means
    ''' no qualifying point.
    ''' </summary>
    Public Function FSUPL_SimpleFlow(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyI As ProjectInformation, _
                             ByRef LFSTAB As Double, _
                             ByRef LFDSTAB As Double, _
                             ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef GWB As GroundWater) As Double

        Dim kk, mi, ti As Double
        Dim i As Integer

        Dim TOPL, TOPR, GWSL, GWSR, uT1, uT2, uB1, uB2, gammaW As Double
        gammaW = GWB.g * MyI.ConvG

        TOPL = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
        TOPR = MyST.SurfaceR(0).Y
        ' Left and right water levels come from the stage at the wall's x position instead of from
        ' GWT.
        MyST.GetLeftRightWaterElev(GWSL, GWSR, MyW.RES.x)
        If GWSL > TOPL Then uT1 = (GWSL - TOPL) * gammaW
        If GWSR > TOPR Then uT2 = (GWSR - TOPR) * gammaW

        Dim critikalL, critikalR As Double
        Dim foundsomeLeft, foundsomeRight As Boolean
        Dim ZGW1, ZGW2 As Double
        Dim criticalLindex As Integer = -1
        Dim criticalRindex As Integer = -1

        ' Same large start values as the heave scan, so the first qualifying point sets each
        ' side's minimum.
        critikalL = 1000000.0
        critikalR = 1000000.0


        For i = 0 To MyW.WpresL.GetUpperBound(0)
            If (MyW.WpresL(i, MyN) > 0 And MyW.RES.EL(i) < TOPL) Then
                Try
                    ' Same ratio form as the heave factor. Example: LFSTAB 1.0, LFDSTAB 1.1, Sv
                    ' 60, uT1 0, u 50 gives 60/55, about 1.09.
                    kk = LFSTAB * ((MyW.SvTL(i, MyN) - uT1) / (LFDSTAB * (MyW.WpresL(i, MyN) - uT1)))
                    If kk < critikalL Then criticalLindex = i
                    critikalL = Math.Min(critikalL, kk)
                    ' Unlike the heave scan there is no Max with 0, so a point with stress below
                    ' surface pressure drives the minimum negative.
                    foundsomeLeft = True

                Catch ex As Exception
                End Try

            End If
            If (MyW.WpresR(i, MyN) > 0 And MyW.RES.EL(i) < TOPR) Then
                Try
                    mi = LFSTAB * ((MyW.SvTR(i, MyN) - uT2) / (LFDSTAB * (MyW.WpresR(i, MyN) - uT2)))
                    If mi < critikalR Then criticalRindex = i
                    critikalR = Math.Min(critikalR, mi)
                    foundsomeRight = True

                Catch ex As Exception
                End Try

            End If
        Next
        ' -1 is returned when neither side has a point with positive water pressure below its
        ' ground surface.
        ti = -1

        If (foundsomeLeft) And (foundsomeRight = False) Then
            ti = critikalL
        ElseIf (foundsomeLeft = False) And (foundsomeRight) Then
            ti = critikalR
        ElseIf (foundsomeLeft) And (foundsomeRight) Then
            ti = Math.Min(critikalL, critikalR)
        End If

        'write to XML file
        If OptRecordXML Then
            ' Report layout mirrors the heave section, with g.stab/g.dstab subscripts and upl
            ' labels.
            With MyXML
                Dim temp_unit, temp_text, temp_coresult, temp_codesymbol As String
                .Add_SimpleText(" ")
                .Add_SimpleText("Calculate uplift safety factor for stage: " & MyST.Name)
                .Add_SimpleEqual("LF", "g.stab", Math.Round(LFSTAB, 3), " (load factor for uplift stabilizing forces)")
                .Add_SimpleEqual("LF", "g.dstab", Math.Round(LFDSTAB, 3), " (load factor for uplift destabilizing forces)")

                Dim t_u1(3) As String
                Dim t_u2(3) As String
                Dim t_ur1(3) As String
                Dim t_ur2(3) As String
                Dim t_fsup(3) As String
                Dim t_result(3) As String
                Dim t_fsupr(3) As String
                Dim t_resultr(3) As String

                If foundsomeLeft = True Then

                    If (criticalLindex >= 0) Then
                        .Add_SimpleEqual("Sample calculation on left side at EL", "upl.Left", Math.Round(MyW.RES.EL(criticalLindex), 3), MyI.UnitL)
                        .Add_SimpleEqual(GREEK_Sigma, "vL.tot.El." & Math.Round(MyW.RES.EL(criticalLindex), 3), Math.Round(MyW.SvTL(criticalLindex, MyN), 3), MyI.UnitS & " (total vertical stress)")
                        If uT1 > 0 Then .Add_ThreeParameterMerge("u", "topL", GREEK_GAMMA, "w", "", "(", "", Math.Round(GWSL, 3) & MyI.UnitL, "", "", "-", Math.Round(TOPL, 3) & MyI.UnitL, "", "", ")", Math.Round(uT1, 3), MyI.UnitS)
                        .Add_SimpleEqual("u", "topL", Math.Round(uT1, 3), MyI.UnitS & " (water pressure at ground surface)")
                        .Add_SimpleEqual("u", "L.El." & Math.Round(MyW.RES.EL(criticalLindex), 3), Math.Round(MyW.WpresL(criticalLindex, MyN), 3), MyI.UnitS & " (water pressure at point of interest)")

                        t_u1(0) = "LF"
                        t_u2(0) = "g.stab"
                        t_u1(1) = "(" & GREEK_Sigma
                        t_u2(1) = "vL.tot.El." & Math.Round(MyW.RES.EL(criticalLindex), 3)
                        t_u1(2) = " - u"
                        t_u2(2) = "topL"
                        t_u1(3) = ")"
                        t_ur1(0) = "LF"
                        t_ur2(0) = "g.dstab"
                        t_ur1(1) = "(u"
                        t_ur2(1) = "L.El." & Math.Round(MyW.RES.EL(criticalLindex), 3)
                        t_ur1(2) = " - u"
                        t_ur2(2) = "topL"
                        t_ur1(3) = ")"
                        .Add_FractionGeneric("FS", "upl.Critical.L", t_fsup, t_u1, t_u2, t_result, t_fsupr, t_ur1, t_ur2, t_resultr, Math.Round(critikalL, 3), " (hydraulic uplift safety factor)")
                        If MyW.WpresL(criticalLindex, MyN) < 0 Then
                            .Add_SimpleText("Warning: FSupl might not be realistic because negative water pressures are encountered (likely excess pore pressures in clays)")
                        End If
                    End If
                End If

                If foundsomeRight = True Then


                    If (criticalRindex >= 0) Then

                        .Add_SimpleEqual("Sample calculation on right side at EL", "upl.Right", Math.Round(MyW.RES.EL(criticalRindex), 3), MyI.UnitL)
                        .Add_SimpleEqual(GREEK_Sigma, "vR.tot.El." & Math.Round(MyW.RES.EL(criticalRindex), 3), Math.Round(MyW.SvTR(criticalRindex, MyN), 3), MyI.UnitS & " (total vertical stress)")
                        If uT2 > 0 Then .Add_ThreeParameterMerge("u", "topR", GREEK_GAMMA, "w", "", "(", "", Math.Round(GWSR, 3) & MyI.UnitL, "", "", "-", Math.Round(TOPR, 3) & MyI.UnitL, "", "", ")", Math.Round(uT2, 3), MyI.UnitS)
                        .Add_SimpleEqual("u", "topR", Math.Round(uT2, 3), MyI.UnitS & " (water pressure at ground surface)")
                        .Add_SimpleEqual("u", "R.El." & Math.Round(MyW.RES.EL(criticalRindex), 3), Math.Round(MyW.WpresR(criticalRindex, MyN), 3), MyI.UnitS & " (water pressure at point of interest)")

                        t_u1(0) = "LF"
                        t_u2(0) = "g.stab"
                        t_u1(1) = "(" & GREEK_Sigma
                        t_u2(1) = "vR.tot.El." & Math.Round(MyW.RES.EL(criticalRindex), 3)
                        t_u1(2) = " - u"
                        t_u2(2) = "topR"
                        t_u1(3) = ")"
                        t_ur1(0) = "LF"
                        t_ur2(0) = "g.dstab"
                        t_ur1(1) = "(u"
                        t_ur2(1) = "R.El." & Math.Round(MyW.RES.EL(criticalRindex), 3)
                        t_ur1(2) = " - u"
                        t_ur2(2) = "topR"
                        t_ur1(3) = ")"
                        .Add_FractionGeneric("FS", "upl.Critical.R", t_fsup, t_u1, t_u2, t_result, t_fsupr, t_ur1, t_ur2, t_resultr, Math.Round(critikalR, 3), " (hydraulic uplift safety factor)")
                        If MyW.WpresR(criticalRindex, MyN) < 0 Then
                            .Add_SimpleText("Warning: FSupl might not be realistic because negative water pressures are encountered (likely excess pore pressures in clays)")
                        End If
                    End If
                End If
                ' Writes the governing uplift factor only when at least one side produced a value.
                If foundsomeRight Or foundsomeLeft Then .Add_SimpleEqual("FS", "upl", Math.Round(ti, 3), " ")
            End With

        End If

        ' Returns -1, the left or right minimum, or the lower of both, unclamped.
        FSUPL_SimpleFlow = ti

    End Function



    ''' <summary>
    ''' Fills iHydL and iHydR for stage column MyN with the gradient over the element between point
    ''' i-1 and point i; row 0 is never written. It then adjusts only the topmost submerged element
    ''' on each side.
    ''' </summary>
    Public Sub HydraulicGradient_Calculate(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyI As ProjectInformation, ByRef Winst As WallInstance, ByRef ST As Stage, ByRef DS As DesignSection)

        Dim i As Integer
        Dim n As Integer
        Try
            Dim deltaH As Double
            Dim deltaW As Double
            ' Water unit weight comes from the first staging of the design section, not from the
            ' stage being checked.
            Dim gammaW As Double = DS.Staging(0).Water.g * MyI.ConvG
            Dim toplL As Double
            Dim toplR As Double
            Dim delta As Double
            ' toplL and toplR are the water levels at the wall's x position; gradients are
            ' computed only for points below them.
            ST.GetLeftRightWaterElev(toplL, toplR, Winst.X)

            'calculate downstream  gradient (is gradient b/w pt i-1 and pt i)
            For i = 1 To MyW.iHydR.GetUpperBound(0)

                'consider case with exit gradient Gibbs "EMBANKMENT..;1972 for more info"
                'don't consider exit gradient when below tollow of excavation "sheeting gradient"

                deltaH = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
                ' An exception while computing one left element sets that element's gradient to 0
                ' and the loop continues.
                Try
                    delta = 0

                    ' Points at or above the left water level get a zero gradient.
                    If MyW.RES.EL(i) < toplL Then
                        ' When the upper point lies above the water level, the flow length is cut
                        ' to the submerged part. Example: EL 11 to 9 with water at 10 gives deltaH
                        ' = min(2, 1) = 1.
                        deltaH = Math.Min(deltaH, toplL - MyW.RES.EL(i))
                        deltaW = MyW.WpresL(i - 1, MyN)

                        ' Above the water level the pressure at the top of the submerged length is
                        ' taken as zero.
                        If MyW.RES.EL(i - 1) > toplL Then deltaW = 0
                        ' Change in pressure head along the element, in length units.
                        delta = (MyW.WpresL(i, MyN) - deltaW) / gammaW
                        ' Adding the elevation change gives the total head change, and Abs drops
                        ' its sign. Example: EL 5 to 4, u 49.05 to 56.9, gammaW 9.81: 0.8 + 4 - 5
                        ' = -0.2, giving 0.2. Hydrostatic pressure gives 0.
                        delta = Math.Abs(delta + MyW.RES.EL(i) - Math.Min(MyW.RES.EL(i - 1), toplL))
                        ' Gradient is head loss over flow length; in the example above 0.2/1 =
                        ' 0.2.
                        MyW.iHydL(i, MyN) = delta / deltaH
                    Else
                        delta = 0
                        MyW.iHydL(i, MyN) = 0
                    End If
                Catch ex As Exception
                    ' Any exception in this element's calculation leaves a zero gradient rather
                    ' than a partial value.
                    MyW.iHydL(i, MyN) = 0
                End Try


                ' deltaH is recomputed because the left branch may have shortened it to the left
                ' water level.
                deltaH = MyW.RES.EL(i - 1) - MyW.RES.EL(i)
                Try
                    delta = 0

                    ' Right side repeats the left calculation against the right water level toplR
                    ' and WpresR.
                    If MyW.RES.EL(i) < toplR Then
                        deltaH = Math.Min(deltaH, toplR - MyW.RES.EL(i))
                        deltaW = MyW.WpresR(i - 1, MyN)

                        If MyW.RES.EL(i - 1) > toplR Then deltaW = 0
                        delta = (MyW.WpresR(i, MyN) - deltaW) / gammaW
                        delta = Math.Abs(delta + MyW.RES.EL(i) - Math.Min(MyW.RES.EL(i - 1), toplR))

                        MyW.iHydR(i, MyN) = delta / deltaH
                    Else
                        MyW.iHydR(i, MyN) = 0
                    End If
                Catch ex As Exception
                    MyW.iHydR(i, MyN) = 0
                End Try



            Next

            ' Walks down from the top and stops at the first point below the left water level, so
            ' at most one left element is changed. The bound comes from iHydR, so iHydL needs at
            ' least as many rows.
            For i = 1 To MyW.iHydR.GetUpperBound(0) - 1
                If MyW.RES.EL(i) < toplL Then

                    ' If the topmost submerged gradient exceeds the one below, it is replaced by
                    ' the lower value, but only when SpLJ and SpLI at that point share the same
                    ' SoilIndex for this stage.
                    If MyW.iHydL(i, MyN) > MyW.iHydL(i + 1, MyN) Then
                        ' When the soil indices differ the higher gradient is kept; either way the
                        ' loop ends here.
                        If MyW.SpLJ(i).SoilIndex(MyN) = MyW.SpLI(i).SoilIndex(MyN) Then
                            MyW.iHydL(i, MyN) = MyW.iHydL(i + 1, MyN)
                            Exit For
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If

                End If

            Next

            ' Same single adjustment for the right side, using SpRJ/SpRI and toplR; any exception
            ' in either pass is swallowed and leaves earlier results in place.
            For i = 1 To MyW.iHydR.GetUpperBound(0) - 1
                If MyW.RES.EL(i) < toplR Then

                    If MyW.iHydR(i, MyN) > MyW.iHydR(i + 1, MyN) Then
                        If MyW.SpRJ(i).SoilIndex(MyN) = MyW.SpRI(i).SoilIndex(MyN) Then
                            MyW.iHydR(i, MyN) = MyW.iHydR(i + 1, MyN)
                            Exit For
                        Else
                            Exit For
                        End If
                    Else
                        Exit For
                    End If

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

End Module
