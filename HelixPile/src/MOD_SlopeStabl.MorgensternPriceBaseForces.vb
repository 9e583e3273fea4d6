Imports Clipper2Lib
Imports DevExpress.Utils.Helpers
Imports MathNet.Numerics
Imports <xmlns:ns="DeepEx-DataBase.xsd">
Partial Module MOD_SlopeStabl


    Partial Public Class SlidingSurface

        '_________________________________________
        '-------------------------------------BISHOP-para Ni
        'V30
        Public Sub MP_CalculateN_Tbase(ByRef S As SlidingSurface, ByRef DR_Side As Integer, ByRef LAMDA As Double, ByRef FS As Double, ByVal TOL_SFY As Double, ByRef ERROR_SFY() As Double,
                            ByRef NEW_FS() As Double, ByRef FLAG_RecalculateFS As Boolean, ByRef TryNewFSvalue As Double)
            Dim ERROR_SFY0 As Double, ERROR_SFY1 As Double, ERROR_SFY2 As Double

            Dim Xbi As Double, Sigma_Fs0 As Double
            Dim nSlices As Integer
            Dim SliceNONRECALCULATE As Integer, SliceNONRECALCULATE_MAX As Integer
            Dim i As Integer

            nSlices = S.Slices.GetUpperBound(0)

            FLAG_RecalculateFS = False
            TryNewFSvalue = FS 'in case FS does not changes

            SliceNONRECALCULATE_MAX = nSlices
            SliceNONRECALCULATE = 0

            For i = 0 To nSlices
                With S.Slices(i)
                    ' Interslice shear is LAMDA times the interslice function value times the
                    ' interslice normal force. For example, 0.3 * 0.8 * 100 gives TL = 24. TL and
                    ' TR must be set before MP_CalculateN and Sum_SFY, which read them.
                    .TL = LAMDA * S.Slices(i).MP_F_xL * S.Slices(i).EiL
                    .TR = LAMDA * S.Slices(i).MP_F_xR * S.Slices(i).EiR

                    .N = S.Slices(i).MP_CalculateN(S.Slices(i), LAMDA, FS) 'basado en Xb conocida o asumida

                    ' This is the Mohr-Coulomb strength divided by FS. For example, N = 200, FR =
                    ' 30° (tan 0.577), c = 10 and L = 2 give (115.5 + 20) / 1.5 = 90.3.
                    .tB = ((.N * Math.Tan(.FR) + .c * .L) / FS)

                    ERROR_SFY0 = Sum_SFY(S.Slices(i), DR_Side)
                    ERROR_SFY1 = SUM_BaseFY(.N, .tB, .anDIR)
                    ' The residual is the applied vertical load minus the vertical component
                    ' carried by the base N and tB. Zero means the slice balances vertically at
                    ' this FS and LAMDA.
                    ERROR_SFY2 = ERROR_SFY0 - ERROR_SFY1

                    ERROR_SFY(i) = ERROR_SFY2 'NOTAR: EN PROGRAMAS BASADOS EN SOLO BISHOP VARIABLE S QUE ACALCULA UN FACTOR DE SEGURIDAD NUEVO A CADA DOVELA. . .
                    NEW_FS(i) = FS
                    ' The tolerance is relative to ERROR_SFY0. When ERROR_SFY0 is zero or
                    ' negative, the limit is zero or below, so any nonzero residual passes this
                    ' test.
                    If Math.Abs(ERROR_SFY2) > TOL_SFY * ERROR_SFY0 Then
                        Xbi = S.Slices(i).EiL 'Entrada externa
                        Xbi = S.Slices(i).EiR 'Salida externa
                        Xbi = S.Slices(i).SFX 'Fuerza de cizalla entre dovelas
                        If DR_Side <= 0 Then
                            ' A slice with zero right interslice force, other than the last one,
                            ' moves the start of the averaging range to the next slice. When
                            ' several slices qualify, the last one wins.
                            If S.Slices(i).EiR = 0 And i < nSlices Then ' Condiciones por cuña de empuje, en un talud de vagonetas. . .
                                SliceNONRECALCULATE = i + 1
                            End If
                        End If
                    End If

                End With
            Next

            If FLAG_RecalculateFS = True Then
                ' SliceNONRECALCULATE never exceeds nSlices, so the divisor below is at least 1.
                ' For example, a start of 4 with nSlices = 9 averages NEW_FS(4..9) over 6 values.
                For i = SliceNONRECALCULATE To SliceNONRECALCULATE_MAX
                    Sigma_Fs0 = Sigma_Fs0 + NEW_FS(i)
                Next
                TryNewFSvalue = Sigma_Fs0 / (SliceNONRECALCULATE_MAX - SliceNONRECALCULATE + 1)
            End If


        End Sub

        ''' <summary>
        ''' This is the same slice loop as MP_CalculateN_Tbase, except that base strength comes from
        ''' GetHoekBrownStrengthBase. The function returns False when at least one slice's strength
        ''' moved by more than 5% and the surface total moved by more than 1%, telling the FS solver
        ''' to run again with the updated c and FR.
        ''' </summary>
        Public Function MP_CalculateN_Tbase_HoekBrown(ByRef S As SlidingSurface, ByRef DR_Side As Integer, ByRef LAMDA As Double, ByRef FS As Double, ByVal TOL_SFY As Double, ByRef ERROR_SFY() As Double,
                            ByRef NEW_FS() As Double, ByRef FLAG_RecalculateFS As Boolean, ByRef TryNewFSvalue As Double) As Boolean
            Dim ISTHISOKAY As Boolean = True
            Dim ERROR_SFY0 As Double, ERROR_SFY1 As Double, ERROR_SFY2 As Double

            Dim Xbi As Double, Sigma_Fs0 As Double
            Dim nSlices As Integer
            Dim SliceNONRECALCULATE As Integer, SliceNONRECALCULATE_MAX As Integer
            Dim i As Integer

            nSlices = S.Slices.GetUpperBound(0)

            FLAG_RecalculateFS = False
            TryNewFSvalue = FS 'in case FS does not changes

            SliceNONRECALCULATE_MAX = nSlices
            SliceNONRECALCULATE = 0

            Dim tempval As Double, tempvalHoek As Double, sumFB As Double, sumFBhoek As Double
            Dim maxerr As Double = 0.05
            Dim c1 As Double, c2 As Double, FR1 As Double, FR2 As Double, tolerance As Double
            For i = 0 To nSlices
                With S.Slices(i)
                    .TL = LAMDA * S.Slices(i).MP_F_xL * S.Slices(i).EiL
                    .TR = LAMDA * S.Slices(i).MP_F_xR * S.Slices(i).EiR

                    .N = S.Slices(i).MP_CalculateN(S.Slices(i), LAMDA, FS) 'basado en Xb conocida o asumida
                    ' tempval is the trial normal mobilized base Coulomb shear strength
                    tempval = Math.Max(S.Slices(i).N, 0) * Math.Tan(S.Slices(i).FR) + S.Slices(i).c * S.Slices(i).L
                    ' Negative N is clipped to zero just above, so a slice in tension keeps only
                    ' its cohesion. sumFB is the surface total that the final 1% check compares
                    ' against.
                    sumFB = sumFB + tempval
                    ' tempvalhoek is the newly computed normal mobilized base shear strength
                    'we assume here that the FR1 is used in the Hoek-Brown strength. 
                    tempvalHoek = S.Slices(i).GetHoekBrownStrengthBase(tempval, .N, c1, c2, FR1, FR2)
                    sumFBhoek = sumFBhoek + tempvalHoek
                    ' The tolerance is 5% of the Coulomb value. For example, for tempval = 135.5
                    ' the tolerance is 6.8.
                    If tempval <> tempvalhoek Then
                        'see if the new value was significantly different then the prior value.
                        tolerance = Math.Abs(maxerr * tempval)
                        If Mod_Math.VAL_IsWithinTolerance(tempval, tempvalHoek, tolerance) = True Then
                            'nothing changed enough. Nothing to re-do!
                            i = i
                        Else
                            'even if this slice does not match the prior val
                            'we don't need to set the nonrecalculate flag
                            'that is used for slices where there are unequal internal forces on the boundaries.
                            'not an issue for this routine. 
                            'we do not exit sub early when not within tolerance, as that was handled in the prior iteration of the FS solution. 
                            'instead we will store the new C values and FR values.
                            'the FS solution will then be re-done based on the newly calculated values.
                            'we only set this to true here if a slice changed.
                            tempval = tempvalhoek
                            ' Old and new values are averaged with weight 0.5, so each pass moves
                            ' only halfway toward the Hoek-Brown values and damps oscillation. For
                            ' example, c1 of 10 with a new value of 20 becomes 15.
                            Slices(i).c1 = 0.5 * (Slices(i).c1 + c1)
                            Slices(i).c2 = 0.5 * (Slices(i).c2 + c2)
                            'the mean values of C for averaging between slices in a run using c1 and c2 or only c1.
                            Slices(i).c = 0.5 * (Slices(i).c1 + Slices(i).c2)
                            'the mean values of slicefrictionangle for averaging between slices in a run using FR1 and FR2 or only FR1.
                            Slices(i).FR1 = Math.Atan(0.5 * (Math.Tan(Slices(i).FR1) + Math.Tan(FR1)))
                            ' Friction angles are averaged through their tangents, not in degrees.
                            ' For example, 30° (0.577) and 40° (0.839) give 0.708, which is 35.3°
                            ' rather than 35°. FR below must follow the FR1 and FR2 updates
                            ' because it is built from them.
                            Slices(i).FR2 = Math.Atan(0.5 * (Math.Tan(Slices(i).FR2) + Math.Tan(FR2)))
                            Slices(i).FR = Math.Atan(0.5 * (Math.Tan(Slices(i).FR1) + Math.Tan(Slices(i).FR2)))
                            'not good, so we will set a flag to do it again!
                            ISTHISOKAY = False
                        End If

                    End If


                    ' tB uses the Hoek-Brown strength only for a slice outside the 5% band.
                    ' Otherwise it uses the Coulomb strength with N clipped at zero.
                    .tB = ((tempval) / FS)

                    ERROR_SFY0 = Sum_SFY(S.Slices(i), DR_Side)
                    ERROR_SFY1 = SUM_BaseFY(.N, .tB, .anDIR)
                    ERROR_SFY2 = ERROR_SFY0 - ERROR_SFY1

                    ERROR_SFY(i) = ERROR_SFY2 'NOTAR: EN PROGRAMAS BASADOS EN SOLO BISHOP VARIABLE S QUE ACALCULA UN FACTOR DE SEGURIDAD NUEVO A CADA DOVELA. . .
                    NEW_FS(i) = FS
                    If Math.Abs(ERROR_SFY2) > TOL_SFY * ERROR_SFY0 Then
                        Xbi = S.Slices(i).EiL 'Entrada externa
                        Xbi = S.Slices(i).EiR 'Salida externa
                        Xbi = S.Slices(i).SFX 'Fuerza de cizalla entre dovelas
                        If DR_Side <= 0 Then
                            If S.Slices(i).EiR = 0 And i < nSlices Then ' Condiciones por cuña de empuje, en un talud de vagonetas. . .
                                SliceNONRECALCULATE = i + 1
                            End If
                        End If
                    End If

                End With
            Next

            If FLAG_RecalculateFS = True Then
                For i = SliceNONRECALCULATE To SliceNONRECALCULATE_MAX
                    Sigma_Fs0 = Sigma_Fs0 + NEW_FS(i)
                Next
                TryNewFSvalue = Sigma_Fs0 / (SliceNONRECALCULATE_MAX - SliceNONRECALCULATE + 1)
            End If
            'here we see if the newly calculated normal mobilized shear strength on the base
            'matches the shear design value calculated using uncorrected strengths. 
            'if it differs significantly then this will return false to tell the FS calculation
            'to re-calculate.
            If ISTHISOKAY = False Then
                ' Even when slices changed, a surface total within 1% of sumFB returns True. The c
                ' and FR updates made above stay on the slices either way. For example, sumFB =
                ' 1000 allows sumFBhoek between 990 and 1010.
                Dim relError As Double = 0.01
                tolerance = Math.Abs(relError * (sumFB)) 'error value allowed in [F]
                If VAL_IsWithinTolerance(sumFB, sumFBhoek, tolerance) = True Then
                    'nothing changed enough. Nothing to re-do!
                    ISTHISOKAY = True
                End If
            End If

            Return ISTHISOKAY
        End Function
        ''' <summary>
        ''' This variant calls GetHoekBrownStrengthBase_SHEARONLY and updates only c1, c2 and c.
        ''' FR1, FR2 and FR are left as they were, but the 5% per-slice and 1% total checks are the
        ''' same.
        ''' </summary>
        Public Function MP_CalculateN_Tbase_HoekBrownSHEARONLY(ByRef S As SlidingSurface, ByRef DR_Side As Integer, ByRef LAMDA As Double, ByRef FS As Double, ByVal TOL_SFY As Double, ByRef ERROR_SFY() As Double,
                            ByRef NEW_FS() As Double, ByRef FLAG_RecalculateFS As Boolean, ByRef TryNewFSvalue As Double) As Boolean
            Dim ISTHISOKAY As Boolean = True
            Dim ERROR_SFY0 As Double, ERROR_SFY1 As Double, ERROR_SFY2 As Double

            Dim Xbi As Double, Sigma_Fs0 As Double
            Dim nSlices As Integer
            Dim SliceNONRECALCULATE As Integer, SliceNONRECALCULATE_MAX As Integer
            Dim i As Integer

            nSlices = S.Slices.GetUpperBound(0)

            FLAG_RecalculateFS = False
            TryNewFSvalue = FS 'in case FS does not changes

            SliceNONRECALCULATE_MAX = nSlices
            SliceNONRECALCULATE = 0

            Dim tempval As Double, tempvalHoek As Double, sumFB As Double, sumFBhoek As Double
            Dim maxerr As Double = 0.05
            Dim c1 As Double, c2 As Double
            Dim tolerance As Double
            For i = 0 To nSlices
                With S.Slices(i)
                    .TL = LAMDA * S.Slices(i).MP_F_xL * S.Slices(i).EiL
                    .TR = LAMDA * S.Slices(i).MP_F_xR * S.Slices(i).EiR

                    .N = S.Slices(i).MP_CalculateN(S.Slices(i), LAMDA, FS) 'basado en Xb conocida o asumida
                    ' tempval is the trial normal mobilized base Coulomb shear strength
                    tempval = Math.Max(S.Slices(i).N, 0) * Math.Tan(S.Slices(i).FR) + S.Slices(i).c * S.Slices(i).L
                    sumFB = sumFB + tempval
                    ' tempvalhoek is the newly computed normal mobilized base shear strength
                    tempvalHoek = S.Slices(i).GetHoekBrownStrengthBase_SHEARONLY(tempval, .N, c1, c2)
                    sumFBhoek = sumFBhoek + tempvalHoek
                    If tempval <> tempvalhoek Then
                        'see if the new value was significantly different then the prior value.
                        tolerance = Math.Abs(maxerr * tempval)
                        If Mod_Math.VAL_IsWithinTolerance(tempval, tempvalHoek, tolerance) = True Then
                            'nothing changed enough. Nothing to re-do!
                            i = i
                        Else
                            'even if this slice does not match the prior val
                            'we don't need to set the nonrecalculate flag
                            'that is used for slices where there are unequal internal forces on the boundaries.
                            'not an issue for this routine. 
                            'we do not exit sub early when not within tolerance, as that was handled in the prior iteration of the FS solution. 
                            'instead we will store the new C values.
                            'the FS solution will then be re-done based on the newly calculated values.
                            'we only set this to true here if a slice changed.
                            tempval = tempvalhoek
                            Slices(i).c1 = 0.5 * (Slices(i).c1 + c1)
                            Slices(i).c2 = 0.5 * (Slices(i).c2 + c2)
                            'the mean values of C for averaging between slices in a run using c1 and c2 or only c1.
                            Slices(i).c = 0.5 * (Slices(i).c1 + Slices(i).c2)
                            'not good, so we will set a flag to do it again!
                            ISTHISOKAY = False
                        End If

                    End If


                    .tB = ((tempval) / FS)

                    ERROR_SFY0 = Sum_SFY(S.Slices(i), DR_Side)
                    ERROR_SFY1 = SUM_BaseFY(.N, .tB, .anDIR)
                    ERROR_SFY2 = ERROR_SFY0 - ERROR_SFY1

                    ERROR_SFY(i) = ERROR_SFY2 'NOTAR: EN PROGRAMAS BASADOS EN SOLO BISHOP VARIABLE S QUE ACALCULA UN FACTOR DE SEGURIDAD NUEVO A CADA DOVELA. . .
                    NEW_FS(i) = FS
                    If Math.Abs(ERROR_SFY2) > TOL_SFY * ERROR_SFY0 Then
                        Xbi = S.Slices(i).EiL 'Entrada externa
                        Xbi = S.Slices(i).EiR 'Salida externa
                        Xbi = S.Slices(i).SFX 'Fuerza de cizalla entre dovelas
                        If DR_Side <= 0 Then
                            If S.Slices(i).EiR = 0 And i < nSlices Then ' Condiciones por cuña de empuje, en un talud de vagonetas. . .
                                SliceNONRECALCULATE = i + 1
                            End If
                        End If
                    End If

                End With
            Next

            If FLAG_RecalculateFS = True Then
                For i = SliceNONRECALCULATE To SliceNONRECALCULATE_MAX
                    Sigma_Fs0 = Sigma_Fs0 + NEW_FS(i)
                Next
                TryNewFSvalue = Sigma_Fs0 / (SliceNONRECALCULATE_MAX - SliceNONRECALCULATE + 1)
            End If
            'here we see if the newly calculated normal mobilized shear strength on the base
            'matches the shear design value calculated using uncorrected strengths. 
            'if it differs significantly then this will return false to tell the FS calculation
            'to re-calculate.
            If ISTHISOKAY = False Then
                Dim relError As Double = 0.01
                tolerance = Math.Abs(relError * (sumFB)) 'error absoluto entre el valor obtenido de [F] y el valor de [F] usado en la iteracion
                If VAL_IsWithinTolerance(sumFB, sumFBhoek, tolerance) = True Then
                    'nothing changed enough. Nothing to re-do!
                    ISTHISOKAY = True
                End If
            End If

            Return ISTHISOKAY
        End Function

        ''' <summary>
        ''' This is the vertical component of the base normal and base shear. For example, with Ang
        ''' = 30°, N = 200 and TB = 90 the result is 100 + 77.9 = 177.9. Ang must use the same anDIR
        ''' convention as Sum_SFY.
        ''' </summary>
        Function SUM_BaseFY(ByRef N As Double, ByRef TB As Double, ByRef Ang As Double) As Double
            'Notar  >> Ang == anDIR
            SUM_BaseFY = N * Math.Sin(Ang) + TB * Math.Cos(Ang)
        End Function
        Function Sum_SFY(ByRef S As SlopeSlice, ByRef DR_Side As Integer) As Double
            ' This sums the applied vertical forces on the slice. The weight Wn is scaled by (1 -
            ' Az). The top water force enters through cos(aT), and the base pore force through
            ' cos(anDIR) with a minus sign. TL and TR enter with opposite signs scaled by the
            ' slice's DR_Side, so a shared boundary cancels between neighbours.
            Sum_SFY = (S.UtF + S.uTwave) * Math.Cos(S.aT) +
                                S.Wn * (1 - S.Az) +
                                S.QsurY + S.FsupY -
                                S.DR_Side * S.TL + S.DR_Side * S.TR -
                                S.UbF * Math.Cos(S.anDIR)
        End Function
        Function Slice_GenNormalAndBase(ByRef S As SlopeSlice, ByRef SUM_FY1 As Double, ByRef SUM_FX1 As Double) As Double
            Dim tempTB As Double, tempN As Double
            tempN = S.N
            tempTB = S.tB

            ' The denominator cos + tan*sin reduces to 1/cos(anDIR), so N = SUM_FY1*cos(anDIR) -
            ' SUM_FX1*sin(anDIR). It is undefined for a vertical base, where tan and 1/cos have no
            ' finite value.
            S.N = (SUM_FY1 - Math.Tan(S.anDIR) * SUM_FX1) / (Math.Cos(S.anDIR) + Math.Tan(S.anDIR) * Math.Sin(S.anDIR))
            S.tB = S.N * Math.Tan(S.anDIR) + (SUM_FX1 / Math.Cos(S.anDIR))

            ' This overwrites the slice's N and tB and returns a local factor of strength over
            ' |tB|. When tB is zero, the Double division gives Infinity or NaN rather than an
            ' exception.
            Slice_GenNormalAndBase = (S.N * Math.Tan(S.FR) + S.c * S.L) / Math.Abs(S.tB)
        End Function
        ''' <summary>
        ''' This returns the largest of the per-slice MP_FSmin values, so a single value satisfies
        ''' every slice. F_MIN starts at 0, so the result is never negative.
        ''' </summary>
        Function MP_FsMIN(ByRef S As SlidingSurface, ByRef LAMDA As Double) As Double
            Dim i As Integer
            Dim nSlices As Integer
            nSlices = S.Slices.GetUpperBound(0)
            Dim F_MIN As Double
            For i = 0 To nSlices
                F_MIN = Math.Max(F_MIN, S.Slices(i).MP_FSmin(LAMDA))
            Next
            MP_FsMIN = F_MIN
        End Function
        Sub MP_CalculateMXwater(ByRef S As SlidingSurface)
            Dim i As Integer
            Dim nSlices As Integer
            nSlices = S.Slices.GetUpperBound(0)
            Dim MXX As Double
            For i = 0 To nSlices
                MXX = S.Slices(i).MP_CalculateMXslice(S.Slices(i))
                ' The water moment is added onto the existing MFX, so each call adds it again to
                ' the values already there.
                S.Slices(i).MFX = S.Slices(i).MFX + MXX
            Next
        End Sub
        ''' <summary>
        ''' This applies support forces to the slices the supports act on. SUP_Type 0, 1 and 2
        ''' select Fx, Pall or Pult per row; SUP_Type 3 applies no supports at all. Dividing by the
        ''' spacing S gives force per metre of section. An exception at any support ends the loop
        ''' without an error, and the supports after it are not applied.
        ''' </summary>
        Sub MP_PlaceSupportFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer,
                                       ByRef tempUserCode As General_SoilCode, ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch,
                                       ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep)


            Dim SupForce1 As Double, SupForceTot As Double
            Dim i As Integer, SliceSUPL, SliceSUPR, SliceSUPM As Integer
            Dim FCDS As Double = 1.0#
            Dim SupInclination As Double, LineInclination As Double, FS_temp As Double = 0
            Dim XSUP As Double = 0, YSUP As Double = 0
            Dim Move_Lefofthr As Double
            Dim RightWallCen As Double
            Dim Esinc As Integer = 0
            Dim CRESTCASE As Integer
            Dim SupForcetemp As Double

            '------------------------------------------ M-B-P method
            If DS.Supports.Count <> 0 Then

                'Support configuration for all surfaces and Fs values can be calculated here.
                FCDS = 1
                If SL.SUP_Type <> 3 Then
                    Try
                        For i = 0 To DS.Supports.Count - 1
                            If DS.Supports(i).IsActive(MyN) = True Then
                                SliceSUPL = -1
                                SliceSUPM = -1
                                SliceSUPR = -1
                                ' A support whose head falls on no slice (-1) contributes nothing
                                ' to this surface.
                                SliceSUPM = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndex, True, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                If SliceSUPM >= 0 Then
                                    Select Case DS.Supports(i).Type
                                        Case 0 'tieback only
                                            If DS.UseRightWall = True And DS.Supports(i).WallIndexEnd >= 0 Then
                                                ' When the tendon ends on the right wall, the full
                                                ' force is applied there instead of a bond force
                                                ' worked out by EFF_Tieback.
                                                SliceSUPL = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndexEnd, False, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                            End If
                                            SupInclination = DS.Supports(i).Angle * Math.PI / 180
                                            LineInclination = SupInclination + Math.PI
                                            '-----------------
                                            Select Case SL.SUP_Type
                                                Case 0
                                                    SupForce1 = DS.Supports(i).Fx(MyN)
                                                Case 1
                                                    SupForce1 = DS.Supports(i).Pall(MyN)
                                                Case 2
                                                    SupForce1 = DS.Supports(i).Pult(MyN)
                                            End Select
                                            ' The sign is negative because the tieback pulls along
                                            ' LineInclination, which is its angle plus π.
                                            SupForce1 = -SupForce1 / DS.Supports(i).S 'kN/m
                                            If SliceSUPL < 0 Then
                                                FS_temp = EFF_Tieback(MyN, DS.Supports(i), S, MyB, P3.Tiebacks, RightWallCen, Move_Lefofthr, DR_Side, DS.ProjectInfo.UnitSystem, MySoils,
                                                                      tempUserCode, DS, XSUP, YSUP, SliceSUPR, Esinc, UseCustomLineMode, UseSlopeCodeB, P3)
                                                ' The bond force is applied only when a bond slice
                                                ' exists and FS_temp rounded to 3 decimals is at
                                                ' most 1. For example, FS_temp = 0.4 applies 40% of
                                                ' the selected row force.
                                                If SliceSUPR >= 0 And Math.Round(FS_temp, 3) <= 1 Then
                                                    Select Case SL.SUP_Type
                                                        Case 0
                                                            SupForcetemp = DS.Supports(i).Fx(MyN)
                                                        Case 1
                                                            SupForcetemp = DS.Supports(i).Pall(MyN)
                                                        Case 2
                                                            SupForcetemp = DS.Supports(i).Pult(MyN)
                                                    End Select
                                                    SupForcetemp = -SupForcetemp * FS_temp / DS.Supports(i).S 'kN/m
                                                    S.Slices(SliceSUPR).Force_GenerateMomentsForcesToSlices(SupForcetemp, XSUP, YSUP, LineInclination, DR_Side, Esinc)
                                                End If
                                            Else
                                                ' This point lies Lfree back along the tendon from
                                                ' the head (X, Z). For example, an angle of 15° with
                                                ' Lfree = 5 gives X - 4.83 and Z - 1.29.
                                                XSUP = DS.Supports(i).X - Math.Cos(SupInclination) * DS.Supports(i).Lfree 'ok
                                                YSUP = DS.Supports(i).Z - Math.Sin(SupInclination) * DS.Supports(i).Lfree 'ok
                                                S.Slices(SliceSUPL).Force_GenerateMomentsForcesToSlices(SupForce1, XSUP, YSUP, LineInclination, DR_Side, True)
                                            End If

                                        Case 1, 3 'Soil Nail Micro Pile
                                            SupInclination = DS.Supports(i).Angle * Math.PI / 180
                                            LineInclination = SupInclination + Math.PI
                                            '-----------------
                                            Select Case SL.SUP_Type
                                                Case 0
                                                    SupForce1 = DS.Supports(i).Fx(MyN)
                                                Case 1
                                                    SupForce1 = DS.Supports(i).Pall(MyN)
                                                Case 2
                                                    SupForce1 = DS.Supports(i).Pult(MyN)
                                            End Select
                                            SupForce1 = SupForce1 / DS.Supports(i).S
                                            ' The positive force at the head and the negative
                                            ' force at the Lfree point form a pair, so they cancel
                                            ' when both fall on slices of this surface.
                                            S.Slices(SliceSUPM).Force_GenerateMomentsForcesToSlices(SupForce1, DS.Supports(i).X, DS.Supports(i).Z, SupInclination, DR_Side, True)
                                            If DS.UseRightWall = True And DS.Supports(i).WallIndexEnd >= 0 Then
                                                SliceSUPL = ReturnSliceAtWallIndex(S.Slices, DS.Supports(i).WallIndexEnd, False, DS, DS.Supports(i).X, DS.Supports(i).Z)
                                            End If
                                            If SliceSUPL < 0 Then
                                                XSUP = DS.Supports(i).X - Math.Cos(SupInclination) * DS.Supports(i).Lfree 'N2
                                                YSUP = DS.Supports(i).Z - Math.Sin(SupInclination) * DS.Supports(i).Lfree 'N2

                                                ' When no right-wall slice exists, the far end is
                                                ' located by point. It is skipped when that point
                                                ' lies on no slice.
                                                SliceSUPR = ReturnSliceIndexAtPoint(Slices, XSUP, YSUP)
                                                If SliceSUPR >= 0 Then
                                                    S.Slices(SliceSUPR).Force_GenerateMomentsForcesToSlices(-SupForce1, XSUP, YSUP, LineInclination, DR_Side, True)
                                                End If
                                            Else
                                                XSUP = DS.Supports(i).X - Math.Cos(SupInclination) * DS.Supports(i).Lfree 'ok
                                                YSUP = DS.Supports(i).Z - Math.Sin(SupInclination) * DS.Supports(i).Lfree 'ok
                                                S.Slices(SliceSUPL).Force_GenerateMomentsForcesToSlices(-SupForce1, XSUP, YSUP, LineInclination, DR_Side, True)
                                            End If

                                        Case 2 'Soil Nail
                                            SupInclination = DS.Supports(i).Angle * Math.PI / 180
                                            LineInclination = SupInclination + Math.PI
                                            '-----------------
                                            Select Case SL.SUP_Type
                                                Case 0
                                                    SupForce1 = DS.Supports(i).Fx(MyN)
                                                Case 1
                                                    SupForce1 = DS.Supports(i).Pall(MyN)
                                                Case 2
                                                    SupForce1 = DS.Supports(i).Pult(MyN)
                                            End Select
                                            SupForce1 = SupForce1 / DS.Supports(i).S
                                            S.Slices(SliceSUPM).Force_GenerateMomentsForcesToSlices(SupForce1, DS.Supports(i).X, DS.Supports(i).Z, SupInclination, DR_Side, True)
                                            XSUP = DS.Supports(i).X - Math.Cos(SupInclination) * DS.Supports(i).Lfree 'N2
                                            YSUP = DS.Supports(i).Z - Math.Sin(SupInclination) * DS.Supports(i).Lfree 'N2
                                            SliceSUPR = ReturnSliceIndexAtPoint(Slices, XSUP, YSUP)
                                            If SliceSUPR >= 0 Then
                                                S.Slices(SliceSUPR).Force_GenerateMomentsForcesToSlices(-SupForce1, XSUP, YSUP, LineInclination, DR_Side, True)
                                            End If

                                        Case 4, 5 ' Strut, Stripdrain
                                            ' Struts and strip drains act at the head only, with
                                            ' angle 0 and no far-end reaction.
                                            SupForce1 = DS.Supports(i).Fx(MyN) / DS.Supports(i).S
                                            S.Slices(SliceSUPM).Force_GenerateMomentsForcesToSlices(SupForce1, DS.Supports(i).X, DS.Supports(i).Z, 0, DR_Side, True)

                                        Case 8, 9, 10 ' MSE 23Dec2021
                                            SupInclination = DS.Supports(i).Angle * Math.PI / 180
                                            LineInclination = SupInclination + Math.PI
                                            Select Case SL.SUP_Type
                                                Case 0
                                                    SupForce1 = DS.Supports(i).Fx(MyN)
                                                Case 1
                                                    SupForce1 = DS.Supports(i).Pall(MyN)
                                                Case 2
                                                    SupForce1 = DS.Supports(i).Pult(MyN)
                                            End Select
                                            SupForce1 = -SupForce1 / DS.Supports(i).S
                                            Dim reinforcementanchorfrictionangle As Double = CAP_MSE_Reinforcement_Tension(MyN, DS.Supports(i), S, MyB, RightWallCen, Move_Lefofthr, DR_Side, MySoils, tempUserCode, DS, XSUP, YSUP, SliceSUPR, Esinc, CRESTCASE)      'returns as degrees
                                            Dim reinforcementfaceconnection As Double = DS.Supports(i).ReturnMSEfaceConnectionStrength(MyN)      'this applies a maximum value when using the strength at the critical point of the reinforcement
                                            Dim reinforcementfaceconnectionULT As Double = DS.Supports(i).ReturnMSEfaceConnectionStrengthULT(MyN)      'this applies a maximum value when using the strength at the critical point of the reinforcement

                                            ' The MSE force is applied only when
                                            ' CAP_MSE_Reinforcement_Tension found a slice and
                                            ' returned a positive value.
                                            If SliceSUPR >= 0 And reinforcementanchorfrictionangle > 0 Then
                                                Select Case SL.SUP_Type
                                                    Case 0

                                                        SupForceTot = DS.Supports(i).Fx(MyN)
                                                        FS_temp = reinforcementanchorfrictionangle / DS.Supports(i).SoilReinfResults(MyN).sFu(0) 'required FS in order for there to not be tieback failure in this portion. this FS value controls the entire tensile chord.
                                                        ' The face-connection cap is the connection strength
                                                        ' plus the drop in sFu from index 0 to SliceSUPR.
                                                        ' For example, 20 + (50 - 30) caps the force at 40.
                                                        If reinforcementfaceconnection > 0 Then SupForceTot = Math.Min(reinforcementfaceconnection + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(SliceSUPR)), SupForceTot)         'convert from tension to compression
                                                    Case 1
                                                        SupForceTot = DS.Supports(i).PallSTR(MyN)
                                                        ' The Pall row uses the structural allowable value,
                                                        ' limited by the reinforcement value divided by
                                                        ' FS_GEO.
                                                        SupForceTot = Math.Min(SupForceTot, reinforcementanchorfrictionangle / DS.Supports(i).FS_GEO(MyN))
                                                        If reinforcementfaceconnection > 0 Then SupForceTot = Math.Min(reinforcementfaceconnection + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(SliceSUPR)), SupForceTot)         'convert from tension to compression
                                                    Case 2
                                                        SupForceTot = DS.Supports(i).PultSTR(MyN)
                                                        SupForceTot = Math.Min(SupForceTot, reinforcementanchorfrictionangle)
                                                        ' The Pult row uses the ultimate face-connection
                                                        ' strength for its cap instead of the allowable one.
                                                        If reinforcementfaceconnectionULT > 0 Then SupForceTot = Math.Min(reinforcementfaceconnectionULT + (DS.Supports(i).SoilReinfResults(MyN).sFu(0) - DS.Supports(i).SoilReinfResults(MyN).sFu(SliceSUPR)), SupForceTot)         'convert from tension to compression
                                                End Select

                                                SupForceTot = -SupForceTot / DS.Supports(i).S 'kN/m
                                                SupInclination = SupInclination + Math.PI
                                                S.Slices(SliceSUPR).Force_GenerateMomentsForcesToSlices(SupForceTot, XSUP, YSUP, LineInclination, DR_Side, Esinc)
                                            End If


                                    End Select
                                End If

                            End If
                        Next

                    Catch ex As Exception
                    End Try


                End If
            End If



        End Sub


    End Class


End Module
