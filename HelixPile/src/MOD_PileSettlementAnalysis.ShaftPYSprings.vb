' Builds the axial load-displacement spring curves (P against y) for the shaft segments of one
' pile's stress-point set, in compression and in tension, for helical and non-helical piles.
' SetPileAxialPYspringsForOpenSees is the entry point: it prepares the stress points, then calls
' the per-pile loops, and the loops call a per-segment builder for each spring. Each segment
' builder integrates the ultimate shaft friction between two adjacent stress points and uses it as
' the curve's capacity. The displacement ordinates then come from a soil shear-modulus settlement
' formula or an O'Neill-Reese side curve. Zero-capacity segments get a near-zero placeholder
' spring, and tension curves are negated by a -1 multiplier.
Imports HelixPile.Mod_Math
Imports HelixPile.MOD_PileSettlementAnalysis
Imports HelixPile.MOD_HPsoilMethods
Imports HelixPile.MOD_3D_Project
Imports HelixPile.MOD_HelicalPileResults
Imports HelixPile.MOD_DesignSection
Imports HelixPile.MODprojectInfo
Imports HelixPile.MODlimitEquilibriumMethodOfSlices
Imports HelixPile.MODsoils
Imports HelixPile.MOD_UserSpringCurves
Imports HelixPile.MOD_HelicalPileAnalysisSettings
Imports HelixPile.MOD_loadGroup
Imports HelixPile.MOD_Pile_DRILLED
Imports HelixPile.MOD_PileFins
Imports HelixPile.MOD_Helical
Partial Module MOD_PileSettlementAnalysis


    Partial Public Class PileAnalysisCalculator
        ''' <summary>
        ''' Builds the spring for the non-helical shaft segment between stress points i1 and i2 of
        ''' set MyN and writes it into PYshaft. The perimeter is the average of the non-helical
        ''' section perimeters found at each end. When OptCreateReverse is set, the result is a
        ''' curve mirrored through the first point, so it covers both load directions. The
        ''' parameters H and OptIsCylinder are not read here.
        ''' </summary>
        Public Sub SetPYshaftSpringNH(ByRef MyN As Integer,
                                 ByRef i1 As Integer,
                                 ByRef i2 As Integer,
                                 ByRef H As Helical_Anchor,
                                 ByRef DS1 As DesignSection,
                                 ByRef nDIV As Integer,
                                 ByRef PYshaft As PYresponse,
                                 ByRef OptCreateReverse As Boolean,
                                 ByRef OptIsCylinder As Boolean,
                                 ByRef yDIRmult As Integer,
                                 ByRef HP As Helical_Pile,
                                 ByRef HA As Helical_Analysis_Settings,
                                 ByRef HRES As HelicalPileResults)

        'FIND TOTAL STRESS POINT Qult
        Dim Qshaft As Double
        Dim Qshaft_INC As Double
        Dim PERI As Double
        Dim PeriFIN As Double
        Dim PER As Double
        Dim GG As Double
        Dim DS As Double
        Dim CC As Double
        Dim temPORsp As Double
        Dim IntegrationPERI As Double
        Dim IntegrationPER As Double
        Dim mPULTmult As Double = HA.Settlement_Shaft_EXP
        Dim mPlastic As Double = HA.Settlement_Shaft_RM
        Dim SpringType As Integer = 3 'shaft friction

        ' Takes the first HP.Li interval that contains the point's distance. If no interval
        ' matches, CURnhIND keeps its initial 0, so the first section's perimeter is used.
        Dim MyDist As Double = StressPointDistanceFromStart(i1, HRES.StressPoints(MyN))
        Dim i As Integer
        Dim CURnhIND As Integer
        For i = 1 To HP.Li.Count
            If HP.Li(i - 1).isWithIn(MyDist) Then
                CURnhIND = i - 1
                Exit For
            End If
        Next
        PERI = NonHelicalSections(HP.Li(CURnhIND).NonHelicalIndex).getPerimeter * DS1.ProjectInfo.ConvDX

        ' Same search for the lower end. If nothing matches here, CURnhIND keeps the index found
        ' for i1, so both ends share one perimeter.
        MyDist = StressPointDistanceFromStart(i2, HRES.StressPoints(MyN))
        For i = 1 To HP.Li.Count
            If HP.Li(i - 1).isWithIn(MyDist) Then
                CURnhIND = i - 1
                Exit For
            End If
        Next
        PERIFIN = NonHelicalSections(HP.Li(CURnhIND).NonHelicalIndex).getPerimeter * DS1.ProjectInfo.ConvDX

        ' Uses a simple average of the end perimeters: for example, 0.5 and 0.7 give 0.6, which is
        ' then used for the friction integration.
        PER = (PERI + PERIFIN) * 0.5
        Qshaft = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), i1, i2, PER, DS)

        If OptCreateReverse = False Then
            ' A segment with no integrated capacity gets a near-zero placeholder spring instead of
            ' a soil curve.
            If Qshaft <> 0 Then
                ' Fills the load ordinates of the curve up to Qshaft in nDIV steps. This must come
                ' first, because the curve builder reads PY.P's upper bound and values to compute
                ' each y.
                PassPtoPYresponse(PYshaft, Qshaft, nDIV, 0.99, False, 0, 1)
                ' Shear modulus from the layer's Young's modulus and Poisson ratio, G = E /
                ' (2(1+v)), evaluated at the lower point i2. For example, E = 30000 and v = 0.25
                ' give G = 12000.
                GG = MODsoils.SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i2), HRES.StressPoints(MyN).SVeff(i2), True) / (2 * (1 + HRES.StressPoints(MyN).SL(i2).v))
                ' Turns the converted end perimeter back into unconverted units by undoing the
                ' ConvDX factor.
                CC = PERIFIN / DS1.ProjectInfo.ConvDX
                ' The plate-diameter slot gets 1e-8, so the 0.25 × Dplate floor on the final
                ' displacement has practically no effect for this non-helical curve.
                SetPYresponse_ShaftFriction(PYshaft, GG, PER, CC, SpringType, Qshaft, DS, DS1.ProjectInfo, 0.00000001, mPULTmult, mPlastic, HRES.StressPoints(MyN).SL(i2).Model, HRES.StressPoints(MyN).SL(i2).UseStrainSoftening, HRES.StressPoints(MyN).SL(i2), CC, HA, HP)
            Else
                SetPYresponzeZeroSpring(PYshaft, PER)
            End If
            ' A yDIRmult of -1 (as the tension loops pass) flips the finished curve's sign through
            ' MultiplyPY. A value of 1 leaves it unchanged.
            If yDIRmult <> 1 Then
                MultiplyPY(PYshaft, yDIRmult, yDIRmult)
            End If
        Else
            ' The positive curve is built in a local PYresponse first. It is then copied into
            ' PYshaft in mirrored form, so the caller receives both branches in one array.
            Dim PYshaftPOS As PYresponse
            If Qshaft <> 0 Then
                PassPtoPYresponse(PYshaftPOS, Qshaft, nDIV, 0.99, False, 0, 1)
                GG = MODsoils.SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i2), HRES.StressPoints(MyN).SVeff(i2), True) / (2 * (1 + HRES.StressPoints(MyN).SL(i2).v))
                CC = PERIFIN / DS1.ProjectInfo.ConvDX
                SetPYresponse_ShaftFriction(PYshaftPOS, GG, PER, CC, SpringType, Qshaft, DS, DS1.ProjectInfo, HP.MyPlates(0).D, mPULTmult, mPlastic, HRES.StressPoints(0).SL(i2).Model, HRES.StressPoints(MyN).SL(i2).UseStrainSoftening, HRES.StressPoints(MyN).SL(i2), CC, HA, HP)
            Else
                SetPYresponzeZeroSpring(PYshaftPOS, PER)
            End If
            With PYshaftPOS
                ' With upper bound i3, the mirrored curve has 2·i3+1 points and point 0 appears
                ' only once. For example, points (0, a, b) with i3 = 2 become (-b, -a, 0, a, b) at
                ' indices 0 to 4.
                Dim i3 As Integer = .P.GetUpperBound(0)
                Dim nDim As Integer = 2 * i3
                Dim ipy As Integer = -1
                Dim i4 As Integer
                ' ReDim without Preserve drops whatever PYshaft held before, so the old curve is
                ' fully replaced.
                ReDim PYshaft.P(nDim)
                ReDim PYshaft.y(nDim)
                ' Negative branch: it walks the positive points from last down to index 1,
                ' negating both P and y, so loads rise from the most negative value toward the
                ' origin.
                For i4 = i3 To 1 Step -1
                    ipy = ipy + 1
                    PYshaft.P(ipy) = -PYshaftPOS.P(i4)
                    PYshaft.y(ipy) = -PYshaftPOS.y(i4)
                Next
                ' Positive branch: copies point 0 and onward unchanged after the negated points,
                ' so P stays in increasing order across the whole array.
                For i4 = 0 To i3
                    ipy = ipy + 1
                    PYshaft.P(ipy) = PYshaftPOS.P(i4)
                    PYshaft.y(ipy) = PYshaftPOS.y(i4)
                Next

            End With
        End If
    End Sub


    ''' <summary>
    ''' Builds the spring for a helical-pile shaft segment between stress points i1 and i2. It uses
    ''' grout/fin perimeters at both ends and optionally treats the segment as part of the soil
    ''' cylinder between plates. Its result paths, zero-spring fallback and mirroring match
    ''' SetPYshaftSpringNH. The plate-size floor here comes from the first plate's diameter.
    ''' </summary>
    Public Sub SetPYshaftSpring(ByRef MyN As Integer,
                                 ByRef i1 As Integer,
                                 ByRef i2 As Integer,
                                 ByRef H As Helical_Anchor,
                                 ByRef DS1 As DesignSection,
                                 ByRef nDIV As Integer,
                                 ByRef PYshaft As PYresponse,
                                 ByRef OptCreateReverse As Boolean,
                                 ByRef OptIsCylinder As Boolean,
                                 ByRef yDIRmult As Integer,
                                 ByRef HP As Helical_Pile,
                                 ByRef HA As Helical_Analysis_Settings,
                                 ByRef HRES As HelicalPileResults,
                                   ByVal MyFIN As PileFinConfiguration)

        'FIND TOTAL STRESS POINT Qult
        Dim Qshaft As Double
        Dim Qshaft_INC As Double
        Dim PERI As Double
        Dim PeriFIN As Double
        Dim PER As Double
        Dim GG As Double
        Dim DS As Double
        Dim CC As Double
        Dim temPORsp As Double
        Dim IntegrationPERI As Double
        Dim IntegrationPER As Double
        Dim mPULTmult As Double = HA.Settlement_Shaft_EXP
        Dim mPlastic As Double = HA.Settlement_Shaft_RM
        Dim SpringType As Integer = 3 'shaft friction

        ' When no fin configuration applies, Nothing is passed for it. Otherwise each end's
        ' perimeter is evaluated with the fin configuration.
        If MyFIN Is Nothing Then
            PERI = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i1, H, DS1, HP, Nothing)
            PeriFIN = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i2, H, DS1, HP, Nothing)
        Else
            PERI = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i1, H, DS1, HP, MyFIN)
            PeriFIN = Return_ShaftGroutPerimeterAtPoint(HRES.StressPoints(MyN), i2, H, DS1, HP, MyFIN)
        End If


        PER = (PERI + PeriFIN) * 0.5

        ' In cylinder mode the capacity comes from the cylinder friction integration, which does
        ' not take PER. PER is then replaced by the circumference at i2, π × D_Cylinder(i2) ×
        ' ConvDX; for example, D = 0.3 gives about 0.942 × ConvDX. This value is used only for the
        ' curve.
        If OptIsCylinder Then
            Qshaft = IntegrateStressPointsCylinderFriction(HRES.StressPoints(MyN), i1, i2, DS, DS1.ProjectInfo)
            Dim D_step As Double = HRES.StressPoints(MyN).D_Cylinder(i2)
            PER = Math.PI * D_step * DS1.ProjectInfo.ConvDX
        Else
            Qshaft = IntegrateStressPointsShaftFriction(HRES.StressPoints(MyN), i1, i2, PER, DS)
        End If

        If OptCreateReverse = False Then
            If Qshaft <> 0 Then
                PassPtoPYresponse(PYshaft, Qshaft, nDIV, 0.99, False, 0, 1)
                ' Here E is evaluated with the soil of the lower point i2 but the effective
                ' vertical stress of the upper point i1.
                GG = MODsoils.SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i2), HRES.StressPoints(MyN).SVeff(i1), True) / (2 * (1 + HRES.StressPoints(MyN).SL(i2).v))
                CC = PeriFIN / DS1.ProjectInfo.ConvDX
                ' Passes the first plate's diameter, so the final displacement is at least a
                ' quarter of it. For example, D = 0.3 gives a floor of 0.075 before any unit
                ' conversion.
                SetPYresponse_ShaftFriction(PYshaft, GG, PER, CC, SpringType, Qshaft, DS, DS1.ProjectInfo, HP.MyPlates(0).D, mPULTmult, mPlastic, HRES.StressPoints(MyN).SL(i2).Model, HRES.StressPoints(MyN).SL(i2).UseStrainSoftening, HRES.StressPoints(MyN).SL(i2), CC, HA, HP)
            Else
                SetPYresponzeZeroSpring(PYshaft, PER)
            End If
            If yDIRmult <> 1 Then
                MultiplyPY(PYshaft, yDIRmult, yDIRmult)
            End If
        Else
            ' Same mirroring as the non-helical builder: the positive curve is built locally, then
            ' expanded into 2·i3+1 points with a single shared point 0.
            Dim PYshaftPOS As PYresponse
            If Qshaft <> 0 Then
                PassPtoPYresponse(PYshaftPOS, Qshaft, nDIV, 0.99, False, 0, 1)
                GG = MODsoils.SoilModel_ReturnE(HRES.StressPoints(MyN).SL(i2), HRES.StressPoints(MyN).SVeff(i1), True) / (2 * (1 + HRES.StressPoints(MyN).SL(i2).v))
                CC = PeriFIN / DS1.ProjectInfo.ConvDX
                SetPYresponse_ShaftFriction(PYshaftPOS, GG, PER, CC, SpringType, Qshaft, DS, DS1.ProjectInfo, HP.MyPlates(0).D, mPULTmult, mPlastic, HRES.StressPoints(MyN).SL(i2).Model, HRES.StressPoints(MyN).SL(i2).UseStrainSoftening, HRES.StressPoints(MyN).SL(i2), CC, HA, HP)
            Else
                SetPYresponzeZeroSpring(PYshaftPOS, PER)
            End If
            With PYshaftPOS
                Dim i3 As Integer = .P.GetUpperBound(0)
                Dim nDim As Integer = 2 * i3
                Dim ipy As Integer = -1
                Dim i4 As Integer
                ReDim PYshaft.P(nDim)
                ReDim PYshaft.y(nDim)
                For i4 = i3 To 1 Step -1
                    ipy = ipy + 1
                    PYshaft.P(ipy) = -PYshaftPOS.P(i4)
                    PYshaft.y(ipy) = -PYshaftPOS.y(i4)
                Next
                For i4 = 0 To i3
                    ipy = ipy + 1
                    PYshaft.P(ipy) = PYshaftPOS.P(i4)
                    PYshaft.y(ipy) = PYshaftPOS.y(i4)
                Next

            End With
        End If
    End Sub

    ''' <summary>
    ''' Fills the compression shaft springs of a non-helical pile's stress-point set. Spring i2
    ''' covers the segment from point i2-1 to point i2. Index 0 has no segment above it and only
    ''' gets a placeholder.
    ''' </summary>
    Public Sub SetPYshaftSpringsNH(ByRef MyN As Integer,
                           ByRef H As Helical_Anchor,
                           ByRef DS1 As DesignSection,
                           ByRef nDIV As Integer,
                           ByRef OptConvertUnits As Boolean,
                           ByRef OptCreateReverse As Boolean,
                           ByRef yDIRmult As Integer,
                           ByRef HP As Helical_Pile,
                           ByRef HA As Helical_Analysis_Settings,
                                   ByRef HRES As HelicalPileResults)

        Dim i1 As Integer, ims As Integer
        Dim i2 As Integer
        ' Each segment's capacity is integrated from i1 to i2 and stored at index i2, so the
        ' spring array must have the same bound as the stress-point arrays.
        For i2 = 1 To HRES.StressPoints(MyN).AxialSpring.GetUpperBound(0)
            i1 = i2 - 1
            SetPYshaftSpringNH(MyN, i1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpring(i2), OptCreateReverse, False, yDIRmult, HP, HA, HRES)
        Next

        ' Spring 0 is left untouched if it already has points. Otherwise a placeholder with PER =
        ' 100 is used, giving a displacement of 50 × ConvLD at a near-zero load.
        If HRES.StressPoints(MyN).AxialSpring(0).P Is Nothing Then
            SetPYresponzeZeroSpring(HRES.StressPoints(MyN).AxialSpring(0), 100) 'default pile large F/D split
        End If

        ' Optionally scales every displacement, spring 0 included, by ConvDX after all curves are
        ' built.
        If OptConvertUnits Then
            With HRES.StressPoints(MyN)
                Dim ipy As Integer
                For ipy = 0 To .AxialSpring.GetUpperBound(0)
                    PYresponseModifyYunit(.AxialSpring(ipy), DS1.ProjectInfo)
                Next
            End With

        End If

    End Sub

        ''' <summary>
        ''' Fills the compression shaft springs of a helical pile. It first decides whether the
        ''' cylinder method governs and which fin configuration applies, then builds each segment
        ''' spring through SetPYshaftSpring.
        ''' </summary>
        Public Sub SetPYshaftSprings(ByRef MyN As Integer,
                           ByRef H As Helical_Anchor,
                           ByRef DS1 As DesignSection,
                           ByRef nDIV As Integer,
                           ByRef OptConvertUnits As Boolean,
                           ByRef OptCreateReverse As Boolean,
                           ByRef yDIRmult As Integer,
                           ByRef HP As Helical_Pile,
                           ByRef HA As Helical_Analysis_Settings,
                                     ByRef HRES As HelicalPileResults,
                                     ByVal OptExamineFins As Boolean)

        Dim i1 As Integer, ims As Integer
        Dim i2 As Integer
        Dim OptIsCylinder As Boolean
        ' Cylinder mode is used when the cylinder-method ultimate capacity is lower than the
        ' individual-plate capacity, so the smaller of the two sets the friction model. Equal
        ' values keep plate mode.
        If HRES.FXcylinderMethod_ULT(MyN) < HRES.FXindividualPlate_ULT(MyN) Then OptisCylinder = True
        Dim myFIN As PileFinConfiguration = Nothing
        Dim iFIN As Integer
        ' A fin configuration is used only when fins are requested, the anchor has fins, and its
        ' tag resolves to an index of 0 or more. In every other case myFIN stays Nothing.
        If OptExamineFins Then
            If H.HasFins Then
                iFIN = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                If iFIN >= 0 Then
                    myFIN = Project3D.PileFinConfigs(iFIN)
                End If
            End If
        End If
        If OptIsCylinder Then
            With DS1
                ' R is the last plate index. Its X-Z distance from the reference point marks how
                ' far along the pile the inter-plate cylinder reaches.
                Dim R As Integer = HP.MyPlates.GetUpperBound(0)
                ' HM and XM form a reference point on the pile axis, Lfree+Lfix back from the
                ' pile coordinates. Angle is in degrees.
                Dim HM As Double = HP.Z - (HP.Lfree + HP.Lfix) * Math.Sin(HP.Angle * Math.PI / 180)
                Dim XM As Double = HP.X - (HP.Lfree + HP.Lfix) * Math.Cos(HP.Angle * Math.PI / 180) * Math.Cos(RAD(HP.AnglePlan))
                Dim DIR As Double = Math.Sqrt((HP.MyPlates(R).X - XM) ^ 2 + (HP.MyPlates(R).Z - HM) ^ 2)
                Dim dD As Double
                Dim bIN As Boolean
                For i2 = 1 To HRES.StressPoints(MyN).AxialSpring.GetUpperBound(0)
                    ' Measures the upper node of each segment from the same reference point in the
                    ' X-Z plane. Only segments whose upper node is no farther than the last plate
                    ' use cylinder friction. For example, with DIR = 6, a node at 4 is inside and
                    ' a node at 7 is not.
                    dD = Math.Sqrt((HRES.StressPoints(MyN).X(i2 - 1) - XM) ^ 2 + (HRES.StressPoints(MyN).Z(i2 - 1) - HM) ^ 2)
                    bIN = True
                    If dD > DIR Then bIN = False
                    SetPYshaftSpring(MyN, i2 - 1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpring(i2), OptCreateReverse, bIN, yDIRmult, HP, HA, HRES, myFIN)
                Next
            End With
        Else
            ' When plate mode governs, every segment uses ordinary shaft friction with the
            ' optional fin perimeter.
            For i2 = 1 To HRES.StressPoints(MyN).AxialSpring.GetUpperBound(0)
                SetPYshaftSpring(MyN, i2 - 1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpring(i2), OptCreateReverse, False, yDIRmult, HP, HA, HRES, myFIN)
            Next
        End If

        ' Same optional ConvDX scaling of displacements as in the non-helical loop. This loop does
        ' not create a default placeholder for spring 0.
        If OptConvertUnits Then
            With HRES.StressPoints(MyN)
                Dim ipy As Integer
                For ipy = 0 To .AxialSpring.GetUpperBound(0)
                    PYresponseModifyYunit(.AxialSpring(ipy), DS1.ProjectInfo)
                Next
            End With

        End If

    End Sub

        ''' <summary>
        ''' Fills the tension shaft springs of a helical pile into AxialSpringTension. The decision
        ''' logic is the same as the compression loop, but it compares tension capacities and always
        ''' builds single-sided curves negated by -1.
        ''' </summary>
        Public Sub SetPYshaftSpringsTension(ByRef MyN As Integer,
                                    ByRef H As Helical_Anchor,
                                    ByRef DS1 As DesignSection,
                                    ByRef nDIV As Integer,
                                    ByRef OptConvertUnits As Boolean,
                                    ByRef HP As Helical_Pile,
                                    ByRef HA As Helical_Analysis_Settings,
                                     ByRef HRES As HelicalPileResults,
                                     ByVal OptExamineFins As Boolean)

        Dim i1 As Integer, ims As Integer
        Dim i2 As Integer
        Dim OptIsCylinder As Boolean
        ' -1 is passed as the direction multiplier, so each finished tension curve has negative P
        ' and y. VB converts this Double to the Integer ByRef parameter through a temporary, so
        ' CountAXS itself is not changed.
        Dim CountAXS As Double = -1
        ' Cylinder mode governs when the tension cylinder capacity is below the tension
        ' individual-plate capacity.
        If HRES.FXcylinderMethod_Tension_ULT(MyN) < HRES.FXindividualPlateTension_ULT(MyN) Then OptisCylinder = True
        Dim myFIN As PileFinConfiguration = Nothing
        Dim iFIN As Integer
        If OptExamineFins Then
            If H.HasFins Then
                iFIN = PileFinConfiguration.ReturnIndexFromTag(Project3D.PileFinConfigs, H.MyFin.CONFIG_TAG)
                If iFIN >= 0 Then
                    myFIN = Project3D.PileFinConfigs(iFIN)
                End If
            End If
        End If


        If OptIsCylinder Then
            With DS1
                Dim R As Integer = HP.MyPlates.GetUpperBound(0)
                Dim HM As Double = HP.Z - (HP.Lfree + HP.Lfix) * Math.Sin(HP.Angle * Math.PI / 180)
                Dim XM As Double = HP.X - (HP.Lfree + HP.Lfix) * Math.Cos(HP.Angle * Math.PI / 180) * Math.Cos(RAD(HP.AnglePlan))
                Dim DIR As Double = Math.Sqrt((HP.MyPlates(R).X - XM) ^ 2 + (HP.MyPlates(R).Z - HM) ^ 2)
                Dim dD As Double
                Dim bIN As Boolean
                For i2 = 1 To HRES.StressPoints(MyN).AxialSpringTension.GetUpperBound(0)
                    dD = Math.Sqrt((HRES.StressPoints(MyN).X(i2 - 1) - XM) ^ 2 + (HRES.StressPoints(MyN).Z(i2 - 1) - HM) ^ 2)
                    bIN = True
                    If dD > DIR Then bIN = False
                    ' Reverse creation is always off for tension, because the sign flip comes from
                    ' the -1 multiplier instead.
                    SetPYshaftSpring(MyN, i2 - 1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpringTension(i2), False, bIN, CountAXS, HP, HA, HRES, myFIN)
                Next
            End With
        Else
            Dim i5x As Integer = HRES.StressPoints(MyN).AxialSpringTension.GetUpperBound(0)
            For i2 = 1 To i5x
                SetPYshaftSpring(MyN, i2 - 1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpringTension(i2), False, False, CountAXS, HP, HA, HRES, myFIN)
            Next
        End If

        If OptConvertUnits Then
            With HRES.StressPoints(MyN)

                Dim ipy As Integer
                For ipy = 0 To .AxialSpringTension.GetUpperBound(0)
                    PYresponseModifyYunit(.AxialSpringTension(ipy), DS1.ProjectInfo)
                Next
            End With

        End If

    End Sub

        ''' <summary>
        ''' Fills the tension shaft springs of a non-helical pile, using the same segment-per-index
        ''' layout and -1 multiplier as the helical tension loop.
        ''' </summary>
        Public Sub SetPYshaftSpringsTensionNH(ByRef MyN As Integer,
                           ByRef H As Helical_Anchor,
                           ByRef DS1 As DesignSection,
                           ByRef nDIV As Integer,
                           ByRef OptConvertUnits As Boolean,
                           ByRef HP As Helical_Pile,
                           ByRef HA As Helical_Analysis_Settings,
                                     ByRef HRES As HelicalPileResults)

        Dim CountAXS As Double = -1
        Dim i1 As Integer, ims As Integer
        Dim i2 As Integer
        For i2 = 1 To HRES.StressPoints(MyN).AxialSpringTension.GetUpperBound(0)
            i1 = i2 - 1
            SetPYshaftSpringNH(MyN, i1, i2, H, DS1, nDIV, HRES.StressPoints(MyN).AxialSpringTension(i2), False, False, CountAXS, HP, HA, HRES)
        Next

        ' The placeholder for spring 0 is created with PER = 100 and then negated like the other
        ' tension springs, giving a displacement of -50 × ConvLD.
        If HRES.StressPoints(MyN).AxialSpringTension(0).P Is Nothing Then
            SetPYresponzeZeroSpring(HRES.StressPoints(MyN).AxialSpringTension(0), 100) 'default pile large F/D split
            If CountAXS <> 1 Then
                MultiplyPY(HRES.StressPoints(MyN).AxialSpringTension(0), CountAXS, CountAXS)
            End If
        End If

        If OptConvertUnits Then
            With HRES.StressPoints(MyN)

                Dim ipy As Integer
                For ipy = 0 To .AxialSpringTension.GetUpperBound(0)
                    PYresponseModifyYunit(.AxialSpringTension(ipy), DS1.ProjectInfo)
                Next
            End With

        End If


    End Sub
    ''' <summary>
    ''' Scales every displacement ordinate of a curve by ConvDX in place. A curve whose y array is
    ''' Nothing is left untouched.
    ''' </summary>
    Public Sub PYresponseModifyYunit(ByRef PY As PYresponse,
                                     ByRef MyI As ProjectInformation)
        If PY.y Is Nothing = False Then
            Dim ipy As Integer
            For ipy = 0 To PY.y.GetUpperBound(0)
                PY.y(ipy) *= MyI.ConvDX
            Next
        End If

    End Sub


    ''' <summary>
    ''' Computes the displacement ordinates of a soil curve whose load ordinates PY.P are already
    ''' filled. It needs at least two points, because the final point reads the one before it.
    ''' </summary>
    Private Sub SetPYresponse_ShaftFriction(ByRef PY As PYresponse,
                                            ByRef G As Double,
                                            ByRef PER As Double,
                                            ByRef DS As Double,
                                            ByRef mPlastic As Double,
                                            ByRef MyPult As Double,
                                            ByRef Ls As Double,
                                            ByRef MyI As ProjectInformation,
                                            ByRef Dplate As Double,
                                            ByRef MyEXP As Double,
                                            ByRef ratJ As Double,
                                            ByRef SpringType As Integer)

        'G = shear modulus
        'Ls = length of shaft within soil layer (m) - passed into spring calc and availbale if needed
        Dim i2 As Integer = PY.P.GetUpperBound(0)
        With PY
            Dim i1 As Integer
            ' Every point except the last gets its y from the vertical soil-spring settlement
            ' formula, evaluated at that point's load.
            For i1 = 0 To i2 - 1
                .y(i1) = VerticalSoilSpringSettlement(PER, .P(i1), DS, MyPult, G, Ls, MyI, ratJ, MyEXP, SpringType)
            Next
            ' The final point is pinned at the ultimate capacity. Its displacement is the larger
            ' of the previous y times mPlastic and a quarter of Dplate. For example, a previous y
            ' of 2, mPlastic of 3 and Dplate of 10 give max(6, 2.5) = 6.
            .y(i2) = Math.Max(.y(i2 - 1) * mPlastic, Dplate * 0.25)
            .P(i2) = MyPult
        End With
    End Sub

    ''' <summary>
    ''' Chooses how a shaft curve is shaped. It uses either the settlement-formula curve (with
    ''' optional strain softening) or the O'Neill-Reese drilled-shaft side curve, depending on the
    ''' analysis setting, the installation method and the soil type.
    ''' </summary>
    Private Sub SetPYresponse_ShaftFriction(ByRef PY As PYresponse,
                                            ByRef G As Double,
                                            ByRef PER As Double,
                                            ByRef DS As Double,
                                            ByRef mPlastic As Double,
                                            ByRef MyPult As Double,
                                            ByRef Ls As Double,
                                            ByRef MyI As ProjectInformation,
                                            ByRef Dplate As Double,
                                            ByRef MyEXP As Double,
                                            ByRef ratJ As Double,
                                            ByRef SpringType As Integer,
                                            ByRef UseSoftening As Boolean,
                                            ByRef SL As Soil,
                                            ByRef DpileDX As Double,
                                                ByRef HA As Helical_Analysis_Settings,
                                                ByRef HP As Helical_Pile)
        ' The default is the settlement-formula curve (0). Option 1 is chosen only when drilled
        ' p-y curves are selected, the pile is CFA, drilled-and-grouted or CIDH, and the layer is
        ' not weathered-rock IGM.
        Dim OPT_Shaft_pycurve As Integer = 0
        Dim iPYmethod As Integer = HA.SettlementAnalysisCurves
        If iPYmethod = SettlementAnalysisCurveMethod.DRILLED_P_Y_Curves Then
            If HP.PileInstallMethod = InstallationMethod.CFA_Grout_Intruded_FullDisp_Auger_Pile Or
               HP.PileInstallMethod = InstallationMethod.Drilled_and_Grouted_replacement Or
               HP.PileInstallMethod = InstallationMethod.CIDH_Cast_In_Drilled_hole Then
                If SL.SoilType = SoilType._Rock_weathered_sedimentary_mudstone_siltstone_shale_IGM Then
                    OPT_Shaft_pycurve = 0
                Else
                    OPT_Shaft_pycurve = 1
                End If
            Else
                OPT_Shaft_pycurve = 0
            End If
        End If
        Select Case OPT_Shaft_pycurve
            Case 0
                SetPYresponse_ShaftFriction(PY, G, PER, DS, mPlastic, MyPult, Ls, MyI, Dplate, MyEXP, ratJ, SpringType)
                If UseSoftening Then
                    ' Softening inputs are stored as percentages and divided by 100 here. The
                    ' adjustment is applied to the curve just built, so it must follow the base
                    ' curve.
                    AdjustPYresponseSoftening(PY, MyPult, SL.RatioResidualReduce / 100, SL.ePeak / 100, SL.eResidual / 100, DpileDX, 10)
                End If
            Case 1
                ' The O'Neill-Reese routine is given the capacity and the diameter slot and builds
                ' the curve itself. PassPtoPYresponse's earlier load ordinates are not reused
                ' through the settlement formula on this path.
                FHWA_DRILLED_PILE_METHODS.OneilReeseSetPYsideCurve(PY, MyPult, DpileDX, SL, Project3D.GeneralInfo)
        End Select

    End Sub

    ''' <summary>
    ''' Makes a two-point spring with almost no stiffness. ReDim resets point 0 to (0, 0) and clears
    ''' any earlier curve.
    ''' </summary>
    Public Sub SetPYresponzeZeroSpring(ByRef PY As PYresponse,
                                       ByRef PER As Double)
        ReDim PY.P(1)
        ReDim PY.y(1)
        ' The second point carries a negligible load at a displacement of half of PER times
        ' ConvLD. For example, PER = 100 gives y = 50 × ConvLD at P = 1e-12.
        PY.y(1) = PER / 2 * GeneralInfo().ConvLD 'ZERO OUT SPRING
        PY.P(1) = 0.000000000001

    End Sub

        ''' <summary>
        ''' Builds every axial spring of one stress-point set for the OpenSees model. It prepares
        ''' the stress points first, then builds shaft compression, shaft tension, plate compression
        ''' and plate tension curves. Units are left unconverted.
        ''' </summary>
        Public Sub SetPileAxialPYspringsForOpenSees(ByRef iST As Integer,
                                            ByRef MyLD As LoadGroup,
                                            ByRef DS1 As DesignSection,
                                            ByRef HP As Helical_Pile,
                                               ByRef HA As Helical_Analysis_Settings,
                                               ByRef HRES As HelicalPileResults,
                                                ByVal OptExamineFINS As Boolean)

        Dim D_A As Double = 3
        Dim OptThetaHelix As Boolean
        'THIS SUBROUTINE INTENDED TO ONLY BE CALLED FOR OPENSEES MODEL

        Dim yDIR As Integer = 1
        Dim OptCreatereverse As Boolean = False
        Dim yDIRadj As Integer = 1

        ' A negative tension load sets both direction flags to -1. Both are later set back to 1
        ' before any spring call reads them.
        If MyLD.TotalLoadZtension(iST) < 0 Then
            yDIRadj = -1
            yDIR = -1
        End If

        Dim OptPlateFlag As Boolean = True
        ''ADD ITEMS FOR OPENSEES ANALYSIS
        Dim AddSURCHARGE As Boolean

        'CHARACTERIZE PILE SHAFT SPRINGS BASED ON PILE LOAD


        PassSectionTypeToStressPoints(HRES.StressPoints(iST), iST, HelicalAnchors(HP.Index), HP)

        ' Surface angles are computed with surcharge only when the maximum X load is negative.
        ' This runs before the spring loops, which read the prepared stress points.
        AddSURCHARGE = False
        If MyLD.TotalLoadXmax(iST) < 0 Then
            AddSURCHARGE = True
        End If
        SetStressPointSurfaceAngles(HRES.StressPoints(iST), iST, DS1, AddSURCHARGE, HP)

        'define helix nodes (tension & compression)
        Dim nDIV As Integer = 10
        ' Displacements stay unconverted, because the conversion flag is False for every call
        ' below.
        Dim OptConvertUnits As Boolean = False
        ' Both branches pass a direction of 1, so compression curves keep their sign. Tension
        ' shaft curves are negated internally by the -1 multiplier.
        If HP.IsHelical Then
            yDIRadj = 1
            SetPYshaftSprings(iST, HelicalAnchors(HP.Index), DS1, nDIV, OptConvertUnits, OptCreatereverse, yDIRadj, HP, HA, HRES, OptExamineFINS)
            SetPYshaftSpringsTension(iST, HelicalAnchors(HP.Index), DS1, nDIV, OptConvertUnits, HP, HA, HRES, OptExamineFINS)
            yDIR = 1
            ' Plate springs are built after the shaft springs for the same stress-point set.
            ' Helical piles use the plate routines, and non-helical piles use the NH variants.
            SetPlatePYresponses(iST, HA, OptConvertUnits, D_A, OptThetaHelix, yDIR, OptPlateFlag, HP, HRES)
            SetPlatePYresponsesTension(iST, HA, OptConvertUnits, D_A, OptThetaHelix, OptConvertUnits, 0.0, HP, HRES)
        Else
            yDIRadj = 1
            SetPYshaftSpringsNH(iST, HelicalAnchors(HP.Index), DS1, nDIV, OptConvertUnits, OptCreatereverse, yDIRadj, HP, HA, HRES)
            SetPYshaftSpringsTensionNH(iST, HelicalAnchors(HP.Index), DS1, nDIV, OptConvertUnits, HP, HA, HRES)
            yDIR = 1
            SetPlatePYresponsesNH(iST, HA, OptConvertUnits, D_A, OptThetaHelix, yDIR, OptPlateFlag, HRES, HP)
            SetPlatePYresponsesTensionNH(iST, HA, OptConvertUnits, D_A, OptThetaHelix, HRES, HP)
        End If


    End Sub

    End Class

End Module
