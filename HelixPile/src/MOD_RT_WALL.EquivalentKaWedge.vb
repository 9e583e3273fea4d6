' Computes lateral earth loads and weights for a wall cross-section set in layered soil.
' GenerateEquivalentKa_wedge splits the ground above a base elevation into elevation bands at
' layer tops, the water level and the base. It runs a cumulative wedge analysis to each band
' bottom and turns the differences into per-band horizontal forces, each with an equivalent active
' coefficient and a resultant elevation. RT_FxCalculateMoments sums force arrays of the same
' indexing about an elevation. The remaining routines compute lateral surcharge stresses at points
' of lines beyond the wall outline, the weight of a vertical strip through that outline, and its
' net weight after subtracting the vertical soil stress computed by SVE_RTneutral.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Strings
Imports HelixPile.Mod_Math

Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Returns the sum of the per-band forces. FX receives each band's force, y_FX each band's
    ''' resultant elevation, and RXact the cumulative wedge force down to each band bottom; all are
    ''' resized here to match the final band count N.
    ''' </summary>
    Public Function GenerateEquivalentKa_wedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tanD As Double, ByRef RXact() As Double, _
                                                ByRef FX() As Double, ByRef y_FX() As Double, ByRef xs As Double, ByRef ys As Double, ByRef VER_Ndiv As Integer, ByVal MyB As Boring, _
                                               ByRef MySoils As List(Of Soil), ByRef tempUserCode As General_SoilCode, _
                                               ByVal DR_Side As Integer, ByRef FZfriction As Double, ByRef SoilCase1 As Integer, _
                                               ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                                               ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef OptionIncludeWaterOnSidesB As Boolean, _
                                               ByRef tempECHO As String, ByRef tempSpace As String, ByRef P3 As Project3D_Deep) As Double
        Dim MYSpace As String = tempSpace & tempSpace
        Dim L As Integer
        Dim N As Integer = MyB.Nlayers
        ' EL holds 1-based band top elevations, in the order the boring lists its layers, which
        ' the later checks treat as descending.
        Dim EL(N) As Double
        For L = 1 To N
            EL(L) = MyB.MyLayers(L).EL
        Next L
        Dim Ytop, y, Ybottom, Ylimit As Double
        Ytop = Y_SurfaceGeneral(MyN, xs, DS, P3)
        ' The water elevation becomes an extra breakpoint so that no band straddles the water
        ' level.
        Ylimit = Water_EL(MyN, xs, DS, ZERO, DS.Staging(0).S(MyN))
        'CHECK Ylimit
        If N = 1 Then
            If Ylimit < EL(1) Then
                N = N + 1
                ReDim Preserve EL(N)
                EL(N) = Ylimit
            End If
        Else
            If Ylimit < EL(1) Then
                For L = 1 To N - 1
                    ' With more than one layer, the water level is inserted only if it falls
                    ' strictly between two layer tops. A level below the lowest layer top adds no
                    ' breakpoint here.
                    If Ylimit < EL(L) And Ylimit > EL(L + 1) Then
                        Array_InsertPoint(EL, Ylimit, L + 1) : N = N + 1 : Exit For
                    End If
                Next L
            End If
        End If
        'CHECK Y
        If N = 1 Then
            If ys < EL(1) Then
                N = N + 1
                ReDim Preserve EL(N)
                EL(N) = ys
            End If
        Else
            ' The base ys is inserted between layer tops, or appended below EL(N) when deeper. For
            ' example, with EL = {10, 5}, ys = 2 gives {10, 5, 2} and ys = 7 gives {10, 7, 5}.
            If ys < EL(1) Then
                If EL(N) < ys Then
                    For L = 1 To N - 1
                        If ys < EL(L) And ys > EL(L + 1) Then
                            Array_InsertPoint(EL, ys, L + 1) : N = N + 1 : Exit For
                        End If
                    Next L
                Else
                    N = N + 1
                    ReDim Preserve EL(N)
                    EL(N) = ys
                End If
            End If
        End If
        ' ReDim without Preserve zeroes RXact, so RXact(0) stays 0 and acts as the force above the
        ' first band.
        ReDim RXact(N)
        Dim DyTO, YBO As Double
        DyTO = Ytop
        Ybottom = ys
        Dim NL As Integer = DS.GetNumberOfStages
        ' Raising the first top to the ground surface keeps soil above the topmost boring layer
        ' inside band 1.
        EL(1) = Math.Max(EL(1), Ytop)
        If N > 1 Then
            For L = 1 To N - 1
                ' The band bottom is clipped to the base, so a band that extends past ys is
                ' analysed only down to ys.
                YBO = Math.Max(Ybottom, EL(L + 1))
                If EL(L) > Ybottom And YBO < DyTO Then
                    tempECHO = tempECHO & tempSpace & tempSpace & "*Start active wedge analysis Layer " & L & ", Layer top Elevation= " & EL(L) & _
                        ", Bottom Elevation= " & YBO & vbCrLf
                    ' RXact(L) is the total wedge force from the surface down to YBO, not the
                    ' force of band L alone.
                    RXact(L) = Fhorizontal_VsliceSoilWedgeAnalysis(ZERO, tanD, MyN, xs, YBO, 20, MyB, MySoils, tempUserCode, DS, DR_Side, FZfriction, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FwaterX, ZwaterX, OptionIncludeWaterOnSidesB, P3)
                    tempECHO = tempECHO & tempSpace & tempSpace & "*End active wedge Layer " & L & ". Total wedge forces with factors RXact = " & Math.Round(RXact(L), 2) & vbCrLf
                End If
            Next L
        End If
        L = N
        YBO = Ybottom
        ' The last band runs from EL(N) down to the base ys itself.
        If EL(L) > Ybottom And YBO < DyTO Then
            tempECHO = tempECHO & tempSpace & tempSpace & "*Start active wedge analysis Layer " & L & ": Top elevation= " & DyTO & ", Layer top Elevation= " & EL(L) & _
                ", Bottom Elevation= " & Ybottom & vbCrLf
            RXact(L) = Fhorizontal_VsliceSoilWedgeAnalysis(ZERO, tanD, MyN, xs, ys, 20, MyB, MySoils, tempUserCode, DS, DR_Side, FZfriction, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FwaterX, ZwaterX, OptionIncludeWaterOnSidesB, P3)
            tempECHO = tempECHO & tempSpace & tempSpace & "*End active wedge Layer " & L & ". Total wedge forces with factors RXact = " & Math.Round(RXact(L), 2) & vbCrLf
        End If
        ReDim FX(N)
        For L = 1 To N
            ' Differences of cumulative forces give each band's own share. For example, RXact =
            ' {0, 10, 25, 22} gives FX = {10, 15, 0}, because a negative increment is raised to
            ' zero.
            FX(L) = RXact(L) - RXact(L - 1)
            FX(L) = Math.Max(FX(L), 0)
        Next L
        Dim YBO2, ybo3, YBO4 As Double
        Dim DB, DT As Double
        Dim XZ(N) As Double
        ReDim y_FX(L)
        Dim siz, j, J1 As Integer
        Dim tempSoilBase As Soil
        Dim BASE_gd, BASE_gt As Double
        Dim sig_s1, sig_s2, sig_a1, sig_a2 As Double
        Dim DEL_EL_LAY As Double
        Dim DXdepth_FH As Double
        Dim DXdepth_FV1, DXdepth_FV2 As Double
        Dim QVaverage, QVaverage1, QVaverage2 As Double
        Dim SummerMoW As Double
        Dim TEMParea1, TEMPxbar1, TEMParea2, TEMPxbar2 As Double
        Dim Area As Double
        Dim yr, yn As Double
        j = 0
        ' Only bands 1 to N-1, between EL(L) and EL(L+1), get an equivalent coefficient and
        ' centroid. Band N still counts in the returned total.
        For L = 1 To N - 1
            j = j + 1
            If FX(L) > 0 And EL(L) > Ybottom And EL(L + 1) <= DyTO Then
                YBO2 = 0.5 * (EL(L) + EL(L + 1))
                tempSoilBase = SoilAt_XYZ_BASE(MyN, xs, YBO2, DS, MyB, MySoils, tempUserCode, True, False, False, P3, 0)
                ' DB is the upper edge of the band, clipped to the ground surface. DT is the lower
                ' edge, clipped to the base.
                DB = Math.Min(EL(L), DyTO)
                DT = Math.Max(EL(L + 1), Ybottom)
                ybo3 = Water_UatXYZ(MyN, DS, xs, DB, 0, DS.ProjectInfo)
                YBO4 = Water_UatXYZ(MyN, DS, xs, DT, 0, DS.ProjectInfo)
                ' Vertical stresses at both band edges set the shape of the active pressure
                ' trapezoid.
                sig_s1 = SVE(P3.Slabs, MyN, xs, DB, QVaverage, ybo3, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, False, P3)
                sig_s2 = SVE(P3.Slabs, MyN, xs, DT, QVaverage, YBO4, MyB, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, False, P3)
                ' The quadratic follows from requiring that the trapezoid of Ka·sig − 2c·√Ka over
                ' height H holds area FX. With s = √Ka this gives (sig1 + sig2)s² − 4c·s − 2FX/H =
                ' 0. For example, sig1 = 0, sig2 = 100, c = 0, FX = 150 and H = 10 give s² = 0.3,
                ' so sig_a2 = 30 and the area is 0.5·30·10 = 150.
                Dim aQuad As Double = sig_s1 + sig_s2
                Dim bQuad As Double = -4 * tempSoilBase.c
                Dim cQuad As Double = -2 * FX(L) / Math.Abs(DB - DT)
                Dim r1Sqrt, r2Sqrt As Double 'THE POSITIVE ONE IS CORRECT
                Solve_Quadratic(r1Sqrt, r2Sqrt, aQuad, bQuad, cQuad)
                ' The larger root is taken as √Ka and squared to give the coefficient.
                XZ(L) = Math.Max(r1Sqrt, r2Sqrt)
                XZ(L) = XZ(L) ^ 2
                XZ(L) = Math.Max(XZ(L), 0)
                ' Pressures are clipped at zero, so tension from cohesion does not reduce the band
                ' force.
                sig_a1 = Math.Max(XZ(L) * sig_s1 - 2 * tempSoilBase.c * Math.Sqrt(XZ(L)), 0)
                sig_a2 = Math.Max(XZ(L) * sig_s2 - 2 * tempSoilBase.c * Math.Sqrt(XZ(L)), 0)
                If sig_a1 >= 0 And sig_a2 >= 0 Then
                    ' The resultant elevation of the band is the centroid of the clipped pressure
                    ' trapezoid between DB and DT.
                    Find_Centroid_TrapezoidVals(xs, DB, xs, sig_a1, DT, sig_a2, Area, y_FX(L))
                Else
                    DEL_EL_LAY = 2 * tempSoilBase.c * Math.Sqrt(XZ(L)) / XZ(L) * DB / sig_s1
                    DXdepth_FH = (DT - DEL_EL_LAY) / 3
                    y_FX(L) = DT + DXdepth_FH
                End If
            End If
        Next L
        tempECHO = tempECHO & vbCrLf
        For L = 1 To N
            ' The function name accumulates the total horizontal force of all bands, including
            ' band N.
            GenerateEquivalentKa_wedge = GenerateEquivalentKa_wedge + FX(L)
        Next L
    End Function


    ''' <summary>
    ''' Returns Σ Fx(L)·(yC(L) − yB) over all indices from 0, which is the moment of the forces
    ''' about elevation yB. For example, Fx = {0, 10}, yC = {0, 5} and yB = 2 give 30. If yC is
    ''' shorter than Fx, the exception is caught and the partial sum is returned.
    ''' </summary>
    Public Function RT_FxCalculateMoments(ByRef yB As Double, ByRef Fx() As Double, ByRef yC() As Double) As Double
        Dim L As Integer
        Dim TEMPmoment As Double
        Try
            For L = 0 To Fx.GetUpperBound(0)
                TEMPmoment = TEMPmoment + Fx(L) * (yC(L) - yB)
            Next L
        Catch ex As Exception
        End Try
        Return TEMPmoment
    End Function


    ''' <summary>
    ''' This overload applies the per-line overload below to every line in R.RL, in order.
    ''' </summary>
    Public Sub RT_Fhorizontal_SurchargesRTline(ByRef ST As Stage, ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, _
                                              ByRef DS As DesignSection, ByRef R As RT_Wall, ByVal DR_Side As Integer, ByRef THETArad As Double, _
                                              ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                                              ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)
        Dim j As Integer
        For j = 0 To R.RL.GetUpperBound(0)
            RT_Fhorizontal_SurchargesRTline(ST, MyN, MyW, tempUserCode, DS, R, DR_Side, THETArad, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, R.RL(j), P3)
        Next j
    End Sub
    ''' <summary>
    ''' Fills RB.qx for stage MyN at each point of one line that lies beyond the wall outline, on
    ''' the side set by DR_Side. Other entries are left unchanged.
    ''' </summary>
    Public Sub RT_Fhorizontal_SurchargesRTline(ByRef ST As Stage, ByVal MyN As Integer, ByRef MyW As WallInstance, ByRef tempUserCode As General_SoilCode, _
                                              ByRef DS As DesignSection, ByRef R As RT_Wall, ByVal DR_Side As Integer, ByRef THETArad As Double, _
                                              ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                                              ByRef UseCustomLineMode As Boolean, ByRef RB As RT_Line, ByRef P3 As Project3D_Deep)
        If RB.yp Is Nothing Then Exit Sub
        Dim Ntp As Integer = RB.yp.GetUpperBound(0)
        If Math.Round(RB.yp(0), 4) = Math.Round(RB.yp(Ntp), 4) Then Exit Sub 'EXIT IF GEOMETRY ... THERE IS NO WALL
        Dim j As Integer
        Dim Intermediate, OutsideRange As Boolean
        Dim AX() As Double
        Dim Nb As Integer
        Dim Bx As Integer
        ' A missing IsKey array, or a true first entry, leaves the line untouched.
        If RB.IsKey Is Nothing Then Exit Sub
        If RB.IsKey(0) Then Exit Sub
        For Bx = 0 To RB.xp.GetUpperBound(0)
            ' Points whose RB.sve value for this stage is not positive are skipped.
            If Not (RB.sve(Bx, MyN) > 0) Then Continue For
            ' The arguments are passed in y, x order, so AX receives the x crossings of the closed
            ' wall outline at the point's elevation.
            Inter_ClosedPath_MultiYatX(R.y, R.x, AX, RB.yp(Bx), True)
            OutsideRange = False
            ' When the elevation does not cross the outline, the point counts as not outside and
            ' gets no surcharge.
            If AX Is Nothing Then
                OutsideRange = False
            Else
                Nb = AX.GetUpperBound(0)
                ' For DR_Side ≤ 0 the point must lie left of the first crossing; otherwise it must
                ' lie right of the last crossing.
                If DR_Side <= ZERO Then
                    If RB.xp(Bx) < AX(0) Then OutsideRange = True
                Else
                    If RB.xp(Bx) > AX(Nb) Then OutsideRange = True
                End If
            End If
            If OutsideRange = False Then Continue For
            RB.qx(Bx, MyN) = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, RB.xp(Bx), MyW.Y, RB.yp(Bx), 0.35, _
                                               ST, MyW, DS, j, THETArad, tempUserCode, _
                                               DR_Side, SoilCase1, _
                                               UseStandardFactorB, StandardFactor, False, Intermediate, P3, 0)
        Next Bx
    End Sub

    ''' <summary>
    ''' Returns gWall times the total length of the outline inside a vertical line at x. Crossings
    ''' are paired, the first with the second and the third with the fourth, which needs an even
    ''' number of crossings.
    ''' </summary>
    Public Function RT_Wall_SectionVertical(ByRef R As RT_Wall, ByRef gWall As Double, ByRef x As Double, ByVal Ylimit As Double, ByVal UseYLimB As Boolean)
        Dim i As Integer, AYP() As Double
        Dim INTERSECT As Boolean
        Dim Total As Double = ZERO
        INTERSECT = Inter_ClosedPath_MultiYatX(R.x, R.y, AYP, x, False)
        If INTERSECT = True Then
            Dim NB As Integer
            ' Raising crossings below Ylimit up to Ylimit removes the parts below it. For example,
            ' {0, 4, 6, 9} with Ylimit 5 becomes {5, 5, 6, 9}, giving length 3.
            If UseYLimB Then
                NB = AYP.GetUpperBound(0)
                For i = 0 To NB
                    AYP(i) = Math.Max(AYP(i), Ylimit)
                Next i
            End If
            NB = AYP.GetUpperBound(0)
            For i = 0 To NB Step 2
                Total = Total + Math.Abs(AYP(i + 1) - AYP(i))
            Next i
        End If
        Return Total * gWall
    End Function

    ''' <summary>
    ''' Net vertical load of a strip through the outline at x. It is the wall weight of each inside
    ''' segment minus the rise in neutral vertical soil stress across that segment, so it is the
    ''' wall weight in excess of the soil it displaces.
    ''' </summary>
    Public Function RT_Wall_SectionW_NET(ByRef R As RT_Wall, ByRef gWall As Double, ByRef x As Double, ByVal UseYLimB As Boolean, _
                                                  ByVal MyN As Integer, ByVal Y As Double, ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, _
                                                  ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils As List(Of Soil), _
                                                    ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Double
        Dim Ncount As Integer, AYP() As Double
        Dim Total As Double = ZERO
        Dim sigVi, sigVf As Double
        Dim Total_W As Double
        Dim NB, Comp As Integer
        Dim ycalc As Double = Y
        If Inter_ClosedPath_MultiYatX(R.x, R.y, AYP, x, False) Then
            ' Type 14 walls take their value from the wall's own WnetAtXBlockWall and skip the
            ' strip calculation.
            If R.Type = 14 Then
                Total = R.WnetAtXBlockWall(x, Y)
                RT_Wall_SectionW_NET = Total
                Exit Function
            End If
            Comp = AYP.GetUpperBound(0)
            ' An even upper bound from 2 to 10 means an odd number of crossings, 3 to 11. The
            ' first crossing is dropped so the rest pair up.
            If Comp = 2 Or Comp = 4 Or Comp = 6 Or Comp = 8 Or Comp = 10 Then
                For Ncount = 0 To Comp - 1
                    AYP(Ncount) = AYP(Ncount + 1)
                Next Ncount
                ReDim Preserve AYP(Comp - 1)
                Comp = Comp - 1
            End If
            If UseYLimB Then
                NB = AYP.GetUpperBound(0)
                For Ncount = 0 To NB
                    ' Crossings below Y are raised to Y, so only the strip above Y counts.
                    AYP(Ncount) = Math.Max(AYP(Ncount), ycalc)
                Next Ncount
            End If
            ' With one crossing or none there is no segment to pair.
            If AYP.GetUpperBound(0) <= ZERO Then
                Return 0
            End If
            NB = AYP.GetUpperBound(0)
            For Ncount = 0 To NB Step 2
                ' For example, a segment from 2 to 5 with gWall 24 adds 72. If the neutral stress
                ' differs by 54 between its ends, the segment contributes 18.
                Total = Total + Math.Abs(AYP(Ncount + 1) - AYP(Ncount)) * gWall
                sigVi = SVE_RTneutral(MyN, x, AYP(Ncount), ELW, 0, MyST, MyB, MyW, True, MyU, MySoils, DS, R, P3)
                sigVf = SVE_RTneutral(MyN, x, AYP(Ncount + 1), ELW, 0, MyST, MyB, MyW, True, MyU, MySoils, DS, R, P3)
                Total = Total - Math.Abs(sigVf - sigVi)
            Next Ncount

        End If
        RT_Wall_SectionW_NET = Total
    End Function

    ''' <summary>
    ''' Vertical stress at (X, Y) under the surface given by Y_Surface. Soil above water uses gD and
    ''' soil below uses gT. The sum is divided by a unit divisor and reduced by u; optionally,
    ''' ponded water above the surface is added.
    ''' </summary>
    Public Function SVE_RTneutral(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, _
                                    ByVal ELW As Double, ByVal u As Double, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyW As WallInstance, _
                                    ByVal AddWaterAboveY As Boolean, ByVal MyU As Integer, ByRef MySoils As List(Of Soil), _
                                    ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef P3 As Project3D_Deep) As Double


        Dim sig_V As Double
        Dim UaboveY As Double
        Dim Nct As Integer, Ncount As Integer
        Dim Beta As Double
        Dim EL As Double = 1000.0#

        ' The divisor is 1000 when MyU is 1 or below, and 1/ConvG when MyU is 2 or more.
        Select Case MyU
            Case 1
                EL = 1000.0#
            Case Is >= 2
                EL = 1 / DS.ProjectInfo.ConvG
        End Select
        Nct = MyB.Nlayers
        Dim ytopSVE As Double
        ytopSVE = Y_Surface(MyN, X, MyST, MyW, R, P3)
        If Y >= ytopSVE Then
            sig_V = ZERO
        ElseIf Nct = 1 Then
            ' Single layer: the full depth is taken at gT, then (gT − gD) is removed over the part
            ' above water. For example, surface 10, water 6, Y 2, gT 20 and gD 18 give (4·18 +
            ' 4·20) = 152 before dividing.
            sig_V = (ytopSVE - Y) * MySoils(MyB.MyLayers(1).LayerIndx).gT / EL
            If ELW < ytopSVE And Y < ELW Then sig_V = sig_V - (ytopSVE - ELW) * (MySoils(MyB.MyLayers(1).LayerIndx).gT - MySoils(MyB.MyLayers(1).LayerIndx).gD) / EL
            If ELW < Y Then sig_V = sig_V - (ytopSVE - Y) * (MySoils(MyB.MyLayers(1).LayerIndx).gT - MySoils(MyB.MyLayers(1).LayerIndx).gD) / EL
            sig_V = sig_V - u
        Else
            Dim Ztop As Double
            Dim LTOP, LBOTTOM, LWATER As Integer
            Dim NlayersTop As Integer
            Dim Alayer, Water_Removed_Top, WaterRemovedBetweenYandYTOP As Double
            LTOP = 1
            LWATER = 1
            LBOTTOM = 1
            ' Since later matches overwrite earlier ones, each index ends as the deepest layer
            ' whose top lies above the surface, the point or the water level respectively. This
            ' relies on tops listed in descending order.
            For Ncount = 1 To Nct
                Select Case MyB.MyLayers(Ncount).EL
                    Case Is < ytopSVE
                    Case Else
                        LTOP = Ncount
                End Select
                Select Case Y
                    Case Is >= MyB.MyLayers(Ncount).EL
                    Case Else
                        LBOTTOM = Ncount
                End Select
                Select Case ELW
                    Case Is >= MyB.MyLayers(Ncount).EL
                    Case Else
                        LWATER = Ncount
                End Select
            Next Ncount
            sig_V = ZERO
            If LBOTTOM > 1 Then
                ' Adds gT weight from the top of layer 1 down to Y, layer by layer.
                For Ncount = 1 To LBOTTOM - 1
                    sig_V = sig_V + (MyB.MyLayers(Ncount).EL - MyB.MyLayers(Ncount + 1).EL) * MySoils(MyB.MyLayers(Ncount).LayerIndx).gT
                Next Ncount
                sig_V = sig_V + (MyB.MyLayers(LBOTTOM).EL - Y) * MySoils(MyB.MyLayers(LBOTTOM).LayerIndx).gT
            Else
                sig_V = sig_V + (MyB.MyLayers(LBOTTOM).EL - Y) * MySoils(MyB.MyLayers(LBOTTOM).LayerIndx).gT
            End If
            If ytopSVE > MyB.MyLayers(1).EL Then
                sig_V = sig_V + (ytopSVE - MyB.MyLayers(1).EL) * MySoils(MyB.MyLayers(1).LayerIndx).gT
            End If
            Ztop = ZERO
            ' When the surface lies below the top of layer 1, the soil between that top and the
            ' surface is subtracted, so the sum runs from the actual surface.
            If ytopSVE < MyB.MyLayers(1).EL Then
                If LTOP > 1 Then
                    For Ncount = 1 To LTOP - 1
                        Ztop = Ztop + (MyB.MyLayers(Ncount).EL - MyB.MyLayers(Ncount + 1).EL) * MySoils(MyB.MyLayers(Ncount).LayerIndx).gT
                    Next Ncount
                    Ztop = Ztop + (MyB.MyLayers(LTOP).EL - ytopSVE) * MySoils(MyB.MyLayers(LTOP).LayerIndx).gT
                Else
                    Ztop = Ztop + (MyB.MyLayers(LTOP).EL - ytopSVE) * MySoils(MyB.MyLayers(LTOP).LayerIndx).gT
                End If
                sig_V = sig_V - Ztop
            End If
            Water_Removed_Top = ZERO
            ' The difference (gT − gD) is removed over each layer's part that lies between the
            ' surface and the higher of the water level and Y. This converts the soil above water
            ' to gD.
            If ELW < ytopSVE And Y < ytopSVE Then
                NlayersTop = MyB.Nlayers
                If LWATER = 2 Then LWATER = LWATER
                For Ncount = 1 To LWATER
                    If Ncount < NlayersTop Then
                        Alayer = Math.Min(MyB.MyLayers(Ncount).EL, ytopSVE) - Math.Max(Math.Max(ELW, MyB.MyLayers(Ncount + 1).EL), Y)
                    Else
                        Alayer = Math.Min(MyB.MyLayers(Ncount).EL, ytopSVE) - Math.Max(ELW, Y)
                    End If
                    Alayer = Math.Max(Alayer, ZERO)
                    Water_Removed_Top = Water_Removed_Top + Alayer * (MySoils(MyB.MyLayers(Ncount).LayerIndx).gT - MySoils(MyB.MyLayers(Ncount).LayerIndx).gD)
                Next Ncount
                If ytopSVE > MyB.MyLayers(1).EL Then
                    Water_Removed_Top = Water_Removed_Top + (ytopSVE - MyB.MyLayers(1).EL) * (MySoils(MyB.MyLayers(1).LayerIndx).gT - MySoils(MyB.MyLayers(1).LayerIndx).gD)
                End If
            End If
            'Groundwater_Removed_Top
            sig_V = sig_V - Water_Removed_Top
            ' The stress is converted with the unit divisor before the pressure u is subtracted.
            sig_V = sig_V / EL - u
        End If
        If AddWaterAboveY = True Then
            ' Water ponded above the surface adds its full height times the water unit weight of
            ' stage 0.
            If ELW > ytopSVE Then
                UaboveY = (ELW - ytopSVE) * DS.Staging(0).Water.g / EL
                sig_V = sig_V + UaboveY
            End If
        End If
        Return sig_V
    End Function
End Module
