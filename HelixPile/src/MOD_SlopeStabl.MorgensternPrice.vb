' Computes a slope's factor of safety on a sliding surface by iterating the factor of safety
' together with an interslice-force scaling factor lambda (Morgenstern–Price, or Spencer when the
' interslice function is fixed at 1). CalculateForOneStage prepares soils, design code and driving
' side for one stage and hands off to AnalyzeSlopeStability. Slope_MorgensternPrice scans the
' slices and picks the plain or the Hoek-Brown iteration. Each pass must call MP_SetSlicePHI, then
' MP_SetSlicePSI, then MP_FSequation6, then MP_CalculateEI and MP_Lamda_EQ10, because each step
' reads the per-slice fields MP_PHi, MP_PSi, EiL and EiR that the step before it wrote. DR_Side <=
' 0 marches from slice 0 toward the last slice, and any other value marches the other way.
Imports System.Math
Imports System.Windows.Forms
Imports DeepExCloud
Imports HelixPile.MODsoils
Imports Newtonsoft.Json.Linq

Partial Module MOD_SlopeStabl
    Partial Class SlidingSurface
        ''' <summary>
        ''' Receives the converged factor of safety through the S argument of the Morgenstern–Price
        ''' routines, at the same time as FSrot.
        ''' </summary>
        Public FSx As Double

        ''' <summary>
        ''' Returns a multiplier that defaults to 1. A slice adds its X unbalance only when its
        ''' FsupX is nonzero and the unbalance differs from the rounded TOL1 × width. The result is
        ''' (sum of those unbalances + total width) / total width.
        ''' </summary>
        Function CorrectionRebalanceSliceForceBalanceX(ByRef SL() As SlopeSlice, ByRef TOL1 As Double, ByRef MyI As ProjectInformation) As Double
            CorrectionRebalanceSliceForceBalanceX = 1.0#
            Dim TOT_Force_X As Double = 0.0#
            Dim TOT_Force_Y As Double = 0.0#
            Dim DX As Double = 0.0#
            Dim MyUB As Integer = SL.GetUpperBound(0)
            Dim i As Integer
            Dim Rebalance(MyUB) As Double
            Dim FX_i(MyUB) As Double
            Dim DX_i(MyUB) As Double
            Dim TOT_Force_X_SUppNOTN As Double = 0.0#
            Dim TOT_Force_Y_SUppNOTN As Double = 0.0#
            For i = 0 To MyUB
                ' Each slice's unbalanced X force, evaluated with the project information.
                FX_i(i) = SL(i).ForceXunbalance(MyI)
                Rebalance(i) = SL(i).FsupX
                ' Horizontal projection of the slice base, tB × cos(anDIR).
                DX_i(i) = SL(i).tB * Cos(SL(i).anDIR)
                If Rebalance(i) = 0.0# Then GoTo goNext
                ' The comparison is exact against a value rounded to a whole number, so only an
                ' unbalance that lands exactly on that integer counts as balanced.
                If FX_i(i) = Round(TOL1 * DX_i(i)) Then GoTo goNext
                TOT_Force_X_SUppNOTN += Rebalance(i)
                TOT_Force_Y_SUppNOTN += FX_i(i)
' Skipped slices still land here, so DX is the horizontal width of the whole surface, not only of
' the contributing slices.
goNext:
                DX += DX_i(i)
            Next
            If DX > 0.0# Then
                ' Example: width 10 and contributing unbalance 2 give (2 + 10) / 10 = 1.2. When DX
                ' is not positive, the default 1 is returned.
                CorrectionRebalanceSliceForceBalanceX = (TOT_Force_Y_SUppNOTN + DX) / DX
            End If
        End Function

        ''' <summary>
        ''' Same multiplier scheme as the X-balance version, but only slices flagged WallIntersected
        ''' contribute their X unbalance. FsupX plays no part here.
        ''' </summary>
        Function CorrectionRebalanceSliceMobShear(ByRef SL() As SlopeSlice, ByRef TOL1 As Double, ByRef MyI As ProjectInformation) As Double
            CorrectionRebalanceSliceMobShear = 1.0#
            Dim TOT_Force_X As Double = 0.0#
            Dim TOT_Force_Y As Double = 0.0#
            Dim DX As Double = 0.0#
            Dim MyUB As Integer = SL.GetUpperBound(0)
            Dim i As Integer
            Dim Rebalance(MyUB) As Double
            Dim FX_i(MyUB) As Double
            Dim DX_i(MyUB) As Double
            Dim TOT_Force_X_SUppNOTN As Double = 0.0#
            Dim TOT_Force_Y_SUppNOTN As Double = 0.0#
            For i = 0 To MyUB
                FX_i(i) = SL(i).ForceXunbalance(MyI)
                DX_i(i) = SL(i).tB * Cos(SL(i).anDIR)
                If FX_i(i) = Round(TOL1 * DX_i(i)) Then GoTo goNext
                ' A slice whose unbalance equals the rounded TOL1 × width has already jumped to
                ' goNext and is never added, even when it touches the wall.
                If SL(i).WallIntersected = True Then TOT_Force_X_SUppNOTN += FX_i(i)
goNext:
                DX += DX_i(i)
            Next
            ' The result stays 1 unless the width is positive and some wall slice added a nonzero
            ' unbalance. Example: width 8 and unbalance -2 give 0.75.
            If DX > 0.0# And TOT_Force_X_SUppNOTN <> 0.0# Then
                CorrectionRebalanceSliceMobShear = (TOT_Force_X_SUppNOTN + DX) / DX
            End If
        End Function

        ''' <summary>
        ''' Lowest elevation of the surface: it starts from the first slice's Zs1 and then takes the
        ''' smaller of that and each slice's Zs2. Without slices it returns the sentinel -10000.
        ''' </summary>
        Public Function GetMinElevation() As Double
            If Slices Is Nothing Then Return -10000.0#
            Dim Zmin As Double = Slices(0).Zs1
            For i As Integer = 0 To Slices.GetUpperBound(0)
                Zmin = MIN(Zmin, Slices(i).Zs2)
            Next
            Return Zmin
        End Function

        ''' <summary>
        ''' Runs the slope-stability analysis for stage i when the stage requests it and the slope
        ''' module is enabled. Otherwise it shows a "not activated" message, in Italian when
        ''' LangNumber is 1 and in English otherwise. Failures inside the analysis are caught and
        ''' recorded on the stage instead of being raised.
        ''' </summary>
        Sub CalculateForOneStage(ByRef i As Integer, ByRef DS As DesignSection, ByRef TXT_UP As TextBox, ByRef MyFRM As FormMainNew, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim S As SlidingSurface = New SlidingSurface
            Dim UseCustomSoilCode As Boolean = False
            Dim tempUserCode As General_SoilCode
            Dim tempSoils As List(Of Soil)
            Dim j As Integer
            Dim SUC As Integer
            Dim s2 As Integer
            Dim m As Integer
            tempUserCode = New General_SoilCode(0)
            ' The design code starts from a reset state and may be replaced below by one of the
            ' stage's multiple codes.
            Call Reset_SoilCode(tempUserCode)
            tempSoils = New List(Of Soil)
            UseCustomSoilCode = DS.SlopeSR(0).UseCustomSoilCode
            If DS.Staging(0).S(i).AnalyzeSlopeStability Then
                If EnableSlopeItems = True Then
                    ' Each project soil is copied into a new Soil object, so the analysis works on
                    ' tempSoils rather than on P3.Soils.
                    Dim soilUB As Integer = P3.Soils.Count - 1
                    For j = 0 To soilUB
                        tempSoils.Add(New Soil(False))
                        P3.Soils(j).CopyTo(tempSoils(j), False, False)
                    Next
                    s2 = i
                    If DS.Staging(0).S(i).AnalyzeSlopeStability = True Then
                        Dim y As SlopeSearch
                        ' A negative index means the stage has no stage-specific assumptions, so
                        ' the section-wide search settings SlopeSR(0) are used.
                        SUC = SlopeStabilityStageAssumptions.GetObjectIndexFromStageNumber(DS.SlopeStageAssumptions, i)
                        If SUC < 0 Then
                            y = DS.SlopeSR(0)
                        Else
                            y = DS.SlopeStageAssumptions(SUC).SlopeSR
                        End If
                        UseCustomSoilCode = y.UseCustomSoilCode
                        If EnableSlopeItems = True Then
                            With Me
                                ' The driving side is first taken from the left wall (Staging(0))
                                ' and stored in this instance's DR_Side field.
                                .DR_Side = DrivingSide(s2, DS.Staging(0).Wres, DS.Staging(0).S(i), DS.Staging(0).S(i), DS.Water(0, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils, tempUserCode, DS, 0, DS.UseCustomLineMode, DS.Staging(0).MyWall, P3)
                            End With
                            Try
                                ' A zero driving side from the left wall is recomputed from the
                                ' right wall (Staging(1)), but only when the section uses a right
                                ' wall.
                                If DR_Side = 0 And DS.UseRightWall Then
                                    DR_Side = DrivingSide(s2, DS.Staging(1).Wres, DS.Staging(1).S(i), DS.Staging(1).S(i), DS.Water(1, i), P3.Borings(DS.BoringIndex), DS.ProjectInfo.UnitSystem, tempSoils, tempUserCode, DS, 1, DS.UseCustomLineMode, DS.Staging(1).MyWall, P3)
                                End If
                                ' A fresh surface is installed before the analysis.
                                ' FSslopeMinSuggested = -1 marks that no suggested minimum is
                                ' available yet.
                                DS.Staging(0).S(i).SlopeSur = New SlidingSurface
                                DS.Staging(0).S(i).FSslopeMinSuggested = -1.0#
                                ' With multiple codes on, only the first code flagged in stage 0's
                                ' list is loaded into tempUserCode, and the loop stops at that
                                ' code.
                                If DS.Staging(0).S(0).UseMultipleCodes Then
                                    m = 0
                                    For j = 0 To DS.Staging(0).S(0).MultCode.Count - 1
                                        If DS.Staging(0).S(0).Mult_Codes(j) = True Then
                                            m = DS.Staging(0).S(0).MultCode(j).UserCodeIndex
                                            Call DS.Return_TempUserCode(i, m, tempUserCode)
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' The search runs on the local surface S. The stage's SlopeSur is
                                ' passed by reference as the place that receives the result.
                                Call S.AnalyzeSlopeStability(i, DS, tempUserCode, DR_Side, P3.Borings(DS.BoringIndex), tempSoils, y, 0, DS.Staging(0).S(i).SLP, DS.Staging(0).S(i).SlopeSur, TXT_UP, 0, DS.UseCustomLineMode, UseCustomSoilCode, MyFRM, MyScratch, OptRecordScratch, P3)
                            Catch ex As Exception
                                ' Any exception from the driving-side calculation, the code
                                ' selection or the analysis leaves the stage marked as not
                                ' calculated.
                                DS.Staging(0).S(i).SlopeStabIsCalculated = False
                            End Try
                        Else
                            If LangNumber = 1 Then
                                MsgBox("Modulo VSP non attivo", MsgBoxStyle.OkOnly, MyProgName & ":  Modulo non attivo.")
                            Else
                                MsgBox("Slope stability module not activated", MsgBoxStyle.OkOnly, MyProgName & ":  Feature not activated.")
                            End If
                            Exit Sub

                        End If
                    End If ' If DS.Staging(0).S(i).AnalyzeSlopeStability = True Then
                Else
                    If LangNumber = 1 Then
                        MsgBox("Modulo VSP non attivo", MsgBoxStyle.OkOnly, MyProgName & ":  Modulo non attivo.")
                    Else
                        MsgBox("Slope stability module not activated", MsgBoxStyle.OkOnly, MyProgName & ":  Feature not activated.")
                    End If
                    Exit Sub
                End If
            End If
        End Sub

        ''' <summary>
        ''' Dispatcher. If any slice has SoilType2 = 5 with HB_StrengthModel2 &gt;= 1, the
        ''' Hoek-Brown variant runs, otherwise the base variant. Both variants receive the same
        ''' arguments unchanged.
        ''' </summary>
        Sub Slope_MorgensternPrice(ByRef MyN As Integer,
                                   ByRef DS As DesignSection,
                                   ByRef S As SlidingSurface,
                                   ByRef SL As SlopeSearch,
                                   ByRef MyB As Boring,
                                   ByRef DR_Side As Integer,
                                   ByRef SLP As SlopePoint,
                                   ByRef y3D1 As Double, ByRef y3D2 As Double, ByRef MyU As Integer,
                                   ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseSpencer As Boolean)

            Dim UseBase As Boolean = True
            Dim j As Integer
            For j = 0 To S.Slices.GetUpperBound(0)
                If S.Slices(j).SoilType2 = 5 AndAlso S.Slices(j).HB_StrengthModel2 >= 1 Then
                    UseBase = False
                    Exit For
                End If
            Next
            If UseBase = True Then
                Call Slope_MorgensternPrice_Base(MyN, DS, S, SL, MyB, DR_Side, SLP, y3D1, y3D2, MyU, MySoils, tempUserCode, UseSpencer)
                Exit Sub
            Else
                Call Slope_MorgensternPrice_withHoekBrown(MyN, DS, S, SL, MyB, DR_Side, SLP, y3D1, y3D2, MyU, MySoils, tempUserCode, UseSpencer)
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Fixed-point iteration on the factor of safety and lambda. Each pass computes the factor
        ''' of safety twice, first from the incoming FSx and then from that result, and then updates
        ''' the interslice forces and lambda. It stops once lambda moves by no more than TOL and the
        ''' factor of safety stays within SL.TOL. Results go to S.FSrot, S.FSrotExists and S.FSx,
        ''' and nothing is written when the loop runs out first.
        ''' </summary>
        Sub Slope_MorgensternPrice_Base(ByRef MyN As Integer,
                                        ByRef DS As DesignSection,
                                        ByRef S As SlidingSurface,
                                        ByRef SL As SlopeSearch,
                                        ByRef MyB As Boring,
                                        ByRef DR_Side As Integer,
                                        ByRef SLP As SlopePoint,
                                         ByRef y3D1 As Double, ByRef y3D2 As Double, ByRef MyU As Integer,
                                        ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseSpencer As Boolean)

            Dim s1 As Integer
            Dim j As Integer
            Dim N_SUB As Integer

            ' This local FSx is the iterate and hides the class field of the same name.
            Dim FSx As Double = SL.MP_FSinitial
            Dim FSr As Double = 1.0#

            Dim FSr_MIN As Double

            N_SUB = S.Slices.GetUpperBound(0)

            ' DEVSTD is handed to MP_CalculateN_Tbase. TOL is the absolute convergence band on
            ' lambda.
            Dim DEVSTD As Double = 0.025 'Standard Deviation
            Dim TOL As Double = 0.0001

            Dim N As Double

            Dim FS_backup As Double

            Dim N_backup(N_SUB) As Double
            Dim T_backup(N_SUB) As Double
            Dim UseBackup As Boolean = False

            ' The exponents shape the interslice function set by MP_SetFiX, and lamdaZERO is the
            ' starting lambda.
            Dim mEXP As Double = SL.MP_mEXP
            Dim vEXP As Double = SL.MP_vEXP
            Dim lamdaZERO As Double = SL.MP_LamdaZero

            ' X extents of the surface. They are passed to MP_SetFiX in swapped order when the
            ' driving side is positive, so the function is measured from the driving end.
            Dim Xs1 As Double = S.Slices(0).Xs1
            Dim Xs2 As Double = S.Slices(N_SUB).Xs2
            Dim x_L As Double
            Dim x_R As Double

            Dim F_LV = tempUserCode.S(0).F_LV

            Dim LIMP(N_SUB) As Double
            Dim LIMS(N_SUB) As Double
            Dim DX(N_SUB) As Double

            Dim F_XL As Double
            Dim F_XR As Double

            Dim COS_ALFA(N_SUB) As Double
            Dim SIN_ALFA(N_SUB) As Double

            Dim FSSumFX As Double
            Dim FSSumFY As Double

            Dim PHi As Double 'not used here
            Dim PSi As Double 'not used here

            Dim R1 As Double
            Dim T1 As Double
            Dim R2 As Double
            Dim T2 As Double
            Dim gammav As Double
            Dim gammaw As Double
            Dim Cohesion As Double
            Dim FIRad As Double

            Dim TANfiBASE As Double
            Dim TANfiSIDES As Double

            Dim DXp As Double

            Dim anDIR As Double
            Dim sena As Double
            Dim cosa As Double

            Dim tau As Double
            Dim NA As Double
            Dim Trifle As Double

            Dim fx_MULTI As Double

            Dim UB As Double
            Dim LB As Double

            Dim UseCheck As Boolean
            Dim RelaxB As Double
            Dim RelaxU As Double

            Dim PtanA As Double

            Dim FNS_A As Double
            Dim FNS_B As Double
            Dim FNS_C As Double
            Dim FNS_D As Double

            Dim SupplementMobShear As Double
            Dim SupplementAlpha As Double

            Dim Trifle1 As Double = 1.0#
            Dim U_Nobase As Double = 0.0#
            Dim NcorrectionAvailableNailMeth As Double

            Dim FSr_new As Double
            Dim FSmin As Double
            ' Step used to lift a factor of safety above FSmin, and it grows with the pass count.
            ' Example: on pass 3 a value below FSmin becomes FSmin + 0.15.
            Dim TOLf As Double = 0.05
            Dim iteration As Integer = 0

            Dim nIter = 0
            Dim refinedFS As Double

            ' Per-slice setup that stays fixed during the iteration: base-angle sines and cosines,
            ' the force sums, the R and T terms, and the interslice function values.
            For s1 = 0 To N_SUB
                COS_ALFA(s1) = Cos(S.Slices(s1).an)
                SIN_ALFA(s1) = Sin(S.Slices(s1).an)
                S.Slices(s1).SetSumFy()
                S.Slices(s1).MP_SetRiTi()
                If UseSpencer = False Then
                    If DR_Side <= 0 Then
                        S.Slices(s1).MP_SetFiX(mEXP, vEXP, Xs1, Xs2)
                    Else
                        S.Slices(s1).MP_SetFiX(mEXP, vEXP, Xs2, Xs1)
                    End If
                Else
                    ' Spencer's case uses a constant interslice function of 1 on both sides of
                    ' every slice.
                    S.Slices(s1).MP_F_xL = 1.0#
                    S.Slices(s1).MP_F_xR = 1.0#
                End If
            Next
            Dim UseCheck1 As Boolean = False
            Dim RelaxF As Double = 1.0
            FSmin = 1.0#
            iteration = 1

            ' Initial floor. Example: FSmin 1.2 with a starting FSx of 1.0 gives FSx = 1.25.
            Call MP_SetSlicePHI(S, lamdaZERO, FSx)
            FSmin = MP_FsMIN(S, lamdaZERO)
            If FSx < FSmin Then
                FSx = FSmin + 0.05
            End If
            FSx = MAX(FSmin, FSx)
            ' At most SL.nIter + 1 passes. Since iteration starts at 1 and is incremented first,
            ' it equals s1 + 2 inside the pass.
            For s1 = 0 To SL.nIter 'Loop
                iteration = iteration + 1
                ' First half-step: PHI from the current FSx, the floor check, PSI along the
                ' driving direction, then a new factor of safety from the equation.
                Call MP_SetSlicePHI(S, lamdaZERO, FSx)
                FSmin = MP_FsMIN(S, lamdaZERO)
                If FSx < FSmin Then
                    FSx = FSmin + TOLf * iteration
                End If
                Call MP_SetSlicePSI(S, lamdaZERO, FSx, DR_Side)
                FSr = MP_FSequation6(S, DR_Side)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                ' Second half-step: the same sequence repeated with the freshly computed FSr, so
                ' every pass refines the value twice.
                Call MP_SetSlicePHI(S, lamdaZERO, FSr)
                FSmin = MP_FsMIN(S, lamdaZERO)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                Call MP_SetSlicePSI(S, lamdaZERO, FSr, DR_Side)
                FSr = MP_FSequation6(S, DR_Side)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                ' The interslice forces are rebuilt from the final FSr, and lambda is then
                ' re-solved from those forces.
                Call MP_CalculateEI(S, FSr, DR_Side)
                N = MP_Lamda_EQ10(S, DR_Side)
                ' Convergence requires lambda to change by at most TOL. The s1 >= 1 condition
                ' forces at least two passes.
                If Abs(lamdaZERO - N) <= TOL And s1 >= 1 Then
                    ' Relative band on the factor of safety. Example: FSx 1.5 and SL.TOL 0.01
                    ' accept an FSr between 1.485 and 1.515.
                    If FSr >= FSx * (1.0# - SL.TOL) And FSr <= FSx * (1.0# + SL.TOL) Then
                        UseCheck = False
                        ' MP_CalculateN_Tbase sets UseCheck when its base-force check fails, and
                        ' it supplies FS_backup as an alternative start value.
                        Call MP_CalculateN_Tbase(S, DR_Side, N, FSr, DEVSTD, N_backup, T_backup, UseCheck, FS_backup)
                        If UseCheck = True Then 'Try with new FSx
                            ' With iteration = s1 + 2, this branch is taken only in the final
                            ' passes. It exits quietly in silent mode, otherwise it shows a
                            ' message and returns without a result.
                            If iteration > SL.nIter Then
                                If RunInSilentMode Then Exit For
                                MsgBox("Tolerance not met, corrections failed", vbOKOnly, "Slope stability analysis did not converge")
                                Exit Sub
                            Else
                                ' The backup value flows through FSx = FSr below and becomes the
                                ' start of the next pass.
                                FSr = FS_backup
                            End If
                        Else
                            If SL.UseAvailableNailShearMethod = True Then
                                ' Optional shift of the factor of safety by the nail shear spread
                                ' over the base length.
                                FSr = ReturnFSforavailableNailShearMethod(S, FSr)
                            End If
                            S.FSrot = FSr
                            S.FSrotExists = True
                            S.FSx = FSr 'added 26.0.4.1
                            ' Leaves the loop after storing the converged result.
                            GoTo NextSliceSurface
                        End If
                    End If
                End If
                ' Otherwise the new lambda and factor of safety seed the next pass.
                lamdaZERO = N
                FSx = FSr
            Next
NextSliceSurface:

        End Sub

        ''' <summary>
        ''' Same iteration as the base variant, but the converged state is checked by a Hoek-Brown
        ''' helper selected by SL.HoekBrownMode. When the helper returns False, the slice R and T
        ''' terms are rebuilt and the whole loop restarts from L0, keeping the current lambda and
        ''' FSx. The iteration counter is never reset, so a restart does not bring back the full
        ''' budget of passes.
        ''' </summary>
        Sub Slope_MorgensternPrice_withHoekBrown(ByRef MyN As Integer,
                             ByRef DS As DesignSection,
                             ByRef S As SlidingSurface,
                             ByRef SL As SlopeSearch,
                             ByRef MyB As Boring,
                             ByRef DR_Side As Integer,
                             ByRef SLP As SlopePoint,
                             ByRef y3D1 As Double, ByRef y3D2 As Double, ByRef MyU As Integer,
                             ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef UseSpencer As Boolean)

            Dim s1 As Integer
            Dim j As Integer
            Dim N_SUB As Integer

            Dim FSx As Double = SL.MP_FSinitial
            Dim FSr As Double = 1.0#

            Dim FSr_MIN As Double

            N_SUB = S.Slices.GetUpperBound(0)

            Dim DEVSTD As Double = 0.025 'Standard Deviation
            Dim TOL As Double = 0.0001

            Dim N As Double

            Dim FS_backup As Double

            Dim N_backup(N_SUB) As Double
            Dim T_backup(N_SUB) As Double
            Dim UseBackup As Boolean = False

            Dim mEXP As Double = SL.MP_mEXP
            Dim vEXP As Double = SL.MP_vEXP
            Dim lamdaZERO As Double = SL.MP_LamdaZero

            Dim Xs1 As Double = S.Slices(0).Xs1
            Dim Xs2 As Double = S.Slices(N_SUB).Xs2
            Dim x_L As Double
            Dim x_R As Double

            Dim F_LV = tempUserCode.S(0).F_LV

            Dim LIMP(N_SUB) As Double
            Dim LIMS(N_SUB) As Double
            Dim DX(N_SUB) As Double

            Dim F_XL As Double
            Dim F_XR As Double

            Dim COS_ALFA(N_SUB) As Double
            Dim SIN_ALFA(N_SUB) As Double

            Dim FSSumFX As Double
            Dim FSSumFY As Double

            Dim PHi As Double 'not used here
            Dim PSi As Double 'not used here

            Dim R1 As Double
            Dim T1 As Double
            Dim R2 As Double
            Dim T2 As Double
            Dim gammav As Double
            Dim gammaw As Double
            Dim Cohesion As Double
            Dim FIRad As Double

            Dim TANfiBASE As Double
            Dim TANfiSIDES As Double

            Dim DXp As Double

            Dim anDIR As Double
            Dim sena As Double
            Dim cosa As Double

            Dim tau As Double
            Dim NA As Double
            Dim Trifle As Double

            Dim fx_MULTI As Double

            Dim UB As Double
            Dim LB As Double

            Dim UseCheck As Boolean
            Dim RelaxB As Double
            Dim RelaxU As Double

            Dim PtanA As Double

            Dim FNS_A As Double
            Dim FNS_B As Double
            Dim FNS_C As Double
            Dim FNS_D As Double

            Dim SupplementMobShear As Double
            Dim SupplementAlpha As Double

            Dim Trifle1 As Double = 1.0#
            Dim U_Nobase As Double = 0.0#
            Dim NcorrectionAvailableNailMeth As Double

            Dim FSr_new As Double
            Dim FSmin As Double
            Dim TOLf As Double = 0.05
            Dim iteration As Integer = 0

            Dim nIter = 0
            Dim refinedFS As Double

            For s1 = 0 To N_SUB
                COS_ALFA(s1) = Cos(S.Slices(s1).an)
                SIN_ALFA(s1) = Sin(S.Slices(s1).an)
                S.Slices(s1).SetSumFy()
                S.Slices(s1).MP_SetRiTi()
                If UseSpencer = False Then
                    If DR_Side <= 0 Then
                        S.Slices(s1).MP_SetFiX(mEXP, vEXP, Xs1, Xs2)
                    Else
                        S.Slices(s1).MP_SetFiX(mEXP, vEXP, Xs2, Xs1)
                    End If
                Else
                    S.Slices(s1).MP_F_xL = 1.0#
                    S.Slices(s1).MP_F_xR = 1.0#
                End If
            Next
            Dim UseCheck1 As Boolean = False
            Dim RelaxF As Double = 1.0
            FSmin = 1.0#
            iteration = 1
            FSmin = 1.0#
            ' lambda is reset once before L0, so a restart continues from the last lambda instead
            ' of the initial one.
            lamdaZERO = SL.MP_LamdaZero
