' Computes the geometry, water pressures, stresses and strengths of one slope slice, then turns
' them into averaged slice values and force sums. SetSliceParameters has to run first, with the
' base end points Xs1, Zs1, Xs2 and Zs2 already set: it fills the top elevations, angles, lengths,
' wall overrides, edge pore pressures, vertical stresses and corner strengths.
' CalculateWeightAndAverageParameters turns those corner values into the slice weight and the
' water forces. SetSumFy and SetSumFx add these to support, surcharge, wave and seismic fields set
' elsewhere. tempEcho is overwritten with a stage label as work proceeds, so a caller can see the
' last stage reached.
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.MOD_SVE
Imports HelixPile.MOD_SoilCodes
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MOD_HoekBrown
Imports HelixPile.MODsoils
Imports HelixPile.MODwater

Partial Module MOD_SlopeStabl

    Partial Public Class SlopeSlice

        ''' <summary>
        ''' Runs in a fixed order: top geometry and wall overrides, then the left edge, then the
        ''' right edge, then the side strengths. Each block is gated by its option flag, so fields
        ''' of a skipped block keep whatever values they already held.
        ''' </summary>
        Public Sub SetSliceParameters(ByRef DS As DesignSection, ByRef MyB As Boring, ByVal MyN As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef tempEcho As String, ByVal OptionSetCoordinates As Boolean, ByRef OptionSetLeftSide As Boolean, ByRef OptionSetRightSide As Boolean, ByRef OptionIncludeWaterOnSides As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef SS As SlidingSurface, ByRef Xground() As Double, ByRef Zground() As Double, ByRef OptionExamineZground As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef P3 As Project3D_Deep, ByRef UseRu As Boolean, ByRef Ru As Double, ByRef MyHoekBrownMethod As Integer, ByRef SLS As SlopeSearch, Optional ByVal IncludeRTwall As Boolean = True)
            Dim flag As Boolean
            Dim tempSoil As New Soil(False)
            Dim MyArrayA() As Double
            Dim MyArrayB() As Double
            Dim AW As Double
            Dim sliceWIDTH As Double
            Dim ED As Double
            Dim LowerIntersect As Double
            Dim temp_wA, temp_wB, i0 As Integer
            Dim WallIndex As Integer

            tempEcho = "1: Set elevations"

            ' The seismic force fields are cleared on every call, even when coordinates are not
            ' recomputed, so a seismic force from an earlier pass never carries over.
            Me.FEQ_X = 0.0#
            Me.FEQ_Y = 0.0#
            If OptionSetCoordinates = True Then
                ' Ground is sampled one thousandth of the slice width inside each edge, so a
                ' vertical step exactly at an edge is read from inside the slice. For example, Xs1
                ' = 10 and Xs2 = 12 sample at 10.002 and 11.998.
                sliceWIDTH = System.Math.Abs(Me.Xs2 - Me.Xs1) / 1000.0#
                Me.ZT1 = MOD_SVE.Y_SurfaceGeneral(MyN, Me.Xs1 + sliceWIDTH, DS, P3)
                Me.ZT2 = MOD_SVE.Y_SurfaceGeneral(MyN, Me.Xs2 - sliceWIDTH, DS, P3)

                ' A vertical step in the ground profile is two consecutive points with exactly
                ' equal X. When such a step lies at the slice edge (matched to 4 decimals), the
                ' edge top takes the higher of the two elevations. The loops start at index 1 so
                ' that i0 - 1 stays valid, and Zground must be at least as long as Xground.
                If OptionExamineZground = True Then
                    If Xground IsNot Nothing Then

                        ' The search direction follows DR_Side: from the start when DR_Side <= 0,
                        ' otherwise from the end. If several steps share that X, the first one met
                        ' in that direction is used.
                        If DR_Side <= 0 Then 'Run Right to Left
                            For i0 = 1 To Xground.GetUpperBound(0)
                                If System.Math.Round(Xground(i0), 4) = System.Math.Round(Me.Xs1, 4) AndAlso Xground(i0) = Xground(i0 - 1) Then
                                    Me.ZT1 = System.Math.Max(Zground(i0), Zground(i0 - 1))
                                    Exit For
                                End If
                            Next i0
                        Else
                            For i0 = Xground.GetUpperBound(0) To 1 Step -1
                                If System.Math.Round(Xground(i0), 4) = System.Math.Round(Me.Xs1, 4) AndAlso Xground(i0) = Xground(i0 - 1) Then
                                    Me.ZT1 = System.Math.Max(Zground(i0), Zground(i0 - 1))
                                    Exit For
                                End If
                            Next i0
                        End If

                        ' The right edge is adjusted only when OptionSetRightSide is set; the left
                        ' edge is always checked.
                        If OptionSetRightSide = True Then
                            If DR_Side <= 0 Then 'Run Right to Left
                                For i0 = 1 To Xground.GetUpperBound(0)
                                    If System.Math.Round(Xground(i0), 4) = System.Math.Round(Me.Xs2, 4) AndAlso Xground(i0) = Xground(i0 - 1) Then
                                        Me.ZT2 = System.Math.Max(Zground(i0), Zground(i0 - 1))
                                        Exit For
                                    End If
                                Next i0
                            Else
                                For i0 = Xground.GetUpperBound(0) To 1 Step -1
                                    If System.Math.Round(Xground(i0), 4) = System.Math.Round(Me.Xs2, 4) AndAlso Xground(i0) = Xground(i0 - 1) Then
                                        Me.ZT2 = System.Math.Max(Zground(i0), Zground(i0 - 1))
                                        Exit For
                                    End If
                                Next i0
                            End If
                        End If
                    End If
                End If
                ' DX is an absolute width, so an and aT are positive whenever the left elevation
                ' is higher, whatever the order of Xs1 and Xs2. A zero-width slice makes the ratio
                ' infinite or NaN.
                Me.DX = System.Math.Abs(Me.Xs1 - Me.Xs2)
                Me.an = System.Math.Atan((Me.Zs1 - Me.Zs2) / Me.DX)
                Me.aT = System.Math.Atan((Me.ZT1 - Me.ZT2) / Me.DX)
                ' The directed angles flip sign with the slide direction. With DR_Side = 1, an =
                ' 0.2 gives anDIR = -0.2; with DR_Side = -1 it stays 0.2; with DR_Side = 0 it is
                ' left as is.
                If DR_Side <> 0 Then
                    Me.anDIR = DR_Side * -1 * an
                    aTdir = DR_Side * -1 * aT
                Else
                    Me.anDIR = an
                    aTdir = aT
                End If

                ' L and Lt are the base and top chord lengths. CalculateWeightAndAverageParameters
                ' multiplies the mean base and top water pressures by them to get forces.
                Me.L = System.Math.Sqrt(Me.DX ^ 2.0# + (Me.Zs1 - Me.Zs2) ^ 2.0#)
                Me.Lt = System.Math.Sqrt(Me.DX ^ 2.0# + (Me.ZT1 - Me.ZT2) ^ 2.0#)

                tempEcho = "2: Set wall slice"

                ' The loop bound is inclusive. A non-RT wall counts only if it is active in stage
                ' MyN and the slice spans exactly the wall section (both edges match to 3
                ' decimals). The first match flattens the top and ends the loop. Every active RT
                ' wall is processed.
                For WallIndex = 0 To DS.GetNumberOfWalls 'Look for whether there is a wall
                    If DS.Staging(WallIndex).MyWall.WallType <> WALLtype.Rtwall Then
                        ' The non-short-circuit And means GetWallSection is evaluated even when
                        ' the left-edge comparison already fails.
                        If CBool(Math.Round(Me.Xs1, 3) = Math.Round(DS.Staging(WallIndex).MyWall.X, 3) And Math.Round(Me.Xs2, 3) = Math.Round(DS.Staging(WallIndex).MyWall.X + DS.GetWallSection(WallIndex, P3).GetSectionWidth, 3)) = False Then Continue For
                        If DS.WallIsActive(MyN, WallIndex) = False Then Continue For

                        ' ED is the highest of the last left-surface point, the first
                        ' right-surface point and the active wall top, so both top corners of a
                        ' wall slice sit level at that elevation.
                        ED = System.Math.Max(DS.Staging(WallIndex).S(MyN).SurfaceL(DS.Staging(WallIndex).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS.Staging(WallIndex).S(MyN).SurfaceR(0).Y)
                        ED = System.Math.Max(ED, DS.Staging(WallIndex).S(MyN).WallTopActive)
                        Me.ZT1 = ED
                        Me.ZT2 = ED
                        Me.WallIndex = WallIndex
                        Dim WallBotElevation As Double = DS.Staging(WallIndex).S(MyN).WallBottomActive
                        ' WallIntersected is true when the higher base corner is at or above the
                        ' wall's active bottom elevation.
                        If System.Math.Max(Me.Zs1, Me.Zs2) >= WallBotElevation Then
                            Me.WallIntersected = True
                        Else
                            Me.WallIntersected = False
                        End If
                        Exit For
                    Else 'search for RT_Wall
                        If DS.WallIsActive(MyN, WallIndex) = False Then Continue For

                        With DS.Staging(WallIndex).RT_Wal
                            ' An RT wall only raises a slice top, never lowers it. This happens
                            ' only when an edge lies strictly between the polygon's least and
                            ' greatest X; the vertical cut at that X gives the crossing
                            ' elevations, and the highest one is taken.
                            LowerIntersect = Array_FindMin(.x)
                            AW = Array_FindMax(.x)
                            If Me.Xs1 > LowerIntersect And Me.Xs1 < AW Then
                                Call Inter_ClosedPath_MultiYatX(.x, .y, MyArrayA, Me.Xs1, False)
                                Me.ZT1 = System.Math.Max(Me.ZT1, Array_FindMax(MyArrayA))
                            End If

                            If Me.Xs2 > LowerIntersect And Me.Xs2 < AW Then
                                Call Inter_ClosedPath_MultiYatX(.x, .y, MyArrayB, Me.Xs2, False)
                                Me.ZT2 = System.Math.Max(Array_FindMax(MyArrayB), Me.ZT2)
                            End If
                            ' Runs for every active RT wall, whether or not an edge fell inside
                            ' it.
                            Adjust_RTwallIntersection(DS.Staging(WallIndex).RT_Wal, P3.Concrete, DS.ProjectInfo)
                        End With
                    End If
                Next WallIndex

                ' Zcw is the mid-height of the slice: mean base plus half the mean height. With
                ' Zs1 = 0, Zs2 = 2, ZT1 = 10 and ZT2 = 12, Zcw = 20 / 4 + 1 = 6 and Hi = 11 - 1 =
                ' 10.
                Me.Zcw = (Me.ZT1 + Me.ZT2 - Me.Zs1 - Me.Zs2) / 4.0# + (Me.Zs1 + Me.Zs2) / 2.0#
                Me.Hi = 0.5 * (Me.ZT1 + Me.ZT2) - 0.5 * (Me.Zs1 + Me.Zs2)
            End If
            ' Unlike an, this angle keeps the sign of the X difference and is passed to the soil
            ' lookups. Only the magnitude of dx1 is used below: it is the small step that moves
            ' each sample point just inside the slice.
            Dim LineUnitSlope As Double = System.Math.Atan((Me.Zs2 - Me.Zs1) / (Me.Xs2 - Me.Xs1))
            Dim dx1 As Double = 0.00001 * DR_Side
            If OptionSetLeftSide = True Then
                tempEcho = "3.A: Set water elevations and pressures, on base and sides, and top for left side"
                Me.YWL_EL = MODwater.Water_EL(MyN, Me.Xs1, DS, temp_wA, DS.Staging(0).S(MyN))


                ' Base and side water terms are computed only when the base corner is below the
                ' water elevation. Otherwise the base pressure and side force are zeroed and the
                ' lever arm sits at the base.
                If Me.Zs1 < Me.YWL_EL Then

                    Me.ubL = MODwater.Water_UatXYZ(MyN, DS, Me.Xs1, Me.Zs1, 0.0#, DS.ProjectInfo)

                    If OptionIncludeWaterOnSides = True Then
                        ' The side water force acts over the height from the base up to the lower
                        ' of the water level and the slice top.
                        Me.ULF = MODwater.Water_LineF(MyN, Me.Xs1, Me.Zs1, System.Math.Min(Me.YWL_EL, Me.ZT1), 1.0#, DS, DS.ProjectInfo, P3)
                    End If

                    ' A submerged top gives a trapezoidal pressure block with its centroid from
                    ' TrapezoidRight_Center. Otherwise the block is triangular with its centroid
                    ' one third of the way up: Zs1 = 2 and YWL_EL = 8 give Yul = 4.
                    If Me.ZT1 < Me.YWL_EL Then
                        Me.utL = MODwater.Water_UatXYZ(MyN, DS, Me.Xs1, Me.ZT1, 0.0#, DS.ProjectInfo)
                        Me.Yul = MOD_Math.TrapezoidRight_Center(Me.ZT1 - Me.Zs1, Me.utL, Me.ubL)
                    Else
                        Me.utL = 0.0
                        Me.Yul = (Me.YWL_EL - Me.Zs1) / 3.0# + Me.Zs1
                    End If
                Else
                    Me.Yul = Me.Zs1
                    Me.ubL = 0.0#
                    Me.ULF = 0.0#
                End If

                tempEcho = "4.A: get soil properties at bottom left side"
                ' flag decides whether rock-mass parameters apply at this point, and is passed
                ' into the soil lookup below.
                flag = SS.UseSoilMassParameters(Me.Xs1, Me.Zs1)
                Dim Ye_L As Double = Me.YWL_EL
                ' With wave pressures on and a wave design method set, the stress calculation uses
                ' a wave-adjusted water elevation; YWL_EL keeps the static value.
                If SLS.UseWavePressuresOnSurface = True And DS.Staging(0).S(MyN).WaveSettings.DesignMethod > 0 Then
                    Ye_L = DS.FindApplicableWaterElevationForWave(Me.Xs1, MyN, Ye_L, True)
                End If
                tempEcho = "5.A: get vertical stresses at bottom point 1"
                Me.svtL = SVE(P3.Slabs, MyN, Me.Xs1 + Math.Abs(dx1), Me.Zs1, Ye_L, 0.0, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)
                ' With Ru, the base pore pressure becomes Ru times the total vertical stress and
                ' the top pressure is dropped. Ru = 0.2 with svtL = 100 gives ubL = 20 and sveL =
                ' 80.
                If UseRu = True Then
                    Me.ubL = Ru * svtL
                    Me.utL = 0.0#
                End If
                Me.sveL = Me.svtL + Me.utL - Me.ubL
                tempEcho = "5.b: get vertical stresses at bottom point 1"

                ' Corner strengths are read only when the slice does not intersect an RT wall or
                ' RT walls are excluded. IntersectsRTwall is read here, not set. When the block is
                ' skipped, FR1, c1 and the rest keep their earlier values.
                If IntersectsRTwall = False Or IncludeRTwall = False Then
                    ' The sample point is stepped inside the slice by |dx1| in X, with Z offset by
                    ' |dx1| * tan(an) along the base.
                    tempSoil = ModMain.SoilAt_XYZ_DS(MyN, Me.Xs1 + Math.Abs(dx1), Me.Zs1 - Math.Abs(dx1) * Math.Tan(an), DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, flag, P3.Slabs, P3, LineUnitSlope)
                    Me.FR1 = tempSoil.FR
                    ' Cohesion is scaled by the unit factor ConvC, and Qu is divided by the F_Su
                    ' factor of the first code entry.
                    Me.c1 = tempSoil.c * DS.ProjectInfo.ConvC
                    Me.SoilType1 = tempSoil.SoilType
                    Me.HB_StrengthModel1 = tempSoil.RockStrengthModel
                    Me.Qu1 = tempSoil.RockQu / tempUserCode.S(0).F_Su
                    Me.GSI_1 = tempSoil.GSI
                    Me.a_hb1 = HoekBrownConverter.Return_ahb(tempSoil.RockStrengthModel, tempSoil.GSI)
                    Me.m_hb1 = tempSoil.m_HB
                    Me.s_hb1 = tempSoil.s_HB
                    Me.mi1 = tempSoil.mi
                    Me.dhb1 = tempSoil.Dhb
                    ' For soil type 1 under undrained setting 3, pore pressures are removed, so
                    ' the effective stress equals the total stress.
                    If SoilType1 = 1 And DS.Staging(0).S(MyN).UndrainedAnalysis = 3 Then
                        Me.ubL = 0.0#
                        utL = 0.0#
                        sveL = svtL
                    End If
                    ' For soil type 5 with a rock strength model, the Hoek-Brown parameters are
                    ' replaced by friction and cohesion. Bishop circular searches convert from
                    ' sveL directly. Other searches use sig3 = sveL * cos|anDIR|; for example 100
                    ' at 0.5 rad gives about 87.8. Method values other than the two cases leave
                    ' the strengths as read.
                    If SoilType1 = 5 AndAlso HB_StrengthModel1 >= 1 Then
                        If SLS.Type = SlopeSearch.SlopeType.BishopCircular Then
                            HoekBrownConverter.SetMohrCoulombForSlopeBishop(FR1, c1, a_hb1, m_hb1, s_hb1, Qu1, sveL, mi1)
                        Else
                            Dim sig3 As Double = sveL * Math.Cos(Math.Abs(anDIR))
                            Select Case MyHoekBrownMethod
                                Case HoekBrownMethod.UseCoulomb
                                    HoekBrownConverter.SetMohrCoulombFromS3(FR1, c1, sig3, tempSoil)
                                Case HoekBrownMethod.UseS3
                                    ' All strength goes into cohesion as shear strength divided by
                                    ' F_Su, with zero friction.
                                    c1 = HoekBrownConverter.ReturnShearStrength(tempSoil, sig3) / tempUserCode.S(0).F_Su
                                    FR1 = 0.0
                            End Select
                        End If
                    End If
                End If
            End If

            ' A slice matched to a wall above (WallIndex >= 0) also has its right edge evaluated,
            ' even without OptionSetRightSide.
            If OptionSetRightSide = True Or Me.WallIndex >= 0 Then
                tempEcho = "3.B: Set water elevations and pressures, on base and sides, and top for left side"
                Me.YWR_EL = MODwater.Water_EL(MyN, Me.Xs2, DS, temp_wB, DS.Staging(0).S(MyN))
                ' Same water treatment as the left edge, using the right-side fields.
                If Me.Zs2 < Me.YWR_EL Then

                    Me.ubR = MODwater.Water_UatXYZ(MyN, DS, Me.Xs2, Me.Zs2, 0.0#, DS.ProjectInfo)

                    If OptionIncludeWaterOnSides = True Then
                        Me.URF = MODwater.Water_LineF(MyN, Me.Xs2, Me.Zs2, System.Math.Min(Me.YWR_EL, Me.ZT2), 1.0#, DS, DS.ProjectInfo, P3)
                    End If

                    If Me.ZT2 < Me.YWR_EL Then
                        Me.utR = MODwater.Water_UatXYZ(MyN, DS, Me.Xs2, Me.ZT2, 0.0#, DS.ProjectInfo)
                        Me.Yur = MOD_Math.TrapezoidRight_Center(Me.ZT2 - Me.Zs2, Me.utR, Me.ubR)
                    Else
                        Me.utR = 0.0
                        Me.Yur = (Me.YWR_EL - Me.Zs2) / 3.0# + Me.Zs2
                    End If
                Else
                    Me.Yur = Me.Zs2
                    Me.ubR = 0.0#
                    Me.URF = 0.0#
                End If

                tempEcho = "4.B: get soil properties at bottom left side"
                flag = SS.UseSoilMassParameters(Me.Xs2, Me.Zs2)
                If IntersectsRTwall = False Or IncludeRTwall = False Then
                    ' Mirror of the left sample: the point steps back inside from Xs2, with Z
                    ' offset the other way along the base slope.
                    tempSoil = ModMain.SoilAt_XYZ_DS(MyN, Me.Xs2 - Math.Abs(dx1), Me.Zs2 + Math.Abs(dx1) * Math.Tan(an), DS, MyB, MySoils, tempUserCode, True, UseCustomLineMode, UseSlopeCodeB, flag, P3.Slabs, P3, LineUnitSlope)
                    Me.FR2 = tempSoil.FR
                    Me.c2 = tempSoil.c * DS.ProjectInfo.ConvC
                    Me.SoilType2 = tempSoil.SoilType
                    Me.HB_StrengthModel2 = tempSoil.RockStrengthModel
                    Me.Qu2 = tempSoil.RockQu / tempUserCode.S(0).F_Su
                    Me.GSI_2 = tempSoil.GSI
                    Me.a_hb2 = HoekBrownConverter.Return_ahb(tempSoil.RockStrengthModel, tempSoil.GSI)
                    Me.m_hb2 = tempSoil.m_HB
                    Me.s_hb2 = tempSoil.s_HB
                    Me.mi2 = tempSoil.mi
                    Me.dhb2 = tempSoil.Dhb
                End If
                tempEcho = "5.B: get vertical stresses at bottom point 1"

                Dim Ye_R As Double = Me.YWR_EL
                If SLS.UseWavePressuresOnSurface = True Then
                    If DS.Staging(0).S(MyN).WaveSettings.DesignMethod > 0 Then
                        Ye_R = DS.FindApplicableWaterElevationForWave(Me.Xs2, MyN, Ye_R, True)
                    End If
                End If

                Me.svtR = SVE(P3.Slabs, MyN, Me.Xs2 - Math.Abs(dx1), Me.Zs2, Ye_R, 0.0, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, True, P3)

                If UseRu = True Then
                    Me.ubR = Ru * Me.svtR
                    Me.utR = 0.0#
                End If
                Me.sveR = Me.svtR + Me.utR - Me.ubR

                ' Unlike the left edge, the undrained reset and the Hoek-Brown conversion below
                ' run even when the soil lookup was skipped for an RT wall, so they use the
                ' existing SoilType2 and strength fields.
                If SoilType2 = 1 And DS.Staging(0).S(MyN).UndrainedAnalysis = 3 Then
                    Me.ubR = 0.0#
                    Me.utR = 0.0#
                    Me.sveR = Me.svtR
                End If

                If SoilType2 = 5 AndAlso HB_StrengthModel2 >= 1 Then
                    ' The same sig3 rule as the left edge: sveR * cos|anDIR|.
                    Dim sig3 As Double = sveR * Math.Cos(Math.Abs(anDIR))
                    If SLS.Type = SlopeSearch.SlopeType.BishopCircular Then
                        HoekBrownConverter.SetMohrCoulombForSlopeBishop(FR2, c2, a_hb2, m_hb2, s_hb2, Qu2, sveR, mi2)
                    Else
                        Select Case MyHoekBrownMethod
                            Case HoekBrownMethod.UseCoulomb
                                HoekBrownConverter.SetMohrCoulombFromS3(FR2, c2, sig3, tempSoil)
                            Case HoekBrownMethod.UseS3
                                c2 = HoekBrownConverter.ReturnShearStrength(tempSoil, sig3) / tempUserCode.S(0).F_Su
                                FR2 = 0.0
                        End Select
                    End If
                End If


            End If
            ' Side strengths are computed for each requested side. Any change the callee makes to
            ' the divisor lands on the local copy, not on DIV_SIDE.
            If OptionSetSideStrengths = True Then
                Dim tempDIV As Double = DIV_SIDE
                If OptionSetLeftSide = True Then
                    SetSideSoilProperties(True, tempDIV, Me.SideL_FR, Me.SideL_c, Me.SideL_Z, Me.SideL_SVE, Me.SideL_Ko, DS, MyN, MyB, tempUserCode, MySoils, P3)
                End If
                If OptionSetRightSide = True Then
                    SetSideSoilProperties(False, tempDIV, Me.SideR_FR, Me.SideR_c, Me.SideR_Z, Me.SideR_SVE, Me.SideR_Ko, DS, MyN, MyB, tempUserCode, MySoils, P3)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Works on the slice passed in, not on Me. FR and c are plain corner means. Wn is the mean
        ''' total vertical stress times DX: svtL = 100, svtR = 140 and DX = 2 give 240. UbF starts
        ''' as the mean base pressure times L.
        ''' </summary>
        Public Sub CalculateWeightAndAverageParameters(ByRef S As SlopeSlice)
            S.FR = 0.5 * (S.FR1 + S.FR2)
            S.c = 0.5 * (S.c1 + S.c2)
            S.Wn = 0.5 * (S.svtL + S.svtR) * S.DX
            S.UbF = 0.5 * (S.ubL + S.ubR) * S.L
            ' When one base corner is above its water elevation, the base pressure is taken as a
            ' triangle over the wetted length, scaled by an elevation ratio. Zs1 = 5, YWL_EL = 4,
            ' Zs2 = 1, ubR = 30 and L = 4.5 give 15 * 4.5 * 3 / 4 = 50.625. A level base skips
            ' this step.
            If S.UbF > 0.0 AndAlso (S.Zs1 > S.YWL_EL Or S.Zs2 > S.YWR_EL) Then 'Assume triangular interpolation
                If S.Zs1 <> S.Zs2 Then
                    If S.Zs1 > S.YWL_EL Then
                        S.UbF = 0.5 * S.ubR * S.L * System.Math.Abs(S.YWL_EL - S.Zs2) / System.Math.Abs(S.Zs1 - S.Zs2)
                    Else
                        S.UbF = 0.5 * S.ubL * S.L * System.Math.Abs(S.YWR_EL - S.Zs1) / System.Math.Abs(S.Zs1 - S.Zs2)
                    End If
                End If
            End If
            ' Top water force is the mean top pressure times the top chord length.
            S.UtF = 0.5 * (S.utL + S.utR) * S.Lt
        End Sub

        Public Sub SetRadius(ByRef Xc1 As Double, ByRef Zc1 As Double)
            ' R is the mean distance from the centre to the two base ends. A centre at (0, 10)
            ' with ends (3, 6) and (6, 2) gives (5 + 10) / 2 = 7.5.
            Me.R = 0.5 * (Math.Sqrt((Xc1 - Xs1) ^ 2.0# + (Zc1 - Zs1) ^ 2.0#) + Math.Sqrt((Xc1 - Xs2) ^ 2.0# + (Zc1 - Zs2) ^ 2.0#))
        End Sub

        Public Sub SetSumFy()
            ' Vertical balance: supports, plus weight reduced by the factor (1 - Az), plus
            ' surcharge, minus the vertical part of the base water force, plus top and wave water
            ' resolved through aT. The result is rounded to 8 decimals.
            Me.SUM_FY = System.Math.Round(Me.FsupY + Me.Wn * (1 - Az) + Me.QsurY - Me.UbF * Math.Abs(Math.Cos(an)) + (Me.UtF + Me.uTwave) * Math.Abs(Math.Cos(aT)), 8)
        End Sub
        ''' <summary>
        ''' Same sum as SetSumFy without the base water and support terms; it is returned rather
        ''' than stored.
        ''' </summary>
        Public Function SumFyNoBottomWaterNoSupports() As Double
            Return System.Math.Round(Me.Wn * (1 - Az) + Me.QsurY + (Me.UtF + Me.uTwave) * Math.Abs(Math.Cos(aT)), 8)
        End Function
        ''' <summary>
        ''' Keeps the supports but, like the previous function, leaves out the base water force.
        ''' </summary>
        Public Function SumFyNoBottomWater() As Double
            Return System.Math.Round(Me.FsupY + Me.Wn * (1 - Az) + Me.QsurY + (Me.UtF + Me.uTwave) * Math.Abs(Math.Cos(aT)), 8)
        End Function

        Public Sub SetSumFx()
            ' Horizontal balance: supports, seismic force, surcharge, and base water through the
            ' stored SinAn. The top water term is subtracted, as is the right side water force
            ' from the left. Rounded to 8 decimals.
            Me.SUM_FX = System.Math.Round(Me.FsupX + Me.FEQ_X + Me.QsurX + Me.UbF * Me.SinAn - (Me.UtF + uTwave) * Math.Sin(aT) + Me.ULF - Me.URF, 8)
        End Sub
        Public Sub SetSumFxNoSupports()
            ' Same as SetSumFx with the support term FsupX left out.
            Me.SUM_FX = System.Math.Round(Me.FEQ_X + Me.QsurX + Me.UbF * Me.SinAn - (Me.UtF + uTwave) * Math.Sin(aT) + Me.ULF - Me.URF, 8)
        End Sub
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double)
        End Sub
        ''' <summary>
        ''' Copies field by field onto S and leaves Me unchanged. Fields not listed, such as SUM_FX,
        ''' anDIR, aTdir, Hi, GSI_1, GSI_2, mi1, mi2, SoilType1, SoilType2 and the side strengths,
        ''' keep the target's own values.
        ''' </summary>
        Public Sub CopyTo(ByRef S As SlopeSlice)
            S.Index = Index
            S.DR_Side = DR_Side
            S.Xs1 = Xs1
            S.Xs2 = Xs2
            S.Zs1 = Zs1
            S.Zs2 = Zs2
            S.an = an
            S.R = R
            S.Narm = Narm


            S.DX = DX
            S.L = L
            S.Lt = Lt
            S.ZT1 = ZT1
            S.ZT2 = ZT2
            S.aT = aT

            S.Wn = Wn
            S.Zcw = Zcw
            S.N = N
            S.UbF = UbF
            S.UtF = UtF
            S.tB = tB
            S.tBtiebacks = tBtiebacks
            S.nTiebacks = nTiebacks
            S.TpTiebacks = TpTiebacks


            S.FR = FR
            S.c = c


            S.FR1 = FR1
            S.Qu1 = Qu1
            S.HB_StrengthModel1 = HB_StrengthModel1
            S.m_hb1 = m_hb1
            S.s_hb1 = s_hb1
            S.c1 = c1

            S.FR2 = FR2
            S.c2 = c2
            S.HB_StrengthModel2 = HB_StrengthModel2
            S.Qu2 = Qu2
            S.m_hb2 = m_hb2
            S.s_hb2 = s_hb2

            S.ULF = ULF
            S.YWL_EL = YWL_EL
            S.YWR_EL = YWR_EL
            S.Yul = Yul
            S.URF = URF
            S.Yur = Yur
            S.QsurY = QsurY
            S.QsurX = QsurX
            S.FsupY = FsupY
            S.FsupX = FsupX
            S.EiL = EiL
            S.EiR = EiR
            S.DELTA_FEx = DELTA_FEx
            S.ZeiL = ZeiL
            S.ZeiR = ZeiR
            S.TL = TL
            S.TR = TR
            S.SFX = SFX
            S.SFY = SFY
            S.MFX = MFX
            S.Ax = Ax
            S.Az = Az

            S.sveL = sveL
            S.sveR = sveR
            S.svtL = svtL
            S.svtR = svtR

            S.ubL = ubL
            S.ubR = ubR
            S.utL = utL
            S.utR = utR

            S.uWaveTL = uWaveTL
            S.uWaveTR = uWaveTR
            S.uTwave = uTwave


            S.FEQ_X = FEQ_X
            S.FEQ_Y = FEQ_Y
            S.WallIndex = WallIndex
            S.WallIntersected = WallIntersected

            S.MP_F_xL = MP_F_xL
            S.MP_F_xR = MP_F_xR

            S.SUM_FY = SUM_FY

            S.Nnails = Nnails
            S.FrNail = FrNail
            S.tBnails = tBnails
        End Sub


    End Class

End Module
