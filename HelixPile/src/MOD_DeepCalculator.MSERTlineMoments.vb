' Integrates per-point values stored on RT_Line objects into segment resultants and their moments,
' decides whether a point lies above a pair of lines, transfers surcharge, footing, building and
' train loads onto a line, and sums sliding resistance along a base line. All RT_Line data is
' indexed by point number, with index 0 at the top so yp falls as the index rises, and by the
' stage column MyN. The three FromValues integrators clip the line at a target elevation by
' overwriting one node and its value in place, so the caller's r.yp and value arrays come back
' changed. The footing routines use PointIsWithinMSElines to decide which footings count, then
' scale each footing's loads by the share of its plan area inside the lines and by the spacing.
Imports HelixPile.MODsoils
Imports HelixPile.MOD_RT_Line
Imports HelixPile.MOD_RT_WALL
Imports HelixPile.DEEP_Wall_Calculator
Imports HelixPile.MOD_WallResults
Imports HelixPile.MOD_DesignSection
Imports System.Math
Imports HelixPile.DeepCalculatorSimple.MatrixFunctions
Imports HelixPile.MOD_Footings
Imports HelixPile.DeepExNumerical.ODE_NUM_SOL
Imports HelixPile.MOD_enumerations
Imports HelixPile.MOD_StageClass
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_Output_2D

