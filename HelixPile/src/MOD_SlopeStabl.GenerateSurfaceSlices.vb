Imports HelixPile.MODgraphs
Imports HelixPile.MODsoils
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_SoilCodes
Imports MathNet.Numerics

Partial Module MOD_SlopeStabl

    Partial Public Class SlidingSurface

        ''' <summary>
        ''' Generates the slip surface for the given center and radius and builds its slices.
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="DS">designe section obkect</param>
        ''' <param name="DR_Side">Current driving side. One of: {-1,1}. Negative one (-1) center represents driving wall on left (negative X). Positive one (1) center represents driving wall on the right (positive X).</param>
        ''' <remarks></remarks>
        Sub GenerateSlidingSurface(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef DS As DesignSection, ByRef SS As SlopeSearch, ByRef Xc As Double, ByRef Zc As Double, ByRef R As Double, ByRef Windex As Integer, ByRef UseSlopeCodeB As Boolean, ByRef P3 As Project3D_Deep)
            Dim xAll() As Double = Nothing, zAll() As Double = Nothing, CzAll() As Double = Nothing

            'get ground x,z arrays:
            Dim X() As Double = Nothing, Z() As Double = Nothing
            Dim AngleACT As Double, AnglePAS As Double
            Dim MyL2 As New ModBorings.SurfaceLine
            AngleACT = SS.A_act
            AnglePAS = SS.A_pas
            Dim bCalculateXlimits As Boolean

            Dim CPT As New SlopePoint
            CPT.X = Xc
            CPT.Y = Zc
            bCalculateXlimits = True ' New!
            SetGroundSurfaceArray(MyN, DS, X, Z, bCalculateXlimits)

            ' R and DR_Side here are the parameters, which hide the fields of the same name; this
            ' method does not set those fields. MyL2 is passed as an empty custom surface.
            GenerateSlipSurface(MyN, xAll, zAll, CzAll, SS, DS.Staging(0).S(MyN), CPT.X, CPT.Y, R, DR_Side, DS.Staging(Windex).MyWall, DS, X, Z, MOD_SoilCodes.SoilCodes(0), P3.Borings(DS.BoringIndex), P3.Soils, DS.UseCustomLineMode, SS.BL_PT1, SS.BL_PT2, AngleACT, AnglePAS, MyL2, UseSlopeCodeB, False, P3)

            ' One slice is built per pair of consecutive points, so n points give n - 1 slices.
            ' GenerateSlipSurface must return at least two points for the lines after the loop to
            ' have a slice to index.
            Dim loc_ubX As Integer
            loc_ubX = xAll.GetUpperBound(0)

            'assign values to each slice object:
            ReDim Slices(loc_ubX - 1)
            For i = 0 To UBound(Slices)
                Slices(i) = New SlopeSlice(i, xAll(i), xAll(i + 1), zAll(i), zAll(i + 1), DS, MyN, P3)
            Next

            ' Set after all slices exist, so these end values override any the constructor set and
            ' the top meets the base at both outer edges.
            Slices(0).ZT1 = Slices(0).Zs1 ' assign zt1 for start of leftmost slice
            Slices(UBound(Slices)).ZT2 = Slices(UBound(Slices)).Zs2 'Needs to be here

        End Sub

        Sub SetOutOfPlane3Dlimits(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef SL As SlopeSearch, ByRef P3 As Project3d_Deep)
            'NOTES: For 3D calculations this has the effect of limiting influence of footings and buildings to
            '       a distance of + and - R_limit_cutoff from the current centerline X,Z. The effect of this is
            '       often small. A calculation that uses the full length of the model as a limit, even if the
            '       model is asymmetric, seems like a more accurate approach. The below Y_limits
            '       approach attempts to capture the full influence of all elements, based on their actual location
            '       relative to the slope cross section point being studied.

            ' Trap for Footing Objects: Uncovered during FV testing when P3.Footings.count > 0 but there is a Foot(,) value of nothing.
            Dim Ylimit1 As Double
            Dim YLimit2 As Double
            Dim Ylimit3 As Double
            Dim Ylimit4 As Double
            Dim iB As Integer
            Try
                ' Footings, when present, set the starting limits. Otherwise the wall's own strip
                ' is used: Y 10 with S() 4 gives 8 to 12. Any exception while reading footings
                ' falls back to the same strip.
                If P3.Footings.Count > 0 Then
                    Find_Ylimits_Footings(MyN, MyW, DS.Supports, P3.Footings, Ylimit1, YLimit2, SL)
                Else
                    Ylimit1 = MyW.Y - MyW.S() / 2
                    YLimit2 = MyW.Y + MyW.S() / 2
                End If
            Catch ex As Exception
                Ylimit1 = MyW.Y - MyW.S() / 2
                YLimit2 = MyW.Y + MyW.S() / 2
            End Try

            Dim BLCT As Integer
            BLCT = P3.Buildings.Count - 1
            Try
                For iB = 0 To BLCT
                    If P3.Buildings(iB).IsActive(MyN) Then
                        ' Each building has its own Try, so one failing building does not stop the
                        ' rest. Buildings can only widen the limits, through Min and Max.
                        Try
                            Find_Ylimits_BuildingFootings(MyN, MyW, DS.Supports, P3.Buildings(iB).Foot, Ylimit3, Ylimit4, SL, True)
                            Ylimit1 = System.Math.Min(Ylimit1, Ylimit3)
                            YLimit2 = System.Math.Max(YLimit2, Ylimit4)
                        Catch ex As Exception

                        End Try

                    End If
                Next iB
            Catch ex As Exception

            End Try
            ' The limits are passed ByRef, so each load routine works on the running values. Any
            ' exception is swallowed, and the limits keep whatever they hold at that point.
            Try
                If P3.PointLoads Is Nothing Then
                Else
                    Find_Ylimits_PointLoads(MyN, MyW, DS.Supports, P3.PointLoads, Ylimit1, YLimit2, SL)

                End If
            Catch ex As Exception

            End Try
            Try
                If P3.Vehicles Is Nothing Then
                Else
                    Find_Ylimits_VehicleLoads(MyN, MyW, DS.Supports, P3.Vehicles, Ylimit1, YLimit2, SL)
                End If
            Catch ex As Exception

            End Try
            Try
                If P3.UniformAreaSurcharges Is Nothing Then
                Else
                    Find_Ylimits_UniformAreaSurcharges(MyN, MyW, DS.Supports, P3.UniformAreaSurcharges, Ylimit1, YLimit2, SL)
                End If
            Catch ex As Exception

            End Try

            YlimMIN = Ylimit1
            YlimMax = YLimit2
        End Sub

        ''' <summary>
        ''' Returns False with y = 0 when x is outside the span of the slices. The span test accepts
        ''' slices ordered either way in X. y is 0 on this path because ySS is never assigned before
        ''' it.
        ''' </summary>
        Function Y_SlidingSurfaceBase(ByRef S As SlidingSurface, ByRef x As Double, ByRef y As Double) As Boolean
            Dim i As Integer
            Dim iLastSlice As Integer
            Dim ySS As Double, loc_min As Double, loc_Max As Double
            Dim m As Double

            Y_SlidingSurfaceBase = False

            iLastSlice = S.Slices.GetUpperBound(0)
            loc_min = S.Slices(0).Xs1
            loc_Max = S.Slices(iLastSlice).Xs2

            If loc_min <= loc_Max Then
                If x < loc_min Or x > loc_Max Then
                    y = ySS
                    Exit Function
                End If
            Else
                If x < loc_Max Or x > loc_min Then
                    y = ySS
                    Exit Function
                End If
            End If

            ' If x is inside the span but no slice matches (the test below needs Xs1 <= x <= Xs2),
            ' the result falls back to whether the first slice base is nonzero, and y stays 0.
            Y_SlidingSurfaceBase = (S.Slices(0).Zs1 <> 0)

            For i = 0 To iLastSlice
                ' At a shared slice edge the earlier slice is used, because of Exit For.
                If x >= S.Slices(i).Xs1 And x <= S.Slices(i).Xs2 Then
                    'Found Slice:
                    m = (S.Slices(i).Zs2 - S.Slices(i).Zs1) / S.Slices(i).DX 'if slope dzdx is 0, then dzdx=0
                    ' Zs1 10, Zs2 8, DX 4 and x = Xs1 + 1 give m = -0.5 and y = 9.5. DX must be
                    ' nonzero; a zero DX gives Infinity or NaN, not an exception.
                    ySS = S.Slices(i).Zs1 + m * (x - S.Slices(i).Xs1)
                    Y_SlidingSurfaceBase = True
                    Exit For
                End If
            Next i

            y = ySS
        End Function

        ''' <summary>
        ''' Same lookup as Y_SlidingSurfaceBase, but it interpolates the slice tops ZT1 to ZT2
        ''' instead of the base.
        ''' </summary>
        Function Y_SlidingSurfaceTop(ByRef S As SlidingSurface, ByRef x As Double, ByRef y As Double) As Boolean
            Dim i As Integer
            Dim iLastSlice As Integer
            Dim ySS As Double, loc_min As Double, loc_Max As Double
            Dim m As Double

            Y_SlidingSurfaceTop = False

            iLastSlice = S.Slices.GetUpperBound(0)
            loc_min = S.Slices(0).Xs1
            loc_Max = S.Slices(iLastSlice).Xs2

            If loc_min <= loc_Max Then
                If x < loc_min Or x > loc_Max Then
                    y = ySS
                    Exit Function
                End If
            Else
                If x < loc_Max Or x > loc_min Then
                    y = ySS
                    Exit Function
                End If
            End If

            Y_SlidingSurfaceTop = (S.Slices(0).Zs1 <> 0)

            For i = 0 To iLastSlice
                If x >= S.Slices(i).Xs1 And x <= S.Slices(i).Xs2 Then
                    'Found Slice:
                    m = (S.Slices(i).ZT2 - S.Slices(i).ZT1) / S.Slices(i).DX 'if slope dzdx is 0, then dzdx=0
                    ySS = S.Slices(i).ZT1 + m * (x - S.Slices(i).Xs1)
                    Y_SlidingSurfaceTop = True
                    Exit For
                End If
            Next i

            y = ySS
        End Function

        ''' <summary>
        ''' This function is used adjust the slice parameters that are affected by the Rtwall.
        ''' The affected parameters are those affected by the Surcharge GroundLineOReffective Stress line, sincw Phi_groundSurcharge, C_groundSurcharge, Gamma_groundSurcharge is falsely applied.
        ''' </summary>
        ''' <param name="j">Index into DS.Staging of the wall to evaluate.</param>
        ''' <param name="DS">Design Section to evaluate.</param>
        ''' <param name="MyB">Boring to use to evaluate effecive stress profile.</param>
        ''' <remarks></remarks>
        Sub AdjustSlicesForRTwall(ByRef j As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, MyN As Integer, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef tempEcho As String, OptionSetCoordinates As Boolean, ByRef OptionIncludeWaterOnSides As Boolean, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef SS As SlidingSurface, ByRef Xground() As Double, ByRef Zground() As Double, ByRef OptionExamineZground As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef P3 As Project3d_Deep, ByRef UseRu As Boolean, ByRef Ru As Double, ByRef MyHoekBrownMethod As Integer, ByRef SLS As SlopeSearch, Optional IncludeRTwall As Boolean = True)
            Dim rT_Min As Double
            Dim rT_Max As Double
            rT_Min = DS.Staging(j).RT_Wal.FindMinX
            rT_Max = DS.Staging(j).RT_Wal.FindMaxX
            Dim ubSlice As Integer
            Dim ixMatch As Integer 'Top Wall X loc.
            ubSlice = Me.Slices.GetUpperBound(0)


            'Only adjust the zone of the slice slices are under the retained wall.
            'If RTwall X Location is "CLOSE" to limits, and is above ground. then adjust layer parameters!
            If Me.Slices(0).Xs1 <= rT_Max And Me.Slices(ubSlice).Xs2 > rT_Min Then  'If RTwall X Location overlaps Slice domain...
                Dim PtListL As New List(Of Dpoint)
                Dim PtListR As New List(Of Dpoint)
                Dim PtList As New List(Of Dpoint)
                Dim PtList2 As New List(Of Dpoint)
                Dim ix As Integer
                ' Collects the first vertex plus the run of following vertices at the same X (to 6
                ' decimals), stopping at the first change.
                PtList.Add(New Dpoint With {.X = DS.Staging(j).RT_Wal.x(0), .Y = DS.Staging(j).RT_Wal.y(0)})
                Dim lb1 As Integer = DS.Staging(j).RT_Wal.x.GetUpperBound(0) - 1
                For ix = 1 To lb1 - 1
                    If Math.Round(DS.Staging(j).RT_Wal.x(ix), 6) = Math.Round(DS.Staging(j).RT_Wal.x(0), 6) Then
                        PtList.Add(New Dpoint With {.X = DS.Staging(j).RT_Wal.x(ix), .Y = DS.Staging(j).RT_Wal.y(ix)})
                    Else
                        Exit For
                    End If
                Next ix
                Dim FlagMergedWallX As Boolean = False
                For ix = lb1 - 1 To 1 Step -1
                    If Math.Round(DS.Staging(j).RT_Wal.x(ix), 6) = Math.Round(rT_Max, 6) Then
                        PtList2.Add(New Dpoint With {.X = DS.Staging(j).RT_Wal.x(ix), .Y = DS.Staging(j).RT_Wal.y(ix)})
                        FlagMergedWallX = True
                    ElseIf FlagMergedWallX Then
                        Exit For
                    End If
                Next
                ' Each pair of consecutive vertices with the same X (to 6 decimals) is a vertical
                ' step. Its lower-index point goes to PtListL and the point at ii2 goes to
                ' PtListR. Starting at 2 and stopping at lb1 - 1 keeps ix + 1 inside the wall
                ' arrays.
                For ix = 2 To lb1 - 1
                    If Math.Round(DS.Staging(j).RT_Wal.x(ix), 6) = Math.Round(DS.Staging(j).RT_Wal.x(ix + 1), 6) Then
                        Dim ii2 As Integer = ix + 1
                        For inext = ix + 1 To lb1
                            If Math.Round(DS.Staging(j).RT_Wal.x(ix), 6) = Math.Round(DS.Staging(j).RT_Wal.x(inext), 6) Then
                                ii2 = inext
                            Else
                                Exit For
                            End If
                        Next
                        PtListL.Add(New Dpoint With {.X = DS.Staging(j).RT_Wal.x(ix), .Y = DS.Staging(j).RT_Wal.y(ix)})
                        PtListR.Add(New Dpoint With {.X = DS.Staging(j).RT_Wal.x(ii2), .Y = DS.Staging(j).RT_Wal.y(ii2)})
                        ' Assigning the counter moves the scan past the paired vertex, because a
                        ' VB For loop uses the changed counter on its next step.
                        ix = ii2
                    End If
                Next

                Dim ix2 As Integer

                ' Proceeds only when the wall has at least one vertical step.
                If PtListL.Count > 0 Then '//// RTwall is actually existing from / , /n/ and /\
                    ' Slice edges between the last point of the left ground surface and the first
                    ' point of the right one are treated as in ground.
                    Dim lpar1 As Double = DS.Staging(j).S(MyN).SurfaceL(DS.Staging(j).S(MyN).SurfaceL.GetUpperBound(0)).X
                    Dim lpar2 As Double = DS.Staging(j).S(MyN).SurfaceR(0).X

                    ' InGround * * * * * * * * * * * * * Start
                    ix2 = -1
                    Dim ixSlice As Integer
                    Dim lb2 As Integer = Me.Slices.GetUpperBound(0)
                    ' Needs at least three slices.
                    If lb2 > 1 Then
                        For ixSlice = 0 To lb2
                            If MOD_StripSurcharges.PointIsWithin(Me.Slices(ixSlice).Xs2, lpar1, lpar2) Then 'Only set points in ground (if RTwalls is defined!):
                                'Find the top point on the left side of the RTWall:
                                ixMatch = FindPointIndexMatchingX(PtListL, Me.Slices(ixSlice).Xs2, Math.Max(ix2, 0)) 'Restart at IX2 = Last index in AllPassivepts()
                                If ixMatch >= 0 Then
                                    ix2 = ixMatch + 1
                                    Me.Slices(ixSlice).ZT2 = PtListL(ixMatch).Y

                                    Me.Slices(ixSlice).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, DR_Side, tempEcho, False, False, True, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, False, OptionSetSideStrengths, DIV_SIDE, P3, UseRu, Ru, MyHoekBrownMethod, SLS, IncludeRTwall)

                                End If
                            End If
                        Next ixSlice

                        'Handle Right Side:

                        ix2 = -1 ' Reset

                        ' YMAXR is the highest point of the wall's first vertical face. The slice
                        ' starting at that X has its left top raised to at least this height, and
                        ' only the first such slice is changed.
                        If PtList.Count >= 2 Then
                            Dim YMAXR As Double = PtList(PtList.Count - 1).Y, lb5 As Integer = PtList.Count - 1
                            For ix = 0 To lb5
                                YMAXR = Math.Max(YMAXR, PtList(ix).Y)
                            Next ix

                            'Find the apex point on the Right side of the RTWall:
                            For ix = 0 To lb2
                                If Math.Round(Me.Slices(ix).Xs1, 6) = Math.Round(PtList(0).X, 6) Then
                                    Me.Slices(ix).ZT1 = Math.Max(Me.Slices(ix).ZT1, YMAXR)
                                    Me.Slices(ix).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, DR_Side, tempEcho, False, True, False, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, False, OptionSetSideStrengths, DIV_SIDE, P3, UseRu, Ru, MyHoekBrownMethod, SLS, IncludeRTwall)

                                    Exit For
                                End If
                            Next
                        End If
                        ' Starts at 1, so the leftmost slice keeps the left top set when the
                        ' surface was built.
                        For ixSlice = 1 To lb2
                            If MOD_StripSurcharges.PointIsWithin(Me.Slices(ixSlice).Xs1, lpar1, lpar2) Then 'Only set points in ground (if RTwalls is defined!):
                                ixMatch = FindPointIndexMatchingX(PtListR, Me.Slices(ixSlice).Xs1, Math.Max(ix2, 0)) 'Restart at IX2 = Last index inclined is last one.
                                If ixMatch >= 0 Then
                                    ix2 = ixMatch + 1 'Restart at Match +1
                                    Me.Slices(ixSlice).ZT1 = PtListR(ixMatch).Y
                                    'Special Cases: Check for ptListR.Y(0)> MySur.SurfaceRight(0).Y:
                                    If Math.Round(Me.Slices(ixSlice).Xs1, 6) = Math.Round(lpar2, 6) Then
                                        Me.Slices(ixSlice).ZT1 = Math.Max(Me.Slices(ixSlice).ZT1, DS.Staging(j).S(MyN).SurfaceR(0).Y) ' When going from left to right - No yield lloks like /¯. 
                                    End If
                                    Me.Slices(ixSlice).SetSliceParameters(DS, MyB, MyN, MySoils, tempUserCode, DR_Side, tempEcho, False, True, False, OptionIncludeWaterOnSides, UseCustomLineMode, UseSlopeCodeB, Me, Xground, Zground, False, OptionSetSideStrengths, DIV_SIDE, P3, UseRu, Ru, MyHoekBrownMethod, SLS, IncludeRTwall)

                                End If
                            End If
                        Next ixSlice
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the first index from i1 on whose X equals xP to 6 decimals. Returns -1 when none
        ''' does, including when i1 is at or past the end.
        ''' </summary>
        Function FindPointIndexMatchingX(ByRef P As List(Of Dpoint), ByRef xP As Double, ByRef i1 As Integer) As Integer
            Dim ix As Integer
            If P.Count < 0 Then
                Return -1
            Else
                For ix = i1 To P.Count - 1
                    If Math.Round(P(ix).X, 6) = Math.Round(xP, 6) Then
                        'Allow overlap:: 
                        'This is the last slice that extends under the wall+++
                        Return ix
                    End If
                Next
            End If
            Return -1
        End Function


        Sub SetSlicesWithLeftRightLimits(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils As List(Of Soil), ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef tempUserCode As General_SoilCode, OptionIncludeWaterOnSides As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef PwedgeL As Dpoint, ByRef PwedgeR As Dpoint, ByRef AngleAct As Double, ByRef AnglePas As Double, ByRef CustomFailureSurface As ModBorings.SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef OptionSetSideStrengths As Boolean, ByRef DIV_SIDE As Double, ByRef OptForceCustomSurface As Boolean, OptAllowDRswitch As Boolean, ByRef P3 As Project3D_Deep, OptIncludeRTwallStrength As Boolean, ByRef xLEFT As Double, ByRef zLEFT As Double, ByRef xRIGHT As Double, ByRef zRight As Double)
            Dim ii As Integer
            Dim ix As Integer
            Dim ixend As Integer
            Dim DRorig As Integer
            Dim xAll() As Double = Nothing
            Dim zAll() As Double = Nothing
            Dim CzAll() As Double = Nothing

            'CODE:
            DRorig = DR_Side
            ' This loop runs only once. A driving-side change made below does not produce a new
            ' slip surface; it only reaches SetSlicesFromPoints and, through the ByRef arguments,
            ' the caller.
            For ii = 0 To 0
                'One change max. allowed.
                GenerateSlipSurface(MyN, xAll, zAll, CzAll, SS, DS.Staging(0).S(MyN), SLP.X, SLP.Y, R, DR_Side, DS.Staging(Windex).MyWall, DS, Xground, Zground, tempUserCode, MyB, MySoils, UseCustomLineMode, PwedgeL, PwedgeR, AngleAct, AnglePas, CustomFailureSurface, UseSlopeCodeB, OptForceCustomSurface, P3)


                ixend = xAll.GetUpperBound(0)
                ' Compared at 3 decimals, so an end point within that rounding of the limit is not
                ' clipped.
                If Math.Round(xAll(ixend), 3) > Math.Round(xRIGHT, 3) Then
                    ix = Find_StartPointInX(xAll, xRIGHT)
                    If ix >= 0 Then
                        ' If xRIGHT lies past the found point, that point is kept and the new end
                        ' goes after it. With xAll 0,2,4,6, xRIGHT 5 and a found index 2, the
                        ' result is 0,2,4,5.
                        If xRIGHT > xAll(ix) Then
                            ix += 1
                        End If
                        ' Shrinking drops the points beyond the limit. CzAll is resized to keep
                        ' the same length as xAll.
                        ReDim Preserve xAll(ix), zAll(ix)
                        xAll(ix) = xRIGHT
                        zAll(ix) = zRight
                        ReDim Preserve CzAll(ix)
                    End If
                End If

                If Math.Round(xAll(0), 3) < Math.Round(xLEFT, 3) Then
                    ix = Find_StartPointInX(xAll, xLEFT)
                    If ix = 0 Then
                        xAll(0) = xLEFT
                        zAll(0) = zLEFT
                    ElseIf ix >= 1 Then
                        ' Items are removed from the highest index down, so each removal leaves
                        ' the lower indices still to be removed in place. Afterwards the old point
                        ' ix sits at index 0 and is moved onto the left limit.
                        For i = ix - 1 To 0 Step -1
                            Array_RemoveItem(xAll, i)
                            Array_RemoveItem(zAll, i)
                            Array_RemoveItem(CzAll, i)
                        Next
                        xAll(0) = xLEFT
                        zAll(0) = zLEFT
                    End If
                End If

                'Detect membrane effect crossing.
                Dim iWallMax As Integer = DS.GetNumberOfWalls()
                For iWall As Integer = 0 To iWallMax
                    If Not DS.Staging(iWall).MyWall.UseRT_Wall AndAlso DS.Staging(iWall).MyWall.WallIsInclined Then
                        Dim ixLAST As Integer = xAll.GetUpperBound(0)
                        Dim xstart As Double = xAll(ixLAST)
                        Dim xest As Double = DS.Staging(iWall).S(MyN).GetSurfaceELleftX
                        ' This test assumes X increases from the first point to the last.
                        If xest > xAll(0) And xest < xstart Then
                            ' A vertex is inserted at the inclined wall's left surface X when that
                            ' X lies strictly inside the surface, so a slice edge falls there.
                            ' CzAll grows by one to stay aligned with xAll only when the insertion
                            ' succeeds.
                            If Path_Insert_Xintersect(xAll, zAll, xest) Then
                                ReDim Preserve CzAll(ixLAST + 1)
                            End If
                        End If
                    End If
                Next iWall

                ' From here on, ixend + 1 is the last point.
                ixend = xAll.GetUpperBound(0) - 1 'Set localy for the below code with the slice factors.
                If OptAllowDRswitch Then

                    If DS.UseRightWall Then 'Check right side:
                        'Changing DrivingSide - Implementation - +-+-+
                        If zAll(ixend + 1) < zAll(0) Then
                            DR_Side = -1
                            ' The field is set along with the ByRef argument because the parameter
                            ' named DR_Side hides the field of the same name.
                            Me.DR_Side = -1
                            If xAll(ixend + 1) > DS.Staging(1).MyWall.X Then
                                Windex = 1
                            End If
                        Else
                            ' Otherwise the right side drives only when the surface both ends past
                            ' the right wall and starts beyond the first point of the right ground
                            ' surface.
                            If xAll(ixend + 1) > DS.Staging(1).MyWall.X And xAll(0) > DS.Staging(0).S(MyN).SurfaceR(0).X Then
                                Windex = 1
                                DR_Side = 1
                                Me.DR_Side = 1
                            End If
                        End If
                    End If
                    If DR_Side = DRorig Then
                        Exit For
                    End If
                Else
                    Exit For
                End If


            Next ii
            SetSlicesFromPoints(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, OptionSetSideStrengths, DIV_SIDE, OptForceCustomSurface, xAll, zAll, DS.Staging(0).S(MyN).EQ_Use, P3, OptIncludeRTwallStrength)

        End Sub

    End Class

End Module
