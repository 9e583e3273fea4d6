Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Numerics
Imports System.Threading.Tasks

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

#Region "Generate Class Instance"
        Private Sub ValidateAndFixGroundIntersections(ByRef xs() As Double, ByRef ys() As Double, nP As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef minDepths() As Double, projectBottom As Double)
            For i As Integer = 0 To nP
                ' The arrays must hold nP + 1 entries, and minDepths too. A project bottom of 0
                ' means no bottom limit. Otherwise the cap is never below bottom + 1.
                Dim groundY As Double = GetSafeElevationBelowGround(xs(i), Xground, Zground, minDepths(i))
                If projectBottom <> 0 Then
                    groundY = Max(groundY, projectBottom + 1)
                End If
                ys(i) = Min(ys(i), groundY)
            Next
        End Sub
        ''' <summary>
        ''' The array must have at least one element, and values(0) fails on an empty array or
        ''' Nothing.
        ''' </summary>
        Private Function GetMaxValue(ByRef values() As Double) As Double
            Dim maxVal As Double = values(0)
            For i As Integer = 1 To values.GetUpperBound(0)
                maxVal = Max(maxVal, values(i))
            Next
            Return maxVal
        End Function

        Public Function GenerateReasonableCustomSurfaceFromNodes_OLD(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef leftNode As NODE,
                                                   ByRef rightNode As NODE, ByRef S As SurfaceLine,
                                                   ByRef nP As Integer, ByRef DR_Side As Integer,
                                                   ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils As List(Of Soil),
                                                   ByRef SLS As SlopeSearch, ByRef P3 As Project3D_Deep,
                                                   ByRef Xground() As Double, ByRef Zground() As Double,
                                                   Optional ForceBelowWalls As Boolean = True) As Boolean

            ' Any runtime error jumps to L0 and returns False. By then S may already have been
            ' replaced by a new empty SurfaceLine.
            On Error GoTo L0
            GenerateReasonableCustomSurfaceFromNodes_OLD = False

            Dim xs(nP) As Double
            Dim ys(nP) As Double

            S = New Global.HelixPile.ModBorings.SurfaceLine

            ' Set endpoint coordinates
            If DR_Side <= 0 Then
                ' With DR_Side zero or negative the surface runs from the left node to the right
                ' node; otherwise it starts at the right node. The DR_Side parameter hides the
                ' field of the same name here.
                xs(0) = leftNode.X : ys(0) = leftNode.Z
                xs(nP) = rightNode.X : ys(nP) = rightNode.Z
            Else
                xs(0) = rightNode.X : ys(0) = rightNode.Z
                xs(nP) = leftNode.X : ys(nP) = leftNode.Z
            End If

            ' Generate evenly spaced x coordinates
            For i As Integer = 1 To nP - 1
                ' Even spacing along x. For example, ends at 0 and 20 with nP = 4 give 5, 10 and
                ' 15.
                xs(i) = xs(0) + i * (xs(nP) - xs(0)) / nP
            Next

            ' Calculate circular arc parameters
            Dim V_Parabola As Double, h_Parabola As Double, r_Parabola As Double
            GenerateCircularArcParameters(xs(0), ys(0), xs(nP), ys(nP), V_Parabola, h_Parabola, r_Parabola)

            ' Generate circular arc surface and keep it below ground
            For i As Integer = 1 To nP - 1
                ' Lower half of the circle through both nodes. Max(0, …) keeps the square root off
                ' a small negative value from rounding, because interior x values lie between the
                ' ends, which are on the circle.
                ys(i) = V_Parabola - Sqrt(Max(0, r_Parabola ^ 2 - (xs(i) - h_Parabola) ^ 2))

                ' Ground elevation at this x
                Dim groundY As Double = Y_SurfaceGeneral(MyN, xs(i), DS, P3)

                Dim relativePosition As Double = i / nP  ' 0 to 1 across the slope
                ' Interior points are kept at least this far below ground. For example, at i = nP
                ' / 2 the margin is 5 + 0.5 · 10 = 10. The end nodes get no margin.
                Dim additionalMargin As Double = 5.0 + (relativePosition * 10.0)  ' Margin grows across the slope

                ys(i) = Min(ys(i), groundY - additionalMargin)
            Next

            ' Apply existing constraint functions
            If ForceBelowWalls Then
                ' The wall step runs before the ground checks and the tension crack adjustment.
                ' Those later steps work on the lowered points.
                AdjustSurfaceForBelowWalls(xs, ys, nP, MyN, DS)
            End If
            ApplySurfaceConstraints(xs, ys, nP, DS, Xground, Zground, P3, MyN)
            TensionCrack_AdjustSurface(xs, ys, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side, False, False, P3)

            ' Create the surface line
            S.GenerateFromXYvalues(xs, ys, False, 0, 0)

            GenerateReasonableCustomSurfaceFromNodes_OLD = True