Partial Module MOD_DeepCalculator

    Partial Class DeepCalculatorSimple
        ''' <summary>
        ''' Returns the trapezoidal resultant of the stage-MyN values from point i0 down to
        ''' elevation yb, and sets MDR_EQ to its moment about elevation zROT. Each segment i uses
        ''' valj(i-1) as its start value and vali(i) as its end value, so the value may jump at a
        ''' shared node.
        ''' </summary>
        Public Shared Function MSE_RTline_FX_MOM_FromValues(ByVal r As RT_Line, ByRef MyN As Integer, ByRef i0 As Integer, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef zROT As Double, ByRef vali(,) As Double, ByRef valj(,) As Double) As Double
            MDR_EQ = 0
            Dim MSender As Double = 0.0
            ' iyMAX indexes yp with the upper bound of xp, so the two arrays must have the same
            ' length.
            Dim iy0 As Integer = Find_iAtEL(r.yp, yb)
            Dim i As Integer
            Dim L As Double
            Dim MSE As Double
            Dim MDR As Double
            Dim VAL0 As Double
            Dim iyMAX = r.xp.GetUpperBound(0)
            ' A target below the lowest point clamps to the last point, so the whole remainder of
            ' the line is integrated.
            If yb < r.yp(iyMAX) Then
                iy0 = iyMAX
            End If
            If iy0 = iyMAX Then 'bottom
                For i = i0 + 1 To iy0
                    L = r.yp(i - 1) - r.yp(i)
                    ' Trapezoid area, for example valj(0)=2, vali(1)=4 over yp 10 to 8 gives
                    ' 0.5*(2+4)*2 = 6.
                    MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                    MSender = MSender + MSE
                    '----------------------------------------------------------------------------------------
                    '---------------------------------ecc loads and moments----------------------------------
                    VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                    ' Lever arm is the upper node's elevation, less the offset VAL0 from
                    ' TrapezoidRight_Center, less zROT.
                    MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                    MDR_EQ = MDR_EQ + MDR
                Next i
            Else
                If yb < r.yp(iy0) Then
                    ' Target lies between iy0 and iy0+1: the value at yb is interpolated, and node
                    ' iy0+1 is moved up to yb so the last integrated segment ends exactly there.
                    ' With yp {10, 8, 6} and yb=7, node 2 becomes 7 and segments 10–8 and 8–7 are
                    ' summed. The changes persist in the caller's arrays.
                    vali(iy0 + 1, MyN) = Find_VALinBetweenX(yb, r.yp(iy0 + 1), vali(iy0 + 1, MyN), r.yp(iy0), valj(iy0, MyN))
                    r.yp(iy0 + 1) = yb
                    For i = i0 + 1 To iy0 + 1 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                ElseIf yb > r.yp(iy0) Then
                    ' Target lies above node iy0: node iy0 itself is moved up to yb and given the
                    ' interpolated value, so the loop stops at iy0.
                    vali(iy0, MyN) = Find_VALinBetweenX(yb, r.yp(iy0), vali(iy0, MyN), r.yp(iy0 - 1), valj(iy0 - 1, MyN))
                    r.yp(iy0) = yb
                    For i = i0 + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                Else
                    ' yb sits exactly on node iy0, so no node is moved.
                    For i = i0 + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                End If
            End If
            ' The force is the return value; the moment comes back through MDR_EQ.
            MSE_RTline_FX_MOM_FromValues = MSender
        End Function

        ''' <summary>
        ''' Same integration between elevations yT and yb using a single value array, so values are
        ''' continuous at nodes. Either end may be clipped by moving a node in place.
        ''' </summary>
        Public Shared Function MSE_RTline_FX_MOM_FromValues_Exact(ByVal r As RT_Line, ByRef MyN As Integer, ByRef yT As Double, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef zROT As Double, ByRef val(,) As Double) As Double
            MDR_EQ = 0
            Dim MSender As Double = 0.0
            Dim iyT As Integer = Find_iAtEL(r.yp, yT)
            Dim iy0 As Integer = Find_iAtEL(r.yp, yb)
            Dim i As Integer
            Dim L As Double
            Dim MSE As Double
            Dim MDR As Double
            Dim VAL0 As Double
            Dim iyMAX = r.xp.GetUpperBound(0)
            If yb < r.yp(iyMAX) Then
                iy0 = iyMAX
            End If
            'check for the tolerances
            If yT >= r.yp(0) Then iyT = 0
            ' A target at or above the top point snaps to index 0; for yT, neither clipping branch
            ' below then applies, so integration starts at the top point.
            If yb >= r.yp(0) Then iy0 = 0
            ' Only when the range spans the whole line is nothing moved.
            If iy0 = iyMAX And iyT = 0 Then 'bottom
                For i = iyT + 1 To iy0
                    L = r.yp(i - 1) - r.yp(i)
                    MSE = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(L)
                    MSender = MSender + MSE
                    '----------------------------------------------------------------------------------------
                    '---------------------------------ecc loads and moments----------------------------------
                    VAL0 = TrapezoidRight_Center(L, val(i - 1, MyN), val(i, MyN))
                    MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                    MDR_EQ = MDR_EQ + MDR
                Next i
            Else
                'modifies iyT line
                If yT < r.yp(iyT) Then 'there has been self intersection
                    ' The top lies inside the segment below node iyT, so node iyT drops to yT and
                    ' takes the value interpolated toward node iyT+1.
                    val(iyT, MyN) = Find_VALinBetweenX(yT, r.yp(iyT + 1), val(iyT + 1, MyN), r.yp(iyT), val(iyT, MyN))
                    r.yp(iyT) = yT
                ElseIf yT > r.yp(iyT) AndAlso iyT > 0 Then 'there is space to add a new point
                    ' The top lies above node iyT, so the preceding node iyT-1 is lowered to yT
                    ' and becomes the new start index.
                    val(iyT - 1, MyN) = Find_VALinBetweenX(yT, r.yp(iyT), val(iyT, MyN), r.yp(iyT - 1), val(iyT - 1, MyN))
                    r.yp(iyT - 1) = yT
                    iyT -= 1
                End If
                'modifies iy0 line
                If yb < r.yp(iy0) AndAlso iy0 < iyMAX Then
                    ' Bottom clipping mirrors the non-exact version, guarded so node iy0+1 exists.
                    val(iy0 + 1, MyN) = Find_VALinBetweenX(yb, r.yp(iy0 + 1), val(iy0 + 1, MyN), r.yp(iy0), val(iy0, MyN))
                    r.yp(iy0 + 1) = yb
                    For i = iyT + 1 To iy0 + 1 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, val(i - 1, MyN), val(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                ElseIf yb > r.yp(iy0) Then
                    ' yb above node iy0: node iy0 is raised to yb and the loop stops at it.
                    val(iy0, MyN) = Find_VALinBetweenX(yb, r.yp(iy0), val(iy0, MyN), r.yp(iy0 - 1), val(iy0 - 1, MyN))
                    r.yp(iy0) = yb
                    For i = iyT + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, val(i - 1, MyN), val(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                Else
                    ' yb lies on a node, so the loop runs between the existing nodes.
                    For i = iyT + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (val(i - 1, MyN) + val(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, val(i - 1, MyN), val(i, MyN))
                        MDR = (r.yp(i - 1) - VAL0 - zROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                End If
            End If
            ' The force is returned; the moment about zROT goes out through MDR_EQ.
            MSE_RTline_FX_MOM_FromValues_Exact = MSender
        End Function

        ''' <summary>
        ''' Same clipping and force integration as the FX version, but the moment is taken about the
        ''' vertical line x = xROT, using the x position of each segment's load centre.
        ''' </summary>
        Public Shared Function MSE_RTline_FY_MOM_FromValues(ByVal r As RT_Line, ByRef MyN As Integer, ByRef i0 As Integer, ByRef yb As Double, ByRef MDR_EQ As Double, ByRef xROT As Double, ByRef vali(,) As Double, ByRef valj(,) As Double) As Double
            MDR_EQ = 0
            Dim MSender As Double = 0.0
            Dim iy0 As Integer = Find_iAtEL(r.yp, yb)
            Dim i As Integer
            Dim L As Double
            Dim MSE As Double
            Dim MDR As Double
            Dim VAL0 As Double
            Dim iyMAX = r.xp.GetUpperBound(0)
            If yb < r.yp(iyMAX) Then
                iy0 = iyMAX
            End If
            If iy0 = iyMAX Then 'bottom
                For i = i0 + 1 To iy0
                    L = r.yp(i - 1) - r.yp(i)
                    MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                    MSender = MSender + MSE
                    '----------------------------------------------------------------------------------------
                    '---------------------------------ecc loads and moments----------------------------------
                    VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                    ' The centre's x is found by moving the fraction VAL0/L along the segment from
                    ' point i-1. This assumes every segment has a non-zero height, since VAL0 is
                    ' divided by L.
                    MDR = ((r.xp(i - 1) + (r.xp(i) - r.xp(i - 1)) * VAL0 / L) - xROT) * MSE
                    MDR_EQ = MDR_EQ + MDR
                Next i
            Else
                If yb < r.yp(iy0) Then
                    ' Clipping as in the FX version; both vali and r.yp are rewritten for the
                    ' caller.
                    vali(iy0 + 1, MyN) = Find_VALinBetweenX(yb, r.yp(iy0 + 1), vali(iy0 + 1, MyN), r.yp(iy0), valj(iy0, MyN))
                    r.yp(iy0 + 1) = yb
                    For i = i0 + 1 To iy0 + 1 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = ((r.xp(i - 1) + (r.xp(i) - r.xp(i - 1)) * VAL0 / L) - xROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                ElseIf yb > r.yp(iy0) Then
                    ' yb above node iy0: that node is raised to yb with the interpolated value.
                    vali(iy0, MyN) = Find_VALinBetweenX(yb, r.yp(iy0), vali(iy0, MyN), r.yp(iy0 - 1), valj(iy0 - 1, MyN))
                    r.yp(iy0) = yb
                    For i = i0 + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = ((r.xp(i - 1) + (r.xp(i) - r.xp(i - 1)) * VAL0 / L) - xROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                Else
                    For i = i0 + 1 To iy0 'go up the segments
                        L = r.yp(i - 1) - r.yp(i)
                        MSE = 0.5 * (valj(i - 1, MyN) + vali(i, MyN)) * Math.Abs(L)
                        MSender = MSender + MSE
                        '----------------------------------------------------------------------------------------
                        '---------------------------------ecc loads and moments----------------------------------
                        VAL0 = TrapezoidRight_Center(L, valj(i - 1, MyN), vali(i, MyN))
                        MDR = ((r.xp(i - 1) + (r.xp(i) - r.xp(i - 1)) * VAL0 / L) - xROT) * MSE
                        MDR_EQ = MDR_EQ + MDR
                    Next i
                End If
            End If
            MSE_RTline_FY_MOM_FromValues = MSender
        End Function

        ''' <summary>
        ''' Tests whether (x, z) lies on or above the base line within its horizontal extent, or on
        ''' or above the back line elsewhere. A failed elevation lookup reaches no Return, so the
        ''' function yields False, the Boolean default.
        ''' </summary>
        Public Shared Function PointIsWithinMSElines(ByRef x As Double, ByRef z As Double, ByRef Rback As RT_Line, ByRef Rbase As RT_Line, ByRef ST As Stage, ByRef DR_SIDE As Integer) As Boolean
            Dim xDR = ST.SurfaceR(0).X
            ' The extent's far edge comes from the first right-surface point, or from the last
            ' left-surface point when DR_SIDE is zero or negative.
            If DR_SIDE <= 0 Then xDR = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
            ' The extent spans both base-line endpoints and xDR, whichever order they come in.
            Dim xBeg = Min(Min(Rbase.xp(0), Rbase.xp(Rbase.np)), xDR)
            Dim xEND = Max(Max(Rbase.xp(0), Rbase.xp(Rbase.np)), xDR)
            If x >= xBeg And x <= xEND Then
                Dim ZBASE As Double
                ' Elevation is measured upward, so z at or above the base line counts as inside.
                If Find_VALatX(Rbase.xp, Rbase.yp, x, ZBASE) Then
                    If z >= ZBASE Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ' Outside the base extent, the back line is the boundary instead.
                Dim ZBACK As Double
                If Find_VALatX(Rback.xp, Rback.yp, x, ZBACK) Then
                    If z >= ZBACK Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        End Function
        ''' <summary>
        ''' Places every load type from the design section and project onto line r for stage MyN, in
        ''' this order: area surcharges, footings, buildings, then each train's embankment and track
        ''' loads.
        ''' </summary>
        Public Shared Sub MSE_PassSurchargesToRTline(ByRef r As RT_Line, ByRef MyN As Integer, ByRef ST As Stage, ByRef W As WallInstance, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep, ByRef LF As Double, ByRef MyW As WallResults, ByVal Windex As Integer, ByRef GWT As GroundWaterStageData, ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, UnfavorableIsDown As Boolean, ByRef DRside As Integer, OptIncludeField As Boolean)
            Dim D10 As Double = ST.WallTopActive - ST.WallBottomActive
            ' The active wall height, floored at 1.0, is passed to the footing and building
            ' routines as D10.
            D10 = Math.Max(D10, 1.0#)
            If DS.Surcharges.Count > 0 Then
                'loads added behind the wall
                RT_Line_PlaceQy_Surcharges(r, DS.Surcharges, MyN, ST, W, P3, tempUserCode, SoilCase1, DS, UnfavorableIsDown, UseStandardFactorB, StandardFactor, OptIncludeField)
            End If
            ' Buoyancy handling for footing and building loads is turned off when the unfavourable
            ' direction is downward.
            Dim BuoyILoads As Boolean = True
            If UnfavorableIsDown Then
                BuoyILoads = False
            End If
            If P3.Footings.Count > 0 Then
                Calc_RT_LineFootingsSur(MyN, r, P3.Footings, MyW, W.X, W.Y, ST, DS.ProjectInfo.UnitSystem, MySoils, DS, tempUserCode, W, P3, D10, BuoyILoads)
            End If
            'calculate the buildings load
            If P3.Buildings.Count > 0 Then
                Calc_RT_Line_BuildingsSur(MyN, P3.Buildings, r, MyW, W.X, W.Y, ST, DS.ProjectInfo.UnitSystem, MySoils, DS, tempUserCode, W, P3, D10, BuoyILoads)
            End If
            ' Each train places two separate loads, its embankment first and then its track on the
            ' stage.
            If DS.Trains.Count > 0 Then
                For Each T In DS.Trains
                    'for embankment
                    TrainLoadCalculator.PlaceTrainEmbankmentLoadOnRTline(T, r, MyN, MyW, ST, Windex, DS, tempUserCode, SoilCase1, DRside, UseStandardFactorB, StandardFactor, False, Nothing, 0, MySoils, W, 1, Nothing, P3, UnfavorableIsDown)
                    'for train track on stage
                    TrainLoadCalculator.PlaceTrainTrackStageLoadsOnRTLine(T, r, MyN, MyW, ST, Windex, DS, tempUserCode, SoilCase1, DRside, UseStandardFactorB, StandardFactor, False, Nothing, 0, MySoils, W, 1, Nothing, P3, UnfavorableIsDown)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Sums the horizontal load per unit length that all footings in FL apply within the region
        ''' bounded by r and rb.
        ''' </summary>
        Public Shared Function MSE_FootingLoadFxComponentsWithin(ByRef r As RT_Line, ByRef rb As RT_Line, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef FL As List(Of Footing), ByVal DR_Side As Integer, ByRef ST As Stage, ByRef P3 As Project3D_Deep, ByRef MyW As WallResults, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
            Dim resDub As Double = 0.0#
            If FL.Count = 0 Then Return 0
            Dim xINTER As Double
            Dim j As Integer = -1
            For Each F In FL
                ' j counts every footing, including those that contribute nothing, so the index
                ' passed to the load factor matches the footing's position in FL.
                j += 1
                Dim MSEsUp As Double = MSE_FootingLoadFxComponentsWithinBase(r, rb, DS, MyN, F, DR_Side, ST, P3, MyW, tempUserCode, j, SoilCase1, UseStandardFactorB, StandardFactor, 0.0#, xINTER)
                resDub += MSEsUp
            Next
            MSE_FootingLoadFxComponentsWithin = resDub
        End Function
        ''' <summary>
        ''' Returns one footing's factored horizontal load per unit length within the lines. Vforce
        ''' receives the matching vertical load, and xINTER receives the footprint centre's x.
        ''' </summary>
        Public Shared Function MSE_FootingLoadFxComponentsWithinBase(ByRef r As RT_Line, ByRef rb As RT_Line, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef F As Footing, ByVal DR_Side As Integer, ByRef ST As Stage, ByRef P3 As Project3D_Deep, ByRef MyW As WallResults, ByRef tempUserCode As General_SoilCode, ByVal Findex As Integer, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByVal StandardFactor As Double, Optional ByRef Vforce As Double = 0.0#, Optional ByRef xINTER As Double = 0.0#) As Double
            'Check to see if it is included in the array
            Dim IX As Integer = Min(MyN, F.IsActive.GetUpperBound(0))
            ' MyN is clamped to the footing's IsActive range, so later stages reuse the last
            ' entry.
            If F.IsActive(IX) = False Then Return 0.0#
            If DS.FootingIsApplicableToDS(F) = False Then Return 0.0#
            ' Footings that have piles, are inactive, or do not apply to the section contribute
            ' zero and leave Vforce unchanged.
            If F.Piles.Count > 0 Then Return 0.0#
            Dim x = F.ReturnAdjustedPath(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, DS.AngleFromY, MyN)
            ' The centre is the midpoint of path points 0 and 2.
            Dim xm As Double = 0.5 * (x(0).X + x(2).X)
            Dim ym As Double = 0.5 * (x(0).Y + x(2).Y)
            ' xINTER is set before the inside test, so it is reported even when the footing lies
            ' outside and contributes zero.
            xINTER = xm
            'test to see whether it is between the lines
            Dim WithinLines As Boolean = False
            If PointIsWithinMSElines(xm, ym, r, rb, ST, DR_Side) Then WithinLines = True
            If WithinLines = False Then Return 0.0#
            ' The horizontal load components are projected onto the direction between path points
            ' 0 and 1.
            Dim Angle = Mod_Math.FindAnglefromX(x(1), x(0))
            'vy is positive away from the wall
            Dim Vx = F.Vx(IX) * Cos(Angle) + F.Vy(IX) * Sin(Angle)
            'Calculate the pressure applied over the semi wall lines
            Dim RTright As Double = Max(r.xp(0), rb.xp(0)) 'the right face of the line
            ' The horizontal bounds take in the top of r and both ends of rb.
            RTright = Max(RTright, rb.xp(rb.np)) 'the right face of the line
            Dim RTleft As Double = Min(r.xp(0), rb.xp(0)) 'the left face of the line
            RTleft = Min(RTleft, rb.xp(rb.np)) 'the left face of the line
            Dim MyWs = MyW.S
            ' A zero spacing is treated as 1, which also keeps the division by MyWs finite.
            If MyWs = 0.0# Then MyWs = 1.0#
            Dim yP As Double = MyWs / 2.0#
            Dim yMinus As Double = -MyWs / 2.0#
            Dim FootingArea = F.Bx * F.By
            Dim PathAreaFoot = Path_Area_WithinBoundaries(x, RTright, RTleft, yP, yMinus)
            ' The share of the footprint inside the strip [-S/2, S/2] between the bounds is capped
            ' at 1, then divided by the spacing. With Vx=100, a 2×2 footing, 3 of its area units
            ' inside, and S=2, this gives 100*0.75/2 = 37.5.
            Dim ForceperML = Vx * Min(PathAreaFoot / FootingArea, 1.0#) * (1.0# / MyWs)
            Dim LF As String = Nothing
            Dim LF_APPLIED = LoadFactor_Footing(MyN, F, Findex, DS, ST, tempUserCode, SoilCase1, LF, DR_Side, UseStandardFactorB, StandardFactor, xm)
            Dim MSEload = ForceperML * LF_APPLIED
            ' The vertical load uses the same area share, factor and spacing as the horizontal
            ' one.
            Vforce = F.P(IX) * Min(PathAreaFoot / FootingArea, 1.0#) * LF_APPLIED / MyWs
            Return MSEload
        End Function

        ''' <summary>
        ''' Like MSE_FootingLoadFxComponentsWithin, but also adds each footing's resisting and
        ''' driving moments to MRES and MDR. These are added to and never reset, so the caller must
        ''' zero them first.
        ''' </summary>
        Public Shared Function MSE_FootingLoadFxComponentsWithinAndMoment(ByRef r As RT_Line, ByRef rb As RT_Line, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef FL As List(Of Footing), ByVal DR_Side As Integer, ByRef ST As Stage, ByRef P3 As Project3D_Deep, ByRef MyW As WallResults, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByRef xROT As Double, ByRef zROT As Double, ByRef MRES As Double, ByRef MDR As Double) As Double
            Dim resDub As Double = 0.0#
            If FL.Count = 0 Then Return 0
            Dim j As Integer = -1
            For Each F In FL
                j += 1
                Dim IX As Integer = Min(MyN, F.IsActive.GetUpperBound(0))
                If F.IsActive(IX) = False Then Continue For
                Dim MSEsUp As Double = 0.0#
                Dim Vforce As Double = 0.0#
                Dim xINTER As Double = 0.0#
                ' Vforce and xINTER start at zero on each pass, so a footing whose base call
                ' returns early adds nothing to MRES.
                MSEsUp = MSE_FootingLoadFxComponentsWithinBase(r, rb, DS, MyN, F, DR_Side, ST, P3, MyW, tempUserCode, j, SoilCase1, UseStandardFactorB, StandardFactor, Vforce, xINTER)
                resDub += MSEsUp
                ' The vertical load acts at the horizontal distance from xROT; the horizontal load
                ' acts at the vertical distance between the footing's z and zROT.
                MRES += Vforce * Abs(xINTER - xROT)
                MDR += MSEsUp * Abs(F.z - zROT)
            Next
            MSE_FootingLoadFxComponentsWithinAndMoment = resDub
        End Function

        ''' <summary>
        ''' Sums the shear resistance along base line rb. Each segment takes the weaker of rb's own
        ''' strength and the strength of rbUp's properties under rb's stresses, and point loads add
        ''' friction at each node. Friction angles go through Math.Tan, so they are in radians.
        ''' </summary>
        Public Shared Function RT_LineBaseResistance(ByRef rb As RT_Line, ByVal rbUp As RT_Line, ByRef MyN As Integer) As Double
            'add the phi of the interface
            Dim resT As Double
            ' The point load at the first node uses only rb's angle there.
            resT += rb.QLy(0, MyN) * Math.Tan(rb.frj(0))
            Dim L0 As Double
            For j = 1 To rb.np
                Dim L = Math.Abs(rb.xp(j) - rb.xp(j - 1))
                ' Cohesion is averaged over the segment's horizontal length L, from the end value
                ' of point j-1 and the start value of point j.
                Dim taumaxM = L * 0.5 * (rb.cj(j - 1) + rb.ci(j)) 'phi times area over which total pressure acts coheaion
                Dim taumaxP = L * 0.5 * (rbUp.cj(j - 1) + rbUp.ci(j)) 'phi times area over which total pressure acts coheaion
                ' Vertical stress plus surcharge is floored at zero, so tension adds no friction.
                ' With L=2, stresses of 50 at both ends and tan φ = 0.5, FA = 0.5*2*(25+25) = 50.
                Dim FA = 0.5 * L * (Math.Tan(rb.frj(j - 1)) * Math.Max(rb.sve(j - 1, MyN) + rb.qy(j - 1, MyN), 0) + Math.Tan(rb.fri(j)) * Math.Max(rb.sve(j, MyN) + rb.qy(j, MyN), 0))
                Dim FAU = 0.5 * L * (Math.Tan(rbUp.frj(j - 1)) * Math.Max(rb.sve(j - 1, MyN) + rb.qy(j - 1, MyN), 0) + Math.Tan(rbUp.fri(j)) * Math.Max(rb.sve(j, MyN) + rb.qy(j, MyN), 0))
                ' Taking the minimum makes the weaker of the two materials govern each segment.
                resT += Math.Min(taumaxM + FA, taumaxP + FAU)
                'add the phi of the interface
                resT += rb.QLy(j, MyN) * Math.Tan(Math.Min(rb.fri(j), rbUp.fri(j)))
                'keep adding the surface area
                L0 += L * (Math.Max(rb.sve(j - 1, MyN) + rb.qy(j - 1, MyN), 0) + Math.Max(rb.sve(j, MyN) + rb.qy(j, MyN), 0)) * 0.5
            Next
            ' The total resistance along the base line.
            Return resT
        End Function

    End Class
End Module
