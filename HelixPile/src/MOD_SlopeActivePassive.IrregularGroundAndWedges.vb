' Calculates earth-pressure contributions on a wall from an irregular ground surface and from
' active wedges in soils whose strength depends on direction.
' AddVerticalStressesIrregularGround_DISTR walks the ground-surface points on one side of the
' wall. For each raised point it calls Fhorizontal_VSliceSoil_Rankine to integrate active pressure
' over a vertical soil slice, then spreads the result onto wall nodes through
' FH_act_SoilSpringTemp. For the wedges, ActiveSoilPressureWedgeDiscreteStrengthProf sweeps trial
' plane angles inside one layer's angle range and calls ActiveSoilPressureWedge, which uses
' CalculateCoulombCoefficient. The list-level functions keep the largest layer result, and the
' seismic one can subtract the static maximum. No state is shared between calls: results travel
' through ByRef arguments and return values.
Partial Module MOD_SlopeActivePassive

    Partial Public Class ActivePassivePressureCalculator
        ''' <summary> NOTE: Returns the vertical stresses at nodes for tension crack Irregular Ground (EL(0)=at Start is the top of the Node)
        ''' </summary>
        Public Sub AddVerticalStressesIrregularGround_DISTR(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef MySIDE As Integer,
                                               ByRef SVLI() As Double, ByRef SVLJ() As Double, ByRef THETArad As Double, ByRef DS As DesignSection, ByRef MyB As Boring,
                                               ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef GWT As GroundWaterStageData,
                                               SoilCase1 As Integer, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
            Dim iXs As Integer, iCount As Integer, i As Integer, iWL As Integer
            Dim FH_Act_Top As Double, FH_Act_Bot As Double, xTop As Double, yTOP As Double, DFV As Double
            Dim i_L As Integer
            Dim EL As Double, EL1 As Double, EL2 As Double, FHactTOP As Double, SV2 As Double, iFrom As Integer, i_wat As Integer
            ' ReDim without Preserve replaces the caller's arrays with zero-filled ones sized to
            ' the node count, so every call starts from zero rather than adding to earlier
            ' results.
            i_L = MyW.RES.EL.GetUpperBound(0)
            ReDim SVLI(i_L)
            ReDim SVLJ(i_L)
            ' THETArad is ByRef, so a zero or negative angle is also reset to 45 degrees in the
            ' caller's variable.
            If THETArad <= 0 Then THETArad = Math.PI / 4
            Select Case MySIDE
                Case -1
                    ' The left side starts from the last SurfaceL point and takes its x from the
                    ' wall result, while the right side starts from SurfaceR(0). In both cases the
                    ' walk then moves away from the wall.
                    iXs = ST.SurfaceL.GetUpperBound(0)
                    xTop = MyW.RES.x
                    yTOP = ST.SurfaceL(iXs).Y
                Case 1
                    iXs = ST.SurfaceR.GetUpperBound(0)
                    xTop = ST.SurfaceR(0).X
                    yTOP = ST.SurfaceR(0).Y
            End Select
            Dim dV() As Double, dYs() As Double, Svsoil() As Double, FH() As Double
            ' All four arrays are indexed by step count rather than by surface index. Slot 0 is
            ' the start point and keeps zero load, zero force and elevation yTOP.
            ReDim dV(iXs), dYs(iXs), Svsoil(iXs), FH(iXs)
            Dim kappa() As Double
            Dim MIN_VER_Ndiv As Integer
            ReDim kappa(iXs)
            iCount = 0
            dV(iCount) = 0
            dYs(iCount) = yTOP
            Svsoil(iCount) = 0
            FH(iCount) = 0
            ' At least 10 vertical sub-slices are used even for very small rises of the ground.
            MIN_VER_Ndiv = 10
            Dim VER_Ndiv As Integer
            Dim JWater As Integer
            Dim SV_IRREGJ As Double
            Select Case MySIDE
                Case -1
                    i = iXs - 1
                    Do While i >= 0
                        iCount += 1
                        ' Assigning the Double to an Integer rounds it to about one division per
                        ' 0.25 m. For example, a 4 m rise gives 16, while a 1 m rise gives 4 and
                        ' is then raised to 10.
                        VER_Ndiv = Math.Abs(ST.SurfaceL(i).Y - yTOP) / 0.25
                        VER_Ndiv = Math.Max(VER_Ndiv, MIN_VER_Ndiv)
                        ' Walking left from the wall, point i is reached at iCount = iXs - i, so
                        ' iCount 1 is the surface point next to the start.
                        dV(iCount) = xTop - ST.SurfaceL(i).X
                        ' Projects the horizontal offset onto the wall along the angle. For
                        ' example, with 45 degrees and dV = 2, the band ends 2 below yTOP, because
                        ' Tan gives 1.
                        dYs(iCount) = yTOP - dV(iCount) * Math.Tan(THETArad)
                        Dim dWL As Double = Water_EL(MyN, ST.SurfaceL(i).X, DS, iWL, DS.Staging(0).S(MyN))
                        Dim U As Double = Water_UatXYZ(MyN, DS, ST.SurfaceL(i).X, yTOP, MyW.RES.Y, DS.ProjectInfo)
                        ' Ground above yTOP adds vertical stress at yTOP under that point, plus a
                        ' Rankine slice force from yTOP up to the surface. kappa(iCount) is passed
                        ' in at 0 and comes back as the slice's average Ka.
                        If ST.SurfaceL(i).Y > yTOP Then
                            Svsoil(iCount) = SVE(P3.Slabs, MyN, ST.SurfaceL(i).X, yTOP, dWL, U,
                                                 MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                            FH(iCount) = Fhorizontal_VSliceSoil_Rankine(P3, ST, MyN, ST.SurfaceL(i).X, yTOP, ST.SurfaceL(i).Y,
                                                                              VER_Ndiv, GWT, MyB, MyWi, MySoils, tempUserCode, DS, False, MySIDE, SoilCase1, DS.UseCustomLineMode,
                                                                              FH_Act_Top, FH_Act_Bot, MyW, kappa(iCount))

                        Else
                            ' Ground below yTOP removes load instead: the vertical stress at the
                            ' wall x and the surface elevation is negated. FH and kappa stay 0
                            ' from the ReDim, so later distribution falls back to the spring's own
                            ' Rankine Ka.
                            Svsoil(iCount) = -SVE(P3.Slabs, MyN, xTop, ST.SurfaceL(i).Y, dWL, U, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)

                        End If
                        i -= 1
                    Loop
                    iCount = 0
                    ' The first band starts at the node nearest yTOP, clamped to 0 in case the
                    ' lookup returns a negative index.
                    iFrom = Find_iAtEL(MyW, dYs(iCount))
                    iFrom = Math.Max(iFrom, 0)
                    For iCount = 1 To iXs
                        ' Bands whose upper elevation is already at or below the active wall
                        ' bottom are skipped, so distribution stops at the end of the pile.
                        If dYs(iCount - 1) > ST.WallBottomActive Then   ' UNTIL THE END OF PILE
                            ' The lower band limit is clamped to the wall bottom, so a steep
                            ' projection never maps below the last active node.
                            i_wat = Find_iAtEL(MyW, Math.Max(dYs(iCount), ST.WallBottomActive))
                            ' DFV subtracts the previous band's DFV, not the previous FH. With FH
                            ' values 10, 25 and 30, DFV runs 10, 15 and 15.
                            DFV = FH(iCount) - SV_IRREGJ
                            If DFV <> 0 Then
                                Dim iNN As Integer
                                iNN = iFrom
                                SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpLJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                For JWater = iFrom + 1 To i_wat - 1
                                    iNN = JWater
                                    SVLI(iNN) += FH_act_SoilSpringTemp(MyW.SpLI(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                    SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpLJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                Next JWater
                                iNN = i_wat
                                SVLI(iNN) += FH_act_SoilSpringTemp(MyW.SpLI(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpLJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                ''added for irregular ground ''
                                If MyW.RES.EL(i_wat) > ST.WallBottomActive AndAlso i_wat < MyW.RES.EL.GetUpperBound(0) Then
                                    For iNN = i_wat + 1 To MyW.RES.EL.GetUpperBound(0)
                                        SVLI(iNN) += (Svsoil(iCount) - Svsoil(iCount - 1))
                                        SVLJ(iNN) += (Svsoil(iCount) - Svsoil(iCount - 1))
                                    Next iNN
                                End If '  FINE SE ESISTE QUALCOSA IN PROFONDITA'
                            End If  '   FINE SE IF DFV<>0
                            ' The next band starts at this band's bottom node, so that node can
                            ' receive shares from both bands.
                            iFrom = i_wat
                            ' SV_IRREGJ carries the previous DFV. It still updates when DFV is 0,
                            ' but bands below the wall bottom leave it untouched.
                            SV_IRREGJ = DFV
                        End If  ' FINE SE YS E' SOPRA FINE PALO
                    Next iCount
                    ' The left-side work is complete here, so the call returns without leaving the
                    ' Select.
                    Exit Sub
                Case 1
                    VER_Ndiv = MIN_VER_Ndiv
                    ' This mirrors the left-side loop, but indexes SurfaceR forward from 1 and
                    ' distributes through the right springs SpRI and SpRJ. The results still go
                    ' into SVLI and SVLJ.
                    For iCount = 1 To iXs
                        dV(iCount) = ST.SurfaceR(iCount).X - xTop
                        dYs(iCount) = yTOP - dV(iCount) * Math.Tan(THETArad)
                        Dim dWL As Double = Water_EL(MyN, ST.SurfaceR(iCount).X, DS, iWL, DS.Staging(0).S(MyN))
                        Dim U As Double = Water_UatXYZ(MyN, DS, ST.SurfaceR(iCount).X, yTOP, MyW.RES.Y, DS.ProjectInfo)
                        VER_Ndiv = Math.Abs(ST.SurfaceR(iCount).Y - yTOP) / 0.25
                        VER_Ndiv = Math.Max(VER_Ndiv, MIN_VER_Ndiv)
                        If ST.SurfaceR(iCount).Y > yTOP Then
                            Svsoil(iCount) = SVE(P3.Slabs, MyN, ST.SurfaceR(iCount).X, yTOP, dWL, U,
                                                 MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                            FH(iCount) = Fhorizontal_VSliceSoil_Rankine(P3, ST, MyN, ST.SurfaceR(iCount).X, yTOP, ST.SurfaceR(iCount).Y,
                                                                              VER_Ndiv, GWT, MyB, MyWi, MySoils, tempUserCode, DS, False, MySIDE, SoilCase1, DS.UseCustomLineMode, FH_Act_Top, FH_Act_Bot, MyW, kappa(iCount))
                        Else
                            Svsoil(iCount) = -SVE(P3.Slabs, MyN, xTop, ST.SurfaceR(iCount).Y, dWL, U, MyB, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, DS.UseCustomLineMode, tempUserCode, False, P3)
                        End If
                    Next iCount
                    iCount = 0
                    ' From here on, the band distribution is identical to the left side except for
                    ' the spring arrays used.
                    iFrom = Find_iAtEL(MyW, dYs(iCount))
                    iFrom = Math.Max(iFrom, 0)
                    For iCount = 1 To iXs
                        If dYs(iCount - 1) > ST.WallBottomActive Then  '      ' UNTIL THE END OF PILE
                            i_wat = Find_iAtEL(MyW, Math.Max(dYs(iCount), ST.WallBottomActive))
                            DFV = FH(iCount) - SV_IRREGJ
                            If DFV <> 0 Then
                                Dim iNN As Integer
                                iNN = iFrom
                                SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpRJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                For JWater = iFrom + 1 To i_wat - 1
                                    iNN = JWater
                                    SVLI(iNN) += FH_act_SoilSpringTemp(MyW.SpRI(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                    SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpRJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                Next JWater
                                iNN = i_wat
                                SVLI(iNN) += FH_act_SoilSpringTemp(MyW.SpRI(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                SVLJ(iNN) += FH_act_SoilSpringTemp(MyW.SpRJ(iNN), MyN, MyW.RES.EL(iNN), dYs(iCount - 1), dYs(iCount), DFV, Svsoil(iCount), kappa(iCount))
                                ''added for irregular ground ''
                                If MyW.RES.EL(i_wat) > ST.WallBottomActive AndAlso i_wat < MyW.RES.EL.GetUpperBound(0) Then
                                    For iNN = i_wat + 1 To MyW.RES.EL.GetUpperBound(0)
                                        SVLI(iNN) += (Svsoil(iCount) - Svsoil(iCount - 1))
                                        SVLJ(iNN) += (Svsoil(iCount) - Svsoil(iCount - 1))
                                    Next iNN
                                End If '  FINE SE ESISTE QUALCOSA IN PROFONDITA'
                            End If  '   FINE SE IF DFV<>0
                            iFrom = i_wat
                            SV_IRREGJ = DFV
                        End If  '   FINE SE YS(iCount-1) SOPRA FINE PALO
                    Next iCount
            End Select
        End Sub
        Function Fhorizontal_VSliceSoil_Rankine(ByRef P3 As Project3D_Deep, ByRef ST As Stage, ByVal MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double,
                            ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, ByVal MyB As Boring, ByRef MyWi As WallInstance, ByRef MySoils As List(Of Soil),
                            ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByVal AddWaterB As Boolean, ByVal DR_Side As Integer,
                            ByRef SoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef MyW As WallResults,
                        Optional ByRef KaAverage As Double = -1.0) As Double


            ' In custom line mode, the boring at xs is regenerated from the first layer line
            ' before any soil lookup. Later soil queries in the loop therefore read that
            ' equivalent profile.
            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)  ' NOTA: VIENE USATA SOLO LA PRIMA LAYER DELLE LINES...

            Dim Fh_Total As Double
            Dim ys1() As Double, TH() As Double, C() As Double, SVeff() As Double
            ReDim ys1(VER_Ndiv), TH(VER_Ndiv), C(VER_Ndiv), SVeff(VER_Ndiv)
            Dim i As Integer, j As Integer
            Dim DY As Double, YP As Double, SV As Double, FactorToKN As Double, deltaK As Double

            Dim KaARRAY() As Double, Q0() As Double, SU() As Double, Vk() As Double
            ReDim KaARRAY(VER_Ndiv), Q0(VER_Ndiv), SU(VER_Ndiv), Vk(VER_Ndiv)
            Dim KA1 As Double, KA2 As Double, qU As Double
            Dim delta As Double = 0.0
            Dim delta0 As Double

            ''added for washing asph wat ..
            Dim FwaterTot As Double
            Dim dV As Double = 0

            ' This converts cohesion to the stress unit used here: divide by 1000 by default and
            ' for unit system 1, or multiply by ConvC for unit system 2 and above.
            FactorToKN = 1000
            Select Case DS.ProjectInfo.UnitSystem
                Case 1
                    FactorToKN = 1000
                Case Is >= 2
                    FactorToKN = 1 / DS.ProjectInfo.ConvC
            End Select
            ''
            DY = (yt - ys) / VER_Ndiv
            Dim DWL As Double
            DWL = Water_EL(MyN, GWT, xs, MyWi.X, DS.Staging(0).S(MyN))
            ys1(0) = yt
            ' Samples VER_Ndiv + 1 points from the top yt down to ys. For example, with yt = 4, ys
            ' = 0 and 10 divisions, the points are 4.0, 3.6 and so on down to 0.0.
            For i = 0 To VER_Ndiv
                ys1(i) = yt - i * (yt - ys) / VER_Ndiv
                ' At each sampled point, the soil found there supplies friction (converted to
                ' radians), cohesion and v. Pore pressure and effective vertical stress are also
                ' evaluated at that point.
                Dim MSoil As Soil = SoilAt_XYZ(MyN, xs, ys1(i), ST, MyB, MyWi, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                TH(i) = MSoil.FR * Math.PI / 180
                C(i) = MSoil.c / FactorToKN
                Vk(i) = MSoil.v
                Q0(i) = Water_UatXYZ(MyN, GWT, MyWi, ST, ST, xs, ys1(i), 0.0, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, MyW, P3)
                SVeff(i) = SVE(P3.Slabs, MyN, xs, ys1(i), DWL, Q0(i), ST, MyB, MyWi, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, False, P3)
                deltaK = 0
                MOD_DeepCalculator.Return_WallFriction(TH(i), MyWi, Math.PI / 2, delta0, ST.UseWallFRA, MyWi.OptUseDifferentActiveDelta)
                SU(i) = deltaK
                Dim DeltaP As Double = 0
                ' Ka uses a vertical back face (pi/2), with both wall-friction arguments left at
                ' 0.
                KaARRAY(i) = Coulomb_Ka(TH(i), Math.PI / 2, DeltaP, deltaK, True, True)
            Next i

            FH_Total = 0
            Dim iFrom As Integer
            Dim iTo As Integer
            ' Trapezoidal integration over the sub-slices, using the active pressure at each
            ' sub-slice's top and bottom.
            For i = 0 To VER_Ndiv - 1
                iFrom = i
                iTo = i + 1
                ' Cohesion lowers the pressure, and the result is clamped at zero so tension never
                ' reduces the total. For example, with Ka 0.33, stress 30 and c 5, the pressure is
                ' 9.9 - 5.74 = 4.16.
                KA1 = Math.Max(KaARRAY(iFrom) * SVeff(iFrom) - 2 * C(iFrom) * Math.Sqrt(KaARRAY(iFrom)), 0)
                KA2 = Math.Max(KaARRAY(iTo) * SVeff(iTo) - 2 * C(iTo) * Math.Sqrt(KaARRAY(iTo)), 0)
                ' Pore pressure is added only when AddWaterB is set; the irregular-ground caller
                ' passes False.
                If AddWaterB Then
                    KA1 += Q0(iFrom)
                    KA2 += Q0(iTo)
                End If
                FwaterTot = DY * (KA1 + KA2) / 2
                SV = DY * (dV + dV) / 2
                deltaK = SV
                KA1 = KA1 + dV
                KA2 = KA2 + dV
                Fh_Total += FwaterTot + deltaK
                dV = dV
            Next i
            ' A negative KaAverage means the caller does not want it. Any value of zero or above
            ' is replaced by the average of the sampled Ka values.
            If KaAverage < 0 Then
            Else
                KaAverage = Array_FindAverage(KaARRAY, -1)
            End If

            Return Fh_Total

        End Function
        Private Function FH_act_SoilSpringTemp(ByRef S As SoilSpring, ByRef MyN As Integer, ByRef EL As Double, ByRef EL1 As Double, ByRef EL2 As Double,
                                          ByRef FHactTOP As Double, ByRef SV2 As Double, Optional ByRef KaAverage As Double = -1) As Double
            ' Ka defaults to the Rankine value from the spring's friction at stage MyN. A positive
            ' KaAverage from the slice calculation overrides it.
            Dim Ka As Double = Rankine_Ka(S.Fr(MyN), True)
            If KaAverage > 0 Then Ka = KaAverage
            Dim FH As Double
            ' EL1 is the band top and EL2 the band bottom. A zero or negative height leaves FH at
            ' 0, so an empty band adds nothing.
            Dim DeltaEL As Double = EL1 - EL2
            ' The load SV2 ramps linearly from 0 at EL1 to full at EL2, while the force term ramps
            ' from FHactTOP/(Ka*DeltaEL) at EL1 to 0 at EL2. For example, with EL1 = 10, EL2 = 8,
            ' EL = 9, SV2 = 20, FHactTOP = 10 and Ka = 0.5, the result is 10 + 5 = 15.
            If DeltaEL > 0 Then FH = SV2 * (EL1 - EL) / (DeltaEL) + FHactTOP * (EL - EL2) / (Ka * DeltaEL ^ 2)
            Return FH
        End Function

        Public Shared Function ActiveSoilPressureWedgeDiscreteStrengthProfs(ByRef L As List(Of StrengthAnisotropyLayer), ByRef DR_SIDE As Integer,
                                                                             ByRef delta As Double, ByRef deltaP As Double, ByRef deltaType As Integer,
                                                                             ByRef aSUR As Double, ByRef svt As Double, ByRef u As Double,
                                                                             ByRef adhFACTOR As Double, ByRef UseUndrained As Boolean, ByRef mc As Double, ByRef mSU As Double, ByRef mtanFR As Double, ByRef MyI As ProjectInformation) As Double
            '  NOTA:  --->  NON INCLUDE SUPERFICIAL FORCE E KOLTON
            ActiveSoilPressureWedgeDiscreteStrengthProfs = 0

            ' Keeps the largest result over all layers. Because the start is 0, layers that return
            ' -1 never win, and an empty list returns 0.
            For Each x2 In L
                ActiveSoilPressureWedgeDiscreteStrengthProfs = Math.Max(ActiveSoilPressureWedgeDiscreteStrengthProf(x2, DR_SIDE, UseUndrained,
                                    delta, deltaP, deltaType, aSUR, svt, u, adhFACTOR, mc, mSU, mtanFR, MyI), ActiveSoilPressureWedgeDiscreteStrengthProfs)
            Next
        End Function
        Public Shared Function ActiveSoilPressureWedgeDiscreteStrengthProf(ByRef o As StrengthAnisotropyLayer, ByRef DR_SIDE As Integer, ByRef UseUndrained As Boolean,
                                                                           ByRef deltaDEG As Double,
                                                                             ByRef deltaP As Double, ByRef deltaType As Integer,
                                                                             ByRef aSUR As Double, ByRef svt As Double, ByRef u As Double,
                                                                             ByRef adhFACTOR As Double, ByRef mc As Double, ByRef mSU As Double,
                                                                           ByRef mtanFR As Double, ByRef MyI As ProjectInformation) As Double
            ' 20310915 In this SUB just one piece of the OVERALL  STRENGTH ORLINES has to be treated
            ' NOTE:  --->  NON INCLUDE SUPERFICIAL FORCE AND KOLTON
            'NB SIN 2 profile not allowed in OBLIQUE ANALYSIS

            Dim FA As Double = 0
            ' Handles one layer of the strength profile. The layer counts only if the middle of
            ' its angle range points down and away on the correct side. The left side (DR_SIDE <=
            ' 0) needs sin < 0 and cos > 0, and the right side needs sin < 0 and cos < 0.
            Dim tempFR As Double, C1 As Double
            Dim DELTA_IS As Boolean
            Dim TH1 As Double = Mod_Math.RAD(o.angleMIN)
            Dim TH2 As Double = Mod_Math.RAD(o.angleMAX)
            ' For example, a range of 200 to 240 degrees has a middle of 220 degrees. That gives
            ' sin < 0 and cos < 0, so the layer applies to the right side.
            Dim thetanew As Double = (TH1 + TH2) / 2
            Dim TMP_ As Double

            DELTA_IS = False

            If DR_SIDE <= 0 Then
                If Math.Sin(thetanew) < 0 And Math.Cos(thetanew) > 0 Then
                    DELTA_IS = True
                ElseIf o.AppliesToPlus180 Then
                    thetanew += Math.PI
                    If Math.Sin(thetanew) < 0 And Math.Cos(thetanew) > 0 Then
                        DELTA_IS = True
                        TH1 += Math.PI
                        TH2 += Math.PI
                    End If
                End If

            ElseIf Math.Sin(thetanew) < 0 And Math.Cos(thetanew) < 0 Then
                DELTA_IS = True
            ElseIf o.AppliesToPlus180 Then
                thetanew += Math.PI
                If Math.Sin(thetanew) < 0 And Math.Cos(thetanew) < 0 Then
                    DELTA_IS = True
                    TH1 += Math.PI
                    TH2 += Math.PI
                End If
            End If

            If Not DELTA_IS Then
                ' -1 marks a layer that does not apply; the list-level functions discard it
                ' through their Max with 0.
                ActiveSoilPressureWedgeDiscreteStrengthProf = -1
                Exit Function
            End If

            tempFR = Mod_Math.RAD(o.FR)   ' in RAD
            C1 = o.c * MyI.ConvC
            ' Undrained strength uses zero friction and Su divided by mSU. Drained strength
            ' divides c by mc and reduces tan(FR) by mtanFR, but only when mtanFR is above 1. mc
            ' and mSU must therefore be non-zero on their paths.
            If UseUndrained Then
                tempFR = 0   ' 
                C1 = o.Su * MyI.ConvC / mSU
            Else
                C1 /= mc
                If mtanFR > 1.0 Then tempFR = Math.Atan(Math.Tan(tempFR) / mtanFR)  'DA USARE FR effettivo...
            End If
            ''
            '''''' up to now Delta = 0

            Dim Beta As Double
            Dim THETA As Double = 0.0
            'delta verificata....in adesivo per neutro cos o sin (th-90)=0..
            If deltaType > 0 Then
                ' deltaType 1 makes the interface angle a fraction deltaP of the design friction.
                ' Type 2 takes deltaDEG converted to radians, and any other value leaves it at 0.
                Select Case deltaType  ' (A Passive Delta is by the way always negative)
                    Case 1
                        'PER K PASSIVA....
                        THETA = tempFR * deltaP
                    Case 2
                        THETA = Mod_Math.RAD(deltaDEG)
                    Case Else

                End Select
            End If
            If DR_SIDE <= 0 Then
                ' Trial planes step by 1 degree across the range. Only planes at least about 2.9
                ' degrees below horizontal (sin < -0.05) on the wall's side are tried.
                For i1 As Double = Math.Min(TH1, TH2) To Math.Max(TH1, TH2) Step Mod_Math.RAD(1.0)
                    If Math.Cos(i1) > 0 And Math.Sin(i1) < -0.05 Then
                        ' Beta is the plane's inclination below horizontal; for example, a plane
                        ' at -30 degrees gives Beta = 30 degrees.
                        Beta = Math.Atan(Math.Abs(Math.Sin(i1) / Math.Cos(i1)))

                        ' By position, THETA fills the wedge's delta argument, aSUR its beta, and
                        ' the trial inclination Beta its theta. The largest force over all trial
                        ' planes is kept, and FA stays 0 if no plane qualifies.
                        FA = Math.Max(ActiveSoilPressureWedge(tempFR, THETA, aSUR, Beta, C1, svt, u, adhFACTOR, True, , True),
                                      FA)
                    End If  ' FINE CONTROLLO ORIENTAMENTO SUP
                Next  '  FINE i1
            Else
                For i2 As Double = Math.Min(TH1, TH2) To Math.Max(TH1, TH2) Step Mod_Math.RAD(1.0)
                    If Math.Cos(i2) < 0 And Math.Sin(i2) < -0.05 Then
                        Beta = Math.Atan(Math.Abs(Math.Sin(i2) / Math.Cos(i2)))

                        FA = Math.Max(ActiveSoilPressureWedge(tempFR, THETA, aSUR, Beta, C1, svt, u, adhFACTOR, True, , True),
                                      FA)
                    End If  ' FINE CONTROLLO ORIENTAMENTO SUP
                Next  '  FINE i2
            End If    ' FINE CONTROLLO SEGNO DR
            ' NB per mobilizzazione otteniamo lo stress ABSORBED from the soil reaction (horizontal)
            ActiveSoilPressureWedgeDiscreteStrengthProf = FA
        End Function


        ''' <summary> RETURNS the Total Active Thrust: Coulomb or Bell-Lancellotta (Bell 1919 Coulomb 1776) (SEE MethodEN1997 3.3.2)
        ''' </summary>''' <remarks> EN1997 3.3.3
        ''' SI NOTI CHE secondo NTS 3.3.3 (1) -- >TUTTE LE SPINTE PASSIVE DERIVANO DA ALFA,DELTA REALI
        ''' MA IL PROGRAMMA USA LA FORMULA SEGUENTE: COSICHE'
        ''' DELTAp PER Kpm
        ''' ma THETArad = ASIN(SIN(Delta)*SIN(Theta)/SIN(phi))... PER Kam
        ''' IN AGGIUNTA 'VEDI SEGUENTE
        ''' NB IN OUTPUT SonOK restituisce 0 SE NON VI SONO PROBLEMI
        ''' SonO< 0 SE VI ELEMENTI DEL TERRENO CON FI NON CORRETTO
        ''' SonoOK> 0 SE... VI SONO PROBLEMI SUL CALCOLO NELLE ITERAZIONI
        '''</remarks>
        Public Shared Function SeismicActiveSoilPressureWedgeDiscreteStrengthProfs(ByRef L As List(Of StrengthAnisotropyLayer), ByRef DR_SIDE As Integer,
                                                                         ByRef delta As Double, ByRef deltaP As Double, ByRef deltaType As Integer,
                                                                             ByRef aSUR As Double, ByRef svt As Double,
                                                                             ByRef u As Double, ByRef adhFACTOR As Double, ByRef UseUndrained As Boolean,
                                                                            ByRef mc As Double, ByRef mSU As Double, ByRef mtanFR As Double, ByRef MyI As ProjectInformation,
                                                                            ByRef ax As Double, ByRef ay As Double,
                                                                         ByVal SubtractStatic As Boolean) As Double
            '  NOTA:  --->  NON INCLUDE SUPERFICIAL FORCE E KOLTON

            SeismicActiveSoilPressureWedgeDiscreteStrengthProfs = 0
            ' Each layer's seismic result uses accelerations ax and ay, and the largest over the
            ' list is kept, starting from 0.
            For Each x2 In L
                SeismicActiveSoilPressureWedgeDiscreteStrengthProfs = Math.Max(SeismicSoilPressureWedgeDiscreteStrengthProf(x2, DR_SIDE, UseUndrained,
                                    delta, deltaP, deltaType, aSUR, svt, u, adhFACTOR, mc, mSU, mtanFR, MyI, ax, ay), SeismicActiveSoilPressureWedgeDiscreteStrengthProfs)
            Next

            'STATIC POST EARTHQUAKE PRESSURE TO BE SUBTRACTED...
            If SubtractStatic Then
                ' When asked, the largest static active force over the same layers is removed and
                ' the result is clamped at zero. For example, seismic 80 and static 50 give 30,
                ' while a static value of 90 gives 0.
                Dim Fa0 As Double = 0.0
                For Each x2 In L
                    Fa0 = Math.Max(ActiveSoilPressureWedgeDiscreteStrengthProf(x2, DR_SIDE, UseUndrained,
                                    delta, deltaP, deltaType, aSUR, svt, u, adhFACTOR, mc, mSU, mtanFR, MyI), Fa0)
                Next
                'A LOT OF SOIL COMPLEX SCHYZOPHRENY...The CORRECT way....
                SeismicActiveSoilPressureWedgeDiscreteStrengthProfs = Math.Max(SeismicActiveSoilPressureWedgeDiscreteStrengthProfs - Fa0, 0.0)
            End If


        End Function

        ''' <summary> Returns the active earth pressure in degrees (through Q trial process) in Direction DR_SIDE (Phi=Teta for obvious symmetry)
        ''' ERESULTS= 1 --> Failure
        ''' =0 --> NO FAILURE...
        '''</summary>
        Public Shared Function ActiveSoilPressureWedge(ByVal phi As Double,
                                                     ByVal delta As Double,
                                                     ByVal beta As Double,
                                                     ByVal theta As Double,
                                                     ByVal c As Double,
                                                     ByVal svt As Double,
                                                     ByVal u As Double,
                                                     ByRef adhFactor As Double,
                                                     ByVal IsRAD As Boolean,
                                                     Optional ByVal alpha As Double = 0.0,
                                                     Optional ByVal ToHorizontal As Boolean = True) As Double


            ' ANGLES in RAD ONLY, as for SP 197/2023 the formula is here implemented so that SIN(theta) must be > from zero STRICTLY! (IF SIN(theta)=0 Then Ka must be infinite
            Dim RphiRad As Double = ToRadians(phi, IsRAD)
            ' ToRadians is given IsRAD, so each angle arrives either already in radians or in
            ' degrees.
            Dim RdeltaRad As Double = ToRadians(delta, IsRAD)
            Dim RbetaRad As Double = ToRadians(beta, IsRAD)
            Dim RThetaRad As Double = ToRadians(theta, IsRAD)
            Dim ralphaRad As Double = ToRadians(alpha, IsRAD)


            ' Effective vertical stress drives the wedge; a negative Ka from the coefficient is
            ' clamped to zero first.
            Dim ea0 As Double = svt - u
            Dim Ka As Double = Math.Max(CalculateCoulombCoefficient(RphiRad, RdeltaRad, RbetaRad, ralphaRad, RThetaRad), 0.0)
            Dim FA As Double = Math.Max(ea0 * Ka, 0.0)
            ' This local aSUR is the adhesion c times adhFactor, which is separate from the
            ' caller's aSUR passed in the beta position.
            Dim aSUR As Double = c * adhFactor
            Dim aCK As Double = 2 * c * Math.Sqrt(Ka)

            ' Cohesion terms are subtracted and the result floored at zero. For example, with
            ' stress 100, u 20, Ka 0.3, c 5 and adhFactor 0.5, the force is 24 - 5.48 - 2.5 =
            ' 16.02.
            FA = Math.Max(FA - aCK - aSUR, 0) '** lower bound
            Dim alphaRAD1 As Double = RdeltaRad

            ' The horizontal component uses the interface angle minus alpha; with both at 0 the
            ' factor is 1 and the force is unchanged.
            If ToHorizontal Then FA *= Math.Abs(Math.Cos(alphaRAD1 - ralphaRad)) ' on horizontal direction **

            Return FA

        End Function
        Private Shared Function CalculateCoulombCoefficient(ByVal phiRad As Double, ByVal deltaRad As Double, ByVal betaRad As Double, ByVal alphaRad As Double, ByVal thetaRad As Double) As Double
            ' The ratio is sin(theta-phi)*sin(theta-delta-alpha) over
            ' sin^2(theta)*sin(theta+beta). For example, theta 90 degrees, phi 30 degrees and the
            ' other angles 0 give 0.866. A theta with sin(theta) < sin(phi)... more precisely, any
            ' theta below phi makes A2 negative and the result negative, which the caller clamps
            ' to 0.
            Dim A1 As Double = Math.Sin(thetaRad) * Math.Sin(thetaRad)
            Dim A2 As Double = Math.Sin(thetaRad - phiRad)
            Dim A3 As Double = Math.Sin(thetaRad - deltaRad - alphaRad)
            Dim A4 As Double = Math.Sin(thetaRad + betaRad)
            Return (A2 * A3) / (A1 * A4)
        End Function

    End Class
End Module