L0:
        End Function

        Private Sub AdjustSurfaceForBelowWalls(ByRef xs() As Double, ByRef ys() As Double, nP As Integer, MyN As Integer, ByRef DS As DesignSection)
            Dim offsetBelowWall As Double = 2.0  ' Minimum offset below wall bottom

            For w As Integer = 0 To DS.GetNumberOfWalls()
                If DS.Staging(w).S(MyN).AnyWallIsActive Then
                    Dim wallX As Double = DS.Staging(w).MyWall.X
                    Dim wallHeadX As Double = DS.Staging(w).S(MyN).SurfaceR(0).X
                    Dim wallBottomZ As Double = DS.Staging(w).S(MyN).WallBottomActive

                    ' Define wall boundaries
                    Dim wallXMin As Double = Min(wallX, wallHeadX)
                    Dim wallXMax As Double = Max(wallX, wallHeadX)

                    ' STEP 1: Adjust surface points that are exactly within wall x-coordinates
                    For i As Integer = 0 To nP
                        If xs(i) >= wallXMin And xs(i) <= wallXMax Then
                            If ys(i) > wallBottomZ Then
                                ' Points in the span above the wall bottom go 2 below it. When a
                                ' project bottom is set, they are then held at least 1 above it.
                                ys(i) = wallBottomZ - offsetBelowWall
                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(i) = Max(ys(i), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next

                    ' STEP 2: Check for surface segments that cross the wall span
                    For i As Integer = 1 To nP
                        ' Check if segment from (i-1) to (i) crosses through the wall x-span
                        If DoesSegmentCrossWall(xs(i - 1), ys(i - 1), xs(i), ys(i), wallXMin, wallXMax, wallBottomZ) Then
                            ' Adjust both surface points if they're above wall bottom
                            If xs(i - 1) >= wallXMin And xs(i - 1) <= wallXMax And ys(i - 1) > wallBottomZ Then
                                ys(i - 1) = wallBottomZ - offsetBelowWall
                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(i - 1) = Max(ys(i - 1), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If

                            If xs(i) >= wallXMin And xs(i) <= wallXMax And ys(i) > wallBottomZ Then
                                ys(i) = wallBottomZ - offsetBelowWall
                                If DS.ProjectInfo.Bottom <> 0 Then
                                    ys(i) = Max(ys(i), DS.ProjectInfo.Bottom + 1)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        Private Function DoesSegmentCrossWall(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                             wallXMin As Double, wallXMax As Double, wallBottom As Double) As Boolean
            ' Simple check if line segment crosses through wall x-span and reaches above wall bottom

            ' Check if segment x-range overlaps with wall x-range
            Dim segXMin As Double = Min(x1, x2)
            Dim segXMax As Double = Max(x1, x2)

            If segXMax < wallXMin Or segXMin > wallXMax Then
                Return False  ' No x-overlap with wall
            End If

            ' Check if segment reaches above wall bottom
            Dim segYMin As Double = Min(y1, y2)
            Dim segYMax As Double = Max(y1, y2)

            ' The height test uses the higher end of the segment wherever it lies, not the height
            ' inside the span. A segment that only touches the span edge counts as overlapping.
            If segYMax > wallBottom And segXMax >= wallXMin And segXMin <= wallXMax Then
                Return True  ' Segment overlaps wall x-span and reaches above wall bottom
            End If

            Return False
        End Function

        Private Sub GenerateCircularArcParameters(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                          ByRef yc As Double, ByRef xc As Double, ByRef r As Double)
            Dim deltaX As Double = x2 - x1
            Dim deltaY As Double = y2 - y1

            ' For a near-vertical chord the general formula would divide by almost zero, so the
            ' centre goes above the midpoint instead.
            If Abs(deltaX) < 0.001 Then
                xc = (x1 + x2) / 2
                yc = Max(y1, y2) + Abs(deltaY) * 0.25
                r = Sqrt((xc - x1) ^ 2 + (yc - y1) ^ 2)
                Exit Sub
            End If

            ' The centre is put a quarter of the height difference above the higher end, so the
            ' arc below it sags between the ends. With equal end heights this gives a half circle
            ' on the chord.
            yc = Max(y1, y2) + 0.25 * Abs(deltaY)
            ' From the rule that the centre is the same distance from both ends, with yc fixed:
            ' 2·xc·(x2 − x1) = x2² + y2² − 2·yc·y2 − x1² − y1² + 2·yc·y1. For example, (0, 0) and
            ' (10, −4) give yc = 1, xc = 124 / 20 = 6.2 and r = √39.44 ≈ 6.28, which also reaches
            ' (10, −4).
            xc = (x2 ^ 2 - 2 * yc * y2 + y2 ^ 2 - x1 ^ 2 + 2 * yc * y1 - y1 ^ 2) / (2 * deltaX)
            r = Sqrt((xc - x1) ^ 2 + (yc - y1) ^ 2)
        End Sub

        Private Sub ApplySurfaceConstraints(ByRef xs() As Double, ByRef ys() As Double, nP As Integer,
                                            ByRef DS As DesignSection, ByRef Xground() As Double, ByRef Zground() As Double,
                                            ByRef P3 As Project3D_Deep, MyN As Integer)

            ' Step size for lowering points. For example, end heights 20 apart with nP = 10 give a
            ' step of 2. The step is never less than 5 / nP.
            Dim maxY As Double = Max(5, Abs(ys(nP) - ys(0)))
            Dim Xp1 As Double, Yp1 As Double

            ' Ensure surface is below ground
            For i As Integer = 1 To nP - 1
                Dim groundAtX As Double = Y_SurfaceGeneral(MyN, xs(i), DS, P3)

                If ys(i) >= groundAtX Then
                    ' A point at or above ground goes one step below it. Exit For then stops the
                    ' first pass at the first point below the project bottom.
                    ys(i) = groundAtX - maxY / nP
                    If DS.ProjectInfo.Bottom <> 0 AndAlso ys(i) < DS.ProjectInfo.Bottom Then Exit For
                End If
            Next

            'check surface to be below ground
            'use intersection instead of +/- (i-1) points. This is because ys and xs should be -ve if slip surface below ground. to calculate ZT1, the first,
            'point left of x1 should stay beneath ground, yes, but to the right side of ys(), the eq line interpolated x,y pivot should be used instead. 
            For i As Integer = 2 To nP - 1
                ' ys(i − 1) is stepped down while segment i − 1 to i still crosses the ground
                ' line. Starting at i = 2 keeps ys(0) fixed, and ys(nP) is never moved. Exit Sub
                ' ends all checks once a point goes below the project bottom.
                Do While Path_Segment_Intersect_Array(Xground, Zground, xs(i - 1), ys(i - 1), xs(i), ys(i), Xp1, Yp1)
                    ys(i - 1) -= maxY / nP
                    If DS.ProjectInfo.Bottom <> 0 AndAlso ys(i - 1) < DS.ProjectInfo.Bottom Then Exit Sub
                Loop
            Next
        End Sub

        Public Sub ResizeNailResults(ByRef n As Integer, ByRef isPreserve As Boolean)
            ' A negative n sets every nail array to Nothing, so readers must check for Nothing
            ' before indexing.
            If n >= 0 Then

                If Not isPreserve Then
                    ReDim NailForcesMOB(n)
                    ReDim NailForces(n)
                    ReDim NailIint(n)
                    ReDim NailXint(n)
                    ReDim NailZint(n)
                    ReDim NailT(n)
                    ReDim NailTC(4, n)
                Else
                    ReDim Preserve NailForcesMOB(n)
                    ReDim Preserve NailForces(n)
                    ReDim Preserve NailIint(n)
                    ReDim Preserve NailXint(n)
                    ReDim Preserve NailZint(n)
                    ReDim Preserve NailT(n)
                    ' ReDim Preserve can only change the last dimension, so the nail index must
                    ' stay the second dimension of NailTC.
                    ReDim Preserve NailTC(4, n)
                End If
            Else
                NailForcesMOB = Nothing
                NailForces = Nothing
                NailIint = Nothing
                NailXint = Nothing
                NailZint = Nothing
                NailT = Nothing
                NailTC = Nothing
            End If
        End Sub
#End Region


        Public Sub ApplyWavePressuresOnSliceSurface(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef SS As SlopeSearch)

            ' Wave pressures are only set for PrantlTable. For other methods, Exit Sub leaves
            ' uWaveTL, uWaveTR and uTwave as they were.
            If DS.Staging(0).S(MyN).WaveSettings.DesignMethod <> WaveDesignMethod.PrantlTable Then Exit Sub

            Dim gw As Double = DS.Water(0).g * DS.ProjectInfo.ConvG
            For Each sl In Slices

                ' Each slice is reset first, so a slice skipped below keeps zero and not an older
                ' value.
                sl.uWaveTL = 0
                sl.uWaveTR = 0
                sl.uTwave = 0

                ' Slices that meet a wall, or have a wall index, get no wave pressure.
                If Not sl.WallIntersected And sl.WallIndex < 0 Then

                    ' One profile is picked at the right edge Xs2 and used for both edges.
                    ' Profiles with fewer than three points are skipped, so those slices keep
                    ' zero.
                    Dim wpr As SurfaceLine = DS.ReturnApplicableWaveProfileResult(MyN, sl.Xs2)
                    If wpr Is Nothing OrElse wpr.PT Is Nothing OrElse wpr.PT.GetUpperBound(0) < 2 Then Continue For

                    Dim x1 As Double = wpr.PT(0).X
                    Dim x2 As Double = wpr.PT(wpr.PT.GetUpperBound(0)).X

                    Dim uTL As Double = 0
                    ' Each edge gets pressure only inside the profile's x-range; outside it, that
                    ' edge stays 0.
                    If sl.Xs1 >= x1 And sl.Xs1 <= x2 Then uTL = FindWaveGWTpressureDiffAtLocation(sl.Xs1, DS, MyN, wpr, sl.ZT1, gw) * (SS.WaveSurfaceAdjustmentFactor)

                    Dim uTR As Double = 0
                    If sl.Xs2 >= x1 And sl.Xs2 <= x2 Then uTR = FindWaveGWTpressureDiffAtLocation(sl.Xs2, DS, MyN, wpr, sl.ZT2, gw) * (SS.WaveSurfaceAdjustmentFactor)

                    ' Values are written only if an edge is non-zero; otherwise the reset zeros
                    ' stay.
                    If uTL <> 0 Or uTR <> 0 Then
                        sl.uWaveTL = uTL
                        sl.uWaveTR = uTR
                        ' Trapezoid average times the tension-crack-adjusted length. For example,
                        ' uTL = 2, uTR = 4 and Lt = 3 give 9.
                        sl.uTwave = 0.5 * (sl.uWaveTL + sl.uWaveTR) * sl.Lt
                    End If


                End If
            Next

        End Sub

        Public Function FindWaveGWTpressureDiffAtLocation(ByRef x As Double, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef wpr As SurfaceLine, ByRef zT As Double, ByRef gw As Double) As Double
            Dim ywx As Double = Water_EL(MyN, x, DS, 0, Nothing) 'Must be Nothing
            Dim Zwx As Double = 0, ipt As Integer
            If Find_VALatX(wpr.PT, x, Zwx, ipt) Then
                If Zwx > ywx Then
                    If zT < Zwx Then
                        ' Crest above still water: the excess head counts only above max(zT, ywx).
                        ' For example, gw = 10, crest 5, still water 3 and zT 2 give 20, and zT 4
                        ' gives 10.
                        Return gw * (Zwx - Max(zT, ywx))
                    Else
                        Return 0
                    End If
                ElseIf Zwx < ywx Then
                    If zT < ywx Then
                        ' Trough below still water gives a negative value when the ground top is
                        ' below still water. For example, gw = 10, trough 1 and still water 3 give
                        ' −20. A crest equal to still water, or a failed lookup, gives 0.
                        Return gw * (Zwx - ywx)
                    Else
                        Return 0
                    End If
                End If
            End If
            Return 0
        End Function

        Public Sub Draw_WavePressuresTop(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByRef SCL As Double, ByRef ShowValB As Boolean, ByRef MyFontT As Font, ByRef MyBR As Brush)
            For Each sl In Slices
                ' Drawn only when an edge pressure is non-zero at four decimals.
                If Not Round(sl.uWaveTL, 4) = 0 Or Not Round(sl.uWaveTR, 4) = 0 Then
                    sl.Draw_WavePressuresOnTop(g, Xo, Yo, MyG, SCL, ShowValB, MyFontT, MyBR)
                End If
            Next
        End Sub

#Region "PSO-Based Slope Stability"
        Public Structure PSO_Parameters
            Public SwarmSize As Integer
            Public MaxIterations As Integer
            Public InertiaWeight As Double
            Public CognitiveCoeff As Double
            Public SocialCoeff As Double
            Public VelocityClamp As Double
            Public ConvergenceThreshold As Double
            Public AdaptiveParameters As Boolean
            Public ElitismCount As Integer
        End Structure

        ''' <summary>
        ''' A structure: assigning a particle copies its fields, but the SurfaceLine and
        ''' SlidingSurface fields are references, so both copies share those objects.
        ''' </summary>
        Public Structure PSO_Particle
            Public Surface As SurfaceLine
            Public Velocity As SurfaceLine
            Public PersonalBest As SurfaceLine
            Public PersonalBestFS As Double
            Public CurrentFS As Double
            Public IsValid As Boolean
            Public SearchSet As AutoSlopeSlidingSurfaceSet
            Public ParticleID As Integer
            Public StagnationCounter As Integer

            Public CurrentSlidingSurface As SlidingSurface
            Public PersonalBestSlidingSurface As SlidingSurface
            Public IsScaleParticle As Boolean
            Public CurrentScaleFactor As Double
            Public ScaleDirection As Double
            Public BaseReferenceSurface As SurfaceLine

        End Structure

        Public Structure PSO_Statistics
            Public CurrentIteration As Integer
            Public GlobalBestFS As Double
            Public AverageFS As Double
            Public SwarmDiversity As Double
            Public ConvergedParticles As Integer
            Public ValidParticles As Integer
            Public ElapsedTime As TimeSpan
        End Structure
#End Region


    End Class
    Public Class SupportElementShearProfile
        Public depth() As Double
        Public lateralPY() As LateralPileStagePYresults
        Public Fx() As Double
    End Class
    Partial Public Class SlopeSlice
        Public Index As Integer
        Public DetectPath As DetectionPath

        Public Xs1 As Double 'x-ordinate at EL of point 1 on the surface
        Public Xs2 As Double 'x-ordinate at EL of point 2 on the surface
        Public Zs1 As Double 'y-ordinate at EL of point 1 on the surface
        Public Zs2 As Double 'y-ordinate at EL of point 2 on the surface

        Public an As Double 'inclination of sliding surface
        Public anDIR As Double
        Public aTdir As Double
        Public CosAn As Double
        Public SinAn As Double
        Public tanFR As Double
        Public R As Double
        Public Narm As Double
        Public DX As Double 'horizontal projection of slice parallel to x-axis
        Public L As Double 'length of sliding surface at the seqment
        Public Lt As Double 'length of surface adjusted for tension crack

        Public ZT1 As Double 'top EL adjusted for tension crack
        Public ZT2 As Double 'top EL adjusted for tension crack
        Public aT As Double 'inclination of surface
        Public Wn As Double 'submerged gross weigth of slice
        Public Zcw As Double 'CG of the slice
        Public N As Double 'effective normal force at the base of slice
        Public UbF As Double 'uplift pressure at the middle of slice
        Public UtF As Double
        Public tB As Double 'shear force at the base of slice
        Public tBtiebacks As Double 'tiebacks shear
        Public TpTiebacks As Double 'tieback axial force
        Public nTiebacks As Double '# of tiebacks in the slice

        Public tBwall As Double ' ship wall shear
        Public IntersectsRTwall As Boolean
        Public FR As Double 'reduction factor (due to unstability)
        Public c As Double 'effctive cohession at the base
        Public Qu As Double 'unconfined compressive strength for confined compression curve
        Public m_hb As Double
        Public s_hb As Double
        Public FR1 As Double
        Public c1 As Double
        Public SoilType1 As Integer
        Public HB_StrengthModel1 As Integer
        Public Qu1 As Double
        Public a_hb1 As Double
        Public m_hb1 As Double
        Public s_hb1 As Double
        Public GSI_1 As Double
        Public mi1 As Double
        Public dhb1 As Double
        Public FR2 As Double
        Public c2 As Double
        Public SoilType2 As Integer
        Public HB_StrengthModel2 As Integer
        Public Qu2 As Double
        Public a_hb2 As Double
        Public m_hb2 As Double
        Public s_hb2 As Double
        Public GSI_2 As Double
        Public mi2 As Double
        Public dhb2 As Double
        Public ULF As Double
        Public YWL_EL As Double
        Public YWR_EL As Double
        Public Yul As Double 'upslope piezometric line elevation
        Public URF As Double 'actual upslope water thrust
        Public Yur As Double 'down-slope piezometric line elevation
        Public QsurY As Double 'vertical surcharge on ground surface
        Public QsurX As Double
        Public FsupY As Double
        Public FsupX As Double
        Public EiL As Double 'horizontal inter-slice left
        Public EiR As Double 'horizontal inter-slice right
        Public DELTA_FEx As Double
        Public ZeiL As Double 'Slope slice division ratio for the inter-slice force
        Public ZeiR As Double

        Public TL As Double 'shear inter-slice left
        Public TR As Double 'shear inter-slice right
        Public SFX As Double 'sum of the forces in x dir
        Public SFY As Double 'sum of the forces in y dir
        Public MFX As Double 'sum of moments
        Public Ax As Double 'factor in the equations in New Moon
        Public Az As Double 'factor in the equations in New Moon
        Public FEQ_X As Double
        Public FEQ_Y As Double
        Public sveL As Double 'Effecvtive vertical stress at center of slice
        Public sveR As Double
        Public svtL As Double
        Public svtR As Double
        Public ubL As Double
        Public ubR As Double
        Public utL As Double
        Public utR As Double
        Public uWaveTL As Double
        Public uWaveTR As Double
        Public uTwave As Double
        Public Nsigma1 As Double
        Public Nsigma2 As Double
        Public tBase1 As Double
        Public tBase2 As Double
        Public tSideL As Double
        Public tSideR As Double
        Public eSideL As Double
        Public eSideR As Double
        Public WallIndex As Integer 'index of the wall that may intersect the current slice
        Public WallIntersected As Boolean 'indicator for intersection of a specific wall
        Public MP_F_xL As Double
        Public MP_F_xR As Double
        '----------------------3D Correction values-------------
        Public SUM_FX As Double
        Public SUM_FY As Double
        Public DR_Side As Integer
        Public MP_Ri As Double
        Public MP_Ti As Double
        Public MP_PHi As Double
        Public MP_PSi As Double
        Public Hi As Double
        '------------------ x mesh for base soil layers---------
        Public SideL_Z() As Double 'used to store the z values for calculating an integrated value if parameters vary within the segment
        Public SideL_FR() As Double  'found iteratively
        Public SideL_c() As Double  'estimated value from last run
        Public SideL_SVE() As Double 'calculated based on simple geometric calculations
        Public SideL_Ko() As Double 'estimated value from last run
        Public SideL_DX() As Double 'thickness of mesh
        Public SideR_Z() As Double 'used to store the z values for calculating an integrated value if parameters vary within the segment
        Public SideR_FR() As Double  'found iteratively
        Public SideR_c() As Double  'estimated value from last run
        Public SideR_SVE() As Double 'calculated based on simple geometric calculations
        Public SideR_Ko() As Double
        Public SideR_DX() As Double 'thickness of mesh
        Public Tside3D As Double 'side shear force in 3D problems
        'soil nails
        Public Nnails As Double
        Public FrNail As Double
        Public tBnails As Double


        Public Sub New(ByVal i As Integer)
            Me.Index = i
            Xs1 = 0
            Xs2 = 0
            Zs1 = 0
            Zs2 = 0
            an = 0
            DX = 0
            L = 0
            ZT1 = 0
            ZT2 = 0
            aT = 0
            Wn = 0
            N = 0
            UbF = 0
            tB = 0
            FR = 0
            c = 0
            ULF = 0
            YWL_EL = 0
            YWR_EL = 0
            Yul = 0
            URF = 0
            Yur = 0
            QsurY = 0
            QsurX = 0
            FsupY = 0
            FsupX = 0
            EiL = 0
            EiR = 0
            ZeiL = 0
            ZeiR = 0
            TL = 0
            TR = 0
            SFX = 0
            SFY = 0
            MFX = 0
            Ax = 0
            Az = 0
            nTiebacks = 0
            tBtiebacks = 0
            TpTiebacks = 0
            ' -1 marks no wall. ApplyWavePressuresOnSliceSurface relies on WallIndex < 0 for
            ' slices without a wall.
            WallIndex = -1
        End Sub

        Public Sub New(ByVal i As Integer, ByVal XLeft As Double, ByVal XRight As Double,
                       ByVal YsLeft As Double, ByVal YsRright As Double, ByRef DS As DesignSection,
                       ByVal MyN As Integer, ByRef P3 As Project3D_Deep)
            Me.Index = i
            Xs1 = XLeft
            Xs2 = XRight
            Zs1 = YsLeft
            Zs2 = YsRright
            ZT1 = Y_SurfaceGeneral(MyN, Xs1, DS, P3)
            ZT2 = Y_SurfaceGeneral(MyN, Xs2, DS, P3)
            ' This reduces to (ZT1 + ZT2) / 2, the mean top elevation. For example, ZT1 = 10 and
            ' ZT2 = 8 give 9, whatever Zs1 and Zs2 are.
            Zcw = (ZT1 + ZT2 - Zs1 - Zs2) / 2 + (Zs1 + Zs2) / 2
            DX = XRight - XLeft
            ' Angles are in radians and positive when the base falls from left to right. For
            ' example, Zs1 = 5, Zs2 = 3 and DX = 2 give 0.785. A zero DX does not throw: the
            ' quotient is infinite (±π/2), or NaN when both heights are equal.
            an = Atan((Zs1 - Zs2) / DX)
            aT = Atan((ZT1 - ZT2) / DX)

            L = 0
            Wn = 0
            N = 0
            UbF = 0
            tB = 0
            FR = 0
            c = 0
            ULF = 0
            YWL_EL = 0
            YWR_EL = 0
            Yul = 0
            URF = 0
            Yur = 0
            QsurY = 0
            QsurX = 0
            FsupY = 0
            FsupX = 0
            EiL = 0
            EiR = 0
            ZeiL = 0
            ZeiR = 0
            TL = 0
            TR = 0
            SFX = 0
            SFY = 0
            MFX = 0
            Ax = 0
            Az = 0
            nTiebacks = 0
            tBtiebacks = 0
            TpTiebacks = 0

            WallIndex = -1

        End Sub

    End Class

End Module
