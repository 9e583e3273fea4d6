Imports System.Math

Partial Module MOD_SlopeStabl
    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Adds the active line loads, strip surcharges and footings of stage MyN to the slices,
        ''' each scaled by its own load factor.
        ''' </summary>
        Public Sub MP_LoadsAddQX_MFX(ByRef MyN As Integer, ByRef DR_Side As Integer,
                                     ByRef MyL As List(Of MOD_LineLoads.LineLoad), ByRef MySUR As List(Of MOD_StripSurcharges.Surcharge), ByRef S() As SlopeSlice, ByRef DS As DesignSection,
                                     ByRef tempUserCode As General_SoilCode, ByRef UseSoilCode As Boolean, ByRef SoilCase1 As Integer,
                                     ByRef SLP As SlopePoint, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                     ByRef Footings As List(Of MOD_Footings.Footing), ByRef P3 As Project3D_Deep)
            Dim j, k As Integer
            Dim MyLF As Double = 1.0
            Dim LoadType As String
            'line loads:
            Try
                ' An exception in this block drops the remaining line loads, but the surcharge and
                ' footing passes still run.
                If MyL.Count = 0 Then Exit Try
                For k = 0 To MyL.Count - 1
                    If MyL(k).IsActive(MyN) Then
                        MyLF = LoadFactorSlope_LineLoad(MyN, DS.LineLoads(k), k, DS, UseSoilCode, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)
                        MP_LineLoadAddQx_MFX(MyL(k), S, MyN, DR_Side, tempUserCode, False, MyLF)
                    End If
                Next
            Catch ex As Exception
            End Try
            'strip surcharges:
            Try
                If MySUR.Count = 0 Then Exit Try
                For k = 0 To MySUR.Count - 1
                    If MySUR(k).IsActive(MyN) Then
                        MyLF = LoadFactorSlope_StripSurcharge(MyN, DS.Surcharges(k), k, UseSoilCode, DS, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)
                        MP_StripLoadAddQx_MFX(MyN, DR_Side, MySUR(k), DS, S, tempUserCode, True, False, MyLF)
                    End If
                Next
            Catch ex2 As Exception
            End Try
            'footings:
            If Footings Is Nothing = False Then
                Try
                    For k = 0 To Footings.Count - 1
                        ' Clamps the stage to the last stage the footing defines. Example:
                        ' IsActive bounds 0..2 and MyN = 5 give j = 2, so the footing keeps its
                        ' last defined state in later stages.
                        j = Min(Footings(k).IsActive.GetUpperBound(0), MyN)
                        If Footings(k).IsActive(j) Then
                            MyLF = LoadFactorSlope_Footing(j, Footings(k), k, DS, UseSoilCode, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)    'Mar 2012
                            MP_FootingLoadAddQx_MFX(Footings(k), S, j, DR_Side, tempUserCode, False, MyLF, DS, y3Dmin, y3Dmax, P3)
                        End If
                    Next k
                Catch ex3 As Exception
                End Try
            End If
        End Sub
        Public Sub MP_LoadsAddQX_MFX_TipWedgeAnalysis(ByRef MyN As Integer, ByRef DR_Side As Integer,
                                     ByRef MyL As List(Of MOD_LineLoads.LineLoad), ByRef MySUR As List(Of MOD_StripSurcharges.Surcharge), ByRef S() As SlopeSlice, ByRef DS As DesignSection,
                                     ByRef tempUserCode As General_SoilCode, ByRef UseSoilCode As Boolean, ByRef SoilCase1 As Integer,
                                     ByRef SLP As SlopePoint, ByRef y3Dmin As Double, ByRef y3Dmax As Double,
                                     ByRef Footings As List(Of MOD_Footings.Footing), ByRef P3 As Project3D_Deep)
            Dim j, k As Integer
            Dim MyLF As Double = 1.0
            Dim LoadType As String
            'line loads:
            Try
                If MyL.Count = 0 Then Exit Try
                For k = 0 To MyL.Count - 1
                    ' The same as MP_LoadsAddQX_MFX, except that line loads and surcharges flagged
                    ' IsOnWall are left out. Footings are treated the same way.
                    If MyL(k).IsActive(MyN) AndAlso MyL(k).IsOnWall = False Then
                        MyLF = LoadFactorSlope_LineLoad(MyN, DS.LineLoads(k), k, DS, UseSoilCode, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)
                        MP_LineLoadAddQx_MFX(MyL(k), S, MyN, DR_Side, tempUserCode, False, MyLF)
                    End If
                Next
            Catch ex As Exception
            End Try
            'strip surcharges:
            Try
                If MySUR.Count = 0 Then Exit Try
                For k = 0 To MySUR.Count - 1
                    If MySUR(k).IsActive(MyN) AndAlso MySUR(k).IsOnWall = False Then
                        MyLF = LoadFactorSlope_StripSurcharge(MyN, DS.Surcharges(k), k, UseSoilCode, DS, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)
                        MP_StripLoadAddQx_MFX(MyN, DR_Side, MySUR(k), DS, S, tempUserCode, True, False, MyLF)
                    End If
                Next
            Catch ex2 As Exception
            End Try
            'footings:
            If Footings Is Nothing = False Then
                Try
                    For k = 0 To Footings.Count - 1
                        j = Min(Footings(k).IsActive.GetUpperBound(0), MyN)
                        If Footings(k).IsActive(j) Then
                            MyLF = LoadFactorSlope_Footing(j, Footings(k), k, DS, UseSoilCode, tempUserCode, SoilCase1, LoadType, DR_Side, False, 1.0, SLP.X, SLP.Y)    'Mar 2012
                            MP_FootingLoadAddQx_MFX(Footings(k), S, j, DR_Side, tempUserCode, False, MyLF, DS, y3Dmin, y3Dmax, P3)
                        End If
                    Next k
                Catch ex3 As Exception
                End Try
            End If
        End Sub

        Public Sub MP_LineLoadAddQx_MFX(ByRef MyL As MOD_LineLoads.LineLoad, ByRef S() As SlopeSlice, ByRef MyN As Integer, ByRef DR_Side As Integer,
                                        ByRef tempUserCode As General_SoilCode, ByRef AddToVerticalB As Boolean, ByRef MyLF As Double)
            'See Commnent in pile
            Dim i1 As Integer = -1
            If MyL.IsActive(MyN) Then
                ' A negative index means no slice holds the load point, and the load is then
                ' dropped.
                i1 = ReturnSliceIndexAtPoint(S, MyL.X, MyL.Z(MyN))
                If i1 >= 0 Then
                    S(i1).Force_GenerateMomentsForcesXYToSlices(MyL.Px(MyN) * MyLF, MyL.Pz(MyN) * MyLF, MyL.X, MyL.Z(MyN), DR_Side, True, AddToVerticalB)
                End If
            End If
        End Sub
        Public Sub MP_StripLoadAddQx_MFX(ByRef MyN As Integer, ByRef DR_Side As Integer,
                                ByRef MyL As MOD_StripSurcharges.Surcharge, ByRef DS As DesignSection, ByRef S() As SlopeSlice,
                                ByRef tempUserCode As General_SoilCode, ByRef GenerateMomentOnSliceB As Boolean, ByRef OptionAddVerticalToSliceB As Boolean, ByRef MyLF As Double)

            If MyL.IsActive(MyN) Then
                Dim SliceNu As Integer = S.GetUpperBound(0)
                Dim I As Integer
                Dim j As Integer

                ' x(0) and x(1) may be in either order. The surcharge is skipped only if it lies
                ' wholly outside the surface.
                If Math.Max(MyL.x(0), MyL.x(1)) < S(0).Xs1 Then
                    'out
                ElseIf Math.Min(MyL.x(0), MyL.x(1)) > S(SliceNu).Xs2 Then
                    'out
                Else
                    j = SliceNu
                    ' Every slice gets the call. Each slice works out its own overlap with the
                    ' strip.
                    For I = 0 To j  'MACHINE MUST DO LONGER !!!! So if deterministic pressumbly DOES NOT TAKE LONGER
                        S(I).Surcharge_GenerateMFXonSlice(MyL, MyN, DR_Side, MyLF, GenerateMomentOnSliceB, OptionAddVerticalToSliceB)
                    Next
                End If

            End If
        End Sub
        ''' <summary>
        ''' For each active wall whose x and surface point lie within the surface extent, this finds
        ''' the slice flagged as cutting that wall. It then replaces that slice's base friction with
        ''' an equivalent cohesion taken from the wall resistance.
        ''' </summary>
        Public Sub MP_PlaceActiveWallFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode,
                                         ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch,
                                         ByRef SLP As SlopePoint, ByRef UseSlopeCodeB As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
                                         ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' if a design has a wall and any soil nails it is better to include the wall in the non circular bishop
            ' also any tapers for facings will be included (they affet the cap in shear.
            'do not place any soil nails

            ' this result is the force that the wall must provide. It is passive for this stage and active for all subsequent stages
            Dim i As Integer, j1 As Integer
            ' The surface extent runs from the left edge of the first slice to the right edge of
            ' the last slice.
            Dim WX1 As Double = S.Slices(0).Xs1
            Dim i2 As Integer = S.Slices.GetUpperBound(0)
            Dim WX2 As Double = S.Slices(i2).Xs2
            Dim WALLX As Double
            Dim k As Integer
            Dim MyX As Double
            Dim Cfix As Double
            Dim LsliceAtWall As Double
            Try
                For k = 0 To DS.GetNumberOfWalls
                    If DS.Staging(k).S(MyN).AnyWallIsActive = False Then
                        'do not add wall

                    Else
                        WALLX = DS.Staging(k).S(MyN).SurfaceR(0).X
                        If WX1 > DS.Staging(k).MyWall.X Then
                            GoTo skipAW
                        ElseIf WX2 < DS.Staging(k).MyWall.X Then
                            GoTo skipAW
                        ElseIf WALLX < WX1 Then
                            GoTo skipAW
                        ElseIf WALLX > WX2 Then 'WMax
                            GoTo skipAW
                        Else
                            'assign the force to the slice that cuts the wall
                            For j1 = 0 To i2
                                If S.Slices(j1).WallIndex = k Then 'this is the slice that hits the wall
                                    If S.Slices(j1).WallIntersected = False Then
                                        GoTo skipAW
                                    Else
                                        GoTo skipAWAA
                                    End If
                                End If
                            Next j1
                            GoTo skipAW
' j1 still holds the index of the slice tagged with wall k when this label is reached, and the
' lines below write to that slice. Keep any loop or jump above from changing j1 on the way here.
skipAWAA:
                            MresistWalls(MyN, DR_Side, SL, S, SLP, 20, DS, Cfix, tempUserCode, MyB, MySoils, UseSlopeCodeB, MyScratch, OptRecordScratch, P3.WallSections,
                                         P3)

                            S.Slices(j1).tBwall = 0.0#
                            S.Slices(j1).FR = 0.0#
                            S.Slices(j1).FR1 = 0.0#
                            S.Slices(j1).FR2 = 0.0#
                            ' The wall resistance Cfix is spread as cohesion over the slice base.
                            ' Example: Cfix = 30, L = 2, base angle 60° (cos 0.5) gives c = 30 / 2
                            ' / 0.5 = 30. Friction is zeroed above and below, so this cohesion is
                            ' the slice's only base resistance. A zero L gives an infinite or NaN
                            ' value rather than an exception.
                            S.Slices(j1).c = Cfix / S.Slices(j1).L / Abs(Cos(S.Slices(j1).an))
                            S.Slices(j1).c1 = S.Slices(j1).c
                            S.Slices(j1).c2 = S.Slices(j1).c
                            S.Slices(j1).FR = 0.0#
skipAW:
                            'I assume that actually all soil nail facings again will be deteriministic meaning that the loadType is irelevant.
                            'even if there are multiple nails.
                            'If they are geo caps these will include the profile of the surface make sure you DO NOT DO 2x imposed surface profile .(eventually for soil nail facings there may be an option where the pressure is acting on the toe)


                        End If
                    End If
                Next k
            Catch ex As Exception
            End Try
        End Sub

        Public Sub MP_PointLoadAddQx_MFX(ByRef MyL As MOD_PointLoads.PointLoad, ByRef S() As SlopeSlice, ByRef MyN As Integer, ByRef DR_Side As Integer,
                                        ByRef tempUserCode As General_SoilCode, ByRef AddToVerticalB As Boolean, ByRef MyLF As Double)
            'See Commnent in pile
            Dim i1 As Integer = -1

            If MyL.IsActive(MyN) Then
                i1 = ReturnSliceIndexAtPoint(S, MyL.X, MyL.Z(MyN))
                If i1 >= 0 Then
                    ' Only the vertical component is applied; the horizontal force is passed as
                    ' zero.
                    S(i1).Force_GenerateMomentsForcesXYToSlices(0.0#, MyL.Pz(MyN) * MyLF, MyL.X, MyL.Z(MyN), DR_Side, True, AddToVerticalB)
                End If
            End If
        End Sub
        Public Sub MP_FootingLoadAddQx_MFX(ByRef MyF As MOD_Footings.Footing, ByRef S() As SlopeSlice, ByRef MyN As Integer, ByRef DR_Side As Integer,
                                        ByRef tempUserCode As General_SoilCode, ByRef AddToVerticalB As Boolean, ByRef MyLF As Double, ByRef DS As DesignSection,
                                           ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'See Commnent in pile
            If MyF.IsActive(MyN) Then

                Dim I As Integer, i1 As Integer
                Dim SliceNu As Integer = S.GetUpperBound(0)
                Dim V As Double
                Dim Vwater As Double
                Dim RR As Double = MyF.THETA * Math.PI / 180 'radians

                ' Half the footing's plan extent projected onto x after rotation. Example: Bx = 2,
                ' By = 1 gives half-widths of 1.0 at 0° and 0.5 at 90°.
                Dim fX2MAX As Double = MyF.x + 0.5 * (MyF.Bx * Math.Abs(Math.Cos(RR)) + MyF.By * Math.Abs(Math.Sin(RR)))

                Dim fX1MIN As Double = MyF.x - 0.5 * (MyF.Bx * Math.Abs(Math.Cos(RR)) + MyF.By * Math.Abs(Math.Sin(RR))) 'for non linear

                ' The checks use >= and <=, so a footing that only touches the surface end is
                ' skipped.
                If S(0).Xs1 >= fX2MAX Then
                    GoTo skip 'out
                ElseIf S(SliceNu).Xs2 <= fX1MIN Then
                    GoTo skip
                Else
                    i1 = SliceNu
                    For I = 0 To i1
                        If fX2MAX <= S(I).Xs1 Then
                            ' do nothing

                        ElseIf fX1MIN >= S(I).Xs2 Then
                            ' do nothing

                        Else
                            V = MyLF * P_FootingWithinSlice(MyF, MyN, y3Dmin, y3Dmax, S(I).Xs1, S(I).Xs2, DS, S(I).Zs1, S(I).Zs2, P3)
                            ' Load acts at the midpoint of the overlap. Example: footing 1..3 and
                            ' slice 2..4 give an overlap of 2..3, so mx = 2.5.
                            Dim mx As Double = 0.5 * (Math.Max(fX1MIN, S(I).Xs1) + Math.Min(fX2MAX, S(I).Xs2))

                            S(I).Force_GenerateMomentsForcesXYToSlices(0, V, mx, MyF.z, DR_Side, True, AddToVerticalB)

                        End If

                    Next I
                End If
            End If
skip:
        End Sub

        ''' <summary>
        ''' Applies the facing shear capacity VcapX at each facing point that lies on the surface,
        ''' for stages where the facing is active and counted in the shear cap.
        ''' </summary>
        Public Sub MP_PlaceSoilNailFacingFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode,
                                         ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch)

            'for all circular surfaces.
            'The user sets the root of the toe of the nails within the gloabal. If the toe can be within the circle the
            'nail MUST be excludedbut not the facing.


            ' this result is the froce resulting from the facing only(cap in shear) - eventually will include a tapered facing (as for geo caps)
            Dim I As Integer, j1 As Integer, k1 As Integer
            Dim Cfix As Double
            Dim MyDSnail() As MODgraphs.Dpoint
            Dim angleN As Double
            Dim F As Double



            If DS.SoilNailFacings.Count = 0 Then Exit Sub
            ' Surfaces of SUP_Type 3 get no facing forces.
            If SL.SUP_Type = 3 Then Exit Sub     'DO NOT INCLUDE multiple wedge

            Try
                For I = 0 To DS.SoilNailFacings.Count - 1
                    If DS.SoilNailFacings(I).IsActive(MyN) = False Then
                        'do not add wall, start loop for next nail or facing
                        GoTo skipSN
                    ElseIf DS.SoilNailFacings(I).IncludeInShearCap(MyN) = False Then
                        GoTo skipSN
                    Else
                        ' Cleared so that points from a previous facing cannot be reused if this
                        ' call returns none.
                        MyDSnail = Nothing
                        DS.SoilNailFacings(I).IncludeInSlidingSurface(S, MyN, MyDSnail) 'this will only give points on the surface within the reinforcement.
                        'the nail passing the slip surface will work in the stability analysis.
                        If MyDSnail Is Nothing = False Then
                            If DR_Side <= 0 Then

                                For j1 = 0 To MyDSnail.GetUpperBound(0)
                                    For k1 = S.Slices.GetUpperBound(0) To 0 Step -1
                                        ' The interval is (Xs1, Xs2], so a point on a shared
                                        ' boundary goes to the left slice. The search runs from
                                        ' the last slice down, and only the first match is used.
                                        If MyDSnail(j1).X <= S.Slices(k1).Xs2 And MyDSnail(j1).X > S.Slices(k1).Xs1 Then
                                            angleN = -Slices(k1).an
                                            F = DS.SoilNailFacings(I).BM_CheckXX(MyN).VcapX
                                            S.Slices(k1).Force_GenerateMomentsForcesToSlices(F, MyDSnail(j1).X, MyDSnail(j1).Y, angleN, DR_Side, False)
                                            GoTo skipSN2
                                        End If
                                    Next k1
skipSN2:
                                Next j1
                            Else
                                For j1 = 0 To MyDSnail.GetUpperBound(0)
                                    For k1 = 0 To S.Slices.GetUpperBound(0)
                                        ' This requires Xs1 < X <= Xs2, so a facing point lying
                                        ' exactly on a shared slice boundary goes to the left
                                        ' slice.
                                        If MyDSnail(j1).X <= S.Slices(k1).Xs2 And MyDSnail(j1).X > S.Slices(k1).Xs1 Then
                                            angleN = -Slices(k1).an
                                            F = DS.SoilNailFacings(I).BM_CheckXX(MyN).VcapX
                                            S.Slices(k1).Force_GenerateMomentsForcesToSlices(F, MyDSnail(j1).X, MyDSnail(j1).Y, angleN, DR_Side, False)
                                            GoTo skipSN3
                                        End If
                                    Next k1
skipSN3:
                                Next j1


                            End If
                        End If
                        'excludes blank strips
                    End If
skipSN:
                Next I


            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Reduces base friction and cohesion by the slope factor F_Slope read at stage 0. The
        ''' factor comes from the load case if UseSlopeCase is set, and otherwise from the single
        ''' soil code or the user code. FS stays 1 when no code applies.
        ''' </summary>
        Public Sub ReduceSliceBaseParametersForCombinationFS_RES(ByRef S() As SlopeSlice, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef UseSlopeCase As Boolean, ByRef tempLoadCase As General_SoilCode)
            'see longer comment in sketches
            'Sep 2018
            Dim I As Integer
            Dim FS As Double = 1.0
            If UseSlopeCase = False Then

                '10.3 slope stability if not userdefines ans slope mode is skin friction.
                If DS.Staging(0).S(0).SoilCode_Use = True And DS.Staging(0).S(0).UseMultipleCodes = False Then
                    FS = SoilCodes(DS.Staging(0).S(0).SoilCode_Index).S(DS.Staging(0).S(0).SoilCode_Case).F_Slope
                ElseIf DS.Staging(0).S(0).UseMultipleCodes = True Then
                    FS = tempUserCode.S(0).F_Slope
                End If
            Else
                FS = tempLoadCase.S(0).F_Slope
            End If

            ' Factors below 1 are raised to 1, so strength is never increased. Each call divides
            ' again, so run this only once per slice set, or the reduction compounds.
            FS = Math.Max(FS, 1)
            If FS = 1.0# Then 'GLOBAL Factor of safety
                'NO SLOPE STABILITY FACTOR APPLIES
            Else
                For I = 0 To S.GetUpperBound(0)
                    ' Angles are in radians. Example: FS = 1.25 and FR = 30° give atan(0.577 /
                    ' 1.25) = 24.8°, and c = 20 becomes 16.
                    S(I).FR1 = Atan(Tan(S(I).FR1) / FS)
                    S(I).c1 = S(I).c1 / FS
                    S(I).FR2 = Atan(Tan(S(I).FR2) / FS)
                    S(I).c2 = S(I).c2 / FS

                    S(I).FR = Atan(Tan(S(I).FR) / FS)
                    S(I).c = S(I).c / FS
                Next I
            End If
        End Sub

        ''' <summary>
        ''' Stores each active reinforcement's tension and surface intersection, keeps the stage
        ''' maximum with its location, and applies positive tensions to the intersected slice.
        ''' </summary>
        Public Sub MP_PlaceSoilReinforcementsFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode,
                                     ByRef MySoils As List(Of Soil), ByRef MyB As Boring, ByRef SL As SlopeSearch, ByRef P3 As Project3D_Deep, ByRef UseSlopeCodeB As Boolean)

            Dim K As Integer, i As Integer
            Dim par_CalcTOT As Integer
            Dim ths, TH As Double  'angle of the reinforcement when passing the surface.
            Dim SignForce As Double 'to ensure if a surface passes a reinforcement more than 1x
            Dim par_R, par_X, par_y As Double  'm
            Dim par_nR As Integer 'if reinforcemetn passes the surface more than 1x this is the intersection used.
            Dim FxFy As Double

            Dim myinterA As Integer
            Dim mynR As Integer


            If DS.SoilReinforcements.Count = 0 Then Exit Sub
            If SL.SUP_Type = 3 Then Exit Sub     'DO NOT INCLUDE multiple wedge

            Try
                For K = 0 To DS.SoilReinforcements.Count - 1

                    If DS.SoilReinforcements(K).XintShearMAX Is Nothing Then
                        ReDim DS.SoilReinforcements(K).XintShearMAX(DS.GetNumberOfStages)
                        ReDim DS.SoilReinforcements(K).ZintShearMAX(DS.GetNumberOfStages)
                        ReDim DS.SoilReinforcements(K).IintShearMAX(DS.GetNumberOfStages)
                    End If

                    If DS.SoilReinforcements(K).IsActive(MyN) = False Then
                        'do not add wall, start loop for next nail or facing
                        GoTo skipS
                    Else

                        'REMOVE any start /end exclusion or same strength /toe exclusion from. Soil Reinforcement simple check with weir data.
                        'on the slip circle
                        Dim CalcLapInt As Double
                        Dim SLIssuiCF As Double

                        ' Reset so that SoilRIint records -1 unless the tension call sets an
                        ' intersection.
                        myinterA = -1

                        CalcLapInt = DS.SoilReinforcements(K).CAP_SoilReinf_Tension(MyN, DS.SoilReinforcements(K), S, MyB, par_R, SLIssuiCF, DR_Side,
                                                                                          DS.MyInfo.UnitSystem, MySoils, tempUserCode, DS,
                                                                                          par_X, par_y, par_nR, par_CalcTOT, myinterA, P3, UseSlopeCodeB, SL.SOILREINF_TYPE)

                        FxFy = CalcLapInt

                        'add to c & fr? - JUST SET THE TENSION.   9.apr.2001
                        S.SoilRForces(K) = FxFy
                        S.SoilRXint(K) = par_X
                        S.SoilRZint(K) = par_y
                        S.SoilRIint(K) = myinterA


                        'DO NOT ADD TO c  fr.   EMBEDDED IN FORCE.    For now.

                        DS.SoilReinforcements(K).FxMAX(MyN) = Math.Max(FxFy, DS.SoilReinforcements(K).FxMAX(MyN))

                        ' A zero or negative tension is still stored in SoilRForces and FxMAX, but
                        ' it is not applied to a slice and leaves the stored location and DRside
                        ' unchanged.
                        If FxFy > 0 Then
                            ' Equality means this surface set or tied the stage maximum. A later
                            ' surface with an equal force overwrites the stored intersection.
                            If DS.SoilReinforcements(K).FxMAX(MyN) = FxFy Then
                                DS.SoilReinforcements(K).XintShearMAX(MyN) = par_X
                                DS.SoilReinforcements(K).ZintShearMAX(MyN) = par_y
                                DS.SoilReinforcements(K).IintShearMAX(MyN) = myinterA
                            End If

                            DS.SoilReinforcements(K).DRside(MyN) = DR_Side

                            ' Converts to force per metre width. Example: 50 kN at spacing S = 1.5
                            ' m gives 33.3 kN/m. The result is then applied at the intersection
                            ' slice par_nR, at the angle TH.
                            FxFy = FxFy / DS.SoilReinforcements(K).S 'per metre width

                            ' Angle converted from degrees to radians.
                            TH = DS.SoilReinforcements(K).Angle * Math.PI / 180

                            'ths is the angle of the reinforcement when passing the surface = ('odd number, reinforcement numbers use +ve (cap in shear = -ve))
                            'E.g, -subtract load on slice above!!

                            'dec 2019
                            S.Slices(par_nR).Force_GenerateMomentsForcesToSlices(FxFy, par_X, par_y, TH, DR_Side, False)

                        End If

                    End If

skipS:
                Next K

            Catch ex As Exception
            End Try

        End Sub

    End Class
End Module