L0:
            Call MP_SetSlicePHI(S, lamdaZERO, FSx)
            FSmin = MP_FsMIN(S, lamdaZERO)
            If FSx < FSmin Then
                FSx = FSmin + 0.05
            End If
            FSx = MAX(FSmin, FSx)
            For s1 = 0 To SL.nIter 'Loop
                iteration = iteration + 1
                ' A hard cap of 1000 passes counted over all restarts, which bounds how often GoTo
                ' L0 can repeat.
                If iteration > 1000 Then Exit For
                Call MP_SetSlicePHI(S, lamdaZERO, FSx)
                FSmin = MP_FsMIN(S, lamdaZERO)
                If FSx < FSmin Then
                    FSx = FSmin + TOLf * iteration
                End If
                Call MP_SetSlicePSI(S, lamdaZERO, FSx, DR_Side)
                FSr = MP_FSequation6(S, DR_Side)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                Call MP_SetSlicePHI(S, lamdaZERO, FSr)
                FSmin = MP_FsMIN(S, lamdaZERO)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                Call MP_SetSlicePSI(S, lamdaZERO, FSr, DR_Side)
                FSr = MP_FSequation6(S, DR_Side)
                If FSr < FSmin Then
                    FSr = FSmin + TOLf * iteration
                End If
                Call MP_CalculateEI(S, FSr, DR_Side)
                N = MP_Lamda_EQ10(S, DR_Side)
                If Abs(lamdaZERO - N) <= TOL And s1 >= 1 Then
                    If FSr >= FSx * (1.0# - SL.TOL) And FSr <= FSx * (1.0# + SL.TOL) Then
                        UseCheck = False
                        Dim UseMOHR As Boolean
                        ' Mode 0 uses the full Hoek-Brown base check and mode 1 the shear-only
                        ' check. The helper's return value decides whether the restart below is
                        ' needed.
                        Select Case SL.HoekBrownMode
                            Case 0
                                UseMOHR = MP_CalculateN_Tbase_HoekBrown(S, DR_Side, N, FSr, DEVSTD, N_backup, T_backup, UseCheck, FS_backup)
                            Case 1
                                UseMOHR = MP_CalculateN_Tbase_HoekBrownSHEARONLY(S, DR_Side, N, FSr, DEVSTD, N_backup, T_backup, UseCheck, FS_backup)
                        End Select
                        ' The R and T terms are recalculated on every slice before the restart,
                        ' because the helper may have changed the slice strength inputs they
                        ' depend on.
                        If UseMOHR = False Then
                            For Each MyS In S.Slices
                                MyS.MP_SetRiTi()
                            Next
                            GoTo L0
                        End If
                        If UseCheck = True Then 'Try with new FSx
                            If iteration > SL.nIter Then
                                If RunInSilentMode Then Exit For
                                MsgBox("Tolerance not met, corrections failed", vbOKOnly, "Slope stability analysis did not converge")
                                Exit Sub
                            Else
                                FSr = FS_backup
                            End If
                        Else
                            If SL.UseAvailableNailShearMethod = True Then
                                FSr = ReturnFSforavailableNailShearMethod(S, FSr)
                            End If
                            S.FSrot = FSr
                            S.FSrotExists = True
                            S.FSx = FSr 'added 26.0.4.1
                            ' Returns at once after storing the converged result, so the code
                            ' after the loop is never reached in that case.
                            Exit Sub
                        End If
                    End If
                End If
                lamdaZERO = N
                FSx = FSr
            Next

        End Sub

        ''' <summary>
        ''' Adds the nail base resistance to the factor of safety: (L × FS + Tnails) / L = FS +
        ''' Tnails / L, with L the total base length. Example: L 20, Tnails 4 and FS 1.3 give 1.5.
        ''' </summary>
        Function ReturnFSforavailableNailShearMethod(ByRef S As SlidingSurface, ByRef FSinit As Double) As Double

            Dim LSUM As Double = 0.0#
            Dim TSUM As Double = 0.0#
            For i = 0 To S.Slices.GetUpperBound(0)
                LSUM += S.Slices(i).tB
                TSUM += S.Slices(i).tBnails
            Next
            Return (LSUM * FSinit + TSUM) / LSUM

        End Function

        ''' <summary>
        ''' Sets each slice's PHI for the given lambda and factor of safety. Negative values are
        ''' lifted to 0.00001, so PHI stays positive and nonzero where the force equations divide by
        ''' it.
        ''' </summary>
        Sub MP_SetSlicePHI(ByRef S As SlidingSurface, ByRef LAMDA As Double, ByRef FStemp As Double)

            Dim i As Integer
            For i = 0 To S.Slices.GetUpperBound(0)
                S.Slices(i).MP_SetPHI(LAMDA, FStemp)
                If S.Slices(i).MP_PHi < 0.0 Then S.Slices(i).MP_PHi = 0.00001
            Next

        End Sub

        ''' <summary>
        ''' Stores each slice's PSI transfer coefficient on the slice that precedes it in the
        ''' marching direction, computing it with the next slice's method and the preceding slice's
        ''' PHI. With DR_Side &lt;= 0, slices 0 to N_SUB-1 get a value and the last slice keeps its
        ''' old one. Otherwise slices 1 to N_SUB get a value and slice 0 keeps its old one.
        ''' </summary>
        Sub MP_SetSlicePSI(ByRef S As SlidingSurface, ByRef LAMDA As Double, ByRef FStemp As Double, ByRef DR_SIDE As Integer)

            Dim i As Integer
            Dim N_SUB As Integer = S.Slices.GetUpperBound(0)

            Dim PSITEMP(N_SUB) As Double

            If DR_SIDE <= 0 Then
                For i = 1 To N_SUB
                    S.Slices(i - 1).MP_PSi = S.Slices(i).MP_SetPSIminus1(LAMDA, FStemp, S.Slices(i - 1).MP_PHi)
                    PSITEMP(i - 1) = S.Slices(i).MP_PSi
                Next
            Else
                For i = N_SUB - 1 To 0 Step -1
                    S.Slices(i + 1).MP_PSi = S.Slices(i).MP_SetPSIminus1(LAMDA, FStemp, S.Slices(i + 1).MP_PHi)
                    PSITEMP(i + 1) = S.Slices(i).MP_PSi
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the slice where the interslice force first becomes nonzero on the driving end.
        ''' Example: with left-to-right marching and EiR values 0, 0, 3, 5, the result is 2. When
        ''' every searched value is zero, it falls back to the end slice (0 or N_SUB).
        ''' </summary>
        Function MP_StartNonZeroEi(ByRef S As SlidingSurface, ByRef DR_Side As Integer) As Integer
            Dim i As Integer
            Dim j As Integer
            Dim N_SUB As Integer = S.Slices.GetUpperBound(0)
            If DR_Side <= 0 Then
                i = 0
                If S.Slices(i).EiR = 0.0# Then
                    For j = 1 To N_SUB - 1
                        If S.Slices(j).EiR > 0.0# Then
                            i = j
                            Exit For
                        End If
                    Next
                End If
            Else
                i = N_SUB
                ' The search starts at N_SUB, which is already known to be zero, so in effect it
                ' checks N_SUB-1 down to 1.
                If S.Slices(i).EiL = 0.0# Then
                    For j = N_SUB To 1 Step -1
                        If S.Slices(j).EiL > 0.0# Then
                            i = j
                            Exit For
                        End If
                    Next
                End If
            End If
            Return i
        End Function

        ''' <summary>
        ''' Force on the far side of slice i: (PSI × E × PHI of the previous slice + FS × T_i - R_i)
        ''' / PHI_i, clamped at zero. Example: 0.9 × 10 × 1 + 1.2 × 5 - 4 = 11, divided by PHI_i
        ''' 1.1, gives 10.
        ''' </summary>
        Function MP_Ei_Equation4(ByRef S As SlidingSurface, ByRef i As Integer, ByRef iMinus1 As Integer, ByRef FS As Double, ByRef DR_Side As Integer) As Double

            If DR_Side <= 0 Then
                ' For left-to-right marching, the previous slice's outgoing force is its
                ' right-side EiR.
                MP_Ei_Equation4 = (S.Slices(iMinus1).MP_PSi * S.Slices(iMinus1).EiR * S.Slices(iMinus1).MP_PHi + FS * S.Slices(i).MP_Ti - S.Slices(i).MP_Ri) / S.Slices(i).MP_PHi
                MP_Ei_Equation4 = MAX(MP_Ei_Equation4, 0.0#)
            Else
                ' For right-to-left marching, the previous slice's outgoing force is its left-side
                ' EiL.
                MP_Ei_Equation4 = (S.Slices(iMinus1).MP_PSi * S.Slices(iMinus1).EiL * S.Slices(iMinus1).MP_PHi + FS * S.Slices(i).MP_Ti - S.Slices(i).MP_Ri) / S.Slices(i).MP_PHi
                MP_Ei_Equation4 = MAX(MP_Ei_Equation4, 0.0#)
            End If

        End Function

        ''' <summary>
        ''' Marches the interslice forces across the surface. The first slice uses its own
        ''' entry-side force, and each later slice uses Equation4. The entry side of every slice is
        ''' copied from its neighbour's exit side, so adjacent slices share one boundary force.
        ''' </summary>
        Sub MP_CalculateEI(ByRef S As SlidingSurface, ByRef FS As Double, ByRef DR_Side As Integer)
            Dim i As Integer
            Dim N_SUB As Integer = S.Slices.GetUpperBound(0)
            If DR_Side <= 0 Then
                i = 0
                ' First slice: (EiL + FS × T - R) / PHI, clamped at zero. Example: EiL 0, FS 1.5,
                ' T 4, R 5 and PHI 1 give 1.
                S.Slices(i).EiR = (S.Slices(0).EiL + FS * S.Slices(i).MP_Ti - S.Slices(i).MP_Ri) / S.Slices(i).MP_PHi
                S.Slices(i).EiR = MAX(S.Slices(i).EiR, 0.0#)
                For i = 1 To N_SUB
                    S.Slices(i).EiR = MP_Ei_Equation4(S, i, i - 1, FS, DR_Side)
                    S.Slices(i).EiL = S.Slices(i - 1).EiR
                Next

            Else
                i = N_SUB
                ' Mirror of the first-slice step for right-to-left marching, starting from the
                ' last slice's EiR.
                S.Slices(i).EiL = (S.Slices(i).EiR + FS * S.Slices(i).MP_Ti - S.Slices(i).MP_Ri) / S.Slices(i).MP_PHi
                S.Slices(i).EiL = MAX(S.Slices(i).EiL, 0.0#)
                For i = N_SUB - 1 To 0 Step -1
                    S.Slices(i).EiL = MP_Ei_Equation4(S, i, i + 1, FS, DR_Side)
                    S.Slices(i).EiR = S.Slices(i + 1).EiL
                Next
            End If
        End Sub

        ''' <summary>
        ''' Solves lambda as the ratio of two sums taken from the first nonzero-force slice to the
        ''' far end. The numerator holds the interslice forces times the tangent of anDIR, the Ax ×
        ''' Wn moment-arm term about the mid-base elevation, the doubled UtF plus uTwave term and
        ''' the doubled MFX. The denominator holds the interslice forces weighted by the interslice
        ''' function values on each side.
        ''' </summary>
        Function MP_Lamda_EQ10(ByRef S As SlidingSurface, DR_Side As Integer) As Double

            Dim i As Integer 'Slice
            Dim N_SUB As Integer = S.Slices.GetUpperBound(0)
            Dim iStart As Integer
            Dim CalcFelement As Double
            Dim SUMF As Double = 0.0
            Dim SUMFxLR As Double = 0.0
            Dim CalcFXelement As Double

            iStart = MP_StartNonZeroEi(S, DR_Side)

            If DR_Side <= 0 Then
                For i = iStart To N_SUB
                    CalcFelement = S.Slices(i).DX * (S.Slices(i).EiR + S.Slices(i).EiL) * Tan(S.Slices(i).anDIR)
                    CalcFelement += S.Slices(i).Ax * S.Slices(i).Wn * 2.0# * (S.Slices(i).Zcw - 0.5 * (S.Slices(i).Zs1 + S.Slices(i).Zs2))
                    CalcFelement += 2.0# * (Slices(i).UtF + Slices(i).uTwave) * Sin(S.Slices(i).aTdir) * S.Slices(i).Hi
                    CalcFelement += 2.0# * Slices(i).MFX
                    SUMF += CalcFelement
                    CalcFXelement = S.Slices(i).DX * (S.Slices(i).MP_F_xL * S.Slices(i).EiL + S.Slices(i).MP_F_xR * S.Slices(i).EiR)
                    SUMFxLR += CalcFXelement
                Next
                ' Example: SUMF 6 and SUMFxLR 20 give lambda 0.3.
                MP_Lamda_EQ10 = SUMF / SUMFxLR
            Else
                For i = iStart To 0 Step -1
                    CalcFelement = S.Slices(i).DX * (S.Slices(i).EiR + S.Slices(i).EiL) * Tan(S.Slices(i).anDIR)
                    ' The right-to-left branch takes the absolute value of Ax, while the
                    ' left-to-right branch keeps its sign.
                    CalcFelement += Abs(S.Slices(i).Ax) * S.Slices(i).Wn * 2.0# * (S.Slices(i).Zcw - 0.5 * (S.Slices(i).Zs1 + S.Slices(i).Zs2))
                    CalcFelement += 2.0# * (Slices(i).UtF + Slices(i).uTwave) * Sin(S.Slices(i).aTdir) * S.Slices(i).Hi
                    CalcFelement += 2.0# * Slices(i).MFX
                    SUMF += CalcFelement
                    CalcFXelement = S.Slices(i).DX * (S.Slices(i).MP_F_xL * S.Slices(i).EiL + S.Slices(i).MP_F_xR * S.Slices(i).EiR)
                    SUMFxLR += CalcFXelement
                Next
                MP_Lamda_EQ10 = SUMF / SUMFxLR
            End If

        End Function

        ''' <summary>
        ''' Factor-of-safety equation: FS = (Σ R_j × Π PSI + R_last) / (Σ T_j × Π PSI + T_last),
        ''' where each product runs from slice j to the slice before the last one in the marching
        ''' direction. Example with three slices marching left to right from slice 0: the numerator
        ''' is R0 × PSI0 × PSI1 + R1 × PSI1 + R2.
        ''' </summary>
        Function MP_FSequation6(ByRef S As SlidingSurface, ByRef DR_Side As Integer) As Double
            Dim AA As Double
            Dim BB As Double
            Dim CC As Double
            Dim DD As Double
            Dim EE As Double

            Dim N_SUB As Integer = S.Slices.GetUpperBound(0)
            Dim i As Integer
            Dim j As Integer

            Dim iStart As Integer
            Dim iBase As Integer
            Dim iMinus As Integer
            Dim iBase_m1 As Integer
            If DR_Side <= 0 Then
                iBase = 0
                iStart = 1
                iMinus = N_SUB - 1
                iBase_m1 = N_SUB
                ' The start is moved past leading slices that carry no interslice force, replacing
                ' the default set just above.
                iBase = MP_StartNonZeroEi(S, DR_Side)
            Else
                iBase = N_SUB
                iStart = -1
                iMinus = 1
                iBase_m1 = 0
                iBase = MP_StartNonZeroEi(S, DR_Side)
            End If

            ' BB and CC start at zero by default. The inner loop builds the running PSI product
            ' from slice j to the second-to-last slice in the marching direction.
            For j = iBase To iMinus Step iStart
                EE = 1.0
                For i = j To iMinus Step iStart
                    EE *= S.Slices(i).MP_PSi
                Next
                BB += S.Slices(j).MP_Ri * EE
            Next

            For j = iBase To iMinus Step iStart
                DD = 1.0
                For i = j To iMinus Step iStart
                    DD *= S.Slices(i).MP_PSi
                Next
                CC += S.Slices(j).MP_Ti * DD
            Next

            ' The end slice's R and T enter without a PSI weight. A negative ratio is returned as
            ' its absolute value.
            AA = (BB + S.Slices(iBase_m1).MP_Ri) / (CC + S.Slices(iBase_m1).MP_Ti)
            If AA < 0.0 Then AA = Abs(AA)

            Return AA
        End Function

    End Class

End Module
