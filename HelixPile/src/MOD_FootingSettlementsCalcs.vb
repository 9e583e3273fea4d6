' Builds a pressure-settlement curve for a footing. It turns the footing plan into a grid of
' rectangular point loads, splits the soil below the point into thin elements along the boring,
' and sums element settlements for a series of load levels up to the ultimate bearing pressure.
' SetPQresponse drives this: it gets qULT, makes one grid rescaled at each level and a second
' fixed at qULT, and calls SettlementFromLoadList at each step. That function first stores each
' element's vertical increase under the ultimate grid, then applies the current grid through
' SetSoilElemIncrement. Stresses come from rectangular or Mindlin load solutions chosen by
' LoadMethod; settlement comes from elastic or hyperbolic strain against a stress-path failure
' point.
Partial Module MOD_FootingSettlements


    Partial Public Class FootingSettlementCalculator

        ''' <summary>
        ''' Returns the curve for footing F at (x, y) in stage MyN, writing the ultimate pressure to
        ''' Qfinal and the step size used to DQ. R.P holds pressures and R.y settlements; index 0
        ''' stays at zero and index N is the final point at Qfinal.
        ''' </summary>
        Public Function SetPQresponse(ByRef F As Footing, ByRef MyN As Integer,
                                  ByRef x As Double, ByRef y As Double,
                                  ByRef MySoils As List(Of Soil), ByRef Qfinal As Double, ByRef DQ As Double,
                                  ByRef DS As DesignSection, ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer, qExpCorrectionMethod As Integer,
                                  Optional ByRef nMax As Integer = 20) As PYresponse

            'CONSTRUCTOR SECTION
            Dim TempUserCode As New General_SoilCode, KUserCode As Integer
            ' The user soil code is reset, then filled for stage MyN, before it goes to qULT and
            ' the settlement routines.
            KUserCode = DS.Return_UserCodeIndex
            Reset_SoilCode(TempUserCode)
            DS.Return_TempUserCode(MyN, KUserCode, TempUserCode)
            Dim B As Boring = New Boring(False, False)
            B = DS.BoringAtX(x, MyN, MySoils)

            Dim R As PYresponse
            Dim MyPL As New List(Of SimplePointLoad)
            Dim dP As Double
            Dim DQ_Increment As Double

            ' dP is the load-grid spacing used below: 2 when UnitSystem is 1 or less, otherwise 1.
            dP = 2
            If DS.ProjectInfo.UnitSystem > 1 Then dP = 1
            Dim WE = Water_EL(MyN, F.x, DS, -1)
            Dim WU = Water_UatXYZ(MyN, DS, x, F.z, y, DS.ProjectInfo)
            Dim zSurface As Double = SVE_BASE(MyN, x, F.z, WE, WU, DS.Stages(MyN), B, False, DS.ProjectInfo.UnitSystem, MySoils, DS, False)

            '//////////////Calculate Bearing Capacity ////////////////////
            Qfinal = FootingCalculator.qULT(0, F, F.x, F.y, 0, B, TempUserCode, DS, dP, MySoils, zSurface, Project3D)
            ' DQ is in-out and is raised to at least Qfinal/nMax, so Qfinal/DQ never exceeds nMax.
            ' Example: Qfinal 200, nMax 20 and DQ 4 give DQ 10.
            DQ = Math.Max(Qfinal / nMax, DQ)

            ' Number of load steps, at least 5; the example above gives N = 20, and the arrays run
            ' from 0 to N.
            Dim N As Integer = CInt(Math.Max(Qfinal / DQ, 5))
            ReDim R.P(N)
            ReDim R.y(N)

            ' With qArea 1, each load's P equals its cell area, so MYP stores the areas and
            ' scaling by a pressure later gives forces.
            MyPL = GenerateListOfFootingPointLoads(F, 1, dP, dP, 5)
            ' A grid with no cells, as for a zero-area footing, returns the curve with every entry
            ' zero.
            If MyPL.Count = 0 Then
                SetPQresponse = R
                Exit Function
            End If
            Dim MYP(MyPL.Count - 1) As Double
            For I = 0 To MyPL.Count - 1
                MYP(I) = MyPL(I).P
            Next
            '
            Dim MyPL2 As New List(Of SimplePointLoad)
            ' A separate grid is scaled once to Qfinal and supplies the bearing-capacity stresses
            ' at every step, while MyPL is rescaled at each step.
            MyPL2 = GenerateListOfFootingPointLoads(F, 1, dP, dP, 5)
            AdjustPointLoads(MyPL2, MYP, Qfinal)
            F.ReturnPlanArea(False, Project3D)

            ' Step pressures follow (I/N)^3 of Qfinal, so steps are fine at low load and coarse
            ' near failure. With N 20, step 1 is Qfinal/8000 and step 10 is Qfinal/8.
            Dim DPower As Double = 3
            Dim OptConsiderBelowInf As Boolean = False
            ' Smaller plan dimension, which sets the depth limit and slope of the bearing-capacity
            ' increase in SettlementFromLoadList.
            Dim Bwidth = Math.Min(F.Bx, F.By)
            For I = 1 To N - 1
                R.P(I) = Qfinal * ((I / N) ^ DPower)
                ' The same fraction is passed on as the load ratio for the exponential correction.
                DQ_Increment = (I / N) ^ DPower
                AdjustPointLoads(MyPL, MYP, R.P(I))
                R.y(I) = SettlementFromLoadList(MyN, x, y, B, MySoils, MyPL, DS.ProjectInfo.Bottom, DS, TempUserCode,
                                            MyPL2, OptUseBearingLimit, LoadMethod, OptConsiderBelowInf, F.z, Bwidth, Qfinal, qExpCorrectionMethod, DQ_Increment)
            Next
            ' The last point takes 100 times the previous settlement at Qfinal, marking failure
            ' with a large jump.
            R.y(N) = R.y(N - 1) * 100
            R.P(N) = Qfinal
            SetPQresponse = R
        End Function

        ''' <summary>
        ''' Returns a horizontal stiffness from the soil at the footing elevation: E/(2(1+v)(2-v)),
        ''' divided by the square root of the plan area, times 4.5. Example: E 20000, v 0.3 and area
        ''' 4 give 20000/4.42 ≈ 4525, then /2 ≈ 2262, then ×4.5 ≈ 10180.
        ''' </summary>
        Public Function SetLateralK(ByRef F As Footing, ByRef MyN As Integer,
                                  ByRef x As Double, ByRef y As Double,
                                  ByRef MySoils As List(Of Soil), ByRef DS As DesignSection) As Double

            ' following details should be consistent with settings in 
            ' sub SetPQresponse
            '//////////   Constructor Section  //////////
            Dim TempUserCode As New General_SoilCode, KUserCode As Integer
            KUserCode = DS.Return_UserCodeIndex
            Reset_SoilCode(TempUserCode)
            DS.Return_TempUserCode(MyN, KUserCode, TempUserCode)
            Dim B As Boring = New Boring(False, False)
            B = DS.BoringAtX(x, MyN, MySoils)
            '/////////////// END Constructor///////////
            Dim MySoil As Soil = SoilAt_XYZ(MyN, x, F.z, DS, B, MySoils, TempUserCode, True, False, False, False, Project3D)
            Dim K1 As Double = MySoil.E / 2 / (1 + MySoil.v) / (2 - MySoil.v)
            K1 /= Math.Sqrt(F.Area())
            K1 *= 4.5
            SetLateralK = K1
        End Function

        ''' <summary>
        ''' Divides the footing plan polygon into a grid and returns one load at each cell centre
        ''' inside the polygon, with P = Dx*Dy*qArea. Spacing is DXmin and DYmin unless that gives
        ''' fewer than nMin cells across; then the extent is split into nMin cells. Example: width 6
        ''' and DXmin 2 give 3 cells, fewer than 5, so Dx becomes 1.2.
        ''' </summary>
        Public Function GenerateListOfFootingPointLoads(ByRef F As Footing,
                                       ByRef qArea As Double, ByRef DXmin As Double, ByRef DYmin As Double,
                                    ByRef nMin As Integer) As List(Of SimplePointLoad)
            GenerateListOfFootingPointLoads = New List(Of SimplePointLoad)

            Dim VX(), VY() As Double
            F.GeneratePathPTS(VX, VY, True, False)
            ' A zero-area path returns the empty list.
            If Math.Abs(Region_Area(VX, VY, True)) = 0 Then Exit Function
            'AVG SECTIONS
            Dim wx1, wx2, wy1, wy2, Dx, Dy As Double
            ' wx2 and wx1 act below as the upper and lower x extents; wy2 and wy1 do the same for
            ' y.
            Call FindMaxMinOfArray(VX, wx2, wx1)
            Call FindMaxMinOfArray(VY, wy2, wy1)

            ' NtempX is not rounded, so Dx equals DXmin whenever the count is at least nMin.
            Dim NtempX As Double = (wx2 - wx1) / DXmin
            Dx = (wx2 - wx1) / NtempX
            If NtempX < nMin Then
                NtempX = nMin
                Dx = (wx2 - wx1) / NtempX
            End If
            Dim NtempY As Double = (wy2 - wy1) / DYmin
            Dy = (wy2 - wy1) / NtempY
            If NtempY < nMin Then
                NtempY = nMin
                Dy = (wy2 - wy1) / NtempY
            End If
            Dim c As Double = Dx * Dy * qArea
            Dim tempA As Double = (Dx) * (Dy)
            Dim Xtemp As Double = wx1 + Dx / 2
            Dim IsInside As Boolean, MyXarray() As Double
            Dim MyPoint As SimplePointLoad
            Dim K As Integer = 0
            ' Columns sit at cell-centre x values, from half a cell inside the lower extent to
            ' half a cell inside the upper one.
            For Xc = Xtemp To wx2 - Dx / 2 Step Dx
                ' A failed intersection is treated as the column lying outside the footing.
                Try
                    IsInside = Inter_ClosedPath_MultiYatX(VX, VY, MyXarray, Xc, True, True)
                Catch ex As Exception
                    IsInside = False
                End Try

                If IsInside = True Then
                    Dim UBound As Integer
                    ' An unset crossing array also counts as no crossings.
                    Try
                        UBound = MyXarray.GetUpperBound(0)
                    Catch ex As Exception
                        UBound = -1
                    End Try

                    ' Crossings come in pairs, each pair bounding one inside stretch of the
                    ' column, so at least two are needed.
                    If UBound >= 1 Then
                        For I = 0 To UBound Step 2
                            ' Cells step downward in y, from half a cell below the first crossing
                            ' of the pair to half a cell above the second. The loop runs only when
                            ' the first crossing is the higher one.
                            Dim YStart As Double = MyXarray(I) - Dy / 2
                            Dim DualBound As Double = MyXarray(I + 1) + Dy / 2
                            For Yc = YStart To DualBound Step -Dy
                                K += 1
                                ' Every cell carries the same force and area.
                                MyPoint.P = c
                                MyPoint.x = Xc
                                MyPoint.y = Yc
                                MyPoint.z = F.z
                                MyPoint.A = tempA
                                MyPoint.DX = Dx
                                MyPoint.DY = Dy
                                GenerateListOfFootingPointLoads.Add(MyPoint)
                            Next
                        Next
                    End If
                End If
            Next


        End Function

        ''' <summary>
        ''' Returns the settlement at (x, y) for the load list P. The column is split into elements,
        ''' and each element first gets its vertical increase under Pult. Only then are the stresses
        ''' and settlement from P computed, because that second step reads the stored value. Only
        ''' positive element settlements are added, so heave in an element does not reduce the
        ''' total.
        ''' </summary>
        Public Function SettlementFromLoadList(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef B As Boring,
                                   ByRef MySoils As List(Of Soil), ByRef P As List(Of SimplePointLoad),
                                   ByRef BottomEL As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
                                   ByRef Pult As List(Of SimplePointLoad), ByRef OptUseBearingLimit As Boolean, ByRef LoadMethod As Integer,
                                   ByVal OptConsiderBelowInf As Boolean, ByRef Zfoot As Double, ByRef Bwidth As Double, ByRef qBearing As Double,
                                   OptCorrectionModeEXP As Integer, ByRef qBearRatio As Double) As Double
            ' Positive-only vertical increments are used for both the ultimate and the current
            ' loads.
            Dim OptConsiderPosStress As Boolean = True
            ' zSurface is passed on as the surface elevation for the Mindlin solutions.
            Dim zSurface As Double = Y_SurfaceGeneral(MyN, x, DS)
            '///////////////////////////First Find soil Elements/////////////////////////////////////
            Dim MySoilCols As List(Of SimpleSoilCol) = New List(Of SimpleSoilCol)(0)
            'Divide along Boring
            MySoilCols = SetListOfSoilsColElements(MyN, x, y, B, BottomEL, DS, MySoils, tempUserCode)

            ' Below DepthLim, one footing width under the base, the bearing-capacity increase
            ' grows with depth. qADD is zero and qSlope is qBearing/Bwidth; qBearing 300 and
            ' Bwidth 2 give 150 per unit depth.
            Dim DepthLim As Double = Zfoot - Bwidth
            Dim qADD As Double = 0 * qBearing 'option to increase bearing capacity along vertical to add a constant, select (0.25  x qBearing) qADD
            Dim qSlope As Double = qBearing / Bwidth 'Option to add qBearing to a curve slope identical qBearing / Bwidth
            ' Each element is a structure passed ByRef from the list, so VB copies it back into
            ' the list after each call; this is how the stored values persist.
            For I = 0 To MySoilCols.Count - 1
                ' CInt(True) is -1 in VB, so a True option arrives as a nonzero depth flag; False
                ' turns the depth increase off.
                SetQultVerticalStressConditions(MySoilCols(I), x, y, B, zSurface, MySoils, Pult, BottomEL, DS, Me, OptConsiderPosStress,
                                            LoadMethod, CInt(OptConsiderBelowInf), DepthLim, qADD, qSlope)
            Next
            'END NEW MOD 2013.0514
            Dim dZ As Double = 0
            Dim DZi(MySoilCols.Count - 1) As Double

            ' This loop must follow the one above, because SetSoilElemIncrement and
            ' ElementSettlement read dsv_qBearingCap.
            For I = 0 To MySoilCols.Count - 1
                SetSoilElemIncrement(MySoilCols(I), x, y, B, zSurface, MySoils, P, BottomEL, DS, Me,
                                 OptUseBearingLimit, OptConsiderPosStress, LoadMethod, OptCorrectionModeEXP, qBearRatio, MySoils)
                dZ += Math.Max(MySoilCols(I).dZlocal, 0)
                DZi(I) = MySoilCols(I).dZlocal
            Next

            SettlementFromLoadList = dZ
        End Function

        ''' <summary>
        ''' Builds elements from the top of the boring downward: each layer iL from 1 to NL-1 spans
        ''' B.EL(iL) to B.EL(iL+1). The last layer runs from its top to the lower of bottomEL and
        ''' one unit below that top, so it is at least one unit thick.
        ''' </summary>
        Public Function SetListOfSoilsColElements(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double, ByRef B As Boring,
                                                  ByRef bottomEL As Double, ByRef DS As DesignSection, ByRef MySoils As List(Of Soil),
                                                  ByRef tempUserCode As General_SoilCode) As List(Of SimpleSoilCol)
            Dim EL1 As Double
            Dim EL2 As Double
            Dim val As New List(Of SimpleSoilCol)
            Dim NL As Integer = B.Nlayers()
            EL2 = EL1 - DELTAZ
            For iL = 1 To NL - 1
                AddSoilColElementsToList(MyN, x, y, MySoils, val, B.EL(iL), B.EL(iL + 1), iL, B, DS, tempUserCode)
            Next
            Dim iLast As Integer = B.Nlayers()
            EL2 = Math.Min(B.EL(iLast) - 1, bottomEL)
            AddSoilColElementsToList(MyN, x, y, MySoils, val, B.EL(iLast), EL2, iLast, B, DS, tempUserCode)
            Return val
        End Function

        ''' <summary>
        ''' Splits the interval EL1 to EL2 into N equal elements near DELTAZ thick and appends them
        ''' with initial stresses, stiffness and strength; nothing is added unless EL2 is below EL1.
        ''' N is CInt(H/DELTAZ), at least 1, and CInt rounds halves to even, so H 5 and DELTAZ 2
        ''' give N 2 and DL 2.5.
        ''' </summary>
        Private Sub AddSoilColElementsToList(ByRef MyN As Integer, ByRef x As Double, ByRef y As Double,
                                    ByRef MySoils As List(Of Soil), ByRef val As List(Of SimpleSoilCol),
                                    ByRef EL1 As Double, ByRef EL2 As Double, ByRef iL As Integer,
                                    ByRef B As Boring, ByRef DS As DesignSection,
                              ByRef tempUserCode As General_SoilCode)
            Dim H As Double = EL1 - EL2
            If H > 0 Then
                Dim N As Integer = CInt(H / DELTAZ)
                N = Math.Max(N, 1)
                Dim DL As Double = H / N
                For J = 1 To N
                    Dim MySC As SimpleSoilCol
                    MySC.SoilIndx = B.MyLayers(iL).LayerIndx
                    MySC.zTop = EL1 - (J - 1) * DL
                    MySC.zBot = MySC.zTop - DL
                    MySC.z = 0.5 * (MySC.zBot + MySC.zTop)

                    MySC.DL = DL
                    Dim WE As Double = Water_EL(MyN, DS.Stages(MyN).Water, x)
                    Dim WU As Double = Water_UatXYZ(0, DS, x, MySC.z, y, DS.ProjectInfo)
                    ' svo is computed with stage index 0 and that stage's pore pressure, while sv
                    ' below uses MyN.
                    MySC.svo = SVE_BASE(0, x, MySC.z, WE, WU, DS.Stages(MyN), B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True)

                    ' svPast scales svo, not sv, by the layer OCR.
                    MySC.svPast = MySC.svo * B.OCR(iL)

                    MySC.u = Water_UatXYZ(MyN, DS, x, MySC.z, y, DS.ProjectInfo)
                    MySC.sv = SVE_BASE(MyN, x, MySC.z, WE, MySC.u, DS.Stages(MyN), B, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True)

                    'Set soil correlations
                    MySC.svMax = Math.Max(MySC.svPast, MySC.sv)
                    MySC.OCR = 1.0
                    MySC.sh0 = MySC.sv * B.MyLayers(iL).Ko

                    ' Example: sv 100 and Ko 0.5 give sh0 50, p0 75 and q0 25.
                    MySC.p0 = 0.5 * (MySC.sv + MySC.sh0)
                    MySC.q0 = 0.5 * Math.Abs(MySC.sv - MySC.sh0)

                    ' For parabolic soils E depends on the current sv, so it must be set after sv.
                    SetSoilColE(MySC, MySoils(MySC.SoilIndx), MySC.sv)
                    ' OCR stays 1 when sv is zero or negative, avoiding a division by zero;
                    ' otherwise svMax 150 and sv 100 give 1.5.
                    If MySC.sv > 0 Then
                        MySC.OCR = MySC.svMax / MySC.sv
                    End If

                    ' Friction and Poisson ratio come from the stage soil, and cohesion is scaled
                    ' by ConvC.
                    Dim MYSL As Soil = SoilAt_Stage(DS.Stages(MyN), B, tempUserCode, True, False, MySoils(MySC.SoilIndx))
                    MySC.PHIrad = MYSL.FR
                    MySC.c = MYSL.c * DS.ProjectInfo.ConvC
                    MySC.v = MYSL.v
                    val.Add(MySC)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sums the vertical stress increase at (x, y, z) from each load above z. LoadMethod 0
        ''' treats a load as a uniform rectangle of pressure P/A, DX by DY, at depth MyPL.z - z.
        ''' LoadMethod 1 treats it as a Mindlin point load below Zsur, with the Poisson ratio of the
        ''' layer at z. Other LoadMethod values, and a null or empty list, return 0. A load is
        ''' skipped when the boring gives no layer at z (index below 1).
        ''' </summary>
        Public Function StressSzIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                                ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                                ByRef PL As List(Of SimplePointLoad),
                                                ByRef BottomEL As Double, ByRef DS As DesignSection,
                                                ByVal ConsiderOnlyPositiveIncrement As Boolean,
                                                ByVal LoadMethod As Integer) As Double

            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sz As Double = 0
            Dim LayerI As Integer

            Select Case LoadMethod
                Case 0
                    Dim DSZ As Double
                    For Each MyPL As SimplePointLoad In PL
                        If MyPL.z > z Then
                            LayerI = B.LayerIndexAtEL(z)
                            If LayerI < 1 Then Continue For
                            Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                            Dim Nu As Double = MySoils(MyL).v
                            Dim Q As Double = MyPL.P / MyPL.A
                            Dim Z1 As Double = MyPL.z - z
                            DSZ = ElasticityEquations.Rect_Load_Sz3D(Q, Z1, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y, x, y)
                            Sz += DSZ
                        End If
                    Next
                Case 1
                    For Each MyPL As SimplePointLoad In PL
                        If MyPL.z > z Then
                            Dim WLayerIndex As Integer
                            WLayerIndex = B.LayerIndexAtEL(z)
                            If WLayerIndex < 1 Then Continue For
                            Dim WLayer As Integer = B.MyLayers(WLayerIndex).LayerIndx
                            Dim WNu As Double = MySoils(WLayer).v
                            Dim Pz As Double = ElasticityEquations.Point_Load_Mindlin_Sz_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                                                                          x, y, z, WNu, 0)
                            ' Only the Mindlin branch clamps each load's contribution at zero.
                            If ConsiderOnlyPositiveIncrement Then Pz = Math.Max(Pz, 0)
                            Sz += Pz
                        End If
                    Next
            End Select

            Return Sz
        End Function


        ''' <summary>
        ''' Sums the x-direction stress increase at the point, optionally from one side only.
        ''' ConsiderDirection 0 uses every load, a negative value loads left of x and a positive
        ''' value loads right of x. METHOD 0 uses rectangular loads and tests the cell edge; METHOD
        ''' 1 uses Mindlin point loads and tests the cell centre.
        ''' </summary>
        Public Function StressSxIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                           ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                           ByRef PL As List(Of SimplePointLoad),
                                           ByRef BottomEL As Double, ByRef DS As DesignSection,
                                           ConsiderDirection As Integer, ByRef METHOD As Integer) As Double
            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sum As Double = 0

            Select Case METHOD
                Case 0

                    ' With direction 0, the rectangular branch has no elevation test, so loads at
                    ' or below z also contribute.
                    If ConsiderDirection = 0 Then
                        For Each MyPL As SimplePointLoad In PL
                            Dim LayerI As Integer
                            LayerI = B.LayerIndexAtEL(z)
                            If LayerI < 1 Then Continue For

                            Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                            Dim Nu As Double = MySoils(MyL).v
                            Dim SX As Double = ElasticityEquations.Rect_Load_Sx3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y, x, y, True)
                            Sum += SX
                        Next

                    ElseIf ConsiderDirection < 0 Then
                        'NOT WORKING FOR COMBINED LOADS IN ONE DIRECTION?? NOT WORKING !!!
                        '//// Consider only load left of concentration!!! x oriented.
                        For Each MyPL As SimplePointLoad In PL
                            ' A cell counts as left when its left edge is at or left of x, so a
                            ' cell straddling x counts on both sides. Example: centre 1.0 with DX
                            ' 1 has edges 0.5 and 1.5 and counts on both sides for x 0.8.
                            If MyPL.z > z And MyPL.x - 0.5 * MyPL.DX <= x Then
                                Dim LayerI As Integer = B.LayerIndexAtEL(z)
                                If LayerI < 1 Then Continue For

                                Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                                Dim Nu As Double = MySoils(MyL).v
                                Dim SX As Double = ElasticityEquations.Rect_Load_Sx3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y,
                                                                                         x, y, True)
                                Sum += SX
                            End If
                        Next
                    ElseIf ConsiderDirection > 0 Then
                        'x positive oriented
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z <= z Then Continue For
                            ' A cell counts as right when its right edge is at or right of x.
                            If MyPL.x + MyPL.DX * 0.5 < x Then Continue For
                            Dim LayerI As Integer = B.LayerIndexAtEL(z)
                            If LayerI < 1 Then Continue For
                            Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                            Dim Nu As Double = MySoils(MyL).v
                            Dim SX As Double = ElasticityEquations.Rect_Load_Sx3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y,
                                                                                     x, y, True)
                            Sum += SX
                        Next
                    End If


                Case 1
                    'Mindlin Solution from surveyors quick method, components added via superposition
                    If ConsiderDirection = 0 Then
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z Then
                                Dim LayerI As Integer
                                LayerI = B.LayerIndexAtEL(z)
                                If LayerI < 1 Then Continue For

                                Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                                Dim Nu As Double = MySoils(MyL).v
                                Dim SX As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                                                                           x, y, z, Nu, 0)
                                Sum += SX
                            End If
                        Next
                    ElseIf ConsiderDirection < 0 Then
                        'NOT WORKING FOR COMBINED LOADS IN ONE DIRECTION?? NOT WORKING !!!
                        '//// Consider only load left of concentration!!! x oriented.
                        For Each MyPL As SimplePointLoad In PL
                            ' Mindlin loads are sorted by centre only, so a load exactly at x
                            ' counts on both sides.
                            If MyPL.z > z And MyPL.x <= x Then
                                Dim LayerI As Integer = B.LayerIndexAtEL(z)
                                If LayerI < 1 Then Continue For

                                Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                                Dim Nu As Double = MySoils(MyL).v
                                Dim SX As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                                                                           x, y, z, Nu, 0)
                                Sum += SX
                            End If
                        Next
                    Else
                        'x positive oriented
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z And MyPL.x >= x Then
                                Dim LayerI As Integer = B.LayerIndexAtEL(z)
                                If LayerI < 1 Then Continue For
                                Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                                Dim Nu As Double = MySoils(MyL).v
                                Dim SX As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                                                                           x, y, z, Nu, 0)
                                Sum += SX
                            End If
                        Next
                    End If
            End Select
            Return Sum
        End Function

        ''' <summary>
        ''' Same scheme as the x version, except that the side filters compare the y position of the
        ''' cell edge or centre.
        ''' </summary>
        Public Function StressSyIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                           ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                           ByRef PL As List(Of SimplePointLoad),
                                           ByRef BottomEL As Double, ByRef DS As DesignSection, ByRef ConsiderDirection As Integer, ByRef METHOD As Integer) As Double
            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sum As Double = 0

            Select Case METHOD
                Case 0
                    '//////////////////////////////////Old Method Adjusting Sx due to Sy mod 2105.0611
                    If ConsiderDirection = 0 Then
                        For Each MyPL As SimplePointLoad In PL
                            Dim LayerI As Integer
                            LayerI = B.LayerIndexAtEL(z)
                            If LayerI < 1 Then Continue For
                            Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                            Dim Nu As Double = MySoils(MyL).v
                            Dim SX As Double = ElasticityEquations.Rect_Load_Sy3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y, x, y, True)
                            Sum += SX
                        Next

                    ElseIf ConsiderDirection < 0 Then
                        'NOT WORKING FOR COMBINED LOADS IN ONE DIRECTION?? NOT WORKING !!!
                        '//// Consider only load left of concentration!!! x oriented.
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z And MyPL.y - 0.5 * MyPL.DY <= y Then
                                Dim LayerI As Integer = B.LayerIndexAtEL(z)
                                If LayerI < 1 Then Continue For
                                Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                                Dim Nu As Double = MySoils(MyL).v
                                Dim SX As Double = ElasticityEquations.Rect_Load_Sy3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y,
                                                                                         x, y, True)
                                Sum += SX
                            End If
                        Next
                    ElseIf ConsiderDirection > 0 Then
                        'x positive oriented
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z <= z Then Continue For
                            If MyPL.y + MyPL.DY * 0.5 < y Then Continue For
                            Dim LayerI As Integer = B.LayerIndexAtEL(z)
                            If LayerI < 1 Then Continue For
                            Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                            Dim Nu As Double = MySoils(MyL).v
                            Dim SX As Double = ElasticityEquations.Rect_Load_Sy3D(MyPL.P, MyPL.z - z, MyPL.DX, MyPL.DY, MyPL.x, MyPL.y,
                                                                                     x, y, True)
                            Sum += SX
                        Next
                    End If
                    '//////////////////////////////////////////////////////////
                Case 1
                    'Mindlin Solution from surveyors quick method, components added via superposition
                    If ConsiderDirection = 0 Then
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z Then
                                Dim LayerIndex As Integer
                                LayerIndex = B.LayerIndexAtEL(z)
                                If LayerIndex < 1 Then Continue For
                                Dim LayerI As Integer = B.MyLayers(LayerIndex).LayerIndx
                                Dim Nu As Double = MySoils(LayerI).v
                                ' The y stress reuses the Mindlin x-stress routine with x and y
                                ' swapped and pi/2 as the last argument.
                                Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.y, MyPL.x, MyPL.z,
                                                                                    y, x, z, Nu, Math.PI / 2)
                                Sum += SY
                            End If
                        Next
                    ElseIf ConsiderDirection < 0 Then
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z And MyPL.y <= y Then
                                Dim LayerIndex As Integer
                                LayerIndex = B.LayerIndexAtEL(z)
                                If LayerIndex < 1 Then Continue For
                                Dim LayerI As Integer = B.MyLayers(LayerIndex).LayerIndx
                                Dim Nu As Double = MySoils(LayerI).v
                                Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.y, MyPL.x, MyPL.z,
                                                                                 y, x, z, Nu, Math.PI / 2)
                                Sum += SY
                            End If
                        Next
                    Else
                        For Each MyPL As SimplePointLoad In PL
                            If MyPL.z > z And MyPL.y >= y Then
                                Dim LayerIndex As Integer
                                LayerIndex = B.LayerIndexAtEL(z)
                                If LayerIndex < 1 Then Continue For

                                Dim LayerI As Integer = B.MyLayers(LayerIndex).LayerIndx
                                Dim Nu As Double = MySoils(LayerI).v
                                Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Sx_3D(MyPL.P, Zsur, MyPL.y, MyPL.x, MyPL.z,
                                                                                 y, x, z, Nu, Math.PI / 2)
                                Sum += SY
                            End If
                        Next
                    End If
            End Select
            Return Sum
        End Function


        ''' <summary>
        ''' Sums the Mindlin xy shear increase from loads above z; shear has no rectangular or
        ''' one-sided variant, so LoadMethod does not affect it.
        ''' </summary>
        Public Function StressTxyIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                           ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                           ByRef PL As List(Of SimplePointLoad),
                                           ByRef BottomEL As Double, ByRef DS As DesignSection) As Double
            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sum As Double = 0
            'Mindlin Solution from surveyors quick method, components added via superposition
            For Each MyPL As SimplePointLoad In PL
                If MyPL.z > z Then
                    Dim LayerI As Integer = B.LayerIndexAtEL(z)
                    If LayerI < 1 Then Continue For
                    Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                    Dim Nu As Double = MySoils(MyL).v
                    Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Txy_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                      x, y, z, Nu, Math.PI / 2)
                    Sum += SY
                End If
            Next
            Return Sum
        End Function

        ''' <summary>
        ''' Same pattern for the yz shear component.
        ''' </summary>
        Public Function StressTyzIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                           ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                           ByRef PL As List(Of SimplePointLoad),
                                           ByRef BottomEL As Double, ByRef DS As DesignSection) As Double
            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sum As Double = 0
            'Mindlin Solution from surveyors quick method, components added via superposition
            For Each MyPL As SimplePointLoad In PL
                If MyPL.z > z Then
                    Dim LayerI As Integer = B.LayerIndexAtEL(z)
                    If LayerI < 1 Then Continue For
                    Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                    Dim Nu As Double = MySoils(MyL).v
                    Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Tyz_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                      x, y, z, Nu, Math.PI / 2)
                    Sum += SY
                End If
            Next
            Return Sum
        End Function

        ''' <summary>
        ''' Same pattern for the zx shear component.
        ''' </summary>
        Public Function StressTzxIncreaseAtPoint(ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                           ByRef B As Boring, ByRef Zsur As Double, ByRef MySoils As List(Of Soil),
                                           ByRef PL As List(Of SimplePointLoad),
                                           ByRef BottomEL As Double, ByRef DS As DesignSection) As Double
            If PL Is Nothing Then Return 0
            If PL.Count = 0 Then Return 0
            Dim Sum As Double = 0
            'Mindlin Solution from surveyors quick method, components added via superposition
            For Each MyPL As SimplePointLoad In PL
                If MyPL.z > z Then
                    Dim LayerI As Integer = B.LayerIndexAtEL(z)
                    If LayerI < 1 Then Continue For
                    Dim MyL As Integer = B.MyLayers(LayerI).LayerIndx
                    Dim Nu As Double = MySoils(MyL).v
                    Dim SY As Double = ElasticityEquations.Point_Load_Mindlin_Tzx_3D(MyPL.P, Zsur, MyPL.x, MyPL.y, MyPL.z,
                                      x, y, z, Nu, Math.PI / 2)
                    Sum += SY
                End If
            Next
            Return Sum
        End Function


        ''' <summary>
        ''' Returns one element's settlement for vertical increase DQZ. A total stress up to svPast
        ''' gives recompression at Eur. Above svPast, the part from svo to svPast is recompression
        ''' and the rest is virgin loading, elastic at E for model 0 and hyperbolic otherwise.
        ''' Example: sv 100, DQZ 50, svPast 120 and svo 100 give 20 at Eur plus 30 of virgin
        ''' loading.
        ''' </summary>
        Public Function ElementSettlement(ByRef C As SimpleSoilCol, ByRef DQZ As Double, ByRef MyI As ProjectInformation, ByRef MySL As Soil, ByRef OptUseBearingLim As Boolean, ByRef OptExpAdjustMethod As Integer, ByRef qRatio As Double, ByRef Soils As List(Of Soil)) As Double
            Dim sv As Double = C.sv + DQZ 'For no set boundaries for problem
            ' A negative total stress gives zero settlement.
            If sv < 0 Then Return 0
            Dim dZ As Double
            Dim dZv As Double
            Dim dZe As Double
            If sv <= C.svPast Then
                '*******************************************************************************
                dZ = DeltaElastic(C, C.Eur, DQZ, MyI)
                If OptUseBearingLim Then
                    ' The split applies only when DQZ exceeds the bearing increase: a cap of 40
                    ' with DQZ 50 gives 40 at Eur and 10 at Eur/100.
                    If sv > C.sv + C.dsv_qBearingCap Then
                        dZ = DeltaElastic(C, C.Eur, C.sv + C.dsv_qBearingCap - C.sv, MyI) +
                        DeltaElastic(C, C.Eur * 0.01, DQZ - C.dsv_qBearingCap, MyI)
                    End If
                End If
                dZ *= ElasticMC_poissonCalibration(C.v)
                Return dZ
            Else
                '******************************************************************************
                Dim dZV0 As Double = Math.Max(C.svPast - C.svo, 0)
                Dim dZVp As Double = sv - C.svPast
                dZv = DeltaElastic(C, C.Eur, dZV0, MyI) * ElasticMC_poissonCalibration(C.v)
                If MySL.Model = 0 Then '//////Elastic Model
                    dZe = DeltaElastic(C, C.E, dZVp, MyI)
                    If OptUseBearingLim Then
                        If sv > C.sv + C.dsv_qBearingCap Then
                            dZe = DeltaElastic(C, C.E, C.sv + C.dsv_qBearingCap - C.svPast, MyI) +
                            DeltaElastic(C, C.E * 0.01, sv - (C.sv + C.dsv_qBearingCap), MyI)
                        End If
                    End If
                    dZe *= ElasticMC_poissonCalibration(C.v)
                Else '//// End Model=0 Elastic subloop section
                    '//////////////   Parabolic strain 
                    '//NEW STRAIN UPDATE MOD 2022.1122

                    If OptUseBearingLim Then
                        ' With the bearing limit, strain runs on vertical stress from svMax up to
                        ' sv plus dSv, capped at 0.99 of ptf.Y, which holds sv plus the bearing
                        ' increase.
                        dZe = HyperBolicStrain(C.sv + C.dSv, C, C.svMax) * C.DL * MyI.ConvLD
                    Else
                        'MODIFY q0 initial value depending on past overbound
                        Dim q0 As Double = C.q0 + Math.Max(C.svMax - C.svo, 0) / 2
                        dZe = HyperBolicStrain(C.q, C, q0) * C.DL * MyI.ConvLD
                    End If
                    dZe = dZe
                    ' The FE correction scales only the hyperbolic part, not the recompression
                    ' dZv.
                    If OptExpAdjustMethod > 0 Then dZe = dZe * ExpSoilModelCorrectionFE(qRatio, C, Soils)

                End If

                Return dZv + dZe
            End If
        End Function

        ''' <summary>
        ''' Settlement as stress over modulus times thickness, scaled by ConvLD; a non-positive
        ''' modulus gives 0. Example: q 50, DL 1 and E 5000 give 0.01 times ConvLD.
        ''' </summary>
        Public Function DeltaElastic(ByRef C As SimpleSoilCol, ByRef E As Double, ByRef q As Double, ByRef MyI As ProjectInformation) As Double
            If E > 0 Then Return q * C.DL / E * MyI.ConvLD
            Return 0
        End Function

        ''' <summary>
        ''' Quartic multiplier in Poisson ratio applied to the elastic settlements; v 0.3 gives
        ''' about 0.923.
        ''' </summary>
        Public Function ElasticMC_poissonCalibration(ByRef v As Double) As Double
            Return -74.691 * v ^ 4 + 99.759 * v ^ 3 - 49.744 * v ^ 2 + 9.0537 * v + 0.5954
        End Function

        ''' <summary>
        ''' Model 0 keeps the soil E; models 1 and up scale it by (|sv|/Pref)^m, so sv 200, Pref 100
        ''' and m 0.5 give 1.414 E. A negative model leaves C.E as it was. Eur is set to E times
        ''' rEur in every case.
        ''' </summary>
        Public Sub SetSoilColE(ByRef C As SimpleSoilCol, ByRef MySoil As Soil, ByRef sv As Double)
            Select Case MySoil.Model
                Case 0 '//////Elastic Model
                    C.E = MySoil.E
                Case Is >= 1 '//////Parabolic Model
                    C.E = MySoil.E * (Math.Abs(sv) / MySoil.Pref) ^ MySoil.m
            End Select
            C.Eur = C.E * MySoil.rEur
        End Sub

        ''' <summary>
        ''' Sets each load to q times its entry in Pinit, index for index, so Pinit needs at least
        ''' P.Count entries. Each structure is written back into the list after the ByRef call.
        ''' </summary>
        Public Sub AdjustPointLoads(ByRef P As List(Of SimplePointLoad),
                                    ByRef Pinit() As Double, ByRef q As Double)

            For I = 0 To P.Count - 1
                AdjustPointLoad(P(I), Pinit(I), q)
            Next
        End Sub

        Public Sub AdjustPointLoad(ByRef P As SimplePointLoad,
                                       ByRef Pinit As Double, ByRef q As Double)
            P.P = q * Pinit
        End Sub

        ''' <summary>
        ''' Returns the x of a circle centre on y = 0 that passes through both points, found by
        ''' equating the distances to each point. Equal x returns x1 to avoid dividing by zero.
        ''' Example: (100, 0) and (40, 0) give 70.
        ''' </summary>
        Public Shared Function CircleAtYzeroXcenter(ByRef x1 As Double, ByRef y1 As Double,
                                                     ByRef x2 As Double, ByRef Y2 As Double) As Double
            If x1 = x2 Then Return x1
            CircleAtYzeroXcenter = 0.5 * (x1 ^ 2 + y1 ^ 2 - x2 ^ 2 - Y2 ^ 2) / (x1 - x2)
        End Function

        ''' <summary>
        ''' Sets p and q from two Mohr circles through the total vertical stress and each total
        ''' horizontal stress. The circle with the larger radius wins: p is its centre and q its
        ''' radius. Example: vertical 100, horizontal 40 and zero shear give p 70 and q 30.
        ''' </summary>
        Public Sub SetPQCurrentStress(ByRef C As SimpleSoilCol)
            'Taken From D4A 2022.0824
            Dim txz As Double = (C.txy ^ 2 + C.tzx ^ 2) ^ 0.5
            Dim tyz As Double = (C.tyz ^ 2 + C.txy ^ 2) ^ 0.5
            Dim tzy As Double = (C.tyz ^ 2 + C.tzx ^ 2) ^ 0.5
            Dim Qxz As Double, Qyz As Double

            ' The vertical point pairs with tzy as its shear; the horizontal points pair with txz
            ' or tyz.
            Qxz = CircleAtYzeroXcenter(C.sv + C.dSv, tzy, C.sh0 + Math.Abs(C.dSx), txz)
            Qyz = CircleAtYzeroXcenter(C.sv + C.dSv, tzy, C.sh0 + Math.Abs(C.dSy), tyz)
            Dim RQxz As Double, RQyz As Double
            RQxz = Math.Sqrt((C.sv + C.dSv - Qxz) ^ 2 + tzy ^ 2)
            RQyz = Math.Sqrt((C.sv + C.dSv - Qyz) ^ 2 + tzy ^ 2)
            If RQxz >= RQyz Then
                C.p = Qxz
                C.q = RQxz
            Else
                C.p = Qyz
                C.q = RQyz
            End If
            'Highlights
            'i didnt checke any more de q sign convention. It assummed q negative as LARGER from p
            'The new sign convention is -1 the same sign convention as before
        End Sub

        ''' <summary>
        ''' Finds where the stress path from (p0, q0) through (p, q) meets the failure line q = p
        ''' sin(phi) + c cos(phi). When p has not changed, or the path slope is zero, it uses the
        ''' failure q at the current p instead.
        ''' </summary>
        Public Function FindFailurePt(ByRef C As SimpleSoilCol, ByRef UseABS As Boolean) As Dpoint
            Dim VxyS As Dpoint
            If C.p = C.p0 Then
                VxyS.X = C.p
                VxyS.Y = qf(C.p, C.PHIrad, C.c)
            ElseIf (C.q - C.q0) / (C.p - C.p0) <> 0 Then
                Dim SinPhi As Double = Math.Sin(C.PHIrad)
                Dim Y As Double = C.c * Math.Sqrt(1 - SinPhi ^ 2)
                ' The first line passes through (0, c cos(phi)) with slope sin(phi); the second
                ' passes through (p0, q0) with the path slope.
                LinesInfiniteIntersect(0, Y, SinPhi, False, C.p0, C.q0, (C.q - C.q0) / (C.p - C.p0), VxyS.X, VxyS.Y)
            Else
                VxyS.X = C.p
                VxyS.Y = qf(C.p, C.PHIrad, C.c)
            End If
            ' UseABS returns a non-negative failure q.
            If UseABS = True Then VxyS.Y = Math.Abs(VxyS.Y)
            FindFailurePt = VxyS
        End Function

        ''' <summary>
        ''' Example: phi 30 degrees, c 10 and p 100 give 50 + 8.66 = 58.66.
        ''' </summary>
        Public Function qf(ByRef p As Double, ByRef PHIrad As Double, ByRef c As Double)
            Dim SinPhi As Double = Math.Sin(PHIrad)
            qf = p * SinPhi + c * (1 - SinPhi ^ 2) ^ 0.5
        End Function

        ''' <summary>
        ''' Strain from the hyperbola q/(Eo(1 - q/qf)) with Eo = 2E, measured from q0. The end
        ''' stress is capped just below ptf.Y so the denominator stays positive.
        ''' </summary>
        Public Function HyperBolicStrain(ByRef q1 As Double, ByRef C As SimpleSoilCol) As Double
            Dim q11 As Double = Math.Min(q1, 0.9999 * C.ptf.Y)
            Dim Eo As Double = 2 * C.E
            Dim Extra As Double = HyperbolickBasicStrainEq(C.q0, Eo, C.ptf.Y)
            Return CDbl(HyperbolickBasicStrainEq(q11, Eo, C.ptf.Y)) - Extra
        End Function

        ''' <summary>
        ''' Same as above, but with an explicit start value and a 0.99 cap. Example: E 5000, qf 100,
        ''' q 50 and start 10 give 0.01 minus 0.00111, about 0.0089.
        ''' </summary>
        Public Function HyperBolicStrain(ByRef q1 As Double, ByRef C As SimpleSoilCol, ByRef q0 As Double) As Double
            Dim q11 As Double = Math.Min(q1, 0.99 * C.ptf.Y)
            Dim Eo As Double = 2 * C.E
            Dim Extra As Double = HyperbolickBasicStrainEq(q0, Eo, C.ptf.Y)
            Return CDbl(HyperbolickBasicStrainEq(q11, Eo, C.ptf.Y)) - Extra
        End Function

        ''' <summary>
        ''' Raw hyperbolic strain; the callers cap the end stress q below qf.
        ''' </summary>
        Public Function HyperbolickBasicStrainEq(ByRef q As Double, ByRef Eo As Double, ByRef qf As Double)
            Return q / (Eo * (1 - q / qf))
        End Function

    End Class
End Module
