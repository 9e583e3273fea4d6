' Computes the tension and shear capacity of soil nails, modelled with Tieback properties, where
' they cross a slip surface, along with section properties, corrosion losses and a summary table.
' CAP_SoilNail_Tension is the tension entry point. It gets the geotechnical value either from
' CAP_SoilNail_GEO, which finds where the nail crosses the slices of a SlidingSurface, or from
' finite-element results; both routes read the class's force distribution SFu at the crossing
' through ReturnNailCapTN. It then fills the per-nail arrays PallSTR, PultSTR and PultSTRV.
' CAP_SoilNail_GEO_Shear reads these arrays from SP, so for the same nail object the tension call
' must run before the shear call. The shear routine keeps the smallest of criteria C2, C3, C4 and
' an optional limit-analysis value, and records each in Tc for GenerateResultTable.
Imports System.Math

Partial Module MOD_SlopeStabl

    Partial Class SoilNail

        ''' <summary>
        ''' Returns the smaller of the geotechnical pull-out value and the ultimate structural
        ''' tension of nail MyN. It also writes PallSTR, PultSTR and PultSTRV for that nail as side
        ''' effects. When S is Nothing and no finite-element results apply, RgeoALL1 stays 0, so the
        ''' result is 0 and RgeoALL and RgeoULT are returned unchanged.
        ''' </summary>
        Public Function CAP_SoilNail_Tension(ByRef MyN As Integer, ByRef SP As SoilNail, ByRef S As SlidingSurface, ByRef MyB As Boring, ByRef TB() As Tieback, ByRef RgeoALL As Double, ByRef RgeoULT As Double, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer, ByRef InterVertFaceB As Boolean, ByRef iIntNail As Integer) As Double
            Dim RgeoALL1 As Double
            ' -1 means "no crossing found"; the callees overwrite it only when they locate one.
            iIntNail = -1
            If S IsNot Nothing Then
                ' Slip-surface route: CAP_SoilNail_GEO finds the crossing and sets Xint, Yint,
                ' iSliceInt and the allowable and ultimate outputs.
                RgeoALL1 = CAP_SoilNail_GEO(MyN, SP, S, MyB, TB, RgeoALL, RgeoULT, DR_Side, MyU, MySoils, tempUserCode, DS, Xint, Yint, iSliceInt, InterVertFaceB, iIntNail)
            Else
                ' Use FEM results
                If DS.UseFE Then
                    ' Finite-element route: the crossing index comes from the stored shear
                    ' intersection rather than from a slice search.
                    If DS.Staging(0).S(MyN).FEM_ResultsAvailable Then
                        iIntNail = SP.XintShear(MyN)
                        ' NoIntersectFixB is False, so ReturnNailCapTN reads SFu at Xint instead
                        ' of integrating bond along the nail.
                        RgeoALL1 = ReturnNailCapTN(MyN, DR_Side, Xint, Yint, False, DS.MyInfo, iIntNail, TB)
                        If iIntNail >= 0 Then
                            RgeoALL = SFu(iIntNail, MyN)
                            ' The ultimate value is the allowable force scaled by the soil-nail
                            ' geotechnical factor from DesignSection; for example, a factor of 2
                            ' and an SFu of 50 give 100.
                            RgeoULT = DS.ReturnFSgeoSoilNails(MyN, tempUserCode, False) * RgeoALL
                        Else
                            ' Without a valid index there is no force to read, so both outputs are
                            ' zeroed.
                            RgeoALL = 0
                            RgeoULT = 0
                        End If
                    End If
                End If
            End If
            ' The default structural values come straight from the tieback; the modes below may
            ' replace only the allowable value.
            PallSTR(MyN) = TB(TiebackIndex).Fall
            PultSTR(MyN) = TB(TiebackIndex).Fmax
            ' Mode 1 uses the stage's own factor FS_TiebackSTR. Mode 2 uses an alpha from the
            ' steel code's tension profile. In mode 2, PallSTR keeps Fall unless that profile
            ' exists.
            Select Case DS.Staging(0).S(MyN).TiebackSTRmode
                Case 1
                    PallSTR(MyN) = TB(TiebackIndex).TiebackFmax(DS.ProjectInfo, DS.Staging(0).S(MyN).FS_TiebackSTR)
                Case 2
                    Dim Alpha1 As Double = DS.Staging(0).S(MyN).FS_TiebackSTR
                    If SteelCodes(DS.SteelCodeIndex).HasAllowableTiebackProfile Then
                        If SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile IsNot Nothing Then
                            Alpha1 = SteelCodes(DS.SteelCodeIndex).TiebackAllTensionProfile.ReturnAlphaTieback(TB(TiebackIndex), DS.ProjectInfo)
                            PallSTR(MyN) = TB(TiebackIndex).TiebackFmax(DS.ProjectInfo, Alpha1)
                        End If
                    End If
            End Select

            ' When the user code asks for it, this setting overrides both values, so allowable and
            ' ultimate become equal.
            If tempUserCode.S(0).UseFS_STR_Nails Then
                ' The factor of safety is inverted into an alpha multiplier; for example,
                ' FS_STR_NAILS = 2 gives 0.5.
                Dim FmaxAlpha1 As Double = 1 / tempUserCode.S(0).FS_STR_NAILS
                PultSTR(MyN) = TB(TiebackIndex).TiebackFmax(DS.ProjectInfo, FmaxAlpha1)
                PallSTR(MyN) = PultSTR(MyN)
            End If

            ' Loss is applied last, so it reduces whichever values the modes and overrides left in
            ' place.
            If UseCapacityLoss(MyN) Then
                PultSTR(MyN) = CapacityWithLoss(MyN, TB(TiebackIndex), PultSTR(MyN))
                PallSTR(MyN) = CapacityWithLoss(MyN, TB(TiebackIndex), PallSTR(MyN))
            End If
            ' The structural shear capacity is taken as half the ultimate tension;
            ' CAP_SoilNail_GEO_Shear reads it as the shear resistance in criterion C3.
            PultSTRV(MyN) = 0.5 * PultSTR(MyN)
            ' The structural limit used here is the ultimate value, not PallSTR.
            CAP_SoilNail_Tension = Min(RgeoALL1, PultSTR(MyN))
        End Function

        ''' <summary>
        ''' Locates the first point where the nail segment crosses the slip surface, then returns
        ''' ReturnNailCapTN's force at that point. It returns 0 when there is no crossing. The
        ''' endpoint checks first decide early exits and whether the nail start is moved to (SP.X,
        ''' SP.Z). Vertical end faces are then tested, and after that the slice bases in an order
        ''' set by S.DR_Side. The DR_Side parameter is only forwarded to ReturnNailCapTN.
        ''' </summary>
        Public Function CAP_SoilNail_GEO(ByRef MyN As Integer, ByRef SP As SoilNail, ByRef S As SlidingSurface, ByRef MyB As Boring, ByRef TB() As Tieback, ByRef RgeoALL As Double, ByRef RgeoULT As Double, ByRef DR_Side As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Xint As Double, ByRef Yint As Double, ByRef iSliceInt As Integer, ByRef InterVertFaceB As Boolean, ByRef iIntNail As Integer) As Double
            Dim BFound, bFacing As Boolean
            Dim Mymin As Double
            Dim Ainc As Double
            Dim j, [iS] As Integer
            Dim NX1, NZ1 As Double
            Dim NX2, NZ2 As Double
            Dim ZL1, zl2 As Double
            Dim XintL, YintL As Double
            Dim TooDeepB As Boolean
            Dim tMAX_withSemiden As Double
            Dim WithSem As Double
            Dim tSEM As Double
            Dim FsSLIP As Double
            ' These outputs are cleared so that a failed search never leaves a slice index or face
            ' flag from an earlier call.
            iSliceInt = -1
            InterVertFaceB = False
            Ainc = SP.Angle * PI / 180
            BFound = False
            bFacing = False
            'only point 1 is allowed above the ground surface
            NX1 = SP.X1
            NZ1 = SP.Z1
            NX2 = SP.X2
            NZ2 = SP.Z2
            ' Each call reports whether the surface exists below that X, and returns the surface
            ' elevation through the third argument.
            Dim Is1FoundB = S.Y_SlidingSurfaceBase(S, NX1, ZL1)
            Dim Is2FoundB = S.Y_SlidingSurfaceBase(S, NX2, zl2)
            ' When there is no surface below endpoint 1, the search starts from (SP.X, SP.Z)
            ' instead of (X1, Z1).
            If Not Is1FoundB Then
                Mymin = 0  ' = this is not intersecting
                bFacing = True  'we will have to "project" the nail past the facing
                NX1 = SP.X
                NZ1 = SP.Z
            Else
                ' Both endpoints at or above the surface mean the segment cannot cross it, so the
                ' method exits with zero capacity.
                If Is1FoundB And Is2FoundB Then
                    If NZ1 >= ZL1 And NZ2 >= zl2 Then
                        'not intersecting, So capacity is 0
                        Mymin = 0
                        RgeoALL = 0
                        RgeoULT = 0
                        Return Mymin
                    End If
                End If
                ' EP1 is on or below the surface and EP2 has no surface under it. The outputs are
                ' preset from PallGEO/PultGEO and keep those values, because the later search
                ' returns only Mymin.
                If Is1FoundB And Not Is2FoundB Then
                    If NZ1 <= ZL1 Then
                        '   so EP2 is above the bounday whereas EP1 is below
                        'so there will be one intersection
                        Mymin = 1
                        RgeoALL = SP.PallGEO(MyN)
                        RgeoULT = SP.PultGEO(MyN)
                        bFacing = True  'we will have to "project" the nail past the facing
                        NX1 = SP.X
                        NZ1 = SP.Z
                    End If
                ElseIf Is1FoundB And Is2FoundB Then
                    ' Both endpoints below the surface get the same presets. The case where EP1 is
                    ' below and EP2 above matches neither branch, so it keeps the original start
                    ' point and leaves the outputs untouched.
                    If NZ1 <= ZL1 And NZ2 <= zl2 Then
                        Mymin = 1
                        RgeoALL = SP.PallGEO(MyN)
                        RgeoULT = SP.PultGEO(MyN)
                        bFacing = True  'we will have to "project" the nail past the facing
                        NX1 = SP.X
                        NZ1 = SP.Z
                    End If
                End If
            End If

            ' This index is the last slice; slice 0 and slice iS are the two ends tested for
            ' vertical faces.
            [iS] = S.Slices.GetUpperBound(0)
            'check the first vertical face(if any) of the slice at the toe
            'the nail can only intersect at the outer face
            If S.Slices(0).ZT1 > S.Slices(0).Zs1 And S.DR_Side = -1 Then 'this avoids that an extremly small slice is considered vertical...an issue with the XSTA input
                ' The face is the vertical segment at Xs1 from the base Zs1 up to the top ZT1. It
                ' is tested only when the surface faces the negative side and that slice has real
                ' height.
                BFound = LineSegmentsIntesect(S.Slices(0).Xs1, S.Slices(0).Zs1, S.Slices(0).Xs1, S.Slices(0).ZT1, NX1, NZ1, NX2, NZ2, XintL, YintL)
                'line intersection
                If BFound Then
                    Xint = XintL
                    Yint = YintL
                    iSliceInt = 0
                    InterVertFaceB = True
                    bFacing = False
                    ' A hit on the face skips the base scan, so InterVertFaceB stays True only for
                    ' face hits.
                    GoTo LL0
                End If
            End If
            'assume that the nail anchorage can not be intersected twice:
            If S.Slices([iS]).ZT2 > S.Slices([iS]).Zs2 And S.DR_Side = 1 Then 'this avoids that an extremly small slice is considered vertical...an issue with the XSTA input
                ' This is the mirror test at the far end: a vertical face at Xs2 of the last
                ' slice, used when S.DR_Side = 1.
                BFound = LineSegmentsIntesect(S.Slices([iS]).Xs2, S.Slices([iS]).Zs2, S.Slices([iS]).Xs2, S.Slices([iS]).ZT2, NX1, NZ1, NX2, NZ2, XintL, YintL)
                If BFound Then
                    Xint = XintL
                    Yint = YintL
                    iSliceInt = [iS]
                    InterVertFaceB = True
                    bFacing = False
                    GoTo LL0
                End If
            End If

            'check all the remining planes
            Dim iiS As Integer
            Dim maxSS, minSS, versoSS As Integer
            minSS = 0
            maxSS = [iS]
            ' By default the bases are scanned from slice 0 upward. For S.DR_Side = 1 the order is
            ' reversed, so the scan always begins at the end where the vertical face was checked.
            versoSS = +1
            If S.DR_Side = 1 Then
                minSS = [iS]
                maxSS = 0
                versoSS = -1
            End If
            ' The loop stops at the first base segment that crosses, so a second crossing further
            ' along the scan is ignored.
            For iiS = minSS To maxSS Step versoSS
                BFound = LineSegmentsIntesect(S.Slices(iiS).Xs1, S.Slices(iiS).Zs1, S.Slices(iiS).Xs2, S.Slices(iiS).Zs2, NX1, NZ1, NX2, NZ2, XintL, YintL)
                If BFound Then
                    Xint = XintL
                    Yint = YintL
                    iSliceInt = iiS
                    bFacing = False
                    Exit For
                End If
            Next
            ' No crossing on any face or base means the nail ends outside the bounded surface, so
            ' the method returns zero capacity.
            If BFound = False Then
                'the nail EP2 is probably outisde the bouding sliding surface + FREE SPACE NOT ALLOWED
                Mymin = 0
                RgeoALL = 0
                RgeoULT = 0
                Return Mymin
            End If

            'set the position breaking analysis shear analysis for traditional tiebacks
LL0:
            ' Every hit found by the slice search clears bFacing before reaching here, so Mymin
            ' is always recomputed and the 0 or 1 set before the slice search is replaced.
            Mymin = ReturnNailCapTN(MyN, DR_Side, Xint, Yint, bFacing, DS.MyInfo, iIntNail, TB)
LL1:
            ' The outputs RgeoALL and RgeoULT are not touched on this path; they keep the presets
            ' or the caller's values.
            CAP_SoilNail_GEO = Mymin
            Exit Function
        End Function
        ''' <summary>
        ''' Returns the tension the nail can develop at the point Xi1, using the class arrays Xi,
        ''' Zi, qU and SFu indexed by point and nail. When NoIntersectFixB is set, it integrates
        ''' bond over the nail instead. iIntNail is passed on to Find_VALatX, which may update it.
        ''' </summary>
        Public Function ReturnNailCapTN(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef Xi1 As Double, ByRef Zi1 As Double, ByRef NoIntersectFixB As Boolean, ByRef MyI As ProjectInformation, ByRef iIntNail As Double, ByRef Tiebacks() As Tieback) As Double
            Dim i As Integer
            Dim MyKD, Tcap, m_Side As Double
            Dim AvaiF As Double
            ' m_Side is a unit factor used only in the bond integration; its value depends on the
            ' unit system, including a separate factor for the ksf variant.
            If MyI.UnitSystem = UNITsys.unitsSI Then
                MyKD = 1 / MyI.ConvC '[F]
                m_Side = 0.144
            Else
                MyKD = 1 / MyI.ConvC '[F]
                m_Side = MyI.ConvC
                If MyI.UnitSystem = UNITsys.unitFPS_ksf Then m_Side = MyI.ConvC * 10000
            End If
            Dim iLast As Integer
            Dim iEP1, iEP2
            Tcap = 0

            iLast = Xi.GetUpperBound(0)
            ' Trapezoidal integration of unit bond times perimeter over the segments from point 2
            ' to the last point. For example, DL = 1 with qU values 10 and 20 adds 15 times the
            ' perimeter factor.
            If NoIntersectFixB Then
                For i = 3 To iLast
                    DL = Math.Sqrt((Xi(i) - Xi(i - 1)) ^ 2 + (Zi(i) - Zi(i - 1)) ^ 2)
                    Tcap += 0.5 * DL * (qU(i - 1, MyN) + qU(i, MyN)) * (PI * Tiebacks(TiebackIndex).Dfix * m_Side / MyI.ConvLD)
                Next
            Else
                'check where the point is located
                iLast = Xi.GetUpperBound(0)
                ' Looks up the SFu value at Xi1 as AvaiF. The branch below runs only when that
                ' lookup succeeds and yields a non-negative index.
                If Find_VALatX(Xi, SFu, MyN, Xi1, AvaiF, iIntNail) Then
                    If iIntNail >= 0 Then
                        ' External analysis: the capacity is AvaiF on one side of the crossing, or
                        ' the remainder SFu(0) - AvaiF on the other. For example, with SFu(0) =
                        ' 100 and AvaiF = 30, the result is 30 or 70, depending on X versus X2 and
                        ' on DR_Side.
                        If ExamineInternal = False Then
                            If X >= X2 Then
                                If DR_Side <= 0 Then
                                    Tcap = AvaiF
                                Else
                                    Tcap = SFu(0, MyN) - AvaiF
                                End If
                            Else
                                If DR_Side <= 0 Then
                                    Tcap = SFu(0, MyN) - AvaiF
                                Else
                                    Tcap = AvaiF
                                End If
                            End If
                        Else
                            Dim Add As Double
                            ' Internal analysis: a facing connection adds the plate bearing
                            ' strength to the segment between the crossing and the facing.
                            If ConnectToFacing Then
                                Add = PlateBearingStrengthSTR(MyN)
                            End If
                            If X >= X2 Then
                                If DR_Side <= 0 Then
                                    ' The weaker side governs: min(AvaiF, Add + SFu(0) - AvaiF).
                                    ' When X >= X2 and DR_Side is positive, no branch assigns
                                    ' Tcap, so the result stays 0.
                                    Tcap = Min(AvaiF, Add + SFu(0, MyN) - AvaiF)
                                End If
                            Else
                                Tcap = Min(AvaiF, Add + SFu(0, MyN) - AvaiF)
                            End If
                        End If
                    End If
                End If
            End If
            ReturnNailCapTN = Tcap
        End Function
#Region "Shear"
        ''' <summary>
        ''' Shear capacity of nail MyN at crossing index iIntNail. It is the minimum of C2 (soil
        ''' limit), C3 (combined tension and shear of the steel) and C4 (moment limit), plus the
        ''' limit-analysis value when requested. Each value is stored in SP.Tc(1..4, MyN). It reads
        ''' SP.PultSTR and SP.PultSTRV, so the tension capacity must already be computed for this
        ''' nail. iIntNail must be a valid index into SP.pu and SP.Lo.
        ''' </summary>
        Public Function CAP_SoilNail_GEO_Shear(ByRef MyN As Integer, ByRef SP As SoilNail, ByRef Tn As Double, ByRef TB() As Tieback, ByRef DR_Side As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef MyI As ProjectInformation, ByRef Xint As Double, ByRef Yint As Double, ByRef iIntNail As Integer, ByRef pLateral As Double, ByRef OptionUseUltimateSoilLateralPu As Boolean, ByRef OptionIncludeLimitAnalysisTC2 As Boolean) As Double
            Dim Mymin As Double
            Dim Tc2, TC3, TC4, TT4 As Double
            Dim Rc, Rn, RgultGEO, RGeo, Rc0, Mo, Dfix, Po, P1, Rstr, RutlSTR As Double
            Rstr = SP.PultSTR(MyN) 'this is the ultimate!!!
            RutlSTR = SP.PultSTRV(MyN)
            ' The nail diameter for the shear criteria is the tieback's Dfix.
            Rc0 = TB(SP.TiebackIndex).Dfix  'we will already include the reduction due to the included angle
            P1 = pLateral
            Po = SP.pu(iIntNail, MyN)
            ' The option replaces the supplied lateral pressure with the ultimate soil pressure pu
            ' at the crossing. The value actually used is kept in SP.Pult for the summary table.
            If OptionUseUltimateSoilLateralPu Then
                P1 = Po
            End If
            SP.Pult(MyN) = P1
            Rn = SP.MultSRT(MyN)
            Mo = SP.Lo(iIntNail, MyN)
            ' Mo here holds SP.Lo, so it fills the length parameter of CriterionC2 and of the C4
            ' helpers. The moment capacity MultSRT travels in Rn.
            Tc2 = CriterionC2(Rc0, Mo, Po, MyI)
            ' Tn is axial tension and Rstr the ultimate tension. For example, Tn = 60, Rstr = 100
            ' and a shear capacity of 50 give 50 × √(1 − 0.36) = 40.
            TC3 = CriterionC3(Tn, Rstr, RutlSTR)
            TC4 = CriterionC4(Po, P1, Rn, Rc0, Mo, Tn, Rstr, MyI)
            Mymin = Min(Tc2, TC3)
            Mymin = Min(Mymin, TC4)
            SP.Tc(1, MyN) = Tc2
            SP.Tc(2, MyN) = TC3
            SP.Tc(3, MyN) = TC4
            ' -1 marks "limit analysis not run"; GenerateResultTable shows N/A for it.
            SP.Tc(4, MyN) = -1
            If OptionIncludeLimitAnalysisTC2 Then
                TT4 = ReturnNailTc2limitAnalysis(Po, Rn, Rc0, Tn, Rstr, MyI)
                SP.Tc(4, MyN) = TT4
                Mymin = Min(TT4, Mymin)
            End If
            CAP_SoilNail_GEO_Shear = Mymin
        End Function
        ''' <summary>
        ''' This overload is the same calculation as the one above, but it stores C2 to C4 and the
        ''' limit-analysis value in column jCap of TCCAP instead of in SP.Tc. It still overwrites
        ''' SP.Pult(MyN).
        ''' </summary>
        Public Function CAP_SoilNail_GEO_Shear(ByRef MyN As Integer, ByRef SP As SoilNail, ByRef Tn As Double, ByRef TB() As Tieback, ByRef DR_Side As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef MyI As ProjectInformation, ByRef Xint As Double, ByRef Yint As Double, ByRef iIntNail As Integer, ByRef pLateral As Double, ByRef OptionUseUltimateSoilLateralPu As Boolean, ByRef OptionIncludeLimitAnalysisTC2 As Boolean, ByRef TCCAP(,) As Double, ByRef jCap As Integer) As Double
            Dim Mymin As Double
            Dim Tc2, TC3, TC4, TT4 As Double
            Dim Rc, Rn, RgultGEO, RGeo, Rc0, Mo, Dfix, Po, P1, Rstr, RutlSTR As Double
            Rstr = SP.PultSTR(MyN) 'this is the ultimate!!!
            RutlSTR = SP.PultSTRV(MyN)
            Rc0 = TB(SP.TiebackIndex).Dfix  'we will already include the reduction due to the included angle
            P1 = pLateral
            Po = SP.pu(iIntNail, MyN)
            If OptionUseUltimateSoilLateralPu Then
                P1 = Po
            End If
            SP.Pult(MyN) = P1
            Rn = SP.MultSRT(MyN)
            Mo = SP.Lo(iIntNail, MyN)
            Tc2 = CriterionC2(Rc0, Mo, Po, MyI)
            TC3 = CriterionC3(Tn, Rstr, RutlSTR)
            TC4 = CriterionC4(Po, P1, Rn, Rc0, Mo, Tn, Rstr, MyI)
            Mymin = Min(Tc2, TC3)
            Mymin = Min(Mymin, TC4)
            TCCAP(1, jCap) = Tc2
            TCCAP(2, jCap) = TC3
            TCCAP(3, jCap) = TC4
            TCCAP(4, jCap) = -1
            If OptionIncludeLimitAnalysisTC2 Then
                TT4 = ReturnNailTc2limitAnalysis(Po, Rn, Rc0, Tn, Rstr, MyI)
                TCCAP(4, jCap) = TT4
                Mymin = Min(TT4, Mymin)
            End If
            CAP_SoilNail_GEO_Shear = Mymin
        End Function
        ''' <summary>
        ''' Shear from the nail's bending capacity, 3.12 × Mo / Lo × (1 − (Tn/Rn)²). For example,
        ''' Mo/Lo = 10 and Tn/Rn = 0.5 give 3.12 × 10 × 0.75 = 23.4. The result is 0 once tension
        ''' reaches Rn, which also makes CriterionC4 return 0.
        ''' </summary>
        Public Function ReturnNailTco(ByRef Mo As Double, ByRef Lo As Double, ByRef Tn As Double, ByRef Rn As Double) As Double
            'this is the eccentric load capacity
            Dim Ri As Double
            'MOment
            If Tn >= Rn And Rn > 0 Then
                '   the nail is already loaded at the ultimate capacity
                '  The deflection is infinite so, the moment is assumed equal to 0
                '   As Rt will be always equal to Rs, the calculation of Rs is not necessay
                Ri = 0
            Else
                Ri = (3.12) * (Mo / Lo) * (1 - (Tn / Rn) ^ 2)                 '   Case where the nail is subject to a combined flexural and axial stress
            End If
            ReturnNailTco = Ri
        End Function
        ''' <summary>
        ''' Inverse of ReturnNailTc0max: p0 = 2 × Tc0 / (Dfix × ConvDX × Lo). For example, Tc0 = 10,
        ''' Dfix × ConvDX = 0.1 and Lo = 2 give 100. The result stays 0 when Dfix or Lo is not
        ''' positive.
        ''' </summary>
        Public Function ReturnNailPlastificationPressure_p0(ByRef Tc0 As Double, ByRef Dfix As Double, ByRef Lo As Double, ByRef MyI As ProjectInformation) As Double
            'this is the lateral stress pressure which should act on the nail to yeld the Steel
            If Dfix > 0 And Lo > 0 Then
                ReturnNailPlastificationPressure_p0 = (Tc0 * 2) / (Dfix * MyI.ConvDX * Lo)
            End If
        End Function
        ''' <summary>
        ''' Soil-limited shear, pu × D × Lo / 2, with D converted by ConvDX. Using the numbers
        ''' above, 100 × 0.1 × 2 / 2 = 10.
        ''' </summary>
        Public Function ReturnNailTc0max(ByRef MyPu As Double, ByRef Lo As Double, ByRef Dfix As Double, ByRef MyI As ProjectInformation) As Double
            '   This is the maximum load which can be applied by the soil to the nail
            ReturnNailTc0max = MyPu * Dfix * MyI.ConvDX * Lo / 2
        End Function
        ''' <summary>
        ''' Bending term with factor 1.62, with the tension reduction clamped at 0, plus a soil term
        ''' of 0.24 × pu × D × Lo.
        ''' </summary>
        Public Function ReturnNailTc4max(ByRef MyPu As Double, ByRef Mo As Double, ByRef Lo As Double, ByRef Tn As Double, ByRef Rn As Double, ByRef Dfix As Double, ByRef MyI As ProjectInformation) As Double
            'the cohesive term Rco can also be removed if a tension rupture occured
            ReturnNailTc4max = (1.62) * (Mo / Lo) * Math.Max(1 - (Tn / Rn) ^ 2, 0) + 0.24 * MyPu * Dfix * MyI.ConvDX * Lo 'Lo = pdifSheeting [L]
        End Function
        ''' <summary>
        ''' √(2 × pu × M × D) × √(1 − (Tn/Rn)²), where the tension reduction is clamped at 0. Any
        ''' exception during the calculation yields 0.
        ''' </summary>
        Public Function ReturnNailTc2limitAnalysis(ByRef MyPu As Double, ByRef Mo As Double, ByRef Dfix As Double, ByRef Tn As Double, ByRef Rn As Double, ByRef MyI As ProjectInformation) As Double
            'this is the duggan equation
            Try
                ReturnNailTc2limitAnalysis = Math.Sqrt(2 * MyPu * Mo * Dfix * MyI.ConvDX) * Math.Sqrt(Math.Max(1 - (Tn / Rn) ^ 2, 0))
            Catch ex As Exception
                ReturnNailTc2limitAnalysis = 0
            End Try
        End Function
        ''' <summary>
        ''' The arguments are forwarded in a different order to match ReturnNailTc0max(pu, Lo,
        ''' Dfix).
        ''' </summary>
        Public Function CriterionC2(ByRef Dfix As Double, ByRef Lo As Double, ByRef MyPu As Double, ByRef MyI As ProjectInformation) As Double
            CriterionC2 = ReturnNailTc0max(MyPu, Lo, Dfix, MyI)
        End Function
        Public Function CriterionC3(ByRef Tn As Double, ByRef Rn As Double, ByRef Rc As Double) As Double
            'combined tension and shear
            If Rn >= 0 Then
                ' Rc scaled by the axial-use reduction. A negative Rn skips the assignment, so the
                ' result is 0.
                CriterionC3 = Rc * Math.Sqrt(Math.Max(1 - (Tn / Rn) ^ 2, 0))
            End If
        End Function
        ''' <summary>
        ''' The value returned is the smaller of ReturnNailTco(Mo, Lo, Tn, Rn) and
        ''' ReturnNailTc4max(MyPu, Mo, Lo, Tn, Rn, Dfix, MyI).
        ''' </summary>
        Public Function CriterionC4(ByRef MyPu As Double, ByRef MyPo As Double, ByRef Mo As Double, ByRef Dfix As Double, ByRef Lo As Double, ByRef Tn As Double, ByRef Rn As Double, ByRef MyI As ProjectInformation) As Double
            'EQ 33 from the paper from the University of Washington
            'moment capacity
            Dim MInLimit As Double
            ' In the caller, Mo carries MultSRT and Lo carries SP.Lo. MyPo is not used by this
            ' criterion.
            MInLimit = ReturnNailTco(Mo, Lo, Tn, Rn)
            Dim Tc4Limit As Double = ReturnNailTc4max(MyPu, Mo, Lo, Tn, Rn, Dfix, MyI)
            'the cohesive term Rco can also be removed if a tension rupture occured
            'actually, if the tension Rn>Tn then
            CriterionC4 = Math.Min(MInLimit, Tc4Limit)
        End Function
#End Region
        ''' <summary>
        ''' Sets ExamineInternal on every nail in the list, which switches ReturnNailCapTN between
        ''' its external and internal branches.
        ''' </summary>
        Public Sub ApplyExternalInternalAnalyis(ByRef SL As List(Of SoilNail), ByVal UseInternalB As Boolean)
            Dim i As Integer
            If SL.Count = 0 Then Exit Sub
            For i = 0 To SL.Count - 1
                SL(i).ExamineInternal = UseInternalB
            Next
        End Sub
        ''' <summary>
        ''' Sets IncludeShear on every nail in the list, which GenerateResultTable uses to decide
        ''' whether the shear columns are filled.
        ''' </summary>
        Public Sub ApplyShearOption(ByRef SL As List(Of SoilNail), ByVal UseShearB As Boolean)
            Dim i As Integer
            If SL.Count = 0 Then Exit Sub
            For i = 0 To SL.Count - 1
                SL(i).IncludeShear = UseShearB
            Next
        End Sub
        ''' <summary>
        ''' Sets the active flag of stage iST to the same value on every nail in the list.
        ''' </summary>
        Public Sub ApplyActivate(ByRef SL As List(Of SoilNail), ByVal iST As Integer, ByVal IsACtB As Boolean)
            Dim i As Integer
            If SL.Count = 0 Then Exit Sub
            For i = 0 To SL.Count - 1
                SL(i).IsActive(iST) = IsACtB
            Next
        End Sub
#Region "Calculations required for massive applications and curves"
        ''' <summary>
        ''' Second moment of area, reduced for corrosion. When TB.Ixx is 0, it is derived as
        ''' Nstrands solid circles of diameter Dstrand. A positive tLoss removes that thickness from
        ''' each side of the diameter.
        ''' </summary>
        Public Function ReturnNailIxx(ByRef TB As Tieback, ByRef tLoss As Double) As Double
            Dim Ac1 As Double
            Dim Ixx1 As Double
            Ixx1 = TB.Ixx
            Ac1 = TB.Dstrand
            If TB.Ixx = 0 Then
                ' A solid circle has I = πD⁴/64 about its centroid, multiplied here by the strand
                ' count.
                Ixx1 = PI * (Ac1 ^ 4 / 64) * TB.Nstrands
            End If
            Dim Ixx, D2, Sf As Double
            Dim DiamReduced As Double
            Dim Ap1 As Double
            If tLoss > 0.0 Then
                Dim Lost As Double = tLoss
                DiamReduced = Math.Max(Ac1 - 2 * Lost, 0)
                Ap1 = PI * (Ac1 ^ 4 / 64) * TB.Nstrands
                D2 = PI * (DiamReduced ^ 4 / 64) * TB.Nstrands
                If Ap1 > 0 Then
                    ' Scaling by the ratio of reduced to full circle inertia gives ((D − 2t)/D)⁴.
                    ' For example, D = 20 and t = 1 give 0.9⁴ = 0.6561, and the same factor
                    ' applies to a user-supplied Ixx.
                    Ixx = Ixx1 * D2 / Ap1
                Else
                    Ixx = 0
                End If
            Else
                Ixx = Ixx1
            End If
            Return Ixx
        End Function
        ''' <summary>
        ''' Section modulus with the same corrosion treatment as ReturnNailIxx, using πD³/32. The
        ''' reduction factor therefore becomes ((D − 2t)/D)³; for example, D = 20 and t = 1 give
        ''' 0.729.
        ''' </summary>
        Public Function ReturnNailSxx(ByRef TB As Tieback, ByRef tLoss As Double) As Double
            Dim Ac1 As Double
            Dim Ixx1 As Double
            Ixx1 = TB.Sxx
            Ac1 = TB.Dstrand
            If TB.Sxx = 0 Then
                Ixx1 = PI * (Ac1 ^ 3 / 32) * TB.Nstrands
            End If
            Dim Ixx, D2, Sf As Double
            Dim DiamReduced As Double
            Dim Ap1 As Double
            If tLoss > 0.0 Then
                Dim Lost As Double = tLoss
                DiamReduced = Math.Max(Ac1 - 2 * Lost, 0)
                Ap1 = PI * (Ac1 ^ 3 / 32) * TB.Nstrands
                D2 = PI * (DiamReduced ^ 3 / 32) * TB.Nstrands
                If Ap1 > 0 Then
                    Ixx = Ixx1 * D2 / Ap1
                Else
                    Ixx = 0
                End If
            Else
                Ixx = Ixx1
            End If
            Return Ixx
        End Function
        Public Function CalcTransferLength(ByRef Ixx1 As Double, ByRef MyKs As Double, ByRef E1 As Double, ByRef D As Double, ByRef MyI As ProjectInformation) As Double
            Dim D1_mm As Double
            D1_mm = D * MyI.ConvDX
            Dim E_Mpa As Double
            Dim IxxMM As Double
            E_Mpa = E1 * MyI.ConvE

            IxxMM = Ixx1 * MyI.ConvDX ^ 4
            CalcTransferLength = (4 * E_Mpa * IxxMM / (MyKs * D1_mm)) ^ 0.25
        End Function
        ''' <summary>
        ''' Moment capacity as section modulus times yield stress, converted with ConvDX³ and ConvE.
        ''' </summary>
        Public Function ReturnMcap(ByRef MySxx As Double, ByRef MyFy As Double, ByRef MyI As ProjectInformation) As Double
            ReturnMcap = MySxx * MyFy * MyI.ConvDX ^ 3 * MyI.ConvE
        End Function
#End Region
#Region "Capacity loss related functions"
        ''' <summary>
        ''' Thickness loss per side for nail MyN. It is derived from the percentage CapLoss when
        ''' UsePercentageLoss is set, otherwise taken directly from Tcorroded, and is 0 when
        ''' capacity loss is off.
        ''' </summary>
        Public Function ReturnTloss(ByRef MyN As Integer, ByRef TB As Tieback) As Double
            Dim PercentageLoss1 As Double = 0
            Dim strandsNUMB_CORRODED As Double
            'CapLoss=% accepted change

            'only if there is a difference....
            If UseCapacityLoss(MyN) Then
                If UsePercentageLoss Then
                    PercentageLoss1 = CapLoss(MyN)
                    Return ReturnTlossFromPercentage(TB, PercentageLoss1)
                Else
                    Return Tcorroded(MyN)
                End If
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Reduces a capacity by the percentage area loss. For example, 19% turns 100 into 81. The
        ''' percentage is derived from the thickness Tcorroded unless percentages are entered
        ''' directly.
        ''' </summary>
        Public Function CapacityWithLoss(ByRef MyN As Integer, ByRef TB As Tieback, ByRef FULTstr As Double) As Double
            Dim PercentageLoss1 As Double = 0
            If Not UsePercentageLoss Then
                PercentageLoss1 = CalculatePercentageLoss(TB, Tcorroded(MyN))
            Else
                PercentageLoss1 = CapLoss(MyN)
            End If
            Return FULTstr * (1 - PercentageLoss1 / 100)
        End Function
#End Region
        ''' <summary>
        ''' Converts an area loss into a thickness loss per side. The full strand diameter is
        ''' derived from Afree / Nstrands. For example, a 19% loss gives D_red = 0.9 × D, so for D =
        ''' 20 the loss is 1. Reduced area is clamped at 0, so 100% or more returns half the
        ''' diameter.
        ''' </summary>
        Public Function ReturnTlossFromPercentage(ByRef TB As Tieback, ByRef PercentageLoss1 As Double) As Double
            Dim Area_full As Double
            Dim diam_full As Double
            Dim D_red As Double
            Dim area_reduced As Double
            Dim Lost1 As Double
            Area_full = TB.Afree / TB.Nstrands
            diam_full = Math.Sqrt(4 * Area_full / PI)

            area_reduced = Area_full * (1 - PercentageLoss1 / 100)
            area_reduced = Math.Max(area_reduced, 0)
            D_red = Math.Sqrt(4 * area_reduced / PI)
            Lost1 = 0.5 * (diam_full - D_red)
            Return Lost1
        End Function
        ''' <summary>
        ''' Inverse of ReturnTlossFromPercentage, but it is based on TB.Dstrand rather than Afree,
        ''' so the two agree only when those diameters match. For example, D = 20 and t = 1 give 1 −
        ''' 18²/20² = 19%. The result is 0 when Dstrand is 0.
        ''' </summary>
        Public Function CalculatePercentageLoss(ByRef TB As Tieback, ByRef tLoss As Double) As Double
            Dim Ac1 As Double
            Ac1 = TB.Dstrand
            Dim DiamReduced As Double
            Dim Lost As Double = tLoss
            DiamReduced = Ac1 - 2 * Lost
            DiamReduced = Math.Max(0, DiamReduced)
            Dim A1solid As Double
            Dim A2solid As Double
            A1solid = Ac1 ^ 2
            A2solid = DiamReduced ^ 2
            Dim PercentageLoss As Double
            If A1solid <> 0 Then
                PercentageLoss = A2solid / A1solid
                PercentageLoss = (1 - PercentageLoss) * 100
            End If
            Return PercentageLoss
        End Function
#Region "Summary table"
        ''' <summary>
        ''' Fills S with a header row, a units row and one row per nail. Depending on the option,
        ''' rows are included for every nail or only for active ones. Any exception is caught and
        ''' ignored, leaving S as far as it was filled.
        ''' </summary>
        Public Sub GenerateResultTable(ByRef S(,) As String, ByRef OptionIncludeOnlyActiveB As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection)
            Dim iNO As Integer
            Dim iR, [iN] As Integer
            Dim NS As Integer
            Dim S_SummaryN As Integer = -1
            Dim ii As Integer
            Dim tr1 As Integer
            ' The IsActive array sets the number of nails; its upper bound is the last nail index.
            iNO = IsActive.GetUpperBound(0)
            Try
                ' S_SummaryN ends as the number of data rows minus one. It is -1 when no nail is
                ' active.
                If OptionIncludeOnlyActiveB Then
                    S_SummaryN = -1
                    For iR = 0 To iNO
                        If IsActive(iR) Then S_SummaryN += 1
                    Next
                Else
                    S_SummaryN = iNO
                End If
                ' The upper bound S_SummaryN + 2 gives the header row, the units row and one row
                ' per nail. With no active nails, only the first two rows are created.
                ReDim S(S_SummaryN + 2, 18)
                S(0, 0) = " "
                S(0, 1) = "Tension"
                S(0, 2) = "Tension max"
                S(0, 3) = "Tension capacity STR"
                S(0, 4) = "Design Tension cap GEO"
                S(0, 5) = "Crit. shear GEO"
                S(0, 6) = "Shear cap STR"
                S(0, 7) = "Shear C2"
                S(0, 8) = "Shear C3"
                S(0, 9) = "Shear C4"
                S(0, 10) = "Shear C4 LE"
                S(0, 11) = "Modulus ks"
                S(0, 12) = "Lateral pressure Po"
                S(0, 13) = "Ult. lateral pressure Pu"
                S(0, 14) = "Length lo"
                S(0, 15) = "IxxCalc"
                S(0, 16) = "SxxCalc"
                S(0, 17) = "Thickness loss"
                S(0, 18) = "% STR loss"

                tr1 = 1
                S(tr1, 0) = "Units"
                S(tr1, 1) = MyI.UnitF
                S(tr1, 2) = MyI.UnitF
                S(tr1, 3) = MyI.UnitF
                S(tr1, 4) = MyI.UnitF
                S(tr1, 5) = MyI.UnitF
                S(tr1, 6) = MyI.UnitF
                S(tr1, 7) = MyI.UnitF
                S(tr1, 8) = MyI.UnitF
                S(tr1, 9) = MyI.UnitF
                S(tr1, 10) = MyI.UnitF
                S(tr1, 11) = MyI.UnitS
                S(tr1, 12) = MyI.UnitS
                S(tr1, 13) = MyI.UnitS
                S(tr1, 14) = MyI.UnitL
                S(tr1, 15) = MyI.UnitI
                S(tr1, 16) = MyI.UnitSxx
                S(tr1, 17) = MyI.UnitD
                S(1, 18) = "%"
                If S_SummaryN >= 0 Then
                    For [iN] = 0 To iNO
                        ' Inactive nails are skipped entirely when filtering. Otherwise they still
                        ' get a row, filled with dashes below.
                        If Not OptionIncludeOnlyActiveB Then
                            tr1 += 1
                        Else
                            If IsActive([iN]) Then
                                tr1 += 1
                            Else
                                Continue For
                            End If
                        End If
                        ' ii is the intersection point used for the ks, pressure and length
                        ' columns. It is -1 when shear is excluded, and those columns then show
                        ' N/A.
                        If IncludeShear Then
                            ii = IintShear([iN])
                        Else
                            ii = -1
                        End If

                        ' The first column pairs the nail index with its stage-0 name, so skipped
                        ' rows leave gaps in the index sequence.
                        S(tr1, 0) = [iN] & ": " & DS.Staging(0).S([iN]).Name
                        If IsActive([iN]) Then
                            S(tr1, 1) = Math.Round(Fx([iN]), MyI.RoundF)
                            S(tr1, 2) = Math.Round(FxMAX([iN]), MyI.RoundF)
                            S(tr1, 3) = Math.Round(PultSTR([iN]), MyI.RoundF)
                            S(tr1, 4) = Math.Round(PallGEO([iN]), MyI.RoundF)
                            S(tr1, 5) = Math.Round(Tshear([iN]), MyI.RoundF)
                            S(tr1, 6) = Math.Round(PultSTRV([iN]), MyI.RoundF)
                            If IncludeShear Then
                                S(tr1, 7) = Math.Round(Tc(1, [iN]), MyI.RoundF)
                                S(tr1, 8) = Math.Round(Tc(2, [iN]), MyI.RoundF)
                                S(tr1, 9) = Math.Round(Tc(3, [iN]), MyI.RoundF)
                                ' Tc(4) is -1 when limit analysis was not run, and is then shown
                                ' as N/A.
                                If Math.Round(Fx([iN]), MyI.RoundF) >= 0 AndAlso Tc(4, [iN]) >= 0 Then
                                    S(tr1, 10) = Math.Round(Tc(4, [iN]), MyI.RoundF)
                                Else
                                    S(tr1, 10) = "N/A"
                                End If
                            Else
                                S(tr1, 7) = "Not included"
                                S(tr1, 8) = "Not included"
                                S(tr1, 9) = "Not included"
                                S(tr1, 10) = "Not included"
                            End If
                            ' Lo is rounded to 3 decimals regardless of the project rounding
                            ' setting.
                            If ii >= 0 Then
                                S(tr1, 11) = Math.Round(kS(ii, [iN]), MyI.RoundF)
                                S(tr1, 12) = Math.Round(Pult([iN]), MyI.RoundF)
                                S(tr1, 13) = Math.Round(pu(ii, [iN]), MyI.RoundF)
                                S(tr1, 14) = Math.Round(Lo(ii, [iN]), 3)
                            Else
                                S(tr1, 11) = "N/A"
                                S(tr1, 12) = "N/A"
                                S(tr1, 13) = "N/A"
                                S(tr1, 14) = "N/A"
                            End If
                            S(tr1, 15) = Math.Round(IxxCalc([iN]), MyI.RoundIX)
                            S(tr1, 16) = Math.Round(SxxCalc([iN]), MyI.RoundIX)
                            ' The loss columns show the thickness Tcorroded and the percentage
                            ' CapLoss as stored; they are not recomputed from each other.
                            If UseCapacityLoss([iN]) Then
                                S(tr1, 17) = Math.Round(Tcorroded([iN]), MyI.RoundDX)
                                S(tr1, 18) = Math.Round(CapLoss([iN]), 2)
                            Else
                                S(tr1, 17) = "N/A"
                                S(tr1, 18) = "N/A"
                            End If
                        Else
                            S(tr1, 1) = "-"
                            S(tr1, 2) = "-"
                            S(tr1, 3) = "-"
                            S(tr1, 4) = "-"
                            S(tr1, 5) = "-"
                            S(tr1, 6) = "-"
                            S(tr1, 7) = "-"
                            S(tr1, 8) = "-"
                            S(tr1, 9) = "-"
                            S(tr1, 10) = "-"
                            S(tr1, 11) = "-"
                            S(tr1, 12) = "-"
                            S(tr1, 13) = "-"
                            S(tr1, 14) = "-"
                            S(tr1, 15) = "-"
                            S(tr1, 16) = "-"
                            S(tr1, 17) = "-"
                            S(tr1, 18) = "-"
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

        End Sub
#End Region
    End Class
End Module
