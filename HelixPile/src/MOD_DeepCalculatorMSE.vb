' Computes results for a reinforced-soil wall: ultimate bearing capacity beneath a base line, the
' weight, moment and load totals of that line, surcharge pressures along it, and a search over
' reinforcement length. The base line is built from soil sampled at a fixed elevation by
' MSE_SetBaseRTline, and the other routines read its per-point arrays indexed by stage. The
' weight, moment and force routines and the surcharge routine add into ByRef totals or into the qx
' array rather than resetting them, so callers zero them first. The length search first picks the
' stage with the lowest MSE sliding factor, then lengthens reinforcement until internal stress
' checks pass.
Imports Elegant.Ui
Imports MathNet.Numerics
Imports TriangleNet

Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculatorSimple

        ''' <summary>
        ''' Stresses and embedment come from an equivalent boring at xLOOK, while strength
        ''' parameters come from a boring at X. The result is zero when the base lies above the
        ''' ground surface.
        ''' </summary>
        Public Shared Function RT_Line_BearingCapacity_qU(ByVal MyN As Integer, ByRef X As Double, ByRef B As Double,
                                                          ByRef Z As Double, ByVal xLOOK As Double, ByRef MyW As MOD_WallResults.WallInstance,
                                                          ByRef R As MOD_RT_Line.RT_Line, ByVal BetaDeg As Double, ByRef ST As MOD_StageClass.Stage,
                                                          ByRef GWT As MODwater.GroundWaterStageData, ByRef MySoils As List(Of MODsoils.Soil),
                                                          ByRef MyB1 As MOD_BoringClass.Boring,
                                                          ByRef tempUsercode As MOD_SoilCodes.General_SoilCode,
                                                          ByRef DS As MOD_DesignSection.DesignSection,
                                                          ByRef UseCustomLineMode As Boolean, ByRef Beff_bear As Double, ByRef baseTiltRad As Double,
                                                          ByRef FX As Double, ByRef Nres As Double,
                                                          ByRef MyScratch As MOD_XmlResults.MyXML_Result, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim Bsoil2 As New MOD_BoringClass.Boring(False, False)
            ' Every custom-line regeneration below writes into Bsoil2, never into MyB1.
            MyB1.CopyTo(Bsoil2)
            ' The unit-system flag, read as 1 or 2 and up, picks how cohesion is converted before
            ' averaging.
            Dim qULimit As Integer = DS.ProjectInfo.UnitSystem
            Dim qU As Double
            Dim SVE_QUICK_Bottom, SVE_Y_SURFACE, SVE_Embed As Double
            ' Ten times B is passed to the bearing equation beside Beff_bear.
            Dim Bsize As Double = 10 * B
            Dim sumC, sumFRdeg As Double
            Dim tmpSoil As MODsoils.Soil

            ' hsoil sets how many sampling steps span the depth B below the base.
            Dim SVE_Incr, Nhalf As Double, hsoil As Integer 'soil subsegme numbers-increments
            hsoil = 20
            Dim Yincr As Double

            If UseCustomLineMode = True Then
                ' This boring at xLOOK serves the surface and vertical-stress lookups. The call at
                ' X further down replaces it before soil properties are sampled.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xLOOK, DS, Bsoil2, MySoils, P3)
            End If

            'Find Base Uw below bottom of footing for FS calcs
            SVE_Y_SURFACE = Y_SurfaceGeneral(MyN, xLOOK, DS, P3)
            SVE_Embed = SVE_Y_SURFACE - Z
            ' Rounding to ten decimals turns a floating difference near 1e-12 into zero, so a base
            ' at grade is not treated as lying above the surface.
            SVE_Embed = Math.Round(SVE_Embed, 10)
            SVE_QUICK_Bottom = SVE_QUICK(MyN, xLOOK, Z, Bsoil2, MySoils, DS, True, tempUsercode, P3)  'bottom of footing SVE

            ' With a negative embedment the base is above the ground and qU stays 0.
            If SVE_Embed < 0 Then
                qU = 0.0
            Else

                ' This is the vertical-stress gradient over one width B below the base. For
                ' example, 2.0 at the base and 3.2 at Z-B with B=2 give 0.6 per unit depth.
                SVE_Incr = (SVE_QUICK(MyN, xLOOK, Z - B, Bsoil2, MySoils, DS, True, tempUsercode, P3) - SVE_QUICK_Bottom) / B

                'now find average friction angle and C-cu for bearing capacity calcs
                Nhalf = hsoil

                tmpSoil = New MODsoils.Soil(False)

                If UseCustomLineMode = True Then
                    ' Must run after the stress lookups at xLOOK, because it rebuilds Bsoil2 at X
                    ' for the property samples.
                    DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, Bsoil2, MySoils, P3)
                End If

                ' The first sample sits just under the base so that it reads the soil beneath the
                ' base rather than at a layer boundary.
                Yincr = -0.001

                Dim YY = Z + Yincr

                'We want to average the soil properties at the base of the footing and beneath the footing for Nhalf of the total strip width
                tmpSoil = SoilAt_XYZ(MyN, X, YY, ST, Bsoil2, MyW, MySoils, tempUsercode, False, DS, False, False, False, P3.Slabs, P3)
                sumFRdeg += tmpSoil.FR
                sumC += tmpSoil.c
                ' Twenty samples step down by B/20 to depth B. Together with the first sample that
                ' makes 21 values, which matches the Nhalf+1 divisor. With B=4 the samples fall at
                ' 0.2, 0.4, up to 4.0 below the base.
                For n As Integer = 1 To CInt(Nhalf)
                    Dim YYY = Z - (B * n / Nhalf)
                    tmpSoil = SoilAt_XYZ(MyN, X, YYY, ST, Bsoil2, MyW, MySoils, tempUsercode, False, DS, False, False, False, P3.Slabs, P3)
                    sumFRdeg += tmpSoil.FR
                    sumC += tmpSoil.c
                Next

                ' Unit system 1 divides cohesion by 1000 and 2 or more scales it by ConvC. Any
                ' other value leaves it unscaled. Scaling the sum before dividing gives the same
                ' mean as scaling each sample.
                Select Case qULimit
                    Case 1
                        sumC /= 1000.0
                    Case Is >= 2
                        sumC *= DS.ProjectInfo.ConvC
                End Select
                sumC /= Nhalf + 1
                sumFRdeg /= Nhalf + 1

                Dim FTG As New MOD_Footings.Footing(Nothing)

                ' Unit factors of 1.0 are passed in for the base line R.
                Dim c_ACotPHI_local As Double = Calc_RT_Line_cACotPHI(MyN, R, ST, False, MyW, 1.0, 1.0)
                qU = FTG.BearingCapacityEquation_qU(MyScratch, Beff_bear, Bsize, True, False, SVE_Embed, BetaDeg, SVE_Incr, sumC, sumFRdeg, SVE_QUICK_Bottom, baseTiltRad, c_ACotPHI_local, FX, Nres, ST.Bearing_Capacity_Equation)
            End If

            Return qU

        End Function

        ''' <summary>
        ''' Adds the trapezoid area of factored vertical stress plus qy for each segment to sumWNET,
        ''' and its moment about xROT to MRES_W. Both are running totals. A line whose end points
        ''' share the same x adds nothing.
        ''' </summary>
        Public Shared Sub RT_LineCalculateWnetAndMoments(ByRef rb As MOD_RT_Line.RT_Line, ByRef MyN As Integer, ByRef xROT As Double, ByRef MRES_W As Double, ByRef sumWNET As Double,
                                                         Optional ByRef LF_SVE As Double = 1.0)
            Dim Windex1 As Integer
            Dim tempL As Double
            Dim ileft, iright, Area As Double

            If rb.xp(0) <> rb.xp(rb.np) Then
                Dim jj As Double
                Dim cmx As Double
                Dim sveF1, sveF2 As Double

                ' The centroid offset is measured from point Windex1-1 along the direction of
                ' travel. For that reason it is added when x increases and subtracted in the other
                ' branch.
                If rb.xp(0) < rb.xp(rb.np) Then
                    'going left to right

                    For Windex1 = 1 To rb.np
                        tempL = Math.Abs(rb.xp(Windex1) - rb.xp(Windex1 - 1))
                        ' Example: tempL=2, factored stresses 1 and 3, and qy of zero give Area =
                        ' 0.5·4·2 = 4.
                        Area = 0.5 * ((LF_SVE * (rb.sve(Windex1 - 1, MyN) + rb.sve(Windex1, MyN)) + rb.qy(Windex1 - 1, MyN)) + rb.qy(Windex1, MyN)) * tempL

                        sveF1 = LF_SVE * rb.sve(Windex1 - 1, MyN) + rb.qy(Windex1 - 1, MyN)
                        sveF2 = LF_SVE * rb.sve(Windex1, MyN) + rb.qy(Windex1, MyN)

                        cmx = Mod_Math.TrapezoidRight_Center(tempL, sveF1, sveF2)

                        jj = rb.xp(Windex1 - 1) + cmx

                        ' The arm xROT-jj is signed, so segments on opposite sides of xROT
                        ' contribute moments of opposite sign.
                        MRES_W += Area * (xROT - jj)
                        sumWNET += Area

                    Next

                Else
                    'going right to left
                    For Windex1 = 1 To rb.np
                        tempL = Math.Abs(rb.xp(Windex1) - rb.xp(Windex1 - 1))
                        ' The grouping differs from the left-to-right branch, but the value is the
                        ' same: half the summed end loads times the length.
                        Area = 0.5 * ((LF_SVE * rb.sve(Windex1 - 1, MyN) + rb.qy(Windex1 - 1, MyN)) + LF_SVE * rb.sve(Windex1, MyN) + rb.qy(Windex1, MyN)) * tempL

                        sveF1 = LF_SVE * rb.sve(Windex1 - 1, MyN) + rb.qy(Windex1 - 1, MyN)
                        sveF2 = LF_SVE * rb.sve(Windex1, MyN) + rb.qy(Windex1, MyN)

                        cmx = Mod_Math.TrapezoidRight_Center(tempL, sveF1, sveF2)
                        jj = rb.xp(Windex1 - 1) - cmx

                        MRES_W += Area * (xROT - jj)
                        sumWNET += Area
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds every point load QLy to sumFYQL and its moment to MRES_QL. The arm is an absolute
        ''' distance, so every load adds with the sign of QLy wherever it sits relative to xROT. A
        ''' line without points leaves both totals unchanged.
        ''' </summary>
        Public Shared Sub RT_LineCalculateQYLinetForceAndMoments(ByRef rb As MOD_RT_Line.RT_Line, ByRef MyN As Integer, ByRef xROT As Double, ByRef MRES_QL As Double, ByRef sumFYQL As Double)
            If rb.xp Is Nothing Then
            Else
                For Windex1 As Integer = 0 To rb.xp.GetUpperBound(0)
                    sumFYQL += rb.QLy(Windex1, MyN)
                    MRES_QL += (Math.Abs(xROT - rb.xp(Windex1)) * rb.QLy(Windex1, MyN))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds a horizontal base line at elevation zB from xSTART to xEND. It fills friction,
        ''' cohesion, unit weights, pore pressure and vertical stress at each point for stage MyN.
        ''' </summary>
        Public Shared Function MSE_SetBaseRTline(ByRef MyN As Integer, ByRef xSTART As Double, ByRef xEND As Double, ByRef DX As Double, ByRef zB As Double,
                                                 ByRef MySoils As List(Of MODsoils.Soil), ByRef DS As MOD_DesignSection.DesignSection,
                                                 ByRef Windex As Integer, ByRef ST As MOD_StageClass.Stage, ByRef GWT As MODwater.GroundWaterStageData,
                                                 ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                                 ByRef Wres As MOD_WallResults.WallResults, ByRef DRside As Integer) As MOD_RT_Line.RT_Line

            Dim Rline As New MOD_RT_Line.RT_Line
            Dim Windex1 As Integer

            ' CInt rounds half to even, with at least one segment. For example, |10-22.5|/2 = 6.25
            ' gives np=6, so points are about 2.083 apart.
            Rline.np = CInt(Math.Max(Math.Abs(xSTART - xEND) / DX, 1)) 'number of points
            MOD_RT_WALL.Redim_RT_Line(Rline, MyN, True)
            Dim X_LowerLimitSoilSurface As Double = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
            Dim X_UpperLimitSoilSurface As Double = ST.SurfaceR(0).X
            For Windex1 = 0 To Rline.np

                ' Points run from xSTART at index 0 to exactly xEND at index np.
                Rline.xp(Windex1) = xSTART + (xEND - xSTART) * Windex1 / Rline.np  'x(i) (ft)
                Rline.yp(Windex1) = zB
                Dim tmpSoil As New MODsoils.Soil(Nothing)
                Dim YY = Rline.xp(Windex1)
                ' Soil and stress lookups use x clamped to the surface limits: the last SurfaceL
                ' point when DRside is 0 or less, and the first SurfaceR point otherwise. Pore
                ' pressure below uses the unclamped x.
                If DRside <= 0 Then
                    YY = Math.Min(YY, X_LowerLimitSoilSurface)
                Else
                    YY = Math.Max(YY, X_UpperLimitSoilSurface)
                End If

                Dim tB = DS.BoringAtX(YY, MyN, MySoils, P3.Borings, P3, False)

                tmpSoil = SoilAt_XYZ(MyN, YY, Rline.yp(Windex1), ST, tB, DS.MyWall(Windex), MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
                ' Both ends of a point carry the same friction, stored in radians, and the same
                ' converted cohesion.
                Rline.fri(Windex1) = tmpSoil.FR * Math.PI / 180  'friction angle at x(i) (radians)
                Rline.frj(Windex1) = Rline.fri(Windex1)
                Rline.ci(Windex1) = tmpSoil.c * DS.ProjectInfo.ConvC  'Coh(i) to c(i) - should be plaxis type coh. input  (KSF)
                Rline.cj(Windex1) = Rline.ci(Windex1)
                Rline.SoilType(Windex1) = tmpSoil.SoilType
                Rline.Kx(Windex1) = tmpSoil.Kx
                Rline.gd(Windex1) = tmpSoil.gd
                Rline.gt(Windex1) = tmpSoil.gt
                Dim WaterEL As Double = MODwater.Water_EL(MyN, GWT, Rline.xp(Windex1), DS.MyWall(Windex).X, DS.Staging(0).S(MyN))
                Rline.up(Windex1, MyN) = MODwater.Water_UatXYZ(MyN, GWT, DS.MyWall(Windex), ST, ST, Rline.xp(Windex1), Rline.yp(Windex1), 0.0#, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, Wres, P3)
                Rline.sve(Windex1, MyN) = MOD_SVE.SVE_QUICK(MyN, YY, Rline.yp(Windex1), tB, MySoils, DS, True, tempUserCode, P3)
            Next

            ' Every point is marked with -1 in IsAtBot.
            MOD_Math.ArraySetVal(Rline.IsAtBot, -1.0)
            Return Rline

        End Function

        ''' <summary>
        ''' Adds horizontal surcharge pressure, the vertical surcharge spread times a Coulomb Ka,
        ''' into qx for stage MyN1 at each point of line r.
        ''' </summary>
        Public Shared Sub DistributeSurchargeOnRTlineKa(ByRef r As MOD_RT_Line.RT_Line, ByRef MyN1 As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef Sur As MOD_StripSurcharges.Surcharge,
                                                        ByRef LF As Double, ByRef Windex As Integer, ByRef ST As MOD_StageClass.Stage, ByVal OptDistributionApproach As Integer)

            ' The surcharge stage index is capped at its last stored stage.
            Dim II1 As Integer = Math.Min(MyN1, Sur.Q.Count - 1)

            If r.xp Is Nothing Then Exit Sub
            Dim dif = r.xDir(0)
            ' Lines with no x direction, or with yDir(0) equal to 1, receive no load.
            If dif = 0 OrElse r.yDir(0) = 1 Then Exit Sub

            Dim t1 As Double = MOD_Math.Array_FindMax(r.xp)
            Dim t2 As Double = MOD_Math.Array_FindMin(r.xp)

            ' The whole line is skipped when the surcharge lies entirely beyond it in the facing
            ' direction. With dif>0 that means the strip's left edge is at or past the largest x.
            ' With dif<0 it means the right edge is before the smallest x.
            If dif > 0 Then
                If Sur.x(0) >= t1 Then Exit Sub
            Else
                If Sur.x(1) < t2 Then Exit Sub
            End If

            Dim XL As Double = DS.ProjectInfo.Left
            Dim XR As Double = DS.ProjectInfo.Right

            Dim VP_l, VP_r As New List(Of Double)
            Dim CC1A, CC1B As New List(Of Double)

            ' Points above the higher strip elevation get no surcharge.
            Dim EL As Double = Math.Max(Sur.z(0, II1), Sur.z(1, II1))

            For ii As Integer = 0 To r.xp.GetUpperBound(0)
                Dim f As Double = 0.0
                ' The distribution is bounded between the project edge and the point, on the side
                ' xDir points to. When xDir is 0 the bounds from the previous point carry over.
                If r.xDir(ii) > 0 Then
                    XL = DS.ProjectInfo.Left
                    XR = r.xp(ii)
                ElseIf r.xDir(ii) < 0 Then
                    XL = r.xp(ii)
                    XR = DS.ProjectInfo.Right
                End If

                If r.yp(ii) > EL Then
                    Continue For
                End If
                Dim delta1 As Double = 0.0
                ' The default spread angle comes from stage 0's strip beta. Option 3 replaces it
                ' with 45 plus half the friction angle, in degrees.
                delta1 = 90.0 - DS.Staging(0).S(0).STRIP_BETA
                Select Case OptDistributionApproach
                    Case 3
                        delta1 = 45 + DEG(r.frj(ii)) / 2
                    Case 1
                    Case 2
                        'stick with Neely Traditional for now... but document original expression from Padfield (242 page code manual).
                    Case 4
                        'Bea approach...
                    Case 5

                End Select
                Dim Delta1RAD = RAD(delta1)
                ' Options outside 1 to 3 leave f at 0, so qx is unchanged for those points.
                Select Case OptDistributionApproach
                    Case 1  'Traditional...
                        f = DistributeVerticalSurchageAtXZspecial(Sur, II1, r.xp(ii), r.yp(ii), Delta1RAD, XL, XR)
                    Case 2, 3
                        f = DistributeVerticalSurchageAtXZspecial(Sur, II1, r.xp(ii), r.yp(ii), Delta1RAD, XL, XR)
                End Select

                If ST.UseWallFRA Then CC1A.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), r.fri(ii))) Else CC1A.Add(0.0)
                If ST.UseWallFRA Then CC1B.Add(Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), r.frj(ii))) Else CC1B.Add(0.0)
                ' The right-side Ka uses the next point's angle, capped at the last point.
                Dim ILow As Integer = Math.Min(ii + 1, r.np)
                VP_l.Add(Coulomb_Ka(r.fri(ii), r.an(ii), 0.0, CC1A(CC1A.Count - 1), True, True))
                VP_r.Add(Coulomb_Ka(r.frj(ii), r.an(ILow), 0.0, CC1B(CC1B.Count - 1), True, True))
                ' The larger of the two Ka values is applied to the distributed pressure.
                Dim ff = Math.Max(VP_l(VP_l.Count - 1), VP_r(VP_r.Count - 1)) * f

                r.qx(ii, MyN1) += ff
            Next
        End Sub

        ''' <summary>
        ''' Returns -1 when the reinforcement passes internal stress checks in the chosen stage, and
        ''' 0 otherwise. Along the way it may change Lfix and the reinforcement elements of the
        ''' supports.
        ''' </summary>
        Public Shared Function MSE_OptimizeReinfLength(ByRef DS As MOD_DesignSection.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer) As Double

            Dim BestStageIndex = -1
            Dim bestFS As Double = 10000.0
            Dim ErrMsg As String
            Dim maxRes As Double
            Dim maxLintersect As Double

            ' The loop runs inclusively to GetNumberOfStages. Only stages with an active wall,
            ' supports in rows 8 to 10, and an MSE sliding method take part. The lowest
            ' FS_Sliding_MSE wins.
            For i = 0 To DS.GetNumberOfStages()
                If DS.Staging(Windex).S(i).AnyWallIsActive Then
                    Dim supportLinearrows As New List(Of Integer) From {8, 9, 10}
                    Dim RESLNS As New List(Of Integer)
                    RESLNS = DS.ReturnSupportList(Windex, supportLinearrows, i, True, True, DS.Staging(Windex).S(i).DR_Side)
                    If RESLNS.Count > 0 Then
                        If (DS.Staging(Windex).S(i).MSE_Sliding_METHOD > 0) Then
                            'we are using MSE_sliding_method
                            If DS.Staging(Windex).S(i).FS_Sliding_MSE < bestFS Then
                                bestFS = DS.Staging(Windex).S(i).FS_Sliding_MSE
                                BestStageIndex = i
                            End If
                        End If
                    End If
                End If
            Next
            If BestStageIndex < 0 Then Return 0
            Dim Ru2_UserCode As New MOD_SoilCodes.General_SoilCode
            Dim UserCodeIndex = DS.Return_UserCodeIndex()
            DS.Return_TempUserCode(BestStageIndex, UserCodeIndex, Ru2_UserCode)

            Dim minAreaFac As Double = 1.5
            Dim InitialLFfac As Double = 2.0
            ' The overload decides whether the sliding check reached an adequate length. Only when
            ' it returns True does the internal stress check follow.
            Dim MSE_REACHED_SUFFICIENT_LENGTH = MSE_OptimizeReinfLength(BestStageIndex, DS, DS.ProjectInfo, DS.Staging(Windex).S(BestStageIndex), Windex, DS.Staging(Windex).S(BestStageIndex).DR_Side, P3, P3.Soils, Ru2_UserCode, DS.Staging(Windex).S(BestStageIndex).Water, DS.Staging(Windex).Wres, UserCodeIndex, False, 0.0, minAreaFac, InitialLFfac)
            If MSE_REACHED_SUFFICIENT_LENGTH Then
                'ensure that the reinforcement lengths are set as they were in the current stage...
                Dim supportLinearrows2 As New List(Of Integer) From {8, 9, 10}
                Dim RESLNS As New List(Of Integer)
                RESLNS = DS.ReturnSupportList(Windex, supportLinearrows2, BestStageIndex, True, True, DS.Staging(Windex).S(BestStageIndex).DR_Side)
                If RESLNS.Count = 0 Then
                    Return 0.0
                End If
                Dim maxDLF = DS.GetNumberOfStages()
                Dim AddInc As Integer = 10 'elements
                Dim MoveIncr As Double = 1.0
                For Each ii As Integer In RESLNS
                    ' Elements are rebuilt for all stages before the checks, so StressCheckGEO
                    ' reflects the current lengths.
                    DS.Supports(ii).SetSoilReinfElementsAllStages(AddInc, MoveIncr, maxDLF, False)
                    UpdateSingleSupportChecks(DS, Nothing, Windex, UserCodeIndex, Ru2_UserCode, -1, DS.UseCustomLineMode, ErrMsg, vbTab, Nothing, P3, DS.Supports(ii))
                Next

                Dim MaxInternalStress = 0.0
                For Each ii In RESLNS
                    MaxInternalStress = Math.Max(MaxInternalStress, DS.Supports(ii).StressCheckGEO(BestStageIndex))
                    maxLintersect = Math.Max(maxLintersect, DS.Supports(ii).SoilReinfResults(BestStageIndex).Linteresect)
                Next

                ' A highest stress ratio below 1 counts as passing.
                If MaxInternalStress < 1.0 Then
                    'SUCCESS...
                    Return -1.0
                End If

                'We need to find a reinforcement inreement to achieve internal stability... a short length...
                Dim LenW = DS.Staging(Windex).S(BestStageIndex).WallTopActive - DS.Staging(Windex).S(BestStageIndex).WallBottomActive
                If LenW = 0 Then Return 0
                Dim MinLInitial = 1.0
                If DS.ProjectInfo.UnitSystem > 1 Then MinLInitial = 0.5
                ' The starting length is taken from the first support, raised to the largest
                ' intersect length and to the minimum, and then stepped up once. Example: 6 and 7
                ' with minimum 1 give 8.
                Dim LoptMin = DS.Supports(RESLNS(0)).Lfix + DS.Supports(RESLNS(0)).Lfree
                LoptMin = Math.Max(LoptMin, maxLintersect)
                LoptMin = Math.Max(LoptMin, MinLInitial) + MinLInitial
                ' The upper bound is 1.5 times the active wall height, rounded, with a floor of
                ' 1.5 times the minimum. A height of 10 allows trial lengths from 8 to 15.
                Dim LoptMax = Math.Round(1.5 * LenW, 0)
                LoptMax = Math.Max(LoptMax, 1.5 * MinLInitial)
                If LoptMin > LoptMax Then Return 0

                ' Metric-style units switch to 0.5 steps in length and 0.25 element spacing.
                If P3.GeneralInfo.UnitSystem > 1 Then MoveIncr = 0.25
                For Lf = LoptMin To LoptMax Step MinLInitial
                    For Each ii In RESLNS
                        ' Lfix is set so that Lfix plus Lfree equals the trial length for every
                        ' support.
                        DS.Supports(ii).Lfix = Lf - DS.Supports(ii).Lfree
                        DS.Supports(ii).SetSoilReinfElementsAllStages(AddInc, MoveIncr, maxDLF, False)
                        UpdateSingleSupportChecks(DS, Nothing, Windex, UserCodeIndex, Ru2_UserCode, -1, DS.UseCustomLineMode, ErrMsg, vbTab, Nothing, P3, DS.Supports(ii))
                    Next

                    MaxInternalStress = 0.0
                    For Each ii In RESLNS
                        MaxInternalStress = Math.Max(MaxInternalStress, DS.Supports(ii).StressCheckGEO(BestStageIndex))
                    Next

                    If MaxInternalStress < 1.0 Then
                        'SUCCESS...
                        Return -1.0
                    End If
                Next

                'set back:
                MSE_REACHED_SUFFICIENT_LENGTH = False
            End If

            ' At this point the flag is always False, so this returns 0.
            Return CDbl(MSE_REACHED_SUFFICIENT_LENGTH)

        End Function


    End Class

End Module
