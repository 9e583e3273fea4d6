' Saves user beams and tolerance limits as delimited text and reads them back, with fields that
' depend on the file version. Converts wall inputs and per-stage wall results between unit
' systems. Computes hoop buckling factors of safety for circular, spring-supported design
' sections. CalculateBucklingHoop_DesignSection runs Calculate_MinFShoop for the base wall of each
' stage, then combines that stage's factor with those of the wall elements by taking the minimum.
' It then hands the stresses to HoopCheck_PassStressToCombinedRatios, so each stage's HoopMax and
' HoopMin must already be filled in.
Partial Module MOD_Walls

    ''' <summary>
    ''' Writes one record as Ztop, Zbot, E, [UserMatIndex, t], I, ERC1, ERC2, ending with a line
    ''' break. StringToUserBeam must read the fields in this same order.
    ''' </summary>
    Sub UserBeamToString(ByRef e As String, ByRef B As UserBeam, ByRef DIVS As String, ByRef MyVER As Double)
        e &= B.Ztop & DIVS
        e &= B.Zbot & DIVS
        e &= B.E & DIVS
        ' Files older than 8.148 have no material index or thickness, so these two fields are
        ' written only from that version on.
        If MyVER >= 8.148 Then
            e &= B.UserMatIndex & DIVS
            e &= B.t & DIVS
        End If
        e &= B.I & DIVS
        e &= B.ERC1 & DIVS
        e &= B.ERC2 & vbNewLine
    End Sub
    ''' <summary>
    ''' Parses one record written by UserBeamToString, starting at character nST, and returns the
    ''' position just past the record's line break so the caller can read the next record.
    ''' </summary>
    Function StringToUserBeam(ByRef e As String, nST As Integer, ByRef B As UserBeam, MyVer As Double, ByRef DIVS As String) As Integer

        Dim L1 As Integer = e.Length - 1
        Dim n1 As Integer = nST
        Dim a As String

        a = GetTextToChar(e, n1, L1, DIVS, True)
        ' The cursor skips the token plus one delimiter character, so DIVS is expected to be a
        ' single character.
        B.Ztop = CDbl(a) : n1 += a.Length + 1
        a = GetTextToChar(e, n1, L1, DIVS, True)
        B.Zbot = CDbl(a) : n1 += a.Length + 1
        a = GetTextToChar(e, n1, L1, DIVS, True)
        B.E = CDbl(a) : n1 += a.Length + 1
        If MyVer <= 8.081 Then B.UserMatIndex = 0
        If MyVer >= 8.148 Then
            a = GetTextToChar(e, n1, L1, DIVS, True)
            ' A negative stored index is clamped to 0.
            B.UserMatIndex = CInt(a) : B.UserMatIndex = Math.Max(B.UserMatIndex, 0) : n1 += a.Length + 1
            a = GetTextToChar(e, n1, L1, DIVS, True)
            B.t = CDbl(a) : n1 += a.Length + 1
        Else
            ' Older records have no material index or thickness, so both are zeroed rather than
            ' left from earlier contents of B.
            B.UserMatIndex = 0 : B.t = 0
        End If
        a = GetTextToChar(e, n1, L1, DIVS, True)
        B.I = CDbl(a) : n1 += a.Length + 1
        a = GetTextToChar(e, n1, L1, DIVS, True)
        B.ERC1 = CInt(a) : n1 += a.Length + 1
        a = GetTextToChar(e, n1, L1, vbNewLine, True)
        ' The final token ends at vbNewLine, which is two characters (CR LF), hence the +2.
        B.ERC2 = CInt(a) : n1 += a.Length + 2
        StringToUserBeam = n1

    End Function


    ''' <summary>
    ''' Converts every wall in the array in turn; rounding is applied per wall according to DoRound.
    ''' </summary>
    Sub ModifyUnits_Wall(ByRef MyW() As Wall, ByRef U As UnitConversion, ByVal DoRound As Boolean, ByRef DS As DesignSection)
        Dim c As Integer
        For c = 0 To MyW.GetUpperBound(0)
            Call ModifyUnits_OneWall(MyW(c), U, DoRound)
        Next
    End Sub
    ''' <summary>
    ''' Multiplies each field by the factor for its kind of quantity: lengths by U.L, strengths by
    ''' U.fc, moduli by U.E, deflection-scale offsets by U.Dx. Nested objects are converted
    ''' afterwards.
    ''' </summary>
    Sub ModifyUnits_OneWall(ByRef MyW As Wall, ByRef U As UnitConversion, ByVal DoRound As Boolean)
        Dim i As Integer

        '[Initial Wall Data]
        MyW.Lb *= U.L
        MyW.S *= U.L
        MyW.Sact *= U.L
        MyW.Spass *= U.L
        MyW.Swater *= U.L

        MyW.W *= U.L
        MyW.Fc *= U.fc
        MyW.FyRebar *= U.fc
        MyW.FySteel *= U.fc
        MyW.Esteel *= U.E
        MyW.Econc *= U.E
        MyW.PileOffset *= U.L
        MyW.ChannelOffset *= U.Dx
        ' Unit weights are force per volume, which is stress per length, hence U.S / U.L.
        MyW.gConc *= U.S / U.L
        MyW.gSteel *= U.S / U.L
        MyW.Secant_EmptyPile_Size *= U.L
        ' A permeability of zero or below is left as it is.
        If MyW.Permeability > 0 Then MyW.Permeability *= U.L

        ' If Lslabsection is Nothing, GetUpperBound throws and the catch skips the whole loop. The
        ' other Try blocks below guard arrays and objects the same way.
        Try
            For i = 0 To MyW.Lslabsection.GetUpperBound(0)
                MyW.Lslabsection(i) *= U.L
                If DoRound = True Then MyW.Lslabsection(i) = Math.Round(MyW.Lslabsection(i), U.rL)
            Next
        Catch ex As Exception
        End Try

        If DoRound = True Then

            'Complete
            MyW.Fc = Math.Round(MyW.Fc, U.rfc)
            MyW.Lb = Math.Round(MyW.Lb, U.rL)
            MyW.S = Math.Round(MyW.S, U.rL)
            MyW.Sact = Math.Round(MyW.Sact, U.rL)
            MyW.Spass = Math.Round(MyW.Spass, U.rL)
            MyW.Swater = Math.Round(MyW.Swater, U.rL)
            MyW.W = Math.Round(MyW.W, U.rL)
            MyW.FyRebar = Math.Round(MyW.FyRebar, U.rfc)
            MyW.FySteel = Math.Round(MyW.FySteel, U.rfc)
            MyW.Esteel = Math.Round(MyW.Esteel, U.rE)
            MyW.Econc = Math.Round(MyW.Econc, U.rE)
            ' Unit weights are always rounded to 4 decimals, whatever the unit system.
            MyW.gSteel = Math.Round(MyW.gSteel, 4)
            MyW.gConc = Math.Round(MyW.gConc, 4)
            MyW.PileOffset = Math.Round(MyW.PileOffset, U.rL)
            MyW.ChannelOffset = Math.Round(MyW.ChannelOffset, U.rDx)
            MyW.Secant_EmptyPile_Size = Math.Round(MyW.Secant_EmptyPile_Size, U.rL)


        End If


        Try
            For i = 0 To MyW.Diaphragm.GetUpperBound(0)
                MyW.Diaphragm(i).ModifyUnits(U, False)
            Next
        Catch ex As Exception
        End Try


        ' The beam and sheet pile data are converted without rounding, even when DoRound is True.
        ' The vinyl sheet and lagging settings do follow DoRound.
        Call ModifyUnits_SteelBeam(MyW.Beam, U, False)
        Call ModifyUnits_SheetPile(MyW.Sheet, U, False)
        Call ModifyUnits_SheetPile(MyW.CombinedSheet, U, False)
        Call CombinedSheetPileAddData_ModifyUnits(U, MyW.CombinedSheetData, False)
        MyW.MyVinylSheet.ModifyUnits(U, DoRound)
        Try
            MyW.Lag_Settings.ModifyUnits(U, DoRound)
        Catch ex As Exception
        End Try

        Try
            For i = 0 To MyW.UserBeams.GetUpperBound(0)
                MyW.UserBeams(i).E *= U.fc
                MyW.UserBeams(i).Zbot *= U.L
                MyW.UserBeams(i).Ztop *= U.L
                MyW.UserBeams(i).I *= U.I
                MyW.UserBeams(i).t *= U.L
            Next
        Catch ex As Exception
        End Try

        ' This check runs after conversion and rounding. For wall type 1 with equal spacings, all
        ' four spacings end up as exactly 1, whatever the unit system.
        If MyW.WallType = 1 AndAlso MyW.S = MyW.Sact And MyW.S = MyW.Spass Then
            MyW.S = 1
            MyW.Sact = 1
            MyW.Spass = 1
            MyW.Swater = 1
        End If

    End Sub
    ''' <summary>
    ''' Converts the results for stages 0 to nST inclusive and nodes 0 to W.Nd inclusive:
    ''' displacements by U.Dx, heights by U.L, moments by U.M, shears by U.F, and pressures and
    ''' spring values by U.S.
    ''' </summary>
    Sub ModifyUnits_WallResults(ByRef W As WallResults, ByVal nST As Integer, ByVal U As UnitConversion, ByVal DoRound As Boolean)
        Dim i, A As Integer
        For A = 0 To nST
            For i = 0 To W.Nd
                W.dx(i, A) *= U.Dx
                W.dz(i, A) *= U.Dx
                W.HTL(i, A) *= U.L
                W.HTR(i, A) *= U.L
                W.RES.M(i, A) *= U.M
                W.RES.MultL(i, A) *= U.M
                W.RES.MultR(i, A) *= U.M
                W.QpresI(i, A) *= U.S
                W.QpresJ(i, A) *= U.S
                W.SpLI(i).Sa(A) *= U.S
                W.SpLI(i).So(A) *= U.S
                W.SpLI(i).Sp(A) *= U.S
                W.SpLI(i).Sv(A) *= U.S
                W.SpLI(i).R(A) *= U.S
                W.SpLJ(i).Sa(A) *= U.S
                W.SpLJ(i).So(A) *= U.S
                W.SpLJ(i).Sp(A) *= U.S
                W.SpLJ(i).Sv(A) *= U.S
                W.SpLJ(i).R(A) *= U.S

                W.SpRI(i).Sa(A) *= U.S
                W.SpRI(i).So(A) *= U.S
                W.SpRI(i).Sp(A) *= U.S
                W.SpRI(i).Sv(A) *= U.S
                W.SpRI(i).R(A) *= U.S
                W.SpRJ(i).Sa(A) *= U.S
                W.SpRJ(i).So(A) *= U.S
                W.SpRJ(i).Sp(A) *= U.S
                W.SpRJ(i).Sv(A) *= U.S
                W.SpRJ(i).R(A) *= U.S
                W.SvL(i, A) *= U.S
                W.SvR(i, A) *= U.S
                W.SvTL(i, A) *= U.S
                W.SvTR(i, A) *= U.S
                W.TpresI(i, A) *= U.S
                W.TpresJ(i, A) *= U.S
                W.EQI(i, A) *= U.S
                W.EQJ(i, A) *= U.S
                W.RES.VI(i, A) *= U.F
                W.RES.VJ(i, A) *= U.F
                W.RES.VultL(i, A) *= U.F
                W.RES.VultR(i, A) *= U.F
                W.WpresL(i, A) *= U.S
                W.WpresR(i, A) *= U.S
            Next
        Next

    End Sub

    Sub CalculateBucklingHoop_DesignSection(ByRef DS As DesignSection, ByRef S As ScratchWriter, ByRef P3 As Project3D_Deep)
        Dim A, N As Integer

        ' Only circular sections with springs get a hoop check. Every other section has its
        ' results cleared to the "no hoop buckling" state in the Else branch.
        If DS.ShapeType = CONSTS_SECTIONSHAPE.CIRCULAR_SHAPE And DS.UseSprings Then
            ' The overall extremes start at 0, so HoopMaxALL never ends below 0 and HoopMinAll
            ' never above 0. If every stage has HoopMin = 5, HoopMinAll stays 0.
            DS.Staging(0).Wres.RES.HoopMaxALL = 0
            DS.Staging(0).Wres.RES.HoopMinAll = 0
            DS.Staging(0).Wres.RES.HoopMaxSigmaALL = 0
            DS.Staging(0).Wres.RES.HoopMinSigmaAll = 0
            For N = 0 To DS.GetNumberOfStages
                DS.Staging(0).S(N).HasFS_Buckling_Hoop = False
                DS.Staging(0).Wres.RES.HoopMinSigma(N) = 0
                DS.Staging(0).Wres.RES.HoopMaxSigma(N) = 0
                ' 100 is the default factor of safety when no check applies.
                DS.Staging(0).S(N).FS_BucklingHoop = 100

                '[Base Wall]
                If DS.Staging(0).S(N).SpringIsCalculated Then
                    If DS.Staging(0).S(N).BaseWallIsActive Then
                        Dim W As Wall = CType(DS.GetWallSection(0, P3), Wall)
                        ' Calculate_MinFShoop writes HasFS_Buckling_Hoop and FS_BucklingHoop on
                        ' this same stage object, so the wall element loop below combines with the
                        ' base wall's result.
                        Call Calculate_MinFShoop(W, S, N, DS.Staging(0).S(N), DS.Staging(0).Wres.RES.HoopMax(N), DS.Staging(0).Wres.RES.HoopMin(N), DS.Staging(0).Wres.RES.L, DS.Staging(0).Wres, DS.Staging(0).MyWall, P3)
                        DS.Staging(0).Wres.RES.HoopMaxALL = Math.Max(DS.Staging(0).Wres.RES.HoopMaxALL, DS.Staging(0).Wres.RES.HoopMax(N))
                        DS.Staging(0).Wres.RES.HoopMinAll = Math.Min(DS.Staging(0).Wres.RES.HoopMinAll, DS.Staging(0).Wres.RES.HoopMin(N))
                        DS.Staging(0).Wres.RES.HoopMaxSigmaALL = Math.Max(DS.Staging(0).Wres.RES.HoopMaxSigmaALL, DS.Staging(0).Wres.RES.HoopMaxSigma(N))
                        DS.Staging(0).Wres.RES.HoopMinSigmaAll = Math.Min(DS.Staging(0).Wres.RES.HoopMinSigmaAll, DS.Staging(0).Wres.RES.HoopMinSigma(N))

                    End If

                    '---WALL ELEMENTS 
                    If DS.WallElements.Count <> 0 Then
                        For A = 0 To DS.WallElements.Count - 1

                            ' Each active element computes its own hoop stresses. The stage factor
                            ' becomes the element's factor if none is set yet, otherwise the
                            ' smaller of the two, so the stage keeps the governing (lowest) value.
                            If DS.WallElements(A).IsActive(N) Then
                                Dim X1, X2 As Double
                                X1 = DS.WallElements(A).Top
                                X2 = DS.WallElements(A).Bottom
                                DS.WallElements(A).ComputeHoopStresses(N, P3.WallSections, S, DS.Staging(0).S(N), DS.Staging(0).MyWall, P3, DS.Staging(0).Wres)
                                If DS.WallElements(A).HasFS_Buckling_Hoop(N) Then
                                    If DS.Staging(0).S(N).HasFS_Buckling_Hoop Then
                                        DS.Staging(0).S(N).FS_BucklingHoop = Math.Min(DS.Staging(0).S(N).FS_BucklingHoop, DS.WallElements(A).FS_HoopBuck(N))
                                    Else
                                        DS.Staging(0).S(N).HasFS_Buckling_Hoop = True
                                        DS.Staging(0).S(N).FS_BucklingHoop = DS.WallElements(A).FS_HoopBuck(N)
                                    End If
                                End If
                            End If

                        Next A
                    End If
                End If
            Next N

            ' This runs once, after all stages, so it sees the final factors of safety and
            ' stresses.
            Call HoopCheck_PassStressToCombinedRatios(DS, P3)
        Else
            DS.Staging(0).Wres.RES.HoopMaxALL = 0
            DS.Staging(0).Wres.RES.HoopMinAll = 0
            DS.Staging(0).Wres.RES.HoopMaxSigmaALL = 0
            DS.Staging(0).Wres.RES.HoopMinSigmaAll = 0
            For N = 0 To DS.GetNumberOfStages
                DS.Staging(0).S(N).HasFS_Buckling_Hoop = False
                DS.Staging(0).S(N).FS_BucklingHoop = 100
                DS.Staging(0).Wres.RES.HoopMinSigma(N) = 0
                DS.Staging(0).Wres.RES.HoopMaxSigma(N) = 0
            Next


        End If


    End Sub
    Public Sub SetDefaultWallTolerances(ByRef C As ToleranceLimits, ByRef MyI As ProjectInformation)
        ' Defaults are tolerance type 0, a minimum of 3 and a percentage of 0.5.
        C.TOL_TYPE = 0
        C.TOL_MIN = 3
        C.TOL_PERCENT = 0.5
        If MyI.UnitSystem > 1 Then
            ' Unit systems above 1 rescale the minimum. For UnitSystem 2 both conversion factors
            ' are UnitConvert(1).Dx, so TOL_MIN becomes 10.
            C.TOL_MIN = 10 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
        End If
    End Sub
   
    Public Sub ModifyUnits_ToleranceLimits(ByRef C As ToleranceLimits, ByRef Utemp As UnitConversion, ByRef DoRound As Boolean)
        'go from meters to GENERAL
        C.TOL_MIN *= Utemp.Dx
        If DoRound = True Then C.TOL_MIN = Math.Round(C.TOL_MIN, Utemp.rDx)
    End Sub
    ''' <summary>
    ''' Returns the hoop buckling load as 95·E·Ix/r², where Ix is the second moment of a strip of
    ''' unit width, T³/12.
    ''' </summary>
    Function HOOP_Buckling_Load(ByVal E As Double, ByVal T As Double, ByVal r As Double, ByRef MyI As ProjectInformation) As Double

        Dim Ix As Double
        Ix = 0.08333333333333333 * T ^ 3
        ' E is scaled by 144 in unit system 1 and by ConvE otherwise, before use. For T = 1, r =
        ' 10 and a scaled E of 1, the result is 95·0.08333/100 ≈ 0.079.
        If MyI.UnitSystem = 1 Then E *= 144 Else E *= MyI.ConvE

        HOOP_Buckling_Load = 95.0# * E * Ix / r ^ 2
    End Function
    ''' <summary>
    ''' Computes the buckling capacity of a corrugated sheet ring. The effective length is the
    ''' diameter, and the curve is chosen by comparing it with a limiting length Lp.
    ''' </summary>
    Function Hoop_BucklingLoadAASHTO(ByVal E As Double, ByVal rx As Double, ByVal r As Double, ByRef MyI As ProjectInformation, ByRef FRdeg As Double, ByRef fy As Double, ByRef Aeffect As Double, ByRef Fu As Double) As Double

        'to AASHTO for the eefective length of the corrugated sheet
        Dim Kfactor As Double = 0.22
        ' K is 0.44 for an angle of 15 degrees or less and 0.22 above.
        If FRdeg <= 15 Then Kfactor = 0.44
        Dim L As Double = 2 * r * MyI.ConvLD
        Dim Lp As Double
        ' Example: rx = 1, K = 0.22, E = 29000, fy = 36 give Lp = (1/0.22)·sqrt(24·29000/36) ≈
        ' 632.
        Lp = (rx / Kfactor) * Math.Sqrt(24 * E / fy)
        If L < Lp Then
            Hoop_BucklingLoadAASHTO = fy - (Fu ^ 2) / (48 * E) * ((Kfactor * L / rx) ^ 2)
        Else
            ' With the numbers above and L = 700 (above Lp), the elastic branch gives
            ' 12·29000/(0.22·700)² ≈ 14.67, which is below fy and so is kept.
            Hoop_BucklingLoadAASHTO = 12 * E / (Kfactor * L / rx) ^ 2
        End If
        Hoop_BucklingLoadAASHTO = Math.Min(fy, Hoop_BucklingLoadAASHTO)
        ' The stress is turned into a force using the effective area, which the caller passes as
        ' the area times PercentEffective/100, and ConvFY.
        Hoop_BucklingLoadAASHTO *= Aeffect * MyI.ConvFY

    End Function
    ''' <summary>
    ''' Sets the stage's hoop buckling factor of safety and flag, and the stage's hoop stresses when
    ''' compression exists. HoopMax is passed by value and is only read.
    ''' </summary>
    Sub Calculate_MinFShoop(ByRef W As Wall, ByRef S As ScratchWriter, ByRef MyN As Integer, ByRef ST As Stage, ByVal HoopMax As Double, ByRef HoopMin As Double, ByRef MyL As Double, ByRef Wres As WallResults, ByRef Wi As WallInstance, ByRef P3 As Project3D_Deep)
        Dim BDG As Double
        Dim Ehoop As Double

        If S Is Nothing = False Then S.WriteMSG("*Examine hoop buckling")
        ' The thickness always comes from W.W. The call below only supplies Ehoop.
        Dim Tef As Double = W.W
        ' Only the modulus for the wall type is taken from the axisymmetric model here. Tef stays W.W.
        Call ReturnEffectiveWallAxisymThick(W, Ehoop, False, MyL, "", Wi, P3.GeneralInfo)
        If S Is Nothing = False Then S.WriteStageNumber(MyN, P3)
        If S Is Nothing = False Then S.WriteMSG("Effective hoop thickness with tolerances T= " & Math.Round(Tef, 3) & P3.GeneralInfo.UnitL)

        'Radius
        Dim r As Double
        ' The radius is the midpoint between the wall X and the first right surface X, measured
        ' from the first left surface X.
        r = (Wi.X + ST.SurfaceR(0).X) / 2 - ST.SurfaceL(0).X
        If W.WallType = WALLTYPES.Hoop_Towers = False Then
            ' A negative thickness is clamped to 0 so the cubic in HOOP_Buckling_Load cannot go
            ' negative.
            Tef = Math.Max(Tef, 0)
            BDG = HOOP_Buckling_Load(Ehoop, Tef, r, P3.GeneralInfo)
            ' Wall type 1 never gets a hoop factor of safety.
            If W.WallType = 1 Then
                ST.HasFS_Buckling_Hoop = False
            ElseIf HoopMin < 0 Then
                Dim FS_Buckling As Double
                ' Only negative HoopMin (compression) is checked. A zero or negative capacity
                ' gives a factor of 0 instead of a division.
                If BDG > 0 Then
                    FS_Buckling = BDG / Math.Abs(HoopMin)
                Else
                    FS_Buckling = 0
                End If
                ST.FS_BucklingHoop = FS_Buckling
                ST.HasFS_Buckling_Hoop = True
                ' Converts the general stress units to internal units: 1/ConvLD² in unit system 1,
                ' otherwise 1/ConvE.
                Dim CONVNGeneralToInternalStress As Double = 1
                If P3.GeneralInfo.UnitSystem = 1 Then
                    CONVNGeneralToInternalStress = 1 / (P3.GeneralInfo.ConvLD ^ 2)
                Else
                    CONVNGeneralToInternalStress = 1 / (P3.GeneralInfo.ConvE)
                End If
                ' Stresses are written only when the thickness is positive. Otherwise they keep
                ' the zeros set by the caller.
                If Tef > 0 Then
                    Wres.RES.HoopMaxSigma(MyN) = CONVNGeneralToInternalStress * HoopMax / Tef
                    Wres.RES.HoopMinSigma(MyN) = CONVNGeneralToInternalStress * HoopMin / Tef
                End If

            Else
                ' Without compression the stage gets the default factor of 100 and no flag, and
                ' its stresses are not written.
                ST.FS_BucklingHoop = 100
                ST.HasFS_Buckling_Hoop = False
            End If
        Else
            'hoops limited to the level of the system. 
            'a previous link--> we add the hoop check
            Dim BDG1 As Double = 100000000.0#
            Dim FS_BDG As Double
            ' The running minimum starts at 1000. If no node is in compression it stays 1000, and
            ' that value is used whenever HoopMin < 0.
            Dim FS_BDG1 As Double = 1000.0#
            Dim FS_Buckling As Double = 1000.0#
            Dim Frdegaasthin As Double
            For i As Integer = 0 To Wres.Nd
                ' The scan stops at the first node whose base wall is excluded for this stage.
                ' Later nodes are not examined.
                If Wres.RES.DoNotUseBaseWall(i, MyN) Then Exit For
                ' The friction angle at the node's J spring is converted to degrees to pick the
                ' AASHTO K factor.
                Frdegaasthin = DEG(Wres.SpLJ(i).Fr(MyN))
                BDG = Hoop_BucklingLoadAASHTO(W.CorrugatedSheet.E, W.CorrugatedSheet.rx, r, P3.GeneralInfo, Frdegaasthin, W.CorrugatedSheet.FySkin, W.CorrugatedSheet.A * W.CorrugatedSheet.PercentEffective / 100, W.CorrugatedSheet.Fu)
                ' Only a negative (compressive) HoopJ gives a ratio. For example, a capacity of
                ' 500 with HoopJ = −2 gives 250, which replaces 1000.
                If Math.Abs(Math.Min(Wres.RES.HoopJ(i, MyN), 0)) <> 0 Then
                    FS_BDG = BDG / Math.Abs(Math.Min(Wres.RES.HoopJ(i, MyN), 0))
                    If FS_BDG < FS_BDG1 Then
                        BDG1 = BDG
                        FS_BDG1 = FS_BDG
                    End If
                End If
            Next
            If HoopMin < 0 Then
                ST.FS_BucklingHoop = FS_BDG1
                ST.HasFS_Buckling_Hoop = True
                Dim CONVNGeneralToInternalStress As Double = 1
                If P3.GeneralInfo.UnitSystem = 1 Then
                    CONVNGeneralToInternalStress = 1 / (P3.GeneralInfo.ConvLD ^ 2)
                Else
                    CONVNGeneralToInternalStress = 1 / (P3.GeneralInfo.ConvE)
                End If
                If Tef > 0 Then
                    Wres.RES.HoopMaxSigma(MyN) = CONVNGeneralToInternalStress * HoopMax / Tef
                    Wres.RES.HoopMinSigma(MyN) = CONVNGeneralToInternalStress * HoopMin / Tef
                End If
            Else
                ST.FS_BucklingHoop = 100
                ST.HasFS_Buckling_Hoop = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes type, minimum and percentage on one line; StringToToleranceLimits reads them back in
    ''' this order.
    ''' </summary>
    Function ToleranceLimitsToString(ByRef C As ToleranceLimits, ByRef D As String, ByRef MyVER As Double) As String
        ToleranceLimitsToString = C.TOL_TYPE & D & C.TOL_MIN & D & C.TOL_PERCENT & vbNewLine
    End Function
    Sub StringToToleranceLimits(ByRef e As String, ByRef C As ToleranceLimits, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer, ByRef MyI As ProjectInformation)
        ' Files at version 10.013 or earlier have no tolerance line. Defaults are applied and no
        ' text is read.
        If MyVER <= 10.013 Then
            Call SetDefaultWallTolerances(C, MyI)
        Else
            C.TOL_TYPE = CInt(GetTextToCharNew(e, n, DIVS))
            C.TOL_MIN = CDbl(GetTextToCharNew(e, n, DIVS))
            C.TOL_PERCENT = CDbl(GetTextToCharNew(e, n, vbNewLine))
        End If
    End Sub
    ''' <summary>
    ''' Chooses a wall utilization factor for each stage and passes each active wall's hoop results
    ''' to the overload, which takes the results, stage, concrete code and factor.
    ''' </summary>
    Sub HoopCheck_PassStressToCombinedRatios(ByRef DS As DesignSection, ByRef p3 As Project3D_Deep)

        Dim A As Integer

        Dim DS_TempUserCode As New General_SoilCode
        Dim FS_WallUtilization As Double = 1.0
        Reset_SoilCode(DS_TempUserCode)
        ' The current user soil code is looked up once. Its stage-specific copy is then loaded
        ' into DS_TempUserCode for each stage.
        A = DS.Return_CurrentUserSoilCode
        For N As Integer = 0 To DS.GetNumberOfStages
            DS.Return_TempUserCode(N, A, DS_TempUserCode)
            FS_WallUtilization = 1.0
            ' The factor defaults to 1.0 and is replaced by the stage's own factor when UseWallFS
            ' is set.
            If DS.Staging(0).S(N).UseWallFS Then FS_WallUtilization = DS.Staging(0).S(N).FS_STR_Wall
            ' The soil code's wall factor overrides the stage factor in every stage whenever stage
            ' 0 has SoilCode_Use set.
            If DS.Staging(0).S(0).SoilCode_Use Then FS_WallUtilization = DS_TempUserCode.S(0).F_Wall

            ' Walls run from 0 to GetNumberOfWalls inclusive. Only walls whose base wall is active
            ' in stage N are passed on.
            For M As Integer = 0 To DS.GetNumberOfWalls
                If DS.BaseWallIsActive(M, N) Then
                    HoopCheck_PassStressToCombinedRatios(DS.Staging(M).Wres, N, ConcreteCodes(DS.ConcCodeIndex), FS_WallUtilization, DS.ProjectInfo, DS.Staging(M).MyWall.L, CType(DS.GetWallSection(M, p3), Wall), DS.Staging(M).MyWall)

                End If


            Next M
        Next N

    End Sub
End Module
