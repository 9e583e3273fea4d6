''' <summary>
''' Scales down a cantilever wall's computed bending moments by a reduction factor read from
''' moment-reduction charts, driven by a wall flexibility number and the soil profile.
''' ApplyRowesMethod_Cantilever works out the retained height H and the embedment D from the stage
''' surfaces. ROWE_ReductionMethod then converts stiffness and lengths to common units and forms the
''' flexibility ratio. It takes the sand path if every counted soil spring is sand or silt,
''' otherwise the clay path if every counted spring is clay, and otherwise returns 1. The sand path
''' blends two tabulated curves by average friction angle, while the clay path reads polynomial
''' curves keyed on stability number, H/(H+D) and log10 of the flexibility ratio. Moments are scaled
''' only when the factor comes out below 1.
''' </summary>
Module MOD_RowesMethod


    ''' <summary>
    ''' Holds no fields, so every call works only from its arguments; results reach the wall through
    ''' Multiply_WallM.
    ''' </summary>
    Public Class RowesMethodOfMomentReduction
        ''' <summary>
        ''' Entry point for one stage MyN. The wall moments in MyW are changed in place only when
        ''' neither the UseWallFRA nor the UseWallFRP option is set on the stage and the computed
        ''' factor is below 1.
        ''' </summary>
        Sub ApplyRowesMethod_Cantilever(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef Soils As List(Of Soil))
            'Step 1 Evaluate H
            Dim H As Double
            Dim DR_IsInPlace As Boolean
            H = Find_Hexc(Windex, MyN, DS)
            Dim ELdredge_TOP As Double
            Dim ELdredge_BOTTOM As Double
            Dim ELBotActive As Double
            Dim D As Double
            '09/08/20
            ELdredge_TOP = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            ELdredge_BOTTOM = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            ELBotActive = ST.WallBottomActive
            ' For example, a lower surface at 10 and an active wall bottom at 2 give D = 8. If the
            ' active bottom sits at or above that surface, D <= 0 and ROWE_ReductionMethod returns
            ' 1, so nothing is scaled.
            D = ELdredge_BOTTOM - ELBotActive
            Dim AveEI As Double
            If ST.UseWallFRA = False And ST.UseWallFRP = False Then
                Dim Reduction As Double = 1
                'ignore tip deflection of piling for multi propped walls
                Reduction = ROWE_ReductionMethod(MyW, MyN, DS.ProjectInfo, H, D, ST.DR_Side, ST, Soils)
                ' A factor of exactly 1 leaves the moments alone, so moments are never increased
                ' here.
                If Reduction < 1 Then
                    Multiply_WallM(MyW, MyN, Reduction)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns the moment multiplier, which defaults to 1. The sand and clay curves are read
        ''' with different ratios: sand uses p, clay uses pprime.
        ''' </summary>
        Function ROWE_ReductionMethod(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef H As Double, ByRef D As Double, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef Soils As List(Of Soil)) As Double
            Dim Reduction As Double = 1
            Dim p As Double
            Dim pprime As Double
            Dim EI As Double
            Dim EIINGlobalUnits As Double = 1000
            Dim H_eng As Double
            Dim D_eng As Double
            Dim myEI As Double
            Dim myH As Double
            Dim myD As Double
            Dim myUnits As UnitConversion
            ' Needs both a positive retained height and a positive embedment; otherwise the factor
            ' stays 1.
            If H > 0 And D > 0 Then
                myH = H
                myD = D

                ' Stiffness is taken from the first EI entry for this stage and divided by MyW.S.
                myEI = MyW.EI(0, MyN) / MyW.S
                ' Unit systems above index 1 are converted toward UnitConvert(0). EI is scaled by
                ' E times Dx squared over L, H by the L factor and D by the D factor.
                If MyI.UnitSystem > 1 Then
                    myUnits = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0))
                    myEI = myEI * myUnits.E * myUnits.Dx ^ 2 / myUnits.L
                    myH = myH * myUnits.L
                    myD = myD * myUnits.D
                End If
                ' Applies a further factor of 1000 to EI after any unit conversion, for both the
                ' sand and the clay paths.
                myEI = myEI * EIINGlobalUnits

                H_eng = myH
                D_eng = myD

                EI = myEI
                ' Both lengths are multiplied by 12 before summing, so p = 12^4 × pprime = 20736 ×
                ' pprime. For example, pprime = 0.001 gives p ≈ 20.7.
                p = p_ratio(H_eng * 12, D_eng * 12, EI)
                pprime = p_ratio(H_eng, D_eng, EI)


                Dim ave_FR As Double

                Dim ave_c As Double
                ' Sand is tested first. When no spring meets the test, SandProfileApplies still
                ' returns True with an average of 0, and the sand branch then yields 1, so the
                ' clay branch is never reached.
                If SandProfileApplies(MyW, MyN, ave_FR, Soils) = True Then 'this routine returns the average Friction angle for all soils in the profile
                    Reduction = Rowe_InterpolateSand(ave_FR, p)
                ElseIf ClayProfileApplies(MyW, MyN, ave_c, Soils) = True Then
                    Dim Point As Double
                    Dim Hmsl As Double
                    Dim hp As Double
                    Dim H_SoilClayProfile As Double 'this is the height above el wallbottom active for clay calac
                    Dim ELBotActive As Double
                    Dim H_SoilClayProfile_i As Double
                    Dim SvC As Double
                    'need to find H and D for a clay
                    Point = Find_iAtEL(MyW, MyW.RES.iExc(MyN))
                    '09/08/20
                    Hmsl = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
                    ELBotActive = ST.WallBottomActive
                    ' Finds the result index at the active wall-bottom elevation; CInt rounds it
                    ' to the nearest whole index before it is used to index the stress arrays.
                    H_SoilClayProfile_i = Find_iAtEL(MyW, ELBotActive)
                    ' A DR_SIDE of zero or below reads vertical stress from the left side; any
                    ' positive value reads from the right.
                    If DR_SIDE <= 0 Then
                        SvC = MyW.SvL(CInt(H_SoilClayProfile_i), MyN)
                    Else
                        SvC = MyW.SvR(CInt(H_SoilClayProfile_i), MyN)
                    End If

                    ' The clay charts read this ratio. For example, H = 6 and D = 4 give 0.6.
                    ' Interpolateclay returns 1 above 0.8 and treats anything below 0.6 as 0.6.
                    hp = H / (D + H)
                    Dim N_StabNo As Double

                    ' Uses the averaged c of the clay springs and the vertical stress at the
                    ' active wall bottom.
                    N_StabNo = StabilityNumber(ave_c, SvC)
                    Reduction = Interpolateclay(pprime, N_StabNo, hp)



                End If
            End If
            ' Remains 1 when H or D is not positive or when the profile is neither all sand/silt
            ' nor all clay.
            Return Reduction
        End Function


        ''' <summary>
        ''' Maps the average friction angle in degrees to a factor. Below 32 the result is 1, above
        ''' 38 the very-compact curve is used, and in between the two curves are read at r and
        ''' passed with 32 and 38 to Find_VALinBetweenX.
        ''' </summary>
        Private Function Rowe_InterpolateSand(ByRef aveFR As Double, ByRef r As Double) As Double
            Dim Rw1 As Double
            Dim Rw2 As Double
            Dim L As Double
            Dim U As Double
            If aveFR < 32 Then
                'Friction angle is too low and the theory cant apply with our spreadsheet method so ignore this effect
                Rw1 = 1
            ElseIf aveFR >= 32 And aveFR <= 38 Then
                'Interpolate
                L = ROWE_Reduction_MediumCompactSand(r)
                U = ROWE_Reduction_VeryCompactSand(r)
                ' For example, aveFR = 35 sits midway between the 32 and 38 end points, with L
                ' from the medium curve and U from the very-compact curve.
                Rw1 = Find_VALinBetweenX(aveFR, 32, L, 38, U)
            ElseIf aveFR > 38 Then
                Rw1 = ROWE_Reduction_VeryCompactSand(r)
            End If

            Return Rw1

        End Function

        ''' <summary>
        ''' For example, H + D = 10 and EI = 1000 give 10^4 / 1000 = 10. An EI of zero gives a
        ''' Double division result of Infinity rather than an exception.
        ''' </summary>
        Function p_ratio(ByRef Hinches As Double, ByRef Dinches As Double, ByRef EI_lbs_in2 As Double) As Double
            p_ratio = ((Hinches + Dinches) ^ 4) / EI_lbs_in2


        End Function
        ''' <summary>
        ''' Reduction curve with 18 points: r rises from 6.7 to 200 while the moment ratio falls
        ''' from 1 to 0.3. The x values must stay ascending for the table lookup.
        ''' </summary>
        Private Function ROWE_Reduction_MediumCompactSand(ByRef r As Double) As Double
            Dim Red_Integrity As Double
            Dim r_dividedBy_D As Double()
            Dim Mr_over_Mmax As Double()
            ReDim r_dividedBy_D(17)
            ReDim Mr_over_Mmax(17)
            r_dividedBy_D(0) = 6.7
            Mr_over_Mmax(0) = 1
            r_dividedBy_D(1) = 7
            Mr_over_Mmax(1) = 0.97
            r_dividedBy_D(2) = 8
            Mr_over_Mmax(2) = 0.9
            r_dividedBy_D(3) = 10
            Mr_over_Mmax(3) = 0.8
            r_dividedBy_D(4) = 12
            Mr_over_Mmax(4) = 0.74
            r_dividedBy_D(5) = 14
            Mr_over_Mmax(5) = 0.69
            r_dividedBy_D(6) = 16
            Mr_over_Mmax(6) = 0.65
            r_dividedBy_D(7) = 18
            Mr_over_Mmax(7) = 0.62
            r_dividedBy_D(8) = 20
            Mr_over_Mmax(8) = 0.6
            r_dividedBy_D(9) = 30
            Mr_over_Mmax(9) = 0.52
            r_dividedBy_D(10) = 40
            Mr_over_Mmax(10) = 0.48
            r_dividedBy_D(11) = 50
            Mr_over_Mmax(11) = 0.45
            r_dividedBy_D(12) = 60
            Mr_over_Mmax(12) = 0.43
            r_dividedBy_D(13) = 70
            Mr_over_Mmax(13) = 0.4
            r_dividedBy_D(14) = 80
            Mr_over_Mmax(14) = 0.39
            r_dividedBy_D(15) = 100
            Mr_over_Mmax(15) = 0.37
            r_dividedBy_D(16) = 150
            Mr_over_Mmax(16) = 0.33
            r_dividedBy_D(17) = 200
            Mr_over_Mmax(17) = 0.3

            ' Outside the table, r below 6.7 gives no reduction and r above 200 holds the last
            ' value of 0.3. For example, r = 9 falls between the points (8, 0.9) and (10, 0.8).
            If r < 6.7 Then
                Red_Integrity = 1
            ElseIf r > 200 Then
                Red_Integrity = 0.3
            Else
                ' The looked-up value comes back through Red_Integrity.
                Find_VALatX(r_dividedBy_D, Mr_over_Mmax, r, Red_Integrity, 0)
            End If

            Return Red_Integrity
        End Function
        ''' <summary>
        ''' Reduction curve with 19 points, from r = 5 (0.97) to r = 200 (0.28). It gives lower
        ''' factors than the medium curve at the same r.
        ''' </summary>
        Private Function ROWE_Reduction_VeryCompactSand(ByRef r As Double) As Double
            Dim Red_Integrity As Double
            Dim r_dividedBy_D As Double()
            Dim Mr_over_Mmax As Double()
            ReDim r_dividedBy_D(18)
            ReDim Mr_over_Mmax(18)
            r_dividedBy_D(0) = 5
            Mr_over_Mmax(0) = 0.97
            r_dividedBy_D(1) = 6
            Mr_over_Mmax(1) = 0.87
            r_dividedBy_D(2) = 7
            Mr_over_Mmax(2) = 0.8
            r_dividedBy_D(3) = 8
            Mr_over_Mmax(3) = 0.75
            r_dividedBy_D(4) = 10
            Mr_over_Mmax(4) = 0.67
            r_dividedBy_D(5) = 12
            Mr_over_Mmax(5) = 0.62
            r_dividedBy_D(6) = 14
            Mr_over_Mmax(6) = 0.58
            r_dividedBy_D(7) = 16
            Mr_over_Mmax(7) = 0.55

            r_dividedBy_D(8) = 18
            Mr_over_Mmax(8) = 0.52

            r_dividedBy_D(9) = 20
            Mr_over_Mmax(9) = 0.5

            r_dividedBy_D(10) = 30
            Mr_over_Mmax(10) = 0.44

            r_dividedBy_D(11) = 40
            Mr_over_Mmax(11) = 0.41

            r_dividedBy_D(12) = 50
            Mr_over_Mmax(12) = 0.39

            r_dividedBy_D(13) = 60
            Mr_over_Mmax(13) = 0.37
            r_dividedBy_D(14) = 70
            Mr_over_Mmax(14) = 0.36
            r_dividedBy_D(15) = 80
            Mr_over_Mmax(15) = 0.35
            r_dividedBy_D(16) = 100
            Mr_over_Mmax(16) = 0.33
            r_dividedBy_D(17) = 150
            Mr_over_Mmax(17) = 0.3
            r_dividedBy_D(18) = 200
            Mr_over_Mmax(18) = 0.28


            ' Below 5 the result jumps to 1 rather than to the table's first value of 0.97; above
            ' 200 it holds 0.28.
            If r < 5 Then
                Red_Integrity = 1
            ElseIf r > 200 Then
                Red_Integrity = 0.28
            Else
                Find_VALatX(r_dividedBy_D, Mr_over_Mmax, r, Red_Integrity, 0)
            End If

            Return Red_Integrity
        End Function

        ''' <summary>
        ''' Stiff-wall clay chart read by stability number S and height ratio a. There are separate
        ''' curves for a = 0.6, 0.7 and 0.8. Each curve is 1 below its lower S threshold and holds a
        ''' fixed floor above S = 2.25.
        ''' </summary>
        Private Function ROWE_Reduction_StiffWallsClay(ByRef S As Double, ByRef a As Double) As Double
            Dim Red_StabNo As Double

            ' Values of a at 0.6 or below all use the 0.6 curve.
            If a <= 0.6 Then  '(Hc / (D + Hc)) <= 0.6 Then
                If S < 0.28 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.58
                Else
                    ' For example, S = 1 gives about 0.623 on this sixth-order fit.
                    Red_StabNo = (0.7004 * S ^ 6) - (5.8056 * S ^ 5) + (19.249 * S ^ 4) - (32.492 * S ^ 3) + (29.292 * S ^ 2) - (13.358 * S) + 3.0374
                End If
            ElseIf (a > 0.6) And (a < 0.7) Then
                Dim S1_6 As Double
                Dim S1_7 As Double
                If S < 0.28 Then
                    S1_6 = 1
                ElseIf S > 2.25 Then
                    S1_6 = 0.58
                Else
                    S1_6 = (0.7004 * S ^ 6) - (5.8056 * S ^ 5) + (19.249 * S ^ 4) - (32.492 * S ^ 3) + (29.292 * S ^ 2) - (13.358 * S) + 3.0374
                End If

                If S < 0.31 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.63
                Else
                    S1_7 = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If
                Find_InterValPoint(a, S, S1_6, 0.6, S, S1_7, 0.7, S, Red_StabNo)

            ElseIf a = 0.7 Then

                If S < 0.31 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.63
                Else
                    Red_StabNo = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If
            ElseIf (a > 0.7) And (a < 0.8) Then
                Dim S1_7 As Double
                Dim S1_8 As Double
                If S < 0.31 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.63
                Else
                    S1_7 = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If

                If S < 0.35 Then
                    S1_8 = 1
                ElseIf S > 2.25 Then
                    S1_8 = 0.68
                Else
                    ' The 0.8 curve is a cubic; S = 1 gives about 0.737.
                    S1_8 = (-0.1143 * S ^ 3) + (0.5802 * S ^ 2) - (0.9866 * S) + 1.2576
                End If
                Find_InterValPoint(a, S, S1_7, 0.7, S, S1_8, 0.8, S, Red_StabNo)

            Else
                If S < 0.35 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.68
                Else
                    Red_StabNo = (-0.1143 * S ^ 3) + (0.5802 * S ^ 2) - (0.9866 * S) + 1.2576
                End If
            End If
            Return Red_StabNo
        End Function

        ''' <summary>
        ''' Working-stress clay chart. It has the same a banding and S clamping as the stiff-wall
        ''' chart, but its own coefficients and floors of 0.46, 0.5 and 0.55.
        ''' </summary>
        Private Function ROWE_Reduction_WorkingStressClay(ByRef S As Double, ByRef a As Double) As Double
            Dim Red_StabNo As Double

            If a <= 0.6 Then  '(Hc / (D + Hc)) <= 0.6 Then
                If S < 0.31 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.46
                Else
                    ' For example, S = 1 gives about 0.548 on this curve.
                    Red_StabNo = (1.5641 * S ^ 6) - (12.704 * S ^ 5) + (41.068 * S ^ 4) - (67.194 * S ^ 3) + (58.306 * S ^ 2) - (25.383 * S) + 4.8907
                End If
            ElseIf (a > 0.6) And (a < 0.7) Then
                Dim S1_6 As Double
                Dim S1_7 As Double
                If S < 0.31 Then
                    S1_6 = 1
                ElseIf S > 2.25 Then
                    S1_6 = 0.46
                Else
                    S1_6 = (1.5641 * S ^ 6) - (12.704 * S ^ 5) + (41.068 * S ^ 4) - (67.194 * S ^ 3) + (58.306 * S ^ 2) - (25.383 * S) + 4.8907
                End If

                If S < 0.32 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.5
                Else
                    S1_7 = (0.1571 * S ^ 6) - (1.5801 * S ^ 5) + (6.4218 * S ^ 4) - (13.443 * S ^ 3) + (15.228 * S ^ 2) - (8.8913 * S) + 2.6804

                End If
                ' Blends the 0.6 and 0.7 working-stress curves by a, in the same way as the
                ' stiff-wall chart.
                Find_InterValPoint(a, S, S1_6, 0.6, S, S1_7, 0.7, S, Red_StabNo)

            ElseIf a = 0.7 Then

                If S < 0.32 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.5
                Else
                    Red_StabNo = (0.1571 * S ^ 6) - (1.5801 * S ^ 5) + (6.4218 * S ^ 4) - (13.443 * S ^ 3) + (15.228 * S ^ 2) - (8.8913 * S) + 2.6804
                End If
            ElseIf (a > 0.7) And (a < 0.8) Then
                Dim S1_7 As Double
                Dim S1_8 As Double
                If S < 0.32 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.5
                Else
                    S1_7 = (0.1571 * S ^ 6) - (1.5801 * S ^ 5) + (6.4218 * S ^ 4) - (13.443 * S ^ 3) + (15.228 * S ^ 2) - (8.8913 * S) + 2.6804
                End If

                If S < 0.32 Then
                    S1_8 = 1
                ElseIf S > 2.25 Then
                    S1_8 = 0.55
                Else
                    S1_8 = (0.3203 * S ^ 6) - (2.267 * S ^ 5) + (6.0472 * S ^ 4) - (7.5568 * S ^ 3) + (4.6994 * S ^ 2) - (1.9073 * S) + 1.3187
                End If
                Find_InterValPoint(a, S, S1_7, 0.7, S, S1_8, 0.8, S, Red_StabNo)

            Else
                If S < 0.32 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.55
                Else
                    Red_StabNo = (0.3203 * S ^ 6) - (2.267 * S ^ 5) + (6.0472 * S ^ 4) - (7.5568 * S ^ 3) + (4.6994 * S ^ 2) - (1.9073 * S) + 1.3187
                End If
            End If
            Return Red_StabNo
        End Function

        ''' <summary>
        ''' Yield-point clay chart. It reuses the stiff-wall polynomials, but with later S
        ''' thresholds (0.31, 0.37, 0.39) and lower floors (0.43, 0.46, 0.48).
        ''' </summary>
        Private Function ROWE_Reduction_YieldPointOfPilingClay(ByRef S As Double, ByRef a As Double) As Double
            Dim Red_StabNo As Double

            If a <= 0.6 Then  '(Hc / (D + Hc)) <= 0.6 Then
                If S < 0.31 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.43
                Else
                    ' This is the same sixth-order fit as the stiff-wall 0.6 curve; only the
                    ' cut-offs around it differ.
                    Red_StabNo = (0.7004 * S ^ 6) - (5.8056 * S ^ 5) + (19.249 * S ^ 4) - (32.492 * S ^ 3) + (29.292 * S ^ 2) - (13.358 * S) + 3.0374
                End If
            ElseIf (a > 0.6) And (a < 0.7) Then
                Dim S1_6 As Double
                Dim S1_7 As Double
                If S < 0.31 Then
                    S1_6 = 1
                ElseIf S > 2.25 Then
                    S1_6 = 0.43
                Else
                    S1_6 = (0.7004 * S ^ 6) - (5.8056 * S ^ 5) + (19.249 * S ^ 4) - (32.492 * S ^ 3) + (29.292 * S ^ 2) - (13.358 * S) + 3.0374
                End If

                If S < 0.37 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.46
                Else
                    S1_7 = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If
                Find_InterValPoint(a, S, S1_6, 0.6, S, S1_7, 0.7, S, Red_StabNo)

            ElseIf a = 0.7 Then

                If S < 0.37 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.46
                Else
                    Red_StabNo = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If
            ElseIf (a > 0.7) And (a < 0.8) Then
                Dim S1_7 As Double
                Dim S1_8 As Double
                If S < 0.37 Then
                    S1_7 = 1
                ElseIf S > 2.25 Then
                    S1_7 = 0.46
                Else
                    S1_7 = (0.6358 * S ^ 6) - (5.1894 * S ^ 5) + (16.913 * S ^ 4) - (28.035 * S ^ 3) + (24.861 * S ^ 2) - (11.283 * S) + 2.7925
                End If

                If S < 0.39 Then
                    S1_8 = 1
                ElseIf S > 2.25 Then
                    S1_8 = 0.48
                Else
                    S1_8 = (-0.1143 * S ^ 3) + (0.5802 * S ^ 2) - (0.9866 * S) + 1.2576
                End If
                Find_InterValPoint(a, S, S1_7, 0.7, S, S1_8, 0.8, S, Red_StabNo)

            Else
                If S < 0.39 Then
                    Red_StabNo = 1
                ElseIf S > 2.25 Then
                    Red_StabNo = 0.48
                Else
                    Red_StabNo = (-0.1143 * S ^ 3) + (0.5802 * S ^ 2) - (0.9866 * S) + 1.2576
                End If
            End If
            Return Red_StabNo
        End Function

        ''' <summary>
        ''' Chooses among the three clay charts by log10 of r. The breaks are at -3.1 and -2.6, with
        ''' blending between them and between -2.6 and -2.
        ''' </summary>
        Private Function ROWE_Reduction_Clay(ByRef S As Double, ByRef r As Double, ByRef a As Double) As Double
            Dim Red_StabNo As Double
            Dim log_r As Double
            ' An r of zero gives -Infinity, which lands in the stiff-wall branch.
            log_r = Math.Log10(r)

            Dim S1_1 As Double
            Dim S1_2 As Double
            If log_r <= -3.1 Then
                Red_StabNo = ROWE_Reduction_StiffWallsClay(S, a)
            ElseIf (log_r > -3.1) And (log_r < -2.6) Then
                S1_1 = ROWE_Reduction_StiffWallsClay(S, a)
                S1_2 = ROWE_Reduction_WorkingStressClay(S, a)
                Find_InterValPoint(log_r, S, S1_1, -3.1, S, S1_2, -2.6, S, Red_StabNo)
            ElseIf log_r = -2.6 Then
                Red_StabNo = ROWE_Reduction_WorkingStressClay(S, a)
            ElseIf (log_r > -2.6) And (log_r < -2) Then
                S1_1 = ROWE_Reduction_WorkingStressClay(S, a)
                ' Math.E (about 2.718) is above 0.8, so the yield-point chart is read on its a >=
                ' 0.8 curve whatever a is.
                S1_2 = ROWE_Reduction_YieldPointOfPilingClay(S, Math.E)
                Find_InterValPoint(log_r, S, S1_1, -2.6, S, S1_2, -2, S, Red_StabNo)
            Else
                Red_StabNo = ROWE_Reduction_YieldPointOfPilingClay(S, Math.E)
            End If
            Return Red_StabNo
        End Function

        ''' <summary>
        ''' Returns True only if every active spring with positive vertical stress on its side is
        ''' sand or silt. On True, aveFR holds their mean friction angle in degrees. On the first
        ''' other spring it returns False with aveFR only partly summed, which callers ignore.
        ''' </summary>
        Private Function SandProfileApplies(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef aveFR As Double, ByRef Soils As List(Of Soil)) As Boolean
            Dim isSand As Boolean
            Dim SoilLayers As Integer
            isSand = False
            Dim i As Integer
            aveFR = 0
            ' Checks four springs at each result index: left I/J, tested against left vertical
            ' stress, and right I/J, tested against right vertical stress.
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.SpLI(i).IsActive(MyN) = True And MyW.SvL(i, MyN) > 0 Then
                    If SoilSpringIsSandOrSilt(MyW.SpLI(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveFR = aveFR + MyW.SpLI(i).Fr(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True And MyW.SvL(i, MyN) > 0 Then
                    If SoilSpringIsSandOrSilt(MyW.SpLJ(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveFR = aveFR + MyW.SpLJ(i).Fr(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpRI(i).IsActive(MyN) = True And MyW.SvR(i, MyN) > 0 Then
                    If SoilSpringIsSandOrSilt(MyW.SpRI(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveFR = aveFR + MyW.SpRI(i).Fr(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True And MyW.SvR(i, MyN) > 0 Then
                    If SoilSpringIsSandOrSilt(MyW.SpRJ(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveFR = aveFR + MyW.SpRJ(i).Fr(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
            Next i
            isSand = True
            If aveFR > 0 Then
                ' Friction angles are stored in radians. For example, two springs of 0.6 rad
                ' average to 0.6 rad, which is about 34.4 degrees.
                aveFR = aveFR * (1 / SoilLayers)
                aveFR = aveFR * (180 / Math.PI)
            End If
            Return isSand
        End Function

        ''' <summary>
        ''' Same scan as SandProfileApplies, but it requires clay and averages c without any unit
        ''' change. It returns True with aveSU = 0 when no spring is counted.
        ''' </summary>
        Private Function ClayProfileApplies(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef aveSU As Double, ByRef Soils As List(Of Soil)) As Boolean
            Dim isClay As Boolean
            Dim SoilLayers As Integer
            isClay = False
            Dim i As Integer
            aveSU = 0
            For i = 0 To MyW.RES.EL.GetUpperBound(0)
                If MyW.SpLI(i).IsActive(MyN) = True And MyW.SvL(i, MyN) > 0 Then
                    If SoilSpringIsClay(MyW.SpLI(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveSU = aveSU + MyW.SpLI(i).c(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpLJ(i).IsActive(MyN) = True And MyW.SvL(i, MyN) > 0 Then
                    If SoilSpringIsClay(MyW.SpLJ(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveSU = aveSU + MyW.SpLJ(i).c(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpRI(i).IsActive(MyN) = True And MyW.SvR(i, MyN) > 0 Then
                    If SoilSpringIsClay(MyW.SpRI(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveSU = aveSU + MyW.SpRI(i).c(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
                If MyW.SpRJ(i).IsActive(MyN) = True And MyW.SvR(i, MyN) > 0 Then
                    If SoilSpringIsClay(MyW.SpRJ(i), Soils, MyN) = False Then
                        Exit Function
                    Else
                        aveSU = aveSU + MyW.SpRJ(i).c(MyN)
                        SoilLayers = SoilLayers + 1
                    End If
                End If
            Next i
            isClay = True
            If aveSU > 0 Then
                ' The guard skips the division when the sum is 0, which also covers the case where
                ' no spring was counted.
                aveSU = aveSU * (1 / SoilLayers)
            End If
            Return isClay
        End Function

        ''' <summary>
        ''' Reads the clay charts at log10(p) and ratio alpha1. It blends stiff-wall with
        ''' working-stress up to -2.6, and working-stress with yield-point up to -2. Beyond -2 it
        ''' uses the yield chart alone, passing the clamped ratio to every chart.
        ''' </summary>
        Function Interpolateclay(ByRef p As Double, ByRef StabNumber As Double, ByVal alpha1 As Double) As Double
            Dim S1_p As Double
            S1_p = 1
            Dim aUsed As Double
            aUsed = alpha1
            Dim log_p As Double
            ' A p of zero gives -Infinity, which falls in the stiff-wall band. A negative p gives
            ' NaN, which matches no band, so the result stays 1.
            log_p = Math.Log10(p)

            If aUsed > 4 / 5 Then 'interpolation beyond a = .8 is unknown and not covered by the graph
                Return S1_p
            ElseIf aUsed < 3 / 5 Then
                aUsed = 3 / 5
            End If
            ' For example, p = 0.005 gives a log of about -2.30, which falls in the working-stress
            ' to yield-point band.
            If log_p <= -3.1 Then
                S1_p = ROWE_Reduction_StiffWallsClay(StabNumber, aUsed)

            ElseIf log_p > -3.1 And log_p <= -2.6 Then
                Dim k1_p As Double
                Dim k2_p As Double
                k1_p = ROWE_Reduction_StiffWallsClay(StabNumber, aUsed)
                k2_p = ROWE_Reduction_WorkingStressClay(StabNumber, aUsed)
                ' Upper band edges are inclusive here: a log of exactly -2.6 falls in this blend
                ' rather than the next one.
                S1_p = Find_VALinBetweenX(log_p, -3.1, k1_p, -2.6, k2_p)
            ElseIf log_p > -2.6 And log_p <= -2 Then
                Dim k1_p As Double
                Dim k2_p As Double
                k1_p = ROWE_Reduction_WorkingStressClay(StabNumber, aUsed)
                k2_p = ROWE_Reduction_YieldPointOfPilingClay(StabNumber, aUsed)
                S1_p = Find_VALinBetweenX(log_p, -2.6, k1_p, -2, k2_p)

            ElseIf log_p > -2 Then
                S1_p = ROWE_Reduction_YieldPointOfPilingClay(StabNumber, aUsed)
            End If
            Return S1_p
        End Function
        ''' <summary>
        ''' Any soil index below zero returns the Boolean default of False. Otherwise the index must
        ''' be a valid position in MySL.
        ''' </summary>
        Private Function SoilSpringIsSandOrSilt(ByRef S As SoilSpring, ByRef MySL As List(Of Soil), ByRef MyN As Integer) As Boolean
            If S.SoilIndex(MyN) >= 0 Then
                If MySL(S.SoilIndex(MyN)).SoilType = GeneralSoilModel.Sand Or MySL(S.SoilIndex(MyN)).SoilType = GeneralSoilModel.Silt Then
                    Return True
                End If
            End If

        End Function

        ''' <summary>
        ''' Counts only the Clay model; sand, silt and any other type return False.
        ''' </summary>
        Private Function SoilSpringIsClay(ByRef S As SoilSpring, ByRef MySL As List(Of Soil), ByRef MyN As Integer) As Boolean
            If S.SoilIndex(MyN) >= 0 Then
                If MySL(S.SoilIndex(MyN)).SoilType = GeneralSoilModel.Clay Then
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns 1.25 × Su divided by the vertical stress. For example, Su = 50 and stress = 100
        ''' give 0.625. A zero stress with a positive Su gives Infinity, which the charts cap at
        ''' their S &gt; 2.25 floor.
        ''' </summary>
        Function StabilityNumber(ByRef Su As Double, ByRef gammaEbyH As Double) As Double
            Dim N_StabNo As Double
            N_StabNo = 1.25 * Su / gammaEbyH
            Return N_StabNo
        End Function


    End Class


End Module
