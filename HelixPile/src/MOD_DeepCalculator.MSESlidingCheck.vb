' Computes a sliding safety factor for the reinforced soil mass beside one wall at one stage, as
' factored base resistance divided by factored horizontal driving force. A back line from
' MSE_SetRlineAtEdge gets wall friction, Coulomb Ka, horizontal soil stress and surcharge at each
' node, and these are integrated into soil, water and surcharge forces. A base line is then built
' at the bottom-of-active-pressure elevation, from the last connecting support to the back line's
' last node, and soil, water and vertical stress are sampled along it. Earthquake, line-load and
' footing terms raise the drive, while base friction, cohesion and support forces form the
' resistance. Every step is logged to MyXML, and both lines are stored in Wres only when a factor
' is computed.
Option Explicit On
Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculatorSimple
        ''' <summary>
        ''' Computes the factor of sliding at a single reinforced wall.
        ''' </summary>
        ''' <param name="MyN">The index of the stage.</param>
        ''' <param name="DS">The design section</param>
        ''' <param name="MyI">The project information</param>
        ''' <param name="ST">The stage</param>
        ''' <param name="Windex">The wall index.</param>
        ''' <param name="DR_SIDE">Shows whether we are doing active or passive side of the wall.</param>
        ''' <param name="UseStandardFactorB">Shows whether we use the user specifed (False) or standard (True) value of the safety factor</param>

        Public Shared Function MSE_SlidingCheck(ByRef MyN As Integer, ByRef DS As MOD_DesignSection.DesignSection, ByRef MyI As ProjectInformation, _
                                        ByRef ST As Stage, ByRef Windex As Integer, ByRef DR_SIDE As Integer, ByRef P3 As Project3D_Deep, ByRef MySoils As List(Of Soil), _
                                                                             ByRef tempUserCode As General_SoilCode, ByRef GWT As GroundWaterStageData, _
                                                                             ByRef Wres As WallResults, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, _
                                                                             ByRef StandardFactor As Double, ByRef MyXML As MyXML_Result) As Double

            ' Column selectors for the connecting-point search: left force, right force and water
            ' pressure. The same list is later cleared and refilled with the support column for a
            ' second search.
            Dim LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S As List(Of Integer) = New List(Of Integer)
            LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S.Add(WallResults.ColumnIndex.CPI_left_side_force)
            LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S.Add(WallResults.ColumnIndex.CPI_right_side_force)
            LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S.Add(WallResults.ColumnIndex.CPI_water_pressure)
            'Are there any pressure supports?
            Dim listo As List(Of Integer) = New List(Of Integer)
            ' The resulting support indices are ordered as ReturnSupportList gives them, and the
            ' last one later sets the near end of the base line.
            listo = DS.ReturnSupportList(Windex, LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S, MyN, True, True, DR_SIDE)
            'It must be at least one connecting point.
            If listo.Count = 0 Then
                ' -1 is a sentinel meaning no connecting point; it differs from the 0 returned
                ' when the driving force is zero.
                Return -1
            End If

            ' LN carries node coordinates xp/yp, upper (i) and lower (j) soil strength per node,
            ' and per-stage vertical stress sve and pore pressure up that the loops below read.
            Dim LN As RT_Line = MSE_SetRlineAtEdge(MyN, DS, MyI, ST, Windex, DR_SIDE, P3, MySoils, tempUserCode, GWT, Wres, SoilCase1, UseStandardFactorB, StandardFactor, False)
            Dim wall_bot As Double = ST.WallBottomActive   'this is to point at the bottom of the active pressure
            ' Converts the section angle from degrees to radians, e.g. 90 becomes π/2; it is
            ' passed to the surcharge routine as the direction of sliding.
            Dim ALFA As Double = DS.AngleFromY * Math.PI / 180 'this specifies the sliding direction
            Dim sume As Double
            MyXML.Add_SimpleText("MSE Wall Sliding Check for wall " & Windex & " and stage " & MyN)
            ' Gather the coulomb_KA factors
            Dim i As Integer, SUR_IN_SUR_OUT As Double, x As Double, DeltaR As Boolean
            x = LN.xp(0)
            Y_SurfaceGeneral(MyN, x, DS, P3)
            ' DeltaR is True when DR_SIDE is zero or negative and False when it is positive; it
            ' selects the side for which SurfaceAngle_AtX evaluates the angle.
            DeltaR = True
            If DR_SIDE > 0 Then DeltaR = False
            SUR_IN_SUR_OUT = SurfaceAngle_AtX(MyN, DS.MyWall(Windex), ST, DeltaR, x, P3)
            ' Reported in degrees and rounded to three decimals; the value is only logged here.
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "sur", Math.Round(DEG(SUR_IN_SUR_OUT), 3), " deg. surface angle (or averaged)")
            'We begin the LOOP HERE. The loop goes throuh all nodes in order to define the depths and all absoluted depth related quantities like FV, SIGMA_VA, etc...
            Dim QUICK_DIRECTION As Integer = 1
            ' Only a DR_SIDE of exactly 1 reverses the direction passed to the surcharge and
            ' water-force routines.
            If DR_SIDE = 1 Then QUICK_DIRECTION = -1
            ' With SUS = -1, the later Max(-SX * SUS, 0) equals Max(SX, 0), e.g. SX = -3 gives 0
            ' and SX = 5 gives 5.
            Dim SUS As Double = -1    'Sign for normal force SX multiplied by tan of wall friction
            ' Report values carry two decimals more than the project's rounding setting.
            Dim ROUND_LIM As Integer = MyI.RoundF + 2
            ' The four lists grow by one entry per node, so index i is valid right after each Add
            ' inside the loop.
            Dim KAi As List(Of Double) = New List(Of Double)
            Dim KAj As List(Of Double) = New List(Of Double)
            Dim FIEi As List(Of Double) = New List(Of Double)
            Dim FIEj As List(Of Double) = New List(Of Double)
            ' Only column MyN is written; a node whose wall friction is zero keeps 0 in these
            ' arrays.
            Dim SIGMA_si(LN.np, MyN) As Double
            Dim SIGMA_sj(LN.np, MyN) As Double
            Dim VGipp As Double 'average passive wall friction angle - pile side
            Dim VGjpp As Double 'average passive wall friction angle - pile side
            'following is to do slope angle (soil) averaging in those cases where the failure wedge goes over several soil layers.
            Dim surface_angle As Double
            Dim d1, d2 As Double
            Dim SX_Surcharge As Double
            ArraySetVal(LN.xDir, -DR_SIDE) 'Nodes must be monotonic increasing in direction perpendicular to DS.DIR
            ' Each node from 0 to np gets wall friction, a surface angle, Ka, clipped horizontal
            ' stress and horizontal surcharge.
            For i = 0 To LN.np
                'Calculating the wall interface friction angle delta in radians
                If ST.UseWallFRA = True Then
                    ' When UseWallFRA is off, delta is zero, which also leaves SIGMA_si and
                    ' SIGMA_sj at 0 for that node.
                    VGipp = Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), LN.fri(i))
                Else
                    VGipp = 0
                End If
                FIEi.Add(VGipp)
                If ST.UseWallFRA = True Then
                    VGjpp = Return_ActiveWallFrictionDeltaRAD(DS.MyWall(Windex), LN.frj(i))
                Else
                    VGjpp = 0
                End If
                FIEj.Add(VGjpp)
                'Get the surface angle:
                d1 = LN.xp(0)
                If DR_SIDE <= 0 Then
                    'active
                    d1 = Math.Min(d1, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X)
                Else
                    'passive
                    d1 = Math.Max(d1, ST.SurfaceR(0).X)
                End If
                ' The window runs half the depth from the top node to node i, with a minimum of
                ' 0.1, in the DR_SIDE direction. For example, yp(0) = 10, yp(i) = 4 and DR_SIDE =
                ' -1 give d2 = d1 - 3. A DR_SIDE of 0 gives d2 = d1.
                d2 = d1 + DR_SIDE * 0.5 * Math.Max(Math.Abs(LN.yp(0) - LN.yp(i)), 0.1)
                ' A depth-per-node ratio, e.g. depth 6 at i = 3 gives 2, passed as the last
                ' argument of the averaging call; i = 0 is guarded by Max(i, 1).
                surface_angle = Math.Abs(LN.yp(0) - LN.yp(i)) / Math.Max(i, 1) 'this is the surface angle at point of the init. distributed load.
                surface_angle = AverageSurfaceAngle_X1X2(MyN, d1, d2, ST, DS.Staging(Windex).MyWall, P3, surface_angle)
                'Calculate KA:
                Dim iplus1 As Integer = Math.Min(i + 1, LN.np)                  'for the last layer np j would be out of range
                ' The upper value uses this node's angle an(i), while the lower value uses the
                ' next node's angle, clamped to np on the last node.
                KAi.Add(Coulomb_Ka(LN.fri(i), LN.an(i), surface_angle, FIEi(i), True, True))
                KAj.Add(Coulomb_Ka(LN.frj(i), LN.an(iplus1), surface_angle, FIEj(i), True, True))
                'Sigma_X
                LN.sxi(i, MyN) = Math.Max(LN.sve(i, MyN) * KAi(i) - 2 * LN.ci(i) * Math.Sqrt(KAi(i)), 0)
                LN.sxj(i, MyN) = Math.Max(LN.sve(i, MyN) * KAj(i) - 2 * LN.cj(i) * Math.Sqrt(KAj(i)), 0)
                If FIEi(i) <> 0 Then
                    ' Stress times cot(an − δ), kept per node for the back-line friction computed
                    ' after the force totals.
                    SIGMA_si(i, MyN) = LN.sxi(i, MyN) * Math.Cos(LN.an(i) - FIEi(i)) / Math.Sin(LN.an(i) - FIEi(i))
                End If
                If FIEj(i) <> 0 Then
                    SIGMA_sj(i, MyN) = LN.sxj(i, MyN) * Math.Cos(LN.an(iplus1) - FIEj(i)) / Math.Sin(LN.an(iplus1) - FIEj(i))
                End If
                'Surcharges
                Dim stageindex As Integer = Windex
                If DS.GetNumberOfWalls > 0 Then
                    Dim wall_list As List(Of Integer) = DS.ListOfWallsAtX(LN.xp(i), MyN)
                    If Not wall_list Is Nothing AndAlso wall_list.Count > 0 Then
                        If DR_SIDE <= 0 Then
                            stageindex = wall_list(0)
                        Else
                            stageindex = wall_list(wall_list.Count - 1)
                        End If
                    End If
                End If
                ' Horizontal surcharge stress at the node from buildings, footings, line loads and
                ' area surcharges, computed with the selected wall's staging for this stage.
                SX_Surcharge = Calculate_SX3D_AtPoint(MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, LN.xp(i), DS.MyWall(Windex).Y, LN.yp(i), LN.v(i), DS.Staging(stageindex).S(MyN), Wres, DS, QUICK_DIRECTION, ALFA, _
                                                                 tempUserCode, DR_SIDE, SoilCase1, UseStandardFactorB, StandardFactor, False, False, P3, 0)
                SX_Surcharge = Math.Max(-SX_Surcharge * SUS, 0)       'Driving always positive, otherwise it would artificially lower.
                LN.qx(i, MyN) = SX_Surcharge
            Next
            Dim ux, qx As Double
            qx = 0
            ux = 0
            sume = 0
            ' Trapezoid integration over segments, with x reused as the segment height yp(i-1) −
            ' yp(i). Soil uses the lower value of the upper node and the upper value of the lower
            ' node, so stress jumps at layer boundaries are kept. For example, height 2 with 10
            ' and 14 adds 24.
            For i = 1 To LN.np
                x = LN.yp(i - 1) - LN.yp(i)
                qx += 0.5 * x * (LN.sxj(i - 1, MyN) + LN.sxi(i, MyN))
                ux += 0.5 * x * (LN.up(i - 1, MyN) + LN.up(i, MyN))
                sume += 0.5 * x * (LN.qx(i - 1, MyN) + LN.qx(i, MyN))
            Next
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.soil", Math.Round(qx, ROUND_LIM), MyI.UnitWL & " unfactored hor. soil force")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.water", Math.Round(ux, ROUND_LIM), MyI.UnitWL & " unfactored hor. water force")
            ' The surcharge total is already factored, so it enters the driving sum below with no
            ' load factor.
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.surch", Math.Round(sume, ROUND_LIM), MyI.UnitWL & " factored surface force (pressures)")
            ' Only the first code set S(0) supplies load factors. The custom active factor
            ' replaces the driving earth factor when UseCustomFS_DriveActive is set.
            Dim LOAD_FACTOR_FULL_QS As Double = tempUserCode.S(0).F_DriveEarth    'Driving
            If tempUserCode.S(0).UseCustomFS_DriveActive Then
                LOAD_FACTOR_FULL_QS = tempUserCode.S(0).FS_DriveActive
                MyXML.Add_SimpleEqual("LF", "h.soil", Math.Round(LOAD_FACTOR_FULL_QS, 3), " load factor from active earth pressure factors")
            Else
                MyXML.Add_SimpleEqual("LF", "h.soil", Math.Round(LOAD_FACTOR_FULL_QS, 3), " load factor from driving earth pressures")
            End If
            'Stabilizing water force behind the mse...
            Dim iAtElBot As Integer = Find_iAtEL(Wres.RES.EL, wall_bot)
            Dim coz = WaterForceOnWallSide(Wres, MyN, 0, iAtElBot, False, QUICK_DIRECTION, False, wall_bot)
            MyXML.Add_SimpleEqual("F", "res.water", Math.Round(coz, ROUND_LIM), MyI.UnitWL & " resisting water force")
            Dim EarthquakeForce As Double
            Dim EQ_MavM As String = ""
            ' With EQ off or a zero EQ factor, EarthquakeForce stays 0, which also skips the
            ' sliding-mass seismic block further down.
            If ST.EQ_Use AndAlso tempUserCode.S(0).F_EQ <> 0 Then
                Dim Xc As Double
                ' Xc = top x + DR_SIDE·0.66·height, e.g. xp(0) = 0, height 9 and DR_SIDE = -1 give
                ' -5.94. The surface angle averaged toward Xc is then signed by DR_SIDE.
                Xc = LN.xp(0) + DR_SIDE * 0.66 * Math.Abs(LN.yp(0) - LN.yp(LN.np))
                Dim dzo As Double
                dzo = 2 * Xc / LN.np
                Dim SURF_ANGLE_averaged_former_alpha As Double
                SURF_ANGLE_averaged_former_alpha = AverageSurfaceAngle_X1X2(MyN, LN.xp(0), Xc, ST, DS.Staging(Windex).MyWall, P3, dzo)
                SURF_ANGLE_averaged_former_alpha = SURF_ANGLE_averaged_former_alpha * DR_SIDE
                EarthquakeForce = MOD_Seismic.SeismicWallResultCalculator.CALC_EQ_R_MononobeEC8_RT_LINE(MyN, DR_SIDE, LN, ST, DS.Staging(Windex).Water, DS.ProjectInfo, _
                                                           ST.EQ_kFlag, SURF_ANGLE_averaged_former_alpha, EQ_MavM, vbTab, False, Nothing, DS.Staging(Windex).MyWall, MySoils)
                MyXML.Add_SimpleEqual("F", "h.EQ", Math.Round(EarthquakeForce, ROUND_LIM), MyI.UnitWL & " driving earthquake force")
                MyXML.Add_SimpleEqual("LF", "EQ", Math.Round(tempUserCode.S(0).F_EQ, 3), " load factor for earthquake")
            End If
            MyXML.Add_SimpleEqual("LF", "water", Math.Round(tempUserCode.S(0).F_WaterDR, 3), " load factor for water")
            MyXML.Add_TwoParameterSubtract("F", "water.net", GREEK_Sigma_CAP & ".F", "h.water", "F", "res.water", Math.Round(ux - coz, ROUND_LIM), " net driving water force")
            Dim Fcurr As Double
            ' Fcurr = LF_soil·qx + LF_water·(ux − coz) + sume + LF_EQ·EQ. For example, qx = 100,
            ' LF = 1.5, ux = 20, coz = 5, LF_water = 1, sume = 10 and EQ = 0 give 150 + 15 + 10 =
            ' 175.
            Fcurr = qx * LOAD_FACTOR_FULL_QS + (ux - coz) * tempUserCode.S(0).F_WaterDR + sume + EarthquakeForce * tempUserCode.S(0).F_EQ
            MyXML.Add_FourParameterAdd(GREEK_Sigma_CAP & ".F", "x", "LF.soil " & GREEK_Sigma_CAP & ".F", "h.soil", "", "+", "LF.water " & GREEK_Sigma_CAP & ".F", "water.net", "", "+", _
                                       GREEK_Sigma_CAP & ".F", "h.surch", "", "+", "LF.eq F", "h.eq", "", Math.Round(Fcurr, ROUND_LIM), MyI.UnitWL)
            'This wall component is mobilized 100% (like sigma_a)  unlike nails under nodal acting load, which mobilizes nails...so it can mobilized the soil strength up to DESING_Strenth/1
            'estimate the depth of the bottom as a average of the bottom...
            Dim SupportIndex As Integer = listo.Count - 1
            ' The base line spans from the last connecting support's X to the back line's last
            ' node, at the wall_bot elevation.
            Dim xi As Double = LN.xp(LN.np)
            Dim LN_SUP_FRICTION As RT_Line = New RT_Line
            Dim tiebacks_affect_back_line_until As Double = System.Math.Abs(DS.Supports(listo(SupportIndex)).X - xi)
            Dim MESH_SIZE As Double = DS.PARATIE_Mesh
            ' Segment count is the length over the mesh size, at least 1, e.g. 4.3 / 0.5 = 8.6
            ' gives 9 after CInt.
            Dim np As Integer = CInt(Math.Max(tiebacks_affect_back_line_until / MESH_SIZE, 1))
            LN_SUP_FRICTION.np = np
            Redim_RT_Line(LN_SUP_FRICTION, MyN, True)
            Dim support_resisting_moment As Double
            ' Friction along the back line down to wall_bot, using the SIGMA arrays; its moment
            ' comes back through the ByRef argument and is made positive. Both are reported only.
            Dim support_resisting_friction As Double = MSE_RTline_FY_MOM_FromValues(LN, MyN, 0, wall_bot, support_resisting_moment, DS.Supports(listo(SupportIndex)).X, SIGMA_si, SIGMA_sj)
            support_resisting_moment = Math.Abs(support_resisting_moment)
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "v.res.friction", Math.Round(support_resisting_friction, ROUND_LIM), " total vertical friction resistance at MSE edge")
            MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".M", "v.res.friction", Math.Round(support_resisting_moment, ROUND_LIM), " total vertical friction moment resistance at MSE edge")
            ' A twin line with the same nodes holds soil taken exactly at wall_bot, while
            ' LN_SUP_FRICTION holds soil 0.01 below it plus unit weights, water and vertical
            ' stress. Base resistance later takes the weaker of the two.
            Dim LN_SUP_LNFRI As RT_Line = New RT_Line
            LN_SUP_LNFRI.np = LN_SUP_FRICTION.np
            Redim_RT_Line(LN_SUP_LNFRI, MyN, True)
            'now calculate friction at each segment...
            For i = 0 To LN_SUP_FRICTION.np
                ' Linear interpolation places node 0 at the support and node np at xi.
                LN_SUP_FRICTION.xp(i) = DS.Supports(listo(SupportIndex)).X + (xi - DS.Supports(listo(SupportIndex)).X) * i / LN_SUP_FRICTION.np
                LN_SUP_FRICTION.yp(i) = wall_bot
                LN_SUP_LNFRI.xp(i) = LN_SUP_FRICTION.xp(i)
                LN_SUP_LNFRI.yp(i) = LN_SUP_FRICTION.yp(i)
                Dim SoiL As Soil = New Soil(False)
                Dim BoreHole As Boring = DS.BoringAtX(LN_SUP_FRICTION.xp(i), MyN, MySoils, P3.Borings, P3, False)
                SoiL = SoilAt_XYZ(MyN, LN_SUP_FRICTION.xp(i), LN_SUP_FRICTION.yp(i), ST, BoreHole, DS.MyWall(Windex), MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                ' Friction is converted to radians and cohesion scaled by ConvC; i and j values
                ' are equal because both come from one soil point.
                LN_SUP_LNFRI.fri(i) = SoiL.FR * Math.PI / 180
                LN_SUP_LNFRI.frj(i) = LN_SUP_LNFRI.fri(i)
                LN_SUP_LNFRI.ci(i) = SoiL.c * DS.ProjectInfo.ConvC
                LN_SUP_LNFRI.cj(i) = LN_SUP_LNFRI.ci(i)
                LN_SUP_LNFRI.SoilType(i) = SoiL.SoilType
                Dim Nailed_soE As Soil = New Soil(False)
                Nailed_soE = SoilAt_XYZ(MyN, LN_SUP_FRICTION.xp(i), LN_SUP_FRICTION.yp(i) - 0.01, ST, BoreHole, DS.MyWall(Windex), _
                                            MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3, 0)
                LN_SUP_FRICTION.fri(i) = Nailed_soE.FR * Math.PI / 180
                LN_SUP_FRICTION.frj(i) = LN_SUP_FRICTION.fri(i)
                LN_SUP_FRICTION.ci(i) = Nailed_soE.c * DS.ProjectInfo.ConvC
                LN_SUP_FRICTION.cj(i) = LN_SUP_FRICTION.ci(i)
                LN_SUP_FRICTION.SoilType(i) = Nailed_soE.SoilType
                LN_SUP_FRICTION.Kx(i) = Nailed_soE.Kx
                LN_SUP_FRICTION.gd(i) = Nailed_soE.gd
                LN_SUP_FRICTION.gt(i) = Nailed_soE.gt
                Dim ELA = Water_EL(MyN, GWT, LN_SUP_FRICTION.xp(i), DS.MyWall(Windex).X, DS.Staging(0).S(MyN))
                LN_SUP_FRICTION.up(i, MyN) = Water_UatXYZ(MyN, GWT, DS.MyWall(Windex), ST, ST, LN_SUP_FRICTION.xp(i), LN_SUP_FRICTION.yp(i), 0, DS.ProjectInfo.UnitSystem, _
                                                          DS.ProjectInfo, DS, Wres, P3)
                ' Vertical stress at the base node, later combined with qy for frictional
                ' resistance.
                LN_SUP_FRICTION.sve(i, MyN) = SVE_QUICK(MyN, LN_SUP_FRICTION.xp(i), LN_SUP_FRICTION.yp(i), BoreHole, MySoils, DS, True, tempUserCode, P3)
            Next i
            'set the angle an(i)
            ArraySetVal(LN_SUP_FRICTION.IsAtBot, -1)  'Mesh size makes mess on the bottom initially
            Dim Vneghorizontal = 0.0#
            Dim SlopeAdverseForce = 0.0#
            ' Earthquake only: a polyline along the back line and base is built and sliced to get
            ' the seismic force on the soil mass and the base-shear change from vertical
            ' acceleration.
            If EarthquakeForce <> 0 Then
                'calculate the sliding surface and resist the soil mass to the sliding direction...
                'calculate eq force in direction of sliding surface and parallel...for the sliding mass.
                Dim SS As SlidingSurface = New SlidingSurface
                Dim StratDim As SurfaceLine = New SurfaceLine
                Dim r As Integer = -1
                ' Active side: back-line points are added only where x strictly increases; the
                ' last one is then dropped to base elevation and the far base end appended.
                If DR_SIDE <= 0 Then
                    StratDim.AddPoint(LN.xp(0), LN.yp(0))
                    r += 1
                    For i = 1 To LN.xp.GetUpperBound(0)
                        If LN.xp(i) > StratDim.PT(r).x Then
                            r += 1
                            StratDim.AddPoint(LN.xp(i), LN.yp(i))
                        End If
                    Next
                    r = StratDim.PT.GetUpperBound(0)
                    StratDim.PT(r).y = LN_SUP_FRICTION.yp(0)
                    StratDim.AddPoint(Math.Max(LN_SUP_FRICTION.xp(0), LN_SUP_FRICTION.xp(np)), LN_SUP_FRICTION.yp(0))
                Else
                    ' Passive side: the polyline starts with both base ends at base elevation,
                    ' then back-line nodes from the second last backward are appended where x
                    ' exceeds the current last point.
                    ReDim StratDim.PT(1)
                    StratDim.PT(0).x = Math.Min(LN_SUP_FRICTION.xp(0), LN_SUP_FRICTION.xp(np))
                    StratDim.PT(1).x = Math.Max(LN_SUP_FRICTION.xp(0), LN_SUP_FRICTION.xp(np))
                    StratDim.PT(0).y = LN_SUP_FRICTION.yp(0)
                    StratDim.PT(1).y = LN_SUP_FRICTION.yp(0)
                    r = 1
                    For i = LN.xp.GetUpperBound(0) - 1 To 0 Step -1
                        If LN.xp(i) > StratDim.PT(r).x Then
                            r += 1
                            StratDim.AddPoint(LN.xp(i), LN.yp(i))
                        End If
                    Next
                End If
                Dim RightSideCrest As SlopePoint = Nothing
                Dim ground_surface_elevation_x() As Double, ground_surface_elevation_y() As Double
                Call SlidingSurface.SetGroundSurfaceArray(MyN, DS, ground_surface_elevation_x, ground_surface_elevation_y, True)
                Dim DS_BH_SECTION_COPY As Boring = New Boring(False, False)
                ' Slices are set up on a copy of the section's boring.
                Project3D.Borings(DS.BoringIndex).CopyTo(DS_BH_SECTION_COPY, False, False)
                SS.SetSlicesCustomLimits(MyN, DR_SIDE, DS, DS_BH_SECTION_COPY, MySoils, DS.SlopeSR(0), RightSideCrest, 5.0#,
                                         Windex, tempUserCode, False, ground_surface_elevation_x, ground_surface_elevation_y, DS.UseCustomLineMode,
                                         StratDim, False, False, 0.5, True, P3, False)
                Dim soilmass_horizontal_seismic_force As Double = SS.SumSliceHorizontalSeismicForce
                Dim V_horizontal_in_base_line = SS.SumSliceSeismicBaseShearChangeOnFrictionHorizontal
                MyXML.Add_SimpleEqual("F", "h.eq.mass.sls", Math.Round(soilmass_horizontal_seismic_force, ROUND_LIM), " soil mass horizontal acceleration")
                MyXML.Add_SimpleEqual("t", "h.red.eq.mass.sls", Math.Round(V_horizontal_in_base_line, ROUND_LIM), " reduction in base friction due to vertical EQ acceleration")
                ' Both seismic slice sums are scaled by the EQ load factor. The mass force is
                ' added to the drive here, and the base-shear term is added to the resistance
                ' after the sliding factor is applied.
                SlopeAdverseForce = soilmass_horizontal_seismic_force * tempUserCode.S(0).F_EQ
                Vneghorizontal = V_horizontal_in_base_line * tempUserCode.S(0).F_EQ
                MyXML.Add_TwoParameterMultiply("F", "h.eq.mass", "LF", "EQ", "F", "h.eq.mass.sls", Math.Round(SlopeAdverseForce, ROUND_LIM), MyI.UnitWL)
                MyXML.Add_TwoParameterMultiply("t", "h.red.eq.mass", "LF", "EQ", "t", "h.red.eq.mass.sls", Math.Round(Vneghorizontal, ROUND_LIM), MyI.UnitWL)
                Fcurr += SlopeAdverseForce
                MyXML.Add_TwoParameterAdd(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "F", "h.eq.mass", Math.Round(Fcurr, ROUND_LIM), MyI.UnitWL)
            End If
            ' Each line load active at this stage adds its factored Px to the drive if it sits on
            ' this wall, or if its point falls within the MSE lines.
            If DS.LineLoads.Count > 0 Then
                For SupportIndex = 0 To DS.LineLoads.Count - 1
                    If DS.LineLoads(SupportIndex).IsActive(MyN) Then
                        If DS.LineLoads(SupportIndex).IsOnWall And DS.LineLoads(SupportIndex).WallIndex = Windex Then
                            Fcurr += LoadFactor_LineLoad(MyN, DS.LineLoads(SupportIndex), SupportIndex, DS, ST, tempUserCode, SoilCase1, Nothing, DR_SIDE, UseStandardFactorB, StandardFactor, vbTab) * DS.LineLoads(SupportIndex).Px(MyN)
                            MyXML.Add_ThreeParameterMerge(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "", "+", "", "LF", "load", "", "", CStr(Math.Round(DS.LineLoads(SupportIndex).Px(MyN), ROUND_LIM)), "", "", "", Math.Round(Fcurr, ROUND_LIM), " from line load on wall " & DS.LineLoads(SupportIndex).name)
                        ElseIf PointIsWithinMSElines(DS.LineLoads(SupportIndex).X, DS.LineLoads(SupportIndex).Z(MyN), LN, LN_SUP_FRICTION, ST, DR_SIDE) Then
                            Fcurr += LoadFactor_LineLoad(MyN, DS.LineLoads(SupportIndex), SupportIndex, DS, ST, tempUserCode, SoilCase1, Nothing, DR_SIDE, UseStandardFactorB, StandardFactor, vbTab) * DS.LineLoads(SupportIndex).Px(MyN)
                            MyXML.Add_ThreeParameterMerge(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", "", "+", "", "LF", "load", "", "", CStr(Math.Round(DS.LineLoads(SupportIndex).Px(MyN), ROUND_LIM)), "", "", "", Math.Round(Fcurr, ROUND_LIM), " from line load within MSE " & DS.LineLoads(SupportIndex).name)
                        End If
                    End If
                Next
            End If
            ' Surcharges are passed onto both lines to fill qy and QLy, which the base resistance
            ' loop reads.
            Call MSE_PassSurchargesToRTline(LN, MyN, ST, DS.MyWall(Windex), DS, P3, 1, Wres, Windex, GWT, MySoils, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, False, DR_SIDE, False)
            Call MSE_PassSurchargesToRTline(LN_SUP_FRICTION, MyN, ST, DS.MyWall(Windex), DS, P3, 1, Wres, Windex, GWT, MySoils, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, False, DR_SIDE, False)
            Dim v As Double = 0
            Dim bf As Double = 0  'base resistance
            ' Node 0 contributes only its line-load friction, since cohesion and stress terms need
            ' a segment.
            bf += LN_SUP_FRICTION.QLy(0, MyN) * Math.Tan(LN_SUP_FRICTION.frj(0))
            'base resistance soil friction if QLy !
            For i = 1 To LN_SUP_FRICTION.np
                ' For each segment, cohesion and friction from clipped σv + qy are both integrated
                ' by trapezoid for the two soil sets, and the smaller sum is kept. For example, dL
                ' = 1, c = 5, tanφ = 0.5 and stresses 40 and 60 give 5 + 25 = 30; a twin with 4 +
                ' 20 = 24 makes 24 count.
                Dim dL = Math.Abs(LN_SUP_FRICTION.xp(i) - LN_SUP_FRICTION.xp(i - 1))
                Dim ccb = dL * 0.5 * (LN_SUP_FRICTION.cj(i - 1) + LN_SUP_FRICTION.ci(i))
                Dim ccbLN = dL * 0.5 * (LN_SUP_LNFRI.cj(i - 1) + LN_SUP_LNFRI.ci(i))
                'PART from effective stress
                Dim yud = 0.5 * dL * (Math.Tan(LN_SUP_FRICTION.frj(i - 1)) * Math.Max(LN_SUP_FRICTION.sve(i - 1, MyN) + LN_SUP_FRICTION.qy(i - 1, MyN), 0) + _
                                      Math.Tan(LN_SUP_FRICTION.fri(i)) * Math.Max(LN_SUP_FRICTION.sve(i, MyN) + LN_SUP_FRICTION.qy(i, MyN), 0))
                Dim yudLN = 0.5 * dL * (Math.Tan(LN_SUP_LNFRI.frj(i - 1)) * Math.Max(LN_SUP_FRICTION.sve(i - 1, MyN) + LN_SUP_FRICTION.qy(i - 1, MyN), 0) + _
                                      Math.Tan(LN_SUP_LNFRI.fri(i)) * Math.Max(LN_SUP_FRICTION.sve(i, MyN) + LN_SUP_FRICTION.qy(i, MyN), 0))
                bf += Math.Min(ccb + yud, ccbLN + yudLN)
                ' Line-load friction uses the smaller friction angle of the two soil sets at the
                ' node.
                bf += LN_SUP_FRICTION.QLy(i, MyN) * Math.Tan(Math.Min(LN_SUP_FRICTION.fri(i), LN_SUP_LNFRI.fri(i)))
                ' The total normal base reaction is trapezoid-integrated and only reported.
                v += dL * (Math.Max(LN_SUP_FRICTION.sve(i - 1, MyN) + LN_SUP_FRICTION.qy(i - 1, MyN), 0) + Math.Max(LN_SUP_FRICTION.sve(i, MyN) + LN_SUP_FRICTION.qy(i, MyN), 0)) * 0.5
                If LN_SUP_FRICTION.QLy(i, MyN) <> 0 Then
                    MyXML.Add_SimpleEqual("Base resistance increase due to line load Q", "ly", CStr(Math.Round(LN_SUP_FRICTION.QLy(i, MyN), ROUND_LIM + 1)), MyI.UnitWL & " at x=" & CStr(Math.Round(LN_SUP_FRICTION.xp(i), 3)))
                End If
            Next
            Dim b As Double
            ' A plain average over the stored radian angles, reported in degrees.
            b = Array_FindAverage(LN_SUP_FRICTION.fri)
            b = DEG(b)
            MyXML.Add_SimpleEqual(GREEK_PHI, "ave.base", Math.Round(b, 3), " deg, average base friction angle")
            MyXML.Add_SimpleEqual("N", "base", Math.Round(v, ROUND_LIM), MyI.UnitWL & " total vertical base reaction")
            ' After the base loop, qy is negated on both lines, so the lines stored in Wres carry
            ' the negated values.
            ArrayDouble_Multiply(LN.qy, -1)
            ArrayDouble_Multiply(LN_SUP_FRICTION.qy, -1)
            ' Resistance is divided by the code sliding factor, e.g. 150 with 1.5 gives 100; the
            ' seismic and support terms added afterwards are not divided.
            bf = bf * 1 / tempUserCode.S(0).F_Sliding
            MyXML.Add_SimpleEqual("FS", "sliding", Math.Round(tempUserCode.S(0).F_Sliding, 3), " factor on sliding resistance per code")
            MyXML.Add_FractionSimple("t", "base", "", "t", "base", "", "", "FS", "sliding", "", "", Math.Round(bf, ROUND_LIM), MyI.UnitWL & " ")
            bf += Vneghorizontal
            If Vneghorizontal <> 0 Then MyXML.Add_TwoParameterAdd("t", "base", "t", "base", "t", "h.red.eq.mass", Math.Round(bf, ROUND_LIM), MyI.UnitWL & " adjusted for vertical eq. base shear")
            Dim SupportList As List(Of Integer) = New List(Of Integer)
            LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S.Clear()
            LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S.Add(WallResults.ColumnIndex.CPI_support)
            ' A second search, now on the support column, lists supports whose soil-block
            ' resisting force is added to the resistance one by one.
            SupportList = DS.ReturnSupportList(Windex, LIST_OF_WALL_SIDE_COLUMN_INDEX_CPI_S, MyN, True, True, DR_SIDE)
            If SupportList IsNot Nothing AndAlso SupportList.Count > 0 Then
                'We have a support here...
                For Each SUPPORT_INDEX In SupportList
                    Dim HResistingForce As Double = MSE_SoilMassBlock_ResistingForce(DS.Supports(SUPPORT_INDEX), LN, LN_SUP_FRICTION, MyN, DS, Windex, ST, DR_SIDE, MySoils, tempUserCode, EQ_MavM, P3, True, ST.GravityWallSupportMoments)
                    MyXML.Add_SimpleEqual("F", "h.res.sup." & CStr(SUPPORT_INDEX), Math.Round(HResistingForce, ROUND_LIM), " resisting horizontal support force (tieback etc.)")
                    bf += HResistingForce
                Next
                MyXML.Add_TwoParameterAdd("t", "base", "t", "base", GREEK_Sigma_CAP & ".F", "h.res.sup", Math.Round(bf, ROUND_LIM), MyI.UnitWL & " ")
            End If
            'Additional drive per notes:
            Dim Driving_Footing_Load As Double
            ' The footing drive enters as an absolute value whatever its sign.
            Driving_Footing_Load = MSE_FootingLoadFxComponentsWithin(LN, LN_SUP_FRICTION, DS, MyN, P3.Footings, DR_SIDE, ST, P3, Wres, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor)
            Fcurr += Math.Abs(Driving_Footing_Load)
            If Driving_Footing_Load <> 0 Then
                MyXML.Add_SimpleEqual(GREEK_Sigma_CAP & ".F", "h.footings", Math.Round(Driving_Footing_Load, ROUND_LIM), " total horizontal footing load within MSE mass")
                MyXML.Add_TwoParameterAdd(GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "x", GREEK_Sigma_CAP & ".F", "h.footings", Math.Round(Fcurr, ROUND_LIM), MyI.UnitWL)
            End If
            Dim SF_Mse As Double = 0
            ' SF = resistance / |drive|, e.g. 210 / 175 = 1.2. The lines are recorded in Wres only
            ' here; a zero drive returns 0.
            If Fcurr <> 0 Then
                SF_Mse = bf / Math.Abs(Fcurr)
                MyXML.Add_FractionSimple("FS", "mse.sliding", "", "t", "base", "", "", GREEK_Sigma_CAP & ".F", "x", "", "", Math.Round(SF_Mse, 3), " MSE mass sliding safety factor")
                Wres.MSE_HasLines.Add(MyN)
                Wres.MSE_BackLine.Add(LN)
                Wres.MSE_BaseLine.Add(LN_SUP_FRICTION)
            Else
                MyXML.Add_SimpleText("Total horizontal driving force is zero, safety factor cannot be computed")
            End If
            Return SF_Mse
        End Function
    End Class
End Module
