' Works out how strip surcharges acting on a retaining wall add to its overturning and sliding
' totals, and computes concrete capacities for the heel and toe slabs. It also builds a per-stage
' summary table of the wall's results and sums base adhesion divided by the tangent of interface
' friction. Calc_RT_WallStripLoads_Mx walks a surcharge list, gets load factors for each load, and
' hands each load to Calc_RT_WallStripLoad_Mx. That method adds onto the variable-load or
' permanent-load totals, which the caller owns and must zero beforehand. The two cACotPHI
' functions use the same segment averaging, one over the base segments of every wall line and one
' over a single line.
Imports HelixPile.Mod_Math

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Loops over the surcharges active at stage MyN and routes each one to the variable (LL) or
    ''' permanent (LP) set of ByRef totals. The totals are added to and never reset here.
    ''' </summary>
    Public Sub Calc_RT_WallStripLoads_Mx(ByRef MyN As Integer, ByRef L As List(Of Surcharge), ByRef R As RT_Wall, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr_LL As Double, ByRef Mres_LL As Double, ByRef FxDR_LL As Double, ByRef FXres_LL As Double, ByRef DR_Side As Double, ByRef FZdown_LL As Double, ByRef FZup_LL As Double, ByRef Mdr_LP As Double, ByRef Mres_LP As Double, ByRef FxDR_LP As Double, ByRef FXres_LP As Double, ByRef FZdown_LP As Double, ByRef FZup_LP As Double, ByRef SC As MOD_SoilCodes.SoilCodeCase)
        If L.Count = 0 Then Exit Sub
        Try
            Dim Index1 As Integer
            Dim LF As Double
            Dim LFV As Double
            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = False Then Continue For
                ' LF and LFV come back set for this surcharge's load type under soil code case SC.
                ' LF later scales driving effects and LFV scales resisting effects.
                MOD_SoilCodes.SetSoilCaseLoadFactors(L(i).Type, SC, LF, LFV, False, False)
                If LoadType.IsPermanent(L(i).Type) = False Then
                    'get wall effects
                    Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, LF, LFV)
                Else 'it is a permanent load
                    Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, LF, LFV)
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop, but contributions already added by earlier surcharges
            ' stay in the totals.
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Adds one surcharge's moment about elevation Yc and its horizontal force into the caller's
    ''' totals. A moment goes into either the resisting or the driving total, never both.
    ''' </summary>
    Public Sub Calc_RT_WallStripLoad_Mx(ByRef MyN As Integer, ByRef L As Surcharge, ByRef R As RT_Wall, ByRef ST As Stage, ByRef Xc As Double, ByRef Yc As Double, ByRef Mdr As Double, ByRef Mres As Double, ByRef FxDR As Double, ByRef FXres As Double, ByRef DR_Side As Double, ByRef FZdown As Double, ByRef FZup As Double, ByRef LF As Double, ByRef LFV As Double)
        Dim Q As Double
        Dim xL As Double
        Dim xR As Double
        Dim M As Double
        Dim F As Double
        Dim b As Double
        Dim DeltaLoad As Double
        Dim V As Double
        Dim RVal As Double
        Dim DrivingForce As Double
        Try


            If L.IsActive(MyN) = False Then Exit Sub
            If L.IsOnWall = False Then Exit Sub

            ' The load spans the elevations z(0) to z(1), and Q is the trapezoid area under the
            ' end pressures Qx. For example, z = 5 and 2 with Qx = 10 and 20 gives DeltaLoad = 3
            ' and Q = 3 × 15 = 45.
            DeltaLoad = Math.Abs(L.z(0, MyN) - L.z(1, MyN))
            Q = DeltaLoad * (L.Qx(0, MyN) + L.Qx(1, MyN)) * 0.5
            ' A zero resultant leaves every total unchanged.
            If Q = 0 Then Exit Sub
            b = Math.Abs(L.z(0, MyN) - L.z(1, MyN))
            xL = L.Qx(0, MyN)
            xR = L.Qx(1, MyN)
            RVal = TrapezoidRight_Center(b, xL, xR)
            ' RVal is applied as a distance from z(0) toward z(1), so F is the elevation of the
            ' resultant. In the example z(0) is above z(1), so F = 5 − RVal.
            If L.z(0, MyN) > L.z(1, MyN) Then
                F = L.z(0, MyN) - RVal
            Else
                F = L.z(0, MyN) + RVal
            End If
            V = Q
            ' The lever arm is the resultant's height above Yc, and DR_Side flips the sign for the
            ' wall's driving side. A non-negative moment is resisting and is factored by LFV,
            ' while a negative one is driving and is factored by LF.
            M = (F - Yc) * Q * DR_Side
            If M >= 0 Then
                'it is a resisting force
                Mres = Mres + Math.Abs(M) * LFV
            Else
                Mdr = Mdr + Math.Abs(M) * LF
            End If
            ' Only the positive part of each product is kept. With DR_Side = 1, Q = 45 and LFV =
            ' 1, FXres gains 45 and FxDR gains nothing, assuming LF ≥ 0.
            DrivingForce = Math.Max(DR_Side * Q * LFV, 0)
            FXres = FXres + Math.Abs(DrivingForce)
            DrivingForce = Math.Max(-1 * DR_Side * Q * LF, 0)
            FxDR = FxDR + Math.Abs(DrivingForce)

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Computes allowable shear and moment capacities for the heel and toe at stage MyN. Each
    ''' nominal capacity is divided by FS. Shear capacity comes from Vconc_Cap_Slab only when the
    ''' concrete code uses deep shear codes.
    ''' </summary>
    Public Sub Calc_RT_Wall_HeelToeCap(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef FS As Double, ByRef DR_Side As Integer, ByRef MyU As Integer, ByVal OptionIncludeAxial As Boolean, ByRef CC As MOD_ConcreteCode.ConcreteCode, ByRef DS As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)
        Dim Mn As Double
        Dim MyS As ConcreteSection
        Dim Be As Double
        Dim MCap As Double
        Dim MC As Concrete_Check
        Dim BL(0) As BeamLoad
        Dim BC(0) As Concrete_Check
        Dim Vu As Double
        Dim IncludeAxial As Boolean
        ' Lining walls are skipped unless their GeneralType is 3.
        If R.Type = Enums.enumWallSection.LiningWall And R.GeneralType <> 3 Then Exit Sub
        MyS = New ConcreteSection(0)
        Be = CC.Fv
        Dim SlabParam As Double
        Dim AxialLoad As Double
        If R.UseHeel = True Then
            ' The returned section also sets SlabParam, AxialLoad and IncludeAxial. IncludeAxial
            ' then decides whether Mn_Conc_Rect accounts for axial load.
            MyS = R.ReturnHeelSlabSection(P3.GeneralInfo, DR_Side, P3, SlabParam, AxialLoad, IncludeAxial)
            BL(0).Mx = R.Mheel(MyN)
            BL(0).Vx = R.Vheel(MyN)
            If CC.UseDeepShearCodes = True Then
                ' The stored heel shear is multiplied by FS to get the factored shear passed to
                ' Vconc_Cap_Slab. The capacity is then divided by FS to bring it back to an
                ' allowable value.
                Vu = BL(0).Vx * FS
                MC.VcapX = Vconc_Cap_Slab(MyS, Vu, DS.ProjectInfo) / FS
            End If
            R.VcapHeel(MyN) = MC.VcapX
            ' The nominal moment uses the Fb of the concrete code selected by DS.ConcCodeIndex,
            ' not CC.
            Mn = Mn_Conc_Rect(MyS, IncludeAxial, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
            R.McapHeel(MyN) = (Mn / FS)
        End If
        ' The toe capacities are cleared first, so a wall without a toe reports zero for this
        ' stage.
        R.MCapToe(MyN) = Nothing
        R.VcapToe(MyN) = Nothing
        If R.UseToe = True Then
            MyS = R.ReturnToeSlabSection(P3.GeneralInfo, DR_Side, P3, SlabParam, AxialLoad, IncludeAxial)
            BL(0).Mx = R.Mtoe(MyN)
            BL(0).Vx = R.Vtoe(MyN)
            MC.Lx = 1.0#
            MC.Ly = 1.0#
            BC(0).Lx = 1.0#
            If CC.UseDeepShearCodes = True Then
                Vu = BL(0).Vx * FS
                MC.VcapX = Vconc_Cap_Slab(MyS, Vu, DS.ProjectInfo) / FS
            End If
            R.VcapToe(MyN) = MC.VcapX
            MCap = Mn_Conc_Rect(MyS, IncludeAxial, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
            MCap = MCap * (1.0# / FS)
            R.MCapToe(MyN) = MCap
        End If

    End Sub

    ''' <summary>
    ''' Fills S with 32 rows per stage column: names, factors of safety, moments, forces and bearing
    ''' factors. The number of columns is taken from the upper bound of R.Mres, so ST must hold at
    ''' least that many stages.
    ''' </summary>
    Public Sub GenerateSummaryTable_RT_Wall(ByRef R As RT_Wall, ByRef S As String(,), ByRef ST As List(Of Stage), ByRef MyI As ProjectInformation)
        Try

            Dim j As Integer
            Dim M As Integer

            M = R.Mres.GetUpperBound(0)

            ' ReDim throws away any earlier contents of S. Each rounded number is stored as text.
            ReDim S(31, M)

            For j = 0 To M
                S(0, j) = ST(j).Name
                ' Factors of safety and bearing factors are rounded to 3 decimals, moments to
                ' MyI.RoundM and forces to MyI.RoundF.
                S(1, j) = Math.Round(ST(j).ToeFSrot, 3)
                S(2, j) = Math.Round(ST(j).ToeFSpas, 3)
                S(3, j) = Math.Round(ST(j).FS_Bearing, 3)
                S(4, j) = Math.Round(R.Mres(j), MyI.RoundM)
                S(5, j) = Math.Round(R.Mdr(j), MyI.RoundM)
                ' The resisting horizontal force shown includes base shear, which is also listed
                ' on its own in row 27.
                S(6, j) = Math.Round(R.FXres(j) + R.BaseShear(j), MyI.RoundF)
                S(7, j) = Math.Round(R.FXdr(j), MyI.RoundF)
                S(8, j) = Math.Round(R.Nrbase(j), MyI.RoundF)
                S(9, j) = Math.Round(R.Qmax(j), MyI.RoundF)
                S(10, j) = Math.Round(R.QbaseMax(j), MyI.RoundF)
                S(11, j) = Math.Round(R.Nrbase_FU(j), MyI.RoundF)
                S(12, j) = Math.Round(R.Qmax_FU(j), MyI.RoundF)
                S(13, j) = Math.Round(R.Nc(j), 3)
                S(14, j) = Math.Round(R.Nq(j), 3)
                S(15, j) = Math.Round(R.Ng(j), 3)
                S(16, j) = Math.Round(R.Fcs(j), 3)
                S(17, j) = Math.Round(R.Fqs(j), 3)
                S(18, j) = Math.Round(R.Fgs(j), 3)
                S(19, j) = Math.Round(R.Fcd(j), 3)
                S(20, j) = Math.Round(R.Fqd(j), 3)
                S(21, j) = Math.Round(R.Fgd(j), 3)
                S(22, j) = Math.Round(R.Fci(j), 3)
                S(23, j) = Math.Round(R.Fqi(j), 3)
                S(24, j) = Math.Round(R.Fgi(j), 3)
                ' The wall weight is a single value, so it repeats in every stage column.
                S(25, j) = Math.Round(R.Wwall, MyI.RoundF)
                S(26, j) = Math.Round(R.Wsoil(j), MyI.RoundF)
                S(27, j) = Math.Round(R.BaseShear(j), MyI.RoundF)
                If R.UseHeel = True Then
                    S(28, j) = Math.Round(R.Mheel(j), MyI.RoundM)
                    S(29, j) = Math.Round(R.Vheel(j), MyI.RoundF)
                Else
                    ' Walls without a heel or shear key show N/A in those rows.
                    S(28, j) = "N/A"
                    S(29, j) = "N/A"
                End If
                If R.UseKey = True Then
                    S(30, j) = Math.Round(R.FXres_Key(j), MyI.RoundF)
                Else
                    S(30, j) = "N/A"
                End If
                S(31, j) = Math.Round(R.FXres_SUP(j), MyI.RoundF)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Returns the cA *CotPHI of the wall
    ''' </summary>
    ''' <param name="MyN">The stage number</param>
    ''' <param name="R">The wall object</param>
    ''' <param name="ST">The stage object</param>
    ''' <param name="FromNormalStress">If true, refers to overburden (from overturning moments), if false, just uses given interface properties</param>
    Public Function Calc_RT_Wall_cACotPHI(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByVal FromNormalStress As Boolean, ByRef MyW As WallInstance, ByRef MyXML As MyXML_Result) As Double
        ' The total sums width × adhesion × adhesion fraction ÷ tan(friction) over base segments
        ' flagged IsAtBot. For example, width 2, Cai 10, AdhPerX 0.5 and Fri of 30° in radians
        ' give 2 × 10 × 0.5 ÷ 0.577 ≈ 17.3.
        Dim j As Integer
        Dim b As Integer
        Dim M As Integer
        Dim n As Integer
        Dim al As Double
        Dim Fri As Double
        Dim cACotPHI_Total As Double
        Dim AdhPerX As Double
        Dim FRperX As Double
        Dim width As Double
        Dim dX As Double
        Dim cACotPHI As Double, FRFin As Double
        Dim Cai As Double
        ' The result is set only after a loop finishes, so any exception returns 0 rather than a
        ' partial sum.
        Calc_RT_Wall_cACotPHI = 0
        ' The wall instance gives its percentages as 0–100, and these turn them into fractions.
        AdhPerX = MyW.adhesionPer / 100
        FRperX = MyW.BaseDeltaPercent / 100

        ' For gabion walls both fractions are scaled by WidthH / SpaceH.
        If R.GeneralType = BaseConcreteWall.enumWallSection.GabionWall Then
            AdhPerX *= R.WidthH / R.SpaceH
            FRperX *= R.WidthH / R.SpaceH
        End If

        MyXML.Add_SimpleText("Integrate base adhesion divided by tangent of interface friction over base of wall")

        ' Without user points each segment's horizontal projection is used as its width. With user
        ' points the true segment length dX is used instead.
        If R.useUserPTS = False Then
            Try
                M = R.RL.GetUpperBound(0)

                For b = 0 To M
                    If R.RL(b).xp Is Nothing = False Then
                        If R.RL(b).IsAtBot Is Nothing = False Then

                            For j = 0 To R.RL(b).xp.GetUpperBound(0) - 1
                                If R.RL(b).IsAtBot(j) = True Then
                                    ' Segment j runs from node j to node j+1. Adhesion and
                                    ' friction are averaged from the ci/fri values at node j and
                                    ' the cj/frj values at node j+1.
                                    width = Math.Abs(R.RL(b).xp(j) - R.RL(b).xp(j + 1))
                                    Cai = 0.5 * (R.RL(b).ci(j) + R.RL(b).cj(j + 1))
                                    Fri = 0.5 * (R.RL(b).fri(j) + R.RL(b).frj(j + 1))

                                    ' Fri is passed to Math.Tan, so it is in radians after
                                    ' scaling.
                                    Fri = Fri * FRperX
                                    cACotPHI = 0
                                    ' A segment with non-positive friction adds nothing, which
                                    ' also avoids dividing by tan(0).
                                    If Fri > 0 Then
                                        If FromNormalStress = True Then
                                            ' Under FromNormalStress a segment counts only when
                                            ' the stage-MyN stress st is positive at both of its
                                            ' nodes.
                                            If R.RL(b).st(j, MyN) > 0 And R.RL(b).st(j + 1, MyN) > 0 Then
                                                cACotPHI = (width * Cai * AdhPerX) / Math.Tan(Fri)
                                            End If
                                        Else
                                            cACotPHI = (width * Cai * AdhPerX) / Math.Tan(Fri)
                                        End If
                                        cACotPHI_Total += cACotPHI
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                Calc_RT_Wall_cACotPHI = cACotPHI_Total
            Catch ex As Exception

            End Try
        Else
            Try
                M = R.RL.GetUpperBound(0)

                For b = 0 To M
                    If R.RL(b).xp Is Nothing = False Then
                        If R.RL(b).IsAtBot Is Nothing = False Then
                            n = R.RL(b).xp.GetUpperBound(0) - 1
                            al = Math.Abs(Math.Cos(FindAnglefromX(R.RL(b).xp(n), R.RL(b).yp(n), R.RL(b).xp(0), R.RL(b).yp(0))))

                            For j = 0 To R.RL(b).xp.GetUpperBound(0) - 1
                                If R.RL(b).IsAtBot(j) = True Then
                                    Cai = 0.5 * (R.RL(b).ci(j) + R.RL(b).cj(j + 1))


                                    Fri = 0.5 * (R.RL(b).fri(j) + R.RL(b).frj(j + 1))
                                    Fri = Fri * FRperX
                                    ' The segment's true length from both coordinates, so a sloped
                                    ' base uses its full length.
                                    dX = Math.Abs(Math.Sqrt((R.RL(b).xp(j) - R.RL(b).xp(j + 1)) ^ 2 + (R.RL(b).yp(j) - R.RL(b).yp(j + 1)) ^ 2))

                                    cACotPHI = 0
                                    If Fri > 0 Then
                                        If FromNormalStress = True Then
                                            If R.RL(b).st(j, MyN) > 0 And R.RL(b).st(j + 1, MyN) > 0 Then
                                                cACotPHI = (dX * Cai * AdhPerX) / Math.Tan(Fri)
                                            End If
                                        Else
                                            cACotPHI = (dX * Cai * AdhPerX) / Math.Tan(Fri)
                                        End If

                                        cACotPHI_Total += cACotPHI
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
                Calc_RT_Wall_cACotPHI = cACotPHI_Total
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Same segment sum over every segment of one line, with no IsAtBot filter and always using
    ''' horizontal width. cPER and FRper are used as given, so the caller passes fractions rather
    ''' than percentages.
    ''' </summary>
    Public Function Calc_RT_Line_cACotPHI(ByRef MyN As Integer, ByRef R As RT_Line, ByRef ST As Stage, ByVal FromNormalStress As Boolean, ByRef MyW As WallInstance, ByRef cPER As Double, ByRef FRper As Double) As Double
        Dim j As Integer
        Dim Fri As Double
        Dim cACotPHI_Total As Double
        Dim width As Double
        Dim dX As Double
        Dim cACotPHI As Double, FRFin As Double
        Dim Cai As Double
        Calc_RT_Line_cACotPHI = 0
        Try


            If R.xp Is Nothing = False Then


                For j = 0 To R.xp.GetUpperBound(0) - 1
                    Cai = 0.5 * (R.ci(j) + R.cj(j + 1))
                    Fri = 0.5 * (R.fri(j) + R.frj(j + 1))

                    ' The scaled friction is used in radians, and zero or negative values skip the
                    ' segment.
                    Fri = Fri * FRper
                    width = Math.Abs(R.xp(j) - R.xp(j + 1))
                    cACotPHI = 0
                    If Fri > 0 Then
                        If FromNormalStress = True Then
                            If R.st(j, MyN) > 0 And R.st(j + 1, MyN) > 0 Then
                                cACotPHI = (width * Cai * cPER) / Math.Tan(Fri)
                            End If
                        Else
                            cACotPHI = (width * Cai * cPER) / Math.Tan(Fri)
                        End If
                        cACotPHI_Total += cACotPHI
                    End If
                Next
            End If

            ' A line with no points returns 0, and an exception also leaves 0.
            Calc_RT_Line_cACotPHI = cACotPHI_Total
        Catch ex As Exception

        End Try
    End Function


    End Module
