' Decides whether the ground surface beside a wall is sloped enough at a stage to need a wedge
' solution, and hands the work to the wedge solver chosen by the stage's WedgeSettings. The slope
' tests walk the stage surface polylines: SurfaceR for side 1, with its first point as the
' reference elevation, and SurfaceL for side -1, with its last point as the reference. They
' compare segments against a horizontal reach or a line started at the wall tip through
' Mod_Math.LinesIntersect. Active solutions all pass through CalculateWedgeAnalysisActive, which
' both the slope check and the surcharge routine call. The surcharge routine runs that dispatcher
' twice, on copied stage and wall objects, with and without vertical surcharges, and combines the
' two results into myW. SetActBelowExcNYCDEP separately recomputes active spring stresses below
' the excavation with a Coulomb coefficient.
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Recomputes Sa for the springs on one side, from the excavation node down to node Nd, and
    ''' then calls Drive_Ka_BelowSubgrade. DR_SIDE &lt;= 0 updates the left springs using SvR, and
    ''' any positive DR_SIDE updates the right springs using SvL.
    ''' </summary>
    Public Sub SetActBelowExcNYCDEP(ByRef MyW As MOD_WallResults.WallResults, ByRef MyN As Integer, ByRef AlphaSUR As Double, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef MyWinst As MOD_WallResults.WallInstance)
        'EXCAVTION BASE elev 
        Dim Iex1 As Integer = Find_iExc(MyW, ST)

        ' A non-positive excavation index stops the routine before any spring is touched, so
        ' Drive_Ka_BelowSubgrade is also skipped.
        If Iex1 <= 0 Then Exit Sub

        Const PIOV2 As Double = Math.PI / 2
        ' The wall angle starts at 90 degrees in radians for a vertical wall, and an inclined wall
        ' tilts the two sides oppositely. For example, BetaWall = 10 gives 100 degrees (about
        ' 1.745 rad) for the left-spring case and 80 degrees (about 1.396 rad) for the right.
        Dim BetaRankine As Double = PIOV2
        Dim BetaRankine_Right As Double = PIOV2
        If MyWinst.WallIsInclined = True Then
            BetaRankine = BetaRankine + MyWinst.BetaWall * Math.PI / 180
            BetaRankine_Right = BetaRankine_Right - MyWinst.BetaWall * Math.PI / 180
        End If


        If DR_SIDE <= 0 Then
            For J = Iex1 To MyW.Nd
                SetSpringSactOnly(MyN, MyW.SpLI(J), MyW.SvR(J, MyN), BetaRankine, AlphaSUR, 0)
                SetSpringSactOnly(MyN, MyW.SpLJ(J), MyW.SvR(J, MyN), BetaRankine, AlphaSUR, 0)
            Next
        Else
            For J = Iex1 To MyW.Nd
                SetSpringSactOnly(MyN, MyW.SpRI(J), MyW.SvL(J, MyN), BetaRankine_Right, AlphaSUR, 0)
                SetSpringSactOnly(MyN, MyW.SpRJ(J), MyW.SvL(J, MyN), BetaRankine_Right, AlphaSUR, 0)
            Next
        End If
        Drive_Ka_BelowSubgrade(MyN, DR_SIDE, MyW)
    End Sub


    ''' <summary>
    ''' Sa = Ka*sv - 2*c*sqrt(Ka*(1+aKaC)), clipped at zero. For example, Ka = 0.33, sv = 1000, c =
    ''' 200 and aKaC = 0 give 330 - 400*0.5745 = 100.2, while c = 400 gives a negative value that
    ''' becomes 0. Ka comes from the spring's friction value for stage MyN.
    ''' </summary>
    Public Sub SetSpringSactOnly(ByRef MyN As Integer, ByRef SPR As MOD_SoilSpringDeepEX.SoilSpring, ByRef sv As Double, ByRef BETAW As Double, ByRef AlphaSur As Double, ByRef aKaC As Double)
        Dim active_ka As Double = MODsoils.Coulomb_Ka(SPR.Fr(MyN), BETAW, AlphaSur, 0, True, True)
        SPR.Sa(MyN) = active_ka * sv - 2 * SPR.c(MyN) * (active_ka * (1 + aKaC)) ^ 0.5
        SPR.Sa(MyN) = Math.Max(0, SPR.Sa(MyN))
    End Sub



    ''' <summary>
    ''' Runs a passive wedge solution on the resisting side when the surface there is judged sloped,
    ''' when UseSingleResistingAngle is False, or when RES_Use3D is set. PP is local, so this
    ''' routine returns nothing; any lasting effect comes from what the called solvers write.
    ''' </summary>
    Public Sub Check_Slope_Passive_Solution(ByVal MyN As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByVal Amult As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByVal R_Side As Integer, i_Exc1 As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef UseCustomLineMode As Boolean, ByRef TXT_UP As TextBox,
                                              ByRef MyFRM As FormMainNew,
                                                    ByRef OptShowInFRM As Boolean, ByRef MyWi As MOD_WallResults.WallInstance,
                                                    ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal Windex As Integer, Optional UseSingleResistingAngle As Boolean = True)

        ' Embedded height below the excavation. For example, EL(i_Exc1) = -10 and EL(Nd) = -30
        ' give HEXC = 20, so Amult = 2 searches the surface out to 40 from the wall face.
        Dim HEXC As Double = myW.RES.EL(i_Exc1) - myW.RES.EL(myW.Nd)

        Dim ZSLOPE_FOUND As Boolean = False
        Dim Yo As Double
        Dim NNS As Integer
        Dim PP() As Double

        ' Skips the geometry test entirely and forces the wedge path.
        If UseSingleResistingAngle = False Then
            ZSLOPE_FOUND = True
            GoTo ProcessWedge
        End If


        ' Right side: a reference surface at or below the wall tip (Top - L) means no slope.
        ' Otherwise any point with a different elevation whose horizontal offset from the wall's
        ' right face (X + W) is at most Amult*HEXC counts as a slope. Points left of the face have
        ' a negative offset, so they also pass the test.
        If R_Side = 1 Then
            Yo = MyST.SurfaceR(0).Y
            If Yo <= MyWi.Top - MyWi.L Then
                ZSLOPE_FOUND = False
            Else
                NNS = MyST.SurfaceR.GetUpperBound(0)
                For i As Integer = 0 To NNS
                    If MyST.SurfaceR(i).X - MyWi.X - MyWi.W <= Amult * HEXC And MyST.SurfaceR(i).Y <> Yo Then
                        ZSLOPE_FOUND = True
                    End If
                Next
            End If
        End If
        ' Left side mirrors the right side. The reference is the last surface point, distances are
        ' measured from MyWi.X, and the tip elevation comes from myW.RES instead of MyWi.
        If R_Side = -1 Then
            NNS = MyST.SurfaceL.GetUpperBound(0)
            Yo = MyST.SurfaceL(NNS).Y
            If Yo <= myW.RES.Top - myW.RES.L Then
                ZSLOPE_FOUND = False
            Else
                For i As Integer = NNS To 0 Step -1
                    If MyWi.X - MyST.SurfaceL(i).X <= Amult * HEXC And MyST.SurfaceL(i).Y <> Yo Then
                        ZSLOPE_FOUND = True
                    End If
                Next
            End If
        End If

ProcessWedge:
        ' A 3D resisting analysis always uses the wedge path, whichever route reached this label.
        If MyST.RES_Use3D = True Then ZSLOPE_FOUND = True

        ReDim PP(myW.Nd)
        If ZSLOPE_FOUND = True Then

            ' 3D analysis or analysis type 1 goes to the PassiveCFS force analysis. Is3D is
            ' assigned before the ShapeType checks, so ShapeType 2 always ends up as 2D, and
            ' ShapeType 1 takes its 3D width from the excavation length.
            If MyST.RES_Use3D = True OrElse MyST.WedgeSettings.WedgeAnalysisType = 1 Then
                MyST.PassiveCFS.Is3D = MyST.RES_Use3D
                If DS.ShapeType = 2 Then MyST.PassiveCFS.Is3D = False
                If DS.ShapeType = 1 Then MyST.PassiveCFS.Width3D = DS.ExcavationLength
                With MyST.PassiveCFS
                    .AnalyzeWallThrustsPassive(MyN, myW, R_Side, MyST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_UP, MyFRM, True, OptShowInFRM, MyST.EQ_Use, P3, Windex)
                End With
            Else

                ' In this branch only type 0 does anything, because type 1 was handled above. Any
                ' other analysis type leaves the passive side untouched.
                Select Case MyST.WedgeSettings.WedgeAnalysisType
                    Case 0

                        ' UseWedgeOptimization selects the solver, and the same flag is also
                        ' passed into whichever solver runs.
                        If MyST.WedgeSettings.UseWedgeOptimization = False Then
                            Calculate_PassiveP_Slope_Wall(MyN, R_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, PP, MyU, MySoils,
                                    tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization, UseCustomLineMode, MyWi, P3)
                        Else
                            Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt(MyN, R_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, PP, MyU, MySoils,
                                    tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization, UseCustomLineMode, MyWi, P3)
                        End If
                End Select
            End If

        End If
    End Sub


    ''' <summary>
    ''' Returns True only when CalculateWedgeAnalysisActive was run, without surcharges. A slope is
    ''' found from the surface geometry, or Wedge_ForceACT forces it regardless of geometry.
    ''' </summary>
    Public Function Check_Slope_Active_Solution(ByVal MyN As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByVal Amult As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByVal DR_Side As Integer, i_Exc1 As Integer, ByRef MyU As Integer,
 ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean,
                                                      ByRef MyFRM As FormMainNew, ByRef OptShowInFRM As Boolean, ByRef OptAllow3D As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer)

        Dim WALL_TOP As Double = myW.RES.EL(0)
        Dim EXC_DEPTH As Double = myW.RES.EL(i_Exc1)
        Dim ZSLOPE_FOUND As Boolean = False

        '      CHECK FOR SLOPE CONDITIONS
        Dim Yo As Double
        Dim NNS As Integer
        Dim i As Integer
        Dim Xo As Double, Xf As Double, Yf As Double
        Dim X3 As Double, X4 As Double, Y3 As Double, Y4 As Double
        Dim Misc As Double

        Dim DeltaX As Double
        Dim SearchStep As Double
        Dim b_INTERSECT As Boolean = False


        If DR_Side = 1 Then
            Yo = MyST.SurfaceR(0).Y

            NNS = MyST.SurfaceR.GetUpperBound(0)
            DeltaX = myW.RES.x + Winst.W
            ' The start point (DeltaX, Yf) sits at the wall's right face and tip elevation.
            ' SearchStep is 1/Amult here (0.5 for Amult = 2), and the left side uses the negated
            ' value.
            SearchStep = (1 / Amult)
            Yf = myW.RES.EL(myW.Nd)

            ' A surface at or below the wall tip leaves only Wedge_ForceACT able to trigger the
            ' wedge.
            If Yo <= myW.RES.Top - myW.RES.L Then
                ZSLOPE_FOUND = False
                GoTo GET_PASSIVE
            End If

            For i = 0 To NNS - 1
                X3 = MyST.SurfaceR(i).X
                X4 = MyST.SurfaceR(i + 1).X
                Y3 = MyST.SurfaceR(i).Y
                Y4 = MyST.SurfaceR(i + 1).Y

                b_INTERSECT = Mod_Math.LinesIntersect(DeltaX, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)

                ' A segment counts only if at least one of its ends differs from the reference
                ' elevation Yo. Level segments at the reference elevation never trigger.
                If Y3 <> Yo Or Y4 <> Yo Then
                    If b_INTERSECT = True Then
                        ZSLOPE_FOUND = True
                    ElseIf X3 <= DeltaX + myW.RES.L Then
                        ZSLOPE_FOUND = True
                    End If
                End If
            Next
            ' After the loop, b_INTERSECT holds only the last segment's result. When that is
            ' False, any segment with unequal end elevations anywhere on the surface marks a
            ' slope.
            If b_INTERSECT = False Then
                For i = 0 To NNS - 1
                    Y3 = MyST.SurfaceR(i).Y
                    Y4 = MyST.SurfaceR(i + 1).Y
                    If Y3 <> Y4 Then
                        ZSLOPE_FOUND = True
                        GoTo GET_PASSIVE
                    End If
                Next
            End If
        End If



        ' Left side uses only the intersection test from the wall's x position with slope
        ' -1/Amult. It has no distance fallback, and the same any-non-level-segment rule applies
        ' afterwards.
        If DR_Side = -1 Then
            NNS = MyST.SurfaceL.GetUpperBound(0)
            Yo = MyST.SurfaceL(NNS).Y
            If Yo <= myW.RES.Top - myW.RES.L Then
                ZSLOPE_FOUND = False
            Else

                Xo = myW.RES.x
                Yf = myW.RES.EL(myW.Nd)
                SearchStep = -1 / Amult
                For i = 0 To NNS - 1
                    X3 = MyST.SurfaceL(i).X
                    X4 = MyST.SurfaceL(i + 1).X
                    Y3 = MyST.SurfaceL(i).Y
                    Y4 = MyST.SurfaceL(i + 1).Y

                    b_INTERSECT = Mod_Math.LinesIntersect(Xo, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)

                    If Y3 <> Yo Or Y4 <> Yo Then
                        If b_INTERSECT = True Then
                            ZSLOPE_FOUND = True
                        End If
                    End If
                Next

                If b_INTERSECT = False Then
                    For i = 0 To NNS - 1
                        Y3 = MyST.SurfaceL(i).Y
                        Y4 = MyST.SurfaceL(i + 1).Y
                        If Y3 <> Y4 Then
                            ZSLOPE_FOUND = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
GET_PASSIVE:
        ' Wedge_ForceACT overrides every geometric test above.
        If MyST.WedgeSettings.Wedge_ForceACT = True Then ZSLOPE_FOUND = True


        ' PP has Nd+1 entries and stays local. Both surcharge flags are passed as False, so this
        ' path never includes surcharges.
        Dim PP(myW.Nd) As Double, Calculated As Boolean = False
        If ZSLOPE_FOUND = True Then
            CalculateWedgeAnalysisActive(MyN, myW, GWT, Amult, MyST, MySTF, DR_Side, i_Exc1, MyU, MySoils,
                    tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, OptShowInFRM, OptAllow3D, Winst, MyScratch, P3, Windex, PP, False, False)
            Calculated = True
        End If

        Return Calculated

    End Function


    ''' <summary>
    ''' UseDistributionAngleActive takes precedence over WedgeAnalysisType. Under type 0,
    ''' CulmansApproach 0, 1 and 2 select three different solvers, and only approaches 0 and 2
    ''' receive the surcharge flags. Type 1 uses the ActiveCFS thrust analysis, and any other type
    ''' does nothing.
    ''' </summary>
    Public Sub CalculateWedgeAnalysisActive(ByVal MyN As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByVal Amult As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage, ByVal DR_Side As Integer, i_Exc1 As Integer, ByRef MyU As Integer,
                             ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean,
                                              ByRef MyFRM As FormMainNew, ByRef OptShowInFRM As Boolean, ByRef OptAllow3D As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer, ByRef pp() As Double,
                                             ByVal IncludeSurchargesY As Boolean, ByVal IncludeSurchargesX As Boolean)
        'this is for both Reaking and Culmans
        If MyST.WedgeSettings.UseDistributionAngleActive = True Then
            With MyST.ActiveCFS
                .CheckSlopeActive_VerticalStressKaApproach(MyN, DR_Side, myW, GWT, MyST, P3.Borings(DS.BoringIndex), MySoils, tempUserCode, 0,
                                        DS, Winst, P3)
            End With
        Else
            Select Case MyST.WedgeSettings.WedgeAnalysisType
                Case 0
                    Select Case MyST.WedgeSettings.CulmansApproach
                        Case 0

                            Calculate_ActiveP_Slope_Wall_WithActiveCFS(MyN, DR_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, pp, MyU, MySoils,
                                        tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization,
                                     TXT_Up, UseCustomLineMode, Winst, MyScratch, P3, 0, IncludeSurchargesY, IncludeSurchargesX, False)
                        Case 1

                            Calculate_ActiveP_Slope_Wall(MyN, DR_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, pp, MyU, MySoils,
                                        tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization,
                                     TXT_Up, UseCustomLineMode, Winst, MyScratch, P3)

                        Case 2

                            ' The optimization argument is fixed at False for this approach,
                            ' whatever UseWedgeOptimization holds.
                            Calculate_ActiveP_Slope_Wall_WithActiveCFS_NewtonRapson(MyN, DR_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, pp, MyU, MySoils,
                            tempUserCode, DS, False,
                                          TXT_Up, UseCustomLineMode, Winst, MyScratch, P3, 0, IncludeSurchargesY, IncludeSurchargesX, False)

                    End Select


                Case 1
                    ' The 3D flag is applied in order: Drive_Use3D first, then ShapeType 2 turns
                    ' it off, then OptAllow3D = False turns it off. The later checks therefore
                    ' always win, and Width3D changes only for ShapeType 1.
                    MyST.ActiveCFS.Is3D = MyST.Drive_Use3D
                    If DS.ShapeType = 2 Then MyST.ActiveCFS.Is3D = False
                    If DS.ShapeType = 1 Then MyST.ActiveCFS.Width3D = DS.ExcavationLength

                    If OptAllow3D = False Then MyST.ActiveCFS.Is3D = False
                    MyST.ActiveCFS.AnalyzeWallThrustsActive(MyN, myW, DR_Side, MyST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptShowInFRM, MyST.EQ_Use, True, MyScratch, False, P3, Windex)


            End Select

        End If
    End Sub

    ''' <summary>
    ''' Returns True when a non-level surface segment is detected near the wall, so True means
    ''' sloped. Unlike Check_Slope_Active_Solution, it has no wall-tip elevation check and no
    ''' Wedge_ForceACT override.
    ''' </summary>
    Public Function CheckIsLevel(ByRef MyST As MOD_StageClass.Stage, ByRef MyW As MOD_WallResults.WallResults, n_SIDE As Integer, ByVal Amult As Double, ByVal i_EXC1 As Integer) As Boolean
        Dim WALL_TOP As Double = MyW.RES.EL(0)
        Dim EXC_DEPTH As Double = MyW.RES.EL(i_EXC1)

        Dim ZSLOPE_FOUND As Boolean = False

        '      CHECK FOR SLOPE CONDITIONS
        Dim Yo As Double
        Dim NNS As Integer
        Dim i As Integer
        Dim Xo As Double, Xf As Double, Yf As Double
        Dim X3 As Double, X4 As Double, Y3 As Double, Y4 As Double
        Dim Misc As Double

        Dim DeltaX As Double
        Dim SearchStep As Double
        Dim b_INTERSECT As Boolean = False




        If n_SIDE = 1 Then
            Yo = MyST.SurfaceR(0).Y
            NNS = MyST.SurfaceR.GetUpperBound(0)
            DeltaX = MyW.RES.x + MyW.RES.x
            SearchStep = (1 / Amult)
            Yf = MyW.RES.EL(MyW.Nd)

            For i = 0 To NNS - 1
                X3 = MyST.SurfaceR(i).X
                X4 = MyST.SurfaceR(i + 1).X
                Y3 = MyST.SurfaceR(i).Y
                Y4 = MyST.SurfaceR(i + 1).Y


                b_INTERSECT = Mod_Math.LinesIntersect(DeltaX, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)
                If Y3 <> Yo Or Y4 <> Yo Then
                    If b_INTERSECT = True Then
                        ZSLOPE_FOUND = True
                    ElseIf (X3 <= DeltaX + MyW.RES.L + X4) <= DeltaX + MyW.RES.L Then
                        ZSLOPE_FOUND = True
                    End If
                End If
            Next
        End If


        If n_SIDE = -1 Then
            NNS = MyST.SurfaceL.GetUpperBound(0)
            Yo = MyST.SurfaceL(NNS).Y

            Xo = MyW.RES.x
            Yf = MyW.RES.EL(MyW.Nd)
            SearchStep = -1 / Amult
            For i = 0 To NNS - 1
                X3 = MyST.SurfaceL(i).X
                X4 = MyST.SurfaceL(i + 1).X
                Y3 = MyST.SurfaceL(i).Y
                Y4 = MyST.SurfaceL(i + 1).Y

                b_INTERSECT = Mod_Math.LinesIntersect(Xo, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)
                If Y3 <> Yo Or Y4 <> Yo Then
                    If b_INTERSECT = True Then
                        ZSLOPE_FOUND = True
                    End If
                End If
            Next
        End If

        ' Only the geometric tests decide the result, and nothing is calculated here.
        Return ZSLOPE_FOUND


    End Function

    ''' <summary>
    ''' Derives wall surcharges from the active wedge, with the behaviour set by
    ''' DS.OptUseDistributionSurchargeApproachLEM. Option 11 compares two active wedge runs, one
    ''' without and one with vertical surcharges, and passes both to
    ''' SetSurchargesFromSaDifferenceWithSmoothing.
    ''' </summary>
    Public Sub CalculateSurchargesFromWedgeSolution(ByRef WedgeIsCalculated As Boolean, ByVal MyN As Integer, ByRef myW As MOD_WallResults.WallResults, ByRef GWT As MODwater.GroundWaterStageData, ByVal Amult As Double, ByRef MyST As MOD_StageClass.Stage, ByRef MySTF As MOD_StageClass.Stage,
                                                    ByVal DR_Side As Integer, i_Exc1 As Integer, ByRef MyU As Integer, ByRef MySoils As List(Of MODsoils.Soil), ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSection.DesignSection, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean,
                                                      ByRef MyFRM As FormMainNew, ByRef OptShowInFRM As Boolean, ByRef OptAllow3D As Boolean, ByRef Winst As MOD_WallResults.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef Windex As Integer, ByVal AddSurcharges As Boolean)

        Dim WALL_TOP As Double = myW.RES.EL(0)
        Dim EXC_DEPTH As Double = myW.RES.EL(i_Exc1)
        Dim ZSLOPE_FOUND As Boolean = False
        Dim Yo As Double
        Dim NNS As Integer
        Dim i As Integer
        Dim Xo As Double, Xf As Double, Yf As Double
        Dim X3 As Double, X4 As Double, Y3 As Double, Y4 As Double
        Dim Misc As Double
        Dim DeltaX As Double
        Dim SearchStep As Double
        Dim b_INTERSECT As Boolean = False
        If DR_Side = 1 Then
            Yo = MyST.SurfaceR(0).Y
            NNS = MyST.SurfaceR.GetUpperBound(0)
            DeltaX = myW.RES.x + Winst.W
            SearchStep = (1 / Amult)
            Yf = myW.RES.EL(myW.Nd)

            ' A surface at or below the wall tip jumps to the end, so no surcharge is derived for
            ' this side.
            If Yo <= myW.RES.Top - myW.RES.L Then
                ZSLOPE_FOUND = False
                GoTo GET_ACTIVE
            End If

            For i = 0 To NNS - 1
                X3 = MyST.SurfaceR(i).X
                X4 = MyST.SurfaceR(i + 1).X
                Y3 = MyST.SurfaceR(i).Y
                Y4 = MyST.SurfaceR(i + 1).Y

                b_INTERSECT = Mod_Math.LinesIntersect(DeltaX, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)

                If Y3 <> Yo Or Y4 <> Yo Then
                    If b_INTERSECT = True Then
                        ZSLOPE_FOUND = True
                    ElseIf X3 <= DeltaX + myW.RES.L Then
                        ZSLOPE_FOUND = True
                    End If
                End If
            Next
        End If

        If DR_Side = -1 Then
            NNS = MyST.SurfaceL.GetUpperBound(0)
            Yo = MyST.SurfaceL(NNS).Y
            ' Same early exit for the left side, using the last surface point as the reference.
            If Yo <= myW.RES.Top - myW.RES.L Then
                ZSLOPE_FOUND = False
                GoTo GET_ACTIVE
            End If

            Xo = myW.RES.x
            Yf = myW.RES.EL(myW.Nd)
            SearchStep = -1 / Amult
            For i = 0 To NNS - 1
                X3 = MyST.SurfaceL(i).X
                X4 = MyST.SurfaceL(i + 1).X
                Y3 = MyST.SurfaceL(i).Y
                Y4 = MyST.SurfaceL(i + 1).Y

                b_INTERSECT = Mod_Math.LinesIntersect(Xo, Yf, SearchStep, X3, Y3, X4, Y4, Xf, Misc)
                If Y3 <> Yo Or Y4 <> Yo Then
                    If b_INTERSECT = True Then
                        ZSLOPE_FOUND = True
                    End If
                End If
            Next
        End If

        Dim PP(myW.GetNd) As Double

        ' The solvers receive a clone of the design section's boring rather than the project's own
        ' boring object.
        Dim MyB As MOD_BoringClass.Boring = P3.Borings(DS.BoringIndex).Clone(False, False)

        ' Options 9 and 10 call the same surcharge solver and differ only in the Boolean passed
        ' before Windex. Any value other than 9, 10 or 11 does nothing.
        Select Case DS.OptUseDistributionSurchargeApproachLEM

            Case 9

                Calculate_ActiveP_Slope_Wall_WithActiveCFS_NewtonRapson_AndSurcharge(MyN, DR_Side, myW, GWT, MyST, MySTF, MyB, False, PP, MyU, MySoils,
                            tempUserCode, DS, False,
                    TXT_Up, UseCustomLineMode, Winst, MyScratch, P3, 0, True, Windex)


            Case 10

                Calculate_ActiveP_Slope_Wall_WithActiveCFS_NewtonRapson_AndSurcharge(MyN, DR_Side, myW, GWT, MyST, MySTF, MyB, False, PP, MyU, MySoils,
                          tempUserCode, DS, False,
                  TXT_Up, UseCustomLineMode, Winst, MyScratch, P3, 0, False, Windex)

            Case 11

                ' Option 11 works on a copied stage with distribution-angle, pressure-rating and
                ' smoothing turned off and CulmansApproach set to 2. With those settings, a type 0
                ' analysis in CalculateWedgeAnalysisActive reaches the solver that accepts the
                ' surcharge flags.
                Dim MyWS As New MOD_WallResults.WallResults
                Dim MyST_NOSURCHARGEY As New MOD_StageClass.Stage

                MyST.Copy(MyST_NOSURCHARGEY, True, True, True, True)
                MyST_NOSURCHARGEY.WedgeSettings.UseDistributionAngleActive = False
                MyST_NOSURCHARGEY.WedgeSettings.CulmansApproach = 2
                MyST_NOSURCHARGEY.WedgeSettings.UsePressureRatingMethod = False
                MyST_NOSURCHARGEY.WedgeSettings.UseActivePressureSmoothing = False

                Dim DeltaP1(myW.GetNd) As Double, DELTAP2(myW.GetNd) As Double
                Dim MyW_NOSURCHARGE As New MOD_WallResults.WallResults
                myW.CopyTo(MyW_NOSURCHARGE, True, True, True, True)


                'CALCULATE THE WEDGE PROFILE USING NO SURCHARGES
                If WedgeIsCalculated = False Then
                    CalculateWedgeAnalysisActive(MyN, MyW_NOSURCHARGE, GWT, Amult, MyST_NOSURCHARGEY, MySTF, DR_Side, i_Exc1, MyU, MySoils,
                tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, OptShowInFRM, OptAllow3D, Winst, MyScratch, P3, Windex, DeltaP1, False, False)
                End If

                myW.CopyTo(MyWS, True, True, True, True)

                ' The stage is copied again with the same overrides before the second run. This
                ' keeps anything the first run left in MyST_NOSURCHARGEY out of the surcharged
                ' run.
                MyST.Copy(MyST_NOSURCHARGEY, True, True, True, True)
                MyST_NOSURCHARGEY.WedgeSettings.UseDistributionAngleActive = False
                MyST_NOSURCHARGEY.WedgeSettings.CulmansApproach = 2
                MyST_NOSURCHARGEY.WedgeSettings.UsePressureRatingMethod = False
                MyST_NOSURCHARGEY.WedgeSettings.UseActivePressureSmoothing = False

                ' The second run includes vertical surcharges (Y True, X False) and writes into
                ' MyWS, a fresh copy of myW.
                CalculateWedgeAnalysisActive(MyN, MyWS, GWT, Amult, MyST_NOSURCHARGEY, MySTF, DR_Side, i_Exc1, MyU, MySoils,
                        tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, OptShowInFRM, OptAllow3D, Winst, MyScratch, P3, Windex, DELTAP2, True, False)

                ' The two copies differ only in whether vertical surcharges were included. Both go
                ' to the smoothing routine, which writes into myW according to AddSurcharges and
                ' the project's unit system.
                SetSurchargesFromSaDifferenceWithSmoothing(MyW_NOSURCHARGE, MyWS, DR_Side, MyN, myW, AddSurcharges, DS.ProjectInfo.UnitSystem)

        End Select
' Target of both early exits, which skip the surcharge calculation.
GET_ACTIVE:
    End Sub
End Module
